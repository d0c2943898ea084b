/*
 * Paints a button in the base style. The frame, background and borders go across the whole
 * rectangle, then the image and text are placed in the content area. Text is drawn dimmed when the
 * state is Disabled.
 */
using DataDynamics.SharpUI.Input;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using System.Drawing;
using System.Drawing.Text;

namespace DataDynamics.SharpUI.Input
{
	internal class ButtonBasePainter : ITextBackgroundRenderer
	{
		DataDynamics.InternalClasses.GDIObjectCache gdiCache;
		UiButtonBase owner = null;
		public ButtonBasePainter()
		{
			this.gdiCache = ButtonPainter.DefaultGdiCache;
		}
		public ButtonBasePainter(UiButtonBase control)
		{
			owner = control;
			this.gdiCache = control.GDICache;
		}

		#region ITextBackgroundRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, DataDynamics.Shared.UiStyle style, DrawState drawState)
		{
			ButtonPainter.DrawFrameAndGetContent(g, rc, style, this.gdiCache);

			DataDynamics.Shared.Drawing draw = new DataDynamics.Shared.Drawing(this.gdiCache);

			DataDynamics.Shared.UiStyleInfo info = new DataDynamics.Shared.UiStyleInfo(style);
			// The background fills the area inside the borders, and the borders are drawn on the
			// full rectangle.
			Rectangle rcBack = ButtonPainter.ShrinkByBorderOffsets(rc, info);

			g.FillRectangle( Brushes.Transparent, rc );
			draw.DrawBackground(g, style, rcBack);
			draw.DrawBorders(g, style, rc);

			rc = info.GetContentRectangle(rc);
			// Image and text are placed one pixel inside the style's content rectangle.
			rc.Inflate(-1, -1);

			ContentPainter.DrawImage(g, rc, style, 0, this.gdiCache);

			// Disabled text goes through the flat path (flat is true), so it is drawn with the
			// effective fore color rather than ControlPaint's disabled look.
			if( drawState == DrawState.Disabled)
			{
				ContentPainter.DrawTextFlatOrDisabled(g, owner, rc, s, style, true);
			}
			else
			{
				ContentPainter.DrawText(g, owner, rc, s, style);
			}
		}

		#endregion
	}
}
