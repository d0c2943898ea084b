/*
 * Design-time support for UiSpecialDateCollection, made of a modal collection editor, a converter
 * and a property descriptor. The editor tells the collection it changed after editing and stamps
 * new items with today's date. The converter lists each item in the property grid as a child entry
 * named by its index, and the descriptor returns that item itself.
 */
using System;
using System.Drawing.Design;
using System.Globalization;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using DataDynamics.Shared;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input.Design
{
	public class UiSpecialDatesTypeEditor : CollectionEditor
	{
		#region Fields
		/// <summary>
		/// This is captured by EditValue and read by SetItems and CreateInstance. A value that is
		/// not a UiSpecialDateCollection leaves the previously captured collection in place.
		/// </summary>
		UiSpecialDateCollection collection=null;
		#endregion

		#region Constructor

		public UiSpecialDatesTypeEditor(Type theType) : base(theType)
		{
		}
	
		#endregion
	
		#region Overrides
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value) 
		{
			if(value is UiSpecialDateCollection)
			{
				collection=value as UiSpecialDateCollection;
			}

			object retVal=null;
		
			retVal=base.EditValue(context, provider, value);

			// Notifies after the base dialog returns, whatever the user chose there.
			if	(collection != null)
				collection.NotifyCollectionChanged();

			return retVal;
		}
	
		protected override object SetItems(object editValue,object[] values)
		{
			// Items committed through SetItems also notify the collection.
			object retVal= base.SetItems(editValue,values);
			if	(collection != null)
				collection.NotifyCollectionChanged();

			return retVal;
		}
	
		protected override object CreateInstance(Type type) 
		{
			object retVal=base.CreateInstance(type);

			// New dates start at DateTime.Today, but only once a collection has been captured.
			if (retVal is UiSpecialDate && collection!=null)
			{
				UiSpecialDate item=(UiSpecialDate)retVal;
				item.Value = DateTime.Today;
			}

			return retVal;
		}
	
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			if	(context != null && context.Instance != null)
				return UITypeEditorEditStyle.Modal;
			else
				return base.GetEditStyle(context);
		}
		#endregion
	}

	public class UiSpecialDateCollectionConverter : TypeConverter
	{
		public UiSpecialDateCollectionConverter()
		{
		}

		public override bool GetPropertiesSupported(ITypeDescriptorContext context)
		{
			return true;
		}
	
		/// <summary>
		/// Returns null for an empty collection or a non-collection value. Otherwise each item gets
		/// a descriptor named "0", "1", … by its position, formatted with the invariant culture.
		/// </summary>
		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes) 
		{
			PropertyDescriptorCollection retVal=null;
			UiSpecialDateCollection collection=value as UiSpecialDateCollection;
			if(collection !=null && collection.Count > 0)
			{
				PropertyDescriptor[] properties=new PropertyDescriptor[collection.Count];
				int i=0;
				foreach	(UiSpecialDate item in collection)
				{
					properties[i]=new UiSpecialDatePropertyDescriptor(item, i.ToString(CultureInfo.InvariantCulture));
					i++;
				}
				retVal=new PropertyDescriptorCollection(properties);
			}

			return retVal;
		}
	}

	public class UiSpecialDatePropertyDescriptor : PropertyDescriptor
	{
		#region Fields
		UiSpecialDate mySpecialDate=null;
		string myResourceName=null;
		#endregion

		#region Constructor
		/// <summary>
		/// The descriptor has no attributes and keeps the item itself. GetValue returns that item
		/// whatever component is passed, SetValue and ResetValue do nothing, and
		/// ShouldSerializeValue is false.
		/// </summary>
		public UiSpecialDatePropertyDescriptor(UiSpecialDate specialDate, string name) : base(name, null)
		{
			mySpecialDate	= specialDate;
			myResourceName	= name;
		}
		#endregion

		#region Overrides
		public override string Category
		{
			// Yields "UiSpecialDate", so every item entry falls under one grid category.
			get {return typeof(UiSpecialDate).Name;}
		}

		public string ResourceName
		{
			get {return myResourceName;}
			set {myResourceName=value;}
		}

		public object ResourceValue 
		{
			get {return mySpecialDate;}
		}

		public override Type ComponentType 
		{
			get {return typeof(UiSpecialDate);}
		}

		public override bool IsReadOnly 
		{
			get {return false;}
		}

		public override Type PropertyType 
		{
			get {return typeof(UiSpecialDate);}
		}

		public override bool CanResetValue(object component) 
		{
			return true;
		}

		public override object GetValue(object component) 
		{
			return mySpecialDate;
		}

		public override void ResetValue(object component) 
		{
		}

		public override void SetValue(object component, object value) 
		{
		}

		public override bool ShouldSerializeValue(object component) 
		{
			return false;
		}
		#endregion
	}
}
