/*
 * Exposes a UiTabView to accessibility clients as a page tab list whose children are its tab
 * pages' accessibility objects, in TabPages order. Focus and selection both report the selected
 * tab. Hit testing converts screen coordinates to the view's client space and asks the view which
 * page lies under the point.
 */
using System.Windows.Forms;
using System.Drawing;

namespace DataDynamics.SharpUI.Panels
{
	public class UiTabViewAccessible : Control.ControlAccessibleObject
	{
		public UiTabViewAccessible(UiTabView tabView) : base(tabView)
		{
		}

		public override int GetChildCount()
		{
			UiTabView tv = Owner as UiTabView;
			// The child count and GetChild both use TabPages, so the indexes line up.
			return tv.TabPageCount;
		}

		public override AccessibleObject GetChild(int index)
		{
			UiTabView tv = Owner as UiTabView;
			return tv.TabPages[index].AccessibilityObject;
		}

		public override AccessibleRole Role
		{
			get
			{
				return AccessibleRole.PageTabList;
			}
		}

		public override AccessibleStates State
		{
			get
			{
				UiTabView tv = Owner as UiTabView;
				if (!tv.Visible)
				{
					// Invisible takes precedence over focus. A visible view reports Focused when
					// it or a child holds focus, and Focusable otherwise.
					return base.State | AccessibleStates.Invisible;
				}
				if (tv.ContainsFocus)
				{
					return base.State | AccessibleStates.Focused;
				}
				return base.State | AccessibleStates.Focusable;
			}
		}

		public override Rectangle Bounds
		{
			get
			{
				UiTabView tv = Owner as UiTabView;
				// tv.Bounds is relative to the parent, so the parent converts it to the screen
				// coordinates that accessibility clients expect.
				Rectangle rc = tv.Parent.RectangleToScreen(tv.Bounds);
				return rc;
			}
		}

		public override AccessibleObject GetFocused()
		{
			UiTabView tv = Owner as UiTabView;
			if (tv.SelectedTab != null)
			{
				return tv.SelectedTab.AccessibilityObject;
			}
			// With no selected tab, neither focus nor selection names a child.
			return null;
		}

		public override AccessibleObject GetSelected()
		{
			UiTabView tv = Owner as UiTabView;
			if (tv.SelectedTab != null)
			{
				return tv.SelectedTab.AccessibilityObject;
			}
			return null;
		}

		public override AccessibleObject HitTest(int x, int y)
		{
			UiTabView tv = Owner as UiTabView;
			Point pt = Point.Empty;
			pt.X = x; pt.Y = y;
			// Accessibility clients pass screen coordinates, and the view's HitTest works in
			// client coordinates.
			pt = tv.PointToClient(pt);
			UiTabPage dst = null;
			tv.HitTest(pt, ref dst);

			if (dst != null)
			{
				return dst.AccessibilityObject;
			}
			return null;
		}
	}
}
