/*
 * Five ICheckBoxRenderer implementations draw the round selector of a radio button in different
 * looks, and RadioButtonDrawing holds the geometry they share. Each painter draws text and
 * background through DrawingHelpers.DrawItemText. In DrawCheckBox, each places a 13 by 13 cell (or
 * the image's size) inside the given rectangle with AlignImageRect, using the alignment
 * GetImageAlignment reads from the owning control. Painters built with a control use that
 * control's GDI cache; parameterless ones use ButtonPainter.DefaultGdiCache and leave owner null,
 * so the alignment becomes MiddleLeft. ControlStringsProvider looks up localized strings in an
 * embedded resource.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using System.Globalization;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.SharpUI.Input;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Draws the style's images when it has them, otherwise a polygon outline whose width comes
	/// from the style.
	/// </summary>
	internal class StandardRadioPainter : ICheckBoxRenderer
	{
		private GDIObjectCache cache;
		/// <summary>
		/// Null when built with the parameterless constructor; GetImageAlignment then returns
		/// MiddleLeft.
		/// </summary>
		private UiControlBase owner;

		public StandardRadioPainter()
		{
			cache = ButtonPainter.DefaultGdiCache;
		}

		public StandardRadioPainter(UiControlBase control)
		{
			owner = control;
			cache = control.GDICache;
		}

		public void DrawBackground(Graphics g, Rectangle rc,
			string s, UiStyle style, DrawState drawState)
		{
			DrawingHelpers.DrawItemText(g, rc, s, style, drawState, owner);
		}

		public void DrawCheckBox(Graphics g, Rectangle rc, UiStyle style,
			Color backColor, CheckState checkState, DrawState drawState)
		{
			// Default cell size; when an image is set, the cell takes the image's own pixel size
			// instead.
			Size checkSignSize = new Size(13, 13);
			ImageAlignment align = RadioButtonDrawing.GetImageAlignment(owner, style);
			// Unchecked takes the style's back image, and any other state (checked or
			// indeterminate) takes the main image, so one style carries both pictures.
			Image chekImage = checkState == CheckState.Unchecked
				? style.BackOptions.Image
				: style.Image;

			Rectangle chekRect;
			if (chekImage != null)
			{
				checkSignSize = new Size(chekImage.Width, chekImage.Height);
				chekRect = RadioButtonDrawing.AlignImageRect(rc, checkSignSize, align);
				g.DrawImage(chekImage, chekRect);
			}
			else
			{
				// With no image the outline width comes from the style, clamped to 1..4 inside
				// DrawBorder.
				chekRect = RadioButtonDrawing.AlignImageRect(rc, checkSignSize, align);
				RadioButtonDrawing.DrawBorder(g, chekRect,
					checkState != CheckState.Unchecked, style, cache);
			}
		}
	}
	/// <summary>
	/// Always a 1-pixel polygon in the style's border color, whatever the images or draw state.
	/// </summary>
	internal class FlatRadioPainter : ICheckBoxRenderer
	{
		private GDIObjectCache cache;
		private UiControlBase owner;

		public FlatRadioPainter()
		{
			cache = ButtonPainter.DefaultGdiCache;
		}

		public FlatRadioPainter(UiControlBase control)
		{
			owner = control;
			cache = control.GDICache;
		}

		public void DrawBackground(Graphics g, Rectangle rc,
			string s, UiStyle style, DrawState drawState)
		{
			DrawingHelpers.DrawItemText(g, rc, s, style, drawState, owner);
		}

		public void DrawCheckBox(Graphics g, Rectangle rc, UiStyle style,
			Color backColor, CheckState checkState, DrawState drawState)
		{
			ImageAlignment align = RadioButtonDrawing.GetImageAlignment(owner, style);
			Rectangle chekRect = RadioButtonDrawing.AlignImageRect(rc, new Size(13, 13), align);

			RadioButtonDrawing.DrawBorderPolygon(g, chekRect,
				checkState != CheckState.Unchecked,
				style, style.Border.Color, 1, cache);
		}
	}
	/// <summary>
	/// Raised drawing on hover or focus, flat polygon in normal or disabled states.
	/// </summary>
	internal class PopupRadioPainter : ICheckBoxRenderer
	{
		private GDIObjectCache cache;
		private UiControlBase owner;

		public PopupRadioPainter()
		{
			cache = ButtonPainter.DefaultGdiCache;
		}

		public PopupRadioPainter(UiControlBase control)
		{
			owner = control;
			cache = control.GDICache;
		}

		public void DrawBackground(Graphics g, Rectangle rc,
			string s, UiStyle style, DrawState drawState)
		{
			DrawingHelpers.DrawItemText(g, rc, s, style, drawState, owner);
		}

		public void DrawCheckBox(Graphics g, Rectangle rc, UiStyle style,
			Color backColor, CheckState checkState, DrawState drawState)
		{
			ImageAlignment align = RadioButtonDrawing.GetImageAlignment(owner, style);
			Rectangle checkRect = RadioButtonDrawing.AlignImageRect(rc, new Size(13, 13), align);

			// A Color.Empty background falls back to SystemColors.Control, so the derived border
			// color comes from a real color.
			backColor = backColor == Color.Empty ? SystemColors.Control : backColor;

			Color borderColor = ColorHelper.GetBorderColor(backColor);
			Color hiliteColor = ControlPaint.LightLight(backColor);
			DrawState ds_ = drawState;

			// Focused and Hot share the raised drawing; Normal and Disabled share the flat one;
			// any other state draws no selector.
			switch (ds_)
			{
				case DrawState.Focused :
				case DrawState.Hot  :
                    // style.BackColor is the base color from which the border, highlight and
                    // shadow pens are derived.
                    DrawHotRadio(g, checkRect, style, style.BackColor,
                        checkState != CheckState.Unchecked);
					break;
				case DrawState.Normal:
				case DrawState.Disabled:
					RadioButtonDrawing.DrawBorderPolygon(g, checkRect,
						checkState != CheckState.Unchecked,
						style, borderColor, 1, cache);
					break;
				default : break;
			}
		}

		/// <summary>
		/// Fills the inner polygon with the style frame through a clip, then strokes three outlines
		/// and finally the dot.
		/// </summary>
		private void DrawHotRadio(Graphics g, Rectangle rect, UiStyle style,
			Color borderColor, bool checkState)
		{
			Color fillColor = style.ForeColor;
			Pen borderPen = cache.GetPen(borderColor, 1f);
			Pen penHilite = cache.GetPen(ControlPaint.LightLight(borderColor), 1f);
			Pen penShadow = cache.GetPen(ColorHelper.GetBorderColor(borderColor), 1f);

			int x = rect.Left;
			int y = rect.Top;
			// Inner outline, one pixel inside the outline DrawBorderPolygon uses; it also serves
			// as the clip shape for the fill.
			Point[] rectPoints = new[]{new	Point(x + 5, y + 1),
										  new Point(x + 8, y + 1),
										  new Point(x + 9, y + 2),
										  new Point(x + 10, y + 3),
										  new Point(x + 11, y + 4),
										  new Point(x + 11, y + 7),
										  new Point(x + 10, y + 8),
										  new Point(x + 9, y + 9),
										  new Point(x + 8, y + 10),
										  new Point(x + 5, y + 10),
										  new Point(x + 4, y + 9),
										  new Point(x + 3, y + 8),
										  new Point(x + 2, y + 7),
										  new Point(x + 2, y + 4),
										  new Point(x + 3, y + 3),
										  new Point(x + 4, y + 2),
									  };
			Point[] shadePoints = new[]{new Point(x + 11, y + 2),
											new Point(x + 11, y + 3),
											new Point(x + 12, y + 4),
											new Point(x + 12, y + 7),
											new Point(x + 11, y + 8),
											new Point(x + 11, y + 9),
											new Point(x + 11, y + 9),
											new Point(x + 10, y + 10),
											new Point(x + 9, y + 10),
											new Point(x + 8, y + 11),
											new Point(x + 5, y + 11),
											new Point(x + 4, y + 10),
											new Point(x + 3, y + 10),
										};
			Point[] hiColorPoints = new[] {new Point(x + 5, y),
											   new Point(x + 8, y),
											   new Point(x + 9, y + 1),
											   new Point(x + 10, y + 1),
											   new Point(x + 11, y + 2),
											   new Point(x + 11, y + 3),
											   new Point(x + 12, y + 4),
											   new Point(x + 12, y + 7),
											   new Point(x + 11, y + 8),
											   new Point(x + 11, y + 9),
											   new Point(x + 11, y + 9),
											   new Point(x + 10, y + 10),
											   new Point(x + 9, y + 10),
											   new Point(x + 8, y + 11),
											   new Point(x + 5, y + 11),
											   new Point(x + 4, y + 10),
											   new Point(x + 3, y + 10),
											   new Point(x + 2, y + 9),
											   new Point(x + 2, y + 8),
											   new Point(x + 1, y + 7),
											   new Point(x + 1, y + 4),
											   new Point(x + 2, y + 3),
											   new Point(x + 2, y + 2),
											   new Point(x + 3, y + 1),
											   new Point(x + 4, y + 1)
										   };

			// The clip is saved and restored before the outlines, so only the frame fill is
			// confined to the polygon and the outer lines are not cut.
			Region c = g.Clip;
			GraphicsPath path = new GraphicsPath();
			path.AddPolygon(rectPoints);
			g.Clip = new Region(path);
			ButtonPainter.DrawFrameAndGetContent(g, rect, style, cache);
			g.Clip = c;

			// DrawLines leaves each outline open: the last point is not joined back to the first,
			// unlike DrawPolygon.
			g.DrawLines(borderPen, rectPoints);
			g.DrawLines(penShadow, hiColorPoints);
			g.DrawLines(penHilite, shadePoints);

			cache.ReleasePen(penHilite);
			cache.ReleasePen(penShadow);
			cache.ReleasePen(borderPen);

			// The dot is drawn last so it sits on top of the fill and outlines.
			if (checkState)
			{
				RadioButtonDrawing.DrawCheckMark(g, rect, fillColor);
			}
		}
	}
	/// <summary>
	/// Draws the WinForms ControlPaint radio button, then overlays this library's own dot.
	/// </summary>
	internal class SystemRadioPainter : ICheckBoxRenderer
	{
		private GDIObjectCache cache;
		private UiControlBase owner;

		public SystemRadioPainter()
		{
			cache = ButtonPainter.DefaultGdiCache;
		}

		public SystemRadioPainter(UiControlBase control)
		{
			owner = control;
			cache = control.GDICache;
		}

		public void DrawBackground(Graphics g, Rectangle rc,
			string s, UiStyle style, DrawState drawState)
		{
			DrawingHelpers.DrawItemText(g, rc, s, style, drawState, owner);
		}

		public void DrawCheckBox(Graphics g, Rectangle rc, UiStyle style,
			Color backColor, CheckState checkState, DrawState drawState)
		{
			ImageAlignment align = RadioButtonDrawing.GetImageAlignment(owner, style);
			Rectangle checkRect = RadioButtonDrawing.AlignImageRect(rc, new Size(13, 13), align);

			// Any state other than Unchecked maps to ButtonState.Checked.
			ButtonState bs = checkState == CheckState.Unchecked
				? ButtonState.Normal : ButtonState.Checked;

			// Disabled and Focused both add Inactive, so a focused button is drawn greyed like a
			// disabled one.
			if (drawState == DrawState.Disabled
				|| drawState == DrawState.Focused)
			{
				bs |= ButtonState.Inactive;
			}

			ControlPaint.DrawRadioButton(g, checkRect, bs);

			if (checkState != CheckState.Unchecked)
			{
                // Dot in WindowText color, drawn over the glyph ControlPaint produced.
                RadioButtonDrawing.DrawCheckMark(g, checkRect, SystemColors.WindowText);
			}
		}
	}
	/// <summary>
	/// Passes a null window handle to XPThemes, along with both the selector cell and the full
	/// rectangle rc.
	/// </summary>
	internal class ThemedRadioPainter : ICheckBoxRenderer
	{
		private UiControlBase owner;
		/// <summary>
		/// Each painter instance owns its own XPThemes object.
		/// </summary>
		private XPThemes themes = new XPThemes();

		public ThemedRadioPainter()
		{
		}

		public ThemedRadioPainter(UiControlBase control)
		{
			owner = control;
		}

		public void DrawBackground(Graphics g, Rectangle rc,
			string s, UiStyle style, DrawState drawState)
		{
			DrawingHelpers.DrawItemText(g, rc, s, style, drawState, owner);
		}

		public void DrawCheckBox(Graphics g, Rectangle rc, UiStyle style,
			Color backColor, CheckState checkState, DrawState drawState)
		{
			ImageAlignment align = RadioButtonDrawing.GetImageAlignment(owner, style);
			Rectangle checkRect = RadioButtonDrawing.AlignImageRect(rc, new Size(13, 13), align);
			themes.DrawRadioButton(IntPtr.Zero, g, checkRect, rc,
				GetRadioButtonState(checkState != CheckState.Unchecked, drawState));
		}

		private NativeMethods.RadioButtonState GetRadioButtonState(bool checkState,
			DrawState drawState)
		{
			// Base value is 5 when checked and 1 when not; Focused adds 2, Hot 1, Disabled 3,
			// Normal nothing. Example: checked and hot gives 6, unchecked and disabled gives 4;
			// the sum is cast straight to NativeMethods.RadioButtonState.
			int res = checkState ? 5 : 1;

			if (drawState == DrawState.Focused)
			{
				res += 2;
			}
			else if (drawState == DrawState.Hot)
				res += 1;
			else if (drawState == DrawState.Disabled)
			{
				res += 3;
			}

			return  (NativeMethods.RadioButtonState)res;
		}
	}

	/// <summary>
	/// Static helpers shared by the painters for placing the cell and drawing the outline and dot.
	/// </summary>
	internal sealed class RadioButtonDrawing
	{
        /// <summary>
        /// The cell starts at the client rect's left and top; center or right columns and middle or
        /// bottom rows move it. Math.Max keeps it from starting left of or above the rect when it
        /// is bigger. Example: client (0,0,100,24), size 13x13, MiddleLeft gives x=0 and y=max(0,
        /// 12-6)=6.
        /// </summary>
        internal static Rectangle AlignImageRect(Rectangle clientRect, Size size,
        ImageAlignment imageAligment)
		{
			int y = clientRect.Top;
			int x = clientRect.Left;

			switch (imageAligment)
			{
				case ImageAlignment.MiddleCenter :
				case ImageAlignment.TopCenter :
				case ImageAlignment.BottomCenter :
					// Integer halves: a width of 100 with a 13-wide cell gives 50 - 6 = 44.
					x = Math.Max(x, clientRect.Left + (clientRect.Width / 2 - size.Width / 2));
					break;
				case ImageAlignment.MiddleRight :
				case ImageAlignment.TopRight :
				case ImageAlignment.BottomRight :
					x = Math.Max(x, clientRect.Right - size.Width);
					break;
			}

			switch(imageAligment)
			{
				case ImageAlignment.MiddleCenter :
				case ImageAlignment.MiddleLeft :
				case ImageAlignment.MiddleRight :
					y = Math.Max(y, clientRect.Top + (clientRect.Height / 2 - size.Height / 2));
					break;
				case ImageAlignment.BottomLeft :
				case ImageAlignment.BottomCenter :
				case ImageAlignment.BottomRight :
					y = Math.Max(y, clientRect.Bottom - size.Height);
					break;
			}

			return new Rectangle(x, y, size.Width, size.Height);
		}

		internal static void DrawBorder(Graphics g, Rectangle rect,
			bool status, UiStyle style, GDIObjectCache cashe)
		{
			// Clamps the style's border width into 1..4; for example 0 becomes 1 and 7 becomes 4.
			int szBorder = Math.Min(Math.Max((int)style.Border.Width, 1), 4);
			DrawBorderPolygon(g, rect, status, style, style.Border.Color, szBorder, cashe);
		}

		/// <summary>
		/// Outer outline of 25 points, roughly a 12 by 12 circle starting at the cell's origin.
		/// </summary>
		internal static void DrawBorderPolygon(Graphics g, Rectangle rect, bool status,
			UiStyle style, Color borderColor, int borderWidth, GDIObjectCache cashe)
		{
			Pen borderPen = cashe.GetPen(borderColor, borderWidth);

			int x = rect.Left;
			int y = rect.Top;
			Point[] rectPoints = new[]{new	Point(x + 5, y),
										  new Point(x + 8, y),
										  new Point(x + 9, y + 1),
										  new Point(x + 10, y + 1),
										  new Point(x + 11, y + 2),
										  new Point(x + 11, y + 3),
										  new Point(x + 12, y + 4),
										  new Point(x + 12, y + 7),
										  new Point(x + 11, y + 8),
										  new Point(x + 11, y + 9),
										  new Point(x + 11, y + 9),
										  new Point(x + 10, y + 10),
										  new Point(x + 9, y + 10),
										  new Point(x + 8, y + 11),
										  new Point(x + 5, y + 11),
										  new Point(x + 4, y + 10),
										  new Point(x + 3, y + 10),
										  new Point(x + 2, y + 9),
										  new Point(x + 2, y + 8),
										  new Point(x + 1, y + 7),
										  new Point(x + 1, y + 4),
										  new Point(x + 2, y + 3),
										  new Point(x + 2, y + 2),
										  new Point(x + 3, y + 1),
										  new Point(x + 4, y + 1)
									  };
			Region c = g.Clip;
			GraphicsPath path = new GraphicsPath();
			path.AddPolygon(rectPoints);
			g.Clip = new Region(path);
			// The frame rectangle is inflated by borderWidth+2 on every side, so the clipped
			// circle lies well inside the frame's bounds.
			ButtonPainter.DrawFrameAndGetContent(g, Rectangle.Inflate(rect, borderWidth+2, borderWidth+2), style, cashe);
			g.Clip = c;
			// DrawPolygon closes the shape back to the first point, unlike the open DrawLines
			// outlines in the hot drawing.
			g.DrawPolygon(borderPen, rectPoints);
			cashe.ReleasePen(borderPen);

			if (status)
			{
				// status true means selected; the dot uses the style's fore color.
				DrawCheckMark(g, rect, style.ForeColor);
			}
		}

		/// <summary>
		/// The dot is a plus of two filled rectangles relative to the cell: a vertical 2x4 at (6,4)
		/// and a horizontal 4x2 at (5,5). The brush is created and disposed on each call rather
		/// than taken from the cache.
		/// </summary>
		internal static void DrawCheckMark(Graphics g, Rectangle rect, Color color)
		{
			SolidBrush brush = new SolidBrush(color);
			Rectangle markRectVer = new Rectangle(rect.Left + 6, rect.Top + 4, 2, 4);
			Rectangle markRectHor = new Rectangle(rect.Left + 5, rect.Top + 5, 4, 2);
			
			g.FillRectangle(brush, markRectVer);
			g.FillRectangle(brush, markRectHor);

			brush.Dispose();			
		}

        /// <summary>
        /// Only a UiRadioButton owner supplies an alignment, its CheckAlign converted by
        /// ButtonPainter; any other control, or null, gets MiddleLeft.
        /// </summary>
        internal static ImageAlignment
            GetImageAlignment(UiControlBase control, UiStyle style)
        {
            if (control is UiRadioButton)
            {
                UiRadioButton rb = (UiRadioButton)control;
                return ButtonPainter.ContentToImageAlignment(rb.CheckAlign);
            }

            return ImageAlignment.MiddleLeft;
        }
	}

	/// <summary>
	/// Reads strings from the ControlsStrings resource embedded in the executing assembly.
	/// </summary>
	internal sealed class ControlStringsProvider
	{
		public ControlStringsProvider()
		{
			resourceManager = new ResourceManager(
				"DataDynamics.SharpUI.Input.Resources.ControlsStrings",
				Assembly.GetExecutingAssembly()
				);
		}

		public string GetLocalizedString(string name)
		{
			// Lookups follow the current thread culture; ResourceManager.GetString returns null
			// when the name is absent.
			return resourceManager.GetString(name, CultureInfo.CurrentCulture);
		}

		private ResourceManager resourceManager;
	}
}
