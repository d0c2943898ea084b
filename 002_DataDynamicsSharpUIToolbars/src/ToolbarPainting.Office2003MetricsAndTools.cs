/*
 * Paints the Office 2003 look of the toolbars. It covers band backgrounds and borders, tool
 * separators, and the caption area of floating windows with its close and options buttons. It also
 * draws the frame, fill, text and arrow of tools and combos. Each method is static and draws into
 * the Graphics it is given, taking colours from the UiToolbarManager and layout from the tool,
 * band or floating window. Most tool methods share one disabled test: the tool or its band is
 * disabled, the manager is not in customize or design mode (or the band has suppressLayout set),
 * and the tool's state is not Customize.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class ToolbarPainting
	{
		internal partial class Office2003Painter
		{
            /// <summary>
            /// These layout metrics are static fields that are neither const nor readonly, so
            /// assigning one changes it for all code that reads it afterward.
            /// </summary>
            internal static int GripWidth = 4;
            internal static int GripHeight = 4;
            internal static int SeparatorThickness = 2;
            internal static int RightMargin = 5;
            internal static int ToolPaddingY = 1;
            internal static int DropdownWidth = 11;
            internal static int BorderInset = 1;
            internal static int ChevronAreaWidth = 14;
            internal static int IconOffsetX = 3;
            internal static int ZeroOffset = 0;
            internal static int FocusWidth = 1;
            internal static int FocusInset = 1;
            internal static int HoverShift = -3;
            internal static int ToolHeight = 24;
            internal static int ComboHeight = 31;
            internal static int ToolBorderWidth = 1;
            internal static int ItemGap = 4;
            internal static int ArrowInset = 1;
            internal static int ArrowStroke = 1;
            internal static int ButtonSize = 22;
            internal static int ButtonHeight = 22;
            internal static int IconSize = 8;
            internal static int OptionsIconSpan = 20;
            internal static int SeparatorInset = 2;
            internal static int DockedBorderWidth = 1;
            internal static int PopupInset = 2;
            internal static int HighlightWidth = 1;
            internal static int ShadowWidth = 1;
            internal static int ShadowInset = 1;
            internal static int ContentInset = 1;
            internal static int CaptionInset = 1;
            internal static int CaptionHeight = 22;
            internal static int CaptionIconSize = 12;
            internal static int FloatingHeaderHeight = 20;
            internal static int FloatingIconSize = 14;
            internal static int FloatingTitleHeight = 21;
            internal static int FloatingCloseSize = 18;
            internal static int ToolbarEdgeGap = 3;
            internal static int GradientSpan = 7;
            internal static int GradientStep = 2;
            internal static int FloatingBorderWidth = 1;
            internal static int FloatingBorderInset = 1;
            internal static int ComboArrowOffset = 4;
            internal static int ComboArrowSize = 3;
            internal static int ComboTextInset = 6;
            internal static int ComboTextPadding = 6;
            internal static int ToolOffset = 4;
            internal static int ToolOffsetY = 4;
            internal static int ComboSpacing = 16;
            internal static int ComboRowHeight = 17;
            internal static int ArrowBaseWidth = 6;
            internal static int PopupMargin = 8;
            internal static int PopupPadding = 8;
            internal static int PopupOffset = 3;
			
			/// <summary>
			/// Renders band background (e.g. band top panel background).
			/// </summary>
			internal static void FillBandBackground(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager ab)
			{
				if (band is Toolbar)
				{
					// Each Exclude call removes one corner pixel from the clip, so the fill below
					// leaves the four corners unpainted and the band looks rounded. The exclusions
					// stay on the Graphics after this method returns.
					theGraphics.SetClip(new Rectangle(rectangle.Left, rectangle.Top, 1, 1), CombineMode.Exclude);
					theGraphics.SetClip(new Rectangle(rectangle.Left, rectangle.Bottom - 1, 1, 1), CombineMode.Exclude);
					theGraphics.SetClip(new Rectangle(rectangle.Right - 1, rectangle.Bottom - 1, 1, 1), CombineMode.Exclude);
					theGraphics.SetClip(new Rectangle(rectangle.Right - 1, rectangle.Top, 1, 1), CombineMode.Exclude);
					
					if (band.DockingArea == DockAreaTypes.Top || band.DockingArea == DockAreaTypes.Bottom)
					{
						// The gradient is sized to the whole BandArea rather than the passed
						// rectangle, so filling part of the band still shows the matching slice of
						// the band's gradient. Top and bottom bands fade vertically, side bands
						// horizontally.
						LinearGradientBrush bandBrush = new LinearGradientBrush(band.BandArea, ab.BandBeginGradient, ab.BandEndGradient, LinearGradientMode.Vertical);
						theGraphics.FillRectangle(bandBrush, rectangle);                          
					}
					else if (band.DockingArea == DockAreaTypes.Right || band.DockingArea == DockAreaTypes.Left)
					{
						LinearGradientBrush bandBrush = new LinearGradientBrush(band.BandArea, ab.BandBeginGradient, ab.BandEndGradient, LinearGradientMode.Horizontal);
						theGraphics.FillRectangle(bandBrush, rectangle); 						
					}
					else if (band.DockingArea == DockAreaTypes.Floating)
					{
						// A floating band's gradient covers one row only: it starts one pixel in
						// from BandArea's corner and uses the rectangle's width and the height of
						// float row 0. The brush's default Tile wrap repeats it down the later
						// rows.
						Rectangle r = band.BandArea;
						r.Y += 1;
						r.X += 1;
						r.Width = rectangle.Width;
						r.Height = band.GetFloatRowHeight(0);
						// A LinearGradientBrush cannot be built from a rectangle of zero width or
						// height, so such an area is left unfilled.
						if (r.Width == 0 || r.Height == 0) return;

						LinearGradientBrush bandBrush = new LinearGradientBrush(r, ab.BandBeginGradient, ab.BandEndGradient, LinearGradientMode.Vertical);
						theGraphics.FillRectangle(bandBrush, rectangle); 						
					}
				}
				else if (band is Statusbar)
				{
					// Status bars get a plain BackColor fill with no corner clipping; other band
					// types are not filled here.
					theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);
				}
			}

			/// <summary>
			/// Renders band border (e.g. border around toolbar panel).
			/// </summary>
			internal static void DrawBandBorder(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager ab)
			{
                // Borders are drawn only under an XP theme, meaning themes are on and the theme is
                // not Office2003Blue; otherwise toolbars get no border here.
                bool isXP = VisualTheme.IsThemeEnabled && !(VisualTheme.CurrentTheme == DragSource.Office2003Blue);
                if (band is Toolbar)
				{
					if (isXP)
					{
						Pen borderPen = new Pen(ab.BandBorder,1);                        
                        if (band.DockingArea == DockAreaTypes.Left || band.DockingArea == DockAreaTypes.Right)
                        {
                            // Side-docked bands get a line down the right edge and horizontal
                            // bands one along the bottom, each stopping 2 pixels short of both
                            // ends; floating bands get none.
                            theGraphics.DrawLine(borderPen, rectangle.Right - 1, rectangle.Top + 2, rectangle.Right - 1, rectangle.Bottom - 2);
                        }
                        else if (band.DockingArea == DockAreaTypes.Top || band.DockingArea == DockAreaTypes.Bottom)
                        {
                            theGraphics.DrawLine(borderPen, rectangle.Left + 2, rectangle.Bottom - 1, rectangle.Right - 2, rectangle.Bottom - 1);
                        }						
                        borderPen.Dispose();
					}
				}
			}


			/// <summary>
			/// Renders the separator line in front of a tool.
			/// </summary>
			internal static void DrawToolSeparator(Graphics theGraphics, Tool tool, UiToolbarManager ab)
			{
                int lineLength;
                // A tool without a parent band has no row to measure, so nothing is drawn.
                Band band = tool.ParentBand;
                if (band == null)
                {
                    return;
                }
                bool isPopupBand = band is PopupBand;
                // Popup bands always count as horizontal. Any other parent is cast to DockableBand
                // and counts as horizontal unless it is docked left or right, so a floating band
                // is horizontal too.
                bool isHorizontal = isPopupBand || (((DockableBand)band).DockingArea != DockAreaTypes.Left && ((DockableBand)band).DockingArea != DockAreaTypes.Right);
                if (band is DockableBand && ((DockableBand)band).DockingArea == DockAreaTypes.Floating)
                {
                    // The separator spans the tool's row. It takes the row height for floating and
                    // horizontally docked bands and the row width for vertically docked ones.
                    lineLength = band.GetFloatRowHeight(tool.FloatWrapRow);
                }
                else if (isHorizontal)
                {
                    lineLength = band.GetDockedRowHeight(tool.DockedWrapRow);
                }
                else
                {
                    lineLength = band.GetDockedRowWidth(tool.DockedWrapRow);
                }
                if (!isPopupBand)
                {
                    // Docked and floating separators are 6 pixels shorter than the row; popup
                    // separators take the full length.
                    lineLength -= 6;
                }
                Point p1 = Point.Empty, p2 = Point.Empty;
                // Horizontal rows get a vertical line ToolOffset pixels before the tool, or after
                // its right edge in right-to-left, centred on the tool's height. Example: a tool
                // at (50, 3) sized 23 x 22 in a 26-pixel row gives lineLength 20. Then p1 = (46, 3
                // - (20 - 22) / 2) = (46, 4) and p2 = (46, 23).
                if (isHorizontal)
                {
                    p1.Y = tool.Location.Y;
                    p1.X = tool.Location.X;
                    if (ab.RightToLeftInternal)
                    {
                        p1.X += tool.Size.Width - 1;
                        p1.X += Office2003Painter.ToolOffset;
                    }
                    else
                    {
                        p1.X -= Office2003Painter.ToolOffset;
                    }
                    p1.Y -= (lineLength - tool.Size.Height) / 2;
                    p2 = p1;
                    p2.Y += lineLength - 1;
                }
                else
                {
                    // Vertical rows get a horizontal line ToolOffset pixels above the tool,
                    // centred on its width.
                    p1.X = tool.Location.X;
                    p1.X -= (lineLength - tool.Size.Width) / 2;
                    p1.Y = tool.Location.Y;
                    p1.Y -= Office2003Painter.ToolOffset;
                    p2 = p1;
                    p2.X += lineLength;
                }
                theGraphics.DrawLine(new Pen(ab.SeparatorColor, 1), p1, p2);
                if (!isPopupBand)
                {
                    // Non-popup separators add a light line one pixel down and right of the
                    // coloured one, for an etched edge.
                    p1.Offset(1, 1);
                    p2.Offset(1, 1);
                    theGraphics.DrawLine(SystemPens.ControlLightLight, p1, p2);
                }
            }


			/// <summary>
			/// The body is empty, so this style paints nothing for a placeholder.
			/// </summary>
			internal static void DrawToolPlaceholder(Graphics theGraphics, Tool tool, UiToolbarManager ab)
			{
			}
			
			
			/// <summary>
			/// Renders top area (menu panel area) of floating band.
			/// </summary>
			internal static void DrawFloatWindowFrame(Graphics theGraphics, Rectangle rectangle, FloatingWindow floatWin, UiToolbarManager ab)
			{   
                // All drawing happens 2 pixels inside the passed rectangle on every side.
                rectangle.Inflate(-2, -2);
                //border
                Pen pd = new Pen(ab.ToolbarBackColor, 1);
                // The side lines run from Y + 1 to Y + 18, and the top line runs from X + 1 to
                // Right - 2, so the two top corner pixels stay untouched.
                theGraphics.DrawLine(pd, rectangle.X, rectangle.Y + 1, rectangle.X, rectangle.Y + 1 + 17);
                theGraphics.DrawLine(pd, rectangle.X + 1, rectangle.Y, rectangle.Right - 2, rectangle.Y);
                theGraphics.DrawLine(pd, rectangle.Right - 1, rectangle.Y + 1, rectangle.Right - 1, rectangle.Y + 1 + 17);
                pd.Dispose();
                
                //off colors
				Pen borderPen = new Pen(ab.FloatingBandBorderColor,1);
				// Only the two bottom corner pixels get the floating border colour. The menuRect
				// fill after them is the background for the buttons and caption drawn next.
				theGraphics.FillRectangle(borderPen.Brush, rectangle.X, rectangle.Bottom - 1, 1, 1);
				theGraphics.FillRectangle(borderPen.Brush, rectangle.Right - 1, rectangle.Bottom - 1, 1, 1);
				borderPen.Dispose();
                theGraphics.FillRectangle(new SolidBrush(ab.FloatingBandBorderColor), floatWin.menuRect);

				if (floatWin.FloatingBand.AllowHide)
				{
					// Hover draws the hover fill, the CloseIcon image and a highlight border.
					// Pressed draws the pressed fill, CloseIconNormal and the same border. Any
					// other state draws just CloseIconNormal, 4 pixels in from the button's
					// corner.
					if (floatWin.buttonState == ToolWindowState.CloseHover)
					{
                        theGraphics.FillRectangle(new SolidBrush(ab.MenuItemHover), floatWin.closeRect);
						theGraphics.DrawImageUnscaled(FloatingWindow.CloseIcon, floatWin.closeRect.X + 4, floatWin.closeRect.Y + 4, FloatingWindow.CloseIcon.Width, FloatingWindow.CloseIcon.Height);
                        ControlPaint.DrawBorder(theGraphics, floatWin.closeRect, ab.HighlightColor, ButtonBorderStyle.Solid);                        
					}
					else if (floatWin.buttonState == ToolWindowState.ClosePressed)
					{
						theGraphics.FillRectangle(new SolidBrush(ab.MenuItemPressed), floatWin.closeRect);
						theGraphics.DrawImageUnscaled(FloatingWindow.CloseIconNormal, floatWin.closeRect.X + 4, floatWin.closeRect.Y + 4, FloatingWindow.CloseIconNormal.Width, FloatingWindow.CloseIconNormal.Height);
						ControlPaint.DrawBorder(theGraphics, floatWin.closeRect, ab.HighlightColor, ButtonBorderStyle.Solid);                        
					}
					else
					{
						theGraphics.DrawImageUnscaled(FloatingWindow.CloseIconNormal, floatWin.closeRect.X + 4, floatWin.closeRect.Y + 4, FloatingWindow.CloseIconNormal.Width, FloatingWindow.CloseIconNormal.Height);
					}
				}

				// This must run after menuRect is filled, because the idle options button draws
				// only its icon over that fill.
				DrawToolbarOptionsButton(theGraphics, floatWin.menuButtonRect, floatWin, ab);
                Rectangle r = Rectangle.Empty;
                r.X = floatWin.menuRect.X;
                r.Y = floatWin.menuRect.Y + 1;
                // The caption box spans from menuRect's left edge to the options button, one pixel
                // inside menuRect's top and bottom. The band text is cut to fit that width, using
                // the right-to-left variant when the manager is right-to-left.
                r.Width = floatWin.menuButtonRect.X - floatWin.menuRect.X;
                r.Height = floatWin.menuRect.Height - 2;
                string caption;
                if (ab.RightToLeftInternal)
                {
                    caption = Pane.FindTextFitRightToLeft(floatWin.FloatingBand.Text, ab.Font, r.Width, theGraphics);
                }
                else
                {
                    caption = Pane.FindTextFit(floatWin.FloatingBand.Text, ab.Font, r.Width, theGraphics);
                }
                StringFormat stringFormat = new StringFormat(StringFormat.GenericTypographic);
                if (ab.RightToLeftInternal)
                {
                    stringFormat.Alignment = StringAlignment.Far;
                }
                // Caption text is always white; right-to-left captions align to the far edge.
                theGraphics.DrawString(caption, ab.Font, Brushes.White, r, stringFormat);
			}


			/// <summary>
			/// Renders toolbar options button.
			/// </summary>
			internal static void DrawToolbarOptionsButton(Graphics theGraphics, Rectangle rectangle, FloatingWindow floatWin, UiToolbarManager ab)
			{
				// Without customizing allowed and toolbar options shown, nothing is drawn and the
				// area keeps the menuRect fill.
				if (ab.AllowCustomize && floatWin.FloatingBand.ShowToolbarOptions)
				{
					if (floatWin.buttonState == ToolWindowState.OptionsHover)
					{
                        theGraphics.FillRectangle(new SolidBrush(ab.MenuItemHover), rectangle);
                        theGraphics.DrawImageUnscaled(FloatingWindow.OptionsIconHot, rectangle.X + 4, rectangle.Y + 5, FloatingWindow.OptionsIconHot.Width, FloatingWindow.OptionsIconHot.Height);
                        ControlPaint.DrawBorder(theGraphics, rectangle, ab.HighlightColor, ButtonBorderStyle.Solid);
                    }
                    else if (floatWin.buttonState == ToolWindowState.OptionsPressed)
                    {
                        // Pressed uses DockBeginGradient and a border in the floating border
                        // colour; hover uses the hover fill and a highlight border. Both draw the
                        // hot icon 4 pixels right and 5 down.
                        theGraphics.FillRectangle(new SolidBrush(ab.DockBeginGradient), rectangle);
                        theGraphics.DrawImageUnscaled(FloatingWindow.OptionsIconHot, rectangle.X + 4, rectangle.Y + 5, FloatingWindow.OptionsIconHot.Width, FloatingWindow.OptionsIconHot.Height);
						ControlPaint.DrawBorder(theGraphics, rectangle, ab.FloatingBandBorderColor, ButtonBorderStyle.Solid);                        
                    }
					else
					{
                        theGraphics.DrawImageUnscaled(FloatingWindow.OptionsIcon, rectangle.X + 4, rectangle.Y + 5, FloatingWindow.OptionsIcon.Width, FloatingWindow.OptionsIcon.Height);
					}
				}
			}

			/// <summary>
			/// Renders normal tool border.
			/// </summary>
			internal static void DrawToolFrame(Graphics theGraphics, Rectangle rectangle, Tool control, UiToolbarManager ab)
			{
				int size = 1;
				// Shrinking by one keeps a 1-pixel outline inside the tool, since GDI+ rectangle
				// outlines cover width + 1 pixels. For example, (0, 0, 23, 22) is outlined from
				// (0, 0) to (22, 21).
				rectangle.Width -= size;
				rectangle.Height -= size;
				// A tool drawn as disabled gets no frame; tools in Customize state are framed even
				// when disabled.
				if (!(control.Enabled && control.ParentBand.Enabled))
				{
                    if ((!ab.CustomizeMode && !ab.DesignTimeMode) || control.ParentBand.suppressLayout)
                    {
                        if (control.State != ToolState.Customize)
                        {
                            return;
                        }
                    }
                }
				
				switch(control.State)
				{
					case ToolState.Customize:
					{
						// Customize puts the full size back, and the 2-pixel black pen is centred
						// on those outer edges.
						rectangle.Width += size;
						rectangle.Height += size;
						theGraphics.DrawRectangle(new Pen(Color.Black,2), rectangle);
						break;
					}
					case ToolState.Normal:
					{
						// Normal tools get only a window-coloured ring one pixel inside the edge.
						rectangle.Inflate(-1,-1);
						theGraphics.DrawRectangle(new Pen(SystemBrushes.Window, 1), rectangle);
						break;
					}
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
					{						
						// Active states draw a highlight outline on the outer edge before the same
						// inner ring; states not listed draw nothing.
						theGraphics.DrawRectangle(new Pen(new SolidBrush(ab.HighlightColor),1), rectangle);	
						rectangle.Inflate(-1,-1);
						theGraphics.DrawRectangle(new Pen(SystemBrushes.Window, 1), rectangle);
						break;
					}
				}
			}
		
			/// <summary>
			/// Renders normal tool back.
			/// </summary>
			internal static void FillToolBackground(Graphics theGraphics, Rectangle rectangle, Tool control, UiToolbarManager ab)
			{
				// Disabled tools are filled with the Control colour and all others with Window,
				// whatever their state.
				if (!(control.Enabled && control.ParentBand.Enabled))
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode) || control.ParentBand.suppressLayout)
					{
						if (control.State != ToolState.Customize)
						{
							theGraphics.FillRectangle(SystemBrushes.Control, rectangle);
							return ;
						}
					} 
				}
				theGraphics.FillRectangle(SystemBrushes.Window, rectangle);				
			}

			/// <summary>
			/// Renders normal text button text.
			/// </summary>
			internal static void DrawEditToolText(Graphics theGraphics, Rectangle rectangle, Tool control, UiToolbarManager ab)
			{
				// The control must be an EditTool or the cast throws; the text comes from its text
				// box, so nothing is drawn while that box is empty.
				string text = ((EditTool)control).TextBoxControl.Text;
				if (text.Length > 0)
				{
					StringFormat format = new StringFormat(StringFormat.GenericTypographic);
					// NoClip lets the text run past the rectangle instead of being cut off at it.
					format.FormatFlags = StringFormatFlags.NoClip;
					if (ab.RightToLeftInternal) format.Alignment = StringAlignment.Far;
					if (!(control.Enabled && control.ParentBand.Enabled))
					{
						if ((!ab.CustomizeMode && !ab.DesignTimeMode) || control.ParentBand.suppressLayout)
						{
							if (control.State != ToolState.Customize)
							{
								theGraphics.DrawString(text,((EditTool)control).TextBoxControl.Font,new SolidBrush(((EditTool)control).TextBoxControl.ForeColor), rectangle, format);
								return ;
							}
						}
					}
					theGraphics.DrawString(text,((EditTool)control).TextBoxControl.Font,new SolidBrush(((EditTool)control).TextBoxControl.ForeColor), rectangle, format);
				}
			}

			/// <summary>
			/// Renders normal combo button.
			/// </summary>
			internal static void DrawComboArrow(Graphics theGraphics, Rectangle rectangle, Tool combo, UiToolbarManager ab)
			{				
				Brush brush = SystemBrushes.ControlText;
				if (!(combo.Enabled && combo.ParentBand.Enabled))
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode) || combo.ParentBand.suppressLayout)
					{
						if (combo.State != ToolState.Customize)
						{
							brush = new SolidBrush(ab.DisabledTextColor);
						}
					}
				}
				// A downward triangle whose top edge runs from X + 5 to X + 10 at Y + 9, with its
				// tip at (X + 7, Y + 12), at fixed offsets from the corner whatever the
				// rectangle's size.
				Point[] ptCollection = new Point[3];
				ptCollection[0] = Point.Empty;
				ptCollection[0].X = rectangle.X + 5;
				ptCollection[0].Y = rectangle.Y + 9;
				ptCollection[1] = Point.Empty;
				ptCollection[1].X = rectangle.X + 10;
				ptCollection[1].Y = rectangle.Y + 9;
				ptCollection[2] = Point.Empty;
				ptCollection[2].X = rectangle.X + 7;
				ptCollection[2].Y = rectangle.Y + 12;
				theGraphics.FillPolygon(brush, ptCollection);
			}
			
			/// <summary>
			/// Renders normal combo border and button back.
			/// </summary>
			internal static void FillComboBackground(Graphics theGraphics, Rectangle rectangle, Tool combo, UiToolbarManager ab)
			{
				int size = 1;
				// Moving the origin one pixel in while shrinking by one keeps the right and bottom
				// edges: (0, 0, 20, 22) becomes (1, 1, 19, 21), still ending at 20 and 22.
				rectangle.Width -= size;
				rectangle.X += size;				
				rectangle.Height -= size;				
				rectangle.Y += size;
				if (!(combo.Enabled && combo.ParentBand.Enabled))
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode) || combo.ParentBand.suppressLayout)
					{
						if (combo.State != ToolState.Customize)
						{
							theGraphics.FillRectangle(new SolidBrush(ab.DisabledComboBack), rectangle);
							return ;
						}
					}
				}
				// Raised combos get the hover colour and the pressed states get the pressed
				// colour, as vertical gradients under an XP theme and flat fills otherwise. Normal
				// and Customize combos are left unfilled.
				bool isXP = VisualTheme.IsThemeEnabled && !(VisualTheme.CurrentTheme == DragSource.Office2003Blue);
				switch(combo.State)
				{
					case ToolState.Raised:
                        if (isXP)
                        {
                            LinearGradientBrush gradientBrush = new LinearGradientBrush(rectangle, ab.HoverColor, ab.HoverColorEndGradient, LinearGradientMode.Vertical);
                            theGraphics.FillRectangle(gradientBrush, rectangle);
                        }
                        else
                        {
                            theGraphics.FillRectangle(new SolidBrush(ab.HoverColor), rectangle);
                        }
						break;	
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
                        if (isXP)
                        {
                            LinearGradientBrush gradientBrush = new LinearGradientBrush(rectangle, ab.PressedColor, ab.PressedColorGradientEnd, LinearGradientMode.Vertical);
                            theGraphics.FillRectangle(gradientBrush, rectangle);
                        }
                        else
                        {
                            theGraphics.FillRectangle(new SolidBrush(ab.PressedColor), rectangle);
                        }
						break;					
				}
			}


			/// <summary>
			/// Renders normal border around combo button.
			/// </summary>
			internal static void DrawComboBorder(Graphics theGraphics, Rectangle rectangle, Tool combo, UiToolbarManager ab)
			{			
				if (!(combo.Enabled && combo.ParentBand.Enabled))
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode) || combo.ParentBand.suppressLayout)
					{
						if (combo.State != ToolState.Customize)
						{
							return ;
						}
					}
				}
				switch (combo.State)
				{
					case ToolState.Normal:
                    {
                        // Normal combos get a window-coloured left line and a window-coloured
                        // outline one pixel inside, drawn on a rectangle shrunk by one so the
                        // outline stays in bounds.
                        rectangle.Height -= 1;
                        rectangle.Width -= 1;
                        Pen p1 = new Pen(SystemColors.Window, 1);

                        theGraphics.DrawLine(p1, rectangle.X, rectangle.Y + 1, rectangle.X, rectangle.Bottom);
                        theGraphics.DrawRectangle(p1, rectangle.X + 1, rectangle.Y + 1, rectangle.Width - 1, rectangle.Height - 1);
                        break;
                    }
					case ToolState.Customize:
					{
						// The 2-pixel black frame is drawn first. Two window-coloured columns then
						// cover its left edge (right edge in right-to-left), leaving 2 pixels at
						// each end.
						Pen p1 = new Pen(Color.Black, 2);
						theGraphics.DrawRectangle(p1, rectangle.X + 1, rectangle.Y + 1, rectangle.Width - 1, rectangle.Height - 1);
                        p1 = new Pen(SystemColors.Window, 1);
                        if (ab.RightToLeftInternal)
                        {
                            theGraphics.DrawLine(p1, rectangle.Right - 1, rectangle.Y + 2, rectangle.Right - 1, rectangle.Bottom - 2);
                            theGraphics.DrawLine(p1, rectangle.Right - 2, rectangle.Y + 2, rectangle.Right - 2, rectangle.Bottom - 2);
                        }
                        else
                        {
                            theGraphics.DrawLine(p1, rectangle.X, rectangle.Y + 2, rectangle.X, rectangle.Bottom - 2);
                            theGraphics.DrawLine(p1, rectangle.X + 1, rectangle.Y + 2, rectangle.X + 1, rectangle.Bottom - 2);
                        }
						break;
					}
					default:
                    {
                        // Other states grow the rectangle by one pixel in height, and in width
                        // only left-to-right, before ControlPaint draws a 1-pixel highlight
                        // border.
                        if (!ab.RightToLeftInternal)
                        {
                            rectangle.Width += 1;
                        }
                        rectangle.Height += 1;
                        ControlPaint.DrawBorder(theGraphics, rectangle, ab.HighlightColor, ButtonBorderStyle.Solid);
						break;
					}
				}
			}
		}
	}
}
