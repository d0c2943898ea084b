/*
 * Paints the control's Text in the assigned UiStyle using Drawing.DrawTextItem across the whole
 * client rectangle. Setting Style or resizing triggers a repaint. Fonts larger than 128 points are
 * drawn from a clone capped at 128, so the stored style keeps its size. A null style or a
 * DDException during drawing falls back to the base painting.
 */
namespace DataDynamics.Shared
{
    using System;
    using System.Windows.Forms;
    using System.Drawing;
    using DataDynamics.Shared;

    /// <summary>
    /// UiStylePreview
    /// </summary>
    class UiStylePreview : Control
    {
        public UiStylePreview() : base()
        {
        }

        private UiStyle m_style = null;

        public UiStyle Style
        {
            get { return m_style; }
            set { m_style = value; Invalidate(); }
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            if (m_style != null)
            {
                Rectangle r = ClientRectangle;
                try
                {
                    UiStyle s = m_style;

                    if (s.FontData.SizeInPoints > 128)
                    {
                        s = (UiStyle)m_style.Clone();
                        s.FontData.SizeInPoints = 128;
                    }

                    Drawing drawing = new Drawing();
                    drawing.DrawTextItem(pe.Graphics, s, r, Text);

                    r.Width = r.Width;
                }
                catch (DDException)
                {
                    base.OnPaint(pe);
                }
            }
            else
            {
                base.OnPaint(pe);
            }
        }

        /// <summary>
        /// Layout depends on ClientRectangle, so any size change repaints the text.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            Invalidate();
        }
    }
}
