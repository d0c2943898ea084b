/*
 * Draws a strip with one tab per tool window on a band and opens a clicked window in an
 * auto-hidden pane. CalcSize measures captions and images, sets the strip thickness and builds a
 * fresh TabLayout of tab rectangles near the origin. SetLocation then moves those rectangles to
 * the tool's position, and Draw and HitTest read them. The strip runs horizontally unless the band
 * is a DockableBand docked left or right, where the tabs stack vertically with vertical text.
 * HitTest records the tab under the pointer in hotIndex, GenerateClick selects it, and only the
 * selected tab is sized to show its caption.
 */
namespace DataDynamics.SharpUI.Toolbars
{
    using System;
    using System.Collections;
    using System.Drawing;
    using System.Windows.Forms;

    internal class TabbedToolWindowsTool : Tool
    {
        /// <summary>
        /// Draw indexes this collection by tab position in tabLayout, so the two must keep the same
        /// order.
        /// </summary>
        private ToolWindowCollection toolWindows;
        /// <summary>
        /// Holds the strip bounds and one boxed Rectangle per tab; CalcSize replaces it wholesale.
        /// </summary>
        private TabLayout tabLayout;
        private Size toolSize;
        private Pane autoHidePane;
        /// <summary>
        /// The tab HitTest last found under the pointer; it is not cleared when the pointer leaves
        /// all tabs.
        /// </summary>
        private int hotIndex;
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Only the tab at this index gets the widest caption's length and draws its text.
        /// </summary>
        private int selectedIndex = 0;
        /// <summary>
        /// Added to the strip length once per window in CalcSize.
        /// </summary>
        private static int tabSpacing = 11;
        /// <summary>
        /// Both are added to the strip thickness as channelOffset plus twice channelPadding;
        /// channelOffset also shifts the tabs for bottom and right docking.
        /// </summary>
        private static int channelOffset = 2;
        private static int channelPadding = 2;

        public TabbedToolWindowsTool()
        {
            this.toolWindows = new ToolWindowCollection();
            // Reset gives the layout an empty item list, so HitTest and SetLocation can run before
            // the first CalcSize.
            this.tabLayout.Reset();
        }

        internal TabbedToolWindowsTool(TabbedToolWindowsTool tool, Band band, string name) : base(tool, band, name)
        {
            this.toolWindows = new ToolWindowCollection();
            int count = tool.toolWindows.Count;
            for (int i = 0; i < count; i++)
            {
                // Each source window is stored as its Clone() result rather than the source
                // instance.
                this.toolWindows.Add(tool.toolWindows[i].Clone());
            }
        }

        public override Tool Clone()
        {
            return new TabbedToolWindowsTool(this, this.ParentBand, string.Empty);
        }

