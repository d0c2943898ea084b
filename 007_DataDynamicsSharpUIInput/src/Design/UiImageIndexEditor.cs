using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Globalization;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace DataDynamics.SharpUI.Input.Design
{
	public class UiImageIndexEditor: UITypeEditor
	{
		public UiImageIndexEditor()
		{
		}

		public override bool GetPaintValueSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		public override void PaintValue(PaintValueEventArgs e)
		{
			ImageList list = null;
			int index =-1;

			// Only list items and control buttons have an image list. Any other instance paints
			// nothing.
			if (e.Context.Instance is UiListItem)
			{
				UiListItem item=e.Context.Instance as UiListItem;
				try
				{
					// A non-int boxed value throws InvalidCastException, which this
					// FormatException handler does not catch.
					index=(int)e.Value;
				}
				catch(System.FormatException)
				{
					index=-1;
				}
				list=	item.ImageList;
			}
			else if (e.Context.Instance is UiControlButton)
			{
				UiControlButton item=e.Context.Instance as UiControlButton;
				try
				{
					index=(int)e.Value;
				}
				catch(System.FormatException)
				{
					index=-1;
				}
				list=	item.ImageList;
			}

			// An index of -1 or one beyond the list count draws nothing instead of throwing.
			if (list != null && index >= 0 && index < list.Images.Count)
			{
				Image image=list.Images[index];
				e.Graphics.DrawImage(image,                       // Image object to draw.
					e.Bounds,              // Bounding rectangle
					0, 0,                 // Upper-left corner of the rectangle.
					image.Width,              // Width of the image in pixels.
					image.Height,             // Height of the image in pixels.
					GraphicsUnit.Pixel);  // Unit of measurement for the rectangle; in this case, 1 pixel.
			}		
		}
	}

	public class UiImageIndexTypeConverter : TypeConverter
	{
		public override bool CanConvertTo(ITypeDescriptorContext desc, Type sourceType)
		{
			if (sourceType == typeof(string)) 
			{
				return true;
			}
			return base.CanConvertTo (desc, sourceType);
		}
		
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(string)) 
			{
				if	(value == null)
				{
					// "(none)" is also the text ConvertFrom maps back to -1, so the two must stay
					// identical.
					return "(none)";
				}
				else
				{
					try
					{
						int index = System.Convert.ToInt32(value.ToString());
						// Negative indexes, -1 in particular, display as "(none)".
						if(index >= 0)
						{
							return index.ToString(CultureInfo.CurrentCulture);
						}
					}
					catch(System.FormatException)
					{
					}
				}
				return "(none)";
			}
			return base.ConvertTo (context, culture, value, destinationType);
		}

		public override bool CanConvertFrom(ITypeDescriptorContext desc, Type sourceType)
		{
			if (sourceType == typeof(string)) 
			{
				return true;
			}
			return base.CanConvertFrom (desc, sourceType);
		}

		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			if	(! (value is string ) )
			{
				return base.ConvertFrom (context, culture, value);
			}

			if	(value.Equals("(none)"))
			{
				return -1;
			}
			else
			{
				try
				{
					return System.Convert.ToInt32(value as string, CultureInfo.CurrentCulture);
				}
				catch(System.FormatException)
				{
					return -1;
				}
			}
		}

		/// <summary>
		/// Retrieves the set of standard values for the image index:
		/// "(none)" followed by every index of the image list
		/// of the item being edited.
		/// </summary>
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			// With no image list the collection is empty, so even "(none)" is not offered.
			ArrayList list = new ArrayList();
			if(context!=null && context.Instance!=null)
			{
				ImageList imageList=null;
				if (context.Instance is UiListItem)
				{
					UiListItem item=context.Instance as UiListItem;
					imageList=item.ImageList;
				}
				else if (context.Instance is UiControlButton)
				{
					UiControlButton item=context.Instance as UiControlButton;
					imageList=item.ImageList;
				}
				if (imageList!=null)
				{
					list.Add("(none)");
					int count=imageList.Images.Count;
					for (int i = 0; i < count; i++)
					{
						list.Add(i.ToString(CultureInfo.CurrentCulture));
					}
				}
			}
			
			return new TypeConverter.StandardValuesCollection(list);

		}

		/// <summary>
		/// Determines if this object supports a standard set of values 
		/// That can be picked from a list, using the specified context
		/// </summary>
		public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		/// <summary>
		/// Determines if the list of standard values
		/// Returned from GetStandardValues is an exclusive list.
		/// If the list is exclusive, no other values are valid, such as might
		/// Be entered in a combobox where the user can type whatever they want
		/// </summary>
		public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
		{
			// Exclusive: only "(none)" and existing indexes can be picked, so free text cannot be
			// entered.
			return true;
		}
	}
}
