/*
 * Hosts toolbars, menus and status bars (bands), commands, tool windows and panes on a parent
 * control. It drives a BandLayoutManager for the dock areas and a PaneDockManager for the panes,
 * and creates both lazily once Parent is set. Many property setters reapply the ToolbarColorTable,
 * refresh layout only while autoRedraw is on, and add a UsageRecord to a difference log unless a
 * batch load is running. Layouts are saved and loaded in a tagged binary format or in XML, either
 * in full or as the logged differences only. A full load reconciles by name: items missing from
 * the layout are removed, existing ones updated and absent ones created by reflection. At design
 * time, items are added to or destroyed through the IDesignerHost, and designer selection is
 * mirrored into the dock and pane managers.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.ComponentModel.Design.Serialization;
	using System.Drawing;
	using System.Collections;
	using System.Reflection;
	using System.Windows.Forms;
	using System.Xml;
	using System.IO;
	using System.Drawing.Design;
	using System.Runtime.Serialization.Formatters.Binary;
	using System.Text;

	using DataDynamics.InternalClasses;

	/// <summary>
	/// UiToolbarManager is a drop-in replacement for the toolbars/menus a form would contian. 
	/// With UiToolbarManager one can create a modern looking GUI for their .NET application.
	/// </summary>
	[ToolboxBitmapAttribute(typeof(UiToolbarManager), "UiToolbarManager.ico"),
	LicenseProvider(typeof(DataDynamicsLicenseProvider)),
	Designer("DataDynamics.SharpUI.Toolbars.Design.TbmDesigner, SharpUI.Toolbars.Design", typeof(IDesigner)),
	RefreshProperties(RefreshProperties.All)]
	public sealed class UiToolbarManager : Component, IExtenderProvider
	{
		#region Binary layout tags
		/// <summary>
		/// Section markers, written as Int16 ahead of each block of the binary layout. The stream
		/// must begin with CBinaryLayoutTag; ReadBinaryLayout throws FileLoadException for any
		/// other first value.
		/// </summary>
		private const short CBinaryLayoutTag = 2587;
		private const short CChangeCollectionTag = 2583;
		private const short CPropertiesTag = 2576;
		private const short CCommandsTag = 2577;
		private const short CBandCollectionTag = 2578;
		private const short CToolWindowCollectionTag = 2580;
		/// <summary>
		/// Closes each section, and once more the whole layout. ReadBinaryLayout and
		/// LoadBinaryProperties loop until they read it, so no section or property tag may share
		/// its value.
		/// </summary>
		private const short CEndTag = 4095;

		/// <summary>
		/// Property tags inside the CPropertiesTag section, each followed by one value. The reader
		/// learns only from the tag whether a bool, Int32, double, ARGB int or serialized object
		/// follows, so a tag's value type must never change. Going by the code, CShowKeysFalseTag
		/// carries _displayTooltips.
		/// </summary>
		private const short CShowKeysTrueTag = 2;
		private const short CShowKeysFalseTag = 3;
		private const short CFillDockingRowTrueTag = 4;
		private const short CAdaptiveMenusTrueTag = 5;
		private const short CLargeIconsTrueTag = 6;
		private const short CShowFullMenusTrueTag = 7;
		private const short CEzMdiContainerTrueTag = 8;
		/// <summary>
		/// Going by WriteBinaryLayout and LoadBinaryProperties, CAllowClosetrueTag carries
		/// _allowAutoHide and CAllowQuickCustomizeTrueTag carries _allowExpandCollapse.
		/// </summary>
		private const short CAllowClosetrueTag = 9;
		private const short CAllowCustomizeTrueTag = 10;
		private const short CAllowQuickCustomizeTrueTag = 11;
		private const short CFullMenusDelayIntTag = 12;
		private const short CAdaptiveThresholdIntTag = 13;
		private const short CBorderStyleIntTag = 14;
		private const short CMenuAnimationIntTag = 15;
		/// <summary>
		/// LoadBinaryProperties maps this tag to windowContents, the field behind BandWindowDrag.
		/// </summary>
		private const short CBandDragIntTag = 16;
		private const short CPaneDragIntTag = 17;
		/// <summary>
		/// Color tags are followed by a 32-bit ARGB value. They are written only when the color
		/// differs from its system default, and LoadBinaryProperties first resets the colors to
		/// Empty, so an absent tag means the default.
		/// </summary>
		private const short CBackColorTag = 20;
		private const short CForeColorTag = 21;
		private const short CShadowColorTag = 22;
		/// <summary>
		/// Image tags are followed by a bool; the BinaryFormatter payload comes only when it is
		/// true.
		/// </summary>
		private const short CImageTag = 27;
		private const short CCustomizeImageListTag = 28;
		private const short CTextFontTag = 29;
		private const short CHighlightColorTag = 34;
		/// <summary>
		/// Tool window and EzMdi option tags. AlphaDockOpacity is written and read as a double; the
		/// others are bools or enums stored as Int32.
		/// </summary>
		private const short CTWOptionsAlphaDockColorTag = 35;
		private const short CTWOptionsAlphaDockOpacityTag = 36;
		private const short CTWOptionsEnableAlphaDockingTag = 37;
		private const short CTWOptionsEnableDockStickersTag = 38;
		private const short CTWOptionsSplitterTrackerTag = 39;
		private const short CTWOptionsTabsAllowTabReorderTag = 40;
		private const short CTWOptionsTabsIsTabAngledTag = 41;
		private const short CTWOptionsTabsPositionTag = 42;
		private const short CTWOptionsTabsShowIconsTag = 43;
		private const short CTWOptionsTabSStyleTag = 44;
		private const short CEzMdiOptionsOverflowTag = 45;
		private const short CEzMdiOptionsTabsAllowTabReorderTag = 46;
		private const short CEzMdiOptionsTabsIsTabAngledTag = 47;
		private const short CEzMdiOptionsTabsPositionTag = 48;
		private const short CEzMdiOptionsTabsShowIconsTag = 49;
		private const short CEzMdiOptionsTabsstyleTag = 50;
		#endregion

		#region UiToolbarManager Events
		/// <summary>
		/// Occurs when any tool of UiToolbarManager is clicked.
		/// </summary>
		[Description("Occurs when any tool of UiToolbarManager is clicked.")]
		public event ToolClickEventHandler ToolClick;

		/// <summary>
		/// Occurs when help is requested on the customize dialog.
		/// </summary>
		[Description("Occurs when help is requested on the customize dialog.")]
		public event CustomizationHelpEventHandler CustomizeHelp;

		/// <summary>
		/// Occurs when the customize tool menu is about to show.
		/// </summary>
		[Description("Occurs when the customize tool menu is about to show.")]
		public event BandEventHandler CustomizeMenuShow;

		/// <summary>
		/// Occurs when the customization dialog is about to show.
		/// </summary>
		[Description("Occurs when the customization dialog is about to show.")]
		public event CustomizeEventHandler CustomizeFormShow;

		/// <summary>
		/// Occurs when the customization dialog is hidden.
		/// </summary>
		[Description("Occurs when the customization dialog is hidden.")]
		public event EventHandler CustomizeFormHide;

		/// <summary>
		/// Occurs when the Toolbars list menu is about to show.
		/// </summary>
		[Description("Occurs when the Toolbars list menu is about to show.")]
		public event BandEventHandler ToolbarsListShow;

		/// <summary>
		/// Occurs when the reset button is clicked on the customize dialog.
		/// </summary>
		[Description("Occurs when the reset button is clicked on the customize dialog.")]
		public event EventHandler ResetClick;

		/// <summary>
		/// Occurs when the Large Icon check box is clicked on the customize dialog.
		/// </summary>
		[Description("Occurs when the Large Icon check box is clicked on the customize dialog.")]
		public event ToolbarManagerEventHandler LargeIconClick;

		/// <summary>
		/// Occurs when a multiple document interface (MDI) child form is activated or closed within an EzMdi application.
		/// </summary>
		[Description("Occurs when a multiple document interface (MDI) child form is activated or closed within an EzMdi application.")]
		public event EventHandler EzMdiChildActivate;

		/// <summary>
		/// Occurs when a Tool is created during user customization.
		/// </summary>
		[Description("Occurs when a Tool is created during user customization.")]
		public event CustomizeToolEventHandler CustomizeToolCreated;

		/// <summary>
		/// Designer-side notifications. SelectedTbmComponentChanged is raised from
		/// OnSelectionChanged with the selected component or null. TbmComponentChanged relays
		/// IComponentChangeService.ComponentChanged, which the Site setter wires to
		/// RaiseTbmComponentChanged.
		/// </summary>
		internal event TbmComponentEventHandler SelectedTbmComponentChanged;
		internal event ComponentChangedEventHandler TbmComponentChanged;
		#endregion

		/// <summary>
		/// Created in InitUIToolbarManager.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// The hosting control. While it is null, BandDockManager returns null, RefreshDockLayout
		/// returns at once and ReadBinaryLayout cannot run, because it suspends the parent's
		/// layout.
		/// </summary>
		private Control parent;
		private BandCollection bands;
		private CommandCollection commands;
		/// <summary>
		/// Image cache; Dispose clears it and drops the reference.
		/// </summary>
		private ImageCache imageManager;
		/// <summary>
		/// Created lazily by the BandDockManager getter. Code reads that property first, so the
		/// manager exists, and then uses this field directly.
		/// </summary>
		private BandLayoutManager dockManager;
		/// <summary>
		/// Created lazily by the PaneManager getter, even while there is no parent.
		/// </summary>
		private PaneDockManager paneManager;
		private CustomizeForm customizeForm;
		private Tool activeTool;
		private PaneCollection panes;
		private ToolWindowCollection toolWindows;
		/// <summary>
		/// Pool of PopupForm instances handed out by the PopupForm property. The slot of a disposed
		/// form is refilled in place rather than the list growing.
		/// </summary>
		private ArrayList popupForms = new ArrayList();
		/// <summary>
		/// Shadow forms: fsShdwTop backs ToolShadowRight (FFromLeft) and fsShdwBottom backs
		/// ToolShadowBottom (FFromTop). Both are recreated on demand when missing or disposed.
		/// </summary>
		private ShadowForm fsShdwTop;
		private ShadowForm fsShdwBottom;
		private Font popupFont;
		private Font textFont;
		private Color backColor;
		private Color foreColor;
		private Color shadowColor;
		/// <summary>
		/// Empty means "use the default": the HighlightColor getter then returns
		/// SystemColors.Highlight.
		/// </summary>
		private Color highlightColor = Color.Empty;
		private ToolbarColorTable colorManager;
		private Image image;
		/// <summary>
		/// Kept between uses of the image editor through LastImagePath and LastImageEditorBounds.
		/// </summary>
		private string lastClickPath;
		private System.Drawing.Rectangle lastImageBounds = System.Drawing.Rectangle.Empty;
		private ImageList customizeImages;
		private ToolPopupForm toolPopup;
		private AboutBoxForm about;

		/// <summary>
		/// EzMdi child forms listed by EzMdiChildren. Dispose disposes each form still alive and
		/// sets the list to null.
		/// </summary>
		internal ArrayList ezMdiChildForms = new ArrayList();
		/// <summary>
		/// Docks whose names EnsureDockAreas reuses for new dock areas. Each entry is removed as it
		/// is read.
		/// </summary>
		internal ArrayList pendingDocks = new ArrayList();
		internal ArrayList reserveList = new ArrayList();
		/// <summary>
		/// Forms the manager owns: the customize form, the tool popup, the shadows and the designer
		/// form. Customization scans it for an open ToolbarsDesignerForm, and Dispose disposes
		/// every Form in it.
		/// </summary>
		internal ArrayList popupOwnerList = new ArrayList();

		/// <summary>
		/// Persisted only in the XML layout; the binary format has no tag for it.
		/// </summary>
		private bool topBottomFull = true;
		/// <summary>
		/// Gates most layout refreshes. It is false from construction until AutoRedraw is set true
		/// or ResumeLayout is called.
		/// </summary>
		private bool autoRedraw = false;
		private bool _displayKeysTooltips = false;
		private bool _displayTooltips = true;
		private bool _ezMdiContainer = false;
		private bool mergeToolbars = true;
		private bool showPopupShadow = true;
		private bool fillDockingRow;
		/// <summary>
		/// HighlightColor and ShouldSerializeHighlightColor both depend on this style being
		/// OfficeXP.
		/// </summary>
		private ToolbarStyles toolbarStyle = ToolbarStyles.OfficeXP;
		private bool adaptiveMenus = true;
		/// <summary>
		/// The AdaptiveUIThreshold setter requires at least 1. Layout loads assign this field
		/// directly, without that check.
		/// </summary>
		private int adaptiveThreshold = 100;
		private CurrentModeTypes currentMode;
		/// <summary>
		/// In milliseconds. XML loading restores 1500 when the attribute is missing.
		/// </summary>
		private int fullMenusDelay = 1500;
		private bool largeIcons;
		private bool smoothIconColors = false;
		private MenuAnimationTypes menuAnimation;
		private bool showFullMenus = true;
		private WindowDragTypes windowContents;
		private WindowDragTypes paneWindowDrag;
		private bool _allowCustomize = true;
		private bool _allowAutoHide = true;
		private bool _allowExpandCollapse = true;
		private RightToLeft rightToLeft = RightToLeft.Inherit;
		private EzMdiStyle _mdistyle;
		private ToolWindowStyle _tws;
		private ToolTip toolbarTips;
		private IComponentChangeService csvc = null;
		private ISelectionService selsvc = null;
		/// <summary>
		/// Used as a set: the keys are the containers already wired, with null values.
		/// WireUpContainer uses it so no container is subscribed twice, and UnWireContainer so it
		/// only unsubscribes wired ones.
		/// </summary>
		private IDictionary watchedDictionary = new Hashtable();
		/// <summary>
		/// Pool of hidden panes for reuse. Created on first use by GetPooledPane or
		/// ReturnPaneToPool.
		/// </summary>
		private ArrayList panesToRemove;
		/// <summary>
		/// Log of usage differences, one UsageRecord per change passed to AddOrReplace. It is
		/// written or read alone when LayoutOptions.Differential is used.
		/// </summary>
		private UsageRecordCollection differenceEngine = new UsageRecordCollection();
		/// <summary>
		/// Starts true, so property changes made during construction and designer initialization
		/// are not logged; every Record method returns early while it is true. It is cleared when
		/// AutoRedraw is set true and at the end of a layout load.
		/// </summary>
		private bool fDoingBatchLoad = true;
		/// <summary>
		/// Makes Dispose and the container's Disposed callback act only once.
		/// </summary>
		private bool disposed = false;

		/// <summary>
		/// Constructs a new instance of UiToolbarManager.
		/// </summary>
		public UiToolbarManager()
		{
			// Only the public constructor checks the license; the internal one skips it.
			CheckLicense();
			// Going through the property with false only stores the flag; no layout is applied
			// yet.
			AutoRedraw = false;
			_mdistyle = new EzMdiStyle(this);
			_tws = new ToolWindowStyle(this);
			InitUIToolbarManager();
			// Theme state is initialized before the color table is built for this manager.
			VisualTheme.Initialize();
			this.colorManager = new ToolbarColorTable(this);
			backColor = SystemColors.Control;
			textFont = Control.DefaultFont;
			popupFont = SystemInformation.MenuFont;
			imageManager = new ImageCache();

			// SystemEvents is static, so this subscription keeps the instance reachable until
			// Dispose removes it.
			Microsoft.Win32.SystemEvents.UserPreferenceChanged += new Microsoft.Win32.UserPreferenceChangedEventHandler(OnUserPreferenceChanged);
		}

        /// <summary>
        /// Same setup as the public constructor minus the license check; the bool argument is not
        /// read.
        /// </summary>
        internal UiToolbarManager(bool b)
        {
            AutoRedraw = false;
            _mdistyle = new EzMdiStyle(this);
            _tws = new ToolWindowStyle(this);
            InitUIToolbarManager();
            VisualTheme.Initialize();
            colorManager = new ToolbarColorTable(this);
            backColor = SystemColors.Control;
            textFont = Control.DefaultFont;
            popupFont = SystemInformation.MenuFont;
            imageManager = new ImageCache();
            Microsoft.Win32.SystemEvents.UserPreferenceChanged += new Microsoft.Win32.UserPreferenceChangedEventHandler(OnUserPreferenceChanged);
        }
		
		private void CheckLicense()
		{
			// A null license ends the check without any prompt.
			var license = System.ComponentModel.LicenseManager.Validate(GetType(), this);
			if ((license == null))
			{
				return;
			}

			// An invalid key shows the evaluation form at most once per process, through the
			// static evaluationFormShown. The flag is set even in design mode, where no form is
			// shown, so a later runtime instance in the same process shows nothing either.
			if (!DataDynamicsLicenseProvider.ValidateLicense(license.LicenseKey))
			{
				if (evaluationFormShown)
				{
					return;
				}
				evaluationFormShown = true;
				if (System.ComponentModel.LicenseManager.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime)
				{
					DataDynamics.InternalClasses.ApplicationLicense.ShowEvaluationForm(DataDynamics.InternalClasses.ProductType.SharpUIToolbars);
				}
			}
		}

		/// <summary>
		/// Fires when SystemEvents.UserPreferenceChanged fires.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		internal void OnUserPreferenceChanged(object sender, Microsoft.Win32.UserPreferenceChangedEventArgs e)
		{
			// Runs on every system preference change. The theme is re-read and the colors are
			// rebuilt before any band is redrawn, so the repaint uses the new colors.
			VisualTheme.Initialize();
			colorManager.ApplyToolbarStyle(this);
			// Without a Parent there are no docks or panes to refresh yet.
			if(BandDockManager == null)
				return;
			// Unlike the property setters, this refresh is not gated by autoRedraw. It redraws the
			// bands, recomputes and arranges the docks, then updates the EzMdi state, the pane
			// channels, the pane layout and the EzMdi pane, in the same order the ToolbarStyle
			// setter uses.
			BandDockManager.RefreshBands();
			dockManager.RefreshLayout();
			dockManager.ArrangeDocks();
			PaneManager.RefreshEzMdiPaneState();
			paneManager.InvalidateChannels();
			paneManager.RefreshPaneLayout();
			paneManager.RefreshEzMdiPane();
		}

		/// <summary>
		/// Returns the Handled flag a handler set. With no subscribers it returns false, so the
		/// caller knows nobody took the click.
		/// </summary>
		internal bool RaiseToolClickForCommand(Command cmd, GeneratedByTypes gbt)
		{
			if (this.ToolClick != null)
			{
				ToolClickEventArgs e = new ToolClickEventArgs(cmd,gbt);
				this.ToolClick(this,e);
				return e.Handled;
			}
			return false;
		}


		/// <summary>
		/// Same contract as RaiseToolClickForCommand, with the Tool itself in the event args.
		/// </summary>
		internal bool RaiseToolClickForTool(Tool tool, GeneratedByTypes gbt)
		{
			if (this.ToolClick != null)
			{
				ToolClickEventArgs e = new ToolClickEventArgs(tool,gbt);
				this.ToolClick(this,e);
				return e.Handled;
			}
			return false;
		}

		/// <summary>
		/// The Raise methods that return bool all mean "go ahead": true with no subscribers, and
		/// false only when a handler set Cancel.
		/// </summary>
		internal bool RaiseCustomizeMenuShow(Band band)
		{
			if (this.CustomizeMenuShow != null)
			{
				BandEventArgs e = new BandEventArgs(band);
				this.CustomizeMenuShow(this,e);
				return !e.Cancel;
			}
			return true;
		}

		internal bool RaiseCustomizeFormShow()
		{
			if (this.CustomizeFormShow != null)
			{
				// Customization assigns customizeForm before raising this, so handlers get the
				// form that is about to show.
				CustomizeEventArgs e = new CustomizeEventArgs(customizeForm);
				this.CustomizeFormShow(this,e);
				return !e.Cancel;
			}
			return true;
		}

		internal void RaiseCustomizeFormHide()
		{
			this.CustomizeFormHide?.Invoke(this,EventArgs.Empty);
		}

		/// <summary>
		/// The caller builds the args; the result is true unless a handler cancels.
		/// </summary>
		internal bool RaiseCustomizeHelp(CustomizationHelpEventArgs e)
		{
			if (this.CustomizeHelp != null)
			{
				this.CustomizeHelp(this, e);
				return !e.Cancel;
			}
			return true;
		}

		internal void RaiseResetClick()
		{
			if(this.ResetClick != null)
			{
				this.ResetClick(this,EventArgs.Empty);
			}
		}

		internal void RaiseEzMdiChildActivate()
		{
			if(this.EzMdiChildActivate != null)
			{
				this.EzMdiChildActivate(this,EventArgs.Empty);
			}
		}

		internal void RaiseCustomizeToolCreated(Tool tool, Command command)
		{
			if(this.CustomizeToolCreated != null)
			{
				this.CustomizeToolCreated(this,new CustomizeToolEventArgs(tool, command));
			}
		}

		/// <summary>
		/// False only when a handler cancels the large-icon toggle.
		/// </summary>
		internal bool RaiseLargeIconClick()
		{
			if(this.LargeIconClick != null)
			{
				ToolbarManagerEventArgs e = new ToolbarManagerEventArgs();
				this.LargeIconClick(this,e);
				return !e.Cancel;
			}
			return true;
		}

		internal void RaiseSelectedTbmComponentChanged(System.ComponentModel.Component c)
		{
			if(this.SelectedTbmComponentChanged != null)
			{
				this.SelectedTbmComponentChanged(this, new TbmComponentEventArgs(c) );
			}
		}
		/// <summary>
		/// Forwards the designer's sender and args unchanged.
		/// </summary>
		internal void RaiseTbmComponentChanged(object sender, ComponentChangedEventArgs e)
		{
			if(this.TbmComponentChanged != null)
			{
				this.TbmComponentChanged( sender, e);
			}
		}
		/// <summary>
		/// False only when a handler cancels showing the toolbar list.
		/// </summary>
		internal bool RaiseToolbarsListShow(Band band)
		{
			if (this.ToolbarsListShow != null)
			{
				BandEventArgs e = new BandEventArgs(band);
				this.ToolbarsListShow(this,e);
				return !e.Cancel;
			}
			return true;
		}

		internal PopupForm PopupForm
		{
			get
			{
				// Walks the pool in order. The first dead slot is refilled with a new form, which
				// is returned; otherwise the first form whose Used is false is returned; if
				// neither exists, a new form is appended. Example: for [used, disposed, unused],
				// slot 1 is refilled and returned and slot 2 is not reached. The getter never sets
				// Used, so repeated calls return the same form until its Used becomes true.
				int c = this.popupForms.Count;
				for (int i=0; i<c; i++)
				{
					PopupForm f = this.popupForms[i] as PopupForm;
					if (f==null || f.IsDisposed || f.Disposing)
					{
						f = new PopupForm(this,this.Parent);
						this.popupForms[i]=f;
						return f;
					}
					else if (!f.Used)
					{
						return f;
					}
				}
				PopupForm pf = new PopupForm(this,this.Parent);
				this.popupForms.Add(pf);
				return pf;
			}
		}

		internal ShadowForm ToolShadowRight
		{
			get
			{
				// Recreated whenever missing or disposed. CreateControl makes the handle now, so
				// the shadow can be shown without delay. A shadow made here is not added to
				// popupOwnerList; Dispose reaches it through the field.
				if (this.fsShdwTop==null || this.fsShdwTop.IsDisposed || this.fsShdwTop.Disposing)
				{
					this.fsShdwTop = new ShadowForm();
					this.fsShdwTop.sfType = ToolbarOrientation.FFromLeft;
					this.fsShdwTop.CreateControl();
				}
				return this.fsShdwTop;
			}
		}

		internal ShadowForm ToolShadowBottom
		{
			get
			{
				// Same recreation rule as ToolShadowRight, with the shadow laid out FFromTop.
				if (this.fsShdwBottom==null || this.fsShdwBottom.IsDisposed || this.fsShdwBottom.Disposing)
				{
					this.fsShdwBottom = new ShadowForm();
					this.fsShdwBottom.sfType = ToolbarOrientation.FFromTop;
					this.fsShdwBottom.CreateControl();
				}
				return this.fsShdwBottom;
			}
		}

	    /// <summary>
	    /// True only while Customization shows the modal ToolbarsDesignerForm.
	    /// </summary>
	    internal bool DesignerShowing { get; set; }
		
		/// <summary>
		/// When true, the top and bottom Dock areas stretch from the left edge
		/// of the parent to the right edge of the parent; otherwise the left and right
		/// Docks stretch from top to bottom of the Parent.
		/// </summary>
		[DefaultValue(true),
		Category("Appearance"), Description("When true, the top and bottom Dock areas stretch from the left edge of the parent to the right edge of the parent; otherwise the left and right Docks stretch from top to bottom of the Parent")]
		internal bool TopBottomFull
		{
			get
			{
				return topBottomFull;
			}
			set
			{
				// Changes only on a different value, then reorders the docks. RefreshDockLayout
				// does nothing without a parent.
				if (topBottomFull != value)
				{
					topBottomFull = value;
					this.RefreshDockLayout();
				}
			}
		}

		/// <summary>
		/// A collection of all Band objects associated with UiToolbarManager
		/// </summary>
		[Category("Collections"), Description("A collection of all Band objects associated with UiToolbarManager"),
		Editor(typeof(ToolbarLayoutTypeEditor), typeof(UITypeEditor)),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		ReadOnly(true)]
		public BandCollection Bands 
		{ 
			get
			{
				// Created on first read, marked loaded and hooked to CollectionChanged. Dispose
				// unhooks and nulls it, so a later read builds a fresh, empty collection.
				if(this.bands == null)
				{
					bands = new BandCollection(this);
					bands.isLoaded = true;
					this.bands.CollectionChanged += new EventHandler(UiToolbarManager_CollectionChanged);
				}
				return bands;
			}
		}
		
		#region events, handlers
		/// <summary>
		/// The Control that is hosting UiToolbarManager.
		/// </summary>
		[Description("The Control that is hosting UiToolbarManager."),
		Localizable(true)]
		public Control Parent
		{
			get
			{
				return parent;
			}
			// Order matters here. AttachToContainer wires only a Form or Panel that has no Dock
			// child yet. SetContainer then wires the container, which is a no-op if it is already
			// wired, lays it out, hands it to both managers and raises Open on visible bands.
			// Setting null stores null, and SetContainer returns at once.
			set
			{
				this.parent = value;

				if (this.parent != null)
					this.AttachToContainer(this.parent);
				this.SetContainer( this.parent, true);
				// The Panes getter never returns null. Its first read builds the pane collection,
				// the pane manager's ClientPaneLayout and the client pane.
				if (this.Panes != null)
				{
					Panes.ParentControl = value;
				}
				if (PaneManager != null)
				{
					// The flag makes the PaneManager getter on the next line run InitializeHost
					// before HostControl is assigned.
					PaneManager.hostNotWired = true;
					PaneManager.HostControl = value;
				}
			}
		}

		/// <summary>
		/// Wired to the container's RightToLeftChanged and called by the RightToLeft setter. The
		/// bands are reset before the layout is recomputed and the pane docks refreshed. Nothing
		/// happens while there is no parent.
		/// </summary>
		private void ParentControlSizeChanged(object sender, EventArgs e)
		{
			if(this.BandDockManager != null)
			{
				this.dockManager.ResetBands();
				this.dockManager.RefreshLayout();
				this.paneManager.RefreshDockLayout();
			}
		}

		/// <summary>
		/// The container's Disposed event disposes the manager too, but only once.
		/// </summary>
		private void OnDisposed(object sender, EventArgs e)
		{
			if (!disposed)
			{
				this.Dispose();
			}
		}
		#endregion

		internal bool RightToLeftInternal
		{
			get
			{
				// Resolves Inherit against the parent. Own Inherit with parent Yes gives true; own
				// No gives false whatever the parent; Inherit with no parent gives false.
				if(rightToLeft == RightToLeft.Inherit)
				{
					return this.parent != null && this.parent.RightToLeft == RightToLeft.Yes;
				}
				else
				{
					return rightToLeft == RightToLeft.Yes;
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeRightToLeft()
		{
			// The designer persists only explicit values; Inherit is left out.
			return !(rightToLeft == RightToLeft.Inherit);
		}
		public RightToLeft RightToLeft
		{
			get
			{
				// With Inherit and a parent, the getter reports the parent's value; with no parent
				// it returns Inherit itself.
				if(this.parent != null && rightToLeft == RightToLeft.Inherit)
				{
					return parent.RightToLeft;
				}
				else
				{
					return rightToLeft;
				}
			}
			set
			{
				// The new value is applied at once only while autoRedraw is on; otherwise it waits
				// for the next layout pass.
				rightToLeft = value;
				if (autoRedraw)
				{
					ParentControlSizeChanged(null, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The tool that is currently active or focused.
		/// </summary>
		[Browsable(false),
		Description("The tool that is currently active or focused.")]
		public Tool ActiveTool
		{
			get
			{
				return activeTool;
			}
		}

		/// <summary>
		/// The tool window that is currently active or focused.
		/// </summary>
		[Browsable(false),
		Description("The tool window that is currently active or focused.")]
		public ToolWindow ActiveToolWindow
		{
			get
			{
				// Null when there is no pane manager or no active pane; otherwise the active
				// pane's selected window.
				if (paneManager != null)
				{
					Pane p = paneManager.ActivePane;
					if (p!=null)
					{
						return p.SelectedToolWindow;
					}
				}
				return null;
			}
			set
			{
				// A null value is ignored. The window's pane is made active, not a particular
				// window within that pane.
				if(paneManager != null && value != null)
				{
					paneManager.ActivePane = value.Pane;
				}
			}
		}

		// menus
		/// <summary>
		/// When true, partial menus are shown based on usage.
		/// When false, the entire menu is displayed.
		/// </summary>
		[Description("When true, partial menus are shown based on usage. When false, the entire menu is displayed."),
		Localizable(true), DefaultValue(true), 
		Category("Menus")]
		public bool AdaptiveMenus
		{
			get
			{
				return this.adaptiveMenus;
			}
			set
			{
				this.adaptiveMenus = value;

				// if AdaptiveMenus is false, then we need to force the menus to open full
				if (adaptiveMenus == false)
				{
					// Turning adaptive menus off forces FullMenu on every PopupMenu band. Turning
					// them on again leaves FullMenu as it is.
					int c = Bands.Count;
					for(int x = 0; x<c; ++x)
					{
						Band b = this.bands[x];
						if((b is PopupMenu) && !((PopupMenu)b).FullMenu)
						{
							((PopupMenu)b).FullMenu = true;
						}
					}
				}
				this.RecordPropertyChange("AdaptiveMenus", value, ToolbarFeature.Boolean);
			}
		}

		/// <summary>
		/// When AdaptiveMenus is true, this value is the initial value of all Tool objects' AdaptvieUICounter property.
		/// </summary>
		[Category("Menus"), Localizable(true), 
		DefaultValue(100),
		Description("When AdaptiveMenus is true, this value is the initial value of all Tool objects' AdaptvieUICounter property.")]
		public int AdaptiveUIThreshold
		{
			get
			{
				return this.adaptiveThreshold;
			}
			set
			{
				// Rejects 0 and negative values before anything is stored or logged.
				if (value < 1)
				{
					throw new ArgumentOutOfRangeException("new value must be a number greater than 0");
				}
				// The old value is kept so that only tools still at the old default are moved
				// along.
				int oldVal = this.adaptiveThreshold;
				this.adaptiveThreshold = value;
				RecordPropertyChange("AdaptiveUIThreshold", value, ToolbarFeature.Int);
				// Static and shared by every manager in the process; the most recent setter wins.
				adaptiveThresholdShared = value;
				if (bands != null)
				{
					int count = bands.Count;

					for(int x = 0; x<count; ++x)
					{
						Band b = bands[x];

						if (b.Tools == null)
						{
							continue;
						}
						int toolCount = b.Tools.Count;

						for(int y = 0; y<toolCount; ++y)
						{
							Tool t = b.Tools[y];
							// Counters already changed by usage are kept. Example: going from 100
							// to 50, a tool at 100 becomes 50 and a tool at 73 stays 73.
							if (t.AdaptiveUICounter == oldVal)
							{
								t.AdaptiveUICounter = this.adaptiveThreshold;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// The amount of time in milliseconds that a partial menu is displayed before the full menu is shown.
		/// Only used when ShowFullMenusAfterDelay is true and AdaptiveMenus is true.
		/// </summary>
		[Category("Menus"), Localizable(true),DefaultValue(1500),
		Description("The amount of time in milliseconds that a partial menu is displayed before the full menu is shown. Only used when ShowFullMenusAfterDelay is true and AdaptiveMenus is true.")]
		public int FullMenusDelay
		{
			get
			{
				return this.fullMenusDelay;
			}
			set
			{
				// Zero or negative throws before anything is logged; the logged value is the one
				// actually stored.
				if (value > 0)
					this.fullMenusDelay = value;
				else
					throw new ArgumentOutOfRangeException("value must be greater than 0");
				RecordPropertyChange("FullMenusDelay", this.fullMenusDelay, ToolbarFeature.Int);
			}
		}

		/// <summary>
		/// If true, partial menus are shown as full menus after FullMenuDelay time has elapsed.
		/// Only used when AdaptiveMenus is true.
		/// </summary>
		[Localizable(true), DefaultValue(true),
		Category("Menus"),
		Description("If true, partial menus are shown as full menus after FullMenuDelay time has elapsed. Only used when AdaptiveMenus is true.")]
		public bool ShowFullMenusAfterDelay
		{
			get
			{
				return this.showFullMenus;
			}
			set
			{
				this.showFullMenus = value;
				RecordPropertyChange("ShowFullMenusAfterDelay", value, ToolbarFeature.Boolean);
			}
		}

		/// <summary>
		/// Gets or sets if the Toolbar Images are smoothed (faded) when using ToolbarStyles.OfficeXP.
		/// </summary>
		[Category("Appearance"), Localizable(true), DefaultValue(false),
		Description("Gets or sets if the Toolbar Images are smoothed (faded) when using ToolbarStyles.OfficeXP.")]
		public bool SmoothIconColors
		{
			get
			{
				return this.smoothIconColors;
			}
			set
			{
				this.smoothIconColors = value;
				// Only the OfficeXP style is affected. ResetBands runs whenever docks exist, but
				// ApplyLayoutChanges does nothing unless autoRedraw is on.
				if (this.toolbarStyle == ToolbarStyles.OfficeXP && BandDockManager != null)
				{
					this.dockManager.ResetBands();
					this.ApplyLayoutChanges();
				}
				RecordPropertyChange("SmoothIconColors", value, ToolbarFeature.Boolean);
			}
		}

		/// <summary>
		/// Determines whether toolbar icons should be shown (in pixels) as 32x32 if true;
		/// 16x16 if false.
		/// </summary>
		[Category("Appearance"),  Localizable(true), DefaultValue(false),
		Description("Determines whether toolbar icons should be shown (in pixels) as 32x32 if true; 16x16 if false.")]
		public bool LargeIcons
		{
			get
			{
				return this.largeIcons;
			}
			set
			{
				// Same value: nothing is reset or logged.
				if(this.largeIcons != value)
				{
					this.largeIcons = value;
					if (BandDockManager != null)
					{
						this.dockManager.ResetBands();
						this.ApplyLayoutChanges();
					}
					RecordPropertyChange("LargeIcons", value, ToolbarFeature.Boolean);
				}
			}
		}

		// toolbars
		/// <summary>
		/// The mode in which UiToolbarManager should display itself and react to the user.
		/// </summary>
		[Browsable(false), DefaultValue(CurrentModeTypes.Normal),
		Description("The mode in which UiToolbarManager should display itself and react to the user.")]
		public CurrentModeTypes CurrentMode
		{
			get
			{
				return currentMode;
			}
			set
			{
				currentMode = value;

				// The cursor is switched only when there is a host; Help for WhatsThisHelp and
				// Default for any other mode.
				if(this.parent!=null)
				{
					if(currentMode == CurrentModeTypes.WhatsThisHelp)
						System.Windows.Forms.Cursor.Current = Cursors.Help;
					else
						System.Windows.Forms.Cursor.Current = Cursors.Default;
				}
			}
		}

		internal void NotifyToolClicked(Tool toolClicked)
		{
		}

		#region UiToolbar support objects

		/// <summary>
		/// The collection of Pane objects associated with UiToolbarManager.
		/// </summary>
		[Category("Collections"), Browsable(false), 
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		ReadOnly(true), Description("The collection of Pane objects associated with UiToolbarManager.")]
		internal PaneCollection Panes
		{
			get
			{
				if (this.panes == null)
				{
					// The first read wires the collection to the pane manager, installs a
					// ClientPaneLayout and creates the client pane. Other members treat index 0 as
					// that client pane: SubComponents and both layout loaders skip it, and
					// EzMdiPane searches it.
					this.panes = new PaneCollection(this.PaneManager);
					this.PaneManager.Layout = new ClientPaneLayout(this.PaneManager);
					this.PaneManager.ToolbarManager = this;
					this.PaneManager.Layout.CreateClientPane();
				}
				return this.panes;
			}
		}

		/// <summary>
		/// Drains the pane pool from the front. Each pane is taken off its parent control, closed
		/// in its layout if that layout still holds it, removed from the pool and then disposed. At
		/// design time its designer component is destroyed; any failure there is shown in a message
		/// box and the loop goes on with the next pane.
		/// </summary>
		internal void DisposePendingPanes()
		{
			if(panesToRemove == null)
			{
				return;
			}
			
			Pane p = null;
			while(panesToRemove.Count>0)
			{
				p = panesToRemove[0] as Pane;
				// The pane leaves its parent's Controls before Dispose, so the parent keeps no
				// disposed child.
				if(p.Parent!=null)
				{
					p.Parent.Controls.Remove(p);
				}
				if(p.Panes.ContainsPane(p))
				{
					p.Panes.ClosePane(p);
				}
				
				// Removed before Dispose, so the pool never holds a disposed pane after this step.
				panesToRemove.RemoveAt(0);
				
				p.Dispose();
				try
				{
					// DestroyDesignComponent acts only on sited panes.
					if(DesignTimeMode)
					{
						DestroyDesignComponent(p);
					}
				}
				catch (Exception e)
				{
					MessageBox.Show(e.ToString());
				}
				p = null;
			}
		}

		/// <summary>
		/// Reuses the oldest pooled pane, or makes a new one when the pool is empty or that pane is
		/// already disposed.
		/// </summary>
		internal Pane GetPooledPane()
		{
			if(panesToRemove == null)
			{
				panesToRemove = new ArrayList();
			}
			Pane pane = null;
			if(panesToRemove.Count>0)
			{
				pane = panesToRemove[0] as Pane;
				panesToRemove.RemoveAt(0);
			}
			// A disposed pane taken from the pool is dropped, not put back.
			if(pane == null || pane.Disposing || pane.IsDisposed)
			{
				pane = new Pane();
			}
			// At design time an unsited pane joins the designer container, which picks its name
			// because the name passed is empty.
			if(DesignTimeMode && pane.Site == null)
			{
				AddDesignComponent(pane, "");
			}
			// Every pane handed out is parented to the host, bound to the pane manager and its
			// layout, and shown.
			pane.Parent = Parent;
			pane.PaneManager = this.PaneManager;
			pane.Panes = PaneManager.Layout;	
			pane.Show();
			return pane;
		}

		/// <summary>
		/// Pooled panes stay parented and bound to the manager, only hidden. The pool is first-in,
		/// first-out: return A then B, and GetPooledPane yields A first.
		/// </summary>
		internal void ReturnPaneToPool(Pane pane)
		{
			if(panesToRemove == null)
			{
				panesToRemove = new ArrayList();
			}
			panesToRemove.Add(pane);
			pane.Parent = Parent;
			pane.PaneManager = this.PaneManager;
			pane.Panes = PaneManager.Layout;	
			pane.Hide();
		}

		/// <summary>
		/// The collection of ToolWindow objects associated with UiToolbarManager.
		/// </summary>
		[Category("Collections"), ReadOnly(true), 
		Description("The collection of ToolWindow objects associated with UiToolbarManager."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Browsable(true)]
		public ToolWindowCollection ToolWindows
		{
			get
			{
				// Created on first read, with a back-reference to this manager.
				if( this.toolWindows == null )
				{
					this.toolWindows = new ToolWindowCollection();
					this.toolWindows.UiToolbarManager = this;
				}
				return this.toolWindows;
			}
		}

		/// <summary>
		/// The collection of Command objects associated with UiToolbarManager.
		/// </summary>
		[Category("Collections"), ReadOnly(true),
		Editor(typeof(ToolbarLayoutTypeEditor), typeof(UITypeEditor)),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Description("The collection of Command objects associated with UiToolbarManager.")]
		public CommandCollection Commands
		{
			
			get
			{
				// Created on first read, and hooked to COmmands_Changed.
				if( commands == null)
				{
					commands = new CommandCollection(this);
					commands.CollectionChanged += new EventHandler(COmmands_Changed);
				}
				return commands;
			}
		}

		internal ImageCache ImageManager
		{
			get
			{
				return imageManager;
			}
		}

		/// <summary>
		/// All components owned by UiToolbarManager: commands, bands, dock areas, panes and tool windows.
		/// </summary>
		[Browsable(false)]
		public ArrayList SubComponents
		{
			get
			{
				// Builds a new list on every read, in this order: commands, bands, live docks,
				// panes from index 1 (the client pane is left out), tool windows, then the pane
				// manager's dock controls. It needs a Parent, because BandDockManager is null
				// without one.
				ArrayList list = new ArrayList();
				int count = Commands.Count;
				for(int i = 0; i < count; i++)
				{
					list.Add(commands[i]);
				}
				count = Bands.Count;
				for(int i = 0; i < count; i++)
				{
					list.Add(bands[i]);
				}
				// Docks that are disposed or being disposed are left out.
				count = BandDockManager.Count;
				for(int i = 0; i < count; i++)
				{
					Dock dock = dockManager[i];
					if(dock != null && !dock.IsDisposed && !dock.Disposing)
					{
						list.Add(dock);
					}
				}
				count = Panes.PaneCount;
				// Starts at 1 so that the client pane at index 0 is not listed.
				for(int i = 1; i < count; i++)
				{
					list.Add(panes[i]);
				}
				count = ToolWindows.Count;
				for(int i = 0; i < count; i++)
				{
					list.Add(toolWindows[i]);
				}
				// The Panes read above guarantees that paneManager exists here.
				list.AddRange(paneManager.DockControls);
				return list;
			}
		}

		/// <summary>
		/// Redraws the bands when automatic redrawing is enabled.
		/// </summary>
		public void Refresh()
		{
			// Does nothing while redraw is suspended or there is no host. It only redraws bands;
			// it does not recompute dock layout.
			if(autoRedraw && BandDockManager != null)
			{
				BandDockManager.RefreshBands();
			}
		}

		/// <summary>
		/// Does nothing without a pane manager. The new pane is bound to it first; the bounds the
		/// docking call computes are discarded.
		/// </summary>
		internal void InsertPaneWithLocations(ref Pane paneNew, Pane[] panes, ToolbarGripStyle[] rlLocations)
		{
			if(paneManager != null)
			{
				if(paneNew != null)
				{
					paneNew.PaneManager = paneManager;
				}
				System.Drawing.Rectangle bounds;
				// paneNew is passed by value here, so the caller's variable keeps the same pane.
				paneManager.DockPaneWithEdges(paneNew, panes, rlLocations, true, out bounds);
			}
		}

		/// <summary>
		/// Same preconditions as InsertPaneWithLocations.
		/// </summary>
		internal void SplitPaneWithMarker(ref Pane paneNew, Pane paneSplit, ToolDragState smPane)
		{
			if(paneManager != null)
			{
				if(paneNew != null)
				{
					paneNew.PaneManager = paneManager;
				}
				System.Drawing.Rectangle bounds;
				// Passed by ref, so if the docking call replaces the pane, the caller's variable
				// follows.
				paneManager.DockPaneToSide(ref paneNew, paneSplit, smPane, true, out bounds);
			}
		}

		/// <summary>
		/// The collection of images used by Tool customization.
		/// </summary>
		[Category("Collections"), ReadOnly (true), 
		TypeConverter("DataDynamics.SharpUI.Toolbars.Design.CustomizeImageListConverter, SharpUI.Toolbars.Design"),
		DesignerSerializationVisibility (DesignerSerializationVisibility.Content ),
		Localizable(true),
		Description("The collection of images used by Tool customization.")]
		public ImageList CustomizeImages
		{
			get
			{
				// Starts as an empty 16x16 list from InitUIToolbarManager. An XML load replaces
				// the instance; a binary load refills the existing one.
				return customizeImages;
			}
		}
		#endregion

		/// <summary>
		/// Whether to show shortcut keys in the tooltips.
		/// </summary>
		[Category("Appearance"),
		Description("Whether to show shortcut keys in the tooltips."),
		DefaultValue(false),
		Localizable(true)]
		public bool DisplayKeysInTooltips
		{
			get
			{
				return _displayKeysTooltips;
			}
			set
			{
				// SetToolTipText appends the shortcut only when both this and DisplayTooltips are
				// true.
				this._displayKeysTooltips = value;
				this.RecordPropertyChange("DisplayKeysInTooltips", value, ToolbarFeature.Boolean);
			}
		}
			
		/// <summary>
		/// Whether to show tooltips on toolbars.
		/// </summary>
		[Category("Appearance"),
		Description("Whether to show tooltips on toolbars."),
		DefaultValue(true),
		Localizable(true)]
		public bool DisplayTooltips
		{
			get
			{
				return _displayTooltips;
			}
			set
			{
				// When false, SetToolTipText leaves every tooltip untouched.
				this._displayTooltips = value;
				this.RecordPropertyChange("DisplayTooltips", value, ToolbarFeature.Boolean);
			}
		}

		/// <summary>
		/// Display Mdi Child forms with a Tab Strip.
		/// </summary>
		[Category("Appearance"),  
		Description("Display Mdi Child forms with a Tab Strip."), 
		DefaultValue(false),
		Localizable(true)]
		public bool EzMdiContainer
		{
			get
			{
				return _ezMdiContainer;
			}
			set
			{
				// Only a real change applies the layout, and only while autoRedraw is on.
				// ActiveEzMdiChild and EzMdiPane return null while this is false.
				if (_ezMdiContainer != value)
				{
					_ezMdiContainer = value;
					if (this.autoRedraw)
					{
						this.ApplyLayoutChanges();
					}
					this.RecordPropertyChange("EzMdiContainer", value, ToolbarFeature.Boolean);
				}
			}
		}

		/// <summary>
		/// Determines whether to show Form Icons in the EzMdi Tab Strip.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool EzMdiIcons
		{
			get
			{
				// An alias for EzMdiOptions.Tabs.ShowIcons. It is hidden from designer
				// serialization, so the value is written once, through EzMdiOptions.
				return this.EzMdiOptions.Tabs.ShowIcons;
			}
			set
			{
				this.EzMdiOptions.Tabs.ShowIcons = value;
			}
		}

		/// <summary>
		/// Gets or sets whether the Toolbars on a child form are shown on the Parent Mdi form.
		/// </summary>
		[Category("Appearance"), Localizable(true), DefaultValue(true), 
		Description("Gets or sets whether the Toolbars on a child form are shown on the Parent Mdi form.")]
		public bool MergeToolbars
		{
			get
			{
				return mergeToolbars;
			}
			set
			{
				// Neither logged nor written to layouts; only redraws when autoRedraw is on.
				mergeToolbars = value;
				if (autoRedraw)
				{
					this.Refresh();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether Popup Menus will show a shadow around them.  Setting to false will improve display performance.
		/// </summary>
		[Category("Appearance"), Localizable(true), DefaultValue(true), 
		Description("Gets or sets whether Popup Menus will show a shadow around them.  Setting to false will improve display performance.")]
		public bool ShowPopupShadow
		{
			get
			{
				return showPopupShadow;
			}
			set
			{
				// Only stored; not logged, written to layouts or redrawn.
				showPopupShadow = value;
			}
		}

		#region EzMdi Support Fields.

		/// <summary>
		/// Gets the child Form showing on the EzMdi Client
		/// </summary>
		[Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Description("Gets the child Form showing on the EzMdi Client")]
		public Form ActiveEzMdiChild
		{
			get
			{
				// Null outside EzMdi mode, when there is no tabbed pane, or when the selected tool
				// window hosts something other than a Form.
				if(_ezMdiContainer)
				{
					TabbedPane mdipane = this.EzMdiPane;
					if(mdipane != null)
					{
						ToolWindow tw = this.EzMdiPane.SelectedToolWindow;
						if(tw != null && tw.HostedControl != null && tw.HostedControl is Form)
						{
							return ( tw.HostedControl as Form );
						}
					}
				}
				return null;
			}
		}/*END:ActiveEzMdiChild*/


		/// <summary>
		/// Gets an array of all Forms in EzMdi.
		/// </summary>
		[Browsable(false), 
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Description("Gets an array of all Forms in EzMdi.")]
		public Form[] EzMdiChildren
		{
			get
			{
				// Null only after Dispose has dropped the list. The result is a snapshot array; an
				// entry that is not a Form comes out as null.
				if( ezMdiChildForms == null)
				{
					return null;
				}
				int count = ezMdiChildForms.Count;
				// The cast to uint only sizes the array; count is never negative.
				Form[] chList = new Form[(uint)count];

				for(int x = 0; x<count; ++x)
				{
					chList[x] = this.ezMdiChildForms[x] as Form;
				}
				return chList;
			}
		}/*END:EzMdiChildren*/


		/// <summary>
		/// If an EzMdi pane exists, this property returns it.
		/// </summary>
		internal TabbedPane EzMdiPane
		{
			get
			{
				// Looks only at the client pane's direct children and returns the first
				// TabbedPane; it does not search deeper.
				if( _ezMdiContainer && Panes != null)
				{
					Pane defPane = panes[0];

					if(defPane != null)
					{
						int count = defPane.Controls.Count;
						Control c;

						// Examines controls in order, so the first TabbedPane wins.
						for(int x = 0; x<count; ++x)
						{
							c = defPane.Controls[x];
							if(c is TabbedPane)
							{
								return ( c as TabbedPane);
							}
						}
					}
				}
				return null;
			}//get
		}//property
		#endregion

		#region Loading and Saving layouts

		#region String overloaded wrappers.

		/// <summary>
		/// Loads the layout into UiToolbarManager from a file.
		/// </summary>
		/// <param name="filename">The full name of the file that the layout is stored in.</param>
		/// <param name="format">Either Xml or Binary.  This must match the format that the layout is saved in.</param>
		public void LoadLayout(string filename, FileFormat format)
		{
			// Tools only; commands load only when the options ask for them.
			LoadLayout(filename, format, LayoutOptions.Tools);
		}/*END: UiToolbarManager.LoadLayout*/


		/// <summary>
		/// Loads the layout into UiToolbarManager from a file.
		/// </summary>
		/// <param name="filename">The full name of the file that the layout is stored in.</param>
		/// <param name="format">Either Xml or Binary.  This must match the format that the layout is saved in.</param>
		/// <param name="options">
		/// Specifies what will be loaded into UiToolbarManager - from the layout.  This can be a bitwise combination 
		/// of LayoutOptions.Commands and LayoutOptions.Tools.  Example:  	UiToolbarManager1.LoadLayout( @"c:\UiToolbarManagerLayout.UiToolbarManager1", FileFormat.Binary, LayoutOptions.Tools | LayoutOptions.Commands);
		/// </param>
		public void LoadLayout(string filename, FileFormat format, LayoutOptions options)
		{
			// first we open the file
			if(!File.Exists(filename))
				throw new FileNotFoundException("\"" + filename + "\" does not exist");

			// Throws FileNotFoundException above when the file is missing, before any state
			// changes.
			FileStream fs = File.OpenRead(filename);

			// read it into a memory stream since we can't guarentee the given Stream
			// will support Seek.
			byte[] bits = new byte[(uint)fs.Length];

			// The whole file is read into memory, so the Stream overload gets a seekable
			// MemoryStream.
			fs.Read(bits, 0, (int)fs.Length);
			MemoryStream ms = new MemoryStream(bits);
			
			// The format must be the one the file was saved in; there is no detection.
			LoadLayout(ms, format, options);
			// The memory stream is closed before the file stream.
			ms.Close();
			fs.Close();
		}/*END:LoadLayout*/
		#endregion


		#region Stream overload wrappers.
		/// <summary>
		/// Loads the layout into UiToolbarManager from a System.IO.Stream.
		/// </summary>
		/// <param name="stream">The Stream that the layout is stored in.</param>
		/// <param name="format">Either Xml or Binary.  This must match the format that the layout is saved in.</param>
 		public void LoadLayout(Stream stream, FileFormat format)
		{
			// Tools only, as with the file overload.
			LoadLayout(stream, format, LayoutOptions.Tools);
		}


		/// <summary>
		/// Loads the layout into UiToolbarManager from a file.
		/// </summary>
		/// <param name="stream">The Stream that the layout is stored in.</param>
		/// <param name="format">Either Xml or Binary.  This must match the format that the layout is saved in.</param>
		/// <param name="options">
		/// Specifies what will be loaded into UiToolbarManager - from the layout.  This can be a bitwise combination 
		/// of LayoutOptions.Commands and LayoutOptions.Tools.
		/// Example:  	
		/// UiToolbarManager1.LoadLayout(FileFormat.Binary, LayoutOptions.Tools | LayoutOptions.Commands);
		/// </param>
		public void LoadLayout(Stream stream, FileFormat format, LayoutOptions options)
		{
			// A format value other than Binary or Xml loads nothing and raises no error.
			if(format == FileFormat.Binary)
			{
				//
				// Binary Stream.
				//
				BinaryReader reader = null;
				try
				{
					// Unicode matches the writer in SaveLayout, so strings read back intact. An
					// ArgumentException here, such as for an unreadable stream, becomes
					// FileLoadException.
					reader = new BinaryReader(stream, Encoding.Unicode);
				}
				catch(ArgumentException)
				{
					throw new System.IO.FileLoadException("Invalid Layout format");
				}

				ReadBinaryLayout(reader, options);
				// Closing the BinaryReader also closes the caller's stream.
				reader.Close();
			}
			else if(format == FileFormat.Xml)
			{
				//
				// Xml Stream.
				//
				XmlTextReader treader = null;
				try
				{
					// Malformed XML surfaces later, in ReadXmlLayout, which also converts it to
					// FileLoadException.
					treader = new XmlTextReader(stream);
				}
				catch(XmlException )
				{
					throw new System.IO.FileLoadException("Invalid Layout format");
				}

				// After a full load, ReadXmlLayout closes the reader itself.
				ReadXmlLayout(treader, options);
			}
		}/*END: UiToolbarManager.LoadLayout*/
		#endregion
		
		

		#region SaveLayout wrappers.

        public void SaveLayout(string filename)
        {
            // The filename overloads default to Xml with Tools.
            SaveLayout(filename, FileFormat.Xml, LayoutOptions.Tools);
        }

        /// <summary>
		/// Saves the layout in UiToolbarManager to a file in Xml format.
		/// </summary>
		/// <param name="filename">The filename to store the layout in.</param>
		/// <param name="options">
		/// Specifies what will be saved from UiToolbarManager.  This can be a bitwise combination 
		/// of LayoutOptions.Commands and LayoutOptions.Tools.
		/// Example:  	
		/// UiToolbarManager1.SaveLayout(@"c:\UiToolbarManagerLayout.tlm", LayoutOptions.Tools);
		/// </param>
		public void SaveLayout(string filename, LayoutOptions options)
		{
			
			// Always Xml for this overload.
			SaveLayout(filename,FileFormat.Xml,options);
		}/*END: SaveLayout*/


		/// <summary>
		/// Saves the layout in UiToolbarManager to a file.
		/// </summary>
		/// <param name="filename">The filename to store the layout in.</param>
		/// <param name="format">The format to use.</param>
		public void SaveLayout(string filename, FileFormat format)
		{
			// Tools only; commands are saved only when the options include them.
			SaveLayout(filename, format, LayoutOptions.Tools);
		}/*END: UiToolbarManager.SaveLayout*/

		/// <summary>
		/// Saves the layout in UiToolbarManager to a file.
		/// </summary>
		/// <param name="filename">The filename to store the layout in.</param>
		/// <param name="format">The format to use.</param>
		/// <param name="options">
		/// Specifies what will be saved from UiToolbarManager.  This can be a bitwise combination 
		/// of LayoutOptions.Commands and LayoutOptions.Tools.
		/// Example:  	
		/// UiToolbarManager1.SaveLayout( ExistingFile.UiToolbarManager1, FileFormat.Binary, LayoutOptions.Tools);
		/// </param>
		public void SaveLayout(string filename, FileFormat format, LayoutOptions options)
		{
			// save it to memory first, for two reasons...
			// 
			// 1. We might be saving directly to an IsolatedStorageFileStream which does
			// not support Position = 0.  So we must save it to memory first.
			MemoryStream ms = new MemoryStream();
			// The whole layout is built in memory first, so a failure while building it leaves an
			// existing file untouched.
			SaveLayout(ms, format, options);

			// 2. We might receive a Locked or Full IO exception even if our attempts to open the stream
			// are proper, so we save it to memory so we don't accidentally overwrite existing
			// data
			FileStream fs = null;
			
			// File.Create truncates the target. An IOException while writing reaches the caller,
			// as it does from the Stream overloads.
			try 
			{
				fs = File.Create(filename);

				// WriteTo copies the whole buffer whatever Position is. That matters because
				// binary saving rewinds to 0 while XML saving leaves the position at the end.
				ms.WriteTo(fs);
			}
			finally
			{
				if(fs != null)
					fs.Close();
				if(ms != null)
					ms.Close();
			}		
		}		
		#endregion

		
		#region Stream Wrappers.

		/// <summary>
		/// Saves the layout in UiToolbarManager to a Stream in binary format.
		/// </summary>
		/// <param name="stream">The Stream to store the layout in.</param>
		public void SaveLayout(Stream stream)
		{
			// The Stream overloads default to Binary, unlike the filename overloads, which default
			// to Xml.
			SaveLayout(stream, FileFormat.Binary, LayoutOptions.Tools);
		}/*END: UiToolbarManager.SaveLayout*/


		/// <summary>
		/// Saves the layout in UiToolbarManager to a Stream in binary format.
		/// </summary>
		/// <param name="stream">The filename to store the layout in.</param>
		/// <param name="options">
		/// Specifies what will be saved from UiToolbarManager.  This can be a bitwise combination 
		/// of LayoutOptions.Commands and LayoutOptions.Tools.
		/// Example:  	
		/// UiToolbarManager1.SaveLayout(ExistingStream, LayoutOptions.Tools);
		/// </param>
		public void SaveLayout(Stream stream, LayoutOptions options)
		{
			// Binary for this overload.
			SaveLayout(stream, FileFormat.Binary, options);
		}/*END: UiToolbarManager.SaveLayout*/


		/// <summary>
		/// Saves the layout in UiToolbarManager to a Stream.
		/// </summary>
		/// <param name="stream">The filename to store the layout in.</param>
		/// <param name="format">The format to use.</param>
		public void SaveLayout(Stream stream, FileFormat format)
		{
			// Tools only.
			SaveLayout(stream, format, LayoutOptions.Tools);
		}

		/// <summary>
		/// Saves the layout in UiToolbarManager to a Stream.
		/// </summary>
		/// <param name="stream">The filename to store the layout in.</param>
		/// <param name="format">The format to use.</param>
		/// <param name="options">
		/// Specifies what will be saved from UiToolbarManager.  This can be a bitwise combination 
		/// of LayoutOptions.Commands and LayoutOptions.Tools.  Example:  	UiToolbarManager1.SaveLayout(@ExistingStream, FileFormat.Binary, LayoutOptions.Tools);
		/// </param>
		public void SaveLayout(Stream stream, FileFormat format, LayoutOptions options)
		{
			if(format == FileFormat.Binary)
			{
				// The writer is not closed, so the caller's stream stays open.
				BinaryWriter writer = new BinaryWriter(stream, Encoding.Unicode);
				WriteBinaryLayout(writer, options);
				// Rewinds so the caller can read the layout straight back; the stream must
				// therefore support seeking.
				stream.Seek(0, SeekOrigin.Begin);
			}
			else if(format == FileFormat.Xml)
			{
				// WriteXmlLayout builds the whole document before anything reaches the stream.
				XmlDocument xmlDocument = new XmlDocument();
				WriteXmlLayout(xmlDocument, options);
				xmlDocument.Save(stream);
			}
		}
		#endregion

		#region Save/LoadBinary

		/// <summary>
		/// Layout: header; then either the difference section alone, or the properties section
		/// (Tools), the commands section (Commands), the bands section with its tools and the tool
		/// windows section (Tools); then a final CEndTag.
		/// </summary>
		internal void WriteBinaryLayout(BinaryWriter binWriter, LayoutOptions options)
		{
			bool saveCommands = (options & LayoutOptions.Commands) != 0;
			bool saveTools = (options & LayoutOptions.Tools) != 0;
			bool saveDifference = (options & LayoutOptions.Differential) != 0;

			// start with our header
			binWriter.Write(CBinaryLayoutTag);

			// Differential excludes everything else. The single CEndTag written here also ends the
			// reader's section loop, which reads it as its first tag.
			if(saveDifference)
			{
				binWriter.Write(CChangeCollectionTag);
				differenceEngine.WriteBinary(binWriter);

				binWriter.Write(CEndTag);
				return;
			}

			// next, write to the properties tag if we're saving tools
			int elementCount = 0;
			// With no option bits set, only the header and footer are written.
			if(saveTools)
			{
				binWriter.Write(CPropertiesTag);
	
				// write out the bools
				
				binWriter.Write(CShowKeysTrueTag);
				// Each value follows its tag. LoadBinaryProperties dispatches by tag, so the order
				// of these pairs is free, but each value's type must match its tag's case.
				binWriter.Write(_displayKeysTooltips);

				binWriter.Write(CShowKeysFalseTag);
				binWriter.Write(_displayTooltips);

				binWriter.Write(CFillDockingRowTrueTag);
				binWriter.Write(fillDockingRow);

				binWriter.Write(CAdaptiveMenusTrueTag);
				binWriter.Write(adaptiveMenus);

				binWriter.Write(CLargeIconsTrueTag);
				binWriter.Write(largeIcons);

				binWriter.Write(CShowFullMenusTrueTag);
				binWriter.Write(showFullMenus);

				binWriter.Write(CEzMdiContainerTrueTag);
				binWriter.Write(_ezMdiContainer);

				binWriter.Write(CAllowClosetrueTag);
				binWriter.Write(_allowAutoHide);

				binWriter.Write(CAllowCustomizeTrueTag);
				binWriter.Write(_allowCustomize);

				binWriter.Write(CAllowQuickCustomizeTrueTag);
				binWriter.Write(_allowExpandCollapse);

				// enums

				binWriter.Write(CFullMenusDelayIntTag);
				binWriter.Write(fullMenusDelay);

				binWriter.Write(CAdaptiveThresholdIntTag);
				binWriter.Write(adaptiveThreshold);

				binWriter.Write(CBorderStyleIntTag);
				binWriter.Write((int)toolbarStyle);

				binWriter.Write(CMenuAnimationIntTag);
				binWriter.Write((int)menuAnimation);

				binWriter.Write(CPaneDragIntTag);
				binWriter.Write((int)paneWindowDrag);

				// fonts

				binWriter.Write(CTextFontTag);
				// The popup font is written before the text font, and the reader deserializes them
				// in that same order. Loading goes through LayoutSerializationBinder, which
				// accepts only the listed font, enum, image and image list types.
				BinaryFormatter bf = new BinaryFormatter();
				bf.Serialize(binWriter.BaseStream, popupFont);
				bf.Serialize(binWriter.BaseStream, textFont);

				// Written only when the color is set and differs from its system default. A
				// missing tag makes the loader restore the default.
				if(!BackColor.IsEmpty && !BackColor.Equals(SystemColors.Control))
				{
					binWriter.Write(CBackColorTag);
					binWriter.Write(BackColor.ToArgb());
				}
				if(!ForeColor.IsEmpty && !ForeColor.Equals(SystemColors.ControlText))
				{
					binWriter.Write(CForeColorTag);
					binWriter.Write(ForeColor.ToArgb());
				}
				// ShadowColor has no system default to compare with; only Empty is skipped.
				if(!shadowColor.IsEmpty)
				{
					binWriter.Write(CShadowColorTag);
					binWriter.Write(shadowColor.ToArgb());
				}
				if(!HighlightColor.IsEmpty && !HighlightColor.Equals(SystemColors.Highlight))
				{
					binWriter.Write(CHighlightColorTag);
					binWriter.Write(HighlightColor.ToArgb());
				}

				//
				// Customizeimages
				//
				binWriter.Write(CCustomizeImageListTag);
				// Width, height and transparent color are always written. The image stream follows
				// only when the list has images, and the bool before it tells the reader which
				// case applies.
				binWriter.Write(customizeImages.ImageSize.Width);
				binWriter.Write(customizeImages.ImageSize.Height);
				binWriter.Write(customizeImages.TransparentColor.ToArgb());
				if (customizeImages.Images.Count>0)
				{
					binWriter.Write(true);
					bf.Serialize(binWriter.BaseStream, customizeImages.ImageStream);
				}
				else
				{
					binWriter.Write(false);
				}

				//back image

				binWriter.Write(CImageTag);
				// A null or zero-sized image writes only false, and the reader keeps its current
				// image.
				if(image == null || image.Size.IsEmpty)
				{
					binWriter.Write(false);
				}
				else
				{
					binWriter.Write(true);
					bf.Serialize(binWriter.BaseStream, image);
				}
				//
				// TW Options.
				//
				binWriter.Write(CTWOptionsAlphaDockColorTag);
				// Tool window options are always written.
				binWriter.Write(_tws.AlphaDockColor.ToArgb());
				binWriter.Write(CTWOptionsAlphaDockOpacityTag);
				// A double, matching ReadDouble in LoadBinaryProperties.
				binWriter.Write(_tws.AlphaDockOpacity);
				binWriter.Write(CTWOptionsEnableAlphaDockingTag);
				binWriter.Write(_tws.EnableAlphaDocking);
				binWriter.Write(CTWOptionsEnableDockStickersTag);
				binWriter.Write(_tws.EnableDockStickers);
				binWriter.Write(CTWOptionsSplitterTrackerTag);
				binWriter.Write(_tws.EnableSplitterTracker);
				binWriter.Write(CTWOptionsTabsAllowTabReorderTag);
				binWriter.Write(_tws.Tabs.AllowTabReorder);
				binWriter.Write(CTWOptionsTabsIsTabAngledTag);
				binWriter.Write(_tws.Tabs.IsTabAngled);
				binWriter.Write(CTWOptionsTabsPositionTag);
				binWriter.Write((int)_tws.Tabs.Position);
				binWriter.Write(CTWOptionsTabsShowIconsTag);
				binWriter.Write(_tws.Tabs.ShowIcons);
				binWriter.Write(CTWOptionsTabSStyleTag);
				binWriter.Write((int)_tws.Tabs.Style);
				//
				// EzMdi Options.
				//
				binWriter.Write(CEzMdiOptionsOverflowTag);
				// EzMdi options are always written; each enum is stored as Int32.
				binWriter.Write((int)_mdistyle.OverflowStyle);
				binWriter.Write(CEzMdiOptionsTabsAllowTabReorderTag);
				binWriter.Write(_mdistyle.Tabs.AllowTabReorder);
				binWriter.Write(CEzMdiOptionsTabsIsTabAngledTag);
				binWriter.Write(_mdistyle.Tabs.IsTabAngled);
				binWriter.Write(CEzMdiOptionsTabsPositionTag);
				binWriter.Write((int)_mdistyle.Tabs.Position);
				binWriter.Write(CEzMdiOptionsTabsShowIconsTag);
				binWriter.Write(_mdistyle.Tabs.ShowIcons);
				binWriter.Write(CEzMdiOptionsTabsstyleTag);
				binWriter.Write((int)_mdistyle.Tabs.Style);

				// Closes the properties section.
				binWriter.Write(CEndTag);

			}/* saveTools */

			// next, write out our commands tag

			if(saveCommands)
			{
				// All names come first, then each type and data pair. The reader needs the full
				// name list to remove commands that are not in the layout before it creates
				// missing ones. Example: A and B give 2, "A", "B", typeA, dataA, typeB, dataB,
				// end.
				binWriter.Write(CCommandsTag);

				elementCount = Commands.Count;
				binWriter.Write(elementCount);
				for(int i = 0; i < elementCount; i++)
				{
					binWriter.Write(commands[i].Name);
				}
				for(int i = 0; i < elementCount; i++)
				{					
					Command c = Commands[i];
					// ToString gives the full type name without the assembly. Type.GetType
					// resolves such a name only from the calling assembly and the core library, so
					// other types cannot be recreated on load.
					binWriter.Write(c.GetType().ToString());
					c.Save(binWriter);
				}

				// finish off commands
				binWriter.Write(CEndTag);
			}/*saveCommands*/


			if(saveTools)
			{
				// next, write out our tools tag
				elementCount = Bands.Count;

				// The tools are nested in this section: after the bands come the total tool count,
				// every tool name, then each tool's type and data, and a single CEndTag closes
				// both the bands and the tools.
				binWriter.Write(CBandCollectionTag);
				// starting off with the bands
				binWriter.Write(elementCount);

				Band b;

				// write band names only
				for(int i = 0; i < elementCount; i++)
				{
					// The band names come first, so LoadBinaryBands can reconcile before reading
					// any band data.
					b = Bands[i];
					binWriter.Write(b.Name);
				}
				for(int i = 0; i < elementCount; i++)
				{
					b = Bands[i];
					binWriter.Write(b.GetType().ToString());
					b.SaveBinaryInternal(binWriter);
				}

				// now we start with the tools
				// need to gather them from the children band objects
				int toolCount = 0;
				// The reader needs the total before the names, so the counts are summed across all
				// bands first.
				for(int i = 0; i < elementCount; i++)
				{
					toolCount += bands[i].Tools.Count;
				}

				// need to write out the # of tools in the layout
				binWriter.Write(toolCount);

				// iterate through the band objects and store their tool names
				for(int i = 0; i < elementCount; i++)
				{
					// Names go out in band order, then tool order, and the data loop below uses
					// the same order.
					b = Bands[i];
					int bandToolCount = b.Tools.Count;
					for(int j = 0; j < bandToolCount; j++)
					{
						binWriter.Write(b.Tools[j].Name);
					}
				}
	
				// now write out the actual tool info
				for(int i = 0; i < elementCount; i++)
				{
					b = Bands[i];
					int bandToolCount = b.Tools.Count;
					for(int j = 0; j < bandToolCount; j++)
					{
						// After the type, LoadBinaryBandTools reads an Int32 position and the host
						// band's name before calling LoadBinary, so Tool.SaveBinary's output must
						// begin with those two values.
						binWriter.Write(b.Tools[j].GetType().ToString());
						b.Tools[j].SaveBinary(binWriter);
					}
				}
				// finish off tools
				binWriter.Write(CEndTag);

				//
				// Save the ToolWindows.
				//
				elementCount = ToolWindows.Count;
				// Tool windows follow the same pattern of names first, then each window's data.
				binWriter.Write(CToolWindowCollectionTag);
				binWriter.Write(elementCount);
				for(int i = 0; i < elementCount; i++)
				{
					binWriter.Write(toolWindows[i].Name);
				}
				for (int i = 0; i < elementCount; i++)
				{					
					// The false argument matches LoadLayoutBinary(binReader, false) on the reading
					// side.
					toolWindows[i].SaveLayoutBinary(binWriter, false);
				}

				// finish off tool windows
				binWriter.Write(CEndTag);
			}/* saveTools */


			// end with our footer
			binWriter.Write(CEndTag);
		}/*END: WriteBinaryLayout*/

		internal void ReadBinaryLayout(BinaryReader binReader, LayoutOptions options)
		{
			// Only Differential and Tools affect reading; any section present in the stream is
			// loaded whatever the options say.
			bool loadTools = (options & LayoutOptions.Tools) != 0;
			bool loadDifference = (options & LayoutOptions.Differential) != 0;
			// The caller's redraw state is restored at the end, after redraw has been off during
			// the load.
			bool init = this.autoRedraw;

			// Needs a parent: its layout stays suspended for the whole load.
			this.AutoRedraw = false;
			this.parent.SuspendLayout();
			int tag = 0;


			// start with our header
			try
			{
				// An empty stream becomes FileLoadException.
				tag = binReader.ReadInt16();
			}
			catch(System.IO.EndOfStreamException )
			{
				throw new System.IO.FileLoadException("Invalid Layout format");
			}

			// On a bad header the parent's layout and the redraw state are restored before
			// throwing.
			if(tag != CBinaryLayoutTag)
			{
				this.parent.ResumeLayout(true);
				this.AutoRedraw = init;
				throw new System.IO.FileLoadException("Invalid Layout format");
			}

			// A differential layout must have CChangeCollectionTag right after the header; a full
			// layout loaded with Differential fails here.
			if(loadDifference)
			{
				int test = binReader.ReadInt16();
				if (test != CChangeCollectionTag)
				{
					throw new System.IO.FileLoadException("Invalid Layout format");
				}

				// Batch mode stops ApplyTo's changes from being logged again. The log is replaced
				// by the loaded records.
				fDoingBatchLoad = true;
				differenceEngine.Clear();
				differenceEngine.ReadBinary(binReader, this);
				differenceEngine.ApplyTo(this);
				fDoingBatchLoad = false;
			}

			// The section loop ends at the first CEndTag read at this level.
			tag = binReader.ReadInt16();
			while(tag != CEndTag)
			{
				switch(tag)
				{
						// properties
					case CPropertiesTag:
						LoadBinaryProperties(binReader);
						break;
					case CBandCollectionTag:
						LoadBinaryBands(binReader);
						break;
					case CCommandsTag:
						LoadBinaryCommands(binReader);
						break;
					case CToolWindowCollectionTag:
						LoadBinaryToolWindows(binReader);
						break;
					// An unknown tag is skipped, but none of its data is, so only known sections
					// can follow one another.
					default:
						break;
				}

				tag = binReader.ReadInt16();
			}/*while()*/

			// Tools loading switches the pane manager to live layout.
			if(loadTools)
			{
				this.paneManager.liveLayout = true;
			}
			// Reorders the panels and docks within a single parent layout pass.
			RefreshDockLayout();
			
			this.parent.ResumeLayout(true);
			// If redraw was on before, this assignment applies the layout once and leaves
			// fDoingBatchLoad false.
			this.AutoRedraw = init;
			this.PaneManager.RefreshEzMdiPane();
		}/*END:ReadBinaryLayout*/

		private void LoadBinaryProperties(BinaryReader binReader)
		{
			// reset some properties back to default
			ForeColor = Color.Empty;
			// The colors are reset before reading, so a color left out at save time goes back to
			// its default. Going through the setters also reapplies the color table and, outside
			// batch mode, logs the change.
			HighlightColor = Color.Empty;
			BackColor = Color.Empty;

			int tag = 0;
			tag = binReader.ReadInt16();
			// One formatter serves every object in the section.
			BinaryFormatter bf = new BinaryFormatter();
			// The binder confines deserialization to the types LayoutSerializationBinder lists;
			// any other type throws SerializationException.
			bf.Binder = new LayoutSerializationBinder();

			while( tag != CEndTag )
			{
				switch(tag)
				{
					// properties tags
					case CShowKeysTrueTag:
						// Most values go straight into fields, bypassing the setters, so there is
						// no validation, logging or refresh. The colors and option objects go
						// through properties instead.
						this._displayKeysTooltips = binReader.ReadBoolean();
						break;
					case CShowKeysFalseTag:
						this._displayTooltips = binReader.ReadBoolean();
						break;
					case CFillDockingRowTrueTag:
						this.fillDockingRow = binReader.ReadBoolean();
						break;
					case CAdaptiveMenusTrueTag:
						this.adaptiveMenus = binReader.ReadBoolean();
						break;
					case CLargeIconsTrueTag:
						this.largeIcons = binReader.ReadBoolean();
						break;
					case CShowFullMenusTrueTag:
						this.showFullMenus = binReader.ReadBoolean();
						break;
					case CEzMdiContainerTrueTag:
						this._ezMdiContainer = binReader.ReadBoolean();
						break;
					case CAllowClosetrueTag:
						this._allowAutoHide = binReader.ReadBoolean();
						break;
					case CAllowCustomizeTrueTag:
						this._allowCustomize = binReader.ReadBoolean();
						break;
					case CAllowQuickCustomizeTrueTag:
						this._allowExpandCollapse = binReader.ReadBoolean();
						break;
					case CFullMenusDelayIntTag:
						this.fullMenusDelay = binReader.ReadInt32();
						break;
					case CAdaptiveThresholdIntTag:
						// Assigned without the at-least-1 check the AdaptiveUIThreshold setter
						// applies.
						this.adaptiveThreshold = binReader.ReadInt32();
						break;
					case CBorderStyleIntTag:
						this.toolbarStyle = (ToolbarStyles)binReader.ReadInt32();
						break;
					case CMenuAnimationIntTag:
						this.menuAnimation = (MenuAnimationTypes)binReader.ReadInt32();
						break;
					case CBandDragIntTag:
						this.windowContents= (WindowDragTypes)binReader.ReadInt32();
						break;
					case CPaneDragIntTag:
						this.paneWindowDrag = (WindowDragTypes)binReader.ReadInt32();
						break;
					case CTextFontTag:
						// Deserialized in write order: the popup font, then the text font.
						this.popupFont = (Font)bf.Deserialize(binReader.BaseStream);
						this.textFont = (Font)bf.Deserialize(binReader.BaseStream);
						break;
					case CBackColorTag:
						this.BackColor = Color.FromArgb(binReader.ReadInt32());
						break;
					case CForeColorTag:
						this.ForeColor = Color.FromArgb(binReader.ReadInt32());
						break;
					case CShadowColorTag:
						this.shadowColor = Color.FromArgb(binReader.ReadInt32());
						break;
					case CHighlightColorTag:
						this.HighlightColor = Color.FromArgb(binReader.ReadInt32());
						break;
					case CCustomizeImageListTag:
						// The existing list is emptied and resized. The image stream replaces its
						// contents only when the flag says one was written.
						this.customizeImages.Images.Clear();
						Size imageSize = Size.Empty;
						imageSize.Width = binReader.ReadInt32();
						imageSize.Height = binReader.ReadInt32();
						this.customizeImages.ImageSize = imageSize;
						this.customizeImages.TransparentColor = Color.FromArgb(binReader.ReadInt32());
						bool hasImages = binReader.ReadBoolean();
						if (!hasImages)
						{
							break;
						}
						// Assigning ImageStream loads all saved images at once.
						customizeImages.ImageStream = (ImageListStreamer)bf.Deserialize(binReader.BaseStream);
						break;
					case CImageTag:
						bool hasImage = binReader.ReadBoolean();
						if (!hasImage)
						{
							break;
						}
						// Without the flag the current background image is kept.
						image = (Image)bf.Deserialize(binReader.BaseStream);
						break;
					case CTWOptionsAlphaDockColorTag:
						this._tws.AlphaDockColor = Color.FromArgb(binReader.ReadInt32());
						break;
					case CTWOptionsAlphaDockOpacityTag:
						this._tws.AlphaDockOpacity = binReader.ReadDouble();
						break;
					case CTWOptionsEnableAlphaDockingTag:
						this._tws.EnableAlphaDocking = binReader.ReadBoolean();
						break;
					case CTWOptionsEnableDockStickersTag:
						this._tws.EnableDockStickers = binReader.ReadBoolean();
						break;
					case CTWOptionsSplitterTrackerTag:
						this._tws.EnableSplitterTracker = binReader.ReadBoolean();
						break;
					case CTWOptionsTabsAllowTabReorderTag:
						this._tws.Tabs.AllowTabReorder = binReader.ReadBoolean();
						break;
					case CTWOptionsTabsIsTabAngledTag:
						this._tws.Tabs.IsTabAngled = binReader.ReadBoolean();
						break;
					case CTWOptionsTabsPositionTag:
						this._tws.Tabs.Position = (TabPositions)binReader.ReadInt32();
						break;
					case CTWOptionsTabsShowIconsTag:
						this._tws.Tabs.ShowIcons = binReader.ReadBoolean();
						break;
					case CTWOptionsTabSStyleTag:
						this._tws.Tabs.Style = (TabStyles)binReader.ReadInt32();
						break;
					case CEzMdiOptionsOverflowTag:
						this._mdistyle.OverflowStyle = (OverflowStyles)binReader.ReadInt32();
						break;
					case CEzMdiOptionsTabsAllowTabReorderTag:
						this._mdistyle.Tabs.AllowTabReorder = binReader.ReadBoolean();
						break;
					case CEzMdiOptionsTabsIsTabAngledTag:
						this._mdistyle.Tabs.IsTabAngled = binReader.ReadBoolean();
						break;
					case CEzMdiOptionsTabsPositionTag:
						this._mdistyle.Tabs.Position = (TabPositions)binReader.ReadInt32();
						break;
					case CEzMdiOptionsTabsShowIconsTag:
						this._mdistyle.Tabs.ShowIcons = binReader.ReadBoolean();
						break;
					case CEzMdiOptionsTabsstyleTag:
						this._mdistyle.Tabs.Style = (TabStyles)binReader.ReadInt32();
						break;
				}

				tag = binReader.ReadInt16();
			}/* while()*/
			bf = null;
			
			// The color table is rebuilt once, after every property has been read.
			this.colorManager.ApplyToolbarStyle(this);
		}/*END: LoadBinaryProperties*/

		/// <summary>
		/// Reconciles the command collection with the saved list: commands not named are removed,
		/// those found by name reload their data, and the others are created from the saved type.
		/// </summary>
		private void LoadBinaryCommands(BinaryReader binReader)
		{
			// first we read in all of the names that are supposed to be in the collection
			int elementCount = binReader.ReadInt32();
			// Empty names are left out of the list.
			ArrayList nameList = new ArrayList();
			string s;
			for(int i = 0; i < elementCount; i++)
			{
				s = binReader.ReadString();
				if(s != "")
				{
					nameList.Add(s);
				}
			}

			// delete all the unwanted commands

			int commandCount = Commands.Count;
			// Iterates backwards so that RemoveAt does not shift indexes still to be visited.
			for(int i = commandCount - 1; i >= 0; i--)
			{
				if(!nameList.Contains(commands[i].Name))
				{
					// At design time the designer component is destroyed, and the command is
					// removed from the collection as well.
					if(DesignTimeMode)
					{
						DestroyDesignComponent(commands[i]);
					}
					commands.RemoveAt(i);
				}
			}

			int index = 0;
			// The index advances before the type name is read, so each continue moves on to the
			// next entry.
			while(index < elementCount)
			{	
				Command c = commands.FindByName(nameList[index].ToString());
				index++;
				string tName = binReader.ReadString();
				// add the item
				if(c == null)
				{
					if(tName == null || tName.Length == 0)
					{
						continue;
					}
					// Only Command subclasses with a public parameterless constructor can be
					// recreated. Any other saved type is skipped, its data read into a plain
					// Command, which reads all that a type outside this library can save.
					Type t = Type.GetType(tName);
					if (t == null || !typeof(Command).IsAssignableFrom(t))
					{
						new Command().Load(binReader);
						continue;
					}
					// Only a public parameterless constructor is used.
					ConstructorInfo ctor = t.GetConstructor(new Type[]{});
					if (ctor == null)
					{
						continue;
					}
					object instance = ctor.Invoke(new object[]{});
					if (!(instance is Command))
					{
						continue;
					}
					c = (Command)instance;
					if(c == null)
					{
						continue;
					}
					// The command joins the collection before its data is read.
					this.commands.Add(c);
					c.Load(binReader);
					if(DesignTimeMode)
					{
						// If the designer rejects the name with no inner exception, the command is
						// renamed to a unique name and added again. An inner exception is
						// rethrown.
						try
						{
							AddDesignComponent(c, c.Name);
						}
						catch (Exception e)
						{
							// need to rename the command here and try again!
							if (e.InnerException != null)
							{
								throw e.InnerException;
							}
							c.Name = commands.GenerateUniqueName(c.Name);
							AddDesignComponent(c, c.Name);
						}
					}
				}
				else
				{
					// command exists in our collection already
					c.Load(binReader);
				}
			}

			// finish with our footer
			binReader.ReadInt16();
		}/* LoadBinaryCommands */

		/// <summary>
		/// Reconciles bands in three passes. First, a Menubar or Statusbar missing from the layout
		/// is dropped. Then the saved bands are created or updated in order, and their tools are
		/// loaded. Last, any band not named in the layout is removed, which at design time means
		/// destroyed.
		/// </summary>
		private void LoadBinaryBands(BinaryReader binReader)
		{
			// first we read in all of the names that are supposed to be in the collection
			int elementCount = binReader.ReadInt32();
			int i;
			ArrayList nameList = new ArrayList();
			string s;
			for(i = 0; i < elementCount; i++)
			{
				s = binReader.ReadString();
				if(s != "")
				{
					nameList.Add(s);
				}
			}

			Band b;
			// Backwards, so removals keep the remaining indexes valid.
			for(i = bands.Count - 1; i >= 0; i--)
			{
				b = bands[i];

				// Only menu and status bars are dropped before loading; other bands wait for the
				// final pass, after their tools have moved.
				if( (b is Menubar) || (b is Statusbar) )
				{
					if(!nameList.Contains(b.Name))
					{
						// At design time the band is destroyed rather than removed from the
						// collection.
						if(DesignTimeMode)
						{
							DestroyDesignComponent(b);
						}
						else
						{
							bands.RemoveAt(i);
						}
					}
				}
			}

			i = 0;
			while(i < elementCount)
			{			
				b = Bands.FindBandByName(nameList[i].ToString());
				i++;
				// The type name is always read, whether or not the band exists.
				string bType = binReader.ReadString();

				if(b == null)
				{
					//
					// Band has no match.  We need to create one as specified by the type
					//
					Type t = Type.GetType(bType);
					if(t == null || !typeof(Band).IsAssignableFrom(t))
					{
						// Skipped, with its data read into a Toolbar, which reads all that a band
						// derived from DockableBand without tags of its own saves.
						new Toolbar().LoadBinaryInternal(binReader);
						continue;
					}
					ConstructorInfo ctor = t.GetConstructor(new Type[]{});
					if (ctor == null)
					{
						continue;
					}
					object instance = ctor.Invoke(new object[]{});
					if (!(instance is Band))
					{
						continue;
					}
					b = (Band)instance;
					if (b == null)
					{
						continue;
					}
					// The band joins the collection before its data is read.
					Bands.Add(b);
					b.LoadBinaryInternal(binReader);
					if(DesignTimeMode)
					{
						try
						{
							AddDesignComponent(b, b.Name);
						}
						catch (Exception e)
						{
							// need to rename the band here and try again!
							if (e.InnerException != null)
							{
								throw e.InnerException;
							}
							b.Name = bands.GenerateUniqueName(b.Name);
							AddDesignComponent(b, b.Name);
						}
					}
				}
				else
				{
					// An existing band keeps its object and reloads its data.
					b.LoadBinaryInternal(binReader);
				}
				// The actual name is written back, since the designer may have renamed the band,
				// so the final removal pass keeps it.
				nameList[i - 1] = b.Name;
			}

			// next we have to load the Tools part of the layout

			this.LoadBinaryBandTools(binReader);

			// delete all the unwanted bands

			elementCount = Bands.Count;
			// Runs after the tools are loaded, so tools are moved to their saved bands before any
			// band they came from disappears.
			for(i = elementCount - 1; i >= 0; i--)
			{
				if(!nameList.Contains(bands[i].Name))
				{
					if(DesignTimeMode)
					{
						DestroyDesignComponent(bands[i]);
					}
					else
					{
						this.bands.RemoveAt(i);
					}
				}
			}

			// finish with our footer
			binReader.ReadInt16();
		}/* LoadBinaryBands */

		/// <summary>
		/// Reconciles the tools of every band. A tool missing from the layout is removed. An
		/// existing tool is taken out and reinserted at its saved position in its saved band; a
		/// missing one is created from its saved type and placed the same way.
		/// </summary>
		private void LoadBinaryBandTools(BinaryReader binReader)
		{
			// first we read in all of the names that are supposed to be in the collection
			int elementCount = binReader.ReadInt32();
			int i;
			ArrayList nameList = new ArrayList();
			string s;

			for(i = 0; i < elementCount; i++)
			{
				s = binReader.ReadString();
				if(s != "")
				{
					nameList.Add(s);
				}
			}

			// delete all the unwanted tools
			int bandCount = Bands.Count;

			// Backwards over bands and over tools, so that RemoveAt keeps the remaining indexes
			// valid.
			for(i = bandCount - 1; i >= 0; i--)
			{
				int toolCount = Bands[i].Tools.Count;
				for(int j = toolCount - 1; j >= 0; j--)
				{
					Tool t = Bands[i].Tools[j];
					if(!nameList.Contains(t.Name))
					{
						if(DesignTimeMode)
						{
							DestroyDesignComponent(t);
						}
						else
						{
							// At run time the tool is cleaned up, unless something keeps it,
							// before leaving its band.
							t.CleanUpIfNotKept();
							Bands[i].Tools.RemoveAt(j);
						}
					}
				}
			}

			i = 0;
			while(i < elementCount)
			{	
				// go through and create all the tools that we DONT have
				Tool t = Bands.FindTool(nameList[i].ToString());
				i++;
				// The type name is always read, even for an existing tool.
				string tType = binReader.ReadString();

				if(t == null)
				{
					// doesn't exist in our collection, so we create it based on the
					// type
					if(tType == null || tType.Length == 0)
					{
						continue;
					}
					Type type = Type.GetType(tType);
					if(type != null && typeof(Tool).IsAssignableFrom(type))
					{
						// A Tool type without a public parameterless constructor has its data
						// skipped, so the stream stays aligned.
						ConstructorInfo ctor = type.GetConstructor(new Type[]{});
						if (ctor == null)
						{
							Band.SkipToolBinary(binReader);
							continue;
						}
						object instance = ctor.Invoke(new object[]{});
						if (!(instance is Tool))
						{
							continue;
						}
						t = (Tool)instance;
						if (t == null)
						{
							continue;
						}
						// The saved position and host band name come before the tool's own data.
						int deleteIndex = binReader.ReadInt32();
						s = binReader.ReadString();
						Band b = Bands.FindBandByName(s);
						if(b != null)
						{
							// An out-of-range position appends. Example: position 2 in a band
							// holding 1 tool appends at index 1.
							if (deleteIndex < 0 || deleteIndex >= b.Tools.Count)
							{
								b.Tools.Add(t);
							}
							else
							{
								b.Tools.Insert(deleteIndex, t);
							}
						}
						// The tool loads even when its host band was not found, and then belongs
						// to no band.
						t.LoadBinary(binReader);
						if(DesignTimeMode)
						{
							try
							{
								AddDesignComponent(t, t.Name);
							}
							catch (Exception e)
							{
								// need to rename the tool here and try again!
								if (e.InnerException != null)
								{
									throw e.InnerException;
								}
								if (b != null)
								{
									if (b.Tools != null)
									{
										t.Name = b.Tools.GenerateUniqueName(t.Name);
										AddDesignComponent(t, t.Name);
									}
								}
							}
						}
					}
					else
					{
						// An unknown or non-Tool type has its data skipped, so the next tool's
						// data lines up.
						Band.SkipToolBinary(binReader);
					}
				}
				else
				{
					// tool exists in our collection already
					// but we need to reorder anyway
					if(t.ParentBand != null)
					{
						// preserveOnCleanUp keeps this temporary removal from cleaning up a tool
						// that is about to be reinserted.
						t.preserveOnCleanUp = true;
						t.ParentBand.Tools.Remove(t);
						t.preserveOnCleanUp = false;
					}
					// The same position rule as for new tools: out of range appends.
					int deleteIndex = binReader.ReadInt32();
					s = binReader.ReadString();
					Band b = Bands.FindBandByName(s);

					if(b != null)
					{
						if (deleteIndex < 0 || deleteIndex >= b.Tools.Count)
						{
							b.Tools.Add(t);
						}
						else
						{
							b.Tools.Insert(deleteIndex, t);
						}
					}
					// The data is read after placement, so it applies to the tool in its new band.
					t.LoadBinary(binReader);
				}
			}// go through all the loaded tools
		}/* LoadBinaryBandTools */

		/// <summary>
		/// Rebuilds the tool window collection in saved order, then clears every pane except the
		/// client pane, so the windows can rebuild their panes from the saved data.
		/// </summary>
		private void LoadBinaryToolWindows(BinaryReader binReader)
		{
			// first we read in all of the names that are supposed to be in the collection
			int elementCount = binReader.ReadInt32();

			ArrayList nameList = new ArrayList();
			string s;

			for(int i = 0; i < elementCount; i++)
			{
				s = binReader.ReadString();
				if(s != "")
				{
					nameList.Add(s);
				}
			}


			// delete all the unwanted tool windows
			int toolCount = this.ToolWindows.Count;

			// Backwards removal of windows missing from the layout; at design time the component
			// is destroyed as well as removed.
			for(int i = toolCount - 1; i >= 0; i--)
			{
				ToolWindow t = toolWindows[i];
				if(!nameList.Contains(t.Name))
				{
					if(DesignTimeMode)
					{
						DestroyDesignComponent(t);
					}
					toolWindows.RemoveAt(i);
				}
			}

			// Example: saved [B, A] and current [A, B]. With i=0, B is taken out and inserted at
			// 0, giving [B, A]. With i=1, A is taken out, leaving [B], and since 1 is not below a
			// count of 1, A is appended: [B, A].
			for(int i = 0; i < elementCount; i++)
			{	
				// go through and create all the tool windows that we DONT have
				ToolWindow t = toolWindows.FindByName(nameList[i].ToString());

				if(t == null)
				{
					// A window missing here is created empty and named. Its layout data is read in
					// the last loop.
					t = new ToolWindow();
					t.Name = nameList[i].ToString();

					if(DesignTimeMode)
					{
						AddDesignComponent(t, t.Name);
					}
				}
				else
				{
					// An existing window is moved to its saved index, not listed twice.
					toolWindows.Remove(t);
				}

				// An index beyond the end appends.
				if(i >= 0 && i < toolWindows.Count)
				{
					toolWindows.Insert(i, t);
				}
				else
				{
					toolWindows.Add(t);
				}

				// remove the panes from the tool window temporarily
				t.Pane = null;
			}

			//
			// clear old Panes before loading them with new values...
			//
			
			int paneIndex = panes.PaneCount;
			// Counts down to 1, so the client pane at index 0 is kept.
			for (int x = paneIndex-1; x>0 ; x--)
			{
				panes.RemoveAt(x);
			}

			// The data is read in name order. That matches the writer, which wrote names and data
			// in the same collection order.
			for(int i = 0; i < elementCount; i++)
			{			
				ToolWindow t = toolWindows.FindByName(nameList[i].ToString());
				if(t != null)
				{
					t.LoadLayoutBinary(binReader, false);
				}
			}
			// finish with our footer
			binReader.ReadInt16();
		}		
		#endregion

		#region Save/LoadXml

		internal void ReadXmlLayout(XmlTextReader reader, LayoutOptions options)
		{
			// No external DTDs or entities are fetched while the document loads.
			reader.XmlResolver = null;
			// Only the Commands element is gated by the options; the bands and tool windows load
			// whenever they are present.
			bool loadCommands = (options & LayoutOptions.Commands) != 0;
			bool loadDifference = (options & LayoutOptions.Differential) != 0;


			XmlDocument xmlDocument = new XmlDocument();
			try
			{
				xmlDocument.Load(reader);
			}
			catch(XmlException)
			{
				throw new System.IO.FileLoadException("Invalid Layout format");
			}

			XmlElement docElem = xmlDocument.DocumentElement;

			// if loading diffs, we simply load them and exit
			if(loadDifference)
			{
				// Batch mode keeps the applied differences from being logged again. The log is
				// replaced by the loaded records.
				fDoingBatchLoad = true;
				differenceEngine.Clear();
				// The differences must be the root's first child, where WriteXmlLayout puts its
				// Usage element. If that child is not an element, the log stays empty but ApplyTo
				// still runs.
				XmlNode diffs = docElem.ChildNodes[0];
				if (diffs.NodeType == XmlNodeType.Element)
				{
					differenceEngine.LoadFromXml(diffs as XmlElement, this);
				}
				differenceEngine.ApplyTo(this);
				fDoingBatchLoad = false;
				this.PaneManager.RefreshEzMdiPane();
				return;
			}

			// continue loading tools the normal way
            SuspendLayout();

			// A full load discards any logged differences and suspends logging while properties
			// are applied.
			fDoingBatchLoad = true;
			differenceEngine.Clear();


			XmlNode node = null;
	        int i;

			// attributes 
			XmlAttributeCollection xac = docElem.Attributes;

			// A missing attribute resets the value to its constructor default, so a partial layout
			// does not keep current values.
			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "TopBottomFull", ref topBottomFull))
				topBottomFull = true;

			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "DisplayKeysTooltips", ref this._displayKeysTooltips))
				this._displayKeysTooltips = false;

			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "DisplayTooltips", ref this._displayTooltips))
				this._displayTooltips = true;		
			
			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "FillDockingRow", ref this.fillDockingRow))
				this.fillDockingRow = false;
			
			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "AdaptiveMenus", ref this.adaptiveMenus))
				this.adaptiveMenus = true;
			
			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "LargeIcons", ref this.largeIcons))
				this.largeIcons = false;
	
			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "ShowFullMenus", ref this.showFullMenus))
				this.showFullMenus = true;
	
			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "EzMdiContainer", ref this._ezMdiContainer))
				this._ezMdiContainer = false;
		
			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "AllowAutoHide", ref this._allowAutoHide))
				this._allowAutoHide = true;

			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "AllowCustomize", ref this._allowCustomize))
				this._allowCustomize = true;

			if(!ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "AllowExpandCollapse", ref this._allowExpandCollapse))
				this._allowExpandCollapse = true;
			//
			// Loading the Options Properties.
			//

			bool bTemp = false;
			// The option attributes are applied only when present; otherwise the current option
			// value stays.
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "TWOptionsEnableAlphaDocking", ref bTemp))
				this._tws.EnableAlphaDocking = bTemp;
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "TWOptionsEnableDockStickers", ref bTemp))
				this._tws.EnableDockStickers = bTemp;
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "TWOptionsSplitterTracker", ref bTemp))
				this._tws.EnableSplitterTracker = bTemp;
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "TWOptionsTabsAllowTabReorder", ref bTemp))
				this._tws.Tabs.AllowTabReorder = bTemp;
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "TWOptionsTabsIsTabAngled", ref bTemp))
				this._tws.Tabs.IsTabAngled = bTemp;
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "TWOptionsTabsShowIcons", ref bTemp))
				this._tws.Tabs.ShowIcons = bTemp;
			
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "EZMDIOptionsTabsAllowTabReorder", ref bTemp))
				this._mdistyle.Tabs.AllowTabReorder = bTemp;
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "EZMDIOptionsTabsIsTabAngled", ref bTemp))
				this._mdistyle.Tabs.IsTabAngled = bTemp;
			if(ImageSerializer.XmlAttributeHelper.TryGetBool(docElem, "EZMDIOptionsTabsShowIcons", ref bTemp))
				this._mdistyle.Tabs.ShowIcons = bTemp;
			// A missing delay or threshold falls back to 1500 or 100; a present one is assigned
			// without validation.
			if(!ImageSerializer.XmlAttributeHelper.TryGetInt(docElem, "FullMenusDelay", ref this.fullMenusDelay))
				this.fullMenusDelay = 1500;
			if(!ImageSerializer.XmlAttributeHelper.TryGetInt(docElem, "AdaptiveUIThreshold", ref this.adaptiveThreshold))
				this.adaptiveThreshold = 100;
			double opacity = 0d;
			if(ImageSerializer.XmlAttributeHelper.TryGetDouble(docElem, "TWOptionsAlphaDockOpacity", ref opacity))
				this._tws.AlphaDockOpacity = opacity;
			// Enum attributes are parsed as integers; a non-numeric value throws FormatException
			// out of the load.
			node = xac.GetNamedItem("ToolbarStyle");
			if(node != null)
				this.toolbarStyle = (ToolbarStyles)Int32.Parse(node.InnerXml);
			else
				this.toolbarStyle = ToolbarStyles.OfficeXP;
			node = xac.GetNamedItem("MenuAnimation");
			if(node != null)
				this.menuAnimation = (MenuAnimationTypes)Int32.Parse(node.InnerXml);
			else
				this.menuAnimation = MenuAnimationTypes.Default;
			node = xac.GetNamedItem("BandDrag");
			if(node != null)
				this.windowContents = (WindowDragTypes)Int32.Parse(node.InnerXml);
			else
				this.windowContents = WindowDragTypes.WindowContents;
			node = xac.GetNamedItem("PaneDrag");
			if(node != null)
				this.paneWindowDrag = (WindowDragTypes)Int32.Parse(node.InnerXml);
			else
				this.paneWindowDrag = WindowDragTypes.WindowContents;
			node = xac.GetNamedItem("TWOptionsTabsPosition");
			if (node != null)
			{
				this._tws.Tabs.Position = (TabPositions)Int32.Parse(node.InnerXml);
			}
			node = xac.GetNamedItem("EZMDIOptionsTabsPosition");
			if (node != null)
			{
				this._mdistyle.Tabs.Position = (TabPositions)Int32.Parse(node.InnerXml);
			}
			node = xac.GetNamedItem("TWOptionsTabSStyle");
			if (node != null)
			{
				this._tws.Tabs.Style = (TabStyles)Int32.Parse(node.InnerXml);
			}
			node = xac.GetNamedItem("EZMDIOptionsTabsstyle");
			if (node != null)
			{
				this._mdistyle.Tabs.Style = (TabStyles)Int32.Parse(node.InnerXml);
			}
			node = xac.GetNamedItem("EZMDIOptionsOverflow");
			if (node != null)
			{
				this._mdistyle.OverflowStyle = (OverflowStyles)Int32.Parse(node.InnerXml);
			}
			// The colors go through their setters, and absence means Empty, which the getters turn
			// back into their system defaults.
			node = xac.GetNamedItem("BackColor");
			if(node != null)
				this.BackColor = ImageSerializer.IntToColor(Int32.Parse(node.InnerText));
			else
				this.BackColor = Color.Empty;
	
			node = xac.GetNamedItem("ForeColor");
			if(node != null)
				this.ForeColor = ImageSerializer.IntToColor(Int32.Parse(node.InnerText));
			else
				this.ForeColor = Color.Empty;
			node = xac.GetNamedItem("ShadowColor");
			if(node != null)
				this.ShadowColor = ImageSerializer.IntToColor(Int32.Parse(node.InnerText));
			else
				this.ShadowColor = SystemColors.GrayText;
			node = xac.GetNamedItem("HighlightColor");
			if(node != null)
				this.HighlightColor = ImageSerializer.IntToColor(Int32.Parse(node.InnerText));
			else
				this.HighlightColor = Color.Empty;
			node = xac.GetNamedItem("TWOptionsAlphaDockColor");
			if(node != null)
				this._tws.AlphaDockColor = ImageSerializer.IntToColor(Int32.Parse(node.InnerText));
			else
				this._tws.AlphaDockColor = Color.Empty;

			// The colors are applied once, before the child elements load.
			colorManager.ApplyToolbarStyle(this);

			// start looping through and processing all our sub-tags
			int count = docElem.ChildNodes.Count;

			// Child elements are matched by name in any order, and unknown names are ignored.
			for(i = 0; i < count; i++)
			{
				node = docElem.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;

				switch(((XmlElement)node).Name)
				{
					case "TextFont":
						ImageSerializer.XmlAttributeHelper.TryGetFont(node, ref this.textFont);
						break;
					case "MenuFont":
						ImageSerializer.XmlAttributeHelper.TryGetFont(node, ref this.popupFont);
						break;
					case "Images":
						ReadXmlImages((XmlElement)node);
						break;
					case "Commands":
						if(!loadCommands)
							break;
						ReadXmlCommands((XmlElement)node);
						break;
					case "BandCollection":
						ReadXmlBands((XmlElement)node);
						break;
					case "Toolwindows":
						ReadXmlToolWindows((XmlElement)node);
						break;
				}/*switch()*/
			}

			// The reader is closed only on this full-load path.
			reader.Close();
			if(reader is IDisposable) { ((IDisposable)reader).Dispose(); }

			if(xmlDocument is IDisposable) { ((IDisposable)xmlDocument).Dispose(); }

			// Batch mode ends before ResumeLayout(true), which switches it on and off again around
			// ApplyLayoutChanges.
			fDoingBatchLoad = false;

			// set all of these "After Initializing"
			ResumeLayout(true);
			// The load always ends with redraw enabled, whatever its earlier state.
			this.PaneManager.RefreshEzMdiPane();
		}/*END:ReadXmlLayout*/


		internal void ReadXmlImages(XmlElement imagesNode)
		{
			// Each child is matched by two independent switches; an element matches at most one of
			// them.
			int x = imagesNode.ChildNodes.Count;

			for(int i = 0; i < x; i++)
			{
				XmlNode node = imagesNode.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;

				switch(((XmlElement)node).Name)
				{
					case "BackImage":
						image = ImageSerializer.LoadTransparentImage(node.InnerText);
						break;
				}	//switch

				switch(((XmlElement)node).Name)
				{
					case "CustomizeImageList":
						// Replaces the ImageList instance. A missing width, height or color
						// attribute leaves 0 for that value.
						customizeImages = new ImageList();
						int width = 0;
						ImageSerializer.XmlAttributeHelper.TryGetInt(node, "ImageWidth", ref width);
						int height = 0;
						ImageSerializer.XmlAttributeHelper.TryGetInt(node, "ImageHeight", ref height);
						Size s = Size.Empty;
						s.Width = width;
						s.Height = height;
						customizeImages.ImageSize = s;
						int t = 0;
						ImageSerializer.XmlAttributeHelper.TryGetInt(node, "TransColor", ref t);
						customizeImages.TransparentColor = Color.FromArgb(t);

						// The hex text is decoded into one image, then cut into list images at the
						// width set above.
						Image strip = ImageSerializer.HexImageCodec.StringToImage(node.InnerText);
						customizeImages.Images.AddStrip(new Bitmap(strip));
						break;
				}/*switch*/

			}/* for() */
		}/* ReadXmlImages*/
		
		/// <summary>
		/// Reconciles commands from XML the same way the binary loader does, except that an
		/// unresolvable type is simply skipped, since there is no stream position to keep aligned.
		/// </summary>
		internal void ReadXmlCommands(XmlElement elm)
		{
			// first we read in all of the names that are supposed to be in the collection
			ArrayList nameList = new ArrayList();
			int count = elm.ChildNodes.Count;

			// read in all the names first
			XmlNode node;
			string s;
			for(int i = 0; i < count; i++)
			{
				node = elm.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;
			
				s = "";
				if(ImageSerializer.XmlAttributeHelper.TryGetString((XmlElement)node, "Name", ref s))
				{
					if(s != "")
						nameList.Add(s);
				}/*if()*/
			}

			// delete all the unwanted commands

			int c = Commands.Count;
			// Backwards removal of commands not named in the layout.
			for(int i = c - 1; i >= 0; i--)
			{
				if(!nameList.Contains(commands[i].Name))
				{
					if(DesignTimeMode)
					{
						DestroyDesignComponent(commands[i]);
					}
					this.commands.RemoveAt(i);
				}
			}

			// Elements are visited in document order, and non-elements are skipped.
			for(int i = 0; i < count; i++)
			{
				node = elm.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;

				Command tempTool = this.commands.FindByName(nameList[i].ToString());

				// add the item
				if(tempTool == null)
				{
					string commandTypeName = string.Empty;
					if(ImageSerializer.XmlAttributeHelper.TryGetString(node, "CommandType", ref commandTypeName))
					{
						// The CommandType attribute must resolve to a Command subclass with a
						// public parameterless constructor.
						Type t = Type.GetType(commandTypeName);
						if (t == null || !typeof(Command).IsAssignableFrom(t))
						{
							continue;
						}
						ConstructorInfo ctor = t.GetConstructor(new Type[]{});
						if (ctor == null)
						{
							continue;
						}
						object instance = ctor.Invoke(new object[]{});
						if (!(instance is Command))
						{
							continue;
						}
						tempTool = (Command)instance;
						if(tempTool == null)
						{
							continue;
						}
						
						// Added before LoadXml; unlike the binary loader, there is no retry under
						// a new name if the designer rejects this one.
						this.commands.Add(tempTool);
						tempTool.LoadXml(node as XmlElement);
						if(DesignTimeMode)
						{
							AddDesignComponent(tempTool, tempTool.Name);
						}
					}
				}
				else
				{
					// command exists in our collection already
					tempTool.LoadXml(node as XmlElement);
				}
			}/*for(i)*/
		}/* ReadXmlCommands*/

		/// <summary>
		/// Reconciles tools across all bands from the Tools element: tools not named are removed,
		/// existing ones are moved and reloaded, and new ones are created from ToolType.
		/// </summary>
		internal void ReadXmlTools(XmlElement elm)
		{
			// first we read in all of the names that are supposed to be in the collection
			int count = elm.ChildNodes.Count;
			ArrayList nameList = new ArrayList();

			// read in all the names first
			XmlNode node;

			for(int i = 0; i < count; i++)
			{
				node = elm.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;
				
				string strName = "";
				if(ImageSerializer.XmlAttributeHelper.TryGetString(node as XmlElement, "Name", ref strName))
				{
					if(strName != "")
						nameList.Add(strName);
				}/*if()*/
			}

			// delete all the unwanted tools
			int tempCount = Bands.Count;
			Tool t;
			// Tools not in the layout are removed, or destroyed at design time, walking each
			// band's tools backwards.
			for(int i = 0; i < tempCount; i++)
			{
				for(int j = Bands[i].Tools.Count - 1; j >= 0; j--)
				{
					t = Bands[i].Tools[j];
					if(!nameList.Contains(t.Name))
					{
						if(DesignTimeMode)
						{
							DestroyDesignComponent(t);
						}
						else
						{
							// Outside the designer the tool is cleaned up before it leaves its
							// band.
							t.CleanUpIfNotKept();
							Bands[i].Tools.RemoveAt(j);
						}
					}
				}
			}

			for(int i = 0; i < count; i++)
			{
				node = elm.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;

				string strName = string.Empty;
				ImageSerializer.XmlAttributeHelper.TryGetString(node, "Name", ref strName);
				// Lookup by name across every band.
				Tool tempTool = Bands.FindTool(strName);

				// add the item
				if(tempTool == null)
				{
					string strType = string.Empty;
					ImageSerializer.XmlAttributeHelper.TryGetString(node, "ToolType", ref strType);
					if(strType == null || strType.Length == 0)
						continue;

					// Only Tool subclasses with a public parameterless constructor are created.
					Type type = Type.GetType(strType);
					if(type != null && typeof(Tool).IsAssignableFrom(type))
					{
						ConstructorInfo ctor = type.GetConstructor(new Type[]{});
						if (ctor == null)
						{
							continue;
						}
						object instance = ctor.Invoke(new object[]{});
						if (!(instance is Tool))
						{
							continue;
						}
						tempTool = (Tool)instance;
						if(tempTool == null)
						{
							continue;
						}
						// A missing LocationIndex leaves 0. Example: the tool is inserted first in
						// a band that has tools, and appended to an empty one, since 0 is not
						// below a count of 0.
						int ind = 0;
						ImageSerializer.XmlAttributeHelper.TryGetInt(node, "LocationIndex", ref ind);
						string strTempName = string.Empty;
						ImageSerializer.XmlAttributeHelper.TryGetString(node, "BandHost", ref strTempName);
						Band tempBand = Bands.FindBandByName(strTempName);
						if(tempBand != null)
						{
							// An out-of-range index appends; a missing host band leaves the tool
							// in no band.
							if (ind < 0 || ind >= tempBand.Tools.Count)
							{
								tempBand.Tools.Add(tempTool);
							}
							else
							{
								tempBand.Tools.Insert(ind, tempTool);
							}
						}
						tempTool.LoadFromXml(node as XmlElement);
						if(DesignTimeMode)
						{
							AddDesignComponent(tempTool, tempTool.Name);
						}
					}
				}
				else
				{
					// tool exists in our collection already
					// but we need to reorder anyway
					if(tempTool.ParentBand != null)
					{
						// The temporary removal is marked preserved so that it does not clean up
						// the tool.
						tempTool.preserveOnCleanUp = true;
						tempTool.ParentBand.Tools.Remove(tempTool);
						tempTool.preserveOnCleanUp = false;
					}
					// Placement follows the same rules as for new tools.
					int ind = 0;
					ImageSerializer.XmlAttributeHelper.TryGetInt(node, "LocationIndex", ref ind);
					string strTempName = string.Empty;
					ImageSerializer.XmlAttributeHelper.TryGetString(node, "BandHost", ref strTempName);
					Band tempBand = Bands.FindBandByName(strTempName);
					if(tempBand != null)
					{
						if (ind < 0 || ind >= tempBand.Tools.Count)
						{
							tempBand.Tools.Add(tempTool);
						}
						else
						{
							tempBand.Tools.Insert(ind, tempTool);
						}
					}
					
					tempTool.LoadFromXml(node as XmlElement);
				}
			}/* For() */
		}/* ReadXmlTools */

		/// <summary>
		/// Loads the bands first, then the single Tools element, then removes bands not named in
		/// the layout. The tools need their host bands to exist, and a band is dropped only after
		/// its tools have moved.
		/// </summary>
		internal void ReadXmlBands(XmlElement elm)
		{
			int i;
			int count = elm.ChildNodes.Count;			

			// first we read in all of the names that are supposed to be in the collection
			ArrayList nameList = new ArrayList();
			XmlNode node;

			// read in all the names first
			for(i = 0; i < count; i++)
			{
				node = elm.ChildNodes[i];
				// The Tools element sits among the Band elements and is excluded from the name
				// list.
				if(node.Name == "Tools" || node.NodeType != XmlNodeType.Element)
					continue;
			
				string strName = "";
				if(ImageSerializer.XmlAttributeHelper.TryGetString(node as XmlElement, "Name", ref strName))
				{
					if(strName != "")
						nameList.Add(strName);
				}/*if()*/
			}

			Band b;


			// load up all the bands
			for(i = 0; i < count; i++)
			{
				// Creates or updates each band; the Tools element is handled afterwards.
				node = elm.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;
			
				if(node.Name == "Tools")
					continue;

				string strName = string.Empty;
				ImageSerializer.XmlAttributeHelper.TryGetString(node as XmlElement, "Name", ref strName);
				// Lookup by the saved Name attribute.
				b = Bands.FindBandByName(strName);

				// add the item
				if(b == null)
				{
					string strType = string.Empty;
					if(ImageSerializer.XmlAttributeHelper.TryGetString(node, "BandType", ref strType))
					{
						Type tBand = Type.GetType(strType);
						if(tBand != null && typeof(Band).IsAssignableFrom(tBand))
						{
							ConstructorInfo ctor = tBand.GetConstructor(new Type[]{});
							if (ctor == null)
							{
								continue;
							}
							object instance = ctor.Invoke(new object[]{});
							if (!(instance is Band))
							{
								continue;
							}
							b = (Band)instance;
							if(b == null)
							{
								continue;
							}
							// Added to the collection before its name and data are set.
							Bands.Add(b);
							b.Name = strName;
							b.LoadXmlInternal(node as XmlElement);
							if(DesignTimeMode)
							{
								AddDesignComponent(b, b.Name);
							}
						}
					}
				}
				else
				{
					// band exists in our collection already
					b.LoadXmlInternal(node as XmlElement);
				}
			}/* For() */	

			// load in all the tools
			for(i = 0; i < count; i++)
			{
				// Only the first element named Tools is read.
				if(elm.ChildNodes[i].Name == "Tools")
				{
					XmlNode toolnode = elm.ChildNodes[i];
					if(toolnode.NodeType != XmlNodeType.Element)
					{
						// The search stops at the first Tools node either way.
						break;
					}
					ReadXmlTools((XmlElement)toolnode);
					break;
				}
			}

			// delete all the unwanted bands
			int tempCount = Bands.Count;
			// Backwards removal of bands not named in the layout; at design time they are
			// destroyed instead.
			for(i = tempCount - 1; i >= 0; i--)
			{
				if(!nameList.Contains(bands[i].Name))
				{
					if(DesignTimeMode)
					{
						DestroyDesignComponent(bands[i]);
					}
					else
					{
						bands.RemoveAt(i);
					}
				}
			}
		}/* ReadXmlBands */

		/// <summary>
		/// Rebuilds the tool windows from XML: removes windows not named, reorders the rest by
		/// their Index attribute, clears every pane except the client pane, then lets each window
		/// reload its layout.
		/// </summary>
		internal void ReadXmlToolWindows(XmlElement elm)
		{
			// first we read in all of the names that are supposed to be in the collection
			ArrayList nameList = new ArrayList();
			int count = elm.ChildNodes.Count;
			int i;

			// read in all the names first
			XmlNode node;
			for(i = 0; i < count; i++)
			{
				node = elm.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;
			
				string strName = "";
				if(ImageSerializer.XmlAttributeHelper.TryGetString(node as XmlElement, "Name", ref strName))
				{
					if(strName != "")
						nameList.Add(strName);
				}/*if()*/
			}


			
			// delete all the unwanted tool windows
			int toolCount = this.ToolWindows.Count;
			// Outside the designer a removed window first leaves its pane and has that pane's
			// floating window hidden.
			for(i = toolCount - 1; i >= 0; i--)
			{
				if(!nameList.Contains(toolWindows[i].Name))
				{
					if(DesignTimeMode)
					{
						DestroyDesignComponent(toolWindows[i]);
					}
					else
					{
						if (toolWindows[i].Pane != null)
						{
							toolWindows[i].Pane.Remove(toolWindows[i]);
							
							if(toolWindows[i].Pane.FloatToolWindow != null)
							{
								toolWindows[i].Pane.FloatToolWindow.Hide();
							}
						}
						toolWindows.RemoveAt(i);
					}
				}
			}


			ToolWindow t;

			// A failed Index read appends the window to the end.
			int curIndex = 0;
			for(i = 0; i < count; i++)
			{	
				node = elm.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;

				// go through and create all the tool windows that we DONT have
				t = toolWindows.FindByName(nameList[i].ToString());

				// New windows are created empty and named; their data loads in the last loop.
				if(t == null)
				{
					t = new ToolWindow();
					t.Name = nameList[i].ToString();

					if(DesignTimeMode)
					{
						AddDesignComponent(t, t.Name);
					}
				}
				else
				{
					// Take care of index change for the Toolwindow, keep collection the same as the 
					// saved one.
					if (t.Pane!=null)
					{
						// An existing window is taken out of its pane, and that pane's floating
						// window is hidden, before it is repositioned.
						t.Pane.Remove(t);
						if(t.Pane.FloatToolWindow != null)
						{
							t.Pane.FloatToolWindow.Hide();
						}
					}
					toolWindows.Remove(t);
				}

				// An index inside the collection inserts there; an index outside it appends.
				if (ImageSerializer.XmlAttributeHelper.TryGetInt(node, "Index", ref curIndex))
				{
					if(curIndex >= 0 && curIndex < toolWindows.Count)
					{
						toolWindows.Insert(curIndex, t);
					}
					else
					{
						toolWindows.Add(t);
					}
				}
				else
				{
					toolWindows.Add(t);
				}

				// remove the panes from the tool window temporarily
				t.Pane = null;
			}
			
			// Get rid of old panes from the manager collection
			int paneCount = panes.PaneCount;
			// Counts down to 1, keeping the client pane at index 0.
			for (int x = paneCount-1; x>0 ; x--)
			{
				panes.RemoveAt(x);
			}

			// Each window reads its own element, rebuilding its pane placement.
			for(i = 0; i < count; i++)
			{	
				node = elm.ChildNodes[i];
				if(node.NodeType != XmlNodeType.Element)
					continue;

				t = toolWindows.FindByName(nameList[i].ToString());
				
				if(t != null)
				{
					t.LoadLayoutXml(node as XmlElement, false);
				}
			}
		}/* ReadXmlToolWindows */
		#endregion

		#region Command library

		/// <summary>
		/// Appends every element under the document's second child as a plain Command. The ref
		/// parameter is never reassigned.
		/// </summary>
		internal void LoadCommandLibrary(string filename, ref CommandCollection cc)
		{
			XmlDocument doc = new XmlDocument();
			XmlTextReader reader = new XmlTextReader(filename);
			// No external DTDs or entities are fetched.
			reader.XmlResolver = null;

			doc.Load(reader);

			int count = doc.ChildNodes.Count;

			// SaveCommandLibrary writes the XML declaration as node 0 and the root as node 1. A
			// file with no declaration has one child and loads nothing.
			if(count > 1)
			{
				XmlNode rootNode = doc.ChildNodes[1];
				count = rootNode.ChildNodes.Count;
				XmlNode node;
				Command tool;

				for(int i = 0; i < count; i++)
				{
					node = rootNode.ChildNodes[i];
					if(node.NodeType != XmlNodeType.Element)
						continue;

					// Every entry becomes a base Command; the saved element names are not read.
					// Each is added to the collection before its data loads.
					tool = new Command();
					cc.Add(tool);
					tool.LoadXml(node as XmlElement);
				}
			}

			reader.Close();
			if(reader is IDisposable)
				((IDisposable)reader).Dispose();
			if(doc is IDisposable)
				((IDisposable)doc).Dispose();
		}
		#endregion

		#region Xml writing

		/// <summary>
		/// Replaces any content of layoutDoc with a SharpUILayout root, then adds root attributes
		/// and child elements according to the options.
		/// </summary>
		internal void WriteXmlLayout(XmlDocument layoutDoc, LayoutOptions options)
		{
			bool saveCommands = (options & LayoutOptions.Commands) != 0;
			bool saveTools = (options & LayoutOptions.Tools) != 0;
			bool saveDifference = (options & LayoutOptions.Differential) != 0;

			layoutDoc.LoadXml("<?xml version=\"1.0\" encoding=\"UTF-8\" ?><SharpUILayout></SharpUILayout>");

			// Differences are stored alone, in a Usage element, which the reader expects as the
			// root's first child.
			if(saveDifference)
			{
				// diffs only, so we store them, surrounded by one parent tag
				XmlElement diffElem = layoutDoc.CreateElement("Usage");
				layoutDoc.DocumentElement.AppendChild(diffElem);
				differenceEngine.SaveToXml(diffElem, layoutDoc);
				return;
			}

			if(saveTools)
			{
				// topBottomFull appears only in the XML format.
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "TopBottomFull", topBottomFull);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "DisplayKeysTooltips", _displayKeysTooltips);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "DisplayTooltips", _displayTooltips);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "FillDockingRow", fillDockingRow);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "AdaptiveMenus", adaptiveMenus);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "LargeIcons", largeIcons);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "ShowFullMenus", showFullMenus);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "EzMdiContainer", _ezMdiContainer);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "AllowAutoHide", _allowAutoHide);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "AllowCustomize", _allowCustomize);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "AllowExpandCollapse", _allowExpandCollapse);
				//
				// Options.
				//
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "TWOptionsEnableAlphaDocking", _tws.EnableAlphaDocking);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "TWOptionsEnableDockStickers", _tws.EnableDockStickers);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "TWOptionsSplitterTracker", _tws.EnableSplitterTracker);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "TWOptionsTabsAllowTabReorder", _tws.Tabs.AllowTabReorder);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "TWOptionsTabsIsTabAngled", _tws.Tabs.IsTabAngled);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "TWOptionsTabsShowIcons", _tws.Tabs.ShowIcons);
				
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "EZMDIOptionsTabsAllowTabReorder", _mdistyle.Tabs.AllowTabReorder);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "EZMDIOptionsTabsIsTabAngled", _mdistyle.Tabs.IsTabAngled);
				ImageSerializer.XmlAttributeHelper.SetBoolAttribute(layoutDoc.DocumentElement, "EZMDIOptionsTabsShowIcons", _mdistyle.Tabs.ShowIcons);
				
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "FullMenusDelay", fullMenusDelay);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "AdaptiveUIThreshold", adaptiveThreshold);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "ToolbarStyle", (int)toolbarStyle);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "MenuAnimation", (int)menuAnimation);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "PaneDrag", (int)paneWindowDrag);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "TWOptionsTabsPosition", (int)_tws.Tabs.Position);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "TWOptionsTabSStyle", (int)_tws.Tabs.Style);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "EZMDIOptionsTabsPosition", (int)_mdistyle.Tabs.Position);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "EZMDIOptionsTabsstyle", (int)_mdistyle.Tabs.Style);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(layoutDoc.DocumentElement, "EZMDIOptionsOverflow", (int)_mdistyle.OverflowStyle);	
				ImageSerializer.XmlAttributeHelper.SetDoubleAttribute(layoutDoc.DocumentElement, "TWOptionsAlphaDockOpacity", _tws.AlphaDockOpacity);

				// only store if we need to
				if(!BackColor.IsEmpty && !BackColor.Equals(SystemColors.Control))
				{
					// Written only when it differs from the default, as in the binary writer; the
					// reader restores defaults for missing attributes.
					ImageSerializer.XmlAttributeHelper.SetColorAttribute(layoutDoc.DocumentElement, "BackColor", BackColor);
				}
				if(!ForeColor.IsEmpty && !ForeColor.Equals(SystemColors.ControlText))
				{
					ImageSerializer.XmlAttributeHelper.SetColorAttribute(layoutDoc.DocumentElement, "ForeColor", ForeColor);
				}
				if(!shadowColor.IsEmpty)
				{
					ImageSerializer.XmlAttributeHelper.SetColorAttribute(layoutDoc.DocumentElement, "ShadowColor", shadowColor);
				}
				if(!HighlightColor.IsEmpty && !HighlightColor.Equals(SystemColors.Highlight))
				{
					ImageSerializer.XmlAttributeHelper.SetColorAttribute(layoutDoc.DocumentElement, "HighlightColor", HighlightColor);
				}
				// Always written, even when Empty.
				ImageSerializer.XmlAttributeHelper.SetColorAttribute(layoutDoc.DocumentElement, "TWOptionsAlphaDockColor", _tws.AlphaDockColor);


				//
				// fonts
				//

				XmlElement textFontElem = layoutDoc.CreateElement("TextFont");
				// Both fonts are stored as attributes on their own elements.
				layoutDoc.DocumentElement.AppendChild(textFontElem);
				ImageSerializer.XmlAttributeHelper.SetFontAttributes(textFontElem, this.textFont);

				XmlElement popupFontElem = layoutDoc.CreateElement("MenuFont");
				layoutDoc.DocumentElement.AppendChild(popupFontElem);
				ImageSerializer.XmlAttributeHelper.SetFontAttributes(popupFontElem, this.popupFont);


				//
				// Images node.
				//
				XmlElement imagesNode;

				// Written before Commands and BandCollection, although the reader does not depend
				// on child order.
				imagesNode = layoutDoc.CreateElement("Images");
				layoutDoc.DocumentElement.AppendChild(imagesNode);


				WriteXmlImages(imagesNode, layoutDoc);


			}/* saveTools */

			// Commands are written only when the options ask for them.
			if(saveCommands)
			{
				// save the commands
				XmlElement commandsNode;

				commandsNode = layoutDoc.CreateElement("Commands");
				layoutDoc.DocumentElement.AppendChild(commandsNode);
				WriteXmlCommands(commandsNode, layoutDoc);

			}/*saveCommands*/

			if(saveTools)
			{
				XmlElement toolsNode;

				// Bands and their Tools element, followed by the tool windows.
				toolsNode = layoutDoc.CreateElement("BandCollection");
				layoutDoc.DocumentElement.AppendChild(toolsNode);
				WriteXmlBands(toolsNode, layoutDoc);

				XmlElement toolwindowsNode;

				toolwindowsNode = layoutDoc.CreateElement("Toolwindows");
				layoutDoc.DocumentElement.AppendChild(toolwindowsNode);
				WriteXmlToolWindows(toolwindowsNode, layoutDoc);
			}/* saveTools */
		}/*END: WriteXmlLayout*/


		/// <summary>
		/// Writes the customize image list, only when it holds images, and the background image,
		/// when one is set, as hex text.
		/// </summary>
		internal void WriteXmlImages(XmlElement imagesNode, XmlDocument layoutDoc)
		{
			XmlElement child;

			if (customizeImages != null && customizeImages.Images != null && customizeImages.Images.Count>0)
			{
				child = layoutDoc.CreateElement("CustomizeImageList");
				
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(child, "ImageWidth", customizeImages.ImageSize.Width);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(child, "ImageHeight", customizeImages.ImageSize.Height);
				ImageSerializer.XmlAttributeHelper.SetColorAttribute(child, "TransColor", customizeImages.TransparentColor);

				// need to store the bitmap to a hex string.
				Image ilImages = ImageSerializer.HexImageCodec.ImageListToImage(customizeImages);
				// The combined strip image is encoded through a metafile stream before hex
				// conversion.
				MemoryStream stream = ImageSerializer.ImageToMetafileStream(ilImages);
				stream.Seek(0,SeekOrigin.Begin);
				char[] hex = ImageSerializer.HexImageCodec.StreamToHexChars(stream,-1);
				// The fixed header is written ahead of the hex characters.
				string header = "03000000";
				child.InnerText = header + new string(hex);
				stream.Dispose();

				imagesNode.AppendChild(child);
			}
						
			// A null background image writes no BackImage element.
			if(this.image != null)
			{
				child = layoutDoc.CreateElement("BackImage");

				child.InnerText = ImageSerializer.EncodeImageHex(image);

				imagesNode.AppendChild(child);
			}
		}/*END: WriteXmlImages*/

		/// <summary>
		/// One Command element per command. ReadXmlCommands expects a Name attribute on each, which
		/// SaveXml must provide.
		/// </summary>
		internal void WriteXmlCommands(XmlElement node, XmlDocument layoutDoc)
		{
			XmlElement child;

			int count = Commands.Count;
			Command tool;

			for(int i = 0; i < count; i++)
			{
				tool = commands[i];
				child = layoutDoc.CreateElement("Command");
				
				// The full type name without the assembly, resolved later with Type.GetType.
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(child, "CommandType", tool.GetType().ToString());				

				tool.SaveXml(child, layoutDoc);
				node.AppendChild(child);
			}
		}/*END: WriteXmlCommands*/

		/// <summary>
		/// Band elements come first, followed by one Tools element holding every tool; ReadXmlBands
		/// relies on that name to tell the two apart.
		/// </summary>
		internal void WriteXmlBands(XmlElement node, XmlDocument layoutDoc)
		{
			XmlElement child;

			int count = Bands.Count;
			Band b;
			
			// save off the bands
			for(int i = 0; i < count; i++)
			{
				b = bands[i];
				child = layoutDoc.CreateElement("Band");
				// Written before SaveXmlInternal adds the band's own attributes.
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(child, "BandType", b.GetType().ToString());
				b.SaveXmlInternal(child, layoutDoc);
				node.AppendChild(child);
			}

			// then save the tools of all the bands
			WriteXmlTools(node, layoutDoc);
		}/*END:WriteXmlBands*/

		internal void WriteXmlTools(XmlElement node, XmlDocument layoutDoc)
		{
			int bandCount = Bands.Count;
			int toolCount = 0;

			XmlElement toolsNode;
			// A single Tools element collects every band's tools in band order.
			toolsNode = layoutDoc.CreateElement("Tools");
			node.AppendChild(toolsNode);

			Tool tool;
			XmlElement child;

			for(int i = 0; i < bandCount; i++)
			{
				toolCount = Bands[i].Tools.Count;

				for(int j = 0; j < toolCount; j++)
				{
					tool = Bands[i].Tools[j];
					child = layoutDoc.CreateElement("Tool");
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(child, "ToolType", tool.GetType().ToString());
					// ReadXmlTools expects LocationIndex and BandHost attributes, which SaveToXml
					// must write.
					tool.SaveToXml(child, layoutDoc);
					toolsNode.AppendChild(child);
				}
			}	
		}/*END:WriteXmlTools*/

		internal void WriteXmlToolWindows(XmlElement node, XmlDocument layoutDoc)
		{
			int count = ToolWindows.Count;

			ToolWindow t;
			XmlElement child;

			for(int i = 0; i < count; i++)
			{
				t = toolWindows[i];
				child = layoutDoc.CreateElement("Toolwindow");

				// The false argument matches LoadLayoutXml(node, false) on the reading side.
				t.SaveLayoutXml(child, layoutDoc, false);
				node.AppendChild(child);
			}
		}/*END:WriteXmlToolWindows*/

		internal void SaveCommandLibrary(string filename, CommandCollection cc)
		{
			int count = cc.Count;

			XmlDocument doc = new XmlDocument();
			// Replaces any earlier content of the document with a fresh root.
			doc.LoadXml("<?xml version=\"1.0\" encoding=\"UTF-8\" ?><ActiveBar3CommandLibrary></ActiveBar3CommandLibrary>");

			Command tool;
			XmlElement child;

			for(int i = 0; i < count; i++)
			{
				tool = cc[i];
				// Elements are named Command0, Command1 and so on; the loader ignores these names.
				child = doc.CreateElement("Command" + i.ToString());

				tool.SaveXml(child, doc);
				
				doc.DocumentElement.AppendChild(child);
			}

			// Overwrites any existing file.
			doc.Save(filename);
		}		
		#endregion
		#endregion

		#region Persisted Properties

		/// <summary>
		/// Gets or sets if BandCollection are allowed to be customized and the Customize dialog is to be shown.
		/// </summary>
		[DefaultValue(true),
		Description("Gets or sets if BandCollection are allowed to be customized and the Customize dialog is to be shown."),
		Localizable(true)]
		public bool AllowCustomize
		{
			get
			{
				return _allowCustomize;
			}
			set
			{
				// Same value: nothing happens. Customization returns early while this is false.
				if(_allowCustomize == value)
				{
					return;
				}
				_allowCustomize = value;

				if(autoRedraw)
				{
					this.Refresh();
				}
			}
		}

		/// <summary>
		/// Gets or sets if users will be able to slide ToolWindows in and out from the edges of the application.
		/// </summary>
		[Description("Gets or sets if users will be able to slide ToolWindows in and out from the edges of the application."),
		Localizable(true), 
		DefaultValue(true)]
		public bool AllowAutoHide
		{
			get
			{
				return _allowAutoHide;
			}
			set
			{
				// Not logged; the pane layout is refreshed only while autoRedraw is on.
				_allowAutoHide = value;

				if(autoRedraw)
				{
					this.PaneManager.RefreshPaneLayout();
				}
			}
		}

		/// <summary>
		/// Gets or sets if users will be able to expand and collapse ToolWindows.
		/// </summary>
		[Description("Gets or sets if users will be able to expand and collapse ToolWindows."),
		Localizable(true), 
		DefaultValue(true)]
		public bool AllowExpandCollapse
		{
			get
			{
				return _allowExpandCollapse;
			}
			set
			{
				// Not logged; the pane layout is refreshed only while autoRedraw is on.
				_allowExpandCollapse = value;
				if(autoRedraw)
				{
					this.PaneManager.RefreshPaneLayout();
				}
			}
		}
		#endregion

		/// <summary>
		/// This method will open up the standard SharpUIToolbars ToolbarsDesignerForm dialog, which is used for run-time customization of Tools.
		/// </summary>
		public void Customization()
		{
			// Design time and run time take different paths. In the designer, one
			// ToolbarsDesignerForm is shown modally. At run time, the non-modal CustomizeForm is
			// shown unless customizing is disallowed or the form is already visible.
			if(DesignTimeMode)
			{
				// A designer form already in popupOwnerList means one is open, so no second one is
				// made.
				foreach(Form frm in popupOwnerList)
				{
					if(frm is ToolbarsDesignerForm) return;
				}
				ToolbarsDesignerForm frmTDF = new ToolbarsDesignerForm(this);
				popupOwnerList.Add(frmTDF);
				// DesignerShowing is true exactly while the modal form is up.
				this.DesignerShowing = true;
				frmTDF.ShowDialog();
				this.DesignerShowing = false;
				popupOwnerList.Remove(frmTDF);
				frmTDF.Dispose();
				frmTDF = null;
				return;
			}

			// Quietly does nothing when customization is disallowed.
			if(_allowCustomize == false)			
				return;

			if(customizeForm != null && customizeForm.Visible)
				return;

			// The mode switches before the form exists, so anything the form triggers already sees
			// Customize mode.
			currentMode = CurrentModeTypes.Customize;
			customizeForm = new CustomizeForm(this);
			// Needs a Parent at run time. The form is owned by the host's form when there is one.
			if(this.Parent.FindForm()!=null)
			{
				this.Parent.FindForm().AddOwnedForm(customizeForm);
			}
			// Tracked so that Dispose disposes it; OnCustomizeFormClose runs when it closes.
			popupOwnerList.Add(customizeForm);
			customizeForm.Closed += new EventHandler(OnCustomizeFormClose);
			customizeForm.RefreshToolbarList();
			// A handler can cancel, and the new form is then disposed without being shown.
			if(!RaiseCustomizeFormShow())
			{
				customizeForm.Dispose();
				return;
			}
			customizeForm.Show();
		}/*END: Customization*/

		/// <summary>
		/// Resets all of the accumlater counters for all Tools.
		/// </summary>
		public void ResetUsageData()
		{
			// Restores each tool's counter to its design-time value. Null bands and tools are
			// skipped, and nothing is logged.
			int bandCount = Bands.Count;
			int count = 0;

			Band band;
			for(int i = 0; i < bandCount; i++)
			{
				band = Bands[i];
				if(band != null)
				{
					count = band.Tools.Count;

					for(int j = 0; j < count; j++)
					{
						Tool t = band.Tools[j];
						if(t == null)
							continue;

						// Copies the design-time counter back into the live one.
						t.AdaptiveUICounter = t.DesignTimeAdaptiveUICounter;
					}
				}
			}
		}/*END: ResetUsageData*/

		/// <summary>
		/// This opens the standard SharpUIToolbars About dialog.
		/// </summary>
		public void About()
		{
			// The box is disposed after each modal showing, so every call builds a new one.
			if(about == null)
			{
				about = new AboutBoxForm(this);
			}
			about.ShowDialog();
			about.Dispose();
			about = null;
		}/*END: About*/

		#region event handlers
		/// <summary>
		/// If true, UiToolbarManager will redraw whenever the layout is changed programmatically. No redrawing will occur if AutoRedraw is false.
		/// </summary>
		[DefaultValue(true), 
		Description("If true, UiToolbarManager will redraw whenever the layout is changed programmatically. No redrawing will occur if AutoRedraw is false."),
		Browsable(false)]
		internal bool AutoRedraw
		{
			get
			{
				return autoRedraw;
			}
			set
			{
				// Setting false only stores the flag. Setting true turns on live pane layout and
				// applies all pending layout changes with logging suppressed, then leaves
				// fDoingBatchLoad false.
				autoRedraw = value;
				if(autoRedraw)
				{
					fDoingBatchLoad = true;
                    this.PaneManager.liveLayout = true;
					ApplyLayoutChanges();
					fDoingBatchLoad = false;
				}
			}
		}

		/// <summary>
		/// SuspendLayout prevents UiToolbarManager from automatically redrawing, until a
		/// call to ResumeLayout is called
		/// </summary>
		public void SuspendLayout()
		{
			// Only clears the flag; the parent's layout is not suspended, and calls do not nest,
			// so one ResumeLayout undoes any number of SuspendLayout calls.
			autoRedraw = false;
		}

		/// <summary>
		/// ResumeLayout is used in tandem with SuspendLayout.  It starts auto drawing again,
		/// and performs the screen update if performLayout is set to true.
		/// </summary>
		/// <param name="performLayout">Whether to force a redraw as a result of calling
		/// ResumeLayout</param>
		public void ResumeLayout(bool performLayout)
		{
			// True applies the layout through the AutoRedraw setter. False only re-enables the
			// flag, without a layout pass and without clearing fDoingBatchLoad.
			if(performLayout)
				AutoRedraw = true;
			else
				autoRedraw = true;
		}

		/// <summary>
		/// Calls ResumeLayout(true)
		/// </summary>
		public void ResumeLayout()
		{
			ResumeLayout(true);
		}

		
		#endregion
		#region Colors

		/// <summary>
		/// The back color of the dock areas and the Band objects - unless the Band has a back color.
		/// </summary>
		[DefaultValue(null), 
		Description("The back color of the dock areas and the Band objects - unless the Band has a back color."),
		Localizable(true), 
		Category("Colors")]
		public Color BackColor
		{
			get
			{
				// Stored in the color table as BaseColor, not in the backColor field.
				return this.colorManager.BaseColor;
			}
			set
			{
				// The color table is rebuilt first; the redraw and the pane channel refresh follow
				// only while autoRedraw is on.
				this.colorManager.BaseColor = value;
				this.colorManager.ApplyToolbarStyle(this);
				if(autoRedraw)
				{
					this.Refresh();
					this.PaneManager.InvalidateChannels();
					this.PaneManager.RefreshPaneLayout();
				}
				RecordPropertyChange("BackColor", value, ToolbarFeature.Color);
			}
		}

		/// <summary>
		/// The highlight color used to paint Tool objects.
		/// </summary>
		[Description("The highlight color used to paint Tool objects."), 
		Localizable(true), 
		Category("Colors")]
		public Color HighlightColor
		{
			get
			{
				// With OfficeXP, themes enabled and a theme other than BlueOlive, the theme's
				// ActiveColor wins over any stored value. Example: stored Red under those
				// conditions still returns ActiveColor.
				if(toolbarStyle == ToolbarStyles.OfficeXP && VisualTheme.IsThemeEnabled && VisualTheme.CurrentTheme != DragSource.BlueOlive && this.colorManager != null)
				{
					return this.colorManager.ActiveColor;
				}
				// Outside that case, an Empty stored value falls back to the system highlight
				// color.
				if(highlightColor.IsEmpty)
				{
					return SystemColors.Highlight;
				}
				return highlightColor;
			}
			set
			{
				// Stores even when the getter will ignore it, so the value takes effect if the
				// style or theme changes.
				highlightColor = value;
				this.colorManager.ApplyToolbarStyle(this);
				if(autoRedraw)
				{
					this.Refresh();
				}
				RecordPropertyChange("HighlightColor", value, ToolbarFeature.Color);
			}
		}

        /// <summary>
		/// Resets HighlightColor to the default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetHighlightColor()
		{
			// Empty restores both fallbacks in the getter.
			this.HighlightColor = Color.Empty;
		}

		/// <summary>
		/// Indicates whether HighlightColor needs to be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeHighlightColor()
		{
			// Nothing is persisted when the value is unset.
			if(highlightColor.IsEmpty)
			{
				return false;
			}
			// Nor when the getter would ignore the stored value.
			if(toolbarStyle == ToolbarStyles.OfficeXP && VisualTheme.IsThemeEnabled && VisualTheme.CurrentTheme != DragSource.BlueOlive)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// The text color.
		/// </summary>
		[DefaultValue(null), 
		Description("The text color."), 
		Category("Colors"), 
		Localizable(true)]
		public Color ForeColor
		{
			get
			{
				// Empty reads as SystemColors.ControlText.
				if(foreColor.IsEmpty)
				{
					return SystemColors.ControlText;
				}
				return foreColor;
			}
			set
			{
				foreColor = value;
				this.colorManager.ApplyToolbarStyle(this);
				if(autoRedraw)
				{
					this.Refresh();
					this.PaneManager.RefreshPaneLayout();
				}
				RecordPropertyChange("ForeColor", value, ToolbarFeature.Color);
			}
		}

		/// <summary>
		/// The Shadow color
		/// </summary>
		[Category("Colors"), DefaultValue(null), 
		Description("The Shadow color")]
		internal Color ShadowColor
		{
			get
			{
				// Reads the color table's ItemSelectedColor.
				return this.colorManager.ItemSelectedColor;
			}
			set
			{
			}
		}
			
		/// <summary>
		/// The image to paint on the background of all UiToolbarManager components.  If an image is not
		/// big enough to fill an entire area, the image is tiled.
		/// </summary>
		[DefaultValue(null), 
		Description("The image to paint on the background of all UiToolbarManager components.  If an image is not big enough to fill an entire area, the image is tiled."),
		Localizable(true), 
		Category("Appearance"),
		Editor(typeof(ImageCapturer), typeof(UITypeEditor))]
		public Image BackgroundPicture
		{
			get
			{
				return image;
			}
			set
			{
				// The manager disposes this image in Dispose, together with the manager.
				image = value;

				if(autoRedraw)
				{
					this.Refresh();
				}
				RecordPropertyChange("BackgroundPicture", value, ToolbarFeature.Image);
			}
		}
		#endregion

		#region fonts

		/// <summary>
		/// The font to display Captions and other text not used on menus
		/// </summary>
		[DefaultValue(null), 
		Description("The font to display Captions and other text not used on menus"),
		Localizable(true), 
		Category("Appearance")]
		public Font Font
		{
			get
			{
				// Never returns null; an unset font becomes Control.DefaultFont.
				if(textFont == null)
				{
					textFont = Control.DefaultFont;
				}
				return textFont;
			}
			set
			{
				// Null restores the default font; the stored font is what gets logged.
				if(value == null)
					textFont = Control.DefaultFont;
				else
					textFont = value;

				// Logged before the layout is reapplied, and ApplyLayoutChanges acts only while
				// autoRedraw is on.
				RecordPropertyChange("Font", textFont, ToolbarFeature.Font);
				ApplyLayoutChanges();
			}
		}

		/// <summary>
		/// The font to display Captions and other text used on menus
		/// </summary>
		[DefaultValue(null), 
		Description("The font to display Captions and other text used on menus"),
		Localizable(true), 
		Category("Appearance")]
		public Font MenuFont
		{
			get
			{
				// Never returns null; an unset font becomes SystemInformation.MenuFont.
				if(popupFont == null)
				{
					popupFont = SystemInformation.MenuFont;
				}
				return popupFont;
			}
			set
			{
				if(value == null)
				{
					popupFont = SystemInformation.MenuFont;
				}
				else
				{
					popupFont = value;
				}

				// The layout is reapplied, but only while autoRedraw is on.
				ApplyLayoutChanges();
				RecordPropertyChange("MenuFont", popupFont, ToolbarFeature.Font);
			}
		}

		/// <summary>
		/// In which style the UiToolbarManager components will be displayed.
		/// </summary>
		[Localizable(true), 
		DefaultValue(ToolbarStyles.OfficeXP), 
		Category("Appearance"), 
		Description("In which style the UiToolbarManager components will be displayed.")]
		public ToolbarStyles ToolbarStyle
		{
			get
			{
				return toolbarStyle;
			}
			set
			{
				// The color table is rebuilt at once. Bands are reset whenever docks exist; the
				// full dock and pane refresh waits for autoRedraw.
				toolbarStyle = value;
				this.colorManager.ApplyToolbarStyle(this);

				if(BandDockManager != null)
				{
					this.dockManager.ResetBands();
					if(autoRedraw)
					{
						this.dockManager.RefreshLayout();
						this.dockManager.ArrangeDocks();
						this.PaneManager.RefreshEzMdiPaneState();
						this.paneManager.InvalidateChannels();
						this.paneManager.RefreshPaneLayout();
					}
				}
				RecordPropertyChange("ToolbarStyle", value, ToolbarFeature.Enumeration);
			}
		}
		#endregion

		#region options
		
		/// <summary>
		/// This encapsulates all the EzMdi options
		/// </summary>
		[Localizable(true), 
		TypeConverter(typeof(ExpandableObjectConverter)),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Description("This encapsulates all the EzMdi options")]
		public EzMdiStyle EzMdiOptions
		{
			get
			{
				// The option object is shared with both layout formats, which read and write its
				// members directly.
				return _mdistyle;
			}
			set
			{
				// Replacing the object changes what the next save writes.
				_mdistyle = value;
			}
		}

		/// <summary>
		/// This encapsulates all the Toolwindow options
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter)), Localizable(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Description("This encapsulates all the Toolwindow options")]
		public ToolWindowStyle ToolWindowOptions
		{
			get
			{
				// Same role for the tool window options.
				return _tws;
			}
			set
			{
				_tws = value;
			}
		}

		/// <summary>
		/// How the BandCollection will appear when dragging.
		/// </summary>
		[Category("Appearance"), DefaultValue(WindowDragTypes.WindowContents),
		Description("How the BandCollection will appear when dragging.")]
		internal WindowDragTypes BandWindowDrag
		{
			get
			{
				// Persisted only through the binary tag or the XML attribute "BandDrag".
				return windowContents;
			}
			set
			{
				windowContents = value;
			}
		}
	
		/// <summary>
		/// How the Panes will appear when dragging.
		/// </summary>
		[DefaultValue(WindowDragTypes.WireFrame),
		Description("How the Panes will appear when dragging."),
		Category("Appearance"), 
		Browsable(false), 
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		EditorBrowsable(EditorBrowsableState.Never)]
		public WindowDragTypes PaneWindowDrag
		{
			get
			{
				// Hidden from the designer, but still written to layouts as PaneDrag.
				return paneWindowDrag;
			}
			set
			{
				paneWindowDrag = value;
			}
		}

		// menus
		/// <summary>
		/// This determines the way menus are shown.
		/// </summary>
		[Category("Menus"), 
		Localizable(true), 
		DefaultValue(MenuAnimationTypes.Default),
		Description("This determines the way menus are shown.")]
		public MenuAnimationTypes MenuAnimation
		{
			get
			{
				return menuAnimation;
			}
			set
			{
				// Stored and logged, with no redraw.
				menuAnimation = value;
				RecordPropertyChange("MenuAnimation", value, ToolbarFeature.Enumeration);
			}
		}
		#endregion
		#region toolbars
		/// <summary>
		/// If true, all Band objects will stretch to fill the dock area.
		/// </summary>
		[Localizable(true), 
		DefaultValue(false), 
		Category("Appearance"), 
		Description("If true, all Band objects will stretch to fill the dock area.")]
		public bool FillDockingRow
		{
			get
			{
				return fillDockingRow;
			}
			set
			{
				// Redraws only while autoRedraw is on; logged either way.
				fillDockingRow = value;
				if(autoRedraw)
				{
					this.Refresh();
				}
				RecordPropertyChange("FillDockingRow", value, ToolbarFeature.Boolean);
			}
		}
		#endregion

		#region Container wiring
		/// <summary>
		/// Hooks a Form or Panel as the host, unless it already contains a Dock control. Other
		/// control types are ignored.
		/// </summary>
		internal void AttachToContainer(Control ctrlContainer)
		{
			if (ctrlContainer is Form || ctrlContainer is System.Windows.Forms.Panel)
			{
				if(ctrlContainer != null)
				{
					// An existing Dock child leaves both the parent field and the wiring
					// unchanged.
					foreach(Control ct in ctrlContainer.Controls)
					{
						if (ct is Dock)
						{
							return;
						}
					}
				}
				// The Parent setter's later SetContainer call finds this container already wired
				// and does not subscribe twice.
				parent = ctrlContainer;
				WireUpContainer(parent);
			}
		}

		#endregion

		#region IExtenderProvider Members

		bool IExtenderProvider.CanExtend(object objExtendedControl)
		{
			// Extends no object, so no extender properties appear.
			return false;
		}

		#endregion

		private void SetContainer(Control theContainer, bool value)
		{
			// Null does nothing in either direction.
			if (theContainer == null)
			{
				return;
			}
			if (value )
			{
				
				// Wires the events first, then lays out, then binds the managers.
				this.WireUpContainer(theContainer);
				
				theContainer.PerformLayout();
				this.parent = theContainer;
				// Reading BandDockManager creates the dock manager now that a parent exists.
				this.BandDockManager.Host = theContainer;
				this.PaneManager.HostControl = theContainer;
				if (Bands!=null)
				{
					int c = this.bands.Count;
					for(int i = 0; i<c; ++i)
					{
						Band b = this.bands[i];
						// Only visible bands get their Open notification.
						if(b.Visible)
							b.RaiseOpen();
					}
				}
			}
			else
			{
				this.UnWireContainer(theContainer);
			}
		}

		private void WireUpContainer(Control container)
		{
			if (container != null)
			{
				// Already wired: return, so no handler is added twice.
				if (watchedDictionary.Contains(container))
				{
					return;
				}

				// The value is unused; only the key matters.
				watchedDictionary[container] = null;

				container.Layout += new LayoutEventHandler(UiToolbarManager_Layout);
				// Despite its name, ParentControlSizeChanged is what reacts to right-to-left
				// changes.
				container.RightToLeftChanged += new EventHandler(this.ParentControlSizeChanged);
				container.Disposed += new EventHandler(this.OnDisposed);
				WireUpSubControls(container);
			}
		}

		private void UnWireContainer(Control container)
		{
			if (container != null)
			{
				if (watchedDictionary.Contains(container) == false)
				{
					return;
				}
				// Returns early for containers that were never wired, so unwiring is safe to
				// repeat.
				UnWireSubControls(container);
				watchedDictionary.Remove(container);

				// Removing a new delegate with the same target and method detaches the original
				// handler.
				container.Layout -= new LayoutEventHandler(UiToolbarManager_Layout);
				container.RightToLeftChanged -= new EventHandler(this.ParentControlSizeChanged);
				container.Disposed -= new EventHandler(this.OnDisposed);
			}
		}

		private void WireUpSubControls(Control container)
		{
			// Added and removed child controls both reach the same handler.
			container.ControlAdded += new ControlEventHandler(ControlAddedToContainer);
			container.ControlRemoved += new ControlEventHandler(ControlAddedToContainer);
			// Children already present are processed at once.
			foreach(Control child in container.Controls)
			{
				ControlAddedToContainer(child);
			}
		}

		private void UnWireSubControls(Control container)
		{
			container.ControlAdded -= new ControlEventHandler(ControlAddedToContainer);
			container.ControlRemoved -= new ControlEventHandler(ControlAddedToContainer);
			foreach(Control child in container.Controls)
			{
				ControlRemovedFromContainer(child);
			}
		}

		private void UiToolbarManager_Layout(object sender, LayoutEventArgs e)
		{
			OnLayout(sender, e);
		}

		/// <summary>
		/// Adapter from the control event to the Control overload.
		/// </summary>
		private void ControlAddedToContainer(object sender, ControlEventArgs e)
		{
			ControlAddedToContainer(e.Control);
		}

		private void AddControlTracking(Control control)
		{
		}

		private void RemoveControlTracking(Control control)
		{
		}

		private void ControlAddedToContainer(Control control)
		{
			AddControlTracking(control);
		}

		private void ControlRemovedFromContainer(Control control)
		{
			RemoveControlTracking(control);
		}

		private void OnLayout(object sender, LayoutEventArgs e)
		{
			// AffectedComponent: Mono's layout passes name the affected control only there.
			if (e != null && e.AffectedComponent == parent)
			{
				// Reacts only when the layout event names the parent itself as the affected
				// component; the pane docks are then refreshed.
				if (this.PaneManager != null)
				{
					this.paneManager.RefreshDockLayout();
				}
				if(this.DesignTimeMode)
				{
					if (this.BandDockManager == null)
					{
						return;
					}
				}
				else
				{
					if (this.BandDockManager == null)
					{
						return;
					}
				}
			}
		}

		/// <summary>
		/// Builds the parts every instance needs: the components container, the customize image
		/// list and the toolbar tooltip.
		/// </summary>
		private void InitUIToolbarManager()
		{
			components =new Container();
			customizeImages = new ImageList();
			// The 16x16 size is the default until a layout load changes it.
			customizeImages.TransparentColor = Color.Transparent;
			Size s = Size.Empty;
			s.Width = 16;
			s.Height = 16;
			customizeImages.ImageSize = s;
			toolbarTips = new System.Windows.Forms.ToolTip();
			// ShowAlways lets toolbar tips appear even when their form is not the active window.
			toolbarTips.ShowAlways = true;
		}

		/// <summary>
		/// Fixed values: bands always drag with their contents and panes never do, whatever
		/// BandWindowDrag and PaneWindowDrag hold.
		/// </summary>
		internal bool ShowWindowContentsForBand
		{
			get
			{
				return true;
			}
		}

		internal bool ShowWindowContentsForPane
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// The manager of the dock areas; created on first use once a parent is set.
		/// </summary>
		[Category("Collections"), ReadOnly(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		internal BandLayoutManager BandDockManager
		{
			get
			{
				// Null until a parent exists.
				if(dockManager == null)
				{
					if(parent == null)
						return null;
					
					// The parent's layout is suspended while the docks are created and hosted, so
					// they are laid out in one pass.
					parent.SuspendLayout();
					dockManager = new BandLayoutManager(this);
					dockManager.Host = parent;
					parent.ResumeLayout(true);
				}
				return dockManager;
			}
			set
			{
				// The value must not be null; every dock in it is reparented to the current host
				// and pointed back at this manager.
				dockManager = value;
				foreach (Dock dck in dockManager)
				{
					dck.Parent = parent;
					dck.UiToolbarManager = this;
				}
			}
		}
		
		internal PaneDockManager PaneManager
		{
			get
			{
				// Created even without a parent; the host is attached later through the Parent
				// setter.
				if (paneManager == null)
				{
					paneManager = new PaneDockManager(parent, this);
				}
				// After a host change, InitializeHost runs on the next read.
				if (paneManager.hostNotWired)
				{
					paneManager.InitializeHost();
				}
				return paneManager;
			}
			set
			{
				paneManager = value;
			}
		}
		
		internal void LayoutEverything()
		{
			// The pane dock layout is refreshed only when the pane manager is not in live layout.
			if(this.paneManager != null && !paneManager.liveLayout)
			{
				this.paneManager.RefreshDockLayout();
			}
		}

		#region Bands
		internal Tool ActiveToolInternal
		{
			set
			{
				// Set-only. A visible customize form shows the new tool's description at once.
				activeTool = value;
				if (customizeForm!=null && customizeForm.Visible)
					customizeForm.UpdateDescription(value);
			}
		}
		#endregion

		#region Popups

		/// <summary>
		/// Returns a boolean indicating whether UiToolbarManager is shown in design mode.
		/// </summary>
		[Browsable(false)]
		internal bool DesignTimeMode
		{
			get
			{
				// True only when the component is sited and the site reports design mode.
				return this.Site!=null && this.Site.DesignMode;
			}
		}

		internal void ApplyLayoutChanges()
		{
			// Acts only with a host and with autoRedraw on; otherwise changes wait for the next
			// call.
			if(BandDockManager != null && autoRedraw)
			{
				// The band layout is recomputed before the docks are reordered.
				BandDockManager.RefreshLayout();
				this.RefreshDockLayout();

				// rebuild popup forms
				if (popupForms.Count == 0)
				{
					for (int x = 0; x < 2; x++)
					{
						PopupForm pp = new PopupForm(this, Parent);
						pp.CreateControl();
					}
					// While the pool is empty, the shared tool popup form is created if missing
					// and registered in popupOwnerList so that Dispose reaches it.
					if(toolPopup == null || toolPopup.IsDisposed || toolPopup.Disposing)
					{			
						toolPopup = new ToolPopupForm(this, parent);
						toolPopup.StartPosition = FormStartPosition.Manual;
						toolPopup.FormBorderStyle = FormBorderStyle.None;
						popupOwnerList.Add(toolPopup);
						toolPopup.ShowInTaskbar = false;
						Size s = Size.Empty;
						s.Width = 2;
						s.Height = 2;
						toolPopup.MinimumSize = s;
					}
					// The shadows made here are registered in popupOwnerList, unlike those
					// recreated by the shadow properties.
					if (fsShdwBottom == null)
					{
						fsShdwBottom = new ShadowForm();
						fsShdwBottom.sfType = ToolbarOrientation.FFromTop;
						this.popupOwnerList.Add(fsShdwBottom);
					}
					if (fsShdwTop == null)
					{
						fsShdwTop = new ShadowForm();
						fsShdwTop.sfType = ToolbarOrientation.FFromLeft;
						this.popupOwnerList.Add(fsShdwTop);
					}
				}
			}
		}

		#endregion

		#region Misc internal tooling functions

		internal Control FindControlByName(string name)
		{			
			// Returns null for a null or empty name, or when there is no host.
			if(name == null || name.Length == 0)
			{
				return null;
			}
			if (parent == null)
			{
				return null;
			}

			// Depth-first search from the host's children.
			return FindControl(name, this.parent.Controls);
		}

		/// <summary>
		/// Pre-order search: a control's own name is tested before its children, and its children
		/// before later siblings. Example: for [Panel p containing "x", then "x"], the "x" inside p
		/// is returned.
		/// </summary>
		private Control FindControl(string name, Control.ControlCollection col)
		{
			int c = col.Count;
			for(int i = 0; i<c; ++i)
			{
				Control ctrl = col[i];
				if (ctrl.Name == name)
				{
					return ctrl;
				}
				else if (ctrl.Controls.Count>0)
				{
					// check subs
					Control found = FindControl(name, ctrl.Controls);
					// The first match found in a subtree ends the whole search.
					if (found != null)
					{
						return found;
					}
				}
			}
			return null;
		}

		internal void SetToolTipText(Control ctrl, String caption, string shortcuts)
		{
			// Tooltips that are off leave existing tips unchanged.
			if(_displayTooltips)
			{
				// Example: "Save" with shortcut "Ctrl+S" becomes "Save (Ctrl+S)".
				if(_displayKeysTooltips && shortcuts != null && shortcuts.Length > 0)
				{
					caption = caption + " (" + shortcuts + ")";
				}
				// The tip is reassigned only when the tooltip is inactive or the text changed, so
				// the same tip is not reset on every call.
				if(!toolbarTips.Active || !toolbarTips.GetToolTip(ctrl).Equals(caption))
				{
					toolbarTips.Active = true;
					toolbarTips.SetToolTip(ctrl, caption);
				}
			}
		}

		internal bool IsToolTipShowing
		{
			get
			{
				// Reports the Active flag, not whether a tip is currently on screen.
				return this.toolbarTips.Active;
			}
		}

		internal void HideToolTip()
		{
			// Deactivates the tooltip; the next SetToolTipText call reactivates it because Active
			// is false.
			toolbarTips.Active = false;
		}
		#endregion

		#region GET Only collections for Internal use, only for speed.
		/// <summary>
		/// Thin pass-throughs to the color table; the names here and there do not match one to one,
		/// so painting code must use the property named here.
		/// </summary>
		internal Color BackColorDark
		{
			get
			{
				return this.colorManager.MenuSideColor;
			}
		}
		internal Color DockBeginGradient
		{
			get
			{	
				return this.colorManager.TitleEdgeColor;
			}
		}
		internal Color DockEndGradient
		{
			get
			{	
				return this.colorManager.HoverBackColor;
			}
		}
		internal Color BandBeginGradient
		{
			get
			{	
				return this.colorManager.TitleHighlightColor;
			}
		}
		internal Color BandEndGradient
		{
			get
			{	
				return this.colorManager.TitleHighlightEdge;
			}
		}
		internal Color BandBorder
		{
			get
			{	
				return this.colorManager.TextHighlightColor;
			}
		}
		internal Color MenuItemHover
		{
			get
			{	
				return this.colorManager.PressedFillColor;
			}
		}
		internal Color MenuItemChecked
		{
			get
			{	
				return this.colorManager.PressedBorderColor;
			}
		}
		internal Color MenuItemPressed
		{
			get
			{	
				return this.colorManager.CheckedBorderColor;
			}
		}
		internal Color UnusedItemBeginGradient
		{
			get
			{	
				return this.colorManager.GripBackColor;
			}
		}
		internal Color UnusedItemEndGradient
		{
			get
			{	
				return this.colorManager.GripColor;
			}
		}

		internal Color MoreToolsBeginGradient
		{
			get
			{	
				return this.colorManager.ScrollBarColor;
			}
		}
		internal Color MoreToolsDisplayed
		{
			get
			{	
				return this.colorManager.ContentHighlightColor;
			}
		}
		internal Color MoreToolsDisplayedEndGradient
		{
			get
			{	
				return this.colorManager.GlowColor;
			}
		}
		internal Color MoreToolsHover
		{
			get
			{	
				return this.colorManager.HighlightLightColor;
			}
		}
		internal Color MoreToolsHoverEndGradient
		{
			get
			{	
				return this.colorManager.GlowBorderColor;
			}
		}

		internal Color MoreToolsEndGradient
		{
			get
			{
				return this.colorManager.ScrollBarBorderColor;
			}
		}
		internal Color BackColorLight
		{
			get
			{	
				return this.colorManager.MenuBackColor;
			}
		}
		internal Color PressedColor
		{
			get
			{	
				return this.colorManager.CheckedFillColor;
			}
		}
		internal Color PressedColorGradientEnd
		{
			get
			{	
				return this.colorManager.CheckedHoverFillColor;
			}
		}
		internal Color TabBackColor
		{
			get
			{	
				return this.colorManager.TabBorderColor;
			}
		}
		internal Color HoverColor
		{
			get
			{	
				return this.colorManager.SelectedFillColor;
			}
		}
		internal Color HoverColorEndGradient
		{
			get
			{	
				return this.colorManager.HoverFillColor;
			}
		}
		internal Color PopupBorderColor
		{
			get
			{	
				return this.colorManager.SeparatorColor;
			}
		}
		internal Color PopupBackColor
		{
			get
			{	
				return this.colorManager.ShadowColor;
			}
		}
		internal Color CheckedColor
		{
			get
			{	
				return this.colorManager.HotBorderColor;
			}
		}
		internal Color CheckedColorGradientEnd
		{
			get
			{	
				return this.colorManager.SelectedBorderColor;
			}
		}
		internal Color DisabledTextColor
		{
			get
			{	
				return this.colorManager.DisabledTextColor;
			}
		}
		internal Color DisabledComboBack
		{
			get
			{	
				return this.colorManager.TitleBackColor;
			}
		}
		internal Color TextColor
		{
			get
			{	
				return this.colorManager.TextColor;
			}
		}
		internal Color BackTabTextColor
		{
			get
			{	
				return this.colorManager.TextDisabledBlend;
			}
		}
		internal Color FloatingBandBorderColor
		{
			get
			{
				return this.colorManager.DragHandleColor;
			}
		}
		internal Color GrabHandleColor
		{
			get
			{
				return this.colorManager.ButtonBorderPressedColor;
			}
		}
		internal Color SeparatorColor
		{
			get
			{
				return this.colorManager.ButtonBorderColor;
			}
		}
		internal Color ToolbarBackColor
		{
			get
			{
				return this.colorManager.BackColor;
			}
		}
		internal Color DisabledImageColor
		{
			get
			{
				return this.colorManager.ButtonBorderCheckedColor;
			}
		}
		internal Color EzMdiBackColor
		{
			get
			{
				return this.colorManager.ChromeColor;
			}
		}
		internal Color EzMdiTabStartColor
		{
			get
			{
				return this.colorManager.LightEdgeColor;
			}
		}
		internal Color EzMdiTabEndColor
		{
			get
			{
				return this.colorManager.FrameColor;
			}
		}
		internal Color EzMdiBorderColor
		{
			get
			{
				return this.colorManager.ControlDarkColor;
			}
		}
		internal Color EzMdiSelectedBorderColor
		{
			get
			{
				return this.colorManager.BorderSoftColor;
			}
		}
		internal Color GradientActiveCaption
		{
			get
			{
				return this.colorManager.AccentColor;
			}
		}
		internal Color GradientInactiveCaption
		{
			get
			{
				return this.colorManager.SeparatorLightColor;
			}
		}
		
		#endregion
		internal bool CustomizeMode
		{
			get
			{
				// Customize mode is the same as CurrentMode being Customize.
				return (currentMode == CurrentModeTypes.Customize);
			}
			set
			{
				// Setting true only changes the mode.
				if(value)
				{
					currentMode = CurrentModeTypes.Customize;
				}
				else
				{
					currentMode = CurrentModeTypes.Normal;

					// Leaving customize mode re-lays out the bands unless the customize form is
					// still showing. This needs a Parent, since BandDockManager is null without
					// one.
					if(customizeForm == null || !customizeForm.Visible)
					{
						BandDockManager.RefreshBandLayouts();
					}
				}
				this.Refresh();
			}
		}
		internal System.Collections.ArrayList OwnedPopupForms
		{
			get
			{
				// The live list, not a copy.
				return this.popupOwnerList;
			}
		}
		/// <summary>
		/// Returns the shared tool popup form, recreating it when it has been disposed.
		/// </summary>
		internal ToolPopupForm ToolForm
		{
			get
			{
				// Recreated when missing or disposed; a stale instance is first dropped from
				// popupOwnerList.
				if (toolPopup == null || 
					toolPopup.IsDisposed ||
					toolPopup.Disposing)
				{
					if(toolPopup!=null)
					{
						popupOwnerList.Remove(toolPopup);
					}
					toolPopup = new ToolPopupForm(this, parent);
					toolPopup.StartPosition = FormStartPosition.Manual;
					toolPopup.FormBorderStyle = FormBorderStyle.None;
					popupOwnerList.Add(toolPopup);
					toolPopup.ShowInTaskbar = false;
					Size s = Size.Empty;
					s.Width = 2;
					s.Height = 2;
					// The 2x2 minimum size keeps the borderless form from collapsing to nothing.
					toolPopup.MinimumSize = s;
				}
				return toolPopup;
			}
		}
       
		internal string LastImagePath
		{
			get
			{
				// Holds the editor state between uses; nothing here reads it.
				return lastClickPath;
			}
			set
			{
				this.lastClickPath = value;
			}
		}

		internal System.Drawing.Rectangle LastImageEditorBounds
		{
			get
			{
				// Bounds kept for the image editor between uses.
				return lastImageBounds;
			}
			set
			{
				this.lastImageBounds = value;
			}
		}

		private void UiToolbarManager_CollectionChanged(object sender, EventArgs e)
		{
			// Band changes redraw the bands only while a host exists and autoRedraw is on.
			if(BandDockManager != null && autoRedraw)
			{
				int c = Bands.Count;
				for (int i=c-1; i>0; i--)
				{
					bands[i].Refresh();
				}
			}
		}
		private void OnCustomizeFormClose(object sender, EventArgs e)
		{
			// Re-lays out the bands before orphaned forms are closed and the bands redrawn.
			BandDockManager.RefreshBandLayouts();
			// Forms left over from customizing are closed.
			BandDockManager.CloseOrphanForms();
			Refresh();
			// CustomizeFormHide is raised after the layout has settled.
			this.RaiseCustomizeFormHide();


			// The hosting form is activated again, whether the parent is that form itself or a
			// control inside it.
			if (this.parent is Form)
			{
				((Form)this.parent).Activate();
			}
			else 
			{
				if (this.parent.FindForm()!=null)
				{
					this.parent.FindForm().Activate();
				}
			}
			// Without a window manager Mono activates nothing: the form's control takes the focus.
			if (this.parent.FindForm() != null && this.parent.FindForm().ActiveControl != null)
				this.parent.FindForm().ActiveControl.Focus();
					
		}
		private void COmmands_Changed(object sender, System.EventArgs e)
		{
		}

		#region Interfacing with Design Surface
		/// <summary>
		/// Gets or sets the Site of UiToolbarManager.
		/// </summary>
		[Description("Gets or sets the Site of UiToolbarManager.")]
		public override ISite Site
		{
			get
			{
				// Returns the site the base Component holds.
				return base.Site;
			}
			set
			{
				// The base site is assigned first, so GetService resolves through the new site;
				// with a null site both lookups return null.
				base.Site = value;
				// Component changes trigger a relayout in OnComponentAdded and are relayed through
				// TbmComponentChanged.
				this.csvc = this.GetService(typeof(IComponentChangeService)) as IComponentChangeService;
				if(this.csvc != null)
				{
					this.csvc.ComponentAdded += new ComponentEventHandler(OnComponentAdded);
					this.csvc.ComponentChanged += new ComponentChangedEventHandler(RaiseTbmComponentChanged);
				}

				// Designer selection changes are mirrored by OnSelectionChanged.
				this.selsvc = this.GetService(typeof(ISelectionService)) as ISelectionService;
				if(this.selsvc != null)
				{
					this.selsvc.SelectionChanged += new EventHandler(OnSelectionChanged);
				}

			}
		}

		/// <summary>
		/// Takes a component out of the designer container without destroying it, and only when
		/// both it and this manager are sited.
		/// </summary>
		internal void RemoveDesignComponent(System.ComponentModel.IComponent cmp)
		{			
			if(this.Site != null)
			{
				if(cmp.Site != null)
				{
					IDesignerHost host = (IDesignerHost)this.GetService(typeof(IDesignerHost));
					if(host != null)
					{
						try
						{
							// Any failure from the host propagates to the caller.
							host.Container.Remove(cmp);
						}
						catch (Exception e)
						{
							throw e;
						}
						finally
						{
							host = null;
						}
					}
				}
			}
		}/*END:*/

		/// <summary>
		/// Destroys a component through the designer host, and only when both it and this manager
		/// are sited.
		/// </summary>
		internal void DestroyDesignComponent(System.ComponentModel.IComponent cmp)
		{			
			if(this.Site != null)
			{
				if(cmp.Site != null)
				{
					IDesignerHost host = (IDesignerHost)this.GetService(typeof(IDesignerHost));

					if(host != null)
					{
						try
						{
							// A NullReferenceException from the host is swallowed; other
							// exceptions propagate.
							host.DestroyComponent(cmp);
						}
						catch (NullReferenceException )
						{
						}
						finally
						{
							host = null;
						}
					}
				}
			}
		}/*END:*/

		/// <summary>
		/// Does nothing when this manager is not sited or there is no designer host.
		/// </summary>
		internal void AddDesignComponent(System.ComponentModel.IComponent c, string strName)
		{
			if(this.Site != null)
			{
				IDesignerHost host = (IDesignerHost)this.GetService(typeof(IDesignerHost));

				if(host != null)
				{
					// An empty name lets the container choose one.
					if(strName == null || strName.Length == 0)
					{
						host.Container.Add(c);
					}
					else
					{
						host.Container.Add(c, strName);
					}
					host = null;
				}
			}
		}

		/// <summary>
		/// Null when unsited or without a designer host; host failures propagate.
		/// </summary>
		internal object CreateDesignComponent(Type theType)
		{
			if(this.Site != null)
			{
				IDesignerHost host = (IDesignerHost)this.GetService(typeof(IDesignerHost));
				if(host != null)
				{
					try
					{
						return host.CreateComponent(theType);
					}
					catch (Exception e)
					{
						throw e;
					}
					finally
					{
						host = null;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// An empty name falls back to an unnamed component.
		/// </summary>
		internal object CreateNamedDesignComponent(Type theType, string name)
		{
			// cannot pass in invalid or empty string
			if(name == null || name.Length == 0)
			{
				return CreateDesignComponent(theType);
			}

			if(this.Site != null)
			{
				IDesignerHost host = (IDesignerHost)this.GetService(typeof(IDesignerHost));
				if(host != null)
				{
					try
					{
						return host.CreateComponent(theType, name);
					}
					catch (Exception ce)
					{
						// A failure is shown in a message box before being rethrown.
						MessageBox.Show("Error creating " + name + " of type " + theType.ToString() + ce.ToString());
						throw ce;
					}
					finally
					{
						host = null;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Without a site or a name service, every name counts as valid.
		/// </summary>
		internal bool IsValidComponentName(string name)
		{					
			if(this.Site != null)
			{
				INameCreationService create = (INameCreationService)GetService(typeof(INameCreationService));
				if(create != null)
				{
					return create.IsValidName(name);
				}
			}
			return true;
		}
		/// <summary>
		/// Appends the smallest number from 1 upward that the name service accepts. Example: if
		/// "DockTop1" is refused and "DockTop2" accepted, the result is "DockTop2". Without a site
		/// or service, the base name comes back unchanged.
		/// </summary>
		internal string MakeUniqueComponentName(string baseName)
		{
			if(this.Site != null)
			{
				INameCreationService create = (INameCreationService)GetService(typeof(INameCreationService));
				if(create != null)
				{
					// The loop only ends when the service accepts a name.
					int i = 1;
					// generate a different name for this control
					while(!create.IsValidName(baseName + i))
						i++;
	
					baseName = baseName + i;
				}
			}
			return baseName;
		}

		/// <summary>
		/// Null when unsited, without a host, or when no component has that name.
		/// </summary>
		internal object FindDesignComponent(string strName)
		{
			if(this.Site != null)
			{
				IDesignerHost host = (IDesignerHost)this.GetService(typeof(IDesignerHost));

				if(host != null)
				{
					return host.Container.Components[strName];
				}
			}
			return null;
		}

		#endregion

		#region Enforcing Restrictions
		/// <summary>
		/// Creates the four default dock areas when none exist, reusing names of pending dock areas.
		/// </summary>
		internal void EnsureDockAreas()
		{
			// Needs a Parent. The four dock areas are created only when none exist; ArrangeDocks
			// runs either way.
			if(BandDockManager.Count == 0)
			{
				// use defaults
				string topstr = MakeUniqueComponentName(Dock.DockTopName);
				// The defaults are made unique before any pending dock can override them.
				string rightstr = MakeUniqueComponentName(Dock.DockRightName);
				string bottomstr = MakeUniqueComponentName(Dock.DockBottomName);
				string leftstr = MakeUniqueComponentName(Dock.DockLeftName);

				// unless the dock panel is storing a non-default name
				if(pendingDocks.Count > 0)
				{
					Dock d;
					string key;
					// find the unused dockers
					for(int i = pendingDocks.Count - 1; i >= 0; i--)
					{
						// Walked from the end, so for two pending docks with the same prefix, the
						// one earlier in the list is applied last and wins. Names matching no
						// prefix are simply dropped.
						d = pendingDocks[i] as Dock;
						key = d.Name;
						if (key.StartsWith(Dock.DockTopName))
						{
							topstr = key;
						}
						else if (key.StartsWith(Dock.DockRightName))
						{
							rightstr = key;
						}
						else if (key.StartsWith(Dock.DockBottomName))
						{
							bottomstr = key;
						}
						else if (key.StartsWith(Dock.DockLeftName))
						{
							leftstr = key;
						}
						// Every pending dock is consumed, matched or not.
						pendingDocks.RemoveAt(i);
					}
				}

				// Created in the order Top, Right, Bottom, Left.
				dockManager.CreateDock(DockAreaTypes.Top, topstr);
				dockManager.CreateDock(DockAreaTypes.Right, rightstr);
				dockManager.CreateDock(DockAreaTypes.Bottom, bottomstr);
				dockManager.CreateDock(DockAreaTypes.Left, leftstr);
			}
			// Runs whether or not docks were just created.
			dockManager.ArrangeDocks();
		}
		#endregion

		#region Commands

		internal void SelectDesignComponent(System.ComponentModel.IComponent c )
		{
			// Changes the selection only when the component is not already selected.
			if ((selsvc != null) && !(selsvc.GetComponentSelected(c)))
			{
				ArrayList selectionArray = new ArrayList();
				// A null component selects nothing, which clears the selection.
				if (c != null)
				{
					selectionArray.Add(c);
				}
				selsvc.SetSelectedComponents(selectionArray, SelectionTypes.Replace);
			}
		}

		private void OnSelectionChanged(object sender, EventArgs e)
		{
			// Needs the selection service and both managers; BandDockManager is null without a
			// host.
			if(BandDockManager == null || selsvc == null || PaneManager == null)
			{
				return;
			}
			// Only the primary selection is mirrored.
			object o = selsvc.PrimarySelection;
			
			// No selection clears both the dock and the pane highlights.
			if(o == null)
			{
				this.dockManager.ResetSelection();
				this.paneManager.ClearActivePane();
			}
			else if(o is Band)
			{
				this.paneManager.ClearActivePane();
				this.dockManager.SelectBand(o as Band);
			}
			else if(o is Tool)
			{
				this.paneManager.ClearActivePane();
				this.dockManager.SetActiveTool(o as Tool);
			}
			else if(o is Pane)
			{
				// A pane selection clears band selection and activates the pane's selected window.
				this.dockManager.ResetSelection();
				
				// A pane with no selected window is treated as no selection.
				if(((Pane)o).SelectedToolWindow != null)
				{
					this.paneManager.SetActiveToolWindow(((Pane)o).SelectedToolWindow);
				}
				else
				{
					this.paneManager.ClearActivePane();
					o = null;
				}
			}
			else if(o is ToolWindow)
			{
				this.dockManager.ResetSelection();
				this.paneManager.SetActiveToolWindow(o as ToolWindow);
			}
			else
			{
				this.paneManager.ClearActivePane();
				this.dockManager.ResetSelection();
			}

			// Listeners receive the component, or null when nothing applies.
			if (o == null)
			{
				RaiseSelectedTbmComponentChanged(null);
				return;
			}
			// Selected objects that are not Components are reported as null.
			if (o is System.ComponentModel.Component)
			{
				RaiseSelectedTbmComponentChanged(o as System.ComponentModel.Component);
				return;
			}
			RaiseSelectedTbmComponentChanged(null);
		}

		#endregion
		
		internal CustomizeForm CustomizationForm
		{
			get
			{
				// The form Customization last created; it may already be closed.
				return this.customizeForm;
			}
			set
			{
				this.customizeForm = value;
			}
		}// customizeForm

		internal void RefreshDockLayout()
		{
			// This method does the final determination on the layout of our Toolbars
			// once everything has been moved around and set up.
			if(parent == null)
			{
				// Does nothing without a host.
				return;
			}
			// All z-order changes happen inside a single parent layout pass.
			parent.SuspendLayout();
			if (this.paneManager != null)
			{
				// WinForms lays out docked controls from the back of the z-order forward, so the
				// z-order decides which edge space the pane panels and the docks take.
				this.paneManager.SendPanelsToBack();
			}
			if (this.dockManager != null)
			{
				this.dockManager.ReorderDocks();
			}
			// Resuming with true performs the pending layout now.
			parent.ResumeLayout(true);
		}// RefreshDockLayout

		/// <summary>
		/// A dock changed its thickness: the parent lays its docked controls out again, and the
		/// tool windows with them.
		/// </summary>
		internal void UpdateParentLayout()
		{
			// A host is required. After the parent's own layout, LayoutEverything refreshes the
			// pane docks unless they are in live layout.
			if (parent != null)
			{
				parent.PerformLayout();
				LayoutEverything();
			}
		}

		/// <summary>
		/// The names the dockable bands use for ApplyLayoutChanges and RecordBandPropertyChange.
		/// </summary>
		internal void RedockBands()
		{
			// A plain alias of ApplyLayoutChanges, with the same autoRedraw gate.
			ApplyLayoutChanges();
		}

		internal void PropertyChangedHandler(Band band, string property, object value, ToolbarFeature pt)
		{
			// Forwards band property changes to the difference log.
			RecordBandPropertyChange(band, property, value, pt);
		}

		internal void OnComponentAdded(object sender, ComponentEventArgs e)
		{
			// Uses the field, so a component added before the docks exist creates nothing.
			if(dockManager != null && autoRedraw)
			{
				this.BandDockManager.RefreshLayout();
				this.Refresh();
			}
		}


		#region {Serialize/Deserialize usage changes}

		internal void RecordPropertyChange(string property, object value, ToolbarFeature pt)
		{
			// Nothing is logged during a batch load, including construction and layout loading.
			if(fDoingBatchLoad) return;

			// create a difference item
			UsageRecord d = new UsageRecord("", property, ToolbarSizeMode.UiToolbarManager, pt, value, typeof(UiToolbarManager).ToString(), this);
			// Manager-level records use an empty name and the property name with the
			// UiToolbarManager mode.
			differenceEngine.AddOrReplace(d);
			// Needs the dock manager, which exists only once a host is set.
			this.BandDockManager.FlagBandDiff();
		}
		/// <summary>
		/// Specifically for applying differences to Tool objects.
		/// </summary>
		/// <param name="tool">The Tool object that the diff applies to.</param>
		/// <param name="property">The property name.</param>
		/// <param name="value">The new value of the property.</param>
		internal void RecordToolPropertyChange(Tool tool, string property, object value, ToolbarFeature pt)
		{
			// Skipped for a tool with no band, or whose band suppresses layout.
			if(fDoingBatchLoad || tool.ParentBand == null || tool.ParentBand.suppressLayout)
			{
				return;
			}

			// create a difference item
			UsageRecord d = new UsageRecord(tool.Name, property, ToolbarSizeMode.Tool, pt, value, tool.GetType().ToString(), this);
			// Keyed by the tool's name and the property, with the tool's type recorded.
			differenceEngine.AddOrReplace(d);
		}

		internal void RecordBandPropertyChange(Band band, string property, object value, ToolbarFeature pt)
		{
			// Skipped during batch loads and while the band suppresses layout.
			if(fDoingBatchLoad || band.suppressLayout)			
			{
				return;
			}

			// can't save difference for unnamed bands!!!
			if(band.Name == null)
			{
				return;
			}

			// Unnamed bands never reach this point.
			UsageRecord d = new UsageRecord(band.Name, property, ToolbarSizeMode.Band, pt, value, band.GetType().ToString(), this);
			differenceEngine.AddOrReplace(d);
		}

		internal void RecordToolMove(string toolName, string bandName, int index, ToolbarFeature pt)
		{
			if(fDoingBatchLoad)
				return;

			// Placement records put the band name in the property slot and the position in the
			// value.
			UsageRecord d = new UsageRecord(toolName, bandName, ToolbarSizeMode.ToolBandPlacement, pt, index, string.Empty, this);
			differenceEngine.AddOrReplace(d);
		}

		/// <summary>
		/// Used for creating a band.
		/// </summary>
		/// <param name="bandName"></param>
		/// <param name="bandType"></param>
		/// <param name="ownerTool"></param>
		internal void RecordBandAdded(string bandName, string bandType, string ownerTool)
		{
			if(fDoingBatchLoad)
				return;

			// The band type is the value and the owning tool's name goes in the type slot.
			UsageRecord d = new UsageRecord(bandName, string.Empty, ToolbarSizeMode.BandCreation, ToolbarFeature.String, bandType, ownerTool, this);
			differenceEngine.AddOrReplace(d);
		}

		/// <summary>
		/// Used for tool creation
		/// </summary>
		/// <param name="toolName"></param>
		/// <param name="toolType"></param>
		internal void RecordToolAdded(string toolName, string bandName, int index, string toolType)
		{
			if(fDoingBatchLoad)
				return;

			// Two records result: the creation below and the placement that follows.
			UsageRecord d = new UsageRecord(toolName, bandName, ToolbarSizeMode.ToolCreation, ToolbarFeature.String, toolType, string.Empty, this);
			differenceEngine.AddOrReplace(d);
			// then store the placement information, too
			RecordToolMove(toolName, bandName, index, ToolbarFeature.Int);
		}

		internal void RecordToolWindowState(ToolWindow toolWindow)
		{
			if(fDoingBatchLoad)
			{
				return;
			}
			// Three records are made: creation, docked size and floating state.
			UsageRecord creationRecord = new UsageRecord(toolWindow.Name, string.Empty, ToolbarSizeMode.ToolWindowCreation, ToolbarFeature.Object, null, typeof(ToolWindow).ToString(), this);
			differenceEngine.AddOrReplace(creationRecord);
			UsageRecord dockedSizeRecord = new UsageRecord(toolWindow.Name, "DockedSize", ToolbarSizeMode.ToolWindow, ToolbarFeature.Size, toolWindow.DockedSize, typeof(ToolWindow).ToString(), this);
			differenceEngine.AddOrReplace(dockedSizeRecord);
			UsageRecord floatingRecord = new UsageRecord(toolWindow.Name, "Floating", ToolbarSizeMode.ToolWindow, ToolbarFeature.Boolean, toolWindow.Floating, typeof(ToolWindow).ToString(), this);
			differenceEngine.AddOrReplace(floatingRecord);
			
			// Needs a host, like RecordPropertyChange.
			this.BandDockManager.FlagBandDiff();
		}

		internal void RecordToolWindowChange(ToolWindow toolWindow, string property, object value, ToolbarFeature pt)
		{
			if(fDoingBatchLoad)
				return;

			UsageRecord d = new UsageRecord(toolWindow.Name, property, ToolbarSizeMode.ToolWindow, pt, value, typeof(ToolWindow).ToString(), this);
			differenceEngine.AddOrReplace(d);
			// Needs a host, like RecordPropertyChange.
			this.BandDockManager.FlagBandDiff();
		}

		internal void ClearChangeLog()
		{
			// Empties the log; the next differential save writes no changes.
			differenceEngine.Clear();
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// In the designer, disposal is left to the design host, and a second call is a no-op.
			// The finalizer (disposing false) leaves the bands and forms, which it may not touch.
			if(disposed || DesignTimeMode || !disposing)
				return;

			// Marked first, so OnDisposed, triggered while the container is torn down, does not
			// re-enter.
			disposed = true;
			if (disposing && dockManager != null)
			{
				// Dock resources are released before the container is unwired.
				dockManager.ReleaseResources();
			}
			// Stops layout, right-to-left and Disposed callbacks from the host.
			this.UnWireContainer(Parent);

			// Detaches from the static event, so the process no longer keeps this instance alive.
			Microsoft.Win32.SystemEvents.UserPreferenceChanged -= new Microsoft.Win32.UserPreferenceChangedEventHandler(OnUserPreferenceChanged);

			// Bands are unhooked, cleared and dropped; a later Bands read would build a new, empty
			// collection.
			if (this.bands != null)
			{
				this.bands.CollectionChanged -= new EventHandler(this.UiToolbarManager_CollectionChanged);
				this.bands.Clear();
				this.bands = null;
			}

			// Commands are unhooked, cleared and disposed.
			if (this.commands != null)
			{
				this.commands.CollectionChanged -= new EventHandler(this.COmmands_Changed);
				this.commands.Clear();
				this.commands.Dispose();
				this.commands = null;
			}

			if(toolbarTips != null)
			{
				toolbarTips.RemoveAll();
				toolbarTips.Dispose();
				toolbarTips = null;
			}

			// The tool popup leaves popupOwnerList before disposal, so the owned-form pass below
			// does not dispose it twice.
			if(toolPopup != null)
			{
				if(popupOwnerList.Contains(toolPopup))
				{
					popupOwnerList.Remove(toolPopup);
				}
				toolPopup.Dispose();
				toolPopup = null;
			}
			if (fsShdwBottom!=null)
			{
				if (popupOwnerList.Contains(fsShdwBottom))
				{
					popupOwnerList.Remove(fsShdwBottom);
				}
				fsShdwBottom.Dispose();
				fsShdwBottom = null;
			}
			if(fsShdwTop!=null)
			{
				if (popupOwnerList.Contains(fsShdwTop))
				{
					popupOwnerList.Remove(fsShdwTop);
				}
				fsShdwTop.Dispose();
				fsShdwTop = null;
			}

			// dispose all popup forms and clear the arraylist
			if (popupForms!=null)
			{
				// Pooled popup forms are disposed from the end and the pool emptied.
				for (int x = popupForms.Count-1; x>=0 ; x--)
				{
					PopupForm form = this.popupForms[x] as PopupForm;

					if (form != null)
					{
						form.Dispose();
					}
				}
				this.popupForms.Clear();
			}

			// dispose all owned forms and clear the arraylist
			if (popupOwnerList != null)
			{
				// Every remaining owned form is disposed and the list cleared.
				for (int x = popupOwnerList.Count-1; x>=0; x--)
				{
					Form frm = this.popupOwnerList[x] as Form;

					if (frm != null)
					{
						frm.Dispose();
					}
				}
				this.popupOwnerList.Clear();
			}
			
			//
			// EzMdiChild cleanup
			//

			if(this.ezMdiChildForms != null)
			{
				// EzMdi children still alive are disposed with the manager.
				for(int i = ezMdiChildForms.Count - 1; i >= 0; i--)
				{
					Form f = ezMdiChildForms[i] as Form;
					
					if(f != null && !f.Disposing && !f.IsDisposed)
					{
						f.Dispose();
					}
				}
				this.ezMdiChildForms.Clear();
				this.ezMdiChildForms = null;
			}

			if (about != null)
			{
				about.Dispose();
				about = null;
			}

			// The menu font is disposed with the manager.
			if (popupFont != null)
			{
				popupFont.Dispose();
				popupFont = null;
			}

			if(differenceEngine != null)
			{
				differenceEngine.Clear();
			}

			// The background image is disposed, including one supplied by the caller.
			if(image != null)
			{
				image.Dispose();
				image = null;
			}

			// Both image holders are released.
			if(customizeImages != null)
			{
				customizeImages.Dispose();
				customizeImages = null;
			}

			if(imageManager != null)
			{
				imageManager.ClearImages();
				imageManager = null;
			}
			// Pane resources are released after the forms are gone.
			if (this.PaneManager != null)
			{
				this.PaneManager.ReleaseResources();
			}

			if(this.panesToRemove != null)
			{
				this.panesToRemove.Clear();
				this.panesToRemove = null;
			}
			
			if( colorManager != null)
			{
				this.colorManager = null;
			}

			if(this.pendingDocks != null)
			{
				this.pendingDocks.Clear();
				this.pendingDocks = null;
			}

			if(this.reserveList != null)
			{
				this.reserveList.Clear();
				this.reserveList = null;
			}
			// Designer service subscriptions are removed so the services no longer reference this
			// instance.
			if (this.csvc != null)
			{
				this.csvc.ComponentAdded -= new ComponentEventHandler(OnComponentAdded);
				this.csvc.ComponentChanged -= new ComponentChangedEventHandler(RaiseTbmComponentChanged);
				this.csvc = null;
			}

			if (this.selsvc != null)
			{
				this.selsvc.SelectionChanged -= new EventHandler(OnSelectionChanged);
				this.selsvc = null;
			}
			
			// The event handler list is disposed before the base Component finishes disposing.
			if(this.Events != null)
			{
				this.Events.Dispose();
			}
			base.Dispose (disposing);
		}

		internal static bool reservedFlagOne = false;
		internal static bool reservedFlagTwo = false;
		/// <summary>
		/// Shared by all managers in the process, and updated by every AdaptiveUIThreshold setter.
		/// </summary>
		internal static int adaptiveThresholdShared = 100;
		/// <summary>
		/// Once set, no later instance in the process shows the evaluation form.
		/// </summary>
		internal static bool evaluationFormShown = false;

		/// <summary>
		/// Limits binary layout deserialization to the fonts and images a layout holds.
		/// </summary>
		private sealed class LayoutSerializationBinder : System.Runtime.Serialization.SerializationBinder
		{
			/// <summary>
			/// The type names a binary layout may deserialize: fonts with the two enums their
			/// serialized data refers to, bitmaps, metafiles and the image list stream.
			/// </summary>
			private static readonly string[] allowedTypes = new string[]
			{
				"System.Drawing.Font",
				"System.Drawing.FontStyle",
				"System.Drawing.GraphicsUnit",
				"System.Drawing.Bitmap",
				"System.Drawing.Imaging.Metafile",
				"System.Windows.Forms.ImageListStreamer"
			};

			public override Type BindToType(string assemblyName, string typeName)
			{
				// Only the type name is compared, exactly; the assembly name is not checked. Any
				// other type throws SerializationException with the same message as other load
				// failures.
				if (Array.IndexOf(allowedTypes, typeName) < 0)
				{
					throw new System.Runtime.Serialization.SerializationException("Invalid Layout format");
				}
				// Resolved with the assembly name recorded in the stream.
				return Type.GetType(typeName + ", " + assemblyName);
			}
		}
	}
}
