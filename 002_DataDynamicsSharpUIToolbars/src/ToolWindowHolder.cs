/*
 * Keeps a reference to one ToolWindow, set at construction and exposed read-only; the field is
 * protected so subclasses can reach it.
 */
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Resources;

namespace DataDynamics.SharpUI.Toolbars
{
	internal class ToolWindowHolder
	{
		protected ToolWindow toolWindow;

		internal ToolWindowHolder(ToolWindow toolWindow)
		{
			this.toolWindow = toolWindow;
		}

		internal ToolWindow ToolWindow {get {return toolWindow;}}
	}
}
