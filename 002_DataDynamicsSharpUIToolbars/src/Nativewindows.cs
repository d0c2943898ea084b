/*
 * Watches the Windows messages of the toolbar host window and of the MDI client area and turns
 * them into calls on the BandLayoutManager and PaneDockManager. PaneWindow ends menu mode and pane
 * activation on cancel mode, deactivation and clicks, and hides floating bands when the
 * application loses activation. It also answers move, resize and hit-test messages itself while
 * the customization form is visible, and refreshes the menubar's caption buttons when a maximized
 * MDI child changes. MdiClientWindow handles the MDI menu messages itself so child bands are
 * merged into the menubar. Under Mono, messages are not handed on to the base window procedure.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Runtime.InteropServices;
	#region PaneWindow
	/// <summary>
	/// Native window that listens to the messages of the window hosting the toolbars.
	/// </summary>
	internal class PaneWindow :
		System.Windows.Forms.NativeWindow
	{
		public PaneWindow( 
			BandLayoutManager layoutMgr,
			PaneDockManager paneMgr)
		{
			layoutManager = layoutMgr;
			dockWinMgr = paneMgr;
		}

		#region Message Handling
		/// <summary>
		/// Branches that return early keep the message from the base window procedure; all others
		/// fall through to the shared call at the end.
		/// </summary>
		protected override void WndProc(ref System.Windows.Forms.Message msg)
		{
			// Leaves menu mode and keyboard navigation, drops the active pane and clears any
			// pending rebuild.
			if(msg.Msg == WM_CANCELMODE)
			{
				if(layoutManager != null)
				{
					layoutManager.ExitMenuMode();
					layoutManager.LeaveNavigation();
				}
				if(dockWinMgr != null)
				{
					if(dockWinMgr.ActivePane != null)
					{
						dockWinMgr.ActivePane = null;
					}
					dockWinMgr.rebuildPending = false;
				}
			}
			else if(msg.Msg == WM_NCACTIVATE)
			{
				// A zero WParam means the frame is being drawn inactive, that is, the window is
				// losing activation.
				bool active = msg.WParam.ToInt32() != 0;
				if(!active)
				{
					// Deactivation
					if(dockWinMgr != null)
					{
						if(dockWinMgr.ActivePane != null)
							dockWinMgr.ActivePane.Invalidate();
						dockWinMgr.rebuildPending = false;
					}
					if(layoutManager != null && !layoutManager.isInitialized)
						layoutManager.UpdateHoverState();
					// Tracking is switched off only when the host is itself the top-level window,
					// and switched back on whenever the frame is activated.
					if(layoutManager.Host.TopLevelControl == layoutManager.Host)
						layoutManager.IsTrackingEnabled = false;
				}
				else
				{
					layoutManager.IsTrackingEnabled = true;
				}
			}
			else if(msg.Msg == WM_ACTIVATEAPP)
			{
				// A zero WParam means a window of another application is being activated.
				if(msg.WParam.ToInt32() == 0)
				{
					layoutManager.HideFloatingBands();
				}
			}
			else if(msg.Msg == WM_LBUTTONDOWN)
			{
				if(dockWinMgr != null && dockWinMgr.ActivePane != null)
				{
					dockWinMgr.ActivePane = null;
				}
				// While capture is active, a click on the host is passed on as a mouse down with
				// null bands and empty points.
				if(layoutManager != null && layoutManager.isCaptureActive)
					layoutManager.ProcessBandMouseDown(null, System.Drawing.Point.Empty, null, System.Drawing.Point.Empty, true);
			}
			else if(msg.Msg == WM_PAINT)
			{
				// Returns here so WM_PAINT never reaches the shared call at the end; under Mono it
				// is not handed on at all.
				if(!onMono)
					base.WndProc(ref msg);
				return;
			}
			else if(msg.Msg == WM_WINDOWPOSCHANGING)
			{
				// Answering 1 without handing the message on skips the host's default handling
				// while the customization form is visible.
				if(this.layoutManager != null && this.layoutManager.ToolbarManager != null && this.layoutManager.ToolbarManager.CustomizationForm != null &&
					this.layoutManager.ToolbarManager.CustomizationForm.Visible)
				{
					msg.Result = new System.IntPtr(1);
					return;
				}

			}
			else if(msg.Msg == WM_WINDOWPOSCHANGED)
			{
				if(this.layoutManager != null && this.layoutManager.ToolbarManager != null && this.layoutManager.ToolbarManager.CustomizationForm != null &&
					this.layoutManager.ToolbarManager.CustomizationForm.Visible)
				{
					msg.Result = new System.IntPtr(1);
					return;
				}
				if(layoutManager.Host is System.Windows.Forms.Form)
				{
					System.Windows.Forms.Form ownerForm = layoutManager.Host as System.Windows.Forms.Form;
					if(ownerForm.IsMdiContainer)
					{
						// The WINDOWPOS data is read from LParam, so the field order of
						// WindowPosData must match the native layout. Mono's driver sends the
						// message without it.
						WindowPosData pos = msg.LParam == IntPtr.Zero ? new WindowPosData() : (WindowPosData) msg.GetLParam(typeof(WindowPosData));
						if(~(pos.flags & SWP_FRAMECHANGED) != 0u)
						{
							System.Windows.Forms.Form activeChild = ownerForm.ActiveMdiChild;
							int visibility = 0;
							// Buttons are counted only for a maximized active child, and any other
							// case gives 0. The menubar is redrawn only when the value changes, so
							// repeated moves cost nothing.
							if(activeChild != null && activeChild.WindowState == System.Windows.Forms.FormWindowState.Maximized)
							{
								if(activeChild.MaximizeBox)
									visibility |= 2;
								if(activeChild.MinimizeBox)
									visibility |= 4;
								if(activeChild.ControlBox)
									visibility |= 9;
							}
							if(visibility != layoutManager.MenuVisibility)
							{
								layoutManager.MenuVisibility = visibility;
								layoutManager.RefreshMenubar();
							}
						}
					}
					// Set for any Form host; outside Mono the message is still handed to the base
					// procedure below.
					msg.Result = new System.IntPtr(1);
				}
			}
			else if(msg.Msg == WM_PARENTNOTIFY)
			{
				// The low word of WParam holds the child's event code.
				int flags = msg.WParam.ToInt32() & 0xFFFF;
				switch(flags)
				{
					case WM_LBUTTONDOWN:
					case WM_RBUTTONDOWN:
					case WM_MBUTTONDOWN:
					{
						// x is the low word of LParam. When its top bit is set, it is flipped and
						// negated: 0xFFF0 becomes 0x000F and then -15.
						int x = (msg.LParam.ToInt32() & 0xFFFF);
						if((x & 0x8000) > 0)
						{
							x = x ^ 0xFFFF;
							x = x * -1;
						}
						// The arithmetic shift keeps the sign of the high word, so y can be
						// negative.
						int y = (msg.LParam.ToInt32() >> 16);
						System.Drawing.Point nccXYPos = System.Drawing.Point.Empty;
						nccXYPos.X = x;
						nccXYPos.Y = y;
						dockWinMgr.SetActivePaneAt(nccXYPos);
						break;
					}
				}
			}
			else if(msg.Msg == WM_NCHITTEST)
			{
				if (this.layoutManager != null && this.layoutManager.ToolbarManager != null && this.layoutManager.ToolbarManager.CustomizationForm != null &&
					this.layoutManager.ToolbarManager.CustomizationForm.Visible)
				{
					msg.Result = new System.IntPtr(1);
					return;
				}
			}
			// On Mono each NativeWindow of a handle gets the message after the host's own window has
			// handled it: handing it on would handle it twice (a second WM_NCCALCSIZE takes the frame
			// off the host's client area again).
			if(!onMono)
				base.WndProc(ref msg);
		}

		/// <summary>
		/// Detected once per process by looking for the Mono.Runtime type.
		/// </summary>
		private static readonly bool onMono = Type.GetType("Mono.Runtime") != null;
		#endregion Message Handling

		#region Constants
		private const int WM_PAINT = 0x000F;
		private const int WM_ACTIVATEAPP = 0x001C;
		private const int WM_CANCELMODE = 0x001F;
		private const int WM_WINDOWPOSCHANGING = 0x0046;
		private const int WM_WINDOWPOSCHANGED = 0x0047;
		private const int WM_NCHITTEST = 0x0084;
		private const int WM_NCACTIVATE = 0x0086;
		private const int WM_LBUTTONDOWN = 0x0201;
		private const int WM_RBUTTONDOWN = 0x0204;
		private const int WM_MBUTTONDOWN = 0x0207;
		private const int WM_PARENTNOTIFY = 0x0210;
		private const uint SWP_FRAMECHANGED = 0x0020;
		#endregion Constants

		#region Structures
		[StructLayout(LayoutKind.Sequential)]
		private struct WindowPosData
		{
			public IntPtr hwnd;
			public IntPtr hwndInsertAfter;
			public int x;
			public int y;
			public int cx;
			public int cy;
			public uint flags;
		}
		#endregion Structures

		#region Member Variables
		private BandLayoutManager layoutManager;
		private PaneDockManager dockWinMgr;
		#endregion Member Variables
	}
	#endregion PaneWindow

	#region MdiClientWindow
	/// <summary>
	/// Native window that listens to the messages of the MDI client area.
	/// </summary>
	internal class MdiClientWindow : 
		System.Windows.Forms.NativeWindow
	{
		public MdiClientWindow(BandLayoutManager layoutMgr)
		{
			layoutManager = layoutMgr;
		}

		#region Message Handling
		protected override void WndProc(ref Message msg) 
		{
			// Merges child bands unless the manager is an EzMdiContainer. Returning 0 without the
			// base call stops the default MDI window-menu replacement.
			if(msg.Msg == WM_MDISETMENU) 
			{
				if(!
					layoutManager.ToolbarManager.EzMdiContainer)
					layoutManager.MergeMdiChildBands();	
				
				msg.Result = System.IntPtr.Zero;
				return;
			}
			else if(msg.Msg == WM_MDIREFRESHMENU) 
			{
				// Swallowed as well, so the MDI client never rebuilds a window menu.
				msg.Result = System.IntPtr.Zero;
				return;
			}

			base.WndProc(ref msg);
		}
		#endregion Message Handling

		private const int WM_MDISETMENU = 0x0230;
		private const int WM_MDIREFRESHMENU = 0x0234;

		private BandLayoutManager layoutManager;
	}
	#endregion MdiClientWindow
}
