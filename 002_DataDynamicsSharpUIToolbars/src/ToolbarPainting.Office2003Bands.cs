/*
 * Paints the Office 2003 style chrome of toolbar bands: the more-tools glyph and scroll arrows of
 * popup menus, menu separators, the grab handles of popup bands, the more button of docked bands
 * with its overflow marks and dropdown arrow, the MDI window buttons of a menu bar, and the seam
 * where a popup toolbar meets the tool that opened it. Every method is static and draws onto a
 * Graphics it is given. Colours come from the UiToolbarManager, and positions come from areas
 * already stored on the band or tool, so the code here works out only pixel offsets inside those
 * areas. The band's State picks which highlight or pressed variant is drawn. PaintDockableBand
 * narrows the clip of the Graphics it receives, and later drawing on that Graphics stays inside
 * the narrowed clip.
 */
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.CodeDom;

using System.Xml.XPath;
using System.Resources;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;

namespace DataDynamics.SharpUI.Toolbars
{
    internal partial class ToolbarPainting
    {
        internal partial class Office2003Painter
        {
            /// <summary>
            /// Paints the chevron and scroll arrows of a popup menu. The rectangle argument is not
            /// read here; every position comes from the band's own areas.
            /// </summary>
            internal static void PaintPopupMenu(Graphics theGraphics, Rectangle rectangle, PopupMenu band, UiToolbarManager ab)
            {
                // The more-tools glyph is painted only while FullMenu is false. A full menu goes
                // straight to the scroll-arrow step, which is checked on its own, so one call can
                // paint both parts.
                if (!band.FullMenu)
                {
                    // Both scroll-highlight states light the more-tools area, not the scroll
                    // areas. The arrows below are drawn in the same text colour whatever the
                    // state.
                    if ((band.State == PaneContentKind.ScrollDownHighlight) || (band.State == PaneContentKind.ScrollUpHighlight))
                    {
                        theGraphics.FillRectangle(new SolidBrush(ab.MenuItemHover), band.MoreToolsArea);
                        ControlPaint.DrawBorder(theGraphics, band.MoreToolsArea, ab.HighlightColor, ButtonBorderStyle.Solid);
                    }
                    // Rectangle is a struct, so bounds is a copy and moving or resizing it leaves
                    // band.MoreToolsArea unchanged for the image placement below.
                    Rectangle bounds = band.MoreToolsArea;
                    // The ellipse box starts 8 pixels left of the centre and is forced to 17x17,
                    // so the circle sits centred behind the more-tools image.
                    bounds.X = band.MoreToolsArea.Left + (band.MoreToolsArea.Width / 2 - 8);
                    // The brush is built while bounds still has the full more-tools width and
                    // height at the shifted X. The gradient therefore spans that whole rectangle
                    // horizontally, and the 17x17 circle shows only part of it.
                    LinearGradientBrush bgroundBrush
                        = new LinearGradientBrush(bounds, ab.DockEndGradient, ab.BackColor, LinearGradientMode.Horizontal);
                    bounds.Width = 17;
                    bounds.Height = 17;
                    theGraphics.FillEllipse(bgroundBrush, bounds);
                    // The image is centred with integer division. Example: an area 20 wide at X 0
                    // and an image 16 wide place the image at 0 + 10 - 8 = 2, and the vertical
                    // position is worked out the same way.
                    theGraphics.DrawImageUnscaled(
                        Dock.LeftMoreToolsImage,
                        band.MoreToolsArea.X + band.MoreToolsArea.Width / 2 - Dock.LeftMoreToolsImage.Width / 2,
                        band.MoreToolsArea.Y + band.MoreToolsArea.Height / 2 - Dock.LeftMoreToolsImage.Height / 2,
                        Dock.LeftMoreToolsImage.Width,
                        Dock.LeftMoreToolsImage.Height);
                }
                // ScrollMode is tested separately from FullMenu, so the arrows can appear with or
                // without the more-tools glyph.
                if (band.ScrollMode)
                {
                    // One text-coloured brush and one three-point array serve both arrows. Each
                    // branch overwrites all six coordinates before filling, so the up arrow takes
                    // nothing from the down arrow.
                    Brush solidBrush = new SolidBrush(ab.TextColor);
                    Point[] pp = new Point[3];
                    Rectangle rect = Rectangle.Empty;
                    // An empty scroll area skips its arrow, and either area can be present without
                    // the other.
                    if (!band.ScrollDownArea.IsEmpty)
                    {
                        rect = band.ScrollDownArea;
                        // The down arrow is a small triangle pointing down, from Top+10 to Top+14.
                        // The up arrow sits from Top+14 to Top+9.
                        pp[0].X = rect.Left + rect.Width / 2 - 3;
                        // Example: a down area at Left 0 and Width 20 gives the points (7,
                        // Top+10), (14, Top+10) and the tip (10, Top+14).
                        pp[0].Y = rect.Top + 10;
                        pp[1].X = rect.Left + rect.Width / 2 + 4;
                        pp[1].Y = rect.Top + 10;
                        pp[2].X = rect.Left + rect.Width / 2;
                        pp[2].Y = rect.Top + 14;
                        theGraphics.FillPolygon(solidBrush, pp);
                    }

                    if (!band.ScrollUpArea.IsEmpty)
                    {
                        // Example: an up area at Left 0 and Width 20 gives the base (6, Top+14) to
                        // (14, Top+14) and the tip (10, Top+9), five pixels above the base.
                        rect = band.ScrollUpArea;
                        pp[0].X = rect.Left + rect.Width / 2 - 4;
                        pp[0].Y = rect.Top + 14;
                        pp[1].X = rect.Left + rect.Width / 2 + 4;
                        pp[1].Y = rect.Top + 14;
                        pp[2].X = rect.Left + rect.Width / 2;
                        pp[2].Y = rect.Top + 9;
                        theGraphics.FillPolygon(solidBrush, pp);
                    }
                }
            }

