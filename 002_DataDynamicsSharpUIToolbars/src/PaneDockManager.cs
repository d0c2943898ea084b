/*
 * Lays out and moves the panes of a UiToolbarManager inside a WinForms host. InitializeHost builds
 * four channels, which hold auto-hidden panes, and four side panels that fill the gaps around the
 * main pane (identity 0). RefreshDockLayout keeps dockBounds, clientAreaBounds and the pane places
 * in step with the band docks and channels. Docking, floating, auto-hiding and restoring all
 * rewrite the split layout through paneLayout, and DockPaneToSide and DockPaneWithEdges do the
 * geometry either for real (commit) or into a preview rectangle that leaves the pane unchanged.
 * The pane and channel mouse handlers share press, drag and splitter-tracking flags, so a mouse
 * down decides what the following moves and the mouse up do, and three 50 ms timers run hover
 * slide-in, hot caption buttons and the auto-hide of slid-out panes. An MDI container host has its
 * child forms re-hosted as tabs of a TabbedPane inside the main pane, and ReleaseResources undoes
 * this wiring.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	internal class PaneDockManager
	{
		/// <summary>
		/// Many layout methods read this without a null check, so InitializeHost, SetupMdiPane or
		/// the Layout setter must have set it first, from toolbarManager.Panes.Container.
		/// </summary>
		private ClientPaneLayout	paneLayout		= null;
			//	class implements dock panes.		
		private UiToolbarManager	toolbarManager	= null;
			//	parent UiToolbarManager.		
		private Control			hostControl		= null;
			//	base control.		
		private Rectangle			dockBounds		= Rectangle.Empty;
			//	control client rectangle(base control).		

		private Rectangle clientAreaBounds = Rectangle.Empty;
		/// <summary>
		/// Set when a mouse down lands on an inner split (id above 3) that has a usable range, and
		/// cleared on left mouse up or Escape. While it is set, pane mouse moves resize or track
		/// that split, and the slide and auto-hide timer ticks return at once.
		/// </summary>
		private bool splitterTracking = false;
		/// <summary>
		/// The split pressed at mouse down, with its movable range (Start to End) filled by
		/// ComputeRange. After each Resize it is passed to splitLayout.Replace so the layout takes
		/// the new position.
		/// </summary>
		private SplitData trackedSplit = SplitData.Empty;
		/// <summary>
		/// A pane drag is running and draggedPane is the pane being moved. BeginPaneDrag sets it,
		/// and mouse up or Escape clears it.
		/// </summary>
		private bool paneDragging = false;
		/// <summary>
		/// A title bar, tab or caption button was pressed and not yet released. While this is set,
		/// mouse moves only check whether the drag distance has been passed, and hover feedback is
		/// skipped.
		/// </summary>
		private bool buttonPressed = false;
		/// <summary>
		/// Pane moved by the current drag. It is hidden or floating while dragged. At mouse up it
		/// is docked, floated or merged into another pane.
		/// </summary>
		private Pane draggedPane = null;
		/// <summary>
		/// A tab was pressed with the left button. The next mouse move treats the press as a tab
		/// hit (a tab drag), and a mouse up without a drag reselects that tab.
		/// </summary>
		private bool tabClickPending = false;
		internal bool rebuildPending = false;
		/// <summary>
		/// Starts true, and RefreshToolWindows sets it to false. While it is false, layout changes
		/// raise designer change notifications and record saved split data. While it is true,
		/// RefreshDockLayout runs RefreshToolWindows and AutoHidePane leaves the pane state as it
		/// is.
		/// </summary>
		internal bool liveLayout = true;
		/// <summary>
		/// Set only around the tool window Refresh calls in RefreshToolWindows, so those refreshes
		/// do not raise NotifyPanesChanged.
		/// </summary>
		internal bool suppressDesignNotify = false;

		/// <summary>
		/// Right-click menu of a channel. It is made once and then reused: its tools are cleared
		/// and rebuilt on each show, it is added to the bands on show, and it is removed from them
		/// on close.
		/// </summary>
		private PopupMenu pinnedPanesMenu;
		/// <summary>
		/// Menu of a pane's caption or of the document list. A new one is built for each show and
		/// disposed when it closes.
		/// </summary>
		private PopupMenu paneMenu;

		/// <summary>
		/// The frame currently drawn on screen, in screen coordinates. A reversible frame is erased
		/// by drawing it again, so this is kept equal to what was last drawn, and ClearDragPreview
		/// redraws it to take it off.
		/// </summary>
		private Rectangle clearFrame = Rectangle.Empty;
		/// <summary>
		/// The frame to draw next, in screen coordinates: either the drop preview of a pane drag or
		/// a 2-pixel bar for splitter tracking.
		/// </summary>
		private Rectangle dragFrame = Rectangle.Empty;
		private int reservedCount    = 0;
		private Pane.HitTestValues lastHitTest = Pane.HitTestValues.None;
		/// <summary>
		/// Width of the left channel and height of the top channel, as computed in the last
		/// RefreshDockLayout. That method uses it to tell whether the channels moved the dock area.
		/// </summary>
		private Size channelOffset = Size.Empty;
		/// <summary>
		/// Pointer position in pane client coordinates at the title bar press. The drag threshold
		/// and the pane's GrabOffset are measured from it.
		/// </summary>
		private Point dragStartPoint = Point.Empty;
		/// <summary>
		/// DockArrow stickers of the current drag. UpdateDockStickers rebuilds them on every drag
		/// move, and RefreshDockLayout and the end of a drag empty the list.
		/// </summary>
		internal ArrayList dockStickers = new ArrayList();
		/// <summary>
		/// Time in ticks of the last single click on a pane that is not a TabbedPane, or -1 when
		/// there is none. Together with lastClickPoint it is used to detect a double click by hand.
		/// </summary>
		private long lastClickTicks = -1;
		private Point lastClickPoint = Point.Empty;
		/// <summary>
		/// Backing field of ActivePane. It is written directly only in InitializeHost; everywhere
		/// else the setter's slide-out and focus work runs.
		/// </summary>
		private Pane activePane = null;

		private Pane lastPane = null;
		
		/// <summary>
		/// Strips along the four sides of the host that hold auto-hidden panes in their
		/// PinnedPanes. The top and bottom channels are created horizontal.
		/// </summary>
		private Channel topChannel = null;
		private Channel rightChannel = null;
		private Channel bottomChannel = null;
		private Channel leftChannel = null;

		/// <summary>
		/// Side panels sized by UpdateSideDockingPanels and OnPaneLocationChanged to the gaps
		/// between the dock area edges and the main pane. A panel is hidden while it has no size.
		/// </summary>
		private Panel topDockingPanel = null;
		private Panel rightDockingPanel = null;
		private Panel bottomDockingPanel = null;
		private Panel leftDockingPanel = null;
		
		/// <summary>
		/// Delay before a pane slides out from its channel tab while the pointer rests on the tab
		/// (or, with slideHide, before it is pulled back). slideTicks counts down at one tick per
		/// 50 ms.
		/// </summary>
		private Timer slideTimer = null;
		private bool slideHide = false;
		private int slideTicks = 0;
		private Pane slidePane = null;
		private Rectangle slideBounds = Rectangle.Empty;

		/// <summary>
		/// Watches a caption button that turned hot and sets the pane back to Visible once the
		/// pointer leaves the pane.
		/// </summary>
		private Timer toolStateTimer = null;
		private Pane toolStatePane = null;
		private Rectangle toolStateBounds = Rectangle.Empty;
		private ToolbarMessageKind trackedToolState;

		/// <summary>
		/// Auto-hide countdown of a slid-out pane. After 10 ticks with the pointer outside both the
		/// pane and its channel tab, the pane is removed again.
		/// </summary>
		private Timer autoHideTimer = null;
		private Pane autoHidePane = null;
		private Rectangle autoHideBounds = Rectangle.Empty;
		private int autoHideTicks = 0;
		private int slideIndex = 0;

		/// <summary>
		/// Capture window made by SetDragCapture while a title bar or tab press may turn into a
		/// drag. It is released and disposed at mouse up.
		/// </summary>
		private PaneDragCapture dragCapture = null;

		/// <summary>
		/// Alpha docking state, created on first use by ShowDockStickers or DrawDragPreview. It
		/// holds an overlay to draw on, a screen snapshot to paint back, and the windows the
		/// snapshot is painted back over. ClearDragPreview(true) releases it.
		/// </summary>
		private DrawOnDeskTop desktopOverlay = null;
		private CaptureDesktop desktopCapture  = null;
		private Bitmap desktopSnapshot = null;
		private DesktopChildren desktopChildren = null;			
		/// <summary>
		/// Preview colour: AlphaDockColor with its alpha taken from AlphaDockOpacity. It is
		/// recomputed only when the overlay is created.
		/// </summary>
		private Color alphaDockColor = Color.Black;
		/// <summary>
		/// True while a preview frame or sticker set is on screen. ClearDragPreview does nothing
		/// without it, and RefreshPaneLayout uses it to redraw the frame after repainting.
		/// </summary>
		private bool dragFrameVisible = false;
		/// <summary>
		/// Guards against nested calls of SetupMdiPane and OnMdiSelectionChanged; a nested call
		/// returns at once.
		/// </summary>
		private bool settingUpMdi = false;
		private bool syncingMdi = false;

		/// <summary>
		/// True until InitializeHost gets past its early return. While it is true, assigning
		/// HostControl calls InitializeHost.
		/// </summary>
		internal bool hostNotWired = true;    
		// Ctrl+Tab through the EzMdi documents: the selection moves without reordering the
		// documents' most-recently-used list until Ctrl is released.
		internal bool pendingFlushSelectedToolWindow = false;
		internal bool resetCtrlTab = false;
		/// <summary>
		/// Renderer chosen by ApplyTabStyle from the manager's tool window tab style.
		/// </summary>
		internal IPaneRenderer tabPainter = null;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Builds a new list on each read, in the order top, bottom, left and right channel, then
		/// top, bottom, left and right side panel. Entries are null before InitializeHost has made
		/// them.
		/// </summary>
		internal ArrayList DockControls{get{ArrayList al = new ArrayList();al.Add(topChannel);al.Add(bottomChannel);al.Add(leftChannel);al.Add(rightChannel);al.Add(topDockingPanel);al.Add(bottomDockingPanel);al.Add(leftDockingPanel);al.Add(rightDockingPanel);return al;}}

		/// <summary>
		/// Goes through the ActivePane setter, so a slid-out active pane still starts its auto-hide
		/// countdown and the old pane is repainted.
		/// </summary>
		internal void ClearActivePane()
		{
			ActivePane = null;
		}

		/// <summary>
		/// Makes the tool window's pane active first and then selects the tool window in it.
		/// tw.Pane must not be null, because ActivePane is dereferenced after the assignment.
		/// </summary>
		internal void SetActiveToolWindow(ToolWindow tw)
		{
			if(tw.Pane != ActivePane)
				ActivePane = tw.Pane;
			if(ActivePane.SelectedToolWindow != tw)
				ActivePane.SelectedToolWindow = tw;
		}

		internal void SetActivePane(Pane p)
		{
			if(p != ActivePane)
				ActivePane = p;
		}

		/// <summary>
		/// Announces through IComponentChangeService that the manager's Panes property is about to
		/// change. This happens only in design mode and only once liveLayout is false;
		/// NotifyPanesChanged is the matching call after the change.
		/// </summary>
		internal void NotifyPanesChanging()
		{
			if(toolbarManager.DesignTimeMode && !liveLayout)
			{
				IComponentChangeService service = (IComponentChangeService)toolbarManager.Site.GetService(typeof(IComponentChangeService));
				if(service != null)
				{
					// The descriptor is looked up on the manager object, and the Panes collection
					// is passed as the component that changes.
					MemberDescriptor md = TypeDescriptor.GetProperties(ToolbarManager)["Panes"];
					service.OnComponentChanging(toolbarManager.Panes, md);
				}
			}
		}

		internal void NotifyPanesChanged()
		{
			// Unlike NotifyPanesChanging, this also stays silent while suppressDesignNotify is
			// set. Old and new values are passed as null.
			if(!suppressDesignNotify && toolbarManager.DesignTimeMode && !liveLayout)
			{
				IComponentChangeService service = (IComponentChangeService)toolbarManager.Site.GetService(typeof(IComponentChangeService));
				if(service != null)
				{
					MemberDescriptor md = TypeDescriptor.GetProperties(ToolbarManager)["Panes"];
					service.OnComponentChanged(toolbarManager.Panes, md, null, null);
				}
			}
		}

		internal PaneDragCapture DragCapture
		{
			get{
				return dragCapture;
			}

			set{
				dragCapture = value;
			}
		}

		/// <summary>
		/// Starting a capture reuses a live capture object, pointing it at pn and setting Capture
		/// again; a missing or disposed one is replaced. Ending a capture turns it off, disposes
		/// the object and forgets it, so the next press makes a new one.
		/// </summary>
		internal void SetDragCapture(bool bCapture, Pane pn)
		{
			if(bCapture)
			{
				if(dragCapture == null || dragCapture.Disposing || dragCapture.IsDisposed)
				{
					dragCapture = new PaneDragCapture(pn,this);
				}
				else
				{
					dragCapture.HostControl = pn;
					dragCapture.Capture = true;
				}
			}
			else
			{
				if(dragCapture != null)
				{
					dragCapture.Capture = false;
					dragCapture.Dispose();
					dragCapture = null;
				}
			}
		}			

		/// <summary>
		/// Sizes every TabbedPane inside the main pane (identity 0) to the main pane's bounds. Does
		/// nothing when there is no main pane.
		/// </summary>
		internal void ResizeEzMdiPane()
		{
			Pane p = paneLayout.Panes.FindPaneByIdentity(0);
			if(p == null) return;
			int count = p.Controls.Count;
			for(int i = 0; i < count; i++)
			{
				if(p.Controls[i] is TabbedPane)
				{
					TabbedPane dockpane = (p.Controls[i] as TabbedPane);
					dockpane.Height = p.Bounds.Height;
					dockpane.Width = p.Bounds.Width;
					dockpane.Invalidate();
				}
			}
		}

		/// <summary>
		/// Runs after a change of tab style. It picks the renderer and relays out the panes and
		/// channels. Then each TabbedPane in the main pane makes its tab painter again, lays out
		/// and repaints.
		/// </summary>
		internal void RefreshEzMdiPane()
		{
			ApplyTabStyle();
			RefreshPaneLayout();
			InvalidateChannels();
			Pane p = paneLayout.Panes.FindPaneByIdentity(0);
			if(p == null) return;
			int count = p.Controls.Count;
			for(int i = 0; i < count; i++)
			{
				if(p.Controls[i] is TabbedPane)
				{
					TabbedPane dockpane = (p.Controls[i] as TabbedPane);
					dockpane.CreateTabPainter();
					dockpane.RecalcLayout();
					dockpane.RecalcLayout();
					dockpane.Invalidate();
				}
			}
		}

		/// <summary>
		/// Keeps the selected document tab in view after a selection or activation change, then
		/// relays out and repaints each TabbedPane in the main pane.
		/// </summary>
		internal void RefreshEzMdiPaneState()
		{
			Pane p = paneLayout.Panes.FindPaneByIdentity(0);
			if(p == null) return;
			int count = p.Controls.Count;
			for(int i = 0; i < count; i++)
			{
				if(p.Controls[i] is TabbedPane)
				{
					TabbedPane dockpane = (p.Controls[i] as TabbedPane);
					dockpane.EnsureSelectedTabVisible();
					dockpane.RecalcLayout();
					dockpane.Invalidate();
				}
			}
		}

		/// <summary>
		/// SetupMdiPane wires this to both VisibleChanged and Activated of each child form. It
		/// selects the tab hosting the form in the first TabbedPane of the main pane. A form that
		/// is not visible is ignored, so hiding a form does not select its tab.
		/// </summary>
		private void OnMdiChildActivated(object sender, EventArgs e)
		{
			Control cn = null;
			if(sender is Control)
				cn = sender as Control;
			if(cn == null || (cn != null && !cn.Visible))
				return;

			Pane p = paneLayout.Panes.FindPaneByIdentity(0);
			if(p == null) return;
			TabbedPane dockpane = null;
			int count = p.Controls.Count;
			for(int i = 0; i < count; i++)
			{
				if(p.Controls[i] is TabbedPane)
				{
					dockpane = p.Controls[i] as TabbedPane;
					break;
				}
			}
			if(dockpane != null)
			{
				count = dockpane.ToolWindowCount;
				for(int i = 0; i < count; i++)
				{
					if(dockpane.ToolWindows[i].HostedControl == cn)
					{
						dockpane.SelectedToolWindow = dockpane.ToolWindows[i];
						return;
					}
				}
			}
		}

		/// <summary>
		/// Copies a child form's new title to its tab and lays the tab strip out again. Only the
		/// first TabbedPane in the main pane is searched.
		/// </summary>
		private void OnMdiChildTextChanged(object sender, EventArgs e)
		{
			Pane p = paneLayout.Panes.FindPaneByIdentity(0);
			if(p == null) return;
			TabbedPane dockpane = null;
			int count = p.Controls.Count;
			for(int i = 0; i < count; i++)
			{
				if(p.Controls[i] is TabbedPane)
				{
					dockpane = p.Controls[i] as TabbedPane;
					break;
				}
			}
			if(dockpane != null && sender is Control)
			{
				count = dockpane.ToolWindowCount;
				for(int i = 0; i < count; i++)
				{
					if(dockpane.ToolWindows[i].HostedControl == sender)
					{
						dockpane.ToolWindows[i].Text = (sender as Control).Text;
						dockpane.RecalcLayout();
						return;
					}
				}
			}			
		}

		/// <summary>
		/// Closing an MDI container host first closes each re-hosted child form. A child that is
		/// still visible after Close cancels the host's closing and stops the loop, so the children
		/// after it are not asked to close.
		/// </summary>
		private void OnHostClosing(object sender, CancelEventArgs e)
		{
			if(toolbarManager.EzMdiContainer && hostControl is Form)
			{
				foreach(Form cldForm in toolbarManager.EzMdiChildren)
				{
					cldForm.Close();
					if(cldForm.Visible)
					{
						e.Cancel = true;
						break;
					}
				}
			}
		}

		/// <summary>
		/// Runs only when no earlier Closing handler has cancelled. It removes the tab that hosts
		/// the closing form from the document TabbedPane.
		/// </summary>
		private void OnMdiChildClosing(object sender, CancelEventArgs e)
		{
			if(sender is Form && !e.Cancel)
			{
				Pane p = paneLayout.Panes.FindPaneByIdentity(0);
				if(p == null) return;
				TabbedPane dockpane = null;
				int count = p.Controls.Count;
				for(int i = 0; i < count; i++)
				{
					if(p.Controls[i] is TabbedPane)
					{
						dockpane = p.Controls[i] as TabbedPane;
						break;
					}
				}
				if(dockpane != null)
				{
					count = dockpane.ToolWindowCount;
					for(int i = 0; i < count; i++)
					{
						ToolWindow tw = dockpane.ToolWindows[i];
						if(tw.HostedControl == sender)
						{
							dockpane.RemoveToolWindow(tw);
							return;
						}
					}
				}
			}			
		}

		/// <summary>
		/// Drops the closed form from the manager's child list. It then reruns the selection sync,
		/// which merges the bands of the remaining documents and raises the EzMdi child activation.
		/// </summary>
		private void OnMdiChildClosed(object sender, EventArgs e)
		{
			toolbarManager.ezMdiChildForms.Remove(sender);
			Pane p = paneLayout.Panes.FindPaneByIdentity(0);
			if(p == null) return;
			TabbedPane dockpane = null;
			int count = p.Controls.Count;
			for(int i = 0; i < count; i++)
			{
				if(p.Controls[i] is TabbedPane)
				{
					dockpane = p.Controls[i] as TabbedPane;
					break;
				}
			}
			if(dockpane != null)
			{
				OnMdiSelectionChanged(dockpane,null);
			}
			return;
		}

		/// <summary>
		/// Re-hosts the MDI children of the host form as tabs of a TabbedPane in the main pane. It
		/// is called directly with EventArgs.Empty and also as the host's MdiChildActivate handler.
		/// settingUpMdi turns nested calls into no-ops, and each early return clears it again.
		/// </summary>
		internal void SetupMdiPane(object sender, EventArgs e)
		{
			if(settingUpMdi) return;
			settingUpMdi = true;
			
			if(!toolbarManager.EzMdiContainer)
			{
				settingUpMdi = false;
				return;
			}
			// This may run before InitializeHost has set paneLayout.
			if(paneLayout == null)
				paneLayout = toolbarManager.Panes.Container;
			Pane p = paneLayout.Panes.FindPaneByIdentity(0);
			if(p == null)
			{
				settingUpMdi = false;
				return;
			}
			TabbedPane dockpane = null;
			int count = p.Controls.Count;
			int i;
			int j;
			for(i = 0; i < count; i++)
			{
				if(p.Controls[i] is TabbedPane)
				{
					dockpane = p.Controls[i] as TabbedPane;
					break;
				}
			}
			// A missing or hidden document pane is disposed and replaced by a new one. Its
			// SelectedIndexChanged event drives OnMdiSelectionChanged, and MdiListTool tools on
			// every band are marked to measure themselves again.
			if(dockpane == null || (dockpane != null && !dockpane.Visible))
			{
				if(dockpane!=null)
				{
					dockpane.Dispose();
					dockpane = null;
				}
				dockpane = new TabbedPane();
				dockpane.Text = "EzMdiPane";
				dockpane.PaneManager = this;
				dockpane.Parent = p;
				dockpane.CreateTabPainter();
				dockpane.SelectedIndexChanged += new ToolbarManagerEventHandler(OnMdiSelectionChanged);
				
				int bandcount = toolbarManager.Bands.Count;
				bool refreshed = false;
				for(int bandIndex = 0; bandIndex < bandcount; bandIndex++)
				{
					Band band = toolbarManager.Bands[bandIndex];
					for(j = band.Tools.Count,i = 0; i < j; i++)
					{
						Tool tool = band.Tools[i];
						if(tool is MdiListTool)
						{
							tool.NeedsCalcSize = true;
							refreshed = true;
						}
					}
					// refreshed is reset after each band, so a band is refreshed only when it held
					// an MdiListTool.
					if(refreshed)	{band.Refresh();refreshed=false;}
				}
				
			}
			
			dockpane.BackColor = SystemColors.Control;
			dockpane.Height = p.Height;
			dockpane.Width = p.Width;
			
			// Each form still in MdiChildren is converted once, because setting MdiParent to null
			// takes it out of MdiChildren and a later MdiChildActivate finds only new children.
			// Forms are walked from last to first; with a Menu overflow style each is appended
			// (index -1), otherwise inserted at 0. Example: children A, B, C give tabs A, B, C
			// when inserting at 0 (C, then B before it, then A), and C, B, A when appending.
			Form[] childForms = ((Form)HostControl).MdiChildren;
			for(i = childForms.Length - 1;i >= 0;i--)
			{
				Form childForm = childForms[i];

				// The form loses its border and caption buttons and becomes a non-top-level
				// control, so it can sit inside the tab area. It is kept hidden while these change
				// and is shown after its tab exists.
				childForm.FormBorderStyle = FormBorderStyle.None;
				childForm.MaximizeBox = false;
				childForm.MinimizeBox = false;
				childForm.ControlBox = false;

				ToolWindow toolwindow = new ToolWindow();
				toolwindow.Dockable = false;
				childForm.Visible = false;
				childForm.MdiParent = null;
				childForm.TopLevel = false;
				childForm.WindowState = FormWindowState.Normal;
				
				toolwindow.Selected = false;
				toolwindow.HostedControl = childForm;

				if(toolbarManager.EzMdiOptions.OverflowStyle == OverflowStyles.Menu)
					dockpane.AddToolWindowInternal(toolwindow, -1, true);
				else
					dockpane.AddToolWindowInternal(toolwindow, 0, true);

				toolwindow.Pane = dockpane;
				// The tab image is the form's icon at 16 by 16 pixels.
				if(childForm.Icon != null)
				{
					Icon icon = new Icon(childForm.Icon, 16, 16);
					toolwindow.Image = icon.ToBitmap();
				}
				toolwindow.Text = childForm.Text;
				childForm.Visible = true;

				// These handlers keep the tab in step with the form. Closing removes the tab, a
				// title change renames it, and showing or activating the form selects it.
				childForm.Closed += new EventHandler(OnMdiChildClosed);
				childForm.Closing += new CancelEventHandler(OnMdiChildClosing);
				childForm.TextChanged += new EventHandler(OnMdiChildTextChanged);
				childForm.VisibleChanged += new EventHandler(OnMdiChildActivated);
				childForm.Activated += new EventHandler(OnMdiChildActivated);
				toolbarManager.ezMdiChildForms.Add(childForm);
			}

			// With nothing selected, the last tab is selected. Example: three new tabs give
			// SelectedIndex 2.
			if(dockpane.SelectedIndex == -1 && dockpane.ToolWindowCount > 0)
				dockpane.SelectedIndex = dockpane.ToolWindowCount - 1;
	
			// Direct calls in this class pass EventArgs.Empty and skip the selection sync below;
			// any other argument runs it.
			if(e != EventArgs.Empty)
				OnMdiSelectionChanged(dockpane,null);
			dockpane.RecalcLayout();
			dockpane.Invalidate();
			settingUpMdi = false;
		}

		/// <summary>
		/// Handles SelectedIndexChanged of the document pane. It merges the bands of its tool
		/// windows into the band layout, raises the EzMdi child activation, and resizes the
		/// document panes. syncingMdi stops a nested call from doing this twice.
		/// </summary>
		private void OnMdiSelectionChanged(object sender, ToolbarManagerEventArgs e)
		{
			if(syncingMdi) return;
			syncingMdi = true;

			if(toolbarManager != null && toolbarManager.BandDockManager != null)
			{
				toolbarManager.BandDockManager.MergeToolWindowBands(((TabbedPane)sender).ToolWindows);
				toolbarManager.RaiseEzMdiChildActivate();
			}

			ResizeEzMdiPane();
			syncingMdi = false;
		}	

	private void InitializeComponent()			{components = new System.ComponentModel.Container();}


		//
		//	Constructor initializes member variables.
		//	
		public PaneDockManager(Control ctrl, UiToolbarManager ab)
		{
			// Only stores the host and the manager; nothing is created or wired until
			// InitializeHost runs.
			InitializeComponent();
			toolbarManager	= ab;
			hostControl = ctrl;
		}

		/// <summary>
		/// Wires the host and builds the docking frame around it: key handling, MDI setup, the four
		/// channels and four side panels, the band docks and the three timers. It returns at once,
		/// leaving hostNotWired set, when there is no host or the manager's AutoRedraw is off. A
		/// second run reuses existing channels, panels and timers and sets their properties again.
		/// </summary>
		internal void InitializeHost()
		{
			if(hostControl == null || !toolbarManager.AutoRedraw) return;
			hostNotWired = false;
			hostControl.KeyDown += new KeyEventHandler(OnHostKeyDown);
			// Set here already because SetupMdiPane below reads paneLayout; the same value is
			// assigned again after the MDI block.
			paneLayout = toolbarManager.Panes.Container;
			if(hostControl != null && (hostControl is Form))
			{
				Form form = (hostControl as Form);
				if(form.IsMdiContainer)
				{
					SetupMdiPane(this,EventArgs.Empty);
					form.MdiChildActivate += new EventHandler(SetupMdiPane);
					form.Closing += new CancelEventHandler(OnHostClosing);
				}
			}

			//	Fetch the pane layout from the pane collection.		
			paneLayout = toolbarManager.Panes.Container;
			//	Pass client size of base control to the pane layout.		
			paneLayout.SaveClientPaneSize(hostControl.Size);

			//	The main dock panel is the pane with identity 0.		
			Pane p = paneLayout.Panes.FindPaneByIdentity(0);
			// Each side first gets a fresh unique name. A channel name left in the manager's
			// reserveList replaces it when the reserved name starts with that side's base name.
			string topName = toolbarManager.MakeUniqueComponentName(Channel.TopChannelName);
			string rightName = toolbarManager.MakeUniqueComponentName(Channel.RightChannelName);
			string bottomName = toolbarManager.MakeUniqueComponentName(Channel.BottomChannelName);
			string leftName = toolbarManager.MakeUniqueComponentName(Channel.LeftChannelName);
			if(toolbarManager.reserveList.Count != 0)
			{
				// Walked from the end so that RemoveAt does not shift entries not yet visited, and
				// the list is empty afterwards. When two reserved names share a side, the one
				// nearer the front wins because it is seen last.
				for(int i = toolbarManager.reserveList.Count - 1; i >= 0; i--)
				{
					Channel chnl = toolbarManager.reserveList[i] as Channel;
					string name = chnl.Name;
					if(name.StartsWith(Channel.TopChannelName))
					{
						topName = name;
					}
					else if(name.StartsWith(Channel.RightChannelName))
					{
						rightName = name;
					}
					else if(name.StartsWith(Channel.BottomChannelName))
					{
						bottomName = name;
					}
					else if(name.StartsWith(Channel.LeftChannelName))
					{
						leftName = name;
					}
					toolbarManager.reserveList.RemoveAt(i);
				}
			}
			
			// GetOrCreateChannel returns a channel found by name or a new one. The dock side, name
			// and manager are set again on every run.
			if(topChannel == null)
				topChannel = GetOrCreateChannel(topName,true);
			topChannel.Dock = DockStyle.Top;
			topChannel.Text = topName;
			topChannel.Name = topName;
			topChannel.PaneManager = this;
			topChannel.AccessibleRole = AccessibleRole.Default;
			topChannel.AccessibleName = "";

			if(rightChannel == null)
				rightChannel = GetOrCreateChannel(rightName,false);
			rightChannel.Dock = DockStyle.Right;
			rightChannel.Text = rightName;
			rightChannel.Name = rightName;
			rightChannel.PaneManager = this;
			rightChannel.AccessibleRole = AccessibleRole.Default;
			rightChannel.AccessibleName = "";

			if(bottomChannel == null)
				bottomChannel = GetOrCreateChannel(bottomName,true);
			bottomChannel.Dock = DockStyle.Bottom;
			bottomChannel.Text = bottomName;
			bottomChannel.Name = bottomName;
			bottomChannel.PaneManager = this;
			bottomChannel.AccessibleRole = AccessibleRole.Default;
			bottomChannel.AccessibleName = "";
			
			if(leftChannel == null)
				leftChannel = GetOrCreateChannel(leftName,false);
			leftChannel.Dock = DockStyle.Left;
			leftChannel.Text = leftName;
			leftChannel.Name = leftName;
			leftChannel.PaneManager = this;
			leftChannel.AccessibleRole = AccessibleRole.Default;
			leftChannel.AccessibleName = "";

			// Side panels start with no size and are sized later from the main pane's place. Their
			// parent is the host.
			if(topDockingPanel == null)
				topDockingPanel = new Panel();
			topDockingPanel.Height = 0;
			topDockingPanel.Dock = DockStyle.Top;
			topDockingPanel.Parent = hostControl;
			topDockingPanel.Text = "TopABDockingPanel";
			topDockingPanel.Name = "TopABDockingPanel";
			topDockingPanel.AccessibleRole = AccessibleRole.Default;
			topDockingPanel.AccessibleName = "";

			if(bottomDockingPanel == null)
				bottomDockingPanel = new Panel();
			bottomDockingPanel.Height = 0;
			bottomDockingPanel.Dock = DockStyle.Bottom;
			bottomDockingPanel.Parent = hostControl;
			bottomDockingPanel.Text = "BottomABDockingPanel";
			bottomDockingPanel.Name = "BottomABDockingPanel";
			bottomDockingPanel.AccessibleRole = AccessibleRole.Default;
			bottomDockingPanel.AccessibleName = "";

			if(rightDockingPanel == null)
				rightDockingPanel = new Panel();
			rightDockingPanel.Width = 0;
			rightDockingPanel.Dock = DockStyle.Right;
			rightDockingPanel.Parent = hostControl;
			rightDockingPanel.Text = "RightABDockingPanel";
			rightDockingPanel.Name = "RightABDockingPanel";
			rightDockingPanel.AccessibleRole = AccessibleRole.Default;
			rightDockingPanel.AccessibleName = "";

			if(leftDockingPanel == null)
				leftDockingPanel = new Panel();
			leftDockingPanel.Width = 0;
			leftDockingPanel.Dock = DockStyle.Left;
			leftDockingPanel.Parent = hostControl;
			leftDockingPanel.Text = "LeftABDockingPanel";
			leftDockingPanel.Name = "LeftABDockingPanel";
			leftDockingPanel.AccessibleRole = AccessibleRole.Default;
			leftDockingPanel.AccessibleName = "";

			// The panes are laid out inside the band docks and draw with their images, so the
			// docks exist before the first pane does.
			toolbarManager.EnsureDockAreas();
			// EnsureDockAreas makes the band docks before RefreshDockLayout measures them.
			toolbarManager.RefreshDockLayout();

			// The active pane and the client area are reset here; RefreshDockLayout fills
			// clientAreaBounds again.
			activePane = null;
			clientAreaBounds = Rectangle.Empty;

			#region Event registration.	

			// Each timer is made only once and ticks every 50 ms. The slide delay counts of 10 and
			// 5 ticks therefore come to about 500 and 250 ms.
			if(slideTimer == null)
			{
				slideTimer = new Timer();
				slideTimer.Enabled = false;
				slideTimer.Interval = 50;
				slideTimer.Tick += new EventHandler(OnSlideTimerTick);
			}

			if(toolStateTimer == null)
			{
				toolStateTimer = new Timer();
				toolStateTimer.Enabled = false;
				toolStateTimer.Interval = 50;
				toolStateTimer.Tick += new EventHandler(OnToolStateTimerTick);
			}

			if(autoHideTimer == null)
			{
				autoHideTimer = new Timer();
				autoHideTimer.Enabled = false;
				autoHideTimer.Interval = 50;
				autoHideTimer.Tick += new EventHandler(OnAutoHideTimerTick);
			}

			#endregion	
				
			// Moving the main pane resizes the side panels through OnPaneLocationChanged.
			// ReleaseResources removes this handler.
			if(p != null)
			{
				//	This event is raised when the main pane moves.		
				p.LocationChanged += new EventHandler(OnPaneLocationChanged);
			}

			ApplyTabStyle();
		}
		
		
		/// <summary>
		/// Picks the renderer for the tool window tab style. A style without a case keeps the
		/// previous renderer, which is null before the first call.
		/// </summary>
		internal void ApplyTabStyle()
		{
			TabStyles style = toolbarManager.ToolWindowOptions.Tabs.Style;
			switch(style)
			{
				case TabStyles.Office2003:
						tabPainter = new PaneRenderer(toolbarManager,toolbarManager.ToolWindowOptions.Tabs);
					break;
				case TabStyles.OfficeXP:
						tabPainter = new ToolWindowRenderer();
					break;
				case TabStyles.Office2000:
						tabPainter = new ToolbarPaneRenderer();
					break;
				case TabStyles.WindowsXP:
						tabPainter = new ThemedToolbarRenderer();
					break;
				case TabStyles.VisualStudio2005:
						tabPainter = new DefaultToolbarRenderer(toolbarManager,toolbarManager.ToolWindowOptions.Tabs);
					break;
			}
		}

		/// <summary>
		/// Looks for an existing channel by control name, then among the design components, and
		/// makes a new one only when neither is a Channel. In every case the manager and the
		/// orientation are set from the arguments.
		/// </summary>
		internal Channel GetOrCreateChannel(string strName, bool horizontal)
		{
			Control ctl = toolbarManager.FindControlByName(strName);
			object data = null;
			if(ctl == null)
				data = toolbarManager.FindDesignComponent(strName);
			Channel objRetPane;
			if(ctl != null && (ctl is Channel))
				objRetPane = (Channel)ctl;
			else if(data != null && (data is Channel))
				objRetPane = (Channel)data;
			else
			{
				objRetPane = new Channel(horizontal,hostControl,this);
				objRetPane.Name = strName;
			}

			objRetPane.PaneManager = this;
			objRetPane.Horizontal = horizontal;
			return objRetPane;
		}

		/// <summary>
		/// Returns null when there is no manager or pane collection. Otherwise it returns the base
		/// followed by the lowest number from 1 that is not in use. Example: with Pane1 and Pane2
		/// present, "Pane" gives Pane3; a number is appended even when the bare base is free.
		/// </summary>
		internal string MakeUniquePaneName(string strBase)
		{
			//	Create unique name from base string. This name is given
			//	to floating windows.		
			string strRet = null;
			if(toolbarManager != null && toolbarManager.Panes != null)
			{
				strRet = strBase;
				int i = 1;
				while(toolbarManager.Panes.FindPaneByName(strRet + i.ToString()) != null)	{i++;}
				strRet = strRet + i.ToString();
			}
			return strRet;
		}


		//
		//	Property: Panes
		//
		internal ClientPaneLayout Layout{get{return paneLayout;}set{paneLayout = value;}}

		//
		//	Property: ToolWindowManager
		//
		internal UiToolbarManager ToolbarManager{get{return toolbarManager;}set{toolbarManager = value;}}

		//
		//	Property: BaseControl
		//
		internal Control HostControl{get{return hostControl;}set
		{if(hostControl != value)
		{
			// The wiring below runs only when the host really changes.
			hostControl = value;
			// InitializeHost runs while hostNotWired is set. It returns early and leaves the flag
			// set when AutoRedraw is off.
			if(hostNotWired) InitializeHost();
			if(hostControl != null)
				hostControl.KeyDown += new KeyEventHandler(OnHostKeyDown);
		}
		// Unlike the block above, the MDI setup runs on every assignment, including when the same
		// host is assigned again.
		if(hostControl != null && (hostControl is Form))
		{
			Form form = (hostControl as Form);
			if(form.IsMdiContainer)
			{
				SetupMdiPane(this,EventArgs.Empty);
				form.MdiChildActivate += new EventHandler(SetupMdiPane);
			}
		}}}

		//
		//	Property: Client Rectangle
		//
		internal Rectangle DockBounds{get{return dockBounds;}set{dockBounds = value;}}

		//
		//	property: Display Rectangle
		//
		internal Rectangle ClientAreaBounds{get{return clientAreaBounds;}}

		//
		//	property: Offsets
		//
		internal Size DockOrigin{get{return new Size(dockBounds.Location);}}

		//
		//	property: Offsets
		//
		internal Size ClientOffset{get{Size sz = Size.Empty;sz.Width = DockOrigin.Width + clientAreaBounds.Left;
		// Offset from dock coordinates to host client coordinates: the dock area's place inside
		// the client area plus the client area's place in the host. Example: a 50-high top band
		// dock, no left band dock, a 24-wide left channel and a 20-high top channel give
		// dockBounds at (24, 20), clientAreaBounds at (0, 50) and an offset of (24, 70).
		sz.Height = DockOrigin.Height + clientAreaBounds.Top;return sz;}}

		/// <summary>
		/// True once, for the selection change a Ctrl+Tab made: the tabbed pane then leaves its
		/// most-recently-used order as it is, and Ctrl's release (resetCtrlTab) reorders it.
		/// </summary>
		internal bool CtrlTabPending
		{
			get
			{
				// Reading the property consumes the flag, so only the first read after a Ctrl+Tab
				// selection returns true.
				if(!pendingFlushSelectedToolWindow)
					return false;
				pendingFlushSelectedToolWindow = false;
				resetCtrlTab = true;
				return true;
			}
		}

		/// <summary>The pane whose tool windows Ctrl+Tab, PageUp and PageDown go through.</summary>
		internal Pane activeTabbedPane
		{
			// Alias of ActivePane; both names share the same field and setter.
			get { return ActivePane; }
			set { ActivePane = value; }
		}

		//
		//	property: Active pane
		//
		internal Pane ActivePane
		{
			get
			{
				return activePane;
			}

			set
			{
				// Assigning the pane that is already active does nothing, so nothing is repainted
				// or refocused.
				if(activePane == value) return;
				// The old pane is let go first. A slid-out (AutoVisible) pane starts its auto-hide
				// countdown with its channel tab bounds, moved by the channel's Left and Top from
				// channel coordinates into host coordinates. Any other old pane is only
				// invalidated.
				if(activePane != null)
				{
					//	Change state of control from AutoVisible to
					//	AutoHidden.		
					if(activePane.PaneState == PaneStates.AutoVisible)
					{
						Rectangle rc = activePane.Channel.GetPaneBounds(activePane);
						rc.X += activePane.Channel.Left;
						rc.Y += activePane.Channel.Top;
						StartSlideOut(activePane,rc);
					}
					else
						activePane.Invalidate();
				}

				activePane = value;
				if(activePane != null)
				{
					//	Invalidate the newly assigned pane so that it
					//	is painted again.		
					activePane.Invalidate();

					// Focus goes to the selected tool window's hosted control, except in a
					// TabbedPane.
					if(!(activePane is TabbedPane) && activePane.SelectedToolWindow != null &&
						activePane.SelectedToolWindow.HostedControl != null)
					{
						activePane.SelectedToolWindow.HostedControl.Focus();
					}
					// In an EzMdi container the document tabs are brought up to date after every
					// activation change.
					if(ToolbarManager.EzMdiContainer)
						RefreshEzMdiPaneState();
		}}}

		/// <summary>
		/// pt is in host client coordinates and becomes dock coordinates by subtracting
		/// ClientOffset. A point on a split changes nothing. Otherwise the first pane hit by the
		/// sticker hit test becomes active, unless the point falls on a tool window area of a
		/// TabbedPane inside that pane. A point over no pane clears the active pane.
		/// </summary>
		internal void SetActivePaneAt(Point pt)
		{
			Point ptDrawingRelative = Point.Empty;
			ptDrawingRelative.X = pt.X - ClientOffset.Width;
			ptDrawingRelative.Y = pt.Y - ClientOffset.Height;

			SplitData smSide = Layout.splitLayout.SplitAt(ptDrawingRelative);
			if(!smSide.IsEmpty())
			{
				return;
			}

			PinAreaTypes nPinArea;
			PaneCollection pcPane = new PaneCollection(this);
			pcPane.Container = Layout;

			Point point = HostControl.PointToScreen(pt);
			Pane.HitTestValues[] htvReturn = paneLayout.HitTestPaneStickers(point,ref pcPane,out nPinArea);
				
			if(pcPane.PaneCount == 0)
			{
				ActivePane = null;
				return;
			}

			// When the pane holds several TabbedPane controls, the last one found is used.
			int count = pcPane[0].Controls.Count;
			TabbedPane dckpane = null;
			for(int i = 0; i < count; i++)
			{
				Control cn = pcPane[0].Controls[i];
				if(cn is TabbedPane)
					dckpane = (TabbedPane)cn;
			}
			if(dckpane != null)
			{
				if(dckpane.GetToolWindowHitTest(point) != Pane.HitTestValues.None)
				{
					return;
				}
			}
				
			ActivePane = pcPane[0];
		}

		/// <summary>
		/// Only one drag runs at a time; the pane is put in the Dragging state and takes the
		/// capture. For a floating pane the first frame is its float window bounds shrunk by 2
		/// pixels on each side, so 200 by 150 at (100, 80) gives 196 by 146 at (102, 82).
		/// clearFrame records the frame only when a reversible frame was really drawn.
		/// </summary>
		internal void BeginPaneDrag(Pane pnDrag)
		{
			if(paneDragging) return;
			paneDragging = true;
			draggedPane = pnDrag;
			draggedPane.PaneState = PaneStates.Dragging;
			SetDragCapture(true,draggedPane);
			if(draggedPane.FloatToolWindow != null)
			{
				dragFrame = draggedPane.FloatToolWindow.Bounds;
				dragFrame.Inflate(-2,-2);
				if(TryDrawDragFrame())
				{
					clearFrame = dragFrame;
				}
			}
		}

		/// <summary>
		/// Docks a pane back beside the neighbours that RebuildSplitEdges recorded
		/// (SavedToolWindows and SavedEdges), or through RestorePaneToDock when none were recorded.
		/// The saved direction picks the dock side, and Top is used when it is none of the four.
		/// </summary>
		internal void DockPane(Pane pane)
		{
			DockDirections objDD = DockDirections.Top;
			switch(pane.SavedDirection)
			{
				case PinAreaTypes.Top:
				{
					objDD = DockDirections.Top;
					break;
				}
				case PinAreaTypes.Right:
				{
					objDD = DockDirections.Right;
					break;
				}
				case PinAreaTypes.Bottom:
				{
					objDD = DockDirections.Bottom;
					break;
				}
				case PinAreaTypes.Left:
				{
					objDD = DockDirections.Left;
					break;
				}
			}

			if(pane.SavedToolWindows == null)
			{
				RestorePaneToDock(pane);
				return;
			}

			// Only neighbours along one edge are used: the edge of the first kept entry becomes
			// the filter. Null entries are kept with their edge, and a tool window that is hidden,
			// has no pane, or whose pane is not docked is skipped. Example: edges Top, Left, Top
			// with three docked windows a, b, c keep a and c, both on Top.
			ArrayList alEdges = new ArrayList();
			ArrayList alTW = new ArrayList();
			for(int i = pane.SavedToolWindows.Length,j = 0;j < i;j++)
			{
				if(alEdges.Count > 0 && pane.SavedEdges[j] != (Edges)alEdges[0])
					continue;
				if(pane.SavedToolWindows[j] == null)
				{
					alTW.Add(null);
					alEdges.Add(pane.SavedEdges[j]);
					continue;
				}
				ToolWindow tw = pane.SavedToolWindows[j];
				if(!tw.Visible || tw.Pane == null || tw.Pane.PaneState != PaneStates.Docked) continue;
				alTW.Add(tw);
				alEdges.Add(pane.SavedEdges[j]);
			}
			
			ToolWindow[] objTWs = new ToolWindow[alTW.Count];
			Edges[] objEdges = new Edges[alEdges.Count];

			int k = 0;
			foreach(Edges objEdge in alEdges)
				objEdges[k++] = objEdge;
			k = 0;
			for(;k < alTW.Count;k++)
			{
				if(alTW[k] == null)
					objTWs[k] = null;
				else
					objTWs[k] = alTW[k] as ToolWindow;
			}

			alEdges.Clear();
			alTW.Clear();
			
			Pane paneNew = pane;
			PaneSplits splitdata = paneNew.SavedSplitData;
			
			// The selected tool window's docked size takes the saved height and width where they
			// are not -1, and the same values go into the saved split data.
			Size sz = paneNew.SelectedToolWindow.DockedSize;

			if(paneNew.SavedHeight != -1)
			{
				sz.Height = paneNew.SavedHeight;
				splitdata.Height        = paneNew.SavedHeight;
			}
			
			if(paneNew.SavedWidth != -1)
			{
				sz.Width = paneNew.SavedWidth;
				splitdata.Width       = paneNew.SavedWidth;
			}
				
			paneNew.SelectedToolWindow.DockedSize = sz;
			paneNew.SavedSplitData = splitdata;

			// With several tool windows, the selected one is docked on its own and ends up in a
			// pane of its own, read back from selectedtw.Pane. The other tool windows are then
			// added to that pane, those before the selected one at their old index and the rest at
			// the end. The old pane is closed, hidden and, in design mode, destroyed, and its
			// saved restore data is copied to the new pane.
			if(paneNew.ToolWindowCount > 1)
			{
				ToolWindow selectedtw = paneNew.SelectedToolWindow;
				selectedtw.pinnedFlag = true;
				int cnt = paneNew.ToolWindows.IndexOf(selectedtw);
				selectedtw.Dock(objDD,objTWs,objEdges);
				for(int m = 0;m < paneNew.ToolWindowCount;m++)
				{
					if(m >= cnt)
						selectedtw.Pane.AddToolWindowInternal(paneNew.ToolWindows[m],-1,false);
					else
						selectedtw.Pane.AddToolWindowInternal(paneNew.ToolWindows[m],m,false);
				}

				Layout.ClosePane(paneNew);
				paneNew.Visible = false;
				if(toolbarManager.DesignTimeMode)
					toolbarManager.DestroyDesignComponent(paneNew);
				selectedtw.Pane.SavedDirection = paneNew.SavedDirection;
				selectedtw.Pane.SavedEdges = paneNew.SavedEdges;
				selectedtw.Pane.SavedToolWindows = paneNew.SavedToolWindows;
				selectedtw.Pane.SavedHeight = paneNew.SavedHeight;
				selectedtw.Pane.SavedWidth = paneNew.SavedWidth;
				paneNew = selectedtw.Pane;
			}
			else
			{
				paneNew.SelectedToolWindow.pinnedFlag = true;
				paneNew.SelectedToolWindow.Dock(objDD,objTWs,objEdges);
			}

			// The docked pane becomes active. It is then shown, put on the host, brought to the
			// front and has its docked state refreshed.
			ActivePane = paneNew;

			//	Assign physical dimensions to docked panel.		
			paneNew.PinAreaInternal = paneNew.PinArea;
			paneNew.Show();
			paneNew.Parent = HostControl;
			paneNew.BringToFront();
			paneNew.RefreshDockedState();

			//	destroy floating window if it is visible.		
			if(paneNew.FloatToolWindow != null)
			{
				paneNew.FloatToolWindow.Dispose();
				paneNew.FloatToolWindow = null;
			}

			// Only the selected tool window's content stays visible; the other hosted controls are
			// hidden.
			foreach(ToolWindow tw in paneNew.ToolWindows)
			{
				if(tw.HostedControl != null && tw.HostedControl.Visible && tw != paneNew.SelectedToolWindow)
				{
					tw.HideContent();
				}
			}
			paneNew.RecalcLayout();

			// This manager's dock bounds are refreshed first, and then the manager repaints and
			// lays out the band docks.
			RefreshDockLayout();
			
			//	Paint UI objects.		
			toolbarManager.RefreshDockLayout();			
		}

		/// <summary>
		/// Takes an auto-hidden or slid-out pane off its channel and docks it back with DockPane.
		/// Panes in other states are left alone.
		/// </summary>
		internal void PinAutoHiddenPane(Pane pane)
		{
			if(pane.PaneState == PaneStates.AutoHidden ||
				pane.PaneState == PaneStates.AutoVisible)
			{
				Channel ch = pane.Channel;
				// The channel's entry is found by identity. When it exists, it is removed and the
				// dock layout is refreshed before docking.
				Pane p = ch.PinnedPanes.FindPaneByIdentity(pane.IdentityId);
				if(p != null)
				{
					ch.RemovePane(p);
					RefreshDockLayout();
				}
				DockPane(pane);
			}
		}

		/// <summary>
		/// Moves a docked pane to the channel on its PinArea side, or to the left channel when the
		/// side is none of the four; other states are ignored. The pane's docked place is saved and
		/// it leaves the splits first, so DockPane can put it back later.
		/// </summary>
		internal void AutoHidePane(Pane pane)
		{
			if(pane.PaneState == PaneStates.Docked)
			{
				pane.SaveDockPosition();
				Layout.RemovePaneFromSplits(pane);
				
				Channel ch = this.leftChannel;
				switch(pane.PinArea)
				{
					case PinAreaTypes.Left:
						ch = leftChannel;break;
					case PinAreaTypes.Right:
						ch = rightChannel;break;
					case PinAreaTypes.Top:
						ch = topChannel;break;
					case PinAreaTypes.Bottom:
						ch = bottomChannel;break;
				}
				ch.PinnedPanes.AddPaneInternal(pane);
				pane.Channel = ch;
				// Once liveLayout is false, the pane shows slid out when it is visible and active,
				// and goes hidden otherwise. The channel, dock layout and side panels are then
				// laid out again at once. While liveLayout is true the state is not changed here,
				// and the pane takes the slid-out path below.
				if(!liveLayout)
				{
					if(pane.Visible && pane == activePane)
						pane.PaneState = PaneStates.AutoVisible;
					else
						pane.PaneState = PaneStates.AutoHidden;
					ch.RecalculateLayout();
					RefreshDockLayout();
					UpdateSideDockingPanels();
				}
				pane.Dock = DockStyle.None;
				pane.ToolState = ToolbarMessageKind.Visible;
				// When the pane was active and is now slid out, the setter starts its countdown,
				// and StartSlideOut below restarts it with the count reset.
				if(pane == activePane)
					ActivePane = null;
				// A hidden pane leaves the view at once. A slid-out one stays in front and counts
				// down to hide, using its channel tab bounds in host coordinates.
				if(pane.PaneState == PaneStates.AutoHidden)
				{
					pane.RemovePaneAndSplitter();
					return;
				}
				pane.BringToFront();
				Rectangle rc = ch.GetPaneBounds(pane);
				rc.X += pane.Channel.Left;
				rc.Y += pane.Channel.Top;
				StartSlideOut(pane,rc);
			}
		}

		/// <summary>
		/// Puts a pane back where GetRestoreInfo says it was: beside the recorded neighbour panes
		/// on their recorded sides, at the saved width and height (-1 keeps the current size). When
		/// the restore info names a split pane that is pinned or floating, the tool windows go into
		/// that pane instead, and this pane is closed and disposed.
		/// </summary>
		internal void RestorePaneToDock(Pane pane)
		{
			Pane[] paneLocations;
			ToolbarGripStyle[] ddLocations;
			Pane paneSplit;
			PinAreaTypes eDockTo;
			int nWidth;
			int nHeight;
			
			pane.GetRestoreInfo(out paneLocations, out ddLocations, out eDockTo, out nWidth, out nHeight, out paneSplit);
			NotifyPanesChanging();
			if(paneSplit != null && (paneSplit.Pinned || paneSplit.Floating))
			{
				if (pane.ToolWindows.Count > 1)
					paneSplit.AddToolWindows(pane.ToolWindows);
				else
					paneSplit.AddToolWindowInternal(pane.ToolWindows[0], 0, true);

				//	close the floating window of the restored pane.
				if (pane.FloatToolWindow != null)
				{
					pane.FloatToolWindow.Dispose();
					pane.FloatToolWindow = null;
				}

				// A floating pane is only in the manager's collection, so it is removed there; a
				// docked one is closed through the layout.
				if(pane.PaneState == PaneStates.Floating)
					toolbarManager.Panes.RemovePaneInternal(pane);
				else
					paneLayout.ClosePane(pane);
				if(toolbarManager.DesignTimeMode)
					toolbarManager.DestroyDesignComponent(pane);
				pane.Visible = false;
				pane.Dispose();
				NotifyPanesChanged();
				return;
			}
			// The manager's parent does no layout while the pane is sized, docked and shown, and
			// it is laid out once at the end.
			toolbarManager.Parent.SuspendLayout();

			if(nWidth != -1)
				pane.Width = nWidth;
			if(nHeight != -1)
				pane.Height = nHeight;
			
			pane.PaneState = PaneStates.Docked;
			
			//	Assign physical dimensions to docked panel.		
			pane.PinAreaInternal = eDockTo;
			Rectangle rcNoCommit;
			// A commit dock: the pane's own Rect and the split layout change, and the preview
			// rectangle is not used.
			DockPaneWithEdges(pane,paneLocations,ddLocations,true,out rcNoCommit);
			pane.Parent = HostControl;
			pane.RefreshDockedState();

			//	destroy floating window if it is visible.		
			if(pane.FloatToolWindow != null)
			{
				pane.FloatToolWindow.Dispose();
				pane.FloatToolWindow = null;
			}
			pane.Visible = true;

			pane.RecalcLayout();
			pane.BringToFront();

			//	Paint UI objects.		
			toolbarManager.RefreshDockLayout();

			toolbarManager.Parent.ResumeLayout(true);
			NotifyPanesChanged();
		}

		/// <summary>
		/// Works out the two nested rectangles the layout depends on. clientAreaBounds is the host
		/// client area less the band docks, in host coordinates, and dockBounds is that area less
		/// the four channels, in client area coordinates. Panes are moved when the offset between
		/// the two changes; then the pane layout is told the old and new dock size and the side
		/// panels are resized.
		/// </summary>
		internal void RefreshDockLayout()
		{
			if(toolbarManager == null) return;
			if(toolbarManager.BandDockManager == null) return;
			if(hostControl == null) return;
			// Nothing is done while the host form is minimized, so the layout is not worked out
			// against the minimized window.
			Form f = hostControl.FindForm();
			if(f != null && 
			   f.WindowState == FormWindowState.Minimized)
				return;
			
			// The old stickers are dropped because they belong to the old geometry.
			dockStickers.Clear();
			// Kept so the code below can tell whether the dock area moved on the host.
			Size oldOffset = ClientOffset;
			Size objOldSz,objNewSz;
			Point pOldLoc;
			if(dockBounds.IsEmpty)
			{
				objOldSz = Size.Empty;
				pOldLoc  = Point.Empty;
			}
			else
			{
				objOldSz = dockBounds.Size;
				pOldLoc  = dockBounds.Location;
			}

			
			// Once a size is known and liveLayout is still true, the tool windows are refreshed
			// first; RefreshToolWindows sets liveLayout to false.
			if(liveLayout && this.toolbarManager.AutoRedraw && !objOldSz.IsEmpty)
				RefreshToolWindows();

			int top    = hostControl.ClientRectangle.Top;
			int width  = hostControl.ClientRectangle.Width;
			int height = hostControl.ClientRectangle.Height;
			int left   = hostControl.ClientRectangle.Left; 

			// Band docks take space from the client area. The top one moves the top down and
			// shortens the height, and the bottom one only shortens it; the left and right docks
			// do the same for the width.
			Dock objDock   = toolbarManager.BandDockManager.GetDock(DockAreaTypes.Top);
			if(objDock != null)
			{
				top 	+= objDock.Height;
				height 	-= objDock.Height;
			}
			objDock = toolbarManager.BandDockManager.GetDock(DockAreaTypes.Bottom);
			if(objDock != null)
			{
				height 	-= objDock.Height;
			}
			objDock = toolbarManager.BandDockManager.GetDock(DockAreaTypes.Left);
			if(objDock != null)
			{
				left += objDock.Width;
				width -= objDock.Width;
			}
			objDock = toolbarManager.BandDockManager.GetDock(DockAreaTypes.Right);
			if(objDock != null)
			{
				width 	-= objDock.Width;
			}

			//	Restrict tool windows to the area left free by the band docks.
			Point loc = Point.Empty;
			loc.X = left;
			loc.Y = top;
			Size sze = Size.Empty;
			sze.Width  = width;
			sze.Height = height;
			this.clientAreaBounds.Location = loc;
			this.clientAreaBounds.Size = sze;

			// From here on, left and top are in client area coordinates, while width and height
			// carry on from the client area size less the band docks. Example: a client area of
			// 800 by 550 with channels left 24, right 24, top 20 and bottom 0 gives dockBounds
			// (24, 20, 752, 530).
			left = 0;
			top  = 0;
			
			if(topChannel != null)
			{
				top    += topChannel.Height;
				height -= topChannel.Height;
			}
			
			if(bottomChannel != null)
			{
				height -= bottomChannel.Height;
			}
			
			if(leftChannel != null)
			{
				left  += leftChannel.Width;
				width -= leftChannel.Width;
			}
			
			if(rightChannel != null)
			{
				width -= rightChannel.Width;
			}

			// OldPanelSize keeps the previous channel offset for the change test below.
			Size OldPanelSize = channelOffset;
			channelOffset.Width              = left;
			channelOffset.Height             = top;

			// The panes keep their place in dock coordinates: when the band docks or the channels
			// moved the dock area, the panes move with it. The host is not laid out meanwhile: it
			// would place the panes not yet moved again, and so read their places at the new offset.
			if(oldOffset != new Size(left + clientAreaBounds.Left, top + clientAreaBounds.Top) && toolbarManager.Panes != null)
			{
				// ApplyRect gets the new total offset, which is the same sum ClientOffset gives
				// once dockBounds is updated below.
				hostControl.SuspendLayout();
				foreach(Pane pane in toolbarManager.Panes)
					pane.ApplyRect(new Size(left + clientAreaBounds.Left, top + clientAreaBounds.Top));
				hostControl.ResumeLayout(false);
			}

			// While liveLayout is true, the pane layout is resized every time and the tool windows
			// are then refreshed if AutoRedraw is on. The host's layout stays suspended during the
			// resize and is not redone on resume.
			if(liveLayout)
			{
				dockBounds.X       = left;
				dockBounds.Y       = top;
				dockBounds.Width   = width ;
				dockBounds.Height  = height;
				objNewSz = dockBounds.Size;
				hostControl.SuspendLayout();
				paneLayout.OnClientSizeChanged(objOldSz, objNewSz);
				hostControl.ResumeLayout(false);
				if(toolbarManager.AutoRedraw)
					RefreshToolWindows();
			}
			else
			{
				dockBounds.X       = left;
				dockBounds.Y       = top;
				dockBounds.Width   = width ;
				dockBounds.Height  = height;

				objNewSz = dockBounds.Size;
				if(paneLayout != null)
				{
					// With liveLayout false, the pane layout is resized only when the dock size,
					// the channel offset or the location changed, and the change is reported to
					// the designer around it.
					if(objNewSz != objOldSz ||
						channelOffset != OldPanelSize ||
						pOldLoc != this.clientAreaBounds.Location)
					{
						NotifyPanesChanging();

						hostControl.SuspendLayout();
						paneLayout.OnClientSizeChanged(objOldSz, objNewSz);
						hostControl.ResumeLayout(true);

						NotifyPanesChanged();
					}
				}
			}
			// The side panels follow the main pane's new place.
			UpdateSideDockingPanels();
		}

		/// <summary>
		/// Refreshes every tool window of the manager while keeping their docked sizes. The sizes
		/// are saved before the refreshes and written back after, so a refresh cannot leave a
		/// changed DockedSize. Each pane's dock position is saved again, the MDI setup is rerun,
		/// and the saved neighbour edges are rebuilt at the end.
		/// </summary>
		internal void RefreshToolWindows()
		{
			int i = toolbarManager.ToolWindows.Count;
			ToolWindow[] objTWs = new ToolWindow[i];
			// The loops work on an array copy of the collection.
			toolbarManager.ToolWindows.CopyTo(objTWs,0);
			liveLayout = false;
			suppressDesignNotify = true;
			Size[] objSzs = new Size[i];
			for(int k = 0; k < i; k++)
			{
				// The ref local writes straight into the array slot.
				ref Size objSz = ref objSzs[k];
				objSz = objTWs[k].DockedSize;
			}
			for(int j = 0; j < i; j++)
			{
				objTWs[j].Refresh();
			}
			suppressDesignNotify = false;

			for(int j = 0; j < i; j++)
			{
				objTWs[j].DockedSize = objSzs[j];

				if(objTWs[j].Pane != null)
				{
					objTWs[j].Pane.SaveDockPosition();
				}
			}
			// An MDI container host has its child forms re-hosted again.
			if(this.HostControl!=null && this.HostControl is Form)
			{
				Form f = (this.HostControl as Form);
				if(f.IsMdiContainer)
				{
					SetupMdiPane(this,EventArgs.Empty);
					f.MdiChildActivate += new EventHandler(SetupMdiPane);
				}
			}

			// RebuildSplitEdges compares split widths and heights with pane sizes, so the split
			// bounds are recalculated before it runs.
			toolbarManager.RefreshDockLayout();
			Layout.splitLayout.RecalculateBounds();
			RebuildSplitEdges();
		}

		/// <summary>
		/// When the main pane moves, the side panels are sized to the gaps around it. Example: a
		/// dock area 500 high with the main pane at Y 100 and 300 high gives a top panel of 100 and
		/// a bottom panel of 100. Nothing is done before InitializeHost has made the panels.
		/// </summary>
		internal void OnPaneLocationChanged(object sender, EventArgs e)
		{
			Pane pnMain = Layout.Panes.FindPaneByIdentity(0);
			if(pnMain != null)				
			{
				if(topDockingPanel == null) return;
				HostControl.SuspendLayout();
				// The main pane's place in the dock area (its Top and Left are the host's).
				topDockingPanel.Height  = pnMain.Y;
				bottomDockingPanel.Height = dockBounds.Height - (topDockingPanel.Height + pnMain.Height);
				leftDockingPanel.Width   = pnMain.X;
				rightDockingPanel.Width  = dockBounds.Width - (leftDockingPanel.Width + pnMain.Width);
				HideEmptyDockingPanels();
				HostControl.ResumeLayout(true);
				toolbarManager.RefreshDockLayout();
			}
		}

		/// <summary>
		/// A side panel of no size is hidden: Mono gives a window set to no size its former size
		/// back when it is next restacked, and the panel would push the client control.
		/// </summary>
		private void HideEmptyDockingPanels()
		{
			foreach(Control panel in new Control[] { topDockingPanel, bottomDockingPanel, leftDockingPanel, rightDockingPanel })
				panel.Visible = panel.Width > 0 && panel.Height > 0;
		}

		/// <summary>
		/// Sizes the panels the same way as OnPaneLocationChanged, but a slid-out pane is hidden
		/// first and put back into its splitter afterwards. Nothing is sized until the main pane
		/// and the panels exist.
		/// </summary>
		internal void UpdateSideDockingPanels()
		{
			Pane prt = this.Layout.GetAutoVisiblePane();
			if(prt != null)
			{
				prt.Visible = false;
			}

			Pane pnMain = Layout.Panes.FindPaneByIdentity(0);
			if(pnMain != null && topDockingPanel != null)				
			{
				HostControl.SuspendLayout();
				// The main pane's place in the dock area (its Top and Left are the host's).
				topDockingPanel.Height  = pnMain.Y;
				bottomDockingPanel.Height = dockBounds.Height - (topDockingPanel.Height + pnMain.Height);
				leftDockingPanel.Width   = pnMain.X;
				rightDockingPanel.Width  = dockBounds.Width - (leftDockingPanel.Width + pnMain.Width);
				HideEmptyDockingPanels();
				HostControl.ResumeLayout(true);
				toolbarManager.RefreshDockLayout();
			}
			// The slid-out pane slides out again beside its channel's new place.
			if(prt != null)
				prt.InsertIntoSplitter();
		}

		/// <summary>
		/// Gives every pane of the manager the current dock height and width through SetPaneRect.
		/// </summary>
		internal void ResizePanes()
		{
			int l = this.toolbarManager.Panes.PaneCount;
			for(int j = 0;j < l;j++)
			{
				Pane prt = this.toolbarManager.Panes[j];
				prt.SetPaneRect(dockBounds.Height, dockBounds.Width);
			}
		}

		internal void InvalidateChannels()
		{
			this.RefreshChannels();
		}

		/// <summary>
		/// Lays out and repaints every pane, skipping index 0 when the manager is an EzMdi
		/// container. A visible drag frame is erased first and drawn again afterwards, so the
		/// reversible frame is drawn over the repainted pixels.
		/// </summary>
		internal void RefreshPaneLayout()
		{
			bool bRedraw = this.dragFrameVisible;
			this.ClearDragPreview(false);
			int nCount = paneLayout.PaneCount;
			int j = 0;
			if(this.toolbarManager.EzMdiContainer)
				j = 1;
			for(;j < nCount;j++)
			{
				Pane objPane = paneLayout.Panes[j];
				objPane.RecalcLayout();
				objPane.Invalidate(true);
				objPane.Update();
			}
			if(bRedraw)
				this.ShowDragFrame();
		}

		/// <summary>
		/// Each existing channel recomputes its layout and repaints.
		/// </summary>
		private void RefreshChannels()
		{
			if(this.topChannel != null)
			{
				this.topChannel.RecalculateLayout();
				this.topChannel.Invalidate();
			}
			if(this.rightChannel != null)
			{
				this.rightChannel.RecalculateLayout();
				this.rightChannel.Invalidate();
			}
			if(this.bottomChannel != null)
			{
				this.bottomChannel.RecalculateLayout();
				this.bottomChannel.Invalidate();
			}
			if(this.leftChannel != null)
			{
				this.leftChannel.RecalculateLayout();
				this.leftChannel.Invalidate();
			}
		}

		/// <summary>
		/// Docks paneNew against a whole side or beside paneSplit, either for real (bCommit) or
		/// into rcNoCommitPane as a preview that leaves the pane unchanged. The pane's Allow flags
		/// are checked against paneSplit's side when paneSplit is a pane other than the main one,
		/// and against smPane otherwise. A disallowed side returns with an empty rectangle.
		/// </summary>
		internal void DockPaneToSide(ref Pane paneNew, Pane paneSplit, ToolDragState smPane, bool bCommit, out Rectangle rcNoCommitPane)
		{
			rcNoCommitPane = Rectangle.Empty;
			if(paneNew == null)
				return;
			if(paneSplit != null && paneSplit.IdentityId > 0)
			{
				switch(paneSplit.PinArea)
				{
					case PinAreaTypes.Top:
						if(!paneNew.AllowDockTop) return;
						break;
					case PinAreaTypes.Bottom:
						if(!paneNew.AllowDockBottom) return;
						break;
					case PinAreaTypes.Right:
						if(!paneNew.AllowDockRight) return;
						break;
					case PinAreaTypes.Left:
						if(!paneNew.AllowDockLeft) return;
						break;
				}
			}
			else
			{
				switch(smPane)
				{
					case ToolDragState.AddBottom:
						if(!paneNew.AllowDockBottom) return;
						break;
					case ToolDragState.AddTop:
						if(!paneNew.AllowDockTop) return;
						break;
					case ToolDragState.AddRight:
						if(!paneNew.AllowDockRight) return;
						break;
					case ToolDragState.AddLeft:
						if(!paneNew.AllowDockLeft) return;
						break;
					case ToolDragState.Bottom:
						if(!paneNew.AllowDockBottom) return;
						break;
					case ToolDragState.Top:
						if(!paneNew.AllowDockTop) return;
						break;
					case ToolDragState.Right:
						if(!paneNew.AllowDockRight) return;
						break;
					case ToolDragState.Left:
						if(!paneNew.AllowDockLeft) return;
						break;
				}
			}
			// On commit, an already docked pane first leaves its splits so it is not in the layout
			// twice; any other pane becomes Docked.
			if(bCommit)
			{
				if(paneNew.PaneState == PaneStates.Docked)
				{
					paneLayout.RemovePaneFromSplits(paneNew);
				}
				else
					paneNew.PaneState = PaneStates.Docked;
			}

			// The Add states, recognised by value as AddTop and above, dock against the layout's
			// first pane (GetPaneAt(0)) in the matching slot. The plain states split paneSplit, or
			// that first pane when paneSplit is null.
			if(smPane >= ToolDragState.AddTop)
			{
				DockSlot objDir = DockSlot.Top;
				switch(smPane)
				{
					case ToolDragState.AddBottom:
						objDir = DockSlot.Bottom;
						break;
					case ToolDragState.AddLeft:
						objDir = DockSlot.Left;
						break;
					case ToolDragState.AddRight:
						objDir = DockSlot.Right;
						break;
					case ToolDragState.AddTop:
						objDir = DockSlot.Top;
						break;
				}
				// In the Add path only the size across the side is taken from DockedSize: the
				// height for top and bottom panes, the width for left and right ones. A zero size
				// is not applied.
				if(paneNew.DockedSize.Height != 0)
				{
					if(paneNew.PinArea == PinAreaTypes.Bottom ||
						paneNew.PinArea == PinAreaTypes.Top)
					{
						if(bCommit)
							paneNew.Height = paneNew.DockedSize.Height;
						else
							rcNoCommitPane.Height = paneNew.DockedSize.Height;
					}
				}

				if(paneNew.DockedSize.Width != 0)
				{
					if(paneNew.PinArea == PinAreaTypes.Right ||
						paneNew.PinArea == PinAreaTypes.Left)
					{
						if(bCommit)
							paneNew.Width = paneNew.DockedSize.Width;
						else
							rcNoCommitPane.Width = paneNew.DockedSize.Width;
					}
				}

				if(paneLayout != null)
				{
					if(bCommit)
						paneLayout.DockPane(paneLayout.GetPaneAt(0).Name, objDir, ref paneNew, false, bCommit);
					else
						paneLayout.SplitPaneRect(paneLayout.GetPaneAt(0).Name, objDir, ref paneNew, false, ref rcNoCommitPane);
				}
			}
			else
			{
				if(paneSplit == null)
					paneSplit = paneLayout.GetPaneAt(0);
				DockSlot objDir = DockSlot.Top;
				switch(smPane)
				{
					case ToolDragState.Bottom:
						objDir = DockSlot.Bottom;
						break;
					case ToolDragState.Left:
						objDir = DockSlot.Left;
						break;
					case ToolDragState.Right:
						objDir = DockSlot.Right;
						break;
				}
				// In the split path both dimensions of DockedSize are applied, each only when it
				// is not zero.
				Size sz = paneNew.DockedSize;
				if(sz.Height != 0)
				{
					if(bCommit)
						paneNew.Height = sz.Height;
					else
						rcNoCommitPane.Height = sz.Height;
				}
				if(sz.Width != 0)
				{
					if(bCommit)
						paneNew.Width = sz.Width;
					else
						rcNoCommitPane.Width = sz.Width;
				}
				if(bCommit)
					paneLayout.DockPane(paneSplit.Name, objDir, ref paneNew, false, bCommit);
				else
					paneLayout.SplitPaneRect(paneSplit.Name, objDir, ref paneNew, false, ref rcNoCommitPane);
			}
			// The committed rectangle becomes the new docked size.
			if(bCommit)
				paneNew.DockedSize = paneNew.Rect.Size;

			int l = toolbarManager.Panes.PaneCount;
			
			// Once liveLayout is false, the way the pane was docked is recorded in its saved split
			// data: the method, the pane it was split from (0 for none) and no relative placement.
			// Other panes that recorded this pane as a relative neighbour get -1 in its place, and
			// panes split from it lose their split data.
			if(!liveLayout)
			{
				if(bCommit)
					NotifyPanesChanging();
				paneLayout.SaveAllPaneSizes();

				PaneSplits splitdata = paneNew.SavedSplitData;
				splitdata.SplitMethod = smPane;
				if(paneSplit == null)
					splitdata.SplitPaneID = 0;
				else
					splitdata.SplitPaneID = paneSplit.IdentityId;
				splitdata.RelativeAdd = false;
				splitdata.PaneIDsRelative = null;
				splitdata.PaneRelativeLocations = null;

				for(int j = 0 ;j < l;j++)
				{
					Pane pane = toolbarManager.Panes[j];
					if(pane.IdentityId != paneNew.IdentityId)
					{
						PaneSplits splitdata1 = pane.SavedSplitData;
						if(splitdata1.RelativeAdd)
						{
							int ct = splitdata1.PaneIDsRelative.Length;
							for(int k = 0;k < ct;k++)
							{
								if(splitdata1.PaneIDsRelative[k] == paneNew.IdentityId)
								{
									splitdata1.PaneIDsRelative[k] = -1;
								}
							}
						}
						else if(splitdata1.SplitPaneID == paneNew.IdentityId)
						{
							pane.ResetSplitData();
						}
					}
				}
				paneNew.BringToFront();
				paneNew.SavedSplitData = splitdata;

				if(bCommit)
				{
					NotifyPanesChanged();
				}
			}
		}

		/// <summary>
		/// Docks paneNew on its PinArea side between the given neighbour panes, each with the grip
		/// side at the same index of rlLocations, for real or as a preview in rcNoCommit. Without
		/// usable neighbours it falls back to DockPaneToSide with the Add state of that side (Left
		/// for any other side). Otherwise it builds an edge table, derives the four bounds from the
		/// splits, and on commit rewires the splits and pushes aside the panes in the way.
		/// </summary>
		internal void DockPaneWithEdges(Pane paneNew, Pane[] panes, ToolbarGripStyle[] rlLocations, bool bCommit, out Rectangle rcNoCommit)
		{
			rcNoCommit = Rectangle.Empty;
			if(paneNew == null)
				return;
			PinAreaTypes eSide = paneNew.PinArea;
			switch(eSide)
			{
				case PinAreaTypes.Top:
					if(!paneNew.AllowDockTop) return;
					break;
				case PinAreaTypes.Bottom:
					if(!paneNew.AllowDockBottom) return;
					break;
				case PinAreaTypes.Right:
					if(!paneNew.AllowDockRight) return;
					break;
				case PinAreaTypes.Left:
					if(!paneNew.AllowDockLeft) return;
					break;
			}
			// Same as in DockPaneToSide: on commit a docked pane leaves its splits first, and any
			// other pane becomes Docked.
			if(bCommit)
			{
				if(paneNew.PaneState == PaneStates.Docked)
				{
					paneLayout.RemovePaneFromSplits(paneNew);
				}
				else
					paneNew.PaneState = PaneStates.Docked;
			}
			// With no neighbour lists, the pane docks against the whole side.
			if(panes == null || rlLocations == null)
			{
				switch(eSide)
				{
					case PinAreaTypes.Top:
						DockPaneToSide(ref paneNew, null, ToolDragState.AddTop, bCommit, out rcNoCommit);
						break;
					case PinAreaTypes.Right:
						DockPaneToSide(ref paneNew, null, ToolDragState.AddRight, bCommit, out rcNoCommit);
						break;
					case PinAreaTypes.Bottom:
						DockPaneToSide(ref paneNew, null, ToolDragState.AddBottom, bCommit, out rcNoCommit);
						break;
					default:
						DockPaneToSide(ref paneNew, null, ToolDragState.AddLeft, bCommit, out rcNoCommit);
						break;
				}
				return;
			}
			
			// The two arrays are brought to a common length: extra panes are cut off, and when
			// there are more locations only the first nCountPanes of them are used below.
			int nCountPanes = panes.Length, nCountLocations = rlLocations.Length;
			int nCount = 0;
			int n;
			if(nCountPanes > nCountLocations)
			{
				Pane[] objTmpPanes = new Pane[nCountLocations];
				nCount = objTmpPanes.Length;
				for(n = 0;n < nCount;n++)
				{
					objTmpPanes[n] = panes[n];
				}
				panes = new Pane[nCount];
				objTmpPanes.CopyTo(panes,0);
				nCountPanes = nCount;
			}
			else if(nCountPanes < nCountLocations)
			{
				ToolbarGripStyle[] objTmpLocations = new ToolbarGripStyle[nCountLocations];
				nCount = objTmpLocations.Length;
				for(n = 0;n < nCount;n++)
				{
					objTmpLocations[n] = rlLocations[n];
				}
				rlLocations = new ToolbarGripStyle[nCount];
				objTmpLocations.CopyTo(rlLocations,0);
			}
			
			// A null neighbour stands for the main pane (id 0), and neighbours that are not docked
			// are dropped. Example: panes [A docked, B floating, C docked] with locations [Top,
			// Left, Right] leave [A, C] with [Top, Right].
			int nCount1 = 0;
			Pane[] objTmp1Panes = new Pane[nCountLocations];
			ToolbarGripStyle[] objTmp1Locations = new ToolbarGripStyle[nCountLocations];
			for(n = 0;n < nCountPanes;n++)
			{
				Pane objPane = panes[n];
				if(objPane == null)
					objPane = paneLayout.GetPaneById(0);
				if(objPane.PaneState == PaneStates.Docked)
				{
					objTmp1Panes[nCount1] = objPane;
					objTmp1Locations[nCount1] = rlLocations[n];
					nCount1++;
				}
			}
			panes = new Pane[nCount1];
			rlLocations = new ToolbarGripStyle[nCount1];

			nCountPanes = panes.Length;

			for(n = 0;n < nCountPanes;n++)
			{
				panes[n]		= objTmp1Panes[n];
				rlLocations[n]	= objTmp1Locations[n];
			}

			if(nCountPanes == 0)
			{
				switch(eSide)
				{
					case PinAreaTypes.Top:
						DockPaneToSide(ref paneNew, null, ToolDragState.AddTop, bCommit, out rcNoCommit);
						break;
					case PinAreaTypes.Right:
						DockPaneToSide(ref paneNew, null, ToolDragState.AddRight, bCommit, out rcNoCommit);
						break;
					case PinAreaTypes.Bottom:
						DockPaneToSide(ref paneNew, null, ToolDragState.AddBottom, bCommit, out rcNoCommit);
						break;
					default:
						DockPaneToSide(ref paneNew, null, ToolDragState.AddLeft, bCommit, out rcNoCommit);
						break;
				}
				return;
			}

			// The size across the side comes from the saved dock size. GetSavedDockSize returns
			// two sizes and the side they were saved on, and which size is used depends on whether
			// that side was top or bottom, or left or right. With no saved side, DockedSize is
			// used.
			if(paneNew.DockedSize.Height != 0)
			{
				if(paneNew.PinArea == PinAreaTypes.Bottom ||
					paneNew.PinArea == PinAreaTypes.Top)
				{
					int sng=paneNew.DockedSize.Height;
					int savedsng = 0;
					int savedsngDock = 0;
					PinAreaTypes savedpa = PinAreaTypes.None;
					paneNew.GetSavedDockSize(out savedsng, out savedsngDock, out savedpa);
					if(savedpa == PinAreaTypes.Bottom || savedpa == PinAreaTypes.Top)
						sng = savedsngDock;
					else if(savedpa == PinAreaTypes.Right ||
						savedpa == PinAreaTypes.Left)
						sng = savedsng;
					if(bCommit)
						paneNew.Height = sng;
					else
						rcNoCommit.Height = sng;
				}
			}

			if(paneNew.DockedSize.Width != 0)
			{
				if(paneNew.PinArea == PinAreaTypes.Left ||
					paneNew.PinArea == PinAreaTypes.Right)
				{
					int sgn=paneNew.DockedSize.Width;
					int savedsng = 0;
					int savedsngDock = 0;
					PinAreaTypes savedpa = PinAreaTypes.None;
					paneNew.GetSavedDockSize(out savedsng, out savedsngDock, out savedpa);
					if(savedpa == PinAreaTypes.Bottom || savedpa == PinAreaTypes.Top)
						sgn = savedsng;
					else if(savedpa == PinAreaTypes.Right ||
						savedpa == PinAreaTypes.Left)
						sgn = savedsngDock;
					if(bCommit)
						paneNew.Width  = sgn;
					else
						rcNoCommit.Width  = sgn;
				}
			}

			// BuildEdgeTable may dock the pane directly beside a single neighbour, and bDone then
			// ends the work here.
			Pane.EdgeTable objTable = new Pane.EdgeTable();
			this.BuildEdgeTable(ref objTable, panes, rlLocations, ref paneNew, bCommit, out bool bDone, ref rcNoCommit);

			if(bDone == true)
			{
				if(bCommit)
				{
					paneNew.BringToFront();
					paneNew.DockedSize = paneNew.Rect.Size;
				}
				return;
			}
			this.SortEdgeTable(ref objTable);

			// -1 marks a bound that is not yet known; ComputeCommittedBounds or
			// ComputeUncommittedBounds fills the rest.
			int sngTop    = -1;
			int sngLeft   = -1;
			int sngRight  = -1;
			int sngBottom = -1;
			bool lalready = false, ralready = false, tdalready = false, balready = false;

			int d,c;
			// Records which edge kinds the table holds at all. These flags decide below whether a
			// neighbour's extent may widen the pane along the other axis.
			for(d = objTable.Count,c = 0;c < d;c++)
			{
				switch(objTable[c].Kind)
				{
					case Pane.EdgeKind.Top:
						tdalready = true;
						break;
					case Pane.EdgeKind.Bottom:
						balready = true;
						break;
					case Pane.EdgeKind.Left:
						lalready = true;
						break;
					case Pane.EdgeKind.Right:
						ralready = true;
						break;
				}
			}

			// Each edge sets the bound on its side from its split, 2 pixels inside the split
			// bounds to match the Left + 2 and Top + 2 tests used further down, and may take the
			// pane's extent along that side from the neighbour pane. Edges whose split no longer
			// exists are skipped.
			for(int i = 0;i < objTable.Count;)
			{
				SplitData rlItemEx = this.Layout.splitLayout.FindById(objTable[i].SplitId);
				if(rlItemEx.IsEmpty())
				{
					i++;
					continue;
				}
				
				switch(objTable[i].Kind)
				{
					// A Top edge puts the new pane's top at the split's bottom less 2, keeping the
					// highest such split when there are several. The left and right bounds come
					// from the neighbour's Left and Right.
					case Pane.EdgeKind.Top:
						if(sngTop == -1)
							sngTop = rlItemEx.Bounds.Bottom - 2;
						else if(sngTop > rlItemEx.Bounds.Bottom)
							sngTop = rlItemEx.Bounds.Bottom - 2;

						// The neighbour's extent is used when it is a pane other than the main
						// one, when the split is an inner one (id above 3), or when the new pane
						// is on the top or bottom side.
						if(!balready)
						{
							if(objTable[i].Pane.IdentityId > 0 || objTable[i].SplitId > 3 || paneNew.PinArea == PinAreaTypes.Top || paneNew.PinArea == PinAreaTypes.Bottom)
							{
								int sng = objTable[i].Pane.Left;
								if(sngLeft < 0 || sng < sngLeft)
									sngLeft = sng;
							}
						}
						if(!tdalready)
						{
							if(objTable[i].Pane.IdentityId > 0 || objTable[i].SplitId > 3 || paneNew.PinArea == PinAreaTypes.Top || paneNew.PinArea == PinAreaTypes.Bottom)
							{
								int sng = objTable[i].Pane.Right;
								if(sngRight < 0 || sng > sngRight)
									sngRight = sng;
							}
						}
						break;
					// A Left edge kind sets the right bound from the split's left plus 2, keeping
					// the rightmost, and takes the top and bottom from the neighbour.
					case Pane.EdgeKind.Left:
						if(sngRight == -1)
							sngRight = rlItemEx.Bounds.Left + 2;
						else if(sngRight < rlItemEx.Bounds.Left)
							sngRight = rlItemEx.Bounds.Left + 2;
						
						if(!ralready)
						{
							if(objTable[i].Pane.IdentityId > 0 || objTable[i].SplitId > 3 || paneNew.PinArea == PinAreaTypes.Left || paneNew.PinArea == PinAreaTypes.Right)
							{
								int sng = objTable[i].Pane.Top;
								if(sngTop < 0 || sng < sngTop)
									sngTop = sng;
							}
						}
						if(!lalready)
						{
							if(objTable[i].Pane.IdentityId > 0 || objTable[i].SplitId > 3 || paneNew.PinArea == PinAreaTypes.Left || paneNew.PinArea == PinAreaTypes.Right)
							{
								int sng = objTable[i].Pane.BottomBoundary;
								if(sngBottom < 0 || sng > sngBottom)
									sngBottom = sng;
							}
						}
						break;
					// A Bottom edge kind sets the bottom from the split's top plus 2, keeping the
					// lowest, and takes the left and right from the neighbour.
					case Pane.EdgeKind.Bottom:
						if(sngBottom == -1)
							sngBottom = rlItemEx.Bounds.Top + 2;
						else if(sngBottom < rlItemEx.Bounds.Top)
							sngBottom = rlItemEx.Bounds.Top + 2;
						//	align the left and right edges for the top/bottom case.
						if(!(lalready))
						{
							if(objTable[i].Pane.IdentityId > 0 || objTable[i].SplitId > 3 || paneNew.PinArea == PinAreaTypes.Top || paneNew.PinArea == PinAreaTypes.Bottom)
							{
								int sng = objTable[i].Pane.Left;
								if(sngLeft < 0 || sng < sngLeft)
									sngLeft = sng;
							}
						}
						if(!ralready)
						{				
							if(objTable[i].Pane.IdentityId > 0 || objTable[i].SplitId > 3 || paneNew.PinArea == PinAreaTypes.Top || paneNew.PinArea == PinAreaTypes.Bottom)
							{
								int sng = objTable[i].Pane.Right;
								if(sngRight < 0 || sng > sngRight)
									sngRight = sng;
							}
						}
						break;
					// A Right edge kind sets the left bound from the split's right less 2, keeping
					// the leftmost, and takes the top and bottom from the neighbour.
					case Pane.EdgeKind.Right:
						if(sngLeft == -1)
							sngLeft = rlItemEx.Bounds.Right - 2;
						else if(sngLeft > rlItemEx.Bounds.Right)
							sngLeft = rlItemEx.Bounds.Right - 2;

						if(!tdalready)
						{
							if(objTable[i].Pane.IdentityId > 0 || objTable[i].SplitId > 3 || paneNew.PinArea == PinAreaTypes.Left || paneNew.PinArea == PinAreaTypes.Right)
							{
								int sng = objTable[i].Pane.Top;
								if(sngTop < 0 || sng < sngTop)
									sngTop = sng;
							}
						}
						if(!balready)
						{
							if(objTable[i].Pane.IdentityId > 0 || objTable[i].SplitId > 3 || paneNew.PinArea == PinAreaTypes.Left || paneNew.PinArea == PinAreaTypes.Right)
							{
								int sng = objTable[i].Pane.BottomBoundary;
								if(sngBottom < 0 || sng > sngBottom)
									sngBottom = sng;
							}
						}
						break;
					default:
						break;
				}
				i++;
			}
			// Crossed bounds drop the far one so it is worked out again. Example: a top of 200 and
			// a bottom of 150 keep only the top, and the height then comes from the pane.
			if(sngTop != -1 && sngBottom != -1 && sngTop >= sngBottom)
				sngBottom = -1;
			if(sngLeft != -1 && sngRight != -1 && sngLeft >= sngRight)
				sngRight = -1;

			// A commit writes into the pane, and a preview writes into rcNoCommit.
			if (bCommit)
				ComputeCommittedBounds(ref sngTop, ref sngRight, ref sngBottom, ref sngLeft, ref paneNew);
			else
				ComputeUncommittedBounds(ref sngTop, ref sngRight, ref sngBottom, ref sngLeft, paneNew, ref rcNoCommit);

			if(bCommit)
				paneNew.Rect = Rectangle.FromLTRB(sngLeft,sngTop,sngRight,sngBottom);
			else
				rcNoCommit = Rectangle.FromLTRB(sngLeft,sngTop,sngRight,sngBottom);

			// Splits that cross the new rectangle are collected, and the rectangle is cut back
			// until no perpendicular split runs into it.
			ArrayList alSplit = new ArrayList();
			if(bCommit)
				this.CollectSplitsForCommit(ref alSplit,ref paneNew);
			else
				this.CollectSplitsForPreview(ref alSplit,paneNew,ref rcNoCommit);

			// Only a commit rewires the split layout.
			if(bCommit)
			{
				ArrayList alTops = new ArrayList(),alTemp = new ArrayList();
				Edges toEdge = Edges.Top;

				// toEdge is the side of the new pane that faces into the dock area: Bottom for a
				// top pane, Left for a right pane, and so on. The first neighbour on the same side
				// with an Add grip overrides it; for example, AddTop gives Bottom.
				PinAreaTypes eSterring = paneNew.PinArea;
				switch(eSterring)
				{
					case PinAreaTypes.Top:
						toEdge = Edges.Bottom;break;
					case PinAreaTypes.Right:
						toEdge = Edges.Left;break;
					case PinAreaTypes.Bottom:
						toEdge = Edges.Top;break;
					case PinAreaTypes.Left:
						toEdge = Edges.Right;break;
				}
				int nLocations = rlLocations.Length;
				for(int i = 0;i < nLocations;i++)
				{
					ToolbarGripStyle dd = rlLocations[i];
					Pane p = panes[i];
					if(p == null) continue;
					if(p.PinArea != paneNew.PinArea) continue;
					if(dd == ToolbarGripStyle.AddTop) {toEdge = Edges.Bottom;break;}else
					if(dd == ToolbarGripStyle.AddBottom) {toEdge = Edges.Top;break;}else
					if(dd == ToolbarGripStyle.AddLeft) {toEdge = Edges.Right;break;}else
					if(dd == ToolbarGripStyle.AddRight) {toEdge = Edges.Left;break;}
				}
					
				// Each case joins the new pane to the splits that border it, takes over the panes
				// it overlaps on the split it faces, makes a new split on that face, and pushes
				// the taken-over panes away from it.
				switch (toEdge)
				{
					// Pane on the top. The splits at its left and right edges take it as their
					// second and first pane. The split along its top edge hands over its second
					// panes that overlap the new pane horizontally, and these are pushed down
					// below the new split.
					case Edges.Bottom:
					{
						int count = alSplit.Count;
						for(int k = 0; k < count; k++)
						{
							SplitData split = this.paneLayout.splitLayout.FindById((int)alSplit[k]);
							if(split.IsEmpty())
								continue;
							if(split.Bounds.Left + 2 == paneNew.Rect.Left)
							{
								split.SecondPanes.Add(paneNew.IdentityId);
								paneNew.LeftSplitId = split.Id;
							}
							else if(split.Bounds.Left + 2 == paneNew.Rect.Right)
							{
								split.FirstPanes.Add(paneNew.IdentityId);
								paneNew.RightSplitId = split.Id;
							}
							else if(split.Bounds.Top + 2 == paneNew.Rect.Top)
							{
								// Panes on the far side of this split that overlap the new pane
								// horizontally are moved into alTemp to be pushed aside. paneIndex is
								// stepped back after each Remove so no entry is skipped.
								for(int paneIndex = 0; paneIndex < split.SecondPanes.Count;paneIndex++)
								{
									int id = (int)split.SecondPanes[paneIndex];
									Pane p = this.paneLayout.GetPaneById(id);
									if(p != null)
									{
										if(p.Rect.Left >= paneNew.Rect.Left && p.Rect.Left < paneNew.Rect.Right
											|| (p.Rect.Right <= paneNew.Rect.Right && 
											p.Rect.Right > paneNew.Rect.Left))
										{
											alTemp.Add(id);
											split.SecondPanes.Remove(id);
											paneIndex--;
										}
									}
								}
								split.SecondPanes.Add(paneNew.IdentityId);
								paneNew.TopSplitId = split.Id;
							}
						}
						// New split below the new pane, which is its first pane; it is added to
						// the layout once the panes below are placed.
						SplitData newSplit = new SplitData(-1, ToolRowMode.Vertical, Rectangle.Empty);

						newSplit.FirstPanes.Add(paneNew.IdentityId);
						paneNew.BottomSplitId = newSplit.Id;
						foreach(int paneId in alTemp)
						{
							Pane p = this.paneLayout.GetPaneById(paneId);
							if(p == null)
							{
								alTops.Add(paneId);
								continue;
							}
							// The main pane shrinks by the new pane's height but keeps at least 23
							// pixels, and below 46 pixels in all the two share the height evenly.
							// Example: main 100 and new 90 leave 10, so the main pane gets 23 and
							// the new one 77; main 40 gives 20 and 20. The main pane then moves
							// down by the new pane's height.
							if(paneId == 0)
							{
								if(p.Height - paneNew.Height < 23)
								{
									if(p.Height < 46)
									{
										int sng = p.Height;
										p.Height = sng/2;
										paneNew.Height = sng - p.Height;
									}
									else
									{
										int sng = p.Height - paneNew.Height;
										p.Height = 23;
										paneNew.Height += sng - 23;
									}
								}
								else
									p.Height -= paneNew.Height;
								p.SetBounds(p.Left, p.Top + paneNew.Height, 0, 0, BoundsSpecified.Y);
								alTops.Add(paneId);
								newSplit.SecondPanes.Add(p.IdentityId);
								p.TopSplitId = newSplit.Id;
								p.SetPaneRect(DockBounds.Height, DockBounds.Width);
								paneLayout.ReplacePane(p);
							}
							else
							{
								// A pane docked left or right below the new one is adjusted once
								// by AdjustTopPinnedPanes. It is hidden while SetPaneRect runs and
								// shown again if it was visible.
								if(p.PinArea == PinAreaTypes.Right || p.PinArea == PinAreaTypes.Left)
								{
									ArrayList rg = new ArrayList();
									rg.Add(paneId);
									p.TopSplitId = newSplit.Id;
									newSplit.SecondPanes.Add(p.IdentityId);
									if(!alTops.Contains(paneId))
									{
										paneLayout.AdjustTopPinnedPanes(rg, ref alTops, paneNew.Height);
										bool vis = p.Visible;
										if(vis)
											p.Visible = false;
										p.SetPaneRect(DockBounds.Height, DockBounds.Width);
										if(vis)
											p.Visible = true;
										paneLayout.ReplacePane(p);
									}
									continue;
								}
								// A top or bottom pane moves down by the new pane's height. When
								// its bottom then comes within 23 pixels of the dock bottom, it is
								// clamped there, or it shares its height with the new pane when it
								// would start less than 46 pixels above the bottom. Example: dock
								// bottom 500, pane 300 to 400, new height 120: it moves to 420,
								// its height becomes 500 - 23 - 420 = 57, and shift is 77.
								int t = p.Bottom;
								int shift = paneNew.Height;
								p.SetBounds(p.Left, p.Top + shift, 0, 0, BoundsSpecified.Y);
								if(p.Bottom >= DockBounds.Bottom - 23)
								{
									if(p.Top + 46 > DockBounds.Bottom)
									{
										int sng = p.Height;
										p.Height = sng/2;
										paneNew.Height = sng - p.Height;
										p.SetBounds(p.Left,paneNew.Bottom,0,0,
											BoundsSpecified.Location);
										// shift holds how far this pane's bottom really moved.
										// Panes below it are shifted by this amount, not by the
										// new pane's full height.
										shift = p.Bottom - t;
									}
									else
									{
										p.Height = DockBounds.Bottom - 23 - p.Top;
										shift = p.Bottom - t;
									}
									if(shift < 0)
										shift *= -1;
								}
								alTops.Add(paneId);
								SplitData rlItem = this.paneLayout.splitLayout.FindById(p.BottomSplitId);
								if(!rlItem.IsEmpty() && rlItem.SecondPanes.Count > 0)
								{
									paneLayout.AdjustTopPinnedPanes(rlItem.SecondPanes, ref alTops, shift);
								}
								newSplit.SecondPanes.Add(p.IdentityId);
								p.TopSplitId = newSplit.Id;
								p.SetPaneRect(DockBounds.Height, DockBounds.Width);
								paneLayout.ReplacePane(p);
							}
						}
						// The new pane and split join the layout last, and the split bounds are
						// recalculated from the final pane places.
						paneLayout.AddPane(paneNew);
						paneLayout.splitLayout.AddSplit(newSplit);
						paneLayout.splitLayout.RecalculateBounds();
						break;
					}
						
					// Pane on the right, the mirror of the top case across the vertical axis. The
					// split on its right edge hands over its first panes that overlap it
					// vertically, and these are pushed left of a new horizontal split whose second
					// pane is the new pane.
					case Edges.Left:
					{
						int count = alSplit.Count;
						for(int k = 0; k < count; k++)
						{
							SplitData split = this.paneLayout.splitLayout.FindById((int)alSplit[k]);
							if(split.IsEmpty())
								continue;
							if(split.Bounds.Top + 2 == paneNew.Rect.Top)
							{
								split.SecondPanes.Add(paneNew.IdentityId);
								paneNew.TopSplitId = split.Id;
							}
							else if(split.Bounds.Top + 2 == paneNew.Rect.Bottom)
							{
								split.FirstPanes.Add(paneNew.IdentityId);
								paneNew.BottomSplitId = split.Id;
							}
							else if(split.Bounds.Left + 2 == paneNew.Rect.Right)
							{
								for(int paneIndex = 0;paneIndex < split.FirstPanes.Count;paneIndex++)
								{
									int id = (int)split.FirstPanes[paneIndex];
									Pane p = paneLayout.GetPaneById(id);
									if(p != null)
									{
										if(p.Rect.Top >= paneNew.Rect.Top && p.Rect.Top < paneNew.Rect.Bottom
											|| (p.Rect.Bottom <= paneNew.Rect.Bottom && 
											p.Rect.Bottom > paneNew.Rect.Top))
										{
											alTemp.Add(id);
											split.FirstPanes.Remove(id);
											paneIndex--;
										}
									}
								}
								split.FirstPanes.Add(paneNew.IdentityId);
								paneNew.RightSplitId = split.Id;
							}
						}
						SplitData newSplit = new SplitData(-1, ToolRowMode.Horizontal, Rectangle.Empty);
						newSplit.SecondPanes.Add(paneNew.IdentityId);
						paneNew.LeftSplitId = newSplit.Id;
						foreach(int paneId in alTemp)
						{
							Pane p = this.paneLayout.GetPaneById(paneId);
							if(p == null)
							{
								alTops.Add(paneId);
								continue;
							}
							// The main pane loses the new pane's width with the same 23 and 46
							// pixel limits. When it is held at 23, the new pane keeps its right
							// edge and its left moves. Example: main 100 and new 90 give main 23
							// and new 77, with the new pane's X moved right by 13.
							if(paneId == 0)
							{
								if(p.Width - paneNew.Width < 23)
								{
									if(p.Width < 46)
									{
										int sng = p.Width;
										p.Width = sng/2;
										paneNew.Width = sng - p.Width;
									}
									else
									{
										int sng = p.Width - paneNew.Width;
										p.Width = 23;
										paneNew.Width += sng - 23;
										paneNew.X -= (sng - 23);
									}
								}
								else
									p.Width -= paneNew.Width;
								alTops.Add(paneId);
								newSplit.FirstPanes.Add(p.IdentityId);
								p.RightSplitId = newSplit.Id;
								p.SetPaneRect(DockBounds.Height, DockBounds.Width);
								paneLayout.ReplacePane(p);
							}
							else
							{
								if(p.PinArea == PinAreaTypes.Bottom || p.PinArea == PinAreaTypes.Top)
								{
									ArrayList al = new ArrayList();
									al.Add(paneId);
									p.RightSplitId = newSplit.Id;
									paneLayout.AdjustRightPinnedPanes(al, ref alTops, paneNew.Width);
									
									bool vis = p.Visible;
									if(vis)
										p.Visible = false;
									newSplit.FirstPanes.Add(p.IdentityId);
									p.SetPaneRect(DockBounds.Height, DockBounds.Width);
									if(vis)
										p.Visible = true;
									paneLayout.ReplacePane(p);
									continue;
								}
								// Other panes move left by the new pane's width. They are clamped
								// 23 pixels from the dock's left edge or share their width with
								// the new pane, and the panes to their left move by the distance
								// really moved.
								int t = p.Left;
								int shift = paneNew.Width;
								p.SetBounds(p.Left - paneNew.Width, p.Top, 0, 0, BoundsSpecified.X);

								if(p.Left <= DockBounds.Left + 23)
								{
									if(p.Left - 46 < DockBounds.Left)
									{
										int sng = p.Width;
										p.Width = sng/2;
										int rightleft = paneNew.Right;
										paneNew.Width = sng - p.Width;
										paneNew.X = rightleft - paneNew.Width;
										p.X = paneNew.Left - p.Width;
										shift = p.Left - t;
									}
									else
									{
										p.Width = p.Right - (DockBounds.Left + 23);
										p.X = DockBounds.Left + 23;
										shift = p.Left - t;
									}
									if(shift < 0)
										shift *= -1;
								}
								alTops.Add(paneId);
								SplitData rlItem = this.paneLayout.splitLayout.FindById(p.LeftSplitId);
								if(!rlItem.IsEmpty() && rlItem.FirstPanes.Count > 0)
								{
									paneLayout.AdjustRightPinnedPanes(rlItem.FirstPanes, ref alTops, shift);
								}
								
								newSplit.FirstPanes.Add(p.IdentityId);
								p.RightSplitId = newSplit.Id;
								p.SetPaneRect(DockBounds.Height, DockBounds.Width);
								paneLayout.ReplacePane(p);
							}
						}
						paneLayout.AddPane(paneNew);
						paneLayout.splitLayout.AddSplit(newSplit);
						paneLayout.splitLayout.RecalculateBounds();
						break;
					}
	
					// Pane on the bottom, the mirror of the top case. The split along its bottom
					// edge hands over its first panes that overlap it horizontally, and these are
					// pushed up above a new split whose second pane is the new pane.
					case Edges.Top:
					{
						int count = alSplit.Count;
						for(int k = 0; k < count; k++)
						{
							SplitData split = this.paneLayout.splitLayout.FindById((int)alSplit[k]);
							if(split.IsEmpty())
								continue;

							if(split.Bounds.Left + 2 == paneNew.Rect.Left)
							{
								split.SecondPanes.Add(paneNew.IdentityId);
								paneNew.LeftSplitId = split.Id;
							}
							else if(split.Bounds.Left + 2 == paneNew.Rect.Right)
							{
								split.FirstPanes.Add(paneNew.IdentityId);
								paneNew.RightSplitId = split.Id;
							}
							else if(split.Bounds.Top + 2 == paneNew.Rect.Bottom)
							{
								for(int paneIndex = 0; paneIndex < split.FirstPanes.Count;paneIndex++)
								{
									int id = (int)split.FirstPanes[paneIndex];
									Pane p = this.paneLayout.GetPaneById(id);
									if(p != null)
									{
										if(p.Rect.Left >= paneNew.Rect.Left && p.Rect.Left < paneNew.Rect.Right
											|| (p.Rect.Right <= paneNew.Rect.Right && 
											p.Rect.Right > paneNew.Rect.Left))
										{
											alTemp.Add(id);
											split.FirstPanes.Remove(id);
											paneIndex--;
										}
									}
								}
								split.FirstPanes.Add(paneNew.IdentityId);
								paneNew.BottomSplitId = split.Id;
							}
						}
						SplitData fpTopBottom = new SplitData(-1, ToolRowMode.Vertical, Rectangle.Empty);

						fpTopBottom.SecondPanes.Add(paneNew.IdentityId);
						paneNew.TopSplitId = fpTopBottom.Id;
						foreach(int paneId in alTemp)
						{
							Pane p = this.paneLayout.GetPaneById(paneId);
							if(p == null)
							{
								alTops.Add(paneId);
								continue;
							}
							if(paneId == 0)
							{
								if(p.Height - paneNew.Height < 23)
								{
									if(p.Height < 46)
									{
										int sng = p.Height;
										p.Height = sng/2;
										paneNew.Height = sng - p.Height;
									}
									else
									{
										// When the main pane is held at 23 pixels, the new pane
										// keeps its bottom edge and its top moves by the height
										// the main pane gave up.
										int sng = p.Height - paneNew.Height;
										p.Height = 23;
										paneNew.Height += sng - 23;
										paneNew.Y -= (sng - 23);
									}
								}
								else
									p.Height -= paneNew.Height;
								alTops.Add(paneId);
								fpTopBottom.FirstPanes.Add(p.IdentityId);
								p.BottomSplitId = fpTopBottom.Id;
								p.SetPaneRect(DockBounds.Height, DockBounds.Width);
								paneLayout.ReplacePane(p);
							}
							else
							{
								if(p.PinArea == PinAreaTypes.Right || p.PinArea == PinAreaTypes.Left)
								{
									ArrayList al = new ArrayList();
									al.Add(paneId);
									p.BottomSplitId = fpTopBottom.Id;
									fpTopBottom.FirstPanes.Add(p.IdentityId);
									paneLayout.AdjustBottomPinnedPanes(al, ref alTops, paneNew.Height);
									bool vis = p.Visible;
									if(vis)
										p.Visible = false;
									p.SetPaneRect(DockBounds.Height, DockBounds.Width);
									if(vis)
										p.Visible = true;
									paneLayout.ReplacePane(p);
									continue;
								}
								// Other panes move up by the new pane's height, with the same 23
								// and 46 pixel limits at the dock top.
								int t = p.Top;
								int shift = paneNew.Height;
								p.SetBounds(p.Left, p.Top-paneNew.Height, 0, 0, BoundsSpecified.Y);

								if(p.Top <= DockBounds.Top + 23)
								{
									if(p.Top - 46 < DockBounds.Top)
									{
										int sng = p.Height;
										p.Height = sng/2;
										int topbottom = paneNew.Bottom;
										paneNew.Height = sng - p.Height;
										paneNew.Y = topbottom - paneNew.Height;
										p.Y = paneNew.Top - p.Height;
										shift = p.Top - t;
									}
									else
									{
										p.Height = p.Bottom - (DockBounds.Top + 23);
										p.Y = DockBounds.Top + 23;
										shift = p.Top - t;
									}
									if(shift < 0)
										shift *= -1;
								}
								alTops.Add(paneId);
								SplitData rlItem = this.paneLayout.splitLayout.FindById(p.TopSplitId);
								if(!rlItem.IsEmpty() && rlItem.FirstPanes.Count > 0)
								{
									paneLayout.AdjustBottomPinnedPanes(rlItem.FirstPanes, ref alTops, shift);
								}
								fpTopBottom.FirstPanes.Add(p.IdentityId);
								p.BottomSplitId = fpTopBottom.Id;
								p.SetPaneRect(DockBounds.Height, DockBounds.Width);
								paneLayout.ReplacePane(p);
							}
						}
						
						paneLayout.AddPane(paneNew);
						paneLayout.splitLayout.AddSplit(fpTopBottom);
						paneLayout.splitLayout.RecalculateBounds();
						break;
					}

					// Pane on the left. The split on its left edge hands over its second panes
					// that overlap it vertically, and these are pushed right of a new horizontal
					// split whose first pane is the new pane.
					case Edges.Right:
					{
						int count = alSplit.Count;
						for(int k = 0; k < count; k++)
						{
							SplitData split = this.paneLayout.splitLayout.FindById((int)alSplit[k]);
							if(split.IsEmpty())
								continue;
							if(split.Bounds.Top + 2 == paneNew.Rect.Top)
							{
								split.SecondPanes.Add(paneNew.IdentityId);
								paneNew.TopSplitId = split.Id;
							}
							else if(split.Bounds.Top + 2 == paneNew.Rect.Bottom)
							{
								split.FirstPanes.Add(paneNew.IdentityId);
								paneNew.BottomSplitId = split.Id;
							}
							else if(split.Bounds.Left + 2 == paneNew.Rect.Left)
							{
								for(int paneIndex = 0; paneIndex < split.SecondPanes.Count;paneIndex++)
								{
									int id = (int)split.SecondPanes[paneIndex];
									Pane p = this.paneLayout.GetPaneById(id);
									if(p != null)
									{
										if(p.Rect.Top >= paneNew.Rect.Top && p.Rect.Top < paneNew.Rect.Bottom
											|| (p.Rect.Bottom <= paneNew.Rect.Bottom && 
											 p.Rect.Bottom > paneNew.Rect.Top))
										{
											alTemp.Add(id);
											split.SecondPanes.Remove(id);
											paneIndex--;
										}
									}
								}
								split.SecondPanes.Add(paneNew.IdentityId);
								paneNew.LeftSplitId = split.Id;
							}
						}
						SplitData fpTopBottom = new SplitData(-1, ToolRowMode.Horizontal, Rectangle.Empty);
						fpTopBottom.FirstPanes.Add(paneNew.IdentityId);
						paneNew.RightSplitId = fpTopBottom.Id;
						foreach(int paneId in alTemp)
						{
							Pane p = this.paneLayout.GetPaneById(paneId);
							if(p == null)
							{
								alTops.Add(paneId);
								continue;
							}
							if(paneId == 0)
							{
								if(p.Width - paneNew.Width < 23)
								{
									if(p.Width < 46)
									{
										int sng = p.Width;
										p.Width = sng/2;
										paneNew.Width = sng - p.Width;
									}
									else
									{
										int sng = p.Width - paneNew.Width;
										p.Width = 23;
										paneNew.Width += sng - 23;
									}
								}
								else
									p.Width -= paneNew.Width;
								// The main pane also moves right by the new pane's width.
								p.SetBounds(p.Left + paneNew.Width, p.Top, 0, 0, BoundsSpecified.X);
								alTops.Add(paneId);
								fpTopBottom.SecondPanes.Add(p.IdentityId);
								p.LeftSplitId = fpTopBottom.Id;
								p.SetPaneRect(DockBounds.Height, DockBounds.Width);
								paneLayout.ReplacePane(p);
							}
							else
							{
								if(p.PinArea == PinAreaTypes.Bottom || p.PinArea == PinAreaTypes.Top)
								{
									ArrayList al = new ArrayList();
									al.Add(paneId);
									p.LeftSplitId = fpTopBottom.Id;
									paneLayout.AdjustLeftPinnedPanes(al, ref alTops, paneNew.Width);
									
									bool vis = p.Visible;
									if(vis)
										p.Visible = false;
									fpTopBottom.SecondPanes.Add(p.IdentityId);
									p.SetPaneRect(DockBounds.Height, DockBounds.Width);
									if(vis)
										p.Visible = true;
									paneLayout.ReplacePane(p);
									continue;
								}
								// Other panes move right by the new width. Here the panes to their
								// right are moved after this pane has been replaced in the layout.
								int t = p.Right;
								int shift = paneNew.Width;
								p.SetBounds(p.Left + paneNew.Width, p.Top, 0, 0, BoundsSpecified.X);
								if(p.Right >= DockBounds.Right - 23)
								{
									if(p.Left + 46 > DockBounds.Right)
									{
										int sng = p.Width;
										p.Width = sng/2;
										paneNew.Width = sng - p.Width;
										p.SetBounds(paneNew.Right,p.Top,0,0,
											BoundsSpecified.Location);
										shift = p.Right - t;
									}
									else
									{
										p.Width = DockBounds.Right - 23 - p.Left;
										shift = p.Right - t;
									}
									if(shift < 0)
										shift *= -1;
								}
								alTops.Add(paneId);
								
								fpTopBottom.SecondPanes.Add(p.IdentityId);
								p.LeftSplitId = fpTopBottom.Id;
								p.SetPaneRect(DockBounds.Height, DockBounds.Width);
								paneLayout.ReplacePane(p);
								SplitData rlItem = this.paneLayout.splitLayout.FindById(p.RightSplitId);
								if(!rlItem.IsEmpty() && rlItem.SecondPanes.Count > 0)
								{
									paneLayout.AdjustLeftPinnedPanes(rlItem.SecondPanes, ref alTops, shift);
								}
								
							}
						}
						paneLayout.AddPane(paneNew);
						paneLayout.splitLayout.AddSplit(fpTopBottom);
						paneLayout.splitLayout.RecalculateBounds();
						break;
					}
				}
				// The final rectangle becomes the docked size.
				paneNew.DockedSize = paneNew.Rect.Size;

				// Once liveLayout is false, the placement is recorded as relative: the neighbour
				// ids (0 for a null neighbour) and their grip sides, with SplitPaneID -1. Other
				// panes' records that point at this pane are cleared as in DockPaneToSide.
				if(!liveLayout)
				{
					NotifyPanesChanging();
					paneLayout.SaveAllPaneSizes();

					PaneSplits splitdata = paneNew.SavedSplitData;
					int l = panes.Length;
					splitdata.PaneIDsRelative = new int[l];
					for(int i = 0;i < l;i++)
					{
						if(panes[i] == null)
							splitdata.PaneIDsRelative[i] = 0;
						else
							splitdata.PaneIDsRelative[i] = panes[i].IdentityId;
					}
					int m = rlLocations.Length;
					splitdata.PaneRelativeLocations = new ToolbarGripStyle[m];
					for(int i = 0;i < m;i++)
					{
						splitdata.PaneRelativeLocations[i] = rlLocations[i];
					}
					splitdata.RelativeAdd = true;
					splitdata.SplitPaneID = -1;
				
					int count1 = this.toolbarManager.Panes.PaneCount;

					for(int j = 0 ;j < count1;j++)
					{
						Pane pane = this.toolbarManager.Panes[j];
						if(pane.IdentityId != paneNew.IdentityId)
						{
							PaneSplits splitdata1 = pane.SavedSplitData;
							if(splitdata1.RelativeAdd)
							{
								int count2 = splitdata1.PaneIDsRelative.Length;
								for(int k = 0;k < count2;k++)
								{
									if(splitdata1.PaneIDsRelative[k] == paneNew.IdentityId)
									{
										splitdata1.PaneIDsRelative[k] = -1;
									}
								}
							}
							else if(splitdata1.SplitPaneID == paneNew.IdentityId)
							{
								pane.ResetSplitData();
							}
						}
					}
					paneNew.BringToFront();
					paneNew.SavedSplitData = splitdata;

					if(bCommit)
					{
						NotifyPanesChanged();
					}
				}
			}
		}

		/// <summary>
		/// Fills the bounds left at -1 for a committed dock and sets the pane's size to match.
		/// Missing saved sizes fall back from the saved split data to DockedSize. Each side first
		/// finds its depth bounds (from the pinned extents when both are unknown, otherwise next to
		/// the known one), then stretches along the side between the pinned extents, and finally
		/// keeps the result inside the dock area.
		/// </summary>
		internal void ComputeCommittedBounds(ref int iTop, ref int iRight, ref int iBottom, ref int iLeft, ref Pane paneNew)
		{
			int nHeightSaved	= paneNew.SavedSplitData.Height;
			if(nHeightSaved == 0)
				nHeightSaved = paneNew.DockedSize.Height;
			int nWidthSaved	= paneNew.SavedSplitData.Width;
			if(nWidthSaved == 0)
				nWidthSaved = paneNew.DockedSize.Width;

			switch(paneNew.PinArea)
			{
				// Example for a top pane with all bounds at -1, SumPinnedExtent giving 0
				// throughout, a height of 120 and a dock 700 wide: top 0, bottom 120, left 0,
				// right 700, and a width of 700.
				case PinAreaTypes.Top:
				{
					if(iTop == -1)
					{
						if(iBottom == -1)
						{
							//No scroll - Top -1
							int nLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, 0);
							iTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, nLeft);
							iBottom = iTop + paneNew.Height;
						}
						else
						{
							//Scroll - Top -1
							iTop = iBottom;
							iBottom = iBottom + paneNew.Height;
						}
					}
					else if(iBottom == -1)
					{
						//Docked and get saved values - bottom would be -1
						iBottom = iTop + paneNew.Height;
					}

					// A right bound equal to the left one is treated as unknown too.
					if(iLeft == -1)
					{
						iLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, iTop);
						if(iRight == -1 || iLeft == iRight)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Right, iTop);
							iRight = DockBounds.Width - r;
						}
						paneNew.Width = iRight - iLeft;
					}
					else
					{
						if(iRight == -1 || iLeft == iRight)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Right, iTop);
							iRight = DockBounds.Width - r;
						}
						paneNew.Width = iRight - iLeft;
					}
					// A negative top or left restarts at 0 with the saved size, and a right past
					// the dock's right edge is cut back to it.
					if(iTop < 0)
					{
						iTop = 0;iBottom = nHeightSaved;
					}
					if(iLeft < 0)
					{
						iLeft = 0;
						iRight = iLeft + nWidthSaved;
					}
					else if(iRight > DockBounds.Right)
					{
						iRight = DockBounds.Right;
						paneNew.Width = iRight - iLeft;
					}
					break;
				}
	
				// Right side. The right bound comes from the client area width less the right
				// pinned extent, or from a known left. When only the right is known, or the left
				// equals it, the pane is laid to its right at the saved width, and flipped to its
				// left when that would pass the dock's right edge.
				case PinAreaTypes.Right:
				{
					if(iRight == -1)
					{
						if(iLeft == -1)
						{
							//No scroll - Right -1
							int nTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, ClientAreaBounds.Right - 1);
							iRight = ClientAreaBounds.Width - paneLayout.SumPinnedExtent(PinAreaTypes.Right, nTop);
							iLeft = iRight - paneNew.Width;
						}
						else
						{
							//Scroll - Right -1
							iRight = iLeft;
							iLeft = iLeft - paneNew.Width;
						}
					}
					else
					{
						if(iLeft == -1 || iLeft == iRight)
						{
							//Docked and got saved width - Left = Right
							iLeft = iRight;
							iRight = iLeft + paneNew.SavedSplitData.Width;
							if(iRight > DockBounds.Right)
							{
								iRight = iLeft;
								iLeft = iLeft - paneNew.SavedSplitData.Width;
							}
						}
						else
							paneNew.Width = iRight - iLeft;
					}
					// Top and bottom come from the pinned extents at the right edge. When they
					// meet, the bottom is put at the saved height below the top.
					if(iTop == -1)
					{
						iTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, iRight);
						if(iBottom == -1)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, iRight);
							iBottom = DockBounds.Height - r;
						}
						if(iBottom == iTop || iTop == iBottom)
						{
								iBottom = iTop + nHeightSaved;
						}
						else
							paneNew.Height = iBottom - iTop;
					}
					else
					{
						if(iBottom == -1 || iTop == iBottom)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, iRight);
							iBottom = DockBounds.Height - r;
							if(iBottom == iTop)
							{
								iTop = iBottom - nHeightSaved;
							}
							else
								paneNew.Height = iBottom - iTop;
						}
						paneNew.Height = iBottom - iTop;
					}
					// A right bound past the dock edge puts the pane just left of its old left
					// edge at the saved width.
					if(iRight > DockBounds.Right)
					{
						iRight = iLeft;
						iLeft = iRight - nWidthSaved;
					}
					if(iTop < 0)
					{
						iTop = 0;
						iBottom = iTop + nHeightSaved;
					}
					else if(iBottom > DockBounds.Bottom)
					{
						iBottom = DockBounds.Bottom;
						paneNew.Height = iBottom - iTop;
					}
					break;
				}

				// The bottom side mirrors the top. The bottom comes from the client area height
				// less the bottom pinned extent, or sits on a known top, and a bottom past the
				// dock height is pulled back with the saved height.
				case PinAreaTypes.Bottom:
				{
					if(iBottom == -1)
					{
						if(iTop == -1)
						{
							//No scroll - Bottom -1
							int nLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, ClientAreaBounds.Height - 1);
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, nLeft);
							iBottom = ClientAreaBounds.Height - r;
							iTop = iBottom - paneNew.Height;
						}
						else
						{
							//Scroll - Bottom -1
							iBottom = iTop;
							iTop = iTop - paneNew.Height;
						}
					}
					else if(iTop == -1)
					{
						//Docked and get saved values - top would be -1
						iTop = iBottom - paneNew.Height;
					}

					if(iLeft == -1)
					{
						iLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, iBottom);
						if(iRight == -1 || iRight == iLeft)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Right, iBottom);
							iRight = DockBounds.Width - r;
						}
						paneNew.Width = iRight - iLeft;
					}
					else
					{
						if(iRight == -1 || iRight == iLeft)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Right, iBottom);
							iRight = DockBounds.Width - r;
						}
						paneNew.Width = iRight - iLeft;
					}
					if(iBottom > DockBounds.Height)
					{
						iBottom = DockBounds.Height;
						iTop = iBottom - nHeightSaved;
					}
					if(iLeft < 0)
					{
						iLeft = 0;
						iRight = iLeft + nWidthSaved;
					}
					else if(iRight > DockBounds.Right)
					{
						iRight = DockBounds.Right;
						paneNew.Width = iRight - iLeft;
					}
					break;
				}

				// The left side mirrors the right. The left comes from the pinned extents at the
				// top, or sits on a known right, and the top and bottom are stretched between the
				// top and bottom pinned extents.
				case PinAreaTypes.Left:
				{
					if(iLeft == -1)
					{
						if(iRight == -1)
						{
							int nTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, 0);
							iLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, nTop);
							iRight = iLeft + paneNew.Width;
						}
						else
						{
							iLeft = iRight;
							iRight = iRight + paneNew.Width;
						}
					}
					else if(iRight == -1)
					{
						iRight = iLeft + paneNew.Width;
					}
					if(iTop == -1)
					{
						iTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, iLeft);
						if(iBottom == -1 || iTop == iBottom)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, iLeft);
							iBottom = DockBounds.Height - r;
						}
						paneNew.Height = iBottom - iTop;
					}
					else
					{
						if(iBottom == -1 || iTop == iBottom)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, iLeft);
							iBottom = DockBounds.Height - r;
						}
						paneNew.Height = iBottom - iTop;
					}
					if(iLeft < 0)
					{
						iLeft = 0;
						iRight = iLeft + nWidthSaved;
					}
					if(iTop < 0)
					{
						iTop = 0;
						iBottom = iTop + nHeightSaved;
					}
					else if(iBottom > DockBounds.Bottom)
					{
						iBottom = DockBounds.Bottom;
						paneNew.Height = iBottom - iTop;
					}
					break;
				}
			}
			// Last, a pane larger than the dock area is cut back from its bottom or right.
			// Example: a dock 400 high with a top of 10 and a height of 450 turns a bottom of 460
			// into 410 and the height into 400.
			if(paneNew.Height > DockBounds.Height)
			{
				iBottom = iBottom - (paneNew.Height - DockBounds.Height);
				paneNew.Height = iBottom - iTop;
			}
			if(paneNew.Width > DockBounds.Width)
			{
				iRight = iRight - (paneNew.Width - DockBounds.Width);
				paneNew.Width = iRight - iLeft;
			}
		}

		/// <summary>
		/// Fills the bounds the same way as ComputeCommittedBounds, but every size goes into
		/// rcNoCommit and the pane is not touched, so a drag preview leaves the layout as it is.
		/// This version corrects fewer out-of-range bounds than the commit version, apart from the
		/// final cut to the dock size.
		/// </summary>
		internal void ComputeUncommittedBounds(ref int iTop, ref int iRight, ref int iBottom, ref int iLeft, Pane paneNew, ref Rectangle rcNoCommit)
		{
			int nHeightSaved	= paneNew.SavedSplitData.Height;
			if(nHeightSaved == 0)
				nHeightSaved = paneNew.DockedSize.Height;
			int nWidthSaved	= paneNew.SavedSplitData.Width;
			if(nWidthSaved == 0)
				nWidthSaved = paneNew.DockedSize.Width;

			switch(paneNew.PinArea)
			{
				case PinAreaTypes.Top:
				{
					if(iTop == -1)
					{
						if(iBottom == -1)
						{
							//No scroll - Top -1
							int nLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, 0);
							iTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, nLeft);
							iBottom = iTop + rcNoCommit.Height;
						}
						else
						{
							//Scroll - Top -1
							iTop = iBottom;
							iBottom = iBottom + rcNoCommit.Height;
						}
					}
					else
					{
						//Docked and get saved values - bottom would be -1
						iBottom = iTop + rcNoCommit.Height;
					}

					if(iLeft == -1)
					{
						iLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, iTop);
						if(iRight == -1 || iLeft == iRight)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Right, iTop);
							iRight = DockBounds.Width - r;
						}
						rcNoCommit.Width = iRight - iLeft;
					}
					else
					{
						if(iRight == -1 || iLeft == iRight)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Right, iTop);
							iRight = DockBounds.Width - r;
						}
						rcNoCommit.Width = iRight - iLeft;
					}
					if(iTop < 0)
					{
						iTop = 0;iBottom = nHeightSaved;
					}
					break;
				}
	
				case PinAreaTypes.Right:
				{
					if(iRight == -1)
					{
						if(iLeft == -1)
						{
							//No scroll - Right -1
							int nTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, ClientAreaBounds.Right - 1);
							iRight = paneLayout.SumPinnedExtent(PinAreaTypes.Right, nTop);
							iLeft = iRight - rcNoCommit.Width;
						}
						else
						{
							//Scroll - Right -1
							iRight = iLeft;
							iLeft = iLeft - rcNoCommit.Width;
						}
						// When the left bound equals the right one, the preview takes the saved
						// width.
						if(iRight == iLeft)
						{
							iRight = iLeft + nWidthSaved;
						}
						else
							rcNoCommit.Width = iRight - iLeft;
					}
					else
					{
						if(iLeft == -1 || iLeft == iRight)
						{
							//Docked and got saved width - Left = Right
							iLeft = iRight;
							iRight = iLeft + nWidthSaved;
							if(iRight > DockBounds.Right)
							{
								iRight = iLeft;
								iLeft = iLeft - nWidthSaved;
							}
						}
						else
							rcNoCommit.Width = iRight - iLeft;
					}
					if(iTop == -1)
					{
						iTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, iRight);
						if(iBottom == -1)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, iRight);
							iBottom = DockBounds.Height - r;
						}
						if(iBottom == iTop || iTop == iBottom)
						{
							iBottom = iTop + nHeightSaved;
						}
						else
							rcNoCommit.Height = iBottom - iTop;
					}
					else
					{
						if(iBottom == -1 || iTop == iBottom)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, iRight);
							iBottom = DockBounds.Height - r;
							if(iBottom == iTop)
							{
								iTop = iBottom - nHeightSaved;
							}
							else
								rcNoCommit.Height = iBottom - iTop;
						}
						rcNoCommit.Height = iBottom - iTop;
					}
					if(iTop < 0)
					{
						iTop = 0;
						iBottom = iTop + nHeightSaved;
					}
					break;
				}

				case PinAreaTypes.Bottom:
				{
					if(iBottom == -1)
					{
						if(iTop == -1)
						{
							//No scroll - Bottom -1
							int nLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, ClientAreaBounds.Height - 1);
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, nLeft);
							iBottom = ClientAreaBounds.Height - r;
							iTop = iBottom - rcNoCommit.Height;
						}
						else
						{
							//Scroll - Bottom -1
							iBottom = iTop;
							iTop = iTop - rcNoCommit.Height;
						}
					}
					else
					{
						//Docked and get saved values - top would be -1
						iTop = iBottom - rcNoCommit.Height;
					}

					if(iLeft == -1)
					{
						iLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, iBottom);
						if(iRight == -1)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Right, iBottom);
							iRight = DockBounds.Width - r;
						}
						rcNoCommit.Width = iRight - iLeft;
					}
					else
					{
						if(iRight == -1)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Right, iBottom);
							iRight = DockBounds.Width - r;
						}
						rcNoCommit.Width = iRight - iLeft;
					}
					break;
				}

				case PinAreaTypes.Left:
				{
					if(iLeft == -1)
					{
						if(iRight == -1)
						{
							int nTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, 0);
							iLeft = paneLayout.SumPinnedExtent(PinAreaTypes.Left, nTop);
							iRight = iLeft + rcNoCommit.Width;
						}
						else
						{
							iLeft = iRight;
							iRight = iRight + rcNoCommit.Width;
						}
					}
					else
					{
						iRight = iLeft + rcNoCommit.Width;
					}
					if(iTop == -1)
					{
						iTop = paneLayout.SumPinnedExtent(PinAreaTypes.Top, iLeft);
						if(iBottom == -1)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, iLeft);
							iBottom = DockBounds.Height - r;
						}
						rcNoCommit.Height = iBottom - iTop;
					}
					else
					{
						if(iBottom == -1)
						{
							int r = paneLayout.SumPinnedExtent(PinAreaTypes.Bottom, iLeft);
							iBottom = DockBounds.Height - r;
						}
						rcNoCommit.Height = iBottom - iTop;
					}
					break;
				}
			}
			// The preview is cut back to the dock size the same way.
			if(rcNoCommit.Height > DockBounds.Height)
			{
				iBottom = iBottom - (rcNoCommit.Height - DockBounds.Height);
				rcNoCommit.Height = iBottom - iTop;
			}
			if(rcNoCommit.Width > DockBounds.Width)
			{
				iRight = iRight - (rcNoCommit.Width - DockBounds.Width);
				rcNoCommit.Width = iRight - iLeft;
			}
		}

		/// <summary>
		/// Sorts the list, then removes each entry equal to the one before it. Example: [5, 3, 5,
		/// 7, 3] becomes [3, 5, 7]. The list is changed in place.
		/// </summary>
		internal static void RemoveDuplicateSplits(ref ArrayList alDupe)
		{
			alDupe.Sort();
			for(int i = 1;i < alDupe.Count;i++)
			{
				if(object.Equals(alDupe[i], alDupe[i - 1]))
				{
					alDupe.RemoveAt(i);
					i--;
				}
			}
		}

		/// <summary>
		/// Orders the entries by EdgeKind value. The bubble sort swaps only strictly greater
		/// neighbours, so entries of the same kind keep their table order.
		/// </summary>
		internal void SortEdgeTable(ref Pane.EdgeTable pEdgeTable)
		{
			//Bubble sort by edge kind.
			int count = pEdgeTable.Count;
			for(int j = count - 1; j > 0; j--)
			{
				for(int i = 0;    i < j;     i++)
				{
					if(pEdgeTable[i].Kind > pEdgeTable[i + 1].Kind)
					{
						Pane.EdgeEntry Swap = pEdgeTable[i];
						pEdgeTable[i]	 = pEdgeTable[i + 1];
						pEdgeTable[i + 1]  = Swap;
					}
				}
			}
		}

		/// <summary>
		/// Builds one edge entry per non-null neighbour. A plain grip side gives a fixed outer
		/// split id and an edge kind, and is dropped when it faces the side opposite the new pane.
		/// An Add grip takes the neighbour's own split on that side, or docks the pane straight
		/// beside the neighbour and sets bDone. An entry whose split crosses an earlier entry's
		/// split without meeting it is dropped.
		/// </summary>
		internal void BuildEdgeTable(ref Pane.EdgeTable aEdgeTable, Pane[] panes, ToolbarGripStyle[] rlLocations, ref Pane paneNew, bool bCommit, out bool bDone, ref Rectangle rcNoCommit)
		{
			bDone = false;
			int nCountPanes = panes.Length;
			int nAppended = 0;

			for(int i = 0;i < nCountPanes;i++)
			{
				if(panes[i] == null)
					continue;

				// nAppended is the index of the entry being filled. A continue after RemoveAt
				// leaves it unchanged for the next neighbour.
				aEdgeTable.Add(new Pane.EdgeEntry());
				aEdgeTable[nAppended].Pane = panes[i];
				switch(rlLocations[i])
				{
					// A Top grip gives edge kind Top on split 0, unless the new pane is on the
					// bottom.
					case ToolbarGripStyle.Top:
						if(paneNew.PinArea == PinAreaTypes.Bottom)
						{
							aEdgeTable.RemoveAt(nAppended);
							continue;
						}
						aEdgeTable[nAppended].Kind = Pane.EdgeKind.Top;
						aEdgeTable[nAppended].SplitId = 0;
						break;
					case ToolbarGripStyle.Bottom:
						if(paneNew.PinArea == PinAreaTypes.Top)
						{
							aEdgeTable.RemoveAt(nAppended);
							continue;
						}
						aEdgeTable[nAppended].Kind = Pane.EdgeKind.Bottom;
						aEdgeTable[nAppended].SplitId = 2;
						break;
					// A Right grip gives edge kind Left on split 1, and a Left grip gives edge
					// kind Right on split 3; a Bottom grip above gives kind Bottom on split 2.
					case ToolbarGripStyle.Right:
						if(paneNew.PinArea == PinAreaTypes.Left)
						{
							aEdgeTable.RemoveAt(nAppended);
							continue;
						}
						aEdgeTable[nAppended].Kind = Pane.EdgeKind.Left;
						aEdgeTable[nAppended].SplitId = 1;
						break;
					case ToolbarGripStyle.Left:
						if(paneNew.PinArea == PinAreaTypes.Right)
						{
							aEdgeTable.RemoveAt(nAppended);
							continue;
						}
						aEdgeTable[nAppended].Kind = Pane.EdgeKind.Right;
						aEdgeTable[nAppended].SplitId = 3;
						break;
					// AddBottom next to a pane on the same side, or next to the main pane: when no
					// other neighbour is a pane other than the main one, or there is only one
					// neighbour, the pane is docked directly below it, and on commit the split
					// data records that. Otherwise the entry uses the neighbour's bottom split.
					case ToolbarGripStyle.AddBottom:
						if(aEdgeTable[nAppended].Pane.PinArea == paneNew.PinArea || aEdgeTable[nAppended].Pane.IdentityId == 0)
						{
							bool b = true;
							for(int j = 0;j < panes.Length;j++)
							{
								if(j != nAppended && panes[j] != null && panes[j].IdentityId > 0)
								{
									b = false;
									break;
								}
							}
							if(b || panes.Length == 1)
							{
								if(bCommit)
								{
									DockPaneToSide(ref paneNew, aEdgeTable[nAppended].Pane, ToolDragState.Bottom, true, out rcNoCommit);
									PaneSplits splitdata = paneNew.SavedSplitData;
									splitdata.RelativeAdd = false;
									splitdata.SplitPaneID = aEdgeTable[nAppended].Pane.IdentityId;
									splitdata.SplitMethod = ToolDragState.Bottom;
									paneNew.SavedSplitData = splitdata;
								}
								else
									DockPaneToSide(ref paneNew, aEdgeTable[nAppended].Pane, ToolDragState.Bottom, false, out rcNoCommit);

								bDone = true;
								return;
							}
						}
						// A bottom pane's AddBottom grip is no edge for a left or right pane.
						if(panes[i].PinArea == PinAreaTypes.Bottom)
						{
							if(paneNew.PinArea == PinAreaTypes.Right ||
								paneNew.PinArea == PinAreaTypes.Left)
							{
								aEdgeTable.RemoveAt(nAppended);
								continue;
							}
						}
						// The edge kind is Bottom when the neighbour's bottom split is the outer
						// split 2, and Top otherwise.
						if(panes[i].BottomSplitId == 2)
							aEdgeTable[nAppended].Kind = Pane.EdgeKind.Bottom;
						else
							aEdgeTable[nAppended].Kind = Pane.EdgeKind.Top;
						aEdgeTable[nAppended].SplitId   = panes[i].BottomSplitId;
						break;
					// AddTop, AddLeft and AddRight follow the AddBottom pattern, using the
					// neighbour's top, left and right split.
					case ToolbarGripStyle.AddTop:
						if(aEdgeTable[nAppended].Pane.PinArea == paneNew.PinArea || aEdgeTable[nAppended].Pane.IdentityId == 0)
						{
							bool b = true;
							for(int j = 0;j < panes.Length;j++)
							{
								if(j != nAppended && panes[j] != null && panes[j].IdentityId > 0)
								{
									b = false;
									break;
								}
							}
							if(b || panes.Length == 1)
							{
								if(bCommit)
								{
									DockPaneToSide(ref paneNew, aEdgeTable[nAppended].Pane, ToolDragState.Top, true, out rcNoCommit);
									PaneSplits splitdata = paneNew.SavedSplitData;
									splitdata.RelativeAdd = false;
									splitdata.SplitPaneID = aEdgeTable[nAppended].Pane.IdentityId;
									splitdata.SplitMethod = ToolDragState.Top;
									paneNew.SavedSplitData = splitdata;
								}
								else
									DockPaneToSide(ref paneNew, aEdgeTable[nAppended].Pane, ToolDragState.Top, false, out rcNoCommit);

								bDone = true;
								return;
							}
						}
						if(panes[i].PinArea == PinAreaTypes.Top)
						{
							if(paneNew.PinArea == PinAreaTypes.Right ||
								paneNew.PinArea == PinAreaTypes.Left)
							{
								aEdgeTable.RemoveAt(nAppended);
								continue;
							}
						}
						if(panes[i].TopSplitId == 0)
							aEdgeTable[nAppended].Kind = Pane.EdgeKind.Top;
						else
							aEdgeTable[nAppended].Kind = Pane.EdgeKind.Bottom;
						aEdgeTable[nAppended].SplitId   = panes[i].TopSplitId;
						break;
					case ToolbarGripStyle.AddLeft:
						if(aEdgeTable[nAppended].Pane.PinArea == paneNew.PinArea || aEdgeTable[nAppended].Pane.IdentityId == 0)
						{
							bool b = true;
							for(int j = 0;j < panes.Length;j++)
							{
								if(j != nAppended && panes[j] != null && panes[j].IdentityId > 0)
								{
									b = false;
									break;
								}
							}
							if(b || panes.Length == 1)
							{
								if(bCommit)
								{
									DockPaneToSide(ref paneNew, aEdgeTable[nAppended].Pane, ToolDragState.Left, true, out rcNoCommit);
									PaneSplits splitdata = paneNew.SavedSplitData;
									splitdata.RelativeAdd = false;
									splitdata.SplitPaneID = aEdgeTable[nAppended].Pane.IdentityId;
									splitdata.SplitMethod = ToolDragState.Left;
									paneNew.SavedSplitData = splitdata;
								}
								else
									DockPaneToSide(ref paneNew, aEdgeTable[nAppended].Pane, ToolDragState.Left, false, out rcNoCommit);

								bDone = true;
								return;
							}
						}
						if(panes[i].PinArea == PinAreaTypes.Left)
						{
							if(paneNew.PinArea == PinAreaTypes.Bottom ||
								paneNew.PinArea == PinAreaTypes.Top)
							{
								aEdgeTable.RemoveAt(nAppended);
								continue;
							}
						}
						// A new right pane ignores the AddLeft grip of a top or bottom pane.
						if(paneNew.PinArea == PinAreaTypes.Right)
						{
							if(panes[i].PinArea == PinAreaTypes.Bottom ||
								panes[i].PinArea == PinAreaTypes.Top)
							{
								aEdgeTable.RemoveAt(nAppended);
								continue;
							}
						}
						if(panes[i].LeftSplitId == 3)
							aEdgeTable[nAppended].Kind = Pane.EdgeKind.Right;
						else
							aEdgeTable[nAppended].Kind = Pane.EdgeKind.Left;
						aEdgeTable[nAppended].SplitId   = panes[i].LeftSplitId;
						break;
					case ToolbarGripStyle.AddRight:
						if(aEdgeTable[nAppended].Pane.PinArea == paneNew.PinArea || aEdgeTable[nAppended].Pane.IdentityId == 0)
						{
							bool b = true;
							for(int j = 0;j < panes.Length;j++)
							{
								if(j != nAppended && panes[j] != null && panes[j].IdentityId > 0)
								{
									b = false;
									break;
								}
							}
							if(b || panes.Length == 1)
							{
								if(bCommit)
								{
									DockPaneToSide(ref paneNew, aEdgeTable[nAppended].Pane, ToolDragState.Right, true, out rcNoCommit);
									PaneSplits splitdata = paneNew.SavedSplitData;
									splitdata.RelativeAdd = false;
									splitdata.SplitPaneID = aEdgeTable[nAppended].Pane.IdentityId;
									splitdata.SplitMethod = ToolDragState.Right;
									paneNew.SavedSplitData = splitdata;
								}
								else
									DockPaneToSide(ref paneNew, aEdgeTable[nAppended].Pane, ToolDragState.Right, false, out rcNoCommit);

								bDone = true;
								return;
							}
						}
						if(panes[i].PinArea == PinAreaTypes.Right)
						{
							if(paneNew.PinArea == PinAreaTypes.Bottom ||
								paneNew.PinArea == PinAreaTypes.Top)
							{
								aEdgeTable.RemoveAt(nAppended);
								continue;
							}
						}
						if(paneNew.PinArea == PinAreaTypes.Left)
						{
							if(panes[i].PinArea == PinAreaTypes.Bottom ||
								panes[i].PinArea == PinAreaTypes.Top)
							{
								aEdgeTable.RemoveAt(nAppended);
								continue;
							}
						}
						if(panes[i].RightSplitId == 1)
							aEdgeTable[nAppended].Kind = Pane.EdgeKind.Left;
						else
							aEdgeTable[nAppended].Kind = Pane.EdgeKind.Right;
						aEdgeTable[nAppended].SplitId   = panes[i].RightSplitId;
						break;
				}
				// A split with the same orientation as an earlier entry's split is kept. A
				// crossing split that does not intersect it drops this entry, and nAppended is
				// stepped back so the increment below leaves the index in place.
				SplitData rlRef = this.paneLayout.splitLayout.FindById(aEdgeTable[nAppended].SplitId);
				for(int j = 0;j < nAppended;j++)
				{
					SplitData rlItem = this.paneLayout.splitLayout.FindById(aEdgeTable[j].SplitId);

					if(rlItem.Orientation == rlRef.Orientation)
						continue;

					if(rlItem.Bounds.IntersectsWith(rlRef.Bounds) == false)
					{
						aEdgeTable.RemoveAt(nAppended);
						nAppended--;
						break;
					}
				}
				nAppended++;
			}
		}

		/// <summary>
		/// For every docked pane except index 0, records the neighbours DockPane will dock it back
		/// against: the selected tool window of each pane across its inner splits (ids above 3),
		/// with the edge of that neighbour that faces it. There are two passes over the four
		/// splits. The first takes top and bottom splits as wide as the pane and left and right
		/// splits of a different height; the second takes the reverse.
		/// </summary>
		internal void RebuildSplitEdges()
		{
			int paneCount = this.Layout.Panes.PaneCount;
			Pane p = null;
			ArrayList alTW = new ArrayList(),alDir = new ArrayList();
			for(int j = 1; j < paneCount; j++)
			{
				p = this.Layout.Panes[j];
				if(p == null) continue;
				if(p.PaneState != PaneStates.Docked) continue;
				// The docked place and size are saved too, as the saved height and width that
				// DockPane applies.
				p.SaveDockPosition();
				p.SavedHeight = p.DockedSize.Height;
				p.SavedWidth = p.DockedSize.Width;
				bool isHorizontal = true;
				bool eOver = false;
				while(!eOver)
				{
					SplitData rlRef = SplitData.Empty;
					// Panes above are tagged Bottom, panes below Top, panes to the right Left and
					// panes to the left Right. A missing pane id is recorded as a null tool
					// window.
					if(p.TopSplitId > 3)
					{
						rlRef = this.Layout.splitLayout.FindById(p.TopSplitId);
						if((isHorizontal && rlRef.Width == p.Width) ||
							(!isHorizontal && rlRef.Width != p.Width))
						{
							Pane pn = null;
							foreach(int o in rlRef.FirstPanes)
							{
								if(p.IdentityId != o)
								{
									pn = this.Layout.GetPaneById(o);
									if(pn == null)
									{
										alTW.Add(null);
									}
									else
									{
										alTW.Add(pn.SelectedToolWindow);
									}
									alDir.Add(Edges.Bottom);
								}
							}
						}
					}
					if(p.BottomSplitId > 3)
					{	
						rlRef = this.paneLayout.splitLayout.FindById(p.BottomSplitId);
						if((isHorizontal && rlRef.Width == p.Width) ||
							(!isHorizontal && rlRef.Width != p.Width))
						{
							Pane pn = null;
							foreach(int o in rlRef.SecondPanes)
							{
							 if(p.IdentityId != o)
							 {
								pn = this.paneLayout.GetPaneById(o);
								if(pn == null)
								{
									alTW.Add(null);
								}
								else
								{
									alTW.Add(pn.SelectedToolWindow);
								}
								alDir.Add(Edges.Top);
							 }
							}
						}
					}
					if(p.RightSplitId > 3)
					{
						rlRef = this.paneLayout.splitLayout.FindById(p.RightSplitId);
						if((!isHorizontal && rlRef.Height == p.Height) ||
							(isHorizontal && rlRef.Height != p.Height))
						{
							foreach(int o in rlRef.SecondPanes)
							{
							 if(p.IdentityId != o)
							 {
								Pane pn = this.paneLayout.GetPaneById(o);
								if(pn == null)
								{
									alTW.Add(null);
								}
								else
								{
									alTW.Add(pn.SelectedToolWindow);
								}
								alDir.Add(Edges.Left);
							 }
							}
						}
					}
					if(p.LeftSplitId > 3)
					{
						rlRef = this.paneLayout.splitLayout.FindById(p.LeftSplitId);
						if((!isHorizontal && rlRef.Height == p.Height) ||
							(isHorizontal && rlRef.Height != p.Height))
						{
							foreach(int o in rlRef.FirstPanes)
							{
							 if(p.IdentityId != o)
							 {
								Pane pn = this.paneLayout.GetPaneById(o);
								if(pn == null)
								{
									alTW.Add(null);
								}
								else
								{
									alTW.Add(pn.SelectedToolWindow);
								}
								alDir.Add(Edges.Right);
							 }
							}
						}
					}
					if(isHorizontal == true)
						isHorizontal = false;
					else
						eOver = true;
				}
				
				// The collected lists become SavedEdges and SavedToolWindows, index for index, and
				// are emptied for the next pane.
				p.SavedEdges = new Edges[alDir.Count];
				{
					int i = 0;
					foreach(Edges w in alDir)
						p.SavedEdges[i++] = w;
				}
				p.SavedToolWindows = new ToolWindow[alTW.Count];
				{
					int i = 0;
					for(;i < alTW.Count;i++)
					{
						if(alTW[i] == null)
							p.SavedToolWindows[i] = null;
						else 
							p.SavedToolWindows[i] = alTW[i] as ToolWindow;
					}
					alDir.Clear();
					alTW.Clear();
					p.RecalcLayout();
				}
			}
		}

		/// <summary>
		/// Collects the splits that cross the new pane's rectangle, trimming the pane while a
		/// perpendicular split runs into it from outside: for a left pane a split starting left of
		/// it, for a right pane one starting right of it, for a top pane one starting above it, and
		/// for a bottom pane one starting below it. Each trim uses a pane on that split, and the
		/// search starts again. The list returned is the sorted one from the last pass.
		/// </summary>
		internal void CollectSplitsForCommit(ref ArrayList alSplit, ref Pane paneNew)
		{
			bool fixed_ = true;
			while(fixed_)
			{
				alSplit = paneLayout.splitLayout.FindIntersecting(paneNew.Rect);
				alSplit.Sort();
				fixed_ = false;
			
				switch (paneNew.PinArea)
				{
					
					case PinAreaTypes.Left:
					{
						foreach(int index in alSplit)
						{
							SplitData split = this.paneLayout.splitLayout.FindById(index);
							if(split.IsEmpty() || split.Orientation == ToolRowMode.Horizontal) continue;
							if(split.Bounds.Top + 2 == paneNew.Rect.Top ||
								split.Bounds.Top + 2 == paneNew.Rect.Bottom ||
								split.Bounds.Left + 2 == paneNew.Rect.Left ||
								split.Bounds.X + 2 >= paneNew.X)
								continue;
							int pi;
							if(split.SecondPanes.Count == 0)
								pi = (int)split.FirstPanes[0];
							else
								pi = (int)split.SecondPanes[0];
							// Left and right panes are cut in height. Against a bottom reference
							// pane they end at its top; otherwise they start at the reference
							// pane's bottom. Example: a pane from 0 to 400 and a reference pane
							// ending at 150 give a pane from 150 to 400.
							Pane refPn = this.paneLayout.GetPaneById(pi);
							if(refPn.PinArea == PinAreaTypes.Bottom)
							{
								paneNew.Height = refPn.Rect.Top - paneNew.Rect.Top;
							}
							else
							{
								paneNew.Height = paneNew.Rect.Bottom - refPn.Rect.Bottom;
								paneNew.Y = refPn.Rect.Bottom;
							}
							fixed_ = true;
							break;
						}
						break;
					}
					case PinAreaTypes.Right:
					{
						foreach(int index in alSplit)
						{
							SplitData split = this.paneLayout.splitLayout.FindById(index);
							if(split.IsEmpty() || split.Orientation == ToolRowMode.Horizontal) continue;
							if(split.Bounds.Top + 2 == paneNew.Rect.Top ||
								split.Bounds.Top + 2 == paneNew.Rect.Bottom ||
								split.Bounds.Left + 2 == paneNew.Rect.Right ||
								split.Bounds.X + 2 <= paneNew.Right)
								continue;
							int pi;
							if(split.SecondPanes.Count == 0)
								pi = (int)split.FirstPanes[0];
							else
								pi = (int)split.SecondPanes[0];
							Pane refPn = this.paneLayout.GetPaneById(pi);
							if(refPn.PinArea == PinAreaTypes.Bottom)
							{
								paneNew.Height = refPn.Rect.Top - paneNew.Rect.Top;
							}
							else
							{
								paneNew.Height = paneNew.Rect.Bottom - refPn.Rect.Bottom;
								paneNew.Y = refPn.Rect.Bottom;
							}
							fixed_ = true;
							break;
						}
						break;
					}
					// Top and bottom panes are cut in width against the reference pane's right
					// edge.
					case PinAreaTypes.Top:
					{
						foreach(int index in alSplit)
						{
							SplitData split = this.paneLayout.splitLayout.FindById(index);
							if(split.IsEmpty() || split.Orientation == ToolRowMode.Vertical) continue;
							if(split.Bounds.Top + 2 == paneNew.Rect.Top ||
								split.Bounds.Left + 2 == paneNew.Rect.Right ||
								split.Bounds.Left + 2 == paneNew.Rect.Left ||
								split.Bounds.Y + 2 >= paneNew.Y)
								continue;
							int pi;
							if(split.SecondPanes.Count == 0)
								pi = (int)split.FirstPanes[0];
							else
								pi = (int)split.SecondPanes[0];
							Pane refPn = this.paneLayout.GetPaneById(pi);
							if(refPn.PinArea == PinAreaTypes.Right)
							{
								paneNew.Width = refPn.Rect.Right - paneNew.Rect.Right;
							}
							else
							{
								paneNew.Width = paneNew.Rect.Right - refPn.Rect.Right;
								paneNew.X = refPn.Rect.Right;
							}
							fixed_ = true;
							break;
						}
						break;
					}
					case PinAreaTypes.Bottom:
					{
						foreach(int index in alSplit)
						{
							SplitData split = this.paneLayout.splitLayout.FindById(index);
							if(split.IsEmpty() || split.Orientation == ToolRowMode.Vertical) continue;
							if(split.Bounds.Top + 2 == paneNew.Rect.Bottom ||
								split.Bounds.Left + 2 == paneNew.Rect.Right ||
								split.Bounds.Left + 2 == paneNew.Rect.Left ||
								split.Bounds.Y + 2 <= paneNew.Rect.Bottom)
								continue;
							int pi;
							if(split.SecondPanes.Count == 0)
								pi = (int)split.FirstPanes[0];
							else
								pi = (int)split.SecondPanes[0];
							Pane refPn = this.paneLayout.GetPaneById(pi);
							if(refPn.PinArea == PinAreaTypes.Right)
							{
								paneNew.Width = refPn.Rect.Right - paneNew.Rect.Right;
							}
							else
							{
								paneNew.Width = paneNew.Rect.Right - refPn.Rect.Right;
								paneNew.X = refPn.Rect.Right;
							}
							fixed_ = true;
							break;
						}
						break;
					}
				}
			}
		}

		/// <summary>
		/// Does the same trimming as CollectSplitsForCommit, applied to the preview rectangle
		/// instead of the pane.
		/// </summary>
		internal void CollectSplitsForPreview(ref ArrayList alSplit, Pane paneNew, ref Rectangle rcNoCommit)
		{
			bool fixed_ = true;
			while(fixed_)
			{
				alSplit = paneLayout.splitLayout.FindIntersecting(rcNoCommit);
				alSplit.Sort();
				fixed_ = false;
			
				switch (paneNew.PinArea)
				{
					
					case PinAreaTypes.Left:
					{
						foreach(int index in alSplit)
						{
							SplitData split = this.paneLayout.splitLayout.FindById(index);
							if(split.IsEmpty() || split.Orientation == ToolRowMode.Horizontal) continue;
							if(split.Bounds.Top + 2 == rcNoCommit.Top ||
								split.Bounds.Top + 2 == rcNoCommit.Bottom ||
								split.Bounds.Left + 2 == rcNoCommit.Left ||
								split.Bounds.X + 2 >= rcNoCommit.X)
								continue;
							int pi;
							if(split.SecondPanes.Count == 0)
								pi = (int)split.FirstPanes[0];
							else
								pi = (int)split.SecondPanes[0];
							Pane refPn = this.paneLayout.GetPaneById(pi);
							if(refPn.PinArea == PinAreaTypes.Bottom)
							{
								rcNoCommit.Height = refPn.Rect.Top - rcNoCommit.Top;
							}
							else
							{
								rcNoCommit.Height = rcNoCommit.Bottom - refPn.Rect.Bottom;
								rcNoCommit.Y = refPn.Rect.Bottom;
							}
							fixed_ = true;
							break;
						}
						break;
					}
					case PinAreaTypes.Right:
					{
						foreach(int index in alSplit)
						{
							SplitData split = this.paneLayout.splitLayout.FindById(index);
							if(split.IsEmpty() || split.Orientation == ToolRowMode.Horizontal) continue;
							if(split.Bounds.Top + 2 == rcNoCommit.Top ||
								split.Bounds.Top + 2 == rcNoCommit.Bottom ||
								split.Bounds.Left + 2 == rcNoCommit.Right ||
								split.Bounds.X + 2 <= rcNoCommit.Right)
								continue;
							int pi;
							if(split.SecondPanes.Count == 0)
								pi = (int)split.FirstPanes[0];
							else
								pi = (int)split.SecondPanes[0];
							Pane refPn = this.paneLayout.GetPaneById(pi);
							if(refPn.PinArea == PinAreaTypes.Bottom)
							{
								rcNoCommit.Height = refPn.Rect.Top - rcNoCommit.Top;
							}
							else
							{
								rcNoCommit.Height = rcNoCommit.Bottom - refPn.Rect.Bottom;
								rcNoCommit.Y = refPn.Rect.Bottom;
							}
							fixed_ = true;
							break;
						}
						break;
					}
					case PinAreaTypes.Top:
					{
						foreach(int index in alSplit)
						{
							SplitData split = this.paneLayout.splitLayout.FindById(index);
							if(split.IsEmpty() || split.Orientation == ToolRowMode.Vertical) continue;
							if(split.Bounds.Top + 2 == rcNoCommit.Top ||
								split.Bounds.Left + 2 == rcNoCommit.Right ||
								split.Bounds.Left + 2 == rcNoCommit.Left ||
								split.Bounds.Y + 2 >= rcNoCommit.Y)
								continue;
							int pi;
							if(split.SecondPanes.Count == 0)
								pi = (int)split.FirstPanes[0];
							else
								pi = (int)split.SecondPanes[0];
							Pane refPn = this.paneLayout.GetPaneById(pi);
							if(refPn.PinArea == PinAreaTypes.Right)
							{
								rcNoCommit.Width = refPn.Rect.Right - rcNoCommit.Right;
							}
							else
							{
								rcNoCommit.Width = rcNoCommit.Right - refPn.Rect.Right;
								rcNoCommit.X = refPn.Rect.Right;
							}
							fixed_ = true;
							break;
						}
						break;
					}
					case PinAreaTypes.Bottom:
					{
						foreach(int index in alSplit)
						{
							SplitData split = this.paneLayout.splitLayout.FindById(index);
							if(split.IsEmpty() || split.Orientation == ToolRowMode.Vertical) continue;
							if(split.Bounds.Top + 2 == rcNoCommit.Bottom ||
								split.Bounds.Left + 2 == rcNoCommit.Right ||
								split.Bounds.Left + 2 == rcNoCommit.Left ||
								split.Bounds.Y + 2 <= rcNoCommit.Bottom)
								continue;
							int pi;
							if(split.SecondPanes.Count == 0)
								pi = (int)split.FirstPanes[0];
							else
								pi = (int)split.SecondPanes[0];
							Pane refPn = this.paneLayout.GetPaneById(pi);
							if(refPn.PinArea == PinAreaTypes.Right)
							{
								rcNoCommit.Width = refPn.Rect.Right - rcNoCommit.Right;
							}
							else
							{
								rcNoCommit.Width = rcNoCommit.Right - refPn.Rect.Right;
								rcNoCommit.X = refPn.Rect.Right;
							}
							fixed_ = true;
							break;
						}
						break;
					}
				}
			}
		}

		/// <summary>
		/// Draws the dirty dock stickers on the alpha overlay. A sticker that lies wholly inside
		/// one of the listed windows is not drawn. After a sticker is drawn, each listed window it
		/// overlaps is painted back from the screen snapshot.
		/// </summary>
		internal void ShowDockStickers()
		{
			if(desktopOverlay == null)
			{
				desktopOverlay = new DrawOnDeskTop();
				desktopCapture = new CaptureDesktop();
				desktopSnapshot = desktopCapture.CaptureScreen();
				desktopChildren = new DesktopChildren(this.HostControl.FindForm().Handle);
				// Alpha is the opacity scaled to 0..255 and rounded by Convert.ToInt32; for
				// example, 0.5 gives 128.
				alphaDockColor = Color.FromArgb(Convert.ToInt32(255 * ToolbarManager.ToolWindowOptions.AlphaDockOpacity), ToolbarManager.ToolWindowOptions.AlphaDockColor);
			}
			int j = dockStickers.Count;
			DockArrow objPinBoard;
			bool bInSide = true;
			for(int i = 0;i < j;i++)
			{
				objPinBoard = (DockArrow)dockStickers[i];
				if(objPinBoard.Dirty)
				{
					bInSide = true;
					foreach(ChildWindow cld in desktopChildren.Children)
					{
						Rectangle rct = cld.Window;
						if(rct.Contains(objPinBoard.Area))
						{
							bInSide = false;
							break;
						}
					}
					if(bInSide)
					{
						objPinBoard.Draw(desktopOverlay.Graphics);
						
						foreach(ChildWindow cld in desktopChildren.Children)
						{
							Rectangle rct = cld.Window;
							if(rct.IntersectsWith(objPinBoard.Area))
							{								
								desktopOverlay.Draw(desktopSnapshot,cld.Window);
							}
						}
					}
				}
			}
			// The flag is set even when no sticker was dirty, so a later ClearDragPreview runs.
			dragFrameVisible = true;
		
		}

		/// <summary>
		/// Draws dragFrame as a dashed reversible frame and reports whether it did. Nothing is
		/// drawn under alpha docking at run time or for an empty frame.
		/// </summary>
		internal bool TryDrawDragFrame()
		{
			if(ToolbarManager.ToolWindowOptions.EnableAlphaDocking && !ToolbarManager.DesignTimeMode)
				return false;

			if(dragFrame == Rectangle.Empty)
				return false;

			ControlPaint.DrawReversibleFrame(dragFrame, Color.Gray, FrameStyle.Dashed);
			UiToolbarManager.reservedFlagOne = true;
			
			dragFrameVisible = true;
			return true;
		}

		//
		//	method: DrawRubberBand
		//
		//
		//	Method shows and hides rubber band rectangle when
		//	user drags floating panel.
		//	
		internal void DrawDragPreview()
		{
			// Under alpha docking at run time, the frame is filled with the alpha colour on the
			// overlay, which is created on first use, and each listed window it overlaps is
			// painted back from the snapshot. Otherwise the dashed reversible frame is drawn.
			if(ToolbarManager.ToolWindowOptions.EnableAlphaDocking && !ToolbarManager.DesignTimeMode)
			{
				if(desktopOverlay == null)
				{
					desktopOverlay = new DrawOnDeskTop();
					desktopCapture = new CaptureDesktop();
					desktopSnapshot = desktopCapture.CaptureScreen();
					desktopChildren = new DesktopChildren(this.HostControl.FindForm().Handle);
					alphaDockColor = Color.FromArgb(Convert.ToInt32(255 * ToolbarManager.ToolWindowOptions.AlphaDockOpacity), ToolbarManager.ToolWindowOptions.AlphaDockColor);
				}
				desktopOverlay.Draw(dragFrame, alphaDockColor);
				
				foreach(ChildWindow cld in desktopChildren.Children)
				{
					if(cld.Window.IntersectsWith(dragFrame))
					{
						desktopOverlay.Draw(desktopSnapshot,cld.Window);
					}
				}

				dragFrameVisible = true;
				return;
			}

			if(dragFrame == Rectangle.Empty)
				return;

			ControlPaint.DrawReversibleFrame(dragFrame, Color.Gray, FrameStyle.Dashed);
			UiToolbarManager.reservedFlagOne = true;
		
			dragFrameVisible = true;
		}

		//
		//	method: ShowRubberBand
		//
		//
		//	Method draws the rubber band rectangle.
		//	
		internal void ShowDragFrame()
		{
			// Draws the reversible frame whatever the alpha setting; the splitter tracker and
			// RefreshPaneLayout use it.
			if(dragFrame == Rectangle.Empty)
				return;

			
			ControlPaint.DrawReversibleFrame(dragFrame, Color.Gray, FrameStyle.Dashed);
			UiToolbarManager.reservedFlagOne = true;
		
			dragFrameVisible = true;
		}

		/// <summary>
		/// Takes the preview off screen. Under alpha docking the host area under clearFrame is
		/// repainted. A finished drag also releases the snapshot and the overlay, while an
		/// unfinished one forgets clearFrame and, with stickers enabled, redraws them all.
		/// Otherwise clearFrame is drawn once more, which erases the reversible frame.
		/// </summary>
		internal void ClearDragPreview(bool bDoneDragging)
		{
			if(dragFrameVisible == false)
				return;
			if(ToolbarManager.ToolWindowOptions.EnableAlphaDocking &&  !ToolbarManager.DesignTimeMode)
			{
				dragFrameVisible = false;

				if(bDoneDragging && desktopSnapshot != null)
				{
					desktopCapture = null;
					desktopSnapshot.Dispose();
					desktopSnapshot = null;
					desktopChildren = null;
					desktopOverlay.Dispose();
					desktopOverlay = null;
				}
				// clearFrame is in screen coordinates and is turned into host coordinates for the
				// invalidation, and Update paints it at once.
				this.HostControl.Invalidate(this.HostControl.RectangleToClient(clearFrame),true);
				this.HostControl.Update();
				if(!bDoneDragging)
				{
					if(ToolbarManager.ToolWindowOptions.EnableDockStickers)
					{
						foreach(DockArrow board in dockStickers)
						{
							board.Dirty = true;
						}
						ShowDockStickers();
					}
					clearFrame = Rectangle.Empty;
				}
				return;
			}

			if(clearFrame == Rectangle.Empty)
				return;

			ControlPaint.DrawReversibleFrame(clearFrame, Color.Gray, FrameStyle.Dashed);
			UiToolbarManager.reservedFlagOne = false;

			dragFrameVisible = false;
		}

		//
		//	method: void PositionFloatingPane()
		//
		//
		//	This method docks the dragged panel at the position
		//	found by the hit test.
		//	
		protected void DockPaneFromHitTest(bool bCommit, Pane.HitTestValues[] htvReturn, ref Pane paneNew, PaneCollection pcPane, out Rectangle rcNoCommit)
		{
			// Turns hit test results into a dock call. A None or unknown result anywhere aborts.
			// Split hits set the direction, and the last one counts. Relative hits set the grip
			// side for their index and, for the first one, the pane's side when it has none. The
			// target pane's side is then checked against the Allow flags.
			rcNoCommit = Rectangle.Empty;
			ToolDragState eDirection = ToolDragState.AddLeft;
			int count = htvReturn.Length;
			ToolbarGripStyle[] dds = new ToolbarGripStyle[count];
			for(int i = 0;i < count;i++)
			{
				switch(htvReturn[i])
				{
					case Pane.HitTestValues.None:
						return;
					case Pane.HitTestValues.SplitVLeft:
						eDirection = ToolDragState.Left;
						break;
					case Pane.HitTestValues.SplitVRight:
						eDirection = ToolDragState.Right;
						break;
					case Pane.HitTestValues.SplitHTop:
						eDirection = ToolDragState.Top;
						break;
					case Pane.HitTestValues.SplitHBottom:
						eDirection = ToolDragState.Bottom;
						break;
					case Pane.HitTestValues.RelativeVLeft:
					{
						if(!paneNew.AllowDockLeft)
							return;
						dds[i] = ToolbarGripStyle.AddLeft;
						if(i == 0 && paneNew.PinArea == PinAreaTypes.None)
							paneNew.PinAreaInternal = PinAreaTypes.Left;
						break;
					}
					case Pane.HitTestValues.RelativeVRight:
					{
						if(!paneNew.AllowDockRight)
							return;
						dds[i] = ToolbarGripStyle.AddRight;
						if(i == 0 && paneNew.PinArea == PinAreaTypes.None)
							paneNew.PinAreaInternal = PinAreaTypes.Right;
						break;
					}
					case Pane.HitTestValues.RelativeHTop:
					{
						if(!paneNew.AllowDockTop)
							return;
						dds[i] = ToolbarGripStyle.AddTop;
						if(i == 0 && paneNew.PinArea == PinAreaTypes.None)
							paneNew.PinAreaInternal = PinAreaTypes.Top;
						break;
					}
					case Pane.HitTestValues.RelativeHBottom:
					{
						if(!paneNew.AllowDockBottom)
							return;
						dds[i] = ToolbarGripStyle.AddBottom;
						if(i == 0 && paneNew.PinArea == PinAreaTypes.None)
							paneNew.PinAreaInternal = PinAreaTypes.Bottom;
						break;
					}
					default:
						return;
				}
			}
			// A bottom target needs AllowDockTop and a top target needs AllowDockBottom; right and
			// left targets check their own side.
			if(pcPane[0].PinArea != PinAreaTypes.None)
			switch(pcPane[0].PinArea)
			{
					case PinAreaTypes.Bottom:
						if(!paneNew.AllowDockTop)
							return;
						break;
					case PinAreaTypes.Top:
						if(!paneNew.AllowDockBottom)
							return;
						break;
					case PinAreaTypes.Right:
						if(!paneNew.AllowDockRight)
							return;
						break;
					case PinAreaTypes.Left:
						if(!paneNew.AllowDockLeft)
							return;
						break;
			}
				
			// A first result numbered 9 or more takes the relative path with every hit pane as a
			// neighbour; lower results split the first hit pane.
			if((int)htvReturn[0] >= 9)
			{
				Pane[] objPanes = new Pane[pcPane.PaneCount];
				pcPane.CopyToArray(objPanes);
				DockPaneWithEdges(paneNew, objPanes, dds, bCommit, out rcNoCommit);
			}
			else
			{
				DockPaneToSide(ref paneNew, pcPane[0],eDirection,bCommit, out rcNoCommit);
			}
		}// end of void PositionFloatingPane()

		internal void SendPanelsToBack()
		{
			// Sends the side panels, and then the channels, to the back of the host's z-order when
			// they are not at the expected indices, counted from the end of the host's Controls.
			// When they are already in place, nothing is moved.
			int nCount = hostControl.Controls.Count - 12;
			int nIndex = hostControl.Controls.IndexOf(this.topDockingPanel);
			if(nIndex != nCount)
			{
				topDockingPanel.SendToBack();
				bottomDockingPanel.SendToBack();
				leftDockingPanel.SendToBack();
				rightDockingPanel.SendToBack();
			}
			if(toolbarManager.TopBottomFull)
			{
				nCount = hostControl.Controls.Count - 8;
				if(hostControl.Controls.IndexOf(leftChannel) != nCount ||
					hostControl.Controls.IndexOf(this.rightChannel) != nCount+1 ||
					hostControl.Controls.IndexOf(this.bottomChannel) != nCount+2 ||
					hostControl.Controls.IndexOf(this.topChannel) != nCount+3)
				{
					leftChannel.SendToBack();
					rightChannel.SendToBack();
					bottomChannel.SendToBack();
					topChannel.SendToBack();
				}
				if(hostControl.Controls.IndexOf(leftChannel) != nCount ||
					hostControl.Controls.IndexOf(this.rightChannel) != nCount+1 ||
					hostControl.Controls.IndexOf(this.bottomChannel) != nCount+2 ||
					hostControl.Controls.IndexOf(this.topChannel) != nCount+3)
				{
					leftChannel.SendToBack();
					rightChannel.SendToBack();
					bottomChannel.SendToBack();
					topChannel.SendToBack();
					return;
				}
			}
			else
			{
				nCount = hostControl.Controls.Count - 8;
				if(hostControl.Controls.IndexOf(topChannel) != nCount)
				{
					topChannel.SendToBack();
					bottomChannel.SendToBack();
					rightChannel.SendToBack();
					leftChannel.SendToBack();
				}
			}
		}

		/// <summary>
		/// Hover over a channel. A point on no tab lets a slid-out, inactive pane start hiding.
		/// Resting on a tab of a hidden pane starts a 10-tick slide-in, resting on another tab of
		/// the slid-out pane starts a 5-tick one, and hovering its selected tab starts its hide
		/// countdown. A tab of another pane is selected at once, with a 5-tick slide.
		/// </summary>
		internal void OnChannelMouseMove(MouseEventArgs e, Channel ch)
		{
			int i;
			Point p = Point.Empty;
			p.X = e.X;p.Y = e.Y;
			// PaneAt takes screen coordinates and returns the tab index in i; an index of -1 makes
			// the handler stop further down.
			Pane pane = ch.PaneAt(ch.PointToScreen(p),out i);
			Pane showingPane = this.Layout.GetAutoVisiblePane();
			if(pane == null)
			{
				if(showingPane != null && showingPane != ActivePane && !autoHideTimer.Enabled)
				{
					Rectangle rc = showingPane.Channel.GetPaneBounds(showingPane);
					rc.X += showingPane.Channel.Left;
					rc.Y += showingPane.Channel.Top;
					this.StartSlideOut(showingPane,rc);
				}
				return;
			}
			// While a slide delay runs, pending messages are processed first.
			if(slideTimer.Enabled)
				System.Windows.Forms.Application.DoEvents();
			if(showingPane == null)
			{
				if(i == -1)
					return;
				Rectangle rc = ch.GetPaneBounds(pane);
				rc = ch.RectangleToScreen(rc);
				// A delay already running for the same pane and tab is not restarted, so its count
				// keeps going.
				if(!slideTimer.Enabled || slidePane != pane || i != slideIndex)
					StartSlideTimer(false, pane, rc, i, 10);
			}
			else if(showingPane.IdentityId == pane.IdentityId)
			{
				if(i == -1)
					return;
				if(pane.SelectedToolWindow.IdentityId == pane.ToolWindows[i].IdentityId)
				{
					if(showingPane != ActivePane && !autoHideTimer.Enabled)
					{
						Rectangle rc = showingPane.Channel.GetPaneBounds(showingPane);
						rc.X += showingPane.Channel.Left;
						rc.Y += showingPane.Channel.Top;
						this.StartSlideOut(showingPane,rc);
					}
				}
				else
				{
					if(!slideTimer.Enabled || slideIndex != i)
					{
						Rectangle rc = ch.GetPaneBounds(pane);
						rc = ch.RectangleToScreen(rc);
						StartSlideTimer(false, pane, rc, i, 5);
					}
				}
				return;
			}
			else
			{
				if(i == -1)
					return;
				if(!slideTimer.Enabled || slidePane.IdentityId != pane.IdentityId || slideIndex != i)
				{
					pane.SelectedToolWindow = pane.ToolWindows[i];
					Rectangle rc = ch.GetPaneBounds(pane);
					rc = ch.RectangleToScreen(rc);
					StartSlideTimer(false, pane, rc, i, 5);
				}
			}
			// The hovered pane is raised above the other controls.
			pane.BringToFront();
		}

		/// <summary>
		/// A left click on a channel tab shows that pane at once. A pending slide is cancelled,
		/// another slid-out pane is hidden, and the pane becomes active, which stops its auto-hide
		/// countdown.
		/// </summary>
		internal void OnChannelMouseUp(MouseEventArgs e, Channel ch)
		{
			int i;
			Point p = Point.Empty;
			p.X = e.X;p.Y = e.Y;
			Pane pane = ch.PaneAt(ch.PointToScreen(p),out i);
			if(pane == null)
				return;
			if(e.Button == MouseButtons.Left)
			{
				if(slideTimer.Enabled)
					CancelSlideTimer();
				
				Pane showingPane = this.Layout.GetAutoVisiblePane();
				if(showingPane == null)
				{
					pane.InsertIntoSplitter();
					pane.PaneState = PaneStates.AutoVisible;
				}
				else if(showingPane.IdentityId != pane.IdentityId)
				{
					showingPane.RemovePaneAndSplitter();
					showingPane.PaneState = PaneStates.AutoHidden;
					pane.InsertIntoSplitter();
					pane.PaneState = PaneStates.AutoVisible;
				}
				ch.RecalculateLayout();
				ActivePane = pane;
			}
		}

		/// <summary>
		/// The channel menu is only taken off the bands when it closes; it is kept for the next
		/// right click.
		/// </summary>
		protected void OnPinnedMenuClosed(object sender, ToolbarManagerEventArgs e)
		{
			toolbarManager.SuspendLayout();
			this.toolbarManager.Bands.Remove(this.pinnedPanesMenu);
			toolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// A menu tool's index in the menu is its tool window's index in the channel, because
		/// ShowPinnedPanesMenu adds one tool per tool window in channel order. The chosen tool
		/// window is shown slid out and replaces another slid-out pane. Choosing the tab already
		/// shown does nothing.
		/// </summary>
		protected void OnPinnedMenuItemClick(object sender, System.EventArgs e)
		{
			toolbarManager.SuspendLayout();
			if(sender is Tool)
			{
				Tool tool = sender as Tool;
				if(tool.Text != null && tool.Text.Length > 0)
				{
					Channel ch = pinnedPanesMenu.Tag as Channel;
					Pane pane;
					ToolWindow tw;
					ch.GetToolWindowByIndex(pinnedPanesMenu.Tools.IndexOf(tool),out pane,out tw);
					pinnedPanesMenu.Visible = false;
					Pane showingPane = Layout.GetAutoVisiblePane();
					if(showingPane == null)
					{
						pane.SelectedToolWindow = tw;
						pane.InsertIntoSplitter();
						pane.PaneState = PaneStates.AutoVisible;
					}
					else if(showingPane.IdentityId == pane.IdentityId)
					{
						if(pane.SelectedToolWindow.IdentityId != tw.IdentityId)
						{
						showingPane.RemovePaneAndSplitter();
						showingPane.PaneState = PaneStates.AutoHidden;
						pane.SelectedToolWindow = tw;
						pane.InsertIntoSplitter();
						pane.PaneState = PaneStates.AutoVisible;
						}
					}
					else
					{
						showingPane.RemovePaneAndSplitter();
						showingPane.PaneState = PaneStates.AutoHidden;
						pane.SelectedToolWindow = tw;
						pane.InsertIntoSplitter();
						pane.PaneState = PaneStates.AutoVisible;
					}
					
					ActivePane = pane;
					ch.RecalculateLayout();
				}
			}
			toolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Lists every tool window of the channel's pinned panes, with a group line before each
		/// pane's first one, and shows the menu. The channel goes in the menu's Tag for the click
		/// handler.
		/// </summary>
		internal void ShowPinnedPanesMenu(MouseEventArgs e, Channel ch)
		{
			if(e.Button == MouseButtons.Right)
			{
				this.toolbarManager.SuspendLayout();
				if(this.pinnedPanesMenu == null)
                {
                    this.pinnedPanesMenu = new PopupMenu();
					pinnedPanesMenu.suppressLayout = true;
					pinnedPanesMenu.UiToolbarManager = toolbarManager;
                    this.pinnedPanesMenu.Close += new ToolbarManagerEventHandler(this.OnPinnedMenuClosed);
                }
                else
                    this.pinnedPanesMenu.Tools.Clear();
                this.pinnedPanesMenu.Tag = ch;
                this.toolbarManager.Bands.Add(this.pinnedPanesMenu);
                EventHandler objHndlr = new EventHandler(this.OnPinnedMenuItemClick);
				int j = ch.PinnedPanes.PaneCount;int k = 0;
				for(int i = 0; i < j; i++)
				{
					Pane pane = ch.PinnedPanes[i];
					k = pane.ToolWindowCount;
					for(int l = 0;l < k; l++)
					{
						ButtonTool tool = new ButtonTool();
						tool.Click += objHndlr;
						tool.Command = new Command();
						tool.AdaptiveUICounter = 100;
						tool.Text = pane.ToolWindows[l].Text;
						if(l == 0)
							tool.BeginGroup = true;
						this.pinnedPanesMenu.Tools.Add(tool);
					}
				}
				toolbarManager.ResumeLayout(false);
				this.pinnedPanesMenu.Show();
			}
		}

		internal void OnChannelEnter(EventArgs e, Channel ch)
		{
		}

		/// <summary>
		/// Mouse moves over a pane, and over a pane being dragged through the drag capture. A
		/// tracked splitter follows the pointer: its tracking bar with the tracker on, the split
		/// itself without it. A title bar or tab pressed and moved past the drag size starts a pane
		/// drag: the pane leaves the client area (or its tab leaves the pane) and is dragged. During
		/// a drag the dock stickers are laid out and hit, and the frame shows where the pane would
		/// go. Otherwise the caption button under the pointer turns hot, and a split under it sets
		/// the sizing cursor.
		/// </summary>
		internal void HandlePaneMouseMove(Point ptMouse, Pane pane)
		{
			// A null or disposed pane is ignored.
			if(pane == null || pane.IsDisposed)
				return;
			Point ptScreen = pane.PointToScreen(ptMouse);
			if(pane.FloatToolWindow != null && !pane.FloatToolWindow.IsDisposed && pane.Parent == pane.FloatToolWindow && pane.FloatToolWindow.Bounds.Contains(ptScreen) == false)
				ptScreen = pane.FloatToolWindow.PointToScreen(ptMouse);
			// pnt is the pointer in dock coordinates; a tabbed pane inside another pane is offset
			// by its parent's Rect.
			Point pnt = ptMouse;
			if(pane is TabbedPane && pane.Parent is Pane)
				pnt.Offset(((Pane)pane.Parent).Rect.Location);
			else
				pnt.Offset(pane.Rect.Location);

			if(splitterTracking)
			{
				bool vertical = trackedSplit.Orientation == ToolRowMode.Vertical;
				// The split position is held within its range. Example: Start 100, End 300 and a
				// pointer at 350 give 300.
				int position = Math.Max(trackedSplit.Start, Math.Min(trackedSplit.End, vertical ? pnt.Y : pnt.X));
				if(toolbarManager.ToolWindowOptions.EnableSplitterTracker)
				{
					ClearDragPreview(false);
					// The old bar is erased first. The 2-pixel bar keeps its other coordinate and
					// moves to the clamped position, in screen coordinates.
					Point objPoint = vertical ? new Point(trackedSplit.Bounds.Left, position) : new Point(position, trackedSplit.Bounds.Top);
					objPoint.Offset(ClientOffset.Width, ClientOffset.Height);
					dragFrame.Location = hostControl.PointToScreen(objPoint);
					clearFrame = dragFrame;
					ShowDragFrame();
				}
				else
				{
					// Without the tracker, the split is resized at every move and the panes'
					// heights or widths follow it.
					hostControl.SuspendLayout();
					trackedSplit.Resize(paneLayout, position, vertical ? dockBounds.Height : dockBounds.Width);
					paneLayout.splitLayout.Replace(trackedSplit);
					if(vertical)
						paneLayout.splitLayout.UpdateHeights();
					else
						paneLayout.splitLayout.UpdateWidths();
					hostControl.ResumeLayout(true);
				}
				return;
			}

			if(paneDragging)
			{
				if(draggedPane == null)
					return;
				PaneCollection pcPane = new PaneCollection(this);
				pcPane.Container = Layout;
				// The stickers are laid out and tested before the layout hit test.
				if(toolbarManager.ToolWindowOptions.EnableDockStickers && !toolbarManager.DesignTimeMode)
					UpdateDockStickers(ptScreen);
				PinAreaTypes dropArea;
				Pane.HitTestValues[] htvReturn = paneLayout.HitTestPaneStickers(ptScreen, ref pcPane, out dropArea);
				Rectangle frame = Rectangle.Empty;
				// Holding Ctrl shows the floating frame instead of a dock target.
				if(htvReturn != null && htvReturn.Length > 0 && htvReturn[0] != Pane.HitTestValues.None && pcPane.PaneCount > 0 && (Control.ModifierKeys & Keys.Control) != Keys.Control)
				{
					// A drop on a title bar or tab area merges into that pane, so the frame covers
					// that pane, or its float window when it floats.
					if(htvReturn[0] == Pane.HitTestValues.TitleBar || htvReturn[0] == Pane.HitTestValues.TabArea)
					{
						Pane target = pcPane[0];
						frame = target.Floating && target.FloatToolWindow != null ? target.FloatToolWindow.Bounds : target.RectangleToScreen(target.ClientRectangle);
					}
					else
					{
						// The preview is computed with the pane's side set to the drop side, and
						// the old side is put back so nothing about the pane changes.
						PinAreaTypes oldArea = draggedPane.PinAreaInternal;
						draggedPane.PinAreaInternal = dropArea;
						Rectangle rc;
						DockPaneFromHitTest(false, htvReturn, ref draggedPane, pcPane, out rc);
						draggedPane.PinAreaInternal = oldArea;
						if(!rc.IsEmpty)
						{
							rc.Offset(ClientOffset.Width, ClientOffset.Height);
							frame = hostControl.RectangleToScreen(rc);
						}
					}
				}
				// With no target, a floatable pane shows its float frame at the pointer at its
				// floating size, and a non-floatable one shows none.
				if(frame.IsEmpty && draggedPane.AllowFloat)
					frame = new Rectangle(draggedPane.GetFloatLocation(ptScreen), draggedPane.FloatingSize);
				// The frame is redrawn only when it moved, so a still pointer does not flicker or
				// erase the reversible frame.
				if(frame != clearFrame)
				{
					ClearDragPreview(false);
					dragFrame = frame;
					DrawDragPreview();
					clearFrame = dragFrame;
				}
				if(toolbarManager.ToolWindowOptions.EnableAlphaDocking && toolbarManager.ToolWindowOptions.EnableDockStickers && !toolbarManager.DesignTimeMode)
					ShowDockStickers();
				return;
			}

			if(buttonPressed)
			{
				// A press turns into a drag once the pointer leaves the system drag rectangle
				// around the press point; with a drag size of 4 by 4 that means more than 4 pixels
				// on either axis. Only docked, pinned panes other than the main pane and document
				// panes can be dragged off.
				Size drag = SystemInformation.DragSize;
				Pane.HitTestValues htvDown = pane.GetToolWindowHitTest(pane.PointToScreen(dragStartPoint));
				if(tabClickPending)
					htvDown = Pane.HitTestValues.TabArea;
				if((htvDown == Pane.HitTestValues.TitleBar || htvDown == Pane.HitTestValues.TabArea) &&
					(Math.Abs(ptMouse.X - dragStartPoint.X) > drag.Width || Math.Abs(ptMouse.Y - dragStartPoint.Y) > drag.Height) &&
					pane.IdentityId != 0 && !(pane is TabbedPane) && pane.Pinned && pane.PaneState == PaneStates.Docked)
				{
					buttonPressed = false;
					tabClickPending = false;
					SetDragCapture(false, null);
					Pane dragged = pane;
					// Dragging a tab of a pane with several tool windows floats that tool window
					// into a pane of its own and drags that pane. Otherwise the whole pane is
					// dragged: its docked place is saved, and it leaves the splits and is hidden.
					if(htvDown == Pane.HitTestValues.TabArea && pane.ToolWindowCount > 1)
					{
						// A tab dragged out of a pane takes its tool window out into a pane of its
						// own, which is dragged from where its tab was.
						ToolWindow tw = pane.SelectedToolWindow;
						tw.Floating = true;
						dragged = tw.Pane;
						dragged.FloatToolWindow.Location = dragged.GetFloatLocation(ptScreen);
					}
					else
					{
						NotifyPanesChanging();
						pane.SaveDockPosition();
						paneLayout.RemovePaneFromSplits(pane);
						pane.PaneState = PaneStates.Dragging;
						pane.Visible = false;
						if(pane == ActivePane)
							ActivePane = null;
						RefreshDockLayout();
						RefreshPaneLayout();
					}
					// GrabOffset is the press point as a fraction of the pane's size. Example:
					// (10, 5) in a 200 by 100 pane gives (0.05, 0.05). Math.Max keeps a zero size
					// from dividing by zero.
					dragged.GrabOffset = new SizeF((float)dragStartPoint.X / Math.Max(1, pane.Width), (float)dragStartPoint.Y / Math.Max(1, pane.Height));
					BeginPaneDrag(dragged);
					// The move is handled again with paneDragging now set, so the first preview
					// appears at once.
					HandlePaneMouseMove(dragged.PointToClient(ptScreen), dragged);
				}
				return;
			}

			// Hover: the caption button under the pointer turns hot until the pointer leaves it.
			Pane.HitTestValues htv = pane.GetToolWindowHitTest(ptScreen);
			ToolbarMessageKind hot = ToolbarMessageKind.Visible;
			switch(htv)
			{
				case Pane.HitTestValues.Delete: hot = ToolbarMessageKind.CloseHot; break;
				case Pane.HitTestValues.PushPin: hot = ToolbarMessageKind.PinHot; break;
				case Pane.HitTestValues.Collapse: hot = ToolbarMessageKind.CollapseHot; break;
				case Pane.HitTestValues.Expand: hot = ToolbarMessageKind.ExpandHot; break;
			}
			// The state is set only when it changes. The tool state timer sets it back to Visible
			// once the pointer leaves the pane.
			if(pane.ToolState != hot && !buttonPressed)
			{
				pane.ToolState = hot;
				if(hot != ToolbarMessageKind.Visible && toolStateTimer != null)
					StartToolStateTimer(hot, pane, pane.RectangleToScreen(pane.ClientRectangle));
			}
			// Over an inner split (id above 3), the sizing cursor matches the split's orientation:
			// a Vertical split moves up and down and gets HSplit.
			SplitData split = paneLayout == null ? SplitData.Empty : paneLayout.splitLayout.SplitAt(pnt);
			if(!split.IsEmpty() && split.Id > 3)
				pane.Cursor = split.Orientation == ToolRowMode.Vertical ? Cursors.HSplit : Cursors.VSplit;
			else
				pane.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Lays out the dock stickers for a drag at ptScreen: an arrow at the middle of each edge
		/// of the dock area, and a compass over the docked pane under the pointer (the smaller one,
		/// without a centre, over the client pane). Each sticker under the pointer becomes active.
		/// </summary>
		internal void UpdateDockStickers(Point ptScreen)
		{
			// Edge arrows are a third of the sticker size, and the compass takes the full size.
			int third = Pane.StickerSize / 3;
			// The dock area in screen coordinates: dockBounds is moved to the origin and offset by
			// ClientOffset, which already holds its location.
			Rectangle dock = dockBounds;
			dock.Location = Point.Empty;
			dock.Offset(ClientOffset.Width, ClientOffset.Height);
			dock = hostControl.RectangleToScreen(dock);
			Pane target = null;
			// Panes are searched from last to first. The dragged pane, floating panes, and other
			// panes that are hidden or not docked are skipped; the main pane is not skipped for
			// being hidden or not docked.
			for(int i = toolbarManager.Panes.PaneCount - 1; i >= 0; i--)
			{
				Pane p = toolbarManager.Panes[i];
				if(p == draggedPane || p.Floating || (p.IdentityId != 0 && (!p.Visible || p.PaneState != PaneStates.Docked)))
					continue;
				Rectangle r = p.IdentityId == 0 ? p.Rect : p.RectangleToScreen(p.ClientRectangle);
				if(p.IdentityId == 0)
				{
					r.Offset(ClientOffset.Width, ClientOffset.Height);
					r = hostControl.RectangleToScreen(r);
				}
				if(r.Contains(ptScreen))
				{
					target = p;
					break;
				}
			}
			ArrayList stickers = new ArrayList();
			// Each edge arrow sits 8 pixels inside the middle of its edge. Example: a dock area
			// 600 wide at screen x 100 with a third of 30 puts the top arrow's left at 100 + (600
			// - 30) / 2 = 385.
			stickers.Add(new DockArrow(ToolItemKind.TopSticker, null, new Rectangle(dock.Left + (dock.Width - third) / 2, dock.Top + 8, third, third)));
			stickers.Add(new DockArrow(ToolItemKind.BottomSticker, null, new Rectangle(dock.Left + (dock.Width - third) / 2, dock.Bottom - third - 8, third, third)));
			stickers.Add(new DockArrow(ToolItemKind.LeftSticker, null, new Rectangle(dock.Left + 8, dock.Top + (dock.Height - third) / 2, third, third)));
			stickers.Add(new DockArrow(ToolItemKind.RightSticker, null, new Rectangle(dock.Right - third - 8, dock.Top + (dock.Height - third) / 2, third, third)));
			if(target != null)
			{
				Rectangle r = target.IdentityId == 0 ? hostControl.RectangleToScreen(new Rectangle(target.Rect.Location + ClientOffset, target.Rect.Size)) : target.RectangleToScreen(target.ClientRectangle);
				Rectangle area = new Rectangle(r.Left + (r.Width - Pane.StickerSize) / 2, r.Top + (r.Height - Pane.StickerSize) / 2, Pane.StickerSize, Pane.StickerSize);
				// The main pane gets the mini compass unless the manager is an EzMdi container.
				bool mini = target.IdentityId == 0 && !toolbarManager.EzMdiContainer;
				stickers.Add(new DockArrow(mini ? ToolItemKind.ClientCompassMini : ToolItemKind.ClientCompass, target, area));
			}
			// Stickers that stay where they were keep their state, so only changes are redrawn.
			foreach(DockArrow arrow in stickers)
			{
				// A sticker under the pointer is active and is hit-tested for the exact target.
				arrow.Active = arrow.Area.Contains(ptScreen);
				if(arrow.Active)
					arrow.HitTest(ptScreen);
				foreach(DockArrow old in dockStickers)
				{
					if(old.Area == arrow.Area && old.Side == arrow.Side && old.Pane == arrow.Pane && old.Active == arrow.Active && !arrow.Active)
						arrow.Dirty = old.Dirty;
				}
			}
			dockStickers = stickers;
		}

		/// <summary>
		/// Ends what the mouse down started. A pane drag ends in a float, a merge into the target
		/// pane or a dock from the hit test, and returns true. A splitter track ends and returns
		/// false. A pending tab click reselects the tab. Otherwise, a release on the caption button
		/// pressed at mouse down runs that button, and a right release on the caption opens the
		/// pane menu.
		/// </summary>
		internal bool HandlePaneMouseUp(Point ptMouse, Pane pane, bool bLeftButton)
		{
			SetDragCapture(false, null);
			buttonPressed = false;

			Point pnt = Point.Empty;
			pnt.X = ptMouse.X;
			pnt.Y = ptMouse.Y;
			
			// pnt is in dock coordinates, as in the other handlers.
			if(pane is TabbedPane && pane.Parent is Pane)
			{
				pnt.X += ((Pane)pane.Parent).Rect.Left;
				pnt.Y += ((Pane)pane.Parent).Rect.Top;
			}
			else
			{
				pnt.X += pane.Rect.Left;
				pnt.Y += pane.Rect.Top;
			}
			
			Point ptMouseInScreenCoords = pane.PointToScreen(ptMouse);
			
			bool bInvalidated = false;
			if(paneDragging)
			{
				// Under alpha docking the host is refreshed to remove the overlay. With stickers,
				// the preview is cleared and the host and all its children are repainted. The
				// frame of a floating pane is repainted in both cases.
				if(toolbarManager.ToolWindowOptions.EnableAlphaDocking && !ToolbarManager.DesignTimeMode)
				{
					HostControl.Refresh();
					if(pane.Parent != null && pane.Parent is FloatingPaneForm)
					{
						((FloatingPaneForm)pane.Parent).RepaintFrame();
					}
					bInvalidated = true;
				}
				else if(toolbarManager.ToolWindowOptions.EnableDockStickers && !ToolbarManager.DesignTimeMode)
				{
					ClearDragPreview(true);
					RefreshAll(HostControl);
					if(pane.Parent != null && pane.Parent is FloatingPaneForm)
					{
						((FloatingPaneForm)pane.Parent).RepaintFrame();
					}
					bInvalidated = true;
				}
				this.NotifyPanesChanging();

				PaneCollection pcPane = new PaneCollection(this);
				pcPane.Container = Layout;
				PinAreaTypes dropArea;
				// The drop is hit-tested at the release point before the drag state is cleared.
				Pane.HitTestValues[] htvReturn = paneLayout.HitTestPaneStickers(ptMouseInScreenCoords,ref pcPane,out dropArea);

				if(bInvalidated)
				{
					this.dockStickers.Clear();
				}
				paneDragging = false;
				ClearDragPreview(true);
				dragFrame = Rectangle.Empty;
				clearFrame = Rectangle.Empty;

				// dockthere is true when the drop side is not allowed for the pane, and it sends
				// the pane to float just like a miss.
				bool dockthere = false;
				if(htvReturn != null && htvReturn.Length > 0)
				{
					switch(dropArea)
					{
						case PinAreaTypes.Bottom:
							dockthere = !pane.AllowDockBottom;
							break;
						case PinAreaTypes.Top:
							dockthere = !pane.AllowDockTop;
							break;
						case PinAreaTypes.Right:
							dockthere = !pane.AllowDockRight;
							break;
						case PinAreaTypes.Left:
							dockthere = !pane.AllowDockLeft;
							break;
					}
				}
				if(dockthere || htvReturn == null || htvReturn.Length == 0 || htvReturn[0] == Pane.HitTestValues.None || ((Control.ModifierKeys & Keys.Control) == Keys.Control))
				{
					// Floating reuses a live float window or makes one owned by the host form and
					// listed in the manager's popup forms. It then sizes the window to the
					// floating size and places it at the pointer.
					if(draggedPane.AllowFloat)
					{
						draggedPane.PaneState = PaneStates.Floating;
						if(draggedPane.FloatToolWindow == null ||
							draggedPane.FloatToolWindow.IsDisposed ||
							draggedPane.FloatToolWindow.Disposing)
						{
							draggedPane.FloatToolWindow = new FloatingPaneForm(draggedPane);
							if(this.HostControl.FindForm() != null)
								this.HostControl.FindForm().AddOwnedForm(draggedPane.FloatToolWindow);
							this.toolbarManager.OwnedPopupForms.Add(draggedPane.FloatToolWindow);
						}
						draggedPane.FloatToolWindow.ClientSize          = draggedPane.FloatingSize;
						draggedPane.FloatToolWindow.Location            = draggedPane.GetFloatLocation(System.Windows.Forms.Control.MousePosition);
						draggedPane.Visible                             = true;
						draggedPane.Size                                = draggedPane.FloatToolWindow.ClientSize;
						draggedPane.Location                            = draggedPane.FloatToolWindow.ClientRectangle.Location;
						draggedPane.RecalcLayout();
						draggedPane.FloatToolWindow.Show();
						draggedPane.Focus();
						draggedPane.SelectedToolWindow.NotifyLocationChanged();
						draggedPane.SelectedToolWindow.NotifyResize();
						draggedPane = null;

						this.paneLayout.SaveAllPaneSizes();
					}
					else
					{
						// A pane that may not float goes back to its saved dock place.
						DockPane(draggedPane);
						draggedPane.Visible = true;
						ActivePane = draggedPane;
						draggedPane = null;
					}
					paneDragging = false;
					NotifyPanesChanged();
					return true;
				}
				//target pane
				Pane tmpTargetPane = pcPane[0];
				if(tmpTargetPane == null) return true;
				
				// Dropped on a title bar or tab: the dragged pane's tool windows move into the
				// target, and the emptied pane is closed, hidden and disposed. The while loops
				// rely on each Pane assignment taking the tool window out of the dragged pane.
				if(htvReturn[0] == Pane.HitTestValues.TitleBar || htvReturn[0] == Pane.HitTestValues.TabArea)
				{
					// On the main pane this happens only in an EzMdi container, where the tool
					// windows become document tabs.
					if(tmpTargetPane.IdentityId == 0)
					{
						if(toolbarManager.EzMdiContainer && draggedPane.SelectedToolWindow != null)
						{
							int count = tmpTargetPane.Controls.Count;
							for(int i = 0;i < count;i++)
							{
								Control cn = tmpTargetPane.Controls[i];
								if(cn is TabbedPane)
								{
									TabbedPane dp = (TabbedPane)cn;
									while(draggedPane.ToolWindows.Count > 0)
									{
										draggedPane.ToolWindows[0].NotifyLocationChanged();
										draggedPane.ToolWindows[0].NotifyResize();
										draggedPane.ToolWindows[0].Pane = dp;
									}
								}
							}
							if(draggedPane.FloatToolWindow != null)
							{
								draggedPane.FloatToolWindow.Dispose();
								draggedPane.FloatToolWindow = null;
							}
							paneLayout.ClosePane(draggedPane);
							if(toolbarManager.DesignTimeMode)
								toolbarManager.DestroyDesignComponent(this.draggedPane);
							draggedPane.Visible = false;
							draggedPane.Dispose();
							draggedPane = null;
						}
					}
					else
					{
						while(draggedPane.ToolWindows.Count > 0)
						{
							// Each moved tool window takes the target's docked size.
							draggedPane.ToolWindows[0].DockedSize = tmpTargetPane.SelectedToolWindow.DockedSize;
							draggedPane.ToolWindows[0].NotifyLocationChanged();
							draggedPane.ToolWindows[0].NotifyResize();
							draggedPane.ToolWindows[0].Pane = tmpTargetPane;
						}
						if(draggedPane.FloatToolWindow != null)
						{
							draggedPane.FloatToolWindow.Dispose();
							draggedPane.FloatToolWindow = null;
						}
						paneLayout.ClosePane(draggedPane);
						if(toolbarManager.DesignTimeMode)
							toolbarManager.DestroyDesignComponent(this.draggedPane);
						draggedPane.Visible = false;
						draggedPane.Dispose();
						draggedPane = null;
					}
				}
				else
				{
					// A side drop docks the pane from the hit test with its side set to the drop
					// side. A pane without a selection first selects its first tool window.
					if(draggedPane.SelectedToolWindow == null && draggedPane.ToolWindows.Count > 0)
					{
						draggedPane.SelectedToolWindow = draggedPane.ToolWindows[0];
						draggedPane.SelectedToolWindow.NotifyLocationChanged();
						draggedPane.SelectedToolWindow.NotifyResize();
					}
					toolbarManager.Parent.SuspendLayout();
					draggedPane.PinAreaInternal = dropArea;
					draggedPane.Parent = HostControl;
					DockPaneFromHitTest(true, htvReturn, ref draggedPane, pcPane,out var xx);
					draggedPane.Visible = true;
					this.RefreshPaneLayout();
					draggedPane.RefreshDockedState();
					if(draggedPane.FloatToolWindow != null)
					{
						draggedPane.FloatToolWindow.Dispose();
						draggedPane.FloatToolWindow = null;
					}
					toolbarManager.Parent.ResumeLayout(true);
				}

				//	invalidate all.		
				RebuildSplitEdges();
				
				// The dock bounds and the designer are updated after the saved neighbour edges are
				// rebuilt.
				RefreshDockLayout();
				NotifyPanesChanged();
				return true;
			}
			// End of splitter tracking. With the tracker, the split is moved once to the release
			// point, clamped to its range; without the tracker, the split has already moved during
			// the drag.
			if(bLeftButton && splitterTracking)
			{
				pane.Capture = false;
				splitterTracking = false;
				if(toolbarManager.ToolWindowOptions.EnableSplitterTracker)
				{
					ClearDragPreview(true);
					clearFrame = Rectangle.Empty;
					dragFrame = Rectangle.Empty;

					Point objPoint = pnt;

					this.NotifyPanesChanging();
					HostControl.SuspendLayout();
					if(trackedSplit.Orientation == ToolRowMode.Vertical)
					{
						if(objPoint.Y < trackedSplit.Start)
							objPoint.Y = trackedSplit.Start;
						else if(objPoint.Y > trackedSplit.End)
							objPoint.Y = trackedSplit.End;
						trackedSplit.Resize(paneLayout, objPoint.Y, dockBounds.Height);
						this.paneLayout.splitLayout.Replace(trackedSplit);
						this.paneLayout.splitLayout.UpdateHeights();
					}
					else
					{
						if(objPoint.X < trackedSplit.Start)
							objPoint.X = trackedSplit.Start;
						else if(objPoint.X > trackedSplit.End)
							objPoint.X = trackedSplit.End;
						trackedSplit.Resize(paneLayout, objPoint.X, dockBounds.Width);
						this.paneLayout.splitLayout.Replace(trackedSplit);
						this.paneLayout.splitLayout.UpdateWidths();
					}
					HostControl.ResumeLayout(true);
					RefreshDockLayout();
					NotifyPanesChanged();
				}
				return false;
			}
			else if(this.tabClickPending == true)
			{
				tabClickPending = false;
				// Reassigning the selected tool window runs its setter again for a tab clicked
				// without a drag.
				pane.SelectedToolWindow = pane.SelectedToolWindow;
				return true;
			}
			
			// Caption buttons act only on a release over the button pressed at mouse down,
			// recognised by the ToolState that mouse down set: Delete with Down, PushPin with
			// Select, ScrollLeft with Pressed, ScrollRight with UpInUp, Expand with UpInDown,
			// Collapse with UpInSelect, and OpenFiles with UpInMixed.
			Pane.HitTestValues htvDown = Layout.HitTestPane(ptMouseInScreenCoords,pane);
			if(bLeftButton)			 
			{
				if(htvDown == Pane.HitTestValues.Delete && pane.ToolState == ToolbarMessageKind.Down)
				{
					pane.CloseSelected();
					RefreshPaneLayout();
				}
				else if(htvDown == Pane.HitTestValues.PushPin && pane.ToolState == ToolbarMessageKind.Select)
				{
					if(pane.Pinned)
						pane.Pinned = false;
					else
						pane.Pinned = true;
					pane.ToolState = ToolbarMessageKind.Visible;
					toolbarManager.RefreshDockLayout();
					RefreshDockLayout();
					RefreshPaneLayout();
				}
				else if(htvDown == Pane.HitTestValues.ScrollLeft && pane.ToolState == ToolbarMessageKind.Pressed)
				{
					if(pane is TabbedPane)
					{
						((TabbedPane)pane).StopAutoScroll();
					}
				}
				else if(htvDown == Pane.HitTestValues.ScrollRight && pane.ToolState == ToolbarMessageKind.UpInUp)
				{
					if(pane is TabbedPane)
					{
						((TabbedPane)pane).StopAutoScroll();
					}
				}
				else if(htvDown == Pane.HitTestValues.Expand && pane.ToolState == ToolbarMessageKind.UpInDown)
				{
					pane.Expand();
					pane.ToolState = ToolbarMessageKind.Visible;
				}
				else if(htvDown == Pane.HitTestValues.Collapse && pane.ToolState == ToolbarMessageKind.UpInSelect)
				{
					pane.SelectedToolWindow.Collapse();
					pane.ToolState = ToolbarMessageKind.Visible;
				}
				else if(htvDown == Pane.HitTestValues.OpenFiles && pane.ToolState == ToolbarMessageKind.UpInMixed)
				{
					Point ptScreen = ((TabbedPane)pane).OpenMenuArea.Location;
					ptScreen.Y += ((TabbedPane)pane).OpenMenuArea.Height;
					ptScreen = pane.PointToScreen(ptScreen);
					ShowDocumentsMenu(pane, ptScreen);
					pane.ToolState = ToolbarMessageKind.Visible;
				}
			}
			else if(!toolbarManager.DesignTimeMode)
			{
				// Outside design mode, a right release on the caption, the tabs or a caption
				// button opens the pane menu at Point.Empty.
				if(htvDown == Pane.HitTestValues.Delete ||
					htvDown == Pane.HitTestValues.PushPin ||
					htvDown == Pane.HitTestValues.TabArea ||
					htvDown == Pane.HitTestValues.Collapse ||
					htvDown == Pane.HitTestValues.Expand ||
					htvDown == Pane.HitTestValues.TitleBar)
					ShowPaneMenu(pane, Point.Empty);
			}
			
			return true;
		}

		/// <summary>
		/// Repaints the control and every control in it, over what is left of the drag frames
		/// where they repainted during the drag (Mono's Refresh repaints the children only).
		/// </summary>
		private static void RefreshAll(Control control)
		{
			// The parent repaints before its children, and the recursion goes depth first.
			control.Refresh();
			foreach(Control child in control.Controls)
				RefreshAll(child);
		}

		/// <summary>
		/// Decides what the press starts: a double click, splitter tracking, a possible tab or
		/// title drag, a caption button press or a menu.
		/// </summary>
		internal void HandlePaneMouseDown(Point ptMouse, Pane pane, bool bLeftButton)
		{
			Point ptMouseInScreenCoords = pane.PointToScreen(ptMouse);
			long l = System.DateTime.Now.Ticks;
			// A double click is detected by hand for panes other than TabbedPane: the second click
			// must come within DoubleClickTime and DoubleClickSize of the last one. Example: with
			// a 500 ms double click time, a second click 300 ms later and 2 pixels away goes to
			// HandlePaneDoubleClick and ends the handler.
			if(!(pane is TabbedPane) && lastClickTicks != -1)
			{
				TimeSpan time = new TimeSpan(l - lastClickTicks);
				int i = time.Seconds*1000+time.Milliseconds;
				if(i <= SystemInformation.DoubleClickTime)
				{
					if(System.Math.Abs(lastClickPoint.X - ptMouseInScreenCoords.X) <= SystemInformation.DoubleClickSize.Width)
					{
						if(System.Math.Abs(lastClickPoint.Y - ptMouseInScreenCoords.Y) <= SystemInformation.DoubleClickSize.Height)
						{
							HandlePaneDoubleClick(ptMouse, pane);
							return;
						}
					}
				}
			}
			// A single click is remembered in screen coordinates for the next double-click test.
			lastClickTicks = l;
			lastClickPoint = ptMouseInScreenCoords;
			toolbarManager.HideToolTip();
			Point pnt = Point.Empty;
			pnt.X = ptMouse.X;
			pnt.Y = ptMouse.Y;
			
			if(pane is TabbedPane && pane.Parent is Pane)
			{
				pnt.X += ((Pane)pane.Parent).Rect.Left;
				pnt.Y += ((Pane)pane.Parent).Rect.Top;
			}
			else
			{
				pnt.X += pane.Rect.Left;
				pnt.Y += pane.Rect.Top;
			}
			
			// The split under the press, in dock coordinates. Only inner splits (id above 3) can
			// be moved.
			trackedSplit = paneLayout.splitLayout.SplitAt(pnt);

			if(!trackedSplit.IsEmpty() && trackedSplit.Id > 3)
			{
				// ComputeRange fills Start and End. A range with Start past End means the split
				// cannot move, and the press does nothing.
				trackedSplit.ComputeRange(paneLayout);
				if(trackedSplit.Start > trackedSplit.End)
				{
					return;
				}
		
				pane.Capture = true;
				splitterTracking = true;
				Point objPoint = Point.Empty;
				Size objSize = Size.Empty;

				// With the tracker, a 2-pixel bar across the split is drawn at the press in screen
				// coordinates, and clearFrame equals it so the first move can erase it.
				if(toolbarManager.ToolWindowOptions.EnableSplitterTracker)
				{
					if(trackedSplit.Orientation == ToolRowMode.Vertical)
					{
						Cursor.Current = Cursors.HSplit;
						objPoint.X = trackedSplit.Bounds.Left + ClientOffset.Width;
						objPoint.Y = pnt.Y + ClientOffset.Height;
						objPoint = hostControl.PointToScreen(objPoint);
						// Example: a vertical split 300 wide, a press at dock y 120 and a
						// ClientOffset of (24, 70) give a 300 by 2 bar at host y 190, starting 24
						// to the right of the split's left, then turned into screen coordinates.
						objSize.Width = trackedSplit.Width;
						objSize.Height = 2;
						dragFrame.Location = objPoint;
						dragFrame.Size = objSize;
						clearFrame.Location = objPoint;
						clearFrame.Size = objSize;
						ShowDragFrame();
					}
					else
					{
						Cursor.Current = Cursors.VSplit;
						objPoint.X = pnt.X + ClientOffset.Width;
						objPoint.Y = trackedSplit.Bounds.Top + ClientOffset.Height;
						objPoint = hostControl.PointToScreen(objPoint);
						objSize.Width = 2;
						objSize.Height = trackedSplit.Height;
						dragFrame.Location = objPoint;
						dragFrame.Size = objSize;
						clearFrame.Location = objPoint;
						clearFrame.Size = objSize;
						ShowDragFrame();
					}
				}
				else
				{
					if(trackedSplit.Orientation == ToolRowMode.Vertical)
					{
						Cursor.Current = Cursors.HSplit;
					}
					else
					{
						Cursor.Current = Cursors.VSplit;
					}
				}
				return;
			}
			// Any press that is not on a movable split activates the pane.
			ActivePane = pane;

			// Get the area of the pane that was hit.
			Pane.HitTestValues htvDown = pane.GetToolWindowHitTest(ptMouseInScreenCoords);
			if(htvDown == Pane.HitTestValues.TabArea)
			{
				ToolWindow tw = pane.GetToolWindowAt(ptMouseInScreenCoords);
				if(tw != null)
				{
					// Selecting another tab is reported to the designer and done with both the
					// host and pane layouts suspended.
					if(tw != pane.SelectedToolWindow)
					{
						this.NotifyPanesChanging();
						hostControl.SuspendLayout();
						pane.SuspendLayout();
						pane.SelectedToolWindow = tw;
						pane.ResumeLayout(true);
						hostControl.ResumeLayout(false);
						NotifyPanesChanged();
					}
					toolbarManager.SelectDesignComponent(tw);
					if(bLeftButton)
					{
						// A left press still over the same tab after the selection may turn into a
						// tab drag, so the pane takes the capture.
						if(pane.GetToolWindowAt(ptMouseInScreenCoords) == tw)
						{
							tabClickPending = true;
							SetDragCapture(true, pane);
							buttonPressed = true;
						}
						else
							buttonPressed = false;
					}
				}
				pane.Invalidate();
			}
			else if(htvDown == Pane.HitTestValues.TitleBar)
			{
				// when user clicks over the title, the docked panel
				// takes mouse capture so that it can be dragged.
				toolbarManager.SelectDesignComponent(pane.SelectedToolWindow);
				// A title press captures the mouse and records the start point for the drag
				// threshold.
				SetDragCapture(true, pane);
				dragStartPoint = ptMouse;
				buttonPressed = true;
			}
			else if(htvDown == Pane.HitTestValues.Delete)
			{
				toolbarManager.SelectDesignComponent(pane.SelectedToolWindow);
				// Caption buttons only record the press in ToolState here; HandlePaneMouseUp acts
				// on them.
				pane.ToolState = ToolbarMessageKind.Down;
				buttonPressed = true;
			}
			else if(htvDown == Pane.HitTestValues.PushPin)
			{
				toolbarManager.SelectDesignComponent(pane.SelectedToolWindow);
				pane.ToolState = ToolbarMessageKind.Select;
				buttonPressed = true;
			}
			else if(htvDown == Pane.HitTestValues.Expand)
			{
				toolbarManager.SelectDesignComponent(pane.SelectedToolWindow);
				pane.ToolState = ToolbarMessageKind.UpInDown;
				buttonPressed = true;
			}
			else if(htvDown == Pane.HitTestValues.Collapse)
			{
				toolbarManager.SelectDesignComponent(pane.SelectedToolWindow);
				pane.ToolState = ToolbarMessageKind.UpInSelect;
				buttonPressed = true;
			}
			else if(htvDown == Pane.HitTestValues.ScrollLeft)
			{
				// Scroll buttons start scrolling the tabs at once, and the mouse up stops it.
				toolbarManager.SelectDesignComponent(pane.SelectedToolWindow);
				buttonPressed = true;
				pane.ToolState = ToolbarMessageKind.Pressed;
				pane.Update();
				if(pane is TabbedPane)
					((TabbedPane)pane).AutoScroll(true);
			}
			else if(htvDown == Pane.HitTestValues.ScrollRight)
			{
				toolbarManager.SelectDesignComponent(pane.SelectedToolWindow);
				buttonPressed = true;
				pane.ToolState = ToolbarMessageKind.UpInUp;
				pane.Update();
				if(pane is TabbedPane)
					((TabbedPane)pane).AutoScroll(false);
			}
			else if(htvDown == Pane.HitTestValues.OpenFiles) 
			{
				pane.ToolState = ToolbarMessageKind.UpInMixed;
				buttonPressed = true;
			}
			else if(htvDown == Pane.HitTestValues.Menu) 
			{
				// The menu opens below the menu button, in screen coordinates.
				Point ptScreen = pane.MenuButtonBounds.Location;
				ptScreen.Y += pane.MenuButtonBounds.Height;
				ptScreen = pane.PointToScreen(ptScreen);
				ShowPaneMenu(pane, ptScreen);
			}
			else
			{
				// A press on an empty pane area selects the tool window in the designer, or the
				// host when the pane has no tool window.
				if(pane.SelectedToolWindow == null)
				{
					toolbarManager.SelectDesignComponent(hostControl);
					return;
				}
	
				toolbarManager.SelectDesignComponent(pane.SelectedToolWindow);
			}
		}

		internal void OnPaneKeyDown(KeyEventArgs e, Pane pane)
		{
			// Keys pressed in a pane go to the host handler, so Escape also cancels from inside a
			// pane.
			OnHostKeyDown(pane, e);
		}

		internal void OnPaneEnter(EventArgs e, Pane pane)
		{
		}

		internal void OnPaneDeactivate(EventArgs e, Pane pane)
		{
			// While a slide delay runs, a slid-out pane that loses activation, is not the active
			// pane, and is the pane being timed cancels the delay.
			if(pane == null)
				return;
			if(!slideTimer.Enabled)
				return;
			if(pane.PaneState == PaneStates.AutoVisible)
                if(ActivePane == null || pane != ActivePane)
                    if(pane.IdentityId == slidePane.IdentityId)
                        CancelSlideTimer();
		}

		internal void HandlePaneDoubleClick(Point ptDClick, Pane pane)
		{
			// Double click on a pinned pane. On the title bar the whole pane floats, at its last
			// float location or near the click. On the tab area, with AllowFloat, the selected
			// tool window floats alone in a pooled pane. lastClickTicks is reset so a third click
			// starts a new pair.
			if(!pane.Pinned)
				return;

			Point ptScreen = pane.PointToScreen(ptDClick);
			Pane.HitTestValues htvDown = Layout.HitTestPane(ptScreen,pane);
			if(htvDown == Pane.HitTestValues.TitleBar)
			{
				if(pane.AllowFloat)
				{
					// The docked place is saved before the pane leaves the splits, so it can be
					// docked back.
					pane.SaveDockPosition();
					paneLayout.RemovePaneFromSplits(pane);
					pane.PaneState = PaneStates.Floating;
					if(pane.FloatToolWindow == null ||
						pane.FloatToolWindow.IsDisposed ||
						pane.FloatToolWindow.Disposing)
					{
						pane.FloatToolWindow = new FloatingPaneForm(pane);
						if(this.HostControl.FindForm() != null)
							this.HostControl.FindForm().AddOwnedForm(pane.FloatToolWindow);
						this.toolbarManager.OwnedPopupForms.Add(pane.FloatToolWindow);
					}
					pane.FloatToolWindow.ClientSize = pane.FloatingSize;
					if(pane.FloatLocation.IsEmpty)
						pane.FloatToolWindow.Location = pane.PointToScreen(pane.GetFloatLocation(ptDClick));
					else
						pane.FloatToolWindow.Location = pane.FloatLocation;
					
					pane.Size = pane.FloatToolWindow.ClientSize;
					pane.Location = pane.FloatToolWindow.ClientRectangle.Location;
					this.RefreshPaneLayout();
					pane.FloatToolWindow.Show();
					pane.Focus();

					paneLayout.SaveAllPaneSizes();
				}
			}
			else if(htvDown == Pane.HitTestValues.TabArea && pane.AllowFloat)
			{
				ToolWindow tw = pane.SelectedToolWindow;
				pane.RemoveToolWindow(tw);
				pane.Refresh();
				Pane paneDocking = toolbarManager.GetPooledPane();
				// The hosted control is detached while the tool window is added to the pooled
				// pane, and attached again afterwards.
				Control hostedcontrol = tw.HostedControl;
				tw.HostedControl = null;
				paneDocking.ToolWindows.Add(tw);
				tw.UiToolbarManager = toolbarManager;
				if(hostedcontrol != null)
					tw.HostedControl = hostedcontrol;
				paneDocking.AddPaneExitModeInfo(pane);
				paneDocking.Width = pane.Width;
				paneDocking.Height = pane.Height;
				paneDocking.BackColor = toolbarManager.BackColor;
				// The pooled pane is named from its identity; for example, identity 7 gives Pane7.
				paneDocking.Name = "Pane" + paneDocking.IdentityId;
				paneDocking.Text = paneDocking.Name;
				paneDocking.PaneState = PaneStates.Floating;
				paneDocking.SelectedToolWindow = tw;
				FloatingPaneForm dp;
				if(paneDocking.FloatToolWindow == null ||
					paneDocking.FloatToolWindow.IsDisposed ||
					paneDocking.FloatToolWindow.Disposing)
				{
					dp = new FloatingPaneForm(paneDocking);
					if(this.HostControl.FindForm() != null)
						this.HostControl.FindForm().AddOwnedForm(dp);
					this.toolbarManager.OwnedPopupForms.Add(dp);
				}
				else
					dp = paneDocking.FloatToolWindow;
				paneDocking.FloatToolWindow.ClientSize = paneDocking.FloatingSize;
				paneDocking.Size						= paneDocking.FloatToolWindow.ClientSize;
				paneDocking.Location					= paneDocking.FloatToolWindow.ClientRectangle.Location;
				Rectangle rc = Rectangle.Empty;
				rc.Size = paneDocking.FloatingSize;
				paneDocking.Rect						= rc;
				paneDocking.RecalcLayout();
				dp.Show();
				dp.Height += 1;
				dp.Width +=1;
				dp.Height -= 1;
				dp.Width -=1;
				paneDocking.SelectedToolWindow.ShowContent();
				paneDocking.Focus();
				// The floating pane joins the layout and all pane sizes are saved.
				paneLayout.AddPane(paneDocking);
				paneLayout.SaveAllPaneSizes();
			}
			lastClickTicks = -1;
			lastClickPoint = Point.Empty;
		}

		/// <summary>
		/// Builds a new menu for the pane each time and shows it at point; its Tag holds the pane
		/// for OnPaneMenuItemClick. A document pane gets Dockable, Hide and Floating for a dockable
		/// tool window, and only Close otherwise. A tool window pane gets Dockable, Hide and
		/// Floating, plus Auto Hide when it is not floating and Expand and Collapse when the
		/// manager allows them and the pane is pinned.
		/// </summary>
		internal void ShowPaneMenu(Pane pane, Point point)
		{
			this.toolbarManager.SuspendLayout();
			paneMenu = new PopupMenu();
			paneMenu.suppressLayout = true;
			paneMenu.UiToolbarManager = toolbarManager;
			this.paneMenu.Tag = pane;
			this.paneMenu.Close += new ToolbarManagerEventHandler(this.OnPaneMenuClosed);
			EventHandler objHndlr;
			if(pane is TabbedPane)
			{
				objHndlr = new EventHandler(OnPaneMenuItemClick);
				if(pane.SelectedToolWindow.Dockable)
				{
					ButtonTool tool = new ButtonTool();
					tool.Click += objHndlr;
					tool.Command = new Command();
					tool.Command.Name = "DD_Dockable";
					tool.Command.Enabled = true;
					tool.Command.Checked = false;
					tool.Text = Localization.ResourceStrings.GetStringOrDefault("DockableToolWindow","&Dockable");
					tool.AdaptiveUICounter = 100;
					paneMenu.Tools.Add(tool);

					ButtonTool hideTool = new ButtonTool();
					hideTool.Click += objHndlr;
					hideTool.Command = new Command();
					hideTool.Command.Name = "DD_Hide";
					// Hide needs a hideable tool window in a pinned pane.
					hideTool.Command.Enabled = pane.SelectedToolWindow.AllowHide && pane.Pinned;
					hideTool.Command.Checked = false;
					hideTool.Text = Localization.ResourceStrings.GetStringOrDefault("HideToolWindow","&Hide");
					hideTool.AdaptiveUICounter = 100;
					paneMenu.Tools.Add(hideTool);

					ButtonTool floatingTool = new ButtonTool();
					floatingTool.Click += objHndlr;
					floatingTool.Command = new Command();
					floatingTool.Command.Name = "DD_Floating";
					floatingTool.Command.Enabled = pane.AllowFloat && pane.Pinned;
					floatingTool.Text = Localization.ResourceStrings.GetStringOrDefault("FloatingToolWindow","&Floating");
					// Floating is checked only for a floating pane with one tool window.
					floatingTool.Command.Checked = (pane.Floating && pane.ToolWindowCount == 1);
					floatingTool.AdaptiveUICounter = 100;
					paneMenu.Tools.Add(floatingTool);
				}
				else
				{
					ButtonTool tool = new ButtonTool();
					tool.Click += objHndlr;
					tool.Command = new Command();
					tool.Command.Name = "DD_Close";
					tool.Command.Checked = false;
					tool.Text = Localization.ResourceStrings.GetStringOrDefault("CloseToolWindow","&Close");
					tool.AdaptiveUICounter = 100;
					paneMenu.Tools.Add(tool);
				}
			}
			else
			{
				objHndlr = new EventHandler(OnPaneMenuItemClick);

				ButtonTool tool = new ButtonTool();
				tool.Click += objHndlr;
				tool.Command = new Command();
				tool.Command.Name = "DD_Dockable";
				// Here Dockable moves the tool window into the documents, so it needs an EzMdi
				// container and a pinned pane; it shows as checked while the pane is pinned.
				tool.Command.Enabled = toolbarManager.EzMdiContainer && pane.Pinned;
				tool.Command.Checked = !(pane is TabbedPane) && pane.Pinned;
				tool.Text = Localization.ResourceStrings.GetStringOrDefault("DockableToolWindow","&Dockable");
				tool.AdaptiveUICounter = 100;
				paneMenu.Tools.Add(tool);

				ButtonTool hideTool = new ButtonTool();
				hideTool.Click += objHndlr;
				hideTool.Command = new Command();
				hideTool.Command.Name = "DD_Hide";
				hideTool.Command.Enabled = pane.SelectedToolWindow.AllowHide && pane.Pinned;
				hideTool.Command.Checked = false;
				hideTool.Text = Localization.ResourceStrings.GetStringOrDefault("HideToolWindow","&Hide");
				hideTool.AdaptiveUICounter = 100;
				paneMenu.Tools.Add(hideTool);

				ButtonTool floatingTool = new ButtonTool();
				floatingTool.Click += objHndlr;
				floatingTool.Command = new Command();
				floatingTool.Command.Name = "DD_Floating";
				floatingTool.Command.Enabled = pane.AllowFloat && pane.Pinned;
				floatingTool.Text = Localization.ResourceStrings.GetStringOrDefault("FloatingToolWindow","&Floating");
				floatingTool.Command.Checked = (pane.Floating && pane.ToolWindowCount == 1);
				floatingTool.AdaptiveUICounter = 100;
				paneMenu.Tools.Add(floatingTool);

				if(!pane.Floating)
				{
					ButtonTool autoHideTool = new ButtonTool();
					autoHideTool.Click += objHndlr;
					autoHideTool.Command = new Command();
					autoHideTool.Command.Name = "DD_Auto_Hide";
					autoHideTool.Command.Enabled = toolbarManager.AllowAutoHide;
					autoHideTool.Command.Checked = (pane.PaneState == PaneStates.AutoVisible);
					autoHideTool.Text = Localization.ResourceStrings.GetStringOrDefault("AutoHideToolWindow","&Auto Hide");
					autoHideTool.AdaptiveUICounter = 100;
					paneMenu.Tools.Add(autoHideTool);

					if(this.toolbarManager.AllowExpandCollapse && pane.Pinned)
					{
						ButtonTool expandTool = new ButtonTool();
						expandTool.Click += objHndlr;
						expandTool.Command = new Command();
						expandTool.Command.Name = "DD_Expand";
						expandTool.Command.Enabled = !pane.ExpandButtonBounds.IsEmpty;
						expandTool.AdaptiveUICounter = 100;
						expandTool.Text = Localization.ResourceStrings.GetStringOrDefault("ExpandToolWindow","&Expand");
						expandTool.BeginGroup = true;
						paneMenu.Tools.Add(expandTool);
						
						ButtonTool collapseTool = new ButtonTool();
						collapseTool.Click += objHndlr;
						collapseTool.Command = new Command();
						collapseTool.Command.Name = "DD_Collapse";
						collapseTool.Command.Enabled = !pane.CollapseButtonBounds.IsEmpty;
						collapseTool.Text = Localization.ResourceStrings.GetStringOrDefault("CollapseToolWindow","&Collapse");
						collapseTool.AdaptiveUICounter = 100;
						paneMenu.Tools.Add(collapseTool);
					}
				}
			}
			this.toolbarManager.Bands.Add(this.paneMenu);
			
			toolbarManager.ResumeLayout(false);
			this.paneMenu.Show(point);
		}

		internal void ShowDocumentsMenu(Pane pane, Point point)
		{
			// Lists every EzMdi child form by title, sorted by WindowTitleComparer, with its icon
			// at 16 by 16 and the form in the tool's Tag. Only document panes get this menu.
			if(pane is TabbedPane)
			{
				this.toolbarManager.SuspendLayout();
				this.paneMenu = new PopupMenu();
				paneMenu.suppressLayout = true;
				paneMenu.UiToolbarManager = toolbarManager;
				this.paneMenu.Tag = pane;
				this.paneMenu.Close += new ToolbarManagerEventHandler(this.OnPaneMenuClosed);
				EventHandler objHndlr = new EventHandler(this.OnDocumentMenuItemClick);
				ArrayList al = new ArrayList();
				int j = toolbarManager.EzMdiChildren.Length;
				for(int i = 0; i < j; i++)
				{
					Form showForm = toolbarManager.EzMdiChildren[i];
					
					ButtonTool tool = new ButtonTool();
					tool.Click += objHndlr;
					tool.Command = new Command();
					tool.Command.Name = "cmd";
					tool.Command.Checked = false;
					tool.Text = showForm.Text;
					Icon ico = new Icon(showForm.Icon, 16, 16);
					tool.Image = ico.ToBitmap();
					tool.Tag = showForm;
					tool.AdaptiveUICounter = 100;
					al.Add(tool);
				}
				al.Sort(new WindowTitleComparer());
				j = al.Count;
				for(int i = 0;i < j;i++)
				{
					this.paneMenu.Tools.Add(al[i] as ButtonTool);
				}
				this.toolbarManager.Bands.Add(this.paneMenu);
				toolbarManager.ResumeLayout(false);
				paneMenu.Show(point);
			}
		}

		internal void OnDocumentMenuItemClick(object sender, System.EventArgs e)
		{
			if(sender is ButtonTool)
			{
				ButtonTool tool = sender as ButtonTool;
				if(tool.Tag != null)
				{
					(tool.Tag as Form).Show();
					// When the form was hidden, showing it raises VisibleChanged, which
					// OnMdiChildActivated uses to select its tab; the tab state is then refreshed.
					RefreshEzMdiPaneState();
				}
			}
		}

		protected void OnPaneMenuClosed(object sender, ToolbarManagerEventArgs e)
		{
			// Removes and disposes the menu, so the next show makes a new one.
			toolbarManager.SuspendLayout();
			toolbarManager.Bands.Remove(paneMenu);
			paneMenu.Dispose();
			paneMenu = null;
			toolbarManager.ResumeLayout(false);
		}

		protected void OnPaneMenuItemClick(object sender, System.EventArgs e)
		{
			Command cmd = null;
			Tool tool = null;
			
			if(sender is Tool)
			{
				cmd = ((Tool)sender).Command;
				tool = sender as Tool;
			}
			else if(sender is Command)
				cmd = sender as Command;

			if(cmd == null)
				return;

			if(cmd != null)
			{
				// The pane comes from the menu band's Tag, set by ShowPaneMenu.
				Pane pane = tool.ParentBand.Tag as Pane;
				if(cmd.Name == null)
					return;
				// string.IsInterned returns null for a name that no interned string matches, and
				// null matches no case.
				switch (string.IsInterned(cmd.Name))
				{
					// Dockable in an EzMdi container: a document tool window floats out of the
					// documents, and a tool window pane's selected tool window moves into the
					// document TabbedPane of the main pane.
					case "DD_Dockable":
						if(this.toolbarManager.EzMdiContainer)
						{
							if(pane is TabbedPane)
							{
								if(pane.SelectedToolWindow != null)
								{
									pane.SelectedToolWindow.Floating = true;
								}
							}
							else
							{
								if(pane.SelectedToolWindow != null)
								{
									
									Pane ezMdiPane = toolbarManager.Panes.FindPaneByIdentity(0);
									if(ezMdiPane == null)
										return;
									int count = ezMdiPane.Controls.Count;
									for(int i = 0;i < count;i++)
									{
										Control cn = ezMdiPane.Controls[i];
										if(cn is TabbedPane)
										{
											pane.SelectedToolWindow.Pane = (TabbedPane)cn;
										}
									}
								}
							}
						}
						break;
					case "DD_Hide":
						if(pane is TabbedPane)
						{
							pane.SelectedToolWindow.Visible = false;
						}
						else
							pane.SelectedToolWindow.Visible = false;
						break;
					case "DD_Close":
						pane.CloseSelected();
						RefreshPaneLayout();
						break;
					// Floating sets the opposite of the checked state the menu showed.
					case "DD_Floating":
						pane.SelectedToolWindow.Floating = !cmd.Checked;
						break;
					// Auto Hide toggles the pane's Pinned state.
					case "DD_Auto_Hide":
						pane.Pinned = ! pane.Pinned;
						pane.Refresh();
						break;
					case "DD_Expand":
						pane.Expand();
						break;
					case "DD_Collapse":
						pane.SelectedToolWindow.Collapse();
						break;
				}
			}
		}
	
		/// <summary>
		/// Hides a slid-out pane after 10 ticks in a row (about 500 ms) with the pointer outside
		/// both its channel tab and the pane; any tick with the pointer inside restarts the count.
		/// The countdown stops once the pane is gone, no longer slid out, or active.
		/// </summary>
		private void OnAutoHideTimerTick(object sender, EventArgs e)
		{
			if(splitterTracking)
				return;
			autoHideTicks++;
			if(autoHidePane == null || autoHidePane.IsDisposed || autoHidePane.Disposing)
			{
				StopSlideTimer();
				return;
			}
			if(autoHidePane.PaneState != PaneStates.AutoVisible || autoHidePane == ActivePane)
			{
				StopSlideTimer();
				return;
			}
			// The pointer in host client coordinates, compared with autoHideBounds and the pane's
			// Bounds.
			Point ptMouse = hostControl.PointToClient(System.Windows.Forms.Control.MousePosition);
			if(autoHideBounds.Contains(ptMouse) || autoHidePane.Bounds.Contains(ptMouse))
			{
				autoHideTicks = 0;
				return;
			}
			else
			{
				if(autoHideTicks < 10)
					return;
				autoHideTimer.Stop();
				autoHidePane.RemovePaneAndSplitter();
				StopSlideTimer();
			}
		}
		
		//
		//	Helper methods that track the state of a pane button.
		//
		
		private void StartToolStateTimer(ToolbarMessageKind ptsState, Pane pPane, Rectangle rc)
		{
			// Remembers the hot state, the pane and the screen bounds, and starts watching them.
			toolStateBounds = rc;
			trackedToolState = ptsState;
			toolStatePane = pPane;
			toolStateTimer.Start();
		}

		private void StopToolStateTimer()
		{
			toolStateTimer.Stop();

			toolStateBounds = Rectangle.Empty;
			trackedToolState = ToolbarMessageKind.Visible;
			toolStatePane = null;
		}

		private void OnToolStateTimerTick(object sender, EventArgs e)
		{
			// When the pane's state has changed meanwhile, watching stops without touching it.
			// While the pointer stays within the bounds, the hot state is kept; otherwise it is
			// set back to Visible.
			if(toolStatePane.ToolState != this.trackedToolState)
			{
				StopToolStateTimer();
				return;
			}
			if(toolStateBounds.Contains(System.Windows.Forms.Control.MousePosition))
			{
				return;
			}
			toolStateTimer.Stop();
			toolStatePane.ToolState = ToolbarMessageKind.Visible;
			StopToolStateTimer();
		}

		private void StartSlideTimer(bool bHide, Pane pPane, Rectangle rc, int index, int timer)
		{
			// The timer is stopped before it is started again, so a new target gets a fresh
			// interval. slideTicks holds the delay in ticks.
			slideTimer.Enabled = false;
			slideBounds = rc;
			slideHide			= bHide;
			slidePane			= pPane;
			slideTicks			= timer;
			slideIndex			= index;
			
			slideTimer.Start();
		}

		private void OnSlideTimerTick(object sender, EventArgs e)
		{
			// Counts the delay down. A slide-in is cancelled when the pointer leaves the tab
			// bounds, and a slide-back when it enters them. At zero, a slide-back hides the pane;
			// a slide-in hides any other slid-out pane, selects the hovered tab, shows the pane
			// and starts its auto-hide countdown.
			if(splitterTracking)
				return;
			slideTicks--;
			if(slideBounds != Rectangle.Empty)
			{
				if(slideHide)
				{
					if(slideBounds.Contains(System.Windows.Forms.Control.MousePosition))
					{
						CancelSlideTimer();
						return;
					}
				}
				else
				{
					if(!slideBounds.Contains(System.Windows.Forms.Control.MousePosition))
					{
						CancelSlideTimer();
						return;
					}
				}
			}
			if(slideTicks > 0)
				return;
			slideTimer.Stop();
			slideTimer.Enabled = false;
			
			if(slideHide)
			{
				slidePane.RemovePaneAndSplitter();
				slidePane.PaneState = PaneStates.AutoHidden;
			}
			else
			{
				Pane p = Layout.GetAutoVisiblePane();
				if(p != null)
				{
					if(p == ActivePane)
						ActivePane = null;
					p.PaneState = PaneStates.AutoHidden;
					p.Visible = false;
				}
				
				// The tab index from the hover becomes the selection before the pane is inserted.
				slidePane.SelectedIndex = slideIndex;
				if(slidePane.Channel != null)
				{
					slidePane.Channel.RecalculateLayout();
				}
				slidePane.InsertIntoSplitter();

				slidePane.PaneState = PaneStates.AutoVisible;
				Rectangle rc = slidePane.Channel.GetPaneBounds(slidePane);
				rc.X += slidePane.Channel.Left;
				rc.Y += slidePane.Channel.Top;
				StartSlideOut(slidePane,rc);
			}
		}

		private void CancelSlideTimer()
		{
			// slidePane is forgotten so that a later hover starts afresh.
			slideTimer.Stop();
			slideTimer.Enabled = false;
			slidePane = null;
		}

		//
		//	Helper methods and event handlers to handle visual
		//	effects AutoHide and AutoDisplay.
		//

		internal void StartSlideOut(Pane pn, Rectangle rcChannel)
		{
			// rcChannel is the pane's channel tab area in host coordinates, and the countdown
			// compares it with the pointer.
			this.autoHideBounds			= rcChannel;
			autoHidePane					= pn;
			autoHideTicks					= 0;
			autoHideTimer.Start();
		}

		internal void StopSlideTimer()
		{
			// Stops the auto-hide countdown and clears its target and bounds.
			autoHideTimer.Stop();
			autoHidePane = null;
			autoHideTicks = 0;
			autoHideBounds = Rectangle.Empty;
		}

		protected void OnHostKeyDown(object obj, KeyEventArgs e)
		{
			// Escape cancels what is under way. A drag docks the pane back at its saved place.
			// Splitter tracking stops: with the tracker the split stays where it was, and without
			// it the moves so far remain. A pending tab click is dropped.
			if(e.KeyCode == Keys.Escape)
			{
				buttonPressed = false;
				if(paneDragging == true)
				{
					ClearDragPreview(true);
					paneDragging = false;
					DockPane(draggedPane);
					draggedPane.Visible = true;
					ActivePane = draggedPane;
					draggedPane = null;
					e.Handled = true;
				}
				if(splitterTracking == true)
				{
					splitterTracking = false;
					trackedSplit = SplitData.Empty;
					ClearDragPreview(true);
					e.Handled = true;
				}
				if(this.tabClickPending)
				{
					this.tabClickPending = false;
					e.Handled = true;
				}
			}
		}
		
		/// <summary>
		/// Orders document menu tools by the title of the form in each Tag, using string.CompareTo,
		/// which compares by the current culture.
		/// </summary>
		private class WindowTitleComparer : IComparer
		{
			int IComparer.Compare(Object x, Object y)
			{
				ButtonTool xtag = x as ButtonTool;
				ButtonTool ytag = y as ButtonTool;
				return ((Form)xtag.Tag).Text.CompareTo(((Form)ytag.Tag).Text);
			}
		}

		internal void ReleaseResources()
		{
			// Removes each handler InitializeHost added. Delegates of the same method and target
			// compare equal, so removal with new delegates finds the original ones.
			if(paneLayout != null && paneLayout.Panes != null)
			{
				Pane p = paneLayout.Panes.FindPaneByIdentity(0);
				if(p != null)
				{
					p.LocationChanged -= new EventHandler(this.OnPaneLocationChanged);
				}
			}
			if(hostControl != null)
			{
				hostControl.KeyDown -= new KeyEventHandler(OnHostKeyDown);
				if(hostControl != null && (hostControl is Form))
				{
					Form form = (hostControl as Form);
					if(form.IsMdiContainer)
					{
						form.MdiChildActivate -= new EventHandler(SetupMdiPane);
						form.Closing -= new CancelEventHandler(OnHostClosing);
					}
				}
			}
			// The timers are unhooked from their tick handlers and disposed.
			if(slideTimer != null)
			{
				slideTimer.Tick -= new EventHandler(OnSlideTimerTick);
				slideTimer.Dispose();
				slideTimer = null;
			}
			if(toolStateTimer != null)
			{
				toolStateTimer.Tick -= new EventHandler(OnToolStateTimerTick);
				toolStateTimer.Dispose();
				toolStateTimer = null;
			}
			if(autoHideTimer != null)
			{
				autoHideTimer.Tick -= new EventHandler(OnAutoHideTimerTick);
				autoHideTimer.Dispose();
				autoHideTimer = null;
			}

			if(Layout != null)
			{
				// The layout is torn down, not laid out again, while the panes go.
				toolbarManager.SuspendLayout();
				// Panes are disposed from last to first. The pane list and the split layout are
				// then emptied, and the split layout is set to null.
				for(int i = Layout.PaneCount - 1; i >= 0; i--)
				{
					Layout.GetPaneAt(i).Dispose();
				}
				Layout.ClearPanes();
				if(Layout.splitLayout != null)
				{
					Layout.splitLayout.Clear();
					Layout.splitLayout = null;
				}
			}

			//	Release object.		
			if(dragCapture != null)
			{
				dragCapture.Dispose();
				dragCapture = null;
			}

			#region Release controls

			// Channels and side panels are disposed and dropped.
			if(bottomChannel != null)
			{
				bottomChannel.Dispose();
				bottomChannel = null;
			}
			if(topChannel != null)
			{
				topChannel.Dispose();
				topChannel = null;
			}
			if(rightChannel != null)
			{
				rightChannel.Dispose();
				rightChannel = null;
			}
			if(leftChannel != null)
			{
				leftChannel.Dispose();
				leftChannel = null;
			}
			if(bottomDockingPanel != null)
			{
				bottomDockingPanel.Dispose();
				bottomDockingPanel = null;
			}
			if(topDockingPanel != null)
			{
				topDockingPanel.Dispose();
				topDockingPanel = null;
			}
			if(leftDockingPanel != null)
			{
				leftDockingPanel.Dispose();
				leftDockingPanel = null;
			}
			if(rightDockingPanel != null)
			{
				rightDockingPanel.Dispose();
				rightDockingPanel = null;
			}
			#endregion
			// Alpha docking resources left from an unfinished drag are released.
			if(desktopSnapshot != null)	
			{
				desktopSnapshot.Dispose();
				desktopSnapshot = null;
			}
			if(desktopChildren != null)
			{
				desktopChildren.Dispose();
				desktopChildren = null;
			}

			if(desktopOverlay  != null)
			{
				desktopOverlay.Dispose();
				desktopOverlay = null;
			}
			// The renderer is only dropped, not disposed.
			if(this.tabPainter != null)
			{
				tabPainter = null;
			}
		}
	}
}
