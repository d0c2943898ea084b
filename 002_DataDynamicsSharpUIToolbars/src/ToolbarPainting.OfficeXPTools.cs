/*
 * Paints toolbar tools, popup menu items and popup bands in a flat style. Each static BandPainter
 * method gets a Graphics, a target rectangle, the tool or band, and the UiToolbarManager, which
 * supplies every color, font and mode flag used here. Most methods first run the same "effectively
 * disabled" test: the tool or its parent band is disabled, and either no customize or design mode
 * is active or the band has suppressLayout set. They then switch on the tool's ToolState to pick a
 * brush, pen or pre-rendered image. Each call paints over whatever is already in the rectangle, so
 * the order in which a caller invokes the background, border, image and text methods decides what
 * stays visible.
 */
namespace DataDynamics.SharpUI.Toolbars
{
internal partial class ToolbarPainting
{
internal partial class BandPainter
{
/// <summary>
/// Fills the split button's background. In left-to-right layout the filled region runs from the
/// rectangle's left edge to the drop-down area's right edge; in right-to-left layout it runs from
/// the drop-down area's left edge to the rectangle's right edge. For example, with a rectangle
/// spanning X 0..40 and a drop-down area at X 28..40 in left-to-right layout, the region is X 0..40
/// at the rectangle's full height.
/// </summary>
internal static void DrawSplitPopupBackground(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool button, UiToolbarManager manager)
{
// The method returns early only when all four conditions hold. So a disabled split button is still
// highlighted while the dock manager reports keyboard navigation, and it is always painted in the
// Customize state.
if ((!button.Enabled || !button.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout) && button.State != ToolState.Customize && !manager.BandDockManager.IsKeyboardNavigating) return;
System.Drawing.Rectangle region = System.Drawing.Rectangle.Empty;
if (manager.RightToLeftInternal)
{
region = System.Drawing.Rectangle.FromLTRB(button.DropDownArea.Left, rectangle.Top, rectangle.Right, rectangle.Bottom);
}
else
{
region = System.Drawing.Rectangle.FromLTRB(rectangle.Left, rectangle.Top, button.DropDownArea.Right, rectangle.Bottom);
}
// Normal and Customize states paint nothing here.
switch (button.State)
{
case ToolState.SubBandDisplayed:
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.BackColor), region);
break;
}

case ToolState.Sunken:
case ToolState.SunkenAway:
{
// The pressed fill covers the whole rectangle first. The drop-down area is then repainted in the
// hover color, so the arrow part stays visually separate; swapping these two fills would hide that
// distinction.
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PressedColor), rectangle);
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.HoverColor), button.DropDownArea);
break;
}

