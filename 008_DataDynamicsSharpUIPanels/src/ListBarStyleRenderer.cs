/*
 * Paints the list bar's background and group headers in four looks: basic, flat, shaded and
 * outline, each an IListBarPainter bound to one UiListBar. Every method first forces
 * DrawState.Disable when the list bar is disabled. It then picks a UiStyle for that state through
 * TabPainter.SelectStyle and draws with a Drawing built over the renderer's own GDIObjectCache.
 * The flat, shaded and outline painters fill with the style's back colour, or the list bar's when
 * that is empty, and draw their extra borders on a cloned style that is then disposed, so the
 * selected style's border settings stay as they were. Group painting draws header background,
 * borders, text, image and then the dotted focus rectangle, in that order.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using BorderStyle = DataDynamics.Shared.BorderStyle;

namespace DataDynamics.SharpUI.Panels
{
    /// <summary>
    /// Draws only what the selected style describes, with no fill or border of its own. Its
    /// DrawGroup paints the header whatever the clip rectangle is.
    /// </summary>
    internal class ListBarBasicRenderer : IListBarPainter
    {
        UiListBar m_listbar;
        GDIObjectCache m_cache;

        internal ListBarBasicRenderer(UiListBar listbar)
        {
            m_listbar = listbar;
            // The cache lives as long as the renderer and is shared by every Drawing it creates.
            m_cache = new GDIObjectCache();
        }

        public void DrawBackground(
            Graphics g, Rectangle rc, 
            string s, UiPanelStyle styleSheet, DrawState drawState)
        {
            // A disabled list bar overrides the state the caller passed, so every part is drawn
            // from the disabled style.
            if (!m_listbar.Enabled)
                drawState = DrawState.Disable;

            UiStyle ps = TabPainter.SelectStyle(styleSheet, drawState);

            Drawing render = new Drawing(m_cache);

            // Background goes first, then borders and foreground are drawn over it.
            render.DrawBackground(g, ps, rc);
            render.DrawBorders(g, ps, rc);
            render.DrawForeground(g, ps, rc);
        }

        public void DrawGroup(
            Graphics g, UiListBarGroup group,
            Rectangle rc, UiPanelStyle styleSheet,
            DrawState drawState, Rectangle rcClip)
        {
            if (!m_listbar.Enabled)
                drawState = DrawState.Disable;

            UiStyle ps = TabPainter.SelectStyle(styleSheet, drawState);
            Drawing render = new Drawing (m_cache);

            render.DrawBackground(
                g, ps, group.HeaderBounds);
            render.DrawBorders(
                g, ps, group.HeaderBounds);
            if (group.Text != null && group.Text.Length > 0)
            {
                // The last argument is true only for a horizontal list bar.
                render.DrawText(
                    g, ps, group.TextBounds, group.Text, 
                    m_listbar.Orientation == ButtonBarOrientation.Horizontal);
            }
            if (group.Image != null)
            {
                // Drawn at natural size; ImageBounds supplies only the position.
                g.DrawImageUnscaled(group.Image, group.ImageBounds);
            }

            // The dotted rectangle surrounds the whole rc, not just the header. It appears only on
            // the focused group while the control itself has focus.
            if (m_listbar.Focused && (m_listbar.FocusedGroup == group))
 			{
				ControlPaint.DrawBorder(g, rc, SystemColors.ControlText, ButtonBorderStyle.Dotted);
			}
        }
    }

    /// <summary>
    /// Adds a solid fill under the style's background and one-pixel solid frames: the list bar's
    /// fore colour around the background, and a DarkDark shade of the back colour around each
    /// header.
    /// </summary>
    internal class ListBarFlatRenderer : IListBarPainter
    {
        UiListBar m_listbar;
        GDIObjectCache m_cache;

        internal ListBarFlatRenderer(UiListBar listbar)
        {
            m_listbar = listbar;
            m_cache = new GDIObjectCache();
        }

        public void DrawBackground(
            Graphics g, Rectangle rc, 
            string s, UiPanelStyle styleSheet, DrawState drawState)
        {
            if (!m_listbar.Enabled)
                drawState = DrawState.Disable;

            UiStyle ps = TabPainter.SelectStyle(styleSheet, drawState);

            Drawing render = new Drawing(m_cache);

            Color backColor = (ps.BackColor ==Color.Empty ? m_listbar.BackColor:ps.BackColor);
            Color surfaceColor = m_listbar.ForeColor;

            // The solid fill comes first so the style's own background is drawn over it.
            g.FillRectangle(new SolidBrush(backColor), rc);

            render.DrawBackground(g, ps, rc);
            // Border changes are made on a clone so the style returned by SelectStyle keeps its
            // own border.
            UiStyle ptemp = (UiStyle) ps.Clone();
            ptemp.Border.Width = 1;
            ptemp.Border.Color = surfaceColor;
            ptemp.Border.Style = BorderStyle.Solid;
            render.DrawBorders(g, ptemp, rc);
            ptemp.Dispose();
        }

        public void DrawGroup(
            Graphics g, UiListBarGroup group,
            Rectangle rc, UiPanelStyle styleSheet,
            DrawState drawState, Rectangle rcClip)
        {
            if (!m_listbar.Enabled)
                drawState = DrawState.Disable;

            UiStyle ps = TabPainter.SelectStyle(styleSheet, drawState);
            Drawing render = new Drawing (m_cache);

            Color backColor = (ps.BackColor ==Color.Empty ? m_listbar.BackColor:ps.BackColor);
            Color foreColor = (ps.ForeColor == Color.Empty) ? m_listbar.ForeColor : ps.ForeColor;
            // This has an effect only when the style's fore colour was empty. For example, with an
            // empty style fore colour and a Black list bar, foreColor is Black and ps.ForeColor
            // becomes Black, which DrawText then uses.
            if (foreColor==m_listbar.ForeColor)
                ps.ForeColor= foreColor;
            Color outterColor = ControlPaint.DarkDark(backColor);

            // Headers outside the clip rectangle are skipped entirely, including their text, image
            // and focus rectangle.
            if (rcClip.IntersectsWith(group.HeaderBounds))
            {
                // The vertical-gradient clone is painted first and the style's own background over
                // it. The same clone is then reused for the header frame.
                UiStyle gradientStyle = (UiStyle) ps.Clone();
                gradientStyle.BackColor = backColor;
                gradientStyle.BackOptions.Style = FillStyle.GradientVertical;
                render.DrawBackground(g, gradientStyle, group.HeaderBounds);

                render.DrawBackground(g, ps, group.HeaderBounds);

                gradientStyle.Border.Width = 1;
                gradientStyle.Border.Style = BorderStyle.Solid;
                gradientStyle.Border.Color = outterColor;
                render.DrawBorders(g, gradientStyle, group.HeaderBounds);
                gradientStyle.Dispose();

                if (group.Text != null && group.Text.Length > 0)
                {
                    render.DrawText(
                        g, ps, group.TextBounds, group.Text,
                        m_listbar.Orientation == ButtonBarOrientation.Horizontal);
                }
                if (group.Image != null)
                {
                    g.DrawImageUnscaled(group.Image, group.ImageBounds);
                }

                if (m_listbar.Focused && (m_listbar.FocusedGroup == group))
                {
                    ControlPaint.DrawBorder(g, rc, SystemColors.ControlText, ButtonBorderStyle.Dotted);
                }
            }
        }
    }

    /// <summary>
    /// Gives the background a one-pixel two-tone frame and gives group headers one or two two-tone
    /// frames, with colours that depend on the draw state.
    /// </summary>
    internal class ListBarShadedRenderer : IListBarPainter
    {
        UiListBar m_listbar;
        GDIObjectCache m_cache;

        internal ListBarShadedRenderer(UiListBar listbar)
        {
            m_listbar = listbar;
            m_cache = new GDIObjectCache();
        }

        public void DrawBackground(
            Graphics g, Rectangle rc, 
            string s, UiPanelStyle styleSheet, DrawState drawState)
        {
            if (!m_listbar.Enabled)
                drawState = DrawState.Disable;

            UiStyle ps = TabPainter.SelectStyle(styleSheet, drawState);

            Drawing render = new Drawing(m_cache);

            Color backColor = (ps.BackColor ==Color.Empty ? m_listbar.BackColor:ps.BackColor);

            g.FillRectangle(new SolidBrush(backColor), rc);

            render.DrawBackground(g, ps, rc);

            // Top and left take the darker shade, while bottom and right take the lighter one.
            Color topLeftColor = ControlPaint.Dark(backColor);
            Color bottomRightColor = ControlPaint.LightLight(backColor);
            // For a disabled bar the dark edge is passed through LightLight so it becomes paler.
            // The bottom-right colour is set again to the same value.
            if (drawState == DrawState.Disable)
            {
                bottomRightColor = ControlPaint.LightLight(backColor);
                topLeftColor = ControlPaint.LightLight(ControlPaint.Dark(backColor));
            }

            // Border sets the general colour, then BorderBottom and BorderRight override it,
            // giving two colours on one frame.
            UiStyle styleCopy = (UiStyle) ps.Clone();
            styleCopy.Border.Width = 1;
            styleCopy.Border.Color = topLeftColor;
            styleCopy.Border.Style = BorderStyle.Solid;

            styleCopy.BorderBottom.Color = bottomRightColor;
            styleCopy.BorderRight.Color = bottomRightColor;

            render.DrawBorders(g, styleCopy, rc);

            styleCopy.Dispose();
        }

        public void DrawGroup(
            Graphics g, UiListBarGroup group,
            Rectangle rc, UiPanelStyle styleSheet,
            DrawState drawState, Rectangle rcClip)
        {
            if (!m_listbar.Enabled)
                drawState = DrawState.Disable;

            UiStyle ps = TabPainter.SelectStyle(styleSheet, drawState);
            Drawing render = new Drawing (m_cache);

            Color backColor = (ps.BackColor ==Color.Empty ? m_listbar.BackColor:ps.BackColor);
            Color foreColor = (ps.ForeColor == Color.Empty) ? m_listbar.ForeColor : ps.ForeColor;
            if (foreColor==m_listbar.ForeColor)
                ps.ForeColor= foreColor;

            // These stay Empty unless the state is Popup or Selected.
            Color outerTopLeftColor = Color.Empty;
            Color outerBottomRightColor = Color.Empty;
            Color innerBottomRightColor;
            Color innerTopLeftColor;

            // Stays 1 for Popup, Selected and any unlisted state, which enables the 2-pixel outer
            // frame below. Normal and Disable set it to 0, so only the inner frame is drawn.
            int bottomLeftWidth = 1;

            // For Popup the outer frame is Light top/left and Dark bottom/right, and the inner
            // frame is LightLight and DarkDark. Selected puts the dark shades on top/left instead.
            // An unlisted state keeps width 1 with Empty outer colours.
            switch(drawState)
            {
                case DrawState.Normal:
                {
                    innerBottomRightColor = ControlPaint.Dark(backColor);
                    innerTopLeftColor = ControlPaint.LightLight(backColor);
                    bottomLeftWidth = 0;
                }
                    break;
                case DrawState.Disable:
                {
                    innerBottomRightColor = ControlPaint.LightLight(backColor);
                    innerTopLeftColor = ControlPaint.LightLight(backColor);
                    bottomLeftWidth = 0;
                }
                    break;
                case DrawState.Popup:
                {
                    innerBottomRightColor = ControlPaint.DarkDark(backColor);
                    outerBottomRightColor = ControlPaint.Dark(backColor);
                    innerTopLeftColor = ControlPaint.LightLight(backColor);
                    outerTopLeftColor = ControlPaint.Light(backColor);
                }
                    break;
                case DrawState.Selected:
                {
                    innerTopLeftColor = ControlPaint.DarkDark(backColor);
                    outerTopLeftColor = ControlPaint.Dark(backColor);
                    outerBottomRightColor = ControlPaint.LightLight(backColor);
                    innerBottomRightColor = ControlPaint.Light(backColor);
                }
                    break;
                default:
                {
                    innerBottomRightColor = ControlPaint.Dark(backColor);
                    innerTopLeftColor = ControlPaint.LightLight(backColor);
                }
                    break;
            }

            if (rcClip.IntersectsWith(group.HeaderBounds))
            {
                UiStyle styleCopy = (UiStyle) ps.Clone();
                styleCopy.BackColor = backColor;
                styleCopy.BackOptions.Style = FillStyle.GradientVertical;
                styleCopy.Border.Style = BorderStyle.Solid;
                render.DrawBackground(g, styleCopy, group.HeaderBounds);

                render.DrawBackground(g, ps, group.HeaderBounds);

                Rectangle rcPs = group.HeaderBounds;

                // The 2-pixel outer frame is drawn first, then the 1-pixel inner frame over the
                // same rectangle.
                if (bottomLeftWidth > 0)
                {
                    styleCopy.Border.Width = 2;
                    styleCopy.Border.Color = outerTopLeftColor;
                
                    styleCopy.BorderBottom.Color = outerBottomRightColor;
                    styleCopy.BorderRight.Color = outerBottomRightColor;

                    render.DrawBorders(g, styleCopy, rcPs);
                }

                styleCopy.Border.Width = 1;
                styleCopy.Border.Color = innerTopLeftColor;

                styleCopy.BorderBottom.Color = innerBottomRightColor;
                styleCopy.BorderRight.Color = innerBottomRightColor;

                render.DrawBorders(g, styleCopy, rcPs);

                if (group.Text != null && group.Text.Length > 0)
                {
                    render.DrawText(
                        g, ps, group.TextBounds, group.Text,
                        m_listbar.Orientation == ButtonBarOrientation.Horizontal);
                }
                if (group.Image != null)
                {
                    g.DrawImageUnscaled(group.Image, group.ImageBounds);
                }

                if (m_listbar.Focused && (m_listbar.FocusedGroup == group))
 			    {
				    ControlPaint.DrawBorder(g, rc, SystemColors.ControlText, ButtonBorderStyle.Dotted);
			    }
                styleCopy.Dispose();
            }
        }
    }

    /// <summary>
    /// Draws a one-pixel black frame around the background and a DarkDark frame around each group
    /// header.
    /// </summary>
    internal class ListBarOutlineRenderer : IListBarPainter
    {
        UiListBar m_listbar;
        GDIObjectCache m_cache;

        internal ListBarOutlineRenderer(UiListBar listbar)
        {
            m_listbar = listbar;
            m_cache = new GDIObjectCache();
        }

        public void DrawBackground(
            Graphics g, Rectangle rc, 
            string s, UiPanelStyle styleSheet, DrawState drawState)
        {
            if (!m_listbar.Enabled)
                drawState = DrawState.Disable;

            UiStyle ps = TabPainter.SelectStyle(styleSheet, drawState);

            Drawing render = new Drawing(m_cache);

            Color backColor = (ps.BackColor ==Color.Empty ? m_listbar.BackColor:ps.BackColor);

            g.FillRectangle(new SolidBrush(backColor), rc);

            render.DrawBackground(g, ps, rc);
            UiStyle styleCopy = (UiStyle) ps.Clone();
            styleCopy.Border.Width = 1;
            styleCopy.Border.Color = Color.Black;
            styleCopy.Border.Style = BorderStyle.Solid;
            render.DrawBorders(g, styleCopy, rc);
            styleCopy.Dispose();
        }

        public void DrawGroup(
            Graphics g, UiListBarGroup group,
            Rectangle rc, UiPanelStyle styleSheet,
            DrawState drawState, Rectangle rcClip)
        {
            if (!m_listbar.Enabled)
                drawState = DrawState.Disable;

            UiStyle ps = TabPainter.SelectStyle(styleSheet, drawState);
            Drawing render = new Drawing (m_cache);

            Color backColor = (ps.BackColor ==Color.Empty ? m_listbar.BackColor:ps.BackColor);
            Color foreColor = (ps.ForeColor == Color.Empty) ? m_listbar.ForeColor : ps.ForeColor;
            if (foreColor==m_listbar.ForeColor)
                ps.ForeColor= foreColor;

            Color darkdark = ControlPaint.DarkDark(backColor);

            if (rcClip.IntersectsWith(group.HeaderBounds))
            {
                UiStyle styleCopy = (UiStyle) ps.Clone();
                styleCopy.BackColor = backColor;
                styleCopy.BackOptions.Style = FillStyle.GradientVertical;
                render.DrawBackground(g, styleCopy, group.HeaderBounds);

                render.DrawBackground(g, ps, group.HeaderBounds);

                styleCopy.Border.Width = 1;
                styleCopy.Border.Color = darkdark;
                // The Popup state gives the header an InsetDouble border; every other state uses a
                // single solid line.
                if (drawState==DrawState.Popup)
                    styleCopy.Border.Style = BorderStyle.InsetDouble;
                else
                    styleCopy.Border.Style = BorderStyle.Solid;
                render.DrawBorders(g, styleCopy, group.HeaderBounds);
                styleCopy.Dispose();

                if (group.Text != null && group.Text.Length > 0)
                {
                    render.DrawText(
                        g, ps, group.TextBounds, group.Text,
                        m_listbar.Orientation == ButtonBarOrientation.Horizontal);
                }
                if (group.Image != null)
                {
                    g.DrawImageUnscaled(group.Image, group.ImageBounds);
                }

                if (m_listbar.Focused && (m_listbar.FocusedGroup == group))
 			    {
				    ControlPaint.DrawBorder(g, rc, SystemColors.ControlText, ButtonBorderStyle.Dotted);
			    }
            }
        }
    }
}
