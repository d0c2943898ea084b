/*
 * Exposes combo controls and their drop-down list to accessibility clients. ComboAccessibleObject
 * hooks the combo's Enter event and, for UiComboBox or UiColorCombo, the selection or value change
 * event. Each of these handlers raises a Focus notification and sets m_firstFocus, which the next
 * State query reads and clears so it reports Focused. ComboListAccessibleObject presents the
 * drop-down list as a hot-tracked list item whose value is the selected item's text.
 */
using System;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input
{
	internal class ComboAccessibleObject : Control.ControlAccessibleObject
	{
		/// <summary>
		/// Set by the event handlers and consumed by State, so only the first query after a
		/// notification sees Focused on a UiComboBox.
		/// </summary>
		bool m_firstFocus = false;
		public ComboAccessibleObject(UiComboBase combo) : base(combo) 
		{					
			combo.Enter += new EventHandler(OnComboEntered);
			if(combo is UiComboBox)
				((UiComboBox)combo).SelectedIndexChanged += new EventHandler(OnComboSelectionChanged);
			else if(combo is UiColorCombo)
				((UiColorCombo)combo).ValueChanged += new EventHandler(OnComboSelectionChanged);
		}
	
		public override AccessibleRole Role 
		{
			get 
			{
				return AccessibleRole.ComboBox;
			}
		}
	
		public override string Value 
		{
			get 
			{
				if(base.Owner is UiColorCombo)
					return ((UiColorCombo)base.Owner).Value.ToString();				
				// Picture combos report an empty value instead of their text.
				if(base.Owner is UiPictureCombo)
					return string.Empty;
				return base.Owner.Text;
			}
		}
        
		public void OnComboSelectionChanged(object sender, EventArgs e)
		{
			// While the list is dropped down, selection changes raise no focus events.
			if( (base.Owner is UiComboBox) && ((UiComboBox)base.Owner).IsDropDownOpened)
				return;

			m_firstFocus = true;
			base.NotifyClients(AccessibleEvents.Focus);
		}

		public void OnComboEntered(object sender, EventArgs e)
		{
			m_firstFocus = true;
			base.NotifyClients(AccessibleEvents.Focus);
		}

		public override AccessibleStates State 
		{
			get 
			{
				if(base.Owner.Enabled)
				{
					// Only UiComboBox owners can report plain Focusable; every other enabled owner
					// always reports Focused.
					if(!m_firstFocus && (base.Owner is UiComboBox))
                        return base.State | AccessibleStates.Focusable;
					else
					{
						m_firstFocus = false;
						return base.State | AccessibleStates.Focused;
					}
				}
				else
					return base.State | AccessibleStates.Unavailable | AccessibleStates.Selected | AccessibleStates.Focused;
			}
		}
	}

	internal class ComboListAccessibleObject : Control.ControlAccessibleObject
	{
		public ComboListAccessibleObject(DropDownListBox comboList) : base(comboList){}

		public override AccessibleRole Role
		{
			get 
			{
				return AccessibleRole.ListItem;
			}
		}

		public override AccessibleStates State
		{
			get 
			{
				return base.State | AccessibleStates.HotTracked;
			}
		}

		public override string Value
		{
			get 
			{
				DropDownListBox list = ((DropDownListBox)Owner);
				// With no selected item the value is an empty string.
				if(null == list.SelectedItem)
					return string.Empty;

				return list.SelectedItem.Text;
			}
		}
	}
}
