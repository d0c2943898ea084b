namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The window messages a dock handles itself.
	/// </summary>
	internal enum LayoutWinMessages
	{
		WM_NCHITTEST = 0x0084
	}
}
