/*
 * Paints a task bar whose groups may be flagged Special. A border color is derived from the header
 * color, and header text is drawn directly with GDI+ rather than through the style. DrawBackground
 * frames the bar with a one-pixel solid black border in place of the style's own border. DrawGroup
 * picks border and header-edge colors from the draw state and the group's Special flag. It fills
 * the body, the header and the fallback expand button solidly in the border color, then draws the
 * styled layers over them. The close button takes its style from the group's own
 * CloseButtonDrawState instead of the shared draw state.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using BorderStyle = DataDynamics.Shared.BorderStyle;

namespace DataDynamics.SharpUI.Panels
{
	internal class TaskBarSpecialRenderer : ITaskBarPainter
    {
		private UiTaskBar m_taskBar = null;
        /// <summary>
        /// One cache per renderer, shared by each Drawing helper it builds.
        /// </summary>
        private GDIObjectCache m_gdi;

		internal TaskBarSpecialRenderer(UiTaskBar taskBar)
		{
			m_taskBar = taskBar;
            m_gdi = new GDIObjectCache();
		}

		#region ITaskBarPainter Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!m_taskBar.Enabled)
			{
				// A disabled bar always uses the sheet's Disabled style.
				drawState = DrawState.Disabled;
			}

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Color backColor = (style.BackColor == Color.Empty) ? m_taskBar.BackColor : style.BackColor;
			g.FillRectangle(new SolidBrush (backColor), rc);

            Drawing d = new Drawing(m_gdi);
            d.DrawBackground(g, style, rc);
            
            // The clone keeps the style's other settings and overrides only the border, to 1 pixel
            // solid black.
            UiStyle styleCopy = style.Clone() as UiStyle;
            styleCopy.Border.Color = Color.Black;
            styleCopy.Border.Style = BorderStyle.Solid;
            styleCopy.Border.Width = 1;
            d.DrawBorders(g, styleCopy, rc);
        }

		/// <summary>
		/// rc is not read; the group's bounds position every part, and rcClip only gates the
		/// header.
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

            Color darkBack;
            Color borderColKnown;
            Color buttonBackColor;
            // Special groups use a darkened header color as their border color, while ordinary
            // groups keep the header color itself. buttonBackColor, used below as the header's
            // border color, equals that border color when Hot and is one shade darker in every
            // other state. For example, an ordinary group that is not Hot gets a header edge of
            // Dark(headerColor).
            switch (drawState)
            {
                case DrawState.Hot:
                    if (group.Special)
                    {
                        borderColKnown = ControlPaint.Dark(headerColor);
                        darkBack = ControlPaint.Light(headerColor);
                    }
                    else
                    {
                        borderColKnown = headerColor;
                        darkBack = ControlPaint.Dark(headerColor);
                        darkBack = ControlPaint.Light(textColor);
                    }
                    buttonBackColor = borderColKnown;
                    break;
                default:
                    if (group.Special)
                    {
                        borderColKnown = ControlPaint.Dark(headerColor);
                        darkBack = ControlPaint.Light(headerColor);
                        darkBack = ControlPaint.LightLight(headerColor);
                    }
                    else
                    {
                        borderColKnown = headerColor;
                        darkBack = ControlPaint.Dark(headerColor);
                    }
                    buttonBackColor = ControlPaint.Dark(borderColKnown);
                    break;
            }

            // Backup the header style and replace the background color with the special color. This will draw
            // the border color around the group.
            UiStyle borderFillStyle = style.Clone() as UiStyle;
            borderFillStyle.BackColor = borderColKnown;
            borderFillStyle.BackOptions.Style = FillStyle.Solid;
            d.DrawBackground(g, borderFillStyle, group.ClientBounds);
            borderFillStyle.Dispose();

            // Paint only the client area now.
            d.DrawBackground(g, style, group.ClientBounds);
            d.DrawBorders(g, style, group.ClientBounds);

            if (group.ShowHeader && (rcClip.IntersectsWith(group.HeaderBounds)))
			{
				// headerRect is reused below for the focus rectangle.
				Rectangle headerRect = group.HeaderBounds;

                // The clone filled solidly in the border color goes under the header, and the real
                // style paints over it. The same clone is then reused to draw the header border.
                UiStyle s = style.Clone() as UiStyle;
                s.BackColor = borderColKnown;
                s.BackOptions.Style = FillStyle.Solid;
                s.ForeColor = textColor;
                d.DrawBackground(g, s, headerRect);
                d.DrawBackground(g, style, headerRect);

                // Hot headers get an etched border and all other states a solid one, each 1 pixel
                // wide in buttonBackColor.
                if (drawState == DrawState.Hot)
                {
                    s.Border.Style = BorderStyle.Etched;
                }
                else
                {
                    s.Border.Style = BorderStyle.Solid;
                }
                s.Border.Width = 1;
                s.Border.Color = buttonBackColor;
                d.DrawBorders(g, s, headerRect);
                s.Dispose();

				// The expand/collapse button appears only when the group allows collapsing and
				// also shows the button.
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
                            // Without an image, the button is filled solidly in the border color
                            // and then overlaid with the button style's background and border. The
                            // chevron is drawn in the header text color, not a button color.
                            s = buttonStyle.Clone() as UiStyle;
                            s.BackColor = borderColKnown;
                            s.BackOptions.Style = FillStyle.Solid;
                            d.DrawBackground(g, s, group.ButtonBounds);
                            d.DrawBackground(g, buttonStyle, group.ButtonBounds);
                            d.DrawBorders(g, buttonStyle, group.ButtonBounds);
							ArrowGlyphs.DrawUpChevron(g, group.ButtonBounds, textColor);
                            s.Dispose();
						}
					}
					else 
					{
						// A collapsed group uses the collapse image, or a down chevron drawn the
						// same way as the up chevron.
						Image img = m_taskBar.GetCollapseImage (drawState);
						if (img != null)
						{
							g.DrawImageUnscaled (img, group.ButtonBounds);
						}
						else
						{
                            s = buttonStyle.Clone() as UiStyle;
                            s.BackColor = borderColKnown;
                            s.BackOptions.Style = FillStyle.Solid;
                            d.DrawBackground(g, s, group.ButtonBounds);
                            d.DrawBackground(g, buttonStyle, group.ButtonBounds);
                            d.DrawBorders(g, buttonStyle, group.ButtonBounds);
							ArrowGlyphs.DrawDownChevron(g, group.ButtonBounds, textColor);
                            s.Dispose();
						}
					}
				}
				if (group.ShowCloseButton)
				{
                    // The close button's style is chosen from the state the group tracks for that
                    // button, so it can differ from the header's drawState.
                    UiStyle closeStyle = TabPainter.SelectStyle(buttonStyleSheet, group.CloseButtonDrawState);
                    d.DrawBackground(g, closeStyle, group.CloseButtonBounds);
                    d.DrawBorders(g, closeStyle, group.CloseButtonBounds);
					ArrowGlyphs.DrawCloseXRaised (g, group.CloseButtonBounds, textColor, closeStyle);
				}

                if (group.Text != null && group.Text.Length > 0)
                {
                    // The style's font is used when FontData is set and converts to a Font;
                    // otherwise the bar's Font is used. Either way the text is drawn in textColor
                    // inside TextBounds.
                    Font font = m_taskBar.Font;
                    if (style.FontData != null)
                    {
                        font = TabPainter.ToFont(style.FontData);
                        if (font == null)
                        {
                            font = m_taskBar.Font;
                        }
                    }
                    g.DrawString(group.Text, font, new SolidBrush(textColor), group.TextBounds);
                }
                if (group.Image != null)
                {
                    g.DrawImageUnscaled(group.Image, group.ImageBounds);
                }
				// The dotted focus rectangle is inset 2 pixels horizontally and 1 vertically and
				// moved down 1, so a header at (0,0,100,24) gives (2,2,96,22).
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
