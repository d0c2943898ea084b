/*
 * Declares the signatures of the toolbar manager's event handlers; each takes the sender and an
 * event-args object of its own kind.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	public delegate void ToolbarManagerEventHandler(object sender, ToolbarManagerEventArgs e);

	public delegate void ToolClickEventHandler(object sender, ToolClickEventArgs e);

	public delegate void BandEventHandler(object sender, BandEventArgs e);

	public delegate void CustomizeEventHandler(object sender, CustomizeEventArgs e);

	public delegate void CustomizeToolEventHandler(object sender, CustomizeToolEventArgs e);

	public delegate void CustomizationHelpEventHandler(object sender, CustomizationHelpEventArgs e);

	public delegate void TbmComponentEventHandler(object sender, TbmComponentEventArgs e);

	/// <summary>
	/// Unlike the public handlers, this one is internal and receives list-item event args, not band
	/// event args.
	/// </summary>
	internal delegate void InternalBandEventHandler(object sender, ListItemEventArgs e);
}
