namespace DataDynamics.SharpUI.Input
{
    using System.Windows.Forms;
    using System.Drawing;
    using System.ComponentModel;

    using DataDynamics.Shared;

    [Description("Provides data for the DrawItem event.")]
    public class UiDrawItemEventArgs : DrawItemEventArgs
	{
        private UiStyle crt;

        [Description("Initializes a new instance of the UiDrawItemEventArgs class.")]
        public UiDrawItemEventArgs(Graphics graphics, UiStyle style, Rectangle rect, int index, DrawItemState state) : base(graphics, null, rect, index, state)
		{
			crt = style;
		}

        [Description("Gets the style of the of the item being drawn.")]
        public UiStyle Style
		{
			get { return crt; }
		}

        [Description("Draws the background within the bounds specified in the UiDrawItemEventArgs constructor and with the style.")]
        public override void DrawBackground()
		{
			// With no style there is nothing to paint from, so the background is left untouched.
			if (crt == null)
				return;

			// Hot-lit, selected, disabled and normal states all draw the same style frame.
			if ((State & DrawItemState.HotLight) != 0)
			{
                ButtonPainter.DrawFrameWithDefaultCache(base.Graphics, base.Bounds, crt);
			}
			else if ((State & DrawItemState.Selected) != 0)
			{
                ButtonPainter.DrawFrameWithDefaultCache(base.Graphics, base.Bounds, crt);
			}
			else if ((State & DrawItemState.Disabled) != 0)
			{
                ButtonPainter.DrawFrameWithDefaultCache(base.Graphics, base.Bounds, crt);
			}
			else
			{
                ButtonPainter.DrawFrameWithDefaultCache(base.Graphics, base.Bounds, crt);
			}
		}

        [Description("Draws a focus rectangle within the bounds specified in the UiDrawItemEventArgs constructor.")]
        public override void DrawFocusRectangle()
		{
			if (crt == null)
				return;

			// Selected items get no focus rectangle here.
			if ((State & DrawItemState.Selected) != 0) return;

			// A focus rectangle is drawn only when the style's border is dotted, in the style's
			// fore and back colors.
			if (crt.Border.Style == DataDynamics.Shared.BorderStyle.Dotted)
				ControlPaint.DrawFocusRectangle(base.Graphics, base.Bounds, crt.ForeColor, crt.BackColor);
		}
	}
}
