/*
 * Paints spin and drop-down buttons in a flat, bordered look, with a Flat-style background border.
 * Without a style image, the up and down buttons get a one-pixel solid border around a solid face
 * plus a scroll arrow, and a drop-down button gets a triangle. With an image, only the image is
 * drawn, inset by one pixel and with no face behind it.
 */
using System.Drawing;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using ScrollButton = System.Windows.Forms.ScrollButton;

namespace DataDynamics.SharpUI.Input
{
    internal class BorderedSpinButtonPainter : ISpinButtonRenderer
    {
        private GDIObjectCache cache;

        public BorderedSpinButtonPainter()
        {
            cache = ButtonPainter.DefaultGdiCache;
        }

        public BorderedSpinButtonPainter(GDIObjectCache cache)
        {
            this.cache = cache;
        }

        public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
        {
            ButtonPainter.DrawFlatStyleBorder(g, rc, style, UiFlatStyle.Flat, drawState, cache);
        }

        public void DrawButton(Graphics g, Rectangle rc, UiStyle style, SpinButton spinButton, DrawState drawState)
        {
            if (style.Image == null)
            {
                switch (spinButton)
                {
                    case SpinButton.UpperButton:
                        // The upper face is made one pixel taller, so it extends one pixel down
                        // past the rectangle it was given.
                        rc.Height += 1;
                        DrawButtonFace(g, rc, style.BackColor, style.ForeColor, style.Border.Color, style);
                        ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Up, cache);
                        break;
                    case SpinButton.LowerButton:
                        DrawButtonFace(g, rc, style.BackColor, style.ForeColor, style.Border.Color, style);
                        ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Down, cache);
                        break;
                    default:
                        // Moving X right by the left margin width while shrinking Width by the
                        // same amount keeps the right edge fixed; with a margin of 3, (0,0,15,20)
                        // becomes (3,0,12,20).
                        rc.Width -= style.MarginLeft.Width;
                        rc.X += style.MarginLeft.Width;
                        ButtonPainter.DrawTriangleWithCache(g, rc, style.BackColor, style.ForeColor, style.Border.Color, cache, style);
                        break;
                }
                return;
            }

            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            rc.Inflate(-1, -1);
            drawing.DrawForeground(g, style, rc, "");
        }

        /// <summary>
        /// Draws on a clone of the style with the border forced to one solid pixel in borderColor
        /// and a solid fill, so the caller's style is left unchanged; the clone is disposed after
        /// drawing.
        /// </summary>
        private void DrawButtonFace(Graphics g, Rectangle rect, Color backColor, Color foreColor, Color borderColor, UiStyle buttonStyle)
        {
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing();
            UiStyle faceStyle = buttonStyle.Clone() as UiStyle;
            faceStyle.Border.Width = 1;
            faceStyle.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
            faceStyle.Border.Color = borderColor;
            faceStyle.BackColor = backColor;
            faceStyle.BackOptions.Style = FillStyle.Solid;
            drawing.DrawBackground(g, faceStyle, rect);
            drawing.DrawBorders(g, faceStyle, rect);
            faceStyle.Dispose();
        }
    }
}
