namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Whether a band shows its caption.
	/// </summary>
	public enum CaptionStyles
	{
		None = 0,
		Normal = 1
	}
}
