/*
 * Office 2000-style painting routines for toolbar bands, popup menus and their tools, nested
 * inside ToolbarPainting. Every routine takes a Graphics, a target rectangle, the tool or band,
 * and the UiToolbarManager that supplies colors, fonts and mode flags. Most tool routines first
 * apply the same disabled test; disabled tools get an embossed look (a white copy offset by one
 * pixel under a DisabledTextColor copy) or nothing. Otherwise they branch on ToolState to choose a
 * color, an image or the direction of a BorderPainter bevel, where light colors first give a
 * raised edge and dark colors first give a sunken one. Glyph bitmaps come from static Dock
 * properties.
 */
#region Using directives

using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

#endregion Using directives

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class ToolbarPainting
	{
		internal partial class Office2000Painter
		{
			/// <summary>
			/// Chooses DisabledImage or NormalImage with the shared disabled test. A tool counts as
			/// disabled when it or its parent band is disabled, unless the manager is in customize
			/// or design mode with the band's layout not suppressed, and unless the tool is in
			/// Customize state. Example: Enabled false, CustomizeMode true, suppressLayout false
			/// gives "not disabled", so NormalImage is drawn.
			/// </summary>
			internal static void DrawButtonImage(Graphics theGraphics, Rectangle rectangle, ButtonTool tool, UiToolbarManager toolbarsManager, bool bChecked)
			{
				//Get the ButtonTools button images
				if (((!tool.Enabled) || (!tool.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
					theGraphics.DrawImageUnscaled(tool.DisabledImage, rectangle);
				else
					theGraphics.DrawImageUnscaled(tool.NormalImage, rectangle);

			}

			/// <summary>
			/// Fills a solid triangle the size of the rectangle that marks a submenu. A disabled
			/// tool gets an embossed arrow: first a white copy shifted by (1,1), then the
			/// DisabledTextColor arrow in place.
			/// </summary>
			internal static void DrawDropdownArrow(Graphics theGraphics, Rectangle rectangle, ButtonTool menuItem, UiToolbarManager toolbarsManager)
			{
				Brush TextBrush = new SolidBrush(toolbarsManager.TextColor);
				bool bDisabled = false;
				if (((!menuItem.Enabled) || (!menuItem.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !menuItem.ParentBand.suppressLayout) && (menuItem.State != ToolState.Customize))
				{
					TextBrush = new SolidBrush(Color.White);
					bDisabled = true;
				}

				// Any state other than Normal or Customize clears bDisabled and uses
				// HighlightText. A disabled item in Raised state therefore gets a plain
				// highlighted arrow with no emboss pass.
				switch (menuItem.State)
				{
					case ToolState.Normal:
					case ToolState.Customize:
						if (!bDisabled)
							TextBrush = new SolidBrush(toolbarsManager.TextColor);
						break;
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
					default:
						bDisabled = false;
						TextBrush = new SolidBrush(SystemColors.HighlightText);
						break;
				}
				// Left to right, the triangle points right. For rectangle (10,20,4,8) the points
				// are (10,20), (10,28) and (14,24).
				Point[] face = new Point[3];
				// When right to left, the points are mirrored so the arrow points left from the
				// right edge.
				if (toolbarsManager.RightToLeftInternal)
				{
					face[0].X = rectangle.Right;
					face[0].Y = rectangle.Top;
					face[1].X = rectangle.Right;
					face[1].Y = rectangle.Bottom;
					face[2].X = rectangle.Left;
					face[2].Y = rectangle.Top + rectangle.Height / 2;
					if (bDisabled)
					{
						// Shadow pass: the shifted white copy is drawn before the real arrow so it
						// shows only along the lower-right edge.
						face[0].Offset(1,1);
						face[1].Offset(1,1);
						face[2].Offset(1,1);
						theGraphics.FillPolygon(TextBrush, face);
						// The points are shifted back before the final fill, and the brush
						// switches to the disabled color.
						face[0].Offset(-1,-1);
						face[1].Offset(-1,-1);
						face[2].Offset(-1,-1);
						TextBrush = new SolidBrush(toolbarsManager.DisabledTextColor);
					}
				}
				else
				{
					face[0].X = rectangle.Left;
					face[0].Y = rectangle.Top;
					face[1].X = rectangle.Left;
					face[1].Y = rectangle.Bottom;
					face[2].X = rectangle.Right;
					face[2].Y = rectangle.Top + rectangle.Height / 2;
					if (bDisabled)
					{
						face[0].Offset(1,1);
						face[1].Offset(1,1);
						face[2].Offset(1,1);
						theGraphics.FillPolygon(TextBrush, face);
						face[0].Offset(-1,-1);
						face[1].Offset(-1,-1);
						face[2].Offset(-1,-1);
						TextBrush = new SolidBrush(toolbarsManager.DisabledTextColor);
					}
				}
				// Draws with whichever brush the steps above left in place: text, highlight or
				// disabled color.
				theGraphics.FillPolygon(TextBrush, face);
			}
			
			/// <summary>
			/// Centers Dock.CheckMarkImage in the rectangle without scaling. For a width of 20 and
			/// an image width of 8 the image starts 6 pixels in. The menuItem and manager arguments
			/// are not read.
			/// </summary>
			internal static void DrawCenteredBitmap(Graphics theGraphics, Rectangle rectangle, ButtonTool menuItem, UiToolbarManager toolbarsManager)
			{
				theGraphics.DrawImageUnscaled(Dock.CheckMarkImage, rectangle.X+(rectangle.Width-Dock.CheckMarkImage.Width)/2, rectangle.Y+(rectangle.Height-Dock.CheckMarkImage.Height)/2);
			}

			/// <summary>
			/// Draws a menu item's caption through Tool.DrawText at the rectangle's top-left. The
			/// text color follows the same disabled and state rules as the dropdown arrow.
			/// </summary>
			internal static void DrawMenuItemText(Graphics theGraphics, Rectangle rectangle, Tool menuItem, UiToolbarManager toolbarsManager, bool horizontal)
			{
				Font MenuFont = toolbarsManager.MenuFont;
				if (menuItem is ButtonTool && ((ButtonTool)menuItem).DefaultItem)
				{
					// The default item's caption is bold. The new font keeps the menu font's
					// existing styles and adds Bold.
					MenuFont = new Font(toolbarsManager.MenuFont, toolbarsManager.MenuFont.Style|FontStyle.Bold);
				}

				// For a disabled item, the white pass is drawn first and the DisabledTextColor
				// pass over it. The last DrawText argument is true only for the white pass.
				if (((!menuItem.Enabled) || (!menuItem.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !menuItem.ParentBand.suppressLayout) && (menuItem.State != ToolState.Customize))
				{
					menuItem.DrawText(rectangle.Location, theGraphics, new Pen(new SolidBrush(Color.White), 1), MenuFont, horizontal, true);
					menuItem.DrawText(rectangle.Location, theGraphics, new Pen(toolbarsManager.DisabledTextColor, 1), MenuFont, horizontal, false);

					return;
				}

				// States not listed here draw no text at all, because the switch has no default
				// branch.
				switch (menuItem.State)
				{
					case ToolState.Normal:
					case ToolState.Customize:
						menuItem.DrawText(rectangle.Location, theGraphics, new Pen(toolbarsManager.TextColor, 1), MenuFont, horizontal, false);
						break;
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						menuItem.DrawText(rectangle.Location, theGraphics, new Pen(SystemColors.HighlightText, 1), MenuFont, horizontal, false);
						break;
				}
			}
			
			/// <summary>
			/// Draws the shortcut key text of a menu item at the rectangle's top-left. It uses the
			/// same bold rule for default items and the same disabled and state color rules as
			/// DrawMenuItemText.
			/// </summary>
			internal static void DrawShortcutText(Graphics theGraphics, Rectangle rectangle, ButtonTool menuItem, UiToolbarManager toolbarsManager, string shortcut)
			{

				Font MenuFont = toolbarsManager.MenuFont;
				if (menuItem.DefaultItem)
				{
					MenuFont = new Font(toolbarsManager.MenuFont, toolbarsManager.MenuFont.Style|FontStyle.Bold);
				}

				// GenericTypographic draws without the extra padding of the default StringFormat,
				// so the text starts at the given point.
				StringFormat sfShortcut = new StringFormat(StringFormat.GenericTypographic);
				
				if (((!menuItem.Enabled) || (!menuItem.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !menuItem.ParentBand.suppressLayout) && (menuItem.State != ToolState.Customize))
				{
					// Rectangle is a struct passed by value, so this shift and the one undoing it
					// affect only the local copy. Together they produce the white shadow under the
					// disabled text.
					rectangle.Offset(1,1);
					theGraphics.DrawString(shortcut, MenuFont, Brushes.White, rectangle.Location, sfShortcut);

					rectangle.Offset(-1,-1);
					theGraphics.DrawString(shortcut, MenuFont, new SolidBrush(toolbarsManager.DisabledTextColor), rectangle.Location, sfShortcut);

					return;
				}
				switch (menuItem.State)
				{
					case ToolState.Normal:
					case ToolState.Customize:
						theGraphics.DrawString(shortcut, MenuFont, new SolidBrush(toolbarsManager.TextColor), rectangle.Location, sfShortcut);
						break;
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						theGraphics.DrawString(shortcut, MenuFont, SystemBrushes.HighlightText, rectangle.Location, sfShortcut);
						break;
				}
			}
			
			/// <summary>
			/// Draws the bevel around a toolbar button. A disabled button gets a sunken bevel only
			/// when it is checked; otherwise it gets no border.
			/// </summary>
			internal static void DrawButtonBorder(Graphics theGraphics, Rectangle rectangle, ButtonTool tool, UiToolbarManager toolbarsManager)
			{
				if (((!tool.Enabled) || (!tool.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
				{
					if (tool.Checked)
					{
						BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
					}

					return;
				}
				
				switch (tool.State)
				{
					// Customize state marks the tool with a 2-pixel black box. For (0,0,20,20) the
					// box is drawn at (1,1,19,19), and the wide pen is centered on that outline.
					case ToolState.Customize:
					{
						rectangle.Offset(1,1);
						rectangle.Height -=1;
						rectangle.Width  -=1;
						theGraphics.DrawRectangle(new Pen(Brushes.Black,2), rectangle);
					}
						break;
					// An unchecked Normal button has no border; a checked one looks pressed.
					case ToolState.Normal:
						if (tool.Checked)
						{
							BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
						}
						break;
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
						break;
					case ToolState.Raised:
						BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
						break;
				}
			}


			/// <summary>
			/// Fills a button's background before its image and border are drawn. A disabled button
			/// gets no fill. A checked button at rest or under the mouse gets a white checkerboard
			/// hatch whose transparent half lets the band color show through. Sunken uses
			/// PressedColor. SubBandDisplayed and Customize states get no fill.
			/// </summary>
			internal static void FillButtonBackground(Graphics theGraphics, Rectangle rectangle, ButtonTool tool, UiToolbarManager toolbarsManager)
			{
				if (((!tool.Enabled) || (!tool.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
				{
					return;
				}

				switch (tool.State)
				{
					case ToolState.Normal:
						if (tool.Checked)
							theGraphics.FillRectangle(new HatchBrush(HatchStyle.SmallCheckerBoard, Color.White, Color.Transparent), rectangle);
						break;
					case ToolState.Sunken:
					{
						theGraphics.FillRectangle(new SolidBrush(toolbarsManager.PressedColor), rectangle);
					}
						break;
					case ToolState.Raised:
					case ToolState.SunkenAway:
						if (tool.Checked)
							theGraphics.FillRectangle(new HatchBrush(HatchStyle.SmallCheckerBoard, Color.White, Color.Transparent), rectangle);
						break;
				}
			}


			/// <summary>
			/// Draws a button frame like DrawButtonBorder, but its disabled test also fails while
			/// the dock manager is navigating by keyboard, so disabled tools still get frames then.
			/// </summary>
			internal static void DrawToolFrame(Graphics theGraphics, Rectangle rectangle, ButtonTool tool, UiToolbarManager toolbarsManager)
			{

				if (((!tool.Enabled) || (!tool.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !tool.ParentBand.suppressLayout) && (!toolbarsManager.BandDockManager.IsKeyboardNavigating) && (tool.State != ToolState.Customize))
				{
					return;
				}
				switch (tool.State)
				{
					// Height and width are each reduced by 2 here, not 1 as in DrawButtonBorder.
					// (0,0,20,20) becomes (1,1,18,18).
					case ToolState.Customize:
					{
						rectangle.Offset(1,1);
						rectangle.Height -=1;
						rectangle.Height -=1;
						rectangle.Width  -=1;
						rectangle.Width  -=1;
						theGraphics.DrawRectangle(new Pen(Brushes.Black,2), rectangle);
					}
						break;
					case ToolState.Sunken:
						BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
						break;
					// A checked button stays sunken under the mouse; an unchecked one shows a
					// raised edge.
					case ToolState.Raised:
					case ToolState.SunkenAway:
						if (tool.Checked)
							BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
						else
							BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
						break;
					case ToolState.Normal:
						if (tool.Checked)
							BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
						break;
					// While its sub-band is shown, the tool keeps a raised edge.
					case ToolState.SubBandDisplayed:
						BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
						break;
				}
			}


			/// <summary>
			/// Adds the checkerboard hatch only for a checked tool in Normal state. It uses the
			/// same keyboard-navigation exception as DrawToolFrame.
			/// </summary>
			internal static void DrawCheckedHatchOverlay(Graphics theGraphics, Rectangle rectangle, ButtonTool tool, UiToolbarManager toolbarsManager)
			{
				if (((!tool.Enabled) || (!tool.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !tool.ParentBand.suppressLayout) && (!toolbarsManager.BandDockManager.IsKeyboardNavigating) && (tool.State != ToolState.Customize))
				{
					return;
				}
				switch (tool.State)
				{
					case ToolState.Normal:
						if (tool.Checked)
							theGraphics.FillRectangle(new HatchBrush(HatchStyle.SmallCheckerBoard, Color.White, Color.Transparent), rectangle);
						break;
				}
			}


			/// <summary>
			/// Picks the tool image by state. Disabled tools use DisabledImage. Sunken, and checked
			/// tools at rest or under the mouse, use SunkenImage. All other listed states use
			/// NormalImage.
			/// </summary>
			internal static void DrawButtonImageByState(Graphics theGraphics, Rectangle rectangle, ButtonTool tool, UiToolbarManager toolbarsManager)
			{
				if (((!tool.Enabled) || (!tool.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
				{
					theGraphics.DrawImageUnscaled(tool.DisabledImage, rectangle);
					return;
				}
				switch (tool.State)
				{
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
							theGraphics.DrawImageUnscaled(tool.NormalImage, rectangle);
						}
						break;
					case ToolState.SubBandDisplayed:
					case ToolState.Customize:
						theGraphics.DrawImageUnscaled(tool.NormalImage, rectangle);
						break;
				}
			}


			/// <summary>
			/// Draws a band tool's caption. It uses the manager's MenuFont on a Menubar and its
			/// general Font elsewhere.
			/// </summary>
			internal static void DrawBandToolText(Graphics theGraphics, Rectangle rectangle, Tool tool, UiToolbarManager toolbarsManager, bool horizontal)
			{
				Font MenuFont = toolbarsManager.Font;

				if (tool.ParentBand is Menubar)
				{
					MenuFont = toolbarsManager.MenuFont;
				}

				// Unlike menu items, a disabled band tool is drawn in DisabledTextColor alone,
				// with no white shadow pass.
				if (((!tool.Enabled) || (!tool.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
				{
					tool.DrawText(rectangle.Location, theGraphics, new Pen(toolbarsManager.DisabledTextColor , 1), MenuFont, horizontal, false);

					return;
				}
				
				switch (tool.State)
				{
					case ToolState.Normal:
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
					case ToolState.Customize:
						tool.DrawText(rectangle.Location, theGraphics, new Pen(toolbarsManager.TextColor, 1), MenuFont, horizontal, false);
						break;
				}
			}

			/// <summary>
			/// Draws a static tool's caption, always in the manager's general Font. Disabled tools
			/// get the white and then DisabledTextColor passes; all others are drawn in TextColor.
			/// </summary>
			internal static void DrawStaticToolText(Graphics theGraphics, Rectangle rectangle, StaticTool tool, UiToolbarManager toolbarsManager, bool horizontal)
			{
				if (((!tool.Enabled) || (!tool.ParentBand.Enabled)) && !((toolbarsManager.CustomizeMode || toolbarsManager.DesignTimeMode) && !tool.ParentBand.suppressLayout) && (tool.State != ToolState.Customize))
				{
					tool.DrawText(rectangle.Location, theGraphics, new Pen(Color.White, 1), toolbarsManager.Font, horizontal, true);
					tool.DrawText(rectangle.Location, theGraphics, new Pen(toolbarsManager.DisabledTextColor, 1), toolbarsManager.Font, horizontal, false);
					return;
				}
				else
				{
					tool.DrawText(rectangle.Location, theGraphics, new Pen(toolbarsManager.TextColor, 1), toolbarsManager.Font, horizontal, false);
					return;
				}
			}


			/// <summary>
			/// Paints band extras in three stages. First it draws the More Tools button's bevel
			/// from band.State, then the overflow and arrow glyphs, and then, for a Menubar, the
			/// MDI child icon and window buttons.
			/// </summary>
			internal static void DrawBandDecorations(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager toolbarsManager, bool horizontal)
			{
				// The More button appears only when customization is allowed, the band shows
				// toolbar options, and the band is not floating.
				bool allowmorebutton = (toolbarsManager.AllowCustomize && (band).ShowToolbarOptions && ((band).DockingArea != DockAreaTypes.Floating));
				//Paint the Grab Handle and the More Tools button
				switch (band.State)
				{
					// Tabbed state draws a 2-pixel black outline inside the rectangle, inset by 1
					// on each side.
					case PaneContentKind.Tabbed:
					{
						rectangle.Inflate(-1,-1);
						theGraphics.DrawRectangle(new Pen(Brushes.Black,2), rectangle);
					}
						break;
					// SelectedMdiClose draws nothing at this stage; the pressed close button is
					// handled in the MDI section below.
					case PaneContentKind.SelectedMdiClose :	
						break;

					// The pressed bevel is drawn whether or not allowmorebutton holds. The raised
					// Selected bevel below requires it.
					case PaneContentKind.Pressed :	
					case PaneContentKind.PressedAway :	
						BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)band.MoreToolsArea, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
						break;
					case PaneContentKind.Selected :
						if (allowmorebutton)
						{
							BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)band.MoreToolsArea, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
						}
						break;
					case PaneContentKind.Normal :
					default:
						break;
				}

				if (allowmorebutton)
				{
					if (horizontal)
					{
						// dest starts empty and is reused for both glyphs; each glyph sets its own
						// position and size.
						Rectangle dest = Rectangle.Empty;
						Rectangle moreArea = band.MoreToolsArea;
						// The overflow glyph appears only when the band is compressed and its
						// tools do not wrap, which suggests hidden tools.
						if(band.Compressed && (band.ToolsOverflow != ToolOverflowTypes.WrapTools))
						{
							Bitmap lightRight;
							if (toolbarsManager.LargeIcons) {
								lightRight = Dock.TopMoreToolsLargeImage;
							} else
								lightRight = Dock.TopMoreToolsImage;

							// Dividing by 1.5 is floating-point, and Convert.ToInt32 rounds to the
							// nearest integer, with ties going to the even value. A free width of
							// 9 gives 6. The /4 on the next line is integer division, so a free
							// height of 10 gives 2.
							dest.X = moreArea.X + Convert.ToInt32((moreArea.Width - lightRight .Width) / 1.5);
							dest.Y = moreArea.Y + Convert.ToInt32((moreArea.Height - lightRight .Height) / 4);
							dest.Size = lightRight .Size;

							theGraphics.DrawImageUnscaled(lightRight, dest);
						}
						Bitmap moreBitmap;
						if (toolbarsManager.LargeIcons) {
							moreBitmap = Dock.DownArrowLargeImage;
						} else
							moreBitmap = Dock.DownArrowImage;

						//Down for the more button
						dest.X = moreArea.X + Convert.ToInt32((moreArea.Width - moreBitmap.Width) / 2);
						// With /1.3, the arrow sits low in the area: a free height of 10 gives
						// 7.69, which rounds to 8. The /2 for X is integer division, so it
						// truncates.
						dest.Y = moreArea.Y + Convert.ToInt32((moreArea.Height - moreBitmap.Height) / 1.3);
						dest.Size = moreBitmap .Size;

						theGraphics.DrawImageUnscaled(moreBitmap, dest);
					}
					else
					{
						Rectangle dest = Rectangle.Empty;
						Rectangle moreArea = band.MoreToolsArea;
						if(band.Compressed && (band.ToolsOverflow != ToolOverflowTypes.WrapTools))
						{
							Bitmap lightDown;
							if (toolbarsManager.LargeIcons) {
								lightDown = Dock.LeftMoreToolsLargeImage;
							} else
								lightDown = Dock.LeftMoreToolsImage;

							// Vertical bands place the overflow glyph 4 pixels in from the right
							// edge, and the arrow 4 pixels in from the left.
							dest.X = moreArea.Right - (4 + lightDown.Width);
							dest.Y = moreArea.Y + Convert.ToInt32((moreArea.Height - lightDown.Height) / 1.5);
							dest.Size = lightDown.Size;

							theGraphics.DrawImageUnscaled(lightDown, dest);
						}
						Bitmap moreBitmap;
						if (toolbarsManager.LargeIcons) {
							moreBitmap = Dock.LeftArrowLargeImage;
						} else
							moreBitmap = Dock.LeftArrowImage;
 
						dest.X = moreArea.X + 4;
						// Integer division centers the arrow vertically; an odd free height leaves
						// the extra pixel below.
						dest.Y = moreArea.Y + Convert.ToInt32((moreArea.Height - moreBitmap.Height) / 2);
						dest.Size = moreBitmap.Size;
						theGraphics.DrawImageUnscaled(moreBitmap, dest);
					}
				}

				// MenuVisibility is a bit mask. Bit 8 shows the child icon, 4 the minimize button,
				// 2 restore and 1 close.
				if (band is Menubar)
				{
					Menubar mb = band as Menubar;
					if (mb.ShowWindowButtons)
					{
						//Draw Mdi Buttons
						int elements = toolbarsManager.BandDockManager.MenuVisibility;

						// Add Child icon
						if ((elements & 8) != 0)
						{
							// The icon of the parent form's active MDI child is requested at
							// 16x16. DrawImage, unlike DrawImageUnscaled elsewhere, then scales it
							// into MdiIconArea.
							Form frm = toolbarsManager.Parent as Form;
							Form frmActive = frm.ActiveMdiChild;
							Icon ic = new Icon(frmActive.Icon,16,16);
							Image iBmp = ic.ToBitmap();
							if (iBmp != null)
							{
								theGraphics.DrawImage(iBmp, mb.MdiIconArea);
							}
						}
						//Get the Minimize Button's Pressed state
						if ((elements & 4) != 0)
						{
							// rectState places the glyph and rectBorder the two-ring bevel. The
							// button areas are read from band, while the pressed state comes from
							// mb.
							Rectangle rectState = band.MdiMinArea;
							if (mb.State == PaneContentKind.SelectedMdiMin )
							{
								// Pressed glyphs are offset one pixel right and one down compared
								// with unpressed ones. Here that is (2,-1) against (1,-2); restore
								// uses (1,0) against (0,-1), and close (2,0) against (1,-1).
								rectState.Offset(2, -1);
								Rectangle rectBorder = band.MdiMinArea;
								// A pressed button gets a darker outer ring (ControlDarkDark, then
								// ControlLightLight) and a ControlDark/ControlLight inner ring one
								// pixel in.
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
								rectBorder.Inflate(-1, -1);
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLight, 1, SystemColors.ControlLight, 1);
							}
							else 
							{
								rectState.Offset(1, -2);
								Rectangle rectBorder = band.MdiMinArea;
								// An unpressed button gets the same two rings with their color
								// pairs swapped, giving a raised look.
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, 1);
								rectBorder.Inflate(-1, -1);
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlLight, 1, SystemColors.ControlLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							}

							theGraphics.DrawImageUnscaled(Dock.MinimizeImage, rectState);
						}

						//Get the Restore Button's Pressed State
						if ((elements & 2) != 0)
						{
							Rectangle rectState = band.MdiRestoreArea;
							if (mb.State == PaneContentKind.SelectedMdiRestore )
							{
								rectState.Offset(1, 0);
								Rectangle rectBorder = band.MdiRestoreArea;
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
								rectBorder.Inflate(-1, -1);
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLight, 1, SystemColors.ControlLight, 1);

								// Both branches draw the same restore glyph; only the offset and
								// bevel differ.
								theGraphics.DrawImageUnscaled(Dock.MaxRestoreImage, rectState);
							}
							else 
							{
								rectState.Offset(0, -1);
								Rectangle rectBorder = band.MdiRestoreArea;
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, 1);
								rectBorder.Inflate(-1, -1);
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlLight, 1, SystemColors.ControlLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);

								theGraphics.DrawImageUnscaled(Dock.MaxRestoreImage, rectState);
							}
						}

						//Get the Close Button's Pressed state
						if ((elements & 1) != 0)
						{
							Rectangle rectState = band.MdiCloseArea;
							if (mb.State == PaneContentKind.SelectedMdiClose )
							{
								rectState.Offset(2, 0);
								Rectangle rectBorder = band.MdiCloseArea;
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
								rectBorder.Inflate(-1, -1);
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLight, 1, SystemColors.ControlLight, 1);

								theGraphics.DrawImageUnscaled(Dock.CloseImage, rectState);
							}
							else 
							{
								rectState.Offset(1, -1);
								Rectangle rectBorder = band.MdiCloseArea;
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, 1);
								rectBorder.Inflate(-1, -1);
								BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectBorder, SystemColors.ControlLight, 1, SystemColors.ControlLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);

								theGraphics.DrawImageUnscaled(Dock.CloseImage, rectState);
							}
						}
					}
				}
			}

			/// <summary>
			/// Paints a popup band's grab handle from its state. Normal and Hilight fill
			/// GrabHandleArea with HoverColor or HighlightColor, but only for detachable popups.
			/// Tabbed outlines the given rectangle; other states draw nothing.
			/// </summary>
			internal static void DrawPopupGrabHandle(Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager toolbarsManager, bool horizontal)
			{
				//Paint the Grab Handle
				switch (band.State)
				{
					case PaneContentKind.Tabbed:
					{
						rectangle.Inflate(-1,-1);
						theGraphics.DrawRectangle(new Pen(Brushes.Black,2), rectangle);
					}
						break;

					case PaneContentKind.Normal :
						if (band.Detachable)
							theGraphics.FillRectangle(new SolidBrush(toolbarsManager.HoverColor), band.GrabHandleArea);
						break;
					case PaneContentKind.Hilight :   //hilight
						if (band.Detachable)
							theGraphics.FillRectangle(new SolidBrush( toolbarsManager.HighlightColor), band.GrabHandleArea);
						break;
					default :	//do nothing if pressed 
						break;
				}
			}
			
			/// <summary>
			/// Gives every dockable band except a Statusbar a one-pixel raised bevel.
			/// </summary>
			internal static void DrawBandFrame(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager toolbarsManager)
			{
				if (!(band is Statusbar))
					BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
			}
			
			/// <summary>
			/// Fills the whole band rectangle with the manager's BackColor.
			/// </summary>
			internal static void FillBandBackground(Graphics theGraphics, Rectangle rectangle, DockableBand band, UiToolbarManager toolbarsManager)
			{
				theGraphics.FillRectangle(new SolidBrush(toolbarsManager.BackColor), rectangle);
			}

			/// <summary>
			/// Draws a two-ring raised frame around a popup. The outer ring uses ControlLight and
			/// ControlDarkDark; the inner ring, one pixel in, uses ControlLightLight and
			/// ControlDark.
			/// </summary>
			internal static void DrawPopupBandFrame(Graphics theGraphics, Rectangle rectangle, PopupBand band, UiToolbarManager toolbarsManager)
			{
				BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlLight, 1, SystemColors.ControlLight, 1, SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, 1);
				rectangle.Inflate(-1,-1);
				BorderPainter.DrawBevelBorder(theGraphics, (RectangleF)rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
			}
		}
	}
}
