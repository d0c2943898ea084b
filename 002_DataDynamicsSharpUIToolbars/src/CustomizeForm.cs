/*
 * A Windows Forms dialog that edits a UiToolbarManager's toolbars, commands and display options,
 * writing each change straight to the manager. The constructor adds a hidden PopupMenu band to the
 * manager. FillCommands gives that menu one Tool per command in the selected category, and the
 * owner-drawn command list measures, draws and drags rows through those tools by list index.
 * RefreshToolbarList fills the toolbar checklist together with bandNames, a list that maps each
 * row to a band name, and the handlers look up bands through it. Modal dialogs run with
 * UiToolbarManager.reservedFlagTwo set true. Closing the form removes the hidden band and clears
 * CustomizeMode.
 */
using System;
using System.Drawing;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	#region CustomizeForm

	internal class CustomizeForm : Form
	{
		#region Designer Generated Code
		private Button btnClose;
		private TabControl tcTabs;
		private TabPage tpToolbars;
		private TabPage tpCommands;
		private TabPage tpOptions;
		private Label lblToolbars;
		private CheckedListBox lbToolbars;
		private Button btnNew;
		private Button btnRename;
		private Button btnDelete;
		private Button btnReset;
		private UiToolbarManager toolbarManager;
		private ComboBox cboMenuAnimation;
		private Button btnResetUsage;
		private System.Windows.Forms.CheckBox cbShowFullAlways;
		private System.Windows.Forms.CheckBox cbShowFullAfterDelay;
		private System.Windows.Forms.CheckBox cbShowShortcuts;
		private System.Windows.Forms.CheckBox cbLargeIcons;
		private System.Windows.Forms.CheckBox cbShowScreenTips;
		private ListBox lbCategories;
		private ListBox lbCommands;
		/// <summary>
		/// Hidden band whose Tools match lbCommands item for item, so Tools[i] is always the tool
		/// for row i of the list.
		/// </summary>
		private PopupMenu commandsMenu;
		/// <summary>
		/// Matches lbToolbars row for row: entry j is the Name of the band shown at row j.
		/// </summary>
		private ArrayList bandNames;
		/// <summary>
		/// True while RefreshToolbarList rebuilds the checklist, so lbToolbars_ItemCheck ignores
		/// the checks it sets.
		/// </summary>
		private bool refreshing = false;
		private Button btnModifySelection;
		private Button btnKeyboard;
		private Panel pnlButtons;
		private Label lblCommandsHelp;
		private Label lblCategories;
		private Label lblCommands;
		private Label lblMenuAnimation;
		private CaptionedGroupBox grpMenusToolbars;
		private CaptionedGroupBox grpOther;
		/// <summary>
		/// Mouse position at the last MouseDown in lbCommands; moving away from it with the left
		/// button held starts a command drag.
		/// </summary>
		private Point dragStart = Point.Empty;
		private ToolTip toolTip;
		private Label lblDescription;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// RightToLeft is read from manager before the field is set, so manager must not be null.
		/// The commands menu added to Bands here is removed again in CustomizeForm_Closed.
		/// </summary>
		public CustomizeForm(UiToolbarManager manager)
		{
			InitializeComponent();
			RightToLeft = manager.RightToLeft;
			toolbarManager = manager;
			commandsMenu = new PopupMenu();
			commandsMenu.suppressLayout = true;
			commandsMenu.Visible = false;
			commandsMenu.UiToolbarManager = ToolbarManager;
			commandsMenu.AutoSize = false;
			commandsMenu.Name = "DD_CommandsMenu";
			grpMenusToolbars.Text = Localization.ResourceStrings.GetStringOrDefault("MenusToolbarsGroupBoxCaption", "Personalized Menus and Toolbars");
			grpOther.Text = Localization.ResourceStrings.GetStringOrDefault("OtherGroupBoxCaption", "Other");
			ToolbarManager.Bands.Add(commandsMenu);
		}

		/// <summary>
		/// Lists only named DockableBands other than Statusbar. Row text falls back from Text to
		/// Name, and a band with neither is skipped. Layout stays suspended for the whole rebuild.
		/// </summary>
		internal void RefreshToolbarList()
		{
			refreshing = true;
			toolbarManager.SuspendLayout();
			if (bandNames != null)
				bandNames.Clear();
			bandNames = new ArrayList();
			lbToolbars.Items.Clear();
			int n = toolbarManager.Bands.Count;
			for (int i = 0; i < n; i++)
			{
				Band b = toolbarManager.Bands[i];
				if (b != null && b.Name != null && b.Name.Length > 0)
				{
					if (b is DockableBand && !(b is Statusbar))
					{
						string t = b.Text;
						if (t == null || t.Length == 0)
						{
							t = b.Name;
							if (t == null || t.Length == 0)
								continue;
						}
						// lbToolbars is Sorted, so Add returns the sorted position, and inserting
						// the name at that same index keeps bandNames aligned. Example: after
						// adding Standard at row 0, Format goes to row 0 and Standard's name
						// shifts to index 1.
						int j = lbToolbars.Items.Add(t);
						bandNames.Insert(j, b.Name);
						// Setting the check raises ItemCheck, which the refreshing flag
						// suppresses.
						lbToolbars.SetItemChecked(j, b.Visible);
					}
					// This runs inside the loop, so once any toolbar is listed the first sorted
					// row ends up selected.
					if (lbToolbars.Items.Count > 0)
						lbToolbars.SelectedIndex = 0;
				}
			}
			cbLargeIcons.Checked = toolbarManager.LargeIcons;
			cbShowFullAfterDelay.Checked = toolbarManager.ShowFullMenusAfterDelay;
			// The full-menus box shows the inverse of AdaptiveMenus.
			cbShowFullAlways.Checked = !toolbarManager.AdaptiveMenus;
			cbShowScreenTips.Checked = toolbarManager.DisplayTooltips;
			cbShowShortcuts.Enabled = cbShowScreenTips.Checked;
			cbShowShortcuts.Checked = toolbarManager.DisplayKeysInTooltips;
			cbShowFullAfterDelay.Enabled = !cbShowFullAlways.Checked;
			// Names are added once. Their order must match the MenuAnimationTypes values, because
			// the index is cast to and from that enum.
			if (cboMenuAnimation.Items.Count <= 0)
			{
				cboMenuAnimation.Items.Add(Localization.ResourceStrings.GetStringOrDefault("AnimationDefault", "Default"));
				cboMenuAnimation.Items.Add(Localization.ResourceStrings.GetStringOrDefault("AnimationUnfold", "Unfold"));
				cboMenuAnimation.Items.Add(Localization.ResourceStrings.GetStringOrDefault("AnimationSlide", "Slide"));
				cboMenuAnimation.Items.Add(Localization.ResourceStrings.GetStringOrDefault("AnimationFade", "Fade"));
				cboMenuAnimation.Items.Add(Localization.ResourceStrings.GetStringOrDefault("AnimationRandom", "Random"));
			}
			cboMenuAnimation.SelectedIndex = (int)ToolbarManager.MenuAnimation;

			// Collects distinct, non-empty categories; lbCategories sorts them.
			lbCategories.Items.Clear();
			n = ToolbarManager.Commands.Count;
			for (int i = 0; i < n; i++)
			{
				string scat = ToolbarManager.Commands[i].Category;
				if (scat != null && scat.Length != 0 && !lbCategories.Items.Contains(scat))
				{
					lbCategories.Items.Add(scat);
				}
			}

			toolbarManager.ResumeLayout(false);
			refreshing = false;
		}

		internal UiToolbarManager ToolbarManager
		{
			get {return toolbarManager;}
			set {toolbarManager = value;}
		}
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Most layout and text come from the form's resources. This also wires every handler
		/// below, sets lbCommands to OwnerDrawVariable so MeasureItem and DrawItem run, and makes
		/// btnClose both the accept button and a Cancel result.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CustomizeForm));
			this.btnClose = new Button();
			this.tcTabs = new TabControl();
			this.tpToolbars = new TabPage();
			this.btnReset = new Button();
			this.btnDelete = new Button();
			this.btnRename = new Button();
			this.btnNew = new Button();
			this.lbToolbars = new CheckedListBox();
			this.lblToolbars = new Label();
			this.tpCommands = new TabPage();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.btnModifySelection = new System.Windows.Forms.Button();
			this.lblDescription = new System.Windows.Forms.Label();
			this.lblCommandsHelp = new System.Windows.Forms.Label();
			this.lblCategories = new System.Windows.Forms.Label();
			this.lblCommands = new System.Windows.Forms.Label();
			this.lbCommands = new System.Windows.Forms.ListBox();
			this.lbCategories = new System.Windows.Forms.ListBox();
			this.tpOptions = new TabPage();
			this.grpOther = new CaptionedGroupBox();
			this.cboMenuAnimation = new System.Windows.Forms.ComboBox();
			this.cbLargeIcons = new System.Windows.Forms.CheckBox();
			this.lblMenuAnimation = new Label();
			this.cbShowShortcuts = new System.Windows.Forms.CheckBox();
			this.cbShowScreenTips = new System.Windows.Forms.CheckBox();
			this.grpMenusToolbars = new CaptionedGroupBox();
			this.cbShowFullAlways = new System.Windows.Forms.CheckBox();
			this.cbShowFullAfterDelay = new System.Windows.Forms.CheckBox();
			this.btnResetUsage = new System.Windows.Forms.Button();
			this.btnKeyboard = new Button();
			this.pnlButtons = new Panel();
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.tcTabs.SuspendLayout();
			this.tpToolbars.SuspendLayout();
			this.tpCommands.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.tpOptions.SuspendLayout();
			this.grpOther.SuspendLayout();
			this.grpMenusToolbars.SuspendLayout();
			this.pnlButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnClose
			// 
			this.btnClose.AccessibleDescription = resources.GetString("btnClose.AccessibleDescription");
			this.btnClose.AccessibleName = resources.GetString("btnClose.AccessibleName");
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnClose.Anchor")));
			this.btnClose.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnClose.BackgroundImage")));
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnClose.Dock")));
			this.btnClose.Enabled = ((bool)(resources.GetObject("btnClose.Enabled")));
			this.btnClose.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnClose.FlatStyle")));
			this.btnClose.Font = ((System.Drawing.Font)(resources.GetObject("btnClose.Font")));
			this.btnClose.Image = ((System.Drawing.Image)(resources.GetObject("btnClose.Image")));
			this.btnClose.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnClose.ImageAlign")));
			this.btnClose.ImageIndex = ((int)(resources.GetObject("btnClose.ImageIndex")));
			this.btnClose.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnClose.ImeMode")));
			this.btnClose.Location = ((System.Drawing.Point)(resources.GetObject("btnClose.Location")));
			this.btnClose.Name = "btnClose";
			this.btnClose.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnClose.RightToLeft")));
			this.btnClose.Size = ((System.Drawing.Size)(resources.GetObject("btnClose.Size")));
			this.btnClose.TabIndex = ((int)(resources.GetObject("btnClose.TabIndex")));
			this.btnClose.Text = resources.GetString("btnClose.Text");
			this.btnClose.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnClose.TextAlign")));
			this.toolTip.SetToolTip(this.btnClose, resources.GetString("btnClose.ToolTip"));
			this.btnClose.Visible = ((bool)(resources.GetObject("btnClose.Visible")));
			this.btnClose.Click += new System.EventHandler(this.button1_Click);
			// 
			// tcTabs
			// 
			this.tcTabs.AccessibleDescription = resources.GetString("tcTabs.AccessibleDescription");
			this.tcTabs.AccessibleName = resources.GetString("tcTabs.AccessibleName");
			this.tcTabs.Alignment = ((System.Windows.Forms.TabAlignment)(resources.GetObject("tcTabs.Alignment")));
			this.tcTabs.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("tcTabs.Anchor")));
			this.tcTabs.Appearance = ((System.Windows.Forms.TabAppearance)(resources.GetObject("tcTabs.Appearance")));
			this.tcTabs.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tcTabs.BackgroundImage")));
			this.tcTabs.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.tpToolbars,
				this.tpCommands,
				this.tpOptions});
			this.tcTabs.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("tcTabs.Dock")));
			this.tcTabs.Enabled = ((bool)(resources.GetObject("tcTabs.Enabled")));
			this.tcTabs.Font = ((System.Drawing.Font)(resources.GetObject("tcTabs.Font")));
			this.tcTabs.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("tcTabs.ImeMode")));
			this.tcTabs.ItemSize = ((System.Drawing.Size)(resources.GetObject("tcTabs.ItemSize")));
			this.tcTabs.Location = ((System.Drawing.Point)(resources.GetObject("tcTabs.Location")));
			this.tcTabs.Name = "tcTabs";
			this.tcTabs.Padding = ((System.Drawing.Point)(resources.GetObject("tcTabs.Padding")));
			this.tcTabs.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("tcTabs.RightToLeft")));
			this.tcTabs.SelectedIndex = 0;
			this.tcTabs.ShowToolTips = ((bool)(resources.GetObject("tcTabs.ShowToolTips")));
			this.tcTabs.Size = ((System.Drawing.Size)(resources.GetObject("tcTabs.Size")));
			this.tcTabs.TabIndex = ((int)(resources.GetObject("tcTabs.TabIndex")));
			this.tcTabs.Text = resources.GetString("tcTabs.Text");
			this.toolTip.SetToolTip(this.tcTabs, resources.GetString("tcTabs.ToolTip"));
			this.tcTabs.Visible = ((bool)(resources.GetObject("tcTabs.Visible")));
			this.tcTabs.SelectedIndexChanged += new System.EventHandler(this.tcTabs_SelectedIndexChanged);
			// 
			// tpToolbars
			// 
			this.tpToolbars.AccessibleDescription = resources.GetString("tpToolbars.AccessibleDescription");
			this.tpToolbars.AccessibleName = resources.GetString("tpToolbars.AccessibleName");
			this.tpToolbars.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("tpToolbars.Anchor")));
			this.tpToolbars.AutoScroll = ((bool)(resources.GetObject("tpToolbars.AutoScroll")));
			this.tpToolbars.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("tpToolbars.AutoScrollMargin")));
			this.tpToolbars.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("tpToolbars.AutoScrollMinSize")));
			this.tpToolbars.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tpToolbars.BackgroundImage")));
			this.tpToolbars.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.btnReset,
				this.btnDelete,
				this.btnRename,
				this.btnNew,
				this.lbToolbars,
				this.lblToolbars});
			this.tpToolbars.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("tpToolbars.Dock")));
			this.tpToolbars.Enabled = ((bool)(resources.GetObject("tpToolbars.Enabled")));
			this.tpToolbars.Font = ((System.Drawing.Font)(resources.GetObject("tpToolbars.Font")));
			this.tpToolbars.ImageIndex = ((int)(resources.GetObject("tpToolbars.ImageIndex")));
			this.tpToolbars.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("tpToolbars.ImeMode")));
			this.tpToolbars.Location = ((System.Drawing.Point)(resources.GetObject("tpToolbars.Location")));
			this.tpToolbars.Name = "tpToolbars";
			this.tpToolbars.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("tpToolbars.RightToLeft")));
			this.tpToolbars.Size = ((System.Drawing.Size)(resources.GetObject("tpToolbars.Size")));
			this.tpToolbars.TabIndex = ((int)(resources.GetObject("tpToolbars.TabIndex")));
			this.tpToolbars.Text = resources.GetString("tpToolbars.Text");
			this.toolTip.SetToolTip(this.tpToolbars, resources.GetString("tpToolbars.ToolTip"));
			this.tpToolbars.ToolTipText = resources.GetString("tpToolbars.ToolTipText");
			this.tpToolbars.Visible = ((bool)(resources.GetObject("tpToolbars.Visible")));
			// 
			// btnReset
			// 
			this.btnReset.AccessibleDescription = resources.GetString("btnReset.AccessibleDescription");
			this.btnReset.AccessibleName = resources.GetString("btnReset.AccessibleName");
			this.btnReset.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnReset.Anchor")));
			this.btnReset.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnReset.BackgroundImage")));
			this.btnReset.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnReset.Dock")));
			this.btnReset.Enabled = ((bool)(resources.GetObject("btnReset.Enabled")));
			this.btnReset.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnReset.FlatStyle")));
			this.btnReset.Font = ((System.Drawing.Font)(resources.GetObject("btnReset.Font")));
			this.btnReset.Image = ((System.Drawing.Image)(resources.GetObject("btnReset.Image")));
			this.btnReset.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnReset.ImageAlign")));
			this.btnReset.ImageIndex = ((int)(resources.GetObject("btnReset.ImageIndex")));
			this.btnReset.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnReset.ImeMode")));
			this.btnReset.Location = ((System.Drawing.Point)(resources.GetObject("btnReset.Location")));
			this.btnReset.Name = "btnReset";
			this.btnReset.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnReset.RightToLeft")));
			this.btnReset.Size = ((System.Drawing.Size)(resources.GetObject("btnReset.Size")));
			this.btnReset.TabIndex = ((int)(resources.GetObject("btnReset.TabIndex")));
			this.btnReset.Text = resources.GetString("btnReset.Text");
			this.btnReset.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnReset.TextAlign")));
			this.toolTip.SetToolTip(this.btnReset, resources.GetString("btnReset.ToolTip"));
			this.btnReset.Visible = ((bool)(resources.GetObject("btnReset.Visible")));
			this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
			// 
			// btnDelete
			// 
			this.btnDelete.AccessibleDescription = resources.GetString("btnDelete.AccessibleDescription");
			this.btnDelete.AccessibleName = resources.GetString("btnDelete.AccessibleName");
			this.btnDelete.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnDelete.Anchor")));
			this.btnDelete.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnDelete.BackgroundImage")));
			this.btnDelete.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnDelete.Dock")));
			this.btnDelete.Enabled = ((bool)(resources.GetObject("btnDelete.Enabled")));
			this.btnDelete.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnDelete.FlatStyle")));
			this.btnDelete.Font = ((System.Drawing.Font)(resources.GetObject("btnDelete.Font")));
			this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
			this.btnDelete.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnDelete.ImageAlign")));
			this.btnDelete.ImageIndex = ((int)(resources.GetObject("btnDelete.ImageIndex")));
			this.btnDelete.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnDelete.ImeMode")));
			this.btnDelete.Location = ((System.Drawing.Point)(resources.GetObject("btnDelete.Location")));
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnDelete.RightToLeft")));
			this.btnDelete.Size = ((System.Drawing.Size)(resources.GetObject("btnDelete.Size")));
			this.btnDelete.TabIndex = ((int)(resources.GetObject("btnDelete.TabIndex")));
			this.btnDelete.Text = resources.GetString("btnDelete.Text");
			this.btnDelete.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnDelete.TextAlign")));
			this.toolTip.SetToolTip(this.btnDelete, resources.GetString("btnDelete.ToolTip"));
			this.btnDelete.Visible = ((bool)(resources.GetObject("btnDelete.Visible")));
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnRename
			// 
			this.btnRename.AccessibleDescription = resources.GetString("btnRename.AccessibleDescription");
			this.btnRename.AccessibleName = resources.GetString("btnRename.AccessibleName");
			this.btnRename.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnRename.Anchor")));
			this.btnRename.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnRename.BackgroundImage")));
			this.btnRename.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnRename.Dock")));
			this.btnRename.Enabled = ((bool)(resources.GetObject("btnRename.Enabled")));
			this.btnRename.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnRename.FlatStyle")));
			this.btnRename.Font = ((System.Drawing.Font)(resources.GetObject("btnRename.Font")));
			this.btnRename.Image = ((System.Drawing.Image)(resources.GetObject("btnRename.Image")));
			this.btnRename.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnRename.ImageAlign")));
			this.btnRename.ImageIndex = ((int)(resources.GetObject("btnRename.ImageIndex")));
			this.btnRename.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnRename.ImeMode")));
			this.btnRename.Location = ((System.Drawing.Point)(resources.GetObject("btnRename.Location")));
			this.btnRename.Name = "btnRename";
			this.btnRename.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnRename.RightToLeft")));
			this.btnRename.Size = ((System.Drawing.Size)(resources.GetObject("btnRename.Size")));
			this.btnRename.TabIndex = ((int)(resources.GetObject("btnRename.TabIndex")));
			this.btnRename.Text = resources.GetString("btnRename.Text");
			this.btnRename.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnRename.TextAlign")));
			this.toolTip.SetToolTip(this.btnRename, resources.GetString("btnRename.ToolTip"));
			this.btnRename.Visible = ((bool)(resources.GetObject("btnRename.Visible")));
			this.btnRename.Click += new System.EventHandler(this.btnRename_Click);
			// 
			// btnNew
			// 
			this.btnNew.AccessibleDescription = resources.GetString("btnNew.AccessibleDescription");
			this.btnNew.AccessibleName = resources.GetString("btnNew.AccessibleName");
			this.btnNew.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnNew.Anchor")));
			this.btnNew.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnNew.BackgroundImage")));
			this.btnNew.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnNew.Dock")));
			this.btnNew.Enabled = ((bool)(resources.GetObject("btnNew.Enabled")));
			this.btnNew.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnNew.FlatStyle")));
			this.btnNew.Font = ((System.Drawing.Font)(resources.GetObject("btnNew.Font")));
			this.btnNew.Image = ((System.Drawing.Image)(resources.GetObject("btnNew.Image")));
			this.btnNew.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnNew.ImageAlign")));
			this.btnNew.ImageIndex = ((int)(resources.GetObject("btnNew.ImageIndex")));
			this.btnNew.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnNew.ImeMode")));
			this.btnNew.Location = ((System.Drawing.Point)(resources.GetObject("btnNew.Location")));
			this.btnNew.Name = "btnNew";
			this.btnNew.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnNew.RightToLeft")));
			this.btnNew.Size = ((System.Drawing.Size)(resources.GetObject("btnNew.Size")));
			this.btnNew.TabIndex = ((int)(resources.GetObject("btnNew.TabIndex")));
			this.btnNew.Text = resources.GetString("btnNew.Text");
			this.btnNew.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnNew.TextAlign")));
			this.toolTip.SetToolTip(this.btnNew, resources.GetString("btnNew.ToolTip"));
			this.btnNew.Visible = ((bool)(resources.GetObject("btnNew.Visible")));
			this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
			// 
			// lbToolbars
			// 
			this.lbToolbars.AccessibleDescription = resources.GetString("lbToolbars.AccessibleDescription");
			this.lbToolbars.AccessibleName = resources.GetString("lbToolbars.AccessibleName");
			this.lbToolbars.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lbToolbars.Anchor")));
			this.lbToolbars.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("lbToolbars.BackgroundImage")));
			this.lbToolbars.ColumnWidth = ((int)(resources.GetObject("lbToolbars.ColumnWidth")));
			this.lbToolbars.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lbToolbars.Dock")));
			this.lbToolbars.Enabled = ((bool)(resources.GetObject("lbToolbars.Enabled")));
			this.lbToolbars.Font = ((System.Drawing.Font)(resources.GetObject("lbToolbars.Font")));
			this.lbToolbars.HorizontalExtent = ((int)(resources.GetObject("lbToolbars.HorizontalExtent")));
			this.lbToolbars.HorizontalScrollbar = ((bool)(resources.GetObject("lbToolbars.HorizontalScrollbar")));
			this.lbToolbars.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lbToolbars.ImeMode")));
			this.lbToolbars.IntegralHeight = ((bool)(resources.GetObject("lbToolbars.IntegralHeight")));
			this.lbToolbars.Items.AddRange(new object[] {
				resources.GetString("lbToolbars.Items.Items"),
				resources.GetString("lbToolbars.Items.Items1"),
				resources.GetString("lbToolbars.Items.Items2")});
			this.lbToolbars.Location = ((System.Drawing.Point)(resources.GetObject("lbToolbars.Location")));
			this.lbToolbars.Name = "lbToolbars";
			this.lbToolbars.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lbToolbars.RightToLeft")));
			this.lbToolbars.ScrollAlwaysVisible = ((bool)(resources.GetObject("lbToolbars.ScrollAlwaysVisible")));
			this.lbToolbars.Size = ((System.Drawing.Size)(resources.GetObject("lbToolbars.Size")));
			this.lbToolbars.Sorted = true;
			this.lbToolbars.TabIndex = ((int)(resources.GetObject("lbToolbars.TabIndex")));
			this.toolTip.SetToolTip(this.lbToolbars, resources.GetString("lbToolbars.ToolTip"));
			this.lbToolbars.Visible = ((bool)(resources.GetObject("lbToolbars.Visible")));
			this.lbToolbars.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lbToolbars_ItemCheck);
			this.lbToolbars.SelectedIndexChanged += new System.EventHandler(this.lbToolbars_SelectedIndexChanged);
			// 
			// lblToolbars
			// 
			this.lblToolbars.AccessibleDescription = resources.GetString("lblToolbars.AccessibleDescription");
			this.lblToolbars.AccessibleName = resources.GetString("lblToolbars.AccessibleName");
			this.lblToolbars.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblToolbars.Anchor")));
			this.lblToolbars.AutoSize = ((bool)(resources.GetObject("lblToolbars.AutoSize")));
			this.lblToolbars.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblToolbars.Dock")));
			this.lblToolbars.Enabled = ((bool)(resources.GetObject("lblToolbars.Enabled")));
			this.lblToolbars.Font = ((System.Drawing.Font)(resources.GetObject("lblToolbars.Font")));
			this.lblToolbars.Image = ((System.Drawing.Image)(resources.GetObject("lblToolbars.Image")));
			this.lblToolbars.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblToolbars.ImageAlign")));
			this.lblToolbars.ImageIndex = ((int)(resources.GetObject("lblToolbars.ImageIndex")));
			this.lblToolbars.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblToolbars.ImeMode")));
			this.lblToolbars.Location = ((System.Drawing.Point)(resources.GetObject("lblToolbars.Location")));
			this.lblToolbars.Name = "lblToolbars";
			this.lblToolbars.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblToolbars.RightToLeft")));
			this.lblToolbars.Size = ((System.Drawing.Size)(resources.GetObject("lblToolbars.Size")));
			this.lblToolbars.TabIndex = ((int)(resources.GetObject("lblToolbars.TabIndex")));
			this.lblToolbars.Text = resources.GetString("lblToolbars.Text");
			this.lblToolbars.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblToolbars.TextAlign")));
			this.toolTip.SetToolTip(this.lblToolbars, resources.GetString("lblToolbars.ToolTip"));
			this.lblToolbars.Visible = ((bool)(resources.GetObject("lblToolbars.Visible")));
			// 
			// tpCommands
			// 
			this.tpCommands.AccessibleDescription = resources.GetString("tpCommands.AccessibleDescription");
			this.tpCommands.AccessibleName = resources.GetString("tpCommands.AccessibleName");
			this.tpCommands.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("tpCommands.Anchor")));
			this.tpCommands.AutoScroll = ((bool)(resources.GetObject("tpCommands.AutoScroll")));
			this.tpCommands.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("tpCommands.AutoScrollMargin")));
			this.tpCommands.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("tpCommands.AutoScrollMinSize")));
			this.tpCommands.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tpCommands.BackgroundImage")));
			this.tpCommands.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.groupBox1,
				this.lblCommandsHelp,
				this.lblCategories,
				this.lblCommands,
				this.lbCommands,
				this.lbCategories});
			this.tpCommands.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("tpCommands.Dock")));
			this.tpCommands.Enabled = ((bool)(resources.GetObject("tpCommands.Enabled")));
			this.tpCommands.Font = ((System.Drawing.Font)(resources.GetObject("tpCommands.Font")));
			this.tpCommands.ImageIndex = ((int)(resources.GetObject("tpCommands.ImageIndex")));
			this.tpCommands.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("tpCommands.ImeMode")));
			this.tpCommands.Location = ((System.Drawing.Point)(resources.GetObject("tpCommands.Location")));
			this.tpCommands.Name = "tpCommands";
			this.tpCommands.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("tpCommands.RightToLeft")));
			this.tpCommands.Size = ((System.Drawing.Size)(resources.GetObject("tpCommands.Size")));
			this.tpCommands.TabIndex = ((int)(resources.GetObject("tpCommands.TabIndex")));
			this.tpCommands.Text = resources.GetString("tpCommands.Text");
			this.toolTip.SetToolTip(this.tpCommands, resources.GetString("tpCommands.ToolTip"));
			this.tpCommands.ToolTipText = resources.GetString("tpCommands.ToolTipText");
			this.tpCommands.Visible = ((bool)(resources.GetObject("tpCommands.Visible")));
			// 
			// groupBox1
			// 
			this.groupBox1.AccessibleDescription = resources.GetString("groupBox1.AccessibleDescription");
			this.groupBox1.AccessibleName = resources.GetString("groupBox1.AccessibleName");
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("groupBox1.Anchor")));
			this.groupBox1.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("groupBox1.BackgroundImage")));
			this.groupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.btnModifySelection,
				this.lblDescription});
			this.groupBox1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("groupBox1.Dock")));
			this.groupBox1.Enabled = ((bool)(resources.GetObject("groupBox1.Enabled")));
			this.groupBox1.Font = ((System.Drawing.Font)(resources.GetObject("groupBox1.Font")));
			this.groupBox1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("groupBox1.ImeMode")));
			this.groupBox1.Location = ((System.Drawing.Point)(resources.GetObject("groupBox1.Location")));
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("groupBox1.RightToLeft")));
			this.groupBox1.Size = ((System.Drawing.Size)(resources.GetObject("groupBox1.Size")));
			this.groupBox1.TabIndex = ((int)(resources.GetObject("groupBox1.TabIndex")));
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = resources.GetString("groupBox1.Text");
			this.toolTip.SetToolTip(this.groupBox1, resources.GetString("groupBox1.ToolTip"));
			this.groupBox1.Visible = ((bool)(resources.GetObject("groupBox1.Visible")));
			// 
			// btnModifySelection
			// 
			this.btnModifySelection.AccessibleDescription = resources.GetString("btnModifySelection.AccessibleDescription");
			this.btnModifySelection.AccessibleName = resources.GetString("btnModifySelection.AccessibleName");
			this.btnModifySelection.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnModifySelection.Anchor")));
			this.btnModifySelection.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnModifySelection.BackgroundImage")));
			this.btnModifySelection.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnModifySelection.Dock")));
			this.btnModifySelection.Enabled = ((bool)(resources.GetObject("btnModifySelection.Enabled")));
			this.btnModifySelection.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnModifySelection.FlatStyle")));
			this.btnModifySelection.Font = ((System.Drawing.Font)(resources.GetObject("btnModifySelection.Font")));
			this.btnModifySelection.Image = ((System.Drawing.Image)(resources.GetObject("btnModifySelection.Image")));
			this.btnModifySelection.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnModifySelection.ImageAlign")));
			this.btnModifySelection.ImageIndex = ((int)(resources.GetObject("btnModifySelection.ImageIndex")));
			this.btnModifySelection.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnModifySelection.ImeMode")));
			this.btnModifySelection.Location = ((System.Drawing.Point)(resources.GetObject("btnModifySelection.Location")));
			this.btnModifySelection.Name = "btnModifySelection";
			this.btnModifySelection.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnModifySelection.RightToLeft")));
			this.btnModifySelection.Size = ((System.Drawing.Size)(resources.GetObject("btnModifySelection.Size")));
			this.btnModifySelection.TabIndex = ((int)(resources.GetObject("btnModifySelection.TabIndex")));
			this.btnModifySelection.Text = resources.GetString("btnModifySelection.Text");
			this.btnModifySelection.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnModifySelection.TextAlign")));
			this.toolTip.SetToolTip(this.btnModifySelection, resources.GetString("btnModifySelection.ToolTip"));
			this.btnModifySelection.Visible = ((bool)(resources.GetObject("btnModifySelection.Visible")));
			this.btnModifySelection.Click += new System.EventHandler(this.btnModifySelection_Click);
			// 
			// lblDescription
			// 
			this.lblDescription.AccessibleDescription = resources.GetString("lblDescription.AccessibleDescription");
			this.lblDescription.AccessibleName = resources.GetString("lblDescription.AccessibleName");
			this.lblDescription.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblDescription.Anchor")));
			this.lblDescription.AutoSize = ((bool)(resources.GetObject("lblDescription.AutoSize")));
			this.lblDescription.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblDescription.Dock")));
			this.lblDescription.Enabled = ((bool)(resources.GetObject("lblDescription.Enabled")));
			this.lblDescription.Font = ((System.Drawing.Font)(resources.GetObject("lblDescription.Font")));
			this.lblDescription.Image = ((System.Drawing.Image)(resources.GetObject("lblDescription.Image")));
			this.lblDescription.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblDescription.ImageAlign")));
			this.lblDescription.ImageIndex = ((int)(resources.GetObject("lblDescription.ImageIndex")));
			this.lblDescription.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblDescription.ImeMode")));
			this.lblDescription.Location = ((System.Drawing.Point)(resources.GetObject("lblDescription.Location")));
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblDescription.RightToLeft")));
			this.lblDescription.Size = ((System.Drawing.Size)(resources.GetObject("lblDescription.Size")));
			this.lblDescription.TabIndex = ((int)(resources.GetObject("lblDescription.TabIndex")));
			this.lblDescription.Text = resources.GetString("lblDescription.Text");
			this.lblDescription.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblDescription.TextAlign")));
			this.toolTip.SetToolTip(this.lblDescription, resources.GetString("lblDescription.ToolTip"));
			this.lblDescription.Visible = ((bool)(resources.GetObject("lblDescription.Visible")));
			// 
			// lblCommandsHelp
			// 
			this.lblCommandsHelp.AccessibleDescription = resources.GetString("lblCommandsHelp.AccessibleDescription");
			this.lblCommandsHelp.AccessibleName = resources.GetString("lblCommandsHelp.AccessibleName");
			this.lblCommandsHelp.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblCommandsHelp.Anchor")));
			this.lblCommandsHelp.AutoSize = ((bool)(resources.GetObject("lblCommandsHelp.AutoSize")));
			this.lblCommandsHelp.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblCommandsHelp.Dock")));
			this.lblCommandsHelp.Enabled = ((bool)(resources.GetObject("lblCommandsHelp.Enabled")));
			this.lblCommandsHelp.Font = ((System.Drawing.Font)(resources.GetObject("lblCommandsHelp.Font")));
			this.lblCommandsHelp.Image = ((System.Drawing.Image)(resources.GetObject("lblCommandsHelp.Image")));
			this.lblCommandsHelp.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblCommandsHelp.ImageAlign")));
			this.lblCommandsHelp.ImageIndex = ((int)(resources.GetObject("lblCommandsHelp.ImageIndex")));
			this.lblCommandsHelp.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblCommandsHelp.ImeMode")));
			this.lblCommandsHelp.Location = ((System.Drawing.Point)(resources.GetObject("lblCommandsHelp.Location")));
			this.lblCommandsHelp.Name = "lblCommandsHelp";
			this.lblCommandsHelp.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblCommandsHelp.RightToLeft")));
			this.lblCommandsHelp.Size = ((System.Drawing.Size)(resources.GetObject("lblCommandsHelp.Size")));
			this.lblCommandsHelp.TabIndex = ((int)(resources.GetObject("lblCommandsHelp.TabIndex")));
			this.lblCommandsHelp.Text = resources.GetString("lblCommandsHelp.Text");
			this.lblCommandsHelp.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblCommandsHelp.TextAlign")));
			this.toolTip.SetToolTip(this.lblCommandsHelp, resources.GetString("lblCommandsHelp.ToolTip"));
			this.lblCommandsHelp.Visible = ((bool)(resources.GetObject("lblCommandsHelp.Visible")));
			// 
			// lblCategories
			// 
			this.lblCategories.AccessibleDescription = resources.GetString("lblCategories.AccessibleDescription");
			this.lblCategories.AccessibleName = resources.GetString("lblCategories.AccessibleName");
			this.lblCategories.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblCategories.Anchor")));
			this.lblCategories.AutoSize = ((bool)(resources.GetObject("lblCategories.AutoSize")));
			this.lblCategories.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblCategories.Dock")));
			this.lblCategories.Enabled = ((bool)(resources.GetObject("lblCategories.Enabled")));
			this.lblCategories.Font = ((System.Drawing.Font)(resources.GetObject("lblCategories.Font")));
			this.lblCategories.Image = ((System.Drawing.Image)(resources.GetObject("lblCategories.Image")));
			this.lblCategories.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblCategories.ImageAlign")));
			this.lblCategories.ImageIndex = ((int)(resources.GetObject("lblCategories.ImageIndex")));
			this.lblCategories.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblCategories.ImeMode")));
			this.lblCategories.Location = ((System.Drawing.Point)(resources.GetObject("lblCategories.Location")));
			this.lblCategories.Name = "lblCategories";
			this.lblCategories.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblCategories.RightToLeft")));
			this.lblCategories.Size = ((System.Drawing.Size)(resources.GetObject("lblCategories.Size")));
			this.lblCategories.TabIndex = ((int)(resources.GetObject("lblCategories.TabIndex")));
			this.lblCategories.Text = resources.GetString("lblCategories.Text");
			this.lblCategories.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblCategories.TextAlign")));
			this.toolTip.SetToolTip(this.lblCategories, resources.GetString("lblCategories.ToolTip"));
			this.lblCategories.Visible = ((bool)(resources.GetObject("lblCategories.Visible")));
			// 
			// lblCommands
			// 
			this.lblCommands.AccessibleDescription = resources.GetString("lblCommands.AccessibleDescription");
			this.lblCommands.AccessibleName = resources.GetString("lblCommands.AccessibleName");
			this.lblCommands.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblCommands.Anchor")));
			this.lblCommands.AutoSize = ((bool)(resources.GetObject("lblCommands.AutoSize")));
			this.lblCommands.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblCommands.Dock")));
			this.lblCommands.Enabled = ((bool)(resources.GetObject("lblCommands.Enabled")));
			this.lblCommands.Font = ((System.Drawing.Font)(resources.GetObject("lblCommands.Font")));
			this.lblCommands.Image = ((System.Drawing.Image)(resources.GetObject("lblCommands.Image")));
			this.lblCommands.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblCommands.ImageAlign")));
			this.lblCommands.ImageIndex = ((int)(resources.GetObject("lblCommands.ImageIndex")));
			this.lblCommands.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblCommands.ImeMode")));
			this.lblCommands.Location = ((System.Drawing.Point)(resources.GetObject("lblCommands.Location")));
			this.lblCommands.Name = "lblCommands";
			this.lblCommands.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblCommands.RightToLeft")));
			this.lblCommands.Size = ((System.Drawing.Size)(resources.GetObject("lblCommands.Size")));
			this.lblCommands.TabIndex = ((int)(resources.GetObject("lblCommands.TabIndex")));
			this.lblCommands.Text = resources.GetString("lblCommands.Text");
			this.lblCommands.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblCommands.TextAlign")));
			this.toolTip.SetToolTip(this.lblCommands, resources.GetString("lblCommands.ToolTip"));
			this.lblCommands.Visible = ((bool)(resources.GetObject("lblCommands.Visible")));
			// 
			// lbCommands
			// 
			this.lbCommands.AccessibleDescription = resources.GetString("lbCommands.AccessibleDescription");
			this.lbCommands.AccessibleName = resources.GetString("lbCommands.AccessibleName");
			this.lbCommands.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lbCommands.Anchor")));
			this.lbCommands.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("lbCommands.BackgroundImage")));
			this.lbCommands.ColumnWidth = ((int)(resources.GetObject("lbCommands.ColumnWidth")));
			this.lbCommands.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lbCommands.Dock")));
			this.lbCommands.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.lbCommands.Enabled = ((bool)(resources.GetObject("lbCommands.Enabled")));
			this.lbCommands.Font = ((System.Drawing.Font)(resources.GetObject("lbCommands.Font")));
			this.lbCommands.HorizontalExtent = ((int)(resources.GetObject("lbCommands.HorizontalExtent")));
			this.lbCommands.HorizontalScrollbar = ((bool)(resources.GetObject("lbCommands.HorizontalScrollbar")));
			this.lbCommands.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lbCommands.ImeMode")));
			this.lbCommands.IntegralHeight = ((bool)(resources.GetObject("lbCommands.IntegralHeight")));
			this.lbCommands.ItemHeight = ((int)(resources.GetObject("lbCommands.ItemHeight")));
			this.lbCommands.Location = ((System.Drawing.Point)(resources.GetObject("lbCommands.Location")));
			this.lbCommands.Name = "lbCommands";
			this.lbCommands.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lbCommands.RightToLeft")));
			this.lbCommands.ScrollAlwaysVisible = ((bool)(resources.GetObject("lbCommands.ScrollAlwaysVisible")));
			this.lbCommands.Size = ((System.Drawing.Size)(resources.GetObject("lbCommands.Size")));
			this.lbCommands.TabIndex = ((int)(resources.GetObject("lbCommands.TabIndex")));
			this.toolTip.SetToolTip(this.lbCommands, resources.GetString("lbCommands.ToolTip"));
			this.lbCommands.Visible = ((bool)(resources.GetObject("lbCommands.Visible")));
			this.lbCommands.SelectedIndexChanged += new System.EventHandler(this.lbCommands_SelectedIndexChanged);
			this.lbCommands.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lbCommands_MouseDown);
			this.lbCommands.MouseMove += new System.Windows.Forms.MouseEventHandler(this.lbCommands_MouseMove);
			this.lbCommands.MeasureItem +=new MeasureItemEventHandler(this.lbCommands_MeasureItem);
			this.lbCommands.DrawItem +=new DrawItemEventHandler(this.lbCommands_DrawItem);
			// 
			// lbCategories
			// 
			this.lbCategories.AccessibleDescription = resources.GetString("lbCategories.AccessibleDescription");
			this.lbCategories.AccessibleName = resources.GetString("lbCategories.AccessibleName");
			this.lbCategories.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lbCategories.Anchor")));
			this.lbCategories.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("lbCategories.BackgroundImage")));
			this.lbCategories.ColumnWidth = ((int)(resources.GetObject("lbCategories.ColumnWidth")));
			this.lbCategories.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lbCategories.Dock")));
			this.lbCategories.Enabled = ((bool)(resources.GetObject("lbCategories.Enabled")));
			this.lbCategories.Font = ((System.Drawing.Font)(resources.GetObject("lbCategories.Font")));
			this.lbCategories.HorizontalExtent = ((int)(resources.GetObject("lbCategories.HorizontalExtent")));
			this.lbCategories.HorizontalScrollbar = ((bool)(resources.GetObject("lbCategories.HorizontalScrollbar")));
			this.lbCategories.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lbCategories.ImeMode")));
			this.lbCategories.IntegralHeight = ((bool)(resources.GetObject("lbCategories.IntegralHeight")));
			this.lbCategories.ItemHeight = ((int)(resources.GetObject("lbCategories.ItemHeight")));
			this.lbCategories.Location = ((System.Drawing.Point)(resources.GetObject("lbCategories.Location")));
			this.lbCategories.Name = "lbCategories";
			this.lbCategories.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lbCategories.RightToLeft")));
			this.lbCategories.ScrollAlwaysVisible = ((bool)(resources.GetObject("lbCategories.ScrollAlwaysVisible")));
			this.lbCategories.Size = ((System.Drawing.Size)(resources.GetObject("lbCategories.Size")));
			this.lbCategories.Sorted = true;
			this.lbCategories.TabIndex = ((int)(resources.GetObject("lbCategories.TabIndex")));
			this.toolTip.SetToolTip(this.lbCategories, resources.GetString("lbCategories.ToolTip"));
			this.lbCategories.Visible = ((bool)(resources.GetObject("lbCategories.Visible")));
			this.lbCategories.SelectedIndexChanged += new System.EventHandler(this.lbCategories_SelectedIndexChanged);
			// 
			// tpOptions
			// 
			this.tpOptions.AccessibleDescription = resources.GetString("tpOptions.AccessibleDescription");
			this.tpOptions.AccessibleName = resources.GetString("tpOptions.AccessibleName");
			this.tpOptions.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("tpOptions.Anchor")));
			this.tpOptions.AutoScroll = ((bool)(resources.GetObject("tpOptions.AutoScroll")));
			this.tpOptions.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("tpOptions.AutoScrollMargin")));
			this.tpOptions.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("tpOptions.AutoScrollMinSize")));
			this.tpOptions.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tpOptions.BackgroundImage")));
			this.tpOptions.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.grpOther,
				this.grpMenusToolbars});
			this.tpOptions.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("tpOptions.Dock")));
			this.tpOptions.Enabled = ((bool)(resources.GetObject("tpOptions.Enabled")));
			this.tpOptions.Font = ((System.Drawing.Font)(resources.GetObject("tpOptions.Font")));
			this.tpOptions.ImageIndex = ((int)(resources.GetObject("tpOptions.ImageIndex")));
			this.tpOptions.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("tpOptions.ImeMode")));
			this.tpOptions.Location = ((System.Drawing.Point)(resources.GetObject("tpOptions.Location")));
			this.tpOptions.Name = "tpOptions";
			this.tpOptions.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("tpOptions.RightToLeft")));
			this.tpOptions.Size = ((System.Drawing.Size)(resources.GetObject("tpOptions.Size")));
			this.tpOptions.TabIndex = ((int)(resources.GetObject("tpOptions.TabIndex")));
			this.tpOptions.Text = resources.GetString("tpOptions.Text");
			this.toolTip.SetToolTip(this.tpOptions, resources.GetString("tpOptions.ToolTip"));
			this.tpOptions.ToolTipText = resources.GetString("tpOptions.ToolTipText");
			this.tpOptions.Visible = ((bool)(resources.GetObject("tpOptions.Visible")));
			// 
			// grpOther
			// 
			this.grpOther.AccessibleDescription = resources.GetString("grpOther.AccessibleDescription");
			this.grpOther.AccessibleName = resources.GetString("grpOther.AccessibleName");
			this.grpOther.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("grpOther.Anchor")));
			this.grpOther.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("grpOther.BackgroundImage")));
			this.grpOther.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.cboMenuAnimation,
				this.cbLargeIcons,
				this.lblMenuAnimation,
				this.cbShowShortcuts,
				this.cbShowScreenTips});
			this.grpOther.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("grpOther.Dock")));
			this.grpOther.Enabled = ((bool)(resources.GetObject("grpOther.Enabled")));
			this.grpOther.Font = ((System.Drawing.Font)(resources.GetObject("grpOther.Font")));
			this.grpOther.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("grpOther.ImeMode")));
			this.grpOther.Location = ((System.Drawing.Point)(resources.GetObject("grpOther.Location")));
			this.grpOther.Name = "grpOther";
			this.grpOther.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("grpOther.RightToLeft")));
			this.grpOther.Size = ((System.Drawing.Size)(resources.GetObject("grpOther.Size")));
			this.grpOther.TabIndex = ((int)(resources.GetObject("grpOther.TabIndex")));
			this.grpOther.TabStop = false;
			this.grpOther.Text = resources.GetString("grpOther.Text");
			this.toolTip.SetToolTip(this.grpOther, resources.GetString("grpOther.ToolTip"));
			this.grpOther.Visible = ((bool)(resources.GetObject("grpOther.Visible")));
			// 
			// cboMenuAnimation
			// 
			this.cboMenuAnimation.AccessibleDescription = resources.GetString("cboMenuAnimation.AccessibleDescription");
			this.cboMenuAnimation.AccessibleName = resources.GetString("cboMenuAnimation.AccessibleName");
			this.cboMenuAnimation.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cboMenuAnimation.Anchor")));
			this.cboMenuAnimation.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cboMenuAnimation.BackgroundImage")));
			this.cboMenuAnimation.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cboMenuAnimation.Dock")));
			this.cboMenuAnimation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMenuAnimation.Enabled = ((bool)(resources.GetObject("cboMenuAnimation.Enabled")));
			this.cboMenuAnimation.Font = ((System.Drawing.Font)(resources.GetObject("cboMenuAnimation.Font")));
			this.cboMenuAnimation.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cboMenuAnimation.ImeMode")));
			this.cboMenuAnimation.IntegralHeight = ((bool)(resources.GetObject("cboMenuAnimation.IntegralHeight")));
			this.cboMenuAnimation.ItemHeight = ((int)(resources.GetObject("cboMenuAnimation.ItemHeight")));
			this.cboMenuAnimation.Location = ((System.Drawing.Point)(resources.GetObject("cboMenuAnimation.Location")));
			this.cboMenuAnimation.MaxDropDownItems = ((int)(resources.GetObject("cboMenuAnimation.MaxDropDownItems")));
			this.cboMenuAnimation.MaxLength = ((int)(resources.GetObject("cboMenuAnimation.MaxLength")));
			this.cboMenuAnimation.Name = "cboMenuAnimation";
			this.cboMenuAnimation.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cboMenuAnimation.RightToLeft")));
			this.cboMenuAnimation.Size = ((System.Drawing.Size)(resources.GetObject("cboMenuAnimation.Size")));
			this.cboMenuAnimation.TabIndex = ((int)(resources.GetObject("cboMenuAnimation.TabIndex")));
			this.cboMenuAnimation.Text = resources.GetString("cboMenuAnimation.Text");
			this.toolTip.SetToolTip(this.cboMenuAnimation, resources.GetString("cboMenuAnimation.ToolTip"));
			this.cboMenuAnimation.Visible = ((bool)(resources.GetObject("cboMenuAnimation.Visible")));
			this.cboMenuAnimation.SelectedIndexChanged += new System.EventHandler(this.cboMenuAnimation_SelectedIndexChanged);
			// 
			// cbLargeIcons
			// 
			this.cbLargeIcons.AccessibleDescription = resources.GetString("cbLargeIcons.AccessibleDescription");
			this.cbLargeIcons.AccessibleName = resources.GetString("cbLargeIcons.AccessibleName");
			this.cbLargeIcons.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cbLargeIcons.Anchor")));
			this.cbLargeIcons.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("cbLargeIcons.Appearance")));
			this.cbLargeIcons.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cbLargeIcons.BackgroundImage")));
			this.cbLargeIcons.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbLargeIcons.CheckAlign")));
			this.cbLargeIcons.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cbLargeIcons.Dock")));
			this.cbLargeIcons.Enabled = ((bool)(resources.GetObject("cbLargeIcons.Enabled")));
			this.cbLargeIcons.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("cbLargeIcons.FlatStyle")));
			this.cbLargeIcons.Font = ((System.Drawing.Font)(resources.GetObject("cbLargeIcons.Font")));
			this.cbLargeIcons.Image = ((System.Drawing.Image)(resources.GetObject("cbLargeIcons.Image")));
			this.cbLargeIcons.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbLargeIcons.ImageAlign")));
			this.cbLargeIcons.ImageIndex = ((int)(resources.GetObject("cbLargeIcons.ImageIndex")));
			this.cbLargeIcons.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cbLargeIcons.ImeMode")));
			this.cbLargeIcons.Location = ((System.Drawing.Point)(resources.GetObject("cbLargeIcons.Location")));
			this.cbLargeIcons.Name = "cbLargeIcons";
			this.cbLargeIcons.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cbLargeIcons.RightToLeft")));
			this.cbLargeIcons.Size = ((System.Drawing.Size)(resources.GetObject("cbLargeIcons.Size")));
			this.cbLargeIcons.TabIndex = ((int)(resources.GetObject("cbLargeIcons.TabIndex")));
			this.cbLargeIcons.Text = resources.GetString("cbLargeIcons.Text");
			this.cbLargeIcons.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbLargeIcons.TextAlign")));
			this.toolTip.SetToolTip(this.cbLargeIcons, resources.GetString("cbLargeIcons.ToolTip"));
			this.cbLargeIcons.Visible = ((bool)(resources.GetObject("cbLargeIcons.Visible")));
			this.cbLargeIcons.Click += new System.EventHandler(this.cbLargeIcons_Click);
			// 
			// lblMenuAnimation
			// 
			this.lblMenuAnimation.AccessibleDescription = resources.GetString("lblMenuAnimation.AccessibleDescription");
			this.lblMenuAnimation.AccessibleName = resources.GetString("lblMenuAnimation.AccessibleName");
			this.lblMenuAnimation.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblMenuAnimation.Anchor")));
			this.lblMenuAnimation.AutoSize = ((bool)(resources.GetObject("lblMenuAnimation.AutoSize")));
			this.lblMenuAnimation.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblMenuAnimation.Dock")));
			this.lblMenuAnimation.Enabled = ((bool)(resources.GetObject("lblMenuAnimation.Enabled")));
			this.lblMenuAnimation.Font = ((System.Drawing.Font)(resources.GetObject("lblMenuAnimation.Font")));
			this.lblMenuAnimation.Image = ((System.Drawing.Image)(resources.GetObject("lblMenuAnimation.Image")));
			this.lblMenuAnimation.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblMenuAnimation.ImageAlign")));
			this.lblMenuAnimation.ImageIndex = ((int)(resources.GetObject("lblMenuAnimation.ImageIndex")));
			this.lblMenuAnimation.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblMenuAnimation.ImeMode")));
			this.lblMenuAnimation.Location = ((System.Drawing.Point)(resources.GetObject("lblMenuAnimation.Location")));
			this.lblMenuAnimation.Name = "lblMenuAnimation";
			this.lblMenuAnimation.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblMenuAnimation.RightToLeft")));
			this.lblMenuAnimation.Size = ((System.Drawing.Size)(resources.GetObject("lblMenuAnimation.Size")));
			this.lblMenuAnimation.TabIndex = ((int)(resources.GetObject("lblMenuAnimation.TabIndex")));
			this.lblMenuAnimation.Text = resources.GetString("lblMenuAnimation.Text");
			this.lblMenuAnimation.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblMenuAnimation.TextAlign")));
			this.toolTip.SetToolTip(this.lblMenuAnimation, resources.GetString("lblMenuAnimation.ToolTip"));
			this.lblMenuAnimation.Visible = ((bool)(resources.GetObject("lblMenuAnimation.Visible")));
			// 
			// cbShowShortcuts
			// 
			this.cbShowShortcuts.AccessibleDescription = resources.GetString("cbShowShortcuts.AccessibleDescription");
			this.cbShowShortcuts.AccessibleName = resources.GetString("cbShowShortcuts.AccessibleName");
			this.cbShowShortcuts.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cbShowShortcuts.Anchor")));
			this.cbShowShortcuts.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("cbShowShortcuts.Appearance")));
			this.cbShowShortcuts.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cbShowShortcuts.BackgroundImage")));
			this.cbShowShortcuts.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowShortcuts.CheckAlign")));
			this.cbShowShortcuts.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cbShowShortcuts.Dock")));
			this.cbShowShortcuts.Enabled = ((bool)(resources.GetObject("cbShowShortcuts.Enabled")));
			this.cbShowShortcuts.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("cbShowShortcuts.FlatStyle")));
			this.cbShowShortcuts.Font = ((System.Drawing.Font)(resources.GetObject("cbShowShortcuts.Font")));
			this.cbShowShortcuts.Image = ((System.Drawing.Image)(resources.GetObject("cbShowShortcuts.Image")));
			this.cbShowShortcuts.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowShortcuts.ImageAlign")));
			this.cbShowShortcuts.ImageIndex = ((int)(resources.GetObject("cbShowShortcuts.ImageIndex")));
			this.cbShowShortcuts.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cbShowShortcuts.ImeMode")));
			this.cbShowShortcuts.Location = ((System.Drawing.Point)(resources.GetObject("cbShowShortcuts.Location")));
			this.cbShowShortcuts.Name = "cbShowShortcuts";
			this.cbShowShortcuts.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cbShowShortcuts.RightToLeft")));
			this.cbShowShortcuts.Size = ((System.Drawing.Size)(resources.GetObject("cbShowShortcuts.Size")));
			this.cbShowShortcuts.TabIndex = ((int)(resources.GetObject("cbShowShortcuts.TabIndex")));
			this.cbShowShortcuts.Text = resources.GetString("cbShowShortcuts.Text");
			this.cbShowShortcuts.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowShortcuts.TextAlign")));
			this.toolTip.SetToolTip(this.cbShowShortcuts, resources.GetString("cbShowShortcuts.ToolTip"));
			this.cbShowShortcuts.Visible = ((bool)(resources.GetObject("cbShowShortcuts.Visible")));
			this.cbShowShortcuts.Click += new System.EventHandler(this.cbShowShortcuts_Click);
			// 
			// cbShowScreenTips
			// 
			this.cbShowScreenTips.AccessibleDescription = resources.GetString("cbShowScreenTips.AccessibleDescription");
			this.cbShowScreenTips.AccessibleName = resources.GetString("cbShowScreenTips.AccessibleName");
			this.cbShowScreenTips.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cbShowScreenTips.Anchor")));
			this.cbShowScreenTips.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("cbShowScreenTips.Appearance")));
			this.cbShowScreenTips.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cbShowScreenTips.BackgroundImage")));
			this.cbShowScreenTips.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowScreenTips.CheckAlign")));
			this.cbShowScreenTips.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cbShowScreenTips.Dock")));
			this.cbShowScreenTips.Enabled = ((bool)(resources.GetObject("cbShowScreenTips.Enabled")));
			this.cbShowScreenTips.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("cbShowScreenTips.FlatStyle")));
			this.cbShowScreenTips.Font = ((System.Drawing.Font)(resources.GetObject("cbShowScreenTips.Font")));
			this.cbShowScreenTips.Image = ((System.Drawing.Image)(resources.GetObject("cbShowScreenTips.Image")));
			this.cbShowScreenTips.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowScreenTips.ImageAlign")));
			this.cbShowScreenTips.ImageIndex = ((int)(resources.GetObject("cbShowScreenTips.ImageIndex")));
			this.cbShowScreenTips.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cbShowScreenTips.ImeMode")));
			this.cbShowScreenTips.Location = ((System.Drawing.Point)(resources.GetObject("cbShowScreenTips.Location")));
			this.cbShowScreenTips.Name = "cbShowScreenTips";
			this.cbShowScreenTips.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cbShowScreenTips.RightToLeft")));
			this.cbShowScreenTips.Size = ((System.Drawing.Size)(resources.GetObject("cbShowScreenTips.Size")));
			this.cbShowScreenTips.TabIndex = ((int)(resources.GetObject("cbShowScreenTips.TabIndex")));
			this.cbShowScreenTips.Text = resources.GetString("cbShowScreenTips.Text");
			this.cbShowScreenTips.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowScreenTips.TextAlign")));
			this.toolTip.SetToolTip(this.cbShowScreenTips, resources.GetString("cbShowScreenTips.ToolTip"));
			this.cbShowScreenTips.Visible = ((bool)(resources.GetObject("cbShowScreenTips.Visible")));
			this.cbShowScreenTips.Click += new System.EventHandler(this.cbShowScreenTips_Click);
			// 
			// grpMenusToolbars
			// 
			this.grpMenusToolbars.AccessibleDescription = resources.GetString("grpMenusToolbars.AccessibleDescription");
			this.grpMenusToolbars.AccessibleName = resources.GetString("grpMenusToolbars.AccessibleName");
			this.grpMenusToolbars.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("grpMenusToolbars.Anchor")));
			this.grpMenusToolbars.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("grpMenusToolbars.BackgroundImage")));
			this.grpMenusToolbars.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.cbShowFullAlways,
				this.cbShowFullAfterDelay,
				this.btnResetUsage});
			this.grpMenusToolbars.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("grpMenusToolbars.Dock")));
			this.grpMenusToolbars.Enabled = ((bool)(resources.GetObject("grpMenusToolbars.Enabled")));
			this.grpMenusToolbars.Font = ((System.Drawing.Font)(resources.GetObject("grpMenusToolbars.Font")));
			this.grpMenusToolbars.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("grpMenusToolbars.ImeMode")));
			this.grpMenusToolbars.Location = ((System.Drawing.Point)(resources.GetObject("grpMenusToolbars.Location")));
			this.grpMenusToolbars.Name = "grpMenusToolbars";
			this.grpMenusToolbars.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("grpMenusToolbars.RightToLeft")));
			this.grpMenusToolbars.Size = ((System.Drawing.Size)(resources.GetObject("grpMenusToolbars.Size")));
			this.grpMenusToolbars.TabIndex = ((int)(resources.GetObject("grpMenusToolbars.TabIndex")));
			this.grpMenusToolbars.TabStop = false;
			this.grpMenusToolbars.Text = resources.GetString("grpMenusToolbars.Text");
			this.toolTip.SetToolTip(this.grpMenusToolbars, resources.GetString("grpMenusToolbars.ToolTip"));
			this.grpMenusToolbars.Visible = ((bool)(resources.GetObject("grpMenusToolbars.Visible")));
			// 
			// cbShowFullAlways
			// 
			this.cbShowFullAlways.AccessibleDescription = resources.GetString("cbShowFullAlways.AccessibleDescription");
			this.cbShowFullAlways.AccessibleName = resources.GetString("cbShowFullAlways.AccessibleName");
			this.cbShowFullAlways.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cbShowFullAlways.Anchor")));
			this.cbShowFullAlways.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("cbShowFullAlways.Appearance")));
			this.cbShowFullAlways.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cbShowFullAlways.BackgroundImage")));
			this.cbShowFullAlways.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowFullAlways.CheckAlign")));
			this.cbShowFullAlways.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cbShowFullAlways.Dock")));
			this.cbShowFullAlways.Enabled = ((bool)(resources.GetObject("cbShowFullAlways.Enabled")));
			this.cbShowFullAlways.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("cbShowFullAlways.FlatStyle")));
			this.cbShowFullAlways.Font = ((System.Drawing.Font)(resources.GetObject("cbShowFullAlways.Font")));
			this.cbShowFullAlways.Image = ((System.Drawing.Image)(resources.GetObject("cbShowFullAlways.Image")));
			this.cbShowFullAlways.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowFullAlways.ImageAlign")));
			this.cbShowFullAlways.ImageIndex = ((int)(resources.GetObject("cbShowFullAlways.ImageIndex")));
			this.cbShowFullAlways.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cbShowFullAlways.ImeMode")));
			this.cbShowFullAlways.Location = ((System.Drawing.Point)(resources.GetObject("cbShowFullAlways.Location")));
			this.cbShowFullAlways.Name = "cbShowFullAlways";
			this.cbShowFullAlways.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cbShowFullAlways.RightToLeft")));
			this.cbShowFullAlways.Size = ((System.Drawing.Size)(resources.GetObject("cbShowFullAlways.Size")));
			this.cbShowFullAlways.TabIndex = ((int)(resources.GetObject("cbShowFullAlways.TabIndex")));
			this.cbShowFullAlways.Text = resources.GetString("cbShowFullAlways.Text");
			this.cbShowFullAlways.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowFullAlways.TextAlign")));
			this.toolTip.SetToolTip(this.cbShowFullAlways, resources.GetString("cbShowFullAlways.ToolTip"));
			this.cbShowFullAlways.Visible = ((bool)(resources.GetObject("cbShowFullAlways.Visible")));
			this.cbShowFullAlways.Click += new System.EventHandler(this.cbShowFullAlways_Click);
			// 
			// cbShowFullAfterDelay
			// 
			this.cbShowFullAfterDelay.AccessibleDescription = resources.GetString("cbShowFullAfterDelay.AccessibleDescription");
			this.cbShowFullAfterDelay.AccessibleName = resources.GetString("cbShowFullAfterDelay.AccessibleName");
			this.cbShowFullAfterDelay.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cbShowFullAfterDelay.Anchor")));
			this.cbShowFullAfterDelay.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("cbShowFullAfterDelay.Appearance")));
			this.cbShowFullAfterDelay.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cbShowFullAfterDelay.BackgroundImage")));
			this.cbShowFullAfterDelay.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowFullAfterDelay.CheckAlign")));
			this.cbShowFullAfterDelay.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cbShowFullAfterDelay.Dock")));
			this.cbShowFullAfterDelay.Enabled = ((bool)(resources.GetObject("cbShowFullAfterDelay.Enabled")));
			this.cbShowFullAfterDelay.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("cbShowFullAfterDelay.FlatStyle")));
			this.cbShowFullAfterDelay.Font = ((System.Drawing.Font)(resources.GetObject("cbShowFullAfterDelay.Font")));
			this.cbShowFullAfterDelay.Image = ((System.Drawing.Image)(resources.GetObject("cbShowFullAfterDelay.Image")));
			this.cbShowFullAfterDelay.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowFullAfterDelay.ImageAlign")));
			this.cbShowFullAfterDelay.ImageIndex = ((int)(resources.GetObject("cbShowFullAfterDelay.ImageIndex")));
			this.cbShowFullAfterDelay.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cbShowFullAfterDelay.ImeMode")));
			this.cbShowFullAfterDelay.Location = ((System.Drawing.Point)(resources.GetObject("cbShowFullAfterDelay.Location")));
			this.cbShowFullAfterDelay.Name = "cbShowFullAfterDelay";
			this.cbShowFullAfterDelay.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cbShowFullAfterDelay.RightToLeft")));
			this.cbShowFullAfterDelay.Size = ((System.Drawing.Size)(resources.GetObject("cbShowFullAfterDelay.Size")));
			this.cbShowFullAfterDelay.TabIndex = ((int)(resources.GetObject("cbShowFullAfterDelay.TabIndex")));
			this.cbShowFullAfterDelay.Text = resources.GetString("cbShowFullAfterDelay.Text");
			this.cbShowFullAfterDelay.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("cbShowFullAfterDelay.TextAlign")));
			this.toolTip.SetToolTip(this.cbShowFullAfterDelay, resources.GetString("cbShowFullAfterDelay.ToolTip"));
			this.cbShowFullAfterDelay.Visible = ((bool)(resources.GetObject("cbShowFullAfterDelay.Visible")));
			this.cbShowFullAfterDelay.Click += new System.EventHandler(this.cbShowFullAfterDelay_Click);
			// 
			// btnResetUsage
			// 
			this.btnResetUsage.AccessibleDescription = resources.GetString("btnResetUsage.AccessibleDescription");
			this.btnResetUsage.AccessibleName = resources.GetString("btnResetUsage.AccessibleName");
			this.btnResetUsage.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnResetUsage.Anchor")));
			this.btnResetUsage.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnResetUsage.BackgroundImage")));
			this.btnResetUsage.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnResetUsage.Dock")));
			this.btnResetUsage.Enabled = ((bool)(resources.GetObject("btnResetUsage.Enabled")));
			this.btnResetUsage.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnResetUsage.FlatStyle")));
			this.btnResetUsage.Font = ((System.Drawing.Font)(resources.GetObject("btnResetUsage.Font")));
			this.btnResetUsage.Image = ((System.Drawing.Image)(resources.GetObject("btnResetUsage.Image")));
			this.btnResetUsage.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnResetUsage.ImageAlign")));
			this.btnResetUsage.ImageIndex = ((int)(resources.GetObject("btnResetUsage.ImageIndex")));
			this.btnResetUsage.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnResetUsage.ImeMode")));
			this.btnResetUsage.Location = ((System.Drawing.Point)(resources.GetObject("btnResetUsage.Location")));
			this.btnResetUsage.Name = "btnResetUsage";
			this.btnResetUsage.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnResetUsage.RightToLeft")));
			this.btnResetUsage.Size = ((System.Drawing.Size)(resources.GetObject("btnResetUsage.Size")));
			this.btnResetUsage.TabIndex = ((int)(resources.GetObject("btnResetUsage.TabIndex")));
			this.btnResetUsage.Text = resources.GetString("btnResetUsage.Text");
			this.btnResetUsage.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnResetUsage.TextAlign")));
			this.toolTip.SetToolTip(this.btnResetUsage, resources.GetString("btnResetUsage.ToolTip"));
			this.btnResetUsage.Visible = ((bool)(resources.GetObject("btnResetUsage.Visible")));
			this.btnResetUsage.Click += new System.EventHandler(this.btnResetUsage_Click);
			// 
			// btnKeyboard
			// 
			this.btnKeyboard.AccessibleDescription = resources.GetString("btnKeyboard.AccessibleDescription");
			this.btnKeyboard.AccessibleName = resources.GetString("btnKeyboard.AccessibleName");
			this.btnKeyboard.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnKeyboard.Anchor")));
			this.btnKeyboard.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnKeyboard.BackgroundImage")));
			this.btnKeyboard.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnKeyboard.Dock")));
			this.btnKeyboard.Enabled = ((bool)(resources.GetObject("btnKeyboard.Enabled")));
			this.btnKeyboard.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnKeyboard.FlatStyle")));
			this.btnKeyboard.Font = ((System.Drawing.Font)(resources.GetObject("btnKeyboard.Font")));
			this.btnKeyboard.Image = ((System.Drawing.Image)(resources.GetObject("btnKeyboard.Image")));
			this.btnKeyboard.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnKeyboard.ImageAlign")));
			this.btnKeyboard.ImageIndex = ((int)(resources.GetObject("btnKeyboard.ImageIndex")));
			this.btnKeyboard.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnKeyboard.ImeMode")));
			this.btnKeyboard.Location = ((System.Drawing.Point)(resources.GetObject("btnKeyboard.Location")));
			this.btnKeyboard.Name = "btnKeyboard";
			this.btnKeyboard.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnKeyboard.RightToLeft")));
			this.btnKeyboard.Size = ((System.Drawing.Size)(resources.GetObject("btnKeyboard.Size")));
			this.btnKeyboard.TabIndex = ((int)(resources.GetObject("btnKeyboard.TabIndex")));
			this.btnKeyboard.Text = resources.GetString("btnKeyboard.Text");
			this.btnKeyboard.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnKeyboard.TextAlign")));
			this.toolTip.SetToolTip(this.btnKeyboard, resources.GetString("btnKeyboard.ToolTip"));
			this.btnKeyboard.Visible = ((bool)(resources.GetObject("btnKeyboard.Visible")));
			this.btnKeyboard.Click += new System.EventHandler(this.btnKeyboard_Click);
			// 
			// pnlButtons
			// 
			this.pnlButtons.AccessibleDescription = resources.GetString("pnlButtons.AccessibleDescription");
			this.pnlButtons.AccessibleName = resources.GetString("pnlButtons.AccessibleName");
			this.pnlButtons.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pnlButtons.Anchor")));
			this.pnlButtons.AutoScroll = ((bool)(resources.GetObject("pnlButtons.AutoScroll")));
			this.pnlButtons.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("pnlButtons.AutoScrollMargin")));
			this.pnlButtons.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("pnlButtons.AutoScrollMinSize")));
			this.pnlButtons.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlButtons.BackgroundImage")));
			this.pnlButtons.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.btnClose,
				this.btnKeyboard});
			this.pnlButtons.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pnlButtons.Dock")));
			this.pnlButtons.Enabled = ((bool)(resources.GetObject("pnlButtons.Enabled")));
			this.pnlButtons.Font = ((System.Drawing.Font)(resources.GetObject("pnlButtons.Font")));
			this.pnlButtons.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pnlButtons.ImeMode")));
			this.pnlButtons.Location = ((System.Drawing.Point)(resources.GetObject("pnlButtons.Location")));
			this.pnlButtons.Name = "pnlButtons";
			this.pnlButtons.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pnlButtons.RightToLeft")));
			this.pnlButtons.Size = ((System.Drawing.Size)(resources.GetObject("pnlButtons.Size")));
			this.pnlButtons.TabIndex = ((int)(resources.GetObject("pnlButtons.TabIndex")));
			this.pnlButtons.Text = resources.GetString("pnlButtons.Text");
			this.toolTip.SetToolTip(this.pnlButtons, resources.GetString("pnlButtons.ToolTip"));
			this.pnlButtons.Visible = ((bool)(resources.GetObject("pnlButtons.Visible")));
			// 
			// CustomizeForm
			// 
			this.AcceptButton = this.btnClose;
			this.AccessibleDescription = ((string)(resources.GetObject("$this.AccessibleDescription")));
			this.AccessibleName = ((string)(resources.GetObject("$this.AccessibleName")));
			this.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("$this.Anchor")));
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.tcTabs,
				this.pnlButtons});
			this.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("$this.Dock")));
			this.DockPadding.All = 4;
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.HelpButton = true;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimizeBox = false;
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "CustomizeForm";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.toolTip.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.Visible = ((bool)(resources.GetObject("$this.Visible")));
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.CustomizeForm_HelpRequested);
			this.Closed += new System.EventHandler(this.CustomizeForm_Closed);
			this.Activated += new System.EventHandler(this.CustomizeForm_Activated);
			this.tcTabs.ResumeLayout(false);
			this.tpToolbars.ResumeLayout(false);
			this.tpCommands.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.tpOptions.ResumeLayout(false);
			this.grpOther.ResumeLayout(false);
			this.grpMenusToolbars.ResumeLayout(false);
			this.pnlButtons.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private void button1_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		private void btnNew_Click(object sender, System.EventArgs e)
		{
			NewToolbar f = new NewToolbar();
			f.RightToLeft = toolbarManager.RightToLeft;
			f.Text = Localization.ResourceStrings.GetStringOrDefault("NewToolbarTitle", "New Toolbar");
            // The new band's Name is left empty and handed to the dialog through ToolbarName. A cancelled
            // dialog disposes the band, so nothing is added.
            Toolbar tb = new Toolbar();
            tb.UiToolbarManager = ToolbarManager;
			tb.Name = "";
			f.ToolbarName = tb.Name;
            // The flag stays true while the modal dialog runs and is cleared on both outcomes.
            UiToolbarManager.reservedFlagTwo = true;
			if (f.ShowDialog() == DialogResult.OK)
			{
				toolbarManager.RecordBandAdded(tb.Name, typeof(Toolbar).ToString(),string.Empty);
				tb.DockingAreaInternal = DockAreaTypes.Floating;
				tb.Text = f.ToolbarName;
				tb.BuiltIn = false;

				// The band is added with layout suspended and made visible only afterwards, then
				// the list is rebuilt.
				toolbarManager.SuspendLayout();
				ToolbarManager.Bands.Add(tb);
				toolbarManager.ResumeLayout(false);
				tb.Visible = true;
                RefreshToolbarList();
			}
			else
			{
				tb.Dispose();
				tb = null;
			}
			UiToolbarManager.reservedFlagTwo = false;
		}

		/// <summary>
		/// Needs a selected row, because SelectedIndex indexes bandNames directly, both to read the
		/// current Text and to write the new one.
		/// </summary>
		private void btnRename_Click(object sender, System.EventArgs e)
		{
			NewToolbar c = new NewToolbar();
			c.RightToLeft = toolbarManager.RightToLeft;
			c.Text = Localization.ResourceStrings.GetStringOrDefault("RenameToolbarTitle", "Rename Toolbar");
			c.ToolbarName = toolbarManager.Bands[(string)bandNames[lbToolbars.SelectedIndex]].Text;
		    UiToolbarManager.reservedFlagTwo = true;
            if (c.ShowDialog() == DialogResult.OK)
            {
                toolbarManager.Bands[(string)bandNames[lbToolbars.SelectedIndex]].Text = c.ToolbarName;
                RefreshToolbarList();
            }
            UiToolbarManager.reservedFlagTwo = false;
		}

		/// <summary>
		/// Built-in bands are never deleted. Other bands are removed after a Yes answer, hidden,
		/// and the list is rebuilt.
		/// </summary>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			if( lbToolbars.SelectedIndex >= 0 && lbToolbars.SelectedIndex < lbToolbars.Items.Count )
			{
				Band b = toolbarManager.Bands[(string)bandNames[lbToolbars.SelectedIndex]];
				if( !b.BuiltIn )
				{
					if( MessageBox.Show(this, 
						String.Format(Localization.ResourceStrings.GetStringOrDefault("DeleteConfirmationMessage", "Are you sure you want to delete toolbar '{0}'?"), b.Text), 
						Localization.ResourceStrings.GetStringOrDefault("DeleteConfirmationTitle", "Confirmation"), 
						MessageBoxButtons.YesNo, 
						MessageBoxIcon.Warning) == DialogResult.Yes )
					{
						toolbarManager.SuspendLayout();
						ToolbarManager.Bands.Remove(b);
						b.Visible = false;
						toolbarManager.ResumeLayout(false);
						RefreshToolbarList();
					}
				}
			}
		}

		/// <summary>
		/// The manager's reset event is raised whatever is selected. The selected band is reset
		/// only when it has AllowReset set.
		/// </summary>
		private void btnReset_Click(object sender, System.EventArgs e)
		{
		    ToolbarManager.RaiseResetClick();
			if( lbToolbars.SelectedIndex >= 0 && lbToolbars.SelectedIndex < lbToolbars.Items.Count )
			{
				Band b = toolbarManager.Bands[(string)bandNames[lbToolbars.SelectedIndex]];
				if( b.AllowReset )
				{
					b.RaiseReset();
				}
			}
		}

		private void CustomizeForm_Closed(object sender, System.EventArgs e)
		{
			toolbarManager.SuspendLayout();
			if (ToolbarManager.Bands.Contains(commandsMenu))
				ToolbarManager.Bands.Remove(commandsMenu);
			toolbarManager.ResumeLayout(false);
			Visible = false;
			toolbarManager.CustomizeMode = false;
		}

		/// <summary>
		/// LargeIcons is set only when RaiseLargeIconClick returns true. The checkbox stays as the
		/// user toggled it either way.
		/// </summary>
		private void cbLargeIcons_Click(object sender, System.EventArgs e)
		{
			Cursor = Cursors.WaitCursor;
			if (toolbarManager.RaiseLargeIconClick())
				toolbarManager.LargeIcons = cbLargeIcons.Checked;
			Cursor = Cursors.Default;
		}
		
		private void cbShowScreenTips_Click(object sender, System.EventArgs e)
		{
			toolbarManager.DisplayTooltips = cbShowScreenTips.Checked;
			cbShowShortcuts.Enabled = cbShowScreenTips.Checked;
		}

		private void cbShowShortcuts_Click(object sender, System.EventArgs e)
		{
			toolbarManager.DisplayKeysInTooltips = cbShowShortcuts.Checked;
		}

		private void cboMenuAnimation_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			ToolbarManager.MenuAnimation = (MenuAnimationTypes)cboMenuAnimation.SelectedIndex;
		}

		private void cbShowFullAlways_Click(object sender, System.EventArgs e)
		{
			toolbarManager.AdaptiveMenus = !cbShowFullAlways.Checked;
			cbShowFullAfterDelay.Enabled = !cbShowFullAlways.Checked;
		}

		private void cbShowFullAfterDelay_Click(object sender, System.EventArgs e)
		{
			toolbarManager.ShowFullMenusAfterDelay = cbShowFullAfterDelay.Checked;
		}

		private void btnResetUsage_Click(object sender, System.EventArgs e)
		{
			toolbarManager.ResetUsageData();
		}
 
		/// <summary>
		/// A band that does not allow hiding has its new value forced back to Checked, so its box
		/// cannot be cleared. The cast relies on RefreshToolbarList listing only DockableBands.
		/// </summary>
		private void lbToolbars_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			if (refreshing) return;
			Band band = toolbarManager.Bands[(string)bandNames[e.Index]];
			if (band == null)
				return;
			if (!((DockableBand)band).AllowHide)
			{
				e.NewValue = CheckState.Checked;
				return;
			}
			band.Visible = (e.NewValue == CheckState.Checked);
		}

		private void CustomizeForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			CustomizationHelpEventArgs e = new CustomizationHelpEventArgs(FindChildAtPoint(hlpevent.MousePos,this));
			if (ToolbarManager.RaiseCustomizeHelp(e))
			{
				hlpevent.Handled = true;
				return;
			}
		}

		/// <summary>
		/// Walks down to the deepest child under the screen point, converting the point into each
		/// level's client coordinates. It returns the current control when no child is there.
		/// </summary>
		private Control FindChildAtPoint(Point point, Control control)
		{
			Control c =	control.GetChildAtPoint(control.PointToClient(point));
			if (c == null)
				return control;
			return FindChildAtPoint(point,c);
		}

		/// <summary>
		/// Rebuilds the list and commandsMenu.Tools in step. Each command in the selected category
		/// with a non-empty Text and Name adds one tool and one row, so index i refers to the same
		/// command in both. The menu is sized to the list box and laid out again.
		/// </summary>
		private void FillCommands()
		{
			Cursor = Cursors.WaitCursor;
			toolbarManager.SuspendLayout();
			lbCommands.Items.Clear();
			commandsMenu.Tools.Clear();
			
			Size s = Size.Empty;
			s.Width = lbCommands.Width;
			s.Height = lbCommands.Height;
			commandsMenu.Size = s;

			int n = ToolbarManager.Commands.Count;
			if (lbCategories.SelectedItem != null)
			{
				string selectedcat = lbCategories.SelectedItem.ToString();
				for (int i = 0; i < n; i++)
				{
					Command c = ToolbarManager.Commands[i];
					if (c != null && c.Text != null && c.Text.Length > 0 && 
						c.Name != null && c.Name.Length > 0 && c.Category == selectedcat)
					{
						Tool tool = c.Create();
						tool.Command = c;
						commandsMenu.Tools.Add(tool);
						lbCommands.Items.Add(c.Name);
					}
				}
			}

 			toolbarManager.ResumeLayout(false);
			// Selecting row 0 fires lbCommands_SelectedIndexChanged, which indexes Tools, so this
			// happens only when tools exist.
			if (commandsMenu.Tools.Count > 0)
				lbCommands.SelectedIndex = 0;

			Cursor = Cursors.Default;
			commandsMenu.NeedsCalcSize = true;
			commandsMenu.NeedsLocationSet = true;
			commandsMenu.UpdateLayout(this.CreateGraphics());
		}

		/// <summary>
		/// Each tool's size is worked out at popup width 500. The row is then 2 pixels taller than
		/// the tool: a 22-pixel tool gives a 24-pixel row.
		/// </summary>
		private void lbCommands_MeasureItem(object sender, System.Windows.Forms.MeasureItemEventArgs e)
		{
			commandsMenu.Tools[e.Index].InvokeCalcSize(e.Graphics);
			commandsMenu.Tools[e.Index].RefreshTool();
			commandsMenu.Tools[e.Index].InvokeSetPopupWidth(e.Graphics,500);
			e.ItemHeight = commandsMenu.Tools[e.Index].Size.Height+2;
		}

		/// <summary>
		/// The selected row's tool is drawn Raised and the others Normal. A 25-pixel strip at the
		/// row's left edge is filled with BackColorLight, then the tool is moved to the row bounds
		/// and drawn.
		/// </summary>
		private void lbCommands_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e)
		{
			if (e.Index == -1)
				return;
			Tool tool = commandsMenu.Tools[e.Index];
			if (e.Index == lbCommands.SelectedIndex)
				tool.State = ToolState.Raised;
			else
			{
				if (tool.State != ToolState.Normal)
					tool.State = ToolState.Normal;
			}
			e.Graphics.FillRectangle(new System.Drawing.SolidBrush(ToolbarManager.BackColorLight),e.Bounds.Location.X,e.Bounds.Location.Y,25,e.Bounds.Height);
			tool.InvokeSetLocation(e.Bounds.Location);
			tool.Draw(e.Graphics,tool.Location);
		}

		private void lbCommands_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (lbCommands.SelectedIndex == -1)
				return;
			dragStart.X = e.X;
			dragStart.Y = e.Y;
			lbCommands.SetSelected(lbCommands.SelectedIndex,true);
			lbCommands.Capture = false;
		}

		private void lbToolbars_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// While the list is filled the selection can move to an item whose band name is not
			// listed yet.
			if (lbToolbars.SelectedIndex < 0 || lbToolbars.SelectedIndex >= bandNames.Count)
				return;
		    // Delete and Rename apply only to bands that are not built in; Reset only to built-in
		    // bands that allow it.
		    btnDelete.Enabled = !toolbarManager.Bands[(string)bandNames[lbToolbars.SelectedIndex]].BuiltIn;
			btnRename.Enabled = !toolbarManager.Bands[(string)bandNames[lbToolbars.SelectedIndex]].BuiltIn;
			btnReset.Enabled  = toolbarManager.Bands[(string)bandNames[lbToolbars.SelectedIndex]].BuiltIn && toolbarManager.Bands[(string)bandNames[lbToolbars.SelectedIndex]].AllowReset;
		}

		private void tcTabs_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Index 1 is the Commands tab. Setting SelectedIndex to 0 also raises
			// lbCategories_SelectedIndexChanged, so FillCommands runs twice here.
			if (tcTabs.SelectedIndex == 1 && lbCategories.SelectedIndex == -1 &&
				lbCategories.Items.Count > 0)
			{
				this.lbCommands.Items.Clear();
				lbCategories.SelectedIndex = 0;
				FillCommands();
			}
		}

		private void lbCategories_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			FillCommands();
		}

		/// <summary>
		/// Resets every tool to Normal, raises the selected one, and invalidates the list so
		/// DrawItem repaints. Tools is indexed by SelectedIndex, so a selection is expected.
		/// </summary>
		private void lbCommands_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			int i,n;
			for (n = commandsMenu.Tools.Count, i = 0; i < n; i++)
			{
				if (commandsMenu.Tools[i].State != ToolState.Normal)
					commandsMenu.Tools[i].State = ToolState.Normal;
			}
			
			Tool tool = commandsMenu.Tools[lbCommands.SelectedIndex];
			tool.State = ToolState.Raised;
			lbCommands.Invalidate();

			if (tool != null && tool.Command != null)
				lblDescription.Text = tool.Command.Description;
			else
				lblDescription.Text = string.Empty;
		}

		/// <summary>
		/// Modify Selection is enabled only while a tool is given. The description comes from that
		/// tool's command, or is cleared.
		/// </summary>
		internal void UpdateDescription(Tool tool)
		{
			btnModifySelection.Enabled = (tool != null);
			if (tool != null && tool.Command != null)
				lblDescription.Text = tool.Command.Description;
			else
				lblDescription.Text = string.Empty;
		}

		/// <summary>
		/// The menu opens under the button and flips above it when its bottom would reach the
		/// bottom of the working area. Example: button bottom at y 700, menu 200 high, working
		/// bottom 860: 900 ≥ 860, so with a 23-pixel button y becomes 700 − 223 = 477. When
		/// RaiseCustomizeMenuShow returns false, OnRenameToolClosed is called instead.
		/// </summary>
		private void btnModifySelection_Click(object sender, System.EventArgs e)
		{
			if (toolbarManager.ActiveTool == null)
				return;
			btnModifySelection.Capture = false;
			PopupMenu menu = toolbarManager.BandDockManager.BuildToolMenu();
			if (toolbarManager.RaiseCustomizeMenuShow(menu))
			{
				System.Drawing.Point pt = btnModifySelection.Location;
				pt.Y = btnModifySelection.Bottom;
				System.Drawing.Point p = btnModifySelection.Parent.PointToScreen(pt);
				Screen s = Screen.FromPoint(p);
				System.Drawing.Rectangle sa = s.WorkingArea;
				if (p.Y + menu.Size.Height >= sa.Bottom)
					p.Y = p.Y - (btnModifySelection.Height + menu.Size.Height);
				menu.Show(p);
			}
			else
				toolbarManager.BandDockManager.OnRenameToolClosed(toolbarManager,new ToolbarManagerEventArgs());
		}

		private void CustomizeForm_Activated(object sender, EventArgs e)
		{
			if (toolbarManager != null && toolbarManager.BandDockManager != null)
				toolbarManager.BandDockManager.IsTrackingEnabled = true;
		}

		private void btnKeyboard_Click(object sender, EventArgs e)
		{
		    KeyboardForm f = new KeyboardForm();
            f.UiToolbarManager = toolbarManager;
            // As in the other dialogs, the flag is set only while the modal form is open.
            UiToolbarManager.reservedFlagTwo = true;
			f.ShowDialog();
            UiToolbarManager.reservedFlagTwo = false;
		}

		/// <summary>
		/// With the left button held, a tool drag already under way gets the screen mouse position.
		/// Otherwise any move away from dragStart starts dragging the selected row's command.
		/// </summary>
		private void lbCommands_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (lbCommands.SelectedIndex == -1)
				return;
			if ((e.Button & MouseButtons.Left) != 0)
			{
				if (toolbarManager.BandDockManager.IsToolDragging)
				{
					toolbarManager.BandDockManager.OnScreenMouseMove(Control.MousePosition);
					return;
				}
				if (dragStart.X != e.X || dragStart.Y != e.Y)
				{
					Tool tool = commandsMenu.Tools[lbCommands.SelectedIndex];
					toolbarManager.BandDockManager.BeginCommandDrag(tool.Command);
				}
			}
		}
	}

	#endregion
}
