using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input
{
	internal class DropDownWindowBase : Form, IMessageFilter
	{
		private Container components = null;
		private UiComboBase hostingControl = null;
		private int height = 80;
		private int width = 0;
		private DropDownPosition _dropDirection = DropDownPosition.Below;

		/// <summary>
		/// When true, Open trims the popup's size to keep it inside the combined working area.
		/// </summary>
		protected bool constrainToScreen = false;
		protected bool showOnOpen = false;

		internal enum DropDownPosition
		{
			Below,
			Above
		}

		public DropDownWindowBase(UiComboBase hostControl)
		{
			this.hostingControl = hostControl;
			InitializeComponent();
		}

		/// <summary>
		/// The finalizer passes false, so components are left alone and the host's DropDownWindow
		/// link is not cleared.
		/// </summary>
		~DropDownWindowBase()
		{
			Dispose(false);
		}

		private void InitializeComponent()
		{
			this.FormBorderStyle = FormBorderStyle.None;
			this.ControlBox = false;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DropDownWindowBase";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.Manual;
			this.SetStyle(ControlStyles.Selectable, false);
			this.SetStyle(ControlStyles.StandardClick, true);
			this.SetStyle(ControlStyles.StandardDoubleClick, true);
			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.UserMouse, true);
			this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			Form parentForm = FormHelper.GetParentForm(hostingControl);
			if (parentForm != null)
			{
				this.Owner = parentForm;
				if (parentForm.TopMost)
				{
					this.TopMost = true;
				}
			}
		}

		#region Properties

		public DropDownPosition Position
		{
			get { return this._dropDirection; }
		}

		internal void SetSuspended(bool enable)
		{

		}

		public UiComboBase HostControl
		{
			get { return this.hostingControl; }
		}

		#endregion // Properties

		#region Methods

		public virtual void Open()
		{
			this.Open(this.hostingControl.Width, this.height);
		}

		public virtual void Open(Size size)
		{
			Open(size.Width, size.Height);
		}

		/// <summary>
		/// Does nothing if there is no host or the host has no parent, because screen placement
		/// needs the host on a form.
		/// </summary>
		public virtual void Open(int width, int height)
		{
			if (this.hostingControl == null || this.hostingControl.Parent == null)
			{
				return;
			}
			this.height = height;
			this.width = width;

			Point parentFormRelativeLocation = new Point(0, 0);
			parentFormRelativeLocation = this.hostingControl.PointToScreen(parentFormRelativeLocation);
			Rectangle ctrlRectScreen = new Rectangle(parentFormRelativeLocation, this.hostingControl.Size);
			Point defaultControlLowerLeftCornerScreen = new Point(
				ctrlRectScreen.X,
				ctrlRectScreen.Y + this.hostingControl.Height);

			Rectangle proposedFormRect = new Rectangle(defaultControlLowerLeftCornerScreen,
				new Size(this.width, this.height));

			Screen[] screens = Screen.AllScreens;
			Rectangle screenRect = Screen.PrimaryScreen.WorkingArea;
			bool rightAlign = (ButtonPainter.GetEffectiveRightToLeft(this.hostingControl) == RightToLeft.No) ?
				(this.hostingControl.DropDownAlignment == LeftRightAlignment.Right) :
				(this.hostingControl.DropDownAlignment == LeftRightAlignment.Left);

			// Right alignment, reversed under right-to-left layout, lines the popup's right edge
			// up with the control's right edge.
			if (rightAlign && ctrlRectScreen.Width != proposedFormRect.Width)
			{
				proposedFormRect.X = ctrlRectScreen.Right - proposedFormRect.Width;
			}

			// Normal drop behavior is downward
			this._dropDirection = DropDownPosition.Below;

			Form parentForm = FormHelper.GetParentForm(this.hostingControl);
			if (parentForm != null)
			{
				parentForm.Refresh();
			}

			// Grows the primary working area so its right and bottom reach the furthest screen
			// edge; width and height are set to edge coordinates, which holds exactly only when
			// the primary area starts at 0.
			for (int i = 0; i <= screens.GetUpperBound(0); i++)
			{
				if (screenRect.Bottom < screens[i].WorkingArea.Bottom)
				{
					screenRect.Height = screens[i].WorkingArea.Bottom;
				}
				if (screenRect.Right < screens[i].WorkingArea.Right)
				{
					screenRect.Width = screens[i].WorkingArea.Right;
				}
			}
			//drop up behavior, align form with top of control instead of bottom.
			if (proposedFormRect.Bottom > screenRect.Bottom)
			{
				// Moves above only if the popup fits wholly above the control; otherwise it stays
				// below and may run off screen. Example: control at Y=700, height 20, popup 200:
				// top becomes 720-200-20=500.
				if (proposedFormRect.Y - proposedFormRect.Height - this.hostingControl.Height > 0)
				{
					proposedFormRect.Y = proposedFormRect.Y - proposedFormRect.Height - this.hostingControl.Height;
					this._dropDirection = DropDownPosition.Above;
				}
			}

			if (this.constrainToScreen)
			{
				if (proposedFormRect.Top < 0)
				{
					proposedFormRect.Height += proposedFormRect.Top;
					proposedFormRect.Y = 0;
				}
				if (proposedFormRect.Right > screenRect.Right)
				{
					proposedFormRect.Width = screenRect.Right - proposedFormRect.Left;
				}
				if (proposedFormRect.Bottom > screenRect.Bottom)
				{
					proposedFormRect.Height = screenRect.Bottom - proposedFormRect.Top;
				}
				// Trimmed size is kept so the OnLoad override applies it again when the form first
				// loads.
				this.width = proposedFormRect.Width;
				this.height = proposedFormRect.Height;
			}


			this.SetBounds(proposedFormRect.X, proposedFormRect.Y, proposedFormRect.Width, proposedFormRect.Height);

			try
			{
				SetSuspended(false);
				if (this.showOnOpen)
					this.Show();
				else
					this.IsShown = true;
			}
			catch (Exception ex)
			{
				throw ex;
			}
			finally
			{
				// Runs even if showing throws, so the host is still marked as opened.
				SetSuspended(true);
				if (this.TopMost)
				{
					Form topmostParentForm = FormHelper.GetParentForm(this.hostingControl);
					topmostParentForm.Invalidate(topmostParentForm.ClientRectangle);
				}
				this.hostingControl.IsDropDownOpened = true;
			}
		}

		protected virtual void CloseDropDown()
		{
		}
		#endregion // Methods

		protected override void OnLoad(EventArgs e)
		{
			this.Width = this.width;
			this.Height = this.height;
			base.OnLoad(e);
		}

		/// <summary>
		/// Process keys in certain cases so that we don't beep. If this method
		/// doesn't exist, we get programmatic keys and the window doesn't get
		/// done in, but in some cases we beep 'cause we ignore keys.
		/// </summary>
		/// <param name="keyData">Key being processed</param>
		/// <returns>True if key is processed, false otherwise</returns>
		protected override bool ProcessDialogKey(Keys keyData)
		{
			// The host gets each key first; when it reports false the key is treated as handled
			// here and not passed on.
			bool processChar = this.hostingControl.ProcessComboKey(keyData);

			//if handled there return true so that the keypress doesn't
			//get passed to the window manager for proceeesing.
			if (!processChar) return false;

			return base.ProcessDialogKey(keyData);
		}

		/// <summary>
		/// Override of CreateParams property so that the window class
		/// redraws on resize, accepts double clicks and saves the bits beneath it.
		/// </summary>
		protected override CreateParams CreateParams
		{
			get
			{
				const int CS_VREDRAW = 0x0001;
				const int CS_HREDRAW = 0x0002;
				const int CS_DBLCLKS = 0x0008;
				const int CS_SAVEBITS = 0x0800;
				CreateParams createParams = base.CreateParams;

				// Replaces every class style from the base instead of adding to it.
				createParams.ClassStyle = CS_VREDRAW | CS_HREDRAW | CS_DBLCLKS | CS_SAVEBITS;
				return createParams;
			}
		}

		/// <summary>
		/// Windows Message Processor
		/// </summary>
		/// <param name="m"></param>
		protected override void WndProc(ref Message m)
		{
			const int WM_SETFOCUS = 0x0007;
			const int WM_CLOSE = 0x0010;
			const int WM_ACTIVATEAPP = 0x001C;
			const int WM_MOUSEACTIVATE = 0x0021;
			const int MA_NOACTIVATE = 0x0003;

			// Dropping focus and answering mouse activation with no-activate keeps clicks in the
			// popup from taking focus from the host form.
			if (m.Msg == WM_SETFOCUS)
			{
				return;
			}

			if (m.Msg == WM_MOUSEACTIVATE)
			{
				m.Result = (IntPtr)MA_NOACTIVATE;
				return;
			}

			switch (m.Msg)
			{
				case WM_CLOSE:
					this.SetSuspended(true);
					base.WndProc(ref m);
					break;

				// Switching to another application triggers CloseDropDown before normal
				// processing.
				case WM_ACTIVATEAPP:
					this.CloseDropDown();
					base.WndProc(ref m);
					break;

				default:
					base.WndProc(ref m);
					break;
			}
		}

		#region Display
		/// <summary>
		/// The window is shown without taking the activation from the host's form.
		/// </summary>
		protected override bool ShowWithoutActivation
		{
			get { return true; }
		}

		/// <summary>
		/// Gets and sets whether the window is shown. Showing it does not
		/// activate it.
		/// </summary>
		public bool IsShown
		{
			get { return this.Visible; }
			set
			{
				// true to show without activating
				if (value == true)
				{
					// 8 is the show command that displays the window without activating it.
					WindowNativeMethods.ShowWindow(this.Handle, 8);
					return;
				}
				this.Visible = false;
			}
		}

		/// <summary>
		/// Windows deactivates a drop-down that its host focused when the user presses a mouse
		/// button elsewhere. Mono's Windows Forms activates no window that the program shows
		/// itself, so a drop-down that is not the active form learns of a press outside it here
		/// and raises Deactivate as Windows would. A press on the host is taken, so that it
		/// closes the drop-down and does not open it again.
		/// </summary>
		bool IMessageFilter.PreFilterMessage(ref Message m)
		{
			// The presses and double-clicks of the three buttons, WM_LBUTTONDOWN (0x0201) to
			// WM_MBUTTONDBLCLK (0x0209); every third message from 0x0202 is a release.
			if (m.Msg < 0x0201 || m.Msg > 0x0209 || (m.Msg - 0x0202) % 3 == 0 || !this.Visible || ActiveForm == this)
				return false;
			Control target = Control.FromHandle(m.HWnd);
			if (target == this || this.Contains(target))
				return false;
			this.OnDeactivate(EventArgs.Empty);
			return target == this.hostingControl;
		}

		/// <summary>
		/// Presses are watched while the window is shown.
		/// </summary>
		protected override void OnVisibleChanged(EventArgs e)
		{
			Application.RemoveMessageFilter(this);
			if (this.Visible)
				Application.AddMessageFilter(this);
			base.OnVisibleChanged(e);
		}
		#endregion // Display

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				Application.RemoveMessageFilter(this);
				if (components != null)
				{
					components.Dispose();
				}
				if (hostingControl != null)
				{
					// Clears the host's link back to this popup so the host does not hold a
					// disposed window.
					hostingControl.DropDownWindow = null;
					hostingControl = null;
				}
			}
			base.Dispose(disposing);
		}
	}
}
