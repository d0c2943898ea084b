/*
 * Paints the Office 2003 look of toolbar tools, split buttons, static labels, the
 * add/remove-buttons tool, docked bands and popup menus with GDI+. Each static method takes the
 * target Graphics, the rectangle to paint, the tool or band, and the manager that supplies
 * colours, fonts and mode flags. Most methods open with the same disabled test: if the tool or its
 * parent band is disabled, and either neither customize nor design mode is on or the band's
 * suppressLayout is set, and the tool is not in the Customize state, they paint the disabled
 * variant or return. Otherwise they switch on the tool's ToolState, and states that no case lists
 * draw nothing.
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
		#region ButtonToolImp

        /// <summary>
        /// Fills a solid triangle that touches the rectangle's corners: when horizontal it points
        /// down (top-left, bottom-middle, top-right), otherwise it points left (top-right,
        /// bottom-right, left-middle). For a horizontal rectangle at (0,0) sized 8x4 the points are
        /// (0,0), (4,4) and (8,0).
        /// </summary>
        internal static void PaintArrowTriangle(Graphics theGraphics,
            Rectangle rectangle, ButtonTool button,
            UiToolbarManager baseManager, bool horizontal)
        {
            // The brush starts in the normal text colour and is swapped for the disabled colour
            // only when the whole disabled test below passes.
            Brush theBrush = new SolidBrush(baseManager.TextColor);
            if (!button.Enabled || !button.ParentBand.Enabled)
            {
                // A disabled tool still paints in the normal colour while customizing or
                // designing, unless the parent band has suppressLayout set.
                if ((!baseManager.CustomizeMode &&
                    !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout)
                {
                    // A tool being customized keeps the normal colour even when it is disabled.
                    if (button.State != ToolState.Customize)
                    {
                        theBrush = new SolidBrush(baseManager.DisabledTextColor);
                    }
                }
            }

            Point[] theArrowLocation = new Point[3];

            if (horizontal)
            {
                // Horizontal case: the apex is at the bottom centre, so the arrow points down.
                theArrowLocation[0].X = rectangle.Left;
                theArrowLocation[0].Y = rectangle.Top;

                theArrowLocation[1].X = rectangle.Left + (rectangle.Width / 2);
                theArrowLocation[1].Y = rectangle.Bottom;

                theArrowLocation[2].X = rectangle.Right;
                theArrowLocation[2].Y = rectangle.Top;
            }
            else
            {
                // Vertical case: the apex is at the left middle, so the arrow points left.
                theArrowLocation[0].X = rectangle.Right;
                theArrowLocation[0].Y = rectangle.Top;

                theArrowLocation[1].X = rectangle.Right;
                theArrowLocation[1].Y = rectangle.Bottom;

                theArrowLocation[2].X = rectangle.Left;
                theArrowLocation[2].Y = rectangle.Top + (rectangle.Height / 2);
            }

            theGraphics.FillPolygon(theBrush, theArrowLocation);
        }
        #endregion

        #region SplitButtonToolImp

        /// <summary>
        /// Outlines a split button in the look of its state. frameRect spans both the main part and
        /// the drop-down part, while the Raised and Sunken states outline each part on its own.
        /// </summary>
        internal static void PaintSplitDropDownBorder(Graphics theGraphics, Rectangle rectangle,
            SplitPopupTool button, UiToolbarManager baseManager)
        {
            // DrawRectangle with a one-pixel pen covers Width+1 by Height+1 pixels, so the size is
            // cut by one to keep the outline inside the tool's area.
            rectangle.Width -= 1;
            rectangle.Height -= 1;
            // A disabled split button gets no border unless it is in the Customize state or
            // keyboard navigation is active, so that a disabled item can still show where the
            // keyboard focus is.
            if (!button.Enabled || !button.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode &&
                    !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout)
                {
                    if (button.State != ToolState.Customize &&
                        !baseManager.BandDockManager.IsKeyboardNavigating)
                    {
                        return;
                    }
                }
            }
            Rectangle frameRect = Rectangle.Empty;

            // In right-to-left layout the drop-down part sits on the left, so the frame runs from
            // its left edge to the button's right edge. For example, with the drop-down area
            // starting at x 0 and the button rectangle ending at x 40, the frame spans 0 to 40.
            if (baseManager.RightToLeftInternal)
            {
                frameRect = Rectangle.FromLTRB(button.DropDownArea.Left, rectangle.Top,
                    rectangle.Right, rectangle.Bottom);
            }
            else
            {
                // In left-to-right layout the frame runs from the button's left edge to the right
                // edge of the drop-down area.
                frameRect = Rectangle.FromLTRB(rectangle.Left, rectangle.Top,
                    button.DropDownArea.Right, rectangle.Bottom);
            }

            Rectangle menuRect;
            switch (button.State)
            {
                // The two-pixel black pen is centred on the outline, so the frame is moved in by
                // one and shrunk by one to keep the thick line inside the tool.
                case ToolState.Customize:
                    frameRect.Offset(1, 1);
                    frameRect.Height -= 1;
                    frameRect.Width -= 1;
                    theGraphics.DrawRectangle(new Pen(Brushes.Black, 2), frameRect);
                    break;
                case ToolState.Normal:
                    break;
                // Hovered or pressed states draw two separate highlight boxes, one around the
                // drop-down part and one around the main part, so the split shows between them.
                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                    // The drop-down area gets the same one-pixel shrink as rectangle so that its
                    // outline fits inside it too.
                    menuRect = button.DropDownArea;
                    menuRect.Width -= 1;
                    menuRect.Height -= 1;
                    theGraphics.DrawRectangle(new Pen(baseManager.HighlightColor, 1),
                        menuRect);
                    theGraphics.DrawRectangle(new Pen(baseManager.HighlightColor, 1), rectangle);
                    break;
                // While the drop-down menu is open, one box in the popup border colour frames both
                // parts so the button matches the menu's border.
                case ToolState.SubBandDisplayed:
                    theGraphics.DrawRectangle(new Pen(baseManager.PopupBorderColor, 1),
                        frameRect);
                    break;
            }
        }

        /// <summary>
        /// Fills the background of a split button by state, using gradients when visual themes are
        /// on and not Classic, and solid colours otherwise. It has the same disabled early return
        /// as the border method, keyboard navigation exception included.
        /// </summary>
        internal static void PaintSplitDropDownGradient(Graphics theGraphics, Rectangle rectangle,
            SplitPopupTool button, UiToolbarManager baseManager)
        {
            if (!button.Enabled || !button.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode &&
                    !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout)
                {
                    if (button.State != ToolState.Customize &&
                        !baseManager.BandDockManager.IsKeyboardNavigating)
                    {
                        return;
                    }
                }
            }

            // Gradients are used only when visual themes are active and the current theme is not
            // Classic.
            bool isToolbarXP = VisualTheme.IsThemeEnabled &&
                !(VisualTheme.CurrentTheme == DragSource.Classic);

            bool isVerticalGradient = true;

            Rectangle frameRect = Rectangle.Empty;

            // frameRect covers both the main and drop-down parts, built the same way as in
            // PaintSplitDropDownBorder.
            if (baseManager.RightToLeftInternal)
            {
                frameRect = Rectangle.FromLTRB(button.DropDownArea.Left, rectangle.Top,
                    rectangle.Right, rectangle.Bottom);
            }
            else
            {
                frameRect = Rectangle.FromLTRB(rectangle.Left, rectangle.Top,
                    button.DropDownArea.Right, rectangle.Bottom);
            }

            switch (button.State)
            {
                // With the menu open, a vertical gradient over the whole frame runs from the dock
                // end colour to the unused-item begin colour, whatever the theme.
                case ToolState.SubBandDisplayed:
                    LinearGradientBrush xpBrush = new LinearGradientBrush(frameRect,
                        baseManager.DockEndGradient,
                        baseManager.UnusedItemBeginGradient,
                        LinearGradientMode.Vertical);
                    theGraphics.FillRectangle(xpBrush, frameRect);
                    break;
                // Pressed: with themes on, the pressed gradient fills the main rectangle and then
                // the drop-down area with the same brush, so the brush's gradient follows the main
                // rectangle's height.
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                    if (isToolbarXP)
                    {
                        LinearGradientBrush pressedGradientBrush;
                        LinearGradientBrush hoverGradientBrush;

                        if (isVerticalGradient)
                        {
                            pressedGradientBrush = new LinearGradientBrush(rectangle,
                                baseManager.PressedColor, baseManager.PressedColorGradientEnd,
                                LinearGradientMode.Vertical);
                            hoverGradientBrush = new LinearGradientBrush(rectangle,
                                baseManager.HoverColor, baseManager.HoverColorEndGradient,
                                LinearGradientMode.Vertical);
                        }
                        else
                        {
                            pressedGradientBrush = new LinearGradientBrush(rectangle,
                                baseManager.PressedColor, baseManager.PressedColorGradientEnd,
                                LinearGradientMode.Horizontal);
                            hoverGradientBrush = new LinearGradientBrush(
                                button.DropDownArea,
                                baseManager.HoverColor, baseManager.HoverColorEndGradient,
                                LinearGradientMode.Horizontal);
                        }
                        theGraphics.FillRectangle(pressedGradientBrush, rectangle);
                        theGraphics.FillRectangle(pressedGradientBrush, button.DropDownArea);
                    }
                    else
                    {
                        // Without themes, pressed paints the main part in the pressed colour and
                        // the drop-down part in the hover colour, so the two parts stay apart.
                        theGraphics.FillRectangle(
                            new SolidBrush(baseManager.PressedColor), rectangle);
                        theGraphics.FillRectangle(
                            new SolidBrush(baseManager.HoverColor), button.DropDownArea);
                    }
                    break;

                // Hover fills the whole frame, both parts together, with one hover gradient or
                // solid hover colour.
                case ToolState.Raised:
                    if (isToolbarXP)
                    {
                        LinearGradientBrush hoverGradientBrush;

                        if (isVerticalGradient)
                        {
                            hoverGradientBrush = new LinearGradientBrush(
                                frameRect, baseManager.HoverColor,
                                baseManager.HoverColorEndGradient,
                                LinearGradientMode.Vertical);
                        }
                        else
                        {
                            hoverGradientBrush = new LinearGradientBrush(
                                frameRect, baseManager.HoverColor,
                                baseManager.HoverColorEndGradient,
                                LinearGradientMode.Horizontal);
                        }
                        theGraphics.FillRectangle(hoverGradientBrush, frameRect);
                    }
                    else
                    {
                        theGraphics.FillRectangle(new SolidBrush(
                            baseManager.HoverColor), frameRect);
                    }
                    break;
            }
        }

        /// <summary>
        /// Draws the split button's image at its natural size at the rectangle's top-left corner.
        /// It picks DisabledImage or NormalImage with the shared disabled test.
        /// </summary>
        internal static void PaintSplitToolImage(Graphics theGraphics, Rectangle rect,
            SplitPopupTool button, UiToolbarManager baseManager)
        {
            if (!button.Enabled || !button.ParentBand.Enabled) {
                if ((!baseManager.CustomizeMode && !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout) {
                    if (button.State != ToolState.Customize) {
                        theGraphics.DrawImageUnscaled(button.DisabledImage, rect);
                        return;
                    }
                }
            }
            theGraphics.DrawImageUnscaled(button.NormalImage, rect);
        }

        /// <summary>
        /// Draws the split button's caption with the tool's own DrawText in the menu font, in the
        /// disabled text colour when the disabled test passes and in the normal text colour for
        /// every listed state.
        /// </summary>
        internal static void PaintSplitToolText(Graphics theGraphics,
            Rectangle rectangle, SplitPopupTool button,
            UiToolbarManager baseManager, bool horizontal)
        {
            if (!button.Enabled || !button.ParentBand.Enabled) {
                if ((!baseManager.CustomizeMode &&
                     !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout) {
                    if (button.State != ToolState.Customize) {
                        button.DrawText(rectangle.Location, theGraphics,
                                            new Pen(baseManager.DisabledTextColor, 1),
                                            baseManager.MenuFont, horizontal, false);
                        return;
                    }
                }
            }

            switch (button.State)
            {
                case ToolState.Normal:
                case ToolState.Customize:
                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                case ToolState.SubBandDisplayed:
                    button.DrawText(rectangle.Location, theGraphics,
                                        new Pen(baseManager.TextColor, 1),
                                        baseManager.MenuFont, horizontal, false);
                    break;
            }
        }

        #endregion

        #region ToolImp

        /// <summary>
        /// Outlines a plain tool: nothing in Normal, a thick black frame in Customize, and a
        /// one-pixel highlight frame for hover, pressed or open-menu states. Here SubBandDisplayed
        /// uses the highlight colour, not the popup border colour that split buttons use.
        /// </summary>
        internal static void PaintToolBorder(Graphics theGraphics, Rectangle rectangle,
            Tool menuItem, UiToolbarManager baseManager)
        {
            rectangle.Width -= 1;
            rectangle.Height -= 1;
            // A disabled tool returns without a border unless it is being customized or keyboard
            // navigation is active.
            if (!menuItem.Enabled || !menuItem.ParentBand.Enabled) {
                if ((!baseManager.CustomizeMode && !baseManager.DesignTimeMode) ||
                    menuItem.ParentBand.suppressLayout) {
                    if (menuItem.State != ToolState.Customize &&
                        !baseManager.BandDockManager.IsKeyboardNavigating) {
                        return;
                    }
                }
            }

            switch (menuItem.State)
            {
                case ToolState.Customize:
                    // The frame is moved in and shrunk by one so the centred two-pixel pen stays
                    // inside the tool, as in the split-button border.
                    rectangle.Offset(1, 1);
                    rectangle.Height -= 1;
                    rectangle.Width -= 1;
                    theGraphics.DrawRectangle(
                        new Pen(Brushes.Black, 2), rectangle);
                    break;

                case ToolState.Normal:
                    break;

                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                case ToolState.SubBandDisplayed:
                    theGraphics.DrawRectangle(new Pen(baseManager.HighlightColor, 1), rectangle);
                    break;
            }
        }

        /// <summary>
        /// Outlines a checked button in the highlight colour. The checked outline also appears on
        /// disabled buttons, where the method returns right after it, and it is left out only in
        /// the Customize state.
        /// </summary>
        internal static void PaintCheckedButtonBorder(Graphics theGraphics, Rectangle rectangle,
            ButtonTool menuItem, UiToolbarManager baseManager, bool bChecked)
        {
            // subtracting 1 to leave room for the border and graphics
            rectangle.Width -= 1;
            rectangle.Height -= 1;

            // The disabled path still draws the outline for a checked item, so a disabled check
            // state stays visible.
            if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode && !baseManager.DesignTimeMode) ||
                    menuItem.ParentBand.suppressLayout)
                {
                    if (menuItem.State != ToolState.Customize)
                    {
                        if (bChecked)
                        {
                            theGraphics.DrawRectangle(new Pen(
                                baseManager.HighlightColor, 1), rectangle);
                        }
                        return;
                    }
                }
            }

            switch (menuItem.State)
            {
                // No checked outline while customizing, so the customize frame from
                // PaintToolBorder is the only one drawn.
                case ToolState.Customize:
                    break;

                case ToolState.Normal:
                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                case ToolState.SubBandDisplayed:
                    if (bChecked)
                    {
                        theGraphics.DrawRectangle(new Pen(
                            baseManager.HighlightColor, 1), rectangle);
                    }
                    break;
            }
        }

        /// <summary>
        /// Fills a menu item's hover background for the hover, pressed and open-submenu states.
        /// Normal and Customize leave the background alone.
        /// </summary>
        internal static void PaintMenuItemHover(Graphics theGraphics, Rectangle rectangle,
            Tool menuItem, UiToolbarManager baseManager)
        {
            if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode && !baseManager.DesignTimeMode) ||
                    menuItem.ParentBand.suppressLayout)
                {
                    if (menuItem.State != ToolState.Customize)
                    {
                        // A disabled item that keyboard navigation has moved to is painted over
                        // with the popup background colour instead of the hover colour, so it
                        // shows no hover look.
                        if (baseManager.BandDockManager.IsKeyboardNavigating
                            && menuItem.State != ToolState.Normal)
                        {
                            theGraphics.FillRectangle(
                                new SolidBrush(baseManager.PopupBackColor), rectangle);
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
                    theGraphics.FillRectangle(
                    new SolidBrush(baseManager.MenuItemHover), rectangle);
                    break;

                case ToolState.Normal:
                case ToolState.Customize:
                    break;
            }
        }

        /// <summary>
        /// Fills the checked background of a button: the checked colour at rest, the pressed colour
        /// while hovered, pressed or open, and nothing for unchecked buttons or in Customize.
        /// </summary>
        internal static void PaintCheckedButtonFill(Graphics theGraphics, Rectangle rectangle,
            ButtonTool menuItem, UiToolbarManager baseManager, bool bChecked)
        {
            // A disabled checked button keeps the resting checked colour, whatever state it is in.
            if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode && !baseManager.DesignTimeMode) ||
                    menuItem.ParentBand.suppressLayout)
                {
                    if (menuItem.State != ToolState.Customize)
                    {
                        if (bChecked)
                        {
                            theGraphics.FillRectangle(
                                new SolidBrush(baseManager.MenuItemChecked), rectangle);
                        }
                        return;
                    }
                }
            }

            switch (menuItem.State)
            {
                // An unchecked button in any state gets no fill here.
                case ToolState.Normal:
                    if (bChecked)
                    {
                        theGraphics.FillRectangle(
                            new SolidBrush(baseManager.MenuItemChecked), rectangle);
                    }
                    break;

                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                case ToolState.SubBandDisplayed:
                    if (bChecked)
                    {
                        theGraphics.FillRectangle(
                            new SolidBrush(baseManager.MenuItemPressed), rectangle);
                    }
                    break;

                case ToolState.Customize:
                    break;
            }
        }

        /// <summary>
        /// Draws the button image at its natural size at the rectangle's top-left corner, choosing
        /// the disabled image with the shared disabled test.
        /// </summary>
        internal static void PaintButtonImage(Graphics theGraphics, Rectangle rectangle,
            ButtonTool menuItem, UiToolbarManager baseManager, bool bChecked)
        {
            if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode && !baseManager.DesignTimeMode) ||
                    menuItem.ParentBand.suppressLayout)
                {
                    if (menuItem.State != ToolState.Customize)
                    {
                        theGraphics.DrawImageUnscaled(menuItem.DisabledImage, rectangle);
                        return;
                    }
                }
            }
            theGraphics.DrawImageUnscaled(menuItem.NormalImage, rectangle);
        }

        /// <summary>
        /// Fills a submenu arrow that points away from the text: right in left-to-right layout and
        /// left in right-to-left layout. For a rectangle at (0,0) sized 4x8 the left-to-right
        /// points are (0,0), (0,8) and (4,4).
        /// </summary>
        internal static void PaintButtonArrow(Graphics theGraphics,
            Rectangle rectangle, ButtonTool button, UiToolbarManager baseManager)
        {
            // The disabled colour replaces the text colour only under the shared disabled test.
            Brush theBrush = new SolidBrush(baseManager.TextColor);
            if (!button.Enabled || !button.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode &&
                    !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout)
                {
                    if (button.State != ToolState.Customize)
                    {
                        theBrush = new SolidBrush(baseManager.DisabledTextColor);
                    }
                }
            }

            Point[] theArrowLocation = new Point[3];

            if (baseManager.RightToLeftInternal)
            {
                theArrowLocation[0].X = rectangle.Right;
                theArrowLocation[0].Y = rectangle.Top;

                theArrowLocation[1].X = rectangle.Right;
                theArrowLocation[1].Y = rectangle.Bottom;

                theArrowLocation[2].X = rectangle.Left;
                theArrowLocation[2].Y = rectangle.Top + (rectangle.Height / 2);
            }
            else
            {
                theArrowLocation[0].X = rectangle.Left;
                theArrowLocation[0].Y = rectangle.Top;

                theArrowLocation[1].X = rectangle.Left;
                theArrowLocation[1].Y = rectangle.Bottom;

                theArrowLocation[2].X = rectangle.Right;
                theArrowLocation[2].Y = rectangle.Top + (rectangle.Height / 2);
            }

            theGraphics.FillPolygon(theBrush, theArrowLocation);
        }

        /// <summary>
        /// Centres the check mark image in the rectangle at its natural size. For a 20x20 rectangle
        /// at (10,10) and a 16x16 image it draws at (12,12). An odd leftover drops its half pixel:
        /// a width of 21 gives an offset of 2.
        /// </summary>
        internal static void PaintCenteredGlyph(Graphics theGraphics,
            Rectangle rectangle, ButtonTool menuItem, UiToolbarManager baseManager)
        {
            theGraphics.DrawImageUnscaled(
                Dock.CheckMarkImage,
                rectangle.X + ((rectangle.Width - Dock.CheckMarkImage.Width) / 2),
                rectangle.Y + ((rectangle.Height - Dock.CheckMarkImage.Height) / 2));
        }

        /// <summary>
        /// Draws a tool's caption through the tool's own DrawText in the menu font, made bold when
        /// the tool is a ButtonTool marked as the default item.
        /// </summary>
        internal static void PaintToolText(Graphics theGraphics,
            Rectangle rectangle, Tool menuItem, UiToolbarManager baseManager,
            bool horizontal)
        {
            Font fontToDraw = baseManager.MenuFont;
            // Only ButtonTool has DefaultItem, so the type test comes before the cast. Other tool
            // types keep the plain menu font.
            if ((menuItem is ButtonTool) && ((ButtonTool)menuItem).DefaultItem)
            {
                // The bold font is built from the menu font with its existing style flags kept and
                // Bold added.
                fontToDraw = new Font(baseManager.MenuFont,
                                      baseManager.MenuFont.Style | FontStyle.Bold);
            }
            // Disabled tools are drawn in the disabled text colour and the method returns.
            // Customize mode, design mode or a non-Customize state change this as in the other
            // methods.
            if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode &&
                     !baseManager.DesignTimeMode) ||
                    menuItem.ParentBand.suppressLayout)
                {
                    if (menuItem.State != ToolState.Customize)
                    {
                        menuItem.DrawText(rectangle.Location, theGraphics,
                                              new Pen(baseManager.DisabledTextColor, 1),
                                              fontToDraw, horizontal, false);
                        return;
                    }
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
                    menuItem.DrawText(rectangle.Location, theGraphics,
                                          new Pen(baseManager.TextColor, 1),
                                          fontToDraw, horizontal, false);
                    break;
            }
        }


        /// <summary>
        /// Draws the shortcut key text as a plain string at the rectangle's top-left corner, bold
        /// for the default item and greyed under the shared disabled test.
        /// </summary>
        internal static void PaintShortcutText(Graphics theGraphics,
            Rectangle rectangle, ButtonTool menuItem, UiToolbarManager baseManager,
            string shortcut)
        {
            Font fontToDraw = baseManager.MenuFont;
            if (menuItem.DefaultItem)
            {
                fontToDraw = new Font(baseManager.MenuFont,
                                      baseManager.MenuFont.Style | FontStyle.Bold);
            }

            // The generic typographic format is copied so that no leading or trailing padding
            // moves the shortcut text from the given location.
            StringFormat textFormat = new StringFormat(
                StringFormat.GenericTypographic);

            if (!menuItem.Enabled || !menuItem.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode &&
                    !baseManager.DesignTimeMode) ||
                    menuItem.ParentBand.suppressLayout)
                {
                    if (menuItem.State != ToolState.Customize)
                    {
                        theGraphics.DrawString(shortcut,
                            fontToDraw, new SolidBrush(baseManager.DisabledTextColor),
                            rectangle.Location, textFormat);
                        return;
                    }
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
                    theGraphics.DrawString(shortcut,
                        fontToDraw, new SolidBrush(baseManager.TextColor),
                        rectangle.Location, textFormat);
                    break;
            }
        }

        /// <summary>
        /// Fills the pressed colour behind a split tool in the hover, pressed and open states. It
        /// has no disabled test, so it paints whatever the tool's enabled state.
        /// </summary>
        internal static void PaintSplitToolPressedFill(Graphics theGraphics,
            Rectangle rectangle, SplitPopupTool tool, UiToolbarManager baseManager)
        {
            switch (tool.State)
            {
                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                case ToolState.SubBandDisplayed:
                    // The left edge moves right by two pixels while the right edge stays put: a
                    // rectangle at x 0, width 20 becomes x 2, width 18.
                    rectangle.X += 2;
                    rectangle.Width -= 2;
                    theGraphics.FillRectangle(new SolidBrush(
                                                  baseManager.MenuItemPressed), rectangle);
                    break;

                case ToolState.Normal:
                case ToolState.Customize:
                    break;
            }
        }

        /// <summary>
        /// Draws the one-pixel vertical line that divides a split tool, at the rectangle's left
        /// edge, in the system dark control colour at rest and in the highlight colour when active.
        /// </summary>
        internal static void PaintSplitSeparator(Graphics theGraphics,
            Rectangle rectangle, SplitPopupTool tool, UiToolbarManager baseManager)
        {
            switch (tool.State)
            {
                case ToolState.Normal:
                case ToolState.Customize:
                    // Bottom is exclusive, so the line ends at Bottom - 1 to stay inside the
                    // rectangle.
                    theGraphics.DrawLine(SystemPens.ControlDark, rectangle.X, rectangle.Y,
                        rectangle.X, rectangle.Bottom - 1);
                    break;

                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                case ToolState.SubBandDisplayed:
                    theGraphics.DrawLine(new Pen(baseManager.HighlightColor),
                        rectangle.X, rectangle.Y, rectangle.X, rectangle.Bottom - 1);
                    break;
            }
        }

        #endregion

        #region StaticToolImp

        /// <summary>
        /// Draws a static tool's text in the manager's Font rather than the menu font, in the
        /// disabled colour under the shared disabled test and in the text colour otherwise, and
        /// vertically when horizontal is false.
        /// </summary>
        internal static void PaintStaticText(Graphics theGraphics, Rectangle rectangle, 
            StaticTool tool, UiToolbarManager baseManager, bool horizontal)
        {
            // A null brush means the disabled colour was not chosen, and the normal text colour is
            // filled in below.
            Brush brush = null;
            if (!tool.Enabled || !tool.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode && !baseManager.DesignTimeMode) ||
                    tool.ParentBand.suppressLayout)
                {
                    if (tool.State != ToolState.Customize) {
                        brush = new SolidBrush(baseManager.DisabledTextColor);
                    }
                }
            }

            if (brush == null)
            {
                brush = new SolidBrush(baseManager.TextColor);
            }

            StringFormat textFormat = new StringFormat(
                StringFormat.GenericTypographic);

            if (!horizontal)
            {
                // DirectionVertical turns the text to run top to bottom for bands laid out
                // vertically.
                textFormat.FormatFlags = StringFormatFlags.DirectionVertical;
                theGraphics.DrawString(tool.Text,
                    baseManager.Font, brush, rectangle.Location, textFormat);
            }
            else
            {
                theGraphics.DrawString(tool.Text,
                    baseManager.Font, brush, rectangle.Location, textFormat);
            }
            // This method made the brush, so it disposes of it once both possible draws are done.
            brush.Dispose();
        }

        /// <summary>
        /// Outlines the add/remove-buttons tool: a highlight frame when hovered or pressed, a popup
        /// border frame while its menu is open, and nothing otherwise. Unlike PaintToolBorder,
        /// keyboard navigation does not keep a border on a disabled tool.
        /// </summary>
        internal static void PaintPlainToolBorder(Graphics theGraphics, Rectangle rectangle,
            AddRemoveButtonsTool button, UiToolbarManager baseManager)
        {
            // The one-pixel shrink keeps the DrawRectangle outline inside the tool's area.
            rectangle.Width -= 1;
            rectangle.Height -= 1;
            
            if (!button.Enabled || !button.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode &&
                    !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout)
                {
                    if (button.State != ToolState.Customize)
                    {
                        return;
                    }
                }
            }

            switch (button.State)
            {
                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                    theGraphics.DrawRectangle(new Pen(
                        baseManager.HighlightColor, 1), rectangle);
                    break;
                case ToolState.SubBandDisplayed:
                    theGraphics.DrawRectangle(new Pen(
                        baseManager.PopupBorderColor, 1), rectangle);
                    break;
            }
        }

        /// <summary>
        /// Fills the add/remove-buttons tool: the manager's back colour while its menu is open and
        /// the pressed colour when hovered or pressed. A disabled tool that is not being customized
        /// gets no fill.
        /// </summary>
        internal static void PaintPlainToolBackground(Graphics theGraphics, Rectangle rectangle,
            AddRemoveButtonsTool button, UiToolbarManager baseManager)
        {
            if (!button.Enabled || !button.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode &&
                    !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout)
                {
                    if (button.State != ToolState.Customize)
                    {
                        return;
                    }
                }
            }

            switch (button.State)
            {
                case ToolState.SubBandDisplayed:
                    theGraphics.FillRectangle(new SolidBrush(
                        baseManager.BackColor), rectangle);
                    break;

                case ToolState.Raised:
                case ToolState.Sunken:
                case ToolState.SunkenAway:
                    theGraphics.FillRectangle(new SolidBrush(
                        baseManager.PressedColor), rectangle);
                    break;
            }
        }

        /// <summary>
        /// Draws the down arrow image at its natural size. Its right edge sits RightMargin pixels
        /// in from the rectangle's right edge, and its top edge, not its centre, sits at the
        /// rectangle's vertical midpoint. For a rectangle at y 4 with height 20, the image top
        /// lands at y 14.
        /// </summary>
        internal static void PaintPlainToolArrow(Graphics theGraphics,
            Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager baseManager)
        {
            Point position = new Point(
                (rectangle.Right - (Dock.DownArrowImage.Width + RightMargin)),
                (rectangle.Y + (rectangle.Height / 2)));

            theGraphics.DrawImageUnscaled(Dock.DownArrowImage, position);
        }

        /// <summary>
        /// Draws the add/remove-buttons tool's caption through its DrawText in the manager's Font,
        /// in the disabled colour under the shared disabled test and in the text colour for the
        /// listed states.
        /// </summary>
        internal static void PaintPlainToolText(Graphics theGraphics,
            Rectangle rectangle, AddRemoveButtonsTool button, UiToolbarManager baseManager,
            bool horizontal)
        {
            if (!button.Enabled || !button.ParentBand.Enabled)
            {
                if ((!baseManager.CustomizeMode &&
                    !baseManager.DesignTimeMode) ||
                    button.ParentBand.suppressLayout)
                {
                    if (button.State != ToolState.Customize)
                    {
                        button.DrawText(rectangle.Location, theGraphics,
                            new Pen(baseManager.DisabledTextColor, 1),
                            baseManager.Font, horizontal, false);
                        return;
                    }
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
                    button.DrawText(rectangle.Location, theGraphics,
                        new Pen(baseManager.TextColor, 1),
                        baseManager.Font, horizontal, false);
                    break;
            }
        }

        #endregion

        #region DockableBandImp

        /// <summary>
        /// Fills a docked band with a left-to-right gradient from the unused-item begin colour to
        /// the unused-item end colour across the given rectangle.
        /// </summary>
        internal static void PaintBandBackground(Graphics theGraphics,
            Rectangle rectangle, Band band, UiToolbarManager baseManager)
        {
            LinearGradientBrush GradientBrush = new LinearGradientBrush(
                                                    rectangle,
                                                    baseManager.UnusedItemBeginGradient,
                                                    baseManager.UnusedItemEndGradient,
                                                    LinearGradientMode.Horizontal);
            theGraphics.FillRectangle(GradientBrush, rectangle);
        }

        #endregion

        #region PopupBandImp

        /// <summary>
        /// First paints the whole visible clip area in the popup back colour. For a PopupMenu it
        /// then draws a horizontal gradient strip down the menu's image column, on the right side
        /// in right-to-left layout.
        /// </summary>
        internal static void PaintPopupBandBackground(Graphics theGraphics,
            Rectangle rectangle, PopupBand band, UiToolbarManager baseManager)
        {
            theGraphics.FillRectangle(
                new SolidBrush(baseManager.PopupBackColor),
                theGraphics.VisibleClipBounds);
            if (band is PopupMenu)
            {
                PopupMenu popupMenues = band as PopupMenu;
                RectangleF GradientFillRect = RectangleF.Empty;

                // With check tools the strip is wide enough for the check button and the image,
                // ButtonSize + toolImageWidth, and otherwise only toolImageWidth. Its top and
                // bottom are inset by SeparatorInset and it starts after the border inset and band
                // margins.
                if (popupMenues.hasCheckTools)
                {
                    GradientFillRect.X = rectangle.X + FloatingBorderInset +
                        band.Margins.Left;
                    GradientFillRect.Y = rectangle.Y + SeparatorInset +
                        band.Margins.Top;
                    GradientFillRect.Width = 
                        ButtonSize + popupMenues.toolImageWidth;
                    GradientFillRect.Height = rectangle.Height -
                        (2 * SeparatorInset);
                }
                else
                {
                    GradientFillRect.X = rectangle.X + FloatingBorderInset +
                        band.Margins.Left;
                    GradientFillRect.Y = rectangle.Y + SeparatorInset +
                        band.Margins.Top;
                    GradientFillRect.Width = popupMenues.toolImageWidth;
                    GradientFillRect.Height = rectangle.Height -
                        (2 * SeparatorInset);
                }

                Color colorStart, colorEnd;
                // In right-to-left layout the strip is moved to the menu's right edge, measured
                // from the menu's Location and Size, and the colours are swapped so the begin
                // colour stays at the menu's outer edge.
                if (baseManager.RightToLeftInternal)
                {
                    GradientFillRect.X = popupMenues.Location.X +
                        popupMenues.Size.Width - GradientFillRect.Width;
                    colorStart = baseManager.BandEndGradient;
                    colorEnd = baseManager.BandBeginGradient;
                }
                else
                {
                    colorEnd = baseManager.BandEndGradient;
                    colorStart = baseManager.BandBeginGradient;
                }

                // A detachable band has a grab handle at the top, so the strip is moved down past
                // it plus one pixel and shortened by the same amount. A handle 4 high moves the
                // strip down 5 and makes it 5 shorter.
                if (band.Detachable)
                {
                    // handling the grabhandle

                    // moving the area for grabbing the handle.
                    GradientFillRect.Y = GradientFillRect.Y +
                        (band.GrabHandleArea.Height + 1);
                    GradientFillRect.Height = GradientFillRect.Height -
                        (band.GrabHandleArea.Height + 1);
                }

                // The brush is built from the full strip before clipping, so the gradient keeps
                // the same position and colours whatever part of the menu is being repainted.
                LinearGradientBrush backgroundBrush = new LinearGradientBrush(
                    GradientFillRect, colorStart, colorEnd,
                    LinearGradientMode.Horizontal);

                // Only the part of the strip inside the visible clip is filled, which keeps
                // partial repaints small.
                GradientFillRect.Intersect(theGraphics.VisibleClipBounds);
                theGraphics.FillRectangle(backgroundBrush, GradientFillRect);
            }
        }

        /// <summary>
        /// Draws the popup menu's solid border and then paints over, in the manager's back colour,
        /// the part of that border the menu shares with its owner tool or tool form, so the two
        /// look joined. Owner and form bounds are used as screen rectangles, since the result is
        /// turned into client coordinates with PointToClient.
        /// </summary>
        internal static void PaintPopupMenuBorder(Graphics theGraphics, Rectangle rectangle,
            PopupMenu band, UiToolbarManager baseManager)
        {
            ControlPaint.DrawBorder(theGraphics, rectangle,
                baseManager.PopupBorderColor, ButtonBorderStyle.Solid);

            Rectangle renderingBitmapRect = Rectangle.Empty, renderingRect = Rectangle.Empty;
            // For an add/remove-buttons owner, its BorderArea is mapped through its parent popup
            // band's location. Other owners use their Location and Size, mapped through a docked
            // or a popup band location depending on the parent band's type.
            if (band.OwnerTool != null) {
                if (band.OwnerTool is AddRemoveButtonsTool) {
                    Point TopLeft = baseManager.BandDockManager.GetPopupBandLocation(
                                            band.OwnerTool.BorderArea.Location,
                                            (PopupBand)band.OwnerTool.ParentBand);
                    renderingRect.Location = TopLeft;
                    renderingRect.Size = band.OwnerTool.BorderArea.Size;
                }
                else {
                    Point TopLeft = Point.Empty;
                    if (band.OwnerTool.ParentBand is DockableBand) {
                        TopLeft = baseManager.BandDockManager.GetDockedBandLocation(
                                            band.OwnerTool.Location,
                                            (DockableBand)band.OwnerTool.ParentBand);
                    }
                    else {
                        TopLeft = baseManager.BandDockManager.GetPopupBandLocation(
                                            band.OwnerTool.Location,
                                            (PopupBand)band.OwnerTool.ParentBand);
                    }
                    renderingRect.Location = TopLeft;
                    renderingRect.Size = band.OwnerTool.Size;
                }
            }
            else if (baseManager.ToolForm != null &&
                    baseManager.ToolForm.Visible) {
                renderingRect = baseManager.ToolForm.Bounds;
            }

            PopupForm popupForm = baseManager.BandDockManager.FindPopupForm(band);

            // The owner's full rectangle is kept before the intersection below cuts renderingRect
            // down to the overlap with the popup form.
            renderingBitmapRect = renderingRect;

            if (popupForm != null && !renderingBitmapRect.IsEmpty) {
                Rectangle FormRect = popupForm.Bounds;
                // When the owner sits right against the menu, the overlap is a single row or
                // column of pixels on the shared edge, and that is the line that gets erased.
                renderingRect.Intersect(FormRect);

                Point OldDrawingPoint = popupForm.PointToClient(renderingRect.Location);

                // One-row overlap: the shared edge is horizontal. The line is shortened so it
                // stops short of the menu's corner pixels wherever the owner's ends lie inside the
                // form.
                if (renderingRect.Height == 1)
                {
                    // DrawLine includes both end pixels, so a width of 40 starting at x 10 would
                    // need an end of 49, which is the reason the count starts at one.
                    int removeSegmentBackWidth = 1;

                    if (renderingBitmapRect.Left >= FormRect.Left)
                    {
                        // If the left most point of the rendering point is still the
                        // more right than that of the form's left point, have to remove
                        // a segment to hide the border.
                        removeSegmentBackWidth++;
                        OldDrawingPoint.X += 1;
                    }

                    if (renderingBitmapRect.Right <= FormRect.Right)
                    {
                        // if the right most point of the bitmap's rendering rect is smaller than the form's rect,, have to remove
                        // a segment to hide the border.
                        removeSegmentBackWidth++;
                    }

                    Point sourcePointRight = Point.Empty;
                    // For a width of 40 starting at client x 10, with both owner ends inside the
                    // form, the start moves to 11 and the end becomes 11 + 40 - 3 = 48, leaving
                    // pixels 10 and 49 of the border drawn.
                    sourcePointRight.X = (OldDrawingPoint.X + renderingRect.Width) -
                        removeSegmentBackWidth;
                    sourcePointRight.Y = OldDrawingPoint.Y;

                    theGraphics.DrawLine(new Pen(baseManager.BackColor, 1),
                        OldDrawingPoint, sourcePointRight);
                }
                else if (renderingRect.Width == 1)
                {
                    int removeSegmentBackWidth = 1;

                    // If the owner's top lies inside the form, the start moves down one and the
                    // line is cut by one more so the top corner pixel stays.
                    if (renderingBitmapRect.Top >= FormRect.Top)
                    {
                        removeSegmentBackWidth++;
                        OldDrawingPoint.Y += 1;
                    }

                    // If the owner's bottom lies inside the form, the line is cut by one more so
                    // the bottom corner pixel stays.
                    if (renderingBitmapRect.Bottom <= FormRect.Bottom)
                    {
                        removeSegmentBackWidth++;
                    }

                    Point sourcePointLeft = Point.Empty;
                    sourcePointLeft.X = OldDrawingPoint.X;
                    sourcePointLeft.Y = (OldDrawingPoint.Y + renderingRect.Height) -
                        removeSegmentBackWidth;

                    theGraphics.DrawLine(new Pen(baseManager.BackColor, 1),
                        OldDrawingPoint, sourcePointLeft);
                }
            }
        }

        #endregion
    }
	}
}
