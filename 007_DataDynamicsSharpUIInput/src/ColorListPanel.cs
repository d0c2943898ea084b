/*
 * Lists named colors in an owner-drawn list box, each row a swatch and the name split into words,
 * and serves as one panel of the color drop-down through IColorDropDown, whose members forward to
 * its own properties. Load must run first: it creates the list box hidden inside the given parent
 * and wires its events, and the other members read that list box. Hovering selects a row, and the
 * selection change reports the color to the host as a preview; releasing the mouse asks the host
 * to close with the color now selected. Colors travel as names, turned into Color values with
 * Color.FromName.
 */
namespace DataDynamics.SharpUI.Input
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

	using Microsoft.Win32;
	
    using DataDynamics.Shared;
    using DataDynamics.InternalClasses;

	/// <summary>
	/// ColorListPanel
	/// </summary>
	internal class ColorListPanel : IColorDropDown	
    {
        #region Constructor
        public ColorListPanel()
        {
        }
        #endregion
        #region Private Data
        /// <summary>
        /// Null until Load creates it; every other member reads it, so Load comes first.
        /// </summary>
        private UiListBox mItemList = null;
        /// <summary>
        /// Receives previews and close requests; while null, selections are not reported.
        /// </summary>
        private IColorPickerHost mColorHost;
        /// <summary>
        /// Copied into the list box only during Load, so it must be set before Load to take effect.
        /// </summary>
        private UiFlatStyle mFlatStyle = UiFlatStyle.System;
        /// <summary>
        /// Panel title; ColorPanelCollection finds the panel by it.
        /// </summary>
        private string mName = "";
        #endregion
        #region Properties
        public UiListBox ListBox 
        {
            get {return this.mItemList;}
        }

        public string Label 
        {
            get {return this.mName;}
            set {this.mName = value;}
        }

        public Color SelectedColor 
        {
            get 
            {
                if (this.mItemList.SelectedItem == null) 
                {
                    return Color.Empty;
                }
                // The item's text is taken as a color name, e.g. an item AliceBlue gives
                // Color.AliceBlue.
                return Color.FromName(this.mItemList.SelectedItem.ToString());
            }
            set 
            {
                Color specifiedColor = value;
                Color tcolor;
                // Linear search for the first item whose name gives an equal Color; with no match
                // the selection stays as it was. Color equality also compares name and known-color
                // state, so a color built from ARGB values matches no item even when its value
                // does.
                foreach (object i in this.mItemList.Items) 
                {
                    tcolor = Color.FromName(i.ToString());
                    if (specifiedColor == tcolor) 
                    {
                        this.mItemList.SelectedItem = (UiListItem)i;
                        return;
                    }
                }
            }
        }

        public UiFlatStyle FlatStyle2 
        {
            get
            {
                return this.mFlatStyle;
            }
            set 
            {
                this.mFlatStyle = value;
            }
        }

        public object Styles 
        {
            get 
            {
                return this.mItemList.Styles;
            }
            set 
            {
                // Null is ignored so an unset style leaves the list box styles in place; any type
                // other than UiListBoxStyles throws. ColorDropDown reaches this through
                // IColorDropDown.Tag.
                if (value == null) return;
                if (value is UiListBoxStyles) 
                {
                    this.mItemList.Styles = ((UiListBoxStyles)value);
                } 
                else 
                {
                    throw new Exception("Wrong style type!");
                }
            }
        }

        public Rectangle Bounds 
        {
            get 
            {
                return this.mItemList.Bounds;
            }
            set
            {
                Rectangle rect = value;
                this.mItemList.Location = rect.Location;
                this.mItemList.Size = rect.Size;
            }
        }
        #endregion
        #region ColorHost
        public IColorPickerHost ColorHost 
        {
            set 
            {
                this.mColorHost = value;
            }
        }
        #endregion
        #region IColorDropDown
        /// <summary>
        /// The IColorDropDown members only forward to this class's own properties, so the host and
        /// the panel see the same state.
        /// </summary>
        Color IColorDropDown.PanelColor
        {
            get {return this.SelectedColor;}
            set {this.SelectedColor = value;}
        }

        string IColorDropDown.PanelTitle
        {
            get {return this.Label;}
            set {this.Label = value;}
        }

        Rectangle IColorDropDown.PanelBounds
        {
            get {return this.Bounds;}
            set {this.Bounds = value;}
        }

        UiFlatStyle IColorDropDown.FlatStyle
        {
            get {return this.FlatStyle2;}
            set {this.FlatStyle2 = value;}
        }

        object IColorDropDown.Tag
        {
            get {return this.Styles;}
            set {this.Styles = value;}
        }

        IColorPickerHost IColorDropDown.Host
        {
            set {this.ColorHost = value;}
        }
        #endregion
        #region Scrolling
        public short ScrollItems(int delta)
        {
            // A wheel notch of 120 is one line; the integer division drops partial notches, so
            // delta 60 scrolls nothing. A negative delta moves TopIndex down the list, a positive
            // one up.
            short lines = (short)(delta / 120);
            if (lines < 0)
            {
                // For delta -360, lines is -3 and TopIndex rises three times, stopping early at
                // the last item with the count done so far, 0 or negative.
                for (short i = 0; i > lines; i--)
                {
                    if (this.mItemList.TopIndex == this.mItemList.Items.Count - 1)
                        return i;
                    this.mItemList.TopIndex = this.mItemList.TopIndex + 1;
                }
            }
            else
            {
                for (short i = 0; i < lines; i++)
                {
                    // For delta 240, lines is 2 and TopIndex falls twice unless it reaches 0
                    // first, when the method returns 1.
                    if (this.mItemList.TopIndex == 0)
                        return 1;
                    this.mItemList.TopIndex = this.mItemList.TopIndex - 1;
                }
            }
            return lines;
        }

        public bool IsCursorInScrollArea()
        {
            // The cursor is mapped to the parent's client coordinates because Bounds is in those
            // coordinates.
            Point cursor = this.mItemList.Parent.PointToClient(Cursor.Position);
            Rectangle area = this.Bounds;
            // A list no more than 4 pixels wider than its client area is taken to have no scroll
            // bar.
            if (area.Width <= this.mItemList.ClientRectangle.Width + 4)
                return false;

            // The part right of the client area is the scroll strip: with Bounds 128 wide and a
            // client width of 111, the strip is 17 wide, starting 111 pixels in.
            area.Width = area.Width - this.mItemList.ClientRectangle.Width;
            area.X = area.X + this.mItemList.ClientRectangle.Width;
            return area.Contains(cursor);
        }
        #endregion
        #region Event Handlers
        private void OnDrawItem(object sender, UiDrawItemEventArgs e)
        {
            UiListItem item = this.mItemList.Items[e.Index];
            string colorName = item.Text;
            int swatchWidth = 20;
            int textGap = 2;
            // Brushes and the font come from a shared GDI cache and are released at the end of the
            // method, once drawing is done.
            SolidBrush colorBrush = ButtonPainter.DefaultGdiCache.GetSolidBrush(Color.FromName(colorName));
            // Only the Selected bit is kept, so a selected row draws in the Focused style and
            // every other row in the Normal style.
            DrawItemState selected = e.State & DrawItemState.Selected;

            DrawState state;
            switch (selected)
            {
                case DrawItemState.HotLight:
                    state = DrawState.Hot;
                    break;
                case DrawItemState.Selected:
                    state = DrawState.Focused;
                    break;
                default:
                    state = DrawState.Normal;
                    break;
            }

            e.DrawBackground();
            UiStyle itemStyle = ButtonPainter.GetControlStyle(this.mItemList.Styles.ItemStyle, state, this.mItemList, false);
            e.DrawBackground();

            // The swatch spans from 3 to 20 pixels from the row's left, inset 2 pixels at the top
            // and 3 at the bottom.
            Rectangle swatch = Rectangle.FromLTRB(e.Bounds.Left + 3, e.Bounds.Y + 2, e.Bounds.Left + swatchWidth, e.Bounds.Bottom - 3);
            // A check-box style for this state, or a style manager, supplies the swatch border;
            // otherwise a plain window-text outline is drawn.
            if (this.mItemList.Styles.CheckBoxStyle.HasStyle(state) || this.mItemList.StyleManager != null)
            {
                UiStyle borderStyle = ButtonPainter.GetControlStyle(this.mItemList.Styles.CheckBoxStyle, state, this.mItemList, false);
                DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(this.mItemList.GDICache);
                e.Graphics.FillRectangle(colorBrush, swatch);
                drawing.DrawBorders(e.Graphics, borderStyle, swatch);
                ButtonPainter.DisposeStyle(borderStyle);
            }
            else
            {
                e.Graphics.FillRectangle(colorBrush, swatch);
                e.Graphics.DrawRectangle(SystemPens.WindowText, swatch);
            }

            Color textColor = itemStyle.ForeColor;
            // Fallback text color when the style supplies none: highlight text on selected rows,
            // window text otherwise.
            if (textColor == Color.Empty)
                textColor = selected == DrawItemState.Selected ? SystemColors.HighlightText : SystemColors.WindowText;

            SolidBrush textBrush = ButtonPainter.DefaultGdiCache.GetSolidBrush(textColor);
            FontRef fontRef = ButtonPainter.DefaultGdiCache.GetFont(itemStyle.FontData);
            Font font = fontRef == null ? this.mItemList.Font : fontRef.Font;
            // Text starts 22 pixels right of the row's left edge, past the swatch and gap, with
            // the name split into words.
            e.Graphics.DrawString(SplitWords(colorName), font, textBrush, (float)(e.Bounds.X + swatchWidth + textGap), (float)e.Bounds.Y);

            ButtonPainter.DefaultGdiCache.ReleaseSolidBrush(colorBrush);
            ButtonPainter.DefaultGdiCache.ReleaseSolidBrush(textBrush);
            ButtonPainter.DefaultGdiCache.ReleaseFont(fontRef);
            e.DrawFocusRectangle();
            ButtonPainter.DisposeStyle(itemStyle);
        }

        private void OnSelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.mItemList.SelectedItem == null)
                return;

            Color color = Color.FromName(this.mItemList.SelectedItem.ToString());
            // Reports the color as a preview; ColorDropDown turns this into ColorChanged with
            // CloseWindow false.
            if (this.mColorHost != null)
                this.mColorHost.OnColorChanged(color);
        }

        private void OnMouseMove(object sender, MouseEventArgs e)
        {
            int index = this.mItemList.IndexFromPoint(e.X, e.Y);
            if (index == -1)
                return;
            // Moving over a row selects it, which fires SelectedIndexChanged and so previews its
            // color.
            this.mItemList.SelectedIndex = index;
        }

        private void OnMouseDown(object sender, MouseEventArgs e)
        {
        }

        private void OnMouseUp(object sender, MouseEventArgs e)
        {
            // Releasing the mouse over the list commits: the host closes with the color now
            // selected.
            if (this.mColorHost != null)
                this.mColorHost.OnClose();
        }

        private void OnKeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
                SelectCurrentItem();
        }

        private void OnMouseWheel(object sender, MouseEventArgs e)
        {
        }

        private void OnGotFocus(object sender, EventArgs e)
        {
        }

        private void OnLostFocus(object sender, EventArgs e)
        {
        }
        #endregion
        #region Helpers
        private void SelectCurrentItem()
        {
            object selectedItem = this.mItemList.SelectedItem;
        }

        /// <summary>
        /// Puts a space before each upper-case letter and trims the leading one, e.g. AliceBlue
        /// becomes Alice Blue; a name with no capitals is returned unchanged.
        /// </summary>
        private string SplitWords(string buf)
        {
            string result = "";
            for (int i = 0; i < buf.Length; i++)
            {
                if (char.IsUpper(buf, i))
                    result = result + " " + buf.Substring(i, 1);
                else
                    result += buf.Substring(i, 1);
            }
            return result.TrimStart();
        }
        #endregion
        #region Load
        public void Load(Control parent)
        {
            // Creates and configures the owner-drawn list box, wires its events and adds it hidden
            // to the parent; Show makes it visible.
            this.mItemList = new UiListBox();
            this.mItemList.DrawMode = OwnerDrawMode.OwnerDraw;
            this.mItemList.Styles.ItemStyle.Focused.Border.Style = DataDynamics.Shared.BorderStyle.None;
            this.mItemList.FlatStyle = this.mFlatStyle;
            if (parent is Form)
                this.mItemList.IntegralHeight = false;

            this.mItemList.Styles.BackgroundStyle.Normal.Border.Width = 1;
            this.mItemList.Styles.BackgroundStyle.Normal.Border.Color = Color.Black;
            this.mItemList.Styles.BackgroundStyle.Normal.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
            this.mItemList.IntegralHeight = false;
            this.mItemList.Location = new Point(0, 0);
            this.mItemList.Size = new Size(128, 102);
            this.mItemList.TabIndex = 1;
            this.mItemList.DrawItem += new UiDrawItemEventHandler(OnDrawItem);
            this.mItemList.SelectedIndexChanged += new EventHandler(OnSelectedIndexChanged);
            this.mItemList.KeyUp += new KeyEventHandler(OnKeyUp);
            this.mItemList.MouseMove += new MouseEventHandler(OnMouseMove);
            this.mItemList.MouseDown += new MouseEventHandler(OnMouseDown);
            this.mItemList.MouseUp += new MouseEventHandler(OnMouseUp);
            this.mItemList.MouseWheel += new MouseEventHandler(OnMouseWheel);
            this.mItemList.LostFocus += new EventHandler(OnLostFocus);
            this.mItemList.GotFocus += new EventHandler(OnGotFocus);
            parent.Controls.Add(this.mItemList);
            this.mItemList.Visible = false;
        }
        #endregion
        #region Show
        public virtual void Show()
        {
            this.mItemList.Visible = true;
            this.mItemList.Focus();
        }
        #endregion
        #region Hide
        public virtual void Hide()
        {
            this.mItemList.Visible = false;
        }
        #endregion
        #region SetCurrentColor
        public virtual bool SetCurrentColor(Color color)
        {
            // Selects by item text matching color.Name, then again through SelectedColor, whose
            // color comparison may find an item the name does not; always returns true.
            this.mItemList.SelectedItem = this.mItemList.Items.FindItemByText(color.Name);
            this.SelectedColor = color;
            return true;
        }
        #endregion
        #region ProcessKey
        public bool ProcessKey(Keys keyData) 
        {
            return false;
        }
        #endregion
    }
}
