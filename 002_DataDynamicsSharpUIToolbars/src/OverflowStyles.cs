namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// What the EzMdi tab strip does with tabs that don't fit: scroll arrows, or a menu of them.
	/// </summary>
	public enum OverflowStyles
	{
		Arrows = 0,
		Menu = 1
	}
}
