/*
 * Paints the IE-style look of toolbar and popup-menu parts, with each static method of IEPainter
 * drawing one element onto a caller-supplied Graphics. The elements include borders, backgrounds,
 * pictures, text, drop arrows, check marks, separators, grips and scroll arrows, each for a tool
 * or a band. Colours and images are chosen from the tool's ToolState and from the manager's
 * colours and modes. Most methods share one disabled test: the tool or its ParentBand is disabled,
 * and either neither CustomizeMode nor DesignTimeMode is on or the band's suppressLayout is set,
 * and the tool is not in the Customize state. The methods keep no state, and the rectangle
 * arguments are structs copied on entry, so the Offset, Inflate and size changes made here never
 * reach the caller.
 */
using System.Windows.Forms;
using System.Drawing;
using Microsoft.Win32;

namespace DataDynamics.SharpUI.Toolbars
{
    internal partial class ToolbarPainting
    {

        internal partial class IEPainter
        {

            /// <summary>
            /// Draws the more-tools area and the scroll arrows of a popup menu; the rectangle
            /// argument is never read, and every position comes from the band's own areas.
            /// </summary>
            internal static void DrawMoreToolsAndScrollArrows(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, PopupMenu band, UiToolbarManager manager)
            {
                // The more-tools image is drawn only when the band is not showing its FullMenu; in
                // the hover or pressed state its area first gets a BackColorDark fill and a bevel.
                if (!band.FullMenu)
                {
                    if ((band.State == PaneContentKind.MoreToolsHover) || (band.State == PaneContentKind.MoreToolsPressed))
                    {
                        theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.BackColorDark), band.MoreToolsArea);
                        // The bevel passes ControlLightLight for the first two edge colours and
                        // ControlDark for the last two, the same order DrawButtonBorder uses for
                        // Raised.
                        BorderPainter.DrawBevelBorder(theGraphics, band.MoreToolsArea, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1);
                    }
                    // Centres the image horizontally and places it 2 px below the area's top: for
                    // a MoreToolsArea with X=100 and Width=20 and an image 8 wide, X = 100 + 10 -
                    // 4 = 106.
                    theGraphics.DrawImageUnscaled(Dock.LeftMoreToolsImage, ((band.MoreToolsArea.X + (band.MoreToolsArea.Width / 2)) - (Dock.LeftMoreToolsImage.Width / 2)), (band.MoreToolsArea.Y + 2), Dock.LeftMoreToolsImage.Width, Dock.LeftMoreToolsImage.Height);
                }
                // Scroll arrows are filled triangles in TextColor; each is drawn only when its
                // area is non-empty, and the same points array is reused for both.
                if (band.ScrollMode)
                {
                    System.Drawing.Brush brush = new System.Drawing.SolidBrush(manager.TextColor);
                    System.Drawing.Point[] points = new System.Drawing.Point[3];
                    System.Drawing.Rectangle arrowArea = System.Drawing.Rectangle.Empty;
                    if (!band.ScrollDownArea.IsEmpty)
                    {
                        arrowArea = band.ScrollDownArea;
                        // Down arrow: with Left=0 and Width=16 the centre is 8, giving (5,Top+10),
                        // (12,Top+10) and the apex (8,Top+14), so the tip points down.
                        points[0].X = ((arrowArea.Left + (arrowArea.Width / 2)) - 3);
                        points[0].Y = (arrowArea.Top + 10);
                        points[1].X = ((arrowArea.Left + (arrowArea.Width / 2)) + 4);
                        points[1].Y = (arrowArea.Top + 10);
                        points[2].X = (arrowArea.Left + (arrowArea.Width / 2));
                        points[2].Y = (arrowArea.Top + 14);
                        theGraphics.FillPolygon(brush, points);
                    }
                    if (!band.ScrollUpArea.IsEmpty)
                    {
                        arrowArea = band.ScrollUpArea;
                        // Up arrow: same centre, with the base at Top+14 running from centre-4 to
                        // centre+4 and the apex at Top+9, so the tip points up; for Left=0 and
                        // Width=16 that is (4,14), (12,14) and (8,9) relative to Top.
                        points[0].X = ((arrowArea.Left + (arrowArea.Width / 2)) - 4);
                        points[0].Y = (arrowArea.Top + 14);
                        points[1].X = ((arrowArea.Left + (arrowArea.Width / 2)) + 4);
                        points[1].Y = (arrowArea.Top + 14);
                        points[2].X = (arrowArea.Left + (arrowArea.Width / 2));
                        points[2].Y = (arrowArea.Top + 9);
                        theGraphics.FillPolygon(brush, points);
                    }
                }
            }

