/*
 * Describes one dockable window of a toolbar manager as a designer component. It holds a hosted
 * control, a caption, an image and docking options, and it moves itself and its control between
 * Pane objects. Placement is kept as a direction, parallel arrays of base tool windows and edges,
 * and a tab flag. The Dock overloads and the two layout loaders fill these and mark the layout
 * dirty, and ApplyLayout turns them into a real pane position once a manager with AutoRedraw on is
 * attached. ResolveDockLayout works the other way, deriving that description from the current pane
 * so the save methods write it, while DockParameters emits the matching Dock call as CodeDom
 * expressions. Hiding takes the tool window out of its pane and keeps a snapshot of where it was,
 * so showing it again can put it back.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.CodeDom;
using System.Windows.Forms;
using System.ComponentModel;
using System.Xml;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// A ToolWindow in the UiToolbarManager contains the data that pertains to a control.
	/// The hosted Control is shown in a Pane, which is contained by a Channel.
	/// </summary>
	[DesignTimeVisible(false)]
	[ToolboxItem(false)]
	[Designer("DataDynamics.SharpUI.Toolbars.Design.ToolWindowDesigner, SharpUI.Toolbars.Design", typeof(IDesigner))]
	[DefaultProperty("Text")]
	[DesignerSerializer("DataDynamics.SharpUI.Toolbars.Design.ToolWindowCodeDomSerializer, SharpUI.Toolbars.Design", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design")]
	public sealed class ToolWindow : Component
	{
		/// <summary>
		/// Returns an unbound ToolWindow.  Use this as an initializer or to disable a ToolWindow using the Identity property.
		/// </summary>
		static public ToolWindow Empty = new ToolWindow(-1);
		/// <summary>
		/// Static initializers run in textual order, so Empty is built while baseIndex is still 0.
		/// Its constructor bumps it to 1, this initializer then sets it to 1 again, and Empty's
		/// identity is replaced with -1. The first ToolWindow made through the public constructor
		/// therefore gets identity 1, the next 2, and so on.
		/// </summary>
		private static int baseIndex = 1;

		// layout stream flags
		private const short flag_toolwindow_name = 262;
		/// <summary>
		/// SaveLayoutBinary writes one of these Int16 tags before each value, and LoadLayoutBinary
		/// switches on the tag to know what to read next. A tag must keep its number once layouts
		/// have been saved, or old streams are read into the wrong fields.
		/// </summary>
		private const short flag_toolwindow_caption = 264;
		private const short flag_toolwindow_image = 268;
		private const short flag_toolwindow_visible = 517;
		private const short flag_toolwindow_allowhide = 546;
		private const short flag_toolwindow_canfloat = 1025;
		private const short flag_toolwindow_selected = 1026;
		private const short flag_toolwindow_pinned = 1027;
		private const short flag_toolwindow_floating = 1028;
		private const short flag_toolwindow_pinlocation = 1029;
		private const short flag_toolwindow_pinnedto = 1030;
		private const short flag_toolwindow_size_dockwidthheight = 1031;
		private const short flag_toolwindow_size_floatingwidthheight = 1032;
		private const short flag_toolwindow_size_widthheightminimum = 1033;
		private const short flag_toolwindow_control = 1034;
		private const short flag_toolwindow_identity = 1035;
		private const short flag_toolwindow_dock_direction = 1036;
		private const short flag_toolwindow_dock_toolwindows = 1037;
		private const short flag_toolwindow_dock_edges = 1038;
		private const short flag_toolwindow_tabbed = 1039;
		private const short flag_toolwindow_size_floatingXY = 1040;
		/// <summary>
		/// The reading loop stops only at this tag, so every tool window record must end with it.
		/// </summary>
		private const short flag_toolwindow_end = 4095;

		// dock location flags
		private const int TopCanDock = 1;
		/// <summary>
		/// These are bits of __canDock. The four sides and floating together give 1+2+4+8+16 = 31,
		/// the initial value of __canDock, so a new tool window may dock on every side and float.
		/// </summary>
		private const int RightCanDock = 2;
		private const int BottomCanDock = 4;
		private const int LeftCanDock = 8;
		private const int CanFloat = 16;

		/// <summary>
		/// Collapse compares the containing pane's TopSplitId with this value to choose which
		/// direction to try first.
		/// </summary>
		private const int SplitterMaxUp = 3;

		/// <summary>
		/// Occurs when a Visiible ToolWindow's Size changes.
		/// </summary>
		[Description("Occurs when a Visiible ToolWindow's Size changes.")]
		public event ToolbarManagerEventHandler Resize;
		/// <summary>
		/// Occurs when a Visible ToolWindow's Location changes.
		/// </summary>
		[Description("Occurs when a Visible ToolWindow's Location changes.")]
		public event ToolbarManagerEventHandler LocationChanged;
		/// <summary>
		/// Occurs when a Visible ToolWindow's Visible changes.
		/// </summary>
		[Description("Occurs when a Visible ToolWindow's Visible changes.")]
		public event ToolbarManagerEventHandler VisibleChanged;

		private string m_name;
		private string __text;
		/// <summary>
		/// The containing pane, or null while the tool window is hidden or not yet placed. Many
		/// properties read from it when it is set and from their own fields otherwise.
		/// </summary>
		private Pane __pane;
		private Size m_iconImageSize;
		private Rectangle m_area;
		private Rectangle m_tabArea;
		/// <summary>
		/// The identity compared by Equals. -1 marks Empty, and layout loads overwrite it with the
		/// saved value.
		/// </summary>
		private int m_identity;
		/// <summary>
		/// Holds the image only while it is not registered with the manager's ImageManager, and
		/// m_iconImageIndex is -1 then. Once a manager and a pane are present, the image moves into
		/// the ImageManager and this field is cleared.
		/// </summary>
		private Image m_icon;
		private object __tag;
		/// <summary>
		/// These three fields together describe the placement: the side, and for each base tool
		/// window the edge of that base this one docks against. The two arrays pair by index, and a
		/// null base means docking against the side itself.
		/// </summary>
		private DockDirections __direction;
		private Edges[] __edges;
		private ToolWindow[] __baseToolWindows;
		/// <summary>
		/// When true, __baseToolWindows[0] is the tool window whose pane this one joins as a tab,
		/// and __edges[0] says whether it goes before or after that tab.
		/// </summary>
		private bool __tabbed;
		/// <summary>
		/// This field and the ones below it up to __dockedImplied are a snapshot taken when Visible
		/// is set false: the pane's state, identity, tab index, pin area, selection and split data.
		/// A hidden tool window uses them to know where it was.
		/// </summary>
		private PaneStates __paneState;
		private int __paneIdentity;
		private int __paneIndex;
		private PinAreaTypes __pinArea;
		private bool __paneLoc_wasSelected;
		/// <summary>
		/// Split data that ResolveDockLayout uses when there is no pane. It is taken from the pane
		/// on hiding, or computed by ApplyLayout with a throwaway pane.
		/// </summary>
		private PaneSplits __dockedImplied;
		/// <summary>
		/// A second, tab-style placement. ResolveDockLayout and the Visible setter record it, and
		/// ApplyLayout restores it when the tool window it refers to is visible again.
		/// </summary>
		private DockDirections __tabDirection;
		private Edges[] __tabEdges;
		private ToolWindow[] __tabBaseToolWindows;
		/// <summary>
		/// Obtained in the Site setter. Its rename, add and remove events keep the name and the
		/// pane membership in step with the designer.
		/// </summary>
		private IComponentChangeService m_componentService;

		private bool __allowHide = true;
		private bool __selectedToolWindow = true;
		/// <summary>
		/// Pin state used while there is no pane. ApplyLayout pushes it to the pane once this tool
		/// window is its selected tab.
		/// </summary>
		internal bool pinnedFlag = true;
		/// <summary>
		/// A stored request to float. ApplyLayout uses it once and then clears it.
		/// </summary>
		private bool __floating = false;
		private Size __floatingSize = Size.Empty;
		private Size __dockedSize = Size.Empty;
		private Size __minimumSize = Size.Empty;
		/// <summary>
		/// The slot in the manager's ImageManager, or -1 when the image is not registered there.
		/// </summary>
		private int m_iconImageIndex = -1;
		private bool __dockable = true;
		/// <summary>
		/// Tab position asked for while the tool window is outside a pane. PaneIndex returns it in
		/// that state.
		/// </summary>
		private int m_initialIndex = -1;
		/// <summary>
		/// Dirty flag for the placement. Dock, the loaders and Visible set it; ApplyLayout works
		/// only while it is set and clears it.
		/// </summary>
		private bool __rearrangeToolWindowInternals = false;
		private bool __paneLoc_updatePaneIndexes = false;
		private Size __dockedSizeImplied = Size.Empty;
		/// <summary>
		/// Float location of a pane that was floating when this tool window was hidden.
		/// </summary>
		private Point __hiddenFloatLocation = Point.Empty;
		/// <summary>
		/// Bit mask of allowed sides and floating, built from the dock location flags. It is saved
		/// under the pinnedto tag and the PaneLocations attribute.
		/// </summary>
		private int __canDock = 31;
		/// <summary>
		/// Set when the tool window is hidden from a pane. It tells ApplyLayout, once, that a tab
		/// placement may need to be taken from or given back to another tool window.
		/// </summary>
		private bool __referencingBaseGUIData = false;

		/// <summary>
		/// Initializes a new instance of the <see cref="ToolWindow"/> class.
		/// </summary>
		public ToolWindow()
		{
			m_area = Rectangle.Empty;
			// Each public construction takes the next shared identity. The 150 by 150 sizes below
			// serve as docked and floating sizes until a layout or a property sets them.
			m_identity = baseIndex++;
			__dockedSize.Width = 150;
			__dockedSize.Height = 150;
			__floatingSize.Width = 150;
			__floatingSize.Height = 150;
		}

		/// <summary>
		/// Runs the public constructor first, which uses up an identity number, and then overwrites
		/// it. Only Empty is created this way.
		/// </summary>
		private ToolWindow(int identity) : this()
		{
			IdentityId = identity;
		}

		/// <summary>
		/// Returns true if IdentityId == -1, false otherwise.
		/// </summary>
		public bool IsEmpty
		{
			get
			{ return (m_identity == -1); }
		}

		/// <summary>
		/// Lets pane code raise Resize for this tool window. The Area setter raises it internally
		/// when the size really changes.
		/// </summary>
		internal void NotifyResize()
		{
			__onResize();
		}

		private void __onResize()
		{
			if (Resize != null)
				Resize(this, new ToolbarManagerEventArgs());
		}

		internal void NotifyLocationChanged()
		{
			__onLocationChanged();
		}

		private void __onLocationChanged()
		{
			if (LocationChanged != null)
				LocationChanged(this, new ToolbarManagerEventArgs());
		}

		/// <summary>
		/// Raised only from ShowContent and HideContent, and only when they actually change or
		/// refresh the hosted control, or when there is none.
		/// </summary>
		private void __onVisibleChanged()
		{
			if (VisibleChanged != null)
				VisibleChanged(this, new ToolbarManagerEventArgs());
		}

		public override System.ComponentModel.ISite Site
		{
			get
			{
				return base.Site;
			}
			set
			{
				base.Site = value;
				// The service is looked up again each time a site is assigned. The handlers below
				// ignore events for every component other than this one.
				this.m_componentService = this.GetService(typeof(IComponentChangeService)) as IComponentChangeService;
				if (m_componentService != null)
				{
					m_componentService.ComponentRename += new ComponentRenameEventHandler(ComponentService_ComponentRename);
					m_componentService.ComponentAdded += new ComponentEventHandler(ComponentService_ComponentAdded);
					m_componentService.ComponentRemoved += new ComponentEventHandler(ComponentService_ComponentRemoved);
				}
			}
		}

		/// <summary>
		/// Keeps m_name, and an empty caption, in step with the name the designer gives this
		/// component.
		/// </summary>
		private void ComponentService_ComponentRename(object sender, ComponentRenameEventArgs e)
		{
			if (e.Component == this)
				this.SyncNameWithSite();
		}

		private void ComponentService_ComponentAdded(object sender, ComponentEventArgs e)
		{
			if (e.Component == this)
				this.SyncNameWithSite();
		}

		/// <summary>
		/// When the designer removes this tool window, it leaves its pane's collection first, and
		/// then the manager's DisposePendingPanes is called. Nothing happens without a manager.
		/// </summary>
		private void ComponentService_ComponentRemoved(object sender, ComponentEventArgs e)
		{
			if (e.Component == this)
				if ((this.UiToolbarManager) != null)
				{
					// remove from pane also
					if ((__pane != null) && (__pane.ToolWindows.Contains(this)))
						__pane.ToolWindows.Remove(this);
					this.UiToolbarManager.DisposePendingPanes();
				}
		}

		/// <summary>
		/// After disposal the field is cleared, so HostedControl returns null and the tool window
		/// no longer touches the disposed control.
		/// </summary>
		internal void DisposeHostedControl()
		{
			if (m_hostedControl != null)
			{
				m_hostedControl.Dispose();
				m_hostedControl = null;
			}
		}

		/// <summary>
		/// The owning manager. Without it most setters only store values and ApplyLayout does
		/// nothing.
		/// </summary>
		private UiToolbarManager m_uiToolbarManager;
		/// <summary>
		/// Gets or sets the UiToolbarManager this ToolWindow is associated with.
		/// </summary>
		[Browsable(false)]
		[Description("Gets or sets the UiToolbarManager this ToolWindow is associated with.")]
		public UiToolbarManager UiToolbarManager
		{
			get
			{ return m_uiToolbarManager; }
			set
			{
				// Detaching: the image is read through the Image getter while the old manager is
				// still set, kept locally, and its ImageManager slot released, so the picture
				// survives the detach.
				if ((value == null) && (m_iconImageIndex != -1))
				{
					m_icon = Image;
					if (m_uiToolbarManager != null)
						m_uiToolbarManager.ImageManager.ReleaseImage(m_iconImageIndex);
					m_iconImageIndex = -1;
				}
				m_uiToolbarManager = value;
				// Attaching while in a pane registers the local image through the Image setter.
				if ((m_uiToolbarManager != null) && (__pane != null) && (m_icon != null) && (m_iconImageIndex == -1))
				{
					Image = m_icon;
					m_icon = null;
				}
				// Refresh runs ApplyLayout, which does work only when the new manager has
				// AutoRedraw on and the layout is marked dirty.
				Refresh();
			}
		}

		internal Pane PaneInternal
		{
			// Sets the containing pane without touching the pane's tool window collection. It
			// moves a pending image into the manager, parents the hosted control to the pane and,
			// if this tool window is marked selected, selects it there. Clone uses it to point a
			// copy at the same pane.
			set
			{
				__pane = value;
				if ((m_uiToolbarManager != null) && (__pane != null))
				{
					if ((m_icon != null) && (m_iconImageIndex == -1))
					{
						Image = m_icon;
						m_icon = null;
					}
					if ((m_hostedControl != null) && (m_hostedControl.Parent != __pane))
						m_hostedControl.Parent = __pane;
					if (__selectedToolWindow)
						__pane.SelectedToolWindow = this;
				}
			}
		}

		/// <summary>
		/// The Pane Control that contains this Toolwindow.
		/// </summary>
		[Browsable(false)]
		[Description("The Pane Control that contains this Toolwindow.")]
		public Pane ToolWindowContainer
		{
			get
			{ return __pane; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)] // this must be hidden so that the parent (Pane) is created first
		internal Pane Pane
		{
			get
			{ return __pane; }
			// The full pane switch. It keeps the old pane's collection, the new pane's collection,
			// the hosted control's parent and the layout consistent.
			set
			{
				Pane oldPane = __pane;
				__pane = value;
				// Setting null detaches. The hosted control is unparented with ParentChanged
				// unhooked, so that handler does not drop the control. The tool window leaves the
				// old pane, and an old pane left with no tool windows is destroyed as a design
				// component and removed from the layout.
				if (__pane == null)
				{
					if (m_hostedControl != null)
					{
						m_hostedControl.ParentChanged -= new EventHandler(ParentChanged);
						m_hostedControl.Parent = value;
						m_hostedControl.ParentChanged += new EventHandler(ParentChanged);
					}
					if (oldPane != null)
					{
						oldPane.RemoveToolWindow(this);
						if (oldPane.ToolWindows.Count == 0)
						{
							PaneDockManager m_Panes = oldPane.PaneManager;
							if (m_Panes != null)
							{
								UiToolbarManager m_UiToolbarManager = m_Panes.ToolbarManager;
								if (m_UiToolbarManager != null)
									m_UiToolbarManager.DestroyDesignComponent(oldPane);
								if (m_Panes.Layout != null)
									m_Panes.Layout.RemovePaneAndToolWindows(oldPane);
							}
						}
					}
					return;
				}
				// A pane counts as different when its identity differs, not when it is another
				// object with the same identity.
				if ((oldPane == null) || (oldPane.IdentityId != value.IdentityId))
				{
					// The control is reparented with the new pane's ControlAdded handler and this
					// ParentChanged handler both unhooked, so neither reacts to this move. Both
					// are hooked again afterwards.
					if (m_hostedControl != null)
					{
						value.ControlAdded -= new ControlEventHandler(value.OnControlAdded);
						m_hostedControl.ParentChanged -= new EventHandler(ParentChanged);
						m_hostedControl.Parent = value;
						m_hostedControl.ParentChanged += new EventHandler(ParentChanged);
						value.ControlAdded += new ControlEventHandler(value.OnControlAdded);
					}
					// was assigned to a different pane other than the one it was designed for;
					if ((oldPane != null) && (oldPane.ToolWindows.Contains(this)))
					{
						// Leaving a pane that then holds no tool windows removes that pane and its
						// tool windows from the layout.
						oldPane.RemoveToolWindow(this);
						// probably still inside the design-time pane
						if (oldPane.ToolWindows.Count == 0)
						{
							PaneDockManager m_Panes = oldPane.PaneManager;
							m_Panes.Layout.RemovePaneAndToolWindows(oldPane);
						}
					}
					// to our designed-for pane
					if (__pane != null)
					{
						// A pane that does not yet list this tool window gets it through
						// AddToolWindowInternal. If it already lists it, the tool window is only
						// selected.
						if (!__pane.ToolWindows.Contains(this))
							__pane.AddToolWindowInternal(this, PaneIndex, false);
						else
							__pane.SelectedToolWindow = this;
					}
				}
				else if (__pane != null)// was assigned to the same pane it was designed for,
				{
					// Same pane identity: no reparenting, only membership is made sure, or the tab
					// is selected.
					if (!__pane.ToolWindows.Contains(this))
						__pane.AddToolWindowInternal(this, PaneIndex, false);
					else
						__pane.SelectedToolWindow = this;
				}
				// Once the tool window is in a pane with a manager, a pending local image is moved
				// into the ImageManager.
				if ((m_uiToolbarManager != null) && (__pane != null) && (m_icon != null) && (m_iconImageIndex == -1))
				{
					Image = m_icon;
					m_icon = null;
				}
			}
		}

		[Browsable(false)]
		internal int PaneIndex
		{
			get
			{
				// if we're actually in the collection, tell us where
				if (__pane != null)
					return __pane.ToolWindows.IndexOf(this);
				// if we're not in a collection, remember where we were to put us back there if we get parented again
				else
					return m_initialIndex;
			}
			// Repositions at once only for an index from 0 up to two less than the pane's tool
			// window count. In every case the value is kept in m_initialIndex. Example: in a pane
			// of 4 tabs, the values 0 to 2 move the tab at once, while 3 is only remembered.
			set
			{
				// if we're in a pane, just do it
				if ((__pane != null) && (value >= 0) && (value < __pane.ToolWindowCount - 1))
					Reposition(value);
				// but put it there as soon as it gets parented
				m_initialIndex = value;
			}
		}

		/// <summary>
		/// accessor for internal variable, sets position if toolwindow was not in a pane when it was set
		/// </summary>
		internal int RequestedPaneIndex
		{
			// Reads and writes the remembered index without moving any tab.
			get
			{ return m_initialIndex; }
			set
			{ m_initialIndex = value; }
		}

		internal Rectangle Area
		{
			get { return m_area; }
			set
			{
				// The old and new rectangles are compared before storing, so Resize and
				// LocationChanged fire only for real changes, and only after Refresh has run.
				bool locChanged = (m_area.Location.Equals(value.Location) == false);
				bool sizeChanged = (m_area.Size.Equals(value.Size) == false);
				m_area = value;
				if (__pane != null)
				{
					// Floating, Dragging and VisibleDragging panes all count as floating here, so
					// resizing during a drag updates the remembered floating size.
					if ((__pane.PaneState == PaneStates.Floating) ||
						(__pane.PaneState == PaneStates.Dragging) ||
						(__pane.PaneState == PaneStates.VisibleDragging))
						__floatingSize = m_area.Size;
				}
				Refresh();
				if (locChanged) __onLocationChanged();
				if (sizeChanged) __onResize();
			}
		}

		internal void SyncNameWithSite()
		{
			if (Site != null)
			{
				if (Site.DesignMode)
				{
					// The name is assigned to the field directly, so the Name setter's check
					// against pane names does not apply. An empty or null caption is then filled
					// with the same name.
					m_name = this.Site.Name;
					if (__text == null || __text.Length <= 0)
						this.Text = m_name;
				}
			}
			else
				NewName("toolWindow");
		}

		/// <summary>
		/// Reads one tool window record written by SaveLayoutBinary: Int16 tags, each followed by
		/// its value, up to flag_toolwindow_end. Tags may come in any order. A tag without a case
		/// here is passed over without reading a value, so every tag a writer emits must be known
		/// here. A manager must be attached first, because control and tool window names are
		/// resolved through it.
		/// </summary>
		internal void LoadLayoutBinary(BinaryReader brIn, bool usageOnly)
		{
			int nextFlag = 0;

			// A full load (usageOnly false) first drops the hosted control through its setter and
			// forgets the image slot. A usage-only load keeps both and applies only the tags
			// present, which SaveLayoutBinary limits to the dock placement.
			if (!usageOnly)
			{
				HostedControl = null;
				m_iconImageIndex = -1;
			}
			// The first tag is read before the loop and each later one at the bottom of it, so a
			// record holding only the end tag changes nothing.
			nextFlag = brIn.ReadInt16();

			int eCount = 0;
			int countPos = 0;
			int lastCountPos = 0;
			string serializedString = "";

			while (nextFlag != flag_toolwindow_end)
			{
				switch (nextFlag)
				{

					case flag_toolwindow_name:
						m_name = brIn.ReadString();
						break;
					case flag_toolwindow_caption:
						__text = brIn.ReadString();
						break;
					// A flag says whether BinaryFormatter data follows directly on the underlying
					// stream. ImageOnlyBinder allows only Bitmap or Metafile and throws
					// SerializationException for any other type, which aborts the load. The image
					// goes through the Image setter, so it lands in the ImageManager when a
					// manager is attached.
					case flag_toolwindow_image:
						bool hasImage = brIn.ReadBoolean();
						if (hasImage)
						{
							BinaryFormatter bimgFormatter = new BinaryFormatter();
							bimgFormatter.Binder = new ImageOnlyBinder();
							Image = (Image)(bimgFormatter.Deserialize(brIn.BaseStream));
						}
						break;

					case flag_toolwindow_visible:
						__visible = brIn.ReadBoolean();
						break;
					case flag_toolwindow_allowhide:
						__allowHide = brIn.ReadBoolean();
						break;
					case flag_toolwindow_selected:
						__selectedToolWindow = brIn.ReadBoolean();
						break;
					case flag_toolwindow_pinned:
						pinnedFlag = brIn.ReadBoolean();
						break;
					case flag_toolwindow_floating:
						__floating = brIn.ReadBoolean();
						break;
					// The value goes through AllowFloat, so clearing it is ignored while
					// AutoRedraw is on and this tool window's pane is floating.
					case flag_toolwindow_canfloat:
						AllowFloat = brIn.ReadBoolean();
						break;
					// The PinArea setter also sets __direction for any side other than None.
					// SaveLayoutBinary writes the direction tag after this one, so the stored
					// direction replaces it.
					case flag_toolwindow_pinlocation:
						PinArea = (PinAreaTypes)brIn.ReadInt32();
						break;
					case flag_toolwindow_identity:
						m_identity = brIn.ReadInt32();
						break;
					case flag_toolwindow_size_dockwidthheight:
						__dockedSize.Width = brIn.ReadInt32();
						__dockedSize.Height = brIn.ReadInt32();
						break;
					case flag_toolwindow_size_floatingwidthheight:
						__floatingSize.Width = brIn.ReadInt32();
						__floatingSize.Height = brIn.ReadInt32();
						break;
					case flag_toolwindow_size_floatingXY:
						__floatLocation.X = brIn.ReadInt32();
						__floatLocation.Y = brIn.ReadInt32();
						break;
					case flag_toolwindow_size_widthheightminimum:
						__minimumSize.Width = brIn.ReadInt32();
						__minimumSize.Height = brIn.ReadInt32();
						break;
					// This tag carries the __canDock bit mask of allowed sides and floating.
					case flag_toolwindow_pinnedto:
						__canDock = brIn.ReadInt32();
						break;
					// The control is found by name through the manager and assigned to the field
					// directly, so the HostedControl setter's Dock, parent and event wiring are
					// not done here. An empty name leaves no control.
					case flag_toolwindow_control:
						string hConName = brIn.ReadString();
						if ((hConName != null) && (hConName.Length > 0))
							m_hostedControl = m_uiToolbarManager.FindControlByName(hConName);
						break;
					case flag_toolwindow_tabbed:
						__tabbed = brIn.ReadBoolean();
						break;
					case flag_toolwindow_dock_direction:
						__direction = (DockDirections)brIn.ReadInt32();
						break;
					// Example: "12,5" counts 1 for a non-empty string plus 1 per comma, which
					// gives 2 slots. The loop takes "12" before the first comma, keeps "5", then
					// takes the rest as the last value. An empty string gives a zero-length array.
					case flag_toolwindow_dock_edges:
						// string of int flags, separated by comma
						serializedString = "";
						serializedString = brIn.ReadString();
						eCount = 0;
						if (serializedString.Length > 0)
							eCount = 1;
						countPos = serializedString.IndexOf(",");
						while (countPos != -1)
						{
							eCount += 1;
							countPos = serializedString.IndexOf(value: ",", startIndex: countPos + 1);
						}
						__edges = new Edges[eCount];
						countPos = 0;
						lastCountPos = 0;
						while (serializedString.Length > 0)
						{
							if (serializedString[0] == ',')
								serializedString = serializedString.Substring(1);
							lastCountPos = serializedString.IndexOf(",");
							if (lastCountPos > 0)
							{
								__edges[countPos] = (Edges)Convert.ToInt32(serializedString.Substring(0, lastCountPos));
								serializedString = serializedString.Substring(lastCountPos + 1);
							}
							else
							{
								__edges[countPos] = (Edges)Convert.ToInt32(serializedString);
								serializedString = "";
							}
							countPos += 1;
						}

						break;
					// The names are parsed the same way. "tw1,null,tw2" gives three slots: "null"
					// stays a null entry, and the other names are looked up by name in the
					// manager's ToolWindows, so those tool windows must already be in that
					// collection.
					case flag_toolwindow_dock_toolwindows:
						serializedString = "";
						serializedString = brIn.ReadString();
						eCount = 0;
						if (serializedString.Length > 0)
							eCount = 1;
						countPos = serializedString.IndexOf(",");
						while (countPos != -1)
						{
							eCount += 1;
							countPos = serializedString.IndexOf(value: ",", startIndex: countPos + 1);
						}
						__baseToolWindows = new ToolWindow[eCount];

						// string of names, separated by comma
						countPos = 0;

						while (serializedString.Length > 0)
						{
							if (serializedString[0] == ',')
								serializedString = serializedString.Substring(1);
							lastCountPos = serializedString.IndexOf(",");
							if (lastCountPos > 0)
							{
								string tmpVal = serializedString.Substring(0, lastCountPos);
								if (tmpVal == "null")
								{
									__baseToolWindows[countPos] = null;
									serializedString = serializedString.Substring(lastCountPos + 1);

								}
								else
								{
									__baseToolWindows[countPos] = m_uiToolbarManager.ToolWindows[tmpVal];
									serializedString = serializedString.Substring(lastCountPos + 1);
								}
							}
							else
							{
								if (serializedString == "null")
									__baseToolWindows[countPos] = null;
								else
									__baseToolWindows[countPos] = m_uiToolbarManager.ToolWindows[serializedString];
								serializedString = "";
							}
							countPos += 1;
						}

						break;
				}
				nextFlag = brIn.ReadInt16();
			}

			// Marks the layout dirty, so the next ApplyLayout applies the loaded placement.
			if (!usageOnly)
				__rearrangeToolWindowInternals = true;
		}

		/// <summary>
		/// XML form of LoadLayoutBinary, reading attributes of elm. With usageOnly false every
		/// stored property is reset, and a missing attribute falls back to the default coded below.
		/// The dock placement (Tabbed, Direction, Edges, Toolwindows) is read in both cases. As in
		/// the binary load, a manager must be attached.
		/// </summary>
		internal void LoadLayoutXml(XmlElement elm, bool usageOnly)
		{
			int flagValue = 0;

			if (!usageOnly)
			{
				m_iconImageIndex = -1;
				// Missing attributes: Visible and AllowHide become false, and SelectedTW becomes
				// true.
				if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Visible", ref __visible))
					__visible = false;
				if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "AllowHide", ref __allowHide))
					__allowHide = false;
				if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "SelectedTW", ref __selectedToolWindow))
					__selectedToolWindow = true;
				// Pinned and Floating are preset, so a missing attribute leaves them true and
				// false. A missing AllowFloat clears the float bit through the AllowFloat setter.
				bool canFloat = false;
				pinnedFlag = true;
				ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Pinned", ref pinnedFlag);
				__floating = false;
				ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Floating", ref __floating);
				ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "AllowFloat", ref canFloat);
				AllowFloat = canFloat;
				// A missing PinLocation gives 0. The PinArea setter may change __direction, and
				// the Direction attribute read later replaces it.
				ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "PinLocation", ref flagValue);
				PinArea = (PinAreaTypes)flagValue;
				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "Identity", ref m_identity))
					m_identity = -1;

				// get widths
				int width = 0;
				// One pair of locals is reused for the docked size, floating size, float position
				// and minimum size. Each missing attribute gives 0, not the constructor's 150.
				int height = 0;
				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockWidth", ref width))
					width = 0;
				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockHeight", ref height))
					height = 0;
				__dockedSize.Width = width;
				__dockedSize.Height = height;

				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatWidth", ref width))
					width = 0;
				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatHeight", ref height))
					height = 0;
				__floatingSize.Width = width;
				__floatingSize.Height = height;

				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatX", ref width))
					width = 0;
				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatY", ref height))
					height = 0;
				__floatLocation.X = width;
				__floatLocation.Y = height;

				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "MinWidth", ref width))
					width = 0;
				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "MinHeight", ref height))
					height = 0;
				__minimumSize.Width = width;
				__minimumSize.Height = height;

				// A missing PaneLocations clears every dock and float bit, unlike the constructor
				// default of 31.
				if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "PaneLocations", ref __canDock))
					__canDock = 0;

				// Only the first child element named Image is used, and an empty one ends the
				// search with no image. Bisque is made transparent to match SaveLayoutXml, which
				// maps transparent pixels to Bisque before saving.
				int childCount = elm.ChildNodes.Count;
				for (int i = 0; i < childCount; i++)
				{
					XmlNode curNode = elm.ChildNodes[i];
					if ((curNode.NodeType == XmlNodeType.Element) && ((XmlElement)curNode).Name == "Image")
					{
						string hImage = curNode.InnerText;
						if (hImage.Length <= 0)
							break;
						Bitmap bit = (Bitmap)ImageSerializer.HexImageCodec.StringToImage(hImage);
						bit.MakeTransparent(transparentColor: System.Drawing.Color.Bisque);
						this.Image = bit;
						break;
					}
				}


				// Missing Name and Text become empty strings, not null.
				if (!ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Name", ref m_name))
					m_name = "";

				if (!ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Text", ref __text))
					__text = "";

				string hostedControlName = String.Empty;
				// Setting null releases any current control through the setter. The named control
				// is then assigned to the field directly, as in the binary load.
				HostedControl = null;
				if (ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Control", ref hostedControlName) && hostedControlName != null && hostedControlName.Length != 0)
					// get the control
					m_hostedControl = m_uiToolbarManager.FindControlByName(hostedControlName);
			}


			// always get the dock info
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Tabbed", ref __tabbed);
			// Tabbed keeps its current value when the attribute is missing, while Direction falls
			// to 0.
			flagValue = 0;
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "Direction", ref flagValue);
			__direction = (DockDirections)flagValue;


			// Same parsing as in the binary load. Example with a leading comma: ",3" gets 2 slots;
			// the loop drops the comma, stores 3 in slot 0, and slot 1 keeps the default value 0.
			string data = "";
			ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Edges", ref data);
			int cntData = 0;
			// string of edges, separated by comma
			if (data.Length > 0)
				cntData = 1;
			int cntPos = 0;
			cntPos = data.IndexOf(",");
			while (cntPos != -1)
			{
				cntData += 1;
				cntPos = data.IndexOf(value: ",", startIndex: cntPos + 1);
			}
			__edges = new Edges[cntData];
			cntPos = 0;
			int nextCntPos = 0;
			while (data.Length > 0)
			{
				if (data[0] == ',')
					data = data.Substring(1);
				nextCntPos = data.IndexOf(",");
				if (nextCntPos > 0)
				{
					__edges[cntPos] = (Edges)Convert.ToInt32(data.Substring(0, nextCntPos));
					data = data.Substring(nextCntPos + 1);
				}
				else
				{
					__edges[cntPos] = (Edges)Convert.ToInt32(data);
					data = "";
				}
				cntPos += 1;
			}

			data = "";
			// A missing Toolwindows attribute gives an empty array, so the tool window has no base
			// tool windows.
			ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Toolwindows", ref data);

			cntData = 0;

			// string of names/nulls, separated by comma
			if (data.Length > 0)
				cntData = 1;
			cntPos = data.IndexOf(",");
			while (cntPos != -1)
			{
				cntData += 1;
				cntPos = data.IndexOf(value: ",", startIndex: cntPos + 1);
			}
			__baseToolWindows = new ToolWindow[cntData];
			cntPos = 0;
			while (data.Length > 0)
			{
				if (data[0] == ',')
					data = data.Substring(1);
				nextCntPos = data.IndexOf(",");
				if (nextCntPos > 0)
				{
					string tmpVal = data.Substring(0, nextCntPos);
					if (tmpVal == "null")
					{
						__baseToolWindows[cntPos] = null;
						data = data.Substring(nextCntPos + 1);
					}
					else
					{
						__baseToolWindows[cntPos] = m_uiToolbarManager.ToolWindows[tmpVal];
						data = data.Substring(nextCntPos + 1);
					}
				}
				else
				{
					if (data == "null")
						__baseToolWindows[cntPos] = null;
					else
						__baseToolWindows[cntPos] = m_uiToolbarManager.ToolWindows[data];
					data = "";
				}
				cntPos += 1;
			}

			// As in the binary load, only a full load marks the layout dirty.
			if (!usageOnly)
				__rearrangeToolWindowInternals = true;
		}

		/// <summary>
		/// Writes one record that LoadLayoutBinary reads back. The usage-only form writes just
		/// tabbed, direction, edges and base tool windows, and both forms end with the end tag.
		/// </summary>
		internal void SaveLayoutBinary(BinaryWriter bwOut, bool usageOnly)
		{
			if (!usageOnly)
			{
				bwOut.Write(flag_toolwindow_visible);
				bwOut.Write(__visible);
				bwOut.Write(flag_toolwindow_allowhide);
				bwOut.Write(__allowHide);
				bwOut.Write(flag_toolwindow_selected);
				bwOut.Write(__selectedToolWindow);
				bwOut.Write(flag_toolwindow_pinned);
				// Pinned, Floating, FloatingSize and FloatLocation are read through their
				// properties, so they come from the pane when the tool window is in one.
				bwOut.Write(Pinned);
				bwOut.Write(flag_toolwindow_floating);
				bwOut.Write(Floating);
				bwOut.Write(flag_toolwindow_canfloat);
				bwOut.Write(AllowFloat);
				bwOut.Write(flag_toolwindow_pinlocation);
				bwOut.Write((Int32)PinArea);
				bwOut.Write(flag_toolwindow_identity);
				bwOut.Write(m_identity);
				bwOut.Write(flag_toolwindow_size_dockwidthheight);
				bwOut.Write(__dockedSize.Width);
				bwOut.Write(__dockedSize.Height);
				bwOut.Write(flag_toolwindow_size_floatingwidthheight);
				bwOut.Write(FloatingSize.Width);
				bwOut.Write(FloatingSize.Height);
				bwOut.Write(flag_toolwindow_size_floatingXY);
				bwOut.Write(FloatLocation.X);
				bwOut.Write(FloatLocation.Y);
				bwOut.Write(flag_toolwindow_size_widthheightminimum);
				bwOut.Write(__minimumSize.Width);
				bwOut.Write(__minimumSize.Height);
				bwOut.Write(flag_toolwindow_pinnedto);
				bwOut.Write(__canDock);
				bwOut.Write(flag_toolwindow_caption);
				// Null strings are written as empty strings, because BinaryWriter.Write(string)
				// throws on null and the reader expects a string after these tags.
				if (__text != null)
					bwOut.Write(__text);
				else
					bwOut.Write(new string(new char[0]));
				bwOut.Write(flag_toolwindow_name);
				if (m_name != null)
					bwOut.Write(m_name);
				else
					bwOut.Write(new string(new char[0]));
				bwOut.Write(flag_toolwindow_image);
				Image tmpImage = Image;
				// An image with zero size counts as none. Otherwise BinaryFormatter data is
				// written straight to the base stream after the true flag, which is where the
				// reader expects it.
				if ((tmpImage == null) || tmpImage.Size.IsEmpty)
					bwOut.Write(false);
				else
				{
					bwOut.Write(true);
					BinaryFormatter bimgFormatter = new BinaryFormatter();
					bimgFormatter.Serialize(bwOut.BaseStream, tmpImage);
				}
				bwOut.Write(flag_toolwindow_control);
				if ((m_hostedControl != null) && (m_hostedControl.Name != null) && m_hostedControl.Name.Length > 0)
					bwOut.Write(m_hostedControl.Name);
				else
					bwOut.Write(new string(new char[0]));
			}

			// Brings __tabbed, __direction, __edges and __baseToolWindows up to date from the
			// current pane before they are written.
			ResolveDockLayout();

			bwOut.Write(flag_toolwindow_tabbed);
			bwOut.Write(__tabbed);
			bwOut.Write(flag_toolwindow_dock_direction);
			bwOut.Write((Int32)__direction);


			// build and write out the edge array - string of int flags, separated by comma
			string eStr = "";
			// Edges are written as their integer values joined by commas, the form the loaders
			// split. No edges gives an empty string.
			int eStrLen = 0;
			if (__edges != null)
				eStrLen = __edges.Length;
			for (int i = 0; i < eStrLen; i++)
			{
				if (i > 0)
					eStr += ",";
				eStr += (int)__edges[i];
			}
			bwOut.Write(flag_toolwindow_dock_edges);
			if (eStr != null && eStr.Length > 0)
				bwOut.Write(eStr);
			else
				bwOut.Write(new string(new char[0]));

			// build and write out the toolwindow array - string of names, separated by comma
			eStrLen = 0;
			if (__baseToolWindows != null)
				eStrLen = __baseToolWindows.Length;
			eStr = "";
			for (int i = 0; i < eStrLen; i++)
			{
				if (i > 0)
					eStr += ",";
				// A base tool window is written by its Name. A null entry or an unnamed one
				// becomes "null", which the loader turns back into a null entry, so a base must
				// have a name to survive a save and load.
				if ((__baseToolWindows[i] == null) || (__baseToolWindows[i].Name == null) || (__baseToolWindows[i].Name.Length == 0))
					eStr += "null";
				else
					eStr += __baseToolWindows[i].Name;
			}
			bwOut.Write(flag_toolwindow_dock_toolwindows);
			if (eStr != null && eStr.Length > 0)
				bwOut.Write(eStr);
			else
				bwOut.Write(new string(new char[0]));
			// tw tail
			bwOut.Write(flag_toolwindow_end);
		}

		/// <summary>
		/// Writes the same data as attributes on elm, and the image as a child element created
		/// through layoutDoc.
		/// </summary>
		internal void SaveLayoutXml(XmlElement elm, XmlDocument layoutDoc, bool usageOnly)
		{

			if (!usageOnly)
			{
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Name", m_name);
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Text", __text);
				// The Control attribute is written only when there is a hosted control, and the
				// loader treats its absence as no control.
				if (m_hostedControl != null)
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Control", m_hostedControl.Name);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Visible", __visible);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "AllowHide", __allowHide);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "SelectedTW", __selectedToolWindow);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Pinned", Pinned);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Floating", Floating);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "AllowFloat", AllowFloat);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "PinLocation", (int)PinArea);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Identity", m_identity);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockWidth", __dockedSize.Width);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockHeight", __dockedSize.Height);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatWidth", FloatingSize.Width);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatHeight", FloatingSize.Height);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatX", FloatLocation.X);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatY", FloatLocation.Y);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "MinWidth", __minimumSize.Width);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "MinHeight", __minimumSize.Height);
				// Index is this tool window's position in the manager's ToolWindows collection, so
				// a full save needs a manager.
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Index", m_uiToolbarManager.ToolWindows.IndexOf(this));
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "PaneLocations", __canDock);
			}

			// Brings the placement up to date from the pane before writing it, as in the binary
			// save.
			ResolveDockLayout();

			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Tabbed", __tabbed);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Direction", (int)__direction);

			int eStrLen = 0;
			if (__edges != null)
				eStrLen = __edges.Length;
			int tStrLen = 0;
			if (__baseToolWindows != null)
				tStrLen = __baseToolWindows.Length;

			string eStr = "";
			// build and write out the edge array - string of int flags, separated by comma
			for (int i = 0; i < eStrLen; i++)
			{
				if (i > 0)
					eStr += ",";
				eStr += (int)__edges[i];
			}
			ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Edges", eStr);

			// build and write out the toolwindow array - string of names, separated by comma
			eStr = "";
			for (int i = 0; i < tStrLen; i++)
			{
				if (i > 0)
					eStr += ",";
				if ((__baseToolWindows[i] == null) || (__baseToolWindows[i].Name == null) || (__baseToolWindows[i].Name.Length == 0))
					eStr += "null";
				else
					eStr += __baseToolWindows[i].Name;
			}
			ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Toolwindows", eStr);

			if (!usageOnly)
			{
				if (Image != null)
				{
					XmlElement imgElm = layoutDoc.CreateElement("Image");
					elm.AppendChild(imgElm);

					// The image is copied to a new Bitmap, transparent pixels are mapped to
					// Bisque, and the result is saved as BMP into memory for hex encoding.
					MemoryStream imgMemory = new MemoryStream();
					Bitmap bit = new Bitmap(original: Image);
					// map out transparent color
					ImageSerializer.BitmapEffects.MakeColorTransparent(ref bit, System.Drawing.Color.Bisque);
					bit.Save(
						stream: imgMemory,
						format: System.Drawing.Imaging.ImageFormat.Bmp);
					// The stream must be rewound, since Save leaves its position at the end.
					imgMemory.Seek(offset: 0, loc: SeekOrigin.Begin);
					char[] inputData = ImageSerializer.HexImageCodec.StreamToString(imgMemory, -1);
					// This fixed prefix goes in front of the hex bitmap data, and
					// HexImageCodec.StringToImage must accept it when the layout is loaded.
					string hString = "03000000";
					string outputData = hString + new string(inputData);
					imgElm.InnerText = outputData;
					imgMemory.Dispose();
				}
			}
		}

		/// <summary>
		/// Gets or sets the unique name of the ToolWindow.
		/// </summary>
		[Browsable(false)]
		[Description("Gets or sets the unique name of the ToolWindow.")]
		public string Name
		{
			get { return m_name; }
			// A blank value throws when a name already exists; otherwise a generated name is used,
			// which is null outside a pane. In a pane chain that reaches a manager, a name already
			// used by a pane is refused silently and the old name stays; at design time the site
			// is renamed too. Outside a pane any value is accepted.
			set
			{
				// if they attempted to blank it out, and there was already a name, barf as before
				if (value == null || value.Length <= 0)
				{
					if (m_name != null && m_name.Length > 0)
						throw new System.ArgumentException("Invalid Name");
					else
						value = NewName("toolWindow");
				}
				if (__pane != null && (__pane.PaneManager != null) && (__pane.PaneManager.ToolbarManager != null) && (__pane.PaneManager.ToolbarManager.Panes != null))
				{
					UiToolbarManager mgr = __pane.PaneManager.ToolbarManager;
					PaneCollection panes = mgr.Panes;
					if (panes.FindPaneByName(value) == null)
					{
						m_name = value;
						if (mgr.DesignTimeMode && (Site != null))
							Site.Name = value;
					}
				}
				else
					m_name = value;
			}
		}

		/// <summary>
		/// Returns strBase followed by the smallest number from 1 upward that no pane uses as its
		/// name. Example: panes named "toolWindow1" and "toolWindow2" give "toolWindow3". Returns
		/// null when the tool window is not in a pane that reaches a manager.
		/// </summary>
		string NewName(string strBase)
		{
			string newName = null;
			if ((__pane != null) && (__pane.PaneManager != null)
				&& (__pane.PaneManager.ToolbarManager != null) && (__pane.PaneManager.ToolbarManager.Panes != null))
			{
				PaneCollection panes = __pane.PaneManager.ToolbarManager.Panes;
				newName = strBase;
				int i = 1;
				while (panes.FindPaneByName(newName + i.ToString()) != null)
					i += 1;
				newName += i.ToString();
			}
			return newName;
		}

		internal Rectangle TabArea
		{
			get { return m_tabArea; }
			set { m_tabArea = value; }
		}

		/// <summary>
		/// Clone and the private constructor set this, and the layout loaders write the same field.
		/// Equals compares only this value.
		/// </summary>
		internal int IdentityId
		{
			get { return m_identity; }
			set { m_identity = value; }
		}

		/// <summary>
		/// Determines if one ToolWindow is equal to another.
		/// </summary>
		/// <param name="toolWindow">The ToolWindow being compared to this ToolWindow.</param>
		/// <returns></returns>
		public bool Equals(ToolWindow toolWindow)
		{
			// Equality is by identity alone: two instances with the same IdentityId are equal
			// whatever their other state, as a clone and its original are.
			if (toolWindow == null)
				throw new System.ArgumentNullException(paramName: "toolWindow cannot be null");
			return toolWindow.IdentityId == this.IdentityId;
		}

		/// <summary>
		/// Returns a copy of a ToolWindow.
		/// </summary>
		/// <returns></returns>
		public ToolWindow Clone()
		{
			// The new instance takes a fresh identity, which is then overwritten, so the clone
			// Equals the original. It has no manager, so Image is kept locally, and PaneInternal
			// only points it at the same pane without adding it to that pane's collection. Event
			// handler lists and the hosted control reference are shared with the original.
			ToolWindow tMe = new ToolWindow();
			tMe.Area = m_area;
			tMe.Name = m_name;
			tMe.TabArea = this.m_tabArea;
			tMe.IdentityId = m_identity;
			tMe.Text = __text;
			tMe.DockedSize = __dockedSize;
			tMe.FloatingSize = __floatingSize;
			tMe.Image = Image;
			tMe.Visible = __visible;
			tMe.m_hostedControl = m_hostedControl;
			tMe.Resize = Resize;
			tMe.PaneInternal = __pane;
			tMe.LocationChanged = this.LocationChanged;
			tMe.Resize = Resize;
			tMe.VisibleChanged = this.VisibleChanged;
			tMe.Dockable = Dockable;
			return tMe;
		}

		/// <summary>
		/// Gets or sets the image that is displayed on the ToolWindow tab and in the ToolWindow Channel.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[Description("Gets or sets the image that is displayed on the ToolWindow tab and in the ToolWindow Channel.")]
		[Editor(typeof(ImageCapturer), typeof(UITypeEditor))]
		[DefaultValue(null)]
		public Image Image
		{
			// A registered image is fetched from the ImageManager by slot; otherwise the local one
			// is returned, which may be null.
			get
			{
				if (this.m_uiToolbarManager != null && m_iconImageIndex != -1)
					return m_uiToolbarManager.ImageManager[m_iconImageIndex];
				else
					return m_icon;
			}
			// With a manager, null releases the slot, and an image is either added to a new slot
			// or replaces the existing one; ReplaceImage returns the index to use from then on. A
			// first add casts the value to Bitmap, so it must be a Bitmap then. Without a manager
			// the image is only stored locally until a manager and a pane arrive.
			set
			{
				if (this.m_uiToolbarManager != null)
				{
					UiToolbarManager mgr = this.m_uiToolbarManager;

					// remove
					if (value == null)
					{
						if (m_iconImageIndex >= 0)
						{
							mgr.ImageManager.ReleaseImage(m_iconImageIndex);
							m_iconImageIndex = -1;
							m_iconImageSize = Size.Empty;
						}
					}
					else
					{
						// add new
						if (m_iconImageIndex < 0)
							m_iconImageIndex = mgr.ImageManager.AddImage((System.Drawing.Bitmap)value);
						else // replace
							m_iconImageIndex = mgr.ImageManager.ReplaceImage(value, m_iconImageIndex);
						m_iconImageSize = value.Size;
					}
					// repaint
					if (mgr.AutoRedraw && (__pane != null))
					{
						// Tabs are recomputed and the pane repainted only when the manager has
						// AutoRedraw on and there is a pane.
						__pane.UpdateTabIntervals();
						__pane.Invalidate();
					}
				}
				else
					m_icon = value;
			}
		}


		/// <summary>
		/// Shows the image editor for the ToolWindow image.
		/// </summary>
		public void EditIcon()
		{
			// Needs an attached manager: its RightToLeft, last image path and last editor bounds
			// are read, and on OK they are updated. With no image the dialog gets a blank 16 by 16
			// bitmap.
			ImageEditForm dlg = new ImageEditForm();
			dlg.RightToLeft = this.UiToolbarManager.RightToLeft;
			Image img = this.Image;
			if (img != null)
				dlg.Image = img as Bitmap;
			else
				dlg.Image = new Bitmap(16, 16);
			UiToolbarManager maybeTheOwner = m_uiToolbarManager;
			if (maybeTheOwner.LastImagePath != null && maybeTheOwner.LastImagePath.Length > 0)
				dlg.LastImagePath = maybeTheOwner.LastImagePath;
			if (!maybeTheOwner.LastImageEditorBounds.IsEmpty)
				dlg.LastImageEditorBounds = maybeTheOwner.LastImageEditorBounds;
			// The edited image is copied into a new Bitmap before it is assigned. The dialog is
			// disposed after either result.
			if (dlg.ShowDialog() == DialogResult.OK)
			{
				Bitmap newBitmap = new Bitmap(dlg.Image);
				this.Image = newBitmap;
				if (dlg.LastImagePath != null && dlg.LastImagePath.Length > 0)
					maybeTheOwner.LastImagePath = dlg.LastImagePath;
				Rectangle editedsize = Rectangle.Empty;
				editedsize.Location = dlg.Location;
				editedsize.Size = dlg.Bounds.Size;
				maybeTheOwner.LastImageEditorBounds = editedsize;
			}
			dlg.Dispose();
		}

		/// <summary>
		/// Gets or sets whether this pane can be pinned to the bottom edge of the parent.
		/// </summary>
		[Description("Gets or sets whether this pane can be pinned to the bottom edge of the parent.")]
		[Category("Docking")]
		[Localizable(isLocalizable: true)]
		[DefaultValue(true)]
		public bool AllowDockBottom
		{
			get { return ((__canDock & BottomCanDock) != 0); }
			// Setting true adds the bit. Clearing is done unless AutoRedraw is on and the tool
			// window is pinned to the bottom right now, so the side in use stays allowed. Example:
			// from 31, clearing while pinned left gives 31 & ~4 = 27.
			set
			{
				if (value == true)
					__canDock |= BottomCanDock;
				else
				{
					if ((m_uiToolbarManager == null) || (!m_uiToolbarManager.AutoRedraw))
						__canDock &= ~BottomCanDock;
					else if (PinArea != PinAreaTypes.Bottom)
						__canDock &= ~BottomCanDock;
				}
			}
		}

		/// <summary>
		/// Gets or sets which side this Pane is pinned to.
		/// </summary>
		[Description("Gets or sets which side this Pane is pinned to.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)] // this must be hidden so that the parent (Pane) is created first
		public PinAreaTypes PinArea
		{
			// In a pane the pane's side is returned, otherwise the stored one.
			get
			{
				if (__pane != null)
					return __pane.PinArea;
				return __pinArea;
			}
			// Both the pane and the stored field are set. For any side other than None,
			// __direction becomes the DockDirections member with the same numeric value.
			set
			{
				if (__pane != null)
					__pane.PinArea = value;
				__pinArea = value;
				if (value != PinAreaTypes.None)
					__direction = (DockDirections)value;
			}
		}

		/// <summary>
		/// Gets or sets if this ToolWindow is Pinned or not (slides).
		/// </summary>
		[Description("Gets or sets if this ToolWindow is Pinned or not (slides).")]
		[DefaultValue(true)]
		[Localizable(isLocalizable: true)]
		public bool Pinned
		{
			// In a pane the pane's pin state is returned; the stored flag is used when there is
			// none.
			get
			{
				if (__pane == null)
					return pinnedFlag;
				return __pane.Pinned;
			}
			// The flag is stored even in a pane, so ApplyLayout can push it to a later pane.
			set
			{
				if (__pane != null)
					__pane.Pinned = value;
				pinnedFlag = value;
			}
		}

		internal bool Tabbed
		{
			get { return __tabbed; }
			set { __tabbed = value; }
		}

		/// <summary>
		/// Gets or sets if this ToolWindow is Pinned or not (slides).
		/// </summary>
		[Localizable(isLocalizable: true)]
		[DefaultValue(true)]
		[Description("Gets or sets if this ToolWindow is Pinned or not (slides).")]
		public bool Selected
		{
			// In a pane this is true only when the pane's selected tool window is this one.
			get
			{
				if (__pane == null)
					return __selectedToolWindow;
				return ((__pane.SelectedToolWindow == this) ? true : false);
			}
			// Setting false does not change the pane's selection; it only updates the stored flag
			// that PaneInternal and ApplyLayout use.
			set
			{
				if (__pane != null)
				{
					if (value)
						__pane.SelectedToolWindow = this;
				}
				__selectedToolWindow = value;
			}
		}

		/// <summary>
		/// A stored flag only; Clone copies it.
		/// </summary>
		internal bool Dockable
		{
			get { return __dockable; }
			set { __dockable = value; }
		}

		/// <summary>
		/// Gets or set whether this pane can be pinned to the left edge of the parent.
		/// </summary>
		[Category("Docking")]
		[Localizable(isLocalizable: true)]
		[Description("Gets or set whether this pane can be pinned to the left edge of the parent.")]
		[DefaultValue(true)]
		public bool AllowDockLeft
		{
			get { return ((__canDock & LeftCanDock) != 0); }
			// Same rule as AllowDockBottom for the left bit (8): the side the tool window is
			// pinned to cannot be cleared while AutoRedraw is on.
			set
			{
				if (value == true)
					__canDock |= LeftCanDock;
				else
				{
					if ((m_uiToolbarManager == null) || (!m_uiToolbarManager.AutoRedraw))
						__canDock &= ~LeftCanDock;
					else if (PinArea != PinAreaTypes.Left)
						__canDock &= ~LeftCanDock;
				}
			}
		}

		/// <summary>
		/// Gets or sets whether this pane can be pinned to the right edge of the parent.
		/// </summary>
		[Description("Gets or sets whether this pane can be pinned to the right edge of the parent.")]
		[DefaultValue(true)]
		[Category("Docking")]
		[Localizable(isLocalizable: true)]
		public bool AllowDockRight
		{
			get { return ((__canDock & RightCanDock) != 0); }
			// Same rule for the right bit (2).
			set
			{
				if (value == true)
					__canDock |= RightCanDock;
				else
				{
					if ((m_uiToolbarManager == null) || (!m_uiToolbarManager.AutoRedraw))
						__canDock &= ~RightCanDock;
					else if (PinArea != PinAreaTypes.Right)
						__canDock &= ~RightCanDock;
				}
			}
		}

		/// <summary>
		/// Gets or sets whether this pane can be pinned to the top edge of the parent.
		/// </summary>
		[Category("Docking")]
		[Description("Gets or sets whether this pane can be pinned to the top edge of the parent.")]
		[DefaultValue(true)]
		[Localizable(isLocalizable: true)]
		public bool AllowDockTop
		{
			get { return ((__canDock & TopCanDock) != 0); }
			// Same rule for the top bit (1).
			set
			{
				if (value == true)
					__canDock |= TopCanDock;
				else
				{
					if ((m_uiToolbarManager == null) || (!m_uiToolbarManager.AutoRedraw))
						__canDock &= ~TopCanDock;
					else if (PinArea != PinAreaTypes.Top)
						__canDock &= ~TopCanDock;
				}
			}
		}

		/// <summary>
		/// Gets or sets if a pane can float.
		/// </summary>
		[Category("Docking")]
		[Description("Gets or sets if a pane can float.")]
		[Localizable(isLocalizable: true)]
		[DefaultValue(true)]
		public bool AllowFloat
		{
			get { return ((__canDock & CanFloat) != 0); }
			// Clearing is skipped when AutoRedraw is on and the pane is floating right now, so a
			// floating window keeps its float permission.
			set
			{
				if (value == true)
					__canDock |= CanFloat;
				else
				{
					if ((m_uiToolbarManager == null) || !m_uiToolbarManager.AutoRedraw)
						__canDock &= ~CanFloat;
					else
						if ((__pane == null) || (__pane.PaneState != PaneStates.Floating))
						__canDock &= ~CanFloat;
				}
			}
		}

		/// <summary>
		/// This string appears on the title bar of a Pane when this is Visible, on the tab that represents this, and on the Channel label representing this.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[DefaultValue(null)]
		[Description("This string appears on the title bar of a Pane when this is Visible, on the tab that represents this, and on the Channel label representing this.")]
		public string Text
		{
			get { return __text; }
			set
			{
				// Strings are compared by value. The pane's collection is notified only for a real
				// change, only in a pane, and only with AutoRedraw on.
				bool textChanged = (__text != value);
				__text = value;
				if (__pane != null)
				{
					if ((m_uiToolbarManager != null) && m_uiToolbarManager.AutoRedraw)
					{
						__pane.UpdateTabIntervals();
						__pane.Invalidate();

						if (textChanged)
							__pane.ToolWindows.NotifyChanged();
					}
				}
			}
		}


		/// <summary>
		/// Gets or sets whether the ToolWindow is floating.
		/// </summary>
		[DefaultValue(false)]
		[Localizable(isLocalizable: true)]
		[Description("Gets or sets whether the ToolWindow is floating.")]
		public bool Floating
		{
			// In a pane this is true only for the Floating pane state; otherwise the stored
			// request is returned.
			get
			{
				if (__pane == null)
					return __floating;
				return __pane.PaneState == PaneStates.Floating;
			}
			set
			{
				// Without a manager, or with AutoRedraw off, only the stored flag changes, and
				// ApplyLayout acts on it later. Otherwise the tool window is moved between panes
				// so that floating or docking applies to it alone.
				if ((m_uiToolbarManager == null) || (!m_uiToolbarManager.AutoRedraw))
				{
					__floating = value;
					return;
				}
				// In a TabbedPane, the tool window leaves it with AutoRedraw briefly off, and the
				// pane selects its first remaining tab. A pooled pane then takes this tool window
				// with the last non-empty sizes and location. Execution continues below with that
				// new pane, which now holds one tool window.
				if ((__pane != null) && (__pane is TabbedPane))
				{
					m_uiToolbarManager.AutoRedraw = false;
					TabbedPane paneHere = (TabbedPane)__pane;
					paneHere.ToolWindows.Remove(this);
					m_uiToolbarManager.AutoRedraw = true;
					if (paneHere.ToolWindowCount >= 1)
						paneHere.SelectedIndex = 0;
					__pane = null;
					// now tack it onto a new pane
					__pane = m_uiToolbarManager.GetPooledPane();
					__pane.AddToolWindowInternal(this, 0, true);
					if (!__floatingSize.IsEmpty)
						__pane.FloatingSize = __floatingSize; // most recently set..
					if (!__floatLocation.IsEmpty)
						__pane.FloatLocation = __floatLocation; // most recently set..
					if (!__dockedSize.IsEmpty)
						__pane.DockedSize = __dockedSize; // most recently set..

					m_uiToolbarManager.Panes.AddPaneInternal(__pane);
					// The new pane is reset to not floating, then floated or docked as asked.
					__pane.Floating = false;
					if (value)
						__pane.Floating = true;
					else
						__pane.PaneState = PaneStates.Docked;
				}
				// transition from no pane
				if (__pane == null)
				{
					// With no pane, a pooled pane is created, given the saved sizes, registered,
					// and put straight into the Floating or Docked state.
					if (m_uiToolbarManager == null)
					{
						__floating = value;
						return;
					}
					__pane = m_uiToolbarManager.GetPooledPane();
					__pane.ToolWindows.Add(this);

					if (!__floatingSize.IsEmpty)
						__pane.FloatingSize = __floatingSize; // most recently set..
					if (!__floatLocation.IsEmpty)
						__pane.FloatLocation = __floatLocation; // most recently set..
					if (!__dockedSize.IsEmpty)
						__pane.DockedSize = __dockedSize; // most recently set..

					m_uiToolbarManager.Panes.AddPaneInternal(__pane);
					if (value)
						__pane.PaneState = PaneStates.Floating;
					else
						__pane.PaneState = PaneStates.Docked;
					return;
				}
				// Floating starts only from the Docked or Floating pane state; any other state,
				// such as auto-hide or dragging, returns without change.
				if (value)					// this is being floated
				{
					// make sure it is not floating already
					if ((__pane.PaneState != PaneStates.Docked) && (__pane.PaneState != PaneStates.Floating))
						return;

					// consider TW alone on its own in a pane
					if (__pane.ToolWindowCount == 1)
					{
						// Alone in its pane, the whole pane floats with the saved sizes. Only a
						// size or location that is not empty is applied.
						if (!__floatingSize.IsEmpty)
							__pane.FloatingSize = __floatingSize;
						if (!__floatLocation.IsEmpty)
							__pane.FloatLocation = __floatLocation;
						if (!__dockedSize.IsEmpty)
							__pane.DockedSize = __dockedSize;
						__pane.Floating = true;
						return;
					}
					// take pane away from toolwindow
					Pane oldPane = __pane;
					// Otherwise the tool window moves to a new pooled pane. At design time the
					// Pane setter does the move; at run time it is removed from the old pane and
					// added to the new one.
					PaneDockManager panes = __pane.PaneManager;
					UiToolbarManager mgr = __pane.PaneManager.ToolbarManager;
					Pane pane;
					if (mgr.DesignTimeMode)
					{
						pane = mgr.GetPooledPane();
						m_uiToolbarManager.Panes.AddPaneInternal(pane);
						this.Pane = pane;
					}
					else
					{
						__pane.RemoveToolWindow(this);
						pane = mgr.GetPooledPane();
						pane.ToolWindows.Add(this);
						m_uiToolbarManager.Panes.AddPaneInternal(pane);
					}
					pane.SelectedToolWindow = this;
					// The new pane is sized from the old pane's floating size and named "Pane"
					// plus its identity. It is then added to the layout as a floating pane, and
					// AddPaneExitModeInfo tells it which pane it left.
					pane.Size = oldPane.FloatingSize;
					pane.BackColor = mgr.BackColor;

					// these will be maintained
					pane.Name = "Pane" + pane.IdentityId.ToString();
					pane.Text = pane.Name;
					Rectangle r = Rectangle.Empty;
					r.Size = pane.FloatingSize;
					pane.Rect = r;
					panes.Layout.AddFloatingPane(pane);
					pane.Floating = true;
					pane.AddPaneExitModeInfo(oldPane);
				}
				else // no more floating
				{
					// Alone in its pane, the pane simply stops floating.
					if (__pane.ToolWindowCount == 1) // only TW in pane
					{
						__pane.Floating = false;
						return;
					}
					// Otherwise the pane must be floating. This tool window moves to a new pane
					// sized from the old one, and the pane manager docks it.
					if (__pane.PaneState != PaneStates.Floating)// make sure pane is floating
						return;
					Pane pane, theOldPane = __pane;
					PaneDockManager panes = __pane.PaneManager;
					UiToolbarManager mgr = __pane.PaneManager.ToolbarManager;
					if (mgr.DesignTimeMode)
					{
						pane = m_uiToolbarManager.GetPooledPane();
						m_uiToolbarManager.Panes.AddPaneInternal(pane);
						this.Pane = pane;
					}
					else
					{
						// remove from floating form
						__pane.RemoveToolWindow(this);
						// put in a new pane
						pane = mgr.GetPooledPane();
						pane.ToolWindows.Add(this);
						m_uiToolbarManager.Panes.AddPaneInternal(pane);
					}
					pane.SetDockedPaneSize(theOldPane);

					panes.DockPane(pane);
					pane.Visible = true;
				}
			}
		}


		/// <summary>
		/// The stored visibility. The getter always returns it, without asking the pane.
		/// </summary>
		private bool __visible = true;
		/// <summary>
		/// Gets or sets whether a ToolWindow is Visible.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[Description("Gets or sets whether a ToolWindow is Visible.")]
		[DefaultValue(true)]
		public bool Visible
		{
			get { return __visible; }
			set
			{
				// Without a manager the value is ignored and not even stored.
				if (m_uiToolbarManager == null)
					return;

				__visible = value;
				// With AutoRedraw off only the flag and the dirty mark change, and ApplyLayout
				// acts later.
				if ((m_uiToolbarManager != null) && (!m_uiToolbarManager.AutoRedraw))
				{
					__rearrangeToolWindowInternals = true;
					return;
				}

				// Showing with no pane marks the layout dirty and lets ApplyLayout put the tool
				// window back from its stored placement. Showing while already in a pane only
				// records the change.
				if (__visible)
				{
					if (__pane == null)
					{
						__rearrangeToolWindowInternals = true;
						ApplyLayout();
						if (m_uiToolbarManager != null)
							m_uiToolbarManager.RecordToolWindowChange(this, "Visible", value, ToolbarFeature.ContainerPane);
						return;
					}
				}
				else
				{
					// Hiding from a pane first snapshots where the tool window is. An auto-visible
					// pane is slid to AutoHidden beforehand, so that is the state recorded.
					if (__pane != null)
					{
						this.__referencingBaseGUIData = true;
						if (__pane.PaneState == PaneStates.AutoVisible)
							__pane.PaneState = PaneStates.AutoHidden;

						__paneState = __pane.PaneState;
						__paneIdentity = __pane.IdentityId;
						__paneIndex = __pane.ToolWindows.IndexOf(this);
						__pinArea = __pane.PinArea;
						__paneLoc_wasSelected = (__pane.SelectedToolWindow == this);
						__selectedToolWindow = __paneLoc_wasSelected;
						__paneLoc_updatePaneIndexes = true;
						__dockedSizeImplied = __pane.DockedSize;
						__dockedImplied = __pane.SavedSplitData;

						// When the pane is shared, the placement becomes a tab next to a
						// neighbour: index 0 attaches to the tab at 1 with edge Left, and any
						// other index to the tab before it with edge Right. Example: hiding the
						// tab at index 2 records the tab at 1 as base with edge Right.
						if (__pane.ToolWindowCount > 1)
						{
							__tabbed = true;
							// Visible tab is on left of this or on right of this
							if (__paneIndex == 0)
							{
								__baseToolWindows = new ToolWindow[] { __pane.ToolWindows[1] };
								__edges = new Edges[] { Edges.Left };
							}
							else
							{
								__baseToolWindows = new ToolWindow[] { __pane.ToolWindows[__paneIndex - 1] };
								__edges = new Edges[] { Edges.Right };
							}

							// get other info about relative placement
							foreach (ToolWindow tt in __pane.ToolWindows)
							{
								// The other untabbed tool windows record a tab placement relative
								// to this one in their __tab fields: Left if they come before it,
								// Right if after. This tool window is skipped, because __tabbed
								// was just set.
								if (tt.Tabbed)
									continue;
								tt.__tabDirection = __direction;
								tt.__tabBaseToolWindows = new ToolWindow[] { this };
								if (__pane.ToolWindows.IndexOf(tt) < __paneIndex)
									tt.__tabEdges = new Edges[] { Edges.Left };
								else
									tt.__tabEdges = new Edges[] { Edges.Right };
							}
						}
						else
						{
							// A tool window alone in a docked pane captures its placement through
							// ResolveDockLayout before leaving.
							if (this.Floating == false)
								ResolveDockLayout();
						}
						// For a floating pane the position is kept instead, and
						// __dockedSizeImplied takes the floating size.
						if (__paneState == PaneStates.Floating)
						{
							__hiddenFloatLocation = __pane.FloatLocation;
							__dockedSizeImplied = __pane.FloatingSize;
						}
						this.HideContent();
						// If the pane was active and held only this tool window, focus goes to the
						// manager's parent, so the pane about to be emptied is not left active.
						if ((__pane == this.m_uiToolbarManager.PaneManager.ActivePane) && (__pane.ToolWindowCount == 1))
						{
							this.m_uiToolbarManager.PaneManager.ActivePane = null;
							this.m_uiToolbarManager.Parent.Focus();
						}
						// The tool window leaves the pane and __pane is cleared. ApplyLayout later
						// takes a null pane together with Visible false to mean hidden.
						__pane.RemoveToolWindow(this);
						__pane = null;
					}
				}
				// The manager records the change for every value that reached this point, whether
				// shown or hidden.
				if (m_uiToolbarManager != null)
					m_uiToolbarManager.RecordToolWindowChange(this, "Visible", value, ToolbarFeature.ContainerPane);
			}
		}

		/// <summary>Lays the hosted control out again after the pane changed size.</summary>
		internal void UpdateWindow()
		{
			// Runs any pending layout and asks the pane to lay out the hosted control.
			Refresh();
		}

		internal void ShowContent()
		{
			if (m_hostedControl != null)
			{
				// A parented control that is already visible returns early, without a refresh or
				// VisibleChanged. Otherwise it is shown when parented, the layout refreshed, and
				// the event raised. Without a hosted control only the event is raised.
				if (m_hostedControl.Parent != null)
				{
					if (m_hostedControl.Visible)
						return;
					m_hostedControl.Visible = true;
				}
				this.Refresh();
			}
			__onVisibleChanged();
		}

		internal void HideContent()
		{
			if (m_hostedControl != null)
			{
				// Focus is moved off the control to the pane first. If a Form control still holds
				// focus, the control after the pane's parent in its parent form takes it.
				if (m_hostedControl.ContainsFocus && __pane != null)
				{
					__pane.Focus();
					if (m_hostedControl.ContainsFocus)
						if (m_hostedControl is Form)
							((Form)m_hostedControl).ParentForm.GetNextControl(ctl: __pane.Parent, forward: true).Focus();
				}
				// A control that is already hidden returns without a refresh or VisibleChanged.
				if (m_hostedControl.Visible == false)
				{
					m_hostedControl.Visible = false;
					return;
				}
				else
				{
					m_hostedControl.Visible = false;
					this.Refresh();
				}
			}
			__onVisibleChanged();
		}

		/// <summary>
		/// Gets or sets the floating size of the ToolWindow.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[DefaultValue(typeof(Size), "0,0")]
		[Description("Gets or sets the floating size of the ToolWindow.")]
		public Size FloatingSize
		{
			// In a pane the pane's floating size is returned; the field keeps the last value set
			// or loaded for when there is no pane.
			get
			{
				if (__pane != null)
					return __pane.FloatingSize;
				return __floatingSize;
			}
			// The value is stored even in a pane, so it survives the tool window leaving that
			// pane.
			set
			{
				__floatingSize = value;
				if (__pane != null)
					__pane.FloatingSize = value;
			}
		}

		internal void SetFloatingSizeInternal(Size size)
		{
			// Stores the floating size without passing it to the pane, unlike the FloatingSize
			// setter.
			__floatingSize = size;
		}

		/// <summary>
		/// Gets or sets the Docked Size of the ToolWindow.
		/// </summary>
		[DefaultValue(typeof(Size), "0,0")]
		[Localizable(isLocalizable: true)]
		[Description("Gets or sets the Docked Size of the ToolWindow.")]
		public Size DockedSize
		{
			// Unlike FloatingSize, the getter always returns the stored value, even in a pane.
			get { return __dockedSize; }
			set
			{
				__dockedSize = value;
				if (__pane != null)
					__pane.DockedSize = value;
			}
		}

		internal void SetDockedSizeInternal(Size size)
		{
			// Stores the docked size without passing it to the pane, and records the change with
			// the manager.
			__dockedSize = size;
			if (m_uiToolbarManager != null)
				m_uiToolbarManager.RecordToolWindowChange(this, "DockedSize", size, ToolbarFeature.DockedSize);
		}

		/// <summary>
		/// Gets or sets the minimum size of this toolwindow when it is floating.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[Description("Gets or sets the minimum size of this toolwindow when it is floating.")]
		[DefaultValue(typeof(Size), "0,0")]
		public Size MinimumSize
		{
			// Kept and saved with layouts only; this class does not apply it to the pane.
			get { return __minimumSize; }
			set
			{
				__minimumSize = value;
			}
		}

		/// <summary>
		/// Gets or sets whether a toolwindow can be hidden by the user.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[Description("Gets or sets whether a toolwindow can be hidden by the user.")]
		[DefaultValue(true)]
		public bool AllowHide
		{
			get { return __allowHide; }
			set
			{
				__allowHide = value;
				// In a pane, its PaneManager and that manager's ToolbarManager must be set, as
				// they are read here without checks.
				if ((__pane != null) && (__pane.PaneManager.ToolbarManager.AutoRedraw))
				{
					__pane.UpdateTabIntervals();
					__pane.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets the location of the ToolWindow.
		/// </summary>
		[Description("Gets the location of the ToolWindow.")]
		public Point Location
		{
			// Taken from Area, which pane code sets; it is Point.Empty until then.
			get { return m_area.Location; }
		}

		private bool m_locked = false;
		/// <summary>
		/// Gets or sets if the ToolWindow can be dragged.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[Description("Gets or sets if the ToolWindow can be dragged.")]
		[DefaultValue(false)]
		public bool Locked
		{
			get { return m_locked; }
			set { m_locked = value; }
		}


		private Point __floatLocation = Point.Empty;
		/// <summary>
		/// Gets the location of the ToolWindow when it floats.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[Description("Gets the location of the ToolWindow when it floats.")]
		[DefaultValue(typeof(Point), "0,0")]
		public Point FloatLocation
		{
			// In a pane the pane's float location is returned; the setter updates both the pane
			// and the field.
			get
			{
				if (__pane != null)
					return __pane.FloatLocation;
				return __floatLocation;
			}
			set
			{
				if (__pane != null)
					__pane.FloatLocation = value;
				__floatLocation = value;
			}
		}

		/// <summary>
		/// Gets or sets an object that can be stored with this ToolWindow.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[TypeConverter(typeof(StringConverter))]
		[Description("Gets or sets an object that can be stored with this ToolWindow.")]
		[DefaultValue(null)]
		public object Tag
		{
			get { return __tag; }
			set { __tag = value; }
		}

		/// <summary>
		/// Forces a redraw of the pane that contains this ToolWindow.
		/// </summary>
		public void Refresh()
		{
			// ApplyLayout works only when the layout is dirty and AutoRedraw is on. The pane lays
			// out again only when there is a hosted control in it.
			ApplyLayout();
			if ((m_hostedControl != null) && (__pane != null))
				__pane.PerformLayout();
		}

		/// <summary>
		/// Collapses the Pane that contains this ToolWindow, if it is Visibleand if there is another Pane in the Channel containing this ToolWindow that is not collapsed.  Otherwise, see the Expand method of the UiToolbarManager Channels collection.
		/// </summary>
		public void Collapse()
		{
			// check pane not empty, can't collapse, check visible
			if ((__pane != null) && (__visible))
			{
				// A pane whose TopSplitId is above SplitterMaxUp (3) first tries
				// AnimatedCollapse(true), any other pane AnimatedCollapse(false). If that call
				// returns false, the opposite is tried. Example: TopSplitId 5 tries true, then
				// false.
				bool startUppersideDown = __pane.TopSplitId > SplitterMaxUp;
				// try shrinking in
				if (!__pane.AnimatedCollapse(startUppersideDown))
					// if you can't collapse down, try collapsing up
					__pane.AnimatedCollapse(!startUppersideDown);
			}
		}


		/// <summary>
		/// Returns the Pane that contains this ToolWindow to its cached size if it is within a splitter pane.  Non-splitter panes are not affected.
		/// </summary>
		public void Expand()
		{
			if ((this.__pane != null) && (this.__visible))
			{
				// Only a visible tool window in a pane is expanded; otherwise nothing happens.
				__pane.AnimatedExpand();
			}
		}

		/// <summary>
		/// Either slides a Pane in the Channel containing this ToolWindow In (hides it), or Out (Visible and makes this Pane the active Pane).
		/// </summary>
		/// <param name="direction"></param>
		/// <param name="focus"></param>
		public void Slide(SlideDirections direction, bool focus)
		{
			// Sliding needs a pane.
			if (__pane == null)
				return;

			// Only panes in the AutoHidden or AutoVisible state can slide; any other state returns
			// without change.
			if ((__pane.PaneState != PaneStates.AutoHidden) && (__pane.PaneState != PaneStates.AutoVisible))
				return;

			// Sliding in leaves an already hidden pane alone. Otherwise it takes the pane out of
			// the splitter, marks it AutoHidden, and clears the active pane if it was this one.
			if (direction == SlideDirections.In)
			{
				// if not already slid in
				if (__pane.PaneState != PaneStates.AutoHidden)
				{
					__pane.RemovePaneAndSplitter();
					__pane.PaneState = PaneStates.AutoHidden;
					// if it was focused, drop focus
					if (__pane.PaneManager.ActivePane == __pane)
						__pane.PaneManager.ActivePane = null;
				}
			}
			else if (direction == SlideDirections.Out)
			{
				// The pane shown now is slid in first, unless it is this pane already showing this
				// tool window; in that case only focus changes. If this pane shows another tab, it
				// is slid in and then out again with this tab selected.
				Pane visPane = __pane.Panes.GetPaneInEffect();
				// if there is something visible, slide it in
				if (visPane != null)
				{
					// if it isn't the pinned tool, slid it in
					if ((visPane.IdentityId != __pane.IdentityId) || (__pane.SelectedToolWindow != this))
					{
						visPane.RemovePaneAndSplitter();
						visPane.PaneState = PaneStates.AutoHidden;
					}
					// otherwise, don't do anything about it
					else
					{
						if (focus)
							__pane.PaneManager.ActivePane = __pane;
						return;
					}
				}
				// The tab is selected before the pane is inserted into the splitter, so it shows
				// the right content.
				__pane.SelectedToolWindow = this;
				__pane.InsertIntoSplitter();
				__pane.PaneState = PaneStates.AutoVisible;
				if (focus)
					__pane.PaneManager.ActivePane = __pane;
			}
		}

		private Control m_hostedControl;
		/// <summary>
		/// Gets or sets the control that is displayed within the toolwindow.
		/// </summary>
		[Localizable(isLocalizable: true)]
		[DefaultValue(null)]
		[TypeConverter("DataDynamics.SharpUI.Toolbars.Design.ToolWindowHostedControlConverter, SharpUI.Toolbars.Design")]
		[Description("Gets or sets the control that is displayed within the toolwindow.")]
		public Control HostedControl
		{
			get
			{ return m_hostedControl; }
			set
			{
				// Assigning the same control again does nothing.
				if (m_hostedControl == value)
					return;
				if (m_hostedControl == null)
				{
					// First control: it fills the pane, a top-level Form is made a child form so
					// it can be parented, it is visible only when this tool window is selected,
					// and its ParentChanged and GotFocus handlers are hooked.
					m_hostedControl = value;
					m_hostedControl.Dock = DockStyle.Fill;
					if ((m_hostedControl is Form) && ((Form)m_hostedControl).TopLevel)
						((Form)m_hostedControl).TopLevel = false;
					m_hostedControl.Parent = __pane;
					m_hostedControl.Visible = this.Selected;
					m_hostedControl.ParentChanged += new EventHandler(ParentChanged);
					m_hostedControl.GotFocus += new EventHandler(OnControlGotFocus);
				}
				else
				{
					// Replacing: the old control is unhooked and moved, undocked, to the pane's
					// parent, or unparented when there is none. A new control, if any, is shown,
					// made non-top-level, parented to the pane, hooked and set to fill. Setting
					// null releases the old control this way.
					m_hostedControl.ParentChanged -= new EventHandler(ParentChanged);
					m_hostedControl.GotFocus -= new EventHandler(OnControlGotFocus);
					if ((__pane != null) && (__pane.Parent != null))
					{
						m_hostedControl.Dock = DockStyle.None;
						m_hostedControl.Parent = __pane.Parent;
					}
					else
					{
						m_hostedControl.Parent = null;
					}
					m_hostedControl = value;
					if (m_hostedControl != null)
					{
						m_hostedControl.Visible = true;
						if ((m_hostedControl is Form) && ((Form)m_hostedControl).TopLevel)
							((Form)m_hostedControl).TopLevel = false;
						m_hostedControl.Parent = __pane;
						m_hostedControl.ParentChanged += new EventHandler(ParentChanged);
						m_hostedControl.GotFocus += new EventHandler(OnControlGotFocus);
						m_hostedControl.Dock = DockStyle.Fill;
					}
				}
			}
		}

		internal void ReparentContent(Control c)
		{
			// Moves the hosted control to c with the pane's ControlAdded handler and this
			// ParentChanged handler unhooked, so neither reacts to the move. Both are hooked again
			// afterwards, and nothing happens without a hosted control.
			if (m_hostedControl != null)
			{
				if (__pane != null)
				{
					__pane.ControlAdded -= new ControlEventHandler(__pane.OnControlAdded);
				}
				m_hostedControl.ParentChanged -= new EventHandler(ParentChanged);
				m_hostedControl.Parent = c;
				m_hostedControl.ParentChanged += new EventHandler(ParentChanged);
				if (__pane != null)
				{
					__pane.ControlAdded += new ControlEventHandler(__pane.OnControlAdded);
				}
			}
		}


		private void ParentChanged(object sender, System.EventArgs e)
		{
			if (m_hostedControl == null)
				return;
			// Only changes on the hosted control itself count.
			if ((sender as Control != null) && m_hostedControl.Equals(sender))
			{
				// When outside code moves the hosted control to a parent other than this pane,
				// while the pane itself has a parent, the tool window lets go of it: Dock is
				// reset, the handler removed, and the reference cleared. The Pane setter and
				// ReparentContent unhook this handler before their own moves.
				if ((__pane != null) && (__pane.Parent != null) && (__pane.Equals(m_hostedControl.Parent) == false))
				{
					m_hostedControl.Dock = DockStyle.None;
					m_hostedControl.ParentChanged -= new EventHandler(ParentChanged);
					m_hostedControl = null;
				}
			}
		}

		private void OnControlGotFocus(object sender, System.EventArgs e)
		{
			// Focus anywhere in the hosted control makes its pane the active pane.
			if (__pane != null)
				__pane.PaneManager.ActivePane = __pane;
		}


		/// <summary>
		/// Moves this ToolWindow to the given tab position within its Pane.
		/// </summary>
		public void Reposition(int index)
		{
			if (__pane == null)
				return;

			// The index must lie from 0 to the pane's count minus 1. Outside a pane the call does
			// nothing.
			if (index < 0)
				throw new System.ArgumentOutOfRangeException("value must be in the range of 0 to collection count - 1");
			if (index >= __pane.ToolWindowCount)
				throw new System.ArgumentOutOfRangeException("value must be in the range of 0 to collection count - 1");
			// The selected tab is saved and restored afterwards, so moving a tab does not change
			// which tab is selected.
			ToolWindow temp = __pane.SelectedToolWindow;
			__pane.ToolWindows.Remove(this);
			__pane.ToolWindows.Insert(index, this);
			if (temp != null)
				__pane.SelectedToolWindow = temp;
			// A repaint happens only when the pane reaches a manager with AutoRedraw on.
			if (__pane.PaneManager != null && __pane.PaneManager.ToolbarManager != null && __pane.PaneManager.ToolbarManager.AutoRedraw)
			{
				__pane.UpdateTabIntervals();
				__pane.Invalidate();
			}
		}

		/// <summary>
		/// Rebuilds __tabbed, __direction, __edges and __baseToolWindows from where the tool window
		/// sits now, so a save writes the live arrangement. Three cases are tried in order. Sharing
		/// a pane with a tool window that comes earlier in the manager's ToolWindows makes this a
		/// tab beside it. Otherwise, split data marked RelativeAdd gives one base per related pane.
		/// Otherwise, the pane named by SplitPaneID, if any, is the base. Without a manager nothing
		/// changes.
		/// </summary>
		internal void ResolveDockLayout()
		{
			PaneSplits imp;
			int selectedToolWindowCount = 1;
			ToolWindowCollection twc = null;
			// In a pane, the pane's live split data and tab list are used. A hidden tool window
			// uses the split data saved when it was hidden and counts as alone.
			if (__pane != null)
			{
				imp = __pane.SavedSplitData;
				selectedToolWindowCount = __pane.ToolWindowCount;
				twc = __pane.ToolWindows;
			}
			else
				imp = __dockedImplied;

			if (m_uiToolbarManager != null)
			{
				// A tab placement about to be cleared while the tool window is alone is first
				// copied into the __tab fields, so ApplyLayout can later rejoin the tab group.
				if ((__tabbed) && (selectedToolWindowCount <= 1))
				{
					__tabDirection = __direction;
					__tabBaseToolWindows = __baseToolWindows;
					__tabEdges = __edges;
				}
				__tabbed = false;

				ToolWindow isRightOnAnotherPane = null;
				// Example: pane tabs A, B, C with manager order A, C, B. For B, both A and C come
				// earlier. A is found first, at distance |0-1| = 1; C's distance |2-1| = 1 is not
				// smaller, so A stays the base. B's tab index 1 is after A's 0, so the edge is
				// Right.
				if (selectedToolWindowCount > 1)
				{
					int tInternalPos = m_uiToolbarManager.ToolWindows.IndexOf(this);
					int cnt = selectedToolWindowCount;
					int mypos = twc.IndexOf(this);
					for (int i = 0; i < cnt; i++)
					{
						ToolWindow tw = twc[i];
						if (m_uiToolbarManager.ToolWindows.IndexOf(tw) < tInternalPos)
						{
							if (__tabbed)
							{
								if (Math.Abs(twc.IndexOf(tw) - mypos) < Math.Abs(twc.IndexOf(isRightOnAnotherPane) - mypos))
									isRightOnAnotherPane = tw;
							}
							else
							{
								__tabbed = true;
								isRightOnAnotherPane = tw;
							}
						}
					}
				}
				// A tab uses the pin side as direction and a single base. The edge is Left when
				// this tab lies before the base in the pane and Right otherwise. A PinArea of None
				// leaves __direction as it was.
				if (__tabbed)
				{
					switch (this.PinArea)
					{
						case PinAreaTypes.Bottom:
						{
							__direction = DockDirections.Bottom;
							break;
						}
						case PinAreaTypes.Top:
						{
							__direction = DockDirections.Top;
							break;
						}
						case PinAreaTypes.Right:
						{
							__direction = DockDirections.Right;
							break;
						}
						case PinAreaTypes.Left:
						{
							__direction = DockDirections.Left;
							break;
						}
					}
					__baseToolWindows = new ToolWindow[] { isRightOnAnotherPane };
					if (__pane.ToolWindows.IndexOf(this) < twc.IndexOf(isRightOnAnotherPane))
					{
						__edges = new Edges[] { Edges.Left };
					}
					else
					{
						__edges = new Edges[] { Edges.Right };
					}
					return;
				}
				else
				{
					// With RelativeAdd, entries of -1 in PaneIDsRelative are skipped, so the
					// arrays hold only real neighbours.
					if (imp.RelativeAdd)
					{
						switch (this.PinArea)
						{
							case PinAreaTypes.Bottom:
							{
								__direction = DockDirections.Bottom;
								break;
							}
							case PinAreaTypes.Top:
							{
								__direction = DockDirections.Top;
								break;
							}
							case PinAreaTypes.Right:
							{
								__direction = DockDirections.Right;
								break;
							}
							case PinAreaTypes.Left:
							{
								__direction = DockDirections.Left;
								break;
							}
						}
						// Example: IDs 7, -1, 9 give two bases, the selected tool windows of panes
						// 7 and 9, or null where no pane has that ID.
						int cnt = imp.PaneIDsRelative.Length;
						int toolWindowsOnCurrentPane = 0;
						for (int i = 0; i < cnt; i++)
						{
							int z = imp.PaneIDsRelative[i];
							if (z != -1)
								++toolWindowsOnCurrentPane;
						}

						int passesDone = 0;
						__baseToolWindows = new ToolWindow[toolWindowsOnCurrentPane];
						__edges = new Edges[toolWindowsOnCurrentPane];
						for (int i = 0; i < cnt; i++)
						{
							int z = imp.PaneIDsRelative[i];
							if (z != -1)
							{
								Pane p = m_uiToolbarManager.Panes.FindPaneByIdentity(z);
								ToolWindow t = null;
								if (p != null)
									t = p.SelectedToolWindow;
								__baseToolWindows[passesDone] = t;
								// Grip styles map to edges in pairs: Bottom or Fill to Bottom, Top
								// or None to Top, Right or Yes to Right, Left or No to Left.
								// ApplyLayout writes the second of each pair.
								ToolbarGripStyle dock = imp.PaneRelativeLocations[i];
								switch (dock)
								{
									case ToolbarGripStyle.Bottom:
									case ToolbarGripStyle.Fill:
									{
										__edges[passesDone] = Edges.Bottom;
										break;
									}
									case ToolbarGripStyle.Top:
									case ToolbarGripStyle.None:
									{
										__edges[passesDone] = Edges.Top;
										break;
									}
									case ToolbarGripStyle.Right:
									case ToolbarGripStyle.Yes:
									{
										__edges[passesDone] = Edges.Right;
										break;
									}
									case ToolbarGripStyle.Left:
									case ToolbarGripStyle.No:
									{
										__edges[passesDone] = Edges.Left;
										break;
									}
								}
								++passesDone;
							}
						}
						return;
					}
					// no base case
					Pane baseToolWindowPane = m_uiToolbarManager.Panes.FindPaneByIdentity(imp.SplitPaneID);
					// The base is the first tool window of the pane in SplitPaneID. If no pane has
					// that ID, the base is null and the direction Top. If the pane exists but is
					// empty, the base is null and the direction comes from PinArea, or from
					// SplitMethod when PinArea is None.
					if ((baseToolWindowPane != null) && (baseToolWindowPane.ToolWindowCount > 0))
					{
						__baseToolWindows = new ToolWindow[] { baseToolWindowPane.ToolWindows[0] };
						switch (this.PinArea)
						{
							case PinAreaTypes.Bottom:
							{
								__direction = DockDirections.Bottom;
								break;
							}
							case PinAreaTypes.Top:
							{
								__direction = DockDirections.Top;
								break;
							}
							case PinAreaTypes.Right:
							{
								__direction = DockDirections.Right;
								break;
							}
							case PinAreaTypes.Left:
							{
								__direction = DockDirections.Left;
								break;
							}
						}
					}
					else if (baseToolWindowPane == null)
					{
						// The direction is Top here whatever PinArea is.
						__baseToolWindows = new ToolWindow[] { null };
						this.__direction = DockDirections.Top;
					}
					else
					{
						// An empty pane still gives a one-element base array holding null.
						__baseToolWindows = new ToolWindow[] { null };
						switch (this.PinArea)
						{
							case PinAreaTypes.Bottom:
							{
								__direction = DockDirections.Bottom;
								break;
							}
							case PinAreaTypes.Top:
							{
								__direction = DockDirections.Top;
								break;
							}
							case PinAreaTypes.Right:
							{
								__direction = DockDirections.Right;
								break;
							}
							case PinAreaTypes.Left:
							{
								__direction = DockDirections.Left;
								break;
							}
							case PinAreaTypes.None:
							{
								switch (imp.SplitMethod)
								{
									case ToolDragState.Left:
									case ToolDragState.No:
									{
										__direction = DockDirections.Left;
										break;
									}
									case ToolDragState.Right:
									case ToolDragState.Yes:
									{
										__direction = DockDirections.Right;
										break;
									}
									case ToolDragState.Top:
									case ToolDragState.None:
									{
										__direction = DockDirections.Top;
										break;
									}
									case ToolDragState.Bottom:
									case ToolDragState.Fill:
									{
										__direction = DockDirections.Bottom;
										break;
									}
								}
								break;
							}
						}
					}
					// The single edge comes from SplitMethod with the same pairing as the grip
					// styles. ApplyLayout stores None, Yes, Fill and No for a hidden tool window
					// docked to Top, Right, Bottom and Left without a base, so those read back as
					// the matching edge.
					switch (imp.SplitMethod)
					{
						case ToolDragState.Left:
						case ToolDragState.No:
						{
							__edges = new Edges[] { Edges.Left };
							break;
						}
						case ToolDragState.Right:
						case ToolDragState.Yes:
						{
							__edges = new Edges[] { Edges.Right };
							break;
						}
						case ToolDragState.Top:
						case ToolDragState.None:
						{
							__edges = new Edges[] { Edges.Top };
							break;
						}
						case ToolDragState.Bottom:
						case ToolDragState.Fill:
						{
							__edges = new Edges[] { Edges.Bottom };
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns the code expressions that describe how this ToolWindow is docked.
		/// </summary>
		/// <returns></returns>
		public System.CodeDom.CodeExpression[] DockParameters()
		{
			// Makes the same case choice as ResolveDockLayout but only reads state, and returns
			// arguments for one Dock overload as code. The forms are: direction, base, edge and
			// true for a tab; direction, tool window array and edge array for several bases;
			// direction, base and edge for one base; direction and edge when there is no base.
			// Without a manager the array is empty.
			CodeExpressionCollection cc = new CodeExpressionCollection();
			PaneSplits imp;
			int selectedToolWindowCount = 1;
			ToolWindowCollection twc = null;
			if (__pane != null)
			{
				imp = __pane.SavedSplitData;
				selectedToolWindowCount = __pane.ToolWindowCount;
				twc = __pane.ToolWindows;
			}
			else
				imp = __dockedImplied;

			if (m_uiToolbarManager != null)
			{
				bool isTabbedWithAnotherTW = false;
				ToolWindow isRightOnAnotherPane = null;
				// Same tab test as ResolveDockLayout, but with a local flag, so __tabbed is not
				// changed.
				if (selectedToolWindowCount > 1)
				{
					int tInternalPos = m_uiToolbarManager.ToolWindows.IndexOf(this);
					int cnt = selectedToolWindowCount;
					int mypos = twc.IndexOf(this);
					for (int i = 0; i < cnt; i++)
					{
						ToolWindow tw = twc[i];
						if (m_uiToolbarManager.ToolWindows.IndexOf(tw) < tInternalPos)
						{
							if (isTabbedWithAnotherTW)
							{
								if (Math.Abs(twc.IndexOf(tw) - mypos) < Math.Abs(twc.IndexOf(isRightOnAnotherPane) - mypos))
									isRightOnAnotherPane = tw;
							}
							else
							{
								isTabbedWithAnotherTW = true;
								isRightOnAnotherPane = tw;
							}
						}
					}
				}
				// A PinArea of None adds no direction here, which shortens the argument list.
				if (isTabbedWithAnotherTW)
				{
					switch (this.PinArea)
					{
						case PinAreaTypes.Bottom:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Bottom"));
							break;
						}
						case PinAreaTypes.Top:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Top"));
							break;
						}
						case PinAreaTypes.Right:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Right"));
							break;
						}
						case PinAreaTypes.Left:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Left"));
							break;
						}
					}
					// The base is written as a reference to a variable named after the base tool
					// window's Name, so the generated code expects a field of that name.
					cc.Add(new System.CodeDom.CodeVariableReferenceExpression(isRightOnAnotherPane.Name));
					if (__pane.ToolWindows.IndexOf(this) < twc.IndexOf(isRightOnAnotherPane))
					{
						cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Left"));
					}
					else
					{
						cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Right"));
					}
					// The trailing true selects the Dock overload that takes a tab flag.
					cc.Add(new System.CodeDom.CodePrimitiveExpression(true));
				}
				// we already have the toolwindow array
				else if ((__pane != null) && (__pane.SavedToolWindows != null))
				{
					// A pane that has SavedToolWindows is described from its saved direction, tool
					// windows and edges, ahead of its split data. SavedEdges must be at least as
					// long as SavedToolWindows.
					switch (__pane.SavedDirection)
					{
						case PinAreaTypes.Bottom:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Bottom"));
							break;
						}
						case PinAreaTypes.Top:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Top"));
							break;
						}
						case PinAreaTypes.Right:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Right"));
							break;
						}
						case PinAreaTypes.Left:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Left"));
							break;
						}
					}

					int arrCnt = __pane.SavedToolWindows.Length;
					CodeExpression[] tCodeArray = new CodeExpression[arrCnt];
					CodeExpression[] eCodeArray = new CodeExpression[arrCnt];
					for (int i = 0; i < arrCnt; i++)
					{
						ToolWindow t = __pane.SavedToolWindows[i];
						if (t != null)
						{
							tCodeArray[i] = new System.CodeDom.CodeVariableReferenceExpression(t.Name);
						}
						else
						{
							// A null entry becomes a reference to ToolWindow.Empty, which the
							// array Dock overload turns back into null.
							tCodeArray[i] = new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeTypeReferenceExpression("DataDynamics.SharpUI.Toolbars.ToolWindow"), "Empty");
						}
						switch (__pane.SavedEdges[i])
						{
							case Edges.Bottom:
							{
								eCodeArray[i] = new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Bottom");
								break;
							}
							case Edges.Top:
							{
								eCodeArray[i] = new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Top");
								break;
							}
							case Edges.Right:
							{
								eCodeArray[i] = new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Right");
								break;
							}
							case Edges.Left:
							{
								eCodeArray[i] = new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Left");
								break;
							}
						}
					}

					CodeArrayCreateExpression toolWindowArray = new CodeArrayCreateExpression(typeof(ToolWindow[]), tCodeArray);
					cc.Add(toolWindowArray);
					CodeArrayCreateExpression edgeArray = new CodeArrayCreateExpression(typeof(Edges), eCodeArray);
					cc.Add(edgeArray);
				}
				// no tabs
				else if (imp.RelativeAdd)
				{
					// Direction, then the two arrays, matching Dock(DockDirections, ToolWindow[],
					// Edges[]).
					switch (this.PinArea)
					{
						case PinAreaTypes.Bottom:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Bottom"));
							break;
						}
						case PinAreaTypes.Top:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Top"));
							break;
						}
						case PinAreaTypes.Right:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Right"));
							break;
						}
						case PinAreaTypes.Left:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Left"));
							break;
						}
					}
					// The same -1 filtering as ResolveDockLayout, so generated code and the
					// runtime layout list the same bases.
					int arrCnt = imp.PaneIDsRelative.Length;
					int cnt = 0;
					for (int i = 0; i < arrCnt; i++)
					{
						int z = imp.PaneIDsRelative[i];
						if (z != -1)
							++cnt;
					}

					CodeExpression[] tCodeArray = new CodeExpression[cnt];
					CodeExpression[] eCodeArray = new CodeExpression[cnt];
					int passesDone = 0;
					for (int i = 0; i < arrCnt; i++)
					{
						int z = imp.PaneIDsRelative[i];
						if (z != -1)
						{
							Pane p = m_uiToolbarManager.Panes.FindPaneByIdentity(z);
							ToolWindow t = null;
							if (p != null)
								t = p.SelectedToolWindow;
							if (t != null)
							{
								tCodeArray[passesDone] = new System.CodeDom.CodeVariableReferenceExpression(t.Name);
							}
							else
							{
								tCodeArray[passesDone] = new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeTypeReferenceExpression("DataDynamics.SharpUI.Toolbars.ToolWindow"), "Empty");
							}
							ToolbarGripStyle dock = imp.PaneRelativeLocations[i];
							switch (dock)
							{
								case ToolbarGripStyle.Bottom:
								case ToolbarGripStyle.Fill:
								{
									eCodeArray[passesDone] = new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Bottom");
									break;
								}
								case ToolbarGripStyle.Top:
								case ToolbarGripStyle.None:
								{
									eCodeArray[passesDone] = new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Top");
									break;
								}
								case ToolbarGripStyle.Right:
								case ToolbarGripStyle.Yes:
								{
									eCodeArray[passesDone] = new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Right");
									break;
								}
								case ToolbarGripStyle.Left:
								case ToolbarGripStyle.No:
								{
									eCodeArray[passesDone] = new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Left");
									break;
								}
							}
							++passesDone;
						}
					}

					CodeArrayCreateExpression toolWindowArray = new CodeArrayCreateExpression(typeof(ToolWindow[]), tCodeArray);
					cc.Add(toolWindowArray);
					CodeArrayCreateExpression edgeArray = new CodeArrayCreateExpression(typeof(Edges), eCodeArray);
					cc.Add(edgeArray);
				}
				// no base case
				else
				{
					// Without relative data, a single base is used: the first tool window of the
					// SplitPaneID pane, or none.
					ToolWindow baseTw = null;
					Pane baseToolWindowPane = m_uiToolbarManager.Panes.FindPaneByIdentity(imp.SplitPaneID);
					if ((baseToolWindowPane != null) && (baseToolWindowPane.ToolWindowCount > 0))
					{
						baseTw = baseToolWindowPane.ToolWindows[0];
						switch (this.PinArea)
						{
							case PinAreaTypes.Bottom:
							{
								cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Bottom"));
								break;
							}
							case PinAreaTypes.Top:
							{
								cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Top"));
								break;
							}
							case PinAreaTypes.Right:
							{
								cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Right"));
								break;
							}
							case PinAreaTypes.Left:
							{
								cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Left"));
								break;
							}
						}
						// With a base the arguments become direction, base and edge.
						cc.Add(new System.CodeDom.CodeVariableReferenceExpression(baseTw.Name));
					}
					else if (baseToolWindowPane == null)
					{
						// No pane with that ID: only Top and the edge are emitted, matching the
						// Dock overload without a base.
						cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Top"));
					}
					else
					{
						switch (this.PinArea)
						{
							case PinAreaTypes.Bottom:
							{
								cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Bottom"));
								break;
							}
							case PinAreaTypes.Top:
							{
								cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Top"));
								break;
							}
							case PinAreaTypes.Right:
							{
								cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Right"));
								break;
							}
							case PinAreaTypes.Left:
							{
								cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Left"));
								break;
							}
							case PinAreaTypes.None:
							{
								switch (imp.SplitMethod)
								{
									case ToolDragState.Left:
									case ToolDragState.No:
									{
										cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Left"));
										break;
									}
									case ToolDragState.Right:
									case ToolDragState.Yes:
									{
										cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Right"));
										break;
									}
									case ToolDragState.Top:
									case ToolDragState.None:
									{
										cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Top"));
										break;
									}
									case ToolDragState.Bottom:
									case ToolDragState.Fill:
									{
										cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.DockDirections.Bottom"));
										break;
									}
								}
								break;
							}
						}
					}
					// The edge is always last and uses the same SplitMethod pairing as
					// ResolveDockLayout.
					switch (imp.SplitMethod)
					{
						case ToolDragState.Left:
						case ToolDragState.No:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Left"));
							break;
						}
						case ToolDragState.Right:
						case ToolDragState.Yes:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Right"));
							break;
						}
						case ToolDragState.Top:
						case ToolDragState.None:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Top"));
							break;
						}
						case ToolDragState.Bottom:
						case ToolDragState.Fill:
						{
							cc.Add(new System.CodeDom.CodeSnippetExpression("DataDynamics.SharpUI.Toolbars.Edges.Bottom"));
							break;
						}
					}
				}
			}
			// The collection is copied into a plain array in order, so the arguments stay in the
			// order they were added.
			CodeExpression[] exps = new CodeExpression[cc.Count];
			int ccCnt = cc.Count;
			for (int i = 0; i < ccCnt; i++)
			{
				exps[i] = cc[i];
			}
			return exps;
		}

		/// <summary>
		/// Docks this ToolWindow to an edge without a base ToolWindow.
		/// </summary>
		/// <param name="direction"></param>
		/// <param name="edge"></param>
		public void Dock(DockDirections direction, Edges edge)
		{
			// Records a side-only placement and marks the layout dirty. Without a manager, or with
			// AutoRedraw off, the placement waits for a later ApplyLayout.
			__direction = direction;
			__edges = new Edges[] { edge };
			// no tool window
			__baseToolWindows = null;
			__tabbed = false;
			__rearrangeToolWindowInternals = true;
			if (m_uiToolbarManager != null && m_uiToolbarManager.AutoRedraw)
				ApplyLayout();
		}

		/// <summary>
		/// Docks this ToolWindow at an edge of another ToolWindow.
		/// </summary>
		/// <param name="direction"></param>
		/// <param name="toolWindow"></param>
		/// <param name="edge"></param>
		public void Dock(DockDirections direction, ToolWindow toolWindow, Edges edge)
		{
			// Wraps the single base and edge in one-element arrays for the array overload.
			Dock(direction, new ToolWindow[] { toolWindow }, new Edges[] { edge });
		}

		/// <summary>
		/// Docks this ToolWindow at the given edges of other ToolWindows.
		/// </summary>
		/// <param name="direction"></param>
		/// <param name="toolWindows"></param>
		/// <param name="edges"></param>
		public void Dock(DockDirections direction, ToolWindow[] toolWindows, Edges[] edges)
		{
			// toolWindows and edges must have the same length; their entries pair by index.
			if (edges.Length != toolWindows.Length)
				throw new System.ArgumentException("Dock method has invalid parameters");

			// Empty entries are replaced by null in the caller's own array, which is then kept by
			// reference along with edges. Later changes the caller makes to either array therefore
			// change this placement.
			for (int i = 0; i < toolWindows.Length; i++)
			{
				if ((toolWindows[i] != null) && toolWindows[i].IsEmpty)
					toolWindows[i] = null;
			}

			__direction = direction;
			__edges = edges;
			__baseToolWindows = toolWindows;
			__tabbed = false;
			__rearrangeToolWindowInternals = true;
			if (m_uiToolbarManager != null && m_uiToolbarManager.AutoRedraw)
				ApplyLayout();
		}

		/// <summary>
		/// Docks this ToolWindow at an edge of another ToolWindow, optionally as a tab.
		/// </summary>
		/// <param name="direction"></param>
		/// <param name="toolWindow"></param>
		/// <param name="edge"></param>
		/// <param name="tabbed"></param>
		public void Dock(DockDirections direction, ToolWindow toolWindow, Edges edge, bool tabbed)
		{
			// This overload can set a tab placement. With tabbed true, ApplyLayout puts this tool
			// window into toolWindow's pane, before it for Left or Top and after it otherwise.
			__direction = direction;
			__edges = new Edges[] { edge };
			__baseToolWindows = new ToolWindow[] { toolWindow };
			__tabbed = tabbed;
			__rearrangeToolWindowInternals = true;
			if (m_uiToolbarManager != null && m_uiToolbarManager.AutoRedraw)
				ApplyLayout();
		}

		/// <summary>
		/// Flags the stored placement for the next ApplyLayout without applying it now.
		/// </summary>
		internal void MarkLayoutDirty()
		{
			__rearrangeToolWindowInternals = true;
		}

		/// <summary>
		/// Applies the stored placement: it moves the tool window into a tab group or its own pane,
		/// docks it, and pushes sizes, pin and float state to the pane. A hidden tool window with
		/// no pane is only simulated, filling its hidden snapshot fields instead of creating a
		/// pane.
		/// </summary>
		internal void ApplyLayout()
		{
			if ((m_uiToolbarManager == null) || (!m_uiToolbarManager.AutoRedraw))
				return;
			// Refresh calls this freely, so it does nothing unless the placement is dirty.
			if (!__rearrangeToolWindowInternals)
				return;

			// True for a hidden tool window with no pane. The placement is then computed into
			// __pinArea, __paneState and __dockedImplied, so a later show lands there, and the
			// remembered pane identity is reset to -1.
			bool vlocalChange = ((!__visible) && (__pane == null));	// true if changing visibility
			if (vlocalChange)
			{
				__paneLoc_updatePaneIndexes = true;
				__paneIdentity = -1;
			}

			// The flag is cleared before the work, so a call that comes back in through the
			// Visible or Pane setters returns at once. The tab branch sets it again when it has to
			// wait.
			__rearrangeToolWindowInternals = false;

			// This tool window becomes the last in the manager's collection. Until another one is
			// laid out after it, ResolveDockLayout counts every other tab in its pane as a
			// possible base for it.
			m_uiToolbarManager.ToolWindows.MoveToEnd(this);
			// The tool window's own docked size. The no-base branch replaces it with the pane's
			// current size before it is pushed back.
			Size tmpDockedSize = __dockedSize;

			// Done once per hide, as __referencingBaseGUIData says. A tab whose base is itself
			// hidden takes over that base's own placement and stops being a tab. Otherwise a saved
			// tab placement is restored once its base is visible again.
			if ((__tabbed) && (__baseToolWindows[0] != null) && (__baseToolWindows[0].__pane == null))
			{
				if (__referencingBaseGUIData)
				{
					__referencingBaseGUIData = false;
					__direction = __baseToolWindows[0].__direction;
					__edges = __baseToolWindows[0].__edges;
					__baseToolWindows = __baseToolWindows[0].__baseToolWindows;
					__tabbed = false;
				}
			}
			else if ((__tabBaseToolWindows != null) && (__tabBaseToolWindows[0] != null) && (__tabBaseToolWindows[0].Visible) && (__referencingBaseGUIData))
			{
				__referencingBaseGUIData = false;
				__direction = __tabDirection;
				__edges = __tabEdges;
				__baseToolWindows = __tabBaseToolWindows;
				__tabbed = true;
			}

			if (__tabbed) // must go up from recursion
			{
				// If the base is missing or has no pane yet, the flag is set again and the method
				// returns, so the tab is placed on a later call once the base has a pane.
				if ((__baseToolWindows[0] == null) || (__baseToolWindows[0].__pane == null))
				{
					__rearrangeToolWindowInternals = true;
					return;
				}

				if (__pane != null)
					__pane.RemoveToolWindow(this);

				// Insert position: the base's own index for Left or Top, so this tab goes before
				// it, and one past it otherwise. Example: a base at tab 2 with edge Right gives 3,
				// which puts this tab right after the base.
				int i = 0;
				if ((__edges[0] == Edges.Left) || (__edges[0] == Edges.Top))
					i = __baseToolWindows[0].__pane.ToolWindows.IndexOf(__baseToolWindows[0]);
				else
					i = __baseToolWindows[0].__pane.ToolWindows.IndexOf(__baseToolWindows[0]) + 1;

				// The Pane setter adds the tool window to the base's pane, and Reposition then
				// moves it to the computed tab.
				this.Pane = __baseToolWindows[0].__pane;
				Reposition(i);
			}
			else
			{
				// Not a tab: a tool window with no pane gets a pooled pane, unless this is only a
				// simulation. One that shares a pane is split off into a new pooled pane through
				// the Pane setter, so docking moves only this tool window.
				if (__pane == null)
				{
					if (!vlocalChange)
					{
						Pane tempPane = m_uiToolbarManager.GetPooledPane();
						tempPane.ToolWindows.Add(this);
						m_uiToolbarManager.Panes.AddPaneInternal(tempPane);
					}
				}
				else if (__pane.ToolWindowCount > 1)
				{
					Pane tempPane = m_uiToolbarManager.GetPooledPane();

					m_uiToolbarManager.Panes.AddPaneInternal(tempPane);
					this.Pane = tempPane;
				}
				// if we are actually rearranging it for real
				// update to a new pane
				if (!vlocalChange)
				{
					__pane.PaneState = PaneStates.Docked;
				}
				else
				{
					// if we are just faking being visible, set the static
					//	 so we go back to the right place when we are made visible
					__paneState = PaneStates.Docked;
				}
				// set it to being docked exactly as we are the saved values
				if ((__baseToolWindows == null) || (__baseToolWindows.Length == 0))
				{
					// No base: the whole pane is pinned to the side in __direction. In a
					// simulation, the same side is stored together with the SplitMethod value that
					// ResolveDockLayout reads back as that edge: Top None, Right Yes, Bottom Fill,
					// Left No.
					switch (__direction)
					{
						case DockDirections.Top:
						{
							if (!vlocalChange)
								__pane.PinArea = PinAreaTypes.Top;
							else
							{
								__pinArea = PinAreaTypes.Top;
								__dockedImplied.SplitMethod = ToolDragState.None;
							}
							break;
						}
						case DockDirections.Right:
						{
							if (!vlocalChange)
								__pane.PinArea = PinAreaTypes.Right;
							else
							{
								__pinArea = PinAreaTypes.Right;
								__dockedImplied.SplitMethod = ToolDragState.Yes;
							}
							break;
						}
						case DockDirections.Bottom:
						{
							if (!vlocalChange)
								__pane.PinArea = PinAreaTypes.Bottom;
							else
							{
								__pinArea = PinAreaTypes.Bottom;
								__dockedImplied.SplitMethod = ToolDragState.Fill;
							}
							break;
						}
						case DockDirections.Left:
						{
							if (!vlocalChange)
								__pane.PinArea = PinAreaTypes.Left;
							else
							{
								__pinArea = PinAreaTypes.Left;
								__dockedImplied.SplitMethod = ToolDragState.No;
							}
							break;
						}
					}
					// Here the pane keeps its current docked size, which is pushed back unchanged
					// below.
					if (!vlocalChange)
						tmpDockedSize = __pane.DockedSize;
					else
						__dockedSizeImplied = this.__dockedSize;
				}
				else
				{
					// With bases, a pane pinned in a channel to a different side is first taken
					// out of that channel, and then PinAreaInternal sets the new side.
					switch (__direction)
					{
						case DockDirections.Top:
						{
							if (!vlocalChange && (__pane.Channel != null) && __pane.Channel.PinnedPanes.ContainsPane(__pane) && (__pane.PinArea != PinAreaTypes.Top))
								__pane.Channel.RemovePane(__pane);
							if (!vlocalChange)
								__pane.PinAreaInternal = PinAreaTypes.Top;
							else
								__pinArea = PinAreaTypes.Top;
							break;
						}
						case DockDirections.Right:
						{
							if (!vlocalChange && (__pane.Channel != null) && __pane.Channel.PinnedPanes.ContainsPane(__pane) && (__pane.PinArea != PinAreaTypes.Right))
								__pane.Channel.RemovePane(__pane);
							if (!vlocalChange)
								__pane.PinAreaInternal = PinAreaTypes.Right;
							else
								__pinArea = PinAreaTypes.Right;
							break;
						}
						case DockDirections.Bottom:
						{
							if (!vlocalChange && (__pane.Channel != null) && __pane.Channel.PinnedPanes.ContainsPane(__pane) && (__pane.PinArea != PinAreaTypes.Bottom))
								__pane.Channel.RemovePane(__pane);
							if (!vlocalChange)
								__pane.PinAreaInternal = PinAreaTypes.Bottom;
							else
								__pinArea = PinAreaTypes.Bottom;
							break;
						}
						case DockDirections.Left:
						{
							if (!vlocalChange && (__pane.Channel != null) && __pane.Channel.PinnedPanes.ContainsPane(__pane) && (__pane.PinArea != PinAreaTypes.Left))
								__pane.Channel.RemovePane(__pane);
							if (!vlocalChange)
								__pane.PinAreaInternal = PinAreaTypes.Left;
							else
								__pinArea = PinAreaTypes.Left;
							break;
						}
					}

					// nn and pp are built together: for each edge a grip style, and for each base
					// either its pane or null for no base.
					ArrayList nn = new ArrayList();		// receive nn of what directions the ToolWindows dock
					ArrayList pp = new ArrayList();		// receive pp of what panes the ToolWindows dock into

					int localSplitCnt = __edges.Length;
					for (int i = 0; i < localSplitCnt; i++)
					{
						switch (__edges[i])
						{
							case Edges.Right:
							{
								nn.Add(ToolbarGripStyle.Yes);
								break;
							}
							case Edges.Bottom:
							{
								nn.Add(ToolbarGripStyle.Fill);
								break;
							}
							case Edges.Left:
							{
								nn.Add(ToolbarGripStyle.No);
								break;
							}
							case Edges.Top:
							default:
							{
								nn.Add(ToolbarGripStyle.None);
								break;
							}
						}
						// A base with no pane drops the grip style just added and adds no pane, so
						// both lists keep the same length and their indexes still pair.
						if (__baseToolWindows[i] == null)
						{
							pp.Add(null);
						}
						else if (__baseToolWindows[i].__pane == null)
						{
							nn.RemoveAt(nn.Count - 1);
						}
						else
						{
							pp.Add(__baseToolWindows[i].__pane);
						}
					}

					// Example: edges Right and Top with bases A, which has a pane, and B, which is
					// hidden, give one grip style, Yes, and one pane, A's.
					ToolbarGripStyle[] dArr = new ToolbarGripStyle[nn.Count];
					Pane[] pArr = new Pane[pp.Count];
					localSplitCnt = nn.Count;
					for (int i = 0; i < localSplitCnt; i++)
					{
						pArr[i] = pp[i] as Pane;
						dArr[i] = (ToolbarGripStyle)nn[i];
					}

					if (!vlocalChange)
					{
						// __pane is passed by ref, so InsertPaneWithLocations can put a different
						// pane into the field.
						m_uiToolbarManager.InsertPaneWithLocations(ref __pane, pArr, dArr);
					}
					else				// otherwise, we don't need the object, we just want to know what it would have been
					{
						// Simulation: a throwaway Pane is docked with the same edges only to read
						// its SavedSplitData, then disposed.
						Pane tmpPane = new Pane();
						tmpPane.PaneManager = m_uiToolbarManager.PaneManager;
						Rectangle rct;
						m_uiToolbarManager.PaneManager.DockPaneWithEdges(tmpPane, pArr, dArr, false, out rct);
						__dockedImplied = tmpPane.SavedSplitData;
						tmpPane.Dispose();
					}
				}
			}

			// State is pushed to the pane: selection first, then, only if this is now the selected
			// tab, the docked size, floating size and float location.
			if (__pane != null)
			{
				if (__selectedToolWindow)
					__pane.SelectedToolWindow = this;
				if ((__pane.SelectedToolWindow == this))
				{
					__pane.DockedSize = tmpDockedSize;
					__pane.FloatingSize = __floatingSize;
					__pane.FloatLocation = __floatLocation;
					// A stored float request goes through the Floating setter, which moves the
					// tool window into a floating pane.
					if ((__floating) && (!__pane.Floating))
					{
						// The stored flag is taken once: a window docked again later stays docked.
						__floating = false;
						Floating = true;
					}
					else
					{
						// Otherwise the pin state is applied, and an unpinned pane that is not
						// active slides in at once without taking focus.
						__pane.Pinned = pinnedFlag;
						if ((!pinnedFlag) && (__pane != m_uiToolbarManager.PaneManager.ActivePane))
							Slide(SlideDirections.In, false);
					}
				}

				// A hidden tool window that ended up in a pane is taken out again through the
				// Visible setter, which snapshots its new place.
				if (!__visible)
				{
					Visible = __visible;
					return;
				}
				// Only the selected tab's hosted control is made visible here.
				if ((m_hostedControl != null) && (__selectedToolWindow))
					m_hostedControl.Visible = __visible;
			}
		}

		// restricts layout image data to bitmap types
		private sealed class ImageOnlyBinder : SerializationBinder
		{
			/// <summary>
			/// BinaryFormatter calls this for each type in the image data. Only Bitmap and
			/// Metafile, matched by full name, are allowed, and the assembly name is not checked.
			/// </summary>
			public override Type BindToType(string assemblyName, string typeName)
			{
				if (typeName == typeof(Bitmap).FullName)
					return typeof(Bitmap);
				if (typeName == typeof(Metafile).FullName)
					return typeof(Metafile);
				// Any other type throws here, so LoadLayoutBinary fails instead of creating an
				// object of that type.
				throw new SerializationException("Unexpected type in layout image data: " + typeName);
			}
		}
	}
}
