/*
 * Three progress bar renderers share one drawing approach: paint a background, work out the filled
 * share of the bar from a percent, and paint the fill over the whole inner area while a clip
 * region limits what shows to that share. ProgressBarPainter does the full work and also draws the
 * percent label. ProgressBarLayeredPainter draws its own frame and fill but hands text drawing to
 * a ProgressBarPainter. ProgressBarBarOnlyPainter hands bar drawing to a ProgressBarPainter and
 * draws no text. Each painter takes its GDI cache from ButtonPainter.DefaultGdiCache, and brushes
 * and fonts taken from that cache are released after use.
 */
using System;
using System.Globalization;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
    internal class ProgressBarPainter : IProgressBarRenderer
    {
        /// <summary>
        /// GDI object cache shared through ButtonPainter.DefaultGdiCache; DrawText releases every
        /// brush and font it gets from here once the string is drawn.
        /// </summary>
        private GDIObjectCache _gdi;
        public ProgressBarPainter()
        {
            _gdi = ButtonPainter.DefaultGdiCache;
        }

        /// <summary>
        /// Horizontal bars keep the left edge and scale only the width, e.g. width 200 at 45
        /// percent becomes 90. Vertical bars keep the bottom edge and grow upward: Y=10, Height=100
        /// at 30 percent gives h=30 and Y=10+70=80, so the result covers 80 to 110. The cast to int
        /// drops any fraction.
        /// </summary>
        internal static Rectangle ScaleRectByPercent(int percent, Rectangle rect, Orientation orientation)
        {
            if (orientation == Orientation.Horizontal) 
            {
                rect.Width = (int) (rect.Width*(percent/100.0f));
                return rect;
            }
            int h = (int) (rect.Height*(percent/100.0f));
            rect.Y = rect.Top + (rect.Height - h);
            rect.Height = h;
            return rect;
        }

        /// <summary>
        /// Returns false without drawing when the style has no image, true otherwise. The image is
        /// tiled at its own size along the bar and centred across it; Math.Max(0, ...) keeps an
        /// image larger than the bar aligned to the top or left edge instead of shifting it
        /// outside.
        /// </summary>
        internal static bool DrawTiledImage(Graphics g, UiStyle progressStyle, Rectangle rc, Orientation orientation)
        {
            if (progressStyle.Image == null) 
                return false;
            if (orientation == Orientation.Horizontal) 
            {
                int imgWidth = progressStyle.Image.Width;
                int imgHeight = progressStyle.Image.Height;
                int imgTop = rc.Top + Math.Max(0, (rc.Height - imgHeight)/2);
                // Tiling starts at rc.Left, and the last tile may run past rc.Right, so
                // the caller's clip region limits what shows.
                for(int x = rc.Left; x < rc.Right; x += imgWidth) 
                {
                    g.DrawImage(progressStyle.Image,x,imgTop,imgWidth,imgHeight);
                }
            }
            else 
            {
                // A temporary copy is rotated so the style's own image stays unrotated; the copy
                // is disposed once all tiles are drawn.
                Image img = new Bitmap(progressStyle.Image);
                img.RotateFlip(RotateFlipType.Rotate270FlipNone);

                int imgWidth = img.Width;
                int imgHeight = img.Height;
                int imgLeft = rc.Left + Math.Max(0, (rc.Width - imgWidth)/2);

                for(int y = rc.Top; y < rc.Bottom; y += imgHeight) 
                {
                    g.DrawImage(img,imgLeft,y,imgWidth,imgHeight);
                }

                img.Dispose();
            }
            return true;
        }

        #region IProgressBarRenderer Members

        /// <summary>
        /// Paints the background first. Without a back image, the frame is drawn and rc is replaced
        /// by the content rectangle inside it. With a back image, the image is aligned in rc and rc
        /// is left unchanged. The filled share is then cut from rc, framed with the progress
        /// style's borders, shrunk to that style's content area and used as a clip for the fill.
        /// </summary>
        void IProgressBarRenderer.DrawProgressBar(Graphics g, UiStyle backStyle, UiStyle progressStyle, Rectangle rc, Orientation orientation, int percent)
        {
            Drawing d = new Drawing(_gdi);

            if (backStyle.Image == null)
            {
                // For vertical bars, a horizontal two-colour gradient style is swapped for the
                // result of ButtonPainter.ToggleGradientStyle before the frame is drawn.
                if (orientation == Orientation.Vertical && backStyle.BackOptions.Style == FillStyle.TwoColorHorzLinear) 
                {
                    backStyle = ButtonPainter.ToggleGradientStyle(backStyle);
                }
                rc = ButtonPainter.DrawFrameAndGetContent(g, rc, backStyle, _gdi); 
            }
            else
            {
                if (orientation == Orientation.Vertical)
                {
                    // Vertical bars draw a rotated temporary copy of the back image, which is
                    // disposed right after it is drawn.
                    Image img = new Bitmap(backStyle.Image);
                    img.RotateFlip(RotateFlipType.Rotate270FlipNone);
                    ButtonPainter.DrawAlignedImage(g, img, backStyle.BackOptions.ImageAlignment, rc);
                    img.Dispose();
                }
                else  
                {
                    ButtonPainter.DrawAlignedImage(g, backStyle.Image, backStyle.ImageAlignment, rc);
                }
            }

            // A percent of zero or below leaves only the background and frame.
            if (percent <= 0) 
                return;

            //draw percent
            Rectangle filledRect = ScaleRectByPercent(percent, rc, orientation);

            d.DrawBorders(g, progressStyle, filledRect);

            UiStyleInfo info = new UiStyleInfo(progressStyle);
            filledRect = info.GetContentRectangle(filledRect);

            // The new clip is intersected with the caller's clip, so the fill cannot spill outside
            // any region already set; the old clip is put back after the fill.
            Region oldClip = g.Clip;
            Region clip = new Region(filledRect);
            clip.Intersect(oldClip);
            g.Clip = clip;

            if (progressStyle.Image == null) 
            {
                if (orientation == Orientation.Vertical && progressStyle.BackOptions.Style == FillStyle.TwoColorHorzLinear)
                {
                    progressStyle = ButtonPainter.ToggleGradientStyle(progressStyle);
                }

                // The fill is painted over the whole content rectangle, not filledRect, so a gradient or
                // tile keeps the same position at any percent; the clip shows only the filled
                // share.
                d.DrawBackground(g, progressStyle, rc); 
            }
            else 
            {
                DrawTiledImage(g, progressStyle, rc, orientation);
            }

            g.Clip = oldClip;
        }

        /// <summary>
        /// Shrinks rc to the progress style's content area and computes the filled share inside it.
        /// The label is forced onto one line and turned vertical for vertical bars. When the style
        /// has no fore colour, the text is drawn twice. The first pass uses the bar's own fill
        /// colours over the whole area. The second pass is clipped to the filled share and uses the
        /// background's back colour, so the label stands out against both the empty part and the
        /// filled part. Otherwise one pass in the fore colour is drawn.
        /// </summary>
        void IProgressBarRenderer.DrawText(Graphics g, Rectangle rc, UiStyle progressStyle, UiStyle backStyle, Orientation orientation, int percent)
        {
            try
            {
                UiStyleInfo info = new UiStyleInfo(progressStyle);
                rc = info.GetContentRectangle(rc);
                
                Rectangle filledRect = ScaleRectByPercent(percent, rc, orientation);

                StringFormat fmt = ButtonPainter.CreateStringFormat(progressStyle, null);
                if ((fmt.FormatFlags & StringFormatFlags.NoWrap) == 0)
                {
                    fmt.FormatFlags |= StringFormatFlags.NoWrap;
                }

                if (orientation == Orientation.Vertical)
                {
                    fmt.FormatFlags |= StringFormatFlags.DirectionVertical;
                }
                FontRef fr = _gdi.GetFont(progressStyle.FontData);
                // Falls back to Control.DefaultFont when the cache returns no font for the style's
                // font data.
                Font font = fr == null ? Control.DefaultFont : fr.Font;

                // Formatted with the current culture, e.g. percent 45 gives "45%".
                string text = percent.ToString(CultureInfo.CurrentCulture) + "%";
                if (progressStyle.ForeColor == Color.Empty)
                {
                    Brush textBrush = null;
                    SolidBrush selTextBrush = _gdi.GetSolidBrush(backStyle.BackColor);
                    if (progressStyle.BackOptions.Style == FillStyle.TwoColorHorzLinear)
                    {
                        // The gradient spans the whole text area at angle 0, running from the
                        // start colour to the end colour of the bar's gradient.
                        textBrush = new LinearGradientBrush(rc, 
                            progressStyle.BackOptions.GradientOptions.StartColor, 
                            progressStyle.BackOptions.GradientOptions.EndColor, 
                            0.0f, true);
                    }
                    else
                    {
                        textBrush = new SolidBrush(progressStyle.BackColor);                    
                    }
                    g.DrawString(text, font, textBrush, rc, fmt);

                    Region oldClip = g.Clip;
                    // The second pass shows only where the bar is filled, over the first pass.
                    g.Clip = new Region(filledRect);

                    g.DrawString(text, font, selTextBrush, rc, fmt);
                    g.Clip = oldClip;

                    _gdi.ReleaseSolidBrush(selTextBrush);
                    textBrush.Dispose();
                }
                else
                {
                    SolidBrush textBrush = _gdi.GetSolidBrush(progressStyle.ForeColor);
                    g.DrawString(text, font, textBrush, rc, fmt);
                    _gdi.ReleaseSolidBrush(textBrush);
                }

                _gdi.ReleaseFont(fr);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        #endregion
    }    

    /// <summary>
    /// Draws the frame with ButtonPainter's default border colour, then any back image. Next the
    /// progress style's borders go around the full inner area, which is then inset by one pixel.
    /// The fill is clipped to the filled share of that inset area. Text drawing is delegated to the
    /// inner ProgressBarPainter.
    /// </summary>
    internal class ProgressBarLayeredPainter : IProgressBarRenderer
    {
        private GDIObjectCache _gdi;
        /// <summary>
        /// Used only for DrawText.
        /// </summary>
        private IProgressBarRenderer _painter;
        public ProgressBarLayeredPainter()
        {
            _gdi = ButtonPainter.DefaultGdiCache;
            _painter = new ProgressBarPainter();
        }

        #region IProgressBarRenderer Members

        void IProgressBarRenderer.DrawProgressBar(Graphics g, UiStyle backStyle, UiStyle progressStyle, Rectangle rc, Orientation orientation, int percent)
        {
            Drawing d = new Drawing(_gdi);

            if (orientation == Orientation.Vertical && backStyle.BackOptions.Style == FillStyle.TwoColorHorzLinear)
            {
                backStyle = ButtonPainter.ToggleGradientStyle(backStyle); 
            }

            rc = ButtonPainter.DrawBorderWithDefaultColor(g, rc, backStyle, _gdi);

            Image img;
            if (backStyle.Image != null)
            {
                if (orientation == Orientation.Vertical)
                {
                    img = new Bitmap(backStyle.Image);
                    img.RotateFlip(RotateFlipType.Rotate270FlipNone);
                    ButtonPainter.DrawAlignedImage(g, img, backStyle.BackOptions.ImageAlignment, rc);
                    img.Dispose();
                }
                else
                {
                    ButtonPainter.DrawAlignedImage(g, backStyle.Image, backStyle.ImageAlignment, rc);
                }
            }

            UiStyleInfo info = new UiStyleInfo(backStyle);
            d.DrawBorders(g, progressStyle, rc);

            info = new UiStyleInfo(progressStyle);
            // Keeps the fill one pixel inside the border drawn just before, e.g. rc 0,0,100,20
            // becomes 1,1,98,18, and at 50 percent the fill width is 49.
            rc.Inflate(-1,-1);

            Rectangle filledRect = ProgressBarPainter.ScaleRectByPercent(percent, rc,orientation);

            Region oldClip = g.Clip;
            // Percent zero yields a zero-width clip here, so no part of the fill shows even though
            // drawing continues.
            g.Clip = new Region(filledRect);

            d.DrawBorders(g, progressStyle, filledRect);

            if (progressStyle.Image == null)
            {
                if (orientation == Orientation.Vertical && progressStyle.BackOptions.Style == FillStyle.TwoColorHorzLinear)
                {
                    progressStyle = ButtonPainter.ToggleGradientStyle(progressStyle);
                }

                // The fill covers the whole inset area; the clip set above limits it to the filled
                // share.
                d.DrawBackground(g, progressStyle, rc);
            }
            else
            {
                ProgressBarPainter.DrawTiledImage(g, progressStyle, rc, orientation);
            }

            g.Clip = oldClip;
        }

        void IProgressBarRenderer.DrawText(Graphics g, Rectangle rc, UiStyle progressStyle, UiStyle backStyle, Orientation orientation, int percent)
        {
            _painter.DrawText(g, rc, progressStyle, backStyle, orientation, percent);
        }

        #endregion
    }
    
    /// <summary>
    /// Draws the bar exactly as ProgressBarPainter does, and DrawText is empty, so no percent label
    /// appears.
    /// </summary>
    internal class ProgressBarBarOnlyPainter : IProgressBarRenderer
    {
        private IProgressBarRenderer _painter;
        private GDIObjectCache _gdi;
        public ProgressBarBarOnlyPainter()
        {
            _gdi = ButtonPainter.DefaultGdiCache;
            _painter =  new ProgressBarPainter();
        }

        #region IProgressBarRenderer Members

        void IProgressBarRenderer.DrawProgressBar(Graphics g, UiStyle backStyle, UiStyle progressStyle, Rectangle rc, Orientation orientation, int percent)
        {
            _painter.DrawProgressBar(g, backStyle, progressStyle, rc, orientation, percent);
        }

        void IProgressBarRenderer.DrawText(Graphics g, Rectangle rc, UiStyle progressStyle, UiStyle backStyle, Orientation orientation, int percent)
        {
        }

        #endregion
    }
}
