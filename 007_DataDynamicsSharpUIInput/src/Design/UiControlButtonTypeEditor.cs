/*
 * Supplies design-time editing and code serialization for the input controls' buttons, list items
 * and special dates. A collection editor edits a UiControlButtonCollection and calls
 * NotifyCollectionChanged on it after each write-back and after the dialog closes. A TypeConverter
 * makes the collection expandable in the property grid, showing each button as a child row through
 * a custom PropertyDescriptor. Three further converters turn UiSpecialDate, UiListItem and
 * UiControlButton values into InstanceDescriptors, choosing a public constructor that fits which
 * fields are set, so the designer serializer can emit a constructor call. The same converters
 * rebuild objects by invoking such a descriptor.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;


namespace DataDynamics.SharpUI.Input.Design
{
	#region class UiControlButtonTypeEditor
	/// <summary>
	/// Collection editor for UiControlButtonCollection, which keeps the edited collection in
	/// m_control so that SetItems, called by the base editor during the dialog, can notify it.
	/// </summary>
	public class UiControlButtonTypeEditor : CollectionEditor
	{
		#region Private Data Members

		/// <summary>
		/// Set only when EditValue receives a UiControlButtonCollection, and never cleared, so a
		/// later EditValue with another value type keeps the earlier reference.
		/// </summary>
		private UiControlButtonCollection m_control = null;

		#endregion

		#region Constructor

		public UiControlButtonTypeEditor(Type theType) : base(theType)
		{
		}

		#endregion

		#region EditValue

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			// The collection is captured before base.EditValue because the base runs the dialog,
			// and SetItems is called from inside it and relies on m_control.
			if (value is UiControlButtonCollection)
			{
				m_control = (value as UiControlButtonCollection);				
			}
			
			object editValue = null;
			
			editValue = base.EditValue(context, provider, value);
			
			// After the dialog returns, the collection is notified once more, whether or not
			// SetItems ran.
			if (m_control!=null)
			{
				m_control.NotifyCollectionChanged();
			}
			
			return editValue;
		}
		
		#endregion

		#region SetItems

		/// <summary>
		/// The base editor calls this to write the edited array back into the collection; the
		/// notification afterwards lets the collection react to the new set of buttons.
		/// </summary>
		protected override object SetItems(object editValue, object[] values)
		{
			object retVal = base.SetItems(editValue, values);

			if (m_control != null)
			{
				m_control.NotifyCollectionChanged();
			}

			return retVal;
		}

		#endregion

		#region CreateInstance

		protected override object CreateInstance(Type type)
		{
			return base.CreateInstance(type);
		}

		#endregion

		#region GetEditStyle

		/// <summary>
		/// A modal dialog is offered only when there is a context with an actual instance, as when
		/// opened from a property grid row; otherwise the base decides the style.
		/// </summary>
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			if ((context != null) && (context.Instance != null))
			{
				return UITypeEditorEditStyle.Modal;
			}
			else
			{
				return base.GetEditStyle(context);
			}
		}

		#endregion
	}
	#endregion

	#region class UiControlButtonCollectionConverter
	/// <summary>
	/// Marks the button collection as having sub-properties, so the property grid shows one child
	/// row per button.
	/// </summary>
	public class UiControlButtonCollectionConverter : TypeConverter
	{
		#region Constructor

		public UiControlButtonCollectionConverter() : base()
		{
		}

		#endregion

		#region GetPropertiesSupported

		public override bool GetPropertiesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		#endregion

		#region GetProperties

		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
		{
			PropertyDescriptorCollection retVal = null;

			UiControlButtonCollection buttons = value as UiControlButtonCollection;

			// A null value, a value that is not a button collection, or an empty collection
			// returns null, so no child rows appear.
			if ((buttons != null) && (buttons.Count > 0))
			{
				PropertyDescriptor[] props = new PropertyDescriptor[buttons.Count];

				int ix = 0;
				// Each button gets a descriptor named by its position: three buttons give rows
				// "0", "1" and "2". The invariant culture keeps these names as plain digits in any
				// locale.
				foreach (UiControlButton button in buttons)
				{
					props[ix] = new UiControlButtonPropertyDescriptor(button, ix.ToString(System.Globalization.CultureInfo.InvariantCulture));
					ix++;
				}

				retVal = new PropertyDescriptorCollection(props);
			}

			return retVal;
		}

		#endregion
	}
	#endregion

	#region class UiControlButtonPropertyDescriptor
	/// <summary>
	/// Describes one button as a property row. GetValue returns the wrapped button whatever
	/// component is passed, SetValue and ResetValue do nothing, and ShouldSerializeValue is false,
	/// so the serializer writes nothing for these rows.
	/// </summary>
	public class UiControlButtonPropertyDescriptor : PropertyDescriptor
	{
		#region Private Data Members

		private UiControlButton m_button = null;
		/// <summary>
		/// Starts equal to the name given to the base descriptor; changing ResourceName later does
		/// not change the base Name.
		/// </summary>
		private string m_name = null;

		#endregion

		#region Constructor

		public UiControlButtonPropertyDescriptor(UiControlButton button, string name) : base(name, null)
		{
			m_button = button;
			m_name = name;
		}

		#endregion

		#region Category

		/// <summary>
		/// Every row is grouped under the category named after the UiControlButton type.
		/// </summary>
		public override string Category
		{
			get { return typeof(UiControlButton).Name; }
		}

		#endregion

		#region ResourceName

		public string ResourceName
		{
			get { return m_name; }
			set { m_name = value; }
		}

		#endregion

		#region ResourceValue

		//Note: the name is bad, but shows WHAT those resources are
		public object ResourceValue
		{
			get { return m_button; }
		}

		#endregion

		#region ComponentType

		public override Type ComponentType
		{
			get { return typeof(UiControlButton); }
		}

		#endregion

		#region IsReadOnly

		public override bool IsReadOnly
		{
			get { return false; }
		}

		#endregion

		#region PropertyType

		public override Type PropertyType
		{
			get { return typeof(UiControlButton); }
		}

		#endregion

		#region CanResetValue

		public override bool CanResetValue(object component)
		{
			return true;
		}

		#endregion

		#region GetValue

		public override object GetValue(object component)
		{
			return m_button;
		}

		#endregion

		#region ResetValue

		public override void ResetValue(object component)
		{
		}

		#endregion

		#region SetValue

		public override void SetValue(object component, object value)
		{
		}

		#endregion

		#region ShouldSerializeValue

		/// <summary>
		/// Returning false keeps these per-button rows out of generated code.
		/// </summary>
		public override bool ShouldSerializeValue(object component)
		{
			return false;
		}

		#endregion
	}
	#endregion

	#region class UiSpecialDateConverter
	/// <summary>
	/// Lets the designer serialize a UiSpecialDate as a constructor call and rebuild it from that
	/// call.
	/// </summary>
	public class UiSpecialDateConverter : TypeConverter
	{
		#region CanConvertTo

		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			if (destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				return true;
			}
			else
			{
				return base.CanConvertTo(context, destinationType);
			}
		}

		#endregion

		#region ConvertTo

		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if ((destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor)) && (value is UiSpecialDate))
			{
				UiSpecialDate item = (UiSpecialDate)value;

				// Uses the (DateTime, SpecialDateFrequency, string) constructor. If it does not
				// exist, ci is null and the call drops to the base conversion. The final true
				// marks the argument list as complete, so no property assignments are added.
				System.Reflection.ConstructorInfo ci = typeof(UiSpecialDate).GetConstructor(new Type[] { typeof(DateTime), typeof(SpecialDateFrequency), typeof(string) });
				
				if (ci != null)
				{
					return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Value, item.SpecialDateFrequency, item.StyleName }, true);
				}
			}

			return base.ConvertTo(context, culture, value, destinationType);
		}

		#endregion

		#region CanConvertFrom

		public override bool CanConvertFrom(ITypeDescriptorContext Desc, Type sourceType)
		{
			if (sourceType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				return true;
			}
			else
			{
				return base.CanConvertFrom(Desc, sourceType);
			}
		}

		#endregion

		#region ConvertFrom

		public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			if (value is System.ComponentModel.Design.Serialization.InstanceDescriptor)
			{
				System.ComponentModel.Design.Serialization.InstanceDescriptor insDesc = value as System.ComponentModel.Design.Serialization.InstanceDescriptor;
				// Invoking the descriptor runs the recorded constructor with its stored arguments.
				return insDesc.Invoke();				
			}
			else
			{
				return base.ConvertFrom(context, culture, value);
			}
		}

		#endregion
	}
	#endregion

	#region class UiListItemConverter
	/// <summary>
	/// Serializes a UiListItem by choosing a constructor that fits which of its fields are set,
	/// with -1 meaning no image index.
	/// </summary>
	public class UiListItemConverter : TypeConverter
	{
		#region CanConvertTo

		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			if (destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				return true;
			}
			else
			{
				return base.CanConvertTo(context, destinationType);
			}
		}

		#endregion

		#region ConvertTo

		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if ((destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor)) && (value is UiListItem))
			{
				UiListItem item = (UiListItem)value;

				// Example: an item with only Text "A" uses (string). An item with ItemData but no
				// image uses (string, object). ImageIndex 2 uses (string, object, int), even if
				// Image is also set. An Image with index -1 uses (string, object, Image).
				if ((item.ItemData == null) && (item.Image == null) && (item.ImageIndex == -1))
				{
					System.Reflection.ConstructorInfo ci = typeof(UiListItem).GetConstructor(new Type[] { typeof(string) });

					if (ci != null)
					{
						return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Text }, true);
					}
				}
				else if ((item.Image == null) && (item.ImageIndex == -1))
				{
					// ItemData is set here, since the first branch did not match and there is no
					// image or index.
					System.Reflection.ConstructorInfo ci = typeof(UiListItem).GetConstructor(new Type[] { typeof(string), typeof(object) });
					
					if (ci != null)
					{
						return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Text, item.ItemData }, true);
					}
				}
				else if (item.ImageIndex > -1)
				{
					System.Reflection.ConstructorInfo ci = typeof(UiListItem).GetConstructor(new Type[] { typeof(string), typeof(object), typeof(int)});
					
					if (ci != null)
					{
						return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Text, item.ItemData, item.ImageIndex }, true);
					}
				}
				else
				{
					// Reached only when ImageIndex is below -1 or Image is set with index -1.
					System.Reflection.ConstructorInfo ci = typeof(UiListItem).GetConstructor(new Type[] { typeof(string), typeof(object), typeof(System.Drawing.Image)});

					if (ci != null)
					{
						return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Text, item.ItemData, item.Image}, true);
					}
				}
			}

			// Reached when the value is not a UiListItem, the target is another type, or the
			// chosen constructor was not found.
			return base.ConvertTo(context, culture, value, destinationType);
		}

		#endregion

		#region CanConvertFrom

		public override bool CanConvertFrom(ITypeDescriptorContext Desc, Type sourceType)
		{
			if (sourceType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				return true;
			}
			else
			{
				return base.CanConvertFrom(Desc, sourceType);
			}
		}

		#endregion

		#region ConvertFrom

		public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			if (value is System.ComponentModel.Design.Serialization.InstanceDescriptor)
			{
				System.ComponentModel.Design.Serialization.InstanceDescriptor insDesc = value as System.ComponentModel.Design.Serialization.InstanceDescriptor;
				return insDesc.Invoke();				
			}
			else
			{
				return base.ConvertFrom(context, culture, value);
			}
		}

		#endregion
	}
	#endregion

	#region class UiControlButtonConverter
	/// <summary>
	/// Serializes a UiControlButton as a constructor call whose argument list depends on whether it
	/// uses image objects, image-list indexes or no images.
	/// </summary>
	public class UiControlButtonConverter : TypeConverter
	{
		#region CanConvertTo

		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			if (destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				return true;
			}
			else
			{
				return base.CanConvertTo(context, destinationType);
			}
		}

		#endregion

		#region ConvertTo

		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if ((destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor)) && (value is UiControlButton))
			{
				UiControlButton item = (UiControlButton)value;


				// The image mode decides which of the two ten-argument constructors is used, or
				// whether a shorter one is enough.
				switch (GetButtonType(item))
				{
					case ImageMode.ImageObjects:
						{
							System.Reflection.ConstructorInfo ci = typeof(UiControlButton).GetConstructor(new Type[] { typeof(string), typeof(ControlButtonType), typeof(ButtonAlignment), typeof(int), typeof(Keys), typeof(System.Windows.Forms.Cursor), typeof(Image), typeof(Image), typeof(Image), typeof(Image)});
							if (ci != null)
							{
								// In object mode the four image indexes are not passed, so any
								// index set alongside the images is left out.
								return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Key, item.ButtonType, item.ButtonAlignment, item.Value, item.Shortcut, item.Cursor, item.NormalImage, item.HotImage, item.DownImage, item.DisabledImage}, true);
							}
							// A missing constructor breaks out to the base ConvertTo at the end.
							break;
						}
					case ImageMode.ImageIndexes:
						{
							System.Reflection.ConstructorInfo ci = typeof(UiControlButton).GetConstructor(new Type[] { typeof(string), typeof(ControlButtonType), typeof(ButtonAlignment), typeof(int), typeof(Keys), typeof(System.Windows.Forms.Cursor), typeof(int), typeof(int), typeof(int), typeof(int)});
							if (ci != null)
							{
								return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Key, item.ButtonType, item.ButtonAlignment, item.Value, item.Shortcut, item.Cursor, item.NormalImageIndex, item.HotImageIndex, item.DownImageIndex, item.DisabledImageIndex}, true);
							}
							break;
						}
					default:						
						{
							// With no images, the six-argument form is used only when Shortcut,
							// Value or Cursor differs from 0, 0 or Cursors.Default.
							if ((item.Shortcut != 0) || (item.Value != 0) || (item.Cursor != System.Windows.Forms.Cursors.Default))
							{
								System.Reflection.ConstructorInfo ci = typeof(UiControlButton).GetConstructor(new Type[] { typeof(string), typeof(ControlButtonType), typeof(ButtonAlignment), typeof(int), typeof(Keys), typeof(System.Windows.Forms.Cursor)});
								if (ci != null)
								{
									return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Key, item.ButtonType, item.ButtonAlignment, item.Value, item.Shortcut, item.Cursor}, true);
								}
							}
							else if ((item.ButtonAlignment == ButtonAlignment.Right) && (item.ButtonType == ControlButtonType.ComboDown))
							{
								//Just make the key name
								System.Reflection.ConstructorInfo ci = typeof(UiControlButton).GetConstructor(new Type[] { typeof(string) });
								// A right-aligned ComboDown button with those defaults is written
								// with the key alone.
								if (ci != null)
								{
									return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Key}, true);
								}
							}
							else
							{
								// All other image-less buttons with default shortcut, value and
								// cursor are written with key, type and alignment.
								System.Reflection.ConstructorInfo ci = typeof(UiControlButton).GetConstructor(new Type[] { typeof(string), typeof(ControlButtonType), typeof(ButtonAlignment) });
								if (ci != null)
								{
									return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, new object[] { item.Key, item.ButtonType, item.ButtonAlignment}, true);
								}
							}
							break;
						}							
				}
			}

			return base.ConvertTo(context, culture, value, destinationType);
		}

		#endregion

		#region CanConvertFrom

		public override bool CanConvertFrom(ITypeDescriptorContext Desc, Type sourceType)
		{
			if (sourceType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				return true;
			}
			else
			{
				return base.CanConvertFrom(Desc, sourceType);
			}
		}

		#endregion

		#region ConvertFrom

		public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			if (value is System.ComponentModel.Design.Serialization.InstanceDescriptor)
			{
				System.ComponentModel.Design.Serialization.InstanceDescriptor insDesc = value as System.ComponentModel.Design.Serialization.InstanceDescriptor;
				return insDesc.Invoke();				
			}
			else
			{
				return base.ConvertFrom(context, culture, value);
			}
		}

		#endregion

		#region GetButtonType

		/// <summary>
		/// If all four indexes are -1, the mode is ImageObjects when any image is set, otherwise
		/// None. Otherwise any slot whose index is -1 but whose image is set forces ImageObjects.
		/// Example: NormalImageIndex 2 and HotImageIndex -1 with HotImage set gives ImageObjects.
		/// ImageIndexes results only when no slot has an image without an index.
		/// </summary>
		private ImageMode GetButtonType(UiControlButton item)
		{
			if (item.NormalImageIndex == -1 && item.HotImageIndex == -1 && item.DownImageIndex == -1 && item.DisabledImageIndex == -1)
			{
				if (item.NormalImage == null && item.HotImage == null && item.DownImage == null && item.DisabledImage == null)
				{
					return ImageMode.None;
				}
				else
				{
					return ImageMode.ImageObjects;
				}
			}
			else if (item.NormalImageIndex == -1 && item.NormalImage != null)
			{
				return ImageMode.ImageObjects;
			}
			else if (item.HotImageIndex == -1 && item.HotImage != null)
			{
				return ImageMode.ImageObjects;
			}
			else if (item.DownImageIndex == -1 && item.DownImage != null)
			{
				return ImageMode.ImageObjects;
			}
			else if (item.DisabledImageIndex == -1 && item.DisabledImage != null)
			{
				return ImageMode.ImageObjects;
			}
			else
			{
				return ImageMode.ImageIndexes;
			}
		}
	
		#endregion

		#region enum ImageMode
		/// <summary>
		/// Image mode chosen by GetButtonType for serializing one button.
		/// </summary>
		private enum ImageMode
		{
			None,
			ImageIndexes,
			ImageObjects,
		}
		#endregion
	}
	#endregion
}
