/*
 * Label that draws its text at the top-left and then an etched separator line from just past the
 * text to the right edge, halfway down the control.
 */
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public sealed class UiGroupLabel : Label
	{
		public UiGroupLabel()
			: base()
		{
			// Flicker-free rendering is always necessary, so these are always set to true.
			SetStyle(ControlStyles.ResizeRedraw, true);
			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle r = ClientRectangle;
			Graphics g = e.Graphics;
			Font font = Font;
			
			string text = Text;

			Brush foreBrush = new SolidBrush(ForeColor);
			g.DrawString(text, font, foreBrush, 0, 0);
			foreBrush.Dispose();

			int lineLeft = r.X;
			if (text.Length != 0)
			{
				// The line starts 4 pixels after the rounded-up text width; text measuring 37.2
				// pixels gives a start of 42, while empty text starts it at the left edge.
				Size size = Size.Ceiling(g.MeasureString(text, font));
				lineLeft += 4 + size.Width;
			}

			int lineY = r.Height / 2;
			g.DrawLine(SystemPens.ControlDark, lineLeft, lineY, r.Width, lineY);

			// A light line one pixel under the dark one gives the etched look.
			lineY++;
			g.DrawLine(SystemPens.ControlLightLight, lineLeft, lineY, r.Width, lineY);
		}
	}
}
