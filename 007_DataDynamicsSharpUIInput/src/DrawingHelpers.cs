/*
 * Paints the text and check glyph area of check boxes and radio buttons, and supplies per-state
 * default style values for them. DrawItemText is the entry point: it draws the style's frame,
 * narrows to the content area, then hands off to DrawDisabledText or DrawTextWithFocus. Both text
 * paths call GetTextRectangle, which uses GetImageAlignment to reserve room beside the text for
 * the check glyph or style image. Brushes come from ButtonPainter's shared GDI cache and are
 * released after each draw. AlignImageRectangle and DrawCheckMark place and draw the glyph itself.
 */
using System;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Design;

using System.Windows.Forms;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	//
	//Contains helper functions
	//
#pragma warning disable 618

	#region CheckBoxAux
	internal sealed class DrawingHelpers
	{
		/// <summary>
		/// Places a box of the given size inside clientRect; Left and Top alignments keep the
		/// client's left or top edge. Math.Max stops the box from starting before the client's edge
		/// when it is larger than the client. Example: client (0,0,100,20), size 16x16, MiddleRight
		/// gives left = 100-16 = 84 and top = 0+(10-8) = 2. With width 120 and a Center alignment,
		/// left would be -10 and is clamped to 0.
		/// </summary>
		internal static Rectangle AlignImageRectangle(Rectangle clientRect,Size size,ImageAlignment imageAligment)
		{
			int top = clientRect.Top;
			int left = clientRect.Left;
			switch(imageAligment)
			{
				case ImageAlignment.TopCenter:
				case ImageAlignment.MiddleCenter:
				case ImageAlignment.BottomCenter:
					left = Math.Max(left,clientRect.Left + (clientRect.Width/2 - size.Width/2));
					break;
				case ImageAlignment.TopRight:
				case ImageAlignment.MiddleRight:
				case ImageAlignment.BottomRight:
					left = Math.Max(left,clientRect.Right-size.Width);
					break;
			}
			switch(imageAligment)
			{
				case ImageAlignment.MiddleLeft:
				case ImageAlignment.MiddleCenter:
				case ImageAlignment.MiddleRight:
					top = Math.Max(top,clientRect.Top + (clientRect.Height/2 - size.Height/2));
					break;
				case ImageAlignment.BottomLeft:
				case ImageAlignment.BottomCenter:
				case ImageAlignment.BottomRight:
					top = Math.Max(top,clientRect.Bottom-size.Height);
					break;
			}
			return new Rectangle(left,top,size.Width,size.Height);
		}

#region CheckBox
		/// <summary>
		/// Draws check-sign.
		/// </summary>
		/// <param name="g">The graphics device.</param>
		/// <param name="rect">A rectangle that specifies the coordinates of the rectangle where check-sign must be drawed.</param>
		/// <param name="color">A color for check-sign drawing. Check-sign always draws bold.</param>
		internal static void DrawCheckMark(System.Drawing.Graphics g,System.Drawing.Rectangle rect,System.Drawing.Color color) 
		{
			// Polyline of a tick relative to rect: down-right from (2,5) to (4,7), then up-right
			// to (8,3).
			Point[] triangle = 
				{
					new Point(rect.Left + 2,rect.Top + 5),
					new Point(rect.Left + 4,rect.Top + 7),
					new Point(rect.Left + 8,rect.Top + 3)
				};

			// Color.Empty falls back to black.
			Pen pen = new Pen(color==Color.Empty?Color.Black:color);
			g.DrawLines(pen, triangle);
			
			// The tick is drawn three times, each one pixel lower, which gives a stroke three
			// pixels thick.
			for (int i = 0; i < 3; i++) 
			{
				triangle[i].Y += 1;
			}
			g.DrawLines(pen, triangle);

			for (int i = 0; i < 3; i++) 
			{
				triangle[i].Y += 1;
			}
			g.DrawLines(pen, triangle);

			pen.Dispose();
		}
#endregion

		/// <summary>
		/// Reserves a strip for the glyph or image on the side the glyph is aligned to. The strip
		/// is at least 16 pixels, widened to the wider of style.Image and style.BackOptions.Image.
		/// Example: a 24-pixel image and rc (0,0,100,20) with a Near alignment give (24,0,76,20);
		/// Far gives (0,0,76,20); Center leaves rc unchanged.
		/// </summary>
		internal static Rectangle GetTextRectangle(Graphics g,Rectangle rc,string s,Font font,UiStyle style,UiControlBase control)
		{
			ImageAlignment imgAlign = GetImageAlignment(control);
			StringAlignment sa = ButtonPainter.ImageAlignToStringAlignment(imgAlign);
			Rectangle realRect = new Rectangle(rc.Location,rc.Size);
			int imageOffset  = 16;
			if(style!=null)
			{
				if(style.Image!=null || style.BackOptions.Image!=null)
				{
					imageOffset = Math.Max(imageOffset,style.Image!=null?style.Image.Width:0);
					imageOffset = Math.Max(imageOffset,style.BackOptions.Image!=null?style.BackOptions.Image.Width:0);
				}
			}
			if(sa == StringAlignment.Near)
			{
				realRect.X += imageOffset;
				realRect.Width -= imageOffset;
			}
			else
			{
				if(sa == StringAlignment.Far)
				{
					realRect.Width -= imageOffset;
				}
			}
			return realRect;
		}
		
		/// <summary>
		/// Draws the string.
		/// </summary>
		internal static void DrawTextWithFocus(Graphics g,UiControlBase control,Rectangle rc,string s,UiStyle style)
		{
			// control must be non-null: its font, colors and Focused are read.
			try
			{
				var gdiCache = ButtonPainter.DefaultGdiCache;
				Font font = ButtonPainter.GetEffectiveFont(style,control);
				Rectangle realRect = GetTextRectangle( g, rc, s, font, style, control );
				Color clr = ButtonPainter.GetEffectiveForeColor(style,control);
				SolidBrush textBrush = gdiCache.GetSolidBrush(clr);
				StringFormat sflags = ButtonPainter.CreateStringFormat(style,control);
				// A null style, or an alignment of NoAlignment, falls back to MiddleLeft.
				Alignment talign = style==null||style.TextFormat.TextAlignment==Alignment.NoAlignment?Alignment.MiddleLeft:style.TextFormat.TextAlignment;
				sflags.Alignment = ButtonPainter.TextAlignToStringAlignment(talign);
				sflags.LineAlignment = ButtonPainter.TextAlignToLineAlignment(talign);
				// Show renders the ampersand hotkey prefix as an underline.
				sflags.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
				g.DrawString(s,font,textBrush,realRect,sflags);
				// The focus rectangle is fitted to the measured text, placed with the same
				// alignment as the text, rather than to the whole text area.
				if(control.Focused)
				{
					SizeF sz = new SizeF(realRect.Size);
					SizeF fsz = g.MeasureString(s,font,sz,sflags);
					Rectangle clientRect = ButtonPainter.AlignSizeToText(realRect,Size.Ceiling(fsz),talign);
					Color backColor = ButtonPainter.GetEffectiveBackColor(style,control);
					ControlPaint.DrawFocusRectangle(g,clientRect,clr,backColor);
				}
				gdiCache.ReleaseSolidBrush(textBrush);
			}
			catch(Exception exc)
			{
				throw exc;
			}
		}

		/// <summary>
		/// Draws the string.
		/// </summary>
		internal static void DrawDisabledText(Graphics g,UiControlBase control,Rectangle rc,string s,UiStyle style,bool flat)
		{
			try
			{
				var gdiCache = ButtonPainter.DefaultGdiCache;
				Font font = ButtonPainter.GetEffectiveFont(style,control);
				Rectangle realRect = GetTextRectangle( g, rc, s, font, style, control );
				// Without a style a default StringFormat is used, centred vertically so the text
				// lines up with the glyph.
				StringFormat format = style==null ? new StringFormat() : ButtonPainter.CreateStringFormat(style,control);
				if(style == null)
				{
					format.LineAlignment = StringAlignment.Center;
				}
				format.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
				// Disabled text uses the style's fore color if one is set, otherwise ControlDark.
				Color clr = (style==null || style.ForeColor == Color.Empty) ? SystemColors.ControlDark : style.ForeColor;
				SolidBrush textBrush = gdiCache.GetSolidBrush(clr);
				g.DrawString(s,font,textBrush,realRect,format);
				gdiCache.ReleaseSolidBrush(textBrush);
			}
			catch(Exception exc)
			{
				throw exc;
			}
		}

		//
		//gets image align
		//
		internal static ImageAlignment GetImageAlignment(UiControlBase control)
		{
			// The glyph side comes from CheckAlign on check boxes and radio buttons; any other
			// control, or null, gets MiddleLeft.
			if(control!=null && control is UiCheckBox)
			{
				UiCheckBox cb = (UiCheckBox)control;
				return ButtonPainter.ContentToImageAlignment(cb.CheckAlign);
			}
			else if(control!=null && control is UiRadioButton)
			{
				UiRadioButton rb = (UiRadioButton)control;
				return ButtonPainter.ContentToImageAlignment(rb.CheckAlign);
			}
			return ImageAlignment.MiddleLeft;
		}

		/// <summary>
		/// An explicit style alignment wins over the control's TextAlign; anything other than a
		/// check box or radio button falls back to MiddleLeft.
		/// </summary>
		internal static Alignment GetTextAlignment(UiControlBase control,UiStyle style)
		{
			if(style != null && style.TextFormat.TextAlignment != Alignment.NoAlignment)
			{
				return style.TextFormat.TextAlignment;
			}

			if(control!=null && control is UiCheckBox)
			{
				UiCheckBox cb = (UiCheckBox)control;
				return ButtonPainter.ContentToTextAlignment(cb.TextAlign);
			}
			else if(control!=null && control is UiRadioButton)
			{
				UiRadioButton rb = (UiRadioButton)control;
				return ButtonPainter.ContentToTextAlignment(rb.TextAlign);
			}
			return Alignment.MiddleLeft;
		}
		
		internal static void DrawStyledBackground(Graphics g,Rectangle rect,Color backColor,Color borderColor,Brush br,UiStyle style)
		{
			// The style is cloned so overriding the border and back colors leaves the caller's
			// style untouched; style must be non-null. The clone is disposed after drawing.
			UiStyle st = (UiStyle)style.Clone();
			st.Border.Color = borderColor;
			st.BackColor = backColor;
			Drawing dr = new Drawing();
			dr.DrawBackground(g,st,rect);
			dr.DrawBorders(g,st,rect);
			st.Dispose();	
		}
		
		/// <summary>
		/// Normal sets the full base look (flat black 1-pixel border, solid white fill, black
		/// text). Hot changes only the back color, and Disabled grays the border and text. Focused
		/// and other states are left as they are.
		/// </summary>
		internal static void ApplyDefaultStyle(UiStyle style,DrawState drawState)
		{
			switch(drawState)
			{
				case DrawState.Normal:
					style.Border.Style = DataDynamics.Shared.BorderStyle.Flat;
					style.BackOptions.Style = FillStyle.Solid;
					style.ForeColor = Color.Black;
					style.BackColor = Color.White;
					style.Border.Color = Color.Black;
					style.Border.Width = 1;
					break;
				case DrawState.Hot:
					style.BackColor = Color.FromArgb(229,229,229);
					break;
				case DrawState.Disabled:
					style.Border.Color = SystemColors.ControlDark;
					style.ForeColor =  SystemColors.ControlDark;
					break;
				case DrawState.Focused:
					break;
				default:
					break;
			}
		}
		
		/// <summary>
		/// A checked box shows TrueText and an unchecked one shows FalseText when these are
		/// non-empty. Indeterminate, or an empty override, falls back to the control's Text. style
		/// must be non-null.
		/// </summary>
		internal static string GetCheckBoxText(UiCheckBox checkBox,UiStyle style)
		{
			if(checkBox.CheckState == CheckState.Checked)
			{
				if( style.TextFormat.TrueText!=null && style.TextFormat.TrueText.Length>0)
					return style.TextFormat.TrueText;
			}
			else if(checkBox.CheckState == CheckState.Unchecked)
			{
				if( style.TextFormat.FalseText!=null && style.TextFormat.FalseText.Length>0)
					return style.TextFormat.FalseText;
			}
			return checkBox.Text;
		}

		internal static void DrawItemText(Graphics g,Rectangle rc,string s,UiStyle style,DrawState drawState,UiControlBase control)
		{
			// With a style, the frame is drawn first and rc is replaced by the style's content
			// rectangle inside it.
			if(style != null)
			{
				var gdiCache = ButtonPainter.DefaultGdiCache;
				ButtonPainter.DrawFrameAndGetContent(g,rc,style,gdiCache);
				UiStyleInfo info = new UiStyleInfo(style);
				rc = info.GetContentRectangle(rc);
			}
			// Shrinks the area by one pixel on each side before drawing text.
			rc.Inflate(-1,-1);
			if(drawState == DrawState.Disabled)
			{
				DrawDisabledText(g,control,rc,s,style,true);
			}
			else
			{
				DrawTextWithFocus(g,control,rc,s,style);
			}
		}
	}
	#endregion
}
