/*
 * Adds three nested rectangles to a button and uses them to paint a checked command's decoration
 * in a popup menu. CalcSize sets their widths and heights from style metrics after the base
 * layout, and SetPopupLocation sets their positions. Each method copies a rectangle and writes
 * back only its own coordinates, so neither overwrites the other's values. Draw paints them from
 * outermost to innermost, but only when the parent band is a PopupMenu and the command is checked.
 */
namespace DataDynamics.SharpUI.Toolbars
{
    using System.Drawing;

    internal class PopupButtonTool : ButtonTool
    {
        /// <summary>
        /// The innermost area, shrunk from OuterBounds on both axes; the check background is
        /// painted here.
        /// </summary>
        protected Rectangle ContentBounds = Rectangle.Empty;
        /// <summary>
        /// Always the same size as OuterBounds; exposed as ImageBounds and used for the image
        /// border.
        /// </summary>
        protected Rectangle MiddleBounds = Rectangle.Empty;
        protected Rectangle OuterBounds = Rectangle.Empty;

        public PopupButtonTool()
        {
        }

        /// <summary>
        /// The check rectangles share a top-left corner, offset from the popup point by the image
        /// top margin and the check top offset. checkLeftOffset is read but not applied.
        /// </summary>
        protected override void SetPopupLocation(Point pt)
        {
            int checkTopOffset = this.GetCheckTopOffset(this.ownerBand.UiToolbarManager.ToolbarStyle);
            int checkLeftOffset = this.GetCheckLeftOffset(this.ownerBand.UiToolbarManager.ToolbarStyle);
            int imageTopMargin = this.GetImageTopMargin(this.ownerBand.UiToolbarManager.ToolbarStyle);
            if (this.ownerBand.UiToolbarManager.RightToLeftInternal)
            {
                // Right-to-left: X is measured back from the border area's right edge by
                // ContentBounds' width and imageTopMargin. All three rectangles take that same X.
                Rectangle rect = this.borderAreaRect;
                Point point = Point.Empty;
                point.X = rect.Right;
                rect = this.ContentBounds;
                point.X -= rect.Width;
                rect.X = point.X - imageTopMargin;
                rect.Y = pt.Y + checkTopOffset;
                this.ContentBounds = rect;
                rect = this.MiddleBounds;
                rect.X = point.X - imageTopMargin;
                rect.Y = pt.Y + checkTopOffset;
                this.MiddleBounds = rect;
                rect = this.OuterBounds;
                rect.X = point.X - imageTopMargin;
                rect.Y = pt.Y + checkTopOffset;
                this.OuterBounds = rect;
            }
            else
            {
                Rectangle rect = this.ContentBounds;
                rect.X = pt.X + imageTopMargin;
                rect.Y = pt.Y + checkTopOffset;
                this.ContentBounds = rect;
                rect = this.MiddleBounds;
                rect.X = pt.X + imageTopMargin;
                rect.Y = pt.Y + checkTopOffset;
                this.MiddleBounds = rect;
                rect = this.OuterBounds;
                rect.X = pt.X + imageTopMargin;
                rect.Y = pt.Y + checkTopOffset;
                this.OuterBounds = rect;
            }
            // Base positioning runs after the rectangles are placed.
            base.SetPopupLocation(pt);
        }

        protected override void CalcSize(Graphics graphics)
        {
            if (this.ParentBand != null)
            {
                if (this.ParentBand.UiToolbarManager != null)
                {
                    // Sizing is skipped when the manager's parent control is missing or is being
                    // disposed.
                    if ((this.ParentBand.UiToolbarManager.Parent != null) && !this.ParentBand.UiToolbarManager.Parent.Disposing)
                    {
                        int shortcutSpacing = this.GetShortcutSpacing(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int shortcutOffset = this.GetShortcutOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int imageLeftOffset = this.GetImageLeftOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int imageTopOffset = this.GetImageTopOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int checkTopOffset = this.GetCheckTopOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int checkLeftOffset = this.GetCheckLeftOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int imageHeightOffset = this.GetImageHeightOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int imageTopMargin = this.GetImageTopMargin(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        base.CalcSize(graphics);
                        Rectangle rect = this.OuterBounds;
                        // Example with assumed metrics: spacing 24, top margin 2 and height offset
                        // 2 give an outer width of 20. An image area 16 high with check offsets 2
                        // and 2 gives a height of 20. Left and top offsets of 1 each then make the
                        // content 18x18.
                        rect.Width = (shortcutSpacing - imageTopMargin) - imageHeightOffset;
                        rect.Height = base.ImageArea.Height + (checkTopOffset + checkLeftOffset);
                        this.OuterBounds = rect;
                        Rectangle middle = this.MiddleBounds;
                        middle.Width = rect.Width;
                        middle.Height = rect.Height;
                        this.MiddleBounds = middle;
                        Rectangle content = this.ContentBounds;
                        content.Width = (rect.Width - imageLeftOffset) - imageTopOffset;
                        content.Height = (rect.Height - imageLeftOffset) - imageTopOffset;
                        this.ContentBounds = content;
                    }
                }
            }
        }

        internal Rectangle ImageBounds
        {
            get
            {
                return this.MiddleBounds;
            }
        }

        internal override void Draw(Graphics theGraphics, Point point)
        {
            // The checked decoration is drawn after the base, so it sits over the normal button
            // painting.
            base.Draw(theGraphics, point);
            if ((this.ParentBand != null) && ((this.ParentBand is PopupMenu) && ((this.Command != null) && this.Command.Checked)))
            {
                this.DrawIconBackground(theGraphics, this.OuterBounds, this.ownerBand.UiToolbarManager.ToolbarStyle, true);
                this.DrawImageBorder(theGraphics, this.MiddleBounds, this.ownerBand.UiToolbarManager.ToolbarStyle, true);
                this.DrawCheckBackground(theGraphics, this.ContentBounds, this.ownerBand.UiToolbarManager.ToolbarStyle);
            }
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
    }
}
