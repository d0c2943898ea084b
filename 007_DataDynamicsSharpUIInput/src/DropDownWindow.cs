/*
 * Drop-down window that hosts a DropDownListBox and turns its activity into selection and close
 * events for the host combo control. SetupListBox wires the list's key-up, close, end-scroll and
 * item-check events into this window. OnSelected builds a SelectionChangedEventArgs and raises
 * Changed, and OnCloseWindow raises CloseWindow. WndProc follows a fixed sequence of three window
 * messages to detect when scroll-bar use starts and ends, switching the base window's suspended
 * state and the mouse capture. CalculateFormSize sizes the window and records the column widths
 * that owner drawing reads when ColumnCount is above one.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
    internal partial class DropDownWindow : DropDownWindowBase
    {
        /// <summary>
        /// Width of each tab-separated column, filled by CalculateFormSize. OnDrawItem reads it for
        /// text positions and separator lines, so it must be sized for the current ColumnCount
        /// before multi-column rows are drawn.
        /// </summary>
        private int[] elementWidths;
        private DropDownListBox lb = null;
        /// <summary>
        /// A mutable struct kept as a field, so AdvanceScrollState and IsScrollComplete update it
        /// in place; copying it to a local would lose the changes.
        /// </summary>
        private ScrollStateTracker scrollState;
        private int numColumns = 1;

        public DropDownWindow(UiComboBase hostControl) : base(hostControl)
        {
            lb = new DropDownListBox(new UiListItemCollection());
            SetupListBox();
        }

        public DropDownWindow(UiComboBase hostControl,UiListItemCollection listItems) : base(hostControl)
        {
            lb = new DropDownListBox(listItems);
            SetupListBox();
        }

        public DropDownWindow(UiComboBase hostControl, DropDownListBox comboList) : base(hostControl)
        {
            lb = comboList;
            SetupListBox();
        }

        public DropDownListBox ListBox
        {
            get
            {
                return lb;
            }
        }

        /// <summary>
        /// Scrolls by whole notches of 120 delta units, one row per notch. A delta of -360 gives -3
        /// notches, each raising TopIndex by one; at the last item it stops early and returns the
        /// negative count scrolled so far. A positive delta lowers TopIndex until it reaches 0. A
        /// delta smaller than 120 in size gives 0 notches and scrolls nothing.
        /// </summary>
        public short ScrollItems(int delta)
        {
            short notches = (short) (delta/120);
            if(notches < 0)
            {
                for(short i = 0; i > notches; --i)
                {
                    if(lb.TopIndex == lb.Items.Count - 1)
                        return i;
                    lb.TopIndex = lb.TopIndex + 1;
                }
            }
            else
            {
                for(short i = 0; i < notches; ++i)
                {
                    if(lb.TopIndex == 0)
                        return 1;
                    lb.TopIndex = lb.TopIndex - 1;
                }
            }
            return notches;
        }

        [Browsable(false),Category("Behavior"),Description("Set or returns number of radio buttons per one column."),DefaultValue(1)]
        internal int ColumnCount
        {
            get { return numColumns; }
            set
            {
                if (value < 1)
                    throw new System.Exception("TODO, create exception");

                // Setting the same count has no effect. Above one column, the list switches to
                // owner drawing through OnDrawItem.
                if (numColumns != value)
                {
                    numColumns = value;

                    if(numColumns > 1)
                    {
                        lb.DrawMode = OwnerDrawMode.OwnerDraw;
                        lb.DrawItem +=new UiDrawItemEventHandler(OnDrawItem);
                    }
                    Invalidate();
                }
            }
        }

        public event EventHandler Changed;
          
        public event EventHandler CloseWindow;
        public event EventHandler StartScroll;
        public event EventHandler EndScroll;
                    
        protected virtual void OnChanged( EventArgs e )
        {
            if( Changed != null)
                Changed( this, e );
        }

        protected virtual void OnCloseWindow( EventArgs e )
        {
            lb.Capture = false;

            if( CloseWindow != null )
            {
                CloseWindow( this, e );
            }	
        }

        protected virtual void OnStartScroll( EventArgs e )
        {
            // The window is unsuspended while the scroll bar is in use. OnEndScroll suspends it
            // again, gives mouse capture back to the list and refocuses the host control.
            SetSuspended(false);

            if( StartScroll != null )
            {
                StartScroll( this, e );
            }	
        }

        protected virtual void OnEndScroll( EventArgs e )
        {
            SetSuspended(true);

            lb.Capture = true;
            HostControl.Focus();

            if( EndScroll != null )
            {
                EndScroll( this, e );
            }	
        }
            
        protected override void Dispose( bool disposing )
        {
            // Disposing the list raises its Disposed event, and OnDisposedLB then sets lb to null,
            // so later sizing calls return early.
            if( disposing && lb != null )
            {
            	((Component)lb).Dispose();
            }
            base.Dispose( disposing );
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            SetListSize();
        }

        protected override void WndProc(ref Message m)
        {
            // Three messages, in order, move the tracker to states 1, 2 and 3, and the first also
            // raises StartScroll; a message out of order resets it to 0. The third message ends
            // scrolling only if the tracker already stands at 3. After the sequence first, second,
            // third, third, the second "third" raises EndScroll: the check runs before the
            // advance, which then resets the state to 0.
            switch(m.Msg)
            {
                case 0x0210:
                    scrollState.AdvanceScrollState(1);
                    OnStartScroll(EventArgs.Empty);
                    break;
                case 0x0021:
                    scrollState.AdvanceScrollState(2);
                    break;
                case 0x0020:
                    if (scrollState.IsScrollComplete())
                    {
                    OnEndScroll(EventArgs.Empty);
                    }
                    scrollState.AdvanceScrollState(3);
                    break;
            }
            base.WndProc (ref m);
        }

        protected override void CloseDropDown()
        {
            OnCloseWindow( EventArgs.Empty );
        }

        private void OnDrawItem(object sender, UiDrawItemEventArgs e)
        {
            if (lb.Items.Count == 0)
                return;

            e.DrawBackground();

            UiListItem item = lb.Items[e.Index];

            UiStyle style;
            // Selected rows use the focused item style, hot rows the hot style, and all others the
            // normal style.
            style = 
                (e.State & DrawItemState.Selected) != 0 ? 
                lb.Styles.ItemStyle.ResolvedFocused : (e.State & DrawItemState.HotLight) != 0 ?
                lb.Styles.ItemStyle.ResolvedHot : lb.Styles.ItemStyle.ResolvedNormal;

            FontRef fontRef = ButtonPainter.DefaultGdiCache.GetFont(style.FontData);
            Font elementFont = fontRef == null ? Font : fontRef.Font;
            
            int offset = 0;

            // When the aligned image starts at the row's left edge, the text is moved past the
            // image's right edge, by at most 100 pixels; an image placed anywhere else leaves the
            // offset at 0.
            if(item.Image != null)
            {
                Rectangle r = ButtonPainter.AlignSizeToImage(e.Bounds, item.Image.Size,style.ImageAlignment, ButtonPainter.GetEffectiveRightToLeft(this));
                if(r.X == e.Bounds.X)
                {
                    // limit image size
                    offset = Math.Min(r.Right - e.Bounds.X,100);
                }

                e.Graphics.DrawImage(item.Image,r);
            }

            Color color = style.ForeColor;
            // With no style fore color, selected rows draw highlight text and others window text.
            color = (color == Color.Empty) ? (((e.State & DrawItemState.Selected) != 0) ? SystemColors.HighlightText : SystemColors.WindowText) : color;

            SolidBrush brush = ButtonPainter.DefaultGdiCache.GetSolidBrush(color);

            StringFormat sf = ButtonPainter.CreateStringFormat(style,HostControl);

            Rectangle rect = new Rectangle(e.Bounds.X + offset,e.Bounds.Y, e.Bounds.Width - offset, e.Bounds.Height);
            if(this.numColumns == 1)
            {
                e.Graphics.DrawString(item.Text,elementFont,brush,rect,sf);
            }
            else
            {
                // Text is split on tabs into at most ColumnCount pieces, and the last piece keeps
                // any further tabs. Each later column starts one column width after the previous
                // one, and the second column subtracts the image offset because the first already
                // starts past the image. With widths 50 and 30, offset 20 and row X 0, text is
                // drawn at 20 and 50, and one separator line at 50.
                string[] elements = item.Text.Split(new char[]{'\t'},this.numColumns);
				int numElements = Math.Min(this.numColumns,(elements == null) ? 0 : (elements.GetUpperBound(0) + 1));

				int left = rect.Left-offset;
                for(int i = 0; i < numElements; i++)
                {
                    if(i != 0)
                    {
                        rect.X +=  (this.elementWidths[i-1] - ((i==1) ? offset : 0));
                    }
                    e.Graphics.DrawString(elements[i],elementFont,brush,rect,sf);
                }

                for(int i = 0; i < this.numColumns - 1; i++)
                {
                    left += elementWidths[i];
                    Point begin = new Point(left, e.Bounds.Top), end = new Point(left, e.Bounds.Bottom);
                    e.Graphics.DrawLine(SystemPens.Control, begin, end);
                }
            }

            // Brush and font go back to the shared cache they came from.
            ButtonPainter.DefaultGdiCache.ReleaseSolidBrush(brush);
            ButtonPainter.DefaultGdiCache.ReleaseFont(fontRef);
            e.DrawFocusRectangle();
        }

        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            if( e.KeyCode == Keys.Enter )
            {
                OnSelected();
            }
        }

        private void OnCloseWindowList(object sender, EventArgs e)
        {
            // The list's close argument carries its index as ToString text, and -1 means a release
            // outside the list, so no selection is raised. EventArgs.Empty, sent from check-box
            // view, does not give "-1", so Changed is raised before closing.
            if (e.ToString() != "-1")
            {
                OnSelected();
            }

            OnCloseWindow( EventArgs.Empty );
        }

       
        private void OnEndScroll(object sender, EventArgs e)
        {
            OnEndScroll(e);
        }

        private void OnDisposedLB(object sender, EventArgs e)
        {
            lb = null;
        }



        private void OnItemCheck(object sender, UiItemCheckEventArgs e)
        {
            if (lb.ListBoxView == ListBoxView.CheckBoxList)
                OnSelected();
        }
		/// <summary>
		/// Dock fill makes the list take up the whole window, and its flat style copies the host's.
		/// </summary>
		private void SetupListBox()
		{
			SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.lb)).BeginInit();
			this.lb.Location = new System.Drawing.Point(0, 0);
			this.lb.Visible = true;
			this.lb.Dock = DockStyle.Fill;
			this.BackColor = System.Drawing.SystemColors.Window;
			// Enter is acted on at key-up, through the handler named OnKeyDown.
			this.lb.KeyUp += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
			this.lb.CloseWindow += new System.EventHandler(this.OnCloseWindowList);
			this.lb.EndScroll += new System.EventHandler(this.OnEndScroll);
			this.lb.ItemCheck += new DataDynamics.SharpUI.Input.UiItemCheckEventHandler(this.OnItemCheck);
			((System.ComponentModel.Component)lb).Disposed +=new EventHandler(OnDisposedLB);
            lb.FlatStyle = HostControl.FlatStyle;
            this.Controls.Add(lb);
            ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.lb)).EndInit();
        }

        /// <summary>
        /// Gives the list its row height: that of the items' pictures or its own.
        /// </summary>
        private void SetListSize()
        {
            if (lb == null)
                return;
            lb.ItemHeight = GetListItemHeight();
        }

        /// <summary>
        /// Sizes the window to its list: as many rows as the combo's MaxDropDownItems allows (at
        /// least one), and as wide as the combo, its DropDownWidth or its columns, whichever is
        /// widest. Tab-separated columns are each as wide as their widest text.
        /// </summary>
        internal void CalculateFormSize()
        {
            if (lb == null)
                return;
            SetListSize();

            UiComboBox combo = HostControl as UiComboBox;
            // 20 items with MaxDropDownItems 8 give 8 rows, 3 items give 3 rows, and an empty list
            // still gives 1 row; without a UiComboBox host the limit is 8.
            int rows = Math.Max(1, Math.Min(lb.Items.Count, combo == null ? 8 : combo.MaxDropDownItems));
            int width = HostControl.Width;
            if (combo != null && combo.DropDownWidth > width)
                width = combo.DropDownWidth;

            elementWidths = new int[numColumns];
            if (numColumns > 1)
            {
                using (Graphics g = lb.CreateGraphics())
                {
                    foreach (UiListItem item in lb.Items)
                    {
                        string[] elements = item.Text.Split(new char[] { '\t' }, numColumns);
                        for (int i = 0; i < elements.Length; i++)
                        {
                            // Each piece is measured in the list font and padded by 6 pixels, and
                            // a column keeps its widest piece. Two columns of 50 and 30 need 80
                            // plus the vertical scroll bar width plus 4.
                            int w = (int)Math.Ceiling(g.MeasureString(elements[i], lb.Font).Width) + 6;
                            elementWidths[i] = Math.Max(elementWidths[i], w);
                        }
                    }
                }
                int columnsWidth = 0;
                foreach (int w in elementWidths)
                    columnsWidth += w;
                width = Math.Max(width, columnsWidth + SystemInformation.VerticalScrollBarWidth + 4);
            }

            // Borders are the list's non-client height plus 4. With item height 15, 8 rows and 2
            // non-client pixels, the height is 8*15+6 = 126.
            int borders = lb.Height - lb.ClientRectangle.Height + 4;
            Size = new Size(width, rows * lb.ItemHeight + borders);
        }

        private int GetListItemHeight()
        {
            // The picture height is used only from 14 to 99: 16 gives 16, while 0, 12 or 120 keep
            // the list's own item height.
            int imageHeight = lb.Items.PictureSize.Height;
            if(imageHeight == 0)
                return lb.ItemHeight;

            if(imageHeight > 13 && imageHeight < 100)
                return imageHeight;
            return lb.ItemHeight;
        }

        private void OnSelected()
        {
            // Check-box view joins the checked texts as "[A, B]", or gives an empty string when
            // none are checked; SelectedIndex is -1 when no item is selected. Other views raise
            // Changed only when an item is selected, using that item's ToString text.
            if (lb.ListBoxView == ListBoxView.CheckBoxList)
            {
                string sPrev = string.Empty;
                foreach(UiListItem item in lb.CheckedItems)
                {
                    sPrev = sPrev + item.Text + ", ";
                }

                if (sPrev.Length > 0)
                    sPrev = "[" + sPrev.Substring(0, sPrev.Length - 2) + "]";

                SelectionChangedEventArgs args = new SelectionChangedEventArgs(sPrev);
                args.SelectedIndex = (lb.SelectedItem == null) ? -1 : lb.SelectedIndex;
                OnChanged( args );
            }
            else
            {
                if (lb.SelectedItem != null)
                {
                    SelectionChangedEventArgs args = new SelectionChangedEventArgs( lb.SelectedItem.ToString() );
                    args.SelectedIndex = lb.SelectedIndex;
                    OnChanged(args);
                }
            }
        }

        internal class SelectionChangedEventArgs : EventArgs
        {
            private string sPrevItem = "";
            private int index = -1;
            public SelectionChangedEventArgs( string selectedItem)
            {
                sPrevItem = selectedItem;
            }

            public int SelectedIndex
            {
                get { return index; }
                set { index = value; }
            }

            public override string ToString()
            {	return sPrevItem;
            }
        }

        private struct ScrollStateTracker
        {
            /// <summary>
            /// Position in the three-message scroll sequence, from 0 to 3.
            /// </summary>
            private short delaySelect ;
            public bool IsScrollComplete()
            {
                if (delaySelect == 3)
                {
                    delaySelect = 0;
                    return true;
                }
                return false;
            }

            public void AdvanceScrollState(short index)
            {
                if (index - 1 == delaySelect)
                {
                    delaySelect++;
                    return;
                }
                delaySelect = 0;
            }
        }
    }
}