            /// <summary>
            /// Draws a one-pixel separator line PopupInset above the tool's border area. In
            /// right-to-left layout it runs from the border's left edge to the text's right edge;
            /// otherwise it runs from the text's left edge to the border's right edge.
            /// </summary>
            internal static void PaintSeparator(Graphics theGraphics, Tool tool, UiToolbarManager ab)
            {
                // Both points start at the origin, and each branch sets all four of their
                // coordinates.
                Point startPoint = Point.Empty;
                Point endPoint = Point.Empty;
                // Each branch leaves out the strip of the border area before the text's leading
                // edge: from the border's left to the text's left in left-to-right layout, and
                // from the text's right to the border's right in right-to-left layout.
                if (ab.RightToLeftInternal)
                {
                    // Both ends share one Y, so the separator is horizontal. If BorderArea.Y were
                    // 40 and PopupInset 2, the line would sit at y 38.
                    startPoint.Y = tool.BorderArea.Y - PopupInset;
                    startPoint.X = tool.BorderArea.X;
                    endPoint.Y = startPoint.Y;
                    endPoint.X = tool.TextArea.Right;
                }
                else
                {
                    startPoint.Y = tool.BorderArea.Y - PopupInset;
                    startPoint.X = tool.TextArea.X;
                    endPoint.Y = startPoint.Y;
                    endPoint.X = tool.BorderArea.Right;
                }
                // The pen is one pixel wide and is coloured only by the manager's SeparatorColor.
                theGraphics.DrawLine(new Pen(ab.SeparatorColor, 1f), startPoint, endPoint);
            }

            /// <summary>
            /// Paints the grab handle of a popup band according to its state. Horizontal is not
            /// read here.
            /// </summary>
            internal static void PaintGrabHandle(
                Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager ab, bool horizontal)
            {
                // Width and height are reduced by one because DrawRectangle covers one pixel more
                // than the rectangle size.
                rectangle.Width -= 1;
                rectangle.Height -= 1;
                // Only four states are handled, and each returns at once. Any other state skips
                // the switch and nothing is drawn, so the outline, the handle fill and the marks
                // appear only for the states listed.
                switch (band.State)
                {
                    case PaneContentKind.FloatHighlight:
                        {
                            // Example: a 100x30 rectangle at the origin is 99x29 after the shrink
                            // above, and inflating by -1 moves it to (1, 1) at 97x27.
                            rectangle.Inflate(-1, -1);
                            // In float highlight state the whole popup gets a 2-pixel black
                            // outline, inset one pixel so the pen stays inside the shrunken
                            // bounds.
                            theGraphics.DrawRectangle(new Pen(Brushes.Black, 2f), rectangle);

                            // Non-detachable bands get only the outline in this state, with no
                            // handle fill and no grip lines.
                            if (band.Detachable)
                            {
                                Rectangle r = band.GrabHandleArea;
                                // The handle is cleared to the back colour first, so the grip
                                // lines are drawn on a flat background.
                                theGraphics.FillRectangle(new SolidBrush(ab.BackColor), r);

                                int lineW = 0;
                                int startPos = 0;
                                // Handles wider than 36 get three centred 32-pixel lines; narrower
                                // ones get lines two pixels in from each side. Example: width 100
                                // at X 0 starts at 34.
                                if (r.Width > 36)
                                {
                                    lineW = 32;
                                    startPos = r.Width / 2 - 16 + r.X;
                                }
                                else
                                {
                                    // Example of the narrow case: width 20 at X 10 gives lineW 16
                                    // and start 12, so each line runs from 12 to 28, two pixels
                                    // short of the right edge at 30.
                                    lineW = r.Width - 4;
                                    startPos = r.X + 2;
                                }

                                Pen p = new Pen(ab.GrabHandleColor, 1f);
                                // The three lines land at Y+1, Y+3 and Y+5, one blank row between
                                // each, all with the same start and length.
                                for (int i = 0; i <= 2; i++)
                                {
                                    int y = r.Y + 2 * i + 1;
                                    theGraphics.DrawLine(p, startPos, y, startPos + lineW, y);
                                }
                                p.Dispose();
                            }
                            return;
                        }
                    case PaneContentKind.None:
                        {
                            // In the resting state the handle is filled with the dock's
                            // begin-gradient colour as a solid fill, not a gradient.
                            if (band.Detachable)
                            {
                                Rectangle r = band.GrabHandleArea;
                                theGraphics.FillRectangle(new SolidBrush(ab.DockBeginGradient), r);

                                // The dots run across the middle half of the handle. Width 40
                                // gives a dotCount of 20, starting at Left+10, with a dot every 4
                                // pixels, so five dots.
                                int dotCount = r.Width / 2;
                                int leftPoint = r.Left + dotCount / 2;
                                Rectangle dr = Rectangle.Empty;
                                // All dots lie in one row, two pixels below the handle's top, and
                                // each dot is 2x2.
                                dr.Y = r.Top + 2;
                                dr.Width = 2;
                                dr.Height = 2;
                                Brush bHandleColorBrush = new SolidBrush(ab.GrabHandleColor);
                                Brush controlLightLightbrush = SystemBrushes.ControlLightLight;
                                // The loop makes one dot for every 4 of dotCount, rounded up. A
                                // handle narrower than 2 pixels gives dotCount 0 and no dots, and
                                // a width of 3 gives a single dot at the handle's left edge.
                                for (int i = 0; i < dotCount; i += 4)
                                {
                                    dr.X = i + leftPoint;
                                    // A light dot is drawn one pixel down-right first, then the
                                    // handle-coloured dot over it, so each dot shows a highlight
                                    // below it.
                                    dr.Offset(1, 1);
                                    theGraphics.FillRectangle(controlLightLightbrush, dr);
                                    dr.Offset(-1, -1);
                                    theGraphics.FillRectangle(bHandleColorBrush, dr);
                                }
                            }
                            return;
                        }
                    case PaneContentKind.FloatTextBackground:
                        {
                            // This state draws the same dot row as the resting state, on the hover
                            // colour with a highlight border around the handle.
                            if (band.Detachable)
                            {
                                Rectangle r = band.GrabHandleArea;
                                theGraphics.FillRectangle(new SolidBrush(ab.MenuItemHover), r);
                                ControlPaint.DrawBorder(theGraphics, r, ab.HighlightColor, ButtonBorderStyle.Solid);

                                // Same placement as the resting state. Example: width 24 gives
                                // dotCount 12, a start at Left+6 and three dots.
                                int dotCount = r.Width / 2;
                                int leftPoint = r.Left + dotCount / 2;
                                Rectangle dr = Rectangle.Empty;
                                dr.Y = r.Top + 2;
                                dr.Width = 2;
                                dr.Height = 2;
                                Brush bHandleColorBrush = new SolidBrush(ab.GrabHandleColor);
                                Brush controlLightLightbrush = SystemBrushes.ControlLightLight;
                                for (int i = 0; i < dotCount; i += 4)
                                {
                                    dr.X = i + leftPoint;
                                    dr.Offset(1, 1);
                                    theGraphics.FillRectangle(controlLightLightbrush, dr);
                                    dr.Offset(-1, -1);
                                    theGraphics.FillRectangle(bHandleColorBrush, dr);
                                }
                            }
                            return;
                        }
                    case PaneContentKind.ScrollUpHighlight:
                        {
                            // This state draws nothing; it only ends the call.
                            return;
                        }
                }
            }

