/*
 * Shared static helpers that button painters use for text, images and border color. DrawText and
 * DrawTextFlatOrDisabled build the same StringFormat from the style and control. They fall back to
 * middle-center alignment when the style's alignment is None, and show the accelerator underline
 * for '&' prefixes. Brushes come from ButtonPainter.DefaultGdiCache and are handed back to it
 * after each draw. Callers pass in the content rectangle they want text and images placed in.
 */
using System;
using DataDynamics.SharpUI.Input;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;

using System.Drawing;
using System.Drawing.Text;


namespace DataDynamics.SharpUI.Input
{
	internal sealed class ContentPainter
	{
		internal static void DrawText(Graphics g, UiControlBase control, Rectangle rc, string s, DataDynamics.Shared.UiStyle style)
		{
			try
			{
				DataDynamics.InternalClasses.GDIObjectCache cache = ButtonPainter.DefaultGdiCache;

				Font font = ButtonPainter.GetEffectiveFont(style,control);


				//check for default alignment - none is set, use the General alignment
				Shared.Alignment align = style.TextFormat.TextAlignment == DataDynamics.Shared.Alignment.None ? DataDynamics.Shared.Alignment.MiddleCenter : style.TextFormat.TextAlignment;

				Color foreColor = ButtonPainter.GetEffectiveForeColor(style,control);

				// The brush must be given back to the cache after drawing (see the release below).
				SolidBrush brForeColor = cache.GetSolidBrush(foreColor);
				StringFormat format = ButtonPainter.CreateStringFormat(style,control);

				//enable accelerator handling
				format.HotkeyPrefix = HotkeyPrefix.Show;

				//setup text alignment
				format.Alignment = ButtonPainter.TextAlignToStringAlignment(align);
				format.LineAlignment = ButtonPainter.TextAlignToLineAlignment(align);

				// HotkeyPrefix.Show means "&Save" is drawn as "Save" with an underlined S.
				g.DrawString(s, font,brForeColor,rc,format);
			

				//Free gdi objects
				cache.ReleaseSolidBrush(brForeColor);
			}
			catch( Exception ex )
			{
				throw ex;
			}
		}


		internal static void  DrawTextFlatOrDisabled(Graphics g, UiControlBase control, Rectangle rc, string s, DataDynamics.Shared.UiStyle style, bool flat)
		{
			try
			{
				DataDynamics.InternalClasses.GDIObjectCache cache = ButtonPainter.DefaultGdiCache;
				Font font = ButtonPainter.GetEffectiveFont(style,control);

				//check for default alignment - none is set, use the General alignment
				Shared.Alignment align = style.TextFormat.TextAlignment == DataDynamics.Shared.Alignment.None ? DataDynamics.Shared.Alignment.MiddleCenter : style.TextFormat.TextAlignment;
				StringFormat format = ButtonPainter.CreateStringFormat(style,control);

				//enable accelerator handling
				format.HotkeyPrefix = HotkeyPrefix.Show;

				//setup text alignment
				format.Alignment = ButtonPainter.TextAlignToStringAlignment(align);
				format.LineAlignment = ButtonPainter.TextAlignToLineAlignment(align);

				// When flat is true, text is drawn normally in the effective fore color. When it
				// is false, ControlPaint draws embossed disabled text against the style back
				// color. Every call shown in these painters passes true.
				if(flat)
				{
					Color foreColor = ButtonPainter.GetEffectiveForeColor(style,control);
					SolidBrush brForeColor = cache.GetSolidBrush(foreColor);
					g.DrawString(s, font,brForeColor,rc,format);
				
					//Free gdi objects
					cache.ReleaseSolidBrush(brForeColor);
				}
				else
				{
					System.Windows.Forms.ControlPaint.DrawStringDisabled(g, s, font, style.BackColor, rc, format);;
				}
			}
			catch( Exception ex )
			{
				throw ex;
			}
		}


		internal static void DrawImage(Graphics g, Rectangle rc, DataDynamics.Shared.UiStyle style, int offset, DataDynamics.InternalClasses.GDIObjectCache gdiCache)
		{
			// Does nothing when the style has no image.
			if(null != style.Image)
			{
				Drawing draw = new DataDynamics.Shared.Drawing(gdiCache);
				DataDynamics.Shared.UiStyleInfo styleInfo = new DataDynamics.Shared.UiStyleInfo(style);
				// A negative offset shrinks the rectangle on each side. For example, -4 turns a
				// 100×30 rectangle into 92×22.
				if(0 != offset)
					rc.Inflate(offset, offset);
				draw.DrawForeground(g, style, rc, null);
			}
		}

		/// <summary>
		/// Chooses the border color: the style's border color if set, otherwise the style's fore
		/// color, otherwise defaultColor.
		/// </summary>
		internal static Color ResolveBorderColor(DataDynamics.Shared.UiStyle style, Color defaultColor)
		{
			if(style.Border.Color != Color.Empty)
				return style.Border.Color;
			else if(style.ForeColor != Color.Empty)
				return style.ForeColor;
			else
				return defaultColor;
		}
	}
}