            /// <summary>
            /// Draws a horizontal two-line separator: the first line at start.Y, then a
            /// ControlLightLight line one pixel lower across the same span.
            /// </summary>
            internal static void DrawToolSeparator(System.Drawing.Graphics theGraphics, Tool tool, UiToolbarManager manager)
            {
                System.Drawing.Point start = System.Drawing.Point.Empty;
                System.Drawing.Point end = System.Drawing.Point.Empty;
                // The separator sits above BorderArea, offset by BorderOffsetY, and is inset by
                // BorderInsetX at both ends.
                start.Y = (tool.BorderArea.Y - IEPainter.BorderOffsetY);
                start.X = (tool.BorderArea.X + IEPainter.BorderInsetX);
                end.Y = start.Y;
                end.X = (tool.BorderArea.Right - IEPainter.BorderInsetX);
                // With adaptive menus on and a tool whose AdaptiveUICounter is zero or negative,
                // the upper line uses SystemColors.Control instead of ControlDark; the lower line
                // is the same in both branches.
                if (manager.AdaptiveMenus && (tool.AdaptiveUICounter <= 0))
                {
                    theGraphics.DrawLine(new System.Drawing.Pen(System.Drawing.SystemColors.Control, 1f), start, end);
                    start.Y++;
                    end.Y++;
                    theGraphics.DrawLine(new System.Drawing.Pen(System.Drawing.SystemColors.ControlLightLight, 1f), start, end);
                }
                else
                {
                    theGraphics.DrawLine(new System.Drawing.Pen(System.Drawing.SystemColors.ControlDark, 1f), start, end);
                    start.Y++;
                    end.Y++;
                    theGraphics.DrawLine(new System.Drawing.Pen(System.Drawing.SystemColors.ControlLightLight, 1f), start, end);
                }
            }

