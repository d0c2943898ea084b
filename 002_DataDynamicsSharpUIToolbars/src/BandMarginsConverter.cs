/*
 * Lets the property grid and designer serialization work with BandMargins. Text made of four
 * comma-separated digit runs is parsed into a value. A value is written back as text, or as a call
 * to the four-int constructor. The four properties appear as expandable children, which
 * CreateInstance rebuilds into a new value. Spaces are stripped before parsing, so "1, 2, 3, 4"
 * and "1,2,3,4" give equal results.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Collections;
using System.Globalization;
using System.Reflection;
using System.Text.RegularExpressions;

namespace DataDynamics.SharpUI.Toolbars
{
	public class BandMarginsConverter : ExpandableObjectConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			if ( sourceType == typeof(string) )
				return true;
			return base.CanConvertFrom (context, sourceType);
		}
		
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			// The pattern is anchored only at the start, so text after the fourth number is
			// ignored: "1,2,3,4,9" parses as 1,2,3,4. A minus sign fails the match, and the value
			// then goes to the base converter.
			Regex regex = new Regex(@"^(?<top>\d+),(?<bottom>\d+),(?<left>\d+),(?<right>\d+)",RegexOptions.Compiled);
			if (value is string)
			{
				string str = ((string) value).Replace(" ","");
				Match match = regex.Match(str);
				if (match.Success)
				{
					// Each group holds only digits, but a run too long for an int makes
					// Convert.ToInt32 throw OverflowException.
					int top = Convert.ToInt32(match.Result("${top}"));
					int bottom = Convert.ToInt32(match.Result("${bottom}"));
					int left = Convert.ToInt32(match.Result("${left}"));
					int right = Convert.ToInt32(match.Result("${right}"));
					return new BandMargins(top,bottom,left,right);
				}
			}
			return base.ConvertFrom (context, culture, value);
		}

		public override bool CanConvertTo(ITypeDescriptorContext context, Type sourceType)
		{
			if (sourceType == typeof(string))
				return true;

			if (sourceType == typeof(InstanceDescriptor))
				return true;

			return base.CanConvertTo (context, sourceType);
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(InstanceDescriptor) && value is BandMargins)
			{
				BandMargins margins = (BandMargins) value;
				// Nonzero margins are written as a four-int constructor call; all-zero margins
				// take the branch below.
				if (margins.Top != 0 || margins.Bottom != 0 || margins.Left != 0 || margins.Right != 0)
				{
					// Finds the constructor by its four int parameters; the descriptor's arguments
					// must follow its top, bottom, left, right order.
					ConstructorInfo info = typeof(BandMargins).GetConstructor(new Type[]{typeof(int),typeof(int),typeof(int),typeof(int)});
					if ( info != null )
						return new InstanceDescriptor(info,new object[]{margins.Top,margins.Bottom,margins.Left,margins.Right});
				}
				else
				{
					// Structs declare no parameterless constructor, so all-zero margins are
					// written with the four-int constructor as well.
					ConstructorInfo info = typeof(BandMargins).GetConstructor(new Type[]{typeof(int),typeof(int),typeof(int),typeof(int)});
					if ( info != null )
						return new InstanceDescriptor(info,new object[]{0,0,0,0});
				}
			}

			// Matches BandMargins.ToString, and ConvertFrom accepts the result once spaces are
			// removed.
			if (destinationType == typeof(string) && value is BandMargins)
			{
				return ((BandMargins) value).Top + ", " + ((BandMargins) value).Bottom + ", " + ((BandMargins) value).Left + ", " + ((BandMargins) value).Right;
			}
			
			return base.ConvertTo (context, culture, value, destinationType);
		}

		/// <summary>
		/// Uses the same pattern as ConvertFrom after removing spaces, so a string is valid when it
		/// starts with four comma-separated digit runs.
		/// </summary>
		public override bool IsValid(ITypeDescriptorContext context, object value)
		{
			if ( value is string )
			{
				string str = ((string) value).Replace(" ","");
				Regex regex = new Regex(@"^(?<top>\d+),(?<bottom>\d+),(?<left>\d+),(?<right>\d+)",RegexOptions.Compiled);
				Match match = regex.Match(str);
				return match.Success;
			}				
			return base.IsValid (context, value);
		}

		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
		{
			if (value is BandMargins)
			{
				// Picks the four properties by name and sorts them in a fixed order, so the grid
				// lists Top, Bottom, Left, Right rather than alphabetically.
				PropertyDescriptor[] pds = {TypeDescriptor.GetProperties(value)["Top"],
											TypeDescriptor.GetProperties(value)["Bottom"],
											TypeDescriptor.GetProperties(value)["Left"],
											TypeDescriptor.GetProperties(value)["Right"]};
				return new PropertyDescriptorCollection(pds).Sort(new string[]{"Top","Bottom","Left","Right"});
			}
			return base.GetProperties (context, value, attributes);
		}

		public override bool GetPropertiesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		/// <summary>
		/// The dictionary is keyed by property name, and each entry is unboxed to int. The values
		/// go through the constructor, so negatives become zero.
		/// </summary>
		public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues)
		{
			return new BandMargins((int) propertyValues["Top"],(int) propertyValues["Bottom"],(int) propertyValues["Left"],(int) propertyValues["Right"]);
		}
	}
}
