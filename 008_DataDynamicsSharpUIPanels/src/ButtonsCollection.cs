using System;
using System.Collections;
using System.Windows.Forms;
using System.Drawing.Design;
using System.ComponentModel.Design;
using DataDynamics.SharpUI.Panels.Design;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// ButtonsCollection
	/// </summary>
	public class ButtonsCollection : CollectionBase
	{
		private UiPanel panel=null; // caption which owns this collection

		// update is off
		private bool updateOff=false;

		// release changes
		private void ReleaseChanges()
		{
			// changed ?
			if ((panel != null) && (!updateOff))
				panel.Invalidate();
		}

		// append a new button to the list
		public int Add(PanelButton button)
		{
			// The owner is set before the list add, so the button already knows its panel when the
			// insert hooks run.
			button.owner = panel;
			//
			int i = List.Add(button);
			ReleaseChanges();
			return i;
		}

		// append new buttons
		public void AddRange(PanelButton[] value)
		{
			try
			{
				// Repaints are held back while the range is added so the panel is invalidated
				// once, not once per button. The finally block restores updates even if an Add
				// throws.
				updateOff = true;
				//
				if (value != null && value.Length > 0 )
				{
					foreach(PanelButton button in value)
						Add(button);
				}

			}
			finally
			{
				// release updates
				updateOff = false;
				ReleaseChanges();
			}
		}

		// remove a PanelButton from the collection
		public void Remove(PanelButton button)
		{
			// There is no explicit repaint here because OnRemoveComplete clears the owner and
			// invalidates.
			List.Remove(button);
		}

		// check if there is a PanelButton in the collection
		public bool Contains(PanelButton value)
		{
			return List.Contains(value);
		}

		// copy the array to this
		public void CopyTo(PanelButton[] array, int index)
		{
			((ICollection)List).CopyTo(array, index);
		}

		// insert a button on an certain index position
		public void Insert(int index, PanelButton value)
		{
			List.Insert(index, value);
		}

		// get/set the button at index i
		public  PanelButton this[int index]
		{
			get
			{
				return (PanelButton)List[index];
			}
			set
			{
				value.owner = panel;
				//
				List[index] = value;
				ReleaseChanges();
			}
		}

		// get the index of the button
		public int IndexOf(PanelButton button)
		{
			return List.IndexOf(button);
		}

		// called before creating a button
		protected override void OnInsert(int index, Object value)
		{
			// all properties set up from editor
			if (value is PanelButton)
			{
				// A button with an empty name gets a one-based default name from its insert
				// position; index 0 gives "btn1". A null name is left as it is.
				PanelButton button = (PanelButton) value;
				//
				if (button.Name == string.Empty)
					button.Name = "btn" + (1+index);
			}
			//
			base.OnInsert(index, value);
		}

		// called after inserting the button 
		protected override void OnInsertComplete(int index, Object value)
		{
			// This cast throws if a non-PanelButton is inserted through the untyped IList surface.
			PanelButton button = (PanelButton)value;
			button.owner = panel;
			ReleaseChanges();
		}

		// called after removing a button
		protected override void OnRemoveComplete(int index, Object value)
		{
			PanelButton button = (PanelButton)value;
			button.owner = null;
			ReleaseChanges();
		}

		// constructor
		internal ButtonsCollection(UiPanel owner)
		{
			panel = owner;
		}
	}
}
