/*
 * Two renderers for the parts of a scroll bar, both behind IScrollBarRenderer. StandardPainter
 * draws each part as a framed face through ButtonPainter, or from the style's image turned to the
 * part's direction. ClassicPainter draws a pattern-filled track, arrow button faces and a thumb
 * with a ridged gripper. The caller calls the background, page, button and thumb methods with the
 * part's rectangle and a UiStyle. Each painter gets its brushes from a GDIObjectCache, which is
 * ButtonPainter's shared default cache unless one is passed to the constructor.
 */
namespace DataDynamics.SharpUI.Input {
	using System.Drawing;
	using System.Windows.Forms;
	using DataDynamics.Shared;
	using DataDynamics.SharpUI;
    using DataDynamics.InternalClasses;

	#region TextPainter

	internal class StandardPainter : IScrollBarRenderer
	{
		#region Constants
		private const int TB_ARROW_SIZE = 8;
		private const int TP_ARROW_WIDTH = 8;
		private const int TP_BTN_WIDTH = 13;
		#endregion // Constants

		#region Fields
		/// <summary>
		/// Passed to ButtonPainter.DrawFrameAndGetContent, so the frames are drawn with this
		/// cache's GDI objects.
		/// </summary>
		private GDIObjectCache gdiObjCache;
		#endregion // Fields

		#region Construction
		public StandardPainter() {
			gdiObjCache = ButtonPainter.DefaultGdiCache;
		}

		public StandardPainter(GDIObjectCache cashe) {
			gdiObjCache = cashe;
		}
		#endregion

		#region Imp

		void IScrollBarRenderer.DrawBackground(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState) {
			if (style.Image == null) {
				// A vertical bar with a linear gradient draws with the style that
				// ButtonPainter.ToggleGradientStyle returns, not the caller's.
				if (orientation == Orientation.Vertical && style.BackOptions.Style == FillStyle.Linear) {
					style = ButtonPainter.ToggleGradientStyle(style);
				}
				ButtonPainter.DrawFrameAndGetContent(g, rc, style, gdiObjCache);
			}
			else {
				if (orientation == Orientation.Vertical) {
					// RotateFlip changes the bitmap in place, so the rotation is done on a copy
					// and the style's own image keeps its orientation; the copy is disposed once
					// drawn.
					Image img = new Bitmap(style.Image);
					img.RotateFlip( RotateFlipType.Rotate270FlipNone);
					ButtonPainter.DrawAlignedImage(g, img, style.ImageAlignment, rc);
					img.Dispose();
				}
				else
					ButtonPainter.DrawAlignedImage(g, style.Image, style.ImageAlignment, rc);
			}
		}

		void IScrollBarRenderer.DrawButton(Graphics g, Rectangle rc, UiStyle style, ArrowGlyph arrowGlyph, DrawState drawState) {
			if (style.Image == null) {
				// Down and None buttons take the toggled gradient, so their fill differs from that
				// of the Up, Left and Right buttons.
				if (arrowGlyph == ArrowGlyph.Down || arrowGlyph == ArrowGlyph.None) {
					if (style.BackOptions.Style == FillStyle.Linear) {
						style = ButtonPainter.ToggleGradientStyle(style);
					}
				}
				ButtonPainter.DrawFrameAndGetContent(g, rc, style, gdiObjCache);
				ButtonPainter.DrawArrowGlyph(g, rc,
					7, 4,
					arrowGlyph, style.ForeColor);
			}
			else
			{
				// The image is centred using its unrotated size: a 16x16 rectangle at (0,0) with
				// an 8x8 image gives x = 0 + 8 - 4 = 4 and y = 4.
				int x = rc.Left + rc.Width/2 - style.Image.Width / 2;
				int y = rc.Top + rc.Height/2 - style.Image.Height / 2;
				switch(arrowGlyph)
				{
					case ArrowGlyph.Down:
						g.DrawImage(style.Image,x,y);
						break;
					default:
					{
						// The image is taken to point down; the other glyphs rotate a copy, by 90
						// for Left, 180 for Up and 270 for Right.
						Image img = new Bitmap(style.Image);
						switch(arrowGlyph)
						{
							case ArrowGlyph.Left: img.RotateFlip( RotateFlipType.Rotate90FlipNone); break;
							case ArrowGlyph.Up:	  img.RotateFlip( RotateFlipType.Rotate180FlipNone); break;
							case ArrowGlyph.Right:img.RotateFlip( RotateFlipType.Rotate270FlipNone); break;
						}
						g.DrawImage(img,x,y);
						img.Dispose();
						break;
					}
				}
			}
		}

