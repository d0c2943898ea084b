/*
 * Event handler signatures for item, list bar, tab view and task bar events, each taking the
 * raising object and its own matching event-args type in the usual sender/args pattern.
 */
namespace DataDynamics.SharpUI.Panels
{
	public delegate void UiItemEditEventHandler(object sender, UiItemEditEventArgs e);

	public delegate void UiItemEventHandler(object sender, UiItemEventArgs e);

	public delegate void UiListBarEditEventHandler(object sender, UiListBarEditEventArgs e);

	public delegate void UiTabViewCancelEventHandler(object sender, UiTabViewCancelEventArgs e);

	public delegate void UiTabViewEventHandler(object sender, UiTabViewEventArgs e);

	public delegate void UiTaskBarEditEventHandler(object sender, UiTaskBarEditEventArgs e);

	public delegate void UiTaskBarEventHandler(object sender, UiTaskBarEventArgs e);
}
