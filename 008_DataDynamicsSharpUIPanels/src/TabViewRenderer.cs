/*
 * Paints the parts of a tab view: its overall background and pages area, each tab header, the
 * close and scroll buttons, and a page's client area. Each method forces the disabled state when
 * the view (and, for pages, the page) is disabled, picks a style from the given style sheet
 * through TabPainter.SelectStyle, and then asks a Drawing helper to fill, outline and decorate the
 * area. Every helper is built over the one cache this renderer holds. Tab headers take a
 * caller-supplied background bitmap, which is copied back at rounded corners and under the scroll
 * buttons. DrawClientTabPage builds its own off-screen bitmap and copies only the clip rectangle
 * to the target.
 */
using System.Drawing;
using System.Windows.Forms; 
using RoundedCorners = DataDynamics.Shared.RoundedCornerFlags;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Reads all layout and state from the owning view on each call, so its output follows any
	/// change to the view's properties.
	/// </summary>
	internal class TabViewRenderer : ITabPagePainter
	{
		#region Private Members
        /// <summary>
        /// Set once by the constructor and dereferenced without null checks by every drawing
        /// method.
        /// </summary>
        private UiTabView tabView;
        /// <summary>
        /// Passed to each Drawing helper this renderer creates, so all of them share the same
        /// cache.
        /// </summary>
        private DataDynamics.InternalClasses.GDIObjectCache cache;
		#endregion

		#region Ctor
		internal TabViewRenderer(UiTabView tabView)
		{
            this.tabView = tabView;
            this.cache = new DataDynamics.InternalClasses.GDIObjectCache();
		}
		#endregion

        #region Implement interface member functions
        /// <summary>
        /// Paints rc in the order background, borders, foreground. When the view has pages, it then
        /// paints the pages area in the selected-tab style chosen for the same state, so a disabled
        /// view also gets the disabled selected style there.
        /// </summary>
        public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
        {
            // The view's state overrides whatever state the caller passed.
            if (!tabView.Enabled) drawState = DrawState.Disabled;
            DataDynamics.Shared.UiStyle ds = TabPainter.SelectStyle(styleSheet, drawState);
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            DataDynamics.Shared.UiStyleInfo styleInfo = new DataDynamics.Shared.UiStyleInfo(ds);

            // Draw background and then borders
            drawing.DrawBackground(g, ds, rc);
            drawing.DrawBorders(g, ds, rc);
            drawing.DrawForeground(g, ds, rc);
            // With no pages, the pages area keeps whatever the outer background painted.
            if (tabView.TabPageCount > 0)
            {
                DataDynamics.Shared.UiStyle selTabStyle = TabPainter.SelectStyle(tabView.Styles.SelectedTabStyle, drawState);
                // The solid fill uses the style's back color, or the view's BackColor when that is
                // empty. The styled background is then drawn over the same rectangle.
                g.FillRectangle(
                    new SolidBrush(selTabStyle.BackColor.IsEmpty ? tabView.BackColor : selTabStyle.BackColor),
                    tabView.PagesArea);
                drawing.DrawBackground(g, selTabStyle, tabView.PagesArea);
            }
        }        

        /// <summary>
        /// Draws one tab header. Background, foreground and borders use the outline's base points
        /// before its corners are moved. Then come the rounded corners, the focus cue, the text,
        /// the image and the scroll-button cleanup. bmpBack must be in the same coordinate space as
        /// g, because pixels are copied from a rectangle in it to the same rectangle on g.
        /// </summary>
        public void DrawTabPage(Graphics g, UiTabPage tabPage, Rectangle rc,
			UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip, Bitmap bmpBack)
		{
            // Selection is decided by reference equality with the view's SelectedTab.
            bool Selected = (tabView.SelectedTab == tabPage);
            if (!tabView.Enabled || !tabPage.Enabled)
				drawState = DrawState.Disabled;

            DataDynamics.Shared.UiStyle ds = TabPainter.SelectStyle(styleSheet, drawState);
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            
            // The corner points of this outline are moved further down, after the background and
            // borders have used BasePoints.
            TabOutline q = tabPage.Quadrilateral;
            Rectangle r = tabPage.TabArea;

            // Draw background and then borders
            if (tabView.TabStyle == TabStyle.Ribbon && Selected)
                drawing.DrawBackground(g, ds, r, q.BasePoints);
            else
                drawing.DrawBackground(g, ds, r, q.BasePoints);


            // Stays zero for every non-Ribbon style. For Ribbon it takes the single flag that
            // matches the tab position.
            DataDynamics.Shared.Borders borders = (DataDynamics.Shared.Borders)0;
            if (tabView.TabStyle == TabStyle.Ribbon)
            {
                if (tabView.TabPosition == TabPosition.Right)
                    borders = DataDynamics.Shared.Borders.Right;
                else if (tabView.TabPosition == TabPosition.Bottom)
                    borders = DataDynamics.Shared.Borders.Bottom;
                else if (tabView.TabPosition == TabPosition.Left)
                    borders = DataDynamics.Shared.Borders.Left;
                else if (tabView.TabPosition == TabPosition.Top)
                    borders = DataDynamics.Shared.Borders.Top;
            }
            // The foreground goes under the borders here, unlike DrawBackground, where the borders
            // are drawn first.
            drawing.DrawForeground(g, ds, tabPage.TabArea);
            drawing.DrawBorders(g, ds, q.BasePoints, borders);


            // Example: an outline from (10,5) to (60,25) gets TopRight (59,5), BottomRight (59,24)
            // and BottomLeft (10,24). TopLeft stays (10,5).
            Point p;
            // Make 1 pixel inset and then start doing rounded corners
	        p= q.TopRight;
	        p.X -= 1;
	        q.TopRight = p;

	        p= q.BottomRight;
	        p.X -= 1;
	        p.Y -= 1;
	        q.BottomRight = p;

	        p= q.BottomLeft;
	        p.Y -= 1;
	        q.BottomLeft = p;


            // Shared by the four corner blocks below. Each block decides bDraw, restores a 2x2
            // patch from bmpBack at the corner, and draws a three-point curve across it in that
            // side's border color.
            Pen penBorder;
            bool bDraw;
            Rectangle rcBorder;
            Point[] ptBorders;

            // Draw Rounded Corners
            if ((tabView.RoundedCorners & RoundedCorners.TopLeft) != 0)
            {
                // Top-left is skipped when LeftAngle is positive, or for Ribbon tabs on the Right
                // or Bottom.
                bDraw = true;
                if (tabView.LeftAngle > 0)
                    bDraw = false;
                else if (tabView.TabStyle == TabStyle.Ribbon)
                {
                    if (tabView.TabPosition == TabPosition.Right ||
                        tabView.TabPosition == TabPosition.Bottom)
                        bDraw = false;
                }

                if (bDraw)
                {
                    penBorder = new Pen(ds.BorderLeft.Color, 1.0f);
                    rcBorder = Rectangle.Empty;
                    // Example: TopLeft (10,5) restores the 2x2 patch at (10,5), then curves
                    // through (10,7), (11,6) and (12,5).
                    rcBorder.X = q.TopLeft.X; rcBorder.Y = q.TopLeft.Y;
                    rcBorder.Height = 2; rcBorder.Width = 2;
                    g.DrawImage(bmpBack, rcBorder, rcBorder, GraphicsUnit.Pixel);
                    ptBorders = new Point[3];
                    ptBorders[0] = q.TopLeft; ptBorders[0].Y += 2;
                    ptBorders[1] = q.TopLeft; ptBorders[1].Offset(1, 1);
                    ptBorders[2] = q.TopLeft; ptBorders[2].X += 2;
                    g.DrawCurve(penBorder, ptBorders);
                }
            }

            if ((tabView.RoundedCorners & RoundedCorners.TopRight) != 0)
            {
                // Top-right is skipped for Left or Bottom tabs when the style is Ribbon or
                // RightAngle is positive. For Top tabs it is skipped when RightAngle is positive,
                // and for Right tabs when LeftAngle is positive.
                bDraw = true;
                if (tabView.TabPosition == TabPosition.Left)
                {
                    if (tabView.TabStyle == TabStyle.Ribbon)
                        bDraw = false;
                    else if (tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Bottom)
                {
                    if (tabView.TabStyle == TabStyle.Ribbon)
                        bDraw = false;
                    else if (tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Top)
                {
                    if (tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Right)
                {
                    if (tabView.LeftAngle > 0)
                        bDraw = false;
                }

                if (bDraw)
                {
                    penBorder = new Pen(ds.BorderRight.Color, 1.0f);
                    rcBorder = Rectangle.Empty;
                    // The patch starts one pixel left of the corner. TopRight (59,5) gives a patch
                    // at (58,5) and a curve through (57,5), (58,6) and (59,7).
                    rcBorder.X = q.TopRight.X - 1; rcBorder.Y = q.TopRight.Y;
                    rcBorder.Height = 2; rcBorder.Width = 2;
                    g.DrawImage(bmpBack, rcBorder, rcBorder, GraphicsUnit.Pixel);
                    ptBorders = new Point[3];
                    ptBorders[0] = q.TopRight; ptBorders[0].Offset(-2, 0);
                    ptBorders[1] = q.TopRight; ptBorders[1].Offset(-1, 1);
                    ptBorders[2] = q.TopRight; ptBorders[2].Offset(0, 2);
                    g.DrawCurve(penBorder, ptBorders);
                }
            }

            if ((tabView.RoundedCorners & RoundedCorners.BottomLeft) != 0)
            {
                // Bottom-left is skipped for Right or Top tabs when the style is Ribbon or
                // LeftAngle is positive. For Bottom tabs it is skipped when LeftAngle is positive,
                // and for Left tabs when RightAngle is positive.
                bDraw = true;
                if (tabView.TabPosition == TabPosition.Right)
                {
                    if (tabView.TabStyle == TabStyle.Ribbon)
                        bDraw = false;
                    else if (tabView.LeftAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Top)
                {
                    if (tabView.TabStyle == TabStyle.Ribbon)
                        bDraw = false;
                    else if (tabView.LeftAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Bottom)
                {
                    if (tabView.LeftAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Left)
                {
                    if (tabView.RightAngle > 0)
                        bDraw = false;
                }

                if (bDraw)
                {
                    penBorder = new Pen(ds.BorderLeft.Color, 1.0f);
                    rcBorder = Rectangle.Empty;
                    // BottomLeft (10,24) gives a patch at (10,23) and a curve through (12,24),
                    // (11,23) and (10,22).
                    rcBorder.X = q.BottomLeft.X; rcBorder.Y = q.BottomLeft.Y - 1;
                    rcBorder.Height = 2; rcBorder.Width = 2;
                    g.DrawImage(bmpBack, rcBorder, rcBorder, GraphicsUnit.Pixel);
                    ptBorders = new Point[3];
                    ptBorders[0] = q.BottomLeft; ptBorders[0].Offset(2, 0);
                    ptBorders[1] = q.BottomLeft; ptBorders[1].Offset(1, -1);
                    ptBorders[2] = q.BottomLeft; ptBorders[2].Offset(0, -2);
                    g.DrawCurve(penBorder, ptBorders);
                }
            }

            if ((tabView.RoundedCorners & RoundedCorners.BottomRight) != 0)
            {
                // Bottom-right is skipped for Left or Top tabs when the style is Ribbon or
                // RightAngle is positive. For Bottom and Right tabs it is skipped only when
                // RightAngle is positive.
                bDraw = true;
                if (tabView.TabPosition == TabPosition.Left)
                {
                    if (tabView.TabStyle == TabStyle.Ribbon)
                        bDraw = false;
                    else if (tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Top)
                {
                    if (tabView.TabStyle == TabStyle.Ribbon)
                        bDraw = false;
                    else if (tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Bottom)
                {
                    if (tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (tabView.TabPosition == TabPosition.Right)
                {
                    if (tabView.RightAngle > 0)
                        bDraw = false;
                }

                if (bDraw)
                {
                    penBorder = new Pen(ds.BorderRight.Color, 1.0f);
                    rcBorder = Rectangle.Empty;
                    // BottomRight (59,24) gives a patch at (58,23) and a curve through (57,24),
                    // (58,23) and (59,22).
                    rcBorder.X = q.BottomRight.X - 1; rcBorder.Y = q.BottomRight.Y - 1;
                    rcBorder.Height = 2; rcBorder.Width = 2;
                    g.DrawImage(bmpBack, rcBorder, rcBorder, GraphicsUnit.Pixel);
                    ptBorders = new Point[3];
                    ptBorders[0] = q.BottomRight; ptBorders[0].Offset(-2, 0);
                    ptBorders[1] = q.BottomRight; ptBorders[1].Offset(-1, -1);
                    ptBorders[2] = q.BottomRight; ptBorders[2].Offset(0, -2);
                    g.DrawCurve(penBorder, ptBorders);
                }
            }

            // The dotted focus frame appears only on the selected tab while the view has keyboard
            // focus. It is the outline's inner bounds shrunk by 2 on each side, so 40x16 becomes
            // 36x12.
            if (tabView.HasKeyboardFocus)
            {
                Rectangle rcFocus = q.InnerBounds;
                rcFocus.Inflate(-2, -2);
                if (tabPage == tabView.SelectedTab)
                    ControlPaint.DrawBorder(g, rcFocus, SystemColors.ControlText, ButtonBorderStyle.Dotted);
            }
           
            // Draw Text
            if (tabPage.Text !=null && tabPage.Text.Length >0)
            {
                // Text is skipped when it is null or empty, or when its area has zero size.
                if (!tabPage.TextArea.Size.IsEmpty)
                {
                    bool rotated = false;
                    // Text rotates only when RotateVertical is set and the tabs sit on the left or
                    // right. Top and bottom tabs never rotate.
                    if (tabView.RotateVertical)
                        rotated = (tabView.TabPosition == TabPosition.Left ||
                                   tabView.TabPosition == TabPosition.Right);

                    drawing.DrawText(g, ds, tabPage.TextArea, tabPage.Text, rotated);
                }
            }

            // Draw Image
            Image imgTabPage = tabPage.Image;
            if (imgTabPage != null)
            {
                // Drawn after the text at the image area's location without scaling, so where the
                // two overlap the image lies on top.
                g.DrawImageUnscaled(imgTabPage, tabPage.ImageArea);
            }

            // Remove scroll button drawing artifacts
            if (tabPage.TabArea.IntersectsWith(tabView.ScrollButtonsBounds))
            {
                // Runs last, so the restored button bounds cover any tab background, text or image
                // that reached under the scroll buttons.
                g.DrawImage(bmpBack, tabView.ScrollButtonsBounds, tabView.ScrollButtonsBounds, GraphicsUnit.Pixel);
            }
        }

		/// <summary>
		/// Buttons paint background, foreground and borders over rc, then a glyph in the style's
		/// fore color, or in the view's ForeColor when that is empty. The scroll buttons below
		/// differ from this one only in the glyph they draw.
		/// </summary>
		public void DrawCloseButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
            if (!tabView.Enabled)
                drawState = DrawState.Disabled;

            DataDynamics.Shared.UiStyle ds = TabPainter.SelectStyle(styleSheet, drawState);
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            
            drawing.DrawBackground(g, ds, rc);
            drawing.DrawForeground(g, ds, rc);
            drawing.DrawBorders(g, ds, rc);

            Color clrForeColor = ds.ForeColor.IsEmpty ? tabView.ForeColor : ds.ForeColor ;
			ArrowGlyphs.DrawCloseX(g, rc, clrForeColor, ds);
		}

        /// <summary>
        /// Glyph: a left arrow with a bar.
        /// </summary>
        public void DrawFirstButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            if (!tabView.Enabled)
                drawState = DrawState.Disabled;

            DataDynamics.Shared.UiStyle ds = TabPainter.SelectStyle(styleSheet, drawState);
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            
            drawing.DrawBackground(g, ds, rc);
            drawing.DrawForeground(g, ds, rc);
            drawing.DrawBorders(g, ds, rc);

            Color clrForeColor = ds.ForeColor.IsEmpty ? tabView.ForeColor : ds.ForeColor ;
            ArrowGlyphs.DrawLeftArrowWithBar(g, rc, clrForeColor, ds);
        }

        /// <summary>
        /// Glyph: a plain left arrow.
        /// </summary>
        public void DrawPreviousButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            if (!tabView.Enabled)
                drawState = DrawState.Disabled;

            DataDynamics.Shared.UiStyle ds = TabPainter.SelectStyle(styleSheet, drawState);
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            
            drawing.DrawBackground(g, ds, rc);
            drawing.DrawForeground(g, ds, rc);
            drawing.DrawBorders(g, ds, rc);

            Color clrForeColor = ds.ForeColor.IsEmpty ? tabView.ForeColor : ds.ForeColor ;
            ArrowGlyphs.DrawLeftArrow(g, rc, clrForeColor, ds);
        }

        /// <summary>
        /// Glyph: a plain right arrow.
        /// </summary>
        public void DrawNextButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            if (!tabView.Enabled)
                drawState = DrawState.Disabled;

            DataDynamics.Shared.UiStyle ds = TabPainter.SelectStyle(styleSheet, drawState);
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            
            drawing.DrawBackground(g, ds, rc);
            drawing.DrawForeground(g, ds, rc);
            drawing.DrawBorders(g, ds, rc);

            Color clrForeColor = ds.ForeColor.IsEmpty ? tabView.ForeColor : ds.ForeColor ;
            ArrowGlyphs.DrawRightArrow(g, rc, clrForeColor, ds);
        }

        /// <summary>
        /// Glyph: a right arrow with a bar.
        /// </summary>
        public void DrawLastButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            if (!tabView.Enabled)
                drawState = DrawState.Disabled;

            DataDynamics.Shared.UiStyle ds = TabPainter.SelectStyle(styleSheet, drawState);
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);
            
            drawing.DrawBackground(g, ds, rc);
            drawing.DrawForeground(g, ds, rc);
            drawing.DrawBorders(g, ds, rc);

            Color clrForeColor = ds.ForeColor.IsEmpty ? tabView.ForeColor : ds.ForeColor ;
            ArrowGlyphs.DrawRightArrowWithBar(g, rc, clrForeColor, ds);
        }

        public void DrawMoreTabsButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
        }

      
        /// <summary>
        /// Renders into an off-screen bitmap the size of the page's client area, then copies only
        /// rcClip to the same coordinates on g. rc and rcClip must therefore be in client
        /// coordinates. For example, rcClip (10,10,50,20) copies those bitmap pixels to (10,10).
        /// </summary>
        public void DrawClientTabPage(Graphics g, UiTabPage tabPage, Rectangle rc,
			UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip)
        {
            // A zero client width or height makes this Bitmap constructor throw.
            Bitmap bmpBack = new Bitmap(tabPage.ClientSize.Width, tabPage.ClientSize.Height);
            Graphics gBack = Graphics.FromImage(bmpBack);
            
            if (!tabView.Enabled || !tabPage.Enabled)
                    drawState = DrawState.Disabled;

            // Get our ui style from the styles sheet and then perform drawing
            DataDynamics.Shared.UiStyle ds = TabPainter.SelectStyle(styleSheet, drawState);
            DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(cache);

            drawing.DrawBackground(gBack, ds, rc);
            drawing.DrawForeground(gBack, ds, rc);

            // Only the borders are kept out of NonClipRegion. The background and foreground were
            // drawn before the clip was set, so they still cover it.
            if (!tabPage.NonClipRegion.IsEmpty)
                gBack.SetClip(tabPage.NonClipRegion, System.Drawing.Drawing2D.CombineMode.Exclude);
            drawing.DrawBorders(gBack, ds, rc);
            // The bitmap's Graphics is released before the bitmap is read for the copy.
            gBack.Dispose();

            // Copy the rcClip part of the off-screen image to the same place on the page.
            g.DrawImage(bmpBack,
                rcClip.X, rcClip.Y,
                rcClip, GraphicsUnit.Pixel);
            // The bitmap is created anew on each call and released once it has been copied.
            bmpBack.Dispose();
		}
        #endregion
    }
}
