/*
 * Exposes a UiItemsView to accessibility clients. Its items become the children, each through its
 * own AccessibilityObject, and the view's current item is reported both as the focused and as the
 * selected child. Every member casts the owner back to UiItemsView on each call, so the answers
 * follow the live state of the view.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Panels
{
    public class UiItemsViewAccessible : Control.ControlAccessibleObject
    {
        public UiItemsViewAccessible(UiItemsView itemsView) : base(itemsView) {}

        public override int GetChildCount()
        {
            UiItemsView view = Owner as UiItemsView;
            // Matches GetChild: indices 0 to Count - 1 map directly onto view.Items.
            return view.Items.Count;
        }

        public override AccessibleObject GetChild(int index)
        {
            UiItemsView view = Owner as UiItemsView;
            UiItem item = view.Items[index];
            return item.AccessibilityObject;
        }

        public override AccessibleRole Role
        {
            get
            {
                UiItemsView view = Owner as UiItemsView;
                // A view without selection reports itself as a plain client area; any other
                // selection type reports a list.
                if (view.SelectionType == SelectionType.None)
                    return AccessibleRole.Client;
                return AccessibleRole.List;
            }
        }

        public override AccessibleStates State
        {
            get
            {
                UiItemsView view = Owner as UiItemsView;
                // Visibility is checked first, so a hidden view reports Invisible and never
                // Focused.
                if (!view.Visible)
                    return base.State | AccessibleStates.Invisible;
                if (view.ContainsFocus)
                    return base.State | AccessibleStates.Focused | AccessibleStates.Selectable;
                return base.State| AccessibleStates.Focusable;
            }
        }

		public override Rectangle Bounds 
		{
			get 
			{
				UiItemsView view = Owner as UiItemsView;
				// view.Bounds is in the parent's client coordinates, so the parent converts it to
				// screen coordinates. This needs the view to have a parent.
				Rectangle r = view.Parent.RectangleToScreen(view.Bounds);
				return r; 
			}
		}

        public override AccessibleObject GetFocused()
        {
            UiItemsView view = Owner as UiItemsView;
            if (view.CurrentItem != null)
                return view.CurrentItem.AccessibilityObject;
            // With no current item there is no focused child, reported as null.
            return null;
        }
		
        public override AccessibleObject GetSelected()
        {
            UiItemsView view = Owner as UiItemsView;
            if (view.CurrentItem != null)
                return view.CurrentItem.AccessibilityObject;
            return null;
        }

        public override AccessibleObject HitTest(int x, int y)
        {
            UiItemsView view = Owner as UiItemsView;
            Point pt = Point.Empty;
            pt.X = x;
            pt.Y = y;
            // Callers pass screen coordinates. The view's HitTest works in client coordinates and
            // fills item by reference, leaving it null when no item is hit.
            pt = view.PointToClient(pt);
            UiItem item = null;
            view.HitTest(pt, ref item);
            if (item != null) {
                return item.AccessibilityObject;
            }
            return null;
        }
    }
}
