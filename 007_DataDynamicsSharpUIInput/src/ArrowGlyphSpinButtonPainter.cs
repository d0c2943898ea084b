/*
 * Paints spin and drop-down buttons in an Office 2003 look. The background is a flat-style border.
 * Each button is a state-dependent flat face with an up or down scroll arrow, or with the style's
 * image when one is set. PressableSpinButtonPainter hands this painter every up and down button
 * whose state is not Normal.
 */
using System.Drawing;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using ScrollButton = System.Windows.Forms.ScrollButton;

namespace DataDynamics.SharpUI.Input
{
    internal class ArrowGlyphSpinButtonPainter : ISpinButtonRenderer
    {
        /// <summary>
        /// GDI object cache passed to every border, arrow and foreground call; the default
        /// constructor shares ButtonPainter.DefaultGdiCache.
        /// </summary>
        private GDIObjectCache cache;

        public ArrowGlyphSpinButtonPainter()
        {
            cache = ButtonPainter.DefaultGdiCache;
        }

        public ArrowGlyphSpinButtonPainter(GDIObjectCache cache)
        {
            this.cache = cache;
        }

        public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
        {
            ButtonPainter.DrawFlatStyleBorder(g, rc, style, UiFlatStyle.Office2003, drawState, cache);
        }

        public void DrawButton(Graphics g, Rectangle rc, UiStyle style, SpinButton spinButton, DrawState drawState)
        {
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);

            switch (spinButton)
            {
                // The upper button moves down one pixel and loses one pixel from both height and
                // width; for example (0,0,15,10) becomes (0,1,14,9).
                case SpinButton.UpperButton:
                    rc.Y += 1;
                    rc.Height -= 1;
                    rc.Width -= 1;
                    ButtonPainter.DrawFlatFaceByState(g, rc, style.BackColor, drawState, style);
                    if (style.Image == null)
                        ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Up, cache);
                    else
                        drawing.DrawForeground(g, style, rc, "");
                    break;
                // The lower button keeps its top edge and loses one pixel from both height and
                // width.
                case SpinButton.LowerButton:
                    rc.Height -= 1;
                    rc.Width -= 1;
                    ButtonPainter.DrawFlatFaceByState(g, rc, style.BackColor, drawState, style);
                    if (style.Image == null)
                        ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Down, cache);
                    else
                        drawing.DrawForeground(g, style, rc, "");
                    break;
                // Any other button kind is inset by one pixel on every side. Without an image it
                // is drawn as a highlighted down-arrow button; with one it gets a flat face plus
                // the image.
                default:
                    rc.Inflate(-1, -1);
                    if (style.Image == null)
                    {
                        ButtonPainter.DrawArrowButtonHighlighted(g, rc, ArrowGlyph.Down, style.BackColor, style.ForeColor, drawState, style);
                    }
                    else
                    {
                        ButtonPainter.DrawFlatFaceByState(g, rc, style.BackColor, drawState, style);
                        drawing.DrawForeground(g, style, rc, "");
                    }
                    break;
            }
        }
    }
}
