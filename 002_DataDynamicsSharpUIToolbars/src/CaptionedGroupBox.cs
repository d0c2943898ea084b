/*
 * Paints a group box as a caption followed by a horizontal rule in place of a full frame. The
 * caption is measured and drawn at the near edge, which is the right edge when RightToLeft is Yes.
 * A line then runs at half the font height from the caption's end to the opposite edge. OnPaint
 * does all of the drawing itself and does not call the base method.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	internal class CaptionedGroupBox : System.Windows.Forms.GroupBox
	{
		public CaptionedGroupBox()
		{
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			StringFormat stringFormat = new StringFormat();
			stringFormat.Trimming = StringTrimming.Character;
			stringFormat.Alignment = StringAlignment.Near;
			// Flipping the text direction makes Near alignment mean the right edge, so the caption
			// and the gap in the rule move together.
			if (RightToLeft == RightToLeft.Yes)
			{
				stringFormat.FormatFlags = stringFormat.FormatFlags | StringFormatFlags.DirectionRightToLeft;
			}
			SizeF sizeF = e.Graphics.MeasureString(this.Text, this.Font, ClientRectangle.Size, stringFormat);
			if (Enabled)
			{
				Brush brush = new SolidBrush(this.ForeColor);
				e.Graphics.DrawString(this.Text, this.Font, brush, ClientRectangle, stringFormat);
				brush.Dispose();
			}
			else
			{
				ControlPaint.DrawStringDisabled(e.Graphics, this.Text, this.Font, this.BackColor, ClientRectangle, stringFormat);
			}
			Pen lightPen = new Pen(ControlPaint.LightLight(BackColor), SystemInformation.BorderSize.Height);
			Pen darkPen = new Pen(ControlPaint.Dark(BackColor), SystemInformation.BorderSize.Height);
			// Both ends sit at half the font height so the rule crosses the middle of the caption
			// line; e.g. Font.Height 13 gives Top + 6, since 6.5 is truncated.
			Point lineStart = new Point(ClientRectangle.Left, ClientRectangle.Top + (int)(Font.Height / 2f));
			Point lineEnd = new Point(ClientRectangle.Right, ClientRectangle.Top + (int)(Font.Height / 2f));
			if (RightToLeft != RightToLeft.Yes)
			{
				// The rule starts where the caption ends: a measured width of 40.7 moves the start
				// 40 pixels right after truncation. In right-to-left mode the end moves left
				// instead.
				lineStart.X = lineStart.X + (int)sizeF.Width;
			}
			else
			{
				lineEnd.X = lineEnd.X - (int)sizeF.Width;
			}
			if (FlatStyle == FlatStyle.Flat)
			{
				e.Graphics.DrawLine(darkPen, lineStart, lineEnd);
			}
			else
			{
				e.Graphics.DrawLine(darkPen, lineStart, lineEnd);
				// Non-flat styles add a light line just below the dark one for an etched look;
				// with a border height of 1 the offset is Math.Ceiling(0.5) = 1 pixel.
				lineStart.Offset(0, (int)Math.Ceiling((double)(SystemInformation.BorderSize.Height / 2f)));
				lineEnd.Offset(0, (int)Math.Ceiling((double)(SystemInformation.BorderSize.Height / 2f)));
				e.Graphics.DrawLine(lightPen, lineStart, lineEnd);
			}
			lightPen.Dispose();
			darkPen.Dispose();
		}
	}
}
