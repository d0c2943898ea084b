using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Draws the parts of a pane (title bar, its buttons, tabs), the EzMdi tab strip and the
	/// channels of auto-hidden panes in one tab style (TabStyles): PaneRenderer,
	/// ToolWindowRenderer, ToolbarPaneRenderer, ThemedToolbarRenderer and DefaultToolbarRenderer.
	/// </summary>
	internal interface IPaneRenderer
	{
		void DrawBackground(Graphics g, Pane pane);
		void DrawTitlebar(Graphics g, Pane pane, Rectangle area, bool focused);
		void DrawTitlebarText(Graphics g, Pane pane, Rectangle area, bool focused);
		void DrawClose(Graphics g, Pane pane, Rectangle area, bool focused);
		void DrawPin(Graphics g, Pane pane, Rectangle area, bool focused);
		void DrawCollapse(Graphics g, Pane pane, Rectangle area, bool focused);
		void DrawExpand(Graphics g, Pane pane, Rectangle area, bool focused);
		void DrawTabBackground(Graphics g, Pane pane, Rectangle area, TabOptions options);
		void DrawTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options);
		void DrawSelectedTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options);
		void DrawEzMdiButtonArea(Graphics g, Pane pane, Rectangle area);
		void DrawChannelBack(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager);
		void DrawChannel(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager, GraphicsPath path);
	}

	/// <summary>
	/// The EzMdi tab strip's scroll arrows and open-files button, which every style draws alike.
	/// </summary>
	internal static class PaneRendererButtons
	{
		internal static void DrawScrollLeft(this IPaneRenderer renderer, Graphics g, Pane pane, Rectangle area, bool enabled)
		{
			ControlPaint.DrawScrollButton(g, area, ScrollButton.Left, enabled ? ButtonState.Flat : ButtonState.Flat | ButtonState.Inactive);
		}

		internal static void DrawScrollRight(this IPaneRenderer renderer, Graphics g, Pane pane, Rectangle area, bool enabled)
		{
			ControlPaint.DrawScrollButton(g, area, ScrollButton.Right, enabled ? ButtonState.Flat : ButtonState.Flat | ButtonState.Inactive);
		}

		internal static void DrawOpenMenu(this IPaneRenderer renderer, Graphics g, Pane pane, Rectangle area, bool enabled)
		{
			ControlPaint.DrawComboButton(g, area, enabled ? ButtonState.Flat : ButtonState.Flat | ButtonState.Inactive);
		}
	}
}
