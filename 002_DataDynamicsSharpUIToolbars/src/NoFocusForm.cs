/*
 * Borderless popup form, kept off the taskbar, that shows and takes mouse input without being
 * activated or taking keyboard focus. The constructor sets control styles after designer setup,
 * WndProc drops the set-focus message and answers mouse activation with no-activate, Visible shows
 * the window through a no-activate show call, and WM_PRINT requests are painted through OnPaint.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	public class NoFocusForm : Form
	{
		private const int MaNoActivate = 3;
		private const uint SwShowNoActivate = 8;

		private Container components = null;

		public NoFocusForm()
		{
			InitializeComponent();

			// These run after InitializeComponent, so the border style set below replaces the
			// designer's FixedSingle.
			SetStyle(ControlStyles.Selectable, false);
			SetStyle(ControlStyles.StandardClick, true);
			SetStyle(ControlStyles.StandardDoubleClick, true);
			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.UserMouse, true);
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            
			this.FormBorderStyle = FormBorderStyle.None;
			this.StartPosition = FormStartPosition.Manual;
			this.ShowInTaskbar = false;			
		}
		protected override void WndProc(ref Message msg) 
		{
			// 7 equals NativeConstants.WmSetFocus; returning before base.WndProc means the form
			// never handles gaining focus.
			if (msg.Msg == 7)
			{
				return;
			}
			if (msg.Msg == NativeConstants.WmMouseActivate)
			{
				// Answering with MaNoActivate keeps a click from activating the form while the
				// click message itself still arrives.
				msg.Result = (IntPtr) MaNoActivate;
				return;
			}
			if (msg.Msg == NativeConstants.WmPrint && msg.WParam != IntPtr.Zero)
			{
				Graphics g = null;
				try
				{
					// WParam carries the target device context; after OnPaint draws into it, the
					// message still goes on to base.WndProc.
					g = Graphics.FromHdc(msg.WParam);
					this.OnPaint(new PaintEventArgs(g, ClientRectangle));
				}
				finally 
				{
					if (g!=null)
					{
						g.Dispose();
					}
				}
			}
			base.WndProc (ref msg);
		}

		protected override CreateParams CreateParams 
		{
			get
			{
				CreateParams param = base.CreateParams;

				param.ClassStyle = 0x0001 | 0x0002 | 0x0008 | 0x0800;
				param.Style |= unchecked((int)0x80000000); // WS_POPUP, as the combo list: no window manager sizes or activates it

				return param;
			}
		}
		public new bool Visible
		{
			get { return base.Visible; }
			set
			{
				// Showing goes through ShowWindow with SwShowNoActivate instead of base.Visible,
				// so the form appears without activation; hiding takes the normal path.
				if ( value )
					User32.ShowWindow(Handle,SwShowNoActivate);
				else
					base.Visible = false;
			}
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// NoFocusForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "NoFocusForm";
			this.Text = "NoFocusForm";

		}
		#endregion
	}
}
