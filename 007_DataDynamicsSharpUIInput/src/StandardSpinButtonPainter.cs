/*
 * Paints spin and drop-down buttons in a Windows XP look, with a WindowsXP flat-style background
 * border. Each button first gets a frame, and the frame's inner rectangle then holds an up or down
 * scroll arrow, the style's custom text for other buttons, or the style's image when one is set.
 */
using System.Drawing;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using ScrollButton = System.Windows.Forms.ScrollButton;

namespace DataDynamics.SharpUI.Input
{
    internal class StandardSpinButtonPainter : ISpinButtonRenderer
    {
        private GDIObjectCache cache;

        public StandardSpinButtonPainter()
        {
            cache = ButtonPainter.DefaultGdiCache;
        }

        public StandardSpinButtonPainter(GDIObjectCache cache)
        {
            this.cache = cache;
        }

        public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
        {
            ButtonPainter.DrawFlatStyleBorder(g, rc, style, UiFlatStyle.WindowsXP, drawState, cache);
        }

        public void DrawButton(Graphics g, Rectangle rc, UiStyle style, SpinButton spinButton, DrawState drawState)
        {
            // Everything after this call draws inside the content rectangle it returns, not over
            // the frame.
            rc = ButtonPainter.DrawFrameAndGetContent(g, rc, style, cache);

            if (style.Image == null)
            {
                switch (spinButton)
                {
                    case SpinButton.UpperButton:
                        ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Up, cache);
                        break;
                    case SpinButton.LowerButton:
                        ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Down, cache);
                        break;
                    default:
                        // Buttons other than up and down get DrawCustomText with null passed for
                        // the text argument.
                        ButtonPainter.DrawCustomText(g, rc, style, null, cache);
                        break;
                }
                return;
            }

            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            drawing.DrawForeground(g, style, rc, "");
        }
    }
}
