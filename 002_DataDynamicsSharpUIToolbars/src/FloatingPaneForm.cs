namespace DataDynamics.SharpUI.Toolbars {	
	#region Using

	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	#endregion

	/// <summary>
	/// A window class for the floating panes.
	/// </summary>
	/// <remarks>
	/// When a pane is floated, this form hosts it.
	/// </remarks>
	internal class FloatingPaneForm : Form
	{
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FloatingPaneForm"/> class.
        /// </summary>
        /// <param name="pane"></param>
        public FloatingPaneForm(Pane pane)
        {
			InitializeComponent();

			this.floatingPane = pane;			
			this.ShowInTaskbar = false;

			FormBorderStyle = FormBorderStyle.SizableToolWindow;
			StartPosition = FormStartPosition.Manual;

            // With no selection, the caption falls back to the pane name. Otherwise the caption
            // shows the selected window, and the close box appears only if that window can be
            // hidden.
            if (pane.SelectedToolWindow == null)
            {
                this.Text = pane.Name;
            }
            else
            {
				this.Text = floatingPane.SelectedToolWindow.Text;
				ControlBox = floatingPane.SelectedToolWindow.AllowHide;
            }

			BackColor = pane.BackColor;

			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.UserMouse, true);
			SetStyle(ControlStyles.UserPaint, true);

            RightToLeft = floatingPane.UiToolbarManager.RightToLeft;

			// Gives the pane a link back to this form before it is reparented, so the pane's code
			// can reach its floating host.
			floatingPane.FloatToolWindow = this;
			if (floatingPane != null)
			{
				// Add the pane as a Panel, if the window just has a single pane
				floatingPane.Parent = this;
				floatingPane.SelectedIndexChanged += new ToolbarManagerEventHandler(this.Pane_SelectedIndexChanged);
			}
        }

        #endregion

        #region Variables

        private const int	borderPadding = 2;
		private const int	dragHandleHeight = 6;
		private const int	borderSize = 3;

        private Pane		floatingPane;				//the pane to show
    	private Container	components = null;	//the container for components

		private	bool		isDragging		= false;		// Set to true when the form is being dragged.
		private	bool		dockOnActivate	= false;		// Set when the window has been hidden.
        #endregion

		#region Event Handlers
		private void Pane_SelectedIndexChanged(object sender, ToolbarManagerEventArgs e)
		{
			// Keeps the close box in step with the newly selected window. This assumes a selection
			// exists whenever the event is raised.
			ControlBox = floatingPane.SelectedToolWindow.AllowHide;
		}

		#region Dock Activate
		private void HideWindow()
		{
			floatingPane.PaneManager.DockPane(floatingPane);
			// Closing the form after this flag is set neither disposes the pane nor docks it.
			dockOnActivate = true;		
			Visible = false;
		}

		private void ShowWindow()
		{
			floatingPane.PaneManager.ShowPaneMenu(floatingPane, Point.Empty);

		}
		#endregion

		protected override void OnClosed(EventArgs e)
		{
			// A close by the user, not during a drag or a hide, hides every tool window and
			// disposes the pane. A close during a drag hands the pane back to the manager.
			if (isDragging == false && dockOnActivate == false)
			{
				// Walks backwards, because hiding a window can remove it from the collection.
				for (int i = floatingPane.ToolWindowCount - 1; i >= 0; i--)
				{
					floatingPane.ToolWindows[i].Visible = false;
				}

				this.floatingPane.Dispose();
				this.floatingPane = null;
			}
			else if (isDragging == true)
			{
				floatingPane.PaneManager.SetDragCapture(true, floatingPane);
			}
			base.OnClosed(e);
		}
		#endregion

		#region Form overrides

		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);

			if (Size.IsEmpty)
			{
				return;
			}

			// The pane's minimum size also sets the smallest size of the form.
			if (this.Width < floatingPane.MinSize.Width)
			{
					this.Width = floatingPane.MinSize.Width;
			}

			if (this.Height < floatingPane.MinSize.Height)
			{
					this.Height = floatingPane.MinSize.Height;
			}

			if (floatingPane != null)
			{
				floatingPane.Size = ClientSize;
				
				// Records the size only when it changed, so unchanged resizes do not raise a
				// property update.
				if (floatingPane.FloatingSize.Equals(ClientSize) == false)
				{
					floatingPane.FloatingSize = ClientSize;
				}
	   
				floatingPane.Invalidate();
			}
		}
		
		private void UpdateMouseGrabOffset()
		{
			// Calculate the grab offset
			Point ptMouse = Control.MousePosition;

			// Find the target mouse point in terms of control coordinates
			Point ptOffset = Point.Empty;
			ptOffset.Y	= ptMouse.Y - Location.Y;
			ptOffset.X	= ptMouse.X - Location.X;

			// Set the grab offset given that we have to compensate for the offset in control
			// dimensions
			floatingPane.GrabOffset = new SizeF(Convert.ToSingle(ptOffset.X) / Convert.ToSingle(floatingPane.FloatingSize.Width),
				Convert.ToSingle(ptOffset.Y) / Convert.ToSingle(floatingPane.FloatingSize.Height));

			// DoEvents lets pending messages finish before the manager takes over the drag.
			Application.DoEvents();

			if (Control.MouseButtons != MouseButtons.None) // a click already let go drags nothing
				floatingPane.PaneManager.BeginPaneDrag(floatingPane);
			isDragging = false;
		}

		protected override void OnLocationChanged(EventArgs e)
		{
			// The first move during a drag passes control to the manager's docking drag, and the
			// stored float location is left unchanged.
			if (isDragging)
			{
				isDragging = false;
				Point ptMouse = Control.MousePosition;
				Point ptClient = PointToClient(ptMouse);
				floatingPane.PaneManager.BeginPaneDrag(floatingPane);
				floatingPane.PaneManager.HandlePaneMouseMove(ptClient, floatingPane);
				return;
			}

			floatingPane.FloatLocation = Location;
		}

		#endregion

		#region Form Initialization
        #region RepaintFrame
        internal void RepaintFrame() {
            Message m = Message.Create(this.Handle, 0x0085, (IntPtr)1, IntPtr.Zero); // WM_NCPAINT
            DefWndProc(ref m);
            Refresh();
        }
        #endregion
        
        #region WndProc
        protected override void WndProc(ref Message msg)
		{			
			// With alpha docking off, or at design time, the manager drives the drag. The move is
			// reported as handled, so Windows does not move the form as well.
			if (msg.Msg == 0x0216) // WM_MOVING
			{
				isDragging = true;
				// Check the style of the docking operation
				if (!floatingPane.UiToolbarManager.ToolWindowOptions.EnableAlphaDocking || floatingPane.UiToolbarManager.DesignTimeMode == true)
				{
                    UpdateMouseGrabOffset();

					// Don't let the default proc take over
					msg.Result = (IntPtr)1;
					return;
				}
			}
			
			if (msg.Msg == NativeConstants.WmMouseActivate)
			{
				// 3 activates the window and discards the click, so a click that only activates
				// the form does not also act on it.
				msg.Result = (IntPtr)3; // Activate and Discard Mouse Messsage
				return;
			}
			
			// Double-clicking the caption hides the form and docks the pane again.
			if (msg.Msg == 0x00a3)	// WM_NCLBUTTONDBLCLK:
			{
				HideWindow();
				return;
			}

			if (msg.Msg == NativeConstants.WmNcLButtonDown)
			{
				// 2 is the caption hit test (on Mono the close box's too, which is left to close).
				// Except in the WindowsXP style, the manager runs the drag instead of the normal
				// window move.
				if (((int)msg.WParam) == 2 && PointToClient(MousePosition).X < ClientSize.Width - SystemInformation.ToolWindowCaptionButtonSize.Width) // dragging by the title bar
				{
					if (floatingPane.UiToolbarManager.ToolbarStyle != ToolbarStyles.WindowsXP)
					{
						UpdateMouseGrabOffset();
						
						msg.Result = (IntPtr)0;
						return;
					}
				}
			}

			// Right-clicks on the frame are swallowed, so the system menu never opens.
			if (msg.Msg == NativeConstants.WmNcRButtonDown)
			{
				msg.Result = (IntPtr)0;
				return;
			}

			if (msg.Msg == NativeConstants.WmNcRButtonUp)
			{
				ShowWindow();
				msg.Result = (IntPtr)0;
				return;
			}

			base.WndProc(ref msg);
		}
		#endregion

		#region Dispose
		protected override void Dispose(bool disposing)
		{
			if (floatingPane != null)
			{
				floatingPane.SelectedIndexChanged -= new ToolbarManagerEventHandler(this.Pane_SelectedIndexChanged);
			}
			
			base.Dispose (disposing);
		}
		#endregion
		#endregion

		#region CreateParams
		protected override CreateParams CreateParams
		{
			get
			{
				System.Windows.Forms.CreateParams cp = base.CreateParams;
				// This replaces all class styles with CS_DBLCLKS, which caption double-clicks
				// need.
				cp.ClassStyle = 0x00000008; /* CS_DBLCLKS */
				return cp;
			}
        }
        #endregion
		
		#region OnPaint and Mouse-Events
		protected override void OnMouseUp(MouseEventArgs e)
		{	
			base.OnMouseUp (e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);
		}

		protected override void OnPaint(PaintEventArgs p)
		{
            // The frame repaints the hosted pane with it, so the tabs stay in step with the frame.
            this.floatingPane.Invalidate();
            base.OnPaint(p);
		}        
		#endregion
		
		#region Designer generated code
		private void InitializeComponent() {
			this.components = new Container();
		}
		#endregion
    }
}
