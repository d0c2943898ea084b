/*
 * List box that fills itself with the member names of an enum type and maps between those names
 * and the members' integer values. Every lookup reads the type's public fields by reflection and
 * keeps only the static ones, which are the enum members; the instance field that holds an enum's
 * value is skipped. Setting EnumType refills the list, after which EnumValue can select an entry.
 */
using System;
using System.ComponentModel;
using System.Reflection;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiEnumListBoxCtrl : UiLabelListBoxCtrl
	{
		public UiEnumListBoxCtrl()
		{
		}

		public Type EnumType
		{
			get
			{
				return m_enumType;
			}
			set
			{
				m_enumType = value;
				if(m_enumType != null)
				{
					if(!m_enumType.IsEnum)
					{
						m_enumType = null;
					}
				}
				RefreshItems();
			}
		}

		protected override void FillListBox()
		{
			if( m_enumType != null )
			{
				FieldInfo [] fieldInfoArray = m_enumType.GetFields();
					
				// GetUpperBound(0) + 1 equals the array length, so the loop visits every field.
				int nCount = fieldInfoArray.GetUpperBound(0)+1;
				for(int i=0; i<nCount; i++)
				{
					FieldInfo fieldInfo = fieldInfoArray[i];
					if(fieldInfo.IsStatic)
					{
						Items.Add( fieldInfo.Name );
					}
				}
			}
		}

		protected override void SelectEnumValue( int enumValue )
		{
			if( m_enumType != null )
			{
				FieldInfo [] fieldInfoArray = m_enumType.GetFields();
					
				int nCount = fieldInfoArray.GetUpperBound(0)+1;
				for(int i=0; i<nCount; i++)
				{
					FieldInfo fieldInfo = fieldInfoArray[i];
					if(fieldInfo.IsStatic)
					{
						object val = fieldInfo.GetValue(null);
						if(val != null)
						{
							// The unboxing cast expects an enum whose underlying type is int; the
							// first member with a matching value is selected by its name.
							if((int)val == enumValue)
							{
								SelectItemByText( val.ToString() );
								break;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns the boxed enum member whose name equals valueName, or null when there is no
		/// type, no name or no match.
		/// </summary>
		protected override Object FindValue( string valueName )
		{
			Object val = null;
			if( m_enumType != null && valueName != null)
			{
				FieldInfo [] fieldInfoArray = m_enumType.GetFields();
					
				int nCount = fieldInfoArray.GetUpperBound(0)+1;
				for(int i=0; i<nCount; i++)
				{
					FieldInfo fieldInfo = fieldInfoArray[i];
					if(fieldInfo.IsStatic)
					{
						if (fieldInfo.Name == valueName)
						{
							val = fieldInfo.GetValue(null);
							break;
						}
					}
				}
			}
			return val;
		}
	
		/// <summary>
		/// Static so the button can show a name without building a list; returns an empty string
		/// when the type is null or no member has the value.
		/// </summary>
		internal static string GetEnumDisplayText(Type enumType, int enumValue)
		{
			string strName = "";
			if( enumType != null )
			{
				FieldInfo [] fieldInfoArray = enumType.GetFields();
					
				int nCount = fieldInfoArray.GetUpperBound(0)+1;
				for(int i=0; i<nCount; i++)
				{
					FieldInfo fieldInfo = fieldInfoArray[i];
					if(fieldInfo.IsStatic)
					{
						object val = fieldInfo.GetValue(null);
						if(val != null)
						{
							if((int)val == enumValue)
							{
								strName = val.ToString();
								break;
							}
						}
					}
				}
			}
			return strName;
		}

		private Type m_enumType;
	}
}
