namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Where a pane goes beside another: on its side (Top ... Right), or into a new split of the
	/// other pane's area (TopSplit ... RightSplit).
	/// </summary>
	internal enum DockSlot
	{
		Top,
		Bottom,
		Left,
		Right,
		TopSplit,
		BottomSplit,
		LeftSplit,
		RightSplit
	}
}