		void IScrollBarRenderer.DrawThumb(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState) {
			if (style.Image == null) {
				if (orientation == Orientation.Vertical && style.BackOptions.Style == FillStyle.Linear) {
					style = ButtonPainter.ToggleGradientStyle(style);
				}
				ButtonPainter.DrawFrameAndGetContent(g, rc, style, gdiObjCache);
			}
			else
			{
				if (orientation == Orientation.Vertical)
				{
					Image img = new Bitmap(style.Image);
					img.RotateFlip( RotateFlipType.Rotate270FlipNone);
					g.DrawImage(img,rc);
					img.Dispose();
				}
				else
				{
					g.DrawImage(style.Image,rc);
				}
			}
			// Disposes the style the variable holds at this point: the toggled style when a
			// vertical linear gradient replaced it, otherwise the caller's.
			style.Dispose();
		}

		/// <summary>
		/// Unlike the other parts, the page ignores style.Image and always draws a frame.
		/// </summary>
		void IScrollBarRenderer.DrawPage(Graphics g, Rectangle rc, UiStyle style,	Orientation orientation, DrawState drawState) {
			if (orientation == Orientation.Vertical && style.BackOptions.Style == FillStyle.Linear) {
				style = ButtonPainter.ToggleGradientStyle(style);
			}
			ButtonPainter.DrawFrameAndGetContent(g, rc, style, gdiObjCache);
		}
		#endregion
	}

	#endregion // TextPainter

	#region XButtonPainter

	internal class ClassicPainter : IScrollBarRenderer
	{
		#region Constants
		private const int TB_ARROW_SIZE = 8;
		private const int TP_ARROW_WIDTH = 8;
		private const int TP_BTN_WIDTH = 13;
		#endregion // Constants

		#region Fields
		private GDIObjectCache gdiObjCache;
		private Color darkPenColor = SystemColors.ControlDark;
		private Color lightPenColor = SystemColors.Control;
		#endregion // Fields

		#region Construction
		public ClassicPainter() {
			gdiObjCache = ButtonPainter.DefaultGdiCache;
		}

		public ClassicPainter(GDIObjectCache cashe) {
			gdiObjCache = cashe;
		}
		#endregion

		#region IScrollBarRenderer Imp

		void IScrollBarRenderer.DrawBackground(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState) {
			// The track is a pattern of the back and fore colours, blended at the style's alpha
			// level.
			ButtonPainter.FillPatternRectangle(g, rc, style.BackColor, style.ForeColor, style.BackOptions.AlphaLevel);
		}

