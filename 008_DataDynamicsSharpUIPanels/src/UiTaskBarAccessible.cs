/*
 * Exposes a UiTaskBar to accessibility clients as an outline whose children are the accessible
 * objects that each UiTaskBarGroup holds. Every member re-reads the owner control and casts it
 * back to UiTaskBar. Focus, visibility and hit-test answers therefore reflect the bar's current
 * state, and nothing is cached here.
 */
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Panels
{
    public class UiTaskBarAccessible : Control.ControlAccessibleObject
    {
        public UiTaskBarAccessible(UiTaskBar taskBar) : base(taskBar)
        {
        }

        public override int GetChildCount()
        {
            UiTaskBar tb = Owner as UiTaskBar;
            // Counts every group in the collection, including hidden ones, and uses the same index
            // order as GetChild.
            return tb.Groups.Count;
        }

        public override AccessibleObject GetChild(int index)
        {
            UiTaskBar tb = Owner as UiTaskBar;
            return tb.Groups[index].AccessibilityObject;
        }

        public override AccessibleRole Role
        {
            get
            {
                return AccessibleRole.Outline;
            }
        }

        public override AccessibleStates State
        {
            get
            {
                UiTaskBar tb = Owner as UiTaskBar;
                // Visibility is checked first, so a hidden bar reports Invisible even when it
                // still contains focus. A visible bar with focus in any descendant reports Focused
                // and Selected, and otherwise only Focusable.
                if (!tb.Visible)
                {
                    return base.State | AccessibleStates.Invisible;
                }
                else if (tb.ContainsFocus)
                {
                    return base.State | AccessibleStates.Focused | AccessibleStates.Selected;
                }
                return base.State | AccessibleStates.Focusable;
            }
        }

        public override Rectangle Bounds
        {
            get
            {
                UiTaskBar tb = Owner as UiTaskBar;
                // The bar's Bounds are in its parent's client coordinates, so the parent converts
                // them to the screen coordinates that accessibility clients expect.
                Rectangle r = tb.Parent.RectangleToScreen(tb.Bounds);
                return r;
            }
        }

        public override AccessibleObject GetFocused()
        {
            UiTaskBar tb = Owner as UiTaskBar;
            if (tb.FocusedGroup != null)
            {
                return tb.FocusedGroup.AccessibilityObject;
            }
            return null;
        }

        public override AccessibleObject GetSelected()
        {
            // Selection is answered the same way as focus: the focused group's accessible object,
            // or null when no group has focus.
            UiTaskBar tb = Owner as UiTaskBar;
            if (tb.FocusedGroup != null)
            {
                return tb.FocusedGroup.AccessibilityObject;
            }
            return null;
        }

        public override AccessibleObject HitTest(int x, int y)
        {
            UiTaskBar tb = Owner as UiTaskBar;
            Point p = Point.Empty;
            p.X = x;
            p.Y = y;
            // Accessibility hit tests arrive in screen coordinates. Converting them to client
            // coordinates lets the bar's own HitTest find the group, whose accessible object is
            // returned; a point over no group returns null.
            p = tb.PointToClient(p);
            UiTaskBarGroup result = null;
            tb.HitTest(p, ref result);
            if (result != null)
            {
                return result.AccessibilityObject;
            }
            return null;
        }
    }
}