case ToolState.Raised:
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.HoverColor), region);
break;
}
}
}
internal static void DrawSplitPopupImage(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool button, UiToolbarManager manager)
{
// A disabled button draws its DisabledImage unscaled at the rectangle's top-left corner. The
// Customize state skips this and falls through to the normal image choice.
if ((!button.Enabled || !button.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout))
{
if (button.State != ToolState.Customize)
{
theGraphics.DrawImageUnscaled(button.DisabledImage, rectangle);
return;
}
}
switch (button.State)
{
case ToolState.Normal:
case ToolState.Customize:
{
theGraphics.DrawImageUnscaled(button.NormalImage, rectangle);
break;
}

case ToolState.Sunken:
case ToolState.SunkenAway:
{
theGraphics.DrawImageUnscaled(button.SunkenImage, rectangle);
break;
}

case ToolState.Raised:
case ToolState.SubBandDisplayed:
{
theGraphics.DrawImageUnscaled(button.HoverImage, rectangle);
break;
}
}
}
/// <summary>
/// Fills a three-point triangle in the text color, or in the disabled text color when the tool is
/// effectively disabled. With horizontal set, the triangle points down. For a rectangle at (10,5)
/// of size 6x3 the points are (10,5), (13,8) and (16,5). Otherwise the triangle points left, with
/// its tip at the left edge's vertical midpoint.
/// </summary>
internal static void DrawArrowGlyph(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool button, UiToolbarManager manager, bool horizontal)
{
System.Drawing.Brush brush = new System.Drawing.SolidBrush(manager.TextColor);
if ((!button.Enabled || !button.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout))
{
if (button.State != ToolState.Customize)
{
brush = new System.Drawing.SolidBrush(manager.DisabledTextColor);
}
}
System.Drawing.Point[] points = new System.Drawing.Point[3];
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
/// <summary>
/// A disabled caption is drawn with the disabled text color and the menu font. Every state listed
/// in the switch uses the normal text color. A state not listed draws no text at all.
/// </summary>
internal static void DrawSplitPopupCaption(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool button, UiToolbarManager manager, bool horizontal)
{
if ((!button.Enabled || !button.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout))
{
if (button.State != ToolState.Customize)
{
button.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.DisabledTextColor, 1), manager.MenuFont, horizontal, false);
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
button.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.TextColor, 1), manager.MenuFont, horizontal, false);
break;
}
}
}
/// <summary>
/// Width and Height are reduced by one because a one-pixel DrawRectangle outline covers width+1 by
/// height+1 pixels. The shrink keeps the right and bottom edges inside the tool's area.
/// </summary>
internal static void DrawButtonBorder(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool tool, UiToolbarManager manager)
{
rectangle.Width = rectangle.Width - 1;
rectangle.Height = rectangle.Height - 1;
if ((!tool.Enabled || !tool.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || tool.ParentBand.suppressLayout))
{
if (tool.State != ToolState.Customize) return;
}
switch (tool.State)
{
case ToolState.Customize:
{
// The Customize outline uses a two-pixel black pen. Moving the rectangle in one pixel and
// shrinking it again keeps that thicker outline within the original bounds.
rectangle.Offset(1, 1);
rectangle.Height -= 1;
rectangle.Width -= 1;
theGraphics.DrawRectangle(new System.Drawing.Pen(System.Drawing.Brushes.Black, 2), rectangle);
break;
}

case ToolState.Normal:
{
// In the Normal state, only a checked button gets the highlight outline.
if (tool.Checked)
{
theGraphics.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(manager.HighlightColor), 1), rectangle);
}

break;
}

case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
{
theGraphics.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(manager.HighlightColor), 1), rectangle);
break;
}

// While the tool's sub band is open, the outline uses the toolbar back color instead of the
// highlight color.
case ToolState.SubBandDisplayed:
{
theGraphics.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(manager.ToolbarBackColor), 1), rectangle);
break;
}
}
}
/// <summary>
/// Fills the button's face. A checked button at rest gets CheckedColor. A Sunken button always gets
/// PressedColor. Raised and SunkenAway get PressedColor when checked and HoverColor otherwise. The
/// return and the break in that case end the method the same way.
/// </summary>
internal static void DrawButtonCheckedFill(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool tool, UiToolbarManager manager)
{
if ((!tool.Enabled || !tool.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || tool.ParentBand.suppressLayout))
{
if (tool.State != ToolState.Customize) return;
}
switch (tool.State)
{
case ToolState.Normal:
{
if (tool.Checked)
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.CheckedColor), rectangle);
}

break;
}

case ToolState.Sunken:
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PressedColor), rectangle);
break;
}

case ToolState.Raised:
case ToolState.SunkenAway:
{
if (tool.Checked)
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PressedColor), rectangle);
return;
}

theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.HoverColor), rectangle);
break;
}
}
}
/// <summary>
/// Applies the same four-part early exit as the split popup background, so keyboard navigation
/// still outlines disabled menu items. Normal state draws no border.
/// </summary>
internal static void DrawMenuItemBorder(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool menuItem, UiToolbarManager manager)
{
rectangle.Width = rectangle.Width - 1;
rectangle.Height = rectangle.Height - 1;
if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || menuItem.ParentBand.suppressLayout) && menuItem.State != ToolState.Customize && !manager.BandDockManager.IsKeyboardNavigating) return;
switch (menuItem.State)
{
case ToolState.Customize:
{
rectangle.Offset(1, 1);
rectangle.Height -= 1;
rectangle.Width -= 1;
theGraphics.DrawRectangle(new System.Drawing.Pen(System.Drawing.Brushes.Black, 2), rectangle);
break;
}

case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
case ToolState.SubBandDisplayed:
{
theGraphics.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(manager.HighlightColor), 1), rectangle);
break;
}
}
}
/// <summary>
/// The outline depends on the bChecked argument rather than the tool's own Checked property. A
/// disabled item that is checked still gets the highlight outline. A Customize-state item that is
/// not disabled matches no case and draws nothing.
/// </summary>
internal static void DrawButtonCheckedBorder(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager, bool bChecked)
{
rectangle.Width = rectangle.Width - 1;
rectangle.Height = rectangle.Height - 1;
if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || menuItem.ParentBand.suppressLayout))
{
if (menuItem.State != ToolState.Customize)
{
if (bChecked)
{
theGraphics.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(manager.HighlightColor), 1), rectangle);
}

