/*
 * Lets the user pick an icon-sized area of the screen through a full-screen, nearly transparent
 * form with a magnifying preview. BeginCapture must run first, since it creates the bitmaps,
 * graphics and timers the other methods use. A one-second timer retakes a copy of the whole
 * screen; a 40 ms timer copies the area around the cursor out of that copy and draws it enlarged
 * into the preview window. Mouse moves and arrow keys move the area; a click or Enter passes the
 * bitmap to the edit form as accepted, and Escape passes it as cancelled. Closing the form stops
 * the timers and disposes the graphics objects.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Summary description for ImageViewCapture.
	/// </summary>
	internal class ImageViewCapture : System.Windows.Forms.Form
	{
		private System.ComponentModel.Container components = null;

		private bool m_isView;
		private PreviewWindow m_Window; //image preview window
		internal ImageEditForm EditForm; //parent image edit form

		private Bitmap m_bitmap;  //the zoomed image

		private Bitmap m_wholeScreen; //a copy of the whole screen

		private Graphics m_graphicsZoom;
		private Graphics m_graphicsOri;

		private System.Windows.Forms.Timer m_timer;  //Timer to catch snapshot

		private System.Windows.Forms.Timer m_paintTimer; //Timer to paint bitmaps

		private Rectangle m_iconRect;  //screen rect for selected area

		private Rectangle m_iconRectOri;  //cache obsolete screen rect

		/// <summary>
		/// Arrow-key nudge added to the cursor position when placing the capture area.
		/// </summary>
		private int inc_x;	//increment distance of x axis

		private int inc_y;	//increment distance of y axis

		public ImageViewCapture()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_isView = true;

			m_iconRect = Rectangle.Empty;
			m_iconRectOri = Rectangle.Empty;

			inc_x = 0;
			inc_y = 0;

			//init view form
			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.UserMouse, true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.DoubleBuffer, true);

			this.TopMost = true;
			this.KeyPreview = true;
			this.Size = SystemInformation.VirtualScreen.Size;
			this.Location = new Point(0, 0);
			// Nearly invisible but still a window covering the virtual screen, so it receives
			// every mouse and key event while the desktop stays visible.
			this.Opacity = 0.02;
			this.FormBorderStyle = FormBorderStyle.None;
			this.ShowInTaskbar = false;


			m_Window = new PreviewWindow();
			m_Window.TopMost = true;
			m_Window.FormBorderStyle = FormBorderStyle.None;
			m_Window.ShowInTaskbar = false;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// ImageViewCapture
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.Name = "ImageViewCapture";
			this.Text = "Form1";
			this.Closed += new EventHandler(HandleFormClosed);
		}
		#endregion

		private void ApplyZoom(object sender, EventArgs e)
		{
			// Both rectangles start empty and are equal, so nothing is drawn until
			// UpdatePreviewForm first moves the area.
			if (m_iconRect.Equals(m_iconRectOri)) //no need to take screenshot if same as cached one
				return;

			m_iconRectOri = m_iconRect;

			Rectangle Area = Rectangle.Empty;
			Area.Size = m_iconRect.Size;
			// Copies the selected area from the screen copy into the top-left of m_bitmap, which
			// has the same size as the area.
			m_graphicsOri.DrawImage(m_wholeScreen, Area, m_iconRect.X, 
				m_iconRect.Y, m_iconRect.Width, m_iconRect.Height, GraphicsUnit.Pixel);

			this.MagnifiedImage = m_bitmap;
		}

		internal void BeginCapture(Size szImage)
		{
			// Zoom factor: each source pixel gets 8 preview pixels, so a 16x16 icon gives a
			// 128x128 preview.
			int nPreviewX = 8;
			int nPreviewY = 8;
			
			m_Window.Show();
			m_Window.Location = new Point(0, 0);
			m_Window.Width = szImage.Width * nPreviewX;
			m_Window.Height = szImage.Height * nPreviewY;
			
			//capture area to hold the unscaled icons
			m_Window.PreviewBitmap = new Bitmap(m_Window.Width, m_Window.Height);

			//bitmap is used to temporarily hold the control's image
			m_bitmap = new Bitmap(szImage.Width, szImage.Height);
			
			m_graphicsZoom = Graphics.FromImage(m_Window.PreviewBitmap);
			m_graphicsOri = Graphics.FromImage(m_bitmap);

			m_timer = new System.Windows.Forms.Timer();
			m_timer.Interval = 1000;
			m_timer.Tick +=new EventHandler(OnRefreshTick);
			m_timer.Start();

			m_paintTimer = new System.Windows.Forms.Timer();
			m_paintTimer.Interval = 40;
			m_paintTimer.Tick +=new EventHandler(ApplyZoom);
			m_paintTimer.Start();

			CaptureScreenShot();

			this.Show();
			this.Size = SystemInformation.VirtualScreen.Size;
			this.Location = new Point(0, 0);
		}

		protected override bool IsInputKey(Keys e)
		{
			// Returning true for every key keeps arrow keys from being used for focus navigation,
			// so they reach OnKeyDown.
			return true;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			EditForm.SelectedIcon(false, m_bitmap);
			this.Close();
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			switch(e.KeyCode)
			{
				case Keys.Escape:
					// True marks the selection as cancelled and false as accepted; the same bitmap
					// is passed either way.
					EditForm.SelectedIcon(true, m_bitmap);
					this.Close();
					e.Handled = true;
					break;
				case Keys.Enter:
					EditForm.SelectedIcon(false, m_bitmap);
					this.Close();
					e.Handled = true;
					break;
				case Keys.Up:
					inc_y --;
					this.UpdatePreviewForm();
					break;
				case Keys.Down:
					inc_y ++;
					this.UpdatePreviewForm();
					break;
				case Keys.Left:
					inc_x --;
					this.UpdatePreviewForm();
					break;
				case Keys.Right:
					inc_x ++;
					this.UpdatePreviewForm();
					break;
				default:
					base.OnKeyDown (e);
					break;
			}
		}

		protected void OnRefreshTick(object sender, EventArgs e)
		{
			CaptureScreenShot();
		}

		private void CaptureScreenShot()
		{
			if (m_wholeScreen != null)
				m_wholeScreen.Dispose();

			int hWnd = 0;

			// A window handle of zero gives graphics for the screen; the bitmap currently selected
			// into its device context is copied into m_wholeScreen.
			Graphics theScreenGraphics = Graphics.FromHwnd(new IntPtr(hWnd));

			IntPtr hDC = theScreenGraphics.GetHdc();

			IntPtr hBitmap = ImageEditForm.GDI32.GetCurrentObject(hDC, ImageEditForm.GDI32.OBJ_BITMAP);

			m_wholeScreen = Bitmap.FromHbitmap(hBitmap);

			theScreenGraphics.ReleaseHdc(hDC);
			theScreenGraphics.Dispose();
		}
			
		protected override void OnMouseMove(MouseEventArgs e)
		{
			Point p = Point.Empty;
			p.X = e.X;
			p.Y = e.Y;
			// When the cursor reaches the preview, the preview jumps between the top and bottom
			// edge of the screen so it does not cover the area being captured, and the screen is
			// recaptured.
			if (m_Window.Bounds.Contains(p) == true)
			{
				//prevent this image view box to block the view of
				//image to be captured
				if (m_isView == true)
				{
					m_Window.Top = this.Bottom - m_Window.Height;
				}
				else
				{
					m_Window.Top = 0;
				}
				m_isView = !m_isView;
								
				CaptureScreenShot();

			}

			UpdatePreviewForm();
		}

		private void UpdatePreviewForm()
		{
			// Centers the area on the cursor and then adds the nudge; for example a 16x16 area
			// with the cursor at (100,50) and inc_x 3 gives (95,42).
			m_iconRect.Location = Cursor.Position;
			m_iconRect.Size = m_bitmap.Size;
			m_iconRect.Offset(- m_bitmap.Width / 2, - m_bitmap.Height / 2);
			m_iconRect.Offset(inc_x, inc_y);


			// Clamps the area so it stays inside the virtual screen vertically and then
			// horizontally.
			if (m_iconRect.Bottom > SystemInformation.VirtualScreen.Bottom)
				m_iconRect.Y = SystemInformation.VirtualScreen.Bottom - m_bitmap.Height; 
			else if (m_iconRect.Top < 0)
				m_iconRect.Y = 0;

			if (m_iconRect.Right > SystemInformation.VirtualScreen.Right)
				m_iconRect.X = SystemInformation.VirtualScreen.Right - m_bitmap.Width; 
			else if (m_iconRect.Left < 0)
				m_iconRect.X = 0;

		}

		public Bitmap MagnifiedImage
		{
			set
			{
				//clear the background of the image
				m_graphicsZoom.Clear(Color.Black);

				// Each source pixel becomes a 7x7 square at a stride of 8, offset by 1, leaving
				// one-pixel black grid lines; pixel (2,0) fills x 17 to 23.
				int nWidth = value.Width;
				int nHeight = value.Height;
				SolidBrush brush;
				
				for(int i = 0; i < nWidth; i++)
				{
					for (int j = 0; j < nHeight; j++)
					{
						brush = new SolidBrush(value.GetPixel(i, j));
						m_graphicsZoom.FillRectangle(brush, 
							i * 7 + i + 1, j * 7 + j + 1, 7, 7);
						brush.Dispose();
					}
				}

				m_Window.Invalidate();
			}
		}
	

		#region Override Paint Method
		/// <summary>
		/// Left empty so the nearly transparent form draws nothing over the screen.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{

		}
		#endregion

		#region Event Handler Of Form
		private void HandleFormClosed(object sender, EventArgs e)
		{
			m_Window.Close();
			m_timer.Stop();
			m_paintTimer.Stop();
			m_graphicsZoom.Dispose();
			m_graphicsOri.Dispose();
			// The preview window is closed first; the timers are stopped before the graphics they
			// draw into are disposed.
			m_wholeScreen.Dispose();
		}
		#endregion
	}


	/// <summary>
	/// Form used to preview the image to be captured
	/// </summary>
	internal class PreviewWindow : System.Windows.Forms.Form
	{
		internal Bitmap PreviewBitmap;

		internal PreviewWindow()
		{
			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.UserMouse, true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.DoubleBuffer, true);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (PreviewBitmap != null)
			{
				// Draws the magnified bitmap at full size and shows red until one is assigned.
				e.Graphics.DrawImageUnscaled(PreviewBitmap, this.ClientRectangle);
			}
			else
				e.Graphics.FillRectangle(Brushes.Red, this.ClientRectangle);

			ControlPaint.DrawBorder3D(e.Graphics, this.ClientRectangle, Border3DStyle.Bump);
		}
	}

}