            /// <summary>
            /// Draws the raised or pressed border of a tool; nothing is drawn for tools caught by
            /// the disabled test, for Normal or Customize, or for any state not listed.
            /// </summary>
            internal static void DrawToolBorder(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool control, UiToolbarManager manager)
            {
                if ((!control.Enabled || !control.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || control.ParentBand.suppressLayout) && (control.State != ToolState.Customize))
                {
                    return;
                }
                switch (control.State)
                {
                    case ToolState.Raised:
                    case ToolState.Sunken:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                        // Inflating by -1 paints a one-pixel ring in BackColor just inside the
                        // edge, so 0,0,20,20 becomes 1,1,18,18. The rectangle is then restored,
                        // and the outer edge gets a bevel with ControlDark as the first two
                        // colours and ControlLightLight as the last two.
                        rectangle.Inflate(-1, -1);
                        BorderPainter.DrawBevelBorder(theGraphics, rectangle, manager.BackColor, 1, manager.BackColor, 1, manager.BackColor, 1, manager.BackColor, 1);
                        rectangle.Inflate(1, 1);
                        BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1);
                        return;

                    case ToolState.Normal:
                    case ToolState.Customize:
                        return;
                }
            }

            /// <summary>
            /// Draws the black customize frame around a menu item; states other than Customize draw
            /// nothing.
            /// </summary>
            internal static void DrawCustomizeFrame(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool menuItem, UiToolbarManager manager)
            {
                // This extends the usual disabled test: the frame is also kept when
                // manager.BandDockManager.IsKeyboardNavigating is set, even for a disabled tool that is not in the
                // Customize state.
                if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || menuItem.ParentBand.suppressLayout) && ((menuItem.State != ToolState.Customize) && !manager.BandDockManager.IsKeyboardNavigating))
                {
                    return;
                }
                switch (menuItem.State)
                {
                    case ToolState.Customize:
                        // Offset, then shrink by one: a 0,0,20,20 rectangle becomes 1,1,19,19
                        // before the 2 px black outline is drawn.
                        rectangle.Offset(1, 1);
                        rectangle.Height--;
                        rectangle.Width--;
                        theGraphics.DrawRectangle(new System.Drawing.Pen(System.Drawing.Brushes.Black, 2f), rectangle);
                        return;
                }
            }

            internal static void PaintCheckedButton(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager, bool bChecked)
            {
            }

            /// <summary>
            /// Fills the whole rectangle with HighlightColor for Raised, Sunken, SunkenAway and
            /// SubBandDisplayed. Both branches of the disabled test do the same, so the highlight
            /// also shows on disabled tools; other states leave the rectangle untouched.
            /// </summary>
            internal static void DrawToolHighlight(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool menuItem, UiToolbarManager manager)
            {
                if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || menuItem.ParentBand.suppressLayout) && (menuItem.State != ToolState.Customize))
                {
                    switch (menuItem.State)
                    {
                        case ToolState.Raised:
                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                            theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.HighlightColor), rectangle);
                            break;
                    }
                }
                else
                {
                    switch (menuItem.State)
                    {
                        case ToolState.Raised:
                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                            theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.HighlightColor), rectangle);
                            break;
                    }
                }
            }

            internal static void PaintCheckedButtonHover(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager, bool bChecked)
            {
            }

            /// <summary>
            /// Draws the item's image at the rectangle's top-left without scaling; checked items
            /// get a check mark instead of any image.
            /// </summary>
            internal static void DrawButtonImage(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager, bool bChecked)
            {
                if (!bChecked)
                {
                    // Disabled items use DisabledImage; every other unchecked item uses
                    // HoverImage, whatever its state.
                    if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || menuItem.ParentBand.suppressLayout) && (menuItem.State != ToolState.Customize))
                    {
                        theGraphics.DrawImageUnscaled(menuItem.DisabledImage, rectangle.Location);
                    }
                    else
                    {
                        theGraphics.DrawImageUnscaled(menuItem.HoverImage, rectangle.Location);
                    }
                }
                else
                {
                    // Checked items go to DrawCheckMark, which picks the image by state only; the
                    // Enabled flags are not tested on this path.
                    IEPainter.DrawCheckMark(theGraphics, rectangle, menuItem, manager);
                }
            }

            /// <summary>
            /// Draws a solid triangular submenu arrow that fills the rectangle, pointing right, or
            /// pointing left when RightToLeftInternal is set.
            /// </summary>
            internal static void DrawDropArrow(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager)
            {
                System.Drawing.Brush brush = new System.Drawing.SolidBrush(manager.TextColor);
                bool drawShadow = false;
                // A disabled tool starts with a white brush and a shadow pass; the state switch
                // below may still override both.
                if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || menuItem.ParentBand.suppressLayout) && (menuItem.State != ToolState.Customize))
                {
                    brush = new System.Drawing.SolidBrush(System.Drawing.Color.White);
                    drawShadow = true;
                }
                switch (menuItem.State)
                {
                    // Normal and Customize keep the white shadow brush when disabled; otherwise
                    // they use TextColor, the same as the initial brush.
                    case ToolState.Normal:
                    case ToolState.Customize:
                        if (!drawShadow)
                        {
                            brush = new System.Drawing.SolidBrush(manager.TextColor);
                        }
                        break;

                    // Every state other than Normal and Customize, Sunken included through
                    // default, uses HighlightText and turns the shadow off, so a disabled tool
                    // gets the shadowed look only while Normal or Customize.
                    case ToolState.Raised:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                    default:
                        brush = new System.Drawing.SolidBrush(System.Drawing.SystemColors.HighlightText);
                        drawShadow = false;
                        break;
                }
                System.Drawing.Point[] points = new System.Drawing.Point[3];
                // Right-to-left puts the base on the right edge and the apex at the left middle;
                // for 10,20,4,8 the points are (14,20), (14,28) and (10,24).
                if (manager.RightToLeftInternal)
                {
                    points[0].X = rectangle.Right;
                    points[0].Y = rectangle.Top;
                    points[1].X = rectangle.Right;
                    points[1].Y = rectangle.Bottom;
                    points[2].X = rectangle.Left;
                    points[2].Y = rectangle.Top + (rectangle.Height / 2);
                    // Shadow pass: the triangle is filled in white one pixel down and right, then
                    // moved back, and the final fill then uses DisabledTextColor.
                    if (drawShadow)
                    {
                        points[0].Offset(1, 1);
                        points[1].Offset(1, 1);
                        points[2].Offset(1, 1);
                        theGraphics.FillPolygon(brush, points);
                        points[0].Offset(-1, -1);
                        points[1].Offset(-1, -1);
                        points[2].Offset(-1, -1);
                        brush = new System.Drawing.SolidBrush(manager.DisabledTextColor);
                    }
                }
                else
                {
                    // Left-to-right is the mirror image, with the base on the left edge and the
                    // apex at the right middle; for 10,20,4,8 the points are (10,20), (10,28) and
                    // (14,24).
                    points[0].X = rectangle.Left;
                    points[0].Y = rectangle.Top;
                    points[1].X = rectangle.Left;
                    points[1].Y = rectangle.Bottom;
                    points[2].X = rectangle.Right;
                    points[2].Y = rectangle.Top + (rectangle.Height / 2);
                    if (drawShadow)
                    {
                        points[0].Offset(1, 1);
                        points[1].Offset(1, 1);
                        points[2].Offset(1, 1);
                        theGraphics.FillPolygon(brush, points);
                        points[0].Offset(-1, -1);
                        points[1].Offset(-1, -1);
                        points[2].Offset(-1, -1);
                        brush = new System.Drawing.SolidBrush(manager.DisabledTextColor);
                    }
                }
                // This fill is the visible arrow, in TextColor, HighlightText or, after a shadow
                // pass, DisabledTextColor.
                theGraphics.FillPolygon(brush, points);
            }

            /// <summary>
            /// Centres a check mark image in the rectangle, with X = rect.X + (rect.Width - image
            /// width) / 2, so a 16-wide rectangle and an 8-wide image put it 4 px in. Normal and
            /// Customize use CheckMarkImage, and the four active states use CheckMarkWhiteImage,
            /// still centred by CheckMarkImage's size; other states draw nothing.
            /// </summary>
            internal static void DrawCheckMark(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager)
            {
                switch (menuItem.State)
                {
                    case ToolState.Normal:
                    case ToolState.Customize:
                        theGraphics.DrawImageUnscaled(Dock.CheckMarkImage, (rectangle.X + ((rectangle.Width - Dock.CheckMarkImage.Width) / 2)), (rectangle.Y + ((rectangle.Height - Dock.CheckMarkImage.Height) / 2)));
                        break;

                    case ToolState.Raised:
                    case ToolState.Sunken:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                        theGraphics.DrawImageUnscaled(Dock.CheckMarkWhiteImage, (rectangle.X + ((rectangle.Width - Dock.CheckMarkImage.Width) / 2)), (rectangle.Y + ((rectangle.Height - Dock.CheckMarkImage.Height) / 2)));
                        break;
                }
            }

            /// <summary>
            /// Draws a menu item's caption through the tool's own DrawText, in bold when the item
            /// is a ButtonTool marked DefaultItem.
            /// </summary>
            internal static void DrawToolText(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool menuItem, UiToolbarManager manager, bool horizontal)
            {
                System.Drawing.Font menuFont = manager.MenuFont;
                if ((menuItem is ButtonTool) && ((ButtonTool)menuItem).DefaultItem)
                {
                    // A new Font is built from MenuFont with Bold added to its existing style, so
                    // italic or underline settings are kept.
                    menuFont = new System.Drawing.Font(manager.MenuFont, manager.MenuFont.Style | System.Drawing.FontStyle.Bold);
                }
                if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || menuItem.ParentBand.suppressLayout) && (menuItem.State != ToolState.Customize))
                {
                    // Disabled Normal or Customize items get two passes: white with DrawText's
                    // final flag set to true, then DisabledTextColor with it false. Disabled items
                    // in the active states get only the DisabledTextColor pass.
                    switch (menuItem.State)
                    {
                        case ToolState.Normal:
                        case ToolState.Customize:
                            menuItem.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(new System.Drawing.SolidBrush(System.Drawing.Color.White), 1f), menuFont, horizontal, true);
                            menuItem.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.DisabledTextColor, 1f), menuFont, horizontal, false);
                            break;

                        case ToolState.Raised:
                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                            menuItem.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.DisabledTextColor, 1f), menuFont, horizontal, false);
                            break;
                    }
                }
                else
                {
                    // Enabled items use ControlText when Normal or Customize, and HighlightText in
                    // the same four active states that DrawToolHighlight fills.
                    switch (menuItem.State)
                    {
                        case ToolState.Normal:
                        case ToolState.Customize:
                            menuItem.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(System.Drawing.SystemColors.ControlText, 1f), menuFont, horizontal, false);
                            break;

                        case ToolState.Raised:
                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                            menuItem.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(System.Drawing.SystemColors.HighlightText, 1f), menuFont, horizontal, false);
                            break;
                    }
                }
            }

            /// <summary>
            /// Draws the shortcut string at the rectangle's top-left using a copy of the
            /// GenericTypographic format, bold for a DefaultItem as in DrawToolText.
            /// </summary>
            internal static void DrawShortcutText(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager, string shortcut)
            {
                System.Drawing.Font menuFont = manager.MenuFont;
                if (menuItem.DefaultItem)
                {
                    menuFont = new System.Drawing.Font(manager.MenuFont, manager.MenuFont.Style | System.Drawing.FontStyle.Bold);
                }
                System.Drawing.StringFormat format = new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic);
                if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || menuItem.ParentBand.suppressLayout) && (menuItem.State != ToolState.Customize))
                {
                    // When disabled, a white copy is drawn one pixel down and right, then the
                    // DisabledTextColor copy at the original spot, so the white shows as a
                    // one-pixel edge below and right of the text.
                    rectangle.Offset(1, 1);
                    theGraphics.DrawString(shortcut, menuFont, System.Drawing.Brushes.White, rectangle.Location, format);
                    rectangle.Offset(-1, -1);
                    theGraphics.DrawString(shortcut, menuFont, new System.Drawing.SolidBrush(manager.DisabledTextColor), rectangle.Location, format);
                }
                else
                {
                    // When enabled, Normal and Customize use TextColor and the active states use
                    // SystemBrushes.HighlightText; any other state draws no shortcut.
                    switch (menuItem.State)
                    {
                        case ToolState.Normal:
                        case ToolState.Customize:
                            theGraphics.DrawString(shortcut, menuFont, new System.Drawing.SolidBrush(manager.TextColor), rectangle.Location, format);
                            break;

                        case ToolState.Raised:
                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                            theGraphics.DrawString(shortcut, menuFont, System.Drawing.SystemBrushes.HighlightText, rectangle.Location, format);
                            break;
                    }
                }
            }

            /// <summary>
            /// For the four active states, fills the rectangle in BackColor with its left 2 px left
            /// out, so 0,0,12,20 becomes 2,0,10,20; other states paint nothing.
            /// </summary>
            internal static void DrawSplitPopupBackground(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool tool, UiToolbarManager manager)
            {
                switch (tool.State)
                {
                    case ToolState.Raised:
                    case ToolState.Sunken:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                        rectangle.X += 2;
                        rectangle.Width -= 2;
                        theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.BackColor), rectangle);
                        break;
                }
            }

            /// <summary>
            /// Draws a one-pixel vertical divider along the rectangle's left edge, from Y down to
            /// Bottom - 1, the last row inside the rectangle. Both listed state groups draw it in
            /// ControlDark, and other states draw nothing.
            /// </summary>
            internal static void DrawSplitPopupDivider(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool tool, UiToolbarManager manager)
            {
                switch (tool.State)
                {
                    case ToolState.Normal:
                    case ToolState.Customize:
                        theGraphics.DrawLine(System.Drawing.SystemPens.ControlDark, rectangle.X, rectangle.Y, rectangle.X, rectangle.Bottom - 1);
                        break;

                    case ToolState.Raised:
                    case ToolState.Sunken:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                        theGraphics.DrawLine(new System.Drawing.Pen(System.Drawing.SystemColors.ControlDark), rectangle.X, rectangle.Y, rectangle.X, rectangle.Bottom - 1);
                        break;
                    default:
                        break;
                }
            }

            /// <summary>
            /// Draws a button's border; buttons caught by the disabled test get only the sunken
            /// bevel, and only when Checked.
            /// </summary>
            internal static void DrawButtonBorder(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool tool, UiToolbarManager manager)
            {
                if ((!tool.Enabled || !tool.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
                {
                    if (tool.Checked)
                    {
                        BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1);
                    }
                }
                else
                {
                    // Customize draws the same 2 px black frame as DrawCustomizeFrame (offset 1,
                    // shrink 1), and Normal draws the sunken bevel only when Checked. Sunken,
                    // SunkenAway and SubBandDisplayed always draw the sunken bevel, while Raised
                    // uses the reversed order with ControlLightLight first.
                    switch (tool.State)
                    {
                        case ToolState.Customize:
                            rectangle.Offset(1, 1);
                            rectangle.Height--;
                            rectangle.Width--;
                            theGraphics.DrawRectangle(new System.Drawing.Pen(System.Drawing.Brushes.Black, 2f), rectangle);
                            break;

                        case ToolState.Normal:
                            if (tool.Checked)
                            {
                                BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1);
                            }
                            break;

                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                            BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1);
                            break;

                        case ToolState.Raised:
                            BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1);
                            break;
                    }
                }
            }

            /// <summary>
            /// Fills a button's background: nothing for disabled buttons, a checker hatch for
            /// checked buttons in Normal, Raised or SunkenAway, a PressedColor fill when Sunken,
            /// and nothing for other states.
            /// </summary>
            internal static void DrawButtonBackground(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool tool, UiToolbarManager manager)
            {
                if ((!tool.Enabled || !tool.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
                {
                    return;
                }
                switch (tool.State)
                {
                    case ToolState.Normal:
                        if (tool.Checked)
                        {
                            // The SmallCheckerBoard hatch is white over Transparent, so whatever
                            // lies beneath shows between the white checks.
                            theGraphics.FillRectangle(new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.SmallCheckerBoard, System.Drawing.Color.White, System.Drawing.Color.Transparent), rectangle);
                        }
                        break;

                    case ToolState.Raised:
                    case ToolState.SunkenAway:
                        if (tool.Checked)
                        {
                            theGraphics.FillRectangle(new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.SmallCheckerBoard, System.Drawing.Color.White, System.Drawing.Color.Transparent), rectangle);
                        }
                        break;

                    case ToolState.Sunken:
                        // Sunken fills with PressedColor whether or not the button is Checked.
                        theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PressedColor), rectangle);
                        break;
                }
            }

            /// <summary>
            /// Draws the frame around a button for its current state, covering both the customize
            /// frame and the bevels.
            /// </summary>
            internal static void DrawButtonFrame(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool tool, UiToolbarManager manager)
            {
                // As in DrawCustomizeFrame, manager.BandDockManager.IsKeyboardNavigating also keeps the frame for
                // disabled tools.
                if ((!tool.Enabled || !tool.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || tool.ParentBand.suppressLayout) && ((tool.State != ToolState.Customize) && !manager.BandDockManager.IsKeyboardNavigating))
                {
                    return;
                }
                switch (tool.State)
                {
                    case ToolState.Customize:
                        // This frame shrinks by two, unlike DrawCustomizeFrame's one, so 0,0,20,20
                        // becomes 1,1,18,18 before the 2 px black outline is drawn.
                        rectangle.Offset(1, 1);
                        rectangle.Height--;
                        rectangle.Height--;
                        rectangle.Width--;
                        rectangle.Width--;
                        theGraphics.DrawRectangle(new System.Drawing.Pen(System.Drawing.Brushes.Black, 2f), rectangle);
                        return;

                    case ToolState.Sunken:
                        BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1);
                        break;

                    // Raised and SunkenAway show the sunken bevel (ControlDark first) when Checked
                    // and the raised bevel (ControlLightLight first) otherwise. SubBandDisplayed
                    // always gets the raised bevel here, while DrawButtonBorder gives it the
                    // sunken one.
                    case ToolState.Raised:
                    case ToolState.SunkenAway:
                        if (tool.Checked)
                        {
                            BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1);
                        }
                        else
                        {
                            BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1);
                        }
                        break;

                    case ToolState.Normal:
                        if (tool.Checked)
                        {
                            BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1);
                        }
                        break;

                    case ToolState.SubBandDisplayed:
                        BorderPainter.DrawBevelBorder(theGraphics, rectangle, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlLightLight, 1, System.Drawing.SystemColors.ControlDark, 1, System.Drawing.SystemColors.ControlDark, 1);
                        break;
                }
            }

            /// <summary>
            /// Adds the white checker hatch only for a checked button in the Normal state. With the
            /// same keyboard-navigation exception as DrawButtonFrame, it is also drawn for a
            /// disabled checked Normal button while IsKeyboardNavigating is set.
            /// </summary>
            internal static void DrawCheckedHatch(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool tool, UiToolbarManager manager)
            {
                if ((!tool.Enabled || !tool.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || tool.ParentBand.suppressLayout) && ((tool.State != ToolState.Customize) && !manager.BandDockManager.IsKeyboardNavigating))
                {
                    return;
                }
                switch (tool.State)
                {
                    case ToolState.Normal:
                        if (tool.Checked)
                        {
                            theGraphics.FillRectangle(new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.SmallCheckerBoard, System.Drawing.Color.White, System.Drawing.Color.Transparent), rectangle);
                        }
                        break;
                }
            }

            /// <summary>
            /// Chooses which of the button's images to draw at the rectangle without scaling.
            /// </summary>
            internal static void DrawButtonPicture(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool tool, UiToolbarManager manager)
            {
                // Disabled buttons always use DisabledImage, whatever their state or Checked flag.
                if ((!tool.Enabled || !tool.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
                {
                    theGraphics.DrawImageUnscaled(tool.DisabledImage, rectangle);
                }
                else
                {
                    // When enabled, Customize and SubBandDisplayed use HoverImage, and Sunken uses
                    // SunkenImage. Normal uses SunkenImage when Checked and NormalImage otherwise,
                    // while Raised and SunkenAway use SunkenImage when Checked and HoverImage
                    // otherwise; other states draw nothing.
                    switch (tool.State)
                    {
                        case ToolState.Customize:
                            theGraphics.DrawImageUnscaled(tool.HoverImage, rectangle);
                            return;

                        case ToolState.SubBandDisplayed:
                            theGraphics.DrawImageUnscaled(tool.HoverImage, rectangle);
                            break;

                        case ToolState.Normal:
                            if (tool.Checked)
                            {
                                theGraphics.DrawImageUnscaled(tool.SunkenImage, rectangle);
                            }
                            else
                            {
                                theGraphics.DrawImageUnscaled(tool.NormalImage, rectangle);
                            }
                            break;

                        case ToolState.Sunken:
                            theGraphics.DrawImageUnscaled(tool.SunkenImage, rectangle);
                            break;

                        case ToolState.Raised:
                        case ToolState.SunkenAway:
                            if (tool.Checked)
                            {
                                theGraphics.DrawImageUnscaled(tool.SunkenImage, rectangle);
                            }
                            else
                            {
                                theGraphics.DrawImageUnscaled(tool.HoverImage, rectangle);
                            }
                            break;
                    }
                }
            }

            /// <summary>
            /// Draws a tool's caption through its DrawText, using MenuFont on a Menubar and the
            /// manager's Font elsewhere.
            /// </summary>
            internal static void DrawToolCaption(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool tool, UiToolbarManager manager, bool horizontal)
            {
                System.Drawing.Font menuFont = manager.Font;
                if (tool.ParentBand is Menubar)
                {
                    menuFont = manager.MenuFont;
                }
                // Disabled tools get the two passes, white then DisabledTextColor, whatever their
                // state.
                if ((!tool.Enabled || !tool.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
                {
                    tool.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(System.Drawing.Color.White, 1f), menuFont, horizontal, true);
                    tool.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.DisabledTextColor, 1f), menuFont, horizontal, false);
                }
                else
                {
                    // Enabled tools always use ControlText; only Sunken passes true as DrawText's
                    // final flag, and every other listed state passes false.
                    switch (tool.State)
                    {
                        case ToolState.Sunken:
                            tool.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(System.Drawing.SystemColors.ControlText, 1f), menuFont, horizontal, true);
                            break;

                        case ToolState.Normal:
                        case ToolState.Raised:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                        case ToolState.Customize:
                            tool.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(System.Drawing.SystemColors.ControlText, 1f), menuFont, horizontal, false);
                            return;
                    }
                }
            }

            /// <summary>
            /// Works like DrawToolCaption but always uses manager.Font and makes no per-state
            /// choice: enabled text is ControlText, and disabled text is the white then
            /// DisabledTextColor pair.
            /// </summary>
            internal static void DrawStaticToolText(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, StaticTool tool, UiToolbarManager manager, bool horizontal)
            {
                if ((!tool.Enabled || !tool.ParentBand.Enabled) && ((!manager.CustomizeMode && !manager.DesignTimeMode) || tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
                {
                    tool.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(System.Drawing.Color.White, 1f), manager.Font, horizontal, true);
                    tool.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.DisabledTextColor, 1f), manager.Font, horizontal, false);
                }
                else
                {
                    tool.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(System.Drawing.SystemColors.ControlText, 1f), manager.Font, horizontal, false);
                }
            }

            /// <summary>
            /// Paints a popup band's grab handle according to its PaneContentKind state.
            /// </summary>
            internal static void DrawPopupBandGrip(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, PopupBand band, UiToolbarManager manager, bool horizontal)
            {
                switch (band.State)
                {
                    // Hover and pressed fills go to band.GrabHandleArea, not the passed rectangle,
                    // and only for Detachable bands: HoverColor when hovered and HighlightColor
                    // when pressed.
                    case PaneContentKind.GrabHandleHover:
                        if (!band.Detachable)
                        {
                            return;
                        }
                        theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.HoverColor), band.GrabHandleArea);
                        return;

                    case PaneContentKind.GrabHandlePressed:
                        if (!band.Detachable)
                        {
                            return;
                        }
                        theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.HighlightColor), band.GrabHandleArea);
                        return;

                    // Customize: inflating by -1 turns 0,0,20,20 into 1,1,18,18, then a 2 px black
                    // outline is drawn; other states draw nothing.
                    case PaneContentKind.Customize:
                        rectangle.Inflate(-1, -1);
                        theGraphics.DrawRectangle(new System.Drawing.Pen(System.Drawing.Brushes.Black, 2f), rectangle);
                        break;
                }
            }
        }
    }
}