        internal override void Draw(Graphics theGraphics, Point point)
        {
            if (this.ownerBand != null)
            {
                Pen pen = new Pen(new SolidBrush(SystemColors.ControlDark), 1f);
                // The height of a sample string with an ascender and a descender is used to centre
                // captions across the strip.
                int textHeight = (int) theGraphics.MeasureString("Iy", this.ownerBand.UiToolbarManager.Font).Height;
                // The strip is horizontal when the band is not docked left or right.
                bool horizontal = (this.ownerBand is DockableBand) && ((((DockableBand) this.ownerBand).DockingArea != DockAreaTypes.Left) && (((DockableBand) this.ownerBand).DockingArea != DockAreaTypes.Right));
                int count = this.tabLayout.Items.Count;
                Rectangle bounds = Rectangle.Empty;
                TabLayout layout = this.tabLayout;
                Rectangle rect = Rectangle.Empty;
                ToolWindow window = null;
                Point contentPoint = Point.Empty;
                Point lineStart = Point.Empty;
                Point lineEnd = Point.Empty;
                // The whole strip is filled first, so the dividers, images, text and outline are
                // drawn over it.
                theGraphics.FillRectangle(new SolidBrush(this.ownerBand.UiToolbarManager.BackColor), layout.Bounds);
                bounds = layout.Bounds;
                int tabCount = layout.Items.Count;
                int index;
                if (horizontal)
                {
                    for (index = 0; index < tabCount; index++)
                    {
                        rect = (Rectangle) layout.Items[index];
                        window = this.toolWindows[index];
                        // A divider at each tab's leading edge separates it from the previous tab;
                        // the first tab relies on the outer outline instead.
                        if (index != 0)
                        {
                            lineStart = rect.Location;
                            lineEnd = Point.Empty;
                            lineEnd.X = rect.Left;
                            lineEnd.Y = rect.Bottom - 1;
                            theGraphics.DrawLine(pen, lineStart, lineEnd);
                        }
                        contentPoint.X = rect.Left + 3;
                        contentPoint.Y = rect.Top + 1;
                        Image image = window.Image;
                        if (image != null)
                        {
                            // The image is centred across the strip thickness. X then moves past
                            // the image and Y resets, so the caption follows to its right.
                            contentPoint.Y += (bounds.Height - image.Height) / 2;
                            theGraphics.DrawImageUnscaled(image, contentPoint);
                            contentPoint.X += image.Width;
                            contentPoint.Y = rect.Top + 1;
                        }
                        // Only the selected tab prints its caption, because only that tab was
                        // given room for text in CalcSize.
                        if (this.selectedIndex == index)
                        {
                            contentPoint.Y += (bounds.Height - textHeight) / 2;
                            theGraphics.DrawString(window.Text, this.ownerBand.UiToolbarManager.Font, new SolidBrush(this.ownerBand.UiToolbarManager.TextColor), contentPoint);
                        }
                    }
                    // Outline order: left edge, right edge one pixel inside, bottom at
                    // Bounds.Bottom, then top.
                    lineStart = bounds.Location;
                    lineEnd = Point.Empty;
                    lineEnd.X = bounds.Left;
                    lineEnd.Y = bounds.Bottom - 1;
                    theGraphics.DrawLine(pen, lineStart, lineEnd);
                    lineStart.X = bounds.Right - 1;
                    lineStart.Y = bounds.Top;
                    lineEnd.X = bounds.Right - 1;
                    lineEnd.Y = bounds.Bottom - 1;
                    theGraphics.DrawLine(pen, lineStart, lineEnd);
                    lineStart.X = bounds.Left;
                    lineStart.Y = bounds.Bottom;
                    lineEnd.X = bounds.Right - 1;
                    lineEnd.Y = bounds.Bottom;
                    theGraphics.DrawLine(pen, lineStart, lineEnd);
                    lineStart.X = bounds.Left;
                    lineStart.Y = bounds.Top;
                    lineEnd.X = bounds.Right - 1;
                    lineEnd.Y = bounds.Top;
                    theGraphics.DrawLine(pen, lineStart, lineEnd);
                }
                else
                {
                    // Vertical mirror of the horizontal loop: dividers are horizontal, images are
                    // centred across the width, and the caption uses vertical text below the
                    // image.
                    for (index = 0; index < tabCount; index++)
                    {
                        rect = (Rectangle) layout.Items[index];
                        window = this.toolWindows[index];
                        if (index != 0)
                        {
                            lineStart = rect.Location;
                            lineEnd.X = rect.Right - 1;
                            lineEnd.Y = rect.Top;
                            theGraphics.DrawLine(pen, lineStart, lineEnd);
                        }
                        contentPoint.X = rect.Left + 1;
                        contentPoint.Y = rect.Top + 3;
                        Image image = window.Image;
                        if (image != null)
                        {
                            contentPoint.X += (bounds.Width - image.Width) / 2;
                            theGraphics.DrawImageUnscaled(image, contentPoint);
                            contentPoint.Y += image.Height;
                            contentPoint.X = rect.Left + 1;
                        }
                        if (this.selectedIndex == index)
                        {
                            contentPoint.X += (bounds.Width - textHeight) / 2;
                            StringFormat format = new StringFormat(StringFormatFlags.DirectionVertical);
                            theGraphics.DrawString(window.Text, this.ownerBand.UiToolbarManager.Font, new SolidBrush(this.ownerBand.UiToolbarManager.TextColor), contentPoint, format);
                        }
                    }
                    // Outline order: top edge, bottom edge one pixel inside, right edge at
                    // Bounds.Right, then left.
                    lineStart = bounds.Location;
                    lineEnd.X = bounds.Right - 1;
                    lineEnd.Y = bounds.Top;
                    theGraphics.DrawLine(pen, lineStart, lineEnd);
                    lineStart.X = bounds.Left;
                    lineStart.Y = bounds.Bottom - 1;
                    lineEnd.X = bounds.Right - 1;
                    lineEnd.Y = bounds.Bottom - 1;
                    theGraphics.DrawLine(pen, lineStart, lineEnd);
                    lineStart.X = bounds.Right;
                    lineStart.Y = bounds.Top;
                    lineEnd.X = bounds.Right;
                    lineEnd.Y = bounds.Bottom - 1;
                    theGraphics.DrawLine(pen, lineStart, lineEnd);
                    lineStart = bounds.Location;
                    lineEnd.X = bounds.Left;
                    lineEnd.Y = bounds.Bottom - 1;
                    theGraphics.DrawLine(pen, lineStart, lineEnd);
                }
            }
        }

