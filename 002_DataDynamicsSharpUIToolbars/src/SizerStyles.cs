namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// How the status bar draws its sizing grip.
	/// </summary>
	public enum SizerStyles
	{
		None = 0,
		Office = 1,
		Office2003 = 2,
		VS = 3
	}
}
