using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;
namespace Base
{
	/// <summary>
	/// Class which shows horizontal and vertical printing densities.
	/// </summary>
	[Serializable()]
	[System.ComponentModel.TypeConverter(typeof(Dpi.DpiConverter))]
	internal class Dpi : ChangeNotifierBase , ISerializable
	{
		/// <summary>
		/// Constant meaning no setting of Dpi.
		/// </summary>
		public const string EmptyValueText = "(Ћw’и‚И‚µ)";

		/// <summary>
		/// Invariant kept by the setters: each non-empty value is a culture-formatted integer of at
		/// least 1, and dpiYValue is empty while dpiXValue is empty.
		/// </summary>
		private string dpiXValue;
		private string dpiYValue;

		#region Constructor

		/// <summary>
		/// Constructor for Serialization
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected Dpi( SerializationInfo info, StreamingContext context) 
		{
			// DpiX goes first because an empty DpiX clears DpiY. Either setter can throw on stored
			// text that does not parse.
			this.DpiX		= (string)info.GetValue("DpiX",	typeof(string));
			this.DpiY		= (string)info.GetValue("DpiY",	typeof(string));
		}

		/// <summary>
		/// Function for Serialization
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The normalized fields are stored, so the values are parsed again on load.
			info.AddValue("DpiX", this.dpiXValue);
			info.AddValue("DpiY", this.dpiYValue);
		}


		/// <summary>
		/// General constructor
		/// </summary>
		public Dpi()
		{
		}

		/// <summary>
		/// Constructor of conversion from string 
		/// </summary>
		/// <param name="dpiX">string which shows horizontal direction of printing density</param>
		/// <param name="dpiY">string which shows vertical direction of printing density</param>
		public Dpi(string dpiX, string dpiY)
		{
			// Both setters parse and validate the values, so this constructor can throw
			// FormatException or BarcodeException.
			this.DpiX		= dpiX;
			this.DpiY		= dpiY;
		}

		/// <summary>
		/// Constructor of conversion from int
		/// </summary>
		/// <param name="dpiX">int which shows horizontal direction of printing density</param>
		/// <param name="dpiY">int which shows vertical direction of printing density</param>
		public Dpi(int dpiX, int dpiY)
		{
			// Values below 1 throw in the setters instead of being stored.
			this.DpiX		= dpiX.ToString(System.Globalization.CultureInfo.CurrentCulture);
			this.DpiY		= dpiY.ToString(System.Globalization.CultureInfo.CurrentCulture);
		}

		#endregion


		#region Type conversion to Point

		/// <summary>
		/// Dpi type to the System.Drawing.Point type conversion
		/// </summary>
		/// <param name="obj">Dpi object</param>
		/// <returns>Structure object of Point</returns>
		public static Point ToPoint(Dpi obj)
		{
			// (-1, -1) means no density is set; callers use -1 as the unset marker.
			Point p = new Point(-1, -1);
			if(obj.DpiX != null && obj.DpiX != "")
			{
				// When DpiY is empty, Y falls back to X, so "300" gives (300, 300).
				p.X = p.Y = int.Parse(obj.DpiX, System.Globalization.CultureInfo.CurrentCulture);
				if(obj.DpiY != null && obj.DpiY != "")
				{
					p.Y = int.Parse(obj.DpiY, System.Globalization.CultureInfo.CurrentCulture);
				}
			}
			return p;
		}

		#endregion


		#region Comparison

		/// <summary>
		/// Compares for the same.
		/// </summary>
		/// <param name="obj">Object</param>
		/// <returns>Check result</returns>
		public override bool Equals(object obj)
		{
			// Equality compares the ToString forms, so "300" and "300, 300" count as different
			// values.
			return obj != null && obj.ToString() == this.ToString();
		}

		/// <summary>
		/// When executing the comparison, in order to avoid the warning of the compiler
		/// </summary>
		/// <returns>HashKey table calculated from BaseClass</returns>
		public override int GetHashCode()
		{
			return base.GetHashCode();
		}


		#endregion


		#region Type conversion to string

		/// <summary>
		/// Convert into string type
		/// </summary>
		/// <returns>string representation of Dpi information</returns>
		public override string ToString()
		{	
			// Output forms: "x, y", "x" when DpiY is empty, EmptyValueText when DpiX is empty.
			if(this.dpiXValue != null && this.dpiXValue != "")
			{
				if(this.dpiYValue != null && this.dpiYValue != "")
				{
					return this.dpiXValue + ", " + this.dpiYValue;
				}
				else
				{
					return this.dpiXValue;
				}
			}
			else
			{
				return Dpi.EmptyValueText;
			}
		}


		#endregion


		#region Attribute Access

