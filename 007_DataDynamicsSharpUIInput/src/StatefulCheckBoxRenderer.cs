/*
 * Paints an 11x11 check box whose look is chosen by the DrawState. Normal fills it from the style,
 * Hot draws exactly as Normal, Focused adds a light offset edge, and Disabled draws only an
 * outline. Border and light colours come from backColor, which falls back to SystemColors.Control
 * when empty. A DrawState outside these four draws nothing.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	internal class StatefulCheckBoxRenderer : ICheckBoxRenderer
	{
        #region Private Memebers
            private UiControlBase m_Control;
            private GDIObjectCache m_GDICache;
        #endregion;

		public StatefulCheckBoxRenderer()
		{
            m_GDICache = ButtonPainter.DefaultGdiCache;
		}

		public StatefulCheckBoxRenderer( UiControlBase control )
		{
			m_Control = control;
            m_GDICache = control.GDICache;
		}

        #region ICheckBoxRenderer Implementations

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
            ImageAlignment alignment = DrawingHelpers.GetImageAlignment(m_Control);
            Rectangle rcBox = DrawingHelpers.AlignImageRectangle(rc, new Size(11, 11), alignment);

            // An empty back colour would give no usable border or light colour, so
            // SystemColors.Control stands in.
            backColor = backColor == Color.Empty ? SystemColors.Control : backColor;
            Color borderColor = ColorHelper.GetBorderColor(backColor);
            Color lightColor = ControlPaint.LightLight(backColor);

            switch (drawState)
            {
                case DrawState.Normal:
                    // Normal indeterminate fills with a checker brush of the back colour and its
                    // lightest variant, disposed right after, and draws the mark in the border
                    // colour; the return skips the regular fill.
                    if (checkState == CheckState.Indeterminate)
                    {
                        Brush checkerBrush = ButtonPainter.CreateCheckerBrush(backColor, lightColor);
                        DrawingHelpers.DrawStyledBackground(g, rcBox, style.BackColor, borderColor, checkerBrush, style);
                        checkerBrush.Dispose();
                        DrawingHelpers.DrawCheckMark(g, rcBox, borderColor);
                        return;
                    }

                    // The fill switches to the effective back colour from style and control, but
                    // the border colour stays derived from the passed-in value.
                    backColor = ButtonPainter.GetEffectiveBackColor(style, m_Control);
                    // A null style gives a null brush here.
                    Brush backBrush = style == null ? null : style.BackOptions.Brush;
                    DrawingHelpers.DrawStyledBackground(g, rcBox, backColor, borderColor, backBrush, style);

                    if (checkState != CheckState.Unchecked)
                    {
                        Color foreColor = ButtonPainter.GetEffectiveForeColor(style, m_Control);
                        DrawingHelpers.DrawCheckMark(g, rcBox, foreColor);
                    }
                    break;

                case DrawState.Hot:
                    // Hot recurses once as Normal with the same rc and backColor, so both states
                    // look identical.
                    DrawCheckBox(g, rc, style, backColor, checkState, DrawState.Normal);
                    break;

                case DrawState.Focused:
                    // The box grows to 12x12 and is drawn three times: shifted right one pixel,
                    // then down one pixel, both with the light border, then in place with the
                    // normal border, leaving a light edge along the right and bottom.
                    rcBox.Width += 1;
                    rcBox.Height += 1;

                    rcBox.Offset(1, 0);
                    DrawingHelpers.DrawStyledBackground(g, rcBox, backColor, lightColor, style.BackOptions.Brush, style);
                    rcBox.Offset(-1, 1);
                    DrawingHelpers.DrawStyledBackground(g, rcBox, backColor, lightColor, style.BackOptions.Brush, style);
                    rcBox.Offset(0, -1);
                    DrawingHelpers.DrawStyledBackground(g, rcBox, backColor, borderColor, style.BackOptions.Brush, style);

                    // A focused unchecked box gets no mark, and indeterminate uses the border
                    // colour.
                    if (checkState == CheckState.Checked)
                    {
                        DrawingHelpers.DrawCheckMark(g, rcBox, style.ForeColor);
                    }
                    else if (checkState == CheckState.Indeterminate)
                    {
                        DrawingHelpers.DrawCheckMark(g, rcBox, borderColor);
                    }
                    break;

                case DrawState.Disabled:
                    // Disabled draws a one-pixel outline in the border colour with no fill, and
                    // marks any non-unchecked state in that colour.
                    Pen pen = m_GDICache.GetPen(borderColor, 1f);
                    g.DrawRectangle(pen, rcBox);
                    pen.Dispose();

                    if (checkState != CheckState.Unchecked)
                    {
                        DrawingHelpers.DrawCheckMark(g, rcBox, borderColor);
                    }
                    break;
            }
        }

        #endregion;
     
    }
}
