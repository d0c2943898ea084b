using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The property-grid editor of the image properties: it opens the image editor on a copy of
	/// the image and returns the edited image on OK.
	/// </summary>
	internal class ImageCapturer : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			using (ImageEditForm editor = new ImageEditForm())
			{
				editor.Image = value as Bitmap;
				if (editor.ShowDialog() == DialogResult.OK)
				{
					return new Bitmap(editor.Image);
				}
			}
			return value;
		}
	}
}