return;
}
}
switch (menuItem.State)
{
case ToolState.Normal:
case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
case ToolState.SubBandDisplayed:
{
if (bChecked)
{
theGraphics.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(manager.HighlightColor), 1), rectangle);
}

break;
}
}
}
/// <summary>
/// Fills the hover background for active menu items.
/// </summary>
internal static void DrawToolPopupBackground(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool menuItem, UiToolbarManager manager)
{
if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || menuItem.ParentBand.suppressLayout))
{
if (menuItem.State != ToolState.Customize)
{
// For a disabled item, nothing is painted except during keyboard navigation in a non-Normal state.
// In that case the plain popup color is filled, so the disabled item does not look highlighted.
if (manager.BandDockManager.IsKeyboardNavigating && menuItem.State != ToolState.Normal)
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PopupBackColor), rectangle);
}

return;
}
}
switch (menuItem.State)
{
case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
case ToolState.SubBandDisplayed:
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.HoverColor), rectangle);
break;
}
}
}
/// <summary>
/// Only checked items get a fill here. It is CheckedColor when the item is disabled or at rest, and
/// PressedColor in the Raised, Sunken, SunkenAway and SubBandDisplayed states.
/// </summary>
internal static void DrawButtonCheckedBackground(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager, bool bChecked)
{
if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || menuItem.ParentBand.suppressLayout))
{
if (menuItem.State != ToolState.Customize)
{
if (bChecked)
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.CheckedColor), rectangle);
}

return;
}
}
switch (menuItem.State)
{
case ToolState.Normal:
{
if (bChecked)
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.CheckedColor), rectangle);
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
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PressedColor), rectangle);
}