        protected override void SetLocation(Point point)
        {
            // Lays the tabs end to end from point along the strip axis, each starting where the
            // previous one ends. Every tab's cross-axis coordinate is set to point's.
            this.locationPoint = point;
            bool horizontal = (this.ownerBand is DockableBand) && ((((DockableBand) this.ownerBand).DockingArea != DockAreaTypes.Left) && (((DockableBand) this.ownerBand).DockingArea != DockAreaTypes.Right));
            int count = this.tabLayout.Items.Count;
            int position = 0;
            if (horizontal)
            {
                position = point.X;
            }
            else
            {
                position = point.Y;
            }
            for (int i = 0; i < count; i++)
            {
                Rectangle rectangle = (Rectangle) this.tabLayout.Items[i];
                if (horizontal)
                {
                    rectangle.X = position;
                    rectangle.Y = point.Y;
                    position += rectangle.Width;
                }
                else
                {
                    rectangle.Y = position;
                    rectangle.X = point.X;
                    position += rectangle.Height;
                }
                // ArrayList holds boxed copies, so the changed Rectangle must be written back.
                this.tabLayout.Items[i] = rectangle;
            }
            // Moving Bounds keeps Draw's fill and outline over the same area as the tabs.
            this.tabLayout.Bounds.Location = point;
        }