            /// <summary>
            /// Paints a docked band's more button, its hover, pressed or outline state, the
            /// overflow marks and dropdown arrow on the button, and, for a Menubar, the MDI child
            /// icon and minimize, restore and close buttons. The band and its MDI areas must
            /// already be laid out, since every position is read from them.
            /// </summary>
            internal static void PaintDockableBand(
                Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager ab, bool horizontal)
            {
                // The more button and its arrow are painted only when customizing is allowed, the
                // band shows its options and it is docked. Floating bands never get the button.
                bool custome = ab.AllowCustomize && band.ShowToolbarOptions && (band.DockingArea != DockAreaTypes.Floating);
                // As in PaintGrabHandle, the rectangle is shrunk so the outline drawn for
                // FloatHighlight stays within the band's bounds.
                rectangle.Width -= 1;
                rectangle.Height -= 1;

                // r stays empty unless custome holds and MoreToolsArea is not empty. Every later
                // more-button step tests r.IsEmpty, so an empty r switches off the fill, the state
                // colours and the glyphs together.
                Rectangle r = Rectangle.Empty;
                // Gradient fills are used when a visual theme is on and it is not the Office2007
                // one; otherwise the hover and pressed states fall back to solid fills.
                bool isDropDownType = VisualTheme.IsThemeEnabled
                    && (VisualTheme.CurrentTheme != DragSource.Office2007);

                if (custome)
                {
                    if (!band.MoreToolsArea.IsEmpty)
                    {
                        // r starts as a copy of the more-tools area. The branches below widen it
                        // across the whole band's thickness, so the button fills the band edge to
                        // edge on that axis.
                        r = band.MoreToolsArea;
                        // Horizontal bands stretch the button to the band's height; vertical bands
                        // stretch it to the band's width.
                        if (horizontal)
                        {
                            if (ab.RightToLeftInternal)
                            {
                                // Example: a band 26 pixels tall from Top 4 gives r.Y 4 and
                                // r.Height 26, whatever height the more-tools area had.
                                r.Y = band.BandArea.Top;
                                r.Height = band.BandArea.Height;
                                // The button is widened by one pixel and, in right-to-left layout,
                                // shifted left by one, so it overlaps the band edge it is clipped
                                // against.
                                r.Width += 1;
                                r.X -= 1;
                                // Exclusions accumulate on the existing clip, so each one removes
                                // a further pixel strip from everything drawn later in this call,
                                // not just the more button. Nothing here resets the clip.
                                theGraphics.SetClip(
                                    new Rectangle(r.Left - 1, r.Bottom - 1, 1, 1), CombineMode.Exclude);
                                theGraphics.SetClip(
                                    new Rectangle(r.Left - 1, r.Top, 1, 1), CombineMode.Exclude);
                                // Example: with r 25 tall, this strip covers column Right-1 from
                                // Top+1 over 23 rows, and the next covers column Right-2 from
                                // Top+2 over 21 rows, so the excluded strips step in from the top
                                // and bottom.
                                theGraphics.SetClip(
                                    new Rectangle(r.Right - 1, r.Top + 1, 1, r.Height - 2), CombineMode.Exclude);
                                theGraphics.SetClip(
                                    new Rectangle(r.Right - 2, r.Top + 2, 1, r.Height - 4), CombineMode.Exclude);
                            }
                            else
                            {
                                // Left-to-right layout widens the button by one but keeps its X,
                                // unlike the right-to-left branch, which also shifts it left.
                                r.Y = band.BandArea.Top;
                                r.Height = band.BandArea.Height;
                                r.Width += 1;
                                // Same pixel trimming as the right-to-left branch but mirrored:
                                // the two corner pixels go on the right edge and the two stepped
                                // strips on the left, giving the button a rounded left side.
                                theGraphics.SetClip(
                                    new Rectangle(r.Right - 1, r.Bottom - 1, 1, 1), CombineMode.Exclude);
                                theGraphics.SetClip(
                                    new Rectangle(r.Right - 1, r.Top, 1, 1), CombineMode.Exclude);
                                // Example: with r 25 tall, this excludes column Left over rows
                                // Top+1 to Top+23, and the next excludes column Left+1 over rows
                                // Top+2 to Top+22.
                                theGraphics.SetClip(
                                    new Rectangle(r.Left, r.Top + 1, 1, r.Height - 2), CombineMode.Exclude);
                                theGraphics.SetClip(
                                    new Rectangle(r.Left + 1, r.Top + 2, 1, r.Height - 4), CombineMode.Exclude);
                            }
                        }
                        else
                        {
                            // Vertical bands take X and Width from the band and grow the button
                            // one pixel taller instead of wider.
                            r.X = band.BandArea.Left;
                            r.Width = band.BandArea.Width;
                            r.Height += 1;
                            // Vertical bands trim the bottom corners and two stepped strips along
                            // the top, so the rounding faces the band's leading edge instead of
                            // its side.
                            theGraphics.SetClip(
                                new Rectangle(r.Right - 1, r.Bottom - 1, 1, 1), CombineMode.Exclude);
                            theGraphics.SetClip(
                                new Rectangle(r.Left, r.Bottom - 1, 1, 1), CombineMode.Exclude);
                            // Example: with r 22 wide, this excludes row Top from Left+1 over 20
                            // pixels, and the next excludes row Top+1 from Left+2 over 18 pixels.
                            theGraphics.SetClip(
                                new Rectangle(r.Left + 1, r.Top, r.Width - 2, 1), CombineMode.Exclude);
                            theGraphics.SetClip(
                                new Rectangle(r.Left + 2, r.Top + 1, r.Width - 4, 1), CombineMode.Exclude);
                        }
                    }
                }

                //fill the more button
                if (custome
                    && band.State != PaneContentKind.ToolspaceHighlight
                    && band.State != PaneContentKind.ToolspacePressed
                    && band.State != PaneContentKind.MoreToolsHover
                    && !r.IsEmpty
                    && band.DockingArea != DockAreaTypes.Floating)
                {
                    // The resting gradient is skipped for the three states that the switch below
                    // fills itself, so each state's colour is laid down once. It runs across the
                    // band's thickness: top to bottom on a horizontal band, left to right on a
                    // vertical one.
                    if (horizontal)
                    {
                        LinearGradientBrush moreBrush = new LinearGradientBrush(
                            r, ab.MoreToolsBeginGradient, ab.MoreToolsEndGradient, LinearGradientMode.Vertical);
                        theGraphics.FillRectangle(moreBrush, r);
                    }
                    else
                    {
                        LinearGradientBrush moreBrush = new LinearGradientBrush(
                            r, ab.MoreToolsBeginGradient, ab.MoreToolsEndGradient, LinearGradientMode.Horizontal);
                        theGraphics.FillRectangle(moreBrush, r);
                    }
                }


                // States with no case here, and None and MdiClosePressed, add nothing at this
                // step. The MDI button states are drawn later in the Menubar block.
                switch (band.State)
                {
                    case PaneContentKind.FloatHighlight:
                        {
                            // The outline is drawn after the more-button fill, so the fill cannot
                            // cover it.
                            rectangle.Inflate(-1, -1);
                            theGraphics.DrawRectangle(new Pen(Brushes.Black, 2f), rectangle);
                            break;
                        }
                    case PaneContentKind.MdiClosePressed:
                        {
                            break;
                        }
                    case PaneContentKind.ToolspaceHighlight:
                    case PaneContentKind.ToolspacePressed:
                        {
                            // No custome check is needed here, because r can only be non-empty
                            // when custome was true at the top of the method.
                            if (!r.IsEmpty)
                            {
                                // Gradients are used only when isDropDownType holds, and the
                                // direction follows the band's orientation as for the resting
                                // fill; otherwise a solid MoreToolsDisplayed fill is used.
                                if (isDropDownType)
                                {
                                    if (horizontal)
                                    {
                                        LinearGradientBrush moreDownBrush = new LinearGradientBrush(
                                            r, ab.MoreToolsDisplayed, ab.MoreToolsDisplayedEndGradient, LinearGradientMode.Vertical);
                                        theGraphics.FillRectangle(moreDownBrush, r);
                                    }
                                    else
                                    {
                                        LinearGradientBrush moreDownBrush = new LinearGradientBrush(
                                            r, ab.MoreToolsDisplayed, ab.MoreToolsDisplayedEndGradient, LinearGradientMode.Horizontal);
                                        theGraphics.FillRectangle(moreDownBrush, r);
                                    }
                                }
                                else
                                {
                                    theGraphics.FillRectangle(new SolidBrush(ab.MoreToolsDisplayed), r);
                                }
                            }
                            break;
                        }
                    case PaneContentKind.MoreToolsHover:
                        {
                            // Hover uses the same gradient or solid choice as the pressed state,
                            // with the hover colours instead.
                            if (custome && !r.IsEmpty)
                            {
                                if (isDropDownType)
                                {
                                    if (horizontal)
                                    {
                                        LinearGradientBrush moreFocusedBrush = new LinearGradientBrush(
                                            r, ab.MoreToolsHover, ab.MoreToolsHoverEndGradient, LinearGradientMode.Vertical);
                                        theGraphics.FillRectangle(moreFocusedBrush, r);
                                    }
                                    else
                                    {
                                        LinearGradientBrush moreFocusedBrush = new LinearGradientBrush(
                                            r, ab.MoreToolsHover, ab.MoreToolsHoverEndGradient, LinearGradientMode.Horizontal);
                                        theGraphics.FillRectangle(moreFocusedBrush, r);
                                    }
                                }
                                else
                                {
                                    theGraphics.FillRectangle(new SolidBrush(ab.MoreToolsHover), r);
                                }
                            }
                            break;
                        }
                    case PaneContentKind.None:
                        {
                            break;
                        }
                }


                //draw more button
                if (custome && !r.IsEmpty)
                {
                    // The glyphs are drawn after every fill, so they sit on top of whichever state
                    // colour was painted.
                    if (horizontal)
                    {
                        // The six points are shared by the overflow marks and the arrow. The marks
                        // reset the ones they use before the arrow code runs.
                        Point point1 = Point.Empty, point2 = Point.Empty, point3 = Point.Empty,
                            point4 = Point.Empty, point5 = Point.Empty, point6 = Point.Empty;
                        Point[] shawpts;
                        // The small double-chevron marks are drawn only for a compressed band that
                        // does not wrap its tools, so it shows that tools are hidden.
                        if (band.Compressed && band.ToolsOverflow != ToolOverflowTypes.WrapTools)
                        {
                            // Large icons make each mark a triangle 8 tall and 4 deep, pointing
                            // right; small icons make it 4 tall and 2 deep. Example: small icons,
                            // left-to-right, r.Left 100: (105, Top+5), (105, Top+9) and the tip
                            // (107, Top+7).
                            point1.Y = r.Top + 5;
                            if (ab.LargeIcons)
                            {
                                if (ab.RightToLeftInternal)
                                {
                                    point1.X = r.Left + 4;
                                }
                                else
                                {
                                    point1.X = r.Left + 6;
                                }
                                point6.X = point1.X; point6.Y = point1.Y + 8;
                                point5 = point1;
                                point5.Offset(4, 4);
                            }
                            else
                            {
                                if (ab.RightToLeftInternal)
                                {
                                    point1.X = r.Left + 3;
                                }
                                else
                                {
                                    point1.X = r.Left + 5;
                                }
                                point6.X = point1.X; point6.Y = point1.Y + 4;
                                point5 = point1;
                                point5.Offset(2, 2);
                            }
                            //Draw highlight
                            shawpts = new Point[3];
                            // The first mark sits near the button's left edge. The second reuses
                            // the same Y values and the same shape but is moved near the right
                            // edge by the X values set below.
                            shawpts[0] = point1;
                            shawpts[1] = point6;
                            shawpts[2] = point5;
                            // Each mark is drawn twice, first in white and then in black shifted
                            // one pixel up and left, which gives an embossed look. The white pass
                            // must come first or the black would be covered.
                            theGraphics.FillPolygon(Brushes.White, shawpts);

                            if (ab.LargeIcons)
                            {
                                if (ab.RightToLeftInternal)
                                {
                                    shawpts[0].X = r.Right - 9;
                                    shawpts[1].X = shawpts[0].X;
                                    shawpts[2].X = r.Right - 5;
                                }
                                else
                                {
                                    shawpts[0].X = r.Right - 7;
                                    shawpts[1].X = shawpts[0].X;
                                    shawpts[2].X = r.Right - 3;
                                }
                            }
                            else
                            {
                                if (ab.RightToLeftInternal)
                                {
                                    shawpts[0].X = r.Right - 6;
                                    shawpts[1].X = shawpts[0].X;
                                    shawpts[2].X = r.Right - 4;
                                }
                                else
                                {
                                    shawpts[0].X = r.Right - 4;
                                    shawpts[1].X = shawpts[0].X;
                                    shawpts[2].X = r.Right - 2;
                                }
                            }

                            // This is the second mark's white pass. The black passes then run in
                            // reverse order: the second mark's shadow first, then the first mark's
                            // shadow from its restored points.
                            theGraphics.FillPolygon(Brushes.White, shawpts);
                            //Draw shadow
                            shawpts[0].Offset(-1, -1);
                            shawpts[1].Offset(-1, -1);
                            shawpts[2].Offset(-1, -1);
                            theGraphics.FillPolygon(Brushes.Black, shawpts);
                            // The array now holds the second mark, so the first mark's points are
                            // copied back in before being shifted for its shadow.
                            shawpts[0] = point1;
                            shawpts[1] = point6;
                            shawpts[2] = point5;
                            shawpts[0].Offset(-1, -1);
                            shawpts[1].Offset(-1, -1);
                            shawpts[2].Offset(-1, -1);
                            theGraphics.FillPolygon(Brushes.Black, shawpts);

                            // The points are reset so the dropdown arrow code below starts from
                            // zero and does not inherit the chevron coordinates.
                            point1 = Point.Empty;
                            point6 = Point.Empty;
                            point5 = Point.Empty;
                        }

                        // Right-to-left layout moves the arrow's left end two pixels further left
                        // and its right end two pixels in from the edge. Example: r.X 0 and Right
                        // 14 give X 4 to 10 and a tip at 7, against 6 to 12 and a tip at 9 in
                        // left-to-right layout.
                        if (ab.RightToLeftInternal)
                        {
                            point1.X = r.X + 4;
                            point2.X = r.Right - 4;
                        }
                        else
                        {
                            point1.X = r.X + 6;
                            point2.X = r.Right - 2;
                        }
                        // The tip lies below the base, so the arrow points down, at the horizontal
                        // midpoint rounded down.
                        point3.X = (point2.X + point1.X) / 2;
                        point3.Y = r.Bottom - 4;
                        // The arrow is an isosceles triangle. Its height is half its width plus
                        // one, measured up from four pixels above the bottom. Example: X from 6 to
                        // 18 gives a height of 7, so the apex sits at y = Bottom-4 and the base at
                        // Bottom-11.
                        point2.Y = point3.Y - ((point2.X - point1.X) / 2 + 1);
                        point1.Y = point2.Y;
                        // The bar starts at the base's left X and ends at point5. Right-3 in
                        // left-to-right layout, or Right-5 in right-to-left, stops one pixel short
                        // of the base's right end.
                        point4.X = point1.X;
                        // point4 to point5 is the short bar drawn three pixels above the arrow
                        // base.
                        point4.Y = point1.Y - 3;

                        if (ab.RightToLeftInternal)
                        {
                            point5.X = r.Right - 5;
                        }
                        else
                        {
                            point5.X = r.Right - 3;
                        }
                        point5.Y = point4.Y;
                        //Draw highlight
                        theGraphics.DrawLine(Pens.White, point4, point5);
                        // Point is a struct, so the array holds copies. Shifting them for the
                        // shadow leaves point1 to point3 unchanged.
                        shawpts = new Point[3];
                        shawpts[0] = point1;
                        shawpts[1] = point2;
                        shawpts[2] = point3;
                        theGraphics.FillPolygon(Brushes.White, shawpts);
                        //Draw shadow
                        point4.Offset(-1, -1);
                        point5.Offset(-1, -1);
                        theGraphics.DrawLine(Pens.Black, point4, point5);
                        shawpts[0].Offset(-1, -1);
                        shawpts[1].Offset(-1, -1);
                        shawpts[2].Offset(-1, -1);
                        theGraphics.FillPolygon(Brushes.Black, shawpts);
                    }
                    else
                    {
                        Point point1 = Point.Empty, point2 = Point.Empty, point3 = Point.Empty,
                            point4 = Point.Empty, point5 = Point.Empty, point6 = Point.Empty;
                        Point[] shawpts;

                        if (band.Compressed && band.ToolsOverflow != ToolOverflowTypes.WrapTools)
                        {
                            //Prepare the point for these 3 lines
                            point3.X = r.Left + 5;
                            // Each mark here is a downward triangle: 7 wide and 4 deep for large
                            // icons, 3 wide and 2 deep for small ones. Example: small icons at
                            // Left 0 and Top 0 give (5, 5), (8, 5) and the tip (6, 7).
                            if (ab.LargeIcons)
                            {
                                point3.Y = r.Top + 6;
                                point6.Y = point3.Y;
                                point6.X = point3.X + 7;
                                point5 = point3;
                                point5.Offset(3, 4);
                            }
                            else
                            {
                                point3.Y = r.Top + 5;
                                point6.Y = point3.Y;
                                point6.X = point3.X + 3;
                                point5 = point3;
                                point5.Offset(1, 2);
                            }
                            //Draw highlight
                            shawpts = new Point[3];
                            shawpts[0] = point3;
                            shawpts[1] = point6;
                            shawpts[2] = point5;
                            theGraphics.FillPolygon(Brushes.White, shawpts);
                            if (ab.LargeIcons)
                            {
                                // The second mark keeps the first mark's X values and moves down
                                // near the bottom edge, with the same depth as the first.
                                shawpts[0].Y = r.Bottom - 7;
                                shawpts[1].Y = shawpts[0].Y;
                                shawpts[2].Y = r.Bottom - 3;
                            }
                            else
                            {
                                shawpts[0].Y = r.Bottom - 4;
                                shawpts[1].Y = shawpts[0].Y;
                                shawpts[2].Y = r.Bottom - 2;
                            }
                            theGraphics.FillPolygon(Brushes.White, shawpts);

                            //Draw shadow
                            shawpts[0].Offset(-1, -1);
                            shawpts[1].Offset(-1, -1);
                            shawpts[2].Offset(-1, -1);
                            theGraphics.FillPolygon(Brushes.Black, shawpts);

                            // As in the horizontal branch, the first mark's points are restored
                            // before its shadow pass, since the array was moved to the second
                            // mark.
                            shawpts[0] = point3;
                            shawpts[1] = point6;
                            shawpts[2] = point5;
                            shawpts[0].Offset(-1, -1);
                            shawpts[1].Offset(-1, -1);
                            shawpts[2].Offset(-1, -1);
                            theGraphics.FillPolygon(Brushes.Black, shawpts);

                            point3 = Point.Empty;
                            point6 = Point.Empty;
                            point5 = Point.Empty;
                        }

                        //Draw the arrow to the corner
                        point3.Y = r.Y + 5;
                        // The arrow spans from Top+5 to Bottom-2, and its tip sits at the
                        // midpoint. Example: Y 0 and Bottom 30 give 5, 28 and a tip at 16.
                        point4.Y = r.Bottom - 2;
                        point1.Y = (point3.Y + point4.Y) / 2;

                        point1.X = r.Right - 4;
                        // In a vertical band the arrow points right. Its depth is half its
                        // vertical span; for Y from 5 to 28 that gives a depth of 11, so the base
                        // X sits 11 pixels left of point1.
                        point4.X = point1.X - ((point4.Y - point3.Y) / 2);
                        point3.X = point4.X;
                        // The bar is vertical, three pixels left of the arrow's base, from one row
                        // below the base's top to Bottom-3. With the example above it runs at X
                        // Right-18 from 6 to 27.
                        point5.Y = point3.Y + 1;
                        point5.X = point3.X - 3;
                        point6.Y = r.Bottom - 3;
                        point6.X = point5.X;
                        //Draw highlight
                        theGraphics.DrawLine(Pens.White, point5, point6);
                        shawpts = new Point[3];
                        shawpts[0] = point3;
                        shawpts[1] = point4;
                        shawpts[2] = point1;
                        theGraphics.FillPolygon(Brushes.White, shawpts);
                        //Draw shadow
                        point5.Offset(-1, -1);
                        point6.Offset(-1, -1);
                        theGraphics.DrawLine(Pens.Black, point5, point6);
                        shawpts[0].Offset(-1, -1);
                        shawpts[1].Offset(-1, -1);
                        shawpts[2].Offset(-1, -1);
                        theGraphics.FillPolygon(Brushes.Black, shawpts);
                    }
                }

                // The as-cast follows an is-check, so menu is never null, and it is the same
                // object as band. The MDI areas read through band and the state read through menu
                // therefore describe one bar.
                if (band is Menubar)
                {
                    Menubar menu = band as Menubar;
                    if (menu.ShowWindowButtons)
                    {
                        // mdiButtonDisplayed is a bit set: 8 is the child icon, 4 minimize, 2
                        // restore, 1 close. Each button is drawn only when its bit is set.
                        int buttonDisplayed = ab.BandDockManager.MenuVisibility;
                        if ((buttonDisplayed & 8) != 0)
                        {
                            // The parent is cast to Form without a null check, so setting bit 8
                            // assumes the manager sits on a form.
                            Form mdiForm = ab.Parent as Form;
                            // ActiveMdiChild is null when no child is active; the null checks then
                            // skip the icon with no error.
                            Form cf = mdiForm.ActiveMdiChild;
                            if (cf != null && cf.Icon != null)
                            {
                                // The icon is requested at 16x16 so a multi-size child icon gives
                                // its small image for the menu bar slot.
                                Icon icon = new Icon(cf.Icon, 16, 16);
                                // DrawImage with a rectangle scales the bitmap to MdiIconArea,
                                // whereas the window-button images below are drawn unscaled at
                                // their area's location.
                                Bitmap bm = icon.ToBitmap();
                                if (bm != null)
                                {
                                    theGraphics.DrawImage(bm, menu.MdiIconArea);
                                }
                            }
                        }
                        if ((buttonDisplayed & 4) != 0)
                        {
                            // Highlight and pressed are alternatives of one state value. In any
                            // other state only the minimize glyph is drawn, over the band's
                            // existing background.
                            if (menu.State == PaneContentKind.MdiMinHighlight)
                            {
                                if (isDropDownType)
                                {
                                    if (horizontal)
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiMinArea, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Vertical);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiMinArea);
                                    }
                                    else
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiMinArea, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Horizontal);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiMinArea);
                                    }
                                }
                                else
                                {
                                    theGraphics.FillRectangle(new SolidBrush(ab.HoverColor), band.MdiMinArea);
                                }
                                // The hover and pressed fills are drawn before the glyph so the
                                // minimize image stays on top of the background. This ordering
                                // repeats for restore and close.
                                ControlPaint.DrawBorder(theGraphics, band.MdiMinArea, ab.HighlightColor, ButtonBorderStyle.Solid);
                            }
                            else if (menu.State == PaneContentKind.MdiMinPressed)
                            {
                                if (isDropDownType)
                                {
                                    if (horizontal)
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiMinArea, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Vertical);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiMinArea);
                                    }
                                    else
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiMinArea, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Horizontal);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiMinArea);
                                    }
                                }
                                else
                                {
                                    theGraphics.FillRectangle(new SolidBrush(ab.PressedColor), band.MdiMinArea);
                                }
                                ControlPaint.DrawBorder(theGraphics, band.MdiMinArea, ab.HighlightColor, ButtonBorderStyle.Solid);
                            }
                            // The glyph is drawn whenever bit 4 is set, whatever the state, and is
                            // placed unscaled at the area's top-left.
                            theGraphics.DrawImageUnscaled(Dock.MinimizeImage, menu.MdiMinArea);
                        }
                        // The restore button follows the same pattern as minimize: a hover or
                        // pressed fill with a highlight border when its state matches, then its
                        // glyph.
                        if ((buttonDisplayed & 2) != 0)
                        {
                            if (menu.State == PaneContentKind.MdiRestoreHighlight)
                            {
                                if (isDropDownType)
                                {
                                    if (horizontal)
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiRestoreArea, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Vertical);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiRestoreArea);
                                    }
                                    else
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiRestoreArea, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Horizontal);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiRestoreArea);
                                    }
                                }
                                else
                                {
                                    theGraphics.FillRectangle(new SolidBrush(ab.HoverColor), band.MdiRestoreArea);
                                }
                                // The border goes on after the fill and before the glyph, so the
                                // fill does not cover it.
                                ControlPaint.DrawBorder(theGraphics, band.MdiRestoreArea, ab.HighlightColor, ButtonBorderStyle.Solid);
                            }
                            else if (menu.State == PaneContentKind.MdiRestorePressed)
                            {
                                if (isDropDownType)
                                {
                                    if (horizontal)
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiRestoreArea, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Vertical);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiRestoreArea);
                                    }
                                    else
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiRestoreArea, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Horizontal);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiRestoreArea);
                                    }
                                }
                                else
                                {
                                    theGraphics.FillRectangle(new SolidBrush(ab.PressedColor), band.MdiRestoreArea);
                                }
                                ControlPaint.DrawBorder(theGraphics, band.MdiRestoreArea, ab.HighlightColor, ButtonBorderStyle.Solid);
                            }
                            // The restore glyph is drawn whenever bit 2 is set, whatever the
                            // state.
                            theGraphics.DrawImageUnscaled(Dock.MaxRestoreImage, menu.MdiRestoreArea);
                        }

                        // The close button repeats the same steps with its own area, state values
                        // and image.
                        if ((buttonDisplayed & 1) != 0)
                        {
                            if (menu.State == PaneContentKind.MdiCloseHighlight)
                            {
                                if (isDropDownType)
                                {
                                    if (horizontal)
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiCloseArea, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Vertical);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiCloseArea);
                                    }
                                    else
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiCloseArea, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Horizontal);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiCloseArea);
                                    }
                                }
                                else
                                {
                                    theGraphics.FillRectangle(new SolidBrush(ab.HoverColor), band.MdiCloseArea);
                                }
                                ControlPaint.DrawBorder(theGraphics, band.MdiCloseArea, ab.HighlightColor, ButtonBorderStyle.Solid);
                            }
                            else if (menu.State == PaneContentKind.MdiClosePressed)
                            {
                                if (isDropDownType)
                                {
                                    if (horizontal)
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiCloseArea, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Vertical);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiCloseArea);
                                    }
                                    else
                                    {
                                        LinearGradientBrush hourGlassPressed = new LinearGradientBrush(
                                            band.MdiCloseArea, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Horizontal);
                                        theGraphics.FillRectangle(hourGlassPressed, band.MdiCloseArea);
                                    }
                                }
                                else
                                {
                                    theGraphics.FillRectangle(new SolidBrush(ab.PressedColor), band.MdiCloseArea);
                                }
                                ControlPaint.DrawBorder(theGraphics, band.MdiCloseArea, ab.HighlightColor, ButtonBorderStyle.Solid);
                            }
                            // The close glyph is drawn whenever bit 1 is set, whatever the state.
                            theGraphics.DrawImageUnscaled(Dock.CloseImage, menu.MdiCloseArea);
                        }
                    }
                }
            }

            /// <summary>
            /// For popup toolbars, draws the border and then paints over the edge shared with the
            /// owner in the back colour, so the popup looks joined to the tool that opened it.
            /// </summary>
            internal static void PaintPopupToolbarBorder(Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager ab)
            {
                // Only PopupToolbar bands are drawn; any other popup band passed in gets neither a
                // border nor a seam from this method.
                if (band is PopupToolbar)
                {
                    // The border is drawn before the seam line, so the line in BackColor can paint
                    // over the part of the border the owner touches.
                    ControlPaint.DrawBorder(theGraphics, rectangle,
                        ab.PopupBorderColor, ButtonBorderStyle.Solid);

                    //draw popup line
                    Rectangle rect = Rectangle.Empty;
                    Rectangle ownerRect = Rectangle.Empty;
                    // The owner area comes from the owner tool when there is one, and otherwise
                    // from a visible ToolForm. If neither applies, ownerRect stays empty and only
                    // the border is drawn.
                    if (band.OwnerTool != null)
                    {
                        // The owner area is the owner tool's location mapped from its band to the
                        // screen, with the tool's size.
                        if (band.OwnerTool.ParentBand is DockableBand)
                            ownerRect.Location = ab.BandDockManager.GetDockedBandLocation(band.OwnerTool.Location, (DockableBand)band.OwnerTool.ParentBand);
                        else
                            ownerRect.Location = ab.BandDockManager.GetPopupBandLocation(band.OwnerTool.Location, (PopupBand)band.OwnerTool.ParentBand);
                        // Only the location is mapped; the size is the tool's own size.
                        ownerRect.Size = band.OwnerTool.Size;
                    }
                    else
                    {
                        if (ab.ToolForm != null && ab.ToolForm.Visible)
                        {
                            ownerRect = ab.ToolForm.Bounds;
                        }
                    }
                    // Without a popup form for this band, no seam is drawn, even when an owner
                    // area was found.
                    PopupForm tformOwner = ab.BandDockManager.FindPopupForm(band);
                    // rect keeps the owner's full bounds, because ownerRect is changed by the
                    // Intersect below and the end checks need the original edges.
                    rect = ownerRect;
                    if (tformOwner != null && !rect.IsEmpty)
                    {
                        Rectangle tformRect = tformOwner.Bounds;
                        // After intersecting, a height or width of 1 means the owner only touches
                        // one edge of the toolspace form, and only that edge is repainted.
                        ownerRect.Intersect(tformRect);
                        // PointToClient maps the overlap's screen location into the popup form's
                        // client coordinates.
                        Point point = tformOwner.PointToClient(ownerRect.Location);
                        // An overlap with no area leaves both sides zero, so neither branch runs.
                        // Height is tested first, so a 1x1 overlap is treated as a horizontal
                        // seam.
                        if (ownerRect.Height == 1)
                        {
                            int offset = 1;
                            // The line is shortened by one pixel at each end that falls inside the
                            // form's bounds, so it does not overwrite the border corners.
                            if (rect.Left >= tformRect.Left)
                            {
                                offset += 1;
                                point.X += 1;
                            }
                            if (rect.Right <= tformRect.Right)
                            {
                                offset += 1;
                            }
                            Point endPoint = Point.Empty;
                            // Example, taking the form's client origin at its top-left: form
                            // columns 90 to 299, owner columns 100 to 159. The overlap starts at
                            // client X 10 and is 60 wide, both ends fall inside the form, so
                            // offset is 3, the start moves to 11 and the line ends at 11 + 60 - 3
                            // = 68.
                            endPoint.X = point.X + ownerRect.Width - offset;
                            endPoint.Y = point.Y;
                            theGraphics.DrawLine(new Pen(ab.BackColor, 1f), point, endPoint);
                        }
                        else if (ownerRect.Width == 1)
                        {
                            // The vertical seam mirrors the horizontal one: the top check moves
                            // the start down one pixel, and each end inside the form shortens the
                            // line by one.
                            int offset = 1;
                            if (rect.Top >= tformRect.Top)
                            {
                                offset += 1;
                                point.Y += 1;
                            }
                            if (rect.Bottom <= tformRect.Bottom)
                            {
                                offset += 1;
                            }
                            Point endPoint = Point.Empty;
                            endPoint.X = point.X;
                            // Example: an overlap 40 tall whose top and bottom both fall inside
                            // the form gives offset 3, a start one row down, and an end 37 rows
                            // below the original start.
                            endPoint.Y = point.Y + ownerRect.Height - offset;
                            theGraphics.DrawLine(new Pen(ab.BackColor, 1f), point, endPoint);
                        }
                    }
                }
            }
        }
    }
}
