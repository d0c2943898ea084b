/*
 * Drop-down button for picking one member of an enum type, showing the current member's name and
 * opening a UiEnumListBoxCtrl preloaded with this button's style, property, type, value and sample
 * width.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiEnumButtonCtrl : UiLabelButtonCtrl
	{
		public UiEnumButtonCtrl()
		{
		}

		[Browsable(false)]
		public Type EnumType
		{
			get
			{
				return m_enumType;
			}
			set
			{
				m_enumType = value;
				// A type that is not an enum is stored as null.
				if(m_enumType != null)
				{
					if(!m_enumType.IsEnum)
					{
						m_enumType = null;
					}
				}
			}
		}

		protected override System.Windows.Forms.Control CreateDropDownControl()
		{
			UiEnumListBoxCtrl child = new UiEnumListBoxCtrl();
			child.EditedStyle = this.EditedStyle;
			child.EditedProperty = this.EditedProperty;
			// EnumType is set before EnumValue because its setter fills the list, and the
			// EnumValue setter can only select an item that is already there.
			child.EnumType = this.m_enumType;
			child.EnumValue = EnumValue;
			child.SampleWidth = SampleWidth;
			child.StylePropertyChanged+=new UiStyleChangedEventHandler(OnItemPicked);
			return child;
		}
	
		protected override string GetDisplayText()
		{
			return UiEnumListBoxCtrl.GetEnumDisplayText(EnumType, EnumValue);
		}

		private Type m_enumType;
	}
}
