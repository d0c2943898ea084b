/*
 * Edits a small bitmap pixel by pixel in a modal dialog. The Image setter stores a copy, and every
 * edit (grid painting, Clear, import, a captured patch) changes or replaces that one bitmap and
 * then invalidates gridPanel, whose Paint handler redraws it at the size CellSize gives. Import
 * and the capture window both pass their picture through SelectedIcon, which scales it to the
 * current image size. LastImagePath and LastImageEditorBounds are set by the caller before the
 * dialog is shown and can be read back afterwards; the bounds only count if they are set before
 * the form loads.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The dialog that edits the image of a tool or command: a magnified pixel grid (left button
	/// paints with the chosen colour, right button clears to transparent), a colour choice, an
	/// image file to import, a patch picked from the screen, and Clear. OK keeps the edited
	/// image; the path of the last imported file and the dialog's bounds are handed back to the
	/// manager.
	/// </summary>
	internal class ImageEditForm : Form
	{
		internal class GDI32
		{
			internal const int OBJ_BITMAP = 7;

			[DllImport("gdi32.dll")]
			internal static extern IntPtr GetCurrentObject(IntPtr hdc, int objectType);
		}

		/// <summary>
		/// Side length of the image created when none has been set.
		/// </summary>
		private const int DefaultImageSize = 16;

		private Bitmap image;
		private string lastImagePath = string.Empty;
		private Rectangle lastBounds = Rectangle.Empty;
		/// <summary>
		/// Colour the left button paints with, mirrored in colorPanel's background.
		/// </summary>
		private Color paintColor = Color.Black;

		private Panel gridPanel;
		private Panel colorPanel;
		private Button colorButton;
		private Button importButton;
		private Button captureButton;
		private Button clearButton;
		private Button okButton;
		private Button cancelButton;

		internal ImageEditForm()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The grid is anchored on every side so it grows with the sizable window, and its Resize
		/// handler repaints because CellSize depends on the panel size. OK and Cancel get no click
		/// handler: their DialogResult closes the dialog, and AcceptButton and CancelButton map
		/// Enter and Escape to them.
		/// </summary>
		private void InitializeComponent()
		{
			this.gridPanel = new Panel();
			this.colorPanel = new Panel();
			this.colorButton = new Button();
			this.importButton = new Button();
			this.captureButton = new Button();
			this.clearButton = new Button();
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.SuspendLayout();

			this.gridPanel.Location = new Point(8, 8);
			this.gridPanel.Size = new Size(257, 257);
			this.gridPanel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.gridPanel.BackColor = Color.White;
			this.gridPanel.Paint += new PaintEventHandler(this.OnGridPaint);
			this.gridPanel.MouseDown += new MouseEventHandler(this.OnGridMouse);
			this.gridPanel.MouseMove += new MouseEventHandler(this.OnGridMouse);
			this.gridPanel.Resize += new EventHandler(this.OnGridResize);

			this.colorPanel.Location = new Point(276, 8);
			this.colorPanel.Size = new Size(24, 23);
			this.colorPanel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.colorPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.colorPanel.BackColor = paintColor;

			SetButton(this.colorButton, Localization.ResourceStrings.GetStringOrDefault("ImageEditColor", "Color..."), 306, 8, new EventHandler(this.OnColorClick));
			SetButton(this.importButton, Localization.ResourceStrings.GetStringOrDefault("ImageEditImport", "Import..."), 276, 40, new EventHandler(this.OnImportClick));
			SetButton(this.captureButton, Localization.ResourceStrings.GetStringOrDefault("ImageEditCapture", "Capture"), 276, 72, new EventHandler(this.OnCaptureClick));
			SetButton(this.clearButton, Localization.ResourceStrings.GetStringOrDefault("ImageEditClear", "Clear"), 276, 104, new EventHandler(this.OnClearClick));
			SetButton(this.okButton, Localization.ResourceStrings.GetStringOrDefault("OK", "OK"), 276, 210, null);
			SetButton(this.cancelButton, Localization.ResourceStrings.GetStringOrDefault("Cancel", "Cancel"), 276, 242, null);
			this.okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.okButton.DialogResult = DialogResult.OK;
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.colorButton.Width = 50;

			this.AcceptButton = this.okButton;
			this.CancelButton = this.cancelButton;
			this.ClientSize = new Size(364, 274);
			this.Controls.AddRange(new Control[] { this.gridPanel, this.colorPanel, this.colorButton, this.importButton, this.captureButton, this.clearButton, this.okButton, this.cancelButton });
			this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
			this.MinimizeBox = false;
			this.MaximizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = Localization.ResourceStrings.GetStringOrDefault("ImageEditTitle", "Edit Image");
			this.ResumeLayout(false);
		}

		/// <summary>
		/// A null handler leaves the button to act through its DialogResult alone.
		/// </summary>
		private void SetButton(Button button, string text, int x, int y, EventHandler click)
		{
			button.Text = text;
			button.Location = new Point(x, y);
			button.Size = new Size(80, 24);
			button.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			if (click != null)
			{
				button.Click += click;
			}
		}

		/// <summary>
		/// The image being edited; a new transparent 16x16 image when none is given.
		/// </summary>
		internal Bitmap Image
		{
			get
			{
				if (image == null)
				{
					// Made on first read, so the grid and the mouse handlers never see a null
					// image, even after the setter was given null.
					image = new Bitmap(DefaultImageSize, DefaultImageSize, PixelFormat.Format32bppArgb);
				}
				return image;
			}
			set
			{
				// Keeps a copy, so painting never changes the caller's bitmap; null drops the
				// image and the next read makes a fresh 16x16.
				image = value == null ? null : new Bitmap(value);
				gridPanel.Invalidate();
			}
		}

		internal Bitmap bmpTheCurrentEditImage
		{
			get { return Image; }
			set { Image = value; }
		}

		internal Bitmap DrawingBitmap
		{
			get { return Image; }
			set { Image = value; }
		}

		/// <summary>
		/// The folder of the image file imported last.
		/// </summary>
		internal string LastImagePath
		{
			get { return lastImagePath; }
			set { lastImagePath = value; }
		}

		internal string LastPath
		{
			get { return LastImagePath; }
			set { LastImagePath = value; }
		}

		/// <summary>
		/// The bounds the dialog opens with; empty for the default place.
		/// </summary>
		internal Rectangle LastImageEditorBounds
		{
			get { return lastBounds; }
			set { lastBounds = value; }
		}

		internal Rectangle ImageEditBounds
		{
			get { return LastImageEditorBounds; }
			set { LastImageEditorBounds = value; }
		}

		internal Rectangle LastBounds
		{
			get { return LastImageEditorBounds; }
			set { LastImageEditorBounds = value; }
		}

		protected override void OnLoad(EventArgs e)
		{
			// Saved bounds take precedence over CenterParent; StartPosition must be Manual first,
			// or the form would be centred again.
			if (!lastBounds.IsEmpty)
			{
				this.StartPosition = FormStartPosition.Manual;
				this.Bounds = lastBounds;
			}
			base.OnLoad(e);
		}

		/// <summary>
		/// Called by the screen picker: a picked patch (not cancelled) replaces the image, scaled
		/// to its size.
		/// </summary>
		internal void SelectedIcon(bool cancelled, Bitmap patch)
		{
			if (cancelled || patch == null)
			{
				return;
			}
			// The patch is stretched to the existing size, so a 32x32 capture into a 16x16 image
			// comes out as 16x16.
			Bitmap scaled = new Bitmap(Image.Width, Image.Height, PixelFormat.Format32bppArgb);
			using (Graphics g = Graphics.FromImage(scaled))
			{
				g.DrawImage(patch, new Rectangle(0, 0, scaled.Width, scaled.Height));
			}
			// Assigned to the field rather than through Image, since scaled is already a bitmap of
			// this form's own.
			image = scaled;
			gridPanel.Invalidate();
		}

		private int CellSize
		{
			get
			{
				Bitmap bmp = Image;
				// Largest whole cell that fits both ways: a 257x257 panel with a 16x16 image gives
				// 257 / 16 = 16 px per cell.
				int cell = Math.Min(gridPanel.ClientSize.Width / bmp.Width, gridPanel.ClientSize.Height / bmp.Height);
				// At least 1, so OnGridMouse never divides by zero when the panel is smaller than
				// the image.
				return Math.Max(cell, 1);
			}
		}

		private void OnGridPaint(object sender, PaintEventArgs e)
		{
			Bitmap bmp = Image;
			int cell = CellSize;
			for (int x = 0; x < bmp.Width; x++)
			{
				for (int y = 0; y < bmp.Height; y++)
				{
					Color pixel = bmp.GetPixel(x, y);
					Rectangle rc = new Rectangle(x * cell, y * cell, cell, cell);
					// A fully transparent pixel shows as white; any other pixel is filled with its
					// own colour, alpha included.
					if (pixel.A == 0)
					{
						e.Graphics.FillRectangle(Brushes.White, rc);
					}
					else
					{
						using (SolidBrush brush = new SolidBrush(pixel))
						{
							e.Graphics.FillRectangle(brush, rc);
						}
					}
					// DrawRectangle reaches one pixel past the cell's right and bottom edges,
					// which is why OnGridMouse invalidates cell + 1.
					e.Graphics.DrawRectangle(Pens.LightGray, rc);
				}
			}
		}

		/// <summary>
		/// Wired to both MouseDown and MouseMove, so dragging with a button held keeps painting;
		/// holding both buttons matches neither test and does nothing.
		/// </summary>
		private void OnGridMouse(object sender, MouseEventArgs e)
		{
			if (e.Button != MouseButtons.Left && e.Button != MouseButtons.Right)
			{
				return;
			}
			Bitmap bmp = Image;
			int cell = CellSize;
			// Pixel index from panel coordinates: with 16 px cells, X = 40 gives column 2.
			int x = e.X / cell;
			int y = e.Y / cell;
			if (x < 0 || y < 0 || x >= bmp.Width || y >= bmp.Height)
			{
				return;
			}
			bmp.SetPixel(x, y, e.Button == MouseButtons.Left ? paintColor : Color.Transparent);
			gridPanel.Invalidate(new Rectangle(x * cell, y * cell, cell + 1, cell + 1));
		}

		private void OnGridResize(object sender, EventArgs e)
		{
			gridPanel.Invalidate();
		}

		private void OnColorClick(object sender, EventArgs e)
		{
			using (ColorDialog dialog = new ColorDialog())
			{
				dialog.Color = paintColor;
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					paintColor = dialog.Color;
					colorPanel.BackColor = paintColor;
				}
			}
		}

		private void OnImportClick(object sender, EventArgs e)
		{
			using (OpenFileDialog dialog = new OpenFileDialog())
			{
				dialog.Filter = Localization.ResourceStrings.GetStringOrDefault("ImageEditFilter", "Images|*.bmp;*.gif;*.ico;*.jpg;*.png|All files|*.*");
				if (lastImagePath != null && lastImagePath.Length > 0)
				{
					dialog.InitialDirectory = lastImagePath;
				}
				if (dialog.ShowDialog(this) != DialogResult.OK)
				{
					return;
				}
				// The loaded picture is copied into a new Bitmap and then disposed, so the file is
				// not held open after the import.
				using (System.Drawing.Image loaded = System.Drawing.Image.FromFile(dialog.FileName))
				{
					SelectedIcon(false, new Bitmap(loaded));
				}
				// Remembered only after a load that did not throw, as the folder the next import
				// starts in.
				lastImagePath = System.IO.Path.GetDirectoryName(dialog.FileName);
			}
		}

		private void OnCaptureClick(object sender, EventArgs e)
		{
			ImageViewCapture capture = new ImageViewCapture();
			capture.EditForm = this;
			// Shown without blocking; it is given this form so it can hand a patch back through
			// SelectedIcon.
			capture.Show();
		}

		private void OnClearClick(object sender, EventArgs e)
		{
			// A new, fully transparent bitmap of the same size replaces the old one.
			image = new Bitmap(Image.Width, Image.Height, PixelFormat.Format32bppArgb);
			gridPanel.Invalidate();
		}
	}
}
