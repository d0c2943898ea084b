/*
 * Builds a modal dialog for editing the panel styles of an IPanelControl while showing the result
 * on a separate preview instance of the same control type. The constructor creates the preview
 * through Activator and copies appearance settings onto it. It fills the flat-style combo, then
 * loads the control's PanelStyles, and loading them cascades through the style combo and radio
 * handlers into the PropertyGrid. Grid edits go to the UiStyle objects taken from the edited
 * control's panel styles, or from its style manager when the check box is on. Each edit refreshes
 * both controls and sets change flags that IsDirty reports as 0–3.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	public class UiControlStylesEditor : Form
	{
		private GroupBox groupBox1;
		private Label uiLabel1;
		private GroupBox gbxControlPreview;
		private ComboBox cmbControlStyles;
		private RadioButton rbtNormal;
		private RadioButton rbtHot;
		private RadioButton rbtDisabled;
		private RadioButton rbtFocused;
		private CheckBox chbStyleManager;
		private Label uiLabel2;
		private ComboBox cmbFlatStyle;
		private Panel panel1;
		private PropertyGrid propertyGrid1;
		private Button button1;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Preview instance hosted in gbxControlPreview; flat-style and enabled changes from the
		/// dialog land here, while m_originalControl is the control whose styles are actually being
		/// edited.
		/// </summary>
		IPanelControl m_control = null;
		IPanelControl m_originalControl = null;
		UiPanelStylesBase panelStyles = null;
		/// <summary>
		/// Set by grid edits or flat-style changes and read only through IsDirty; nothing in this
		/// class clears them.
		/// </summary>
		bool _panelStylesChanged = false;
		bool _styleManagerChanged = false;

		public UiControlStylesEditor (IPanelControl control)
		{
			InitializeComponent();

			m_originalControl = control;

			// The check box stays disabled when there is no style manager, so SelectedStyle never
			// takes the manager path for such controls.
			HasStyleManager = control.StyleManager != null;

			this.Text += " : " + control.ToString();

			// Must run before the combos are filled, because setting their DataSource or
			// SelectedIndex fires handlers that dereference m_control.
			CreateSampleControl(control);

			// Using the enum value as a list index assumes the UiFlatStyle values run 0, 1, 2… in
			// the same order Enum.GetNames returns them.
			int index = (int)control.FlatStyle;

			this.cmbFlatStyle.DataSource = Enum.GetNames (typeof (DataDynamics.Shared.UiFlatStyle));
			this.cmbFlatStyle.SelectedIndex = index;

			IStyleDesigner iStyleDesigner = (IStyleDesigner)control;
			// Filling the style combo selects index 0, which runs
			// cmbControlStyles_SelectedIndexChanged and then rbt_Click, so the grid is populated
			// before the form is shown.
			this.ControlStyles = iStyleDesigner.PanelStyles;
		}
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose (disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.chbStyleManager = new System.Windows.Forms.CheckBox();
			this.uiLabel1 = new System.Windows.Forms.Label();
			this.rbtDisabled = new System.Windows.Forms.RadioButton();
			this.rbtFocused = new System.Windows.Forms.RadioButton();
			this.rbtHot = new System.Windows.Forms.RadioButton();
			this.rbtNormal = new System.Windows.Forms.RadioButton();
			this.cmbControlStyles = new System.Windows.Forms.ComboBox();
			this.gbxControlPreview = new System.Windows.Forms.GroupBox();
			this.uiLabel2 = new System.Windows.Forms.Label();
			this.cmbFlatStyle = new System.Windows.Forms.ComboBox();
			this.panel1 = new System.Windows.Forms.Panel();
			this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
			this.button1 = new System.Windows.Forms.Button();
			this.groupBox1.SuspendLayout();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.chbStyleManager,
																					this.uiLabel1,
																					this.rbtDisabled,
																					this.rbtFocused,
																					this.rbtHot,
																					this.rbtNormal,
																					this.cmbControlStyles});
			this.groupBox1.Location = new System.Drawing.Point(8, 40);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(256, 128);
			this.groupBox1.TabIndex = 1;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Style selection";
			// 
			// chbStyleManager
			// 
			this.chbStyleManager.Location = new System.Drawing.Point(24, 104);
			this.chbStyleManager.Name = "chbStyleManager";
			this.chbStyleManager.Size = new System.Drawing.Size(180, 16);
			this.chbStyleManager.TabIndex = 10;
			this.chbStyleManager.Text = "&Edit Style Manager styles";
			this.chbStyleManager.CheckedChanged += new System.EventHandler(this.chbStyleManager_CheckedChanged);
			// 
			// uiLabel1
			// 
			this.uiLabel1.Location = new System.Drawing.Point(8, 24);
			this.uiLabel1.Name = "uiLabel1";
			this.uiLabel1.Size = new System.Drawing.Size(84, 16);
			this.uiLabel1.TabIndex = 2;
			this.uiLabel1.Text = "&Control style:";
			// 
			// rbtDisabled
			// 
			this.rbtDisabled.Location = new System.Drawing.Point(132, 72);
			this.rbtDisabled.Name = "rbtDisabled";
			this.rbtDisabled.Size = new System.Drawing.Size(92, 20);
			this.rbtDisabled.TabIndex = 9;
			this.rbtDisabled.Text = "&Disabled";
			this.rbtDisabled.Click += new System.EventHandler(this.rbt_Click);
			// 
			// rbtFocused
			// 
			this.rbtFocused.Location = new System.Drawing.Point(24, 72);
			this.rbtFocused.Name = "rbtFocused";
			this.rbtFocused.Size = new System.Drawing.Size(92, 20);
			this.rbtFocused.TabIndex = 8;
			this.rbtFocused.Text = "&Focused";
			this.rbtFocused.Click += new System.EventHandler(this.rbt_Click);
			// 
			// rbtHot
			// 
			this.rbtHot.Location = new System.Drawing.Point(132, 48);
			this.rbtHot.Name = "rbtHot";
			this.rbtHot.Size = new System.Drawing.Size(92, 20);
			this.rbtHot.TabIndex = 7;
			this.rbtHot.Text = "&Hot";
			this.rbtHot.Click += new System.EventHandler(this.rbt_Click);
			// 
			// rbtNormal
			// 
			this.rbtNormal.Checked = true;
			this.rbtNormal.Location = new System.Drawing.Point(24, 48);
			this.rbtNormal.Name = "rbtNormal";
			this.rbtNormal.Size = new System.Drawing.Size(92, 20);
			this.rbtNormal.TabIndex = 6;
			this.rbtNormal.TabStop = true;
			this.rbtNormal.Text = "&Normal";
			this.rbtNormal.Click += new System.EventHandler(this.rbt_Click);
			// 
			// cmbControlStyles
			// 
			this.cmbControlStyles.Location = new System.Drawing.Point(92, 24);
			this.cmbControlStyles.Name = "cmbControlStyles";
			this.cmbControlStyles.Size = new System.Drawing.Size(156, 21);
			this.cmbControlStyles.TabIndex = 3;
			this.cmbControlStyles.SelectedIndexChanged += new System.EventHandler(this.cmbControlStyles_SelectedIndexChanged);
			// 
			// gbxControlPreview
			// 
			this.gbxControlPreview.Location = new System.Drawing.Point(8, 180);
			this.gbxControlPreview.Name = "gbxControlPreview";
			this.gbxControlPreview.Size = new System.Drawing.Size(256, 192);
			this.gbxControlPreview.TabIndex = 11;
			this.gbxControlPreview.TabStop = false;
			this.gbxControlPreview.Text = "Control preview";
			// 
			// uiLabel2
			// 
			this.uiLabel2.Location = new System.Drawing.Point(8, 8);
			this.uiLabel2.Name = "uiLabel2";
			this.uiLabel2.Size = new System.Drawing.Size(84, 16);
			this.uiLabel2.TabIndex = 12;
			this.uiLabel2.Text = "F&lat style:";
			// 
			// cmbFlatStyle
			// 
			this.cmbFlatStyle.Location = new System.Drawing.Point(96, 8);
			this.cmbFlatStyle.Name = "cmbFlatStyle";
			this.cmbFlatStyle.Size = new System.Drawing.Size(156, 21);
			this.cmbFlatStyle.TabIndex = 13;
			this.cmbFlatStyle.SelectedIndexChanged += new System.EventHandler(this.cmbFlatStyle_SelectedIndexChanged);
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.button1,
																				 this.propertyGrid1});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
			this.panel1.Location = new System.Drawing.Point(270, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(296, 372);
			this.panel1.TabIndex = 14;
			// 
			// propertyGrid1
			// 
			this.propertyGrid1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.propertyGrid1.CommandsVisibleIfAvailable = true;
			this.propertyGrid1.LargeButtons = false;
			this.propertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.propertyGrid1.Name = "propertyGrid1";
			this.propertyGrid1.Size = new System.Drawing.Size(296, 320);
			this.propertyGrid1.TabIndex = 1;
			this.propertyGrid1.Text = "propertyGrid1";
			this.propertyGrid1.ViewBackColor = System.Drawing.SystemColors.Window;
			this.propertyGrid1.ViewForeColor = System.Drawing.SystemColors.WindowText;
			this.propertyGrid1.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propertyGrid1_PropertyValueChanged);
			// 
			// button1
			// 
			this.button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.button1.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.button1.Location = new System.Drawing.Point(192, 328);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(96, 32);
			this.button1.TabIndex = 2;
			this.button1.Text = "Close";
			// 
			// UiControlStylesEditor
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(566, 372);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel1,
																		  this.uiLabel2,
																		  this.cmbFlatStyle,
																		  this.gbxControlPreview,
																		  this.groupBox1});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UiControlStylesEditor";
			this.ShowInTaskbar = false;
			this.Text = "Styles Editor";
			this.Load += new System.EventHandler(this.UiControlStylesEditor_Load);
			this.groupBox1.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Sample controls
		/// <summary>
		/// Copies the look of originalControl onto the freshly created sample, sets fixed layout
		/// options, and adds demo children, with one per visual state where the control type has
		/// them. Types other than the four handled are left unchanged.
		/// </summary>
		void CreateSampleControl (IPanelControl control, IPanelControl originalControl)
		{
			if (control is UiTabView)
			{
				UiTabView tabView = control as UiTabView;
				UiTabView originalTabView = originalControl as UiTabView;

				tabView.BackColor = originalTabView.BackColor;
				tabView.BackgroundImage = originalTabView.BackgroundImage;
				tabView.FlatStyle = originalTabView.FlatStyle;
				tabView.Font = originalTabView.Font;
				tabView.ForeColor = originalTabView.ForeColor;
				tabView.LeftAngle = originalTabView.LeftAngle;
				tabView.RightAngle = originalTabView.RightAngle;
				tabView.RoundedCorners = originalTabView.RoundedCorners;
				tabView.ShowToolTips = false;
				tabView.TabButtons = TabButtons.CloseTab;
				tabView.TabPosition = TabPosition.Top;
				tabView.TabsAlignment = TabsAlignment.Near;
				tabView.TabSpacing = 1;
				tabView.TabStyle = originalTabView.TabStyle;

				tabView.StyleManager = originalTabView.StyleManager;
				tabView.Styles = originalTabView.Styles;

				// The preview rectangle is the group box's client-relative area shrunk by 10 on
				// each side, e.g. 256×192 becomes (10,10,236,172).
				Rectangle r = this.gbxControlPreview.Bounds;
				r.Location = Point.Empty;
				r.Inflate (-10, -10);

				tabView.SetBounds (r.X, r.Y, r.Width, r.Height);

				// Add tab pages.
				UiTabPage selectedTab = new UiTabPage();
				selectedTab.Text = "Selected Tab";

				UiTabPage disabledTab = new UiTabPage();
				disabledTab.Text = "Disabled Tab";
				// A disabled page lets the Disabled style be seen in the preview at the same time
				// as the Normal and Selected ones.
				disabledTab.Enabled = false;

				UiTabPage normalTab = new UiTabPage();
				normalTab.Text = "Normal Tab";

				UiTabPage fillerTab = new UiTabPage();
				fillerTab.Text = "Filler Tab";

				tabView.TabPages.Add (selectedTab);
				tabView.TabPages.Add (disabledTab);
				tabView.TabPages.Add (normalTab);
				tabView.TabPages.Add (fillerTab);
				tabView.Visible = true;
			}
			else if (control is UiItemsView)
			{
				UiItemsView itemsView = control as UiItemsView;
				UiItemsView originalItemsView = originalControl as UiItemsView;

				itemsView.BackColor = originalItemsView.BackColor;
				itemsView.BackgroundImage = originalItemsView.BackgroundImage;
				itemsView.FlatStyle = originalItemsView.FlatStyle;
				itemsView.Font = originalItemsView.Font;
				itemsView.ForeColor = originalItemsView.ForeColor;
				itemsView.LayoutFlow = LayoutType.List;
				itemsView.ScrollbarAppearance = ScrollbarStyle.ScrollButtons;
				itemsView.SelectionType = SelectionType.Multiple;
				itemsView.ShowToolTips = false;
				itemsView.StyleManager = originalItemsView.StyleManager;
				itemsView.Styles = originalItemsView.Styles;

				Rectangle r = this.gbxControlPreview.Bounds;
				r.Location = Point.Empty;
				r.Inflate (-10, -10);

				itemsView.SetBounds (r.X, r.Y, r.Width, r.Height);

				// Add items.
				UiItem selectedItem = new UiItem();
				UiItem disabledItem = new UiItem();
				UiItem normalItem = new UiItem();
				UiItem fillerItem = new UiItem();
				selectedItem.Text = "Selected Item";
				disabledItem.Text = "Disabled Item";
				disabledItem.Enabled = false;
				normalItem.Text = "Normal Item";
				fillerItem.Text = "Filler Item";
				itemsView.Items.Add (selectedItem);
				itemsView.Items.Add (disabledItem);
				itemsView.Items.Add (normalItem);
				itemsView.Items.Add (fillerItem);

				// Selection is set after the item is added to the view so that the preview shows
				// the selected style.
				selectedItem.Selected = true;

				itemsView.Visible = true;
			}
			else if (control is UiListBar)
			{
				UiListBar listBar = control as UiListBar;
				UiListBar originalListBar = originalControl as UiListBar;

				listBar.BackColor = originalListBar.BackColor;
				listBar.BackgroundImage = originalListBar.BackgroundImage;
				listBar.FlatStyle = originalListBar.FlatStyle;
				listBar.Font = originalListBar.Font;
				listBar.ForeColor = originalListBar.ForeColor;
				listBar.Orientation = ButtonBarOrientation.Vertical;
				listBar.TextAlignment = AlignType.Near;
				listBar.ShowToolTips = false;
				listBar.StyleManager = originalListBar.StyleManager;
				listBar.Styles = originalListBar.Styles;

				Rectangle r = this.gbxControlPreview.Bounds;
				r.Location = Point.Empty;
				r.Inflate (-10, -10);

				listBar.SetBounds (r.X, r.Y, r.Width, r.Height);

				// Add items.
				UiListBarGroup firstGroup = new UiListBarGroup();
				UiListBarGroup secondGroup = new UiListBarGroup();
				UiListBarGroup thirdGroup = new UiListBarGroup();
				UiListBarGroup fourthGroup = new UiListBarGroup();
				firstGroup.Text = "First Group";
				secondGroup.Text = "Second Group";
				thirdGroup.Text = "Third Group";
				fourthGroup.Text = "Fourth Group";
				listBar.Groups.Add (firstGroup);
				listBar.Groups.Add (secondGroup);
				listBar.Groups.Add (thirdGroup);
				listBar.Groups.Add (fourthGroup);

				// Selecting the second group rather than the first shows both unselected and
				// selected group headers in the preview.
				secondGroup.Selected = true;

				listBar.Visible = true;
			}
			else if (control is UiTaskBar)
			{
				UiTaskBar taskBar = control as UiTaskBar;
				UiTaskBar originalTaskBar = originalControl as UiTaskBar;

				taskBar.BackColor = originalTaskBar.BackColor;
				taskBar.BackgroundImage = originalTaskBar.BackgroundImage;
				taskBar.FlatStyle = originalTaskBar.FlatStyle;
				taskBar.Font = originalTaskBar.Font;
				taskBar.ForeColor = originalTaskBar.ForeColor;
				taskBar.GroupLayoutType = GroupLayoutType.Vertical;
				taskBar.Spacing = new Point (12, 12);
				taskBar.DockPadding.All = 12;
				taskBar.ShowToolTips = false;
				taskBar.StyleManager = originalTaskBar.StyleManager;
				taskBar.Styles = originalTaskBar.Styles;

				Rectangle r = this.gbxControlPreview.Bounds;
				r.Location = Point.Empty;
				r.Inflate (-10, -10);

				taskBar.SetBounds (r.X, r.Y, r.Width, r.Height);

				// Add items.
				UiTaskBarGroup firstGroup = new UiTaskBarGroup();
				UiTaskBarGroup specialGroup = new UiTaskBarGroup();
				firstGroup.Text = "First Group";
				specialGroup.Text = "Special Group";
				// Marking one group Special shows the alternate group appearance next to the
				// ordinary one.
				specialGroup.Special = true;
				taskBar.Groups.Add (firstGroup);
				taskBar.Groups.Add (specialGroup);
			}
		}
		#endregion

		#region Implementation
		IPanelControl Control
		{
			get { return m_control; }
			set
			{
				// Clearing first removes the previous preview, so at most one sample sits in the
				// group box.
				gbxControlPreview.Controls.Clear();

				m_control = value;
				if (m_control != null)
				{
					Control c = m_control.Control;

					gbxControlPreview.Controls.Add (c);

					// Centres the control, with the y offset pushed down 5 to clear the caption.
					// Example: box 256×192, control 236×172 gives x = (256−236)/2 = 10 and y =
					// (192−172)/2 + 5 = 15.
					int x			= Math.Max(0, (gbxControlPreview.Width - c.Width) / 2);
					int y			= Math.Max(0, (gbxControlPreview.Height - c.Height) / 2) + 5;
					c.Location	= new Point(x, y);
					c.Visible = true;
				}
			}
		}

		UiPanelStylesBase ControlStyles
		{
			get { return panelStyles; }
			set
			{
				panelStyles = value;

				if (panelStyles != null)
				{
					this.cmbControlStyles.Items.Clear();

					int count = panelStyles.Count;
					for (int k = 0; k < count; ++k)
					{
						UiPanelStyle style = panelStyles[k];
						cmbControlStyles.Items.Add(style.Name);
					}

					// Assumes at least one style. Setting the index raises SelectedIndexChanged,
					// which refreshes the radio buttons and the grid.
					cmbControlStyles.SelectedIndex = 0;
				}
			}
		}

		bool HasStyleManager
		{
			get { return this.chbStyleManager.Enabled; }
			set { this.chbStyleManager.Enabled = value; }
		}

		/// <summary>
		/// Encodes the two flags as bits: 1 means panel styles changed, 2 means style manager
		/// styles changed, and 3 means both.
		/// </summary>
		internal int IsDirty
		{
			get
			{
				if (_panelStylesChanged && _styleManagerChanged)
				{
					return 3;
				}
				else
				{
					if (_panelStylesChanged)
					{
						return 1;
					}
					else if (_styleManagerChanged)
					{
						return 2;
					}
					else
					{
						return 0;
					}
				}
			}
		}

		void CreateSampleControl(IPanelControl control)
		{
			// Activator.CreateInstance needs a public parameterless constructor on the concrete
			// control type.
			Type t = control.GetType();
			object instance = Activator.CreateInstance(t);
			IPanelControl sample = (IPanelControl)instance;

			int width = gbxControlPreview.Width - 20;
			int height = gbxControlPreview.Height - 20;

			Control c = sample.Control;
			// Shrinks only: a 300×150 default control in a 256×192 box becomes
			// min(236,300)×min(172,150) = 236×150.
			c.Size = new Size (Math.Min (width, c.Width), Math.Min (height, c.Height));
			sample.FlatStyle = control.FlatStyle;

			CreateSampleControl (sample, control);
			Control = sample;
		}

		DataDynamics.Shared.UiStyle SelectedStyle()
		{
			UiPanelStyle style = this.panelStyles [this.cmbControlStyles.SelectedIndex];
			DataDynamics.Shared.UiStyle s = null;

			if (this.rbtNormal.Checked)
				s = style.Normal;
			else if (this.rbtHot.Checked)
				s= style.Hot;
			else if (this.rbtFocused.Checked)
				s = style.Focused;
			else if (this.rbtDisabled.Checked)
				s = style.Disabled;

			// In style-manager mode the state style is swapped for the manager's style of the same
			// name. If the manager has no such name, null is returned and the grid shows nothing.
			// If there is no manager at all, the panel style itself is returned.
			if (chbStyleManager.Checked && s != null && m_originalControl != null)
			{
				UiStyleManager sm = m_originalControl.StyleManager;
				if (sm != null)
				{
					if (sm.Styles.Contains (s.Name))
					{
						return sm.Styles[s.Name];
					}
					else
					{
						return null;
					}
				}
			}

			return s;
		}

		private DataDynamics.Shared.UiStyle GetForcedStyle (ButtonPart styleState, int index)
		{
			// The ButtonPart value is cast straight to DrawState, and a missing state style falls
			// back to that panel style's Normal.
			DataDynamics.Shared.UiStyle style = TabPainter.SelectStyle (ControlStyles [index], (DrawState)styleState);
			if (style == null)
				return ControlStyles[index].Normal;
			else
				return style;
		}
		#endregion

		#region Event Handling
		void cmbControlStyles_SelectedIndexChanged(object sender, EventArgs e)
		{
			UiPanelStyle style = this.panelStyles [this.cmbControlStyles.SelectedIndex];
			rbtHot.Enabled = style.Hot != null;
			rbtFocused.Enabled = style.Focused != null;
			rbtDisabled.Enabled = style.Disabled != null;

			// Normal is forced because the previously chosen state may have just been disabled.
			// rbt_Click is called by hand because setting Checked in code does not raise Click.
			rbtNormal.Checked = true;
			rbt_Click (this, EventArgs.Empty);
		}
		
		void rbt_Click(object sender, EventArgs e)
		{		
			// Disabling the sample makes it paint with its disabled appearance while the Disabled
			// state is being edited.
			m_control.Control.Enabled = !rbtDisabled.Checked;

			propertyGrid1.SelectedObject = SelectedStyle();

			if (m_control != null)
			{
				IStyleDesigner iStyleDesigner = (IStyleDesigner)m_control;
				UiPanelStylesBase ps = iStyleDesigner.PanelStyles;
				m_control.Control.Refresh();
			}
		}
		#endregion

		void propertyGrid1_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
		{
			// Manager styles are edited in place, so the original control's parent is repainted,
			// not just the control itself.
			if (chbStyleManager.Checked)
			{
				_styleManagerChanged = true;
				m_originalControl.Control.Parent.Refresh();
			}
			else
			{
				_panelStylesChanged = true;
				m_originalControl.Control.Refresh();
			}

			m_control.Control.Refresh();
		}

		void chbStyleManager_CheckedChanged(object sender, EventArgs e)
		{
			// Switches the grid between the panel style and the manager style of the same state
			// without changing any selection.
			propertyGrid1.SelectedObject = SelectedStyle();
		}

		void cmbFlatStyle_SelectedIndexChanged(object sender, EventArgs e)
		{
			DataDynamics.Shared.UiFlatStyle flatStyle = (DataDynamics.Shared.UiFlatStyle)cmbFlatStyle.SelectedIndex;

			m_control.FlatStyle = flatStyle;

			// The sample always takes the new style, but the original is written and marked dirty
			// only on a real change, so the constructor's initial selection leaves IsDirty at 0.
			if (m_originalControl.FlatStyle != flatStyle)
			{
				m_originalControl.FlatStyle = flatStyle;
				_panelStylesChanged = true;
				m_control.Control.Refresh();
			}
		}

		void UiControlStylesEditor_Load(object sender, EventArgs e)
		{

		}
	}
}