		/// <summary>
		/// Attribute Access of horizontal direction
		/// </summary>
		[System.ComponentModel.NotifyParentProperty(true)]
		[System.ComponentModel.DefaultValue("")]
		public string DpiX
		{
			set
			{
				this.dpiXValue = value;
				// Clearing DpiX also clears DpiY, so a vertical density never stands alone.
				if (this.dpiXValue == null || this.dpiXValue == "")
				{
					this.dpiYValue = "";
				}
				else
				{
					// Text that is not an integer throws FormatException here. In that case the
					// unparsed text has already been stored.
					int ival = int.Parse(this.dpiXValue, System.Globalization.CultureInfo.CurrentCulture);
					if (ival < 1)
					{
						throw new Barcode.BarcodeException(
							Barcode.BarcodeException.BarcodeErrorCode.InvalidDpi);
					}
					// Normalizes the text, for example "0300" is stored as "300".
					this.dpiXValue = ival.ToString(System.Globalization.CultureInfo.CurrentCulture);
				}
				NotifyChanged();
			}
			get
			{
				return this.dpiXValue;
			}
		}

		/// <summary>
		/// Attribute Access of vertical direction
		/// </summary>
		[System.ComponentModel.DefaultValue("")]
		[System.ComponentModel.NotifyParentProperty(true)]
		public string DpiY
		{
			set
			{
				this.dpiYValue = value;
				// DpiY may be set while DpiX is empty; only the DpiX setter clears DpiY.
				if (this.dpiYValue != null && this.dpiYValue != "")
				{
					// Zero or negative values throw after the raw text has already been assigned
					// to the field.
					int ival = int.Parse(this.dpiYValue, System.Globalization.CultureInfo.CurrentCulture);
					if (ival < 1)
					{
						throw new Barcode.BarcodeException(
							Barcode.BarcodeException.BarcodeErrorCode.InvalidDpi);
					}
					this.dpiYValue = ival.ToString(System.Globalization.CultureInfo.CurrentCulture);
				}
				NotifyChanged();
			}
			get
			{
				return this.dpiYValue;
			}
		}
		#endregion


		/// <summary>
		/// Type converter to use for Dpi type 
		/// </summary>
		internal class DpiConverter : TypeConverter
		{
			#region Type Conversion

			/// <summary>
			/// Check convertibility from the specified type
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="sourceType">Type</param>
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
			/// Check for convertibility to the specified type
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="destinationType">Type</param>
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
			/// conversion from string
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="culture"></param>
			/// <param name="value">Value to convert</param>
			/// <returns>Converted value</returns>
			public override object ConvertFrom(
				System.ComponentModel.ITypeDescriptorContext context, 
				System.Globalization.CultureInfo culture, 
				object value)
			{
				if(value is string)
				{
					string source = value.ToString();
					char[] delimiter = {','};
					string[] items = source.Split(delimiter);
					
					Dpi uv = new Dpi("", "");
					// Anything other than one or two comma-separated items yields an empty Dpi.
					// Parse errors in the items go to the caller.
					if(items.Length == 1 && items[0] != "" && items[0] != Dpi.EmptyValueText)
					{
						uv.DpiX = items[0];
						uv.DpiY = "";
					}
					else if(items.Length == 2)
					{
						uv.DpiX = items[0];
						uv.DpiY = items[1];
					}
					return uv;
				}
				else
				{
					return base.ConvertFrom(context, culture, value);
				}
			}

			/// <summary>
			/// Convert to specified type.
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="culture"></param>
			/// <param name="value">Value to convert</param>
			/// <param name="destinationType">Destination type</param>
			/// <returns>Converted value</returns>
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
				// DpiX is passed first, so that clearing it also clears DpiY.
				return new Dpi(
					(string)propertyValues["DpiX"],
					(string)propertyValues["DpiY"]);
			}

			/// <summary>
			/// Whether GetProperties is possible for Sub attribute
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <returns>true</returns>
			public override bool GetPropertiesSupported(
				System.ComponentModel.ITypeDescriptorContext context)
			{
				return true;
			}

			/// <summary>
			/// Execute GetProperties
			/// </summary>
			/// <param name="context">ITypeDescriptorContext</param>
			/// <param name="value">Value acquired by GetPropertyValue</param>
			/// <param name="attributes">Designated attribute</param>
			/// <returns>Display order of Sub attribute name</returns>
			public override System.ComponentModel.PropertyDescriptorCollection GetProperties(
				System.ComponentModel.ITypeDescriptorContext context, 
				object value, System.Attribute[] attributes)
			{
				System.ComponentModel.PropertyDescriptorCollection col =
					TypeDescriptor.GetProperties(value);

				//Display ordering of Sub attribute
				string[] def = {
								"DpiX",
								"DpiY"
							   };
				// Fixes the order of the sub-properties in the property grid.
				return col.Sort(def);
			}
			#endregion

		}
	}
}
