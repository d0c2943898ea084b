/*
 * Provides a design-time editor for a UiToolbarManager: three trees mirror its commands, bands and
 * tool windows, and property grids show the selected object. The constructor subscribes to the
 * manager's collection and component events; the handlers rebuild the affected tree while keeping
 * the selected node and the expanded nodes. A second, private UiToolbarManager hosted on the form
 * supplies the editor's own menu, toolbar and right-click menus. Every tool click in those bars
 * reaches OnToolClick, which dispatches on the clicked tool's text to create, delete or re-image
 * components and registers or destroys them through AddDesignComponent and DestroyDesignComponent.
 * Dispose removes the same event subscriptions that the constructor adds.
 */
namespace DataDynamics.SharpUI.Toolbars
{
 #region Using Directives

 using System;
 using System.Drawing;
 using System.Collections;
 using System.ComponentModel;
 using System.Windows.Forms;
 using System.Drawing.Drawing2D;
 using System.Globalization;

 #endregion

 /// <summary>
 /// The form holds no model of its own: every tree node wraps a live object of toolbarManager, and
 /// edits write straight through to that object.
 /// </summary>
 internal class ToolbarsDesignerForm : System.Windows.Forms.Form
 {

  /// <summary>
  /// The manager being edited; every tree, grid and command handler reads from it and applies
  /// changes to it.
  /// </summary>
  private UiToolbarManager toolbarManager;
  private System.Windows.Forms.Panel pnlButtons;
  private System.Windows.Forms.TabControl tabDesigner;
  private System.Windows.Forms.Button btnClose;
  private System.Windows.Forms.Button btnKeyboard;
  private System.Windows.Forms.TabPage pagCommands;
  private System.Windows.Forms.Label lblCommandsMiniHelp;
  private System.Windows.Forms.Panel pnlCommands;
  private System.Windows.Forms.Splitter splitCommands;
  private System.Windows.Forms.TabPage pagBands;
  private System.Windows.Forms.Label lblToolbarsMiniHelp;
  private System.Windows.Forms.TabPage pagToolWindows;
  private System.Windows.Forms.TreeView tvBands;
  private System.Windows.Forms.Splitter splitter1;
  private System.Windows.Forms.PropertyGrid pgBands;
  private System.Windows.Forms.PropertyGrid pgCommands;
  private System.Windows.Forms.OpenFileDialog dlgOpenLayout;
  private System.Windows.Forms.SaveFileDialog dlgSaveLayout;
  private System.Windows.Forms.ImageList ilTreeImages;
  private System.Windows.Forms.ImageList ilToolbarImages;
  private System.Windows.Forms.Label lblToolWindowsMiniHelp;
  private System.Windows.Forms.TreeView tvToolWindows;
  private System.Windows.Forms.Splitter splitter2;
  private System.Windows.Forms.PropertyGrid pgToolWindows;
  private System.Windows.Forms.TabControl tabBands;
  private System.Windows.Forms.TabPage pagProperties;
  private System.Windows.Forms.TabPage pagBuiltCommands;
  private System.Windows.Forms.TreeView tvBuiltCommands;
  private System.ComponentModel.IContainer components;
  private System.Windows.Forms.TreeView tvCommands;

  /// <summary>
  /// Keys of the custom images appended to ilImages, as "COMMAND", "COMMAND_REF", "TOOLWINDOW" or
  /// "TOOL" followed by the object's name; the key at position i belongs to image index i +
  /// customImageOffset. A key seen again overwrites its image slot in place, while a renamed object
  /// gets a new key and slot.
  /// </summary>
  private System.Collections.ArrayList arrCommandImages = new System.Collections.ArrayList();
  /// <summary>
  /// Separate manager built in CreateTempTbManager and parented to this form; its bands are the
  /// designer's own menu, toolbar and context popups, and it is disposed together with the form.
  /// </summary>
  private UiToolbarManager manFadeTest;
  /// <summary>
  /// One-shot hover timer for drags over the trees: each DragOver restarts it when the pointer
  /// reaches a new node, and Tick expands that node if the pointer is still on it.
  /// </summary>
  private System.Windows.Forms.Timer tmrCommandDrag;
  /// <summary>
  /// Last node a drag passed over in tvCommands or tvBands; set only by the DragOver handlers and
  /// compared against by TmrCommandDrag_Tick.
  /// </summary>
  private System.Windows.Forms.TreeNode nodeDropTarget;
  /// <summary>
  /// Folder of the last layout file loaded or saved; while it is empty the file dialogs open in
  /// their default folder.
  /// </summary>
  private string strDir = "";
  /// <summary>
  /// The image index fields stay -1 until the constructor appends each image to ilImages and
  /// records the position where it landed.
  /// </summary>
  private int iActiveBar = -1;
  private int iToolbars = -1;
  private int iStatusbars = -1;
  private int iMenubars = -1;
  private int iPopupMenus = -1;
  private int iPopupToolbars = -1;
  private int iCommands = -1;
  private int iCommandReference = -1;
  private int iButtonCommand = -1;
  private int iEditCommand = -1;
  private int iListCommand = -1;
  private int iMDIListCommand = -1;
  private int iPopupCommand = -1;
  private int iButtonSubCommand = -1;
  private int iEditSubCommand = -1;
  private int iListSubCommand = -1;
  private int iMDISubCommand = -1;
  private int iPopupSubCommand = -1;
  private int iPushButton = -1;
  private int iEdit = -1;
  private int iList = -1;
  private int iSeparator = -1;
  private int iMDIList = -1;
  private int iMenu = -1;
  private int iControl = -1;
  private int iComboDrop = -1;
  private int iToolWindow = -1;
  private int iSaveLayout = -1;
  private int iOpenLayout = -1;
  private System.Windows.Forms.ImageList ilImages;
  private System.Windows.Forms.TabPage pagOptions;
  private System.Windows.Forms.PropertyGrid pgToolbarManager;
  /// <summary>
  /// Offset from an arrCommandImages position to the ilImages index; the first custom key maps to
  /// index 32 and the third to 34, so this value has to match the count of images held before the
  /// first custom one.
  /// </summary>
  private int customImageOffset = 32;

  #region Constructor

