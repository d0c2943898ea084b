/*
 * A style-editor button that shows a chosen image and opens a UiPicturePicker as its drop-down.
 * The picker starts with the edited style's background image. When it reports a change, the button
 * copies the picker's image, passes the notification on and repaints.
 */
namespace DataDynamics.Shared.Design
{
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Summary description for UiImageButtonCtrl.
	/// </summary>
	[System.ComponentModel.ToolboxItem(false)]
	public class UiImageButtonCtrl : UiButtonCtrl
	{
		private Image _image;

		public UiImageButtonCtrl()
		{
		}

		public Image Image
		{
			get
			{
				return _image;
			}
			set
			{
				_image = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Goes through the Image property rather than the field, so the reset also repaints.
		/// </summary>
		protected override void ResetValue()
		{
			Image = null;
		}

		/// <summary>
		/// The image is scaled to fill the content rectangle whatever its own size. With no image,
		/// the base drawing is used.
		/// </summary>
		protected override void DrawContent (Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			if (null != _image)
				gr.DrawImage(_image, rcContent);
			else
				base.DrawContent(gr, dr, rcContent, style);
		}

		/// <summary>
		/// With no EditedStyle, the picker opens empty.
		/// </summary>
		protected override Control CreateDropDownControl()
		{
			UiPicturePicker picker = new UiPicturePicker();
			picker.EditedStyle = EditedStyle;
			picker.EditedProperty = this.EditedProperty;
			if (null != EditedStyle)
				picker.Image = EditedStyle.BackOptions.Image;
			picker.StylePropertyChanged += new UiStyleChangedEventHandler(OnImagePicked);
			return picker;
		}

		/// <summary>
		/// HostedControl is taken to be the picker built by CreateDropDownControl.
		/// </summary>
		private void OnImagePicked(object sender, UiStyleChangedEventArgs e)
		{
			Image = (HostedControl as UiPicturePicker).Image;
			NotifyStyleChanged();
			// after pick we need here to redraw image
			Invalidate();
		}
	}
}
