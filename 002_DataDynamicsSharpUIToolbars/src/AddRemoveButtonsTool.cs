/*
 * Implements a text-only toolbar button whose drop-down is a sub-band popup, sized and painted
 * differently for each of four toolbar styles. CalcSize first lets the base class lay out the
 * text, border and extra areas, then enlarges them by style-specific paddings. SetLocation places
 * those areas and moves them down on the first docked wrap row. Draw and the style switch methods
 * paint the stored areas through the painter for the manager's current style. ShowDropdownInternal
 * places the popup beside the tool inside the screen working area before showing it.
 */
namespace DataDynamics.SharpUI.Toolbars
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    internal class AddRemoveButtonsTool : ButtonTool
    {
        internal AddRemoveButtonsTool()
        {
            // Looks up the localized caption, falling back to the given text with its mnemonic
            // marker.
            this.Text = Localization.ResourceStrings.GetStringOrDefault("AddRemoveButtons", "&Add or Remove Buttons");
            this.CaptionStyle = ToolCaptionStyles.TextOnly;
        }

        protected override bool HasSubBand
        {
            get
            {
                // A sub band exists only after a popup has been attached to subBandPopup;
                // ShowDropdownInternal does nothing until then.
                return this.subBandPopup != null;
            }
        }

        /// <summary>
        /// Clicking raises no command here; it only updates the adaptive usage counters.
        /// </summary>
        protected override void GenerateClick()
        {
            this.UpdateAdaptiveCounters();
        }

        protected override ToolHitTestValues HitTest(Point pt)
        {
            // The hit area is the tool's own rectangle built from Location and Size. Once a
            // SubBand exists, the whole button counts as the drop-down area.
            Rectangle bounds = Rectangle.Empty;
            bounds.Location = this.Location;
            bounds.Size = this.Size;
            if (bounds.Contains(pt))
            {
                if (this.SubBand != null)
                {
                    return ToolHitTestValues.SubBandArea;
                }
                return ToolHitTestValues.Normal;
            }
            return ToolHitTestValues.None;
        }

        protected override void SetLocation(Point pt)
        {
            // The base positions the areas first, and the shift below is applied on top of that
            // placement.
            base.SetLocation(pt);
            if (this.ParentBand != null)
            {
                // Only on the first docked wrap row are all painted areas and both separator end
                // points moved down 2 pixels; other rows keep the base positions.
                if (base.DockedWrapRow == 0)
                {
                    // Rectangle and Point are value types, so each area is copied, shifted and
                    // stored back.
                    Rectangle rectangle = this.borderAreaRect;
                    rectangle.Y += 2;
                    this.borderAreaRect = rectangle;
                    rectangle = this.extraArea;
                    rectangle.Y += 2;
                    this.extraArea = rectangle;
                    rectangle = this.textAreaRect;
                    rectangle.Y += 2;
                    this.textAreaRect = rectangle;
                    Point point = this.separatorStart;
                    point.Y += 2;
                    this.separatorStart = point;
                    point = this.separatorEnd;
                    point.Y += 2;
                    this.separatorEnd = point;
                }
            }
        }

        protected override void CalcSize(Graphics graphics)
        {
            // Without an owner band and its toolbar manager, nothing is recomputed and the sizes
            // from an earlier pass stay as they were.
            if (this.ownerBand != null)
            {
                UiToolbarManager uiToolbarManager = this.ownerBand.UiToolbarManager;
                if (uiToolbarManager != null)
                {
                    // Base sizing must run first, because the paddings below are added to the
                    // areas it produces. Example with assumed values: base gives a 40x20 border
                    // area, and the style returns width padding 8 and border width 3. The border
                    // and extra areas then become 48x23, and the text area becomes 8 wider with
                    // its height unchanged.
                    base.CalcSize(graphics);
                    int widthPadding = this.GetStyleWidthPadding(uiToolbarManager.ToolbarStyle);
                    int extraHeight = this.GetStyleBorderWidth(uiToolbarManager.ToolbarStyle);
                    Rectangle rectangle = this.textAreaRect;
                    rectangle.Width += widthPadding;
                    this.textAreaRect = rectangle;
                    rectangle = this.borderAreaRect;
                    rectangle.Width += widthPadding;
                    rectangle.Height += extraHeight;
                    this.borderAreaRect = rectangle;
                    rectangle = this.extraArea;
                    rectangle.Width += widthPadding;
                    rectangle.Height += extraHeight;
                    this.extraArea = rectangle;
                    // extraHeight is reused here, now holding height padding. ButtonSize grows by width
                    // padding and height padding, while the areas above grew by the border width.
                    extraHeight = this.GetStyleHeightPadding(uiToolbarManager.ToolbarStyle);
                    // The rectangle serves here only to carry a Size; its location plays no part.
                    rectangle.Size = this.ButtonSize;
                    rectangle.Width += widthPadding;
                    rectangle.Height += extraHeight;
                    this.ButtonSize = rectangle.Size;
                }
            }
        }

        protected int GetStyleWidthPadding(ToolbarStyles style)
        {
            // Each of these three lookups maps the four known styles to a metric on that style's
            // painter and returns 0 for any other style. An unknown style therefore adds no
            // padding.
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric06;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.ChevronWidth;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.DropdownWidth;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric06;
            }
            return 0;
        }

        protected int GetStyleHeightPadding(ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric12;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.ChevronOffset;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.FocusInset;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric12;
            }
            return 0;
        }

        protected int GetStyleBorderWidth(ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric13;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.ChevronShift;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.HoverShift;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric13;
            }
            return 0;
        }

        internal override void Draw(Graphics theGraphics, Point pt)
        {
            // Paints from the areas stored by CalcSize and SetLocation; pt is not used. The layers
            // go background first, then the highlight, then the caption, with the border last on
            // top. needsRepaint is cleared before painting starts.
            if ((this.ownerBand != null) && (this.ownerBand.UiToolbarManager != null))
            {
                this.needsRepaint = false;
                this.DrawBack(theGraphics, this.extraArea, this.ownerBand.UiToolbarManager.ToolbarStyle);
                this.DrawHighlight(theGraphics, this.extraArea, this.ownerBand.UiToolbarManager.ToolbarStyle);
                this.DrawCaption(theGraphics, this.textAreaRect, this.ownerBand.UiToolbarManager.ToolbarStyle, true);
                this.DrawBorder(theGraphics, this.borderAreaRect, this.ownerBand.UiToolbarManager.ToolbarStyle);
            }
        }

        protected override void DrawBack(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
        {
            // Each painting override dispatches on the style to the matching painter, passing this
            // tool and the manager. Any other style paints nothing. These methods read
            // ownerBand.UiToolbarManager without checking, and Draw checks it before calling them.
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawToolFill(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.FillButtonBackground(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintPlainToolBackground(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.FillButtonBackground(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;
            }
        }

        protected override void DrawBorder(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawToolBorder(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawButtonBorder(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintPlainToolBorder(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawButtonBorder(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;
            }
        }

        protected void DrawHighlight(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawTrailingImage(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawDropDownImage(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintPlainToolArrow(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawButtonGripImage(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
                    return;
            }
        }

        protected override void DrawCaption(Graphics theGraphics, Rectangle rect, ToolbarStyles style, bool horizontal)
        {
            // Draw always passes horizontal as true for this tool.
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawButtonLabel(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
                    return;

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawButtonText(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
                    return;

                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintPlainToolText(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
                    return;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawButtonText(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
                    return;
            }
        }

        protected override void ShowDropdownInternal(bool bUseAnimation)
        {
            // Does nothing until a sub-band popup is attached.
            if (this.subBandPopup != null)
            {
                // The popup's layout is refreshed first so that its Size is current before it is
                // used for placement.
                if (this.subBandPopup.NeedsCalcSize)
                {
                    this.subBandPopup.Refresh();
                }
                UiToolbarManager uiToolbarManager = this.ownerBand.UiToolbarManager;
                Point popupLocation = Point.Empty;
                // If the owner band has no popup form, popupLocation stays Point.Empty and
                // FloatLocation is set to (0,0).
                PopupForm form = uiToolbarManager.BandDockManager.FindPopupForm(this.ownerBand);
                if (form != null)
                {
                    // Right-to-left: the popup opens to the left of the whole form, overlapping
                    // its left edge by 3 pixels, with its top 2 pixels below the tool's top.
                    if (uiToolbarManager.RightToLeftInternal)
                    {
                        popupLocation.X = (form.Left - this.subBandPopup.Size.Width) + 3;
                        popupLocation.Y = (form.Top + this.Location.Y) + 2;
                        Screen screen = Screen.FromPoint(form.Location);
                        Rectangle workingArea = screen.WorkingArea;
                        // If that would start left of the working area, the popup falls back to
                        // the tool's right side, at the same X as the left-to-right case.
                        if (popupLocation.X < workingArea.Left)
                        {
                            popupLocation.X = ((form.Left + this.Location.X) + this.Size.Width) - 1;
                        }
                        // Vertical overflow is removed by moving the popup up by exactly that
                        // amount, so its bottom lands on the working area's bottom.
                        if ((popupLocation.Y + this.subBandPopup.Size.Height) > workingArea.Bottom)
                        {
                            popupLocation.Y -= (popupLocation.Y + this.subBandPopup.Size.Height) - workingArea.Bottom;
                        }
                    }
                    else
                    {
                        // Left-to-right: the popup starts one pixel inside the tool's right edge.
                        // Example: form.Left 500, Location.X 4 and width 150 give X 653.
                        popupLocation.X = ((form.Left + this.Location.X) + this.Size.Width) - 1;
                        popupLocation.Y = (form.Top + this.Location.Y) + 2;
                        // Here the screen comes from the proposed popup point; the right-to-left
                        // branch uses the form's location instead.
                        Screen screen = Screen.FromPoint(popupLocation);
                        Rectangle workingArea = screen.WorkingArea;
                        // Continuing the example: a 200-wide popup with working area right 800
                        // gives 853, which exceeds 800. X then drops by 200+150-2 to 305, so the
                        // popup ends one pixel over the tool's left edge at 504.
                        if ((popupLocation.X + this.subBandPopup.Size.Width) > workingArea.Right)
                        {
                            popupLocation.X -= (this.subBandPopup.Size.Width + this.Size.Width) - 2;
                        }
                        if ((popupLocation.Y + this.subBandPopup.Size.Height) > workingArea.Bottom)
                        {
                            popupLocation.Y -= (popupLocation.Y + this.subBandPopup.Size.Height) - workingArea.Bottom;
                        }
                    }
                }
                // OwnerTool links the popup back to this tool. subBandShown records the open state
                // before OnShownDropDown is raised.
                this.subBandPopup.FloatLocation = popupLocation;
                this.subBandPopup.OwnerTool = this;
                this.subBandPopup.ShowWithAnimation(bUseAnimation);
                this.subBandShown = true;
                this.OnShownDropDown();
            }
        }
    }
}
