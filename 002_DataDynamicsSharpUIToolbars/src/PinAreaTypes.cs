namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The side of the host a pane is docked and pinned to. Top, Bottom, Left and Right have the
	/// values of the same members of DockDirections (ToolWindow.PinArea casts one to the other).
	/// </summary>
	public enum PinAreaTypes
	{
		Left = DockDirections.Left,
		Right = DockDirections.Right,
		Top = DockDirections.Top,
		Bottom = DockDirections.Bottom,
		None
	}
}
