namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Slides an auto-hidden tool window out of its channel or back in.
	/// </summary>
	public enum SlideDirections
	{
		In = 0,
		Out = 1
	}
}
