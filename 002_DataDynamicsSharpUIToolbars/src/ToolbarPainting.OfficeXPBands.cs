/*
 * Static paint routines for toolbar bands: popup menus and popup toolbars, docked and floating
 * bands, separators, floating window frames, and edit and combo tools. Each method takes a
 * Graphics, usually a target rectangle, the band, tool or window to paint, and the
 * UiToolbarManager. The manager's colours (HoverColor, HighlightColor, PressedColor, BackColor and
 * others) and flags (RightToLeftInternal, LargeIcons, AllowCustomize) decide what is drawn, and
 * images come from Dock and FloatingWindow statics. A state value (PaneContentKind, ToolState or
 * ToolWindowState) selects the variant to paint. The methods keep no state of their own and
 * compute no layout: they read rectangles already stored on the band, tool or window, such as
 * MoreToolsArea, GrabHandleArea and CaptionArea.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class ToolbarPainting
	{
		/// <summary>
		/// Paint Routines
		/// </summary>
		internal partial class BandPainter
		{
			#region Popup Paint Methods

			/// <summary>
			/// This method paints the more tools button and the scroll arrows of a popup menu
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="popup"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawPopupScrollArea(Graphics theGraphics, Rectangle rectangle, PopupMenu popup, UiToolbarManager toolbarManager)
			{
				//for more tools draw differently for listmode or shortcutmode
				if (popup.FullMenu == false)
				{
					// The more-tools area gets a hover fill and highlight border only in
					// MoreToolsHover or Dragging state; in every other state only its image is
					// drawn.
					if ((popup.State == PaneContentKind.MoreToolsHover) || (popup.State == PaneContentKind.Dragging))
					{
						//fill with hover color
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), popup.MoreToolsArea);

						//and draw a border
						ControlPaint.DrawBorder(theGraphics, popup.MoreToolsArea, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
					}
					// Centres the image horizontally and places it 2 px below the top: with area X
					// 10, width 40 and an 8 px image, X = 10 + 20 - 4 = 26.
					theGraphics.DrawImageUnscaled(Dock.LeftMoreToolsImage, popup.MoreToolsArea.X + popup.MoreToolsArea.Width / 2 - Dock.LeftMoreToolsImage.Width / 2, popup.MoreToolsArea.Y + 2, Dock.LeftMoreToolsImage.Width, Dock.LeftMoreToolsImage.Height);
				}

				// Arrows are drawn only in scroll mode, and each arrow only when its area is not
				// empty, so a popup scrolled to one end shows a single arrow.
				if (popup.ScrollMode)
				{
					// One TextColor brush fills both arrows.
					Brush fillBrush = new SolidBrush(toolbarManager.TextColor);

					//draw scroll down arrow
					Point[] arrow = new Point[3];
					// The same rectangle and point array are reused for both arrows; every point
					// is overwritten before each FillPolygon.
					Rectangle scrollRect = Rectangle.Empty;
					if (!popup.ScrollDownArea.IsEmpty)
					{
						scrollRect = popup.ScrollDownArea;
						// Down arrow: a base at Top+10 from centre-3 to centre+4, with the tip at
						// the centre on Top+14. With Left 0 and Width 20 the points are (7,10),
						// (14,10) and (10,14).
						arrow[0].X = scrollRect.Left + (scrollRect.Width / 2) - 3;
						arrow[0].Y = scrollRect.Top + 10;
						arrow[1].X = scrollRect.Left + (scrollRect.Width / 2) + 4;
						arrow[1].Y = scrollRect.Top + 10;
						arrow[2].X = scrollRect.Left + (scrollRect.Width / 2);
						arrow[2].Y = scrollRect.Top + 14;
						theGraphics.FillPolygon(fillBrush, arrow);
					}

					//draw scroll up arrow
					if (!popup.ScrollUpArea.IsEmpty)
					{
						scrollRect = popup.ScrollUpArea;
						// Up arrow: a base at Top+14 from centre-4 to centre+4, with the tip at
						// the centre on Top+9, so it points upward.
						arrow[0].X = scrollRect.Left + (scrollRect.Width / 2) - 4;
						arrow[0].Y = scrollRect.Top + 14;
						arrow[1].X = scrollRect.Left + (scrollRect.Width / 2) + 4;
						arrow[1].Y = scrollRect.Top + 14;
						arrow[2].X = scrollRect.Left + (scrollRect.Width / 2);
						arrow[2].Y = scrollRect.Top + 9;
						theGraphics.FillPolygon(fillBrush, arrow);
					}
				}
			}

			/// <summary>
			/// This method draws the border of a popup toolbar and erases the edge it shares with its owner
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="band"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawPopupOverlapEdge(Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager toolbarManager)
			{
				// Only PopupToolbar bands get the border and the edge erasure; other PopupBand
				// kinds are left untouched.
				if (band is PopupToolbar)
				{
					ControlPaint.DrawBorder(theGraphics, rectangle, toolbarManager.PopupBorderColor, ButtonBorderStyle.Solid);

					Rectangle screenRect = Rectangle.Empty;
					Rectangle controlRect = Rectangle.Empty;
					// controlRect becomes the owner tool's screen rectangle, or the visible
					// ToolForm bounds when there is no owner tool. If neither applies it stays
					// empty and nothing is erased.
					if (band.OwnerTool != null)
					{
						// The owner's screen position is the tool's location mapped from its band
						// to the screen.
						if (band.OwnerTool.ParentBand is DockableBand)
							controlRect.Location = toolbarManager.BandDockManager.GetDockedBandLocation(band.OwnerTool.Location, (DockableBand)band.OwnerTool.ParentBand);
						else
							controlRect.Location = toolbarManager.BandDockManager.GetPopupBandLocation(band.OwnerTool.Location, (PopupBand)band.OwnerTool.ParentBand);
						// The owner tool's size, placed at its screen location.
						controlRect.Size = band.OwnerTool.Size;
					}
					else if (toolbarManager.ToolForm != null && toolbarManager.ToolForm.Visible)
						controlRect = toolbarManager.ToolForm.Bounds;

					// The popup window is needed to clip the owner rectangle and to map screen
					// points into the window's client coordinates.
					PopupForm popupWindow = toolbarManager.BandDockManager.FindPopupForm(band);

					// screenRect keeps the unclipped owner rectangle, because controlRect is
					// clipped next and the edge tests below need the owner's original edges.
					screenRect = controlRect;
					if (popupWindow != null && !screenRect.IsEmpty)
					{
						Rectangle fixedPopupBounds = popupWindow.Bounds;

						// After Intersect only the overlap with the popup window is left. An
						// overlap exactly one pixel high or one pixel wide is erased below; any
						// other overlap draws nothing.
						controlRect.Intersect(fixedPopupBounds); 
						// Drawing happens on the popup's surface, so the overlap's screen location
						// is converted to client coordinates.
						Point topLeft = popupWindow.PointToClient(controlRect.Location);

						// Horizontal seam: a BackColor line is painted over the popup border where
						// it meets the owner, joining the two visually.
						if (controlRect.Height == 1)
						{
							// offset shortens the line so the owner's end columns stay. If both
							// owner edges lie inside the popup, width 30 gives offset 3, start x+1
							// and end x+1+27 = x+28, so columns x and x+29 are kept.
							int offset = 1;
							if (screenRect.Left >= fixedPopupBounds.Left)
							{
								offset ++;
								topLeft.X +=1;
							}

							if (screenRect.Right <= fixedPopupBounds.Right)
								offset ++;
							
							Point horEnd = Point.Empty;
							horEnd.X = topLeft.X + controlRect.Width - offset;
							horEnd.Y = topLeft.Y;

							// A 1 px pen in the manager's BackColor paints over the border
							// segment.
							theGraphics.DrawLine(new Pen(toolbarManager.BackColor, 1), topLeft, horEnd);
						}
						else if (controlRect.Width == 1)
						{
							// Vertical seam: the same shortening rule applied to Top and Bottom
							// instead of Left and Right.
							int offset = 1;
							if (screenRect.Top >= fixedPopupBounds.Top)
							{
								offset ++;
								topLeft.Y +=1;
							}

							if (screenRect.Bottom <= fixedPopupBounds.Bottom)
								offset ++;
							
							Point vertEnd = Point.Empty;
							vertEnd.X = topLeft.X;
							vertEnd.Y = topLeft.Y + controlRect.Height - offset;

							theGraphics.DrawLine(new Pen(toolbarManager.BackColor, 1), topLeft, vertEnd);
						}
					}
				}
			}


			#endregion //Popup Paint Methods

			#region DockableBand Paint Methods


			/// <summary>
			/// This method paints the background of a docked band, fills with background color
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="band"></param>
			/// <param name="toolbarManager"></param>
			internal static void FillToolbarBackground(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager toolbarManager)
			{
				// Toolbars fill with ToolbarBackColor; any other dockable band fills with the
				// general BackColor.
				if (band is Toolbar)
					theGraphics.FillRectangle(new SolidBrush(toolbarManager.ToolbarBackColor), rectangle);
				else
					theGraphics.FillRectangle(new SolidBrush(toolbarManager.BackColor), rectangle);
			}

			/// <summary>
			/// this method draws the corners of a docked band 
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="band"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawToolbarCorners(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager toolbarManager)
			{
				// Only Toolbar bands get their four corner pixels repainted in BackColor, which
				// trims the corners of the filled toolbar rectangle.
				if (band is Toolbar)
				{
					Brush brush = new SolidBrush(toolbarManager.BackColor);

					// Each fill is 1x1; X+Width-1 and Y+Height-1 address the last pixel column and
					// row of the rectangle.
					theGraphics.FillRectangle(brush,rectangle.X, rectangle.Y, 1, 1);
					theGraphics.FillRectangle(brush, rectangle.X + rectangle.Width - 1, rectangle.Y,1, 1);
					theGraphics.FillRectangle(brush, rectangle.X, rectangle.Y + rectangle.Height - 1, 1, 1);
					theGraphics.FillRectangle(brush, rectangle.X + rectangle.Width - 1, rectangle.Y + rectangle.Height - 1, 1, 1);
					brush.Dispose();
				}
				
			}

			/// <summary>
			/// This method draws a seperator line between Tools
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="tool"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawToolBorderSeparator(Graphics theGraphics, Tool tool, UiToolbarManager toolbarManager)
			{
				Point topLeft = Point.Empty;
				Point botRight = Point.Empty;

				// The line lies HorizontalSeparatorOffset above BorderArea. Left to right it runs
				// from TextArea.X to BorderArea.Right, skipping the border area before the text;
				// right to left this is mirrored.
				if (toolbarManager.RightToLeftInternal)
				{
					topLeft.Y = tool.BorderArea.Y - HorizontalSeparatorOffset;
					topLeft.X = tool.BorderArea.X;

					botRight.Y = topLeft.Y;
					botRight.X = tool.TextArea.Right; 
				}
				else
				{
					topLeft.Y = tool.BorderArea.Y - HorizontalSeparatorOffset;
					topLeft.X = tool.TextArea.X;

					botRight.Y = topLeft.Y;
					botRight.X = tool.BorderArea.Right;
				}

				theGraphics.DrawLine(new Pen(toolbarManager.SeparatorColor, 1), topLeft, botRight);
			}

			/// <summary>
			/// This method paints the grabhandle of a popup band according to its state
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="band"></param>
			/// <param name="toolbarManager"></param>
			/// <param name="horizontal"></param>
			internal static void DrawPopupGrabHandle(Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager toolbarManager, bool horizontal)
			{
				//decrement Width & Height so only 1 pixel gap betw rects
				rectangle.Width -= 1;
				// With the 1 px cut from width and height, a frame drawn from this rectangle ends
				// one pixel before the next band.
				rectangle.Height -= 1;
				//paint grabhandle according to state
				
				switch (band.State)
				{
					// Inflated (selected for design): a 2 px black frame inset by 1 px. The grab
					// handle follows only when the band is detachable.
					case PaneContentKind.Inflated:		//selected for design
						rectangle.Inflate(-1, -1);
						theGraphics.DrawRectangle(new Pen(Brushes.Black, 2), rectangle);
						
						//if the band is detachable, paint the grabhandle
						if (band.Detachable == false)
							break;
						

						// The grab handle is cleared to BackColor, then three 1 px lines are drawn
						// at Y+1, Y+3 and Y+5.
						Rectangle backRect = band.GrabHandleArea;
						
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.BackColor), backRect);
						
						int PenWidth, LeftPos;
						if (backRect.Width > 36)
						{
							PenWidth = 32;
							LeftPos = (backRect.Width / 2) - 16 + backRect.X;
						}
						else
						{
							PenWidth = backRect.Width - 4;
							LeftPos = backRect.X + 2;
						}

						//draw Grabhandle Lines
						Pen grabPen = new Pen(toolbarManager.GrabHandleColor, 1);
						for (int index = 0; index <= 2; index++)
						{
							int yPos = backRect.Y + (2 * index) + 1;
							theGraphics.DrawLine(grabPen, LeftPos, yPos, LeftPos + PenWidth , yPos);
						}
						grabPen.Dispose();
						break;

					// Normal state paints the same grab handle as Inflated, but without the design
					// frame.
					case PaneContentKind.Normal:		//normal state
						if (band.Detachable == false)
							break;
						
						
						Rectangle Rect = band.GrabHandleArea;
						
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.BackColor), Rect);
						
						int PenW, LeftP;
						if (Rect.Width > 36)
						{
							PenW = 32;
							LeftP = (Rect.Width / 2) - 16 + Rect.X;
						}
						else
						{
							PenW = Rect.Width - 4;
							LeftP = Rect.X + 2;
						}

						//draw Grabhandle Lines
						Pen GrabPen = new Pen(toolbarManager.GrabHandleColor, 1);
						for (int index = 0; index <= 2; index++)
						{
							int yP = Rect.Y + (2 * index) + 1;
							theGraphics.DrawLine(GrabPen, LeftP, yP, LeftP + PenW , yP);
						}
						GrabPen.Dispose();
						break;

					// Hover state: HoverColor fill, HighlightColor border, and only two lines in
					// TextColor at Y+2 and Y+4, using the same width rule as above.
					case PaneContentKind.GrabHandleHover:		//mouse is in hover state
						if (band.Detachable == false)
							break;

						//fill with hover color
						Rectangle tempRect = band.GrabHandleArea;
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), tempRect);

						//and draw a border
						ControlPaint.DrawBorder(theGraphics, tempRect, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);

						int width, Left;
						if (tempRect.Width > 36)
						{
							width = 32;
							Left = (tempRect.Width / 2) - 16 + tempRect.X;
						}
						else
						{
							width = tempRect.Width - 4;
							Left = tempRect.X + 2;
						}

						//draw grabhandle lines
						Pen hoverPen = new Pen(toolbarManager.TextColor, 1);
						for (int index = 0; index <= 1; index++)
						{
							int yPos = tempRect.Y + (2 * index) + 2;
							theGraphics.DrawLine(hoverPen, Left, yPos, Left + width , yPos);
						}
						hoverPen.Dispose();
						break;

					// While the band is being dragged nothing is painted.
					case PaneContentKind.Dragging:		//mouse is dragging band
						break;
				}
			}

			/// <summary>
			/// This method paints the state of a docked band, its more tools button
			/// and the MDI window buttons of a menubar
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="band"></param>
			/// <param name="toolbarManager"></param>
			/// <param name="horizontal"></param>
			internal static void DrawDockableBandDecorations(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager toolbarManager, bool horizontal)
			{			
				// Customization must be allowed, the band must show toolbar options, and the band
				// must not be floating. This gates the MoreHover fill and the drop-down graphics
				// below.
				bool fullMoreToolOptions = toolbarManager.AllowCustomize && 
					band.ShowToolbarOptions &&
					band.DockingArea != DockAreaTypes.Floating;

				//minus 1 pixel from each dimension, make space between bands
				rectangle.Width -= 1;
				// With 1 px removed from each dimension, the frame leaves a gap between adjacent
				// bands.
				rectangle.Height -= 1;

				//paint state
				switch (band.State)
				{
					// Inflated (selected for design): a 2 px black frame inset by 1 px.
					case PaneContentKind.Inflated: //inflated
					{
						rectangle.Inflate(-1, -1);
						theGraphics.DrawRectangle(new Pen(Brushes.Black, 2), rectangle);
					}
						break;

					// The band-level switch draws nothing for MDIClosePressed; that state is
					// painted on the close button in the menubar section below.
					case PaneContentKind.MDIClosePressed:
						break;

					// Hover and Pressed both outline MoreToolsArea in ControlDark, whether or not
					// fullMoreToolOptions is set.
					case PaneContentKind.Hover:		//member is in hover state, draw borders
					case PaneContentKind.Pressed:		//paint same as hover state
					{
						ControlPaint.DrawBorder(theGraphics, band.MoreToolsArea, SystemColors.ControlDark, ButtonBorderStyle.Solid);
					}
						break;

					case PaneContentKind.MoreHover: //Hover paint for Dropdown Arrow Button
					{
						if (fullMoreToolOptions)
						{
							Rectangle borderRect = band.MoreToolsArea;
							theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), borderRect);
							// DrawRectangle covers Width+1 by Height+1 pixels, so the rectangle is
							// shrunk by 1 to keep the outline on the filled area.
							borderRect.Width -= 1;
							borderRect.Height -= 1;
							theGraphics.DrawRectangle(new Pen(new SolidBrush(toolbarManager.HighlightColor), 1), borderRect);
						}
					}
						// Outside these listed states the band-level switch paints nothing.
						break;

					case PaneContentKind.Normal: //normal state, since transparent by default, no need to draw background
						break;
				}
				//draw Dropdown button graphic
				if (fullMoreToolOptions)
				{
					// Horizontal bands use the top and down-arrow images; vertical bands use the
					// left-pointing images.
					if (horizontal)
					{
						Rectangle imageRect = Rectangle.Empty;
						Rectangle moreToolsRect = band.MoreToolsArea;
						
						//draw short wrap arrow only for docked Toolbars
						if (band.Compressed && (band.ToolsOverflow != ToolOverflowTypes.WrapTools))
						{
							Bitmap bm;

							if (toolbarManager.LargeIcons)
								bm = Dock.TopMoreToolsLargeImage;
							else
								bm = Dock.TopMoreToolsImage;

							// (Width - bm.Width) is an int divided by a double, and
							// Convert.ToInt32 rounds the result. Width 12 with a 6 px image gives
							// 6 / 1.5 = 4, so X+4; Y uses a quarter of the spare height.
							imageRect.X = moreToolsRect.X + Convert.ToInt32((moreToolsRect.Width - bm.Width) / 1.5);
							imageRect.Y = moreToolsRect.Y + Convert.ToInt32((moreToolsRect.Height -bm.Height) / 4);
							imageRect.Size = bm.Size;

							theGraphics.DrawImageUnscaled(bm, imageRect);
						}

						//draw more tools drop down rect
						Bitmap bitmap;
						if (toolbarManager.LargeIcons)
							bitmap = Dock.DownArrowLargeImage;
						else
							bitmap = Dock.DownArrowImage;

						// The X offset is integer division by 2, which centres the image. Dividing
						// Y by 1.3 pushes the arrow low: spare height 16 gives 12.3, which rounds
						// to 12.
						imageRect.X = moreToolsRect.X + Convert.ToInt32( (moreToolsRect.Width - bitmap.Width) / 2);
						imageRect.Y = moreToolsRect.Y + Convert.ToInt32( (moreToolsRect.Height -bitmap.Height) / 1.3);
						imageRect.Size = bitmap.Size;

						theGraphics.DrawImageUnscaled(bitmap, imageRect);
					}
					else
					{
						Rectangle imageRect = Rectangle.Empty;
						Rectangle moreToolsRect = band.MoreToolsArea;

						//draw short wrap arrow
						if (band.Compressed && (band.ToolsOverflow != ToolOverflowTypes.WrapTools))
						{
							Bitmap bm;

							if (toolbarManager.LargeIcons)
								bm = Dock.LeftMoreToolsLargeImage;
							else
								bm = Dock.LeftMoreToolsImage;

							// Vertical bands right-align the wrap image 4 px from the right edge
							// and place it at two thirds of the spare height.
							imageRect.X = moreToolsRect.Right - (bm.Width + 4);
							imageRect.Y = moreToolsRect.Y + Convert.ToInt32((moreToolsRect.Height - bm.Height) / 1.5);
							imageRect.Size = bm.Size;

							theGraphics.DrawImageUnscaled(bm, imageRect);
						}

						//draw more tools drop down rect
						Bitmap bitmap;
						if (toolbarManager.LargeIcons)
							bitmap = Dock.LeftArrowLargeImage;
						else
							bitmap = Dock.LeftArrowImage;

						// The left arrow sits 4 px from the left and is centred vertically by
						// integer division.
						imageRect.X = moreToolsRect.X + 4;
						imageRect.Y = moreToolsRect.Y + Convert.ToInt32((moreToolsRect.Height - bitmap.Height) / 2);
						imageRect.Size = bitmap.Size;

						theGraphics.DrawImageUnscaled(bitmap, imageRect);
					}
				}

				// Menubars showing window buttons draw MDI buttons from MenuVisibility bits: 0x8
				// is the child icon, 0x4 minimize, 0x2 restore and 0x1 close. Each bit is tested
				// on its own.
				if (band is Menubar)
				{
					Menubar menu = band as Menubar;
					if (menu.ShowWindowButtons == true)
					{
						Int64 MdiButtons = toolbarManager.BandDockManager.MenuVisibility;

						if ((MdiButtons & 0x8) > 0)
						{
							// The manager's Parent is cast to Form and its active MDI child
							// supplies the icon; with no active child nothing is drawn.
							Form MDIParent = toolbarManager.Parent as Form;
							Form mdiChild = MDIParent.ActiveMdiChild;

							if (mdiChild != null)
							{
								if (mdiChild.Icon != null)
								{
									// Requesting a 16x16 Icon selects that size from the child's
									// icon; DrawImage then scales it into MdiIconArea.
									Icon theIcon = new Icon(mdiChild.Icon, 16, 16);
									Bitmap bitm = theIcon.ToBitmap();
									if (bitm != null)
									{
										theGraphics.DrawImage(bitm, menu.MdiIconArea);
									}
								}
							}
						}
						
						// Hover fills the button with HoverColor and Pressed fills it with
						// PressedColor, both with a HighlightColor border. The glyph is drawn in
						// every state. The restore and close buttons below follow the same rule.
						if ((MdiButtons & 0x4) > 0)
						{
							//Fill Area
							if(menu.State == PaneContentKind.MDIMinimizeHover)
							{
								theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), band.MdiMinArea);
								ControlPaint.DrawBorder(theGraphics, band.MdiMinArea, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
							}
							else if (menu.State == PaneContentKind.MDIMinimizePressed)
							{
								theGraphics.FillRectangle(new SolidBrush(toolbarManager.PressedColor), band.MdiMinArea);
								ControlPaint.DrawBorder(theGraphics, band.MdiMinArea, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
							}

							theGraphics.DrawImageUnscaled(Dock.MinimizeImage, menu.MdiMinArea);					
						}

						if ((MdiButtons & 0x2) > 0)
						{
							//Fill Area
							if(menu.State == PaneContentKind.MDIRestoreHover)
							{
								theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), band.MdiRestoreArea);
								ControlPaint.DrawBorder(theGraphics, band.MdiRestoreArea, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
							}
							else if (menu.State == PaneContentKind.MDIRestorePressed)
							{
								theGraphics.FillRectangle(new SolidBrush(toolbarManager.PressedColor), band.MdiRestoreArea);
								ControlPaint.DrawBorder(theGraphics, band.MdiRestoreArea, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
							}

							theGraphics.DrawImageUnscaled(Dock.MaxRestoreImage, menu.MdiRestoreArea);					
						}

						if ((MdiButtons & 0x1) > 0)
						{
							//Fill Area
							if(menu.State == PaneContentKind.MDICloseHover)
							{
								theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), band.MdiCloseArea);
								ControlPaint.DrawBorder(theGraphics, band.MdiCloseArea, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
							}
							else if (menu.State == PaneContentKind.MDIClosePressed)
							{
								theGraphics.FillRectangle(new SolidBrush(toolbarManager.PressedColor), band.MdiCloseArea);
								ControlPaint.DrawBorder(theGraphics, band.MdiCloseArea, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
							}

							theGraphics.DrawImageUnscaled(Dock.CloseImage, menu.MdiCloseArea);					
						}

					}

				}
			}


			#endregion //DockedBand Paint Methods

			#region Separator Paint Methods

			/// <summary>
			/// This method draws the separator line in front of a tool, across the row of its band
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="tool"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawToolSeparator(Graphics theGraphics, Tool tool, UiToolbarManager toolbarManager)
			{
				// Draws a 1 px line ToolSeparatorGap before the tool, spanning its wrap row's
				// height, or its width on vertically docked bands.
				int rowSize;
				Band parentBand = tool.ParentBand;
				if (parentBand == null)
					return;

				// Popup bands and bands docked anywhere except Left or Right lay tools out in
				// horizontal rows. Any non-popup parent is cast to DockableBand here.
				bool horizontal = parentBand is PopupBand ||
					(((DockableBand)parentBand).DockingArea != DockAreaTypes.Left &&
					((DockableBand)parentBand).DockingArea != DockAreaTypes.Right);

				// Floating bands measure the tool's float wrap row; docked bands measure its
				// docked row, by height when horizontal and by width when vertical.
				if (parentBand is DockableBand && ((DockableBand)parentBand).DockingArea == DockAreaTypes.Floating)
					rowSize = parentBand.GetFloatRowHeight(tool.FloatWrapRow);
				else if (horizontal)
					rowSize = parentBand.GetDockedRowHeight(tool.DockedWrapRow);
				else
					rowSize = parentBand.GetDockedRowWidth(tool.DockedWrapRow);

				Point lineStart = Point.Empty;
				Point lineEnd = Point.Empty;

				if (horizontal)
				{
					// The vertical line starts ToolSeparatorGap left of the tool, or right of its
					// last column in right-to-left layout. It is centred on the row: row 24, tool
					// height 22 at Y 10 give a start at 9 and an end at 32.
					lineStart.Y = tool.Location.Y;
					lineStart.X = tool.Location.X;
					if (toolbarManager.RightToLeftInternal)
					{
						lineStart.X += tool.Size.Width - 1;
						lineStart.X += ToolSeparatorGap;
					}
					else
						lineStart.X -= ToolSeparatorGap;

					lineStart.Y -= (rowSize - tool.Size.Height) / 2;
					lineEnd = lineStart;
					lineEnd.Y += rowSize - 1;
				}
				else
				{
					// On vertically docked bands the line lies ToolSeparatorGap above the tool and
					// starts where the row begins, centred the same way as above.
					lineStart.X = tool.Location.X;
					lineStart.X -= (rowSize - tool.Size.Width) / 2;
					lineStart.Y = tool.Location.Y;
					lineStart.Y -= ToolSeparatorGap;
					lineEnd = lineStart;
					lineEnd.X += rowSize;
				}

				theGraphics.DrawLine(new Pen(toolbarManager.SeparatorColor, 1), lineStart, lineEnd);
			}

			/// <summary>
			/// This method draws a separator line across the whole band above a tool
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="tool"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawBandSeparator(Graphics theGraphics, Tool tool, UiToolbarManager toolbarManager)
			{
				// Dockable parents use the float row height; any other parent is cast to PopupBand
				// and uses its docked row height.
				Rectangle bandArea = Rectangle.Empty;
				int rowHeight;

				if (tool.ParentBand is DockableBand)
				{
					rowHeight = tool.ParentBand.GetFloatRowHeight(tool.FloatWrapRow);
					bandArea = ((DockableBand)tool.ParentBand).BandArea;
				}
				else
				{
					rowHeight = tool.ParentBand.GetDockedRowHeight(tool.DockedWrapRow);
					bandArea = ((PopupBand)tool.ParentBand).BandArea;
				}

				Point lineStart = Point.Empty;
				// Y = tool.Y - BandSeparatorGap - (rowHeight - toolHeight) / 2. The line runs from
				// BandArea.Left+1 for Width-3 pixels, ending at Left+Width-2.
				lineStart.Y = tool.Location.Y - BandSeparatorGap;
				lineStart.Y -= (rowHeight - tool.Size.Height) / 2;
				lineStart.X = bandArea.Left + 1;

				Point lineEnd = lineStart;
				lineEnd.X += bandArea.Width - 3;

				theGraphics.DrawLine(new Pen(toolbarManager.SeparatorColor, 1), lineStart, lineEnd);
			}

			#endregion //Separator Paint Methods

			#region Floating Window Paint Methods

			/// <summary>
			/// This method paints the frame, caption, close button and options button of a floating band window
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="floatWin"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawFloatingWindowFrame(Graphics theGraphics, Rectangle rectangle, FloatingWindow floatWin, UiToolbarManager toolbarManager)
			{
				// The frame is drawn 2 px inside the window bounds.
				rectangle.Inflate(-2, -2);

				//draw the upper frame lines
				Pen framePen = new Pen(toolbarManager.ToolbarBackColor, 1);
				// The left and right sides run from Y+1 to Y+18 and the top from X+1 to Right-2,
				// so the corner pixels are left unpainted.
				theGraphics.DrawLine(framePen, rectangle.X, rectangle.Y + 1, rectangle.X, rectangle.Y + 18);
				theGraphics.DrawLine(framePen, rectangle.X + 1, rectangle.Y, rectangle.Right - 2, rectangle.Y);
				theGraphics.DrawLine(framePen, rectangle.Right - 1, rectangle.Y + 1, rectangle.Right - 1, rectangle.Y + 18);
				framePen.Dispose();

				//draw the bottom corners
				Brush cornerBrush = new SolidBrush(toolbarManager.FloatingBandBorderColor);
				// The two bottom corner pixels are set to FloatingBandBorderColor.
				theGraphics.FillRectangle(cornerBrush, rectangle.X, rectangle.Bottom - 1, 1, 1);
				theGraphics.FillRectangle(cornerBrush, rectangle.Right - 1, rectangle.Bottom - 1, 1, 1);
				cornerBrush.Dispose();

				//fill the caption
				theGraphics.FillRectangle(new SolidBrush(SystemColors.ControlDark), floatWin.CaptionArea);

				//draw the close button
				if (floatWin.Band.AllowHide)
				{
					// The close button shows only when the band allows hiding. Hover uses
					// HoverColor with CloseIcon, pressed uses PressedColor with CloseNormalIcon,
					// and other states show the plain icon; the icon is always offset by (4,4).
					Rectangle closeRect = floatWin.CloseButtonArea;
					if (floatWin.ButtonState == ToolWindowState.CloseHover)
					{
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), closeRect);
						theGraphics.DrawImageUnscaled(FloatingWindow.CloseIcon, closeRect.X + 4, closeRect.Y + 4, FloatingWindow.CloseIcon.Width, FloatingWindow.CloseIcon.Height);
						ControlPaint.DrawBorder(theGraphics, closeRect, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
					}
					else if (floatWin.ButtonState == ToolWindowState.ClosePressed)
					{
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.PressedColor), closeRect);
						theGraphics.DrawImageUnscaled(FloatingWindow.CloseNormalIcon, closeRect.X + 4, closeRect.Y + 4, FloatingWindow.CloseNormalIcon.Width, FloatingWindow.CloseNormalIcon.Height);
						ControlPaint.DrawBorder(theGraphics, closeRect, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
					}
					else
						theGraphics.DrawImageUnscaled(FloatingWindow.CloseNormalIcon, closeRect.X + 4, closeRect.Y + 4, FloatingWindow.CloseNormalIcon.Width, FloatingWindow.CloseNormalIcon.Height);
				}

				// The options button checks AllowCustomize and ShowToolbarOptions itself, so
				// calling it here is harmless when those are off.
				DrawFloatingOptionsButton(theGraphics, floatWin.OptionsButtonArea, floatWin, toolbarManager);

				//draw the caption text
				Rectangle textRect = Rectangle.Empty;
				textRect.X = floatWin.CaptionArea.X;
				textRect.Y = floatWin.CaptionArea.Y + 1;
				// The caption text stops at the options button's left edge and is inset 1 px at
				// top and bottom.
				textRect.Width = floatWin.OptionsButtonArea.X - floatWin.CaptionArea.X;
				textRect.Height = floatWin.CaptionArea.Height - 2;

				string caption;
				// The band text is trimmed with an ellipsis to fit the computed width, using the
				// right-to-left variant when that layout is active.
				if (toolbarManager.RightToLeftInternal)
					caption = Pane.EllipsisTextRightToLeft(floatWin.Band.Text, toolbarManager.Font, textRect.Width, theGraphics);
				else
					caption = Pane.EllipsisText(floatWin.Band.Text, toolbarManager.Font, textRect.Width, theGraphics);

				// GenericTypographic avoids GDI+ padding; Far alignment right-aligns the caption
				// in right-to-left layout.
				StringFormat format = new StringFormat(StringFormat.GenericTypographic);
				if (toolbarManager.RightToLeftInternal)
					format.Alignment = StringAlignment.Far;

				theGraphics.DrawString(caption, toolbarManager.Font, Brushes.White, textRect, format);
			}

			/// <summary>
			/// This method paints the toolbar options button of a floating band window
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="floatWin"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawFloatingOptionsButton(Graphics theGraphics, Rectangle rectangle, FloatingWindow floatWin, UiToolbarManager toolbarManager)
			{
				// Nothing is drawn unless customization is allowed and the band shows toolbar
				// options.
				if (toolbarManager.AllowCustomize && floatWin.Band.ShowToolbarOptions)
				{
					if (floatWin.ButtonState == ToolWindowState.OptionsHover)
					{
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), rectangle);
						theGraphics.DrawImageUnscaled(FloatingWindow.OptionsHoverIcon, rectangle.X + 4, rectangle.Y + 5, FloatingWindow.OptionsHoverIcon.Width, FloatingWindow.OptionsHoverIcon.Height);
						ControlPaint.DrawBorder(theGraphics, rectangle, toolbarManager.HighlightColor, ButtonBorderStyle.Solid);
					}
					else if (floatWin.ButtonState == ToolWindowState.OptionsPressed)
					{
						// Pressed state uses a BackColor fill and a FloatingBandBorderColor
						// border, keeping the hover icon; every icon is offset by (4,5).
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.BackColor), rectangle);
						theGraphics.DrawImageUnscaled(FloatingWindow.OptionsHoverIcon, rectangle.X + 4, rectangle.Y + 5, FloatingWindow.OptionsHoverIcon.Width, FloatingWindow.OptionsHoverIcon.Height);
						ControlPaint.DrawBorder(theGraphics, rectangle, toolbarManager.FloatingBandBorderColor, ButtonBorderStyle.Solid);
					}
					else
						theGraphics.DrawImageUnscaled(FloatingWindow.OptionsIcon, rectangle.X + 4, rectangle.Y + 5, FloatingWindow.OptionsIcon.Width, FloatingWindow.OptionsIcon.Height);
				}
			}

			#endregion //Floating Window Paint Methods

			#region Tool Paint Methods

			/// <summary>
			/// This method draws the frame around an edit or combo tool according to its state
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="tool"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawToolFrame(Graphics theGraphics, Rectangle rectangle, Tool tool, UiToolbarManager toolbarManager)
			{
				// The 1 px cut keeps DrawRectangle's outline inside the tool's rectangle.
				rectangle.Width -= 1;
				rectangle.Height -= 1;

				//disabled tools get no frame, except while customizing
				bool disabled = (!tool.Enabled || !tool.ParentBand.Enabled) &&
					((!toolbarManager.CustomizeMode && !toolbarManager.DesignTimeMode) || tool.ParentBand.suppressLayout) &&
					tool.State != ToolState.Customize;
				// A tool counts as disabled when it or its band is disabled, and either neither
				// customize nor design mode is on or the band suppresses layout, and the tool is
				// not in Customize state. A disabled tool in customize mode therefore still gets a
				// frame.
				if (disabled)
					return;

				switch (tool.State)
				{
					// Customize state undoes the 1 px cut and draws a 2 px black frame.
					case ToolState.Customize:
						rectangle.Width += 1;
						rectangle.Height += 1;
						theGraphics.DrawRectangle(new Pen(Color.Black, 2), rectangle);
						break;

					// Normal state draws only an inner 1 px outline in the Window colour.
					case ToolState.Normal:
						rectangle.Inflate(-1, -1);
						theGraphics.DrawRectangle(new Pen(SystemBrushes.Window, 1), rectangle);
						break;

					// Raised, pressed and drop-down states add an outer HighlightColor outline
					// around the inner Window outline.
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						theGraphics.DrawRectangle(new Pen(new SolidBrush(toolbarManager.HighlightColor), 1), rectangle);
						rectangle.Inflate(-1, -1);
						theGraphics.DrawRectangle(new Pen(SystemBrushes.Window, 1), rectangle);
						break;
				}
			}

			/// <summary>
			/// This method fills the background of an edit or combo tool
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="tool"></param>
			/// <param name="toolbarManager"></param>
			internal static void FillToolBackground(Graphics theGraphics, Rectangle rectangle, Tool tool, UiToolbarManager toolbarManager)
			{
				// Uses the same disabled rule as DrawToolFrame: disabled tools fill with the
				// Control colour, others with the Window colour.
				bool disabled = (!tool.Enabled || !tool.ParentBand.Enabled) &&
					((!toolbarManager.CustomizeMode && !toolbarManager.DesignTimeMode) || tool.ParentBand.suppressLayout) &&
					tool.State != ToolState.Customize;

				if (disabled)
					theGraphics.FillRectangle(SystemBrushes.Control, rectangle);
				else
					theGraphics.FillRectangle(SystemBrushes.Window, rectangle);
			}

			/// <summary>
			/// This method draws the text of an edit tool's text box
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="tool"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawEditToolText(Graphics theGraphics, Rectangle rectangle, Tool tool, UiToolbarManager toolbarManager)
			{
				// The tool must be an EditTool. Text, font and colour come from its TextBox, so
				// the painted text matches the hosted control; empty text draws nothing.
				TextBox textBox = ((EditTool)tool).TextBoxControl;
				string text = textBox.Text;
				if (text.Length > 0)
				{
					StringFormat format = new StringFormat(StringFormat.GenericTypographic);
					// NoWrap keeps the text on one line inside the rectangle.
					format.FormatFlags = StringFormatFlags.NoWrap;
					if (toolbarManager.RightToLeftInternal)
						format.Alignment = StringAlignment.Far;

					theGraphics.DrawString(text, textBox.Font, new SolidBrush(textBox.ForeColor), rectangle, format);
				}
			}

			/// <summary>
			/// This method draws the drop down arrow of a combo tool
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="combo"></param>
			/// <param name="toolbarManager"></param>
			internal static void DrawComboArrow(Graphics theGraphics, Rectangle rectangle, Tool combo, UiToolbarManager toolbarManager)
			{
				// Same disabled rule as the frame; disabled combos draw the arrow in
				// DisabledTextColor.
				Brush arrowBrush = SystemBrushes.ControlText;

				bool disabled = (!combo.Enabled || !combo.ParentBand.Enabled) &&
					((!toolbarManager.CustomizeMode && !toolbarManager.DesignTimeMode) || combo.ParentBand.suppressLayout) &&
					combo.State != ToolState.Customize;
				if (disabled)
					arrowBrush = new SolidBrush(toolbarManager.DisabledTextColor);

				Point[] arrow = new Point[3];
				// A fixed downward triangle: base from X+5 to X+10 at Y+9, tip at X+7 on Y+12.
				arrow[0].X = rectangle.X + 5;
				arrow[0].Y = rectangle.Y + 9;
				arrow[1].X = rectangle.X + 10;
				arrow[1].Y = rectangle.Y + 9;
				arrow[2].X = rectangle.X + 7;
				arrow[2].Y = rectangle.Y + 12;

				theGraphics.FillPolygon(arrowBrush, arrow);
			}

			/// <summary>
			/// This method fills the drop down button area of a combo tool according to its state
			/// </summary>
			/// <param name="theGraphics"></param>
			/// <param name="rectangle"></param>
			/// <param name="combo"></param>
			/// <param name="toolbarManager"></param>
			internal static void FillComboBackground(Graphics theGraphics, Rectangle rectangle, Tool combo, UiToolbarManager toolbarManager)
			{
				// Moving the left and top edges in by 1 px keeps the frame's left and top pixels,
				// while the right and bottom edges stay in place.
				rectangle.Width -= 1;
				rectangle.X += 1;
				rectangle.Height -= 1;
				rectangle.Y += 1;

				// BackColor is painted first, and it is what a disabled combo keeps after the
				// early return.
				theGraphics.FillRectangle(new SolidBrush(toolbarManager.BackColor), rectangle);

				bool disabled = (!combo.Enabled || !combo.ParentBand.Enabled) &&
					((!toolbarManager.CustomizeMode && !toolbarManager.DesignTimeMode) || combo.ParentBand.suppressLayout) &&
					combo.State != ToolState.Customize;
				if (disabled)
					return;

				switch (combo.State)
				{
					// Normal and Customize use ToolbarBackColor, Raised uses HoverColor, and the
					// pressed and drop-down states use PressedColor.
					case ToolState.Normal:
					case ToolState.Customize:
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.ToolbarBackColor), rectangle);
						break;

					case ToolState.Raised:
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.HoverColor), rectangle);
						break;

					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						theGraphics.FillRectangle(new SolidBrush(toolbarManager.PressedColor), rectangle);
						break;
				}
			}

			#endregion //Tool Paint Methods
		}
	}
}
