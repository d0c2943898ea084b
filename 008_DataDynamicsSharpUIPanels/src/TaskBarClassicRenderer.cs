/*
 * Paints a task bar and its groups, taking colors only from the selected styles with no fallback
 * to the bar's own colors. Both methods force the Disabled state on a disabled bar, pick the
 * matching UiStyle from the sheet, and draw through a Drawing helper bound to this renderer's one
 * GDIObjectCache. DrawGroup paints the body, then the header with its text and image, then the
 * expand/collapse and close buttons, then the focus rectangle. The body and the header are each
 * skipped when they fall outside the clip rectangle.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Panels
{
    internal class TaskBarClassicRenderer : ITaskBarPainter
    {
		private UiTaskBar m_taskBar = null;
        /// <summary>
        /// This one cache is shared by every Drawing helper this renderer creates.
        /// </summary>
        private GDIObjectCache m_gdi;

		internal TaskBarClassicRenderer(UiTaskBar taskBar)
		{
			m_taskBar = taskBar;
            m_gdi = new GDIObjectCache();
		}

		#region ITaskBarPainter Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			// A disabled bar always draws with the sheet's Disabled style, whatever state the
			// caller passed.
			if (!m_taskBar.Enabled)
			{
				drawState = DrawState.Disabled;
			}

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
            Drawing d = new Drawing(m_gdi);

            new UiStyleInfo(style);

            // Background, borders, then foreground, so each layer is drawn over the previous one.
            d.DrawBackground(g, style, rc);
            d.DrawBorders(g, style, rc);
            d.DrawForeground(g, style, rc);
		}

		/// <summary>
		/// Only the group's own bounds decide placement, and rc is not read.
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

			// Here the body too is painted only when it meets the clip rectangle.
			if (rcClip.IntersectsWith(group.ClientBounds))
			{
				d.DrawBackground(g, style, group.ClientBounds);
                d.DrawBorders(g, style, group.ClientBounds);
			}
			if (group.ShowHeader && (rcClip.IntersectsWith(group.HeaderBounds)))
			{
                d.DrawBackground(g, style, group.HeaderBounds);
                d.DrawBorders(g, style, group.HeaderBounds);

                // Text and image go down before the buttons, so a button that overlaps the text
                // area is drawn on top of it.
                if (group.Text != null && group.Text.Length > 0)
                {
					d.DrawText (g, style, group.TextBounds, group.Text);
                }
                if (group.Image != null)
                {
                    g.DrawImageUnscaled(group.Image, group.ImageBounds);
                }

				// Both conditions must hold for the button to appear, so a group that allows
				// collapsing but hides the button shows nothing here.
				if (group.AllowExpandCollapse && group.ShowExpandCollapseButton)
				{
					if (group.Expanded) 
					{
						// An image from the bar replaces the whole drawn button. Otherwise the
						// button style's background and border are drawn, plus a chevron in its
						// ForeColor: up when expanded, down when collapsed.
						Image img = m_taskBar.GetExpandImage (drawState);
						if (img != null)
						{
							g.DrawImageUnscaled (img, group.ButtonBounds);
						}
						else
						{
                            d.DrawBackground(g, buttonStyle, group.ButtonBounds);
                            d.DrawBorders(g, buttonStyle, group.ButtonBounds);
                            ArrowGlyphs.DrawUpChevron(g, group.ButtonBounds, buttonStyle.ForeColor);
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
                            d.DrawBorders(g, buttonStyle, group.ButtonBounds);
                            ArrowGlyphs.DrawDownChevron(g, group.ButtonBounds, buttonStyle.ForeColor);
                        }
					}
				}
				// The close button always uses the drawn raised X in the button style's ForeColor;
				// no image is looked up for it.
				if (group.ShowCloseButton)
				{
                    d.DrawBackground(g, buttonStyle, group.CloseButtonBounds);
                    d.DrawBorders(g, buttonStyle, group.CloseButtonBounds);
                    ArrowGlyphs.DrawCloseXRaised (g, group.CloseButtonBounds, buttonStyle.ForeColor, buttonStyle);
				}
				// The focus rectangle is inset 2 pixels horizontally and 1 vertically and moved
				// down 1, so a header at (0,0,100,24) gives (2,2,96,22).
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
