/*
 * Owner-drawn list box whose items must all be Color values, each painted as a framed swatch
 * followed by the color's name. The row height follows the control's font and is recomputed
 * whenever the font changes. SelectedColor and GetIndexFromColor tie a color value to the list
 * position of its first equal item. ColorArray replaces the item list wholesale.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
    [ToolboxItem(false)]
    public class UiColorListBox : ListBox
    {
        const int _textMargin = 2;
        const int _itemHeight = 24;

        private Color _color;
        public UiColorListBox()
        {
            // Owner drawing with a fixed size makes the base list call OnDrawItem for every row,
            // all sharing the one ItemHeight set next.
            DrawMode = DrawMode.OwnerDrawFixed;
            UpdateItemHeight();

            _color = Color.Empty;
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            bool selected = (e.State & DrawItemState.Selected) > 0;
            // Draw requests that carry no item (index -1) are skipped.
            if (e.Index != -1)
            {
                DrawColorItem(e.Graphics, e.Bounds, e.Index, selected);
            }
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);

            UpdateItemHeight();
        }

        private void UpdateItemHeight()
        {
            // A font 13 pixels high gives 15-pixel rows.
            ItemHeight = Font.Height + _textMargin;
        }

        public ObjectCollection Items
        {
            get { return base.Items; }
        }

        public Color SelectedColor
        {
            get 
            {
                return _color;
            }
            set 
            {
                // An unchanged color returns early, so SelectedIndex is not reassigned.
                if (value.Equals(_color))
                {
                    return;
                }

                _color = value;
                // No match yields -1, which clears the selection.
                SelectedIndex = GetIndexFromColor(_color);
            }
        }

        public object[] ColorArray
        {
            get { return null; }
            set
            {
                // Items are cleared first, so a null array leaves the list empty.
                this.Items.Clear();

                if (value != null)
                {
                    for (int i = 0; i < value.Length; ++i)
                    {
                        object item = value[i];
                        this.Items.Add(item);
                    }
                }
            }
        }

        public int GetIndexFromColor(Color color)
        {
            int index = -1;

            for (int i = 0, n = Items.Count; i < n; i++)
            { 
                // The cast throws if any item is not a Color. Color.Equals also compares names, so
                // Color.Red does not match Color.FromArgb(255, 0, 0).
                Color c = (Color)Items[i];
                if (color.Equals(c))
                {
                    index = i; 
                    break;
                }
            }
            
            return index;
        }

        protected void DrawColorItem(Graphics g, Rectangle bounds, int index, bool selected)
        {
            if (index < 0 || index >= Items.Count)
                return;

            if (selected)
            {
                g.FillRectangle(SystemBrushes.Highlight, bounds.Left, bounds.Top, bounds.Width, bounds.Height);
            }
            else
            {
                g.FillRectangle(SystemBrushes.Window, bounds.Left, bounds.Top, bounds.Width, bounds.Height);
            }
            
            Color c = (Color)Items[index];
            using (Brush b = new SolidBrush(c))
            {
                // With a margin of 2, the swatch starts 3 pixels in and is 18 wide. The frame
                // below starts at 2 and is 19 wide, and DrawRectangle covers one extra pixel, so
                // the frame encloses the fill.
                g.FillRectangle(b, bounds.Left + _textMargin + 1, bounds.Top + _textMargin + 1, _itemHeight - 6, bounds.Height - 2 * _textMargin - 2);
            }
            g.DrawRectangle(Pens.Black, new Rectangle(bounds.Left + _textMargin, bounds.Top + _textMargin, _itemHeight - 5, bounds.Height - 2 * _textMargin - 1));
            // The name starts 28 pixels from the row's left edge, just past the swatch.
            g.DrawString(
                c.Name,
                SystemInformation.MenuFont,
                SystemBrushes.ControlText,
                new Point(bounds.Left + _itemHeight + 2 * _textMargin, bounds.Top));
        }
    }
}
