/*
 * Converts a UiDateStyleCollection to and from its XML text, which comes from IXMLable's ToXml and
 * FromXml. For byte arrays, that XML is encoded as UTF-16 little-endian through UnicodeEncoding.
 * ConvertFrom accepts either a string or a byte array, while ConvertTo produces bytes.
 */
using System;
using System.Drawing.Design;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input.Design
{
	public sealed class UiDateStylesTypeConverter : ExpandableObjectConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			if	(sourceType == typeof(string)) return true;
			if	(sourceType == typeof(byte[])) return true;
			return base.CanConvertFrom(context, sourceType);
		}

		
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			// String is declined as a target, and ConvertTo's string branch yields null, so byte[]
			// is the only form this converter produces.
			if	(destinationType == typeof(string)) return false;
			if	(destinationType == typeof(byte[])) return true;
			return base.CanConvertTo(context, destinationType);
		}
		
		
		/// <summary>
		/// Base ConvertTo is only reached when destinationType is null. Any other target or value
		/// type returns null.
		/// </summary>
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, 
			object value, Type destinationType)
		{
			object retVal = null;
			if(destinationType!=null)
			{
				if	(destinationType == typeof(string) && value is UiDateStyleCollection)
				{
					IXMLable styles	= value as UiDateStyleCollection;
					retVal			= styles.ToXml();
					retVal			= null;
				}
				else if	(destinationType == typeof(byte[]) && value is UiDateStyleCollection)
				{
					UiDateStyleCollection styles	= value as UiDateStyleCollection;
					string				  text		= styles.ToXml();
					char[]				  charData	= text.ToCharArray();
					// count is the array length; for example, the 4-character text "<a/>" gives
					// count 4 and, at two bytes per char, an 8-byte array.
					int					  count		= charData.GetUpperBound(0) + 1;

					UnicodeEncoding u     = new UnicodeEncoding();
					Encoder         enc   = u.GetEncoder();

					// The exact byte count is computed first so the array is allocated once. The
					// encoder writes no byte-order mark.
					int size = enc.GetByteCount(charData, 0, count, false);
					byte[] byteData = new byte[size];
					enc.GetBytes(charData, 0, count, byteData, 0, true);

					retVal			= byteData;
				}
			}
			else
			{
				retVal = base.ConvertTo(context, culture, value, destinationType);
			}

			return retVal;
		}

		/// <summary>
		/// A null value or any type other than string or byte[] yields null. String input is parsed
		/// as XML directly.
		/// </summary>
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			object retVal = null;
			if(value!=null)
			{
				if (value.GetType() == typeof(string))
				{
					IXMLable styles	= new UiDateStyleCollection();
					if(styles != null)
					{
						styles.FromXml(value as string);
						retVal= styles;
					}
				}
				else if (value.GetType() == typeof(byte[]))
				{
					byte[] data = value as byte[];
					if	(data != null)
					{
						UnicodeEncoding u     = new UnicodeEncoding();
						Decoder         dec   = u.GetDecoder();

						// The bytes are decoded with the same UTF-16 encoding ConvertTo used, so
						// the two methods round-trip; 8 bytes give back 4 chars.
						int count = data.GetUpperBound(0) + 1;
						int size  = dec.GetCharCount(data, 0, count);
						char[] charData = new char[size];
					
						dec.GetChars(data, 0, count, charData, 0);

						UiDateStyleCollection styles  = new UiDateStyleCollection();
						styles.FromXml(new String(charData));
						retVal = styles;
					}
				}

			}

			return retVal;
		}
	}
}