break;
}
}
}
internal static void DrawButtonImage(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager, bool bChecked)
{
// A missing FadedImage triggers one RefreshImages call. If FadedImage is still null afterwards, no
// image is drawn at all, even a disabled one.
if (menuItem.FadedImage == null)
{
menuItem.RefreshImages();
if (menuItem.FadedImage == null) return;
}
if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || menuItem.ParentBand.suppressLayout))
{
if (menuItem.State != ToolState.Customize)
{
theGraphics.DrawImageUnscaled(menuItem.DisabledImage, rectangle);
return;
}
}
// Unchecked items show the faded image at rest and the hover image when active. Checked items show
// the normal image in both cases. Customize always uses the faded image.
switch (menuItem.State)
{
case ToolState.Customize:
{
theGraphics.DrawImageUnscaled(menuItem.FadedImage, rectangle);
break;
}

case ToolState.Normal:
{
if (bChecked)
{
theGraphics.DrawImageUnscaled(menuItem.NormalImage, rectangle);
}
else
{
theGraphics.DrawImageUnscaled(menuItem.FadedImage, rectangle);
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
theGraphics.DrawImageUnscaled(menuItem.NormalImage, rectangle);
}
else
{
theGraphics.DrawImageUnscaled(menuItem.HoverImage, rectangle);
}

break;
}
}
}
/// <summary>
/// Draws a sideways triangle whose direction follows the manager's layout. In left-to-right layout
/// it points right. For a rectangle at (0,0) of size 4x8 the points are (0,0), (0,8) and (4,4). In
/// right-to-left layout the points are mirrored and the triangle points left.
/// </summary>
internal static void DrawArrowGlyphRightToLeft(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool button, UiToolbarManager manager)
{
System.Drawing.Brush brush = new System.Drawing.SolidBrush(manager.TextColor);
if ((!button.Enabled || !button.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout))
{
if (button.State != ToolState.Customize)
{
brush = new System.Drawing.SolidBrush(manager.DisabledTextColor);
}
}
System.Drawing.Point[] points = new System.Drawing.Point[3];
if (manager.RightToLeftInternal)
{
points[0].X = rectangle.Right;
points[0].Y = rectangle.Top;
points[1].X = rectangle.Right;
points[1].Y = rectangle.Bottom;
points[2].X = rectangle.Left;
points[2].Y = rectangle.Top + (rectangle.Height / 2);
}
else
{
points[0].X = rectangle.Left;
points[0].Y = rectangle.Top;
points[1].X = rectangle.Left;
points[1].Y = rectangle.Bottom;
points[2].X = rectangle.Right;
points[2].Y = rectangle.Top + (rectangle.Height / 2);
}
theGraphics.FillPolygon(brush, points);
}
/// <summary>
/// Centers the shared check-mark image in the rectangle, whatever the tool's state. For a width of
/// 16 and an image width of 8, X is rectangle.X + 4. Integer division drops odd remainders, and an
/// image larger than the rectangle gets a negative offset and spills past it.
/// </summary>
internal static void DrawCenteredGlyph(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager)
{
theGraphics.DrawImageUnscaled(Dock.CheckMarkImage, rectangle.X + ((rectangle.Width - Dock.CheckMarkImage.Width) / 2), rectangle.Y + ((rectangle.Height - Dock.CheckMarkImage.Height) / 2));
}
internal static void DrawMenuItemText(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Tool menuItem, UiToolbarManager manager, bool horizontal)
{
// A ButtonTool marked as DefaultItem is drawn with a bold copy of the menu font. All other tools
// use the menu font as it is.
System.Drawing.Font font = manager.MenuFont;
if (menuItem is ButtonTool && ((ButtonTool)menuItem).DefaultItem)
{
font = new System.Drawing.Font(manager.MenuFont, manager.MenuFont.Style | System.Drawing.FontStyle.Bold);
}

if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || menuItem.ParentBand.suppressLayout))
{
if (menuItem.State != ToolState.Customize)
{
menuItem.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.DisabledTextColor, 1), font, horizontal, false);
return;
}
}
switch (menuItem.State)
{
case ToolState.Normal:
case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
case ToolState.SubBandDisplayed:
case ToolState.Customize:
{
menuItem.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.TextColor, 1), font, horizontal, false);
break;
}
}
}
/// <summary>
/// Draws the shortcut string with the same disabled and normal colors as the item text, and in bold
/// for a default item.
/// </summary>
internal static void DrawShortcutText(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ButtonTool menuItem, UiToolbarManager manager, string shortcut)
{
System.Drawing.Font font = manager.MenuFont;
if (menuItem.DefaultItem)
{
font = new System.Drawing.Font(manager.MenuFont, manager.MenuFont.Style | System.Drawing.FontStyle.Bold);
}

// The StringFormat is copied from GenericTypographic, which drops GDI+'s default padding. Any
// later change then stays local to this call.
System.Drawing.StringFormat format = new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic);
if ((!menuItem.Enabled || !menuItem.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || menuItem.ParentBand.suppressLayout))
{
if (menuItem.State != ToolState.Customize)
{
theGraphics.DrawString(shortcut, font, new System.Drawing.SolidBrush(manager.DisabledTextColor), rectangle.Location, format);
return;
}
}
switch (menuItem.State)
{
case ToolState.Normal:
case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
case ToolState.SubBandDisplayed:
case ToolState.Customize:
{
theGraphics.DrawString(shortcut, font, new System.Drawing.SolidBrush(manager.TextColor), rectangle.Location, format);
break;
}
}
}
/// <summary>
/// Fills the drop-down part of an active split button with the pressed color. Two pixels next to
/// the main button stay unfilled. In left-to-right layout the rectangle moves right by two, so a
/// rectangle at X 30 with width 12 becomes X 32 with width 10. In right-to-left layout only the
/// width is cut, which trims the right side. No disabled check is made here.
/// </summary>
internal static void DrawSplitPopupPressed(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool tool, UiToolbarManager manager)
{
switch (tool.State)
{
case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
case ToolState.SubBandDisplayed:
{
if (manager.RightToLeftInternal)
{
rectangle.Width -= 2;
}
else
{
rectangle.X += 2;
rectangle.Width -= 2;
}

theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PressedColor), rectangle);
break;
}
}
}
/// <summary>
/// Draws the one-pixel vertical divider between the button and its drop-down part. In right-to-left
/// layout it sits at Right - 1, otherwise at X. It runs to Bottom - 1 so it stays inside the
/// rectangle. Normal and Customize use the system dark control pen; active states use the highlight
/// color.
/// </summary>
internal static void DrawSplitSeparator(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, SplitPopupTool tool, UiToolbarManager manager)
{
if (manager.RightToLeftInternal)
{
switch (tool.State)
{
case ToolState.Normal:
case ToolState.Customize:
{
theGraphics.DrawLine(System.Drawing.SystemPens.ControlDark, rectangle.Right - 1, rectangle.Y, rectangle.Right - 1, rectangle.Bottom - 1);
break;
}

case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
case ToolState.SubBandDisplayed:
{
theGraphics.DrawLine(new System.Drawing.Pen(manager.HighlightColor), rectangle.Right - 1, rectangle.Y, rectangle.Right - 1, rectangle.Bottom - 1);
break;
}
}
}
else
{
switch (tool.State)
{
case ToolState.Normal:
case ToolState.Customize:
{
theGraphics.DrawLine(System.Drawing.SystemPens.ControlDark, rectangle.X, rectangle.Y, rectangle.X, rectangle.Bottom - 1);
break;
}

case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
case ToolState.SubBandDisplayed:
{
theGraphics.DrawLine(new System.Drawing.Pen(manager.HighlightColor), rectangle.X, rectangle.Y, rectangle.X, rectangle.Bottom - 1);
break;
}
}
}
}
/// <summary>
/// Unlike the other text methods, static text uses manager.Font instead of the menu font. A
/// non-horizontal layout sets DirectionVertical, which turns the text sideways. The brush is
/// disposed once the text is drawn.
/// </summary>
internal static void DrawStaticText(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, StaticTool tool, UiToolbarManager manager, bool horizontal)
{
System.Drawing.Brush brush;
if ((!tool.Enabled || !tool.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || tool.ParentBand.suppressLayout) && tool.State != ToolState.Customize)
{
brush = new System.Drawing.SolidBrush(manager.DisabledTextColor);
}
else
{
brush = new System.Drawing.SolidBrush(manager.TextColor);
}

System.Drawing.StringFormat format = new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic);
if (!horizontal)
{
format.FormatFlags = System.Drawing.StringFormatFlags.DirectionVertical;
theGraphics.DrawString(tool.Text, manager.Font, brush, rectangle.Location, format);
}
else
{
theGraphics.DrawString(tool.Text, manager.Font, brush, rectangle.Location, format);
}

