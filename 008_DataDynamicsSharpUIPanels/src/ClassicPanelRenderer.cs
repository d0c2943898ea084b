/*
 * Paints one caption button into a given rectangle. The state picks the edge,
 * getButtonBorderExtents supplies the insets that shrink the rectangle to the content area, and an
 * image is centered there in preference to the caption.
 */
namespace DataDynamics.SharpUI.Panels;

using System.Windows.Forms;
using System.Drawing;

/// <summary>
/// The caption buttons of the classic frame: a raised edge while hot, a sunken one while pressed
/// or checked, then the button's image or caption inside the edge.
/// </summary>
internal partial class ClassicPanelRenderer
{
	protected virtual void drawButton(Graphics g, Rectangle rect, PanelButton button, Color faceColor)
	{
		PanelButtonState state = button.buttonState;
		// Normal and Disabled buttons get no edge at all.
		if (state == PanelButtonState.Hover)
		{
			ControlPaint.DrawBorder3D(g, rect, Border3DStyle.RaisedInner);
		}
		else if (state == PanelButtonState.Pressed || state == PanelButtonState.Checked)
		{
			ControlPaint.DrawBorder3D(g, rect, Border3DStyle.SunkenOuter);
		}

		int left, top, right, bottom;
		// Insets are asked for per state, so the content area can differ between states.
		getButtonBorderExtents(state, out left, out top, out right, out bottom);
		Rectangle inner = new Rectangle(rect.Left + left, rect.Top + top, rect.Width - left - right, rect.Height - top - bottom);
		if (state == PanelButtonState.Pressed)
		{
			// Only Pressed shifts the content one pixel down-right; Checked keeps it in place.
			inner.Offset(1, 1);
		}

		if (button.Image != null)
		{
			// Integer-centered, e.g. inner width 16 and image width 10 put the image at inner.Left
			// + 3.
			Point location = new Point(inner.Left + (inner.Width - button.Image.Width) / 2, inner.Top + (inner.Height - button.Image.Height) / 2);
			if (state == PanelButtonState.Disabled)
			{
				ControlPaint.DrawImageDisabled(g, button.Image, location.X, location.Y, faceColor);
			}
			else
			{
				// Drawn at the image's own size, not scaled to fit inner.
				g.DrawImage(button.Image, location.X, location.Y, button.Image.Width, button.Image.Height);
			}
		}
		else if (button.Caption != null && button.Caption.Length > 0 && button.Font != null)
		{
			StringFormat format = new StringFormat();
			format.Alignment = StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;
			if (state == PanelButtonState.Disabled)
			{
				// The greyed text is derived from faceColor, and ForeColor is ignored.
				ControlPaint.DrawStringDisabled(g, button.Caption, button.Font, faceColor, inner, format);
			}
			else
			{
				using (SolidBrush brush = new SolidBrush(button.ForeColor))
				{
					g.DrawString(button.Caption, button.Font, brush, inner, format);
				}
			}
		}
	}
}
