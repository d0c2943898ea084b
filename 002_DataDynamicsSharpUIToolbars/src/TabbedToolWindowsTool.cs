namespace DataDynamics.SharpUI.Toolbars
{
    using System;
    using System.Collections;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Strip of tabs, one per tool window. Clicking a tab slides that window out in an auto-hidden
    /// pane. Tab order matches the toolWindows index.
    /// </summary>
    internal class TabbedToolWindowsTool : Tool
    {
        private ToolWindowCollection toolWindows;
        private TabLayout tabLayout;
        private Size toolSize;
        private Pane autoHidePane;
        private int hotIndex;
        private System.ComponentModel.Container components = null;
        private int selectedIndex = 0;
        /// <summary>
        /// tabSpacing is added once per tab to the strip length. channelOffset and channelPadding
        /// add to the strip thickness.
        /// </summary>
        private static int tabSpacing = 11;
        private static int channelOffset = 2;
        private static int channelPadding = 2;

        public TabbedToolWindowsTool()
        {
            this.toolWindows = new ToolWindowCollection();
            // tabLayout is a struct, so Reset must run to create Items before any layout code uses
            // it.
            this.tabLayout.Reset();
        }

        /// <summary>
        /// The copy constructor clones each tool window so the copy does not share windows with the
        /// source. tabLayout is not reset here, and its Items stay null until CalcSize runs.
        /// </summary>
        internal TabbedToolWindowsTool(TabbedToolWindowsTool tool, Band band, string name) : base(tool, band, name)
        {
            this.toolWindows = new ToolWindowCollection();
            int count = tool.toolWindows.Count;
            for (int i = 0; i < count; i++)
            {
                this.toolWindows.Add(tool.toolWindows[i].Clone());
            }
        }

        public override Tool Clone()
        {
            return new TabbedToolWindowsTool(this, this.ParentBand, string.Empty);
        }

        /// <summary>
        /// Only the selected tab draws its text; other tabs show just their image. Indexes into
        /// toolWindows follow tabLayout.Items, so both must have the same count.
        /// </summary>
        internal override void Draw(Graphics theGraphics, Point point)
        {
            if (this.ownerBand != null)
            {
                Pen pen = new Pen(new SolidBrush(SystemColors.ControlDark), 1f);
                // Text height is measured with a sample that has both an ascender and a descender.
                // It is used to center captions.
                int num = (int) theGraphics.MeasureString("Iy", this.ownerBand.UiToolbarManager.Font).Height;
                // flag is true for a horizontal strip, meaning the band is not docked left or
                // right.
                bool flag = (this.ownerBand is DockableBand) && ((((DockableBand) this.ownerBand).DockingArea != DockAreaTypes.Left) && (((DockableBand) this.ownerBand).DockingArea != DockAreaTypes.Right));
                int count = this.tabLayout.Items.Count;
                Rectangle empty = Rectangle.Empty;
                TabLayout layout = this.tabLayout;
                Rectangle rect = Rectangle.Empty;
                ToolWindow window = null;
                Point point3 = Point.Empty;
                Point point4 = Point.Empty;
                Point point5 = Point.Empty;
                theGraphics.FillRectangle(new SolidBrush(this.ownerBand.UiToolbarManager.BackColor), layout.Bounds);
                empty = layout.Bounds;
                int num2 = layout.Items.Count;
                int index;
                if (flag)
                {
                    for (index = 0; index < num2; index++)
                    {
                        rect = (Rectangle) layout.Items[index];
                        window = this.toolWindows[index];
                        // Each tab after the first gets a separator line at its leading edge.
                        if (index != 0)
                        {
                            point4 = rect.Location;
                            point5 = Point.Empty;
                            point5.X = rect.Left;
                            point5.Y = rect.Bottom - 1;
                            theGraphics.DrawLine(pen, point4, point5);
                        }
                        point3.X = rect.Left + 3;
                        point3.Y = rect.Top + 1;
                        Image image = window.Image;
                        if (image != null)
                        {
                            // Images are centered on the strip's cross axis. Then the Y is reset
                            // so text centering starts again from the tab top.
                            point3.Y += (empty.Height - image.Height) / 2;
                            theGraphics.DrawImageUnscaled(image, point3);
                            point3.X += image.Width;
                            point3.Y = rect.Top + 1;
                        }
                        if (this.selectedIndex == index)
                        {
                            point3.Y += (empty.Height - num) / 2;
                            theGraphics.DrawString(window.Text, this.ownerBand.UiToolbarManager.Font, new SolidBrush(this.ownerBand.UiToolbarManager.TextColor), point3);
                        }
                    }
                    // Frame of the strip. The bottom edge is drawn at Bottom rather than Bottom -
                    // 1.
                    point4 = empty.Location;
                    point5 = Point.Empty;
                    point5.X = empty.Left;
                    point5.Y = empty.Bottom - 1;
                    theGraphics.DrawLine(pen, point4, point5);
                    point4.X = empty.Right - 1;
                    point4.Y = empty.Top;
                    point5.X = empty.Right - 1;
                    point5.Y = empty.Bottom - 1;
                    theGraphics.DrawLine(pen, point4, point5);
                    point4.X = empty.Left;
                    point4.Y = empty.Bottom;
                    point5.X = empty.Right - 1;
                    point5.Y = empty.Bottom;
                    theGraphics.DrawLine(pen, point4, point5);
                    point4.X = empty.Left;
                    point4.Y = empty.Top;
                    point5.X = empty.Right - 1;
                    point5.Y = empty.Top;
                    theGraphics.DrawLine(pen, point4, point5);
                }
                else
                {
                    for (index = 0; index < num2; index++)
                    {
                        rect = (Rectangle) layout.Items[index];
                        window = this.toolWindows[index];
                        if (index != 0)
                        {
                            point4 = rect.Location;
                            point5.X = rect.Right - 1;
                            point5.Y = rect.Top;
                            theGraphics.DrawLine(pen, point4, point5);
                        }
                        point3.X = rect.Left + 1;
                        point3.Y = rect.Top + 3;
                        Image image2 = window.Image;
                        if (image2 != null)
                        {
                            point3.X += (empty.Width - image2.Width) / 2;
                            theGraphics.DrawImageUnscaled(image2, point3);
                            point3.Y += image2.Height;
                            point3.X = rect.Left + 1;
                        }
                        if (this.selectedIndex == index)
                        {
                            point3.X += (empty.Width - num) / 2;
                            // Vertical strips draw text with vertical direction so it reads along
                            // the tab.
                            StringFormat format = new StringFormat(StringFormatFlags.DirectionVertical);
                            theGraphics.DrawString(window.Text, this.ownerBand.UiToolbarManager.Font, new SolidBrush(this.ownerBand.UiToolbarManager.TextColor), point3, format);
                        }
                    }
                    point4 = empty.Location;
                    point5.X = empty.Right - 1;
                    point5.Y = empty.Top;
                    theGraphics.DrawLine(pen, point4, point5);
                    point4.X = empty.Left;
                    point4.Y = empty.Bottom - 1;
                    point5.X = empty.Right - 1;
                    point5.Y = empty.Bottom - 1;
                    theGraphics.DrawLine(pen, point4, point5);
                    point4.X = empty.Right;
                    point4.Y = empty.Top;
                    point5.X = empty.Right;
                    point5.Y = empty.Bottom - 1;
                    theGraphics.DrawLine(pen, point4, point5);
                    point4 = empty.Location;
                    point5.X = empty.Left;
                    point5.Y = empty.Bottom - 1;
                    theGraphics.DrawLine(pen, point4, point5);
                }
            }
        }

        /// <summary>
        /// Stacks the tabs end to end from the given point along the strip's axis, using the widths
        /// or heights computed by CalcSize. The items must already exist.
        /// </summary>
        protected override void SetLocation(Point point)
        {
            this.locationPoint = point;
            bool flag = (this.ownerBand is DockableBand) && ((((DockableBand) this.ownerBand).DockingArea != DockAreaTypes.Left) && (((DockableBand) this.ownerBand).DockingArea != DockAreaTypes.Right));
            int count = this.tabLayout.Items.Count;
            int num2 = 0;
            if (flag)
            {
                num2 = point.X;
            }
            else
            {
                num2 = point.Y;
            }
            for (int i = 0; i < count; i++)
            {
                Rectangle rectangle = (Rectangle) this.tabLayout.Items[i];
                if (flag)
                {
                    rectangle.X = num2;
                    rectangle.Y = point.Y;
                    num2 += rectangle.Width;
                }
                else
                {
                    rectangle.Y = num2;
                    rectangle.X = point.X;
                    num2 += rectangle.Height;
                }
                this.tabLayout.Items[i] = rectangle;
            }
            // Bounds is a field of a struct held in a field, so this assignment updates the stored
            // layout in place.
            this.tabLayout.Bounds.Location = point;
        }

        /// <summary>
        /// Recomputes the strip thickness and the tab rectangles for the current docking side.
        /// Horizontal is the default for bands that are not dockable or are docked top or bottom.
        /// </summary>
        protected override void CalcSize(Graphics theGraphics)
        {
            if (this.ownerBand != null)
            {
                string str = "ChannelTop";
                bool flag = true;
                if (this.ownerBand is DockableBand)
                {
                    switch (((DockableBand) this.ownerBand).DockingArea)
                    {
                        case DockAreaTypes.Left:
                            str = "ChannelLeft";
                            flag = false;
                            break;

                        case DockAreaTypes.Right:
                            str = "ChannelRight";
                            flag = false;
                            break;

                        case DockAreaTypes.Bottom:
                            str = "ChannelBottom";
                            break;
                    }
                }
                Size size = this.toolSize;
                int height = 0;
                // Here index holds the text line height, not an index.
                int index = (int) theGraphics.MeasureString("Iy", this.ownerBand.UiToolbarManager.Font).Height;
                int count = 0;
                count = this.toolWindows.Count;
                for (int j = 0; j < count; j++)
                {
                    ToolWindow window = this.toolWindows[j];
                    if (window != null)
                    {
                        int num6 = 0;
                        // The thickness needed by each window is the larger of its text height and
                        // its image extent across the strip. Empty text contributes 0.
                        if ((window.Text != null) && (window.Text.Length > 0))
                        {
                            num6 += index;
                        }
                        if (window.Image != null)
                        {
                            int num7 = flag ? window.Image.Height : window.Image.Width;
                            if (num7 > num6)
                            {
                                num6 = num7;
                            }
                        }
                        if (num6 > height)
                        {
                            height = num6;
                        }
                    }
                }
                // Example: a text height of 15 with channelOffset 2 and channelPadding 2 gives a
                // thickness of 21.
                height += (channelOffset + (2 * channelPadding));
                if (flag)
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
                int num8 = -1;
                // The tab cross size is 3 less than the thickness. Bottom and right channels are
                // shifted by channelOffset toward the inside.
                int num9 = size.Height - 3;
                int x = 0;
                int y = 0;
                switch (str)
                {
                    case "ChannelBottom":
                        y = channelOffset;
                        num9++;
                        break;

                    case "ChannelLeft":
                        num8 = size.Width - 3;
                        break;

                    case "ChannelRight":
                        num8 = size.Width - 2;
                        x = channelOffset;
                        break;
                }
                Rectangle rect = Rectangle.Empty;
                TabLayout layout = new TabLayout();
                layout.Reset();
                if (flag)
                {
                    int num11 = 0;
                    x++;
                    layout.Bounds.X = x;
                    layout.Bounds.Y = y;
                    layout.Bounds.Height = num9;
                    SizeF ef = Size.Empty;
                    int num10 = 0;
                    count = this.toolWindows.Count;
                    for (int k = 0; k < count; k++)
                    {
                        ToolWindow window2 = this.toolWindows[k];
                        ef = theGraphics.MeasureString(window2.Text, this.ownerBand.UiToolbarManager.Font);
                        Image image = window2.Image;
                        if (image != null)
                        {
                            ef.Width += image.Width;
                            num10 += image.Width;
                        }
                        if (ef.Width > num11)
                        {
                            num11 = Convert.ToInt32(ef.Width);
                        }
                    }
                    // The strip length is the widest text-plus-image, plus tabSpacing per tab,
                    // plus all image widths. Example: widest 60, 3 tabs and 32 of images gives 60
                    // + 33 + 32 = 125.
                    layout.Bounds.Width = (num11 + (count * tabSpacing)) + num10;
                    for (int m = 0; m < count; m++)
                    {
                        ToolWindow window3 = this.toolWindows[m];
                        Image image2 = window3.Image;
                        // Each tab is 10 pixels plus its image. Only the selected tab is widened
                        // to fit the widest caption, and a 1-pixel gap follows each tab.
                        int num12 = 10;
                        if (m == this.selectedIndex)
                        {
                            num12 += num11;
                        }
                        if (image2 != null)
                        {
                            num12 += image2.Width;
                        }
                        rect = Rectangle.Empty;
                        rect.X = x;
                        rect.Y = y;
                        rect.Width = num12;
                        rect.Height = num9;
                        layout.Items.Add(rect);
                        x += rect.Width;
                        x++;
                    }
                    size.Width = layout.Bounds.Width;
                }
                else
                {
                    StringFormat format = new StringFormat(StringFormatFlags.DirectionVertical);
                    int num14 = 0;
                    y++;
                    layout.Bounds.X = x;
                    layout.Bounds.Y = y;
                    layout.Bounds.Width = num8;
                    SizeF ef2 = Size.Empty;
                    int num15 = 0;
                    count = this.toolWindows.Count;
                    for (int n = 0; n < count; n++)
                    {
                        ToolWindow window4 = this.toolWindows[n];
                        ef2 = theGraphics.MeasureString(window4.Text, this.ownerBand.UiToolbarManager.Font, Point.Empty, format);
                        Image image3 = window4.Image;
                        if (image3 != null)
                        {
                            ef2.Height += image3.Height;
                            num15 += image3.Height;
                        }
                        if (ef2.Height > num14)
                        {
                            num14 = Convert.ToInt32(ef2.Height);
                        }
                    }
                    layout.Bounds.Height = (num14 + (count * tabSpacing)) + num15;
                    for (int num17 = 0; num17 < count; num17++)
                    {
                        ToolWindow window5 = this.toolWindows[num17];
                        Image image4 = window5.Image;
                        int num18 = 10;
                        if (num17 == this.selectedIndex)
                        {
                            num18 += num14;
                        }
                        if (image4 != null)
                        {
                            num18 += image4.Height;
                        }
                        rect = Rectangle.Empty;
                        rect.X = x;
                        rect.Y = y;
                        rect.Width = num8;
                        rect.Height = num18;
                        layout.Items.Add(rect);
                        y += rect.Height;
                        y++;
                    }
                    size.Height = layout.Bounds.Height;
                }
                // The new layout replaces the old one whole. The band is flagged so SetLocation
                // runs again and positions the fresh rectangles.
                this.tabLayout = layout;
                this.toolSize = size;
                this.ownerBand.NeedsLocationSet = true;
            }
        }

        protected override void GenerateClick()
        {
            // A click only acts when hotIndex names an existing window; it is set by HitTest.
            if ((this.hotIndex >= 0) && (this.hotIndex < this.toolWindows.Count))
            {
                ToolWindow window = this.toolWindows[this.hotIndex];
                // The clicked tab becomes the selected one, so the size and location are
                // recomputed for its wider caption.
                this.selectedIndex = this.hotIndex;
                base.NeedsCalcSize = true;
                base.NeedsInvalidate = true;
                this.ParentBand.NeedsLocationSet = true;
                // A new single-window pane is created for every click, and its state is set to
                // auto-hidden before the window slides out.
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

        /// <summary>
        /// Records the tab under the point as hot. When no tab contains the point, hotIndex keeps
        /// its previous value.
        /// </summary>
        protected override ToolHitTestValues HitTest(Point pt)
        {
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
                return this.toolSize;
            }
            set
            {
                this.toolSize = value;
            }
        }

        /// <summary>
        /// Mutable struct. Callers change Bounds through the field and replace Items entries by
        /// index, which relies on it being stored in a field rather than copied.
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
