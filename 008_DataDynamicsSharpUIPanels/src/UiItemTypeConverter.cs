using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Globalization;

namespace DataDynamics.SharpUI.Panels
{
    #region UiItemTypeConverter

    /// <summary>
    /// Converts a <see cref="UiItem"/> to and from different data types.
    /// </summary>
	public class UiItemTypeConverter : TypeConverter
	{
        #region TypeConverter

        /// <summary>
        /// Returns whether this converter can convert the object to the specified type, using the specified context.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="destinationType"></param>
        /// <returns></returns>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
            if (destinationType == typeof(InstanceDescriptor))
            {
				return true;
            }

			return base.CanConvertTo (context,destinationType);
		}

        /// <summary>
        /// Converts the given value object to the specified type, using the specified context and culture information.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="culture"></param>
        /// <param name="value"></param>
        /// <param name="destinationType"></param>
        /// <returns></returns>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
            // Only UiItem values get a descriptor; anything else falls through to the base
            // converter.
            if (destinationType == typeof(InstanceDescriptor) && value is UiItem)
			{
				UiItem item = (UiItem)value;
                
				Type t = typeof(UiItem);
            
				System.Reflection.ConstructorInfo ctor;
				
				// The descriptor names the parameterless constructor with no arguments, so
				// generated code creates the item with that constructor alone. Passing false marks
				// the descriptor as incomplete, so the designer still writes the item's properties
				// as separate assignments.
				Type[] args = new Type[] {};
				ctor = t.GetConstructor(args);
				if (ctor!=null)
				{
					return new InstanceDescriptor(ctor, new object[]{}, false);
				}
			}

			// This is also reached when UiItem has no public parameterless constructor.
			return base.ConvertTo (context, culture, value, destinationType);
		}

		#endregion
	}


	#endregion
}
