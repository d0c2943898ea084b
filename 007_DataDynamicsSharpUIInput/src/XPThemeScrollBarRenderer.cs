/*
 * Draws scroll bar parts through the XPThemes helper and ignores the UiStyle argument each method
 * receives. Both constructors leave themeHandle at IntPtr.Zero, and that value is passed to every
 * draw call.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Input
{
    /// <summary>
    /// Draws the scroll bar parts with the operating system's visual theme.
    /// </summary>
    internal class XPThemeScrollBarRenderer : IScrollBarRenderer
    {
        #region Fields...

        protected const int ArrowWidth = 8;
        protected const int ArrowHeight = 8;

        protected const int ButtonSpan = 12;

        #endregion

        #region Locals...

        XPThemes themes = new XPThemes();

        IntPtr themeHandle = IntPtr.Zero;

        #endregion

        #region Constructors...

        public XPThemeScrollBarRenderer()
		{
		}

        public XPThemeScrollBarRenderer(IntPtr handle)
        {
            themeHandle = IntPtr.Zero;
        }

        #endregion

        #region Private implementation...

        void IScrollBarRenderer.DrawBackground(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            themes.DrawScrollTrack(themeHandle, g, rc, orientation);
        }

        void IScrollBarRenderer.DrawButton(Graphics g, Rectangle rc, UiStyle style, ArrowGlyph arrowGlyph, DrawState drawState)
        {
            // The state number is 1, plus 4, 8 or 12 for Down, Left or Right, plus 1, 2 or 3 for
            // Hot, Focused or Disabled. Down and Hot give 6, and an unlisted glyph or state adds
            // nothing.
            int state = 1;
            switch (arrowGlyph)
            {
                case ArrowGlyph.Down: state += 4; break;
                case ArrowGlyph.Left: state += 8; break;
                case ArrowGlyph.Right: state += 12; break;
            }
            switch (drawState)
            {
                case DrawState.Hot: state += 1; break;
                case DrawState.Focused: state += 2; break;
                case DrawState.Disabled: state += 3; break;
            }
            themes.DrawScrollButton(themeHandle, g, rc, (NativeMethods.ArrowButtonState)state);
        }

        void IScrollBarRenderer.DrawThumb(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            NativeMethods.ScrollBarState state = NativeMethods.ScrollBarState.Normal;
            switch (drawState)
            {
                case DrawState.Hot: state = NativeMethods.ScrollBarState.Hot; break;
                // A held thumb (Focused) is drawn as Pressed; states not listed are drawn Normal.
                case DrawState.Focused: state = NativeMethods.ScrollBarState.Pressed; break;
                case DrawState.Disabled: state = NativeMethods.ScrollBarState.Disabled; break;
            }
            themes.DrawScrollThumb(themeHandle, g, rc, orientation, state);
        }

        void IScrollBarRenderer.DrawPage(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            if (rc == Rectangle.Empty)
            {
                return;
            }
            // A page is drawn as a pressed section of track covering rc.
            themes.DrawScrollTrack(themeHandle, g, rc, orientation, NativeMethods.ScrollBarState.Pressed);
            // Paint the highlighted page
        }

        #endregion
    }
}
