/*
 * Paints a UiButton's face in a bordered look, and UpdateButtonDrawer in UiButton picks this
 * renderer for the Popup flat style. It fills the content area, draws the image, then chooses the
 * borders from the state and the owner's focus. When the owner has focus there is a two-pixel
 * outer border and a focus rectangle. Hot gets a light and dark two-tone border. The pressed
 * (Focused) state takes its border colour from the fore colour and shifts the text by one pixel.
 */
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.Shared;
using DD=DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Draws the background, borders and text of the button.
	/// </summary>
	internal class StandardButtonDrawer : ITextBackgroundRenderer
	{
		private DD.GDIObjectCache gdi;
        private UiButton _owner = null;

		public StandardButtonDrawer()
		{
			gdi = ButtonPainter.DefaultGdiCache;
		}

        public StandardButtonDrawer( UiButton control )
        {
            _owner = control;
            this.gdi= control.GDICache;
        }
	
		#region ITextBackgroundRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, UiStyle style, DrawState drawState)
		{
			Color backColor = ButtonPainter.GetEffectiveBackColor(style,_owner);
			// An empty style border colour falls back to one derived from the back colour. The
			// light and dark tones for the Hot border both come from this first choice.
			Color borderColor = style.Border.Color == Color.Empty
				? ColorHelper.GetBorderColor(backColor)
				: style.Border.Color;
			Color lightColor = ControlPaint.LightLight(borderColor);
			Color darkColor = ColorHelper.GetBorderColor(borderColor);

			UiStyleInfo styleInfo = new UiStyleInfo(style);
			Rectangle rcContent = styleInfo.GetContentRectangle(rc);

			Drawing drawing = new Drawing(gdi);
			drawing.DrawBackground(g, style, Rectangle.Inflate(rcContent, -1, -1));
			ContentPainter.DrawImage(g, rcContent, style, -4, gdi);

			// In the pressed state, only the single and two-pixel borders drawn below use this
			// recoloured border; the Hot two-tone colours were already fixed above.
			if (drawState == DrawState.Focused)
			{
				Color pressedColor = ButtonPainter.GetEffectiveForeColor(style, _owner);
				borderColor = ContentPainter.ResolveBorderColor(style, pressedColor);
			}

			// Outer border of the focused button
			if (_owner != null && _owner.Focused)
			{
				if (drawState == DrawState.Hot)
				{
					ButtonPainter.DrawTwoToneBorderWithWidth(g, rc, 2, Color.Empty, lightColor, darkColor, style);
				}
				else
				{
					ButtonPainter.DrawBorderWithWidth(g, rc, 2, Color.Empty, borderColor, style);
				}
			}

			// Hot draws the two-tone edge only when the owner lacks focus, since a focused Hot
			// button already has its two-tone two-pixel border. Every other case gets a single
			// border.
			if (drawState == DrawState.Hot && (_owner == null || !_owner.Focused))
			{
				ButtonPainter.DrawTwoToneBorder(g, rc, Color.Empty, lightColor, darkColor, style);
			}
			else
			{
				ButtonPainter.DrawSingleBorder(g, rc, Color.Empty, borderColor, style);
			}

			if (_owner != null && _owner.Focused)
			{
				rc.Inflate(-4, -4);
				Color focusColor = ButtonPainter.GetEffectiveForeColor(style, _owner);
				System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, rc, focusColor, backColor);
			}

			if (drawState == DrawState.Focused)
			{
				// The offset comes after the image has been drawn, so only the text moves while
				// the button is pressed.
				rcContent.Offset(1, 1);
			}

			if (drawState == DrawState.Disabled)
			{
				ContentPainter.DrawTextFlatOrDisabled(g,_owner,rcContent,s,style,true);
			}
			else
			{
				ContentPainter.DrawText(g,_owner,rcContent,s,style);
			}
		}
		#endregion
	}
}
