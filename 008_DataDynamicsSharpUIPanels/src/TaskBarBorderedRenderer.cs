/*
 * Paints a task bar and its groups. Each group's body is first filled solidly in the header color,
 * then the selected style's background and borders are drawn over it, and the header and buttons
 * get HasinBorders edges. The owning UiTaskBar supplies the enabled state, fallback colors, focus
 * information and expand/collapse images. A single GDIObjectCache, created per renderer, is handed
 * to the Drawing helper built on each call. DrawBackground covers the whole bar. DrawGroup then
 * paints one group in layers: body, header, buttons, text, image, and finally the focus rectangle,
 * so each later layer sits on top of the earlier ones.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using BorderStyle = DataDynamics.Shared.BorderStyle;

namespace DataDynamics.SharpUI.Panels
{
	internal class TaskBarBorderedRenderer : ITaskBarPainter
    {
		private UiTaskBar m_taskBar = null;
        /// <summary>
        /// The same cache object is passed to every Drawing created below, so whatever it holds is
        /// shared across paint calls.
        /// </summary>
        private GDIObjectCache m_gdi;

		internal TaskBarBorderedRenderer(UiTaskBar taskBar)
		{
			m_taskBar = taskBar;
            m_gdi = new GDIObjectCache();
        }

		#region ITaskBarPainter Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			// A disabled bar overrides the caller's state, so the sheet's Disabled style is used
			// whatever the hover or press state was.
			if (!m_taskBar.Enabled)
			{
				drawState = DrawState.Disabled;
			}

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			// Color.Empty in the selected style counts as unset, and the bar's own BackColor is
			// used instead.
			Color backColor = (style.BackColor == Color.Empty) ? m_taskBar.BackColor : style.BackColor;
			// The solid fill goes down first, and the styled background and borders are drawn over
			// it.
			g.FillRectangle(new SolidBrush (backColor), rc);

            Drawing d = new Drawing(m_gdi);
            d.DrawBackground(g, style, rc);
            d.DrawBorders(g, style, rc);
		}

		/// <summary>
		/// Placement comes from the group's own ClientBounds, HeaderBounds and button bounds, and
		/// rc is not read. rcClip only decides whether the header is painted; the body is painted
		/// on every call.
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
			// When the resolved text color equals the bar's ForeColor it is written into the
			// style, because DrawText below reads its color from the style.
			if (textColor == m_taskBar.ForeColor)
			{
				style.ForeColor = textColor;
			}
            Color darkBack = ControlPaint.DarkDark(headerColor);
            Color borderColKnown = headerColor;
            // A button style without a back color uses a darkened header color, which becomes the
            // border of the expand and close buttons. A button style without a fore color inherits
            // the resolved text color for glyphs.
            Color buttonBackColor = (buttonStyle.BackColor == Color.Empty) ? ControlPaint.Dark (headerColor) : buttonStyle.BackColor;
            Color buttonTextColor = (buttonStyle.ForeColor == Color.Empty) ? textColor : buttonStyle.ForeColor;

            // The solid fill is done on a clone so the sheet's style keeps its own back options;
            // the clone is disposed straight after use.
            UiStyle borderFillStyle = style.Clone() as UiStyle;
            borderFillStyle.BackColor = borderColKnown;
            borderFillStyle.BackOptions.Style = FillStyle.Solid;
            d.DrawBackground(g, borderFillStyle, group.ClientBounds);
            borderFillStyle.Dispose();

            d.DrawBackground(g, style, group.ClientBounds);
            d.DrawBorders(g, style, group.ClientBounds);

			// The header is skipped when hidden or when it lies outside the clip rectangle being
			// repainted.
			if (group.ShowHeader && (rcClip.IntersectsWith(group.HeaderBounds)))
            {
				Rectangle headerRect = group.HeaderBounds;
                d.DrawBackground(g, style, headerRect);

                // Header edges use a clone with HasinBorders in the header color, leaving the
                // shared style untouched.
                UiStyle s = style.Clone() as UiStyle;
                s.Border.Color = borderColKnown;
                s.Border.Style = BorderStyle.HasinBorders;
                d.DrawBorders(g, s, headerRect);
                s.Dispose();

                // One clone of the button style carries the border for both the expand and close
                // buttons, and it is disposed once both are drawn.
                s = buttonStyle.Clone() as UiStyle;
                s.Border.Color = buttonBackColor;
                s.Border.Style = BorderStyle.HasinBorders;
				// An expanded group shows the expand image, or a drawn up arrow if there is none.
				// A collapsed group shows the collapse image, or a drawn down arrow.
				if (group.AllowExpandCollapse && group.ShowExpandCollapseButton)
				{
					if (group.Expanded) 
					{
						Image img = m_taskBar.GetExpandImage (drawState);
						if (img != null)
						{
							g.DrawImageUnscaled (img, group.ButtonBounds);
						}
						else
						{
							d.DrawBackground(g, buttonStyle, group.ButtonBounds);
							ArrowGlyphs.DrawUpArrow(g, group.ButtonBounds, buttonTextColor, buttonStyle);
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
						}
					}
                    // The border is drawn last so that it frames either the image or the drawn
                    // glyph.
                    d.DrawBorders(g, s, group.ButtonBounds);
				}
				if (group.ShowCloseButton)
				{
                    d.DrawBackground(g, buttonStyle, group.CloseButtonBounds);
                    d.DrawBorders(g, s, group.CloseButtonBounds);
					ArrowGlyphs.DrawCloseXRaised(g, group.CloseButtonBounds, buttonTextColor, buttonStyle);
				}
                s.Dispose();

                if (group.Text != null && group.Text.Length > 0)
                {
					d.DrawText (g, style, group.TextBounds, group.Text);
                }
                if (group.Image != null)
                {
                    g.DrawImageUnscaled(group.Image, group.ImageBounds);
                }

				// Only the focused group of a focused bar gets a dotted focus rectangle. It is
				// inset 2 pixels horizontally and 1 vertically, then moved down 1, so a header at
				// (0,0,100,24) gives (2,2,96,22).
				if (group == m_taskBar.FocusedGroup && m_taskBar.Focused)
				{
					headerRect = group.HeaderBounds;
					headerRect.Inflate(-2, -1);
					headerRect.Y += 1;
					ControlPaint.DrawBorder (g, headerRect, SystemColors.ControlText, ButtonBorderStyle.Dotted);
				}
			}
		}

		#endregion
	}
}