        protected override void CalcSize(Graphics theGraphics)
        {
            if (this.ownerBand != null)
            {
                // The channel name selects the offsets below; a band that is not a DockableBand,
                // or one docked at the top, keeps the horizontal top layout.
                string channel = "ChannelTop";
                bool horizontal = true;
                if (this.ownerBand is DockableBand)
                {
                    switch (((DockableBand) this.ownerBand).DockingArea)
                    {
                        case DockAreaTypes.Left:
                            channel = "ChannelLeft";
                            horizontal = false;
                            break;

                        case DockAreaTypes.Right:
                            channel = "ChannelRight";
                            horizontal = false;
                            break;

                        case DockAreaTypes.Bottom:
                            channel = "ChannelBottom";
                            break;
                    }
                }
                Size size = this.toolSize;
                int height = 0;
                int textHeight = (int) theGraphics.MeasureString("Iy", this.ownerBand.UiToolbarManager.Font).Height;
                int count = 0;
                count = this.toolWindows.Count;
                // Strip thickness is the largest cross extent of any window: the text height if it
                // has a caption, or the image height (the width when vertical) if that is larger.
                for (int j = 0; j < count; j++)
                {
                    ToolWindow window = this.toolWindows[j];
                    if (window != null)
                    {
                        int thickness = 0;
                        if ((window.Text != null) && (window.Text.Length > 0))
                        {
                            thickness += textHeight;
                        }
                        if (window.Image != null)
                        {
                            int imageExtent = horizontal ? window.Image.Height : window.Image.Width;
                            if (imageExtent > thickness)
                            {
                                thickness = imageExtent;
                            }
                        }
                        if (thickness > height)
                        {
                            height = thickness;
                        }
                    }
                }
                // Example: a text height of 15 and a 16-pixel image give 16, and adding 2 + 2*2
                // makes a thickness of 22.
                height += (channelOffset + (2 * channelPadding));
                if (horizontal)
                {
                    if (size.Height != height)
                    {
                        size.Height = height;
                    }
                }
                else if (size.Width != height)
                {
                    size.Width = height;
                }
                this.tabLayout.Reset();
                int tabWidth = -1;
                // Tabs are 3 pixels thinner than the strip. Bottom docking moves them down by
                // channelOffset and makes them one pixel thicker. Right docking moves them right
                // by channelOffset and uses width minus 2. tabWidth stays -1 only for horizontal
                // layouts, which never read it.
                int tabHeight = size.Height - 3;
                int x = 0;
                int y = 0;
                switch (channel)
                {
                    case "ChannelBottom":
                        y = channelOffset;
                        tabHeight++;
                        break;

                    case "ChannelLeft":
                        tabWidth = size.Width - 3;
                        break;

                    case "ChannelRight":
                        tabWidth = size.Width - 2;
                        x = channelOffset;
                        break;
                }
                Rectangle rect = Rectangle.Empty;
                TabLayout layout = new TabLayout();
                layout.Reset();
                if (horizontal)
                {
                    int widest = 0;
                    x++;
                    layout.Bounds.X = x;
                    layout.Bounds.Y = y;
                    layout.Bounds.Height = tabHeight;
                    SizeF captionSize = Size.Empty;
                    int imagesLength = 0;
                    count = this.toolWindows.Count;
                    for (int k = 0; k < count; k++)
                    {
                        ToolWindow window = this.toolWindows[k];
                        captionSize = theGraphics.MeasureString(window.Text, this.ownerBand.UiToolbarManager.Font);
                        Image image = window.Image;
                        if (image != null)
                        {
                            captionSize.Width += image.Width;
                            imagesLength += image.Width;
                        }
                        if (captionSize.Width > widest)
                        {
                            widest = Convert.ToInt32(captionSize.Width);
                        }
                    }
                    // Strip length is the widest caption plus its image, plus tabSpacing per
                    // window, plus all image widths. Example: two windows with 16-pixel images and
                    // widest 60 give 60+22+32=114.
                    layout.Bounds.Width = (widest + (count * tabSpacing)) + imagesLength;
                    for (int m = 0; m < count; m++)
                    {
                        ToolWindow window = this.toolWindows[m];
                        Image image = window.Image;
                        // Each tab is 10 plus its image width, plus widest for the selected tab,
                        // followed by a 1-pixel gap. In the example, the selected tab is 86 wide
                        // at x 1 and the other is 26 wide at x 88.
                        int tabLength = 10;
                        if (m == this.selectedIndex)
                        {
                            tabLength += widest;
                        }
                        if (image != null)
                        {
                            tabLength += image.Width;
                        }
                        rect = Rectangle.Empty;
                        rect.X = x;
                        rect.Y = y;
                        rect.Width = tabLength;
                        rect.Height = tabHeight;
                        layout.Items.Add(rect);
                        x += rect.Width;
                        x++;
                    }
                    // The tool's length along the strip follows the layout bounds, not the sum of
                    // the tab lengths.
                    size.Width = layout.Bounds.Width;
                }
                else
                {
                    // Vertical mirror of the branch above; captions are measured with vertical
                    // text, so their height is their length along the strip.
                    StringFormat format = new StringFormat(StringFormatFlags.DirectionVertical);
                    int widest = 0;
                    y++;
                    layout.Bounds.X = x;
                    layout.Bounds.Y = y;
                    layout.Bounds.Width = tabWidth;
                    SizeF captionSize = Size.Empty;
                    int imagesLength = 0;
                    count = this.toolWindows.Count;
                    for (int n = 0; n < count; n++)
                    {
                        ToolWindow window = this.toolWindows[n];
                        captionSize = theGraphics.MeasureString(window.Text, this.ownerBand.UiToolbarManager.Font, Point.Empty, format);
                        Image image = window.Image;
                        if (image != null)
                        {
                            captionSize.Height += image.Height;
                            imagesLength += image.Height;
                        }
                        if (captionSize.Height > widest)
                        {
                            widest = Convert.ToInt32(captionSize.Height);
                        }
                    }
                    layout.Bounds.Height = (widest + (count * tabSpacing)) + imagesLength;
                    for (int i = 0; i < count; i++)
                    {
                        ToolWindow window = this.toolWindows[i];
                        Image image = window.Image;
                        int tabLength = 10;
                        if (i == this.selectedIndex)
                        {
                            tabLength += widest;
                        }
                        if (image != null)
                        {
                            tabLength += image.Height;
                        }
                        rect = Rectangle.Empty;
                        rect.X = x;
                        rect.Y = y;
                        rect.Width = tabWidth;
                        rect.Height = tabLength;
                        layout.Items.Add(rect);
                        y += rect.Height;
                        y++;
                    }
                    size.Height = layout.Bounds.Height;
                }
                this.tabLayout = layout;
                this.toolSize = size;
                // The band is asked to reposition because SetLocation must move these origin-based
                // rectangles into place.
                this.ownerBand.NeedsLocationSet = true;
            }
        }

