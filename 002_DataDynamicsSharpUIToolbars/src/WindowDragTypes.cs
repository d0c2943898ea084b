namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// How a band or pane shows while it is dragged: as a frame, or with its contents.
	/// </summary>
	public enum WindowDragTypes
	{
		WireFrame = 0,
		WindowContents = 1
	}
}
