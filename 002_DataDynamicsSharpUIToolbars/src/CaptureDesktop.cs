using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Takes a picture of the whole screen, which the pane drag paints back over the drag
	/// outline to erase it.
	/// </summary>
	internal class CaptureDesktop
	{
		internal Bitmap CaptureScreen()
		{
			Rectangle screen = SystemInformation.VirtualScreen;
			Bitmap snapshot = new Bitmap(screen.Width, screen.Height);
			using (Graphics g = Graphics.FromImage(snapshot))
			{
				g.CopyFromScreen(screen.Location, Point.Empty, screen.Size);
			}
			return snapshot;
		}
	}
}
