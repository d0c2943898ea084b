using System.Windows.Forms;
using System.ComponentModel;

namespace DataDynamics.Shared.Design
{
	/// <summary>
	/// Representents a FlickerFreePanel control
	/// </summary>
	[ToolboxItem(false)]
	public class FlickerFreePanel : Panel
	{
		public FlickerFreePanel() : base()
		{
			// Flicker-free rendering is always necessary, so these are always set to true.
			SetStyle(ControlStyles.UserPaint, true);
			// With UserPaint and AllPaintingInWmPaint, background and content are drawn in one
			// double-buffered pass.
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
		}
	}
}
