/*
 * Draws a thumbnail in the property grid for image-index properties. PaintValue checks which kind
 * of object owns the property (UiItem, UiListBarGroup, UiTabPage or UiTaskBarGroup) and reaches
 * its parent control through that object. It then parses the value as an integer and uses the
 * property name to choose the parent's small or large image list. The image at that index is drawn
 * scaled into the swatch. A missing parent, a missing list, an unknown property name or an index
 * out of range draws nothing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;

namespace DataDynamics.SharpUI.Panels
{
	#region UiImageIndexTypeEditor

	/// <summary>
	/// Provides an interface to select an image index.
	/// </summary>
	public class UiImageIndexTypeEditor : UITypeEditor
	{
		#region UITypeEditor

		/// <summary>
		/// Indicates whether the specified context supports painting a representation of an object's value within the 
		/// specified context.
		/// </summary>
		/// <param name="context"></param>
		/// <returns></returns>
		public override bool GetPaintValueSupported(ITypeDescriptorContext context)
		{
			// Returns true for every context, so the grid reserves a swatch for each property
			// using this editor even when PaintValue later draws nothing.
			return true;
		}

		/// <summary>
		/// Paints a representation of the value of an object using the specified PaintValueEventArgs.
		/// </summary>
		/// <param name="e"></param>
		public override void PaintValue(PaintValueEventArgs e)
		{
			if (e.Context.Instance is UiItem)
			{
				UiItem item = e.Context.Instance as UiItem;
				UiItemsView view = item.ItemsView;

                int index = -1;

                try
                {
                    // The value is parsed through its string form, so an int 3 and the string "3"
                    // both give 3, while text such as "(none)" raises FormatException and leaves
                    // -1, which fails every bounds check below.
                    index = Convert.ToInt32(e.Value.ToString());
                }
                catch (FormatException)
                {
                    index = -1;
                }

				if (view != null)
				{
					// Only the property name tells small-list properties from large-list ones; a
					// name matching no case leaves the switch and nothing is painted.
					switch(e.Context.PropertyDescriptor.Name)
					{
						case "SmallImageIndex":
						case "SelectedSmallImageIndex":
						case "SelectedHoverSmallImageIndex":
						case "HoverSmallImageIndex":
							// Bounds check before indexing: with a list of 4 images, index 4 fails
							// 4 < 4 and -1 fails the lower bound, so neither paints.
							if (view.SmallImageList!=null && index >=0 && index < view.SmallImageList.Images.Count)
							{
									Image image = view.SmallImageList.Images[index];
									// The whole source image is scaled into e.Bounds, so a larger
									// image is shrunk to fit the grid's swatch.
									e.Graphics.DrawImage(image, e.Bounds, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
							}
							return;

						case "LargeImageIndex":
						case "SelectedLargeImageIndex":
						case "SelectedHoverLargeImageIndex":
						case "HoverLargeImageIndex":
							if (view.LargeImageList!=null && index > -1 && index < view.LargeImageList.Images.Count)
							{
									Image image = view.LargeImageList.Images[index];
									e.Graphics.DrawImage(image, e.Bounds, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
							}
							return;
					}
				}
			}
			else if(e.Context.Instance is UiListBarGroup)
			{
				UiListBarGroup group = e.Context.Instance as UiListBarGroup;
				// A group not yet attached to a list bar has no ListBar, and the null check below
				// then skips painting.
				UiListBar bar = group.ListBar;
                
                int index = -1;

                try
                {
                    index = Convert.ToInt32(e.Value.ToString());
                }
                catch (FormatException)
                {
                    index = -1;
                }

				if (bar != null)
				{
					switch(e.Context.PropertyDescriptor.Name)
					{
						// List bar groups have no SelectedHover variants, unlike UiItem, so only
						// three names map to each list.
						case "SmallImageIndex":
						case "SelectedSmallImageIndex":
						case "HoverSmallImageIndex":
							if (bar.SmallImageList!=null && index > -1 && index < bar.SmallImageList.Images.Count)
							{
									Image image = bar.SmallImageList.Images[index];
									e.Graphics.DrawImage(image, e.Bounds, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
							}
							return;

						case "LargeImageIndex":
						case "SelectedLargeImageIndex":
						case "HoverLargeImageIndex":
							if (bar.LargeImageList!=null && index > -1 && index < bar.LargeImageList.Images.Count)
							{
									Image image = bar.LargeImageList.Images[index];
									e.Graphics.DrawImage(image, e.Bounds, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
							}
							return;
					}
				}
			}
			else if (e.Context.Instance is UiTabPage)
			{
				UiTabPage page = e.Context.Instance as UiTabPage;
				UiTabView view = page.TabView;
                
                int index = -1;

                try
                {
                    index = Convert.ToInt32(e.Value.ToString());
                }
                catch (FormatException)
                {
                    index = -1;
                }

				if (view != null)
				{
					switch(e.Context.PropertyDescriptor.Name)
					{
						// Tab pages use different names (Disable and Hover forms), so these cases
						// do not match UiItem's property names.
						case "SmallDisableImageIndex":
						case "SmallHoverImageIndex":
						case "SmallImageIndex":
							if (view.SmallImageList!=null && index > -1 && index < view.SmallImageList.Images.Count)
							{
									Image image = view.SmallImageList.Images[index];
									e.Graphics.DrawImage(image, e.Bounds, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
							}
							return;

						case "LargeHoverImageIndex":
						case "LargeDisableImageIndex":
						case "LargeImageIndex":
							if (view.LargeImageList!=null && index > -1 && index < view.LargeImageList.Images.Count)
							{
									Image image = view.LargeImageList.Images[index];
									e.Graphics.DrawImage(image, e.Bounds, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
							}
							return;
					}
				}
			}
            else if (e.Context.Instance is UiTaskBarGroup)
            {
                UiTaskBarGroup group = e.Context.Instance as UiTaskBarGroup;
                UiTaskBar bar = group.TaskBar;
                int index = -1;

                try
                {
                    index = Convert.ToInt32(e.Value.ToString());
                }
                catch (FormatException)
                {
                    index = -1;
                }

                // A task bar holds a single ImageList, so the property name is not checked and
                // every index property on a group draws from the same list.
                if (bar != null && bar.ImageList != null && index > -1 && index < bar.ImageList.Images.Count)
                {
                    Image image = bar.ImageList.Images[index];
                    e.Graphics.DrawImage(image, e.Bounds, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
                }
            }
		}

		#endregion
	}

	#endregion
}
