/*
 * Holds the six corners of a hexagonal mark, built from a centre and a width, and answers geometry
 * questions about it. The three-argument constructor fills the corner array through
 * MakeCheckCoords, which rounds each corner with GetNear. Bounds, Contains and GetExpandedPoints
 * all read that same array, so they describe the shape only after that constructor has run.
 */
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms.VisualStyles;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input
{
    internal partial class TickShape
    {
        #region Variables

        private Color fillcolor = Color.Empty;
        /// <summary>
        /// Corners in order: upper left, top, upper right, lower right, bottom, lower left. The
        /// parameterless constructor leaves all six at (0, 0).
        /// </summary>
        private Point[] checkCoords = new Point[6];

        #endregion

        #region Construction

        internal TickShape() { }

        internal TickShape(int x, int y, int width)
        {
            MakeCheckCoords(x, y, width);
        }

        #endregion

        #region Methods

        #region Helper methods

        /// <summary>
        /// The cell is a hexagon standing on a point, centred on (x, y) and width across its
        /// flat sides: points 0 to 5 are the upper left, top, upper right, lower right, bottom
        /// and lower left corners. A cell 18 wide has corners 10 above and below the centre.
        /// </summary>
        void MakeCheckCoords(int x, int y, int width)
        {
            float half = width / 2f;
            // Distance from the centre to the top and bottom corners is the width divided by the
            // square root of three. For width 18 it is about 10.39, and half of it, about 5.2,
            // places the side corners.
            float radius = width / (float)Math.Sqrt(3);
            checkCoords[0] = new Point(GetNear(x - half), GetNear(y - radius / 2));
            checkCoords[1] = new Point(x, GetNear(y - radius));
            checkCoords[2] = new Point(GetNear(x + half), GetNear(y - radius / 2));
            checkCoords[3] = new Point(GetNear(x + half), GetNear(y + radius / 2));
            checkCoords[4] = new Point(x, GetNear(y + radius));
            checkCoords[5] = new Point(GetNear(x - half), GetNear(y + radius / 2));
        }

        /// <summary>
        /// Rounds half away from zero by rounding the magnitude and then restoring the sign: 2.5
        /// gives 3, 2.4 gives 2 and -2.5 gives -3.
        /// </summary>
        int GetNear(float near)
        {
            int intpart = (int)Math.Abs(near);
            intpart = Math.Abs(near) - intpart >= .5 ? intpart + 1 : intpart;

            if (near < .0) return -intpart;
            return intpart;
        }

        #endregion

        #endregion

        #region Properties

        public Color Color
        {
            get { return fillcolor; }
            set { fillcolor = value; }
        }

        /// <summary>
        /// Returns the corner array itself, not a copy, so writing to its elements moves the shape.
        /// </summary>
        public Point[] Points
        {
            get { return checkCoords; }
        }

        /// <summary>
        /// Only indices 0 to 5 are accepted. CheckCoord is the indexer's name as seen from other
        /// .NET languages.
        /// </summary>
        [IndexerName("CheckCoord")]
        public Point this[int index]
        {
            get
            {
                if (index < 0 || index > 5)
                    throw new IndexOutOfRangeException();
                return checkCoords[index];
            }
        }

        public Rectangle Bounds
        {
            get
            {
                // Spans only the side corners and leaves out the top and bottom tips. Centred at
                // (20, 20) with width 18, the corners are (11, 15), (20, 10), (29, 15), (29, 25),
                // (20, 30) and (11, 25), giving a rectangle at (11, 15) sized 18 by 10.
                return new Rectangle(
                    checkCoords[0],
                    new Size(checkCoords[2].X - checkCoords[0].X, checkCoords[5].Y - checkCoords[0].Y));
            }
        }

        #endregion

        #region Methods

        public bool Contains(Point point)
        {
            Rectangle enclosurerect = this.Bounds;		// inflate by small amount for mouse detection
            enclosurerect.Inflate(1, 1);
            if (enclosurerect.Contains(point)) return true;

            Point[] firstTriangle, secondTriangle;

            // The tips lie outside Bounds, so these two triangles, made from the three upper and
            // the three lower corners, cover them.
            firstTriangle = new Point[3] { checkCoords[0]
                        , checkCoords[1], checkCoords[2] };

            if (ButtonPainter.IsPointInTriangle(point, firstTriangle)) return true;

            secondTriangle = new Point[3] { checkCoords[3]
                        , checkCoords[4], checkCoords[5] };

            if (ButtonPainter.IsPointInTriangle(point, secondTriangle)) return true;

            return false;
        }

        public Point[] GetExpandedPoints(int pixels)
        {
            // Point is a value type, so the clone holds independent copies and the shape's own
            // corners stay unchanged.
            Point[] retPoints = (Point[])checkCoords.Clone();

            // Side corners move outward diagonally, while the top and bottom tips move straight up
            // or down.
            retPoints[0].X -= pixels;
            retPoints[0].Y -= pixels;
            retPoints[1].Y -= pixels;
            retPoints[2].X += pixels;
            retPoints[2].Y -= pixels;
            retPoints[3].X += pixels;
            retPoints[3].Y += pixels;
            retPoints[4].Y += pixels;
            retPoints[5].X -= pixels;
            retPoints[5].Y += pixels;

            return retPoints;
        }
        #endregion

    }
}
