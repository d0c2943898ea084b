using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The control that holds one or more tool windows: docked in the client area of the host
	/// (its place kept in the split layout in dock coordinates), floating in a FloatingPaneForm, or
	/// auto-hidden in a Channel and slid out beside it. It draws a title bar with its buttons and,
	/// when it holds more than one tool window, a strip of tabs, all through the manager's
	/// IPaneRenderer. Identity 0 is the client pane, the area left to the host's own controls.
	/// </summary>
	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	public class Pane : ScrollableControl
	{
		/// <summary>
		/// The parts of a pane a point can fall on, and the drop places of a drag. The split
		/// values stay below 9 and the relative values from 9 up: DockPaneFromHitTest picks its
		/// path by that number.
		/// </summary>
		public enum HitTestValues
		{
			None = 0,
			SplitHTop = 1,
			SplitHBottom = 2,
			SplitVLeft = 3,
			SplitVRight = 4,
			TitleBar = 5,
			TabArea = 6,
			Delete = 7,
			PushPin = 8,
			RelativeHTop = 9,
			RelativeHBottom = 10,
			RelativeVLeft = 11,
			RelativeVRight = 12,
			Menu = 13,
			Expand = 14,
			Collapse = 15,
			ScrollLeft = 16,
			ScrollRight = 17,
			OpenFiles = 18
		}

		/// <summary>The side of a reference pane a new pane is docked against.</summary>
		internal enum EdgeKind
		{
			Top,
			Bottom,
			Left,
			Right
		}

		/// <summary>One row of the edge table built by PaneDockManager.BuildEdgeTable.</summary>
		internal class EdgeEntry
		{
			internal EdgeKind Kind;
			internal int SplitId;
			internal Pane Pane;
		}

		/// <summary>The rows of edges a pane is docked against, in the order they are added.</summary>
		internal class EdgeTable : CollectionBase
		{
			internal EdgeEntry this[int index]
			{
				get { return (EdgeEntry)InnerList[index]; }
				set { InnerList[index] = value; }
			}

			internal void Add(EdgeEntry entry)
			{
				InnerList.Add(entry);
			}
		}

		private const int ButtonWidth = 16;
		private const int ButtonHeight = 15;
		private const int TabGap = 4;

		private static int nextIdentity = 1;

		private PaneDockManager paneManager;
		private ClientPaneLayout panes;
		private ToolWindowCollection toolWindows;
		private int identity;
		protected int selectedIndex = -1;
		private PinAreaTypes pinArea = PinAreaTypes.Left;
		private bool pinned = true;
		private PaneStates paneState = PaneStates.Normal;
		private ToolbarMessageKind toolState = ToolbarMessageKind.Visible;
		private Channel channel;
		private FloatingPaneForm floatToolWindow;
		private Point floatLocation = Point.Empty;
		private Size floatingSize = new Size(150, 150);
		private Size dockedSize = new Size(150, 150);
		private SizeF grabOffset = SizeF.Empty;
		private Rectangle rect = Rectangle.Empty;
		private RectangleF rectPercent = RectangleF.Empty;
		private PaneSplits savedSplitData;
		private int expandedSize = -1;

		internal int LeftSplitId = -1;
		internal int TopSplitId = -1;
		internal int RightSplitId = -1;
		internal int BottomSplitId = -1;
		internal bool DimensionAlreadyAdjusted = false;

		// Where the pane was docked when it last left the client area, so DockPane can put it
		// back: its side, the tool windows it sat against with their edges, and its size.
		internal PinAreaTypes SavedDirection = PinAreaTypes.None;
		internal ToolWindow[] SavedToolWindows = null;
		internal Edges[] SavedEdges = null;
		internal int SavedHeight = -1;
		internal int SavedWidth = -1;

		// Laid out by AdjustTitlebar, in client coordinates.
		protected Rectangle titleBarBounds = Rectangle.Empty;
		protected Rectangle tabAreaBounds = Rectangle.Empty;
		protected Rectangle hideButtonBounds = Rectangle.Empty;
		protected Rectangle pinButtonBounds = Rectangle.Empty;
		protected Rectangle menuButtonBounds = Rectangle.Empty;
		protected Rectangle expandButtonBounds = Rectangle.Empty;
		protected Rectangle collapseButtonBounds = Rectangle.Empty;

		/// <summary>Occurs when another tool window of the pane is selected.</summary>
		public event ToolbarManagerEventHandler SelectedIndexChanged;

		public Pane()
		{
			identity = nextIdentity++;
			toolWindows = new ToolWindowCollection(null, this);
			savedSplitData = new PaneSplits(0, 0, null, null, PaneStates.Docked, false, 0, ToolDragState.AddLeft, identity);
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.ResizeRedraw, true);
			ControlAdded += new ControlEventHandler(OnControlAdded);
		}

		internal Pane(PaneDockManager pm, ToolWindow[] windows, int identityId) : this(pm, null, windows, identityId)
		{
		}

		internal Pane(PaneDockManager pm, UiToolbarManager manager, ToolWindow[] windows, int identityId) : this()
		{
			paneManager = pm;
			if (pm != null)
				panes = pm.Layout;
			if (manager == null && pm != null)
				manager = pm.ToolbarManager;
			toolWindows.UiToolbarManager = manager;
			if (identityId != -1)
				IdentityId = identityId;
			if (windows != null)
			{
				foreach (ToolWindow tw in windows)
					AddToolWindowInternal(tw, -1, true);
			}
			Name = "Pane" + identity;
			Text = Name;
		}

		#region Owners

		internal PaneDockManager PaneManager
		{
			get { return paneManager; }
			set
			{
				paneManager = value;
				if (value != null && value.ToolbarManager != null)
					toolWindows.UiToolbarManager = value.ToolbarManager;
			}
		}

		/// <summary>The pane layout the pane belongs to.</summary>
		internal ClientPaneLayout Panes
		{
			get { return panes; }
			set { panes = value; }
		}

		/// <summary>The UiToolbarManager of the pane's manager.</summary>
		public UiToolbarManager UiToolbarManager
		{
			get { return paneManager == null ? null : paneManager.ToolbarManager; }
		}

		internal int IdentityId
		{
			get { return identity; }
			set
			{
				identity = value;
				if (value >= nextIdentity)
					nextIdentity = value + 1;
				PaneSplits data = savedSplitData;
				data.IdentityId = value;
				savedSplitData = data;
			}
		}

		internal Channel Channel
		{
			get { return channel; }
			set { channel = value; }
		}

		internal FloatingPaneForm FloatToolWindow
		{
			get { return floatToolWindow; }
			set { floatToolWindow = value; }
		}

		#endregion

		#region Tool windows

		/// <summary>The tool windows of the pane, one tab each.</summary>
		public ToolWindowCollection ToolWindows
		{
			get { return toolWindows; }
		}

		public int ToolWindowCount
		{
			get { return toolWindows.Count; }
		}

		internal virtual int SelectedIndex
		{
			get
			{
				if (selectedIndex >= toolWindows.Count)
					selectedIndex = toolWindows.Count - 1;
				return selectedIndex;
			}
			set
			{
				if (value >= 0 && value < toolWindows.Count)
					SelectedToolWindow = toolWindows[value];
			}
		}

		/// <summary>
		/// The tool window whose content shows. Selecting one shows its hosted control, hides the
		/// others' and raises SelectedIndexChanged.
		/// </summary>
		[Browsable(false)]
		public virtual ToolWindow SelectedToolWindow
		{
			get
			{
				int index = SelectedIndex;
				if (index < 0)
					return null;
				return toolWindows[index];
			}
			set
			{
				int index = value == null ? -1 : toolWindows.IndexOf(value);
				if (value != null && index < 0)
					return;
				selectedIndex = index;
				for (int i = 0; i < toolWindows.Count; i++)
				{
					if (i != index && toolWindows[i].HostedControl != null && toolWindows[i].HostedControl.Visible)
						toolWindows[i].HideContent();
				}
				if (value != null && Visible && paneState != PaneStates.AutoHidden)
					value.ShowContent();
				if (Parent is FloatingPaneForm && value != null)
					Parent.Text = value.Text;
				RecalcLayout();
				OnSelectedIndexChanged();
			}
		}

		protected void OnSelectedIndexChanged()
		{
			if (SelectedIndexChanged != null)
				SelectedIndexChanged(this, new ToolbarManagerEventArgs());
		}

		/// <summary>
		/// Adds a tool window at index (-1 or past the end appends it) and selects it when select
		/// is set or the pane had none selected.
		/// </summary>
		internal void AddToolWindowInternal(ToolWindow tw, int index, bool select)
		{
			if (tw == null)
				return;
			if (toolWindows.Contains(tw))
			{
				if (select)
					SelectedToolWindow = tw;
				return;
			}
			ToolWindow selected = SelectedToolWindow;
			// The content moves first: the collection would move it with the tool window still
			// watching its parent, and the tool window would let go of it.
			if (tw.HostedControl != null && tw.HostedControl.Parent != this)
				tw.ReparentContent(this);
			if (index < 0 || index >= toolWindows.Count)
				toolWindows.Add(tw);
			else
				toolWindows.Insert(index, tw);
			if (select || selected == null)
				SelectedToolWindow = tw;
			else
			{
				SelectedToolWindow = selected;
				if (tw.HostedControl != null)
					tw.HideContent();
			}
		}

		/// <summary>Adds every tool window of the collection, keeping the selection.</summary>
		internal void AddToolWindows(ToolWindowCollection windows)
		{
			ToolWindow[] list = new ToolWindow[windows.Count];
			windows.CopyTo(list, 0);
			foreach (ToolWindow tw in list)
			{
				if (tw.Pane != null && tw.Pane != this)
					tw.Pane.RemoveToolWindow(tw);
				AddToolWindowInternal(tw, -1, false);
			}
		}

		/// <summary>
		/// Takes a tool window out of the pane's list (the tool window still names the pane until
		/// it is given another); the next one is selected when it was the selected one. A pane
		/// left empty leaves the layout.
		/// </summary>
		internal void RemoveToolWindow(ToolWindow tw)
		{
			int index = toolWindows.IndexOf(tw);
			if (index < 0)
				return;
			bool wasSelected = index == SelectedIndex;
			toolWindows.Remove(tw);
			if (toolWindows.Count == 0)
			{
				selectedIndex = -1;
				// An emptied pane leaves the layout, unless it is the client pane or the EzMdi tabs.
				if (paneManager != null && paneManager.Layout != null && !(this is TabbedPane))
					paneManager.Layout.RemovePaneAndToolWindows(this);
			}
			else if (wasSelected)
				SelectedToolWindow = toolWindows[Math.Min(index, toolWindows.Count - 1)];
			else if (index < selectedIndex)
				selectedIndex--;
			RecalcLayout();
		}

		internal void Remove(ToolWindow tw)
		{
			RemoveToolWindow(tw);
		}

		/// <summary>
		/// A control dropped on the pane in the designer gets a tool window of its own; the hosted
		/// controls of tool windows are not.
		/// </summary>
		internal void OnControlAdded(object sender, ControlEventArgs e)
		{
			if (e.Control is Pane || UiToolbarManager == null || !UiToolbarManager.DesignTimeMode)
				return;
			foreach (ToolWindow tw in UiToolbarManager.ToolWindows)
			{
				if (tw.HostedControl == e.Control)
					return;
			}
			ToolWindow window = new ToolWindow();
			window.Text = e.Control.Name;
			UiToolbarManager.ToolWindows.Add(window);
			AddToolWindowInternal(window, -1, true);
			window.HostedControl = e.Control;
		}

		protected virtual ToolWindow GetNextToolWindow()
		{
			if (toolWindows.Count == 0)
				return null;
			return toolWindows[(SelectedIndex + 1) % toolWindows.Count];
		}

		protected virtual ToolWindow GetPreviousToolWindow()
		{
			if (toolWindows.Count == 0)
				return null;
			return toolWindows[(SelectedIndex + toolWindows.Count - 1) % toolWindows.Count];
		}

		/// <summary>The tool window Ctrl+Tab goes to: the next one.</summary>
		internal ToolWindow GetFirstDisplayableToolWindow()
		{
			return GetNextToolWindow();
		}

		/// <summary>The tool window Ctrl+Shift+Tab goes to: the previous one.</summary>
		internal ToolWindow GetLastDisplayableToolWindow()
		{
			return GetPreviousToolWindow();
		}

		/// <summary>The tab under a screen point, or null.</summary>
		internal ToolWindow GetToolWindowAt(Point ptScreen)
		{
			Point pt = PointToClient(ptScreen);
			if (toolWindows.Count == 1 && titleBarBounds.Contains(pt))
				return toolWindows[0];
			foreach (ToolWindow tw in toolWindows)
			{
				if (tw.TabArea.Contains(pt))
					return tw;
			}
			return null;
		}

		#endregion

		#region Docking state

		internal PaneStates PaneState
		{
			get { return paneState; }
			set { paneState = value; }
		}

		/// <summary>
		/// The side the pane is docked to. Setting it on a docked pane docks it against that side
		/// of the whole dock area.
		/// </summary>
		public PinAreaTypes PinArea
		{
			get { return pinArea; }
			set
			{
				pinArea = value;
				if (paneManager == null || paneManager.Layout == null || identity == 0 || value == PinAreaTypes.None)
					return;
				if (paneState != PaneStates.Docked || !paneManager.ToolbarManager.AutoRedraw)
					return;
				ToolDragState side = ToolDragState.AddLeft;
				switch (value)
				{
					case PinAreaTypes.Top: side = ToolDragState.AddTop; break;
					case PinAreaTypes.Bottom: side = ToolDragState.AddBottom; break;
					case PinAreaTypes.Right: side = ToolDragState.AddRight; break;
				}
				Pane self = this;
				Rectangle bounds;
				paneManager.DockPaneToSide(ref self, null, side, true, out bounds);
				Parent = paneManager.HostControl;
				Visible = true;
				RefreshDockedState();
			}
		}

		/// <summary>Sets the side without docking.</summary>
		internal PinAreaTypes PinAreaInternal
		{
			get { return pinArea; }
			set { pinArea = value; }
		}

		/// <summary>
		/// False while the pane is auto-hidden in its channel. Unpinning a docked pane moves it into
		/// the channel of its side; pinning it docks it back where it was.
		/// </summary>
		public bool Pinned
		{
			get { return pinned; }
			set
			{
				if (pinned == value)
					return;
				pinned = value;
				if (paneManager == null || identity == 0 || paneManager.Layout == null)
					return;
				if (!value && paneState == PaneStates.Docked)
					paneManager.AutoHidePane(this);
				else if (value && (paneState == PaneStates.AutoHidden || paneState == PaneStates.AutoVisible))
					paneManager.PinAutoHiddenPane(this);
			}
		}

		/// <summary>
		/// True while the pane floats in its own window. Setting it floats a docked pane, or docks a
		/// floating one back where it was docked before.
		/// </summary>
		public bool Floating
		{
			get { return paneState == PaneStates.Floating; }
			set
			{
				if (paneManager == null || paneManager.Layout == null)
				{
					paneState = value ? PaneStates.Floating : PaneStates.Docked;
					return;
				}
				if (value)
				{
					if (paneState == PaneStates.Floating && floatToolWindow != null && !floatToolWindow.IsDisposed)
						return;
					Float(Point.Empty);
				}
				else if (paneState == PaneStates.Floating)
				{
					paneManager.DockPane(this);
					Visible = true;
				}
			}
		}

		/// <summary>
		/// Moves the pane out of the client area into a FloatingPaneForm at its float location, or
		/// at ptScreen when it has none.
		/// </summary>
		internal void Float(Point ptScreen)
		{
			if (paneState == PaneStates.Docked)
			{
				SaveDockPosition();
				paneManager.Layout.RemovePaneFromSplits(this);
			}
			else if (paneState == PaneStates.AutoHidden || paneState == PaneStates.AutoVisible)
			{
				if (channel != null)
					channel.RemovePane(this);
				pinned = true;
			}
			paneState = PaneStates.Floating;
			if (floatToolWindow == null || floatToolWindow.IsDisposed || floatToolWindow.Disposing)
			{
				floatToolWindow = new FloatingPaneForm(this);
				Form host = paneManager.HostControl == null ? null : paneManager.HostControl.FindForm();
				if (host != null)
					host.AddOwnedForm(floatToolWindow);
				paneManager.ToolbarManager.OwnedPopupForms.Add(floatToolWindow);
			}
			floatToolWindow.ClientSize = floatingSize;
			if (!floatLocation.IsEmpty)
				floatToolWindow.Location = floatLocation;
			else if (!ptScreen.IsEmpty)
				floatToolWindow.Location = ptScreen;
			else if (paneManager.HostControl != null)
				floatToolWindow.Location = paneManager.HostControl.PointToScreen(new Point(40, 40));
			Parent = floatToolWindow;
			Location = Point.Empty;
			Size = floatToolWindow.ClientSize;
			Visible = true;
			RecalcLayout();
			floatToolWindow.Show();
			paneManager.RefreshPaneLayout();
		}

		public Point FloatLocation
		{
			get { return floatLocation; }
			set { floatLocation = value; }
		}

		public Size FloatingSize
		{
			get { return floatingSize; }
			set { floatingSize = value; }
		}

		public Size DockedSize
		{
			get { return dockedSize; }
			set { dockedSize = value; }
		}

		/// <summary>Where the pointer holds a floating pane, as fractions of its size.</summary>
		internal SizeF GrabOffset
		{
			get { return grabOffset; }
			set { grabOffset = value; }
		}

		/// <summary>The location of a floating window dragged by the point pt.</summary>
		internal Point GetFloatLocation(Point pt)
		{
			return new Point(pt.X - (int)(grabOffset.Width * floatingSize.Width), pt.Y - (int)(grabOffset.Height * floatingSize.Height));
		}

		/// <summary>The largest minimum size of the tool windows, and room for the title bar.</summary>
		internal Size MinSize
		{
			get
			{
				Size size = new Size(ButtonWidth * 3, TitleHeight + 8);
				foreach (ToolWindow tw in toolWindows)
				{
					size.Width = Math.Max(size.Width, tw.MinimumSize.Width);
					size.Height = Math.Max(size.Height, tw.MinimumSize.Height);
				}
				return size;
			}
		}

		/// <summary>The size a collapsed pane keeps: its title bar.</summary>
		internal Size MinCollapseSize
		{
			get { return new Size(TitleHeight + 4, TitleHeight + 4); }
		}

		public bool AllowDockTop { get { return AllTools(delegate(ToolWindow tw) { return tw.AllowDockTop; }); } }
		public bool AllowDockBottom { get { return AllTools(delegate(ToolWindow tw) { return tw.AllowDockBottom; }); } }
		public bool AllowDockLeft { get { return AllTools(delegate(ToolWindow tw) { return tw.AllowDockLeft; }); } }
		public bool AllowDockRight { get { return AllTools(delegate(ToolWindow tw) { return tw.AllowDockRight; }); } }
		public bool AllowFloat { get { return AllTools(delegate(ToolWindow tw) { return tw.AllowFloat; }); } }

		private bool AllTools(Predicate<ToolWindow> allowed)
		{
			foreach (ToolWindow tw in toolWindows)
			{
				if (!allowed(tw))
					return false;
			}
			return true;
		}

		/// <summary>The state of the title-bar buttons (hot, pressed); drawn by the renderer.</summary>
		internal ToolbarMessageKind ToolState
		{
			get { return toolState; }
			set
			{
				if (toolState == value)
					return;
				toolState = value;
				Invalidate();
			}
		}

		/// <summary>
		/// How the pane is docked in the split layout: saved with the layout and read back by
		/// ToolWindow.ResolveDockLayout and the docking code.
		/// </summary>
		internal PaneSplits SavedSplitData
		{
			get { return savedSplitData; }
			set { savedSplitData = value; }
		}

		/// <summary>
		/// Records where the docked pane sits (side, neighbour tool windows with their edges, and
		/// size), so DockPane can put it back after it floated or was hidden.
		/// </summary>
		internal void SaveDockPosition()
		{
			if (paneState != PaneStates.Docked || identity == 0)
				return;
			SavedDirection = pinArea;
			SavedHeight = Height;
			SavedWidth = Width;
			PaneSplits imp = savedSplitData;
			UiToolbarManager manager = UiToolbarManager;
			if (manager == null)
				return;
			if (imp.RelativeAdd && imp.PaneIDsRelative != null)
			{
				ArrayList windows = new ArrayList();
				ArrayList edges = new ArrayList();
				for (int i = 0; i < imp.PaneIDsRelative.Length; i++)
				{
					if (imp.PaneIDsRelative[i] == -1)
						continue;
					Pane p = manager.Panes.FindPaneByIdentity(imp.PaneIDsRelative[i]);
					windows.Add(p == null || p.IdentityId == 0 ? null : p.SelectedToolWindow);
					edges.Add(EdgeOf(imp.PaneRelativeLocations[i]));
				}
				SavedToolWindows = (ToolWindow[])windows.ToArray(typeof(ToolWindow));
				SavedEdges = (Edges[])edges.ToArray(typeof(Edges));
				return;
			}
			Pane splitPane = manager.Panes.FindPaneByIdentity(imp.SplitPaneID);
			SavedToolWindows = new ToolWindow[] { splitPane == null || splitPane.IdentityId == 0 || splitPane.ToolWindowCount == 0 ? null : splitPane.ToolWindows[0] };
			SavedEdges = new Edges[] { EdgeOf(imp.SplitMethod) };
		}

		private static Edges EdgeOf(ToolbarGripStyle grip)
		{
			switch (grip)
			{
				case ToolbarGripStyle.Bottom:
				case ToolbarGripStyle.Fill:
					return Edges.Bottom;
				case ToolbarGripStyle.Right:
				case ToolbarGripStyle.Yes:
					return Edges.Right;
				case ToolbarGripStyle.Left:
				case ToolbarGripStyle.No:
					return Edges.Left;
				default:
					return Edges.Top;
			}
		}

		private static Edges EdgeOf(ToolDragState split)
		{
			switch (split)
			{
				case ToolDragState.Bottom:
				case ToolDragState.Fill:
					return Edges.Bottom;
				case ToolDragState.Right:
				case ToolDragState.Yes:
					return Edges.Right;
				case ToolDragState.Left:
				case ToolDragState.No:
					return Edges.Left;
				default:
					return Edges.Top;
			}
		}

		/// <summary>
		/// The saved size across the pane's last side (thickness), the saved size along it (length)
		/// and that side; None when nothing was saved.
		/// </summary>
		internal void GetSavedDockSize(out int length, out int thickness, out PinAreaTypes side)
		{
			side = SavedHeight == -1 && SavedWidth == -1 ? PinAreaTypes.None : SavedDirection;
			bool horizontal = SavedDirection == PinAreaTypes.Top || SavedDirection == PinAreaTypes.Bottom;
			thickness = horizontal ? SavedHeight : SavedWidth;
			length = horizontal ? SavedWidth : SavedHeight;
		}

		/// <summary>
		/// What RestorePaneToDock needs to dock the pane where its split data says: the reference
		/// panes with their grip locations, the side and the saved size (-1 when none).
		/// </summary>
		internal void GetRestoreInfo(out Pane[] referencePanes, out ToolbarGripStyle[] locations, out PinAreaTypes side, out int width, out int height, out Pane mergePane)
		{
			PaneSplits imp = savedSplitData;
			side = pinArea == PinAreaTypes.None ? SavedDirection : pinArea;
			width = SavedWidth;
			height = SavedHeight;
			mergePane = null;
			PaneCollection all = UiToolbarManager == null ? null : UiToolbarManager.Panes;
			if (imp.RelativeAdd && imp.PaneIDsRelative != null && all != null)
			{
				referencePanes = new Pane[imp.PaneIDsRelative.Length];
				for (int i = 0; i < referencePanes.Length; i++)
					referencePanes[i] = imp.PaneIDsRelative[i] == -1 ? null : all.FindPaneByIdentity(imp.PaneIDsRelative[i]);
				locations = imp.PaneRelativeLocations;
				return;
			}
			referencePanes = null;
			locations = null;
		}

		/// <summary>
		/// Forgets the pane this pane was split from (it moved away): the pane docks against the
		/// whole side of the dock area again.
		/// </summary>
		internal void ResetSplitData()
		{
			PaneSplits data = savedSplitData;
			data.SplitPaneID = 0;
			data.RelativeAdd = false;
			data.PaneIDsRelative = null;
			data.PaneRelativeLocations = null;
			switch (pinArea)
			{
				case PinAreaTypes.Top: data.SplitMethod = ToolDragState.AddTop; break;
				case PinAreaTypes.Bottom: data.SplitMethod = ToolDragState.AddBottom; break;
				case PinAreaTypes.Right: data.SplitMethod = ToolDragState.AddRight; break;
				default: data.SplitMethod = ToolDragState.AddLeft; break;
			}
			savedSplitData = data;
		}

		/// <summary>
		/// Takes over where another pane was docked and its sizes, for a pane made from one of its
		/// tool windows: docking it later puts it back beside that place.
		/// </summary>
		internal void AddPaneExitModeInfo(Pane oldPane)
		{
			if (oldPane == null)
				return;
			oldPane.SaveDockPosition();
			pinArea = oldPane.pinArea == PinAreaTypes.None ? pinArea : oldPane.pinArea;
			dockedSize = oldPane.dockedSize;
			floatingSize = oldPane.floatingSize;
			SavedDirection = oldPane.SavedDirection == PinAreaTypes.None ? pinArea : oldPane.SavedDirection;
			SavedHeight = oldPane.SavedHeight;
			SavedWidth = oldPane.SavedWidth;
			if (oldPane.paneState == PaneStates.Docked && oldPane.SelectedToolWindow != null)
			{
				SavedToolWindows = new ToolWindow[] { oldPane.SelectedToolWindow };
				SavedEdges = new Edges[] { pinArea == PinAreaTypes.Top || pinArea == PinAreaTypes.Bottom ? Edges.Right : Edges.Bottom };
			}
			else
			{
				SavedToolWindows = oldPane.SavedToolWindows;
				SavedEdges = oldPane.SavedEdges;
			}
		}

		/// <summary>A pane split off from oldPane docks with oldPane's sizes and place.</summary>
		internal void SetDockedPaneSize(Pane oldPane)
		{
			AddPaneExitModeInfo(oldPane);
			Size = oldPane.dockedSize;
		}

		/// <summary>
		/// After docking: the pane belongs to the host again, its buttons are released and only the
		/// selected tool window's content shows.
		/// </summary>
		internal void RefreshDockedState()
		{
			toolState = ToolbarMessageKind.Visible;
			pinned = true;
			ToolWindow selected = SelectedToolWindow;
			if (selected != null && Visible)
				selected.ShowContent();
			RecalcLayout();
		}

		#endregion

		#region Geometry (dock coordinates)

		/// <summary>
		/// The offset from dock coordinates to the client coordinates of the host, for panes that
		/// sit on the host (or on no control yet).
		/// </summary>
		private Size DockOffset
		{
			get
			{
				return OnHost ? paneManager.ClientOffset : Size.Empty;
			}
		}

		/// <summary>
		/// Whether the pane is laid out in the dock area of the host: the client pane, and the
		/// panes that are (or are being) docked. A pane docked from its floating window is placed
		/// before it moves to the host.
		/// </summary>
		private bool OnHost
		{
			get
			{
				if (paneManager == null || paneManager.HostControl == null)
					return false;
				if (this is TabbedPane && Parent is Pane)
					return false;
				return identity == 0 || paneState == PaneStates.Docked || paneState == PaneStates.Normal || paneState == PaneStates.Dragging || paneState == PaneStates.VisibleDragging;
			}
		}

		protected override void OnParentChanged(EventArgs e)
		{
			base.OnParentChanged(e);
			if (OnHost && Parent == paneManager.HostControl)
				Rect = rect;
		}

		protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
		{
			base.SetBoundsCore(x, y, width, height, specified);
			Size offset = DockOffset;
			rect = new Rectangle(Left - offset.Width, Top - offset.Height, Width, Height);
		}

		/// <summary>
		/// Puts the control where its dock rectangle says, for the dock area's new offset in the
		/// host; panes off the host keep their place.
		/// </summary>
		internal void ApplyRect(Size newOffset)
		{
			if (!OnHost)
				return;
			Rectangle r = rect;
			Bounds = new Rectangle(r.Left + newOffset.Width, r.Top + newOffset.Height, r.Width, r.Height);
			rect = r;
		}

		/// <summary>The pane's rectangle in dock coordinates (the split layout's).</summary>
		internal Rectangle Rect
		{
			get { return rect; }
			set
			{
				Size offset = DockOffset;
				Bounds = new Rectangle(value.Left + offset.Width, value.Top + offset.Height, value.Width, value.Height);
				rect = value;
			}
		}

		internal int X
		{
			get { return rect.X; }
			set { Left = value + DockOffset.Width; }
		}

		internal int Y
		{
			get { return rect.Y; }
			set { Top = value + DockOffset.Height; }
		}

		internal int LeftBoundary { get { return rect.Left; } }
		internal int TopBoundary { get { return rect.Top; } }
		internal int RightBoundary { get { return rect.Right; } }
		internal int BottomBoundary { get { return rect.Bottom; } }

		/// <summary>The rectangle as percentages of the dock area.</summary>
		internal RectangleF RectPercent
		{
			get { return rectPercent; }
			set { rectPercent = value; }
		}

		internal float PercentX { get { return rectPercent.X; } set { rectPercent.X = value; } }
		internal float PercentY { get { return rectPercent.Y; } set { rectPercent.Y = value; } }
		internal float PercentWidth { get { return rectPercent.Width; } set { rectPercent.Width = value; } }
		internal float PercentHeight { get { return rectPercent.Height; } set { rectPercent.Height = value; } }

		/// <summary>Recomputes the percent rectangle against a dock area of the given size.</summary>
		internal void SetPaneRect(int dockHeight, int dockWidth)
		{
			if (dockHeight <= 0 || dockWidth <= 0)
				return;
			rectPercent = new RectangleF(rect.X * 100f / dockWidth, rect.Y * 100f / dockHeight, rect.Width * 100f / dockWidth, rect.Height * 100f / dockHeight);
		}

		#endregion

		#region Auto-hide, collapse

		/// <summary>
		/// Slides an auto-hidden pane out beside its channel, over the client area, at its docked
		/// size.
		/// </summary>
		internal void InsertIntoSplitter()
		{
			if (paneManager == null || channel == null)
				return;
			Control host = paneManager.HostControl;
			Rectangle area = host.ClientRectangle;
			Rectangle ch = channel.Bounds;
			Size size = dockedSize;
			Rectangle r;
			switch (pinArea)
			{
				case PinAreaTypes.Top:
					r = new Rectangle(ch.Left, ch.Bottom, ch.Width, Math.Min(size.Height, area.Height / 2));
					break;
				case PinAreaTypes.Bottom:
					r = new Rectangle(ch.Left, ch.Top - Math.Min(size.Height, area.Height / 2), ch.Width, Math.Min(size.Height, area.Height / 2));
					break;
				case PinAreaTypes.Right:
					r = new Rectangle(ch.Left - Math.Min(size.Width, area.Width / 2), ch.Top, Math.Min(size.Width, area.Width / 2), ch.Height);
					break;
				default:
					r = new Rectangle(ch.Right, ch.Top, Math.Min(size.Width, area.Width / 2), ch.Height);
					break;
			}
			Parent = host;
			Bounds = r;
			Visible = true;
			BringToFront();
			ToolWindow selected = SelectedToolWindow;
			if (selected != null)
				selected.ShowContent();
			RecalcLayout();
		}

		/// <summary>Slides an auto-hidden pane back into its channel.</summary>
		internal void RemovePaneAndSplitter()
		{
			if (paneState == PaneStates.AutoVisible || paneState == PaneStates.AutoHidden)
			{
				Size size = dockedSize;
				if (pinArea == PinAreaTypes.Top || pinArea == PinAreaTypes.Bottom)
					size.Height = Height;
				else
					size.Width = Width;
				if (Visible && size.Width > 0 && size.Height > 0)
					dockedSize = size;
				paneState = PaneStates.AutoHidden;
			}
			Visible = false;
		}

		/// <summary>
		/// Shrinks a docked pane to its title bar by moving the split below it (downward) or above
		/// it. False when there is no movable split on that side.
		/// </summary>
		internal bool AnimatedCollapse(bool downward)
		{
			if (paneManager == null || paneState != PaneStates.Docked)
				return false;
			ClientPaneLayout layout = paneManager.Layout;
			SplitData split = layout.splitLayout.FindById(downward ? BottomSplitId : TopSplitId);
			if (split.IsEmpty() || split.Id <= 3 || split.Orientation != ToolRowMode.Vertical)
				return false;
			split.ComputeRange(layout);
			int target = downward ? rect.Top + MinCollapseSize.Height : rect.Bottom - MinCollapseSize.Height;
			target = Math.Max(split.Start, Math.Min(split.End, target));
			if (expandedSize == -1)
				expandedSize = Height;
			split.Resize(layout, target, paneManager.DockBounds.Height);
			layout.splitLayout.Replace(split);
			layout.splitLayout.UpdateHeights();
			RecalcLayout();
			return true;
		}

		/// <summary>Gives a collapsed pane back the height it had.</summary>
		internal void AnimatedExpand()
		{
			if (expandedSize == -1 || paneManager == null)
				return;
			ClientPaneLayout layout = paneManager.Layout;
			SplitData split = layout.splitLayout.FindById(BottomSplitId);
			bool downward = true;
			if (split.IsEmpty() || split.Id <= 3)
			{
				split = layout.splitLayout.FindById(TopSplitId);
				downward = false;
			}
			if (split.IsEmpty() || split.Id <= 3)
				return;
			split.ComputeRange(layout);
			int target = downward ? rect.Top + expandedSize : rect.Bottom - expandedSize;
			target = Math.Max(split.Start, Math.Min(split.End, target));
			expandedSize = -1;
			split.Resize(layout, target, paneManager.DockBounds.Height);
			layout.splitLayout.Replace(split);
			layout.splitLayout.UpdateHeights();
			RecalcLayout();
		}

		internal void Expand()
		{
			AnimatedExpand();
		}

		/// <summary>Closes the selected tool window (the title bar's close button).</summary>
		internal void CloseSelected()
		{
			CloseToolWindow();
		}

		protected virtual void CloseToolWindow()
		{
			Close();
		}

		/// <summary>Hides the selected tool window, if it may be hidden.</summary>
		protected virtual void Close()
		{
			ToolWindow tw = SelectedToolWindow;
			if (tw != null && tw.AllowHide)
				tw.Visible = false;
		}

		#endregion

		#region Layout and drawing

		internal int TitleHeight
		{
			get { return Math.Max(ButtonHeight + 4, Font.Height + 6); }
		}

		private bool ShowsTitleBar
		{
			get { return identity != 0 && paneState != PaneStates.Floating && !(this is TabbedPane); }
		}

		internal Rectangle TabArea { get { return tabAreaBounds; } }
		internal Rectangle HideButtonBounds { get { return hideButtonBounds; } }
		internal Rectangle PinButtonBounds { get { return pinButtonBounds; } }
		internal Rectangle MenuButtonBounds { get { return menuButtonBounds; } }
		internal Rectangle ExpandButtonBounds { get { return expandButtonBounds; } }
		internal Rectangle CollapseButtonBounds { get { return collapseButtonBounds; } }

		/// <summary>Lays out the title bar and the tabs again and repaints.</summary>
		internal void RecalcLayout()
		{
			AdjustTitlebar();
			Invalidate();
		}

		internal void UpdateTabIntervals()
		{
			RecalcLayout();
		}

		/// <summary>
		/// Lays out the title bar with its buttons from the right (close, pin, expand or
		/// collapse, menu), the tab strip along the bottom when there is more than one tool window,
		/// and the padding that keeps hosted controls between them.
		/// </summary>
		protected virtual void AdjustTitlebar()
		{
			titleBarBounds = hideButtonBounds = pinButtonBounds = menuButtonBounds = expandButtonBounds = collapseButtonBounds = tabAreaBounds = Rectangle.Empty;
			if (identity == 0)
				return;
			Rectangle client = ClientRectangle;
			int top = 0;
			if (ShowsTitleBar)
			{
				titleBarBounds = new Rectangle(client.Left + 2, client.Top + 2, Math.Max(0, client.Width - 4), TitleHeight);
				int right = titleBarBounds.Right - 2;
				int y = titleBarBounds.Top + (titleBarBounds.Height - ButtonHeight) / 2;
				ToolWindow selected = SelectedToolWindow;
				if (selected == null || selected.AllowHide)
				{
					right -= ButtonWidth;
					hideButtonBounds = new Rectangle(right, y, ButtonWidth, ButtonHeight);
				}
				if (UiToolbarManager == null || UiToolbarManager.AllowAutoHide)
				{
					right -= ButtonWidth;
					pinButtonBounds = new Rectangle(right, y, ButtonWidth, ButtonHeight);
				}
				if (pinned && UiToolbarManager != null && UiToolbarManager.AllowExpandCollapse)
				{
					right -= ButtonWidth;
					if (expandedSize == -1)
						collapseButtonBounds = new Rectangle(right, y, ButtonWidth, ButtonHeight);
					else
						expandButtonBounds = new Rectangle(right, y, ButtonWidth, ButtonHeight);
				}
				top = titleBarBounds.Bottom + 1;
			}
			int bottom = client.Bottom;
			if (toolWindows.Count > 1)
			{
				int tabHeight = Font.Height + 8;
				tabAreaBounds = new Rectangle(client.Left, client.Bottom - tabHeight, client.Width, tabHeight);
				bottom = tabAreaBounds.Top;
				using (Bitmap bitmap = new Bitmap(1, 1))
				using (Graphics g = Graphics.FromImage(bitmap))
					CalcToolWindowWidths(g);
			}
			else if (toolWindows.Count == 1)
				toolWindows[0].TabArea = titleBarBounds;
			DockPadding.Left = 2;
			DockPadding.Right = 2;
			DockPadding.Top = Math.Max(2, top);
			DockPadding.Bottom = Math.Max(2, client.Bottom - bottom);
		}

		/// <summary>
		/// Places the tabs side by side in the tab strip, each as wide as its image and text; when
		/// they don't fit, all get an equal share.
		/// </summary>
		protected virtual void CalcToolWindowWidths(Graphics g)
		{
			Font font = UiToolbarManager == null ? Font : UiToolbarManager.Font;
			int[] widths = new int[toolWindows.Count];
			int total = 0;
			for (int i = 0; i < widths.Length; i++)
			{
				ToolWindow tw = toolWindows[i];
				widths[i] = (int)g.MeasureString(tw.Text ?? "", font).Width + 2 * TabGap + (tw.Image == null ? 0 : tw.Image.Width + TabGap);
				total += widths[i];
			}
			int available = tabAreaBounds.Width - 2 * TabGap;
			int x = tabAreaBounds.Left + TabGap;
			for (int i = 0; i < widths.Length; i++)
			{
				int w = total > available && widths.Length > 0 ? available / widths.Length : widths[i];
				toolWindows[i].TabArea = new Rectangle(x, tabAreaBounds.Top, Math.Max(0, w), tabAreaBounds.Height - 2);
				x += w;
			}
		}

		protected virtual void CalcToolWindowHeights(Graphics g)
		{
			CalcToolWindowWidths(g);
		}

		/// <summary>
		/// Draws the background, the title bar with the selected window's caption and the
		/// buttons, and the tabs, through the manager's renderer.
		/// </summary>
		protected virtual void Draw(Graphics g, ref Rectangle rc)
		{
			IPaneRenderer renderer = paneManager == null ? null : paneManager.tabPainter;
			if (renderer == null || identity == 0)
				return;
			renderer.DrawBackground(g, this);
			bool focused = paneManager.ActivePane == this;
			if (!titleBarBounds.IsEmpty)
			{
				renderer.DrawTitlebar(g, this, titleBarBounds, focused);
				Rectangle text = titleBarBounds;
				text.X += 6;
				int firstButton = titleBarBounds.Right;
				foreach (Rectangle b in new Rectangle[] { hideButtonBounds, pinButtonBounds, collapseButtonBounds, expandButtonBounds })
				{
					if (!b.IsEmpty)
						firstButton = Math.Min(firstButton, b.Left);
				}
				text.Width = Math.Max(0, firstButton - text.X);
				text.Y += (titleBarBounds.Height - Font.Height) / 2;
				renderer.DrawTitlebarText(g, this, text, focused);
				if (!hideButtonBounds.IsEmpty)
					renderer.DrawClose(g, this, hideButtonBounds, focused);
				if (!pinButtonBounds.IsEmpty)
					renderer.DrawPin(g, this, pinButtonBounds, focused);
				if (!collapseButtonBounds.IsEmpty)
					renderer.DrawCollapse(g, this, collapseButtonBounds, focused);
				if (!expandButtonBounds.IsEmpty)
					renderer.DrawExpand(g, this, expandButtonBounds, focused);
			}
			if (!tabAreaBounds.IsEmpty && UiToolbarManager != null)
			{
				TabOptions options = UiToolbarManager.ToolWindowOptions.Tabs;
				renderer.DrawTabBackground(g, this, tabAreaBounds, options);
				ToolWindow selected = SelectedToolWindow;
				foreach (ToolWindow tw in toolWindows)
				{
					if (tw != selected)
						renderer.DrawTab(g, this, tw, tw.TabArea, options);
				}
				if (selected != null)
					renderer.DrawSelectedTab(g, this, selected, selected.TabArea, options);
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle rc = ClientRectangle;
			Draw(e.Graphics, ref rc);
			base.OnPaint(e);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			AdjustTitlebar();
			ToolWindow selected = SelectedToolWindow;
			if (selected != null)
			{
				if (paneState == PaneStates.Floating)
					floatingSize = ClientSize;
				selected.NotifyResize();
			}
		}

		#endregion

		#region Hit testing and input

		/// <summary>The part of the pane under a screen point.</summary>
		protected virtual HitTestValues HitTest(Point ptScreen)
		{
			Point pt = PointToClient(ptScreen);
			if (hideButtonBounds.Contains(pt))
				return HitTestValues.Delete;
			if (pinButtonBounds.Contains(pt))
				return HitTestValues.PushPin;
			if (collapseButtonBounds.Contains(pt))
				return HitTestValues.Collapse;
			if (expandButtonBounds.Contains(pt))
				return HitTestValues.Expand;
			if (menuButtonBounds.Contains(pt))
				return HitTestValues.Menu;
			if (titleBarBounds.Contains(pt))
				return HitTestValues.TitleBar;
			if (tabAreaBounds.Contains(pt))
				return HitTestValues.TabArea;
			return HitTestValues.None;
		}

		internal HitTestValues GetToolWindowHitTest(Point ptScreen)
		{
			return HitTest(ptScreen);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (paneManager != null)
				paneManager.HandlePaneMouseDown(new Point(e.X, e.Y), this, e.Button == MouseButtons.Left);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if (paneManager != null)
				paneManager.HandlePaneMouseMove(new Point(e.X, e.Y), this);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if (paneManager != null)
				paneManager.HandlePaneMouseUp(new Point(e.X, e.Y), this, e.Button == MouseButtons.Left);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			if (!Capture)
				ToolState = ToolbarMessageKind.Visible;
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if (paneManager != null)
				paneManager.OnPaneKeyDown(e, this);
		}

		protected override void OnEnter(EventArgs e)
		{
			base.OnEnter(e);
			if (paneManager != null)
				paneManager.OnPaneEnter(e, this);
		}

		protected override void OnLeave(EventArgs e)
		{
			base.OnLeave(e);
			if (paneManager != null)
				paneManager.OnPaneDeactivate(e, this);
		}

		#endregion

		#region Text fitting

		/// <summary>
		/// Fits text into width: it is cut and given "..." at its end, or for right-to-left text
		/// at its start.
		/// </summary>
		private static string FitText(string text, Font font, int width, Graphics g, bool rightToLeft)
		{
			if (text == null)
				return "";
			if (g.MeasureString(text, font).Width <= width)
				return text;
			for (int length = text.Length - 1; length > 0; length--)
			{
				string fitted = rightToLeft ? "..." + text.Substring(text.Length - length) : text.Substring(0, length) + "...";
				if (g.MeasureString(fitted, font).Width <= width)
					return fitted;
			}
			return "";
		}

		// The renderers and painters call the two fits under these names.
		internal static string TrimText(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string ShortenPath(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string TrimStringToWidth(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string ShortenString(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string EllipsisText(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string FindTextFit(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string ClipTextLeftToRight(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string CropRightString(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string TruncateTextLeft(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, false); }
		internal static string TrimTextRightToLeft(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string TrimTextToWidth(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string TrimStringToWidthRtl(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string ShortenStringReverse(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string EllipsisTextRightToLeft(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string FindTextFitRightToLeft(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string ClipTextRightToLeft(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string CropString(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string TruncateTextRight(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }
		internal static string ReverseText(string s, Font f, int w, Graphics g) { return FitText(s, f, w, g, true); }

		#endregion

		#region Glyphs

		// The title-bar glyphs, drawn once: the close cross, the pin standing (docked) and lying
		// (auto-hidden), in black and in white for a focused title bar. The renderers and painters
		// use them under several names.
		internal static readonly Bitmap CloseImage = Glyph(Color.Black, DrawClose);
		internal static readonly Bitmap CloseActiveIcon = Glyph(Color.White, DrawClose);
		internal static readonly Bitmap DockedPinImage = Glyph(Color.Black, DrawPinDocked);
		internal static readonly Bitmap PinActiveIcon = Glyph(Color.White, DrawPinDocked);
		internal static readonly Bitmap AutoHidePinImage = Glyph(Color.Black, DrawPinAutoHide);
		internal static readonly Bitmap UnpinActiveIcon = Glyph(Color.White, DrawPinAutoHide);
		internal static readonly Bitmap CloseIcon = CloseImage, bmpClose = CloseImage, img_Close = CloseImage;
		internal static readonly Bitmap PinImage = DockedPinImage, PinIcon = DockedPinImage, bmpPinDown = DockedPinImage, img_Favorit = DockedPinImage;
		internal static readonly Bitmap UnpinImage = AutoHidePinImage, UnpinIcon = AutoHidePinImage, bmpPinUp = AutoHidePinImage, img_NormalButton = AutoHidePinImage;

		// The dock stickers shown while a pane is dragged: the compass over a pane (with a centre
		// to tab into it), the smaller one over the client pane, and the single arrows at the
		// edges of the dock area, each plain and with its hot part highlighted.
		internal static readonly Bitmap CompassImage = Compass(null, true);
		internal static readonly Bitmap CompassMiniImage = Compass(null, false);
		internal static readonly Bitmap CompassTopHotImage = Compass("Top", true);
		internal static readonly Bitmap CompassBottomHotImage = Compass("Bottom", true);
		internal static readonly Bitmap CompassLeftHotImage = Compass("Left", true);
		internal static readonly Bitmap CompassRightHotImage = Compass("Right", true);
		internal static readonly Bitmap CompassCenterHotImage = Compass("Center", true);
		internal static readonly Bitmap CompassMiniTopHotImage = Compass("Top", false);
		internal static readonly Bitmap CompassMiniBottomHotImage = Compass("Bottom", false);
		internal static readonly Bitmap CompassMiniLeftHotImage = Compass("Left", false);
		internal static readonly Bitmap CompassMiniRightHotImage = Compass("Right", false);
		internal static readonly Bitmap StickerTopImage = SingleArrow("Top", false);
		internal static readonly Bitmap StickerBottomImage = SingleArrow("Bottom", false);
		internal static readonly Bitmap StickerLeftImage = SingleArrow("Left", false);
		internal static readonly Bitmap StickerRightImage = SingleArrow("Right", false);
		internal static readonly Bitmap StickerTopHotImage = SingleArrow("Top", true);
		internal static readonly Bitmap StickerBottomHotImage = SingleArrow("Bottom", true);
		internal static readonly Bitmap StickerLeftHotImage = SingleArrow("Left", true);
		internal static readonly Bitmap StickerRightHotImage = SingleArrow("Right", true);

		/// <summary>The size of a compass sticker; an edge sticker is a third of it.</summary>
		internal const int StickerSize = 88;

		private delegate void GlyphPainter(Graphics g, Pen pen);

		private static Bitmap Glyph(Color color, GlyphPainter paint)
		{
			Bitmap bitmap = new Bitmap(9, 9);
			using (Graphics g = Graphics.FromImage(bitmap))
			using (Pen pen = new Pen(color))
				paint(g, pen);
			return bitmap;
		}

		private static void DrawClose(Graphics g, Pen pen)
		{
			g.DrawLine(pen, 1, 1, 7, 7);
			g.DrawLine(pen, 2, 1, 7, 6);
			g.DrawLine(pen, 7, 1, 1, 7);
			g.DrawLine(pen, 6, 1, 1, 6);
		}

		private static void DrawPinDocked(Graphics g, Pen pen)
		{
			g.DrawRectangle(pen, 2, 0, 4, 4);
			g.DrawLine(pen, 5, 1, 5, 4);
			g.DrawLine(pen, 0, 5, 8, 5);
			g.DrawLine(pen, 4, 6, 4, 8);
		}

		private static void DrawPinAutoHide(Graphics g, Pen pen)
		{
			g.DrawRectangle(pen, 4, 2, 4, 4);
			g.DrawLine(pen, 5, 5, 8, 5);
			g.DrawLine(pen, 3, 0, 3, 8);
			g.DrawLine(pen, 0, 4, 2, 4);
		}

		/// <summary>
		/// A compass of four arrows, with a centre square when it has one; the hot part is filled
		/// with the highlight colour.
		/// </summary>
		private static Bitmap Compass(string hot, bool withCenter)
		{
			int third = StickerSize / 3;
			Bitmap bitmap = new Bitmap(StickerSize, StickerSize);
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				g.SmoothingMode = SmoothingMode.AntiAlias;
				string[] sides = { "Top", "Bottom", "Left", "Right" };
				Rectangle[] cells = {
					new Rectangle(third, 0, third, third), new Rectangle(third, 2 * third, third, third),
					new Rectangle(0, third, third, third), new Rectangle(2 * third, third, third, third) };
				for (int i = 0; i < 4; i++)
					Cell(g, cells[i], sides[i], hot == sides[i]);
				if (withCenter)
				{
					Rectangle center = new Rectangle(third, third, third, third);
					g.FillRectangle(hot == "Center" ? SystemBrushes.Highlight : SystemBrushes.Control, center);
					g.DrawRectangle(SystemPens.ControlDark, center.X, center.Y, center.Width - 1, center.Height - 1);
				}
			}
			return bitmap;
		}

		/// <summary>One arrow pointing to side, for the edges of the dock area.</summary>
		private static Bitmap SingleArrow(string side, bool hot)
		{
			int third = StickerSize / 3;
			Bitmap bitmap = new Bitmap(third, third);
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				g.SmoothingMode = SmoothingMode.AntiAlias;
				Cell(g, new Rectangle(0, 0, third, third), side, hot);
			}
			return bitmap;
		}

		private static void Cell(Graphics g, Rectangle cell, string side, bool hot)
		{
			g.FillRectangle(SystemBrushes.Control, cell);
			g.DrawRectangle(SystemPens.ControlDark, cell.X, cell.Y, cell.Width - 1, cell.Height - 1);
			cell.Inflate(-6, -6);
			Arrow(g, cell, side, hot);
		}

		private static void Arrow(Graphics g, Rectangle r, string side, bool hot)
		{
			Point[] points;
			int cx = r.Left + r.Width / 2, cy = r.Top + r.Height / 2;
			switch (side)
			{
				case "Top": points = new Point[] { new Point(cx, r.Top), new Point(r.Right, r.Bottom), new Point(r.Left, r.Bottom) }; break;
				case "Bottom": points = new Point[] { new Point(cx, r.Bottom), new Point(r.Left, r.Top), new Point(r.Right, r.Top) }; break;
				case "Left": points = new Point[] { new Point(r.Left, cy), new Point(r.Right, r.Top), new Point(r.Right, r.Bottom) }; break;
				default: points = new Point[] { new Point(r.Right, cy), new Point(r.Left, r.Bottom), new Point(r.Left, r.Top) }; break;
			}
			g.FillPolygon(hot ? SystemBrushes.Highlight : SystemBrushes.ControlDarkDark, points);
		}

		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing && floatToolWindow != null && !floatToolWindow.IsDisposed)
			{
				FloatingPaneForm form = floatToolWindow;
				floatToolWindow = null;
				if (Parent == form)
					Parent = null;
				form.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
