using System;
using System.ComponentModel;
using System.Runtime.Serialization;
namespace Base
{
	/// <summary>
	/// Structure of Bar widths
	/// </summary>
	[Serializable()]
	[System.ComponentModel.TypeConverter(typeof(ModuleSize.ModuleSizeConverter))]
	internal class ModuleSize : ChangeNotifierBase , ISerializable
	{
		/// <summary>
		/// Constant of string when information isn't set.
		/// </summary>
		public const string EmptyValueText = "(•WЏЂ)";

		/// <summary>
		/// Invariant kept by the setters: broadValue is empty whenever narrowValue is null or
		/// empty.
		/// </summary>
		private string narrowValue;
		private string broadValue;

		#region Constructor

		/// <summary>
		/// Constructor for Serialization
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected ModuleSize(SerializationInfo info, StreamingContext context)
		{
			// Narrow is set before Broad because the Broad setter discards its value while Narrow
			// is still empty.
			this.Narrow		= (string)info.GetValue("Narrow",		typeof(string));
			this.Broad		= (string)info.GetValue("Broad",			typeof(string));
		}

		/// <summary>
		/// Function for Serialization
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The raw fields are stored, so a stored null stays null and passes back through the
			// setters on load.
			info.AddValue("Narrow", this.narrowValue);
			info.AddValue("Broad",	this.broadValue);
		}


		/// <summary>
		/// General Constructor
		/// </summary>
		public ModuleSize()
		{
		}

		/// <summary>
		/// String to type conversion constructor
		/// </summary>
		/// <param name="narrow">string which shows narrow</param>
		/// <param name="broad">string which shows broad</param>
		public ModuleSize(string narrow, string broad)
		{
			// Order matters: setting Broad first would be dropped, since Narrow is still unset at
			// that point.
			this.Narrow		= narrow;
			this.Broad		= broad;
		}

		/// <summary>
		/// Float to type conversion construvtor
		/// </summary>
		/// <param name="narrow">float which shows narrow</param>
		/// <param name="broad">float which shows broad</param>
		public ModuleSize(float narrow, float broad)
		{
			// The text uses the invariant culture, so the decimal separator never collides with
			// the comma that ConvertFrom splits on.
			this.Narrow		= narrow.ToString(System.Globalization.CultureInfo.InvariantCulture);
			this.Broad		= broad.ToString(System.Globalization.CultureInfo.InvariantCulture);
		}

		#endregion


		#region Comparison

		/// <summary>
		/// Comparison
		/// </summary>
		/// <param name="obj">Compared object</param>
		/// <returns>Whether it agrees</returns>
		public override bool Equals(object obj)
		{
			// Equality compares the ToString forms, so a ModuleSize with no width equals any
			// object whose text is EmptyValueText.
			return obj != null && obj.ToString() == this.ToString();
		}

		/// <summary>
		/// Hash code.
		/// </summary>
		/// <returns>Hash key.</returns>
		public override int GetHashCode()
		{
			return base.GetHashCode();
		}
		#endregion


		#region String To type conversion

		/// <summary>
		/// String conversion
		/// </summary>
		/// <returns>String converted into.</returns>
		public override string ToString()
		{	
			// Output forms: "a, b" when both are set, "a" when only Narrow is set, EmptyValueText
			// when Narrow is empty.
			if(this.narrowValue != null && this.narrowValue != "")
			{
				if(this.broadValue != null && this.broadValue != "")
				{
					return this.narrowValue + ", " + this.broadValue;
				}
				else
				{
					return this.narrowValue;
				}
			}
			else
			{
				return EmptyValueText;
			}
		}

		#endregion

		#region Attribute Access

		/// <summary>
		/// Attribute Access of narrow
		/// </summary>
		[System.ComponentModel.DefaultValue("")]
		[System.ComponentModel.NotifyParentProperty(true)]
		public string Narrow
		{
			set
			{
				this.narrowValue = value;
				// Clearing Narrow also clears Broad, so a broad width never stands alone.
				if (this.narrowValue == null || this.narrowValue == "")
				{
					this.broadValue = "";
				}
				NotifyChanged();
			}
			get
			{
				return this.narrowValue;
			}
		}

		/// <summary>
		/// Attribute Access of broad
		/// </summary>
		[System.ComponentModel.NotifyParentProperty(true)]
		[System.ComponentModel.DefaultValue("")]
		public string Broad
		{
			set
			{
				// Broad is accepted only while Narrow holds a value; otherwise it is forced to an
				// empty string.
				this.broadValue = (this.narrowValue != null && this.narrowValue != "") ? value : "";
				NotifyChanged();
			}
			get
			{
				return this.broadValue;
			}
		}

