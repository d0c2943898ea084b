namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The look of the tabs of tool windows and EzMdi documents; each has its own renderer.
	/// </summary>
	public enum TabStyles
	{
		Office2003 = 0,
		OfficeXP = 1,
		Office2000 = 2,
		WindowsXP = 3,
		VisualStudio2005 = 4
	}
}
