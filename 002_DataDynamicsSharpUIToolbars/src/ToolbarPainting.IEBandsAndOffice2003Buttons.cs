/*
 * Draws toolbar chrome in two visual styles, each as static routines on a nested painter class.
 * IEPainter paints bands, separators, floating windows and combo tools with two-tone system-color
 * bevels. Office2003Painter paints button tools with flat outlines and optional gradients. Every
 * routine receives the Graphics to draw on, a target rectangle or tool, and the UiToolbarManager,
 * which supplies colors, fonts, icon size and the customize and design modes. No state is kept
 * between calls apart from the static metrics at the end of IEPainter. Disabled tools follow one
 * shared rule: they get the disabled look unless customize or design mode is on without suppressed
 * layout, or the tool is in Customize state.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel.Design;

namespace DataDynamics.SharpUI.Toolbars
{
    internal partial class ToolbarPainting
    {
        internal partial class IEPainter
        {
            /// <summary>
            /// Paints decorations for a dockable band: a Customize outline, the bevel around the
            /// more-tools button, the more-tools and arrow glyphs, and for a Menubar the MDI child
            /// icon and the minimize, restore and close buttons. drawMore gates the more-tools
            /// button. It needs customization allowed on the manager, ShowToolbarOptions on the
            /// band, and a band that is not floating. horizontal chooses between top-style glyphs
            /// placed one above the other and left-style glyphs placed side by side.
            /// </summary>
            internal static void PaintBandChrome(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager ab, bool horizontal)
            {
                bool drawMore = ab.AllowCustomize && band.ShowToolbarOptions && !(band.DockingArea == DockAreaTypes.Floating);

                switch(band.State)
                {
                    case PaneContentKind.Customize:
                        // In Customize state the rectangle shrinks by one pixel per side before
                        // the 2-pixel black pen outlines it. The pen is centered on the path, so
                        // its outer half lands on the band's own edge rather than outside it.
                        rectangle.Inflate(-1,-1);
                        theGraphics.DrawRectangle(new Pen(Brushes.Black,2),rectangle);
                        break;

                    // MdiClosePressed and Normal add no bevel here. A pressed close button is
                    // drawn in the Menubar section below, which checks the band state itself.
                    case PaneContentKind.MdiClosePressed:
                        break;

                    // Sunken states paint the pressed bevel on MoreToolsArea, with the dark colors
                    // in the first two edge slots and the light colors in the last two, the
                    // reverse of Raised. Unlike Raised, this runs even when drawMore is false.
                    case PaneContentKind.Sunken:
                    case PaneContentKind.SunkenAway:
                        ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, band.MoreToolsArea,SystemColors.ControlDark,1, SystemColors.ControlDark,1, SystemColors.ControlLightLight,1, SystemColors.ControlLightLight,1);
                        break;
                        
                    case PaneContentKind.Raised:
                        if (drawMore)
                        {
                            ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, band.MoreToolsArea,SystemColors.ControlLightLight,1, SystemColors.ControlLightLight,1, SystemColors.ControlDark,1, SystemColors.ControlDark,1);
                        }
                        break;

                    case PaneContentKind.Normal:
                        break;

                }
               
                // The glyph placement mixes two kinds of division. Division by 1.5 or 1.3 is
                // floating point and is rounded by Convert.ToInt32 to the nearest integer, with
                // ties going to even. Division by 2 or 4 is integer division, which truncates
                // before the conversion.
                if (drawMore)
                {
                    if(horizontal)
                    {
                        Rectangle moreToolRect = Rectangle.Empty;
                        Rectangle moreArea = band.MoreToolsArea;
                        // The more-tools glyph appears only when the band is compressed and its
                        // overflow mode is not WrapTools. The arrow that follows is drawn whenever
                        // drawMore holds.
                        if (band.Compressed && band.ToolsOverflow != ToolOverflowTypes.WrapTools)
                        {
                            Bitmap moreToolsImage = null;
                            if(ab.LargeIcons)
                                moreToolsImage =Dock.TopMoreToolsLargeImage;
                            else
                                moreToolsImage =Dock.TopMoreToolsImage;

                            // Example: an area 14 wide with an 8-wide image gives (14-8)/1.5 = 4,
                            // so the glyph starts 4 pixels in. A 20-high area with a 7-high image
                            // gives 13/4 = 3 by integer division, placing the glyph near the top
                            // of the area.
                            moreToolRect.X = moreArea.X + Convert.ToInt32((moreArea.Width - moreToolsImage.Width)/1.5);
                            moreToolRect.Y = moreArea.Y + Convert.ToInt32((moreArea.Height - moreToolsImage.Height)/4);
                            moreToolRect.Size = moreToolsImage.Size;
                            theGraphics.DrawImageUnscaled(moreToolsImage,moreToolRect);
                        }

                        Bitmap arrowImage;

                        if(ab.LargeIcons)
                            arrowImage = Dock.DownArrowLargeImage;
                        else
                            arrowImage = Dock.DownArrowImage;
                        
                        // The arrow is centered horizontally and pushed toward the bottom. For a
                        // 24-high area and a 6-high arrow, 18/1.3 ≈ 13.85 rounds to 14, leaving 4
                        // pixels below the arrow.
                        moreToolRect.X = moreArea.X + Convert.ToInt32((moreArea.Width - arrowImage.Width)/2);
                        moreToolRect.Y = moreArea.Y + Convert.ToInt32((moreArea.Height - arrowImage.Height)/1.3);
                        moreToolRect.Size = arrowImage.Size;
                        theGraphics.DrawImageUnscaled(arrowImage,moreToolRect);
                    }
                    else
                    {
                        Rectangle moreToolRect = Rectangle.Empty;
                        Rectangle moreArea = band.MoreToolsArea;
                        if (band.Compressed && band.ToolsOverflow != ToolOverflowTypes.WrapTools)
                        {
                            Bitmap moreToolsImage = null;
                            if(ab.LargeIcons)
                                moreToolsImage =Dock.LeftMoreToolsLargeImage;
                            else
                                moreToolsImage =Dock.LeftMoreToolsImage;

                            // In the left-style layout the more-tools glyph sits against the right
                            // edge with a 4-pixel gap. Its vertical position uses the rounded 1.5
                            // divisor, e.g. (20-8)/1.5 = 8.
                            moreToolRect.X = moreArea.Right - (moreToolsImage.Width + 4);
                            moreToolRect.Y = moreArea.Y + Convert.ToInt32((moreArea.Height - moreToolsImage.Height)/1.5);
                            moreToolRect.Size = moreToolsImage.Size;
                            theGraphics.DrawImageUnscaled(moreToolsImage,moreToolRect);
                        }

                        Bitmap arrowImage;

                        if(ab.LargeIcons)
                            arrowImage = Dock.LeftArrowLargeImage;
                        else
                            arrowImage = Dock.LeftArrowImage;

                        // The arrow sits 4 pixels from the left edge, beside the more-tools glyph.
                        // It is centered vertically by integer division, e.g. a 20-high area and a
                        // 7-high arrow give 13/2 = 6.
                        moreToolRect.X = moreArea.X + 4;
                        moreToolRect.Y = moreArea.Y + Convert.ToInt32((moreArea.Height - arrowImage.Height)/2);
                        moreToolRect.Size = arrowImage.Size;
                        theGraphics.DrawImageUnscaled(arrowImage,moreToolRect);
                    }
                }

                // Menubar window decorations are drawn only when ShowWindowButtons is set.
                // MenuVisibility is read as a bitmask, and each bit is tested independently: 0x8
                // gates the child icon, 0x4 minimize, 0x2 restore and 0x1 close.
                if(band is Menubar)
                {
                    Menubar mb = band as Menubar;
                    if (mb.ShowWindowButtons)
                    {
                        int mdiButtonsFlag = 0x0;
                        mdiButtonsFlag = ab.BandDockManager.MenuVisibility;
                        
                        if((mdiButtonsFlag & 0x8) == 0x8)
                        {
                            // This step expects the manager's Parent to be a Form with an active
                            // MDI child that has an icon. The icon is re-created at 16x16 and
                            // drawn scaled into MdiIconArea, unlike the button glyphs below, which
                            // are drawn unscaled.
                            Form f = ab.Parent as Form;
                            Form mdiWindow = f.ActiveMdiChild;
                            System.Drawing.Icon i = new Icon(mdiWindow.Icon,16,16);
                            Image it = i.ToBitmap();
                            if(it != null)
                            {
                                theGraphics.DrawImage(it,mb.MdiIconArea);
                            }
                        }

                        if((mdiButtonsFlag & 0x4) == 0x4)
                        {
                            // Each window button follows the same pattern. When the band's State
                            // names that button as pressed, a two-layer sunken bevel is drawn,
                            // dark outside and lighter inside; otherwise a two-layer raised bevel
                            // is drawn. Only the location of the offset glyph rectangle matters,
                            // since DrawImageUnscaled ignores its size.
                            Rectangle glyphRect = band.MdiMinArea;
                            if(mb.State == PaneContentKind.MdiMinimizePressed)
                            {
                                // The pressed offset is one pixel further right and one pixel
                                // lower than the normal one: (2,-1) against (1,-2). The glyph
                                // therefore seems to sink into the button. Restore and close use
                                // the same one-pixel shift with their own base offsets.
                                glyphRect.Offset(2,-1);
                                Rectangle bevelRect = band.MdiMinArea;
                                //Draw borders
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlDarkDark,1,SystemColors.ControlDarkDark,1,SystemColors.ControlLightLight,1,SystemColors.ControlLightLight,1);
                                // Inflate(-1,-1) moves the second bevel one pixel inside the
                                // first, producing a two-pixel border.
                                bevelRect.Inflate(-1,-1);
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlDark,1,SystemColors.ControlDark,1,SystemColors.ControlLight,1,SystemColors.ControlLight,1);
                            }
                            else
                            {
                                glyphRect.Offset(1,-2);
                                Rectangle bevelRect = band.MdiMinArea;
                                //Draw borders
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlLightLight,1,SystemColors.ControlLightLight,1,SystemColors.ControlDarkDark,1,SystemColors.ControlDarkDark,1);
                                bevelRect.Inflate(-1,-1);
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlLight,1,SystemColors.ControlLight,1,SystemColors.ControlDark,1,SystemColors.ControlDark,1);
                            }
                            theGraphics.DrawImageUnscaled(Dock.MinimizeImage,glyphRect);
                        }

                        if((mdiButtonsFlag & 0x2) == 0x2)
                        {
                            Rectangle glyphRect = band.MdiRestoreArea;
                            if(mb.State == PaneContentKind.MdiRestorePressed)
                            {
                                glyphRect.Offset(1,0);
                                Rectangle bevelRect = band.MdiRestoreArea;
                                //Draw borders
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlDarkDark,1,SystemColors.ControlDarkDark,1,SystemColors.ControlLightLight,1,SystemColors.ControlLightLight,1);
                                bevelRect.Inflate(-1,-1);
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlDark,1,SystemColors.ControlDark,1,SystemColors.ControlLight,1,SystemColors.ControlLight,1);
                            }
                            else
                            {
                                glyphRect.Offset(0,-1);
                                Rectangle bevelRect = band.MdiRestoreArea;
                                //Draw borders
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlLightLight,1,SystemColors.ControlLightLight,1,SystemColors.ControlDarkDark,1,SystemColors.ControlDarkDark,1);
                                bevelRect.Inflate(-1,-1);
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlLight,1,SystemColors.ControlLight,1,SystemColors.ControlDark,1,SystemColors.ControlDark,1);
                            }
                            theGraphics.DrawImageUnscaled(Dock.MaxRestoreImage,glyphRect);
                        }

                        if((mdiButtonsFlag & 0x1) == 0x1)
                        {
                            Rectangle glyphRect = band.MdiCloseArea;
                            if(mb.State == PaneContentKind.MdiClosePressed)
                            {
                                glyphRect.Offset(2,0);
                                Rectangle bevelRect = band.MdiCloseArea;
                                //Draw borders
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlDarkDark,1,SystemColors.ControlDarkDark,1,SystemColors.ControlLightLight,1,SystemColors.ControlLightLight,1);
                                bevelRect.Inflate(-1,-1);
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlDark,1,SystemColors.ControlDark,1,SystemColors.ControlLight,1,SystemColors.ControlLight,1);
                            }
                            else
                            {
                                glyphRect.Offset(1,-1);
                                Rectangle bevelRect = band.MdiCloseArea;
                                //Draw borders
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlLightLight,1,SystemColors.ControlLightLight,1,SystemColors.ControlDarkDark,1,SystemColors.ControlDarkDark,1);
                                bevelRect.Inflate(-1,-1);
                                BorderPainter.DrawBevelBorder(theGraphics,bevelRect,SystemColors.ControlLight,1,SystemColors.ControlLight,1,SystemColors.ControlDark,1,SystemColors.ControlDark,1);
                            }
                            theGraphics.DrawImageUnscaled(Dock.CloseImage,glyphRect);
                        }
                    }
                }
            }

            /// <summary>
            /// Status bars get no border. Every other dockable band gets a single-pixel raised
            /// bevel, with light colors in the first two edge slots and dark colors in the last
            /// two.
            /// </summary>
            internal static void PaintBandBorder(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager ab)
            {
                if(band is Statusbar)
                    return;
                
                BorderPainter.DrawBevelBorder(theGraphics, rectangle,SystemColors.ControlLightLight,1, SystemColors.ControlLightLight,1, SystemColors.ControlDark,1, SystemColors.ControlDark,1);
            }

            /// <summary>
            /// Fills the whole band rectangle with the manager's BackColor as a solid color.
            /// Borders and glyphs come from the other routines.
            /// </summary>
            internal static void FillBandBackground(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager ab)
            {
                theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);
            }

            /// <summary>
            /// Popup bands get a two-pixel frame. The outer bevel pairs ControlLight with
            /// ControlDarkDark, and the inner one, one pixel inside, pairs ControlLightLight with
            /// ControlDark. The result is a raised edge with a darker outer shadow, the same frame
            /// used for floating windows.
            /// </summary>
            internal static void PaintPopupBandBorder(Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager ab)
            {
                BorderPainter.DrawBevelBorder(theGraphics, rectangle,SystemColors.ControlLight,1, SystemColors.ControlLight,1, SystemColors.ControlDarkDark,1, SystemColors.ControlDarkDark,1);
                rectangle.Inflate(-1,-1);
                BorderPainter.DrawBevelBorder(theGraphics, rectangle,SystemColors.ControlLightLight,1, SystemColors.ControlLightLight,1, SystemColors.ControlDark,1, SystemColors.ControlDark,1);
            }

            /// <summary>
            /// Draws an etched separator for a tool: a ControlDark line, then a ControlLightLight
            /// line one pixel further right or lower. A tool without a parent band draws nothing.
            /// The line spans the height or width of the tool's wrap row and is centered on the
            /// tool.
            /// </summary>
            internal static void PaintToolSeparator(Graphics theGraphics, Tool tool, UiToolbarManager ab)
            {
                int length;
                Band band = tool.ParentBand;
                if(band == null)
                    return;

                // vertical means the separator line itself is vertical. That holds for popup bands
                // and for bands on any docking area other than left or right, floating included.
                // Left- and right-docked bands get horizontal lines. Any band that is not a
                // PopupBand must be a DockableBand, since the cast here is unconditional.
                bool vertical = band is PopupBand ||
                    ((((DockableBand)band).DockingArea != DockAreaTypes.Left) && (((DockableBand)band).DockingArea != DockAreaTypes.Right));

                // Floating bands take the float row height. Otherwise a vertical separator spans
                // the docked row height and a horizontal one the docked row width, each looked up
                // for the tool's wrap row.
                if(band is DockableBand && ((DockableBand)band).DockingArea == DockAreaTypes.Floating)
                    length = band.GetFloatRowHeight(tool.FloatWrapRow);
                else if(vertical)
                    length = band.GetDockedRowHeight(tool.DockedWrapRow);
                else
                    length = band.GetDockedRowWidth(tool.DockedWrapRow);
        
                Point startLine = Point.Empty;
                Point endLine = Point.Empty;
                if(vertical)
                {
                    startLine.Y = tool.Location.Y;
                    startLine.X = tool.Location.X;
                    // With right-to-left layout the line moves to the tool's last pixel column
                    // plus ToolOffset; otherwise it sits ToolOffset pixels left of the tool.
                    // Example: a tool at X=100 that is 6 wide gives X=109 right to left (100+5+4)
                    // and X=96 left to right.
                    if(ab.RightToLeftInternal)
                    {
                        startLine.X += (tool.Size.Width - 1);
                        startLine.X += ToolOffset;
                    }
                    else
                        startLine.X -= ToolOffset;

                    // Centering example: with a 22-pixel row and a 6-pixel-high tool, the line
                    // starts (22-6)/2 = 8 pixels above the tool and ends at start+21, covering
                    // exactly 22 pixels. The horizontal branch adds the full length, so its line
                    // covers length+1 pixels.
                    startLine.Y -= (length - tool.Size.Height)/2;
                    endLine = startLine;
                    endLine.Y += (length-1);
                }
                else
                {
                    startLine.X = tool.Location.X;
                    startLine.X -= (length - tool.Size.Width)/2;
                    startLine.Y = tool.Location.Y;
                    startLine.Y -= ToolOffset;
                    endLine = startLine;
                    endLine.X += length;
                }
                theGraphics.DrawLine(SystemPens.ControlDark,startLine,endLine);

                // The highlight line is shifted one pixel across the line's direction, to the
                // right of a vertical line or below a horizontal one. Paired with the dark line,
                // this gives the etched look.
                if(vertical)
                {
                    startLine.X +=1;
                    endLine.X +=1;
                }
                else
                {
                    startLine.Y +=1;
                    endLine.Y +=1;
                }
                theGraphics.DrawLine(SystemPens.ControlLightLight,startLine,endLine);
            }

            /// <summary>
            /// Draws an etched separator across the full width of a popup or floating band. A
            /// DockableBand parent uses its float row height. Any other parent is treated as a
            /// PopupBand and uses the docked row height. The horizontal extent comes from the
            /// band's BandArea.
            /// </summary>
            internal static void PaintPopupSeparator(Graphics theGraphics, Tool tool, UiToolbarManager ab)
            {
                Rectangle area = Rectangle.Empty;
                int length;
                if(tool.ParentBand is DockableBand)
                {
                    length = tool.ParentBand.GetFloatRowHeight(tool.FloatWrapRow);
                    area = ((DockableBand)tool.ParentBand).BandArea;
                }
                else
                {
                    length = tool.ParentBand.GetDockedRowHeight(tool.DockedWrapRow);
                    area = ((PopupBand)tool.ParentBand).BandArea;
                }
        
                Point startLine = Point.Empty;
                Point endLine = Point.Empty;
                // The line sits BandOffset pixels above the tool, then moves up by half the
                // difference between row height and tool height. It runs from Left+1 to
                // Left+Width-2, e.g. from 1 to 98 for an area at 0 that is 100 wide, staying
                // inside the band's border.
                startLine.Y = tool.Location.Y - BandOffset;
                startLine.Y -= (length - tool.Size.Height)/2;
                startLine.X = area.Left + 1;
                endLine = startLine;
                endLine.X += area.Width-3;

                theGraphics.DrawLine(SystemPens.ControlDark,startLine,endLine);
                startLine.Y+=1;
                endLine.Y+=1;
                theGraphics.DrawLine(SystemPens.ControlLightLight,startLine,endLine);
            }

            /*
			 * Section: Painting routines for Floatwindows
			 * */

            internal static void PaintFloatingWindow(Graphics theGraphics, Rectangle rectangle, FloatingWindow floatWin, UiToolbarManager ab)
            {
                // Draws a floating toolbar window in order: the two-pixel popup-style frame, the
                // caption bar in HighlightColor, the close button if the band allows hiding, the
                // options glyph, and finally the title text between the options and close areas.
                BorderPainter.DrawBevelBorder(theGraphics, rectangle,SystemColors.ControlLight,1, SystemColors.ControlLight,1, SystemColors.ControlDarkDark,1, SystemColors.ControlDarkDark,1);
                rectangle.Inflate(-1,-1);
                BorderPainter.DrawBevelBorder(theGraphics, rectangle,SystemColors.ControlLightLight,1, SystemColors.ControlLightLight,1, SystemColors.ControlDark,1, SystemColors.ControlDark,1);
                theGraphics.FillRectangle(new SolidBrush(ab.HighlightColor), floatWin.CaptionArea);

                // The close button is filled with BackColor, then given a two-layer sunken bevel
                // when pressed or a raised one otherwise. Inflate(1,1) restores the rectangle
                // after the inner bevel. The icon offset is then measured from the outer corner:
                // +4 when pressed against +3 normally, a one-pixel shift down and right.
                if(floatWin.Band.AllowHide)
                {
                    if(floatWin.CloseButtonState == ToolWindowState.Pressed)
                    { // Pressed state 
                        Rectangle rect = floatWin.CloseButtonArea;
                        theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rect);
                        BorderPainter.DrawBevelBorder(theGraphics, rect, SystemColors.ControlDarkDark,1, SystemColors.ControlDarkDark,1, SystemColors.ControlLightLight,1, SystemColors.ControlLightLight,1);
                        rect.Inflate(-1,-1);
                        BorderPainter.DrawBevelBorder(theGraphics, rect, SystemColors.ControlDark,1, SystemColors.ControlDark,1, SystemColors.ControlLight,1, SystemColors.ControlLight,1);
                        rect.Inflate(1,1);
                        theGraphics.DrawImageUnscaled(FloatingWindow.CloseIcon, rect.X+4,rect.Y+4,FloatingWindow.CloseIcon.Width,FloatingWindow.CloseIcon.Height); 
                    }
                    else
                    {
                        Rectangle rect = floatWin.CloseButtonArea;
                        theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rect);
                        BorderPainter.DrawBevelBorder(theGraphics, rect, SystemColors.ControlLightLight,1, SystemColors.ControlLightLight,1, SystemColors.ControlDarkDark,1, SystemColors.ControlDarkDark,1);
                        rect.Inflate(-1,-1);
                        BorderPainter.DrawBevelBorder(theGraphics, rect, SystemColors.ControlLight,1, SystemColors.ControlLight,1, SystemColors.ControlDark,1, SystemColors.ControlDark,1);
                        rect.Inflate(1,1);
                        theGraphics.DrawImageUnscaled(FloatingWindow.CloseIcon, rect.X+3,rect.Y+3,FloatingWindow.CloseIcon.Width,FloatingWindow.CloseIcon.Height); 
                    }
                }
                // The options routine decides itself whether to draw anything, so it is called
                // unconditionally.
                PaintFloatOptionsIcon(theGraphics, floatWin.OptionsArea, floatWin, ab);

                // Title Text
                Rectangle textRect = Rectangle.Empty;
                // The title rectangle starts one pixel past the options area and leaves room for
                // both buttons plus one pixel, trimming one pixel top and bottom. Example: a
                // 120-wide caption with a 14-wide options area and a 16-wide close area gives
                // 120-31 = 89 pixels of text. The close width is subtracted even when no close
                // button is drawn.
                textRect.X = floatWin.CaptionArea.X + floatWin.OptionsArea.Width + 1;
                textRect.Y = floatWin.CaptionArea.Y + 1;
                textRect.Width = floatWin.CaptionArea.Width - (floatWin.OptionsArea.Width + floatWin.CloseButtonArea.Width + 1);
                textRect.Height = floatWin.CaptionArea.Height - 2;

                string displayText;
                // The title is clipped to the available width by the Pane helper for the current
                // reading direction. It is then drawn in white with GenericTypographic formatting.
                // Right-to-left mode sets far alignment so the text lines up at the far end of the
                // rectangle.
                if(ab.RightToLeftInternal)
                    displayText = Pane.ClipTextRightToLeft(floatWin.Band.Text,ab.Font, textRect.Width, theGraphics);
                else
                    displayText =  Pane.ClipTextLeftToRight(floatWin.Band.Text,ab.Font, textRect.Width, theGraphics);
                StringFormat f = new StringFormat(StringFormat.GenericTypographic);
                if(ab.RightToLeftInternal)
                    f.Alignment = StringAlignment.Far;
                theGraphics.DrawString(displayText, ab.Font,Brushes.White,textRect,f);
            }

            /// <summary>
            /// Draws the options glyph at a fixed (4,5) offset inside the given rectangle. It draws
            /// only when the manager allows customization and the floating band shows toolbar
            /// options; otherwise nothing is painted.
            /// </summary>
            internal static void PaintFloatOptionsIcon(Graphics theGraphics, Rectangle rectangle, FloatingWindow floatWin, UiToolbarManager ab)
            {
                if(ab.AllowCustomize && floatWin.Band.ShowToolbarOptions)
                {
                    theGraphics.DrawImageUnscaled(FloatingWindow.OptionsIcon, rectangle.X+4,rectangle.Y+5,FloatingWindow.OptionsIcon.Width,FloatingWindow.OptionsIcon.Height);
                }
            }

            /*
			 * 
			 * Section: Painting routines for Combobox Tools
			 * */ 

            internal static void PaintComboArrow(Graphics theGraphics, Rectangle rectangle, Tool combo, UiToolbarManager ab)
            {
                // The arrow brush switches to DisabledTextColor under the shared disabled rule. In
                // customize or design mode a disabled combo keeps the ControlText arrow, unless
                // its band suppresses layout.
                Brush b = SystemBrushes.ControlText;
                if(!combo.Enabled || !combo.ParentBand.Enabled)
                {
                    if((!ab.CustomizeMode && !ab.DesignTimeMode) || combo.ParentBand.suppressLayout)
                    {
                        if(combo.State != ToolState.Customize) b = new SolidBrush(ab.DisabledTextColor);
                    }
                }
                // The three points form a small downward triangle at fixed offsets from the
                // rectangle's corner: a 5-pixel top edge at y+9 and a tip at (x+7, y+12). The
                // rectangle's size is never read, so the arrow does not scale with it.
                Point[] arrow = new Point[3];
                arrow[0] = Point.Empty;
                arrow[0].X = rectangle.X+5;
                arrow[0].Y = rectangle.Y+9;
                arrow[1] = Point.Empty;
                arrow[1].X = rectangle.X+10;
                arrow[1].Y = rectangle.Y+9;
                arrow[2] = Point.Empty;
                arrow[2].X = rectangle.X+7;
                arrow[2].Y = rectangle.Y+12;

                theGraphics.FillPolygon(b,arrow);
            }

            /// <summary>
            /// Disabled combos get only a BackColor fill and return early. Otherwise BackColor is
            /// filled first and the state color is painted over it, so any transparency in the
            /// state color blends with BackColor. States outside the switch keep the plain
            /// BackColor fill.
            /// </summary>
            internal static void PaintComboBackground(Graphics theGraphics, Rectangle rectangle, Tool combo, UiToolbarManager ab)
            {
                if(!combo.Enabled || !combo.ParentBand.Enabled)
                {
                    if((!ab.CustomizeMode && !ab.DesignTimeMode) || combo.ParentBand.suppressLayout)
                    {
                        if(combo.State != ToolState.Customize)
                        {
                            theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);
                            return;
                        }
                    }
                }
                theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);
                switch(combo.State)
                {
                    case ToolState.Normal:
                    case ToolState.Customize:
                        theGraphics.FillRectangle(new SolidBrush(ab.ToolbarBackColor), rectangle);
                        break;
                    case ToolState.Raised:
                        theGraphics.FillRectangle(new SolidBrush(ab.HoverColor), rectangle);
                        break;
                    case ToolState.Sunken:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                        theGraphics.FillRectangle(new SolidBrush(ab.PressedColor), rectangle);
                        break;
                    default:
                        break;
                }
            }

            /// <summary>
            /// These metrics are static and not readonly, so an assignment anywhere changes the
            /// value for every later paint. Within the routines here, only ToolOffset and
            /// BandOffset are read, both by the separator painters.
            /// </summary>
            internal static int LayoutMetric01 = 2;
            internal static int LayoutMetric02 = 4;
            internal static int LayoutMetric03 = 2;
            internal static int GripRightMargin = 2;
            internal static int LayoutMetric05 = 0;
            internal static int LayoutMetric06 = 9;
            internal static int LayoutMetric07 = 2;
            internal static int LayoutMetric08 = 13;
            internal static int EditArrowHeightPadding = 1;
            internal static int EditArrowTopOffset = 1;
            internal static int EditArrowOffset = 0;
            internal static int LayoutMetric12 = 0;
            internal static int LayoutMetric13 = -2;
            internal static int LayoutMetric14 = 10;
            internal static int BorderInsetX = 12;
            internal static int BorderOffsetY = 6;
            internal static int LayoutMetric17 = 21;
            internal static int LayoutMetric18 = 22;
            internal static int LayoutMetric19 = 2;
            internal static int LayoutMetric20 = 0;
            internal static int LayoutMetric21 = 4;
            internal static int LayoutMetric22 = 2;
            internal static int LayoutMetric23 = 14;
            internal static int LayoutMetric24 = 20;
            internal static int LayoutMetric25 = 19;
            internal static int LayoutMetric26 = 3;
            internal static int LayoutMetric27 = 0;
            internal static int LayoutMetric28 = 1;
            internal static int LayoutMetric29 = 0;
            internal static int LayoutMetric30 = 1;
            internal static int LayoutMetric31 = 0;
            internal static int LayoutMetric32 = 0;
            internal static int LayoutMetric33 = 19;
            internal static int LayoutMetric34 = 11;
            internal static int LayoutMetric35 = 20;
            internal static int LayoutMetric36 = 17;
            internal static int LayoutMetric37 = 22;
            internal static int MoreToolsHeight = 12;
            internal static int LayoutMetric39 = 3;
            internal static int LayoutMetric40 = 7;
            internal static int LayoutMetric41 = 2;
            internal static int LayoutMetric42 = 1;
            internal static int LayoutMetric43 = 2;
            internal static int LayoutMetric44 = 3;
            internal static int LayoutMetric45 = 3;
            internal static int LayoutMetric46 = 6;
            internal static int LayoutMetric47 = 6;
            /// <summary>
            /// ToolOffset is the distance from a tool's edge to its separator line. BandOffset is
            /// how far a popup separator sits above its tool, before centering.
            /// </summary>
            internal static int ToolOffset = 4;
            internal static int BandOffset = 4;
            internal static int LayoutMetric50 = 16;
            internal static int LayoutMetric51 = 17;
            internal static int LayoutMetric52 = 6;
            internal static int LayoutMetric53 = 8;
            internal static int LayoutMetric54 = 8;
            internal static int LayoutMetric55 = 3;
        }

        internal partial class Office2003Painter
        {
            /*
			 * 
			 * Section: Painting routines for Button Tools
			 * */ 

            internal static void PaintButtonBorder(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager ab)
            {

                // Width and height shrink by one because DrawRectangle covers width+1 by height+1
                // pixels, which keeps the outline inside the given rectangle. Disabled buttons get
                // no outline unless the shared customize or design exception applies. Keyboard
                // navigation also keeps the outline.
                rectangle.Width -= 1;
                rectangle.Height -=1;
                if(!button.Enabled || !button.ParentBand.Enabled)
                {
                    if((!ab.CustomizeMode && !ab.DesignTimeMode) || button.ParentBand.suppressLayout)
                    {
                        if(button.State != ToolState.Customize && !ab.BandDockManager.IsKeyboardNavigating)
                            return;
                    }
                }

                // Customize state moves the box in one pixel and shrinks it once more for the
                // 2-pixel black pen. Normal draws a HighlightColor outline only for checked
                // buttons. Raised, Sunken and SunkenAway always outline in HighlightColor, and
                // SubBandDisplayed uses PopupBorderColor.
                switch(button.State)
                {
                    case ToolState.Customize:
                        rectangle.Offset(1,1);
                        rectangle.Height -= 1;
                        rectangle.Width -= 1;
                        theGraphics.DrawRectangle(new Pen(Brushes.Black,2),rectangle);
                        break;

                    case ToolState.Normal:
                        if(button.Checked)
                            theGraphics.DrawRectangle(new Pen(new SolidBrush(ab.HighlightColor),1), rectangle);
                        break;

                    case ToolState.Raised:
                    case ToolState.Sunken:
                    case ToolState.SunkenAway:
                        theGraphics.DrawRectangle(new Pen(new SolidBrush(ab.HighlightColor),1), rectangle);
                        break;

                    case ToolState.SubBandDisplayed:
                        theGraphics.DrawRectangle(new Pen(new SolidBrush(ab.PopupBorderColor),1), rectangle);
                        break;

                    default:
                        break;

                }
            }

            /// <summary>
            /// Fills the button face. fullFilled is true when visual themes are enabled and the
            /// current theme is not DragSource.None; it selects two-color gradients over solid
            /// fills. Disabled buttons get no fill, with the same exceptions as the border,
            /// keyboard navigation included.
            /// </summary>
            internal static void PaintButtonBackground(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager ab)
            {
                bool fullFilled = VisualTheme.IsThemeEnabled && !(VisualTheme.CurrentTheme == DragSource.None);
                bool horizontal = true;

                // Only a DockableBand docked left or right makes the button vertical; popup and
                // floating parents stay horizontal. Horizontal bands use a vertical gradient and
                // vertical bands a horizontal one, so the color changes across the band's
                // thickness.
                if(button.ParentBand is DockableBand)
                {
                    if((((DockableBand)button.ParentBand).DockingArea == DockAreaTypes.Left) ||
                        (((DockableBand)button.ParentBand).DockingArea == DockAreaTypes.Right))
                    {
                        horizontal = false;
                    }
                }

                if(!button.Enabled || !button.ParentBand.Enabled)
                {
                    if((!ab.CustomizeMode && !ab.DesignTimeMode) || button.ParentBand.suppressLayout)
                    {
                        if(button.State != ToolState.Customize && !ab.BandDockManager.IsKeyboardNavigating) 
                            return;
                    }
                }

                switch(button.State)
                {
                    // An open sub-band fills with the band's begin and end gradient from top to
                    // bottom, ignoring both orientation and fullFilled.
                    case ToolState.SubBandDisplayed:
                    {
                        LinearGradientBrush backgroundBrush = new LinearGradientBrush(rectangle, ab.BandBeginGradient, ab.BandEndGradient, LinearGradientMode.Vertical);
                        theGraphics.FillRectangle(backgroundBrush, rectangle);
                        return;
                    }

                    // An unchecked Normal button returns without painting, leaving whatever is
                    // already underneath. A checked button uses CheckedColor, running toward
                    // CheckedColorGradientEnd when themed.
                    case ToolState.Normal:
                        if(!button.Checked)
                            return;
                        
                        if(fullFilled)
                        {
                            LinearGradientBrush backgroundBrush;
                            if(horizontal)
                                backgroundBrush = new LinearGradientBrush(rectangle, ab.CheckedColor, ab.CheckedColorGradientEnd, LinearGradientMode.Vertical);
                            else
                                backgroundBrush = new LinearGradientBrush(rectangle, ab.CheckedColor, ab.CheckedColorGradientEnd, LinearGradientMode.Horizontal);
                            theGraphics.FillRectangle(backgroundBrush, rectangle);
                        }
                        else
                            theGraphics.FillRectangle(new SolidBrush(ab.CheckedColor), rectangle);
                        return;
                    case ToolState.Sunken:
                        if(fullFilled)
                        {
                            LinearGradientBrush backgroundBrush;
                            if(horizontal)
                                backgroundBrush = new LinearGradientBrush(rectangle, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Vertical);
                            else
                                backgroundBrush = new LinearGradientBrush(rectangle, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Horizontal);
                            theGraphics.FillRectangle(backgroundBrush, rectangle);
                        }
                        else
                            theGraphics.FillRectangle(new SolidBrush(ab.PressedColor), rectangle);
                        return;

                    // Raised and SunkenAway look alike. A checked button shows the pressed colors
                    // and an unchecked one the hover colors, each as a gradient when themed and as
                    // a solid fill otherwise. Customize and any other state fall to default and
                    // paint no fill.
                    case ToolState.Raised:
                    case ToolState.SunkenAway:
                        if(fullFilled)
                        {
                            LinearGradientBrush backgroundBrush;
                            if(button.Checked)
                            {
                                if(horizontal)
                                    backgroundBrush = new LinearGradientBrush(rectangle, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Vertical);
                                else
                                    backgroundBrush = new LinearGradientBrush(rectangle, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Horizontal);
                                theGraphics.FillRectangle(backgroundBrush, rectangle);
                            }
                            else
                            {
                                
                                if(horizontal)
                                    backgroundBrush = new LinearGradientBrush(rectangle, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Vertical);
                                else
                                    backgroundBrush = new LinearGradientBrush(rectangle, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Horizontal);
                                theGraphics.FillRectangle(backgroundBrush, rectangle);
                            }
                            
                        }
                        else
                        {
                            if(button.Checked)
                                theGraphics.FillRectangle(new SolidBrush(ab.PressedColor), rectangle);
                            else
                                theGraphics.FillRectangle(new SolidBrush(ab.HoverColor), rectangle);
                        }
                        return;

                    default:
                        break;
                }
            }
            /// <summary>
            /// Draws DisabledImage when the shared disabled rule applies and NormalImage otherwise,
            /// unscaled at the rectangle's location. Unlike the border and background, keyboard
            /// navigation does not affect the choice.
            /// </summary>
            internal static void PaintButtonImage(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager ab)
            {
                if(!button.Enabled || !button.ParentBand.Enabled)
                {
                    if((!ab.CustomizeMode && !ab.DesignTimeMode) || button.ParentBand.suppressLayout)
                    {
                        if(button.State != ToolState.Customize)
                        {
                            theGraphics.DrawImageUnscaled(button.DisabledImage, rectangle);
                            return;
                        }
                    }
                }
                theGraphics.DrawImageUnscaled(button.NormalImage,rectangle);
            }

            /// <summary>
            /// Menubar buttons use the manager's MenuFont and all others its Font. Disabled
            /// captions use DisabledTextColor, and the listed states use TextColor. Any other state
            /// draws no caption. The text layout itself is left to the button's DrawText.
            /// </summary>
            internal static void PaintButtonCaption(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager ab, bool horizontal)
            {
                Font textFont = ab.Font;
                if(button.ParentBand is Menubar)
                    textFont = ab.MenuFont;

                if(!button.Enabled || !button.ParentBand.Enabled)
                {
                    if((!ab.CustomizeMode && !ab.DesignTimeMode) || button.ParentBand.suppressLayout)
                    {
                        if(button.State != ToolState.Customize){
                            button.DrawText(rectangle.Location,theGraphics, new Pen(ab.DisabledTextColor,1), textFont, horizontal, false);
                            return;
                        }
                    }
                }
                switch(button.State)
                {
                    case ToolState.Normal:
                    case ToolState.Raised:
                    case ToolState.Sunken:
                    case ToolState.SunkenAway:
                    case ToolState.SubBandDisplayed:
                    case ToolState.Customize:
                        button.DrawText(rectangle.Location,theGraphics, new Pen(ab.TextColor,1), textFont, horizontal,false);
                        break;
                    default:
                        break;
                }

            }

        }
	}
}
