/*
 * A drop-down panel that previews an image in a stretched picture box and loads a new one through
 * a one-button toolbar. A click opens a file dialog owned by the hosting DropDownHost. A file that
 * loads becomes the Image and sends a style-change notification, while a failed load is only
 * reported in a message box. After any toolbar click, Picked is raised and an IDropDownNotify
 * parent is told to close.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
	/// <summary>
	///	Summary description for UiPicturePicker.
	/// </summary>
	[ToolboxItem(false)]
	public class UiPicturePicker : UiBaseUserControlPicker
	{
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.OpenFileDialog openFileDialog1;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// A public delegate field rather than an event. It is raised with null event arguments.
		/// </summary>
		public EventHandler Picked;
		private System.Windows.Forms.ToolBar toolBar1;

		private System.Windows.Forms.ToolBarButton tbOpenFile;
		private Image _image = null;

		public UiPicturePicker()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UiPicturePicker));
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.tbOpenFile = new System.Windows.Forms.ToolBarButton();
			this.SuspendLayout();
			// 
			// imageList1
			// 
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Lime;
			// 
			// pictureBox1
			// 
			this.pictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pictureBox1.Location = new System.Drawing.Point(0, 32);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(208, 184);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pictureBox1.TabIndex = 1;
			this.pictureBox1.TabStop = false;
			// 
			// openFileDialog1
			// 
			this.openFileDialog1.Filter = "Image files(*.bmp;*.png;*.gif;*.jpg;*.jpeg)|*.bmp;*.gif;*.jpg;*.jpeg;*.png|All fi" +
				"les|*.*";
			this.openFileDialog1.Title = "Choose image file";
			// 
			// toolBar1
			// 
			this.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {this.tbOpenFile});
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.imageList1;
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(208, 25);
			this.toolBar1.TabIndex = 2;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// tbOpenFile
			// 
			this.tbOpenFile.ImageIndex = 0;
			this.tbOpenFile.ToolTipText = "Open file...";
			// 
			// UiPicturePicker
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {this.toolBar1,
																		  this.pictureBox1});
			this.Name = "UiPicturePicker";
			this.Size = new System.Drawing.Size(208, 216);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Keeps the field and the preview in step. The picture box stretches the image to its 208
		/// by 184 size.
		/// </summary>
		public Image Image
		{
			get
			{
				return _image;
			}
			set
			{
				_image = value;
				this.pictureBox1.Image = value;
			}
		}

		private void toolBar1_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			if ( e.Button == tbOpenFile )
			{
				// The picker must be hosted in a DropDownHost, because HostOwner is read from it
				// without a null check.
				DropDownHost host = Parent as DropDownHost;
				if(DialogResult.OK == openFileDialog1.ShowDialog(host.HostOwner))
				{
					StringResources res = new StringResources();
					try
					{
						Image = Image.FromFile(openFileDialog1.FileName);
						// The notification is sent only after a successful load.
						NotifyStyleChanged();
					}
					catch(System.Security.SecurityException ex)
					{
						MessageBox.Show(ex.Message, res.GetString("IDS_STYLE_EDITOR_OPENFILE_ERR_CAPTION"),
							MessageBoxButtons.OK, MessageBoxIcon.Error);					
					}
					catch(System.UnauthorizedAccessException ex)
					{
						MessageBox.Show(ex.Message, res.GetString("IDS_STYLE_EDITOR_OPENFILE_ERR_CAPTION"),
							MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
					catch(Exception ex)
					{
						// Any other load error, such as a file that holds no image, is shown and
						// swallowed the same way.
						MessageBox.Show(ex.Message, res.GetString("IDS_STYLE_EDITOR_OPENFILE_ERR_CAPTION"),
							MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}
			}
			// Runs whether the dialog was cancelled, the load failed or it succeeded.
			if (Picked != null)
				Picked(this, null);

			// Closes the drop-down in every case, so one click always ends the pick.
			if ( Parent is IDropDownNotify )
				((IDropDownNotify)Parent).OnClose();
		}
	}
}