  /// <summary>
  /// Creates a designer form to modify Toolbars at design time.
  /// </summary>
  public ToolbarsDesignerForm(UiToolbarManager tbm)
  {
   // The manager is stored and its events hooked before InitializeComponent, so the handlers test
   // the trees for null and disposal before touching them.
   this.toolbarManager = tbm;
   // Property changes on manager components (names, images, categories, sub bands) go to
   // toolbarManager_TbmComponentChanged, which retitles or rebuilds the matching tree.
   this.toolbarManager.TbmComponentChanged += new System.ComponentModel.Design.ComponentChangedEventHandler(toolbarManager_TbmComponentChanged);
   // Selection changes reported by the manager are shown in the property grid of whichever tree is
   // visible.
   this.toolbarManager.SelectedTbmComponentChanged += new TbmComponentEventHandler(toolbarManager_SelectedToolbarManagerComponentChanged);

   //
   // Required for Windows Form Designer support
   //
   InitializeComponent();

   // Interval 1000 ms: the pointer must rest on one node for a second during a drag before that
   // node expands.
   this.tmrCommandDrag = new System.Windows.Forms.Timer();
   tmrCommandDrag.Interval = 1000;
   tmrCommandDrag.Tick += new EventHandler(TmrCommandDrag_Tick);

   //Hook events.
   tbm.Commands.CollectionChanged += new EventHandler(Commands_CollectionChanged);
   // Pane and band collection changes rebuild tvToolWindows and tvBands respectively.
   tbm.Panes.CollectionChanged += new EventHandler(Panes_CollectionChanged);
   tbm.Bands.CollectionChanged += new EventHandler(Bands_CollectionChanged);

   // Each existing band's tool collection is hooked; bands added later are hooked when
   // Bands_CollectionChanged unhooks and rehooks every band.
   int icnt = tbm.Bands.Count;
   for (int i = 0;i < icnt;i++)
   {
    tbm.Bands[i].Tools.CollectionChanged += new EventHandler(OnBandsToolsCollectionChanged);
   }

   icnt = tbm.Panes.PaneCount;
   // Pane index 0 is skipped here and in PaneTree, Panes_CollectionChanged and Dispose; with
   // PaneCount 3, panes 1 and 2 are hooked, and with PaneCount 1 none are.
   for (int i = 1;i < icnt;i++) //ignore 0.
   {
    tbm.Panes[i].ToolWindows.CollectionChanged += new EventHandler(OnPanes_CollectionChanged);
   }

   // Each image is appended and its position read straight after, so every index equals the count
   // of ilImages at that moment; with N images from the resource stream, iActiveBar is N and
   // iMenubars is N + 1.
   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ActiveBarImage);
   this.iActiveBar = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.MenubarImage);
   this.iMenubars = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.PopupMenuImage);
   this.iPopupMenus = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.PopupToolbarImage);
   this.iPopupToolbars = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ToolbarImage);
   this.iToolbars = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.StatusbarImage);
   this.iStatusbars = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.AddCommandImage);
   this.iCommands = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.CommandReferenceImage);
   this.iCommandReference = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ButtonCommandImage);
   this.iButtonCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.EditCommandImage);
   this.iEditCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ListCommandImage);
   this.iListCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.MdiListCommandImage);
   this.iMDIListCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.PopupCommandImage);
   this.iPopupCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ButtonCommandLinkImage);
   this.iButtonSubCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.EditCommandLinkImage);
   this.iEditSubCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ListCommandLinkImage);
   this.iListSubCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.MdiListCommandLinkImage);
   this.iMDISubCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.PopupCommandLinkImage);
   this.iPopupSubCommand = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ButtonToolImage);
   this.iPushButton = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.PopupToolImage);
   this.iMenu = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.SplitPopupToolImage);
   this.iComboDrop = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.EditToolImage);
   this.iEdit = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.StaticToolImage);
   this.iSeparator = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ControlToolImage);
   this.iControl = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.ListToolImage);
   this.iList = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.MdiListToolImage);
   this.iMDIList = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.AddToolWindowImage);
   this.iToolWindow = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.OpenImage);
   this.iOpenLayout = this.ilImages.Images.Count - 1;

   this.ilImages.Images.Add(DataDynamics.SharpUI.Toolbars.Dock.SaveImage);
   this.iSaveLayout = this.ilImages.Images.Count - 1;

   // All four trees share ilImages, so an index made through one tree's ImageList is valid in
   // every other; iActiveBar is the default for nodes whose own index is -1.
   this.tvBands.ImageList = this.ilImages;
   this.tvBands.ImageIndex = iActiveBar;
   this.tvBands.SelectedImageIndex = iActiveBar;
   this.tvToolWindows.ImageList = this.ilImages;
   this.tvToolWindows.ImageIndex = iActiveBar;
   this.tvToolWindows.SelectedImageIndex = iActiveBar;
   this.tvCommands.ImageList = this.ilImages;
   this.tvCommands.ImageIndex = iActiveBar;
   this.tvCommands.SelectedImageIndex = iActiveBar;
   this.tvBuiltCommands.ImageList = this.ilImages;
   this.tvBuiltCommands.ImageIndex = iActiveBar;
   this.tvBuiltCommands.SelectedImageIndex = iActiveBar;

   // ********************************************************************************

   this.CreateTempTbManager();

   // ********************************************************************************

   this.pgToolbarManager.SelectedObject = this.toolbarManager;
  }

  /// <summary>
  /// Builds manFadeTest: two empty popups ("PopupBar", refilled by FillPopup on each right-click,
  /// and "PopupBarAdd"), a locked toolbar with save, load, up, down and refresh, a menu bar with
  /// File, Edit and Help, and a Delete command reached only by its shortcut.
  /// </summary>
  private void CreateTempTbManager()
  {
   this.manFadeTest = new UiToolbarManager(false);
   this.manFadeTest.Parent = this;
   // The form copies the edited manager's RightToLeft setting.
   this.RightToLeft = toolbarManager.RightToLeft;
   // Clicks on every tool of manFadeTest, including the buttons FillPopup creates at run time,
   // arrive at OnToolClick, which ignores texts it has no entry for.
   this.manFadeTest.ToolClick += new ToolClickEventHandler(OnToolClick);

   PopupMenu popupBar = new PopupMenu();
   // The name "PopupBar" is how the three MouseUp handlers find this popup; the lookup depends on
   // it staying unchanged.
   popupBar.Name = "PopupBar";
   this.manFadeTest.Bands.Add(popupBar);
   PopupMenu popupBarAdd = new PopupMenu();
   popupBarAdd.Name = "PopupBarAdd";
   this.manFadeTest.Bands.Add(popupBarAdd);

   manFadeTest.AllowCustomize = false;
   manFadeTest.FillDockingRow = true;
   manFadeTest.DisplayKeysInTooltips = true;

   #region "Save Layout" Command

   // One Command instance backs both the toolbar button and the File menu item, so both share its
   // text, image, shortcut and Executed handler.
   Command cmdSave = new Command();
   cmdSave.Text = "&Save";
   cmdSave.Image = this.ilImages.Images[iSaveLayout];
   cmdSave.Name = "cmdSave";
   cmdSave.Tooltip = "Save this layout";
   cmdSave.Executed += new ToolbarManagerEventHandler(SaveLayoutCommand_Executed);
   cmdSave.Shortcuts.Add(new ShortcutKey("S", "", false, false, true));
   manFadeTest.Commands.Add(cmdSave);
   ButtonTool btnSave = new ButtonTool();
   btnSave.Name = "btnSave";
   btnSave.Command = cmdSave;

   #endregion

   #region "Open Layout" Command

   Command cmdLoad = new Command();
   cmdLoad.Text = "&Load";
   cmdLoad.Image = this.ilImages.Images[iOpenLayout];
   cmdLoad.Name = "cmdLoad";
   cmdLoad.Tooltip = "Load Layout";
   cmdLoad.Executed += new ToolbarManagerEventHandler(LoadLayoutCommand_Executed);
   cmdLoad.Shortcuts.Add(new ShortcutKey("O", "", false, false, true));
   manFadeTest.Commands.Add(cmdLoad);
   ButtonTool btnLoad = new ButtonTool();
   btnLoad.Name = "btnLoad";
   btnLoad.Command = cmdLoad;

   #endregion

   #region "Up" Command

   Command cmdUp = new Command();
   cmdUp.AutoRepeatTime = 1000;
   cmdUp.Text = "Shift Tool &Up";
   // Images 0, 1 and 2 come from the resource ImageStream, which sits ahead of the images the
   // constructor appends.
   cmdUp.Image = this.ilImages.Images[0];
   // ValidateUpDownTool enables and disables this command by looking up the name "cmdUp".
   cmdUp.Name = "cmdUp";
   cmdUp.Tooltip = "Shift Tool Up";
   cmdUp.Executed += new ToolbarManagerEventHandler(cmdUp_Executed);
   manFadeTest.Commands.Add(cmdUp);
   ButtonTool btnUp = new ButtonTool();
   btnUp.Name = "btnUp";
   btnUp.Command = cmdUp;
   btnUp.BeginGroup = true;

   #endregion

   #region "Down" Command

   Command cmdDown = new Command();
   cmdDown.AutoRepeatTime = 1000;
   cmdDown.Text = "Shift Tool &Down";
   cmdDown.Image = this.ilImages.Images[1];
   cmdDown.Name = "cmdDown";
   cmdDown.Tooltip = "Shift Tool Down";
   cmdDown.Executed += new ToolbarManagerEventHandler(cmdDown_Executed);
   manFadeTest.Commands.Add(cmdDown);
   ButtonTool btnDown = new ButtonTool();
   btnDown.Name = "btnDown";
   btnDown.Command = cmdDown;

   #endregion

   #region "Refresh" Command

   Command cmdRefreshPreview = new Command();
   cmdRefreshPreview.Text = "Refresh";
   cmdRefreshPreview.Image = this.ilImages.Images[2];
   cmdRefreshPreview.Name = "cmdDown";
   cmdRefreshPreview.Tooltip = "Refresh Contents";
   cmdRefreshPreview.Executed += new ToolbarManagerEventHandler(cmdRefreshPreview_Executed);
   manFadeTest.Commands.Add(cmdRefreshPreview);
   ButtonTool btnRefresh = new ButtonTool();
   btnRefresh.BeginGroup = true;
   btnRefresh.Name = "btnRefresh";
   btnRefresh.Command = cmdRefreshPreview;

   #endregion

   Toolbar tbStandard = new Toolbar();
   this.manFadeTest.Bands.Add(tbStandard);
   tbStandard.Name = "tbStandard";
   tbStandard.Tools.Add(btnSave);
   tbStandard.Tools.Add(btnLoad);
   tbStandard.Tools.Add(btnUp);
   tbStandard.Tools.Add(btnDown);
   tbStandard.Tools.Add(btnRefresh);
   tbStandard.GrabHandle = GrabHandleTypes.None;
   tbStandard.AllowHide = false;
   tbStandard.AllowFloat = false;
   tbStandard.AllowCustomize = false;
   tbStandard.Locked = true;  // Design time only...

   // *********************************************************************************************
   // ********************************* MENU **************************************
   // *********************************************************************************************

   Menubar menu = new Menubar();

   #region File Menu

   PopupTool tlFile = new PopupTool();
   tlFile.Text = "&File";
   menu.Tools.Add(tlFile);

   PopupMenu fileMenu = new PopupMenu();

   ButtonTool btnSaveFile = new ButtonTool();
   btnSaveFile.Command = cmdSave;
   ButtonTool btnLoadFile = new ButtonTool();
   btnLoadFile.Command = cmdLoad;

   // This local btnClose hides the form's btnClose field inside this method; it is a menu
   // ButtonTool, not the dialog button.
   ButtonTool btnClose = new ButtonTool();

   Command cmdClose = new Command();
   cmdClose.Text = "&Close";
   btnClose.Command = cmdClose;
   cmdClose.Executed += new ToolbarManagerEventHandler(cmdClose_Executed);

   btnClose.BeginGroup = true;

   this.manFadeTest.Commands.Add(cmdClose);
   this.manFadeTest.Bands.Add(fileMenu);
   fileMenu.Tools.Add(btnLoadFile);
   fileMenu.Tools.Add(btnSaveFile);
   fileMenu.Tools.Add(btnClose);
   // Setting SubBand links the menu item to the popup it drops down.
   tlFile.SubBand = fileMenu;

   #endregion

   #region Edit Menu

   PopupTool tlEdit = new PopupTool();
   tlEdit.Text = "&Edit";
   // pagOptions_VisibleChanged finds this item by the name "miEdit" inside the band named
   // "TheMainMenu".
   tlEdit.Name = "miEdit";
   menu.Tools.Add(tlEdit);

   PopupMenu editMenu = new PopupMenu();
   tlEdit.SubBand = editMenu;
   // The Edit menu has no fixed items. editMenu_Open rebuilds it on every open from the node
   // selected in the visible tree.
   editMenu.Open += new ToolbarManagerEventHandler(editMenu_Open);
   this.manFadeTest.Bands.Add(editMenu);

   #endregion

   #region Help

   PopupTool ctHelp = new PopupTool();
   ctHelp.Text = "&Help";
   menu.Tools.Add(ctHelp);

   PopupMenu popupHelp = new PopupMenu();

   Command cmdAbout = new Command();
   cmdAbout.Text = "&About SharpUI for .Net";
   ButtonTool btnAbout = new ButtonTool();
   btnAbout.BeginGroup = true;
   btnAbout.Command = cmdAbout;
   cmdAbout.Executed += new ToolbarManagerEventHandler(cmdAbout_Executed);
   this.manFadeTest.Commands.Add(cmdAbout);

   this.manFadeTest.Bands.Add(popupHelp);
   popupHelp.Tools.Add(btnAbout);
   ctHelp.SubBand = popupHelp;

   #endregion

   // The name "TheMainMenu" is the key pagOptions_VisibleChanged uses to find this band.
   menu.Name = "TheMainMenu";
   this.manFadeTest.Bands.Add(menu);
   tbStandard.DockingRow = 1;  // get the menu on a separate row...
   menu.Locked = true; // users can't move things

   // ***************************** Components *********************************
   Command cmdDelete = new Command();
   // cmdDelete gets no text and no tool; it runs only through its Delete shortcut, and its handler
   // cancels unless a visible tree has focus.
   this.manFadeTest.Commands.Add(cmdDelete);
   cmdDelete.Shortcuts.Add(new ShortcutKey("Delete", "", false, false, false));
   cmdDelete.Executed += new ToolbarManagerEventHandler(cmdDelete_Executed);
  }

  #endregion

  #region Disposal

  /// <summary>
  /// Clean up any resources being used.
  /// </summary>
  protected override void Dispose( bool disposing )
  {
   // Only controls and image lists placed in components are disposed here; tmrCommandDrag and
   // manFadeTest are created outside it.
   if( disposing && components != null )
    components.Dispose();

   // Removes each subscription the constructor added; removing a handler that was never attached
   // is a no-op for .NET events, so bands added or removed since then cause no error.
   if(this.toolbarManager != null)
   {
    //Unhook Events.

    this.toolbarManager.Bands.CollectionChanged -= new EventHandler(Bands_CollectionChanged);

    this.toolbarManager.Commands.CollectionChanged -= new EventHandler(Commands_CollectionChanged);

    this.toolbarManager.Panes.CollectionChanged -= new EventHandler(Panes_CollectionChanged);

    int icnt = this.toolbarManager.Bands.Count;
    for (int i = 0;i < icnt;i++)
    {
     this.toolbarManager.Bands[i].Tools.CollectionChanged -= new EventHandler(OnBandsToolsCollectionChanged);
    }

    // Same range as the constructor: pane 0 is skipped.
    icnt = this.toolbarManager.Panes.PaneCount;
    for (int i = 1;i < icnt;i++) //ignore 0.
    {
     this.toolbarManager.Panes[i].ToolWindows.CollectionChanged -= new EventHandler(OnPanes_CollectionChanged);
    }

    this.toolbarManager.TbmComponentChanged -= new System.ComponentModel.Design.ComponentChangedEventHandler(toolbarManager_TbmComponentChanged);

    this.toolbarManager.SelectedTbmComponentChanged -= new TbmComponentEventHandler(toolbarManager_SelectedToolbarManagerComponentChanged);

    // manFadeTest is disposed only when toolbarManager is set, which the constructor always does.
    this.manFadeTest.Dispose();
   }

   base.Dispose( disposing );
  }

  #endregion

  #region Windows Form Designer generated code

  /// <summary>
  /// Builds four tabs (Commands, Bands, Tool Windows, Options), each tree docked left with a
  /// splitter and a property grid filling the rest, and loads ilImages from the resource
  /// ImageStream. MouseDown on each of the three trees goes to SelectedNodeOnRightClick, so a right
  /// click selects a node before MouseUp builds the popup. The five placeholder roots of tvBands
  /// are cleared and replaced in ToolbarsDesignerForm_Load.
  /// </summary>
  private void InitializeComponent()
  {
   this.components = new System.ComponentModel.Container();
   System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ToolbarsDesignerForm));
   this.pnlButtons = new System.Windows.Forms.Panel();
   this.btnKeyboard = new System.Windows.Forms.Button();
   this.btnClose = new System.Windows.Forms.Button();
   this.tabDesigner = new System.Windows.Forms.TabControl();
   this.pagCommands = new System.Windows.Forms.TabPage();
   this.pnlCommands = new System.Windows.Forms.Panel();
   this.pgCommands = new System.Windows.Forms.PropertyGrid();
   this.splitCommands = new System.Windows.Forms.Splitter();
   this.tvCommands = new System.Windows.Forms.TreeView();
   this.lblCommandsMiniHelp = new System.Windows.Forms.Label();
   this.pagBands = new System.Windows.Forms.TabPage();
   this.tabBands = new System.Windows.Forms.TabControl();
   this.pagProperties = new System.Windows.Forms.TabPage();
   this.pgBands = new System.Windows.Forms.PropertyGrid();
   this.pagBuiltCommands = new System.Windows.Forms.TabPage();
   this.tvBuiltCommands = new System.Windows.Forms.TreeView();
   this.splitter1 = new System.Windows.Forms.Splitter();
   this.tvBands = new System.Windows.Forms.TreeView();
   this.lblToolbarsMiniHelp = new System.Windows.Forms.Label();
   this.pagToolWindows = new System.Windows.Forms.TabPage();
   this.pgToolWindows = new System.Windows.Forms.PropertyGrid();
   this.splitter2 = new System.Windows.Forms.Splitter();
   this.tvToolWindows = new System.Windows.Forms.TreeView();
   this.lblToolWindowsMiniHelp = new System.Windows.Forms.Label();
   this.pagOptions = new System.Windows.Forms.TabPage();
   this.pgToolbarManager = new System.Windows.Forms.PropertyGrid();
   this.ilTreeImages = new System.Windows.Forms.ImageList(this.components);
   this.dlgOpenLayout = new System.Windows.Forms.OpenFileDialog();
   this.dlgSaveLayout = new System.Windows.Forms.SaveFileDialog();
   this.ilToolbarImages = new System.Windows.Forms.ImageList(this.components);
   this.ilImages = new System.Windows.Forms.ImageList(this.components);
   this.pnlButtons.SuspendLayout();
   this.tabDesigner.SuspendLayout();
   this.pagCommands.SuspendLayout();
   this.pnlCommands.SuspendLayout();
   this.pagBands.SuspendLayout();
   this.tabBands.SuspendLayout();
   this.pagProperties.SuspendLayout();
   this.pagBuiltCommands.SuspendLayout();
   this.pagToolWindows.SuspendLayout();
   this.pagOptions.SuspendLayout();
   this.SuspendLayout();
   //
   // pnlButtons
   //
   this.pnlButtons.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.btnKeyboard,
    this.btnClose});
   this.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
   this.pnlButtons.Location = new System.Drawing.Point(4, 397);
   this.pnlButtons.Name = "pnlButtons";
   this.pnlButtons.Size = new System.Drawing.Size(616, 32);
   this.pnlButtons.TabIndex = 0;
   //
   // btnKeyboard
   //
   this.btnKeyboard.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
   this.btnKeyboard.Location = new System.Drawing.Point(424, 8);
   this.btnKeyboard.Name = "btnKeyboard";
   this.btnKeyboard.Size = new System.Drawing.Size(88, 24);
   this.btnKeyboard.TabIndex = 1;
   this.btnKeyboard.Text = "&Keyboard...";
   this.btnKeyboard.Click += new System.EventHandler(this.btnKeyboard_Click);
   //
   // btnClose
   //
   this.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
   this.btnClose.Location = new System.Drawing.Point(520, 8);
   this.btnClose.Name = "btnClose";
   this.btnClose.Size = new System.Drawing.Size(80, 24);
   this.btnClose.TabIndex = 0;
   this.btnClose.Text = "&Close";
   this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
   //
   // tabDesigner
   //
   this.tabDesigner.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.pagCommands,
    this.pagBands,
    this.pagToolWindows,
    this.pagOptions});
   this.tabDesigner.Dock = System.Windows.Forms.DockStyle.Fill;
   this.tabDesigner.Location = new System.Drawing.Point(4, 4);
   this.tabDesigner.Name = "tabDesigner";
   this.tabDesigner.SelectedIndex = 0;
   this.tabDesigner.Size = new System.Drawing.Size(616, 393);
   this.tabDesigner.TabIndex = 1;
   this.tabDesigner.SelectedIndexChanged += new System.EventHandler(this.tabDesigner_SelectedIndexChanged);
   //
   // pagCommands
   //
   this.pagCommands.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.pnlCommands,
    this.lblCommandsMiniHelp});
   this.pagCommands.DockPadding.All = 4;
   this.pagCommands.Location = new System.Drawing.Point(4, 22);
   this.pagCommands.Name = "pagCommands";
   this.pagCommands.Size = new System.Drawing.Size(608, 367);
   this.pagCommands.TabIndex = 0;
   this.pagCommands.Text = "Commands";
   //
   // pnlCommands
   //
   this.pnlCommands.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.pgCommands,
    this.splitCommands,
    this.tvCommands});
   this.pnlCommands.Dock = System.Windows.Forms.DockStyle.Fill;
   this.pnlCommands.Location = new System.Drawing.Point(4, 40);
   this.pnlCommands.Name = "pnlCommands";
   this.pnlCommands.Size = new System.Drawing.Size(600, 323);
   this.pnlCommands.TabIndex = 1;
   //
   // pgCommands
   //
   this.pgCommands.CommandsVisibleIfAvailable = true;
   this.pgCommands.Dock = System.Windows.Forms.DockStyle.Fill;
   this.pgCommands.HelpVisible = false;
   this.pgCommands.LargeButtons = false;
   this.pgCommands.LineColor = System.Drawing.SystemColors.ScrollBar;
   this.pgCommands.Location = new System.Drawing.Point(176, 0);
   this.pgCommands.Name = "pgCommands";
   this.pgCommands.Size = new System.Drawing.Size(424, 323);
   this.pgCommands.TabIndex = 2;
   this.pgCommands.Text = "PropertyGrid";
   this.pgCommands.ToolbarVisible = false;
   this.pgCommands.ViewBackColor = System.Drawing.SystemColors.Window;
   this.pgCommands.ViewForeColor = System.Drawing.SystemColors.WindowText;
   //
   // splitCommands
   //
   this.splitCommands.Location = new System.Drawing.Point(168, 0);
   this.splitCommands.Name = "splitCommands";
   this.splitCommands.Size = new System.Drawing.Size(8, 323);
   this.splitCommands.TabIndex = 1;
   this.splitCommands.TabStop = false;
   //
   // tvCommands
   //
   this.tvCommands.AllowDrop = true;
   this.tvCommands.Dock = System.Windows.Forms.DockStyle.Left;
   this.tvCommands.HideSelection = false;
   this.tvCommands.ImageIndex = -1;
   this.tvCommands.LabelEdit = true;
   this.tvCommands.Name = "tvCommands";
   this.tvCommands.SelectedImageIndex = -1;
   this.tvCommands.Size = new System.Drawing.Size(168, 323);
   this.tvCommands.TabIndex = 3;
   this.tvCommands.MouseDown += new System.Windows.Forms.MouseEventHandler(this.SelectedNodeOnRightClick);
   this.tvCommands.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tvCommands_MouseUp);
   this.tvCommands.DragOver += new System.Windows.Forms.DragEventHandler(this.tvCommands_DragOver);
   this.tvCommands.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvCommands_AfterSelect);
   this.tvCommands.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.tvCommands_AfterLabelEdit);
   this.tvCommands.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.tvCommands_ItemDrag);
   this.tvCommands.DragDrop += new System.Windows.Forms.DragEventHandler(this.tvCommands_DragDrop);
   this.tvCommands.GiveFeedback += new System.Windows.Forms.GiveFeedbackEventHandler(this.tvCommands_GiveFeedback);
   //
   // lblCommandsMiniHelp
   //
   this.lblCommandsMiniHelp.BackColor = System.Drawing.SystemColors.Info;
   this.lblCommandsMiniHelp.Dock = System.Windows.Forms.DockStyle.Top;
   this.lblCommandsMiniHelp.ForeColor = System.Drawing.SystemColors.InfoText;
   this.lblCommandsMiniHelp.Location = new System.Drawing.Point(4, 4);
   this.lblCommandsMiniHelp.Name = "lblCommandsMiniHelp";
   this.lblCommandsMiniHelp.Size = new System.Drawing.Size(600, 36);
   this.lblCommandsMiniHelp.TabIndex = 0;
   this.lblCommandsMiniHelp.Text = "Start by creating new command categories and adding your commands to them.   Categorized commands are displayed in the runtime customize dialog.";
   //
   // pagBands
   //
   this.pagBands.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.tabBands,
    this.splitter1,
    this.tvBands,
    this.lblToolbarsMiniHelp});
   this.pagBands.DockPadding.All = 4;
   this.pagBands.Location = new System.Drawing.Point(4, 22);
   this.pagBands.Name = "pagBands";
   this.pagBands.Size = new System.Drawing.Size(608, 367);
   this.pagBands.TabIndex = 1;
   this.pagBands.Text = "Bands";
   //
   // tabBands
   //
   this.tabBands.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.pagProperties,
    this.pagBuiltCommands});
   this.tabBands.Dock = System.Windows.Forms.DockStyle.Fill;
   this.tabBands.Location = new System.Drawing.Point(184, 40);
   this.tabBands.Name = "tabBands";
   this.tabBands.SelectedIndex = 0;
   this.tabBands.Size = new System.Drawing.Size(420, 323);
   this.tabBands.TabIndex = 5;
   //
   // pagProperties
   //
   this.pagProperties.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.pgBands});
   this.pagProperties.Location = new System.Drawing.Point(4, 22);
   this.pagProperties.Name = "pagProperties";
   this.pagProperties.Size = new System.Drawing.Size(412, 297);
   this.pagProperties.TabIndex = 0;
   this.pagProperties.Text = "Properties";
   //
   // pgBands
   //
   this.pgBands.CommandsVisibleIfAvailable = true;
   this.pgBands.Dock = System.Windows.Forms.DockStyle.Fill;
   this.pgBands.HelpVisible = false;
   this.pgBands.LargeButtons = false;
   this.pgBands.LineColor = System.Drawing.SystemColors.ScrollBar;
   this.pgBands.Name = "pgBands";
   this.pgBands.Size = new System.Drawing.Size(412, 297);
   this.pgBands.TabIndex = 4;
   this.pgBands.Text = "PropertyGrid";
   this.pgBands.ToolbarVisible = false;
   this.pgBands.ViewBackColor = System.Drawing.SystemColors.Window;
   this.pgBands.ViewForeColor = System.Drawing.SystemColors.WindowText;
   this.pgBands.SelectedObjectsChanged += new System.EventHandler(this.pgBands_SelectedObjectsChanged);
   //
   // pagBuiltCommands
   //
   this.pagBuiltCommands.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.tvBuiltCommands});
   this.pagBuiltCommands.Location = new System.Drawing.Point(4, 22);
   this.pagBuiltCommands.Name = "pagBuiltCommands";
   this.pagBuiltCommands.Size = new System.Drawing.Size(412, 297);
   this.pagBuiltCommands.TabIndex = 1;
   this.pagBuiltCommands.Text = "Commands";
   this.pagBuiltCommands.VisibleChanged += new System.EventHandler(this.pagBuiltCommands_VisibleChanged);
   //
   // tvBuiltCommands
   //
   this.tvBuiltCommands.Dock = System.Windows.Forms.DockStyle.Fill;
   this.tvBuiltCommands.ImageIndex = -1;
   this.tvBuiltCommands.Name = "tvBuiltCommands";
   this.tvBuiltCommands.SelectedImageIndex = -1;
   this.tvBuiltCommands.Size = new System.Drawing.Size(412, 297);
   this.tvBuiltCommands.TabIndex = 0;
   this.tvBuiltCommands.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.GetCommandInfoToDrag);
   //
   // splitter1
   //
   this.splitter1.Location = new System.Drawing.Point(176, 40);
   this.splitter1.Name = "splitter1";
   this.splitter1.Size = new System.Drawing.Size(8, 323);
   this.splitter1.TabIndex = 3;
   this.splitter1.TabStop = false;
   //
   // tvBands
   //
   this.tvBands.AllowDrop = true;
   this.tvBands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
   this.tvBands.Dock = System.Windows.Forms.DockStyle.Left;
   this.tvBands.HideSelection = false;
   this.tvBands.ImageIndex = -1;
   this.tvBands.LabelEdit = true;
   this.tvBands.Location = new System.Drawing.Point(4, 40);
   this.tvBands.Name = "tvBands";
   this.tvBands.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
    new System.Windows.Forms.TreeNode("Menu Bar"),
    new System.Windows.Forms.TreeNode("Status Bar"),
    new System.Windows.Forms.TreeNode("Toolbars"),
    new System.Windows.Forms.TreeNode("Popup Menus"),
    new System.Windows.Forms.TreeNode("Popup Toolbars")});
   this.tvBands.SelectedImageIndex = -1;
   this.tvBands.Size = new System.Drawing.Size(172, 323);
   this.tvBands.TabIndex = 1;
   this.tvBands.MouseDown += new System.Windows.Forms.MouseEventHandler(this.SelectedNodeOnRightClick);
   this.tvBands.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tvBands_MouseUp);
   this.tvBands.DragOver += new System.Windows.Forms.DragEventHandler(this.tvBands_DragOver);
   this.tvBands.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvBands_AfterSelect);
   this.tvBands.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.tvBands_AfterLabelEdit);
   this.tvBands.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.tvBands_ItemDrag);
   this.tvBands.DragDrop += new System.Windows.Forms.DragEventHandler(this.tvBands_DragDrop);
   //
   // lblToolbarsMiniHelp
   //
   this.lblToolbarsMiniHelp.BackColor = System.Drawing.SystemColors.Info;
   this.lblToolbarsMiniHelp.Dock = System.Windows.Forms.DockStyle.Top;
   this.lblToolbarsMiniHelp.ForeColor = System.Drawing.SystemColors.InfoText;
   this.lblToolbarsMiniHelp.Location = new System.Drawing.Point(4, 4);
   this.lblToolbarsMiniHelp.Name = "lblToolbarsMiniHelp";
   this.lblToolbarsMiniHelp.Size = new System.Drawing.Size(600, 36);
   this.lblToolbarsMiniHelp.TabIndex = 0;
   this.lblToolbarsMiniHelp.Text = "Create new toolbars, menu bar, status bar or context menus.  Set the properties of each band.   Then use the Commands tab to drag and drop tools to the new bands.";
   //
   // pagToolWindows
   //
   this.pagToolWindows.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.pgToolWindows,
    this.splitter2,
    this.tvToolWindows,
    this.lblToolWindowsMiniHelp});
   this.pagToolWindows.DockPadding.All = 4;
   this.pagToolWindows.Location = new System.Drawing.Point(4, 22);
   this.pagToolWindows.Name = "pagToolWindows";
   this.pagToolWindows.Size = new System.Drawing.Size(608, 367);
   this.pagToolWindows.TabIndex = 2;
   this.pagToolWindows.Text = "Tool Windows";
   //
   // pgToolWindows
   //
   this.pgToolWindows.CommandsVisibleIfAvailable = true;
   this.pgToolWindows.Dock = System.Windows.Forms.DockStyle.Fill;
   this.pgToolWindows.HelpVisible = false;
   this.pgToolWindows.LargeButtons = false;
   this.pgToolWindows.LineColor = System.Drawing.SystemColors.ScrollBar;
   this.pgToolWindows.Location = new System.Drawing.Point(172, 40);
   this.pgToolWindows.Name = "pgToolWindows";
   this.pgToolWindows.Size = new System.Drawing.Size(432, 323);
   this.pgToolWindows.TabIndex = 3;
   this.pgToolWindows.Text = "PropertyGrid";
   this.pgToolWindows.ToolbarVisible = false;
   this.pgToolWindows.ViewBackColor = System.Drawing.SystemColors.Window;
   this.pgToolWindows.ViewForeColor = System.Drawing.SystemColors.WindowText;
   //
   // splitter2
   //
   this.splitter2.Location = new System.Drawing.Point(164, 40);
   this.splitter2.Name = "splitter2";
   this.splitter2.Size = new System.Drawing.Size(8, 323);
   this.splitter2.TabIndex = 2;
   this.splitter2.TabStop = false;
   //
   // tvToolWindows
   //
   this.tvToolWindows.Dock = System.Windows.Forms.DockStyle.Left;
   this.tvToolWindows.HideSelection = false;
   this.tvToolWindows.ImageIndex = -1;
   this.tvToolWindows.LabelEdit = true;
   this.tvToolWindows.Location = new System.Drawing.Point(4, 40);
   this.tvToolWindows.Name = "tvToolWindows";
   this.tvToolWindows.SelectedImageIndex = -1;
   this.tvToolWindows.Size = new System.Drawing.Size(160, 323);
   this.tvToolWindows.TabIndex = 1;
   this.tvToolWindows.MouseDown += new System.Windows.Forms.MouseEventHandler(this.SelectedNodeOnRightClick);
   this.tvToolWindows.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tvToolWindows_MouseUp);
   this.tvToolWindows.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvToolWindows_AfterSelect);
   this.tvToolWindows.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.tvToolWindows_AfterLabelEdit);
   //
   // lblToolWindowsMiniHelp
   //
   this.lblToolWindowsMiniHelp.BackColor = System.Drawing.SystemColors.Info;
   this.lblToolWindowsMiniHelp.Dock = System.Windows.Forms.DockStyle.Top;
   this.lblToolWindowsMiniHelp.ForeColor = System.Drawing.SystemColors.InfoText;
   this.lblToolWindowsMiniHelp.Location = new System.Drawing.Point(4, 4);
   this.lblToolWindowsMiniHelp.Name = "lblToolWindowsMiniHelp";
   this.lblToolWindowsMiniHelp.Size = new System.Drawing.Size(600, 36);
   this.lblToolWindowsMiniHelp.TabIndex = 0;
   this.lblToolWindowsMiniHelp.Text = "Create new tool windows and set their options.  You can drag the tool windows on the form to set their initial layout and docking options.";
   //
   // pagOptions
   //
   this.pagOptions.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.pgToolbarManager});
   this.pagOptions.Location = new System.Drawing.Point(4, 22);
   this.pagOptions.Name = "pagOptions";
   this.pagOptions.Size = new System.Drawing.Size(608, 367);
   this.pagOptions.TabIndex = 3;
   this.pagOptions.Text = "Options";
   this.pagOptions.VisibleChanged += new System.EventHandler(this.pagOptions_VisibleChanged);
   //
   // pgToolbarManager
   //
   this.pgToolbarManager.CommandsVisibleIfAvailable = true;
   this.pgToolbarManager.Dock = System.Windows.Forms.DockStyle.Fill;
   this.pgToolbarManager.HelpVisible = false;
   this.pgToolbarManager.LargeButtons = false;
   this.pgToolbarManager.LineColor = System.Drawing.SystemColors.ScrollBar;
   this.pgToolbarManager.Name = "pgToolbarManager";
   this.pgToolbarManager.Size = new System.Drawing.Size(608, 367);
   this.pgToolbarManager.TabIndex = 0;
   this.pgToolbarManager.Text = "propertyGrid1";
   this.pgToolbarManager.ToolbarVisible = false;
   this.pgToolbarManager.ViewBackColor = System.Drawing.SystemColors.Window;
   this.pgToolbarManager.ViewForeColor = System.Drawing.SystemColors.WindowText;
   //
   // ilTreeImages
   //
   this.ilTreeImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
   this.ilTreeImages.ImageSize = new System.Drawing.Size(16, 16);
   this.ilTreeImages.TransparentColor = System.Drawing.Color.Transparent;
   //
   // dlgOpenLayout
   //
   this.dlgOpenLayout.Filter = "Binary Format (*.tb3)|*.tb3;|XML Format (*.tb3xml)|*.tbxml";
   this.dlgOpenLayout.Title = "Open Layout File";
   //
   // dlgSaveLayout
   //
   this.dlgSaveLayout.FileName = "Layout1";
   this.dlgSaveLayout.Filter = "Binary Format (*.tb3)|*.tb3;|XML Format (*.tb3xml)|*.tbxml";
   this.dlgSaveLayout.Title = "Save Layout File";
   //
   // ilToolbarImages
   //
   this.ilToolbarImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
   this.ilToolbarImages.ImageSize = new System.Drawing.Size(16, 16);
   this.ilToolbarImages.TransparentColor = System.Drawing.Color.Transparent;
   //
   // ilImages
   //
   this.ilImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
   this.ilImages.ImageSize = new System.Drawing.Size(16, 16);
   this.ilImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilImages.ImageStream")));
   this.ilImages.TransparentColor = System.Drawing.Color.Transparent;
   //
   // ToolbarsDesignerForm
   //
   this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
   this.ClientSize = new System.Drawing.Size(624, 433);
   this.Controls.AddRange(new System.Windows.Forms.Control[] {
    this.tabDesigner,
    this.pnlButtons});
   this.DockPadding.All = 4;
   this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
   this.KeyPreview = true;
   this.MinimumSize = new System.Drawing.Size(500, 400);
   this.Name = "ToolbarsDesignerForm";
   this.ShowInTaskbar = false;
   this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
   this.Text = "Layout Designer";
   this.Load += new System.EventHandler(this.ToolbarsDesignerForm_Load);
   this.pnlButtons.ResumeLayout(false);
   this.tabDesigner.ResumeLayout(false);
   this.pagCommands.ResumeLayout(false);
   this.pnlCommands.ResumeLayout(false);
   this.pagBands.ResumeLayout(false);
   this.tabBands.ResumeLayout(false);
   this.pagProperties.ResumeLayout(false);
   this.pagBuiltCommands.ResumeLayout(false);
   this.pagToolWindows.ResumeLayout(false);
   this.pagOptions.ResumeLayout(false);
   this.ResumeLayout(false);
  }

  #endregion

  #region Form Events

  private void btnClose_Click(object sender, System.EventArgs e)
  {
   this.Close();
  }

  /// <summary>
  /// Fills the trees from the manager once the form loads and switches the grids to show their
  /// toolbar and help pane.
  /// </summary>
  private void ToolbarsDesignerForm_Load(object sender, System.EventArgs e)
  {
   // The "Categories" root is the first node of tvCommands; Commands_CollectionChanged,
   // GetActualCategories and the "New Category" action all read Nodes[0] as this root.
   int index = this.tvCommands.Nodes.Add(new TreeNode("Categories", CommandTree(this.toolbarManager.Commands, true)));
   this.tvCommands.Nodes[index].Expand();

   // Panes come first as group nodes, followed by tool windows that have no pane.
   this.tvToolWindows.Nodes.AddRange(PaneTree(this.toolbarManager.Panes));
   this.tvToolWindows.Nodes.AddRange(ToolWindowInPanesTree(this.toolbarManager.ToolWindows));

   // BandTree returns five roots in a fixed order; Bands_CollectionChanged refills them by index
   // and FillPopup reads Nodes[0] and Nodes[2] by position.
   this.tvBands.Nodes.Clear();
   this.tvBands.Nodes.AddRange(BandTree(this.toolbarManager.Bands));

   // These override the grid settings InitializeComponent made, now that the grids are about to be
   // shown.
   this.pgBands.CommandsVisibleIfAvailable = false;
   this.pgBands.HelpVisible = true;
   this.pgBands.ToolbarVisible = true;
   this.pgToolWindows.CommandsVisibleIfAvailable = false;
   this.pgToolWindows.HelpVisible = true;
   this.pgToolWindows.ToolbarVisible = true;
   this.pgCommands.CommandsVisibleIfAvailable = false;
   this.pgCommands.HelpVisible = true;
   this.pgCommands.ToolbarVisible = true;

   // Sets the initial Up and Down enablement; before this both follow the construction defaults.
   this.ValidateUpDownTool();
  }

  /// <summary>
  /// Gives callers access to the tab control of the designer.
  /// </summary>
  public System.Windows.Forms.TabControl DesignerTabs
  {
   get { return this.tabDesigner; }
  }

  /// <summary>
  /// Switching tabs changes which tree is visible, and with it the node the Up and Down commands
  /// act on.
  /// </summary>
  private void tabDesigner_SelectedIndexChanged(object sender, System.EventArgs e)
  {
   this.ValidateUpDownTool();
  }

  /// <summary>
  /// Stops first, so each hover triggers at most one expansion; a tree on a hidden tab page reports
  /// Visible false, so only the tree on the shown tab supplies the node under the pointer.
  /// </summary>
  private void TmrCommandDrag_Tick(object sender, System.EventArgs e)
  {
   this.tmrCommandDrag.Stop();

   TreeNode nodeUnderMouse = null;

   if (this.tvCommands.Visible)
    nodeUnderMouse = this.tvCommands.GetNodeAt(this.tvCommands.PointToClient(Control.MousePosition));
   if (this.tvBands.Visible)
    nodeUnderMouse = this.tvBands.GetNodeAt(this.tvBands.PointToClient(Control.MousePosition));
   if (this.tvToolWindows.Visible)
    nodeUnderMouse = this.tvToolWindows.GetNodeAt(this.tvToolWindows.PointToClient(Control.MousePosition));

   //Expand the node the mouse has been hovering over while dragging.
   if (this.nodeDropTarget != null && nodeUnderMouse == this.nodeDropTarget)
    this.nodeDropTarget.Expand();
  }

  #endregion

  #region Tree Helpers

  /// <summary>
  /// Re-expands nodes whose text appears in list, removing each name as it is used so two nodes
  /// with one text expand only once per recorded entry; only expanded nodes are searched further
  /// down. With list ["Categories", "File"], the root expands and its child "File" expands next.
  /// </summary>
  private void ExpandCategories(TreeNodeCollection nodes, ArrayList list)
  {
   if (nodes == null)
    return;

   int cnt = nodes.Count;
   for (int i = 0;i < cnt;i++)
   {
    TreeNode node = nodes[i];
    if (list.Contains(node.Text))
    {
     list.Remove(node.Text);
     node.Expand();
     ExpandCategories(node.Nodes, list);
    }
   }
  }

  /// <summary>
  /// Records the text of every expanded node depth first, descending only into expanded nodes;
  /// callers record before clearing a tree and pass the list to ExpandCategories after refilling
  /// it.
  /// </summary>
  private void RecordExpandedCategories(TreeNodeCollection nodes, ArrayList list)
  {
   if (nodes == null)
    return;

   int cnt = nodes.Count;
   for (int i = 0;i < cnt;i++)
   {
    TreeNode node = nodes[i];
    if (node.IsExpanded)
    {
     list.Add(node.Text);
     RecordExpandedCategories(node.Nodes, list);
    }
   }
  }

  /// <summary>
  /// Gathers, at any depth, nodes whose text equals strNodeText plus tool nodes whose BoundBand
  /// carries that name, so a band's own node and every tool that opens it as a sub band are both
  /// found.
  /// </summary>
  private void FindAllDepthText(string strNodeText, TreeNodeCollection nodes, ArrayList foundNodes)
  {
   int cnt = nodes.Count;
   for (int i = 0;i < cnt;i++)
   {
    TreeNode node = nodes[i];
    if (node.Text == strNodeText || (node is ToolTreeNode && ((ToolTreeNode)node).BoundBand != null && ((ToolTreeNode)node).BoundBand.Name == strNodeText))
     foundNodes.Add(node);

    if (node.Nodes != null && node.Nodes.Count > 0)
     FindAllDepthText(strNodeText, node.Nodes, foundNodes);
   }
  }

  /// <summary>
  /// A level count of -1 never reaches zero by decrementing, so this overload searches the whole
  /// tree.
  /// </summary>
  private TreeNode FindFirstDepthText(string strNodeText, TreeNodeCollection nodes)
  {
   return FindFirstDepthText(strNodeText, nodes, -1);
  }

  /// <summary>
  /// levels counts tree depth including the given collection: 1 searches only it, 2 adds its
  /// children. Called on tvCommands.Nodes with 2 it checks the root and the category nodes but no
  /// commands; the first match in pre-order wins.
  /// </summary>
  private TreeNode FindFirstDepthText(string strNodeText, TreeNodeCollection nodes, int levels)
  {
   if (levels == 0)
    return null;

   int cnt = nodes.Count;
   for (int i = 0;i < cnt;i++)
   {
    TreeNode node = nodes[i];
    if (node.Text == strNodeText)
     return node;

    if (node.Nodes != null && node.Nodes.Count > 0)
    {
     TreeNode found = FindFirstDepthText(strNodeText, node.Nodes, levels - 1);
     if (found != null)
      return found;
    }
   }

   return null;
  }

  #endregion

  #region toolbarManager static event handlers.

  /// <summary>
  /// Name changes only retitle existing nodes; image, visibility, category and sub band changes
  /// rebuild the whole tree by calling the collection handler with the manager's own collection as
  /// sender, because those handlers check the sender's type. Other members are ignored.
  /// </summary>
  private void toolbarManager_TbmComponentChanged(object sender, System.ComponentModel.Design.ComponentChangedEventArgs e)
  {
   if (e.Component == null || e.Member == null)
       return;

   // Panes and tool windows share the tvToolWindows handling.
   if (e.Component is ToolWindow || e.Component is Pane)
   {
    if (e.Member.Name == "Name")
    {
     UpdateWindowTreeNodeNames(this.tvToolWindows.Nodes);
     return;
    }
    if (e.Member.Name == "Image")
    {
     this.Panes_CollectionChanged(this.toolbarManager.Panes, System.EventArgs.Empty);
     return;
    }
    if (e.Member.Name == "Visible")
    {
     this.Panes_CollectionChanged(this.toolbarManager.Panes, System.EventArgs.Empty);
     return;
    }
   }
   if (e.Component is Command)
   {
    if (e.Member.Name == "Name")
    {
     UpdateCommandTreeNodeNames(this.tvCommands.Nodes);
     return;
    }
    // A category change moves the command to another category node, so the tree is rebuilt rather
    // than retitled.
    if (e.Member.Name == "Image" || e.Member.Name == "Category")
    {
     this.Commands_CollectionChanged(this.toolbarManager.Commands, System.EventArgs.Empty);
     return;
    }
   }
   // A changed SubBand alters which children a tool node has, which needs a rebuild.
   if (e.Component is Band || e.Component is Tool)
   {
    if (e.Member.Name == "Name")
    {
     UpdateBandTreeNodeNames(this.tvBands.Nodes);
     return;
    }
    if (e.Member.Name == "Image")
    {
     this.Bands_CollectionChanged(this.toolbarManager.Bands, System.EventArgs.Empty);
     return;
    }
    if (e.Member.Name == "SubBand")
    {
     this.Bands_CollectionChanged(this.toolbarManager.Bands, System.EventArgs.Empty);
     return;
    }
   }
  }

  /// <summary>
  /// Only the grid beside the visible tree receives the component; on the Options tab, where no
  /// tree is visible, the event is ignored.
  /// </summary>
  private void toolbarManager_SelectedToolbarManagerComponentChanged(object sender, TbmComponentEventArgs e)
  {
   if (this.tvBands.Visible)
    this.pgBands.SelectedObject = e.Component;
   else if (this.tvCommands.Visible)
    this.pgCommands.SelectedObject = e.Component;
   else if (this.tvToolWindows.Visible)
    this.pgToolWindows.SelectedObject = e.Component;
  }

  #endregion

  #region Events

  private void cmdAbout_Executed(object sender, ToolbarManagerEventArgs e)
  {
   this.toolbarManager.About();
  }

  /// <summary>
  /// The Edit menu is cleared and refilled on every opening from the visible tree's selected node,
  /// so it offers the same items as that node's right-click menu; on the Options tab it stays
  /// empty.
  /// </summary>
  private void editMenu_Open(object sender, ToolbarManagerEventArgs e)
  {
   PopupMenu popup = sender as PopupMenu;

   popup.Tools.Clear();

   if (this.tvBands.Visible)
    FillPopup(this.tvBands.SelectedNode, ref popup);
   else if (this.tvCommands.Visible)
    FillPopup(this.tvCommands.SelectedNode, ref popup);
   else if (this.tvToolWindows.Visible)
    FillPopup(this.tvToolWindows.SelectedNode, ref popup);

   popup.Refresh();
  }

  private void cmdClose_Executed(object sender, ToolbarManagerEventArgs e)
  {
   this.Close();
  }

  /// <summary>
  /// Asks for confirmation only when the category holds commands; an empty category is removed
  /// without asking. Each command is taken out of the manager's collection and then destroyed as a
  /// design component.
  /// </summary>
  private void RemoveCategory(CategoryTreeNode category)
  {
   CommandCollection commandsToRemove = this.toolbarManager.Commands.CommandsByCategory(category.Text);

   int cnt = commandsToRemove.Count;
   if (cnt > 0)
   {
    DialogResult result = MessageBox.Show("Deleting Category " + category.Text + " will delete all commands in the category.","Delete?",MessageBoxButtons.OKCancel);
    if (result != DialogResult.OK)
     return;
   }

   for (int i = 0;i < cnt;i++)
   {
    this.toolbarManager.Commands.Remove(commandsToRemove[i]);

    //Remove it from the Component container too.
    this.toolbarManager.DestroyDesignComponent(commandsToRemove[i]);
   }

   // The node is removed by hand, because an empty category produces no collection event that
   // would rebuild the tree; levels 2 limits the search to the root and the category nodes.
   TreeNode foundNode = FindFirstDepthText(category.Text, this.tvCommands.Nodes, 2);
   if (foundNode != null)
    foundNode.Parent.Nodes.Remove(foundNode);
  }

  /// <summary>
  /// Acts on the selected node of the visible tree only while that tree has focus; the MouseUp
  /// handlers call Select so a clicked tree gains focus.
  /// </summary>
  private void cmdDelete_Executed(object sender, ToolbarManagerEventArgs e)
  {
   if (this.tvCommands.Visible && this.tvCommands.Focused)
   {
    //Command or Category???.
    if (this.tvCommands.SelectedNode != null)
    {
     if (this.tvCommands.SelectedNode is CommandTreeNode)
     {
      Command toRemove = ((CommandTreeNode)this.tvCommands.SelectedNode).WrappedCommand;
      //Remove it from the Commands collection.
      this.toolbarManager.Commands.Remove(toRemove);
      //Remove it from the Component container too.
      this.toolbarManager.DestroyDesignComponent(toRemove);
     }
     else if (this.tvCommands.SelectedNode is CategoryTreeNode)
     {
      this.RemoveCategory(this.tvCommands.SelectedNode as CategoryTreeNode);
     }
    }
   }
   else if (this.tvBands.Visible && this.tvBands.Focused)
   {
    if (this.tvBands.SelectedNode != null)
    {
     // Tool nodes delete the bound tool; band nodes remove the whole band from the manager before
     // destroying it.
     if (this.tvBands.SelectedNode is ToolTreeNode)
     {
      Tool toRemove = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
      toRemove.Tools.Remove(toRemove);
      //Remove it from the Component container too.
      this.toolbarManager.DestroyDesignComponent(toRemove);
     }
     else if (this.tvBands.SelectedNode is BandTreeNode)
     {
      Band toRemove = ((BandTreeNode)this.tvBands.SelectedNode).BoundBand;
      this.toolbarManager.Bands.Remove(toRemove);
      //Remove it from the Component container too.
      this.toolbarManager.DestroyDesignComponent(toRemove);
     }
    }
   }
   else if (this.tvToolWindows.Visible && this.tvToolWindows.Focused)
   {
    if (this.tvToolWindows.SelectedNode != null)
    {
     // A tool window outside any pane is taken out of the manager's ToolWindows together with its
     // hosted control, and the tree is rebuilt by hand; a window inside a pane is only destroyed
     // as a design component.
     if (this.tvToolWindows.SelectedNode is ToolWindowTreeNode)
     {
      ToolWindow window = ((ToolWindowTreeNode)this.tvToolWindows.SelectedNode).HostedToolWindow;
      if (window.Pane == null)
      {
       if (window.HostedControl != null)
        this.toolbarManager.DestroyDesignComponent(window.HostedControl);

       if (window.UiToolbarManager.ToolWindows.Contains(window))
        window.UiToolbarManager.ToolWindows.Remove(window);

       this.Panes_CollectionChanged(this.toolbarManager.Panes, System.EventArgs.Empty);
      }

      //Remove it from the Component container too.
      this.toolbarManager.DestroyDesignComponent(window);
     }
     else if (this.tvToolWindows.SelectedNode is TabbedGroupTreeNode)
     {
      Pane window = ((TabbedGroupTreeNode)this.tvToolWindows.SelectedNode).GroupPane;
      // Runs from the last index down, so positions not yet visited stay valid if destroying a
      // window removes it from the pane's collection.
      for (int i = window.ToolWindowCount - 1;i >= 0;i--)
      {
       //Remove it from the Component container too.
       this.toolbarManager.DestroyDesignComponent(window.ToolWindows[i]);
      }
     }
    }
   }
   else
   {
    // With no focused visible tree nothing is deleted and the command's Cancel flag is set.
    e.Cancel = true;
   }
  }

  /// <summary>
  /// Rebuilds all three trees from the manager; layout loading also calls it after a load.
  /// </summary>
  private void cmdRefreshPreview_Executed(object sender, ToolbarManagerEventArgs e)
  {
   this.Commands_CollectionChanged(this.toolbarManager.Commands,System.EventArgs.Empty);
   this.Bands_CollectionChanged(this.toolbarManager.Bands, System.EventArgs.Empty);
   this.Panes_CollectionChanged(this.toolbarManager.Panes, System.EventArgs.Empty);
  }

  #endregion

  #region Commands Code

  /// <summary>
  /// Returns null for a null command. The image is the command's own, cached in ilImages
  /// (sub-command references get a link arrow drawn on a copy), or else a type icon where the first
  /// matching type test wins. Popup commands get child nodes for their sub-commands when
  /// ShowSubCommands is set.
  /// </summary>
  private TreeNode TreeNodeFromCommand(Command command, bool IsSubCommand, bool ShowSubCommands)
  {
   if (command == null)
    return null;

   TreeNode commandNode = new CommandTreeNode(command, IsSubCommand);

   int imageIndex = this.iCommands;

   if (command.Image != null)
   {
    if (IsSubCommand)
    {
     //Overlay the link arrow on the command's image.
     Image linkArrow = DataDynamics.SharpUI.Toolbars.Dock.LinkArrowImage;
     // The overlay is drawn on a new Bitmap so the command's own image stays unchanged.
     Bitmap linkedImage = new Bitmap(command.Image);
     Graphics g = Graphics.FromImage(linkedImage);
     // Places the arrow in the bottom-left corner: for a 16-pixel-high image and a 7-pixel-high
     // arrow, y is 9.
     g.DrawImageUnscaled(linkArrow, 0, linkedImage.Height - linkArrow.Height);

     // The "COMMAND_REF" prefix keeps a command's arrowed image apart from its plain "COMMAND"
     // image, so a command shown in both ways holds two slots.
     int foundIndex = this.arrCommandImages.IndexOf("COMMAND_REF" + command.Name);
     if (foundIndex != -1)
     {
      // A known key reuses its slot and replaces the image, so a changed image shows without
      // growing the list.
      imageIndex = foundIndex + this.customImageOffset;
      this.tvCommands.ImageList.Images[imageIndex] = linkedImage;
     }
     else
     {
      this.tvCommands.ImageList.Images.Add(linkedImage);
      this.arrCommandImages.Add("COMMAND_REF" + command.Name);
      // The new key's position plus the offset: with two keys already stored, the third key gives
      // index 2 + 32 = 34.
      imageIndex = this.arrCommandImages.Count + this.customImageOffset - 1;
     }

     // The bitmap and graphics are released once the bitmap has been handed to the image list.
     g.Dispose();
     linkedImage.Dispose();
    }
    else
    {
     int foundIndex = this.arrCommandImages.IndexOf("COMMAND" + command.Name);
     if (foundIndex != -1)
     {
      imageIndex = foundIndex + this.customImageOffset;
      this.tvCommands.ImageList.Images[imageIndex] = command.Image;
     }
     else
     {
      this.tvCommands.ImageList.Images.Add(command.Image);
      this.arrCommandImages.Add("COMMAND" + command.Name);
      imageIndex = this.arrCommandImages.Count + this.customImageOffset - 1;
     }
    }
   }
   else if (IsSubCommand)
   {
    // Sub-command references use the arrowed icon set; top-level commands below use the plain set,
    // with the same order of type tests.
    if (command is PopupCommand)
     imageIndex = this.iPopupSubCommand;
    else if (command is EditCommand)
     imageIndex = this.iEditSubCommand;
    else if (command is MdiListCommand)
     imageIndex = this.iMDISubCommand;
    else if (command is ListCommand)
     imageIndex = this.iListSubCommand;
    else
     imageIndex = this.iButtonSubCommand;
   }
   else
   {
    if (command is PopupCommand)
     imageIndex = this.iPopupCommand;
    else if (command is EditCommand)
     imageIndex = this.iEditCommand;
    else if (command is MdiListCommand)
     imageIndex = this.iMDIListCommand;
    else if (command is ListCommand)
     imageIndex = this.iListCommand;
    else
     imageIndex = this.iButtonCommand;
   }

   // Sub-commands always recurse with ShowSubCommands true, so nested popup commands expand to
   // full depth.
   if (command is PopupCommand && ShowSubCommands)
   {
    PopupCommand popupCommand = command as PopupCommand;
    int subCnt = popupCommand.Commands.Count;
    if (subCnt > 0)
    {
     TreeNode[] subNodes = new TreeNode[subCnt];
     for (int i = 0;i < subCnt;i++)
     {
      subNodes[i] = TreeNodeFromCommand(popupCommand.Commands[i], true, true);
     }
     commandNode.Nodes.AddRange(subNodes);
    }
   }

   commandNode.ImageIndex = imageIndex;
   commandNode.SelectedImageIndex = imageIndex;

   return commandNode;
  }

  /// <summary>
  /// The result holds categories.Count + 1 nodes: index 0 is "[none]" with the commands whose
  /// category is empty, present even when it has none, followed by one node per category in the
  /// order GetActualCategories returns.
  /// </summary>
  private TreeNode[] CommandTree(CommandCollection commands, bool ShowSubCommands)
  {
   CommandCollection noneCategory = commands.CommandsByCategory("");

   int cnt = noneCategory.Count;
   TreeNode[] noneResult = new TreeNode[cnt];
   for (int i = 0;i < cnt;i++)
   {
    Command cmd = noneCategory[i];
    noneResult[i] = TreeNodeFromCommand(cmd, false, ShowSubCommands);
   }

   ArrayList categories = GetActualCategories(commands);
   cnt = categories.Count;

   // Slot 0 is reserved for "[none]", so category i lands at i + 1.
   TreeNode[] result = new TreeNode[cnt + 1];
   result[0] = new CategoryTreeNode("[none]", noneResult);

   for (int i = 0;i < cnt;i++)
   {
    string category = categories[i].ToString();

    CommandCollection inCategory = commands.CommandsByCategory(category);

    int subCnt = inCategory.Count;
    TreeNode[] subResult = new TreeNode[subCnt];

    for (int j = 0;j < subCnt;j++)
    {
     Command cmd = inCategory[j];
     subResult[j] = TreeNodeFromCommand(cmd, false, ShowSubCommands);
    }

    result[i + 1] = new CategoryTreeNode(category, subResult);
   }

   return result;
  }

  /// <summary>
  /// Collects distinct non-empty categories in first-seen command order, then adds category nodes
  /// already under the "Categories" root so a category created by "New Category" survives rebuilds
  /// before any command uses it.
  /// </summary>
  private ArrayList GetActualCategories(CommandCollection commands)
  {
   ArrayList categories = new ArrayList();

   int commandCount = commands.Count;

   for (int i = 0;i < commandCount;i++)
   {
    string category = commands[i].Category;
    if (category != null && category.Length > 0)
    {
     if (!categories.Contains(category))
      categories.Add(category);
    }
   }

   // This kludge gets unrepresented categories that exist from previous commands.
   if (this.tvCommands.Nodes.Count == 1)
   {
    commandCount = this.tvCommands.Nodes[0].Nodes.Count;
    // Starts at 1 to skip the "[none]" node at position 0.
    for (int i = 1;i < commandCount;i++)
    {
     string nodeString = this.tvCommands.Nodes[0].Nodes[i].Text;
     if (nodeString != null && nodeString.Length > 0)
     {
      if (!categories.Contains(nodeString))
       categories.Add(nodeString);
     }
    }
   }

   return categories;
  }

  /// <summary>
  /// Retitles command nodes in place from their commands' names, so a rename keeps the tree's
  /// selection and expansion without a rebuild.
  /// </summary>
  private void UpdateCommandTreeNodeNames(TreeNodeCollection nodes)
  {
   int cnt = nodes.Count;
   for (int i = 0;i < cnt;i++)
   {
    TreeNode node = nodes[i];
    if (node is CommandTreeNode)
     node.Text = ((CommandTreeNode)node).WrappedCommand.Name;

    UpdateCommandTreeNodeNames(node.Nodes);
   }
  }

  private void UpdateBandTreeNodeNames(TreeNodeCollection nodes)
  {
   int cnt = nodes.Count;
   for (int i = 0;i < cnt;i++)
   {
    TreeNode node = nodes[i];
    // Band nodes read their text from the band's Site name, which tvBands_AfterLabelEdit writes;
    // tool nodes use the tool's Name.
    if (node is BandTreeNode)
     node.Text = ((BandTreeNode)node).BoundBand.Site.Name;
    else if (node is ToolTreeNode)
     node.Text = ((ToolTreeNode)node).BoundTool.Name;

    UpdateBandTreeNodeNames(node.Nodes);
   }
  }

  private void UpdateWindowTreeNodeNames(TreeNodeCollection nodes)
  {
   int cnt = nodes.Count;
   for (int i = 0;i < cnt;i++)
   {
    TreeNode node = nodes[i];
    if (node is ToolWindowTreeNode)
     node.Text = ((ToolWindowTreeNode)node).HostedToolWindow.Name;

    UpdateWindowTreeNodeNames(node.Nodes);
   }
  }

  /// <summary>
  /// Rebuilds the commands tree while keeping the selection and the expanded nodes. The selection
  /// is remembered by kind and text, because every node is replaced: a category by its text, a
  /// command by its name, a sub-command reference by its name plus its parent's text; anything else
  /// falls back to the root.
  /// </summary>
  private void Commands_CollectionChanged(object sender, System.EventArgs e)
  {
   if (sender is CommandCollection && this.tvCommands != null && !this.tvCommands.Disposing && !this.tvCommands.IsDisposed)
   {
    CommandCollection coll = sender as CommandCollection;
    if (coll != null)
    {
     //Store the SelectedNode.
     bool found = false;
     bool foundCategory = false;
     bool byCommand = false;
     bool byCommandRef = false;
     string selectedText = string.Empty;
     string selectedParentText = string.Empty;

     if (this.tvCommands.SelectedNode != null)
     {
      // Selecting the root itself, or nothing at all, simply ends with the root selected again.
      if (this.tvCommands.Nodes[0] == this.tvCommands.SelectedNode)
      {
       found = true;
      }
      else if (this.tvCommands.SelectedNode is CategoryTreeNode)
      {
       selectedText = this.tvCommands.SelectedNode.Text;
       foundCategory = true;
      }
      else if (this.tvCommands.SelectedNode is CommandTreeNode)
      {
       CommandTreeNode cn = this.tvCommands.SelectedNode as CommandTreeNode;
       if (cn.IsSubCommand)
       {
        byCommandRef = true;
        selectedText = cn.WrappedCommand.Name;
        // A command node's text is the command's name, so the parent's text names the popup
        // command holding the reference.
        selectedParentText = cn.Parent.Text;
       }
       else
       {
        byCommand = true;
        selectedText = cn.WrappedCommand.Name;
       }
      }
      else
      {
       found = true;
      }
     }
     else
     {
      found = true;
     }

     // BeginUpdate holds off repainting until EndUpdate, after the new selection is set.
     this.tvCommands.BeginUpdate();

     TreeNode[] results = CommandTree(coll, true);

     TreeNode topNode = this.tvCommands.Nodes[0];
     if (topNode != null)
     {
      //Store Expanded CategoryNodes.
      ArrayList foundNodeNames = new ArrayList();
      // Only nodes below the root are recorded and cleared; the root node itself is kept with its
      // own expanded state.
      RecordExpandedCategories(topNode.Nodes, foundNodeNames);

      topNode.Nodes.Clear();

      //Set the nodes.
      topNode.Nodes.AddRange(results);

      //Expand Category Nodes.
      ExpandCategories(topNode.Nodes, foundNodeNames);
     }

     if (byCommandRef)
     {
      // Levels 3 covers the root, the categories and the top-level commands where the popup
      // command sits; the reference is then looked for among that popup's direct children only.
      TreeNode parentNode = FindFirstDepthText(selectedParentText, this.tvCommands.Nodes, 3);

      if (parentNode != null)
       this.tvCommands.SelectedNode = FindFirstDepthText(selectedText, parentNode.Nodes, 1);

      if (this.tvCommands.SelectedNode == null)
       found = true;
     }
     else if (foundCategory)
     {
      if (selectedText.Length > 0)
       this.tvCommands.SelectedNode = FindFirstDepthText(selectedText, this.tvCommands.Nodes, 2);

      if (this.tvCommands.SelectedNode == null)
       found = true;
     }
     else if (byCommand)
     {
      // Searching the whole tree returns the first node with the name in pre-order, which is a
      // sub-command reference if one appears before the command's own node.
      if (selectedText.Length > 0)
       this.tvCommands.SelectedNode = FindFirstDepthText(selectedText, this.tvCommands.Nodes,-1);

      if (this.tvCommands.SelectedNode == null)
       found = true;
     }

     // Any selection that could not be found again falls back to the "Categories" root.
     if (found)
      this.tvCommands.SelectedNode = this.tvCommands.Nodes[0];

     this.tvCommands.EndUpdate();

     // Scrolling to the selection happens after EndUpdate so the tree has its final layout.
     if (this.tvCommands.SelectedNode != null)
      this.tvCommands.SelectedNode.EnsureVisible();
    }

   }
  }

  /// <summary>
  /// A command node shows its command in the grid; a category allows renaming unless it is
  /// "[none]", and its selection leaves the grid unchanged. The root and an empty selection forbid
  /// label editing.
  /// </summary>
  private void tvCommands_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
  {
   if (e.Node != null)
   {
    if (e.Node is CommandTreeNode)
    {
     this.pgCommands.SelectedObject = ((CommandTreeNode)e.Node).WrappedCommand;
     this.tvCommands.LabelEdit = true;
    }
    else if (e.Node is CategoryTreeNode)
    {
     this.tvCommands.LabelEdit = e.Node.Text != "[none]";
    }
    else
    {
     tvCommands.LabelEdit = false;
    }
   }
   else
   {
    this.tvCommands.LabelEdit = false;
   }

   this.ValidateUpDownTool();
  }

  /// <summary>
  /// Only command nodes can be dragged; the node is selected so DragOver starts from it, and the
  /// drop format is the Command type's full name, which tvBands also accepts.
  /// </summary>
  private void tvCommands_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
  {
   if (e.Item is System.Windows.Forms.TreeNode)
   {
    TreeNode node = e.Item as TreeNode;
    if (node is CommandTreeNode)
    {
     this.tvCommands.SelectedNode = node;
     TbmDragObject data = new TbmDragObject(((CommandTreeNode)node).WrappedCommand);
     // DoDragDrop returns only when the drag ends, so the rebuild below shows whatever the drop
     // changed.
     this.DoDragDrop(new DataObject(typeof(Command).FullName, data), DragDropEffects.Move | DragDropEffects.Link);
     Commands_CollectionChanged(this.toolbarManager.Commands, System.EventArgs.Empty);
    }
   }
  }

  /// <summary>
  /// Copy and Move show the toolbar library's drag cursor and None its drop cursor; Link and any
  /// other effect keep the system cursors.
  /// </summary>
  private void tvCommands_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e)
  {
   switch (e.Effect)
   {
    case DragDropEffects.Copy:
    case DragDropEffects.Move:
     System.Windows.Forms.Cursor.Current = DataDynamics.SharpUI.Toolbars.Dock.ToolDragCursor;
     e.UseDefaultCursors = false;
     break;
    case DragDropEffects.None:
     System.Windows.Forms.Cursor.Current = DataDynamics.SharpUI.Toolbars.Dock.ToolDropCursor;
     e.UseDefaultCursors = false;
     break;
    case DragDropEffects.Link:
     e.UseDefaultCursors = true;
     break;
    default:
     e.UseDefaultCursors = true;
     break;
   }
  }

  /// <summary>
  /// Accepts only command data. e.X and e.Y are screen coordinates and are converted to the tree's
  /// client area. Over a sub-command reference or a popup command the effect is Link (the drop adds
  /// to a popup); over another command or a category it is Move (the drop changes category);
  /// elsewhere None.
  /// </summary>
  private void tvCommands_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
  {
   if (!e.Data.GetDataPresent(typeof(Command).FullName))
   {
    e.Effect = DragDropEffects.None;
    return;
   }

   Point p = Point.Empty;
   p.X = e.X;
   p.Y = e.Y;

   p = tvCommands.PointToClient(p);
   TreeNode node = this.tvCommands.GetNodeAt(p);

   if (node == null)
   {
    e.Effect = DragDropEffects.None;
    return;
   }

   //Restart the hover timer when the drag moves over another node.
   if (this.nodeDropTarget == null || this.nodeDropTarget != node)
   {
    if (this.tmrCommandDrag.Enabled)
     this.tmrCommandDrag.Stop();
    this.nodeDropTarget = node;
    this.tmrCommandDrag.Start();
   }

   // The hovered node is selected so the target stays highlighted while dragging.
   if (this.tvCommands.SelectedNode != node)
    this.tvCommands.SelectedNode = node;

   if (node is CommandTreeNode)
   {
    if (((CommandTreeNode)node).IsSubCommand || ((CommandTreeNode)node).WrappedCommand is PopupCommand)
     e.Effect = DragDropEffects.Link;
    else
     e.Effect = DragDropEffects.Move;
   }
   else if (node is CategoryTreeNode)
   {
    e.Effect = DragDropEffects.Move;
   }
   else
   {
    e.Effect = DragDropEffects.None;
   }
  }

  /// <summary>
  /// Applies the drop: onto a popup command, the dragged command joins its sub-commands; onto a
  /// reference inside a popup, it joins that popup; onto a command of another category, it takes
  /// that category; onto a category node, it takes that category. Dropping a command onto itself
  /// does nothing.
  /// </summary>
  private void tvCommands_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
  {
   if (e.Data.GetDataPresent(typeof(Command).FullName))
   {
    TbmDragObject data = e.Data.GetData(typeof(Command).FullName) as TbmDragObject;
    Command commandDraggingOver = data.Command;

    if (commandDraggingOver == null)
     return;

    Point p = Point.Empty;
    p.X = e.X;
    p.Y = e.Y;

    p = tvCommands.PointToClient(p);
    TreeNode node = this.tvCommands.GetNodeAt(p);

    if (e.Effect == DragDropEffects.Move || e.Effect == DragDropEffects.Link)
    {
     if (node != null)
     {
      if (node is CommandTreeNode)
      {
       Command targetCommand = ((CommandTreeNode)node).WrappedCommand;
       if (targetCommand != null && targetCommand != commandDraggingOver)
       {
        if (targetCommand is PopupCommand)
        {
         ((PopupCommand)targetCommand).Commands.Add(commandDraggingOver);
        }
        else if (((CommandTreeNode)node).IsSubCommand && node.Parent is CommandTreeNode && ((CommandTreeNode)node.Parent).WrappedCommand is PopupCommand)
        {
         ((PopupCommand)(((CommandTreeNode)node.Parent).WrappedCommand)).Commands.Add(commandDraggingOver);
        }
        else if (targetCommand.Category != commandDraggingOver.Category)
        {
         commandDraggingOver.Category = targetCommand.Category;
        }
       }
      }
      else if (node is CategoryTreeNode)
      {
       string category = node.Text;
       if (category != commandDraggingOver.Category)
       {
        // "[none]" maps to the empty category, which is the category CommandTree lists under
        // "[none]".
        if (category == "[none]")
         commandDraggingOver.Category = "";
        else
         commandDraggingOver.Category = category;
       }
      }

      //Poke the BandDockManager...
      this.toolbarManager.BandDockManager.ResumeMenuLayout();
     }
    }
   }
  }

  /// <summary>
  /// A null or empty label, or an unchanged one, leaves everything as it was. A category rename is
  /// refused when a category node with the new text exists anywhere in the tree; otherwise every
  /// command under the node is moved to the new category.
  /// </summary>
  private void tvCommands_AfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
  {
   if (e.Node is CategoryTreeNode)
   {
    string oldName = e.Node.Text;
    string newName = e.Label;

    if (newName == null || newName == string.Empty)
     return;

    if (newName.Equals(oldName))
     return;

    TreeNode foundNode = FindFirstDepthText(newName, this.tvCommands.Nodes);

    if (foundNode != null && foundNode is CategoryTreeNode)
    {
     e.CancelEdit = true;
     return;
    }

    // Children of a category node are built by CommandTree as command nodes, so the cast in this
    // loop holds.
    foreach (CommandTreeNode cn in e.Node.Nodes)
    {
     cn.WrappedCommand.Category = newName;
    }
   }
   else if (e.Node is CommandTreeNode)
   {
    // A command rename is refused when any command in the manager already has the new name;
    // otherwise the command itself is renamed and the grid refreshed.
    string oldName = e.Node.Text;
    string newName = e.Label;

    if (newName == null || newName == string.Empty)
     return;

    if (newName.Equals(oldName))
     return;

    //Find the Command in the Commands Collection.
    if (this.toolbarManager.Commands.FindByName(newName) != null)
    {
     e.CancelEdit = true;
     return;
    }

    ((CommandTreeNode)e.Node).WrappedCommand.Name = newName;
    this.pgCommands.Refresh();
   }
   else
   {
    // The root and any other node cannot be renamed.
    e.CancelEdit = true;
    return;
   }
  }

  /// <summary>
  /// e.X and e.Y are already client coordinates here, so no conversion is needed; a click on empty
  /// space clears both the grid and the selection.
  /// </summary>
  private void tvCommands_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
  {
   //Ready the pgCommands to receive events for the SelectedNode.
   Point p = Point.Empty;
   p.X = e.X;
   p.Y = e.Y;
   TreeNode foundNode = this.tvCommands.GetNodeAt(p);

   if (foundNode != null && foundNode is CommandTreeNode)
   {
    Command cmd = ((CommandTreeNode)foundNode).WrappedCommand;
    this.pgCommands.SelectedObject = cmd;
   }
   else
   {
    this.pgCommands.SelectedObject = null;
   }

   // Select gives the tree focus, which cmdDelete_Executed requires before the Delete key acts on
   // it.
   this.tvCommands.Select();
   this.tvCommands.SelectedNode = foundNode;

   if ((int)e.Button == (int)MouseButtons.Right)
   {
    // The shared context popup is cleared and refilled for the clicked node on every right click.
    PopupMenu pm = this.manFadeTest.Bands["PopupBar"] as PopupMenu;

    pm.Tools.Clear();
    FillPopup(foundNode, ref pm);
    // Shown without a position here, unlike tvBands_MouseUp, which passes the pointer location.
    pm.Show();
   }
  }

  #endregion

  #region ToolWindows Code

  /// <summary>
  /// Builds a tool window's node, using the window's own image cached under "TOOLWINDOW" plus its
  /// name, or the generic tool window icon when it has none.
  /// </summary>
  private TreeNode ToolWindowTree(ToolWindow window)
  {
   TreeNode windowNode = new ToolWindowTreeNode(window);

   int imageIndex = this.iToolWindow;

   Image windowImage = window.Image;
   if (windowImage != null)
   {
    int foundIndex = this.arrCommandImages.IndexOf("TOOLWINDOW" + window.Name);
    if (foundIndex != -1)
    {
     imageIndex = foundIndex + this.customImageOffset;
     this.tvCommands.ImageList.Images[imageIndex] = windowImage;
    }
    else
    {
     this.tvCommands.ImageList.Images.Add(windowImage);
     this.arrCommandImages.Add("TOOLWINDOW" + window.Name);
     imageIndex = this.arrCommandImages.Count + this.customImageOffset - 1;
    }
   }

   windowNode.ImageIndex = imageIndex;
   windowNode.SelectedImageIndex = imageIndex;

   return windowNode;
  }

  /// <summary>
  /// One node per tool window in collection order.
  /// </summary>
  private TreeNode[] ToolWindowTree(ToolWindowCollection toolWindows)
  {
   int cnt = toolWindows.Count;

   TreeNode[] subResult = new TreeNode[cnt];
   for (int i = 0;i < cnt;i++)
   {
    subResult[i] = ToolWindowTree(toolWindows[i]);
   }

   return subResult;
  }

  /// <summary>
  /// One group node per pane from index 1, each holding its tool windows; PaneCount 3 yields two
  /// nodes, for panes 1 and 2.
  /// </summary>
  private TreeNode[] PaneTree(PaneCollection panes)
  {
   int cnt = panes.PaneCount;
   TreeNode[] result = new TreeNode[cnt - 1];

   for (int i = 1;i < cnt;i++)//ignore 0.
   {
    Pane pane = panes[i];
    result[i - 1] = new TabbedGroupTreeNode(pane, ToolWindowTree(pane.ToolWindows));
   }

   return result;
  }

  /// <summary>
  /// Keeps only windows whose Pane is null and returns their nodes in collection order; they are
  /// shown as top-level nodes after the pane groups.
  /// </summary>
  private TreeNode[] ToolWindowInPanesTree(ToolWindowCollection toolWindows)
  {
   int cnt = toolWindows.Count;

   ArrayList toShow = new ArrayList();

   for (int i = 0;i < cnt;i++)
   {
    ToolWindow window = toolWindows[i];
    if (window.Pane == null)
     toShow.Add(window);
   }

   cnt = toShow.Count;
   TreeNode[] subResult = new TreeNode[cnt];
   for (int i = 0;i < cnt;i++)
   {
    subResult[i] = ToolWindowTree(toShow[i] as ToolWindow);
   }

   return subResult;
  }

  /// <summary>
  /// Checks only the given collection's own nodes, not their children.
  /// </summary>
  private bool ContainsToolWindow(ToolWindow toolWindow, TreeNodeCollection nodes)
  {
   int cnt = nodes.Count;
   for (int i = 0;i < cnt;i++)
   {
    if (nodes[i] is ToolWindowTreeNode)
    {
     if (((ToolWindowTreeNode)nodes[i]).HostedToolWindow == toolWindow)
      return true;
    }
   }

   return false;
  }

  private void OnPanes_CollectionChanged(object sender, System.EventArgs e)
  {
   // The sender here is a pane's tool window collection, which Panes_CollectionChanged would
   // reject by type, so the manager's pane collection is passed instead.
   Panes_CollectionChanged(this.toolbarManager.Panes, e);
  }

  /// <summary>
  /// Rebuilds tvToolWindows from scratch, keeping the selected node by text and the expanded nodes
  /// by text. Per-pane hooks are removed before and added back after, so each pane ends with
  /// exactly one subscription even when panes came or went.
  /// </summary>
  private void Panes_CollectionChanged(object sender, System.EventArgs e)
  {
   if (this.tvToolWindows == null || this.tvToolWindows.Disposing || this.tvToolWindows.IsDisposed)
    return;

   if (sender is PaneCollection)
   {
    PaneCollection coll = sender as PaneCollection;
    if (coll != null)
    {
     //Store the SelectedNode.
     string selectedText = string.Empty;
     if (this.tvToolWindows.SelectedNode != null)
      selectedText = this.tvToolWindows.SelectedNode.Text;

     //Remove event hooks.
     int cnt = coll.PaneCount;
     // Pane 0 is skipped, matching the constructor.
     for (int i = 1;i < cnt;i++)//ignore 0.
     {
      coll[i].ToolWindows.CollectionChanged -= new EventHandler(OnPanes_CollectionChanged);
     }

     this.tvToolWindows.BeginUpdate();

     //Store Expanded Nodes.
     ArrayList foundNodeNames = new ArrayList();
     // Expansion is recorded at every level before the tree is cleared.
     RecordExpandedCategories(this.tvToolWindows.Nodes, foundNodeNames);

     this.tvToolWindows.Nodes.Clear();

     //Set the Contents.
     this.tvToolWindows.Nodes.AddRange(PaneTree(coll));
     this.tvToolWindows.Nodes.AddRange(ToolWindowInPanesTree(this.toolbarManager.ToolWindows));

     //Restore the TreeView Expand States.
     ExpandCategories(this.tvToolWindows.Nodes, foundNodeNames);

     for (int i = 1;i < cnt;i++) //ignore 0.
     {
      //Add event hooks.
      coll[i].ToolWindows.CollectionChanged += new EventHandler(OnPanes_CollectionChanged);
     }

     // The selection returns to the first node whose text matches the remembered one.
     if (selectedText.Length > 0)
      this.tvToolWindows.SelectedNode = FindFirstDepthText(selectedText, this.tvToolWindows.Nodes);

     this.tvToolWindows.EndUpdate();

     if (this.tvToolWindows.SelectedNode != null)
      this.tvToolWindows.SelectedNode.EnsureVisible();
    }
   }
  }

  /// <summary>
  /// Same steps as tvCommands_MouseUp: pane group nodes and empty space clear the grid, and a right
  /// click fills and shows the shared context popup.
  /// </summary>
  private void tvToolWindows_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
  {
   //Ready the pgToolWindows to receive events for the SelectedNode.
   Point p = Point.Empty;
   p.X = e.X;
   p.Y = e.Y;
   TreeNode foundNode = this.tvToolWindows.GetNodeAt(p);

   if (foundNode != null)
   {
    if (foundNode is ToolWindowTreeNode)
    {
     this.pgToolWindows.SelectedObject = ((ToolWindowTreeNode)foundNode).HostedToolWindow;
    }
    else
    {
     this.pgToolWindows.SelectedObject = null;
    }
   }
   else
   {
    this.pgToolWindows.SelectedObject = null;
   }

   this.tvToolWindows.Select();
   this.tvToolWindows.SelectedNode = foundNode;

   if ((int)e.Button == (int)MouseButtons.Right)
   {
    PopupMenu pm = this.manFadeTest.Bands["PopupBar"] as PopupMenu;

    pm.Tools.Clear();
    FillPopup(foundNode, ref pm);
    pm.Show();
   }
  }

  /// <summary>
  /// Only tool window nodes show in the grid and allow renaming; pane group nodes and anything else
  /// clear the grid and forbid label editing.
  /// </summary>
  private void tvToolWindows_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
  {
   if (e.Node is ToolWindowTreeNode)
   {
    this.pgToolWindows.SelectedObject = ((ToolWindowTreeNode)e.Node).HostedToolWindow;
    this.tvToolWindows.LabelEdit = true;
   }
   else if (e.Node is TabbedGroupTreeNode)
   {
    this.pgToolWindows.SelectedObject = null;
    this.tvToolWindows.LabelEdit = false;
   }
   else
   {
    this.pgToolWindows.SelectedObject = null;
    this.tvToolWindows.LabelEdit = false;
   }

   this.ValidateUpDownTool();
  }

  /// <summary>
  /// Null or empty labels are ignored; other nodes are blocked from editing by LabelEdit in
  /// tvToolWindows_AfterSelect.
  /// </summary>
  private void tvToolWindows_AfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
  {
   if (e.Label == null || e.Label.Length == 0)
    return;

   if (e.Node is ToolWindowTreeNode)
   {
    ((ToolWindowTreeNode)e.Node).HostedToolWindow.Name = e.Label;
   }

   this.pgToolWindows.Refresh();
  }

  #endregion

  #region Bands Tab Code

  /// <summary>
  /// A band is renamed through its Site name, the same value UpdateBandTreeNodeNames displays; a
  /// tool through its Name. If the assignment throws, a message is shown, the edit is cancelled,
  /// and any inner exception is thrown on.
  /// </summary>
  private void tvBands_AfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
  {
   if (e.Label == null || e.Label.Length == 0)
    return;

   try
   {
    if (e.Node is BandTreeNode)
     ((BandTreeNode)e.Node).BoundBand.Site.Name = e.Label;
    else if (e.Node is ToolTreeNode)
     ((ToolTreeNode)e.Node).BoundTool.Name = e.Label;
    else
     e.CancelEdit = true;
   }
   catch (Exception ex)
   {
    MessageBox.Show("Invalid Name");
    e.CancelEdit = true;
    if (ex.InnerException != null)
     throw ex.InnerException;
   }

   this.pgBands.Refresh();
  }

  private void pgBands_SelectedObjectsChanged(object sender, System.EventArgs e)
  {
  }

  /// <summary>
  /// The pointer's screen position is read first so the context popup opens where the user clicked;
  /// GetNodeAt uses the event's client coordinates.
  /// </summary>
  private void tvBands_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
  {
   Point mousePosition = Control.MousePosition;
   TreeNode foundNode = this.tvBands.GetNodeAt(e.X, e.Y);

   if (foundNode is BandTreeNode)
    this.pgBands.SelectedObject = ((BandTreeNode)foundNode).BoundBand;
   else if (foundNode is ToolTreeNode)
    this.pgBands.SelectedObject = ((ToolTreeNode)foundNode).BoundTool;
   else
    this.pgBands.SelectedObject = null;

   this.tvBands.Select();
   this.tvBands.SelectedNode = foundNode;

   if ((int)e.Button == (int)MouseButtons.Right)
   {
    PopupMenu pm = this.manFadeTest.Bands["PopupBar"] as PopupMenu;

    pm.Tools.Clear();
    FillPopup(foundNode, ref pm);
    pm.Show(mousePosition);
   }
  }

  /// <summary>
  /// Accepts command data (from tvCommands or the Built Commands tree) and tool data (dragged
  /// within tvBands). Only band and tool nodes are valid targets; the category roots get None.
  /// </summary>
  private void tvBands_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
  {
   bool draggingTool = false;

   if (!e.Data.GetDataPresent(typeof(Command).FullName))
   {
    if (e.Data.GetDataPresent(typeof(Tool).FullName))
    {
     draggingTool = true;
    }
    else
    {
     e.Effect = DragDropEffects.None;
     return;
    }
   }

   Point p = Point.Empty;
   p.X = e.X;
   p.Y = e.Y;

   // Drag coordinates are in screen space and must be converted before GetNodeAt.
   p = tvBands.PointToClient(p);
   TreeNode node = this.tvBands.GetNodeAt(p);

   if (node == null)
   {
    e.Effect = DragDropEffects.None;
    return;
   }

   //Restart the hover timer when the drag moves over another node.
   if (this.nodeDropTarget == null || this.nodeDropTarget != node)
   {
    if (this.tmrCommandDrag.Enabled)
     this.tmrCommandDrag.Stop();
    this.nodeDropTarget = node;
    this.tmrCommandDrag.Start();
   }

   if (this.tvBands.SelectedNode != node)
    this.tvBands.SelectedNode = node;

   // Dragged commands always get Copy.
   if (node is ToolTreeNode || node is BandTreeNode)
   {
    //Tools are moved unless the left button is held together with Ctrl (key state 9).
    if (draggingTool && e.KeyState != 9)
     e.Effect = DragDropEffects.Move;
    else
     e.Effect = DragDropEffects.Copy;
   }
   else
   {
    e.Effect = DragDropEffects.None;
   }
  }

  /// <summary>
  /// Works out the target band, then moves or copies a dragged tool, or turns a dragged command
  /// into a new tool. A band node is used directly; a tool node uses its sub band, created on
  /// demand.
  /// </summary>
  private void tvBands_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
  {
   bool draggingTool = false;
   bool draggingCommand = false;
   TbmDragObject data = null;

   if (e.Data.GetDataPresent(typeof(Command).FullName))
   {
    draggingCommand = true;
    data = e.Data.GetData(typeof(Command).FullName) as TbmDragObject;
   }
   else if (e.Data.GetDataPresent(typeof(Tool).FullName))
   {
    draggingTool = true;
    data = e.Data.GetData(typeof(Tool).FullName) as TbmDragObject;
   }

   // Data in neither accepted format, or missing, ends the drop.
   if (data == null)
    return;

   Point p = Point.Empty;
   p.X = e.X;
   p.Y = e.Y;

   p = tvBands.PointToClient(p);
   TreeNode node = this.tvBands.GetNodeAt(p);

   if (node == null)
    return;

   // Link or None effects are ignored here.
   if (e.Effect != DragDropEffects.Move && e.Effect != DragDropEffects.Copy)
    return;

   Band targetBand = null;
   Tool targetTool = null;

   if (node is BandTreeNode)
   {
    targetBand = ((BandTreeNode)node).BoundBand;
   }
   else if (node is ToolTreeNode)
   {
    targetTool = ((ToolTreeNode)node).BoundTool;
    if (targetTool != null)
     targetBand = EnsureSubBand(targetTool);
   }

   if (targetBand == null)
    return;

   if (e.Effect == DragDropEffects.Move)
   {
    if (draggingTool)
    {
     // A tool dropped onto itself is not moved; with a band node as target, targetTool is null and
     // the move always proceeds.
     if (targetTool != data.Tool)
      MoveDraggedTool(targetBand, data.Tool);
    }
    else if (draggingCommand)
    {
     //Only drops into a sub band register the command first.
     AddCommandTool(targetBand, data.Command, targetTool != null);
    }
   }
   else
   {
    // A copy always registers the command with the manager before making its tool.
    if (draggingTool)
     CopyDraggedTool(targetBand, data.Tool);
    else if (draggingCommand)
     AddCommandTool(targetBand, data.Command, true);
   }
  }

  private PopupBand EnsureSubBand(Tool tool)
  {
   PopupBand subBand = tool.SubBand;
   if (subBand == null)
   {
    subBand = new PopupMenu();
    subBand.AutoGenerated = true;
    this.toolbarManager.Bands.Add(subBand);
    this.toolbarManager.AddDesignComponent(subBand, subBand.Name);
    tool.SubBand = subBand;
   }
   return subBand;
  }

  /// <summary>
  /// ConvertToolInternal gives the tool in the form the target band accepts, or null to refuse the
  /// move. The tool is removed from its source band before it is added to the target.
  /// </summary>
  private void MoveDraggedTool(Band targetBand, Tool draggedTool)
  {
   Tool converted = targetBand.ConvertToolInternal(draggedTool);
   if (converted == null)
    return;

   Band sourceBand = draggedTool.ParentBand;
   // The flag is set only for the duration of Remove, so taking the tool out of its source band
   // does not clean it up.
   draggedTool.preserveOnCleanUp = true;
   sourceBand.Tools.Remove(draggedTool);
   draggedTool.preserveOnCleanUp = false;
   sourceBand.Invalidate();

   // When conversion changed the type, the old tool's design component is destroyed and the
   // converted tool registered after it is placed; with the same type the design component is left
   // as it is.
   bool typeChanged = converted.GetType() != draggedTool.GetType();
   if (typeChanged)
   {
    this.toolbarManager.DestroyDesignComponent(draggedTool);
    draggedTool.CleanUpIfNotKept();
   }

   targetBand.Tools.Add(converted);
   targetBand.Invalidate();

   if (typeChanged)
    this.toolbarManager.AddDesignComponent(converted, converted.Name);
  }

  /// <summary>
  /// The source tool stays in place; a clone is converted for the target band and registered as a
  /// new design component.
  /// </summary>
  private void CopyDraggedTool(Band targetBand, Tool draggedTool)
  {
   Tool copy = targetBand.ConvertToolInternal(draggedTool.Clone());
   if (copy != null)
   {
    targetBand.Tools.Add(copy);
    targetBand.Invalidate();
    this.toolbarManager.AddDesignComponent(copy, copy.Name);
   }
  }

  /// <summary>
  /// When registerCommand is set and the manager lacks the command, it is added and registered
  /// first; Create then builds a tool from the command, which is added to the band and registered.
  /// </summary>
  private void AddCommandTool(Band targetBand, Command command, bool registerCommand)
  {
   if (registerCommand && !this.toolbarManager.Commands.Contains(command))
   {
    this.toolbarManager.Commands.Add(command);
    this.toolbarManager.AddDesignComponent(command, command.Name);
   }

   Tool newTool = command.Create();
   targetBand.Tools.Add(newTool);
   this.toolbarManager.AddDesignComponent(newTool, newTool.Name);
  }

  /// <summary>
  /// Only tool nodes can be dragged. Menu layout is paused for the whole drag and resumed after the
  /// tree is rebuilt, since DoDragDrop returns only when the drop ends.
  /// </summary>
  private void tvBands_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
  {
   if (e.Item is ToolTreeNode)
   {
    this.toolbarManager.BandDockManager.PauseMenuLayout();

    ToolTreeNode node = e.Item as ToolTreeNode;
    TbmDragObject data = new TbmDragObject(node.BoundTool);
    this.DoDragDrop(new DataObject(typeof(Tool).FullName, data), DragDropEffects.Copy | DragDropEffects.Move);

    Bands_CollectionChanged(this.toolbarManager.Bands, System.EventArgs.Empty);

    this.toolbarManager.BandDockManager.ResumeMenuLayout();
   }
  }

  /// <summary>
  /// For a band node, the grid and LabelEdit change only when the grid shows another object; tool
  /// nodes always update both, and the root nodes forbid renaming.
  /// </summary>
  private void tvBands_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
  {
   if (e.Node is BandTreeNode)
   {
    if (this.pgBands.SelectedObject != ((BandTreeNode)e.Node).BoundBand)
    {
     this.pgBands.SelectedObject = ((BandTreeNode)e.Node).BoundBand;
     this.tvBands.LabelEdit = true;
    }
   }
   else if (e.Node is ToolTreeNode)
   {
    this.pgBands.SelectedObject = ((ToolTreeNode)e.Node).BoundTool;
    this.tvBands.LabelEdit = true;
   }
   else
   {
    tvBands.LabelEdit = false;
   }

   this.ValidateUpDownTool();
   pgBands.Refresh();
  }

  /// <summary>
  /// Always returns five roots in this order: Menubar, Toolbars, Statusbar, PopupMenus,
  /// PopupToolbars. Bands_CollectionChanged copies their children into the existing roots by index
  /// and FillPopup reads roots 0 and 2 by position, so the order must stay fixed.
  /// </summary>
  private TreeNode[] BandTree(BandCollection bands)
  {
   TreeNode[] results = new TreeNode[5];

   results[0] = new TreeNode("Menubar", BandsTreeMenubar(bands));
   results[0].ImageIndex = this.iMenubars;
   results[0].SelectedImageIndex = this.iMenubars;

   results[1] = new TreeNode("Toolbars", BandsTreeToolbar(bands));
   results[1].ImageIndex = this.iToolbars;
   results[1].SelectedImageIndex = this.iToolbars;

   results[2] = new TreeNode("Statusbar", BandsTreeStatusbar(bands));
   results[2].ImageIndex = this.iStatusbars;
   results[2].SelectedImageIndex = this.iStatusbars;

   results[3] = new TreeNode("PopupMenus", BandsTreePopupMenu(bands));
   results[3].ImageIndex = this.iPopupMenus;
   results[3].SelectedImageIndex = this.iPopupMenus;

   results[4] = new TreeNode("PopupToolbars", BandsTreePopupToolbar(bands));
   results[4].ImageIndex = this.iPopupToolbars;
   results[4].SelectedImageIndex = this.iPopupToolbars;

   return results;
  }

  /// <summary>
  /// The five BandsTree methods share one pattern: keep bands of one type in collection order, give
  /// a band with tools child nodes from ToolBandTree, and stamp the type's icon on each node.
  /// </summary>
  private TreeNode[] BandsTreeMenubar(BandCollection bands)
  {
   ArrayList temp = new ArrayList();
   int cnt = bands.Count;
   for (int i = 0;i < cnt;i++)
   {
    Band band = bands[i];
    if (band is Menubar)
    {
     if (band.Tools.Count > 0)
      temp.Add(new BandTreeNode(band, ToolBandTree(band)));
     else
      temp.Add(new BandTreeNode(band));
    }
   }

   cnt = temp.Count;
   TreeNode[] results = new TreeNode[cnt];
   for (int i = 0;i < cnt;i++)
   {
    results[i] = (TreeNode)temp[i];
    results[i].ImageIndex = this.iMenubars;
    results[i].SelectedImageIndex = this.iMenubars;
   }
   return results;
  }

  private TreeNode[] BandsTreeToolbar(BandCollection bands)
  {
   ArrayList temp = new ArrayList();
   int cnt = bands.Count;
   for (int i = 0;i < cnt;i++)
   {
    Band band = bands[i];
    if (band is Toolbar)
    {
     if (band.Tools.Count > 0)
      temp.Add(new BandTreeNode(band, ToolBandTree(band)));
     else
      temp.Add(new BandTreeNode(band));
    }
   }

   cnt = temp.Count;
   TreeNode[] results = new TreeNode[cnt];
   for (int i = 0;i < cnt;i++)
   {
    results[i] = (TreeNode)temp[i];
    results[i].ImageIndex = this.iToolbars;
    results[i].SelectedImageIndex = this.iToolbars;
   }
   return results;
  }

  private TreeNode[] BandsTreeStatusbar(BandCollection bands)
  {
   ArrayList temp = new ArrayList();
   int cnt = bands.Count;
   for (int i = 0;i < cnt;i++)
   {
    Band band = bands[i];
    if (band is Statusbar)
    {
     if (band.Tools.Count > 0)
      temp.Add(new BandTreeNode(band, ToolBandTree(band)));
     else
      temp.Add(new BandTreeNode(band));
    }
   }

   cnt = temp.Count;
   TreeNode[] results = new TreeNode[cnt];
   for (int i = 0;i < cnt;i++)
   {
    results[i] = (TreeNode)temp[i];
    results[i].ImageIndex = this.iStatusbars;
    results[i].SelectedImageIndex = this.iStatusbars;
   }
   return results;
  }

  private TreeNode[] BandsTreePopupMenu(BandCollection bands)
  {
   ArrayList temp = new ArrayList();
   int cnt = bands.Count;
   for (int i = 0;i < cnt;i++)
   {
    Band band = bands[i];
    // Sub-band popups created for tools are excluded here; they show as children of their tool
    // nodes instead.
    if (band is PopupMenu && !((PopupMenu)band).AutoGenerated)
    {
     if (band.Tools.Count > 0)
      temp.Add(new BandTreeNode(band, ToolBandTree(band)));
     else
      temp.Add(new BandTreeNode(band));
    }
   }

   cnt = temp.Count;
   TreeNode[] results = new TreeNode[cnt];
   for (int i = 0;i < cnt;i++)
   {
    results[i] = (TreeNode)temp[i];
    results[i].ImageIndex = this.iPopupMenus;
    results[i].SelectedImageIndex = this.iPopupMenus;
   }
   return results;
  }

  private TreeNode[] BandsTreePopupToolbar(BandCollection bands)
  {
   ArrayList temp = new ArrayList();
   int cnt = bands.Count;
   for (int i = 0;i < cnt;i++)
   {
    Band band = bands[i];
    if (band is PopupToolbar)
    {
     if (band.Tools.Count > 0)
      temp.Add(new BandTreeNode(band, ToolBandTree(band)));
     else
      temp.Add(new BandTreeNode(band));
    }
   }

   cnt = temp.Count;
   TreeNode[] results = new TreeNode[cnt];
   for (int i = 0;i < cnt;i++)
   {
    results[i] = (TreeNode)temp[i];
    results[i].ImageIndex = this.iPopupToolbars;
    results[i].SelectedImageIndex = this.iPopupToolbars;
   }
   return results;
  }

  /// <summary>
  /// One node per tool in band order. A tool whose sub band has tools gets children from a
  /// recursive call, so nested menus show to any depth; the tool node keeps the sub band for
  /// FindAllDepthText either way.
  /// </summary>
  private TreeNode[] ToolBandTree(Band bnd)
  {
   ToolCollection tools = bnd.Tools;

   TreeNode[] results = new TreeNode[tools.Count];
   int cnt = tools.Count;
   for (int i = 0;i < cnt;i++)
   {
    Tool tool = tools[i];

    if (tool.SubBand != null && tool.SubBand.Tools.Count > 0)
     results[i] = new ToolTreeNode(tool,tool.SubBand,ToolBandTree(tool.SubBand));
    else
     results[i] = new ToolTreeNode(tool, tool.SubBand);

    // A tool with no image that matches none of the type tests keeps -1, which makes the node use
    // the tree's default icon.
    int imageIndex = -1;

    if (tool.Image == null)
    {
     if (tool is ButtonTool)
      imageIndex = this.iPushButton;
     else if (tool is StaticTool)
      imageIndex = this.iSeparator;
     else if (tool is EditTool)
      imageIndex = this.iEdit;
     else if (tool is PopupTool)
      imageIndex = this.iMenu;
     else if (tool is SplitPopupTool)
      imageIndex = this.iComboDrop;
     else if (tool is ListTool)
      imageIndex = this.iList;
     else if (tool is MdiListTool)
      imageIndex = this.iMDIList;
     else if (tool is ControlTool)
      imageIndex = this.iControl;
    }
    else
    {
     // The tool's own image is cached under "TOOL" plus its name, just as command images are.
     int foundIndex = this.arrCommandImages.IndexOf("TOOL" + tool.Name);
     if (foundIndex != -1)
     {
      imageIndex = foundIndex + this.customImageOffset;
      // tvCommands and tvBands share ilImages, so writing through either image list updates the
      // same slot.
      this.tvCommands.ImageList.Images[imageIndex] = tool.Image;
     }
     else
     {
      this.tvBands.ImageList.Images.Add(tool.Image);
      this.arrCommandImages.Add("TOOL" + tool.Name);
      imageIndex = this.arrCommandImages.Count + this.customImageOffset - 1;
     }
    }


    results[i].ImageIndex = imageIndex;
    results[i].SelectedImageIndex = imageIndex;
   }

   return results;
  }

  /// <summary>
  /// Rebuilds the Built Commands tree each time its tab page becomes visible, without sub-command
  /// children; categories read from tvCommands appear here too.
  /// </summary>
  private void pagBuiltCommands_VisibleChanged(object sender, System.EventArgs e)
  {
   if (this.pagBuiltCommands.Visible)
   {
    this.tvBuiltCommands.Nodes.Clear();
    this.tvBuiltCommands.Nodes.Add(new TreeNode("Categories", CommandTree(this.toolbarManager.Commands, false)));
    this.tvBuiltCommands.Nodes[0].Expand();
   }
  }

  /// <summary>
  /// Refills the five band roots from a fresh BandTree, keeping expansion per root and the
  /// selection by text. The grid is cleared first so it does not keep showing a band that may be
  /// gone. Every band's tool hook is removed before the rebuild and added back after, so new bands
  /// get hooked and old ones keep a single subscription.
  /// </summary>
  private void Bands_CollectionChanged(object sender, System.EventArgs e)
  {
   if (sender is BandCollection && this.tvBands != null && !this.tvBands.Disposing && !this.tvBands.IsDisposed)
   {
    BandCollection bands = sender as BandCollection;
    if (bands != null)
    {
     //Store the SelectedObject.
     string selectedText = string.Empty;
     if (this.tvBands.SelectedNode != null)
     {
      selectedText = this.tvBands.SelectedNode.Text;
      this.pgBands.SelectedObject = null;
     }

     int cnt = bands.Count;
     for (int i = 0;i < cnt;i++)
     {
      bands[i].Tools.CollectionChanged -= new EventHandler(OnBandsToolsCollectionChanged);
     }

     this.tvBands.BeginUpdate();

     TreeNode[] results = BandTree(bands);
     if (this.tvBands.Nodes.Count > 0)
     {
      // Root j is refilled from results[j]; the root nodes themselves survive, keeping their own
      // expanded state.
      for (int i = this.tvBands.Nodes.Count,j = 0;j < i;j++)
      {
       TreeNode node = this.tvBands.Nodes[j];
       if (node != null)
       {
        //Store Expanded TreeNodes.
        ArrayList foundNodeNames = new ArrayList();
        RecordExpandedCategories(node.Nodes, foundNodeNames);

        node.Nodes.Clear();

        //Set the node contents.
        TreeNode[] childNodes = new TreeNode[results[j].Nodes.Count];
        // The child nodes are copied out of the fresh root into an array so they can be added to
        // the existing root.
        results[j].Nodes.CopyTo(childNodes, 0);
        node.Nodes.AddRange(childNodes);

        //Restore the TreeView Expand States.
        ExpandCategories(node.Nodes,foundNodeNames);

        // Root texts come from BandTree, replacing the placeholder texts set in
        // InitializeComponent.
        this.tvBands.Nodes[j].Text = results[j].Text;
       }
      }
     }

     // Each band's tool nodes are also rebuilt through ModifyBandInTreeView, which covers tool
     // nodes that show the band as a sub band.
     for (int i = 0;i < cnt;i++)
     {
      ModifyBandInTreeView(bands[i].Tools);
      bands[i].Tools.CollectionChanged += new EventHandler(OnBandsToolsCollectionChanged);
     }

     // Restores the selection to the first node with the remembered text.
     if (selectedText.Length > 0)
      this.tvBands.SelectedNode = FindFirstDepthText(selectedText,this.tvBands.Nodes);

     this.tvBands.EndUpdate();
    }

   }
  }

  /// <summary>
  /// Rebuilds the children of every node showing the given tools' owner band, meaning the band's
  /// own node and each tool node that opens it as a sub band, keeping their expanded state.
  /// </summary>
  private void ModifyBandInTreeView(ToolCollection tools)
  {
   if (this.tvBands == null || this.tvBands.Disposing || this.tvBands.IsDisposed)
    return;

   if (tools != null)
   {
    ToolCollection coll = tools;
    if (coll.OwnerBand != null)
    {
     this.tvBands.BeginUpdate();

     ArrayList foundNodes = new ArrayList();
     FindAllDepthText(coll.OwnerBand.Name, this.tvBands.Nodes, foundNodes); // Finds main & sub-band

     for (int i = foundNodes.Count - 1;i >= 0;i--) // update backwards to work around tree redraw problems
     {
      TreeNode node = foundNodes[i] as TreeNode;
      if (node != null)
      {
       // Each found node gets a freshly built array, because a TreeNode can have only one parent.
       TreeNode[] results = ToolBandTree(coll.OwnerBand);

       ArrayList foundNodeNames = new ArrayList();
       RecordExpandedCategories(node.Nodes, foundNodeNames);

       node.Nodes.Clear();
       node.Nodes.AddRange(results);

       ExpandCategories(node.Nodes, foundNodeNames);
      }
     }

     this.tvBands.EndUpdate();
    }
   }
  }

  private void OnBandsToolsCollectionChanged(object sender, System.EventArgs e)
  {
   if (this.tvBands == null || this.tvBands.Disposing || this.tvBands.IsDisposed)
    return;

   // The sender is the tool collection that changed; its OwnerBand picks the nodes to rebuild.
   if (sender is ToolCollection)
    ModifyBandInTreeView(sender as ToolCollection);
  }

  /// <summary>
  /// Starts a drag from the Built Commands tree in the same Command format tvBands accepts, then
  /// rebuilds tvBands once DoDragDrop returns after the drop.
  /// </summary>
  private void GetCommandInfoToDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
  {
   if (e.Item is CommandTreeNode)
   {
    CommandTreeNode node = e.Item as CommandTreeNode;

    TbmDragObject data = new TbmDragObject(node.WrappedCommand);
    this.DoDragDrop(new DataObject(typeof(Command).FullName, data), DragDropEffects.Copy | DragDropEffects.Move);

    Bands_CollectionChanged(this.toolbarManager.Bands, System.EventArgs.Empty);
   }
  }

  /// <summary>
  /// The filter index chosen in the dialog decides the format (1 XML, 2 binary), whatever the
  /// file's extension. Bands, commands and tool windows are loaded, and then every tree is rebuilt.
  /// </summary>
  private void LoadLayoutCommand_Executed(object sender, ToolbarManagerEventArgs e)
  {
   System.Windows.Forms.OpenFileDialog dlg = new OpenFileDialog();
   if (this.strDir.Length > 0)
    dlg.InitialDirectory = this.strDir;
   dlg.Filter = "SharpUI XML Layout files (*.xml)|*.xml|SharpUI Binary Layout files (*.tb3)|*.tb3";
   dlg.FilterIndex = 1;
   dlg.RestoreDirectory = false;
   dlg.Title = "Load SharpUI Layout";

   if (dlg.ShowDialog() == DialogResult.OK)
   {
    Cursor oldCursor = this.Cursor;
    this.Cursor = Cursors.WaitCursor;

    if (dlg.FilterIndex == 1)
    {
     this.toolbarManager.LoadLayout(dlg.FileName, FileFormat.Xml, LayoutOptions.Bands | LayoutOptions.Commands | LayoutOptions.ToolWindows);
    }
    else if (dlg.FilterIndex == 2)
    {
     this.toolbarManager.LoadLayout(dlg.FileName, FileFormat.Binary, LayoutOptions.Bands | LayoutOptions.Commands | LayoutOptions.ToolWindows);
    }

    this.cmdRefreshPreview_Executed(null,new ToolbarManagerEventArgs());

    // Keeps the text before the last backslash as the next starting folder: "D:\work\menu.xml"
    // gives "D:\work".
    this.strDir = dlg.FileName.Substring(0,dlg.FileName.LastIndexOf(@"\"));

    this.Cursor = oldCursor;
   }
  }

  /// <summary>
  /// The format follows the file name, not the filter index: a name ending in ".xml" in any letter
  /// case is saved as XML, anything else as binary. With AddExtension and DefaultExt set, a bare
  /// "menus" becomes "menus.xml" and is saved as XML.
  /// </summary>
  private void SaveLayoutCommand_Executed(object sender, ToolbarManagerEventArgs e)
  {
   System.Windows.Forms.SaveFileDialog dlg = new SaveFileDialog();
   if (this.strDir.Length > 0)
    dlg.InitialDirectory = this.strDir;
   dlg.AddExtension = true;
   dlg.DefaultExt = "xml";
   dlg.Filter = "SharpUI XML Layout files (*.xml)|*.xml|SharpUI Binary Layout files (*.tb3)|*.tb3";
   dlg.FilterIndex = 1;
   dlg.Title = "Save SharpUI Layout";

   if (dlg.ShowDialog() == DialogResult.OK)
   {
    // The length test requires more than four characters, so a name of exactly ".xml" is saved as
    // binary.
    if (dlg.FileName.Length > 4 && dlg.FileName.Substring(dlg.FileName.Length - 4,4).ToLower() == ".xml") // Save as XML
     this.toolbarManager.SaveLayout(dlg.FileName, FileFormat.Xml, LayoutOptions.Bands | LayoutOptions.Commands | LayoutOptions.ToolWindows);
    else
     this.toolbarManager.SaveLayout(dlg.FileName, FileFormat.Binary, LayoutOptions.Bands | LayoutOptions.Commands | LayoutOptions.ToolWindows);

    // Remembers the folder, as the load handler does.
    this.strDir = dlg.FileName.Substring(0,dlg.FileName.LastIndexOf(@"\"));
   }
  }//SaveLayoutCommand_Executed

  /// <summary>
  /// Moves the selected node of the visible tree one place up: a tool within its band, a tool
  /// window within its pane, a sub-command within its popup, or a top-level command within its
  /// category. Index 0 relies on ValidateUpDownTool having disabled the command there.
  /// </summary>
  private void cmdUp_Executed(object sender, ToolbarManagerEventArgs e)
  {
   TreeNode node = null;

   if (this.tvBands.Visible)
    node = this.tvBands.SelectedNode;
   else if (this.tvToolWindows.Visible)
    node = this.tvToolWindows.SelectedNode;
   else if (this.tvCommands.Visible)
    node = this.tvCommands.SelectedNode;

   if (node != null)
   {
    if (node is ToolTreeNode)
    {
     Tool t = ((ToolTreeNode)node).BoundTool;
     if (t != null)
     {
      Band b = t.ParentBand;
      if (b != null)
      {
       int index = b.Tools.IndexOf(t);
       if (index > -1)
       {
        // After the move the tool is selected again by name, since the tree rebuild replaces its
        // node.
        b.Tools.MoveItem(index - 1,t);
        this.tvBands.SelectedNode = this.FindFirstDepthText(t.Name, this.tvBands.Nodes);
        this.ValidateUpDownTool();
        return;
       }
      }
     }
    }
    else if (node is ToolWindowTreeNode)
    {
     ToolWindow w = ((ToolWindowTreeNode)node).HostedToolWindow;
     if (w != null)
     {
      Pane p = w.Pane;
      if (p != null)
      {
       int index = p.ToolWindows.IndexOf(w);
       if (index > -1)
       {
        w.Reposition(index - 1);
        this.tvToolWindows.SelectedNode = this.FindFirstDepthText(w.Name, this.tvToolWindows.Nodes);
        this.ValidateUpDownTool();
        return;
       }
      }
     }
    }
    else if (node is CommandTreeNode)
    {
     Command c = ((CommandTreeNode)node).WrappedCommand;
     if (c != null)
     {
      if (((CommandTreeNode)node).IsSubCommand)
      {
       //findRef.
       PopupCommand parentCommand = ((CommandTreeNode)(node.Parent)).WrappedCommand as PopupCommand;
       CommandCollection coll = parentCommand.Commands;

       int index = coll.IndexOf(c);
       if (index != -1)
       {
        // Menu layout is paused while the popup's list changes, and the tree is rebuilt by hand
        // before layout resumes.
        this.toolbarManager.BandDockManager.PauseMenuLayout();
        coll.MoveItem(index - 1,c);
        this.Commands_CollectionChanged(this.toolbarManager.Commands, System.EventArgs.Empty);
        this.toolbarManager.BandDockManager.ResumeMenuLayout();
        this.ValidateUpDownTool();
       }
       return;
      }

      // Top-level commands move within their category: the command takes the full-collection
      // position of the previous command of that category. With Commands [A(x), B(y), C(x)],
      // moving C up targets position 0, where A sits.
      CommandCollection categoryCommands = this.toolbarManager.Commands.CommandsByCategory(c.Category);
      int categoryIndex = categoryCommands.IndexOf(c);
      if (categoryIndex != -1)
      {
       this.toolbarManager.BandDockManager.PauseMenuLayout();

       int properIndex = this.toolbarManager.Commands.IndexOf(categoryCommands[categoryIndex - 1]);
       this.toolbarManager.Commands.MoveItem(properIndex,c);

       this.toolbarManager.BandDockManager.ResumeMenuLayout();
       this.ValidateUpDownTool();
      }
     }
    }
   }
  }

  /// <summary>
  /// Enables Up when the selected item has an earlier neighbour and Down when it has a later one,
  /// within the list that cmdUp and cmdDown would change. With three tools and the middle one
  /// selected both are enabled; with the last only Up. Tool windows outside a pane, the roots and
  /// an empty selection disable both.
  /// </summary>
  private void ValidateUpDownTool()
  {
   bool valid = false;

   TreeNode node = null;

   if (this.tvBands.Visible)
    node = this.tvBands.SelectedNode;
   else if (this.tvToolWindows.Visible)
    node = this.tvToolWindows.SelectedNode;
   else if (this.tvCommands.Visible)
    node = this.tvCommands.SelectedNode;

   if (node != null)
   {
    if (node is ToolTreeNode)
    {
     Tool t = ((ToolTreeNode)node).BoundTool;
     if (t != null)
     {
      Band b = t.ParentBand;
      if (b != null)
      {
       int index = b.Tools.IndexOf(t);
       if (index >= 0)
       {
        this.manFadeTest.Commands["cmdUp"].Enabled = index > 0;
        this.manFadeTest.Commands["cmdDown"].Enabled = index < b.Tools.Count - 1;
        valid = true;
       }
      }
     }
    }
    else if (node is ToolWindowTreeNode)
    {
     ToolWindow w = ((ToolWindowTreeNode)node).HostedToolWindow;
     if (w != null)
     {
      Pane p = w.Pane;
      if (p != null)
      {
       int index = p.ToolWindows.IndexOf(w);
       if (index >= 0)
       {
        this.manFadeTest.Commands["cmdUp"].Enabled = index > 0;
        this.manFadeTest.Commands["cmdDown"].Enabled = index < p.ToolWindows.Count - 1;
        valid = true;
       }
      }
     }
    }
    else if (node is CommandTreeNode)
    {
     Command c = ((CommandTreeNode)node).WrappedCommand;
     if (c != null)
     {
      CommandCollection coll = null;

      // A sub-command is checked against its parent popup's list, a top-level command against its
      // category's list, matching how the move handlers reorder them.
      if (((CommandTreeNode)node).IsSubCommand)
      {
       //findRef.
       Command parentCommand = ((CommandTreeNode)(node.Parent)).WrappedCommand;
       coll = (parentCommand as PopupCommand).Commands;
      }
      else
      {
       coll = this.toolbarManager.Commands.CommandsByCategory(c.Category);
      }

      if (coll != null)
      {
       int index = coll.IndexOf(c);
       if (index >= 0)
       {
        this.manFadeTest.Commands["cmdUp"].Enabled = index > 0;
        this.manFadeTest.Commands["cmdDown"].Enabled = index < coll.Count - 1;
        valid = true;
       }
      }
     }
    }
   }

   if (!valid)
   {
    this.manFadeTest.Commands["cmdUp"].Enabled = false;
    this.manFadeTest.Commands["cmdDown"].Enabled = false;
   }

  }


  /// <summary>
  /// Mirror of cmdUp_Executed moving one place down; the last position relies on ValidateUpDownTool
  /// having disabled the command.
  /// </summary>
  private void cmdDown_Executed(object sender, ToolbarManagerEventArgs e)
  {
   TreeNode node = null;

   if (this.tvBands.Visible)
    node = this.tvBands.SelectedNode;
   else if (this.tvToolWindows.Visible)
    node = this.tvToolWindows.SelectedNode;
   else if (this.tvCommands.Visible)
    node = this.tvCommands.SelectedNode;

   if (node != null)
   {
    if (node is ToolTreeNode)
    {
     Tool t = ((ToolTreeNode)node).BoundTool;
     if (t != null)
     {
      Band b = t.ParentBand;
      if (b != null)
      {
       int index = b.Tools.IndexOf(t);
       if (index > -1)
       {
        b.Tools.MoveItem(index + 1, t);
        this.tvBands.SelectedNode = this.FindFirstDepthText(t.Name, this.tvBands.Nodes);
        this.ValidateUpDownTool();
        return;
       }
      }
     }
    }
    else if (node is ToolWindowTreeNode)
    {
     ToolWindow w = ((ToolWindowTreeNode)node).HostedToolWindow;
     if (w != null)
     {
      Pane p = w.Pane;
      if (p != null)
      {
       int index = p.ToolWindows.IndexOf(w);
       if (index > -1)
       {
        w.Reposition(index + 1);
        this.tvToolWindows.SelectedNode = this.FindFirstDepthText(w.Name, this.tvToolWindows.Nodes);
        this.ValidateUpDownTool();
        return;
       }
      }
     }
    }
    else if (node is CommandTreeNode)
    {
     Command c = ((CommandTreeNode)node).WrappedCommand;
     if (c != null)
     {
      if (((CommandTreeNode)node).IsSubCommand)
      {
       //findRef.
       PopupCommand parentCommand = ((CommandTreeNode)(node.Parent)).WrappedCommand as PopupCommand;
       CommandCollection coll = parentCommand.Commands;

       int index = coll.IndexOf(c);
       if (index != -1)
       {
        this.toolbarManager.BandDockManager.PauseMenuLayout();
        coll.MoveItem(index + 1,c);
        this.Commands_CollectionChanged(this.toolbarManager.Commands, System.EventArgs.Empty);
        this.toolbarManager.BandDockManager.ResumeMenuLayout();
        this.ValidateUpDownTool();
       }
       return;
      }

      CommandCollection categoryCommands = this.toolbarManager.Commands.CommandsByCategory(c.Category);
      int categoryIndex = categoryCommands.IndexOf(c);
      if (categoryIndex != -1)
      {
       this.toolbarManager.BandDockManager.PauseMenuLayout();

       // A top-level command takes the full-collection position of the next command in its
       // category.
       int properIndex = this.toolbarManager.Commands.IndexOf(categoryCommands[categoryIndex + 1]);
       this.toolbarManager.Commands.MoveItem(properIndex,c);

       this.toolbarManager.BandDockManager.ResumeMenuLayout();
       this.ValidateUpDownTool();
      }
     }
    }
   }
  }

  /// <summary>
  /// Dispatches manFadeTest tool clicks by the tool's text. Texts with no entry, such as the
  /// toolbar buttons, which have their own Executed handlers, do nothing here. The tool's Tag, set
  /// by FillPopup, carries the object to act on.
  /// </summary>
  protected void OnToolClick(object sender, ToolClickEventArgs e)
  {
   // The text-to-case table is built once and kept in ToolbarLookupCache.ChannelLookup, so later
   // clicks reuse it; keys must match the texts FillPopup assigns exactly.
   if (ToolbarLookupCache.ChannelLookup == null)
   {
    // Initial capacity 50 with load factor 0.5.
    Hashtable hash = new Hashtable(50,(float)0.5);
    hash.Add("New ButtonTool", 0);
    hash.Add("New PopupTool", 1);
    hash.Add("New SplitPopupTool", 2);
    hash.Add("New SplitMruPopupTool", 3);
    hash.Add("New StaticTool", 4);
    hash.Add("New EditTool", 5);
    hash.Add("New ChannelTool", 6);
    hash.Add("New ControlTool", 7);
    hash.Add("New ListTool", 8);
    hash.Add("New MdiListTool", 9);
    hash.Add("New Command", 10);
    hash.Add("New EditCommand", 11);
    hash.Add("New ListCommand", 12);
    hash.Add("New MdiListCommand", 13);
    hash.Add("New PopupCommand", 14);
    hash.Add("New Category", 15);
    hash.Add("New Toolbar", 16);
    hash.Add("New MenuBar", 17);
    hash.Add("New StatusBar", 18);
    hash.Add("New Popup Menu", 19);
    hash.Add("New Popup Toolbar", 20);
    hash.Add("Edit Image", 21);
    hash.Add("Delete", 22);
    hash.Add("Exclude from PopupCommand", 23);
    hash.Add("New ToolWindow", 24);

    ToolbarLookupCache.ChannelLookup = hash;
   }

   if (e.Tool == null)
    return;

   // New commands default to the category selected in the commands tree; "[none]" and any
   // non-category selection mean the empty category.
   string category = "";

   if (this.tvCommands != null && this.tvCommands.Visible && this.tvCommands.SelectedNode != null)
    if (this.tvCommands.SelectedNode is CategoryTreeNode && this.tvCommands.SelectedNode.Text != "[none]")
     category = this.tvCommands.SelectedNode.Text;

   string actionText = e.Tool.Text;

   // val first holds the text and is then replaced by the table's case number; a text not in the
   // table yields null and no case runs.
   object val=actionText;
   if (actionText!=null)
   {
    val = ToolbarLookupCache.ChannelLookup[val];
   if (val!=null)
   switch((int)val){
   // A tool node selection puts the new tool in that tool's sub band, created and registered first
   // when missing; a band node selection appends it to that band. The tool is then registered and
   // selected by name. The Bands popup offers these items only for a band or tool node, which the
   // right click already selected.
   case 0: // New ButtonTool
                ButtonTool newTool = new ButtonTool();
                if (this.tvBands.SelectedNode is ToolTreeNode)
                {
                    Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
                    if (selectedTool != null)
                    {
                        if (selectedTool.SubBand == null)
                        {
                            selectedTool.SubBand = new PopupMenu();
                            this.toolbarManager.Bands.Add(selectedTool.SubBand);
                            this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
                            ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
                        }
                        selectedTool.SubBand.Tools.Add(newTool);
                    }
                }
                else
                {
                    ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(newTool);
                }
                this.toolbarManager.AddDesignComponent(newTool, newTool.Name);
                this.tvBands.SelectedNode = FindFirstDepthText(newTool.Name, this.tvBands.Nodes);
                break;

   // Same placement rules as case 0.
   case 1: // New Popup Tool
                PopupTool popupTool = new PopupTool();
                if (this.tvBands.SelectedNode is ToolTreeNode)
                {
                    Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
                    if (selectedTool != null)
                    {
                        if (selectedTool.SubBand == null)
                        {
                            selectedTool.SubBand = new PopupMenu();
                            this.toolbarManager.Bands.Add(selectedTool.SubBand);
                            this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
                            ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
                        }
                        selectedTool.SubBand.Tools.Add(popupTool);
                    }
                }
                else
                {
                    ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(popupTool);
                }
                this.toolbarManager.AddDesignComponent(popupTool, popupTool.Name);
                this.tvBands.SelectedNode = FindFirstDepthText(popupTool.Name, this.tvBands.Nodes);
                break;

   // Same placement rules as case 0.
   case 2: // New SplitPopupTool
                SplitPopupTool splitPopupTool = new SplitPopupTool();
                if (this.tvBands.SelectedNode is ToolTreeNode)
                {
                    Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
                    if (selectedTool != null)
                    {
                        if (selectedTool.SubBand == null)
                        {
                            selectedTool.SubBand = new PopupMenu();
                            this.toolbarManager.Bands.Add(selectedTool.SubBand);
                            this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
                            ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
                        }
                        selectedTool.SubBand.Tools.Add(splitPopupTool);
                    }
                }
                else
                {
                    ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(splitPopupTool);
                }

                this.toolbarManager.AddDesignComponent(splitPopupTool, splitPopupTool.Name);
                this.tvBands.SelectedNode = FindFirstDepthText(splitPopupTool.Name, this.tvBands.Nodes);
                break;

   // Same placement rules as case 0.
   case 3: // New SplitMruPopupTool
    SplitMruPopupTool splitMruPopupTool = new SplitMruPopupTool();
    if (this.tvBands.SelectedNode is ToolTreeNode)
    {
     Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
     if (selectedTool != null)
     {
      if (selectedTool.SubBand == null)
      {
       selectedTool.SubBand = new PopupMenu();
       this.toolbarManager.Bands.Add(selectedTool.SubBand);
       this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
       ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
      }
      selectedTool.SubBand.Tools.Add(splitMruPopupTool);
     }
    }
    else
    {
     ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(splitMruPopupTool);
    }

    this.toolbarManager.AddDesignComponent(splitMruPopupTool, splitMruPopupTool.Name);
    this.tvBands.SelectedNode = FindFirstDepthText(splitMruPopupTool.Name, this.tvBands.Nodes);
    break;

   // Same placement rules as case 0.
   case 4: // New StaticTool
    StaticTool newStaticTool = new StaticTool();
    if (this.tvBands.SelectedNode is ToolTreeNode)
    {
     Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
     if (selectedTool != null)
     {
      if (selectedTool.SubBand == null)
      {
       selectedTool.SubBand = new PopupMenu();
       this.toolbarManager.Bands.Add(selectedTool.SubBand);
       this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
       ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
      }
      selectedTool.SubBand.Tools.Add(newStaticTool);
     }
    }
    else
    {
     ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(newStaticTool);
    }

    this.toolbarManager.AddDesignComponent(newStaticTool, newStaticTool.Name);
    this.tvBands.SelectedNode = FindFirstDepthText(newStaticTool.Name, this.tvBands.Nodes);
    break;

   // Same placement rules as case 0.
   case 5: // New EditTool
    EditTool newEditTool = new EditTool();
    if (this.tvBands.SelectedNode is ToolTreeNode)
    {
     Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
     if (selectedTool != null)
     {
      if (selectedTool.SubBand == null)
      {
       selectedTool.SubBand = new PopupMenu();
       this.toolbarManager.Bands.Add(selectedTool.SubBand);
       this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
       ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
      }
      selectedTool.SubBand.Tools.Add(newEditTool);
     }
    }
    else
    {
     ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(newEditTool);
    }

    this.toolbarManager.AddDesignComponent(newEditTool, newEditTool.Name);
    this.tvBands.SelectedNode = FindFirstDepthText(newEditTool.Name, this.tvBands.Nodes);
    break;

   // Same placement rules as case 0, creating a TabbedToolWindowsTool.
   case 6: // New ChannelTool
    TabbedToolWindowsTool newChannelTool = new TabbedToolWindowsTool();
    if (this.tvBands.SelectedNode is ToolTreeNode)
    {
     Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
     if (selectedTool != null)
     {
      if (selectedTool.SubBand == null)
      {
       selectedTool.SubBand = new PopupMenu();
       this.toolbarManager.Bands.Add(selectedTool.SubBand);
       this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
       ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
      }
      selectedTool.SubBand.Tools.Add(newChannelTool);
     }
    }
    else
    {
     ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(newChannelTool);
    }

    this.toolbarManager.AddDesignComponent(newChannelTool, newChannelTool.Name);
    this.tvBands.SelectedNode = FindFirstDepthText(newChannelTool.Name, this.tvBands.Nodes);
    break;

   // Same placement rules as case 0.
   case 7: // New ControlTool
    ControlTool controlTool = new ControlTool();
    if (this.tvBands.SelectedNode is ToolTreeNode)
    {
     Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
     if (selectedTool != null)
     {
      if (selectedTool.SubBand == null)
      {
       selectedTool.SubBand = new PopupMenu();
       this.toolbarManager.Bands.Add(selectedTool.SubBand);
       this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
       ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
      }
      selectedTool.SubBand.Tools.Add(controlTool);
     }
    }
    else
    {
     ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(controlTool);
    }

    this.toolbarManager.AddDesignComponent(controlTool, controlTool.Name);
    this.tvBands.SelectedNode = FindFirstDepthText(controlTool.Name, this.tvBands.Nodes);
    break;

   // Same placement rules as case 0.
   case 8: // New ListTool
    ListTool newListTool = new ListTool();
    if (this.tvBands.SelectedNode is ToolTreeNode)
    {
     Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
     if (selectedTool != null)
     {
      if (selectedTool.SubBand == null)
      {
       selectedTool.SubBand = new PopupMenu();
       this.toolbarManager.Bands.Add(selectedTool.SubBand);
       this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
       ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
      }
      selectedTool.SubBand.Tools.Add(newListTool);
     }
    }
    else
    {
     ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(newListTool);
    }

    this.toolbarManager.AddDesignComponent(newListTool, newListTool.Name);
    this.tvBands.SelectedNode = FindFirstDepthText(newListTool.Name, this.tvBands.Nodes);
    break;

   // Same placement rules as case 0.
   case 9: // New MdiListTool
    MdiListTool newMdiListTool = new MdiListTool();
    if (this.tvBands.SelectedNode is ToolTreeNode)
    {
     Tool selectedTool = ((ToolTreeNode)this.tvBands.SelectedNode).BoundTool;
     if (selectedTool != null)
     {
      if (selectedTool.SubBand == null)
      {
       selectedTool.SubBand = new PopupMenu();
       this.toolbarManager.Bands.Add(selectedTool.SubBand);
       this.toolbarManager.AddDesignComponent(selectedTool.SubBand, selectedTool.SubBand.Name);
       ((PopupMenu)selectedTool.SubBand).AutoGenerated = true;
      }
      selectedTool.SubBand.Tools.Add(newMdiListTool);
     }
    }
    else
    {
     ((BandTreeNode)this.tvBands.SelectedNode).BoundBand.Tools.Add(newMdiListTool);
    }

    this.toolbarManager.AddDesignComponent(newMdiListTool, newMdiListTool.Name);
    this.tvBands.SelectedNode = FindFirstDepthText(newMdiListTool.Name, this.tvBands.Nodes);
    break;


   // With a command node selected, the new command takes that command's category, and is also
   // added to its sub-commands when it is a popup command. It is always added to the manager's
   // commands and registered; its Text is then copied from its Name so the new entry shows that
   // name.
   case 10: // New Command
    Command newCommand = new Command();
    newCommand.Category = category;

    if (this.tvCommands.SelectedNode != null)
    {
     if (this.tvCommands.SelectedNode is CommandTreeNode)
     {
      Command comm = ((CommandTreeNode)this.tvCommands.SelectedNode).WrappedCommand;
      if (comm != null)
      {
       if (comm is PopupCommand)
       {
        PopupCommand popup = comm as PopupCommand;
        popup.Commands.Add(newCommand);
       }
       newCommand.Category = comm.Category;
      }
     }
    }

    this.toolbarManager.Commands.Add(newCommand);
    this.toolbarManager.AddDesignComponent(newCommand, newCommand.Name);
    newCommand.Text = newCommand.Name;
    this.tvCommands.SelectedNode = this.FindFirstDepthText(newCommand.Name, this.tvCommands.Nodes);
    break;

   // Same steps as case 10 for an EditCommand.
   case 11: // New EditCommand
    EditCommand newEditCommand = new EditCommand();

    newEditCommand.Category = category;

    if (this.tvCommands.SelectedNode != null)
    {
     if (this.tvCommands.SelectedNode is CommandTreeNode)
     {
      Command comm = ((CommandTreeNode)this.tvCommands.SelectedNode).WrappedCommand;
      if (comm != null)
      {
       if (comm is PopupCommand)
       {
        PopupCommand popup = comm as PopupCommand;
        popup.Commands.Add(newEditCommand);
       }
       newEditCommand.Category = comm.Category;
      }
     }
    }

    this.toolbarManager.Commands.Add(newEditCommand);
    this.toolbarManager.AddDesignComponent(newEditCommand, newEditCommand.Name);
    newEditCommand.Text = newEditCommand.Name;
    this.tvCommands.SelectedNode = this.FindFirstDepthText(newEditCommand.Name, this.tvCommands.Nodes);
    break;

   // Same steps as case 10 for a ListCommand.
   case 12: // New ListCommand
    ListCommand newListCommand = new ListCommand();

    newListCommand.Category = category;

    if (this.tvCommands.SelectedNode != null)
    {
     if (this.tvCommands.SelectedNode is CommandTreeNode)
     {
      Command comm = ((CommandTreeNode)this.tvCommands.SelectedNode).WrappedCommand;
      if (comm != null)
      {
       if (comm is PopupCommand)
       {
        PopupCommand popup = comm as PopupCommand;
        popup.Commands.Add(newListCommand);
       }
       newListCommand.Category = comm.Category;
      }
     }
    }

    this.toolbarManager.Commands.Add(newListCommand);
    this.toolbarManager.AddDesignComponent(newListCommand, newListCommand.Name);
    newListCommand.Text = newListCommand.Name;
    this.tvCommands.SelectedNode = this.FindFirstDepthText(newListCommand.Name, this.tvCommands.Nodes);
    break;

   // Same steps as case 10 for an MdiListCommand.
   case 13: // New MdiListCommand
    MdiListCommand newMDIListCommand = new MdiListCommand();

    newMDIListCommand.Category = category;

    if (this.tvCommands.SelectedNode != null)
    {
     if (this.tvCommands.SelectedNode is CommandTreeNode)
     {
      Command comm = ((CommandTreeNode)this.tvCommands.SelectedNode).WrappedCommand;
      if (comm != null)
      {
       if (comm is PopupCommand)
       {
        PopupCommand popup = comm as PopupCommand;
        popup.Commands.Add(newMDIListCommand);
       }
       newMDIListCommand.Category = comm.Category;
      }
     }
    }

    this.toolbarManager.Commands.Add(newMDIListCommand);
    this.toolbarManager.AddDesignComponent(newMDIListCommand, newMDIListCommand.Name);
    newMDIListCommand.Text = newMDIListCommand.Name;
    this.tvCommands.SelectedNode = this.FindFirstDepthText(newMDIListCommand.Name, this.tvCommands.Nodes);
    break;

   // Same steps as case 10 for a PopupCommand.
   case 14: // New PopupCommand

    PopupCommand newPopupCommand = new PopupCommand();
    newPopupCommand.Category = category;

    if (this.tvCommands.SelectedNode != null)
    {
     if (this.tvCommands.SelectedNode is CommandTreeNode)
     {
      Command comm = ((CommandTreeNode)this.tvCommands.SelectedNode).WrappedCommand;
      if (comm != null)
      {
       if (comm is PopupCommand)
       {
        PopupCommand popup = comm as PopupCommand;
        popup.Commands.Add(newPopupCommand);
       }
       newPopupCommand.Category = comm.Category;
      }
     }
    }

    this.toolbarManager.Commands.Add(newPopupCommand);
    this.toolbarManager.AddDesignComponent(newPopupCommand, newPopupCommand.Name);
    newPopupCommand.Text = newPopupCommand.Name;
    this.tvCommands.SelectedNode = this.FindFirstDepthText(newPopupCommand.Name, this.tvCommands.Nodes);
    break;

   // Picks a name no category uses: "New Category", else "New Category1", "New Category2", and so
   // on. With "New Category" and "New Category1" taken, the loop stops at 2.
   case 15: // New Category
    string foundValue = "New Category";
    int i = 1;

    ArrayList arrCategories = GetActualCategories(this.toolbarManager.Commands);

    if (arrCategories.Contains(foundValue))
    {
     while (arrCategories.Contains(foundValue + i.ToString(CultureInfo.InvariantCulture)))
      i++;
     foundValue = foundValue + i.ToString(CultureInfo.InvariantCulture);
    }

    CategoryTreeNode node = new CategoryTreeNode(foundValue);
    // The node is added directly under the root with no commands; GetActualCategories keeps it
    // through later rebuilds, and label editing starts at once so it can be renamed.
    this.tvCommands.Nodes[0].Nodes.Add(node);
    node.EnsureVisible();
    this.tvCommands.LabelEdit = true;
    node.BeginEdit();

    break;

   // New bands are added to the manager and registered; the collection event rebuilds tvBands, and
   // the new band is selected by name.
   case 16: // New Standard Toolbar
    Toolbar newToolbar = new Toolbar();
    this.toolbarManager.Bands.Add(newToolbar);
    this.toolbarManager.AddDesignComponent(newToolbar, newToolbar.Name);

    this.tvBands.SelectedNode = this.FindFirstDepthText(newToolbar.Name, this.tvBands.Nodes);
    break;

   case 17: // New Menubar
    Menubar newMenubar = new Menubar();
    this.toolbarManager.Bands.Add(newMenubar);
    this.toolbarManager.AddDesignComponent(newMenubar, newMenubar.Name);

    this.tvBands.SelectedNode = this.FindFirstDepthText(newMenubar.Name, this.tvBands.Nodes);
    break;

   case 18: // New Statusbar
    Statusbar newStatusBar = new Statusbar();
    this.toolbarManager.Bands.Add(newStatusBar);
    this.toolbarManager.AddDesignComponent(newStatusBar, newStatusBar.Name);

    this.tvBands.SelectedNode = this.FindFirstDepthText(newStatusBar.Name, this.tvBands.Nodes);
    break;

   case 19: // New Popup Menu
    PopupMenu newPopupMenu = new PopupMenu();
    this.toolbarManager.Bands.Add(newPopupMenu);
    this.toolbarManager.AddDesignComponent(newPopupMenu, newPopupMenu.Name);

    this.tvBands.SelectedNode = this.FindFirstDepthText(newPopupMenu.Name, this.tvBands.Nodes);
    break;

   case 20: // New Popup Toolbar
    PopupToolbar newPopupToolbar = new PopupToolbar();
    this.toolbarManager.Bands.Add(newPopupToolbar);
    this.toolbarManager.AddDesignComponent(newPopupToolbar, newPopupToolbar.Name);

    this.tvBands.SelectedNode = this.FindFirstDepthText(newPopupToolbar.Name, this.tvBands.Nodes);

    break;

   // Tag holds the command, tool or tool window FillPopup attached; after the icon is edited the
   // matching tree is rebuilt so the new image shows.
   case 21: // Edit Image
    if (e.Tool.Tag == null)
     return;
    else if (e.Tool.Tag is Command)
    {
     Command comm = e.Tool.Tag as Command;
     if (comm != null)
     {
      comm.EditIcon();
     }
     Commands_CollectionChanged(this.toolbarManager.Commands, System.EventArgs.Empty);
    }
    else if (e.Tool.Tag is Tool)
    {
     Tool t = e.Tool.Tag as Tool;
     if (t != null)
     {
      t.EditIcon();
     }
     Bands_CollectionChanged(this.toolbarManager.Bands, System.EventArgs.Empty);
    }
    else if (e.Tool.Tag is ToolWindow)
    {
     ToolWindow w = e.Tool.Tag as ToolWindow;
     if (w != null)
     {
      w.EditIcon();
     }
     Panes_CollectionChanged(this.toolbarManager.Panes, System.EventArgs.Empty);
    }
    break;

   // Deletes the object in Tag with the same steps as cmdDelete_Executed, working from the Tag
   // instead of the focused tree; a category's Tag is its tree node.
   case 22: // Delete
    if (e.Tool.Tag == null)
     return;
    else if (e.Tool.Tag is Command)
    {
     Command comm = e.Tool.Tag as Command;
     this.toolbarManager.Commands.Remove(comm);
     this.toolbarManager.DestroyDesignComponent(comm);
    }
    else if (e.Tool.Tag is Tool)
    {
     Tool t = e.Tool.Tag as Tool;
     t.Tools.Remove(t);
     this.toolbarManager.DestroyDesignComponent(t);
    }
    else if (e.Tool.Tag is Band)
    {
     Band b = e.Tool.Tag as Band;
     this.toolbarManager.Bands.Remove(b);
     this.toolbarManager.DestroyDesignComponent(b);
    }
    else if (e.Tool.Tag is ToolWindow)
    {
     ToolWindow tool = e.Tool.Tag as ToolWindow;
     if (tool.Pane == null)
     {
      if (tool.HostedControl != null)
       this.toolbarManager.DestroyDesignComponent(tool.HostedControl);

      if (tool.UiToolbarManager.ToolWindows.Contains(tool))
       tool.UiToolbarManager.ToolWindows.Remove(tool);

      this.Panes_CollectionChanged(this.toolbarManager.Panes, System.EventArgs.Empty);
     }
     this.toolbarManager.DestroyDesignComponent(tool);
     // The pane manager's tool windows are refreshed after the window is destroyed.
     this.toolbarManager.PaneManager.RefreshToolWindows();
    }
    else if (e.Tool.Tag is Pane)
    {
     Pane pane = e.Tool.Tag as Pane;
     for (int j = pane.ToolWindowCount - 1;j >= 0;j--)
     {
      this.toolbarManager.DestroyDesignComponent(pane.ToolWindows[j]);
     }
    }
    else if (e.Tool.Tag is CategoryTreeNode)
    {
     this.RemoveCategory(e.Tool.Tag as CategoryTreeNode);
    }

    break;

   // Takes the command out of its parent popup command's list only; the command stays in the
   // manager. The parent is read from the selected node, which the right click set.
   case 23:
    if (e.Tool.Tag == null)
     return;
    else if (e.Tool.Tag is Command)
    {
     Command removecmd = e.Tool.Tag as Command;
     if (this.tvCommands.SelectedNode != null)
     {
      if (this.tvCommands.SelectedNode.Parent is CommandTreeNode)
      {
       Command parentCommand = ((CommandTreeNode)(this.tvCommands.SelectedNode.Parent)).WrappedCommand;
       if (parentCommand != null && parentCommand is PopupCommand)
       {
        PopupCommand aPopupCommand = parentCommand as PopupCommand;
        aPopupCommand.Commands.Remove(removecmd);
        Commands_CollectionChanged(this.toolbarManager.Commands, System.EventArgs.Empty);
       }
      }
     }
    }

    break;

   // The window is added to the manager first. With no Tag (right click on empty space, or a
   // window outside any pane) a pooled pane is added, the window placed in it and docked to the
   // top; a Pane Tag places the window in that pane.
   case 24: // Add ToolWindow
    ToolWindow window = new ToolWindow();
    this.toolbarManager.ToolWindows.Add(window);

    //check sender tag for pane.
    if (e.Tool.Tag == null)
    {
     Pane pane = this.toolbarManager.GetPooledPane();
     this.toolbarManager.Panes.AddPaneInternal(pane);
     pane.ToolWindows.Add(window);
     window.Dock(DockDirections.Top, Edges.Top);
    }
    else if (e.Tool.Tag is Pane)
    {
     window.Pane = e.Tool.Tag as Pane;
    }

    this.toolbarManager.AddDesignComponent(window, window.Name);
    this.tvToolWindows.SelectedNode = this.FindFirstDepthText(window.Name, this.tvToolWindows.Nodes);
    break;
   }
   }
  }

  /// <summary>
  /// Adds the actions for the clicked node to pm; each button's Text is a key OnToolClick looks up
  /// and its Tag carries the target object. The visible tree decides the set of actions.
  /// </summary>
  private void FillPopup(TreeNode tnSelected, ref PopupMenu pm)
  {
   if (this.toolbarManager == null)
    return;

   if (tvBands.Visible)
   {
    if (tnSelected != null)
    {
     // Band and tool nodes get tool-creation items; a tool adds Edit Image and Delete for itself,
     // a band only Delete.
     if (tnSelected is BandTreeNode || tnSelected is ToolTreeNode)
     {
      ButtonTool toolButton = new ButtonTool();
      toolButton.Text = "New ButtonTool";
      toolButton.Image = DataDynamics.SharpUI.Toolbars.Dock.ButtonToolImage;
      pm.Tools.Add(toolButton);

      ButtonTool popupToolButton = new ButtonTool();
      popupToolButton.Text = "New PopupTool";
      popupToolButton.Image = this.ilImages.Images[this.iMenu];
      pm.Tools.Add(popupToolButton);

      ButtonTool splitPopupToolButton = new ButtonTool();
      splitPopupToolButton.Text = "New SplitPopupTool";
      splitPopupToolButton.Image = this.ilImages.Images[this.iComboDrop];
      pm.Tools.Add(splitPopupToolButton);

      ButtonTool splitMruPopupToolButton = new ButtonTool();
      splitMruPopupToolButton.Text = "New SplitMruPopupTool";
      splitMruPopupToolButton.Image = this.ilImages.Images[this.iComboDrop];
      pm.Tools.Add(splitMruPopupToolButton);

      ButtonTool controlToolButton = new ButtonTool();
      controlToolButton.Text = "New ControlTool";
      controlToolButton.Image = this.ilImages.Images[this.iControl];
      pm.Tools.Add(controlToolButton);

      ButtonTool editToolButton = new ButtonTool();
      editToolButton.Text = "New EditTool";
      editToolButton.Image = this.ilImages.Images[this.iEdit];
      pm.Tools.Add(editToolButton);

      ButtonTool staticToolButton = new ButtonTool();
      staticToolButton.Text = "New StaticTool";
      staticToolButton.Image = this.ilImages.Images[this.iSeparator];
      pm.Tools.Add(staticToolButton);

      ButtonTool listToolButton = new ButtonTool();
      listToolButton.Text = "New ListTool";
      listToolButton.Image = this.ilImages.Images[this.iList];
      pm.Tools.Add(listToolButton);

      ButtonTool mdiListToolButton = new ButtonTool();
      mdiListToolButton.Text = "New MdiListTool";
      mdiListToolButton.Image = this.ilImages.Images[this.iMDIList];
      pm.Tools.Add(mdiListToolButton);

      if (tnSelected is ToolTreeNode)
      {
       Tool t = ((ToolTreeNode)tnSelected).BoundTool;

       ButtonTool editImageButton = new ButtonTool();
       editImageButton.Text = "Edit Image";
       editImageButton.Tag = t;
       editImageButton.BeginGroup = true;
       pm.Tools.Add(editImageButton);

       ButtonTool deleteButton = new ButtonTool();
       deleteButton.Text = "Delete";
       deleteButton.Tag = t;
       pm.Tools.Add(deleteButton);
      }
      else
      {
       Band b = ((BandTreeNode)tnSelected).BoundBand;

       ButtonTool deleteButton = new ButtonTool();
       deleteButton.Text = "Delete";
       deleteButton.BeginGroup = true;
       deleteButton.Tag = b;
       pm.Tools.Add(deleteButton);
      }

      return;
     }
    }

    // Root nodes and empty space get band-creation items instead.
    ButtonTool menubarButton = new ButtonTool();
    menubarButton.Text = "New Toolbar";
    menubarButton.Image = this.ilImages.Images[this.iToolbars];
    pm.Tools.Add(menubarButton);

    // "New MenuBar" is offered only while the Menubar root is empty, and "New StatusBar" only
    // while the Statusbar root at index 2 is empty.
    if (this.tvBands.Nodes[0].Nodes.Count == 0)
    {
     ButtonTool newMenubarButton = new ButtonTool();
     newMenubarButton.Text = "New MenuBar";
     newMenubarButton.Image = this.ilImages.Images[this.iMenubars];
     pm.Tools.Add(newMenubarButton);
    }

    if (this.tvBands.Nodes[2].Nodes.Count == 0)
    {
     ButtonTool newStatusBarButton = new ButtonTool();
     newStatusBarButton.Text = "New StatusBar";
     newStatusBarButton.Image = this.ilImages.Images[this.iStatusbars];
     pm.Tools.Add(newStatusBarButton);
    }

    ButtonTool popupmenuButton = new ButtonTool();
    popupmenuButton.Text = "New Popup Menu";
    popupmenuButton.Image = this.ilImages.Images[this.iPopupMenus];
    pm.Tools.Add(popupmenuButton);

    ButtonTool popuptoolbarButton = new ButtonTool();
    popuptoolbarButton.Text = "New Popup Toolbar";
    popuptoolbarButton.Image = this.ilImages.Images[this.iPopupToolbars];
    pm.Tools.Add(popuptoolbarButton);
   }
   else if (this.tvCommands.Visible)
   {
    // A command node first gets Edit Image and Delete; the creation items follow for every node,
    // including an empty selection.
    if (tnSelected != null && tnSelected is CommandTreeNode)
    {
     Command cmd = ((CommandTreeNode)tnSelected).WrappedCommand;

     ButtonTool editImageButton = new ButtonTool();
     editImageButton.Text = "Edit Image";
     editImageButton.BeginGroup = true;
     editImageButton.Tag = cmd;
     pm.Tools.Add(editImageButton);

     ButtonTool deleteButton = new ButtonTool();
     deleteButton.Text = "Delete";
     deleteButton.Tag = cmd;
     pm.Tools.Add(deleteButton);

     // Only references inside a popup command can be excluded from it.
     if (((CommandTreeNode)tnSelected).IsSubCommand)
     {
      ButtonTool refButton = new ButtonTool();
      refButton.Text = "Exclude from PopupCommand";
      refButton.BeginGroup = true;
      refButton.Tag = cmd;
      pm.Tools.Add(refButton);
     }
    }

    ButtonTool cmdButton = new ButtonTool();
    cmdButton.Text = "New Command";
    cmdButton.Image = this.ilImages.Images[this.iCommands];
    pm.Tools.Add(cmdButton);

    ButtonTool popcmdButton = new ButtonTool();
    popcmdButton.Text = "New PopupCommand";
    popcmdButton.Image = this.ilImages.Images[this.iPopupCommand];
    pm.Tools.Add(popcmdButton);

    ButtonTool cmdListButton = new ButtonTool();
    cmdListButton.Text = "New ListCommand";
    cmdListButton.Image = this.ilImages.Images[this.iListCommand];
    pm.Tools.Add(cmdListButton);

    ButtonTool cmdMDIListButton = new ButtonTool();
    cmdMDIListButton.Text = "New MdiListCommand";
    cmdMDIListButton.Image = this.ilImages.Images[this.iMDIListCommand];
    pm.Tools.Add(cmdMDIListButton);

    ButtonTool cmdeditButton = new ButtonTool();
    cmdeditButton.Text = "New EditCommand";
    cmdeditButton.Image = this.ilImages.Images[this.iEditCommand];
    pm.Tools.Add(cmdeditButton);

    ButtonTool catButton = new ButtonTool();
    catButton.Text = "New Category";
    catButton.BeginGroup = true;
    pm.Tools.Add(catButton);

    // Named categories can be deleted; "[none]" and the root cannot.
    if (tnSelected != null && tnSelected is CategoryTreeNode && tnSelected.Text != "[none]")
    {
     ButtonTool deleteButton = new ButtonTool();
     deleteButton.Text = "Delete";
     deleteButton.Tag = tnSelected;
     pm.Tools.Add(deleteButton);
    }
   }
   else if (this.tvToolWindows.Visible)
   {
    // Empty space offers only a new tool window without a Tag, which OnToolClick turns into a new
    // pane.
    if (tnSelected == null)
    {
     ButtonTool windowButton = new ButtonTool();
     windowButton.Text = "New ToolWindow";
     windowButton.Image = DataDynamics.SharpUI.Toolbars.Dock.ToolbarImage;
     pm.Tools.Add(windowButton);
    }
    else
    {
     if (tnSelected is ToolWindowTreeNode)
     {
      ToolWindow tw = ((ToolWindowTreeNode)tnSelected).HostedToolWindow;
      ButtonTool editImageButton = new ButtonTool();
      editImageButton.Text = "Edit Image";
      editImageButton.Tag = tw;
      pm.Tools.Add(editImageButton);

      ButtonTool deleteButton = new ButtonTool();
      deleteButton.Text = "Delete";
      deleteButton.Tag = tw;
      pm.Tools.Add(deleteButton);

      ButtonTool addButton = new ButtonTool();
      addButton.Text = "New ToolWindow";
      // The Tag is the window's pane, which is null for a window outside any pane, so the new
      // window then gets a pane of its own.
      addButton.Tag = tw.Pane;
      addButton.BeginGroup = true;
      pm.Tools.Add(addButton);
     }
     else if (tnSelected is TabbedGroupTreeNode)
     {
      Pane pn = ((TabbedGroupTreeNode)tnSelected).GroupPane;

      ButtonTool deleteButton = new ButtonTool();
      deleteButton.Text = "Delete";
      deleteButton.Tag = pn;
      pm.Tools.Add(deleteButton);

      ButtonTool addButton = new ButtonTool();
      addButton.Text = "New ToolWindow";
      addButton.Tag = pn;
      addButton.BeginGroup = true;
      pm.Tools.Add(addButton);
     }
    }
   }
  }

  /// <summary>
  /// MouseDown handler of all three trees: a right click selects the node under the pointer before
  /// MouseUp builds the popup, while a click on empty space leaves the selection as it was.
  /// </summary>
  private void SelectedNodeOnRightClick(object sender, System.Windows.Forms.MouseEventArgs e)
  {
   if ((int)e.Button == (int)MouseButtons.Right)
   {
    Point p = Point.Empty;
    p.X = e.X;
    p.Y = e.Y;

    TreeNode nodeAtPoint = ((TreeView)sender).GetNodeAt(p);

    if (nodeAtPoint != null)
     ((TreeView)sender).SelectedNode = nodeAtPoint;
   }
  }
  #endregion

  #region Options Tab Events

  /// <summary>
  /// Hides the designer's Edit menu while the Options tab is shown, where no tree is visible to
  /// supply its items.
  /// </summary>
  private void pagOptions_VisibleChanged(object sender, System.EventArgs e)
  {
   this.manFadeTest.Bands["TheMainMenu"].Tools["miEdit"].Visible = !this.pagOptions.Visible;
  }

  #endregion

  /// <summary>
  /// Shows the keyboard form modally for the edited manager, with the static reservedFlagTwo set
  /// only while the dialog is open.
  /// </summary>
  private void btnKeyboard_Click(object sender, System.EventArgs e)
  {
   KeyboardForm form = new KeyboardForm();
   form.UiToolbarManager = this.toolbarManager;
   UiToolbarManager.reservedFlagTwo = true;
   form.ShowDialog();
   UiToolbarManager.reservedFlagTwo = false;
  }


 }
}
