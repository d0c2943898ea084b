/*
 * Provides two check box renderers behind ICheckBoxRenderer: one draws the check through the XP
 * theme, the other paints its own flat box and mark. Both draw the caption through
 * DrawingHelpers.DrawItemText and place a 13 by 13 glyph inside the given rectangle according to
 * the control's image alignment. Each has a parameterless constructor for drawing without a
 * control; in that case the control field stays null and is passed along as null.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Input
{
    #region --- XpCheckBoxPainter ---

    internal class XpCheckBoxPainter : ICheckBoxRenderer
    {
        #region Variables

        private UiControlBase _control = null;
        private XPThemes _theme = new XPThemes();

        #endregion

        #region Construction

        #region constructors

        public XpCheckBoxPainter()
        {
        }

        public XpCheckBoxPainter(UiControlBase control)
        {
            _control = control;
        }
        #endregion

        #endregion

        #region Methods

        #region ICheckBoxRenderer methods implementation

        public void DrawBackground(Graphics g, Rectangle rc, string s, UiStyle style, DrawState drawState)
        {
            DrawingHelpers.DrawItemText(g, rc, s, style, drawState, _control);
        }

        public void DrawCheckBox(Graphics g, Rectangle rc, UiStyle style, Color backColor, CheckState checkState, DrawState drawState)
        {
            ImageAlignment align = DrawingHelpers.GetImageAlignment(_control);

            // The glyph is always 13 by 13 pixels, positioned within rc.
            Rectangle imageRect = DrawingHelpers.AlignImageRectangle(rc, new Size(13, 13), align);
            _theme.DrawCheckBox(IntPtr.Zero, g, imageRect, rc, GetCheckBoxState(checkState, drawState));
        }

        private NativeMethods.CheckBoxState GetCheckBoxState(CheckState checkState, DrawState drawState)
        {
            // Builds the theme state as a base value per check state plus an offset per draw
            // state. The bases are 1 for unchecked, 5 for checked and 9 for indeterminate; the
            // offsets are 1 for hot, 2 for focused and 3 for disabled. A hot checked box gives 6,
            // and a normal box keeps its base.
            int state = 1;

            if (checkState == CheckState.Checked)
                state = 5;
            else if (checkState == CheckState.Indeterminate)
                state = 9;

            if (drawState == DrawState.Focused)
                state += 2;
            else if (drawState == DrawState.Hot)
                state += 1;
            else if (drawState == DrawState.Disabled)
                state += 3;

            return (NativeMethods.CheckBoxState)state;
        }

        #endregion

        #endregion

    }

    #endregion

    #region --- FlatCheckBoxPainter ---

    internal class FlatCheckBoxPainter : ICheckBoxRenderer
    {
        #region Variables

        private UiControlBase _control;
        private GDIObjectCache m_cache;

        #endregion

        #region Construction

        #region constructors

        public FlatCheckBoxPainter()
        {
            // Without a control, the shared default GDI cache is used; otherwise the control's own
            // cache is used.
            m_cache = ButtonPainter.DefaultGdiCache;
        }

        public FlatCheckBoxPainter(UiControlBase control)
        {
            _control = control;
            m_cache = control.GDICache;
        }
        #endregion

        #endregion

        #region Methods

        #region ICheckBoxRenderer methods implementation

        public void DrawBackground(Graphics g, Rectangle rc, string s, UiStyle style, DrawState drawState)
        {
            DrawingHelpers.DrawItemText(g, rc, s, style, drawState, _control);
        }

        /// <summary>
        /// Draws checkbox.
        /// </summary>
        public void DrawCheckBox(Graphics g, Rectangle rc, UiStyle style, Color backColor, 
            CheckState checkState, DrawState drawState)
        {
            ImageAlignment align = DrawingHelpers.GetImageAlignment(_control);
            
            Rectangle imageRect = DrawingHelpers.AlignImageRectangle(rc, new Size(13, 13), align);

            // Disabled takes priority over the check state, so a disabled indeterminate box looks
            // the same as a disabled checked one, with a grey mark.
            if (drawState == DrawState.Disabled)
            {
                if (checkState == CheckState.Unchecked)
                {
                    DrawNormalBorder(g, imageRect, ButtonState.Flat, style);
                }
                else
                {
                    DrawNormalBorder(g, imageRect, ButtonState.Flat | ButtonState.Checked, style);
                    DrawingHelpers.DrawCheckMark(g, imageRect, SystemColors.ControlDark);
                }
            }
            else if (checkState == CheckState.Unchecked)
            {
                // Focus gives an unchecked box the flat look, so its background stays the control
                // colour instead of the window colour.
                if (drawState == DrawState.Focused)
                {
                    DrawNormalBorder(g, imageRect, ButtonState.Flat, style);
                }
                else
                {
                    DrawNormalBorder(g, imageRect, ButtonState.Normal, style);
                }
            }
            else if (checkState == CheckState.Checked)
            {
                if (drawState != DrawState.Focused)
                    DrawNormalBorder(g, imageRect, ButtonState.Checked, style);
                else
                    DrawNormalBorder(g, imageRect, ButtonState.Flat, style);
                
                // The mark area is inset by 2, then moved 1 left and 2 up. For a 13 by 13 box at
                // (0, 0), that gives a 9 by 9 area at (1, 0).
                Rectangle markRect = Rectangle.Inflate(imageRect, -2, -2);
                markRect.X -= 1;
                markRect.Y -= 2;
                DrawingHelpers.DrawCheckMark(g, markRect, Color.Black);
            }
            else if (checkState == CheckState.Indeterminate)
            {
                DrawNormalBorder(g, imageRect, ButtonState.Flat | ButtonState.Checked, style);
                // When focused, only the border is drawn. Otherwise the inner area gets a pattern
                // fill and a grey mark.
                if (drawState != DrawState.Focused)
                {
                    Rectangle markRect = Rectangle.Inflate(imageRect, -2, -2);
                    ButtonPainter.FillPatternRectangle(g, markRect, Color.White, SystemColors.Control, 255);
                    markRect.X -= 1;
                    markRect.Y -= 2;
                    DrawingHelpers.DrawCheckMark(g, markRect, SystemColors.ControlDark);
                }
            }
        }

        #endregion

        #region Helper methods

        private void DrawNormalBorder(Graphics g, Rectangle rc, ButtonState buttonState, 
            UiStyle checkStyle)
        {
            Drawing d = new Drawing();

            // Works on a clone so the caller's style is not changed, and the clone is disposed at
            // the end.
            UiStyle tmpStyle = checkStyle.Clone() as UiStyle;
            tmpStyle.BackColor = SystemColors.Control;
            tmpStyle.BackOptions.Style = FillStyle.Gradient;

            // Only exactly Normal or exactly Checked gets the window background. Flat, and
            // combined states such as Flat with Checked, keep the control colour.
            switch (buttonState)
            {
                case ButtonState.Normal:
                case ButtonState.Checked:
                    tmpStyle.BackColor = SystemColors.Window;
                    break;
            }
            d.DrawBackground(g, tmpStyle, rc);

            // Draws a 2-pixel border in the control colour on every side.
            tmpStyle.Border.Width = 2;
            tmpStyle.Border.Color = SystemColors.Control;
            tmpStyle.Border.Style = DataDynamics.Shared.BorderStyle.All;

            d.DrawBorders(g, tmpStyle, rc);

            tmpStyle.Dispose();
        }

        #endregion

        #endregion
    }

    #endregion


}
