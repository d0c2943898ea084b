/*
 * Draws a pane's chrome with the operating system's visual-style parts, reached through one shared
 * XPThemes instance: the pane background, the caption bar and its text, the close, pin, collapse
 * and expand buttons, tab items, the button area and the channel background. Tab items always come
 * from the theme's upright tab part. Each one is drawn into an offscreen bitmap first and then
 * copied onto the target Graphics, rotated to match the tab edge. After the tab image is placed,
 * the tab's icon and shortened caption are laid out in the remaining rectangle. The toolbar
 * manager's RightToLeftInternal flag switches horizontal captions to reverse shortening and far
 * alignment.
 */
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Toolbars
{
    internal class ThemedToolbarRenderer : IPaneRenderer
    {
        /// <summary>
        /// The only state this renderer keeps; every themed draw call goes through it with the
        /// window Handle of the pane or channel being painted.
        /// </summary>
        readonly XPThemes xpThemes = new XPThemes();

        public ThemedToolbarRenderer()
        {
        }

        /// <summary>
        /// Fills the whole client rectangle of the pane with the theme's tab-pane part in its
        /// normal state.
        /// </summary>
        public void DrawBackground(Graphics g, Pane pane)
        {
            xpThemes.DrawTab(
                pane.Handle,
                g,
                pane.ClientRectangle,
                NativeMethods.TabPart.TABP_PANE,
                NativeMethods.TabState.TST_NORMAL);
        }

        public void DrawTitlebar(Graphics g, Pane pane, Rectangle area, bool focused)
        {   
            // The small caption part is drawn active when the pane has focus and inactive
            // otherwise. The focused flag is the only input that changes its look.
            NativeMethods.ThemeStates state = NativeMethods.ThemeStates.FST_ACTIVE;
            if (!focused)
                state = NativeMethods.ThemeStates.FST_INACTIVE;
            xpThemes.DrawTheme(
                    pane.Handle,
                    g,
                    area,
                    NativeMethods.ThemeParts.FP_SMALLCAPTION,
                    state
                );
        }

        /// <summary>
        /// Uses the system caption text colours rather than the toolbar manager's TextColor, so the
        /// text tracks the caption state chosen in DrawTitlebar.
        /// </summary>
        public void DrawTitlebarText(Graphics g, Pane pane, Rectangle area, bool focused)
        {
            Color Color = SystemColors.ActiveCaptionText;
            if (!focused)
                Color = SystemColors.InactiveCaptionText;          

            // Stays empty when the pane has no selected tool window, so DrawString still runs but
            // paints nothing visible.
            string Text = "";          
            StringFormat StringFormat = new StringFormat();
            if (pane.SelectedToolWindow != null)
            {
                // In right-to-left mode the caption is shortened with ShortenStringReverse and
                // aligned to the far edge. Otherwise the default near alignment is used with
                // ShortenString. Both fit the text to area.Width using the manager's font.
                if (pane.PaneManager.ToolbarManager.RightToLeftInternal)
                {
                    StringFormat.Alignment = StringAlignment.Far;
                    Text = Pane.ShortenStringReverse(
                        pane.SelectedToolWindow.Text,
                        pane.PaneManager.ToolbarManager.Font,
                        area.Width,
                        g);
                }
                else
                {
                    Text = Pane.ShortenString(
                        pane.SelectedToolWindow.Text,
                        pane.PaneManager.ToolbarManager.Font,
                        area.Width,
                        g);
                }
            }

            g.DrawString(
                Text,
                pane.PaneManager.ToolbarManager.Font,
                new SolidBrush(Color),                
                area,
                StringFormat);
        }

        public void DrawClose(Graphics g, Pane pane, Rectangle area, bool focused)
        {
            // Shrinks the button one pixel on every side, so a 16x16 area becomes 14x14 at offset
            // (1,1), which leaves a gap between the themed button and the caption edge.
            area.Inflate(-1, -1);

            NativeMethods.ThemeStates state = NativeMethods.ThemeStates.FST_ACTIVE;
            // The close button is drawn with the inactive state only while ToolState is CloseHot.
            // Every other tool state keeps it active.
            if (pane.ToolState == ToolbarMessageKind.CloseHot)
                state = NativeMethods.ThemeStates.FST_INACTIVE;
            xpThemes.DrawTheme(
                    pane.Handle,
                    g,
                    area,
                    NativeMethods.ThemeParts.FP_CLOSEBUTTON,
                    state
                );
        }

        public void DrawPin(Graphics g, Pane pane, Rectangle area, bool focused)
        {
            // The pin button reuses a generic theme button frame, then lays its own pin or unpin
            // bitmap over it; the frame is drawn first so the glyph stays on top.
            area.Inflate(-1, -1);

            NativeMethods.ThemeStates state = NativeMethods.ThemeStates.FST_ACTIVE;
            if (pane.ToolState == ToolbarMessageKind.PinHot)
                state = NativeMethods.ThemeStates.FST_INACTIVE;
            xpThemes.DrawTheme(
                    pane.Handle,
                    g,
                    area,
                    NativeMethods.ThemeParts.FP_DONTCAREBUTTON,
                    state
                );

            // The glyph starts 4 pixels right and down from the inflated frame's corner. For an
            // area at (100,2), the frame sits at (101,3) and the pin at (105,7).
            Rectangle pinRect = area;
            pinRect.X += 4;
            pinRect.Y += 4;

            // Docked panes show the pin image. Any other PaneState shows the unpin image, moved 3
            // pixels back to the left, which gives x offset 1 from the frame in that case.
            if (pane.PaneState == PaneStates.Docked)
                g.DrawImageUnscaled(Pane.PinImage, pinRect);
            else
            {
                pinRect.X -= 3;
                g.DrawImageUnscaled(Pane.UnpinImage, pinRect);
            }
        }

        public void DrawCollapse(Graphics g, Pane pane, Rectangle area, bool focused)
        {
            area.Inflate(-1, -1);

            NativeMethods.ThemeStates state = NativeMethods.ThemeStates.FST_ACTIVE;
            // Because the first test always holds when the second does, the state becomes inactive
            // only while ToolState is CollapseDown. A hot collapse button keeps the active state.
            if (pane.ToolState != ToolbarMessageKind.CollapseHot && pane.ToolState == ToolbarMessageKind.CollapseDown)
                state = NativeMethods.ThemeStates.FST_INACTIVE;
            xpThemes.DrawTheme(
                    pane.Handle,
                    g,
                    area,
                    NativeMethods.ThemeParts.FP_DONTCAREBUTTON,
                    state
                );
        }

        public void DrawExpand(Graphics g, Pane pane, Rectangle area, bool focused)
        {
            area.Inflate(-1, -1);

            NativeMethods.ThemeStates state = NativeMethods.ThemeStates.FST_ACTIVE;
            // The same rule as DrawCollapse: inactive only while ToolState is ExpandDown, drawn
            // with the minimize-style caption button part.
            if (pane.ToolState != ToolbarMessageKind.ExpandHot && pane.ToolState == ToolbarMessageKind.ExpandDown)
                state = NativeMethods.ThemeStates.FST_INACTIVE;
            xpThemes.DrawTheme(
                    pane.Handle,
                    g,
                    area,
                    NativeMethods.ThemeParts.FP_MINCLOSEBUTTON,
                    state
                );
        }

        /// <summary>
        /// Draws nothing; the empty body only satisfies the IPaneRenderer member.
        /// </summary>
        public void DrawTabBackground(Graphics g, Pane pane, Rectangle area, TabOptions options)
        {
        }

        /// <summary>
        /// Draws an unselected tab. It renders the themed tab item into a bitmap sized for the tab
        /// edge, rotates that onto g, then places the icon and shortened caption inside the
        /// remaining text rectangle.
        /// </summary>
        public void DrawTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options)
        {
            Rectangle TextRect = area;
            Rectangle DrawRect = area;
            // Only the artwork rectangle loses two pixels of height, while TextRect keeps the full
            // area. Icon and text centring below use this reduced height: a 24-pixel area centres
            // a 16-pixel icon at +3.
            DrawRect.Height -= 2;
            TabPositions p = options.Position;
            // Left and Right tabs are vertical. For them the bitmap swaps width and height, and
            // the caption is shortened against height and drawn rotated.
            bool vertical = (p == TabPositions.Left || p == TabPositions.Right);
            Bitmap TabImage = null;
            Graphics TabGraphics = null;
            TabImage = new Bitmap(DrawRect.Width, DrawRect.Height);
            TabGraphics = Graphics.FromImage(TabImage);
            switch (options.Position)
            {
                // The upright tab is flipped 180 degrees. The translate is applied to points
                // before the rotation, so a point (x,y) lands at (W−x, H−y). Drawing at
                // (−Left,−Top) therefore fills Left..Left+W and Top..Top+H upside down. With
                // Left=10 and W=60, image x from −10 to 50 maps to device x 70 down to 10.
                case TabPositions.Bottom:
                    TabImage = new Bitmap(DrawRect.Width, DrawRect.Height);
                    TabGraphics = Graphics.FromImage(TabImage);
                    xpThemes.DrawTab(
                        pane.Handle,
                        TabGraphics,
                        new Rectangle(0, 0, DrawRect.Width, DrawRect.Height),
                        NativeMethods.TabPart.TABP_TABITEM,
                        NativeMethods.TabState.TST_NORMAL);
		            g.RotateTransform(180);
		            g.TranslateTransform(-TabImage.Width,-TabImage.Height);
                    g.DrawImageUnscaled(TabImage, -DrawRect.Left, -DrawRect.Top);
                    break;

                case TabPositions.Top:
                    TabImage = new Bitmap(DrawRect.Width, DrawRect.Height);
                    TabGraphics = Graphics.FromImage(TabImage);
                    xpThemes.DrawTab(
                        pane.Handle,
                        TabGraphics,
                        new Rectangle(0, 0, DrawRect.Width, DrawRect.Height),
                        NativeMethods.TabPart.TABP_TABITEM,
                        NativeMethods.TabState.TST_NORMAL);
                    g.DrawImageUnscaled(TabImage, DrawRect.Left, DrawRect.Top);
                    break;

                case TabPositions.Left:
                    // The bitmap is Height wide and Width+2 tall. After the 270-degree rotation a
                    // point (x,y) lands at (y, H−x), so drawing at (−Top, Left) covers device x
                    // Left..Left+W+2 and y Top..Top+H. The tab therefore reaches two pixels beyond
                    // the right edge of the area.
                    TabImage = new Bitmap(DrawRect.Height, DrawRect.Width + 2);
                    TabGraphics = Graphics.FromImage(TabImage);
                    xpThemes.DrawTab(
                        pane.Handle, 
                        TabGraphics,
                        new Rectangle(0, 0, DrawRect.Height, DrawRect.Width + 2),
                        NativeMethods.TabPart.TABP_TABITEM, 
                        NativeMethods.TabState.TST_NORMAL);
                    g.RotateTransform(270);
                    g.TranslateTransform(-TabImage.Width,0);
                    g.DrawImageUnscaled(TabImage, -DrawRect.Top, DrawRect.Left);
                    break;

                case TabPositions.Right:
                    // With the 90-degree rotation and translate by −W, a point (x,y) lands at
                    // (W−y, x). Drawing at (Top, −Left) places the image across device x
                    // Left..Left+W and y Top..Top+H, turned the opposite way to the Left case.
                    TabImage = new Bitmap(DrawRect.Height, DrawRect.Width);
                    TabGraphics = Graphics.FromImage(TabImage);
                    xpThemes.DrawTab(
                        pane.Handle,
                        TabGraphics,
                        new Rectangle(0, 0, DrawRect.Height, DrawRect.Width),
                        NativeMethods.TabPart.TABP_TABITEM,
                        NativeMethods.TabState.TST_NORMAL);
                    g.RotateTransform(90);
                    g.TranslateTransform(0,-TabImage.Height);
                    g.DrawImageUnscaled(TabImage, DrawRect.Top, -DrawRect.Left);
                    break;
            }
            // ResetTransform clears every transform on g, including any the caller had set. The
            // icon and text below are laid out in plain device coordinates.
            TabGraphics.Dispose();
            g.ResetTransform();
            TabImage.Dispose();

            bool ShowIcons = options.ShowIcons;
            Image Image = null;
            // Horizontal right-to-left tabs put the icon 4 pixels in from the right edge. The text
            // rectangle then restarts at the tab's left, narrowed by the icon width and by 6 more
            // pixels.
            if (!vertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
            {
                Image = toolWindow.Image;
                if (ShowIcons && Image != null)
                {
                    TextRect.Y += (DrawRect.Height - Image.Height) / 2;
                    TextRect.X += DrawRect.Width - Image.Width - 4;
                    g.DrawImageUnscaled(Image, TextRect);
                    TextRect.X = DrawRect.X;
                    TextRect.Width -= Image.Width;
                }
                else
                    TextRect.X += 6;
                TextRect.Width -= 6;
            }
            else
            {
                Image = toolWindow.Image;
                // Vertical tabs stack the icon at the top, centred across the width. The text
                // starts 6 pixels below the icon, or 6 from the top without an icon. For a
                // 16-pixel icon and a 100-pixel area, Y grows by 22 and Height becomes 78.
                if (vertical)
                {
                    if (ShowIcons && Image != null)
                    {
                        TextRect.X += (DrawRect.Width - Image.Width) / 2;
                        TextRect.Y += 4;
                        g.DrawImageUnscaled(Image, TextRect);
                        TextRect.Y += 2;
                        TextRect.Y += Image.Height;
                        TextRect.Height -= Image.Height;
                    }
                    else
                        TextRect.Y += 6;
                    TextRect.Height -= 6;
                }
                else
                {
                    // Left-to-right horizontal layout: the icon sits 4 pixels in and vertically
                    // centred, and the text begins 2 pixels after it. With X=0, Width=100 and a
                    // 16-pixel icon, the text gets X=22 and Width=78.
                    if (ShowIcons && Image != null)
                    {
                        TextRect.Y += (DrawRect.Height - Image.Height) / 2;
                        TextRect.X += 4;
                        g.DrawImageUnscaled(Image, TextRect);
                        TextRect.X += 2;
                        TextRect.X += Image.Width;
                        TextRect.Width -= Image.Width;
                    }
                    else
                        TextRect.X += 6;
                    TextRect.Width -= 6;
                }
            }

            // Measures the line height of a sample with a capital and a descender. That height
            // becomes the text band's thickness, so the caption is centred across the tab
            // regardless of the icon's size.
            int TextHeight = (int)g.MeasureString("Iy", pane.PaneManager.ToolbarManager.Font).Height;
            if (vertical)
            {
                // For vertical tabs the band's width is the text height, centred in DrawRect's
                // width, while its height still holds the length left after the icon.
                TextRect.Width = TextHeight;
                TextRect.X = DrawRect.X + (DrawRect.Width - TextHeight) / 2;
            }
            else
            {
                TextRect.Height = TextHeight;
                TextRect.Y = DrawRect.Y + (DrawRect.Height - TextHeight) / 2;
            }

            string Text;
            StringFormat sf = new StringFormat();
            // The text length limit follows the reading direction. Vertical captions are fitted to
            // TextRect.Height, and horizontal ones to TextRect.Width, reversed and far-aligned
            // when right-to-left is on.
            if (!vertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
            {
                sf.Alignment = StringAlignment.Far;
                Text = Pane.ShortenStringReverse(
                    toolWindow.Text,
                    pane.PaneManager.ToolbarManager.Font,
                    TextRect.Width,
                    g);
            }
            else
            {
                if (vertical)
                {
                    Text = Pane.ShortenString(
                        toolWindow.Text,
                        pane.PaneManager.ToolbarManager.Font, 
                        TextRect.Height,
                        g);
                }
                else
                {
                    Text = Pane.ShortenString(
                        toolWindow.Text,
                        pane.PaneManager.ToolbarManager.Font,
                        TextRect.Width,
                        g);
                }
            }

            // Horizontal tabs draw the text directly in TextRect. Bottom tabs are not rotated
            // here, so only their artwork is flipped.
            switch (p)
            {
                case TabPositions.Top:
                case TabPositions.Bottom:
                    g.DrawString(
                        Text,
                        pane.PaneManager.ToolbarManager.Font,
                        new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
                        TextRect,
                        sf);
                    break;

                case TabPositions.Left:
                    // The 270-degree turn plus translate by −TextRect.Height maps the point (−Top,
                    // Left) to TextRect's bottom-left. The caption starts there and reads upward,
                    // and the transform is reset immediately afterwards.
                    g.RotateTransform(270);
                    g.TranslateTransform(-TextRect.Height, 0);
                    g.DrawString(
                        Text,
                        pane.PaneManager.ToolbarManager.Font,
                        new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
                        -TextRect.Top,
                        TextRect.Left,
                        sf);
                    g.ResetTransform();
                    break;

                case TabPositions.Right:
                    // The 90-degree turn plus translate by −TextRect.Width maps (Top, −Left) to
                    // TextRect's top-right. The caption reads downward from there before the
                    // transform is cleared again.
                    g.RotateTransform(90);
                    g.TranslateTransform(0,-TextRect.Width);
                    g.DrawString(
                        Text,
                        pane.PaneManager.ToolbarManager.Font,
                        new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
                        TextRect.Top,
                        -TextRect.Left,
                        sf);
                    g.ResetTransform();
                    break;                    
            }
        }

        /// <summary>
        /// Follows the same steps as DrawTab but uses the theme's selected tab state. The artwork
        /// rectangle is also widened by two pixels instead of shortened, so the selected tab stands
        /// out over its neighbours.
        /// </summary>
        public void DrawSelectedTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options)
        {
            Rectangle TextRect = area;
            Rectangle DrawRect = area;
            // Width rather than Height grows here, and DrawRect.Height equals the area's height.
            // Icon centring, the right-to-left icon position and the text band therefore use these
            // sizes, not the ones DrawTab uses.
            DrawRect.Width += 2;
            TabPositions p = options.Position;
            bool Vertical = (p == TabPositions.Left || p == TabPositions.Right);

            Bitmap TabImage = null;
            Graphics TabGraphics = null;
            TabImage = new Bitmap(DrawRect.Width, DrawRect.Height);
            TabGraphics = Graphics.FromImage(TabImage);
            switch (options.Position)
            {
                case TabPositions.Bottom:
                    TabImage = new Bitmap(DrawRect.Width, DrawRect.Height);
                    TabGraphics = Graphics.FromImage(TabImage);
                    xpThemes.DrawTab(
                        pane.Handle,
                        TabGraphics,
                        new Rectangle(0, 0, DrawRect.Width, DrawRect.Height),
                        NativeMethods.TabPart.TABP_TABITEM,
                        NativeMethods.TabState.TST_SELECTED);
                    g.RotateTransform(180);
                    g.TranslateTransform(-TabImage.Width, -TabImage.Height);
                    g.DrawImageUnscaled(TabImage, -DrawRect.Left, -DrawRect.Top);
                    break;

                case TabPositions.Top:
                    TabImage = new Bitmap(DrawRect.Width, DrawRect.Height);
                    TabGraphics = Graphics.FromImage(TabImage);
                    xpThemes.DrawTab(
                        pane.Handle,
                        TabGraphics,
                        new Rectangle(0, 0, DrawRect.Width, DrawRect.Height),
                        NativeMethods.TabPart.TABP_TABITEM,
                        NativeMethods.TabState.TST_SELECTED);
                    g.DrawImageUnscaled(TabImage, DrawRect.Left, DrawRect.Top);
                    break;

                case TabPositions.Left:
                    TabImage = new Bitmap(DrawRect.Height, DrawRect.Width + 2);
                    TabGraphics = Graphics.FromImage(TabImage);
                    xpThemes.DrawTab(
                        pane.Handle,
                        TabGraphics,
                        new Rectangle(0, 0, DrawRect.Height, DrawRect.Width + 2),
                        NativeMethods.TabPart.TABP_TABITEM,
                        NativeMethods.TabState.TST_SELECTED);
                    g.RotateTransform(270);
                    g.TranslateTransform(-TabImage.Width , 0);
                    g.DrawImageUnscaled(TabImage, -DrawRect.Top, DrawRect.Left);
                    break;

                case TabPositions.Right:
                    TabImage = new Bitmap(DrawRect.Height, DrawRect.Width);
                    TabGraphics = Graphics.FromImage(TabImage);
                    xpThemes.DrawTab(
                        pane.Handle,
                        TabGraphics,
                        new Rectangle(0, 0, DrawRect.Height, DrawRect.Width),
                        NativeMethods.TabPart.TABP_TABITEM,
                        NativeMethods.TabState.TST_SELECTED);
                    g.RotateTransform(90);
                    g.TranslateTransform(0, -TabImage.Height);
                    // The extra +1 on the destination y becomes a one-pixel shift to the left on
                    // screen after the 90-degree rotation, compared with the unselected Right tab.
                    g.DrawImageUnscaled(TabImage, DrawRect.Top, -DrawRect.Left + 1);
                    break;
            }
            TabGraphics.Dispose();
            g.ResetTransform();
            TabImage.Dispose();

            bool ShowIcons = options.ShowIcons;
            Image Image = null;
            if (!Vertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
            {
                Image = toolWindow.Image;                
                if (ShowIcons && Image != null)
                {
                    // In right-to-left mode the icon's x uses the widened DrawRect, so it lands 2
                    // pixels further right than in DrawTab for the same area.
                    TextRect.Y += (DrawRect.Height - Image.Height) / 2;
                    TextRect.X += DrawRect.Width - Image.Width - 4;
                    g.DrawImageUnscaled(Image, TextRect);
                    TextRect.X = DrawRect.X;
                    TextRect.Width -= Image.Width;
                }
                else
                    TextRect.X += 6;
                TextRect.Width -= 6;
            }
            else
            {
                Image = toolWindow.Image;
                if (Vertical)
                {
                    if (ShowIcons && Image != null)
                    {
                        TextRect.X += (DrawRect.Width - Image.Width) / 2;
                        TextRect.Y += 4;
                        g.DrawImageUnscaled(Image, TextRect);
                        TextRect.Y += 2;
                        TextRect.Y += Image.Height;
                        TextRect.Height -= Image.Height;
                    }
                    else
                        TextRect.Y += 6;
                    TextRect.Height -= 6;
                }
                else
                {
                    if (ShowIcons && Image != null)
                    {
                        TextRect.Y += (DrawRect.Height - Image.Height) / 2;
                        TextRect.X += 4;
                        g.DrawImageUnscaled(Image, TextRect);
                        TextRect.X += 2;
                        TextRect.X += Image.Width;
                        TextRect.Width -= Image.Width;
                    }
                    else
                        TextRect.X += 6;
                    TextRect.Width -= 6;
                }
            }

            // The text band is sized and centred exactly as in DrawTab, but against this method's
            // DrawRect.
            int TextHeight = (int)g.MeasureString("Iy", pane.PaneManager.ToolbarManager.Font).Height;
            if (Vertical)
            {
                TextRect.Width = TextHeight;
                TextRect.X = DrawRect.X + (DrawRect.Width - TextHeight) / 2;
            }
            else
            {
                TextRect.Height = TextHeight;
                TextRect.Y = DrawRect.Y + (DrawRect.Height - TextHeight) / 2;
            }


            string Text;
            StringFormat sf = new StringFormat();
            if (!Vertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
            {
                sf.Alignment = StringAlignment.Far;
                Text = Pane.ShortenStringReverse(
                    toolWindow.Text, 
                    pane.PaneManager.ToolbarManager.Font,
                    TextRect.Width,
                    g);
            }
            else
            {
                if (Vertical)
                {
                    Text = Pane.ShortenString(
                        toolWindow.Text, 
                        pane.PaneManager.ToolbarManager.Font,
                        TextRect.Height,
                        g);
                }
                else
                {
                    Text = Pane.ShortenString(
                        toolWindow.Text, 
                        pane.PaneManager.ToolbarManager.Font,
                        TextRect.Width,
                        g);
                }
            }

            switch (p)
            {
                case TabPositions.Top:
                case TabPositions.Bottom:
                    g.DrawString(
                        Text,
                        pane.PaneManager.ToolbarManager.Font,
                        new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
                        TextRect,
                        sf);
                    break;

                case TabPositions.Left:
                    g.RotateTransform(270);
                    g.TranslateTransform(-TextRect.Height, 0);
                    g.DrawString(
                        Text,
                        pane.PaneManager.ToolbarManager.Font,
                        new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
                        -TextRect.Top,
                        TextRect.Left,
                        sf);
                    g.ResetTransform();
                    break;

                case TabPositions.Right:
                    g.RotateTransform(90);
                    g.TranslateTransform(0, -TextRect.Width);
                    g.DrawString(
                        Text,
                        pane.PaneManager.ToolbarManager.Font,
                        new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
                        TextRect.Top,
                        -TextRect.Left,
                        sf);
                    g.ResetTransform();
                    break;
            }
        }

        /// <summary>
        /// Draws the theme pane part one pixel larger on each side into a bitmap, then copies back
        /// only the interior. For a 40x20 area the bitmap is 42x22, and the source rectangle
        /// (1,1,40,20) fills the original area without the part's outer one-pixel ring.
        /// </summary>
        public void DrawEzMdiButtonArea(Graphics g, Pane pane, Rectangle area)
        {
            area.Inflate(1, 1);
            Bitmap MdiButtonRect = new Bitmap(area.Width, area.Height);
            Graphics TabGraphics = Graphics.FromImage(MdiButtonRect);
            xpThemes.DrawTab(
                    pane.Handle,
                    TabGraphics,
                    new Rectangle(0, 0, area.Width, area.Height),
                    NativeMethods.TabPart.TABP_PANE,
                    NativeMethods.TabState.TST_NORMAL);
            area.Inflate(-1, -1);
            // The area is first inflated by +1 and then shrunk by −1, so it is back to its
            // original size here. The source offset of 1,1 is what crops the border.
            g.DrawImage(MdiButtonRect, area, 1, 1, area.Width, area.Height, GraphicsUnit.Pixel);
            TabGraphics.Dispose();
            MdiButtonRect.Dispose();
        }

        /// <summary>
        /// Fills the channel's area with the same tab-pane part used for pane backgrounds, drawn
        /// against the channel's own Handle. The toolbarManager argument is not consulted.
        /// </summary>
        public void DrawChannelBack(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager)
        {
            xpThemes.DrawTab(
                channel.Handle,
                g,
                area,
                NativeMethods.TabPart.TABP_PANE,
                NativeMethods.TabState.TST_NORMAL);
        }

        /// <summary>
        /// Draws nothing; the outline path and the other arguments are ignored by this renderer.
        /// </summary>
        public void DrawChannel(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager, System.Drawing.Drawing2D.GraphicsPath path)
        {
        }
    }
}