		#endregion
		/// <summary>
		/// Type converter to use for ModuleSize type
		/// </summary>
		public class ModuleSizeConverter : TypeConverter
		{
			#region Convert

			/// <summary>
			/// Check whether conversion from designated type is possible.
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="sourceType">Check type</param>
			/// <returns>Convertibility</returns>
			public override bool CanConvertFrom(
				System.ComponentModel.ITypeDescriptorContext context, 
				System.Type sourceType)
			{
				if(sourceType == typeof(string))
				{
					return true;
				}
				else
				{
					return base.CanConvertFrom(context, sourceType);
				}
			}
	
			/// <summary>
			/// Check for convertibility to destination type.
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="destinationType"></param>
			/// <returns>Convertibility</returns>
			public override bool CanConvertTo(
				System.ComponentModel.ITypeDescriptorContext context, 
				System.Type destinationType)
			{
				if(destinationType == typeof(string))
				{
					return true;
				}
				else
				{
					return base.CanConvertTo(context, destinationType);
				}
			}
	
			/// <summary>
			/// Convert from string.
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="culture"></param>
			/// <param name="value">Value to convert</param>
			/// <returns>Converted object</returns>
			public override object ConvertFrom(
				System.ComponentModel.ITypeDescriptorContext context, 
				System.Globalization.CultureInfo culture, 
				object value)
			{
				// Splits on commas: one non-empty item sets Narrow only, two items set both. Any
				// other count, including three or more, returns an empty instance.
				if(value is string)
				{
					string source = value.ToString();
					char[] delimiter = {','};
					string[] items = source.Split(delimiter);

					// The leading spaces of the broad part are dropped, so "1, 2" stores "2" as
					// Broad.
					ModuleSize uv = new ModuleSize("", "");
					// EmptyValueText is treated as no value, so ToString output of an empty
					// instance parses back to an empty instance.
					if(items.Length == 1 && items[0] != "" && items[0] != ModuleSize.EmptyValueText)
					{
						uv.Narrow = items[0];
						uv.Broad = "";
					}
					else if(items.Length == 2)
					{
						uv.Narrow = items[0];
						uv.Broad = items[1].TrimStart(' ');
					}
					return uv;
				}
				else
				{
					return base.ConvertFrom(context, culture, value);
				}
			}
	
			/// <summary>
			/// Convert to designated type.
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="culture"></param>
			/// <param name="value">Value to convert</param>
			/// <param name="destinationType">Destination type</param>
			/// <returns>Converted object</returns>
			public override object ConvertTo(
				System.ComponentModel.ITypeDescriptorContext context, 
				System.Globalization.CultureInfo culture, 
				object value, System.Type destinationType)
			{
				if(destinationType == typeof(string))
				{
					// Throws when value is null; it depends on the ToString format that
					// ConvertFrom parses.
					return value.ToString();
				}
				else
				{
					return base.ConvertTo(context, culture, value, destinationType);
				}
			}

			#endregion


			#region ITypeDescriptorContext


			/// <summary>
			/// Whether CreateInstance is possible
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <returns>true</returns>
			public override bool GetCreateInstanceSupported(
				System.ComponentModel.ITypeDescriptorContext context)
			{
				return true;
			}

			/// <summary>
			/// Execute CreateInstance
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="propertyValues">Collecting of attribute value</param>
			/// <returns></returns>
			public override object CreateInstance(
				System.ComponentModel.ITypeDescriptorContext context, 
				System.Collections.IDictionary propertyValues)
			{
				// Narrow is passed first, so the constructor keeps Broad only when Narrow is set.
				return new ModuleSize(
					(string)propertyValues["Narrow"],
					(string)propertyValues["Broad"]);
			}


			/// <summary>
			/// Whether GetProperties is possible for Sub attribute.
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <returns>true</returns>
			public override bool GetPropertiesSupported(
				System.ComponentModel.ITypeDescriptorContext context)
			{
				return true;
			}

			/// <summary>
			/// Carry out GetProperties
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="value">Value acquired by GetPropertyValue</param>
			/// <param name="attributes">Assigned attribute</param>
			/// <returns>Order of Sub-attribute name</returns>
			public override System.ComponentModel.PropertyDescriptorCollection GetProperties(
				System.ComponentModel.ITypeDescriptorContext context, 
				object value, System.Attribute[] attributes)
			{
				System.ComponentModel.PropertyDescriptorCollection col =
					TypeDescriptor.GetProperties(value);

				//Sub-attribute display order
				string[] def = {
								"Narrow",
								"Broad"
							   };
				// Fixes the order of the sub-properties in the property grid, whatever order
				// reflection returns.
				return col.Sort(def);
			}


			#endregion
		}
	}
}
