namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The state of a pane: docked in the client area, floating in its own window, auto-hidden in
	/// a channel (AutoVisible while slid out), hidden, or being dragged.
	/// </summary>
	public enum PaneStates
	{
		Normal = 0,
		Docked = 1,
		Floating = 2,
		AutoHidden = 3,
		AutoVisible = 4,
		Hidden = 5,
		Dragging = 6,
		VisibleDragging = 7
	}
}
