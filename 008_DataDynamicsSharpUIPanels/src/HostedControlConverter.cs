using System;
using System.ComponentModel;
using System.Collections;
using System.Globalization;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Converts Control objects from one data type to another.
	/// </summary>
	[Description("Converts Control objects from one data type to another.")]
	public class HostedControlConverter : TypeConverter
	{
		/// <summary>
		/// Returns a collection of standard values for Control objects.
		/// </summary>
		[Description("Returns a collection of standard values for Control objects.")]
		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			ArrayList values = new ArrayList();
			// With no UiGroup instance or no grandparent the list stays empty, not even "(none)",
			// so the editor shows nothing to pick.
			if (context != null && context.Instance != null && context.Instance is UiGroup)
			{
				UiGroup group = context.Instance as UiGroup;
				if (group.Parent != null && group.Parent.Parent != null)
				{
					values.Add("(none)");
					// Candidates come from the grandparent: the controls that sit beside the
					// group's own container.
					Control parent = group.Parent.Parent;
					foreach (Control c in parent.Controls)
						if (c.Site != null && c != group.Parent && c.GetType().IsPublic == true &&
							c.Name != null && c.Name.Length > 0)
							values.Add(c);
				}
			}

			return new StandardValuesCollection(values);
		}

		/// <summary>
		/// Returns whether this object supports a standard set of values that can be picked from a list, using the specified context.
		/// </summary>
		[Description("Returns whether this object supports a standard set of values that can be picked from a list, using the specified context.")]
		public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		/// <summary>
		/// Returns whether the collection of standard values returned from GetStandardValues is an exclusive list of possible values, using the specified context.
		/// </summary>
		[Description("Returns whether the collection of standard values returned from GetStandardValues is an exclusive list of possible values, using the specified context.")]
		public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
		{
			// Exclusive, so the designer shows a drop-down and typed names must match an entry.
			return true;
		}

		/// <summary>
		/// Returns whether this converter can convert an object of the given type to the type of this converter, using the specified context.
		/// </summary>
		[Description("Returns whether this converter can convert an object of the given type to the type of this converter, using the specified context.")]
		public override bool CanConvertFrom(ITypeDescriptorContext desc, Type sourceType)
		{
			if (sourceType == typeof(string))
				return true;
			return base.CanConvertFrom(desc, sourceType);
		}

		/// <summary>
		/// Converts the given Control object to the type of this converter, using the specified context and culture information.
		/// </summary>
		[Description("Converts the given Control object to the type of this converter, using the specified context and culture information.")]
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			if (value is string)
				if ((value as string).Equals("(none)"))
					return null;
				else if (context != null && context.Instance != null && context.Instance is UiGroup)
				{
					UiGroup group = context.Instance as UiGroup;
					if (group.Parent != null && group.Parent.Parent != null)
					{
						Control parent = group.Parent.Parent;
						foreach (Control c in parent.Controls)
							if (c != group.Parent && c.Name != null && c.Name.Length > 0 && c.Name.Equals(value))
								return c;
					}
				}
			// An unmatched name falls through to the base converter, which throws for strings it
			// cannot convert.
			return base.ConvertFrom(context, culture, value);
		}


		/// <summary>
		/// Returns whether this converter can convert the Control object to the specified type, using the specified context.
		/// </summary>
		[Description("Returns whether this converter can convert the Control object to the specified type, using the specified context.")]
		public override bool CanConvertTo(ITypeDescriptorContext desc, Type sourceType)
		{
			if (sourceType == typeof(string))
				return true;
			return base.CanConvertTo(desc, sourceType);
		}

		/// <summary>
		/// Converts the given value object to the specified type, using the specified context and culture information.
		/// </summary>
		[Description("Converts the given value object to the specified type, using the specified context and culture information.")]
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			// Any value that is not a Control, null included, becomes "(none)" so the round trip
			// through ConvertFrom gives null.
			if (destinationType == typeof(string))
				if (value is Control)
					return (value as Control).Name;
				else
					return "(none)";
			return base.ConvertTo(context, culture, value, destinationType);
		}
	}
}