brush.Dispose();
}
/// <summary>
/// Outlines the add/remove-buttons tool only when it is active. While its popup is open, the
/// outline uses the popup border color, so it matches the popup's own frame.
/// </summary>
internal static void DrawToolBorder(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager manager)
{
rectangle.Width = rectangle.Width - 1;
rectangle.Height = rectangle.Height - 1;
if ((!button.Enabled || !button.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout))
{
if (button.State != ToolState.Customize) return;
}
switch (button.State)
{
case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
{
theGraphics.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(manager.HighlightColor), 1), rectangle);
break;
}

case ToolState.SubBandDisplayed:
{
theGraphics.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(manager.PopupBorderColor), 1), rectangle);
break;
}
}
}
/// <summary>
/// While the popup is open the tool is filled with BackColor; the Raised, Sunken and SunkenAway
/// states use PressedColor. Normal and Customize leave it unfilled.
/// </summary>
internal static void DrawToolFill(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager manager)
{
if ((!button.Enabled || !button.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout))
{
if (button.State != ToolState.Customize) return;
}
switch (button.State)
{
case ToolState.SubBandDisplayed:
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.BackColor), rectangle);
break;
}

case ToolState.Raised:
case ToolState.Sunken:
case ToolState.SunkenAway:
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PressedColor), rectangle);
break;
}
}
}
/// <summary>
/// Places the down-arrow image right-aligned, with a LayoutMetric04 gap to the right edge. Its top
/// edge sits at the rectangle's vertical midpoint, not centered on it.
/// </summary>
internal static void DrawTrailingImage(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager manager)
{
System.Drawing.Image iVisualIndicator = Dock.DownArrowImage;
theGraphics.DrawImageUnscaled(iVisualIndicator, rectangle.Right - (iVisualIndicator.Width + LayoutMetric04), rectangle.Y + (rectangle.Height / 2));
}
/// <summary>
/// Draws the add/remove tool's label with manager.Font, in the disabled text color when effectively
/// disabled.
/// </summary>
internal static void DrawButtonLabel(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager manager, bool horizontal)
{
if ((!button.Enabled || !button.ParentBand.Enabled) && (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout))
{
if (button.State != ToolState.Customize)
{
button.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.DisabledTextColor, 1), manager.Font, horizontal, false);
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
button.DrawText(rectangle.Location, theGraphics, new System.Drawing.Pen(manager.TextColor, 1), manager.Font, horizontal, false);
break;
}
}
}
internal static void DrawBandBackground(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, Band band, UiToolbarManager manager)
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.BackColorDark), rectangle);
}
/// <summary>
/// Floods the whole visible clip area with the popup back color. For a PopupMenu it then paints the
/// image column in BackColorLight.
/// </summary>
internal static void DrawPopupBackground(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, PopupBand band, UiToolbarManager manager)
{
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.PopupBackColor), theGraphics.VisibleClipBounds);
if (band is PopupMenu)
{
PopupMenu _menu = band as PopupMenu;
System.Drawing.RectangleF _rcArea = System.Drawing.RectangleF.Empty;
// When the menu has check tools, the column widens by LayoutMetric20 beyond the tool image width.
// The column is inset vertically by LayoutMetric24 at the top and bottom, and also shifted by the
// band's top and left margins.
if (_menu.hasCheckTools)
{
_rcArea.X = rectangle.X + HorizontalInset + band.Margins.Left;
_rcArea.Y = rectangle.Y + LayoutMetric24 + band.Margins.Top;
_rcArea.Width = LayoutMetric20 + _menu.toolImageWidth;
_rcArea.Height = rectangle.Height - (2 * LayoutMetric24);
}
else
{
_rcArea.X = rectangle.X + HorizontalInset + band.Margins.Left;
_rcArea.Y = rectangle.Y + LayoutMetric24 + band.Margins.Top;
_rcArea.Width = _menu.toolImageWidth;
_rcArea.Height = rectangle.Height - (2 * LayoutMetric24);
}

if (manager.RightToLeftInternal)
{
// In right-to-left layout, the column's right edge is aligned with the menu's right edge, taken
// from its Location and Size.
_rcArea.X = _menu.Location.X + _menu.Size.Width - _rcArea.Width;
}

if (band.Detachable)
{
// A detachable band moves the column below its grab handle plus one pixel, and shortens it by the
// same amount.
_rcArea.Y = _rcArea.Y + band.GrabHandleArea.Height + 1;
_rcArea.Height = _rcArea.Height - (band.GrabHandleArea.Height + 1);
}

// Clipping to the visible bounds keeps the fill inside the area currently being repainted.
_rcArea.Intersect(theGraphics.VisibleClipBounds);
theGraphics.FillRectangle(new System.Drawing.SolidBrush(manager.BackColorLight), _rcArea);
}
}
/// <summary>
/// Draws the popup's solid border. Where the popup touches the tool that opened it, the border is
/// then overdrawn with BackColor, so the popup and its owner look joined.
/// </summary>
internal static void DrawPopupFrame(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, PopupMenu band, UiToolbarManager manager)
{
System.Windows.Forms.ControlPaint.DrawBorder(theGraphics, rectangle, manager.PopupBorderColor, System.Windows.Forms.ButtonBorderStyle.Solid);
System.Drawing.Rectangle _rcParent = System.Drawing.Rectangle.Empty;
System.Drawing.Rectangle _rcPopup = System.Drawing.Rectangle.Empty;

System.Drawing.Point _ownerAreaLocation;
System.Drawing.Point _ownerLocation;
// The owner rectangle is built in screen coordinates, as the PointToClient call below expects.
// Without an owner tool, a visible ToolForm's bounds are used instead. If neither exists, the
// rectangle stays empty and no joint is drawn.
if (band.OwnerTool != null)
{
if (band.OwnerTool is AddRemoveButtonsTool)
{
_ownerAreaLocation = manager.BandDockManager.GetPopupBandLocation(band.OwnerTool.BorderArea.Location, (PopupBand)band.OwnerTool.ParentBand);
_rcPopup.Location = _ownerAreaLocation;
_rcPopup.Size = band.OwnerTool.BorderArea.Size;
}
else
{
_ownerLocation = System.Drawing.Point.Empty;
if (band.OwnerTool.ParentBand is DockableBand)
{
_ownerLocation = manager.BandDockManager.GetDockedBandLocation(band.OwnerTool.Location, (DockableBand)band.OwnerTool.ParentBand);
}
else
{
_ownerLocation = manager.BandDockManager.GetPopupBandLocation(band.OwnerTool.Location, (PopupBand)band.OwnerTool.ParentBand);
}
_rcPopup.Location = _ownerLocation;
_rcPopup.Size = band.OwnerTool.Size;
}
}
else if (manager.ToolForm != null && manager.ToolForm.Visible)
{
_rcPopup = manager.ToolForm.Bounds;
}


// No joint is drawn when no popup form is found for this band.
PopupForm _pForm = manager.BandDockManager.FindPopupForm(band);

System.Drawing.Rectangle _rcForm;
System.Drawing.Point _jointStart;
int _rowBorderCount;
System.Drawing.Point _rowJointEnd;
int _columnBorderCount;
System.Drawing.Point _columnJointEnd;
_rcParent = _rcPopup;
if (_pForm != null && _rcParent.IsEmpty == false)
{
_rcForm = _pForm.Bounds;
// Because the owner and the popup only touch, their intersection is one pixel tall (a shared row)
// or one pixel wide (a shared column). Any other overlap draws nothing.
_rcPopup.Intersect(_rcForm);
_jointStart = _pForm.PointToClient(_rcPopup.Location);

if (_rcPopup.Height == 1)
{
// The count trims the line so it stops short of border pixels. Example: form (100,200,150,300) and
// owner (110,180,40,21) meet in row Y 200, spanning X 110..150. The client start is (10,0). The
// owner's left edge lies inside the form, so the start becomes X 11 and the count 2. Its right
// edge does too, so the count is 3. The end X is 11+40-3=48.
_rowBorderCount = 1;
if (_rcParent.Left >= _rcForm.Left)
{
_rowBorderCount++;
_jointStart.X += 1;
}

if (_rcParent.Right <= _rcForm.Right) _rowBorderCount++;

_rowJointEnd = System.Drawing.Point.Empty;
_rowJointEnd.X = _jointStart.X + _rcPopup.Width - _rowBorderCount;
_rowJointEnd.Y = _jointStart.Y;
theGraphics.DrawLine(new System.Drawing.Pen(manager.BackColor, 1), _jointStart, _rowJointEnd);
return;
}

if (_rcPopup.Width == 1)
{
// Same trimming as the row case, applied vertically to a shared one-pixel column using the owner's
// top and bottom edges.
_columnBorderCount = 1;
if (_rcParent.Top >= _rcForm.Top)
{
_columnBorderCount++;
_jointStart.Y += 1;
}

if (_rcParent.Bottom <= _rcForm.Bottom) _columnBorderCount++;

_columnJointEnd = System.Drawing.Point.Empty;
_columnJointEnd.X = _jointStart.X;
_columnJointEnd.Y = _jointStart.Y + _rcPopup.Height - _columnBorderCount;
theGraphics.DrawLine(new System.Drawing.Pen(manager.BackColor, 1), _jointStart, _columnJointEnd);
return;
}
}
}
}
}
}