		void IScrollBarRenderer.DrawButton(Graphics g, Rectangle rc, UiStyle style, ArrowGlyph arrowGlyph, DrawState drawState) {
			// A disabled glyph is drawn twice: white first, then in the border colour one pixel up
			// and to the left, so the white shows along the lower right as an etched look.
			if (drawState == DrawState.Disabled) {
				ButtonPainter.DrawArrowButtonFace(g, rc, arrowGlyph, style.BackColor, style.ForeColor, ColorHelper.GetBorderColor(style.BackColor), style);
				ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, Color.White);
				rc.Y -= 1;
				rc.X -= 1;
				ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, ColorHelper.GetBorderColor(style.BackColor));
			}
			else {
				ButtonPainter.DrawArrowButtonFace(g, rc, arrowGlyph, style.BackColor, style.ForeColor, style.Border.Color, style);
			}
		}

        void IScrollBarRenderer.DrawThumb(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
		{
			// The thumb is a background, then borders, then a gripper drawn on top.
			Drawing drw = new Drawing();
			drw.DrawBackground(g,style,rc);

            drw.DrawBorders(g, style, rc);
            DrawGripper(g, rc, style.BackColor, orientation);
		}

		private void DrawGripper(Graphics g, Rectangle rc, Color backColor, Orientation orientation)
		{
			// The gripper is measured along the bar's direction; a thumb shorter than TP_BTN_WIDTH
			// (13) gets none.
			int gripperLength = ((orientation == Orientation.Vertical) ? rc.Height : rc.Width);
			if (gripperLength < TP_BTN_WIDTH)
				return;

			Color lightPenColor = ControlPaint.LightLight(backColor);
			Color darkPenColor = ControlPaint.Dark(backColor);

			Pen lightPen = new Pen(lightPenColor);
			Pen darkPen = new Pen(darkPenColor);

			if (orientation == Orientation.Vertical)
			{
				// Example: a vertical rc of (0,0,17,40) gives iX1 = 0 + 9/2 - 1 = 3, iX2 = 11 and
				// iY = 16. Light lines are drawn at y 16, 18, 20 and 22.
				int iX1 = rc.Left + (rc.Width - TB_ARROW_SIZE) / 2 - 1;
				int iX2 = iX1 + TB_ARROW_SIZE;
				int iY = rc.Top + (rc.Height / 2) - 4;

				// Lines of light color
				for (int iYcount = 0; iYcount < 7; iYcount += 2)
				{
					Point lineStart = new Point(iX1, iY + iYcount);
					Point lineEnd = new Point(iX2, iY + iYcount);
					g.DrawLine(lightPen, lineStart, lineEnd);
				}

				// Lines of dark color
				iX1 = iX1 + 1;
				// The dark lines fall between the light ones, at y 17 through 23, and are shifted
				// one pixel right. Each light and dark pair gives one ridge.
				iX2 = iX2 + 1;
				for (int iYcount = 1; iYcount < 8; iYcount += 2)
				{
					Point lineStart = new Point(iX1, iY + iYcount);
					Point lineEnd = new Point(iX2, iY + iYcount);
					g.DrawLine(darkPen, lineStart, lineEnd);
				}
			}
			else
			{
				// The same ridges turned on their side: light vertical lines at iX, iX+2, iX+4 and
				// iX+6, with dark ones one pixel lower in between.
				int iX = rc.Left + (rc.Width / 2) - 4;
				int iY1 = rc.Top + (rc.Height - TB_ARROW_SIZE) / 2 - 1;
				int iY2 = iY1 + TB_ARROW_SIZE;

				// Lines of light color
				for (int iXcount = 0; iXcount < 7; iXcount += 2)
				{
					Point lineStart = new Point(iX + iXcount, iY1);
					Point lineEnd = new Point(iX + iXcount, iY2);
					g.DrawLine(lightPen, lineStart, lineEnd);
				}

				// Lines of dark color
				iY1 = iY1 + 1;
				iY2 = iY2 + 1;
				for (int iXcount = 1; iXcount < 8; iXcount += 2)
				{
					Point lineStart = new Point(iX + iXcount, iY1);
					Point lineEnd = new Point(iX + iXcount, iY2);
					g.DrawLine(darkPen, lineStart, lineEnd);
				}
			}
			// These pens are created here, not taken from the cache, so they are disposed here.
			lightPen.Dispose();
			darkPen.Dispose();
		}

		void IScrollBarRenderer.DrawPage(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
		{
			// Each brush taken from the cache is released after the fill.
			var brush = gdiObjCache.GetSolidBrush(style.BackColor);
			g.FillRectangle(brush, rc);
			gdiObjCache.ReleaseSolidBrush(brush);
		}
		#endregion // IScrollBarRenderer Imp
	}

	#endregion // XSiButtonPainter
}
