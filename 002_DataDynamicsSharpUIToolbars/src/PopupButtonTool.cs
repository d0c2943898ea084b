namespace DataDynamics.SharpUI.Toolbars
{
    using System.Drawing;

    /// <summary>
    /// Popup menu button that adds three nested rectangles, outer, middle and content, used to draw
    /// the checked mark behind the image.
    /// </summary>
    internal class PopupButtonTool : ButtonTool
    {
        protected Rectangle ContentBounds = Rectangle.Empty;
        protected Rectangle MiddleBounds = Rectangle.Empty;
        protected Rectangle OuterBounds = Rectangle.Empty;

        public PopupButtonTool()
        {
        }

        /// <summary>
        /// The check rectangles share a top-left corner, offset from the popup point by the image
        /// top margin and the check top offset. num2 is read but not applied.
        /// </summary>
        protected override void SetPopupLocation(Point pt)
        {
            int num = this.GetCheckTopOffset(this.ownerBand.UiToolbarManager.ToolbarStyle);
            int num2 = this.GetCheckLeftOffset(this.ownerBand.UiToolbarManager.ToolbarStyle);
            int num3 = this.GetImageTopMargin(this.ownerBand.UiToolbarManager.ToolbarStyle);
            // In right-to-left layout they are anchored to the border's right edge minus the
            // content width, and the margin is subtracted instead of added.
            if (this.ownerBand.UiToolbarManager.RightToLeftInternal)
            {
                Rectangle rect = this.borderAreaRect;
                Point point = Point.Empty;
                point.X = rect.Right;
                rect = this.ContentBounds;
                point.X -= rect.Width;
                rect.X = point.X - num3;
                rect.Y = pt.Y + num;
                this.ContentBounds = rect;
                rect = this.MiddleBounds;
                rect.X = point.X - num3;
                rect.Y = pt.Y + num;
                this.MiddleBounds = rect;
                rect = this.OuterBounds;
                rect.X = point.X - num3;
                rect.Y = pt.Y + num;
                this.OuterBounds = rect;
            }
            else
            {
                Rectangle rectangle2 = this.ContentBounds;
                rectangle2.X = pt.X + num3;
                rectangle2.Y = pt.Y + num;
                this.ContentBounds = rectangle2;
                rectangle2 = this.MiddleBounds;
                rectangle2.X = pt.X + num3;
                rectangle2.Y = pt.Y + num;
                this.MiddleBounds = rectangle2;
                rectangle2 = this.OuterBounds;
                rectangle2.X = pt.X + num3;
                rectangle2.Y = pt.Y + num;
                this.OuterBounds = rectangle2;
            }
            // The base placement runs after the check rectangles so the base tool's own areas are
            // set last.
            base.SetPopupLocation(pt);
        }

        protected override void CalcSize(Graphics graphics)
        {
            if (this.ParentBand != null)
            {
                if (this.ParentBand.UiToolbarManager != null)
                {
                    // Sizing is skipped while the manager's parent is missing or disposing.
                    if ((this.ParentBand.UiToolbarManager.Parent != null) && !this.ParentBand.UiToolbarManager.Parent.Disposing)
                    {
                        int num = this.GetShortcutSpacing(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int num2 = this.GetShortcutOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int num3 = this.GetImageLeftOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int num4 = this.GetImageTopOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int num5 = this.GetCheckTopOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int num6 = this.GetCheckLeftOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int num7 = this.GetImageHeightOffset(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        int num8 = this.GetImageTopMargin(base.ownerBand.UiToolbarManager.ToolbarStyle);
                        // The base size runs first because ImageArea, used for the height, comes
                        // from it.
                        base.CalcSize(graphics);
                        Rectangle rect = this.OuterBounds;
                        // The outer width comes from the style metrics. Its height is the image
                        // height plus both check offsets, and the middle rectangle copies it.
                        rect.Width = (num - num8) - num7;
                        rect.Height = base.ImageArea.Height + (num5 + num6);
                        this.OuterBounds = rect;
                        Rectangle rectangle2 = this.MiddleBounds;
                        rectangle2.Width = rect.Width;
                        rectangle2.Height = rect.Height;
                        this.MiddleBounds = rectangle2;
                        Rectangle rectangle3 = this.ContentBounds;
                        // The content is inset on each axis by the image left and top offsets
                        // combined.
                        rectangle3.Width = (rect.Width - num3) - num4;
                        rectangle3.Height = (rect.Height - num3) - num4;
                        this.ContentBounds = rectangle3;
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
            base.Draw(theGraphics, point);
            // The check background is drawn only inside a PopupMenu for a command that is Checked,
            // and it is layered outer, middle, then content over the base drawing.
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
