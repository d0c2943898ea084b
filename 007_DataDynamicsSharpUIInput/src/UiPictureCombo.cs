/*
 * Provides a combo-style control whose drop-down shows the current Picture scaled to fit above a
 * row of four buttons. The Picture setter stores the image and sizes the drop-down to it.
 * OpenDropDown builds the popup and routes its paint and mouse events to a DropDownButtonBar,
 * which lays out, hit-tests and draws the buttons. The bar reports clicks through ItemClicked, and
 * OnPopupItemClicked maps the caption to the open dialog, the save dialog, clearing the picture,
 * or closing. The control can also serve as a grid cell editor, exchanging Picture through GetData
 * and SetData, where SetData accepts an Image or a byte array.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	[ToolboxItem(true)]
	[Description("The UiPictureCombo is combo like control with drop-down portion that displays images. From the drop-down one can load and save an image file.")]
	[ToolboxBitmap(typeof(UiPictureCombo), "ToolboxIcons.PictureCombo.ico")]
	[LicenseProvider(typeof(Design.DataDynamicsLicenseProvider))]
	public class UiPictureCombo : UiComboBase
	{
		#region Infrastructure 
		/// <summary>
		/// Height of the button row; the Picture setter and OnPopupPaint both use it, so the
		/// drop-down leaves room for the buttons under the image.
		/// </summary>
		const int btnHeight = 24;
		[Description("Initializes a new instance of the UiPictureCombo class.")]
		public UiPictureCombo()
		{
			InitializeComponent();
		}

		~UiPictureCombo()
		{
			Dispose(false);
		}

		void InitializeComponent()
		{
			ValidateLicense(typeof(UiPictureCombo));
			SetStyle(ControlStyles.Selectable,true);
			SuspendLayout();
			Styles.DropDownStyles = new UiSimpleControlStyles("UiButtonStyles");
			HookupStyles();
			ResizeRedraw = true;
			Text = "<Picture>";
		}
		#endregion

		#region Properties
		[Category("Data"),
		Description("The image displayed in the dropdown of the control."),
		DefaultValue(null)]
		public System.Drawing.Image Picture
		{
			get{return m_picture;}
			set
			{
				try 
				{
					m_picture = value;
				}
				catch(System.InvalidCastException)
				{
					m_picture = null;
				}
				if (m_picture!=null)
				{
					// Sizes the drop-down to the image plus the button row and a 5-pixel margin; a
					// 200x100 picture gives a 200x129 drop-down, which also resizes an open
					// drop-down through the DropDownSize override.
					base.DropDownSize = new Size(m_picture.Width, m_picture.Height + btnHeight + 5);
				}
				else
				{
					// With no picture the drop-down falls back to a fixed 187x157 size.
					base.DropDownSize = new Size(187,157);
				}
			}
		}

		[Category("Appearance")] 
		[Description("Gets or sets the style object associated with the picture-combo control.")] 
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UiComboBoxStyles Styles
		{
			get
			{
				return BaseStyles;
			}
			set
			{
				base.BaseStyles = value;
				// Raising OnFlatStyleChanged rebuilds the button bar through HookupStyles, so new
				// drop-down styles take effect on the buttons.
				OnFlatStyleChanged(System.EventArgs.Empty);
				Invalidate();
			}
		}

		public override string Text
		{
			get {return base.Text;}
			set
			{
				// Repaints only when the value actually changes.
				if (base.Text != value)
				{
					base.Text = value;
					Invalidate();
				}
			}
		}
#endregion
		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{
			// Follows the designer's ShouldSerialize naming convention, so Styles is written to
			// designer code only when it carries save flags.
			return Styles.HasSaveFlags();
		}
		
		[Description("Load a image from the file.")]
		public void Load(string filename)
		{
			if (filename==null) throw new System.ArgumentNullException();
			if (filename.Length == 0) throw new System.ArgumentException();

			// FileOpening handlers can set Cancel on these args; the image is loaded only if none
			// did.
			PictureComboCancelEventArgs e = new PictureComboCancelEventArgs(filename,false);
			this.OnFileOpening(e);
			if (e.Cancel)return;
			else
			{
				try 
				{
                    // Going through the Picture setter also resizes the drop-down to the new
                    // bitmap; FileOpened fires only after the bitmap was built.
                    Picture = new Bitmap(filename);
					OnFileOpened(new PictureComboEventArgs(filename));
				}
				catch(System.Exception error)
				{
					throw error;
				}
			}
		}

		[Description("Saves the Picture property to the specified file.")]
		public void Save(string filename)
		{
			if (filename==null) throw new System.ArgumentNullException();
			if (filename.Length == 0) throw new System.ArgumentException();

			try 
			{
				// The private Save overload returns early when Picture is null, but callers of
				// this overload must make sure a picture is set first.
				Picture.Save(filename);
				OnFileSaved(new PictureComboEventArgs(filename));
			}
			catch(System.Exception error)
			{
				throw error;
			}
		}

		#region Events
		[Category("DropDown buttons")] 
		[Description("Occurs after the user selected file is opened.")] 
		public event EventHandler FileOpened;
		
		[Category("DropDown buttons")] 
		[Description("Occurs before the user selected file is opened.")] 
		public event PictureComboCancelEventHandler FileOpening;
		
		[Category("DropDown buttons")] 
		[Description("Occurs when the user saves content of the control to the file.")] 
		public event EventHandler FileSaved;
		
		[Category("DropDown buttons")] 
		[Description("Occurs when the user clears a content of the control.")] 
		public event EventHandler ClearComplete;

		/// <summary>
		/// FileOpened and FileSaved receive a PictureComboEventArgs, so handlers can cast the args
		/// to read FileName.
		/// </summary>
		protected virtual void OnFileOpened(System.EventArgs e)
		{
			if (FileOpened != null)
				FileOpened(this, e);
		}
		
		protected virtual void OnFileOpening(PictureComboCancelEventArgs e)
		{
			if (FileOpening != null)
				FileOpening(this, e);
		}
		
		protected virtual void OnFileSaved(System.EventArgs e)
		{
			if (FileSaved != null)
				FileSaved(this, e);
		}
		
		protected virtual void OnClearComplete(System.EventArgs e)
		{
			if (ClearComplete != null)
				ClearComplete(this, e);
		}
#endregion

#region Methods
		public override void OpenDropDown()
		{
			// Re-entry is ignored while a drop-down is open; otherwise a new ResizableDropDown is
			// created on every open.
			if (IsDropDownOpened) return;
			try
			{
				m_picturePopup = new ResizableDropDown(this);
				IsDropDownOpened = true;
                DropDownWindow = m_picturePopup;
                // Keeps the popup open; closing is driven by the Close button, CloseWindow, or
                // keys.
                m_picturePopup.KeepDropDownOpen = true;
                DropDownWindow.Paint += new PaintEventHandler(OnPopupPaint);
                DropDownWindow.MouseMove += new MouseEventHandler(OnPopupMouseMove);
                DropDownWindow.MouseDown += new MouseEventHandler(OnPopupMouseDown);
                DropDownWindow.MouseUp += new MouseEventHandler(OnPopupMouseUp);
				m_picturePopup.Deactivate += new EventHandler(OnPopupDeactivate);
				m_picturePopup.CloseWindow += new EventHandler(OnPopupCloseWindow);
				m_picturePopup.Disposed += new EventHandler(OnPopupDispose);
                // The popup background is taken from the first drop-down style in the Normal state
                // and applied only when it is set and not transparent; the temporary style is
                // disposed right after.
                UiStyle style = ButtonPainter.GetControlStyle(Styles.DropDownStyles[0], DrawState.Normal, this, false);
                if (style.BackColor != Color.Empty && !ButtonPainter.IsTransparentColor(style.BackColor))
                {
                    DropDownWindow.BackColor = style.BackColor;
                }
                ButtonPainter.DisposeStyle(style);
				DropDownWindow.Open(DropDownSize);
				// Focus returns to the combo so keyboard shortcuts keep reaching ProcessDialogKey
				// while the popup is shown.
				Focus();
				OnDropDown(new System.EventArgs());
			}
			catch(System.Exception error)
			{
				throw error;
			}
		}
#endregion

#region Overrides
		protected override void OnFlatStyleChanged(EventArgs e)
		{
			HookupStyles();
			base.OnFlatStyleChanged (e);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			UiStyle windowStyle = ButtonPainter.GetControlStyle(Styles.BackgroundStyle, this.BackgroundDrawState, this, false);
			DrawComboText(e.Graphics, this.Text, windowStyle);
			// Non-Standard flat styles clip the control to a rounded region built from the
			// background style; Standard uses a plain rectangle.
			if (GetEffectiveFlatStyle() != Shared.UiFlatStyle.Standard) Region = 
					Shared.Drawing.CreateRoundedRegion(ClientRectangle, windowStyle);
            else Region = new Region(ClientRectangle);
			ButtonPainter.DisposeStyle(windowStyle);
		}

		bool first = true;
		protected override void OnResize(EventArgs e)
		{
			// In design mode with AutoSize on, AutoSize is toggled off and on once, on the first
			// resize only, so the auto size is recomputed; the first flag prevents repeating this.
			if (DesignMode && first && AutoSize == true)
			{
				AutoSize = false;
				AutoSize = true;
				first = false;
			}
			base.OnResize (e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			Invalidate();
			base.OnGotFocus (e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			Focus();
			base.OnMouseDown (e);
		}

	    protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
            try
            {
                // Gives mouse capture to an open popup so its hover and press handlers keep
                // receiving mouse input; a popup already disposed throws ObjectDisposedException,
                // which is ignored.
                if (m_picturePopup != null)
                    m_picturePopup.Capture = true;
            }
            catch (ObjectDisposedException)
            {
            }
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			switch(keyData)
			{
				case Keys.Tab:
				case Keys.Tab|Keys.Shift:
					CloseDropDown();
					break;
				// F2 always runs the open-file dialog, whether or not the drop-down is shown.
				case Keys.F2:
					Open();
					break;
				case Keys.F4:
				case Keys.Down | Keys.Alt:
					// F4 and Alt+Down toggle the drop-down and return true, so the key is
					// consumed; after opening, capture goes to the popup for button hover and
					// clicks.
					if (IsDropDownOpened) CloseDropDown();
					else
					{
						OpenDropDown();
						m_picturePopup.Capture = true;
					}
					return true;
				// Ctrl+O, Ctrl+S and Ctrl+D act only while the drop-down is open, and they still
				// fall through to the base handling.
				case Keys.O | Keys.Control:
					if (IsDropDownOpened) Open();
					break;
				case Keys.S | Keys.Control:
					if (IsDropDownOpened) Save();
					break;
				case Keys.D | Keys.Control:
					if (IsDropDownOpened) Delete();
					break;
				default: break;
			}
			return base.ProcessDialogKey (keyData);
		}

		protected override bool IsInputChar(char charCode)
		{
			// Every character is reported as an input character for this control.
			return true;
		}
#endregion

#region Event handlers
		private void OnPopupPaint(Object sender, PaintEventArgs e)
		{
			
			System.Drawing.Rectangle rc;
			rc = DropDownWindow.ClientRectangle;
			// The client area is split into an image area and a 27-pixel band at the bottom;
			// buttons are 96 pixels wide in total, placed 2 pixels below the image area. For a
			// 200x129 popup the image area is 199x102 and the buttons start at (2,104).
			rc.Width-=1;
			System.Drawing.Rectangle btnRC = rc;
			rc.Height-=27;
			btnRC.X=2;
			btnRC.Y=rc.Bottom+2;
			btnRC.Width=96;
			btnRC.Height=btnHeight;
			m_buttons.LayoutButtons(btnRC);
			m_buttons.DrawButtons(e.Graphics, this.Font);
			e.Graphics.FillRectangle(System.Drawing.Brushes.White, rc);
			e.Graphics.DrawLine(System.Drawing.Pens.Black, new Point(0,rc.Bottom), new Point(rc.Right, rc.Bottom));
			if(m_picture!=null)
			{
				float pct = (float)m_picture.Width/(float)m_picture.Height;
				float area= (float)rc.Width/(float)rc.Height;
				// The image keeps its aspect ratio: if wider than the area it is fitted to the
				// width and centred vertically, otherwise fitted to the height and centred
				// horizontally. A 200x100 image in 199x102 has ratio 2.0 against about 1.95, so
				// its height becomes 99 and it is drawn at y=1.
				if(pct==area) e.Graphics.DrawImage(m_picture, rc);
				else if(pct>area)
				{
					float newHeight = m_picture.Height*((float)rc.Width/m_picture.Width);
					rc.Y = (rc.Height-(int)newHeight)/2;
					rc.Height = (int)newHeight;
					e.Graphics.DrawImage(m_picture, rc);
				}
				else if (pct<area)
				{
					float newWidth = m_picture.Width*((float)rc.Height/m_picture.Height);
					rc.X = (rc.Width-(int)newWidth)/2;
					rc.Width = (int)newWidth;
					e.Graphics.DrawImage(m_picture, rc);
				}
			}
		}

		private void OnPopupMouseMove(Object sender, MouseEventArgs e)
		{
			m_buttons.HoverButtons(e);
		}

		private void OnPopupMouseDown(Object sender, MouseEventArgs e)
		{
			m_buttons.PressButton(e);
		}

		private void OnPopupMouseUp(Object sender, MouseEventArgs e)
		{
			m_buttons.ReleaseButton(e);
		}
		
		private void OnPopupCloseWindow(Object sender, EventArgs e)
		{
			CloseDropDown();
		}

		private void OnPopupDispose(Object sender, EventArgs e)
		{
			if (m_picturePopup != null)
			{
				m_picturePopup.Capture = false;
				m_picturePopup = null;
			}
		}

		private void OnPopupDeactivate(Object sender, EventArgs e)
		{
            // If focus leaves the popup because the cursor is over the editor part, the open flag
            // is kept set; over the drop-down button, focus moves back to the combo.
            if (IsCursorOverEditor())
            {
                IsDropDownOpened = true;
            }
			else if (IsCursorOverButton()) 
			{
                this.Focus();
			}
		}
		
		private void OnPopupInvalidate(Object sender, EventArgs e)
		{
            if (DropDownWindow == null) return;
            // Only the bottom 27-pixel button band is repainted, which is the band OnPopupPaint
            // reserves for the buttons.
            DropDownWindow.Invalidate(new Rectangle(0, DropDownWindow.Height - 27, DropDownWindow.Width, 27));
        }

		private void OnPopupItemClicked(Object sender, EventArgs e)
		{
			// The args are ButtonClickEventArgs, whose ToString returns the clicked button's
			// caption as added in BuildItems.
			switch (e.ToString())
			{
				case "Open": Open(); 	break;
				case "Save": Save();	break;
				case "Delete": Delete();break;
				case "Close": CloseDropDown(); break;
			}
		}
#endregion

#region Control methods
		private void Open()
		{
			// The drop-down is closed before the modal dialog opens; the picture is loaded only on
			// OK, and the dialog is disposed afterwards.
			CloseDropDown();
			System.Windows.Forms.OpenFileDialog fd = new System.Windows.Forms.OpenFileDialog();
			fd.CheckFileExists=true;
			fd.CheckPathExists=true;
			fd.RestoreDirectory=true;
			fd.Filter="All picture files |*.bmp;*.gif;*.tif;*.tiff;*.png;*.jpg;*.jpeg;*.jpe;*.jfif|All files (*.*)|*.*";
			fd.Title="Open picture";
			if(fd.ShowDialog()==DialogResult.OK) Load(fd.FileName);
			fd.Dispose();
		}
		
		private void Save()
		{
			// Nothing happens without a picture, so the public Save is never reached with a null
			// Picture from here.
			if(Picture == null)return;
			CloseDropDown();
			System.Windows.Forms.SaveFileDialog fd = new System.Windows.Forms.SaveFileDialog();
			fd.Filter="All picture files |*.bmp;*.gif;*.tif;*.tiff;*.png;*.jpg;*.jpeg;*.jpe;*.jfif|All files (*.*)|*.*";
			fd.DefaultExt = "bmp";
			fd.Title="Save picture as";
			if (fd.ShowDialog()==DialogResult.OK) Save(fd.FileName);
		}

		private void Delete()
		{
			// Clearing Picture also resets the drop-down size to the 187x157 default before
			// ClearComplete is raised.
			Picture=null;
			OnClearComplete(System.EventArgs.Empty);
			DropDownWindow.Invalidate();
		}

		private void HookupStyles()
		{
			// The old bar's handlers are detached before it is replaced, so only the current bar
			// can invalidate the popup or trigger actions. The bar chooses its renderer from the
			// flat style when it is built, which is why this runs again on every flat-style
			// change.
			if (m_buttons != null)
			{
				m_buttons.Invalidate -= new EventHandler(this.OnPopupInvalidate);
				m_buttons.ItemClicked -= new EventHandler(this.OnPopupItemClicked);
			}
			m_buttons = new DropDownButtonBar(this, (UiSimpleControlStyles)Styles.DropDownStyles);
			m_buttons.Invalidate += new EventHandler(this.OnPopupInvalidate);
			m_buttons.ItemClicked += new EventHandler(this.OnPopupItemClicked);
		}

		private Image bytesToImageBmp(byte[] bytes)
		{
			Image image=null;
			try
			{
				int start=78;
				// Returns null unless the byte at offset 78 is 0x42; SetData then falls back to
				// reading the whole buffer. When the check passes, the stream covers only the
				// bytes from offset 78 onward.
				if(bytes.Length <= start || bytes[start] != 0x42)
					return null;
				System.IO.MemoryStream ms = new System.IO.MemoryStream(bytes, start, bytes.Length - start);
				// An exception from FromStream is rethrown, so it leaves SetData without trying
				// the fallback.
				image=Image.FromStream(ms);
			}
			catch(System.Exception)
			{
				throw;
			}
			return image;
		}

		private Image bytesToImageGraphic(byte[] bytes)
		{
			Image image=null;
			try
			{
				// Reads the entire buffer as an image stream in any format that Image.FromStream
				// accepts.
				System.IO.MemoryStream ms = new System.IO.MemoryStream(bytes, 0, bytes.Length);
				image=Image.FromStream(ms);
			}
			catch(System.Exception)
			{
				throw;
			}
			return image;
		}
#endregion

#region ICellEditor Implementation
		private Shared.SharpGrid.ICellEditorHost m_cellEditorHost = null;
		protected internal override void AttachTo(Shared.SharpGrid.ICellEditorHost host, Object initData)
		{		
			// The host is stored before the base attach and the reset of name, text and AutoSize;
			// the host is notified only after this setup is done.
			m_cellEditorHost = host;
			base.AttachTo(host, initData);

			Name = "UiMemoComboCellEditor";
			TabIndex = 0;

			Text = "";
			AutoSize = false;

			m_cellEditorHost.CellEditorEventsSink.OnCellEditorCreated();
		}

		protected internal override Shared.SharpGrid.Value GetData(Shared.ValueVersion version)
		{
			// The version argument is ignored; the current Picture is always returned.
			return new Shared.SharpGrid.Value() { V = Picture };
		}

		protected internal override void SetData(Shared.SharpGrid.Value data, Shared.ValueVersion version)
		{
			// A null value clears the picture; the final line sets Text again in any case.
			if (data.IsNull())
			{
				this.Text = "(null)";
                Picture = null;
			}

			else if (data.V is System.Drawing.Image)
			{
                Picture = (System.Drawing.Image)data.V;
			}

			else if (data.V is byte[])
			{
				// A byte array is first read from offset 78 and otherwise as a whole.
				byte[] bytes = (byte[])data.V;
				this.Picture = bytesToImageBmp(bytes);
				if (this.Picture == null)
				   this.Picture = bytesToImageGraphic(bytes);
			}

			else 
				this.Picture = null;

			// The cell shows "(image)" or "(null)" as its text, never a file name.
			this.Text = Picture == null? "(null)":"(image)";
		}

		protected override bool WillProcessKey(Keys keyData)
		{
			// True means this editor keeps the key; false leaves it to the hosting grid.
			bool handled = true;
			
			switch(keyData)
			{
				case Keys.F4:
				case Keys.Down|Keys.Alt:
					handled = false;
					break;
					
				case Keys.Left:
				case Keys.Up:
				case Keys.Right:
				case Keys.Down:
					// Arrow keys close the drop-down and go to the grid, so the user can move
					// between cells.
					CloseDropDown();
					handled = false;
					break;
				
				case Keys.PageDown:
				case Keys.PageUp:
					handled = false;
					break;

				case Keys.Tab:
					handled = false;
					break;
				
				case Keys.Enter:
					// The open state is read before CloseDropDown, so Enter is kept only when it
					// closed an open drop-down.
					handled = IsDropDownOpened;
					CloseDropDown();
					break;

				case Keys.Escape:
					CloseDropDown();
					handled = false;
					break;

				case Keys.BrowserBack:
				case Keys.BrowserForward:
					handled = false;
					break;

				case Keys.Clear:
				case Keys.Home:
				case Keys.End:
				case Keys.Delete:
					// Clear, Home, End and Delete are kept by the editor with no other action.
					break;

				default:
					handled = base.WillProcessKey(keyData);
					break;
			}

			return handled;
		}

		#endregion

		#region Implementation
		//Properties
		public override System.Drawing.Size DropDownSize
		{
			get
			{
				return base.DropDownSize;
			}
			set
			{
				base.DropDownSize=value;
				// While open, the live window is resized too, so a new Picture resizes the visible
				// drop-down at once.
				if (IsDropDownOpened == true)
				{
					this.DropDownWindow.Size = value;
				}
			}
		}

#endregion

		#region Variables
		private System.Drawing.Image m_picture = null;
		/// <summary>
		/// Holds the current popup, or null once it is disposed; OnMouseUp and ProcessDialogKey use
		/// it to set capture.
		/// </summary>
		private ResizableDropDown m_picturePopup = null;
		private DropDownButtonBar m_buttons;
		#endregion 
	}
	#region EventArgs
	public class PictureComboEventArgs : System.EventArgs
	{
		string m_fileName = string.Empty;
		public PictureComboEventArgs(string fileName)
		{
			m_fileName = fileName;
		}

		public override string ToString()
		{
			return m_fileName;
		}

		public string FileName
		{
			get{return m_fileName;}
		}
	}

	/// <summary>
	/// Load raises this before opening a file; a handler can set Cancel to stop the load.
	/// </summary>
	public class PictureComboCancelEventArgs : PictureComboEventArgs
	{
		bool m_cancel;
		public PictureComboCancelEventArgs(string fileName, bool cancel):base(fileName)
		{
			m_cancel = cancel;
		}

		public bool Cancel
		{
			get{return m_cancel;}
			set{m_cancel=value;}
		}
	}
#endregion
#region PictureCombo buttons
	/// <summary>
	/// Holds the drop-down's four buttons, tracks hover and press state, draws them with a renderer
	/// chosen by flat style, and reports clicks by caption.
	/// </summary>
	internal class DropDownButtonBar
	{
		#region Events
		public event EventHandler Invalidate;
		public event EventHandler ItemClicked;

		protected void OnInvalidate(EventArgs e)
		{
			if (Invalidate != null)
				Invalidate(this, e);
		}

		protected void OnItemClicked(EventArgs e)
		{
			if (ItemClicked != null)
				ItemClicked(this, e);
		}
		#endregion
	
		#region Infrastructure
		private ITextBackgroundRenderer m_visualizer;
		private UiSimpleControlStyles m_styles;
		
		private UiControlBase m_control;
		public DropDownButtonBar(UiControlBase control, UiSimpleControlStyles buttonStyles)
		{
			m_control = control;
            // When the system control colour has red, green and blue all below 10, the third icon
            // is replaced with the deleteWhite resource.
            if (SystemColors.Control.R < 10)
            {
                if (SystemColors.Control.G < 10)
                {
                    if (SystemColors.Control.B < 10)
                    {
                        icons[2] = "Resources.deleteWhite.ico";
                    }
                }
            }
			m_styles = buttonStyles;
			BuildItems(m_control.GetEffectiveFlatStyle());
		}
		#endregion

		#region Drawing and handling
		private void BuildItems(UiFlatStyle flatStyle)
		{
			// The order here sets both the layout order and the icon index used in DrawButtons,
			// and these captions are the strings OnPopupItemClicked switches on.
			m_items.AddPage("Open");
			m_items.AddPage("Save");
			m_items.AddPage("Delete");
			m_items.AddPage("Close");

			switch(flatStyle)
			{
				case UiFlatStyle.Standard: m_visualizer =  new ThemedButtonDrawer(); break;
				case UiFlatStyle.System	: m_visualizer =  new FlatButtonDrawer();	break;
				case UiFlatStyle.Popup  : m_visualizer =  new StandardButtonDrawer();	break;
				case UiFlatStyle.Flat	: m_visualizer =  new ThemedButtonPainter();		break;
				case UiFlatStyle.Office2003: m_visualizer =  new FlatButtonPainter(); break;
				default: m_visualizer =  new ButtonBasePainter(); break;
			}

		}		
		public void LayoutButtons(System.Drawing.Rectangle rc)
		{
			// Each button gets a quarter of the width plus a 2-pixel gap. The last button is then
			// placed again at the previous step plus 2 and widened by the remainder. For a width
			// of 98, buttons are 24 wide at x 2, 28, 54 and 80, and the last one moves to x=82
			// with width 26.
			System.Drawing.Size itemSize = new Size(rc.Width / 4, rc.Height);
			int x = rc.X;
			foreach(TabPage btn in m_items)
			{
				btn.Bounds = new Rectangle(new Point(x, rc.Top), itemSize);
				x += itemSize.Width+2;
			}
			x -= itemSize.Width;
			m_items[m_items.Count-1].Bounds = new Rectangle(new Point(x, rc.Top), new Size(itemSize.Width += rc.Width%4, itemSize.Height));
		}

		public void HoverButtons(MouseEventArgs e)
		{
			foreach(TabPage btn in m_items)
			{
				if (btn.Bounds.Contains(e.X, e.Y))
				{
				    // An invalidate is raised only when a button's hover state changes, not on
				    // every mouse move.
				    if (!btn.IsHovered)
					{
                        btn.IsHovered = true;
						OnInvalidate(System.EventArgs.Empty);
					}
				}
				else
				{
					if(btn.IsHovered) 
					{
						btn.IsHovered = false;
						OnInvalidate(System.EventArgs.Empty);
					}
				}
			}
		}
		
		public void PressButton(MouseEventArgs e)
		{
			foreach(TabPage btn in m_items)
			{
				if(btn.Bounds.Contains(e.X, e.Y))
				{
					// Only the first button under the cursor is recorded as pressed.
					m_down = btn;
					OnInvalidate(System.EventArgs.Empty);
					break;
				}
			}
		}

		public void ReleaseButton(MouseEventArgs e)
		{
			
			// The click is reported on release for the button pressed earlier, even if the cursor
			// has moved off it.
			if(m_down!=null)
			{
				OnItemClicked(new ButtonClickEventArgs(m_down.Caption));
				m_down=null;
				OnInvalidate(System.EventArgs.Empty);
			}	
		}

		public void DrawButtons(Graphics g, Font fnt)
		{
			try
			{
				StringFormat sf = new StringFormat(StringFormatFlags.NoWrap);
				sf.Alignment=StringAlignment.Center;
				sf.LineAlignment=StringAlignment.Center;
				UiControlStyle buttonStyle = new UiControlStyle();
				buttonStyle.CopyFrom(m_styles.BackgroundStyle);
				buttonStyle.Normal.ImageAlignment = Shared.ImageAlignment.MiddleCenter;
				int i = 0;
				DrawState state;
				UiStyle style;
				foreach(TabPage btn in m_items)
				{
					state = btn.IsHovered ? DrawState.Hot : DrawState.Normal;
					// A pressed button is drawn in the Focused state, which overrides hover.
					if (m_down == btn)
						state = DrawState.Focused;
					style = ButtonPainter.GetControlStyle(buttonStyle, state, m_control, false);
					// Icons are loaded as embedded resources next to this type and matched to
					// buttons by position.
					style.Image = new Bitmap(GetType(), icons[i]);
					style.ImageAlignment = Shared.ImageAlignment.MiddleCenter;
					m_visualizer.DrawBackground(g,btn.Bounds,"",style,state);
					ButtonPainter.DisposeStyle(style);
					i++;
				}
				buttonStyle.Dispose();
			}
			catch(Exception error)
			{
				throw error;
			}
		}
		#endregion Drawing
		TabPage m_down=null;
		TabPageCollection m_items = new TabPageCollection();

		/// <summary>
		/// Resource names are used in the same order as the captions added in BuildItems.
		/// </summary>
		string[] icons = new string[] {"Resources.Open.ico","Resources.Save.ico", "Resources.delete.ico", "Resources.close.ico"};	

		private class ButtonClickEventArgs : EventArgs
		{
			private string m_key = "";
			public ButtonClickEventArgs(string key)
			{
				m_key = key;
			}

			public override string ToString()
			{
				return m_key;
			}
		}
	}
#endregion
}
