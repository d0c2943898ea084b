/*
 * Supplies owner-draw event data that carries a UiStyle instead of a font, and paints item
 * backgrounds and focus cues from that style. DrawBackground hands the stored graphics, bounds and
 * style to ButtonPainter. DrawFocusRectangle draws a standard focus cue only when the style's
 * border is dotted.
 */
namespace DataDynamics.SharpUI.Input
{
    using System.Windows.Forms;
    using System.Drawing;
    using System.ComponentModel;

    using DataDynamics.Shared;

    [Description("Provides data for the DrawItem event.")]
    public class UiDrawItemEventArgs : DrawItemEventArgs
	{
        private UiStyle itemStyle;

        [Description("Initializes a new instance of the UiDrawItemEventArgs class.")]
        public UiDrawItemEventArgs(Graphics graphics, UiStyle style, Rectangle rect, int index, DrawItemState state) : base(graphics, null, rect, index, state)
		{
			itemStyle = style;
		}

        [Description("Gets the style of the of the item being drawn.")]
        public UiStyle Style
		{
			get { return itemStyle; }
		}

        [Description("Draws the background within the bounds specified in the UiDrawItemEventArgs constructor and with the style.")]
        public override void DrawBackground()
		{
			// With no style, no background is painted.
			if (itemStyle == null)
				return;

			if ((State & DrawItemState.HotLight) != 0)
			{
                ButtonPainter.DrawFrameWithDefaultCache(base.Graphics, base.Bounds, itemStyle);
			}
			else if ((State & DrawItemState.Selected) != 0)
			{
                ButtonPainter.DrawFrameWithDefaultCache(base.Graphics, base.Bounds, itemStyle);
			}
			else if ((State & DrawItemState.Disabled) != 0)
			{
                ButtonPainter.DrawFrameWithDefaultCache(base.Graphics, base.Bounds, itemStyle);
			}
			else
			{
                ButtonPainter.DrawFrameWithDefaultCache(base.Graphics, base.Bounds, itemStyle);
			}
		}

        [Description("Draws a focus rectangle within the bounds specified in the UiDrawItemEventArgs constructor.")]
        public override void DrawFocusRectangle()
		{
			if (itemStyle == null)
				return;

			// Selected items get no focus rectangle.
			if ((State & DrawItemState.Selected) != 0) return;

			// Only a Dotted border style produces the focus cue, which is drawn with the style's
			// fore and back colors.
			if (itemStyle.Border.Style == DataDynamics.Shared.BorderStyle.Dotted)
				ControlPaint.DrawFocusRectangle(base.Graphics, base.Bounds, itemStyle.ForeColor, itemStyle.BackColor);
		}
	}
}
