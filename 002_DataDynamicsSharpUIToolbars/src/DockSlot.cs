namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The side of a pane where another pane goes, splitting its area. ClientPaneLayout names the
	/// sides TopSplit ... RightSplit, SplitLayout and the dock manager Top ... Right: the same
	/// values.
	/// </summary>
	internal enum DockSlot
	{
		Top,
		Bottom,
		Left,
		Right,
		TopSplit = Top,
		BottomSplit = Bottom,
		LeftSplit = Left,
		RightSplit = Right
	}
}
