/*
 * Paints the Office 2000 and IE toolbar styles: etched separators, the floating-window frame and
 * caption, combo arrows and borders, add/remove and split-popup button parts, and popup
 * backgrounds and frames. Each routine is a stateless static method. It draws onto the Graphics it
 * receives, inside the given rectangle, and takes colours, fonts, right-to-left layout and the
 * customize/design-mode flags from the manager passed as ab. Most tool routines first apply the
 * same test: the tool and its band are enabled, or the manager is customizing or in design mode
 * while the band's layout isn't suppressed, or the tool itself is in the Customize state.
 * Three-dimensional edges come from BorderPainter.DrawBevelBorder, often called twice with the
 * rectangle inset by one pixel between the calls.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
    internal partial class ToolbarPainting
    {

        internal partial class Office2000Painter
        {
            /// <summary>
            /// Draws an etched line in front of a tool, across the full height of its wrap row, or
            /// across the width when the band is docked vertically. The line is centred on the
            /// tool.
            /// </summary>
            internal static void DrawBandSeparator(Graphics theGraphics, Tool tool, UiToolbarManager ab)
            {
                int iLength;
                // With no parent band there is no row size to measure, so nothing is drawn.
                Band band = tool.ParentBand;
                if (band == null)
                {
                    return;
                }

                // True for popups and for bands docked top, bottom or floating, so only left/right
                // docking yields a horizontal line. A band that isn't a PopupBand is cast to
                // DockableBand here.
                bool tToolbarsOrientated =
                    band is PopupBand ||
                    ((DockableBand)band).DockingArea != DockAreaTypes.Left &&
                    ((DockableBand)band).DockingArea != DockAreaTypes.Right;

                // Floating bands keep their own row wrapping, so the float row index and height
                // are used. Docked bands use the docked wrap row, measured as a height when
                // horizontal and as a width when vertical.
                if (band is DockableBand && ((DockableBand)band).DockingArea == DockAreaTypes.Floating)
                {
                    iLength = band.GetFloatRowHeight(tool.FloatWrapRow);
                }
                else if (tToolbarsOrientated)
                {
                    iLength = band.GetDockedRowHeight(tool.DockedWrapRow);
                }
                else
                {
                    iLength = band.GetDockedRowWidth(tool.DockedWrapRow);
                }

                Point pBeginPoint = Point.Empty;
                Point pEndPoint = Point.Empty;
                // Vertical line for a horizontal layout. Example LTR: tool at (100,5), size 6x16,
                // row height 22 gives begin (96, 5-(22-16)/2=2) and end (96, 23). In RTL the X
                // becomes 100+6-1+4 = 109, past the tool's trailing edge.
                if (tToolbarsOrientated)
                {
                    pBeginPoint.Y = tool.Location.Y;
                    pBeginPoint.X = tool.Location.X;
                    if (ab.RightToLeftInternal)
                    {
                        pBeginPoint.X += tool.Size.Width - 1;
                        pBeginPoint.X += BandSeparatorOffset;
                    }
                    else
                    {
                        pBeginPoint.X -= BandSeparatorOffset;
                    }
                    // Centring term: half the surplus of the row over the tool is moved up, so a
                    // tool shorter than its row still gets a full-length line.
                    pBeginPoint.Y -= (iLength - tool.Size.Height) / 2;
                    pEndPoint = pBeginPoint;
                    // The minus one makes the inclusive line cover exactly iLength pixels.
                    pEndPoint.Y += iLength - 1;
                }
                else
                {
                    // Horizontal line for a vertically docked band, centred on the tool's width
                    // and raised by BandSeparatorOffset above it. The end point adds the full
                    // iLength without the minus one used in the vertical case.
                    pBeginPoint.X = tool.Location.X;
                    pBeginPoint.X -= (iLength - tool.Size.Width) / 2;
                    pBeginPoint.Y = tool.Location.Y;
                    pBeginPoint.Y -= BandSeparatorOffset;
                    pEndPoint = pBeginPoint;
                    pEndPoint.X += iLength;
                }

                // Shadow
                theGraphics.DrawLine(SystemPens.ControlDark, pBeginPoint, pEndPoint);
                // The highlight is shifted one pixel across the line, to the right or downward, so
                // the dark and light strokes sit side by side and read as a groove.
                if (tToolbarsOrientated)
                {
                    pBeginPoint.X += 1;
                    pEndPoint.X += 1;
                }
                else
                {
                    pBeginPoint.Y += 1;
                    pEndPoint.Y += 1;
                } 

                // Hilite        
                theGraphics.DrawLine(SystemPens.ControlLightLight, pBeginPoint, pEndPoint);

            } // DrawBandSeparator

            /// <summary>
            /// Draws an etched horizontal line across a popup's band area, above the given tool. A
            /// DockableBand parent is measured by its float row, and a PopupBand parent by its
            /// docked row.
            /// </summary>
            internal static void DrawPopupSeparator(Graphics theGraphics, Tool tool, UiToolbarManager ab)
            {
                Rectangle BandArea = System.Drawing.Rectangle.Empty;
                int iLength;
                // Any parent that is not a DockableBand is cast to PopupBand. BandArea gives the
                // horizontal extent of the line.
                if (tool.ParentBand is DockableBand)
                {
                    iLength = tool.ParentBand.GetFloatRowHeight(tool.FloatWrapRow);
                    BandArea = ((DockableBand)(tool.ParentBand)).BandArea;
                }
                else
                {
                    iLength = tool.ParentBand.GetDockedRowHeight(tool.DockedWrapRow);
                    BandArea = ((PopupBand)(tool.ParentBand)).BandArea;
                }

                Point pBeginPoint = Point.Empty;
                // Lifts the line PopupSeparatorOffset above the tool and centres it in the row's
                // surplus height. Example: tool Y 40, height 4, row 8 gives 40-4-2 = 34.
                pBeginPoint.Y = tool.Location.Y - PopupSeparatorOffset;
                pBeginPoint.Y -= (iLength - tool.Size.Height) / 2;
                // The line starts one pixel inside the band's left edge and runs Width-3 pixels. A
                // BandArea at X 0 with width 100 spans X 1 to 98, clear of the frame on both
                // sides.
                pBeginPoint.X = BandArea.Left + 1;
                Point pEndPoint = pBeginPoint;
                pEndPoint.X += BandArea.Width - 1 - 2;

                // Shadow
                theGraphics.DrawLine(SystemPens.ControlDark, pBeginPoint, pEndPoint);

                // Moves the highlight one pixel down from the shadow, giving the groove effect.
                pBeginPoint.Y += 1;
                pEndPoint.Y += 1;
                // Hilite
                theGraphics.DrawLine(SystemPens.ControlLightLight, pBeginPoint, pEndPoint);

            } // DrawPopupSeparator

            //
            // DrawFloatingWindow
            //
            internal static void DrawFloatingWindow(Graphics theGraphics, Rectangle rectangle, FloatingWindow floatWin, UiToolbarManager ab)
            {
                // Outer one-pixel frame in ControlLight and ControlDarkDark. The inflate below
                // insets the rectangle so the second frame lands just inside it.
                BorderPainter.DrawBevelBorder(theGraphics, 
                    rectangle, 
                    SystemColors.ControlLight, 1, 
                    SystemColors.ControlLight, 1, 
                    SystemColors.ControlDarkDark, 1, 
                    SystemColors.ControlDarkDark, 1);
                rectangle.Inflate(-1, -1);
                BorderPainter.DrawBevelBorder(theGraphics, 
                    rectangle, 
                    SystemColors.ControlLightLight, 1, 
                    SystemColors.ControlLightLight, 1, 
                    SystemColors.ControlDark, 1, 
                    SystemColors.ControlDark, 1);
                // The caption strip is filled with the manager's highlight colour. The caption
                // text below is drawn in white on this fill.
                theGraphics.FillRectangle(new SolidBrush(ab.HighlightColor), floatWin.captionArea);

                Rectangle closeRectangle;
                Rectangle maximizeRectangle;
                // The close button is drawn only for bands that allow hiding. Both branches paint
                // the same closeButtonArea and CloseIcon, and differ only in bevel colour order
                // and icon offset.
                if (floatWin.band.AllowHide)
                {
                    // When hideButtonState is Away, the dark pairs come first and the icon sits at
                    // +4. Otherwise the light pairs come first and the icon sits at +3. The two
                    // states therefore show opposite bevels.
                    if (floatWin.hideButtonState == ToolWindowState.Away)
                    {
                        closeRectangle = floatWin.closeButtonArea;
                        theGraphics.FillRectangle(new SolidBrush(ab.BackColor), closeRectangle);
                        BorderPainter.DrawBevelBorder(theGraphics, 
                            closeRectangle, 
                            SystemColors.ControlDarkDark, 1, 
                            SystemColors.ControlDarkDark, 1, 
                            SystemColors.ControlLightLight, 1, 
                            SystemColors.ControlLightLight, 1);
                        // A one-pixel inset for the inner bevel ring. Inflate(1,1) afterwards
                        // restores the full button area so the icon offset is measured from the
                        // outer corner.
                        closeRectangle.Inflate(-1, -1);
                        BorderPainter.DrawBevelBorder(theGraphics, 
                            closeRectangle, 
                            SystemColors.ControlDark, 1, 
                            SystemColors.ControlDark, 1, 
                            SystemColors.ControlLight, 1, 
                            SystemColors.ControlLight, 1);
                        closeRectangle.Inflate(1, 1);
                        theGraphics.DrawImageUnscaled(FloatingWindow.CloseIcon, 
                            closeRectangle.X + 4, 
                            closeRectangle.Y + 4, 
                            FloatingWindow.CloseIcon.Width, FloatingWindow.CloseIcon.Height);
                    }
                    else
                    {
                        maximizeRectangle = floatWin.closeButtonArea;
                        theGraphics.FillRectangle(new SolidBrush(ab.BackColor), maximizeRectangle);
                        BorderPainter.DrawBevelBorder(theGraphics, 
                            maximizeRectangle, 
                            SystemColors.ControlLightLight, 1, 
                            SystemColors.ControlLightLight, 1, 
                            SystemColors.ControlDarkDark, 1, 
                            SystemColors.ControlDarkDark, 1);
                        maximizeRectangle.Inflate(-1, -1);
                        BorderPainter.DrawBevelBorder(theGraphics, 
                            maximizeRectangle, 
                            SystemColors.ControlLight, 1, 
                            SystemColors.ControlLight, 1, 
                            SystemColors.ControlDark, 1, 
                            SystemColors.ControlDark, 1);
                        maximizeRectangle.Inflate(1, 1);
                        theGraphics.DrawImageUnscaled(FloatingWindow.CloseIcon, 
                            maximizeRectangle.X + 3, 
                            maximizeRectangle.Y + 3, 
                            FloatingWindow.CloseIcon.Width,
                            FloatingWindow.CloseIcon.Height);
                    }
                }

                // Drawn whether or not the close button is. That method checks its own customize
                // conditions.
                DrawFloatingOptionsIcon(theGraphics, floatWin.optionsButtonArea, floatWin, ab);

                Rectangle textArea = Rectangle.Empty;
                // The text area lies between the options button and the close button, with a
                // one-pixel gap. Example: caption X 2, width 150, options 16, close 16 gives X 19
                // and width 150-33 = 117. The close area's width is subtracted even when AllowHide
                // is false.
                textArea.X = floatWin.captionArea.X + floatWin.optionsButtonArea.Width + 1;
                textArea.Y = floatWin.captionArea.Y + 1;
                textArea.Width = floatWin.captionArea.Width -
                    (floatWin.optionsButtonArea.Width + floatWin.closeButtonArea.Width + 1);
                textArea.Height = floatWin.captionArea.Height - 2;

                String text;
                // The band text is cut to fit the text area's width. Right-to-left layout uses
                // TruncateTextRight, and left-to-right uses TruncateTextLeft.
                if (ab.RightToLeftInternal)
                {
                    text = Pane.TruncateTextRight(
                        floatWin.band.Text, ab.Font, textArea.Width, theGraphics);
                }
                else
                {
                    text = Pane.TruncateTextLeft(
                        floatWin.band.Text, ab.Font, textArea.Width, theGraphics);
                }

                // GenericTypographic avoids the extra padding of the default format, so the text
                // starts at the area's edge. In RTL, Far alignment pushes it against the right
                // side.
                StringFormat numberFormat = new StringFormat(StringFormat.GenericTypographic);
                if (ab.RightToLeftInternal)
                {
                    numberFormat.Alignment = StringAlignment.Far;
                }
                theGraphics.DrawString(
                    text, ab.Font, Brushes.White,
                    (RectangleF)textArea,
                    numberFormat);


            } // DrawFloatingWindow

            //
            // DrawFloatingOptionsIcon
            //
            internal static void DrawFloatingOptionsIcon(
                Graphics theGraphics,
                Rectangle rectangle,
                FloatingWindow floatWin,
                UiToolbarManager ab)
            {
                // The options glyph appears only when the manager allows customizing and the band
                // shows toolbar options. Otherwise the area stays as the caption fill left it.
                if (ab.AllowCustomize && floatWin.band.ShowToolbarOptions)
                {
                    theGraphics.DrawImageUnscaled(
                        FloatingWindow.OptionsIcon,
                        rectangle.X + 4, rectangle.Y + 5,
                        FloatingWindow.OptionsIcon.Width,
                        FloatingWindow.OptionsIcon.Height);
                }
            } // DrawFloatingOptionsIcon

            //
            // DrawDropDownArrow
            //
            internal static void DrawDropDownArrow(Graphics theGraphics, Rectangle rectangle, Tool combo, UiToolbarManager ab)
            {
                // The arrow shifts one pixel right and down for pressed states, to match a sunken
                // border. The offset applies only when the tool passes the usual enabled/customize
                // test, and the brush is ControlText in every case.
                int offset = 0;
                Brush brush = SystemBrushes.ControlText;
                if ((combo.Enabled && combo.ParentBand.Enabled) ||    // tool enabled and parent enabled
                    ((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !combo.ParentBand.suppressLayout) ||
                    combo.State == ToolState.Customize)            // tool selected for cutomizing
                {
                    if (combo.State == ToolState.SubBandDisplayed ||
                        combo.State == ToolState.Sunken ||
                        combo.State == ToolState.SunkenAway) offset = 1;
                }

                // A small down-pointing triangle at fixed offsets from the rectangle's corner.
                // Example: rectangle at (20,0) gives (24,8), (29,8) and (26,11), or each plus one
                // when pressed.
                Point[] poly = new Point[3];
                poly[0] = Point.Empty;
                poly[0].X = rectangle.X + 4 + offset;
                poly[0].Y = rectangle.Y + 8 + offset;
                poly[1] = Point.Empty;
                poly[1].X = rectangle.X + 9 + offset;
                poly[1].Y = rectangle.Y + 8 + offset;
                poly[2] = Point.Empty;
                poly[2].X = rectangle.X + 6 + offset;
                poly[2].Y = rectangle.Y + 11 + offset;

                theGraphics.FillPolygon(brush, poly);

            } // DrawDropDownArrow

            //
            // FillComboBackground
            //
            internal static void FillComboBackground(
                Graphics theGraphics,
                Rectangle rectangle,
                Tool combo,
                UiToolbarManager ab)
            {
                // Fills the combo area with the manager's back colour. The combo argument is not
                // read.
                theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);

            } // FillComboBackground

            //
            // DrawToolBorder
            //
            internal static void DrawToolBorder(
                Graphics theGraphics,
                Rectangle rectangle,
                Tool combo,
                UiToolbarManager ab)
            {
                // The negation of the usual enabled/customize test. A disabled tool outside
                // customize or design handling gets no border at all.
                if (!(combo.Enabled && combo.ParentBand.Enabled) &&    // tool enabled and parent enabled
                    !((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !combo.ParentBand.suppressLayout) &&
                    combo.State != ToolState.Customize)           // tool selected for cutomizing
                {
                    return;
                }

                // The rectangle is a struct parameter, so the resizing in each case changes only
                // this method's copy.
                Pen pen;

                switch (combo.State)
                {
                    // The selected-for-customize look is a two-pixel black frame one pixel larger
                    // than the area, filled in with Window-coloured lines. In RTL two vertical
                    // lines are drawn near the right edge; in LTR a left line plus an inner
                    // rectangle is drawn.
                    case ToolState.Customize:
                        pen = new Pen(Color.Black, 2);
                        theGraphics.DrawRectangle(pen, rectangle.X, rectangle.Y, rectangle.Width + 1, rectangle.Height + 1);
                        pen = new Pen(SystemColors.Window, 1);
                        rectangle.Height -= 1;
                        rectangle.Width -= 1;
                        if (ab.RightToLeftInternal)
                        {
                            theGraphics.DrawLine(pen,
                                rectangle.Right - 1, rectangle.Y + 2, rectangle.Right - 1, rectangle.Bottom - 2);
                            theGraphics.DrawLine(pen,
                                rectangle.Right - 2, rectangle.Y + 2, rectangle.Right - 2, rectangle.Bottom - 2);
                        }
                        else
                        {
                            theGraphics.DrawLine(pen,
                                rectangle.X, rectangle.Y + 1, rectangle.X, rectangle.Bottom);
                            theGraphics.DrawRectangle(pen, rectangle.X + 1, rectangle.Y + 1, rectangle.Width - 1, rectangle.Height - 1);
                        }
                        break;

                    // Shrinking by one keeps DrawRectangle's inclusive right and bottom edges
                    // inside the area. A Window-coloured left line and inner rectangle then give
                    // the flat edit-box look.
                    case ToolState.Normal:
                        rectangle.Height -= 1;
                        rectangle.Width -= 1;
                        pen = new Pen(SystemColors.Window, 1);
                        theGraphics.DrawLine(pen,
                            rectangle.X, rectangle.Y + 1, rectangle.X, rectangle.Bottom);
                        theGraphics.DrawRectangle(pen, rectangle.X + 1, rectangle.Y + 1, rectangle.Width - 1, rectangle.Height - 1);
                        break;

                    // Raised bevel, light then dark, drawn one pixel in from the top-left. The
                    // adjustments that follow restore the area before the outer lines are drawn.
                    // LTR example: (10,10,20,18) becomes (11,11,19,17) for the bevel and then
                    // returns to (10,10,20,18). RTL skips the width cut and moves two more pixels
                    // left, so it ends at (8,10,21,18).
                    case ToolState.Raised:
                        rectangle.Height -= 1;
                        if (!ab.RightToLeftInternal) rectangle.Width -= 1;
                        rectangle.X += 1;
                        rectangle.Y += 1;
                        BorderPainter.DrawBevelBorder(theGraphics, 
                            rectangle, 
                            SystemColors.ControlLightLight, 1, 
                            SystemColors.ControlLightLight, 1, 
                            SystemColors.ControlDark, 1, 
                            SystemColors.ControlDark, 1);
                        rectangle.Height += 1;
                        rectangle.Width += 1;
                        if (ab.RightToLeftInternal) rectangle.X -= 2;
                        rectangle.X -= 1;
                        rectangle.Y -= 1;
                        // A back-colour frame clears the ring between the bevel and the outer
                        // lines. The dark top line sits one pixel above the rectangle. For
                        // (10,10,20,18) it runs at Y 9 from X 11 to 30, and the light bottom line
                        // runs at Y 29.
                        pen = new Pen(ab.BackColor, 1);
                        theGraphics.DrawRectangle(pen, rectangle);
                        theGraphics.DrawLine(SystemPens.ControlDark,
                            rectangle.X + 1, rectangle.Y - 1, rectangle.X + rectangle.Width, rectangle.Y - 1);
                        // Light Bottom Line
                        theGraphics.DrawLine(SystemPens.ControlLightLight,
                            rectangle.X + 1, rectangle.Y + rectangle.Height + 1, rectangle.X + rectangle.Width, rectangle.Y + rectangle.Height + 1);
                        // RTL adds dark lines on the left and inner right sides. LTR adds one
                        // light line one pixel past the right edge, at X 31 from Y 9 to 29 in the
                        // example.
                        if (ab.RightToLeftInternal)
                        {
                            // Dark Left Line
                            theGraphics.DrawLine(SystemPens.ControlDark,
                                rectangle.X + 1, rectangle.Y - 1, rectangle.X + 1, rectangle.Y + rectangle.Height + 1);
                            theGraphics.DrawLine(SystemPens.ControlDark,
                                rectangle.X + rectangle.Width, rectangle.Y + 1, rectangle.X + rectangle.Width, rectangle.Y + rectangle.Height - 1);
                        }
                        else
                        {
                            theGraphics.DrawLine(SystemPens.ControlLightLight,
                                rectangle.X + rectangle.Width + 1, rectangle.Y - 1, rectangle.X + rectangle.Width + 1, rectangle.Y + rectangle.Height + 1);
                        }
                        break;

                    // The three pressed states share one drawing. It matches Raised except that
                    // the bevel puts the dark pair first, so the inner edge looks sunken. Any
                    // state not listed in the switch draws nothing.
                    case ToolState.Sunken:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                        rectangle.Height -= 1;
                        if (!ab.RightToLeftInternal) rectangle.Width -= 1;
                        rectangle.X += 1;
                        rectangle.Y += 1;
                        BorderPainter.DrawBevelBorder(theGraphics, 
                            rectangle,
                            SystemColors.ControlDark, 1, 
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlLightLight, 1);
                        // The same restore as in Raised: width and height grow back by one, and
                        // the X shifts two extra pixels left in RTL.
                        rectangle.Height += 1;
                        rectangle.Width += 1;
                        if (ab.RightToLeftInternal) rectangle.X -= 2;
                        rectangle.X -= 1;
                        rectangle.Y -= 1;
                        pen = new Pen(ab.BackColor, 1);
                        theGraphics.DrawRectangle(pen, rectangle);
                        theGraphics.DrawLine(SystemPens.ControlDark,
                            rectangle.X + 1, rectangle.Y - 1, rectangle.X + rectangle.Width, rectangle.Y - 1);
                        // Light Bottom Line
                        theGraphics.DrawLine(SystemPens.ControlLightLight,
                            rectangle.X + 1, rectangle.Y + rectangle.Height + 1, rectangle.X + rectangle.Width, rectangle.Y + rectangle.Height + 1);
                        // RTL pairs a dark left line with a light right line, as the comments say.
                        // LTR adds only the light line just past the right edge.
                        if (ab.RightToLeftInternal)
                        {
                            // Dark Left Line
                            theGraphics.DrawLine(SystemPens.ControlDark,
                                rectangle.X + 1, rectangle.Y - 1, rectangle.X + 1, rectangle.Y + rectangle.Height + 1);
                            // Light Right Line
                            theGraphics.DrawLine(SystemPens.ControlLightLight,
                                rectangle.X + rectangle.Width, rectangle.Y + 1, rectangle.X + rectangle.Width, rectangle.Y + rectangle.Height - 1);
                        }
                        else
                        {
                            theGraphics.DrawLine(SystemPens.ControlLightLight,
                                rectangle.X + rectangle.Width + 1, rectangle.Y - 1, rectangle.X + rectangle.Width + 1, rectangle.Y + rectangle.Height + 1);
                        }
                        break;

                } // switch( combo.state )

            } // DrawToolBorder

            /// <summary>
            /// Plain static, non-readonly pixel metrics for the Office 2000 style. A change to any
            /// of them affects every tool painted with this style. In this file only the two
            /// separator offsets below are read.
            /// </summary>
            internal static int ToolPaddingX = 2;
            internal static int ToolPaddingY = 4;
            internal static int GripWidth = 2;
            internal static int GripGap = 2;
            internal static int ChevronMargin = 0;
            internal static int ChevronWidth = 9;
            internal static int ChevronOffset = 0;
            internal static int ChevronShift = -2;
            internal static int ArrowWidth = 13;
            internal static int ArrowInset = 1;
            internal static int ArrowSpacing = 1;
            internal static int IconMargin = 0;
            internal static int BorderWidth = 2;
            internal static int TextPaddingX = 10;
            internal static int BorderInsetX = 12;
            internal static int BorderOffsetY = 6;
            internal static int ButtonMinWidth = 21;
            internal static int ButtonMaxWidth = 22;
            internal static int LabelPadding = 2;
            internal static int LabelOffset = 0;
            internal static int DropDownWidth = 4;
            internal static int DropDownInset = 2;
            internal static int ScrollbarWidth = 14;
            internal static int HighlightExtraWidth = 20;
            internal static int MenuItemInset = 19;
            internal static int SeparatorThickness = 3;
            internal static int SeparatorMargin = 0;
            internal static int ShadowWidth = 1;
            internal static int HighlightWidth = 0;
            internal static int FocusWidth = 1;
            internal static int TitleOffset = 0;
            internal static int TitleGap = 0;
            internal static int CaptionHeight = 19;
            internal static int CaptionInset = 11;
            internal static int CloseIconSize = 20;
            internal static int CloseIconOffset = 17;
            internal static int PinIconSize = 22;
            internal static int PinIconOffset = 12;
            internal static int DockGripWidth = 3;
            internal static int DockGripGap = 7;
            internal static int FloatGripWidth = 2;
            internal static int FloatGripGap = 1;
            internal static int ResizeGripSize = 2;
            internal static int ResizeGripInset = 3;
            internal static int SplitMargin = 3;
            internal static int SplitArrowSize = 6;
            internal static int SplitArrowInset = 6;
            /// <summary>
            /// The distance from a tool's leading edge to its band separator in a horizontal
            /// layout, or the distance above the tool in a vertical one.
            /// </summary>
            internal static int BandSeparatorOffset = 4;
            /// <summary>
            /// The distance above a popup tool at which the popup separator line is drawn, before
            /// centring within the row.
            /// </summary>
            internal static int PopupSeparatorOffset = 4;
            internal static int DockedSpacing = 16;
            internal static int FloatingSpacing = 11;
            internal static int PopupPadding = 6;
            internal static int PopupBorderInset = 8;
            internal static int PopupItemGap = 8;
            internal static int PopupEdgeMargin = 3;

        } // Office2000Painter

        internal partial class IEPainter
        {
            /// <summary>
            /// Gives the add/remove button a bevel with the dark pair first whenever it is hovered,
            /// pressed or showing its sub-band. Normal and Customize states, and disabled buttons,
            /// get no border.
            /// </summary>
            internal static void DrawButtonBorder(Graphics theGraphics, Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager ab)
            {
                if ((button.Enabled && button.ParentBand.Enabled) ||     // tool enabled and parent enabled
                    ((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !button.ParentBand.suppressLayout) ||
                    button.State == ToolState.Customize)            // tool selected for cutomizing
                {
                    switch (button.State)
                    {
                        case ToolState.Raised:
                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                            BorderPainter.DrawBevelBorder(theGraphics, 
                                rectangle, 
                                SystemColors.ControlDark, 1, 
                                SystemColors.ControlDark, 1, 
                                SystemColors.ControlLightLight, 1, 
                                SystemColors.ControlLightLight, 1);
                            break;

                        case ToolState.Normal:
                        case ToolState.Customize:
                            break;
                    }
                }
            } // DrawButtonBorder

            /// <summary>
            /// Fills the back colour for each listed state once the enabled/customize test passes.
            /// A disabled button gets no fill, so whatever is already behind it stays visible.
            /// </summary>
            internal static void FillButtonBackground(Graphics theGraphics, Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager ab)
            {
                if ((button.Enabled && button.ParentBand.Enabled) ||     // tool enabled and parent enabled
                    ((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !button.ParentBand.suppressLayout) ||
                    button.State == ToolState.Customize)            // tool selected for cutomizing
                {
                    switch (button.State)
                    {
                        case ToolState.Normal:
                        case ToolState.Raised:
                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                        case ToolState.Customize:
                            theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);
                            break;
                    }
                }
            } // FillButtonBackground

            /// <summary>
            /// Puts the dock's down-arrow image GripRightMargin+1 pixels in from the right edge.
            /// Its top edge sits at the rectangle's vertical midpoint, so the image lies in the
            /// lower half. Unlike its siblings it runs no enabled test.
            /// </summary>
            internal static void DrawButtonGripImage(Graphics theGraphics, Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager ab)
            {
                Image chevron = Dock.DownArrowImage;
                theGraphics.DrawImageUnscaled(
                    chevron,
                    rectangle.Right - (chevron.Width + GripRightMargin + 1),
                    rectangle.Y + rectangle.Height / 2);
            }

            /// <summary>
            /// Draws the label through the tool's own DrawText in ControlText. Normal and Customize
            /// pass false as the final flag, and the active states pass true. A button that fails
            /// the enabled test is drawn once in DisabledTextColor with false.
            /// </summary>
            internal static void DrawButtonText(Graphics theGraphics, Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager ab, bool horizontal)
            {
                if ((button.Enabled && button.ParentBand.Enabled) ||     // tool enabled and parent enabled
                    ((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !button.ParentBand.suppressLayout) ||
                    button.State == ToolState.Customize)            // tool selected for cutomizing
                {
                    switch (button.State)
                    {
                        case ToolState.Normal:
                        case ToolState.Customize:
                            button.DrawText(
                                rectangle.Location, theGraphics, new Pen(SystemColors.ControlText, 1), ab.Font, horizontal, false);
                            break;

                        case ToolState.Raised:
                        case ToolState.Sunken:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                            button.DrawText(
                                rectangle.Location, theGraphics, new Pen(SystemColors.ControlText, 1), ab.Font, horizontal, true);
                            break;
                    }
                }
                else
                {
                    button.DrawText(
                        rectangle.Location, 
                        theGraphics, 
                        new Pen(ab.DisabledTextColor, 1), ab.Font, horizontal, false);
                }

            } // DrawButtonText

            /// <summary>
            /// Draws split-button borders for the drop-down part and the main part on their own.
            /// Unlike DrawToolBorder, this method also draws for a disabled tool while the manager
            /// is in keyboard navigation.
            /// </summary>
            internal static void DrawSplitPopupBorder(Graphics theGraphics, Rectangle rectangle, SplitPopupTool button, UiToolbarManager ab)
            {
                if (!(button.Enabled && button.ParentBand.Enabled) &&    // tool enabled and parent enabled
                    !((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !button.ParentBand.suppressLayout) &&
                    button.State != ToolState.Customize &&         // tool selected for cutomizing
                    !ab.BandDockManager.IsKeyboardNavigating)
                {
                    return;
                }

                // A rectangle covering the main button and its drop-down part together, used only
                // for the Customize frame. LTR runs from the rectangle's left to the drop-down's
                // right, and RTL runs from the drop-down's left to the rectangle's right.
                Rectangle buttonArea = Rectangle.Empty;
                if (ab.RightToLeftInternal)
                {
                    buttonArea = Rectangle.FromLTRB(button.DropDownArea.Left, rectangle.Top, rectangle.Right, rectangle.Bottom);
                }
                else
                {
                    buttonArea = Rectangle.FromLTRB(rectangle.Left, rectangle.Top, button.DropDownArea.Right, rectangle.Bottom);
                }

                switch (button.State)
                {
                    // Offset by one and shrunk by two so the two-pixel black pen stays inside.
                    // Example: (0,0,36,22) becomes (1,1,34,20).
                    case ToolState.Customize:
                        buttonArea.Offset(1, 1);
                        buttonArea.Height -= 2;
                        buttonArea.Width -= 2;
                        theGraphics.DrawRectangle(new Pen(Brushes.Black, 2), buttonArea);
                        break;

                    // Pressed main part: the drop-down keeps a raised bevel (light pair first) and
                    // the main rectangle gets a sunken one (dark pair first).
                    case ToolState.Sunken:
                        BorderPainter.DrawBevelBorder(theGraphics,
                            button.DropDownArea,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlDark, 1);
                        BorderPainter.DrawBevelBorder(theGraphics,
                            rectangle,
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlLightLight, 1);
                        break;

                    // Hover-type states raise both parts.
                    case ToolState.Raised:
                    case ToolState.SunkenAway:
                        BorderPainter.DrawBevelBorder(theGraphics,
                            button.DropDownArea,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlDark, 1);
                        BorderPainter.DrawBevelBorder(theGraphics,
                            rectangle,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlDark, 1);
                        break;

                    // With the sub-band open the roles swap: the drop-down is sunken and the main
                    // part stays raised.
                    case ToolState.SubBandDisplayed:
                        BorderPainter.DrawBevelBorder(theGraphics,
                            button.DropDownArea,
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlLightLight, 1);
                        BorderPainter.DrawBevelBorder(theGraphics,
                            rectangle,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlLightLight, 1,
                            SystemColors.ControlDark, 1,
                            SystemColors.ControlDark, 1);
                        break;

                    case ToolState.Normal:
                        break;
                }

            } // DrawSplitPopupBorder

            /// <summary>
            /// Overlays a white checkerboard on a checked button in the Normal state. It uses the
            /// same enabled test as the border, keyboard navigation included. Transparent cells let
            /// the background show through.
            /// </summary>
            internal static void DrawCheckedHatch(Graphics theGraphics, Rectangle rectangle, SplitPopupTool button, UiToolbarManager ab)
            {
                if (!(button.Enabled && button.ParentBand.Enabled) &&    // tool enabled and parent enabled
                    !((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !button.ParentBand.suppressLayout) &&
                    button.State != ToolState.Customize &&         // tool selected for cutomizing
                    !ab.BandDockManager.IsKeyboardNavigating)
                {
                    return;
                }

                if (button.State == ToolState.Normal && button.Checked)
                {
                    theGraphics.FillRectangle(
                        new HatchBrush(HatchStyle.SmallCheckerBoard, Color.White, Color.Transparent),
                        rectangle);
                }

            } // DrawCheckedHatch

            /// <summary>
            /// Chooses which prepared image to draw for the state. The disabled test here doesn't
            /// include keyboard navigation, so a disabled tool shows DisabledImage even while its
            /// border is drawn during navigation.
            /// </summary>
            internal static void DrawButtonImage(Graphics theGraphics, Rectangle rectangle, SplitPopupTool button, UiToolbarManager ab)
            {
                if (!(button.Enabled && button.ParentBand.Enabled) &&    // tool enabled and parent enabled
                    !((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !button.ParentBand.suppressLayout) &&
                    button.State != ToolState.Customize)           // tool selected for cutomizing
                {
                    theGraphics.DrawImageUnscaled(button.DisabledImage, rectangle);
                    return;
                }

                switch (button.State)
                {
                    case ToolState.Customize:
                        theGraphics.DrawImageUnscaled(button.HoverImage, rectangle);
                        break;

                    // In the Normal state a checked button reuses the sunken image, so it looks
                    // held down without being pressed.
                    case ToolState.Normal:
                        if (button.Checked)
                        {
                            theGraphics.DrawImageUnscaled(button.SunkenImage, rectangle);
                        }
                        else
                        {
                            theGraphics.DrawImageUnscaled(button.NormalImage, rectangle);
                        }
                        break;

                    case ToolState.Sunken:
                        theGraphics.DrawImageUnscaled(button.SunkenImage, rectangle);
                        break;

                    // Hover, pressed-away and open-sub-band states all show the hover image.
                    // Customize, above, does too.
                    case ToolState.Raised:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                        theGraphics.DrawImageUnscaled(button.HoverImage, rectangle);
                        break;
                }

            } // DrawButtonImage

            /// <summary>
            /// Fills a triangle spanning the whole rectangle in the text colour, or in the disabled
            /// text colour when the enabled test fails. The points array starts with every element
            /// at (0,0), which is why only X and Y are assigned.
            /// </summary>
            internal static void DrawArrowGlyph(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager ab, bool horizontal)
            {
                Brush brush = new SolidBrush(ab.TextColor);
                if (!(button.Enabled && button.ParentBand.Enabled) &&    // tool enabled and parent enabled
                    !((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !button.ParentBand.suppressLayout) &&
                    button.State != ToolState.Customize)           // tool selected for cutomizing
                {
                    brush = new SolidBrush(ab.DisabledTextColor);
                }

                Point[] poly = new Point[3];
                // Horizontal: a down-pointing triangle. Example (0,0,6,4) gives (0,0), (3,4) and
                // (6,0). Vertical: a left-pointing one, so (0,0,4,6) gives (4,0), (4,6) and (0,3).
                if (horizontal)
                {
                    poly[0].X = rectangle.Left;
                    poly[0].Y = rectangle.Top;
                    poly[1].X = rectangle.Left + rectangle.Width / 2;
                    poly[1].Y = rectangle.Bottom;
                    poly[2].X = rectangle.Right;
                    poly[2].Y = rectangle.Top;
                }
                else
                {
                    poly[0].X = rectangle.Right;
                    poly[0].Y = rectangle.Top;
                    poly[1].X = rectangle.Right;
                    poly[1].Y = rectangle.Bottom;
                    poly[2].X = rectangle.Left;
                    poly[2].Y = rectangle.Top + rectangle.Height / 2;
                }

                theGraphics.FillPolygon(brush, poly);

            } // DrawArrowGlyph

            /// <summary>
            /// Split-button label drawn in the menu font. Only Sunken passes true as DrawText's
            /// final flag, and every other listed state passes false.
            /// </summary>
            internal static void DrawSplitButtonText(Graphics theGraphics, Rectangle rectangle, SplitPopupTool button, UiToolbarManager ab, bool horizontal)
            {
                if ((button.Enabled && button.ParentBand.Enabled) ||     // tool enabled and parent enabled
                    ((ab.CustomizeMode || ab.DesignTimeMode) &&    // designtime OR cutomizing
                    !button.ParentBand.suppressLayout) ||
                    button.State == ToolState.Customize)            // tool selected for cutomizing
                {
                    switch (button.State)
                    {
                        case ToolState.Sunken:
                            button.DrawText(
                                rectangle.Location, theGraphics, new Pen(SystemColors.ControlText, 1), ab.MenuFont, horizontal, true);
                            break;

                        case ToolState.Normal:
                        case ToolState.Raised:
                        case ToolState.SunkenAway:
                        case ToolState.SubBandDisplayed:
                        case ToolState.Customize:
                            button.DrawText(
                                rectangle.Location, theGraphics, new Pen(SystemColors.ControlText, 1), ab.MenuFont, horizontal, false);
                            break;
                    }
                }
                else
                {
                    // Disabled labels are drawn twice at the same location. A white pass with the
                    // flag true comes first, then the disabled-colour pass with false lands on top
                    // of it.
                    button.DrawText(
                        rectangle.Location, theGraphics, new Pen(Color.White, 1), ab.MenuFont, horizontal, true);
                    button.DrawText(
                        rectangle.Location, theGraphics, new Pen(ab.DisabledTextColor, 1), ab.MenuFont, horizontal, false);
                }

            } // DrawSplitButtonText

            internal static void FillBandBackgroundDark(Graphics theGraphics, Rectangle rectangle, Band band, UiToolbarManager ab)
            {
                // Fills the band area with the manager's darker back colour. The band argument is
                // not read.
                theGraphics.FillRectangle(new SolidBrush(ab.BackColorDark), rectangle);

            } // FillBandBackgroundDark

            internal static void FillPopupBackground(Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager ab)
            {
                // Fills a popup's area with the manager's ordinary back colour.
                theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);

            } // FillPopupBackground

            internal static void DrawPopupBorder(Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager ab)
            {
                // Outer popup frame in Control and ControlDarkDark. Inflating by -1 puts the
                // ControlLightLight and ControlDark ring one pixel inside it, giving a two-pixel
                // raised edge.
                BorderPainter.DrawBevelBorder(theGraphics, 
                    rectangle, 
                    SystemColors.Control, 1, 
                    SystemColors.Control, 1, 
                    SystemColors.ControlDarkDark, 1, 
                    SystemColors.ControlDarkDark, 1);
                rectangle.Inflate(-1, -1);
                BorderPainter.DrawBevelBorder(theGraphics, 
                    rectangle, 
                    SystemColors.ControlLightLight, 1, 
                    SystemColors.ControlLightLight, 1, 
                    SystemColors.ControlDark, 1, 
                    SystemColors.ControlDark, 1);

            } // DrawPopupBorder

        } // IEPainter
    }
}
