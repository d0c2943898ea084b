using System;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Panels
{
	#region UiItemImageIndexTypeConverter

	/// <summary>
	/// Converts an image index to and from different data types.
	/// </summary>
	public class UiItemImageIndexTypeConverter : TypeConverter
	{
		#region TypeConverter

		/// <summary>
		/// Returns whether this converter can convert the object to the specified type, using the specified context.
		/// </summary>
		/// <param name="desc"></param>
		/// <param name="sourceType"></param>
		/// <returns></returns>
		public override bool CanConvertTo(ITypeDescriptorContext desc, Type sourceType)
		{
			// Only string is handled here, because the property grid shows the index as text; any
			// other target type is left to the base converter.
			if (sourceType == typeof(string)) return true;
			return base.CanConvertTo (desc,sourceType);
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
			if(destinationType==typeof(string))
			{
                // A null value is shown as "(none)", the same text that ConvertFrom maps back to
                // -1.
                if (value == null)
                {
                    return "(none)";
                }

				try
				{
                    // The value goes through ToString first, so a boxed int and a numeric string
                    // are parsed the same way. Text that is not a number raises FormatException,
                    // which is caught below.
                    int i = Convert.ToInt32(value.ToString());

                    // Any negative index, not just -1, is displayed as "(none)". For example, -5
                    // is shown as "(none)" and 3 is shown as "3".
                    if (i >= 0)
                    {
                        return i.ToString();
                    }
                }
				catch(FormatException)
				{
				}

				// This is reached for negative numbers and for text that is not a number.
				return "(none)";
			}
			return base.ConvertTo (context,culture, value, destinationType);
		}

		/// <summary>
		/// Returns whether this converter can convert an object of the given type to the type of this converter, using the specified context.
		/// </summary>
		/// <param name="desc"></param>
		/// <param name="sourceType"></param>
		/// <returns></returns>
		public override bool CanConvertFrom(ITypeDescriptorContext desc, Type sourceType)
		{
			if(sourceType==typeof(string)) return true;
			return base.CanConvertFrom(desc,sourceType);
		}

		/// <summary>
		/// Converts the given object to the type of this converter, using the specified context and culture information.
		/// </summary>
		/// <param name="context"></param>
		/// <param name="culture"></param>
		/// <param name="value"></param>
		/// <returns></returns>
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			if (value is string) 
			{
				// "(none)" must be checked before parsing, because Convert.ToInt32 would throw on
				// it. It must also match exactly the text written by ConvertTo and
				// GetStandardValues.
				if(value.Equals("(none)"))
				{
					return -1;
				}
				try
				{
					// Number text is returned as it stands, so a typed index larger than the image
					// count is accepted here.
					int val = Convert.ToInt32(value as string);
					return val;
				}
				catch(FormatException)
				{
				}

				// Text that does not parse falls back to -1, which means no image.
				return -1;
			}

			return base.ConvertFrom(context,culture, value);		
		}		

		/// <summary>
		/// Returns a collection of standard values for the data type this type converter is designed for when provided 
		/// with a format context.
		/// </summary>
		/// <param name="context"></param>
		/// <returns></returns>
		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			// When the owner or image list cannot be found, the list stays empty and the dropdown
			// shows no entries.
			ArrayList list =new ArrayList();
			if(context!=null && context.Instance!=null)
			{
                ImageList images = null;

                // Which image list applies depends on both the owner type and the name of the
                // property being edited. A property name not listed in a switch leaves images
                // null.
                if (context.Instance is UiItem)
                {
                    UiItem item = context.Instance as UiItem;
                    UiItemsView view = item.ItemsView;

                    if (view != null)
                    {
                        // Each of these property names must also appear in
                        // UiImageIndexTypeEditor.PaintValue, so that the preview draws from the
                        // same list that the dropdown offers.
                        switch (context.PropertyDescriptor.Name)
                        {
                            case "SmallImageIndex":
                            case "SelectedSmallImageIndex":
                            case "SelectedHoverSmallImageIndex":
                            case "HoverSmallImageIndex":
                                images = view.SmallImageList;
                                break;

                            case "LargeImageIndex":
                            case "SelectedLargeImageIndex":
                            case "SelectedHoverLargeImageIndex":
                            case "HoverLargeImageIndex":
                                images = view.LargeImageList;
                                break;
                        }
                    }
                }
                else if (context.Instance is UiListBarGroup)
                {
                    UiListBarGroup group = context.Instance as UiListBarGroup;
                    UiListBar listBar = group.ListBar;

                    if (listBar != null)
                    {
                        switch (context.PropertyDescriptor.Name)
                        {
                            case "SmallImageIndex":
                            case "SelectedSmallImageIndex":
                            case "HoverSmallImageIndex":
                                images = listBar.SmallImageList;
                                break;

                            case "LargeImageIndex":
                            case "SelectedLargeImageIndex":
                            case "HoverLargeImageIndex":
                                images = listBar.LargeImageList;
                                break;
                        }
                    }
                }
                else if (context.Instance is UiTabPage)
                {
                    UiTabPage page = context.Instance as UiTabPage;
                    UiTabView tabView = page.TabView;

                    if (tabView != null)
                    {
                        switch (context.PropertyDescriptor.Name)
                        {
                            case "SmallDisableImageIndex":
                            case "SmallHoverImageIndex":
                            case "SmallImageIndex":
                                images = tabView.SmallImageList;
                                break;

                            case "LargeHoverImageIndex":
                            case "LargeDisableImageIndex":
                            case "LargeImageIndex":
                                images = tabView.LargeImageList;
                                break;
                        }
                    }
                }
                else if (context.Instance is UiTaskBarGroup)
                {
                    UiTaskBarGroup taskBarGroup = context.Instance as UiTaskBarGroup;
                    UiTaskBar taskBar = taskBarGroup.TaskBar;

                    if (taskBar != null)
                    {
                        // A task bar group has one image list, so the property name is not checked
                        // here.
                        images = taskBar.ImageList;
                    }
                }

				if (images != null)
				{
                    // "(none)" comes first, followed by one entry per image. For example, 3 images
                    // give "(none)", "0", "1", "2".
                    list.Add("(none)");

                    int count = images.Images.Count;

                    for (int i = 0; i < count; i++)
                    {
                        list.Add(i.ToString());
                    }
				}
			}
			return new StandardValuesCollection(list);
		}

		/// <summary>
		/// Returns whether this object supports a standard set of values that can be picked from a list, using the 
		/// specified context.
		/// </summary>
		/// <param name="context"></param>
		/// <returns></returns>
		public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		/// <summary>
		/// Returns whether the collection of standard values returned from GetStandardValues is an exclusive list of 
		/// possible values, using the specified context.
		/// </summary>
		/// <param name="context"></param>
		/// <returns></returns>
		public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
		{
			// The list is exclusive, so the grid only accepts "(none)" or an index that exists in
			// the current image list.
			return true;
		}

		#endregion
	}

	#endregion
}
