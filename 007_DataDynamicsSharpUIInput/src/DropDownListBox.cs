/*
 * List box shown inside a drop-down window: moving the pointer over it selects items, and a mouse
 * release decides whether the drop-down closes and with which index. The list holds mouse capture
 * except while the pointer is over the scroll bar strip, and it takes capture back when scrolling
 * ends. Closing goes through OnCloseWindow, which releases capture and raises CloseWindow. The
 * event argument's ToString carries the chosen index, which DropDownWindow reads. Border widths
 * come from the style info's content offsets.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input	
{
    internal class DropDownListBox : UiListBox
    {
        public DropDownListBox()
        {
            ScrollBars = ScrollBars.Vertical;
            // The list cannot take focus, so clicking it does not move focus away from where it
            // was.
            SetStyle(ControlStyles.Selectable,false);
        }

        internal DropDownListBox(UiListItemCollection listItems): base(listItems)
        {
            ScrollBars = ScrollBars.Vertical;
            SetStyle(ControlStyles.Selectable,false);
        }
      
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            if (ListBoxView == ListBoxView.RadioButtonList)
            {
                SetChecked(SelectedIndex, true);
            }

            ((Control.ControlAccessibleObject)AccessibilityObject).NotifyClients(AccessibleEvents.Selection);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // Capture is released while the pointer is over the scroll bar strip, so the scroll
            // bar still gets its own mouse input.
            Capture = !CheckScrollBarVisible();

            // In every view except radio buttons, moving the pointer selects the item under it. An
            // index of -1 means no item is there, and base handling is skipped.
            if (ListBoxView != ListBoxView.RadioButtonList)
            {
                int index = IndexFromPoint(e.X,e.Y);
                if(index == -1)
                    return;

                SelectedIndex = index;
            }
            
            base.OnMouseMove(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            // A release over the scroll bar strip, or under a parent that is not a
            // DropDownWindowBase, does nothing. In check-box view, a release inside the list goes
            // to base handling and the drop-down stays open, while a release outside closes it
            // with EventArgs.Empty. Other views close with the selected index, or with -1 when
            // released outside the list.
            if(!CheckScrollBarVisible() && Parent is DropDownWindowBase)
            {
                DropDownWindowBase window = (DropDownWindowBase) Parent;
                window.SetSuspended(true);

                if (ListBoxView == ListBoxView.CheckBoxList)
                {
                    if (IsCursorOverList())
                    {
                        base.OnMouseUp(e);
                    }
                    else
                    {
                        OnCloseWindow(EventArgs.Empty);
                    }
                    return;
                }

                if (IsCursorOverList() )
                {
                    base.OnMouseUp(e);
                    OnCloseWindow(new CloseWindowArgs(SelectedIndex));
                }
                else
                {
                    OnCloseWindow(new CloseWindowArgs(-1));
                }
            }
        }

        protected override void OnBindingContextChanged(EventArgs e)
        {
        }

        protected override AccessibleObject CreateAccessibilityInstance()
        {
            return new ComboListAccessibleObject(this);
        }

        protected override int StandardBottomBorderWidth( UiStyleInfo styleInfo )
        {
            if( styleInfo == null )
                return base.StandardBottomBorderWidth( styleInfo );

            return styleInfo.ContentOffsetBottom;
        }

        protected override int StandardTopBorderWidth( UiStyleInfo styleInfo )
        {
            if( styleInfo == null )
                return base.StandardTopBorderWidth( styleInfo );

            return styleInfo.ContentOffsetTop;
        }

        protected override int StandardLeftBorderWidth( UiStyleInfo styleInfo )
        {
            if( styleInfo == null )
                return base.StandardLeftBorderWidth( styleInfo );

            return styleInfo.ContentOffsetLeft;
        }

        protected override int StandardRightBorderWidth( UiStyleInfo styleInfo )
        {
            if( styleInfo == null )
                return base.StandardRightBorderWidth( styleInfo );

            return styleInfo.ContentOffsetRight;
        }

        public event EventHandler CloseWindow;

        public event EventHandler EndScroll;

        protected virtual void OnCloseWindow( EventArgs e )
        {
        	Capture = false;

            if( CloseWindow != null )
                CloseWindow( this, e );
        }

        protected override void OnEndScroll(EventArgs e)
        {
            Capture = true;

            if(EndScroll != null)
                EndScroll(this, new EventArgs());
        }
        
        /// <summary>
        /// Tests whether the pointer lies in the part of the parent's bounds not covered by the
        /// list's client width: on the right for left-to-right layout, on the left otherwise, inset
        /// by one pixel. Parent X 100 and width 120 with client width 100 give a strip from X 201
        /// to 218. The cursor is in screen coordinates, so the parent's Bounds are used as if they
        /// were too. A parent at most 4 pixels wider than the client gives false.
        /// </summary>
        private bool CheckScrollBarVisible()
        {
            Point p = Cursor.Position;
            
            Rectangle rect = Parent.Bounds;
            if(rect.Width <= ClientRectangle.Width + 4)
                return false;

            rect.Width -= ClientRectangle.Width;      
            if(ButtonPainter.GetEffectiveRightToLeft(this) == RightToLeft.No)
                rect.X += ClientRectangle.Width;

            rect.Inflate(-1,-1);
            return rect.Contains(p);
        }

        /// <summary>
        /// Compares the screen cursor position with the list's own rectangle mapped to screen
        /// coordinates.
        /// </summary>
        internal bool IsCursorOverList()
        {
            Point p = Cursor.Position;
            Rectangle rect = new Rectangle(PointToScreen(new Point(0,0)), Size);
            return rect.Contains(p);
        }

        private class CloseWindowArgs : EventArgs
        {
            /// <summary>
            /// The index is read back as text through ToString; -1 means nothing was chosen.
            /// </summary>
            private int selectedIndex = -1;
            public CloseWindowArgs(int index)
            {
                selectedIndex = index;
            }

            public override string ToString()
            {	return selectedIndex.ToString();
            }
        }
    }
}
