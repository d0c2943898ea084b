namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Where a band's caption text sits.
	/// </summary>
	public enum CaptionAlignments
	{
		Near = 0,
		Far = 1
	}
}
