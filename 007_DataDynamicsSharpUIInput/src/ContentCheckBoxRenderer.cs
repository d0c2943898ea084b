/*
 * Paints the check box glyph from one of three sources, picked in order: a state image, a caption
 * text, or a framed box with a drawn check mark. DrawBackground passes the caption to
 * DrawingHelpers.DrawItemText. DrawCheckBox temporarily replaces the Graphics clip and puts the
 * old clip back before returning. Fonts, brushes and frames use the control's GDI cache, or
 * ButtonPainter's default cache when the renderer is built without a control.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	internal class ContentCheckBoxRenderer : ICheckBoxRenderer
	{
		/// <summary>
		/// Stays null with the parameterless constructor, yet the alignment lookup always receives
		/// it and the text path reads its Font and ForeColor.
		/// </summary>
		private UiControlBase m_Control;
        private GDIObjectCache m_GDICache;

		public ContentCheckBoxRenderer()
		{
            m_GDICache = ButtonPainter.DefaultGdiCache;
		}

		public ContentCheckBoxRenderer( UiControlBase control )
		{
			m_Control = control;
            m_GDICache = control.GDICache;
		}

		#region ICheckBoxRenderer Members


        public void DrawBackground(
			Graphics g,
			Rectangle rc,
			string s,
			UiStyle style,
			DrawState drawState
			)
		{
			DrawingHelpers.DrawItemText( g, rc, s, style, drawState, m_Control );
        }

        public void DrawCheckBox(
			Graphics g,
			Rectangle rc,
			UiStyle style,
			Color backColor,
			CheckState checkState,
            DrawState drawState
            )
        {
            UiStyleInfo styleInfo = new UiStyleInfo(style);
            ImageAlignment alignment = DrawingHelpers.GetImageAlignment(m_Control);

            Region oldClip = g.Clip;
            // Clip is rc grown by one pixel on every side, so drawing may spill one pixel past rc
            // but no further.
            g.Clip = new Region(Rectangle.Inflate(rc, 1, 1));

            // Box side grows with the left border and margin, e.g. border 1 and margin 2 give 11 +
            // 1 + 2 = 14, a 14x14 box.
            int boxSize = 11 + style.BorderLeft.Width + style.MarginLeft.Width;
            Size size = new Size(boxSize, boxSize);

            // Unchecked takes its image from BackOptions, while Checked and Indeterminate take the
            // style's own image.
            Image image = checkState == CheckState.Unchecked ? style.BackOptions.Image : style.Image;
            // Unchecked shows FalseText and every other state shows TrueText, as the check box
            // caption pairs them.
            string text = checkState == CheckState.Unchecked ? style.TextFormat.FalseText : style.TextFormat.TrueText;

            // An image wins over text and the drawn box, and it is aligned at its own pixel size
            // rather than the computed box size.
            if (image != null)
            {
                size = new Size(image.Width, image.Height);
                Rectangle rcImage = DrawingHelpers.AlignImageRectangle(rc, size, alignment);
                Rectangle rcContent = styleInfo.GetContentRectangle(rcImage);

                // Indeterminate uses an image kept in style.Tag when one is there, otherwise a
                // greyed copy of the state image drawn at the content origin.
                if (checkState == CheckState.Indeterminate)
                {
                    if (style.Tag is Image)
                    {
                        Image indeterminateImage = (Image)style.Tag;
                        g.DrawImage(indeterminateImage, rcContent);
                    }
                    else
                    {
                        ControlPaint.DrawImageDisabled(g, image, rcContent.X, rcContent.Y, style.BackColor);
                    }
                }
                else
                {
                    g.DrawImage(image, rcContent);
                }
            }
            else if (text != null && text.Length > 0)
            {
                // Text is aligned as a fixed 16x16 cell, replacing the border-based box size.
                size.Width = 16;
                size.Height = 16;
                Rectangle rcText = DrawingHelpers.AlignImageRectangle(rc, size, alignment);

                FontRef fontRef = m_GDICache.GetFont(style.FontData);
                // Falls back to the control's font and fore color when the style supplies none.
                Font font = fontRef == null ? m_Control.Font : fontRef.Font;
                Color foreColor = style.ForeColor == Color.Empty ? m_Control.ForeColor : style.ForeColor;
                SolidBrush brush = m_GDICache.GetSolidBrush(foreColor);

                g.DrawString(text, font, brush, rcText);

                // Font and brush go back to the cache after the string is drawn.
                m_GDICache.ReleaseFont(fontRef);
                m_GDICache.ReleaseSolidBrush(brush);
            }
            else
            {
                Rectangle rcBox = DrawingHelpers.AlignImageRectangle(rc, size, alignment);
                styleInfo.GetContentRectangle(rcBox);

                Rectangle rcCheck = rcBox;
                // Centres a 10-pixel mark: a 14-wide box gives offset (14 - 10) / 2 = 2, and a
                // left border wider than one pixel lifts the mark one more pixel.
                int offset = (rcCheck.Width - 10) / 2;
                rcCheck.X += offset;
                rcCheck.Y += offset - (style.BorderLeft.Width > 1 ? 1 : 0);

                if (checkState != CheckState.Indeterminate)
                {
                    ButtonPainter.DrawFrameAndGetContent(g, rcBox, style, m_GDICache);

                    if (checkState != CheckState.Unchecked)
                    {
                        DrawingHelpers.DrawCheckMark(g, rcCheck, style.ForeColor);
                    }
                }
                else
                {
                    ButtonPainter.DrawFrameAndGetContent(g, rcBox, style, m_GDICache);

                    // Indeterminate draws the same frame, but the mark uses the lightest variant
                    // of the fore color.
                    Color checkColor = ControlPaint.LightLight(style.ForeColor);
                    DrawingHelpers.DrawCheckMark(g, rcCheck, checkColor);
                }
            }

            g.Clip = oldClip;
        }

        #endregion;
    }
}
