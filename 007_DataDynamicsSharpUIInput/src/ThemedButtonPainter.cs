/*
 * Paints a themed button. Back color is adjusted for the draw state, the background and an outset
 * border are drawn, and the image and text go in the style's content rectangle. A 1-pixel focus
 * frame is drawn just inside the border. The border is 2 pixels wide for a focused or default
 * button and 1 pixel otherwise.
 */
using System;
using DataDynamics.SharpUI.Input;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using System.Drawing;
using System.Drawing.Text;

namespace DataDynamics.SharpUI.Input
{
	internal class ThemedButtonPainter : ITextBackgroundRenderer
	{
		DataDynamics.InternalClasses.GDIObjectCache gdiCache;
		UiButton owner = null;
		public ThemedButtonPainter()
		{
			this.gdiCache = ButtonPainter.DefaultGdiCache;
		}
		public ThemedButtonPainter(UiButton control)
		{
			owner = control;
			this.gdiCache = control.GDICache;
		}

		#region ITextBackgroundRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, DataDynamics.Shared.UiStyle style, DrawState drawState)
		{
			Color backColor = ButtonPainter.GetEffectiveBackColor(style,owner);
			Color foreColor = ButtonPainter.GetEffectiveForeColor(style,owner);
			Color borderColor = ContentPainter.ResolveBorderColor(style, foreColor);
			Color lightBorderColor = ColorHelper.GetBorderColor(backColor);

			// Default skin requires custom colors during mouse over
			if( drawState != DrawState.Normal && drawState != DrawState.Disabled )
			{
				// Any state other than Normal or Disabled starts from a very light version of the
				// light border color. Every state except Hot is then lightened one step further.
				backColor = System.Windows.Forms.ControlPaint.LightLight( lightBorderColor );
				
				//Swap Pressed and Hot-Tracking Colors
				if( drawState != DrawState.Hot ) //Pressed
				{
					backColor = System.Windows.Forms.ControlPaint.Light( backColor );
				}
			}

			DataDynamics.Shared.UiStyleInfo info = new DataDynamics.Shared.UiStyleInfo(style);
			Rectangle rcInternal = info.GetContentRectangle(rc);

			DataDynamics.Shared.Drawing draw = new DataDynamics.Shared.Drawing(this.gdiCache);
			// The state-adjusted back color is only used for a plain single-color fill with no
			// image. It is applied to a temporary clone of the style, which is disposed
			// afterwards. Other fills draw the style unchanged, one pixel inside the edge.
			if(style.BackOptions.Style == DataDynamics.Shared.FillStyle.Single && null == style.BackOptions.Image)
			{
				DataDynamics.Shared.UiStyle backStyle = style.Clone() as DataDynamics.Shared.UiStyle;
				backStyle.BackColor = backColor;
				draw.DrawBackground(g, backStyle, rc);
				((DataDynamics.Shared.DisposableObject)backStyle).Dispose();
			}
			else
			{
				draw.DrawBackground(g, style, Rectangle.Inflate(rc, -1, -1));
			}

			int nBorderWidth = (null != this.owner && (this.owner.Focused || this.owner.IsDefault)) ? 2 : 1;
			Pen borderPen = this.gdiCache.GetPen(borderColor, nBorderWidth);
			// The border is drawn from a clone so the caller's style keeps its own border
			// settings.
			DataDynamics.Shared.UiStyle styleCopy = style.Clone() as UiStyle;
			styleCopy.Border.Color = borderColor;
			styleCopy.Border.Width = (short) nBorderWidth;
			styleCopy.Border.Style = DataDynamics.Shared.BorderStyle.OutsetPen;
			draw.DrawBorders(g, styleCopy, rc);
			((DataDynamics.Shared.DisposableObject)styleCopy).Dispose();
			this.gdiCache.ReleasePen(borderPen);

			// Moves the rectangle in to where the focus frame is drawn: 5 pixels in, minus 1 more
			// on the right and bottom so DrawRectangle stays within it.
			rc.Inflate(-5, -5);
			rc.Width -= 1;
			rc.Height -= 1;

			ContentPainter.DrawImage(g, rcInternal, style, -4, this.gdiCache);

			if (null != this.owner && this.owner.Focused)
			{
				Pen p = this.gdiCache.GetPen(lightBorderColor, 1);
				g.DrawRectangle(p, rc);
				this.gdiCache.ReleasePen(p);
			}

			// Draw the text
			if(drawState != DrawState.Disabled)
			{				
				// Text uses the content rectangle taken before the rectangle was shrunk for the
				// focus frame.
				ContentPainter.DrawText(g, owner, rcInternal, s, style);
			}
			else
			{
				ContentPainter.DrawTextFlatOrDisabled(g, owner, rcInternal, s, style, true);
			}
		}

		#endregion
	}
}
