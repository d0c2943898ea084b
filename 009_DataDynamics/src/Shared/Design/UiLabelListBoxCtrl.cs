/*
 * Owner-drawn list box that shows the values of a Hashtable keyed by int and maps a picked label
 * back to its integer key. Each row is painted with an optional sample area SampleWidth pixels
 * wide, drawn by samplePainter, followed by the label. A click or Enter looks up the key of the
 * selected label, stores it in EnumValue and calls NotifyStyleChanged. Subclasses replace
 * FillListBox, FindValue and SelectEnumValue to take their items from another source.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections;
using System.ComponentModel;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiLabelListBoxCtrl : UiListBoxCtrl
	{
		public UiLabelListBoxCtrl()
		{
			DrawMode = DrawMode.OwnerDrawFixed;
			ItemHeightChanged();
		}

		/// <summary>
		/// Wraps a label value so the list shows its text, with a null value shown as empty; Index
		/// records the value's position during filling.
		/// </summary>
		class LabelItem
		{
			public int Index;
			public object Value;

			public LabelItem(int index, object val)
			{
				Index = index;
				Value = val;
			}

			public override string ToString()
			{
				if(Value == null)
				{
					return "";
				}
				return Value.ToString();
			}
		}

		[Browsable(false)]
		public Hashtable LabelItems
		{
			get
			{
				return m_labelItems;
			}
			set
			{
				// Assigning a table refills the list at once.
				m_labelItems = value;
				RefreshItems();
			}
		}

		public int SampleWidth
		{
			get { return m_nSampleWidth; }
			set { m_nSampleWidth = value; }
		}

		public object SelectedItemValue
		{
			get
			{
				object item = null;
				if (SelectedItem != null)
				{
					// The cast assumes the items were added as LabelItem by this class's
					// FillListBox.
					item = ((LabelItem) SelectedItem).Value;
				}
				return item;
			}
		}

        protected override void OnFontChanged(EventArgs e)
		{
			base.OnFontChanged (e);
			ItemHeightChanged();
		}

        protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown (e);
			if(e.KeyCode == Keys.Enter)
			{
				OnClick(EventArgs.Empty);
			}
		}

        protected override void OnClick(EventArgs e)
		{
			base.OnClick (e);
			if(SelectedItem == null)
			{
				return;
			}
			// A label with no matching key leaves EnumValue unchanged, but NotifyStyleChanged is
			// still called.
			Object val = FindValue( SelectedItem.ToString() );
			if(val != null)
			{
				EnumValue = (int)val;
			}
			NotifyStyleChanged();
		}

        protected override void OnDrawItem(DrawItemEventArgs e)
		{
			int nImageWidth = SampleWidth;
			// With SampleWidth 28, nInflate is 2, the sample box spans x + 2 to x + 26 and the
			// label starts at x + 30; with SampleWidth 0 there is no box and the label starts at x
			// + 2.
			int nInflate = nImageWidth > 0 ? 2 : 0;
			int n = Items.Count;
			int index = e.Index;
			// Indexes outside the items, such as -1 in an empty list, get only the base drawing.
			if (n > 0 && (index >= 0) && (index < n))
			{
				Graphics gr = e.Graphics;

				bool bSeletected = ((e.State & DrawItemState.Selected) > 0); 
				
				Rectangle rcBounds = e.Bounds;
				Rectangle rcItem = rcBounds;
				rcItem.Width = nImageWidth;
				rcItem.Inflate(-nInflate, -nInflate);
				
				if(bSeletected)
				{
					gr.FillRectangle(SystemBrushes.Highlight, rcBounds.Left, rcBounds.Top, rcBounds.Width, rcBounds.Height);
				}
				else
				{
					gr.FillRectangle(SystemBrushes.Window, rcBounds.Left, rcBounds.Top, rcBounds.Width, rcBounds.Height);
				}
				
				string s = Items[index].ToString();

				if(samplePainter != null && nImageWidth > 0)
				{
					// FindValue must return a value for every listed label here, since its result
					// is unboxed straight to int.
					int enumValue = (int)FindValue(s);
					samplePainter(e.Graphics, rcItem, enumValue, EditedStyle);
				}
				if(bSeletected)
				{
					gr.DrawString(s, Font, SystemBrushes.HighlightText, rcItem.Right + nInflate + 2, rcBounds.Top);
				}
				else
				{
					gr.DrawString(s, Font, SystemBrushes.ControlText, rcItem.Right + nInflate + 2, rcBounds.Top);
				}
			}
			base.OnDrawItem (e);
		}
	
		/// <summary>
		/// Linear search of the table for the first entry whose value text equals valueName;
		/// returns its key boxed as int, or null.
		/// </summary>
		protected virtual Object FindValue( string valueName )
		{
			Object val = null;
			if(m_labelItems != null)
			{
				foreach(DictionaryEntry item in m_labelItems)
				{
					if(item.Value.ToString() == valueName)
					{
						val = (int)item.Key;
						break;
					}
				}
			}
			return val;
		}
	
		protected int FindItemIndex( string valueName )
		{
			int n = Items.Count;
			int index = -1;
			for(int i=0; i < n; i++)
			{
				if(Items[i].ToString() == valueName)
				{
					index = i;
					break;
				}
			}
			return index;
		}

		protected override void SelectEnumValue( int enumValue )
		{
			if(m_labelItems != null)
			{
				if(m_labelItems.Contains( enumValue ))
				{
					SelectItemByText( m_labelItems[ enumValue ].ToString() );
				}
			}
		}

		/// <summary>
		/// While the flag is set, NotifyStyleChanged raises nothing, so selecting a row from code
		/// neither reports a change nor closes the drop-down.
		/// </summary>
		protected void SelectItemByText( string enumValue )
		{
			int index = FindItemIndex( enumValue );
			if(index >= 0)
			{
				ManualSelectionChanged = true;
				SelectedIndex = index;
				ManualSelectionChanged = false;
			}
		}

		protected void RefreshItems()
		{
			Items.Clear();
			FillListBox();
		}
	
		protected virtual void FillListBox()
		{
			if(m_labelItems != null)
			{
				int i = 0;
				// Rows follow the Hashtable's enumeration order, not key order; null values are
				// skipped but still advance i, so Index matches the position in that enumeration.
				foreach(object item in m_labelItems.Values)
				{
					if(item != null)
					{
						Items.Add( new LabelItem( i, item ));
					}
					i++;
				}
			}			
		}
		
		private void ItemHeightChanged()
		{
			ItemHeight = Font.Height + 2;
		}

		private Hashtable m_labelItems;
		private int m_nSampleWidth;
	}
}
