/*
 * Paints toolbar tools, bands and popup menus with GDI+ and WinForms helpers in a flat, bevelled
 * look, and holds the static pixel metrics for band layout. Each painting method takes a Graphics,
 * a target rectangle, the tool or band being drawn and the toolbar manager, and picks colours,
 * images and shapes from the tool's State and the manager's colours and fonts. Most tool methods
 * start with the same gate. When the tool or its parent band is disabled, the manager is in
 * neither customize nor design mode (or the band suppresses layout), and the tool is not in
 * Customize state, the method returns or switches to a disabled rendering. The methods do not call
 * each other; they share only the static metric fields and the bevel helper in BorderPainter.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class ToolbarPainting
	{
		internal partial class BandPainter
		{
			#region Tool border
			/// <summary>
			/// Draws a tool's outline by state: Normal gets window-coloured edge lines, Customize
			/// gets a thick black frame with a light stripe on the leading edge, and every other
			/// state gets a one-pixel solid border in the manager's highlight colour.
			/// </summary>
			internal static void DrawToolBorder(Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool combo, UiToolbarManager ab)
			{
				// A disabled tool gets no border at run time. In customize or design mode it still
				// gets one, unless its band suppresses layout. A tool in Customize state always
				// passes.
				if (!combo.Enabled || !combo.ParentBand.Enabled)
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode || combo.ParentBand.suppressLayout)
						&& combo.State != ToolState.Customize)
					{
						return;
					}
				}

				Pen pen;
				switch (combo.State)
				{
					case ToolState.Normal:
						{
							// Shrinking by one keeps the outline inside the given area, since
							// DrawRectangle covers Width+1 by Height+1 pixels. For a 0,0,20,20
							// area the rectangle is drawn at 1,1 with size 18 and covers pixels 1
							// to 19, and the extra line runs down column 0 from row 1 to row 19.
							rectangle.Height -= 1;
							rectangle.Width -= 1;
							pen = new Pen(SystemColors.Window, 1);
							theGraphics.DrawLine(pen, rectangle.X, rectangle.Y + 1, rectangle.X, rectangle.Bottom);
							theGraphics.DrawRectangle(pen, rectangle.X + 1, rectangle.Y + 1, rectangle.Width - 1, rectangle.Height - 1);
							return;
						}
					case ToolState.Customize:
						{
							// The two-pixel pen is centred on the outline, so the frame spreads
							// half a pixel to each side of the rectangle at X+1, Y+1.
							pen = new Pen(Color.Black, 2);
							theGraphics.DrawRectangle(pen, rectangle.X + 1, rectangle.Y + 1, rectangle.Width - 1, rectangle.Height - 1);
							pen = new Pen(SystemColors.Window, 1);
							// In right-to-left layout the two light lines go on the right edge
							// instead of the left. In both directions they are inset two pixels
							// from the top and the bottom.
							if (ab.RightToLeftInternal)
							{
								theGraphics.DrawLine(pen, rectangle.Right - 1, rectangle.Y + 2, rectangle.Right - 1, rectangle.Bottom - 2);
								theGraphics.DrawLine(pen, rectangle.Right, rectangle.Y + 2, rectangle.Right, rectangle.Bottom - 2);
								return;
							}
							theGraphics.DrawLine(pen, rectangle.X, rectangle.Y + 2, rectangle.X, rectangle.Bottom - 2);
							theGraphics.DrawLine(pen, rectangle.X + 1, rectangle.Y + 2, rectangle.X + 1, rectangle.Bottom - 2);
							return;
						}
				}

				// Raised, Sunken and the other states end up here. ControlPaint.DrawBorder draws
				// inside its rectangle, so the area grows by one pixel first: a 20x20 area becomes
				// 21x21 left-to-right, but 20x21 right-to-left, where the width is left alone.
				if (!ab.RightToLeftInternal)
				{
					rectangle.Width += 1;
				}
				rectangle.Height += 1;
				ControlPaint.DrawBorder(theGraphics, rectangle, ab.HighlightColor, ButtonBorderStyle.Solid);
			}
			#endregion

			#region Constants

			/// <summary>
			/// Pixel metrics read by the band layout and painting code. They are static and not
			/// readonly, so a change made at run time is seen by every reader in the process.
			/// </summary>
			internal static int LayoutMetric01 = 4;
			internal static int LayoutMetric02 = 4;
			internal static int LayoutMetric03 = 2;
			internal static int LayoutMetric04 = 5;
			internal static int LayoutMetric05 = 1;
			internal static int LayoutMetric06 = 11;
			internal static int LayoutMetric07 = 1;
			internal static int EditArrowWidth = 14;
			internal static int EditArrowHeightPadding = 3;
			internal static int EditArrowTopOffset = 0;
			internal static int EditArrowOffset = 1;
			internal static int LayoutMetric12 = 1;
			internal static int LayoutMetric13 = -3;

			internal static int LayoutMetric14 = 24;
			internal static int LayoutMetric15 = 31;
			internal static int LayoutMetric16 = 1;
			internal static int LayoutMetric17 = 4;
			internal static int LayoutMetric18 = 1;
			internal static int LayoutMetric19 = 1;

			internal static int LayoutMetric20 = 22;
			internal static int LayoutMetric21 = 22;

			internal static int LayoutMetric22 = 8;
			internal static int LayoutMetric23 = 20;
			internal static int LayoutMetric24 = 2;

			internal static int LayoutMetric25 = 1;
			internal static int HorizontalSeparatorOffset = 2;
			internal static int LayoutMetric27 = 1;
			internal static int LayoutMetric28 = 1;

			internal static int LayoutMetric29 = 1;
			internal static int LayoutMetric30 = 1;
			internal static int LayoutMetric31 = 1;

			internal static int LayoutMetric32 = 22;
			internal static int LayoutMetric33 = 12;
			internal static int LayoutMetric34 = 20;

			internal static int LayoutMetric35 = 14;
			internal static int LayoutMetric36 = 21;

			internal static int MoreToolsHeight = 12;
			internal static int LayoutMetric38 = 3;
			internal static int LayoutMetric39 = 7;
			internal static int LayoutMetric40 = 2;
			internal static int LayoutMetric41 = 1;

			internal static int HorizontalInset = 1;

			internal static int LayoutMetric43 = 3;
			internal static int LayoutMetric44 = 3;

			internal static int LayoutMetric45 = 6;
			internal static int LayoutMetric46 = 6;
			internal static int ToolSeparatorGap = 4;
			internal static int BandSeparatorGap = 4;
			internal static int LayoutMetric49 = 16;
			internal static int LayoutMetric50 = 17;
			internal static int LayoutMetric51 = 6;

			internal static int LayoutMetric52 = 8;
			internal static int LayoutMetric53 = 8;
			internal static int LayoutMetric54 = 3;
			#endregion
		}

		internal partial class Office2000Painter
		{
			#region Methods

			#region BorderButton
			/// <summary>
			/// Gives the add/remove button a bevel only in Raised, Sunken, SunkenAway and
			/// SubBandDisplayed. Normal and Customize draw nothing. The bevel puts the dark system
			/// colour in the first two colour slots and the light colour in the last two; the
			/// reverse order is used in this class for raised split-popup parts.
			/// </summary>
			internal static void DrawButtonBorder(Graphics theGraphics, System.Drawing.Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager ab)
			{
				// This is the shared disabled gate written as one expression. A disabled button at
				// run time gets no border.
				if ((!button.Enabled || !button.ParentBand.Enabled)
					&& (!ab.CustomizeMode && !ab.DesignTimeMode || button.ParentBand.suppressLayout)
					&& button.State != ToolState.Customize)
					return;

				switch (button.State)
				{
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						{
							ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
							break;
						}
				}
			}
			#endregion

			#region Background
			/// <summary>
			/// Every state listed fills the whole rectangle with the manager's BackColor, so the
			/// switch only skips states that are not listed. Disabled buttons at run time are not
			/// filled.
			/// </summary>
			internal static void FillButtonBackground(Graphics theGraphics, System.Drawing.Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager ab)
			{
				if ((!button.Enabled || !button.ParentBand.Enabled)
					&& (!ab.CustomizeMode && !ab.DesignTimeMode || button.ParentBand.suppressLayout)
						&& button.State != ToolState.Customize)
					return;

				switch (button.State)
				{
					case ToolState.Normal:
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
					case ToolState.Customize:
						{
							theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);
							break;
						}
				}
			}
			#endregion

			#region Small dropdown image
			/// <summary>
			/// Right-aligns the dock's down-arrow image, leaving GripGap plus one pixel before the
			/// right edge, and puts its top at the vertical middle of the rectangle. For a
			/// rectangle at X=0 with width 30 and an image 7 wide, the image starts at 30 - (7 +
			/// GripGap + 1). The tool's state and enabled flag are not consulted.
			/// </summary>
			internal static void DrawDropDownImage(Graphics theGraphics, System.Drawing.Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager ab)
			{
				Image img = Dock.DownArrowImage;
				theGraphics.DrawImageUnscaled(img, rectangle.Right - (img.Width + GripGap + 1), rectangle.Y + rectangle.Height / 2);
			}
			#endregion

			#region Text str
			/// <summary>
			/// Draws the button caption. A disabled button at run time uses DisabledTextColor with
			/// the manager's Font. Normal and Customize use MenuFont. The four active states use
			/// Font and pass true as DrawText's last argument instead of false.
			/// </summary>
			internal static void DrawButtonText(Graphics theGraphics, System.Drawing.Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager ab, bool horizontal)
			{
				if ((!button.Enabled || !button.ParentBand.Enabled)
					&& (!ab.CustomizeMode && !ab.DesignTimeMode || button.ParentBand.suppressLayout)
					&& button.State != ToolState.Customize)
				{
					button.DrawText(rectangle.Location, theGraphics, new Pen(ab.DisabledTextColor, 1), ab.Font, horizontal, false);
					return;
				}

				switch (button.State)
				{
					case ToolState.Normal:
					case ToolState.Customize:
						{
							button.DrawText(rectangle.Location, theGraphics, new Pen(ab.TextColor, 1), ab.MenuFont, horizontal, false);
							break;
						}
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						{
							button.DrawText(rectangle.Location, theGraphics, new Pen(ab.TextColor, 1), ab.Font, horizontal, true);
							break;
						}
				}
			}
			#endregion

			#region SplitButtonDropdownHalf
			/// <summary>
			/// Draws borders for both halves of a split popup tool. It also paints disabled tools
			/// whenever BandDockManager.IsKeyboardNavigating is set.
			/// </summary>
			internal static void DrawSplitPopupBorder(Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool button, UiToolbarManager ab)
			{
				if ((!button.Enabled || !button.ParentBand.Enabled)
							&& (!ab.CustomizeMode && !ab.DesignTimeMode || button.ParentBand.suppressLayout)
							&& button.State != ToolState.Customize
					&& !ab.BandDockManager.IsKeyboardNavigating)
					return;

				// The frame spans the main rectangle plus the drop-down area. Left-to-right it
				// runs from the rectangle's left to the drop-down area's right. Right-to-left it
				// runs from the drop-down area's left to the rectangle's right. Only the Customize
				// case uses it.
				Rectangle frame = Rectangle.Empty;

				if (ab.RightToLeftInternal)
				{
					frame = Rectangle.FromLTRB(button.DropDownArea.Left, rectangle.Top, rectangle.Right, rectangle.Bottom);
				}
				else
				{
					frame = Rectangle.FromLTRB(rectangle.Left, rectangle.Top, button.DropDownArea.Right, rectangle.Bottom);
				}

				switch (button.State)
				{
					case ToolState.Customize:
						{
							// Offsetting by one and shrinking by two keeps the two-pixel black pen
							// inside the combined area. For example, a frame at 0,0 sized 40x22 is
							// drawn at 1,1 sized 38x20.
							frame.Offset(1, 1);
							frame.Height -= 2;
							frame.Width -= 2;
							theGraphics.DrawRectangle(new Pen(Brushes.Black, 2), frame);
							break;
						}
					// Each active state bevels the drop-down area and the main rectangle
					// separately. Sunken puts dark first on the main part and light first on the
					// drop-down. Raised and SunkenAway use light first on both. SubBandDisplayed
					// reverses Sunken. Normal draws nothing.
					case ToolState.Sunken:
						{
							ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, button.DropDownArea, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
							break;
						}
					case ToolState.Raised:
					case ToolState.SunkenAway:
						{
							ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, button.DropDownArea, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							break;
						}
					case ToolState.SubBandDisplayed:
						{
							ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, button.DropDownArea, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
							ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							break;
						}
				}
			}
			#endregion

			#region PopupButton
			/// <summary>
			/// Only a checked tool in Normal state is hatched. The small white checkerboard has a
			/// transparent background, so whatever was painted underneath shows through. Every
			/// other state, and a disabled tool at run time, draws nothing here.
			/// </summary>
			internal static void FillCheckedButtonHatch(Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool button, UiToolbarManager ab)
			{
				if ((!button.Enabled || !button.ParentBand.Enabled)
							&& (!ab.CustomizeMode && !ab.DesignTimeMode || button.ParentBand.suppressLayout)
							&& button.State != ToolState.Customize
							&& !ab.BandDockManager.IsKeyboardNavigating)
					return;

				switch (button.State)
				{
					case ToolState.Normal:
						{
							if (button.Checked)
							{
								theGraphics.FillRectangle(new HatchBrush(HatchStyle.SmallCheckerBoard, Color.White, Color.Transparent), rectangle);
							}
							break;
						}
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
					case ToolState.Customize:
						{
							break;
						}
				}
			}
			#endregion

			#region PopupButton
			/// <summary>
			/// Picks which image to draw. A disabled button at run time shows DisabledImage.
			/// Customize and the other active states show NormalImage. Sunken shows SunkenImage,
			/// and a checked button in Normal state also shows SunkenImage. DrawImageUnscaled uses
			/// only the rectangle's top-left corner and keeps the image's own size.
			/// </summary>
			internal static void DrawButtonImage(Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool button, UiToolbarManager ab)
			{
				if (!button.Enabled || !button.ParentBand.Enabled)
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode || button.ParentBand.suppressLayout)
						&& button.State != ToolState.Customize)
					{
						theGraphics.DrawImageUnscaled(button.DisabledImage, rectangle);
						return;
					}
				}

					switch (button.State)
					{
						case ToolState.Customize:
						{
							theGraphics.DrawImageUnscaled(button.NormalImage, rectangle);
							break;
						}
					case ToolState.Normal:
						{
							if (button.Checked)
							{
								theGraphics.DrawImageUnscaled(button.SunkenImage, rectangle);
							}
							else
							{
								theGraphics.DrawImageUnscaled(button.NormalImage, rectangle);
							}
							break;
						}
						case ToolState.Sunken:
						{
								theGraphics.DrawImageUnscaled(button.SunkenImage, rectangle);
							break;
						}
						case ToolState.Raised:
						case ToolState.SunkenAway:
						case ToolState.SubBandDisplayed:
						{
								theGraphics.DrawImageUnscaled(button.NormalImage, rectangle);
							break;
						}
					}
			}
			#endregion

			#region SplitButtonLeftHalf
			/// <summary>
			/// Fills the split popup's background only in the four active states. Moving X right by
			/// two while cutting the width by two keeps the right edge fixed and leaves the
			/// leftmost two pixels unpainted. For example, X=10 with width 30 becomes X=12 with
			/// width 28, still ending at 40.
			/// </summary>
			internal static void FillSplitPopupBackground(Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool button, UiToolbarManager ab)
			{
				switch (button.State)
				{
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						{
							rectangle.X += 2;
							rectangle.Width -= 2;
							theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);
							break;
						}
					case ToolState.Normal:
					case ToolState.Customize:
						{
							break;
						}
				}
			}
			#endregion

			#region SplitButtonLeftHalf
			/// <summary>
			/// Draws a one-pixel vertical divider down the rectangle's left edge, from Top to
			/// Bottom-1, in the ControlDark colour. Every listed state draws it, and the enabled
			/// flag is not checked.
			/// </summary>
			internal static void DrawSplitPopupSeparator(Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool tool, UiToolbarManager ab)
			{
				switch (tool.State)
				{
					case ToolState.Normal:
					case ToolState.Customize:
						{
							theGraphics.DrawLine(SystemPens.ControlDark, rectangle.X, rectangle.Y, rectangle.X, rectangle.Bottom - 1);
							break;
						}
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						{
							theGraphics.DrawLine(new Pen(SystemColors.ControlDark), rectangle.X, rectangle.Y, rectangle.X, rectangle.Bottom - 1);
							break;
						}
				}
			}
			#endregion

			#region DropDownArrow
			/// <summary>
			/// The brush is TextColor, or DisabledTextColor under the disabled gate. Horizontal
			/// mode fills a downward triangle: top-left, bottom-middle, top-right. For a 0,0,6,4
			/// rectangle that is (0,0), (3,4), (6,0). Vertical mode fills a left-pointing triangle
			/// from the right edge to the left middle.
			/// </summary>
			internal static void DrawDropDownTriangle(Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool button, UiToolbarManager ab, bool horizontal)
			{
				Brush brush = new SolidBrush(ab.TextColor);
				if (!button.Enabled || !button.ParentBand.Enabled)
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode || button.ParentBand.suppressLayout)
							&& button.State != ToolState.Customize)
					{
						brush = new SolidBrush(ab.DisabledTextColor);
					}
				}
				Point[] points = new Point[3];
				if (horizontal)
				{
					points[0].X = rectangle.Left;
					points[0].Y = rectangle.Top;
					points[1].X = rectangle.Left + (rectangle.Width / 2);
					points[1].Y = rectangle.Bottom;
					points[2].X = rectangle.Right;
					points[2].Y = rectangle.Top;
				}
				else
				{
					points[0].X = rectangle.Right;
					points[0].Y = rectangle.Top;
					points[1].X = rectangle.Right;
					points[1].Y = rectangle.Bottom;
					points[2].X = rectangle.Left;
					points[2].Y = rectangle.Top + (rectangle.Height / 2);
				}

				theGraphics.FillPolygon(brush, points);
			}
			#endregion
                    
			#region BasicButton
			/// <summary>
			/// Draws the caption of a basic button. Under the disabled gate it uses
			/// DisabledTextColor and returns. Every listed state uses TextColor, the manager's Font
			/// and false as the last argument.
			/// </summary>
			internal static void DrawToolText(Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool button, UiToolbarManager ab, bool horizontal)
			{
				if (!button.Enabled || !button.ParentBand.Enabled)
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode || button.ParentBand.suppressLayout)
						&& button.State != ToolState.Customize)
					{
						button.DrawText(rectangle.Location, theGraphics, new Pen(ab.DisabledTextColor, 1), ab.Font, horizontal, false);
						return;
					}
				}
				switch (button.State)
				{
					case ToolState.Normal:
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
					case ToolState.Customize:
						{
							button.DrawText(rectangle.Location, theGraphics, new Pen(ab.TextColor, 1), ab.Font, horizontal, false);
							break;
						}
				}
			}
			#endregion

			#region Menu
			/// <summary>
			/// Docked bands are filled with BackColorDark, while popup bands below use BackColor.
			/// </summary>
			internal static void FillBandBackground(Graphics theGraphics, System.Drawing.Rectangle rectangle, Band band, UiToolbarManager ab)
			{
				theGraphics.FillRectangle(new SolidBrush(ab.BackColorDark), rectangle);
			}
			#endregion

			#region Menu popup
			internal static void FillPopupBandBackground(Graphics theGraphics, System.Drawing.Rectangle rectangle, PopupBand band, UiToolbarManager ab)
			{
				theGraphics.FillRectangle(new SolidBrush(ab.BackColor), rectangle);
			}
			#endregion

			#region Menu popup
			/// <summary>
			/// Draws two nested one-pixel bevels: an outer ring in Control and ControlDarkDark,
			/// then, one pixel in, an inner ring in ControlLightLight and ControlDark. For a
			/// 0,0,100,50 popup the inner ring is drawn at 1,1 sized 98x48.
			/// </summary>
			internal static void DrawPopupBandBorder(Graphics theGraphics, System.Drawing.Rectangle rectangle, PopupBand band, UiToolbarManager ab)
			{
				ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.Control, 1, SystemColors.Control, 1, SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, 1);
				rectangle.Inflate(-1, -1);
				ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
			}
			#endregion

			#region Menu popup
			/// <summary>
			/// A menu that is not showing its full item list gets its more-tools area. The fill and
			/// bevel appear only when the menu's own State is Raised or SubBandDisplayed; the image
			/// is drawn either way. In scroll mode, an arrow is drawn in each scroll area that is
			/// not empty.
			/// </summary>
			internal static void DrawPopupMenuScrollArea(Graphics theGraphics, System.Drawing.Rectangle rectangle, PopupMenu band, UiToolbarManager ab)
			{
				if (!band.FullMenu)
				{
					if (band.State == PaneContentKind.Raised || band.State == PaneContentKind.SubBandDisplayed)
					{
						theGraphics.FillRectangle(new SolidBrush(ab.BackColorDark), band.MoreToolsArea);
						ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, band.MoreToolsArea, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
					}
					// Centres the image horizontally and places it two pixels below the area's
					// top. For an area at X=0 with width 30 and an image 8 wide, it is drawn at x
					// = 15 - 4 = 11.
					theGraphics.DrawImageUnscaled(Dock.LeftMoreToolsImage, band.MoreToolsArea.X + band.MoreToolsArea.Width / 2 - Dock.LeftMoreToolsImage.Width / 2, band.MoreToolsArea.Y + 2, Dock.LeftMoreToolsImage.Width, Dock.LeftMoreToolsImage.Height);
				}
				if (band.ScrollMode)
				{
					Brush textbrush = new SolidBrush(ab.TextColor);
					Point[] points = new Point[3];
					System.Drawing.Rectangle r = System.Drawing.Rectangle.Empty;
					// The down arrow has its tip at the bottom. For a scroll area at X=0 with
					// width 20, so centre 10, its points are (7, Top+10), (14, Top+10) and (10,
					// Top+14).
					if (!band.ScrollDownArea.IsEmpty)
					{
						r = band.ScrollDownArea;
						points[0].X = r.Left + (r.Width / 2) - 3;
						points[0].Y = r.Top + 10;
						points[1].X = r.Left + (r.Width / 2) + 4;
						points[1].Y = r.Top + 10;
						points[2].X = r.Left + (r.Width / 2);
						points[2].Y = r.Top + 14;
						theGraphics.FillPolygon(textbrush, points);
					}
					// The up arrow reuses the point array with its tip at the top: base at Top+14
					// from centre-4 to centre+4, tip at (centre, Top+9).
					if (!band.ScrollUpArea.IsEmpty)
					{
						r = band.ScrollUpArea;
						points[0].X = r.Left + (r.Width / 2) - 4;
						points[0].Y = r.Top + 14;
						points[1].X = r.Left + (r.Width / 2) + 4;
						points[1].Y = r.Top + 14;
						points[2].X = r.Left + (r.Width / 2);
						points[2].Y = r.Top + 9;
						theGraphics.FillPolygon(textbrush, points);
					}
				}
			}
			#endregion

			#region Menu popup liner
			/// <summary>
			/// Draws a two-pixel separator: two adjacent one-pixel lines placed BorderOffsetY above
			/// the tool's BorderArea and inset by BorderInsetX at both ends. The lower line is
			/// always ControlLightLight.
			/// </summary>
			internal static void DrawMenuSeparator(Graphics theGraphics, Tool tool, UiToolbarManager ab)
			{
				System.Drawing.Point lineStart = System.Drawing.Point.Empty;
				System.Drawing.Point lineEnd = System.Drawing.Point.Empty;

				lineStart.Y = tool.BorderArea.Y - BorderOffsetY;
				lineStart.X = tool.BorderArea.X + BorderInsetX;
				lineEnd.Y = lineStart.Y;
				lineEnd.X = tool.BorderArea.Right - BorderInsetX;

				// With adaptive menus on and the tool's AdaptiveUICounter at or below zero, the
				// upper line uses Control instead of ControlDark.
				if (ab.AdaptiveMenus && tool.AdaptiveUICounter <= 0)
				{
					theGraphics.DrawLine(new Pen(SystemColors.Control), lineStart, lineEnd);
					lineStart.Y += 1;
					lineEnd.Y += 1;
					theGraphics.DrawLine(new Pen(SystemColors.ControlLightLight), lineStart, lineEnd);
					return;
				}
				theGraphics.DrawLine(new Pen(SystemColors.ControlDark), lineStart, lineEnd);
				lineStart.Y += 1;
				lineEnd.Y += 1;
				theGraphics.DrawLine(new Pen(SystemColors.ControlLightLight), lineStart, lineEnd);
			}
			#endregion

			#region CheckArea
			/// <summary>
			/// Customize draws a two-pixel black frame on the full rectangle. The active states
			/// first draw a BackColor ring one pixel inside, then restore the size and bevel the
			/// outer ring with dark first. Normal draws nothing, and neither does a disabled tool
			/// at run time.
			/// </summary>
			internal static void DrawToolFrame(Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool control, UiToolbarManager ab)
			{
				if (!control.Enabled || !control.ParentBand.Enabled)
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode || control.ParentBand.suppressLayout)
						&& control.State != ToolState.Customize)
					{
						return;
					}
				}

				switch (control.State)
				{
					case ToolState.Customize:
						{
							theGraphics.DrawRectangle(new Pen(Color.Black, 2), rectangle);
							break;
						}
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						{
					        rectangle.Inflate(-1, -1);
					        ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, ab.BackColor, 1, ab.BackColor, 1, ab.BackColor, 1, ab.BackColor, 1);
					        rectangle.Inflate(1, 1);
					        ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
							break;
						}
					case ToolState.Normal:
						{
							break;
						}
				}
		}
			#endregion

			#region Item
			/// <summary>
			/// Fills the whole rectangle with the Control system colour under the disabled gate,
			/// and with the Window colour in every other case.
			/// </summary>
			internal static void FillToolBackground(Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool control, UiToolbarManager ab)
			{
				if (!control.Enabled || !control.ParentBand.Enabled)
				{
					if ((!ab.CustomizeMode && !ab.DesignTimeMode || control.ParentBand.suppressLayout)
						&& control.State != ToolState.Customize)
					{
                        theGraphics.FillRectangle(SystemBrushes.Control, rectangle);
						return;
					}
				}
				theGraphics.FillRectangle(SystemBrushes.Window, rectangle);
			}
			#endregion

			#region PopupVis
			/// <summary>
			/// The tool must be an EditTool, because each cast below would throw otherwise. Empty
			/// text draws nothing. The text is drawn with the text box's own font and fore colour,
			/// not the manager's.
			/// </summary>
			internal static void DrawEditToolText(Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool control, UiToolbarManager ab)
			{
				string text = ((EditTool)control).TextBoxControl.Text;
				if (text.Length > 0)
				{
					// The constructor copies the shared GenericTypographic format, so changing
					// flags and alignment here leaves the shared one untouched. Assigning NoWrap
					// replaces the copied flags rather than adding to them.
					StringFormat format = new StringFormat(StringFormat.GenericTypographic);
					format.FormatFlags = StringFormatFlags.NoWrap;
					if (ab.RightToLeftInternal)
						format.Alignment = StringAlignment.Far;
                    
                    if (!control.Enabled || !control.ParentBand.Enabled)
					{
						if ((!ab.CustomizeMode && !ab.DesignTimeMode || control.ParentBand.suppressLayout)
							&& control.State != ToolState.Customize)
						{
							theGraphics.DrawString(text, ((EditTool)control).TextBoxControl.Font, new SolidBrush(((EditTool)control).TextBoxControl.ForeColor), rectangle, format);
							return;
						}
					}
					theGraphics.DrawString(text, ((EditTool)control).TextBoxControl.Font, new SolidBrush(((EditTool)control).TextBoxControl.ForeColor), rectangle, format);
				}
			}
			#endregion

			#region PopupButton
			/// <summary>
			/// Only Customize state draws anything: a two-pixel black frame, offset by one and
			/// shrunk by one. For example, a 0,0,100,20 item is framed at 1,1 sized 99x19. The
			/// disabled gate also lets an item through while keyboard navigation is active.
			/// </summary>
			internal static void DrawMenuItemBorder(Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool menuItem, UiToolbarManager ab)
			{
				if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
				{
					if (ab.CustomizeMode == false && ab.DesignTimeMode == false || menuItem.ParentBand.suppressLayout)
					{
						if (menuItem.State != ToolState.Customize &&
						   !ab.BandDockManager.IsKeyboardNavigating)
							return;
					}
				}
								
				switch (menuItem.State)
				{
					case ToolState.Customize:
						{
							rectangle.Offset(1, 1);
							rectangle.Height -= 1;
							rectangle.Width -= 1;
							theGraphics.DrawRectangle(new Pen(Brushes.Black, 2), rectangle);
							break;
						}
				}
			}
			#endregion

			#region PopupButton
			/// <summary>
			/// Uses the passed bChecked flag rather than the tool's own Checked. A checked item, or
			/// a disabled checked item at run time, gets a bevel with dark first. An unchecked item
			/// in an active state gets a bevel with light first. Customize and unchecked Normal
			/// draw nothing.
			/// </summary>
			internal static void DrawCheckedMenuBorder(Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager ab, bool bChecked)
			{
				if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
				{
					if (ab.CustomizeMode == false && ab.DesignTimeMode == false || menuItem.ParentBand.suppressLayout)
					{
						if (menuItem.State != ToolState.Customize)
						{
							if (bChecked)
							{
								ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
							}
							return;
						}
					}
				}

				switch (menuItem.State)
				{
					case ToolState.Normal:
						{
							if (bChecked)
							{
								ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
							}
							break;
						}
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						{
							if (bChecked)
							{
								ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
								return;
							}
							ToolbarPainting.BorderPainter.DrawBevelBorder(theGraphics, rectangle, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							break;
						}
					case ToolState.Customize:
						{
							break;
						}
				}
			}

			#endregion

			#region PopupButton
			internal static void FillMenuItemHighlight(Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool menuItem, UiToolbarManager ab)
			{
				// hasImageColumn is true when the item has an image, or is checked but is not a popup
				// button.
				bool hasCheckColumn = menuItem.ParentBand is PopupMenu && ((PopupMenu)menuItem.ParentBand).hasCheckTools;
				// The two casts below rely on these tests: ButtonTool is cast only once
				// hasImageColumn is true, and PopupButtonTool only once isPopupButton is true.
				bool isPopupButton = menuItem is PopupButtonTool;
				bool hasImageColumn = menuItem is ButtonTool && (((ButtonTool)menuItem).NormalImage != null || menuItem.Checked && !isPopupButton);

				// A disabled item at run time is never highlighted. While keyboard navigation is
				// active and the item is not Normal, it is filled with PopupBackColor instead.
				if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
				{
					if (!ab.CustomizeMode && !ab.DesignTimeMode || menuItem.ParentBand.suppressLayout)
					{
						if (menuItem.State != ToolState.Customize)
						{
							if (ab.BandDockManager.IsKeyboardNavigating && menuItem.State != ToolState.Normal)
							{
								theGraphics.FillRectangle(new SolidBrush(ab.PopupBackColor), rectangle);
							}
							return;
						}
					}
				}

				switch (menuItem.State)
				{
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
						// In a menu with a check column, a button that is not a popup is
						// highlighted across its full width. A popup button with an image skips
						// the image column plus HighlightExtraWidth, always from the left, and an
						// unchecked one also fills its ImageBounds.
						if (hasCheckColumn)
						{
							if (isPopupButton)
							{
								if (hasImageColumn)
								{
									int width = ((ButtonTool)menuItem).ImageBorderArea.Width + HighlightWidth + FocusWidth;
									width += HighlightExtraWidth;
									rectangle.Width -= width;
									rectangle.X += width;
								}
									
								if (!menuItem.Checked)
								{
									System.Drawing.Rectangle a = ((PopupButtonTool)menuItem).ImageBounds;
									theGraphics.FillRectangle(new SolidBrush(ab.HighlightColor), a);
								}
							}
						}
						else if (hasImageColumn)
						{
							// Without a check column, the image column is cut off the highlight.
							// If the three widths add up to 30, a 0,0,200 row becomes X=30 with
							// width 170 left-to-right. Right-to-left it stays at X=0 with width
							// 170, leaving the column on the right.
							int imageColumnWidth = ((ButtonTool)menuItem).ImageBorderArea.Width + HighlightWidth + FocusWidth;
							rectangle.Width -= imageColumnWidth;
							if (!ab.RightToLeftInternal)
							{
								rectangle.X += imageColumnWidth;
							}
						}
						theGraphics.FillRectangle(new SolidBrush(ab.HighlightColor), rectangle);
						break;
					case ToolState.Normal:
					case ToolState.Customize:
						break;
				}
			}
			#endregion

		#region PopupButton
		/// <summary>
		/// Like FillCheckedButtonHatch, but it reads the passed bChecked flag, and under the
		/// disabled gate it still hatches a checked item before returning. Active states and
		/// Customize draw nothing.
		/// </summary>
		internal static void FillCheckedMenuItemHatch(Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager ab, bool bChecked)
		{
			if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
			{
				if (ab.CustomizeMode == false && ab.DesignTimeMode == false || menuItem.ParentBand.suppressLayout)
				{
					if (menuItem.State != ToolState.Customize)
					{
						if (bChecked)
						{
							theGraphics.FillRectangle(new HatchBrush(HatchStyle.SmallCheckerBoard, Color.White, Color.Transparent), rectangle);
						}
						return;
					}
				}
			}

			switch (menuItem.State)
			{
				case ToolState.Normal:
					if (bChecked)
					{
						theGraphics.FillRectangle(new HatchBrush(HatchStyle.SmallCheckerBoard, Color.White, Color.Transparent), rectangle);
					}
					break;
				case ToolState.Raised:
				case ToolState.Sunken:
				case ToolState.SunkenAway:
				case ToolState.SubBandDisplayed:
				{
				}
				break;
				case ToolState.Customize:
					break;
			}
		}
		#endregion
        #endregion Methods
    }
}
}
