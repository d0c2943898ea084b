/*
 * Holds the four corners of one tab, the side the tabs sit on and the owning tab view, and turns
 * them into point arrays for drawing. Offset grows the shape outward by x and y. When the view has
 * angled left or right edges, it moves only some coordinates per side and tab position, and in
 * several cases shifts a corner by twice the amount. FramePoints and BasePoints return open
 * outlines that leave out the edge opposite the tab position, while ClosedOutline repeats its
 * first corner to close the shape. SidePolygon and TopPolygon nudge the corners on that edge one
 * or two pixels further outward, and InnerBounds gives an axis-aligned rectangle inside the
 * corners.
 */
namespace DataDynamics.SharpUI.Panels
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;

    #region TabOutline

    /// <summary>
    /// A value type, so Offset and the setters change only the copy they are called on; callers
    /// must keep and use the updated copy.
    /// </summary>
    internal struct TabOutline
    {
        #region Data

        private Point topLeft;
        private Point topRight;
        private Point bottomRight;
        private Point bottomLeft;
        private TabPosition tab_position;
        /// <summary>
        /// Offset reads LeftAngle, RightAngle and RotateVertical from this view, so a
        /// default-constructed outline with a null view throws there.
        /// </summary>
        private UiTabView tabView;

        #endregion Data

        #region Constructor

        /// <summary>
        /// Corners are stored as given, with no check that they are ordered or form a convex shape.
        /// </summary>
        internal TabOutline(Point topLeft, Point topRight, Point bottomRight, Point bottomLeft,
                               TabPosition tabPosition, UiTabView tabView)
        {
            this.topLeft = topLeft;
            this.topRight = topRight;
            this.bottomLeft = bottomLeft;
            this.bottomRight = bottomRight;
            this.tab_position = tabPosition;
            this.tabView = tabView;
        }

        #endregion Constructor

        #region Position

        internal TabPosition Position
        {
            get { return tab_position; }
            set { tab_position = value; }
        }

        #endregion Position

        #region Offset

        /// <summary>
        /// Without angled edges, every side moves straight out. With x=2 and y=1, corners (10,5),
        /// (30,5), (30,20) and (10,20) become (8,4), (32,4), (32,21) and (8,21). A zero x or y
        /// leaves that axis untouched.
        /// </summary>
        internal void Offset(int x, int y)
        {
            bool leftAngled = tabView.LeftAngle > 0;
            bool rightAngled = tabView.RightAngle > 0;
            if (!(leftAngled || rightAngled))
            {
                if (x != 0)
                {
                    topLeft.X -= x;
                    topRight.X += x;
                    bottomLeft.X -= x;
                    bottomRight.X += x;
                }
                if (y != 0)
                {
                    topLeft.Y -= y;
                    topRight.Y -= y;
                    bottomLeft.Y += y;
                    bottomRight.Y += y;
                }
                return;
            }
            switch (tab_position)
            {
                // The bottom corners always widen in X and the top corners always rise. A side
                // without an angle also moves its top corner out in X and its bottom corner down,
                // so that side grows like a rectangle. An angled side keeps its top X and bottom
                // Y.
                case TabPosition.Top:
                    this.bottomLeft.X -= x;
                    this.topLeft.Y -= y;
                    if (!leftAngled)
                    {
                        this.topLeft.X -= x;
                        this.bottomLeft.Y += y;
                    }
                    this.bottomRight.X += x;
                    this.topRight.Y -= y;
                    if (!rightAngled)
                    {
                        this.bottomRight.Y += y;
                        this.topRight.X += x;
                    }
                    return;

                // Mirror of the top case: the top corners always widen and the bottom corners
                // always drop, and an unangled side additionally moves its top corner up and its
                // bottom corner out.
                case TabPosition.Bottom:
                    this.topLeft.X -= x;
                    this.bottomLeft.Y += y;
                    if (!leftAngled)
                    {
                        this.topLeft.Y -= y;
                        this.bottomLeft.X -= x;
                    }
                    this.topRight.X += x;
                    this.bottomRight.Y += y;
                    if (!rightAngled)
                    {
                        this.topRight.Y -= y;
                        this.bottomRight.X += x;
                    }
                    return;
                case TabPosition.Left:
                    {
                        // Every corner first moves out by x and y as in the plain case. A left
                        // angle lifts topRight by another y, for 2y in total. A right angle
                        // cancels bottomLeft's drop and pushes bottomRight down by 2y.
                        if (this.tabView.RotateVertical)
                        {
                            if (leftAngled)
                            {
                                this.topRight.Y -= y;
                            }
                            this.topLeft.X -= x;
                            this.topRight.X += x;
                            this.topLeft.Y -= y;
                            this.topRight.Y -= y;
                            if (rightAngled)
                            {
                                this.bottomLeft.Y -= y;
                                this.bottomRight.Y += y;
                            }
                            this.bottomLeft.X -= x;
                            this.bottomRight.X += x;
                            this.bottomLeft.Y += y;
                            this.bottomRight.Y += y;
                            return;
                        }
                        // Net effect: bottomLeft moves left by 2x and topLeft moves left by 2x, or
                        // by x with a left angle. The right corners move out by x, and all four
                        // corners move out by y. RightAngle is not consulted on this path.
                        this.bottomLeft.X -= x;
                        this.bottomLeft.X -= x;
                        this.topLeft.Y -= y;
                        if (!leftAngled)
                        {
                            this.topLeft.X -= x;
                        }
                        this.topLeft.X -= x;
                        this.bottomLeft.Y += y;
                        this.bottomRight.Y += y;
                        this.bottomRight.X += x;
                        this.topRight.Y -= y;
                        this.topRight.X += x;
                        return;
                    }

                case TabPosition.Right:
                    {
                        // As in the rotated left case, but a left angle lifts topLeft to 2y in
                        // total, and a right angle drops bottomLeft by 2y and cancels
                        // bottomRight's vertical move.
                        if (this.tabView.RotateVertical)
                        {
                            if (leftAngled)
                            {
                                this.topLeft.Y -= y;
                            }
                            this.topLeft.X -= x;
                            this.topRight.X += x;
                            this.topLeft.Y -= y;
                            this.topRight.Y -= y;
                            if (rightAngled)
                            {
                                this.bottomLeft.Y += y;
                                this.bottomRight.Y -= y;
                            }
                            this.bottomLeft.X -= x;
                            this.bottomRight.X += x;
                            this.bottomLeft.Y += y;
                            this.bottomRight.Y += y;
                            return;
                        }
                        // The left corners and bottomRight move out by x and y, and topRight rises
                        // by y. Without a right angle, topRight also moves right by x; with one,
                        // bottomRight moves right a second time, for 2x in total, and topRight
                        // keeps its X.
                        this.bottomLeft.X -= x;
                        this.topLeft.Y -= y;
                        this.topLeft.X -= x;
                        this.bottomLeft.Y += y;
                        this.bottomRight.X += x;
                        this.topRight.Y -= y;
                        this.bottomRight.Y += y;
                        if (!rightAngled)
                        {
                            this.topRight.X += x;
                            return;
                        }
                        this.bottomRight.X += x;
                        return;
                    }
            }
        }

        #endregion Offset

        #region Properties

        internal Point TopLeft
        {
            get { return topLeft; }
            set { topLeft = value; }
        }

        internal Point TopRight
        {
            get { return topRight; }
            set { topRight = value; }
        }

        internal Point BottomLeft
        {
            get { return bottomLeft; }
            set { bottomLeft = value; }
        }

        internal Point BottomRight
        {
            get { return bottomRight; }
            set { bottomRight = value; }
        }

        /// <summary>
        /// Each case copies the two corners on the edge opposite the tab position and pushes them
        /// outward. For example, Right shifts topLeft and bottomLeft left by 1, Bottom shifts the
        /// top corners up by 1, and Left shifts the right corners right by 2. Top and any other
        /// value fall through to TopPolygon.
        /// </summary>
        internal Point[] SidePolygon
        {
            get
            {
                // These locals shadow the fields and simply hold the two nudged corners, whatever
                // corner they copy; in the Left case, topLeft holds a copy of the topRight field.
                Point topLeft = Point.Empty;
                Point topRight = Point.Empty;
                switch (tab_position)
                {
                    case TabPosition.Right:
                        topLeft = this.topLeft;
                        topLeft.X--;
                        topRight = this.bottomLeft;
                        topRight.X--;
                        return new[]
                                   {
                                       topLeft,
                                       this.topRight,
                                       this.bottomRight,
                                       topRight
                                   };



                    case TabPosition.Bottom:
                        topLeft = this.topLeft;
                        topLeft.Y--;
                        topRight = this.topRight;
                        topRight.Y--;
                        return new[]
                                   {
                                       topRight,
                                       this.bottomRight,
                                       this.bottomLeft,
                                       topLeft
                                   };

                    case TabPosition.Left:
                        topLeft = this.topRight;
                        topLeft.X += 2;
                        topRight = this.bottomRight;
                        topRight.X += 2;
                        return new[]
                                   {
                                       topRight,
                                       this.bottomLeft,
                                       this.topLeft,
                                       topLeft
                                   };

                    default:
                        return TopPolygon;
                }
            }
        }

        /// <summary>
        /// Bottom corners (10,20) and (30,20) become (10,21) and (30,21), and the array runs from
        /// the lowered bottom-left up over the top edge to the lowered bottom-right.
        /// </summary>
        internal Point[] TopPolygon
        {
            get
            {
                Point topLeft = Point.Empty;
                Point topRight = Point.Empty;
                topLeft = this.bottomLeft;
                topLeft.Y++;
                topRight = this.bottomRight;
                topRight.Y++;
                return new[]
                           {
                               topLeft,
                               this.topLeft,
                               this.topRight,
                               topRight
                           };
            }
        }

        /// <summary>
        /// Right omits the left edge, Bottom omits the top edge and Left omits the right edge; Top
        /// and any other value use BasePoints, which omits the bottom edge.
        /// </summary>
        internal Point[] FramePoints
        {
            get
            {
                TabPosition tab_position = this.tab_position;
                if (tab_position == TabPosition.Right)
                {
                    return new[]
                               {
                                   topLeft,
                                   topRight,
                                   bottomRight,
                                   bottomLeft
                               };
                }
                if (tab_position == TabPosition.Bottom)
                {
                    return new[]
                               {
                                   topRight,
                                   bottomRight,
                                   bottomLeft,
                                   topLeft
                               };
                }
                if (tab_position != TabPosition.Left)
                {
                    return BasePoints;
                }
                return new[]
                           {
                               this.bottomRight,
                               this.bottomLeft,
                               this.topLeft,
                               this.topRight
                           };
            }
        }

        internal Point[] BasePoints
        {
            get
            {
                return new[]
                {
                    this.bottomLeft,
                    this.topLeft,
                    this.topRight,
                    this.bottomRight
                };
            }
        }

        /// <summary>
        /// Five points, with topLeft repeated at the end, so a polyline drawn from it closes the
        /// shape.
        /// </summary>
        internal Point[] ClosedOutline
        {
            get
            {
                return new[]
                           {
                               topLeft,
                               topRight,
                               bottomRight,
                               bottomLeft,
                               topLeft
                           };
            }
        }

        /// <summary>
        /// Takes the inner coordinate of each edge pair. Corners (12,5), (28,5), (30,20) and
        /// (10,20) give left 12, top 5, right 28 and bottom 20, a 16x15 rectangle.
        /// </summary>
        internal Rectangle InnerBounds
        {
            get
            {
                return Rectangle.FromLTRB(Math.Max(bottomLeft.X, topLeft.X),
                                          Math.Max(topLeft.Y, topRight.Y),
                                          Math.Min(bottomRight.X, topRight.X),
                                          Math.Min(bottomRight.Y, bottomLeft.Y));
            }
        }

        #endregion Properties
    }

    #endregion TabOutline
}
