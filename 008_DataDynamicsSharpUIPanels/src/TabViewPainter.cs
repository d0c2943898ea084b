/*
 * Paints a tab view: the control background and page area, each tab header (fill, frame, optional
 * rounded corners, focus rectangle, text and image), the close and first/previous/next/last scroll
 * buttons, and a tab page's client area. Each drawing call picks a UiStyle from the given style
 * sheet with TabPainter.SelectStyle, forcing DISABLED when the view (or, for pages, the page) is
 * disabled. It then passes fills, foregrounds and borders to a Drawing object built over the one
 * GDI cache this painter owns. Tab headers are drawn from the page's TabOutline vertices and use
 * the caller's bmpBack bitmap to repaint pixels under rounded corners and scroll buttons before or
 * after drawing. Apart from the view reference and the cache, nothing is kept between calls.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.Shared;
using RoundedCorners = DataDynamics.Shared.RoundedCornerFlags;

namespace DataDynamics.SharpUI.Panels
{
    //
    // Default Tab Painter
    //
    internal class TabViewPainter : ITabPagePainter
    {
        /// <summary>
        /// Owning tab view; read on every call for colours, enabled state, geometry and options.
        /// Set once in the constructor.
        /// </summary>
        private UiTabView _tabView;

        /// <summary>
        /// Shared by every Drawing created in this painter, so all of them draw through one cache
        /// for the painter's lifetime.
        /// </summary>
        private InternalClasses.GDIObjectCache m_GDICache;

        #region Constructors

        /// <summary>
        /// Binds the painter to a single tab view and gives it its own GDI object cache.
        /// </summary>
        internal TabViewPainter(UiTabView tabView)
        {
            _tabView = tabView;
            m_GDICache = new InternalClasses.GDIObjectCache();
        }

        #endregion

        #region Drawing functions

        //
        // Draw Tab Panel
        //
        public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
        {
            // A disabled view overrides whatever state the caller passed, so SelectStyle returns
            // the disabled style.
            if (!_tabView.Enabled)
                drawState = DrawState.DISABLED;

            UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
            // Color.Empty in the style means unset; the view's own BackColor is used then.
            Color cr = (style.BackColor == Color.Empty) ? _tabView.BackColor : style.BackColor;

            //
            // Draw Tab Panel background
            //

            g.FillRectangle(new SolidBrush(cr), rc);

            // Layer order matters: solid colour fill first, then the style's background over it,
            // then foreground, and borders last so nothing paints over them.
            Drawing drawing = new Drawing(m_GDICache);
            drawing.DrawBackground(g, style, rc);
            drawing.DrawForeground(g, style, rc);

            drawing.DrawBorders(g, style, rc);

            // With zero pages there is no page area to paint, and the whole rectangle keeps the
            // control background drawn above.
            if (_tabView.TabPageCount > 0)
            {
                //
                // draw pages background
                //

                g.FillRectangle(new SolidBrush(_tabView.SelectedTabBackColor),
                    _tabView.PagesArea);

                // The page area always uses the Normal variant of the selected-tab style, whatever
                // drawState was passed in.
                drawing.DrawBackground(g, _tabView.Styles.SelectedTabStyle.Normal, _tabView.PagesArea);
            }
        }

        //
        // Draw tab page area(including ALL states)
        //
        public void DrawTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, UiPanelStyle styleSheet,
            DrawState drawState, Rectangle rcClip, Bitmap bmpBack)
        {
            UiTabPage page = _tabView.SelectedTab;

            // Disabled beats selection; the selected tab is always painted in the HOT style, while
            // other tabs keep the state the caller passed.
            if (!_tabView.Enabled || !tabPage.Enabled)
                drawState = DrawState.DISABLED;
            else if (_tabView.SelectedTab == tabPage)
                drawState = DrawState.HOT;

            #region get draw info

            UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
            Drawing drawing = new Drawing(m_GDICache);

            #endregion

            #region initialize vertexes

            // The outline's vertices are adjusted below before any fill, frame or corner uses
            // them.
            TabOutline q = tabPage.Quadrilateral;

            //
            // shift vertexes to achieve nice appearance
            //

            Point pt = q.TopRight;
            // The right edge moves in one pixel and the bottom up one so one-pixel lines sit on
            // the tab's last column and row: TopRight (50,0) becomes (49,0), BottomRight (50,20)
            // becomes (49,19), BottomLeft (0,20) becomes (0,19).
            pt.X -= 1;
            q.TopRight = pt;

            pt = q.BottomRight;
            pt.X -= 1;
            pt.Y -= 1;
            q.BottomRight = pt;

            pt = q.BottomLeft;
            pt.Y -= 1;
            q.BottomLeft = pt;

            #endregion

            #region calc draw colors

            // Base colour for this tab comes from the view, per page.
            Color cr = _tabView.GetTabBackColor(tabPage);

            SolidBrush sb;
            Pen pn;

            // HOT gets the lightest variant of the base colour and a lightened fore-colour pen;
            // PRESSED keeps the base colour with an even lighter pen; every other state uses the
            // base colour and the plain ForeColor.
            switch (drawState)
            {
                case DrawState.HOT:
                    sb = new SolidBrush(ControlPaint.LightLight(cr));
                    pn = new Pen(ControlPaint.Light(_tabView.ForeColor), 1);
                    break;
                case DrawState.PRESSED:
                    sb = new SolidBrush(cr);
                    pn = new Pen(ControlPaint.LightLight(_tabView.ForeColor), 1);
                    break;
                default:
                    sb = new SolidBrush(cr);
                    pn = new Pen(_tabView.ForeColor, 1);
                    break;
            }

            // The frame and the rounded corners share this pen so the corner curves join the frame
            // lines in the same colour: the tab appearance's flat border colour, where one is set.
            Color frameColor = _tabView.TabAppearance.FlatBorderColor;
            // With no flat border colour set, the frame falls back to a darkened view BackColor.
            Pen borderPen = new Pen(frameColor.IsEmpty ? ControlPaint.Dark(_tabView.BackColor) : frameColor, 1);

            #endregion
            //
            // fill background
            //

            if (tabPage.DrawState == DrawState.HOT && _tabView.TabStyle == TabStyle.Standard)
                drawing.DrawBackground(g, style, tabPage.TabArea, q.BasePoints);
            else
                drawing.DrawBackground(g, style, tabPage.TabArea, q.BasePoints);

            #region draw frame

            //
            // draw polygon
            //
            if (_tabView.TabStyle == TabStyle.Standard)
                g.DrawLines(borderPen, q.FramePoints);
            else
                g.DrawLines(borderPen, q.ClosedOutline);

            //
            // need draw focus
            //

            if (_tabView.HasKeyboardFocus)
            {
                // The focus rectangle is the outline's inner bounds shrunk 3 pixels on each side,
                // e.g. 60x20 at (10,5) becomes 54x14 at (13,8). It is drawn dotted in the frame
                // colour, and only on the selected tab while the view has keyboard focus.
                Rectangle frameRect = q.InnerBounds;
                frameRect.Inflate(-3, -3);

                if (tabPage == _tabView.SelectedTab)
                {
                    ControlPaint.DrawBorder(g, frameRect, borderPen.Color, ButtonBorderStyle.Dotted);
                }
            }

            #endregion

            #region draw rounded corners

            //
            // left top corner
            //
            if ((_tabView.RoundedCorners & RoundedCorners.TopLeft) != 0)
            {
                // The top-left corner is skipped when LeftAngle is positive, and in Standard style
                // when tabs sit on the Right or Bottom.
                bool bDraw = true;

                if (_tabView.LeftAngle > 0)
                    bDraw = false;
                else if (_tabView.TabStyle == TabStyle.Standard)
                    if (_tabView.TabPosition == TabPosition.Right ||
                        _tabView.TabPosition == TabPosition.Bottom)
                        bDraw = false;

                // Rounding works in two steps. First the 2x2 block at the vertex is repainted from
                // bmpBack, wiping the square corner of the frame. Then a three-point curve is
                // drawn across it. For TopLeft (10,5) the block is (10,5,2,2) and the curve runs
                // (10,7), (11,6), (12,5).
                if (bDraw)
                {
                    //
                    // draw left top corner vertex
                    //
                    Rectangle rect = System.Drawing.Rectangle.Empty;
                    rect.X = q.TopLeft.X;
                    rect.Y = q.TopLeft.Y;
                    rect.Height = 2;
                    rect.Width = 2;
                    // Source and destination rectangles are the same, so bmpBack must hold the
                    // background in the same coordinates as g.
                    g.DrawImage(bmpBack, rect, rect, GraphicsUnit.Pixel);

                    Point[] pointsRound = new Point[3];
                    pointsRound[0] = q.TopLeft; pointsRound[0].Y += 2;
                    pointsRound[1] = q.TopLeft; pointsRound[1].Offset(1, 1);
                    pointsRound[2] = q.TopLeft; pointsRound[2].X += 2;

                    g.DrawCurve(borderPen, pointsRound);
                }
            }

            //
            // right top corner
            //
            if ((_tabView.RoundedCorners & RoundedCorners.TopRight) > 0)
            {
                // Top-right rules by position: Left or Bottom never round in Standard style, and
                // otherwise skip when RightAngle is positive. Top skips when RightAngle is
                // positive. Right skips when LeftAngle is positive. Any other position draws.
                bool bDraw = true;

                if (_tabView.TabPosition == TabPosition.Left)
                {
                    if (_tabView.TabStyle == TabStyle.Standard)
                        bDraw = false;
                    else if (_tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Bottom)
                {
                    if (_tabView.TabStyle == TabStyle.Standard)
                        bDraw = false;
                    else if (_tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Top)
                {
                    if (_tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Right)
                {
                    if (_tabView.LeftAngle > 0)
                        bDraw = false;
                }


                if (bDraw)
                {
                    //
                    // draw rightTop corner vertex
                    //
                    Rectangle rect = System.Drawing.Rectangle.Empty;
                    // The block starts one column left of the vertex so it covers it. For TopRight
                    // (49,0) the block is (48,0,2,2) and the curve runs (47,0), (48,1), (49,2).
                    rect.X = q.TopRight.X - 1;
                    rect.Y = q.TopRight.Y;
                    rect.Height = 2;
                    rect.Width = 2;
                    g.DrawImage(bmpBack, rect, rect, GraphicsUnit.Pixel);

                    Point[] pointsRound = new Point[3];
                    pointsRound[0] = q.TopRight; pointsRound[0].Offset(-2, 0);
                    pointsRound[1] = q.TopRight; pointsRound[1].Offset(-1, 1);
                    pointsRound[2] = q.TopRight; pointsRound[2].Offset(0, 2);

                    g.DrawCurve(borderPen, pointsRound);
                }
            }

            //
            // left bottom corner
            //

            if ((this._tabView.RoundedCorners & RoundedCorners.BottomLeft) != 0)
            {
                // Bottom-left rules: Right or Top never round in Standard style, and otherwise
                // skip when LeftAngle is positive. Bottom skips when LeftAngle is positive. Left
                // skips when RightAngle is positive.
                bool bDraw = true;

                if (_tabView.TabPosition == TabPosition.Right)
                {
                    if (_tabView.TabStyle == TabStyle.Standard)
                        bDraw = false;
                    else if (_tabView.LeftAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Top)
                {
                    if (_tabView.TabStyle == TabStyle.Standard)
                        bDraw = false;
                    else if (_tabView.LeftAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Bottom)
                {
                    if (_tabView.LeftAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Left)
                {
                    if (_tabView.RightAngle > 0)
                        bDraw = false;
                }

                if (bDraw)
                {
                    //
                    // draw leftBottom corner vertex
                    //
                    Rectangle rect = System.Drawing.Rectangle.Empty;
                    rect.X = q.BottomLeft.X;
                    // The block starts one row above the vertex. For BottomLeft (0,19) the block
                    // is (0,18,2,2) and the curve runs (2,19), (1,18), (0,17).
                    rect.Y = q.BottomLeft.Y - 1;
                    rect.Height = 2;
                    rect.Width = 2;
                    g.DrawImage(bmpBack, rect, rect, GraphicsUnit.Pixel);

                    Point[] pointsRound = new Point[3];
                    pointsRound[0] = q.BottomLeft; pointsRound[0].Offset(2, 0);
                    pointsRound[1] = q.BottomLeft; pointsRound[1].Offset(1, -1);
                    pointsRound[2] = q.BottomLeft; pointsRound[2].Offset(0, -2);

                    g.DrawCurve(borderPen, pointsRound);
                }
            }

            //
            // right bottom corner
            //

            if ((this._tabView.RoundedCorners & RoundedCorners.BottomRight) != 0)
            {
                // Bottom-right rules: Left or Top never round in Standard style, and otherwise
                // skip when RightAngle is positive. Bottom and Right skip when RightAngle is
                // positive.
                bool bDraw = true;

                if (_tabView.TabPosition == TabPosition.Left)
                {
                    if (_tabView.TabStyle == TabStyle.Standard)
                        bDraw = false;
                    else if (_tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Top)
                {
                    if (_tabView.TabStyle == TabStyle.Standard)
                        bDraw = false;
                    else if (_tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Bottom)
                {
                    if (_tabView.RightAngle > 0)
                        bDraw = false;
                }
                else if (_tabView.TabPosition == TabPosition.Right)
                {
                    if (_tabView.RightAngle > 0)
                        bDraw = false;
                }

                if (bDraw)
                {
                    //
                    // draw rightBottom corner vertex
                    //
                    Rectangle rect = System.Drawing.Rectangle.Empty;
                    // The block starts one column left and one row up. For BottomRight (49,19) the
                    // block is (48,18,2,2) and the curve runs (47,19), (48,18), (49,17).
                    rect.X = q.BottomRight.X - 1;
                    rect.Y = q.BottomRight.Y - 1;
                    rect.Height = 2;
                    rect.Width = 2;
                    g.DrawImage(bmpBack, rect, rect, GraphicsUnit.Pixel);

                    Point[] pointsRound = new Point[3];
                    pointsRound[0] = q.BottomRight; pointsRound[0].Offset(-2, 0);
                    pointsRound[1] = q.BottomRight; pointsRound[1].Offset(-1, -1);
                    pointsRound[2] = q.BottomRight; pointsRound[2].Offset(0, -2);

                    g.DrawCurve(borderPen, pointsRound);
                }
            }

            #endregion

            #region ouput text and image

            // Text is drawn only when it is non-empty and its area has a size; an image needs both
            // a non-null image and a sized image area.
            bool bDrawText = (tabPage.Text != null && tabPage.Text.Length > 0 && !tabPage.TextArea.Size.IsEmpty);
            Image image = tabPage.Image;
            bool bDrawImage = (image != null && !tabPage.ImageArea.Size.IsEmpty);
            // Before drawing, the style's word wrapping is set from MultiLine: wrap when true,
            // truncate otherwise.
            bool rotate = false;

            // set text format
			if (_tabView.MultiLine)
				style.TextFormat.WordWrap = WordWrapping.Wrap;
			else
				style.TextFormat.WordWrap = WordWrapping.Truncate;

            if (bDrawText)
            {
                // Rotation applies only with RotateVertical on and tabs on the Left or Right; text
                // on Top or Bottom tabs is never rotated.
                if (_tabView.RotateVertical)
                    rotate = _tabView.TabPosition == TabPosition.Left ||
                             _tabView.TabPosition == TabPosition.Right;

                drawing.DrawForeground(g, style, tabPage.TextArea, tabPage.Text, rotate);
            }
            else
            {
                // Without text, the style foreground is still drawn, over the whole tab area
                // instead of the text area.
                drawing.DrawForeground(g, style, tabPage.TabArea);
            }

            // The image is drawn at ImageArea's location at its own size, over the text. If the
            // tab then overlaps the scroll buttons, that area is copied back from bmpBack so the
            // tab does not cover them.
            if (bDrawImage)
                g.DrawImageUnscaled(image, tabPage.ImageArea);

            #endregion

            //
            // remove previus rectangle
            //

            if (tabPage.TabArea.IntersectsWith(_tabView.ScrollButtonsBounds))
                g.DrawImage(bmpBack, _tabView.ScrollButtonsBounds, _tabView.ScrollButtonsBounds, GraphicsUnit.Pixel);
        }

        //
        // Close Button
        //
        public void DrawCloseButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            #region calc draw colors

            // A disabled view forces the disabled style and colours, whatever the caller passed.
            if (!_tabView.Enabled)
                drawState = DrawState.DISABLED;

            UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
            Color fr = _tabView.ForeColor;
            Color darkColor = _tabView.ForeColor;
            Color cr = _tabView.BackColor;

            // The state picks the tint: PRESSED darkens the view BackColor, HOT lightens it,
            // NORMAL and DISABLED use it as is. The foreground stays the view ForeColor in every
            // case.
            switch (drawState)
            {
                case DrawState.DISABLED:
                    fr = _tabView.ForeColor;
                    darkColor = ControlPaint.Dark(_tabView.BackColor);
                    cr = _tabView.BackColor;
                    break;
                case DrawState.NORMAL:
                    fr = _tabView.ForeColor;
                    darkColor = _tabView.ForeColor;
                    cr = _tabView.BackColor;
                    break;
                case DrawState.PRESSED:
                    fr = _tabView.ForeColor;
                    darkColor = _tabView.ForeColor;
                    cr = ControlPaint.Dark(_tabView.BackColor);
                    break;
                case DrawState.HOT:
                    fr = _tabView.ForeColor;
                    darkColor = _tabView.ForeColor;
                    cr = ControlPaint.Light(_tabView.BackColor);
                    break;
            }
            #endregion

            Drawing d = new Drawing(m_GDICache);
            
            // Colours set in the style win; Color.Empty falls back to the state-derived foreground
            // and tint.
            Color darkForeground = style.ForeColor == Color.Empty ? fr : style.ForeColor;                     
            Color backgroundtincture = (style.BackColor == Color.Empty) ? cr : style.BackColor;
            // The copy takes the tint, the fill-style change and the border overrides, leaving the
            // selected style untouched. The copy is painted first with FillStyle.False, then the
            // original style's background and foreground go over it.
            UiStyle styleCopy = style.Clone() as UiStyle;

            styleCopy.BackColor = backgroundtincture;
            styleCopy.BackOptions.Style = FillStyle.False;

            d.DrawBackground(g, styleCopy, rc);
            d.DrawBackground(g, style, rc);
            d.DrawForeground(g, style, rc);

            // The border always comes out one pixel, solid, in a darkened view BackColor, whatever
            // the style's own border says.
            styleCopy.Border.Width = 1;
			styleCopy.Border.Color = ControlPaint.Dark(_tabView.BackColor);
            styleCopy.Border.Style = Shared.BorderStyle.Solid;

			d.DrawBorders(g, styleCopy, rc);

			styleCopy.Dispose();

            // The glyph goes last, in the resolved foreground colour, using the original style
            // rather than the disposed copy.
            ArrowGlyphs.DrawCloseX(g, rc, darkForeground, style);
        }

        //
        // First Button
        //
        public void DrawFirstButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            #region calc draw colors

            // Same steps as DrawCloseButton: state colours, tinted style copy, forced one-pixel
            // border. Only the glyph differs.
            if (!_tabView.Enabled)
                drawState = DrawState.DISABLED;

            UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Color fr = _tabView.ForeColor;
			Color darkColor = _tabView.ForeColor;
			Color cr = _tabView.BackColor;

			switch (drawState)
			{
				case DrawState.DISABLED:
					fr = _tabView.ForeColor;
					darkColor = ControlPaint.Dark(_tabView.BackColor);
					cr = _tabView.BackColor;
					break;
				case DrawState.NORMAL:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = _tabView.BackColor;
					break;
				case DrawState.PRESSED:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = ControlPaint.Dark(_tabView.BackColor);
					break;
				case DrawState.HOT:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = ControlPaint.Light(_tabView.BackColor);
					break;
			}
            #endregion

			Drawing d = new Drawing(m_GDICache);
			
            Color darkForeground = style.ForeColor == Color.Empty ? fr : style.ForeColor;                     
            Color backgroundtincture = (style.BackColor == Color.Empty) ? cr : style.BackColor;
            UiStyle styleCopy = style.Clone() as UiStyle;

            styleCopy.BackColor = backgroundtincture;
            styleCopy.BackOptions.Style = FillStyle.False;

			d.DrawBackground(g, styleCopy, rc);
			d.DrawBackground(g, style, rc);
            d.DrawForeground(g, style, rc);

			styleCopy.Border.Width = 1;
            styleCopy.Border.Color = ControlPaint.Dark(_tabView.BackColor);
			styleCopy.Border.Style = Shared.BorderStyle.Solid;

			d.DrawBorders(g, styleCopy, rc);

			styleCopy.Dispose();

            // Glyph: a left arrow with a bar.
            ArrowGlyphs.DrawLeftArrowWithBar(g, rc, darkForeground, style);
        }

        //
        // Previous Button
        //
        public void DrawPreviousButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            #region calc draw colors

            // Same steps as DrawCloseButton, with a plain left arrow as the glyph.
            if (!_tabView.Enabled)
                drawState = DrawState.DISABLED;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Color fr = _tabView.ForeColor;
			Color darkColor = _tabView.ForeColor;
			Color cr = _tabView.BackColor;

			switch (drawState)
			{
				case DrawState.DISABLED:
					fr = _tabView.ForeColor;
					darkColor = ControlPaint.Dark(_tabView.BackColor);
					cr = _tabView.BackColor;
					break;
				case DrawState.NORMAL:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = _tabView.BackColor;
					break;
				case DrawState.PRESSED:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = ControlPaint.Dark(_tabView.BackColor);
					break;
				case DrawState.HOT:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = ControlPaint.Light(_tabView.BackColor);
					break;
			}
            #endregion

			Drawing d = new Drawing(m_GDICache);
			
            Color darkForeground = style.ForeColor == Color.Empty ? fr : style.ForeColor;                     
            Color backgroundtincture = (style.BackColor == Color.Empty) ? cr : style.BackColor;
            UiStyle styleCopy = style.Clone() as UiStyle;

            styleCopy.BackColor = backgroundtincture;
            styleCopy.BackOptions.Style = FillStyle.False;

			d.DrawBackground(g, styleCopy, rc);
			d.DrawBackground(g, style, rc);
            d.DrawForeground(g, style, rc);

			styleCopy.Border.Width = 1;
            styleCopy.Border.Color = ControlPaint.Dark(_tabView.BackColor);
            styleCopy.Border.Style = Shared.BorderStyle.Solid;

			d.DrawBorders(g, styleCopy, rc);

			styleCopy.Dispose();

            ArrowGlyphs.DrawLeftArrow(g, rc, darkForeground, style);
        }

        //
        // Next Button
        //
        public void DrawNextButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            #region calc draw colors

            // Same steps as DrawCloseButton, with a plain right arrow as the glyph.
            if (!_tabView.Enabled)
                drawState = DrawState.DISABLED;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Color fr = _tabView.ForeColor;
			Color darkColor = _tabView.ForeColor;
			Color cr = _tabView.BackColor;

			switch (drawState)
			{
				case DrawState.DISABLED:
					fr = _tabView.ForeColor;
					darkColor = ControlPaint.Dark(_tabView.BackColor);
					cr = _tabView.BackColor;
					break;
				case DrawState.NORMAL:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = _tabView.BackColor;
					break;
				case DrawState.PRESSED:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = ControlPaint.Dark(_tabView.BackColor);
					break;
				case DrawState.HOT:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = ControlPaint.Light(_tabView.BackColor);
					break;
			}
            #endregion

			Drawing d = new Drawing(m_GDICache);
			
            Color darkForeground = style.ForeColor == Color.Empty ? fr : style.ForeColor;                     
            Color backgroundtincture = (style.BackColor == Color.Empty) ? cr : style.BackColor;
            UiStyle styleCopy = style.Clone() as UiStyle;

            styleCopy.BackColor = backgroundtincture;
            styleCopy.BackOptions.Style = FillStyle.False;

			d.DrawBackground(g, styleCopy, rc);
			d.DrawBackground(g, style, rc);
            d.DrawForeground(g, style, rc);

			styleCopy.Border.Width = 1;
            styleCopy.Border.Color = ControlPaint.Dark(_tabView.BackColor);
			styleCopy.Border.Style = Shared.BorderStyle.Solid;

			d.DrawBorders(g, styleCopy, rc);

			styleCopy.Dispose();

            ArrowGlyphs.DrawRightArrow(g, rc, darkForeground, style);
        }

        //
        // Last Button
        //
        public void DrawLastButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            #region calc draw colors

            // Same steps as DrawCloseButton, with a right arrow and bar as the glyph.
            if (!_tabView.Enabled)
                drawState = DrawState.DISABLED;

            UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Color fr = _tabView.ForeColor;
			Color darkColor = _tabView.ForeColor;
			Color cr = _tabView.BackColor;

			switch (drawState)
			{
				case DrawState.DISABLED:
					fr = _tabView.ForeColor;
					darkColor = ControlPaint.Dark(_tabView.BackColor);
					cr = _tabView.BackColor;
					break;
				case DrawState.NORMAL:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = _tabView.BackColor;
					break;
				case DrawState.PRESSED:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = ControlPaint.Dark(_tabView.BackColor);
					break;
				case DrawState.HOT:
					fr = _tabView.ForeColor;
					darkColor = _tabView.ForeColor;
					cr = ControlPaint.Light(_tabView.BackColor);
					break;
			}
            #endregion

			Drawing d = new Drawing(m_GDICache);
			
            Color darkForeground = style.ForeColor == Color.Empty ? fr : style.ForeColor;                     
            Color backgroundtincture = (style.BackColor == Color.Empty) ? cr : style.BackColor;
            UiStyle styleCopy = style.Clone() as UiStyle;

            styleCopy.BackColor = backgroundtincture;
            styleCopy.BackOptions.Style = FillStyle.False;

			d.DrawBackground(g, styleCopy, rc);
			d.DrawBackground(g, style, rc);
            d.DrawForeground(g, style, rc);

			styleCopy.Border.Width = 1;
            styleCopy.Border.Color = ControlPaint.Dark(_tabView.BackColor);
			styleCopy.Border.Style = Shared.BorderStyle.Solid;

			d.DrawBorders(g, styleCopy, rc);

			styleCopy.Dispose();

            ArrowGlyphs.DrawRightArrowWithBar(g, rc, darkForeground, style);
        }

        //
        // More Button
        //
        public void DrawMoreTabsButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
        }


        /// <summary>
        /// Renders the page's client area into an offscreen bitmap the size of the page's client
        /// area, then copies only the rcClip part to g.
        /// </summary>
        public void DrawClientTabPage(Graphics g, UiTabPage tabPage, Rectangle rc,
            UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip)
        {
            // The bitmap matches the page's ClientSize, so rc is taken in page client coordinates;
            // anything outside that size is lost.
            Bitmap tab = new Bitmap(tabPage.ClientSize.Width, tabPage.ClientSize.Height);
            Graphics tabDc = Graphics.FromImage(tab);

            if (!_tabView.Enabled || !tabPage.Enabled)
                drawState = DrawState.DISABLED;

            //
            // prepare style
            //

            UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
            Drawing drawing = new Drawing(m_GDICache);

            //
            // draw background
            //

            drawing.DrawBackground(tabDc, style, rc);
            // Background and foreground are drawn before any clip is set, so they cover all of rc,
            // even the part under the tabs.
            drawing.DrawForeground(tabDc, style, rc);

            //
            // Exclude area under tabs
            //

            if (!tabPage.NonClipRegion.IsEmpty)
                tabDc.SetClip(tabPage.NonClipRegion, CombineMode.Exclude);

            // Borders come after the clip, so with a non-empty NonClipRegion no border is drawn
            // inside that region.
            drawing.DrawBorders(tabDc, style, rc);

            // The bitmap's Graphics is released before the bitmap is used as a source below.
            tabDc.Dispose();

            // Copy the rcClip part of the bitmap to the same place on the page; the source
            // rectangle is in bitmap pixels, so rcClip must be in client coordinates of the page.
            g.DrawImage(tab, rcClip.X, rcClip.Y, rcClip, GraphicsUnit.Pixel);
            // The offscreen bitmap is disposed right after the copy, so one is created and freed
            // on every call.
            tab.Dispose();
        }

        #endregion
    }
}
