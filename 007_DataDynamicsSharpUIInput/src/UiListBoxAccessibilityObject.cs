/*
 * Exposes a UiListBox and its items to accessibility clients. The list object reports one child
 * per item and builds each child through the item's own GetAccessibilityObject. It raises a Focus
 * event carrying the selected index when the selection changes or the control gains focus. Each
 * item object finds its current position by scanning the list, so its bounds follow the item as
 * items move.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input
{
    public class UiListBoxAccessibilityObject : Control.ControlAccessibleObject
	{
        public UiListBoxAccessibilityObject(Control control) : base(control)
		{
            // The cast throws if the control is not a UiListBox, and the other members also assume
            // Owner is one.
            UiListBox listBox = (UiListBox) control;
			listBox.SelectedIndexChanged += new EventHandler(listBox_SelectedIndexChanged);
			// Gaining focus reuses the selection handler, so clients are told the current index
			// even when the selection has not changed.
			control.GotFocus += new EventHandler(listBox_SelectedIndexChanged);
		}

		public override int GetChildCount()
		{
            UiListBox listBox = Owner as UiListBox;
			return listBox.Items.Count;
		}

		public override AccessibleObject GetChild(int index)
		{
            UiListBox listBox = Owner as UiListBox;
			if (index >= 0 && index < listBox.Items.Count)
				return listBox.Items[index].GetAccessibilityObject(listBox);
			// Out-of-range indexes, including negative ones, yield null rather than throwing.
			return null;
		}

		public override AccessibleRole Role
		{
			get { return AccessibleRole.List; }
		}

		public override AccessibleStates State
		{
			get
			{
                UiListBox listBox = Owner as UiListBox;
				// Invisibility takes precedence; a visible list reports Focused and Selectable
				// only while it or a child holds focus.
				if (!listBox.Visible)
					return base.State | AccessibleStates.Invisible;
				else if (listBox.ContainsFocus)
					return base.State | AccessibleStates.Focused | AccessibleStates.Selectable;
				else
					return base.State | AccessibleStates.Focusable;
			}
		}

		public override Rectangle Bounds
		{
			get
			{
                UiListBox listBox = Owner as UiListBox;
				// The list's Bounds is in its parent's client coordinates, so the parent converts
				// it to screen coordinates.
				return listBox.Parent.RectangleToScreen(listBox.Bounds);
			}
		}
		
		private void listBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (sender is UiListBox)
			{
			    // Notify that the focus changed.
			    NotifyClients(AccessibleEvents.Focus, ((UiListBox) sender).SelectedIndex);
			}
		}
    }

    internal class ListItemAccessibleObject : AccessibleObject
    {
        private UiListItem item;
        private UiListBox listbox;

        public ListItemAccessibleObject(UiListItem item, UiListBox listBox)
        {
            this.item = item;
            this.listbox = listBox;
        }

        public override Rectangle Bounds
        {
            get
            {
                // Each item reports the bounds of its own position in the list.
                int index = -1;
                for (int i = 0; i < listbox.Items.Count; i++)
                {
                    // Compares by reference, so an equal but distinct item object is not matched.
                    if ((object) listbox.Items[i] == (object) item)
                    {
                        index = i;
                        break;
                    }
                }
                return listbox.RectangleToScreen(listbox.GetItemBounds(index, listbox.ClientRectangle));
            }
        }

        public override string Name
        {
            get { return item.Text; }
        }

        public override AccessibleRole Role
        {
            get { return AccessibleRole.ListItem; }
        }

        public override AccessibleStates State
        {
            get
            {
                // A selected item also reports Focused, so every selected item appears focused to
                // clients.
                if (listbox.SelectedItem == item || (listbox.SelectedItems.Contains(item)))
                    return base.State | AccessibleStates.Selected | AccessibleStates.Focused;
                else
                    return base.State | AccessibleStates.Selectable | AccessibleStates.Focusable;
            }
        }
    }
}
