/*
 * A style-editor button for choosing a style's base style from a sorted drop-down list. Assigning
 * Styles rebuilds LabelItems, a Hashtable keyed by consecutive integers. Only styles whose
 * inheritance chain does not reach the edited style are added, so EditedStyle must be set before
 * Styles or the list stays empty. A pick or a reset writes the selection straight to the field and
 * raises BaseStyleChanged, while the BaseStyle setter only repaints.
 */
namespace DataDynamics.Shared.Design
{
	using System;
	using System.Collections;
	using System.Windows.Forms;
	using System.ComponentModel;

	/// <summary>
	/// Summary description for UiStylesListButtonCtrl.
	/// </summary>
	[ToolboxItem(false)]
	public class UiStylesListButtonCtrl : UiLabelButtonCtrl
	{
		private EventHandler m_BaseStyleChanged = null;
		private UiStyles _styles = null;
		private UiStyle _baseStyle = null;

		public UiStylesListButtonCtrl()
		{
			LabelItems = new Hashtable();
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public UiStyle BaseStyle
		{
			get
			{
				return _baseStyle;
			}
			set
			{
				_baseStyle = value;
				Invalidate();
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public UiStyles Styles
		{
			get
			{
				return _styles;
			}
			set
			{
				_styles = value;
				UpdateItems();
			}
		}

		/// <summary>
		/// Adding and removing handlers lock on the control instance.
		/// </summary>
		public event EventHandler BaseStyleChanged
		{
			add
			{
				lock(this){ m_BaseStyleChanged += value; }
			}
			remove
			{
				lock(this){ m_BaseStyleChanged -= value; }
			}
		}

		protected virtual void OnBaseStyleChanged(EventArgs e)
		{
			if (m_BaseStyleChanged != null)
				m_BaseStyleChanged(this, e);
		}

		private void OnBaseStyleChanged()
		{
			OnBaseStyleChanged(EventArgs.Empty);
		}

		/// <summary>
		/// The list gets the same LabelItems table, not a copy. EditedProperty is None because the
		/// pick is handled through BaseStyleChanged here.
		/// </summary>
		protected override Control CreateDropDownControl()
		{
			UiLabelListBoxCtrl picker = new UiLabelListBoxCtrl();
			picker.EditedStyle = EditedStyle;
			picker.EditedProperty = StyleProperties.None;
			picker.LabelItems = this.LabelItems;
			picker.Sorted = true;

			// Set "Selected Item"
			int value = GetItemValueByItem(BaseStyle);
			// A result of -1 means the current base style is not in the list, so nothing is
			// preselected.
			if (value >= 0)
				picker.EnumValue = value;

			// "Selected Value Changed" listener
			picker.StylePropertyChanged += new UiStyleChangedEventHandler(OnItemPicked);
			return picker;
		}

		/// <summary>
		/// If the hosted control is not a UiLabelListBoxCtrl, nothing changes except a repaint. A
		/// selected value that is not a UiStyle sets the base style to null.
		/// </summary>
		protected override void OnItemPicked(object sender, UiStyleChangedEventArgs e)
		{
			UiLabelListBoxCtrl picker = HostedControl as UiLabelListBoxCtrl;
			if (picker != null)
			{
				this._baseStyle = picker.SelectedItemValue as UiStyle;
				OnBaseStyleChanged();
			}
			Invalidate();
		}

		protected override string GetDisplayText()
		{
			return BaseStyleName;
		}

		/// <summary>
		/// A reset raises BaseStyleChanged just as a pick does.
		/// </summary>
		protected override void OnCmdResetProperty(object sender, EventArgs e)
		{
			_baseStyle = null;
			OnBaseStyleChanged();
			Invalidate();
		}

		public override bool IsPropertySet()
		{
			return _baseStyle != null;
		}

		/// <summary>
		/// Keys are dense in Styles order. For example, with styles A, B and C where B inherits
		/// from the edited style, A gets 0 and C gets 1.
		/// </summary>
		private void UpdateItems()
		{
			if (LabelItems != null)
			{
				LabelItems.Clear();
				if ((Styles != null) && (EditedStyle != null))
				{
					int i = 0;
					foreach(UiStyle style in Styles)
					{
						if (IsAllowableStyle(style))
						{
							LabelItems.Add(i, style);
							i++;
						}
					}
				}
			}
		}

		/// <summary>
		/// Entries are matched by their ToString text, not by reference. Among entries with the
		/// same text, the one found first in Hashtable order wins.
		/// </summary>
		private int GetItemValueByItem(UiStyle style)
		{
			int index = -1;
			if ((LabelItems != null) && (style != null))
			{
				foreach (DictionaryEntry de in LabelItems)
				{
					if ((de.Value.ToString() == style.ToString()))
					{
						index = (int) de.Key;
						break;
					}
				}    
			}
			return index;
		}

		/// <summary>
		/// Walks the candidate's BaseStyle chain, the candidate included, and rejects it if any
		/// link is the edited style. Choosing such a style would close an inheritance loop.
		/// </summary>
		private bool IsAllowableStyle(UiStyle style)
		{
			/** Prevent indirectional circular inheritance
			 *  styleitem1 inherits from styleitem2
			 *  styleitem2 inherits from styleitem3
			 *  styleitem3 inherits from styleitem1, etc.
			 */
			bool ok = true;
			if (EditedStyle != null)
			{
				for(UiStyle s = style; s != null; s = s.BaseStyle)
				{
					if (ReferenceEquals(s, EditedStyle))
					{
						ok = false;
						break;
					}
				}
			}
			else
				ok = true;
			return ok;
		}

		/// <summary>
		/// With no base style, the button shows empty text.
		/// </summary>
		private string BaseStyleName
		{
			get
			{
				return _baseStyle != null ? _baseStyle.Name : "";						  
			}
		}
	}
}