        protected override void GenerateClick()
        {
            // Acts only when hotIndex, set by HitTest, is a valid window index.
            if ((this.hotIndex >= 0) && (this.hotIndex < this.toolWindows.Count))
            {
                ToolWindow window = this.toolWindows[this.hotIndex];
                this.selectedIndex = this.hotIndex;
                // Selection changes tab lengths, because only the selected tab is sized for its
                // caption, so size and location are flagged for recomputation.
                base.NeedsCalcSize = true;
                base.NeedsInvalidate = true;
                this.ParentBand.NeedsLocationSet = true;
                // Each valid click creates a new pane holding only this window; it is registered
                // as a design component in design mode, set to auto-hidden, and the window then
                // slides out.
                this.autoHidePane = new Pane(this.ParentBand.UiToolbarManager.PaneManager, this.ParentBand.UiToolbarManager, new ToolWindow[] { window }, -1);
                if (this.ParentBand.UiToolbarManager.DesignTimeMode)
                {
                    this.ParentBand.UiToolbarManager.AddDesignComponent(this.autoHidePane, this.autoHidePane.Name);
                }
                this.autoHidePane.Visible = true;
                this.autoHidePane.Location = new Point(0, 0x19);
                this.autoHidePane.Size = new Size(150, 150);
                this.autoHidePane.PaneState = PaneStates.AutoHidden;
                window.Slide(SlideDirections.Out, true);
            }
        }

        protected override ToolHitTestValues HitTest(Point pt)
        {
            // Returns Normal when the point lies in any tab and records that tab in hotIndex. A
            // miss returns None and leaves hotIndex unchanged.
            ToolHitTestValues normal = ToolHitTestValues.None;
            int count = this.tabLayout.Items.Count;
            for (int i = 0; i < count; i++)
            {
                Rectangle rectangle = (Rectangle) this.tabLayout.Items[i];
                if (rectangle.Contains(pt))
                {
                    normal = ToolHitTestValues.Normal;
                    if (this.hotIndex == i)
                    {
                        break;
                    }
                    this.hotIndex = i;
                    break;
                }
            }
            return normal;
        }

        public ToolWindowCollection ToolWindows
        {
            get
            {
                return this.toolWindows;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        public override Size Size
        {
            get
            {
                // This is the size measured by CalcSize; a value set here lasts only until the
                // next CalcSize recomputes both dimensions.
                return this.toolSize;
            }
            set
            {
                this.toolSize = value;
            }
        }

        /// <summary>
        /// Keeping Bounds as a field lets SetLocation move it in place on this.tabLayout; copies of
        /// the struct share the same Items list.
        /// </summary>
        private struct TabLayout
        {
            public Rectangle Bounds;
            public ArrayList Items;
            public void Reset()
            {
                this.Bounds = Rectangle.Empty;
                this.Items = new ArrayList();
            }
        }
    }
}
