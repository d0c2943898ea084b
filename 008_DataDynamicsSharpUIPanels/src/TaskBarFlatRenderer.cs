/*
 * Paints a task bar and its groups in a flat style. The header and buttons use the selected
 * style's own borders, while glyphs use a text color resolved from the style or the bar. Both
 * methods force the Disabled state on a disabled bar and draw through a Drawing helper sharing
 * this renderer's GDIObjectCache. DrawGroup underlays the body with a solid header-color fill,
 * then paints the styled body, header, buttons, text, image and focus rectangle in that order.
 * Only the header depends on the clip rectangle.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	internal class TaskBarFlatRenderer : ITaskBarPainter
	{
		private UiTaskBar m_taskBar = null;
        /// <summary>
        /// The same cache is passed to each Drawing helper created in this class.
        /// </summary>
        private GDIObjectCache m_gdi;

		internal TaskBarFlatRenderer(UiTaskBar taskBar)
		{
			m_taskBar = taskBar;
            m_gdi = new GDIObjectCache();
        }

		#region ITaskBarPainter Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!m_taskBar.Enabled)
			{
				drawState = DrawState.Disabled;
			}

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			// An unset (Color.Empty) style back color falls back to the bar's BackColor, and the
			// whole rectangle is filled with it before the styled layers.
			Color backColor = (style.BackColor == Color.Empty) ? m_taskBar.BackColor : style.BackColor;
			g.FillRectangle(new SolidBrush (backColor), rc);

            Drawing d = new Drawing(m_gdi);
            d.DrawBackground(g, style, rc);
            d.DrawBorders(g, style, rc);
        }

		/// <summary>
		/// rc is not read; the group's own bounds place every part.
		/// </summary>
		public void DrawGroup(Graphics g, UiTaskBarGroup group, Rectangle rc, UiPanelStyle styleSheet, UiPanelStyle buttonStyleSheet, DrawState drawState, Rectangle rcClip)
		{
			if (!m_taskBar.Enabled)
			{
				drawState = DrawState.Disabled;
			}
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			UiStyle buttonStyle = TabPainter.SelectStyle(buttonStyleSheet, drawState);
            Drawing d = new Drawing(m_gdi);

			Color headerColor = (style.BackColor == Color.Empty) ? m_taskBar.BackColor : style.BackColor;
			Color textColor = (style.ForeColor == Color.Empty) ? m_taskBar.ForeColor : style.ForeColor;
			// Writing the fallback color into the style makes DrawText, which reads the style, use
			// it for the header text.
			if (textColor == m_taskBar.ForeColor)
			{
				style.ForeColor = textColor;
			}
            Color darkBack = ControlPaint.DarkDark(headerColor);
            Color borderColKnown = headerColor;
            // Unset button colors fall back to a darkened header color for the back and to the
            // resolved text color for the glyphs.
            Color buttonBackColor = (buttonStyle.BackColor == Color.Empty) ? ControlPaint.Dark (headerColor) : buttonStyle.BackColor;
            Color buttonTextColor = (buttonStyle.ForeColor == Color.Empty) ? textColor : buttonStyle.ForeColor;

            // This clone is filled solidly in the header color and is painted under the styled
            // body.
            UiStyle s = style.Clone() as UiStyle;
            s.BackColor = borderColKnown;
            s.BackOptions.Style = FillStyle.Solid;
            // Rectangle.IsEmpty is true only when X, Y, Width and Height are all zero, so only an
            // all-zero ClientBounds skips the body.
            if (!group.ClientBounds.IsEmpty)
            {
                d.DrawBackground(g, s, group.ClientBounds);
                s.Dispose();

                d.DrawBackground(g, style, group.ClientBounds);
                d.DrawBorders(g, style, group.ClientBounds);
            }
			// The header is painted only when shown and when it meets the clip rectangle.
			if (group.ShowHeader && (rcClip.IntersectsWith(group.HeaderBounds)))
            {
                d.DrawBackground(g, style, group.HeaderBounds);
                d.DrawBorders(g, style, group.HeaderBounds);

				if (group.AllowExpandCollapse && group.ShowExpandCollapseButton)
				{
					if (group.Expanded) 
					{
						// An expanded group asks the bar for its expand image and a collapsed one
						// for its collapse image; a null result leads to the drawn fallback.
						Image img = m_taskBar.GetExpandImage (drawState);
						if (img != null)
						{
							g.DrawImageUnscaled (img, group.ButtonBounds);
						}
						else
						{
							// In the fallback the border is drawn after the arrow, so it sits on
							// top of the glyph.
							d.DrawBackground(g, buttonStyle, group.ButtonBounds);
							ArrowGlyphs.DrawUpArrow(g, group.ButtonBounds, buttonTextColor, buttonStyle);
							d.DrawBorders(g, buttonStyle, group.ButtonBounds);
						}
					}
					else 
					{
						Image img = m_taskBar.GetCollapseImage (drawState);
						if (img != null)
						{
							g.DrawImageUnscaled (img, group.ButtonBounds);
						}
						else
						{
							d.DrawBackground(g, buttonStyle, group.ButtonBounds);
							ArrowGlyphs.DrawDownArrow(g, group.ButtonBounds, buttonTextColor, buttonStyle);
							d.DrawBorders(g, buttonStyle, group.ButtonBounds);
						}
					}
				}
				// The close button draws its background and border before the X glyph, in the
				// resolved button text color.
				if (group.ShowCloseButton)
				{
                    d.DrawBackground(g, buttonStyle, group.CloseButtonBounds);
                    d.DrawBorders(g, buttonStyle, group.CloseButtonBounds);
					ArrowGlyphs.DrawCloseXRaised(g, group.CloseButtonBounds, buttonTextColor, buttonStyle);
				}

                // Text and image come after the buttons, so they are drawn over any button area
                // they overlap.
                if (group.Text != null && group.Text.Length > 0)
                {
					d.DrawText(g, style, group.TextBounds, group.Text);
                }
                if (group.Image != null)
                {
                    g.DrawImageUnscaled(group.Image, group.ImageBounds);
                }

				// The dotted focus rectangle is inset 2 pixels horizontally and 1 vertically and
				// moved down 1, so a header at (0,0,100,24) gives (2,2,96,22).
				if (group == m_taskBar.FocusedGroup && m_taskBar.Focused)
				{
					Rectangle focusRect = group.HeaderBounds;
					focusRect.Inflate(-2, -1);
					focusRect.Y += 1;
					ControlPaint.DrawBorder (g, focusRect, SystemColors.ControlText, ButtonBorderStyle.Dotted);
				}
			}
		}

		#endregion
	}
}
