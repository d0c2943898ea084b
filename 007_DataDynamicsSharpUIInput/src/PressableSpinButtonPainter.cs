/*
 * Paints spin and drop-down buttons in a pop-up look that changes with state. In the Normal state,
 * the up and down buttons get a solid face with a one-pixel border and a scroll arrow, or the
 * style's image. In any other state they are handed to an ArrowGlyphSpinButtonPainter built on the
 * same cache. The drop-down button draws a plain triangle when Normal or Disabled, and a
 * highlighted arrow button, inset by one pixel, when Focused or Hot.
 */
using System.Drawing;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using ScrollButton = System.Windows.Forms.ScrollButton;

namespace DataDynamics.SharpUI.Input
{
    internal class PressableSpinButtonPainter : ISpinButtonRenderer
    {
        private GDIObjectCache cache;
        /// <summary>
        /// Painter for the up and down buttons outside the Normal state; it shares this painter's
        /// cache.
        /// </summary>
        private ISpinButtonRenderer pressedRenderer;

        public PressableSpinButtonPainter()
        {
            cache = ButtonPainter.DefaultGdiCache;
            pressedRenderer = new ArrowGlyphSpinButtonPainter(cache);
        }

        public PressableSpinButtonPainter(GDIObjectCache cache)
        {
            this.cache = cache;
            pressedRenderer = new ArrowGlyphSpinButtonPainter(cache);
        }

        public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
        {
            ButtonPainter.DrawFlatStyleBorder(g, rc, style, UiFlatStyle.Popup, drawState, cache);
        }

        public void DrawButton(Graphics g, Rectangle rc, UiStyle style, SpinButton spinButton, DrawState drawState)
        {
            // Used here only for the image in the Normal state; the delegated painter makes its
            // own.
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);

            switch (spinButton)
            {
                case SpinButton.UpperButton:
                    if (drawState == DrawState.Normal)
                    {
                        // In the Normal state the upper face grows one pixel taller, while the
                        // delegated painter instead moves it down one pixel and shrinks it.
                        rc.Height += 1;
                        DrawButtonFace(g, rc, style.BackColor, style.Border.Color, style);
                        if (style.Image == null)
                            ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Up, cache);
                        else
                            drawing.DrawForeground(g, style, rc, "");
                        return;
                    }
                    pressedRenderer.DrawButton(g, rc, style, spinButton, drawState);
                    break;
                case SpinButton.LowerButton:
                    if (drawState == DrawState.Normal)
                    {
                        DrawButtonFace(g, rc, style.BackColor, style.Border.Color, style);
                        if (style.Image == null)
                            ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Down, cache);
                        else
                            drawing.DrawForeground(g, style, rc, "");
                        return;
                    }
                    pressedRenderer.DrawButton(g, rc, style, spinButton, drawState);
                    break;
                default:
                    // States other than the four listed draw nothing for the drop-down button.
                    switch (drawState)
                    {
                        case DrawState.Normal:
                        case DrawState.Disabled:
                            ButtonPainter.DrawTriangleWithCache(g, rc, style.BackColor, style.ForeColor, style.Border.Color, cache, style);
                            break;
                        case DrawState.Focused:
                        case DrawState.Hot:
                            rc.Inflate(-1, -1);
                            ButtonPainter.DrawArrowButtonHighlighted(g, rc, ArrowGlyph.Down, style.BackColor, style.ForeColor, drawState, style);
                            break;
                    }
                    break;
            }
        }

        /// <summary>
        /// Draws on a clone of the style with a forced one-pixel solid border and a solid fill, so
        /// the caller's style keeps its own border and fill settings; the clone is disposed after
        /// drawing.
        /// </summary>
        private void DrawButtonFace(Graphics g, Rectangle rc, Color backColor, Color borderColor, UiStyle buttonStyle)
        {
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing();
            UiStyle faceStyle = buttonStyle.Clone() as UiStyle;
            faceStyle.Border.Width = 1;
            faceStyle.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
            faceStyle.Border.Color = borderColor;
            faceStyle.BackColor = backColor;
            faceStyle.BackOptions.Style = FillStyle.Solid;
            drawing.DrawBackground(g, faceStyle, rc);
            drawing.DrawBorders(g, faceStyle, rc);
            faceStyle.Dispose();
        }
    }
}
