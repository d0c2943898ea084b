/*
 * Hosts a tabbed editor that shows the properties of one UiStyle and writes the user's edits back
 * into it. Setting Style hands that object to every child editor and to the property grid on the
 * All tab. It then loads the current values into the controls and subscribes to the style's
 * Changed event. Each child editor carries a StyleProperties flag. When an editor reports a
 * change, OnCommand copies that editor's value into the matching member of the style and raises
 * StylePropertyChanged. Edits made in the property grid flow the other way and refresh the
 * controls, and three small panels paint margin, corner and border previews from the edited style.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using DataDynamics.Shared;

namespace DataDynamics.Shared.Design
{
	/// <summary>
	/// User control for editing the properties of a style.
	/// </summary>
	[ToolboxItem(false)]
	public class UiStyleEditCtrl : UserControl
	{
		/// <summary>
		/// Backing delegate for the StylePropertyChanged event. The custom add/remove accessors
		/// combine handlers into it, and OnStylePropertyChanged invokes it only when it is not
		/// null.
		/// </summary>
		UiStyleChangedEventHandler m_eStylePropertyChanged;
		/// <summary>
		/// Backing delegate for StylePropertyReset, combined by its accessors and invoked through
		/// OnStylePropertyReset.
		/// </summary>
		UiStyleChangedEventHandler m_eStylePropertyReset;
		/// <summary>
		/// Backing delegate for BaseStyleChanged. It is raised after the base style is picked on
		/// the Other tab, changed in the property grid, or reset from the grid.
		/// </summary>
		UiStyleChangedEventHandler m_eBaseStyleChanged;
		
		/// <summary>
		/// Required designer variable.
		/// </summary>
		System.ComponentModel.Container components = null;
		private UiColorButtonCtrl uiBackColor;
		private UiAlphaButton uiAlphaButton;
		private UiFillStyleButtonCtrl uiBackStyle;
		private UiEnumButtonCtrl uiColorBlending;
		private UiHatchStyleButtonCtrl uiHatchStyle;
		private UiImageAlignmentButtonCtrl uiBackImageAlignment;
		private UiImageButtonCtrl uiBackImage;
		private UiGradientStyleButtonCtrl uiGradientStyle;
		private UiColorButtonCtrl uiGradientStartColor;
		private UiColorButtonCtrl uiGradientMiddleColor;
		private UiColorButtonCtrl uiGradientEndColor;
		private Panel panelMargin;
		private Panel panelMarginSample;
		private UiUpDownBtnCtrl uiMarginTop;
		private Panel panelBorderSample;
		private UiUpDownBtnCtrl uiMarginLeft;
		private UiUpDownBtnCtrl uiMarginRight;
		private UiUpDownBtnCtrl uiMarginBottom;
		private UiLineStyleButtonCtrl uiBottomBorderStyle;
		private UiUpDownBtnCtrl uiBottomBorderWidth;
		private UiColorButtonCtrl uiBottomBorderColor;
		private UiLineStyleButtonCtrl uiRightBorderStyle;
		private UiUpDownBtnCtrl uiRightBorderWidth;
		private UiColorButtonCtrl uiRightBorderColor;
		private UiLineStyleButtonCtrl uiTopBorderStyle;
		private UiUpDownBtnCtrl uiTopBorderWidth;
		private UiColorButtonCtrl uiTopBorderColor;
		private UiLineStyleButtonCtrl uiLeftBorderStyle;
		private UiUpDownBtnCtrl uiLeftBorderWidth;
		private UiColorButtonCtrl uiLeftBorderColor;
		private UiToggleButtonCtrl uiFontStrikeout;
		private UiToggleButtonCtrl uiFontUnderline;
		private UiToggleButtonCtrl uiFontItalic;
		private UiToggleButtonCtrl uiFontBold;
		private UiCharsetButtonCtrl uiFontCharset;
		private UiUpDownBtnCtrl uiFontSize;
		private UiFontFamilyButtonCtrl uiFontName;
		private UiEditCtrl uiTextFalse;
		private UiEditCtrl uiTextTrue;
		private UiEditCtrl uiTextNull;
		private UiEditCtrl uiFormatCustom;
		private UiUpDownBtnCtrl uiFormatCustomAlignment;
		private UiEnumButtonCtrl uiFormatType;
		private UiToggleButtonCtrl uiTrimEnd;
		private UiToggleButtonCtrl uiTrimStart;
		private UiEnumButtonCtrl uiTextTrimming;
		private UiToggleButtonCtrl uiWordWrap;
		private UiTextAlignmentButtonCtrl uiTextAlignment;
		private UiStylesListButtonCtrl uiBaseStyle;
		private UiEditCtrl uiStyleName;
		private TabPage tabBackground;
		private TabPage tabForeground;
		private TabPage tabEdges;
		private TabPage tabText;
		private TabPage tabOther;
		private TabPage tabAll;
		private UiGroupLabel uiGroupLabel2;
		private UiGroupLabel uiGroupLabel1;
		private UiColorButtonCtrl uiForeColor;
		private UiImageButtonCtrl uiForeImage;
		private UiImageAlignmentButtonCtrl uiForeImageAlign;
		private UiGroupLabel uiGroupLabel3;
		private UiGroupLabel uiGroupLabel4;
		private UiGroupLabel uiGroupLabel5;
		private UiGroupLabel uiGroupLabel6;
		private UiGroupLabel uiGroupLabel7;
		private UiGroupLabel uiGroupLabel8;
		private TabControl uiTab;
		/// <summary>
		/// Property grid shown on the All tab. InitializeSelf creates it instead of the designer,
		/// and InitStyle points its SelectedObject at the edited style.
		/// </summary>
		private ResettablePropertyGrid m_pgSub;
		/// <summary>
		/// The style being edited; it may be null. With null, InitControls leaves the editors
		/// showing their previous values and the preview panels draw only their empty background or
		/// frame.
		/// </summary>
		private UiStyle m_style;
		private UiGroupLabel uiGroupLabel9;
		private Panel panelCorners;
		private UiUpDownBtnCtrl uiRadiusX;
		private UiUpDownBtnCtrl uiRadiusY;
		private UiToggleButtonCtrl uiTopLeft;
		private UiToggleButtonCtrl uiTopRight;
		private UiToggleButtonCtrl uiBottomRight;
		private UiToggleButtonCtrl uiBottomLeft;
		private Panel panelCornerSample;
		/// <summary>
		/// Flags of properties whose editors are hidden. It starts at zero, with no flags, and
		/// InitHiddenProperties reads it only while the constructor runs.
		/// </summary>
		private StyleProperties m_hiddenProperties;
		/// <summary>
		/// Creates the new instance.
		/// </summary>
		public UiStyleEditCtrl()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Must follow InitializeComponent, because it wires events on controls that
			// InitializeComponent creates and adds the grid to the tabAll page it builds.
			InitializeSelf();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// disposing is true for an explicit Dispose call. On the finalizer path the managed
			// container is not touched.
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			// The base call disposes the child controls in the Controls collection, which includes
			// the tab control, the editors it holds and the grid.
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UiStyleEditCtrl));
			this.panelMargin = new System.Windows.Forms.Panel();
			this.uiMarginBottom = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiMarginTop = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.panelMarginSample = new System.Windows.Forms.Panel();
			this.uiMarginRight = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiMarginLeft = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.panelBorderSample = new System.Windows.Forms.Panel();
			this.uiBottomBorderStyle = new DataDynamics.Shared.Design.UiLineStyleButtonCtrl();
			this.uiBottomBorderWidth = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiBottomBorderColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiRightBorderStyle = new DataDynamics.Shared.Design.UiLineStyleButtonCtrl();
			this.uiRightBorderWidth = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiRightBorderColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiTopBorderStyle = new DataDynamics.Shared.Design.UiLineStyleButtonCtrl();
			this.uiTopBorderWidth = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiTopBorderColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiLeftBorderStyle = new DataDynamics.Shared.Design.UiLineStyleButtonCtrl();
			this.uiLeftBorderWidth = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiLeftBorderColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiFontStrikeout = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiFontUnderline = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiFontItalic = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiFontBold = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiFontCharset = new DataDynamics.Shared.Design.UiCharsetButtonCtrl();
			this.uiFontSize = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiFontName = new DataDynamics.Shared.Design.UiFontFamilyButtonCtrl();
			this.uiTextFalse = new DataDynamics.Shared.Design.UiEditCtrl();
			this.uiTextTrue = new DataDynamics.Shared.Design.UiEditCtrl();
			this.uiTextNull = new DataDynamics.Shared.Design.UiEditCtrl();
			this.uiFormatCustom = new DataDynamics.Shared.Design.UiEditCtrl();
			this.uiFormatType = new DataDynamics.Shared.Design.UiEnumButtonCtrl();
			this.uiTrimEnd = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiTrimStart = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiTextTrimming = new DataDynamics.Shared.Design.UiEnumButtonCtrl();
			this.uiWordWrap = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiTextAlignment = new DataDynamics.Shared.Design.UiTextAlignmentButtonCtrl();
			this.uiBaseStyle = new DataDynamics.Shared.Design.UiStylesListButtonCtrl();
			this.uiStyleName = new DataDynamics.Shared.Design.UiEditCtrl();
			this.uiBackColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiBackStyle = new DataDynamics.Shared.Design.UiFillStyleButtonCtrl();
			this.uiHatchStyle = new DataDynamics.Shared.Design.UiHatchStyleButtonCtrl();
			this.uiColorBlending = new DataDynamics.Shared.Design.UiEnumButtonCtrl();
			this.uiBackImage = new DataDynamics.Shared.Design.UiImageButtonCtrl();
			this.uiBackImageAlignment = new DataDynamics.Shared.Design.UiImageAlignmentButtonCtrl();
			this.uiAlphaButton = new DataDynamics.Shared.Design.UiAlphaButton();
			this.uiGradientStartColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiGradientMiddleColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiGradientStyle = new DataDynamics.Shared.Design.UiGradientStyleButtonCtrl();
			this.uiGradientEndColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiTab = new System.Windows.Forms.TabControl();
			this.tabBackground = new System.Windows.Forms.TabPage();
			this.uiGroupLabel2 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.uiGroupLabel1 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.tabForeground = new System.Windows.Forms.TabPage();
			this.uiGroupLabel3 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.uiForeColor = new DataDynamics.Shared.Design.UiColorButtonCtrl();
			this.uiForeImage = new DataDynamics.Shared.Design.UiImageButtonCtrl();
			this.uiForeImageAlign = new DataDynamics.Shared.Design.UiImageAlignmentButtonCtrl();
			this.tabEdges = new System.Windows.Forms.TabPage();
			this.panelCorners = new System.Windows.Forms.Panel();
			this.panelCornerSample = new System.Windows.Forms.Panel();
			this.uiTopRight = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiBottomLeft = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiBottomRight = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiTopLeft = new DataDynamics.Shared.Design.UiToggleButtonCtrl();
			this.uiRadiusX = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiRadiusY = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiGroupLabel9 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.uiGroupLabel5 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.uiGroupLabel4 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.tabText = new System.Windows.Forms.TabPage();
			this.uiFormatCustomAlignment = new DataDynamics.Shared.Design.UiUpDownBtnCtrl();
			this.uiGroupLabel7 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.uiGroupLabel6 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.tabOther = new System.Windows.Forms.TabPage();
			this.uiGroupLabel8 = new DataDynamics.Shared.Design.UiGroupLabel();
			this.tabAll = new System.Windows.Forms.TabPage();
			this.panelMargin.SuspendLayout();
			this.uiTab.SuspendLayout();
			this.tabBackground.SuspendLayout();
			this.tabForeground.SuspendLayout();
			this.tabEdges.SuspendLayout();
			this.panelCorners.SuspendLayout();
			this.tabText.SuspendLayout();
			this.tabOther.SuspendLayout();
			this.SuspendLayout();
			// 
			// panelMargin
			// 
			this.panelMargin.BackColor = System.Drawing.SystemColors.Control;
			this.panelMargin.Controls.Add(this.uiMarginLeft);
			this.panelMargin.Controls.Add(this.uiMarginTop);
			this.panelMargin.Controls.Add(this.panelMarginSample);
			this.panelMargin.Controls.Add(this.uiMarginRight);
			this.panelMargin.Controls.Add(this.uiMarginBottom);
			this.panelMargin.DockPadding.All = 8;
			this.panelMargin.ForeColor = System.Drawing.SystemColors.ControlText;
			this.panelMargin.Location = new System.Drawing.Point(8, 40);
			this.panelMargin.Name = "panelMargin";
			this.panelMargin.Size = new System.Drawing.Size(224, 144);
			this.panelMargin.TabIndex = 0;
			// 
			// uiMarginLeft
			// 
			this.uiMarginLeft.DefaultValue = 0;
			this.uiMarginLeft.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiMarginLeft.LabelText = null;
			this.uiMarginLeft.LabelWidth = 0;
			this.uiMarginLeft.Location = new System.Drawing.Point(8, 62);
			this.uiMarginLeft.MaxValue = 999;
			this.uiMarginLeft.MinValue = 0;
			this.uiMarginLeft.Name = "uiMarginLeft";
			this.uiMarginLeft.Size = new System.Drawing.Size(48, 23);
			this.uiMarginLeft.Step = 1;
			this.uiMarginLeft.TabIndex = 201;
			this.uiMarginLeft.Text = "0";
			this.uiMarginLeft.Value = 0;
			// 
			// uiMarginTop
			// 
			this.uiMarginTop.DefaultValue = 0;
			this.uiMarginTop.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiMarginTop.LabelText = null;
			this.uiMarginTop.LabelWidth = 0;
			this.uiMarginTop.Location = new System.Drawing.Point(88, 0);
			this.uiMarginTop.MaxValue = 999;
			this.uiMarginTop.MinValue = 0;
			this.uiMarginTop.Name = "uiMarginTop";
			this.uiMarginTop.Size = new System.Drawing.Size(48, 23);
			this.uiMarginTop.Step = 1;
			this.uiMarginTop.TabIndex = 202;
			this.uiMarginTop.Text = "0";
			this.uiMarginTop.Value = 0;
			// 
			// panelMarginSample
			// 
			this.panelMarginSample.BackColor = System.Drawing.SystemColors.Control;
			this.panelMarginSample.Location = new System.Drawing.Point(64, 32);
			this.panelMarginSample.Name = "panelMarginSample";
			this.panelMarginSample.Size = new System.Drawing.Size(96, 82);
			this.panelMarginSample.TabIndex = 0;
			this.panelMarginSample.Paint += new System.Windows.Forms.PaintEventHandler(this.OnPanelMarginPaint);
			// 
			// uiMarginRight
			// 
			this.uiMarginRight.DefaultValue = 0;
			this.uiMarginRight.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiMarginRight.LabelText = null;
			this.uiMarginRight.LabelWidth = 0;
			this.uiMarginRight.Location = new System.Drawing.Point(168, 64);
			this.uiMarginRight.MaxValue = 999;
			this.uiMarginRight.MinValue = 0;
			this.uiMarginRight.Name = "uiMarginRight";
			this.uiMarginRight.Size = new System.Drawing.Size(48, 23);
			this.uiMarginRight.Step = 1;
			this.uiMarginRight.TabIndex = 203;
			this.uiMarginRight.Text = "0";
			this.uiMarginRight.Value = 0;
			// 
			// uiMarginBottom
			// 
			this.uiMarginBottom.DefaultValue = 0;
			this.uiMarginBottom.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiMarginBottom.LabelText = null;
			this.uiMarginBottom.LabelWidth = 0;
			this.uiMarginBottom.Location = new System.Drawing.Point(88, 120);
			this.uiMarginBottom.MaxValue = 999;
			this.uiMarginBottom.MinValue = 0;
			this.uiMarginBottom.Name = "uiMarginBottom";
			this.uiMarginBottom.Size = new System.Drawing.Size(48, 23);
			this.uiMarginBottom.Step = 1;
			this.uiMarginBottom.TabIndex = 204;
			this.uiMarginBottom.Text = "0";
			this.uiMarginBottom.Value = 0;
			// 
			// panelBorderSample
			// 
			this.panelBorderSample.Location = new System.Drawing.Point(280, 240);
			this.panelBorderSample.Name = "panelBorderSample";
			this.panelBorderSample.Size = new System.Drawing.Size(112, 72);
			this.panelBorderSample.TabIndex = 220;
			this.panelBorderSample.Paint += new System.Windows.Forms.PaintEventHandler(this.OnBorderSamplePaint);
			// 
			// uiBottomBorderStyle
			// 
			this.uiBottomBorderStyle.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBottomBorderStyle.EnumType = null;
			this.uiBottomBorderStyle.LabelText = "Bottom:";
			this.uiBottomBorderStyle.LabelWidth = 53;
			this.uiBottomBorderStyle.Location = new System.Drawing.Point(8, 312);
			this.uiBottomBorderStyle.Name = "uiBottomBorderStyle";
			this.uiBottomBorderStyle.SampleWidth = 28;
			this.uiBottomBorderStyle.Size = new System.Drawing.Size(112, 23);
			this.uiBottomBorderStyle.TabIndex = 214;
			// 
			// uiBottomBorderWidth
			// 
			this.uiBottomBorderWidth.DefaultValue = 0;
			this.uiBottomBorderWidth.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBottomBorderWidth.LabelText = "";
			this.uiBottomBorderWidth.LabelWidth = 0;
			this.uiBottomBorderWidth.Location = new System.Drawing.Point(200, 312);
			this.uiBottomBorderWidth.MaxValue = 999;
			this.uiBottomBorderWidth.MinValue = 0;
			this.uiBottomBorderWidth.Name = "uiBottomBorderWidth";
			this.uiBottomBorderWidth.Size = new System.Drawing.Size(64, 23);
			this.uiBottomBorderWidth.Step = 1;
			this.uiBottomBorderWidth.TabIndex = 216;
			this.uiBottomBorderWidth.Text = "0";
			this.uiBottomBorderWidth.Value = 0;
			// 
			// uiBottomBorderColor
			// 
			this.uiBottomBorderColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBottomBorderColor.LabelText = "";
			this.uiBottomBorderColor.LabelWidth = 0;
			this.uiBottomBorderColor.Location = new System.Drawing.Point(128, 312);
			this.uiBottomBorderColor.Name = "uiBottomBorderColor";
			this.uiBottomBorderColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiBottomBorderColor.Size = new System.Drawing.Size(64, 23);
			this.uiBottomBorderColor.TabIndex = 215;
			// 
			// uiRightBorderStyle
			// 
			this.uiRightBorderStyle.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiRightBorderStyle.EnumType = null;
			this.uiRightBorderStyle.LabelText = "Right:";
			this.uiRightBorderStyle.LabelWidth = 53;
			this.uiRightBorderStyle.Location = new System.Drawing.Point(8, 280);
			this.uiRightBorderStyle.Name = "uiRightBorderStyle";
			this.uiRightBorderStyle.SampleWidth = 28;
			this.uiRightBorderStyle.Size = new System.Drawing.Size(112, 23);
			this.uiRightBorderStyle.TabIndex = 211;
			// 
			// uiRightBorderWidth
			// 
			this.uiRightBorderWidth.DefaultValue = 0;
			this.uiRightBorderWidth.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiRightBorderWidth.LabelText = "";
			this.uiRightBorderWidth.LabelWidth = 0;
			this.uiRightBorderWidth.Location = new System.Drawing.Point(200, 280);
			this.uiRightBorderWidth.MaxValue = 999;
			this.uiRightBorderWidth.MinValue = 0;
			this.uiRightBorderWidth.Name = "uiRightBorderWidth";
			this.uiRightBorderWidth.Size = new System.Drawing.Size(64, 23);
			this.uiRightBorderWidth.Step = 1;
			this.uiRightBorderWidth.TabIndex = 213;
			this.uiRightBorderWidth.Text = "0";
			this.uiRightBorderWidth.Value = 0;
			// 
			// uiRightBorderColor
			// 
			this.uiRightBorderColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiRightBorderColor.LabelText = "";
			this.uiRightBorderColor.LabelWidth = 0;
			this.uiRightBorderColor.Location = new System.Drawing.Point(128, 280);
			this.uiRightBorderColor.Name = "uiRightBorderColor";
			this.uiRightBorderColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiRightBorderColor.Size = new System.Drawing.Size(64, 23);
			this.uiRightBorderColor.TabIndex = 212;
			// 
			// uiTopBorderStyle
			// 
			this.uiTopBorderStyle.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTopBorderStyle.EnumType = null;
			this.uiTopBorderStyle.LabelText = "Top:";
			this.uiTopBorderStyle.LabelWidth = 53;
			this.uiTopBorderStyle.Location = new System.Drawing.Point(8, 248);
			this.uiTopBorderStyle.Name = "uiTopBorderStyle";
			this.uiTopBorderStyle.SampleWidth = 28;
			this.uiTopBorderStyle.Size = new System.Drawing.Size(112, 23);
			this.uiTopBorderStyle.TabIndex = 208;
			// 
			// uiTopBorderWidth
			// 
			this.uiTopBorderWidth.DefaultValue = 0;
			this.uiTopBorderWidth.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTopBorderWidth.LabelText = "";
			this.uiTopBorderWidth.LabelWidth = 0;
			this.uiTopBorderWidth.Location = new System.Drawing.Point(200, 248);
			this.uiTopBorderWidth.MaxValue = 999;
			this.uiTopBorderWidth.MinValue = 0;
			this.uiTopBorderWidth.Name = "uiTopBorderWidth";
			this.uiTopBorderWidth.Size = new System.Drawing.Size(64, 23);
			this.uiTopBorderWidth.Step = 1;
			this.uiTopBorderWidth.TabIndex = 210;
			this.uiTopBorderWidth.Text = "0";
			this.uiTopBorderWidth.Value = 0;
			// 
			// uiTopBorderColor
			// 
			this.uiTopBorderColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTopBorderColor.LabelText = "";
			this.uiTopBorderColor.LabelWidth = 0;
			this.uiTopBorderColor.Location = new System.Drawing.Point(128, 248);
			this.uiTopBorderColor.Name = "uiTopBorderColor";
			this.uiTopBorderColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiTopBorderColor.Size = new System.Drawing.Size(64, 23);
			this.uiTopBorderColor.TabIndex = 209;
			// 
			// uiLeftBorderStyle
			// 
			this.uiLeftBorderStyle.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiLeftBorderStyle.EnumType = null;
			this.uiLeftBorderStyle.LabelText = "Left:";
			this.uiLeftBorderStyle.LabelWidth = 53;
			this.uiLeftBorderStyle.Location = new System.Drawing.Point(8, 216);
			this.uiLeftBorderStyle.Name = "uiLeftBorderStyle";
			this.uiLeftBorderStyle.SampleWidth = 28;
			this.uiLeftBorderStyle.Size = new System.Drawing.Size(112, 23);
			this.uiLeftBorderStyle.TabIndex = 205;
			// 
			// uiLeftBorderWidth
			// 
			this.uiLeftBorderWidth.DefaultValue = 0;
			this.uiLeftBorderWidth.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiLeftBorderWidth.LabelText = "";
			this.uiLeftBorderWidth.LabelWidth = 0;
			this.uiLeftBorderWidth.Location = new System.Drawing.Point(200, 216);
			this.uiLeftBorderWidth.MaxValue = 999;
			this.uiLeftBorderWidth.MinValue = 0;
			this.uiLeftBorderWidth.Name = "uiLeftBorderWidth";
			this.uiLeftBorderWidth.Size = new System.Drawing.Size(64, 23);
			this.uiLeftBorderWidth.Step = 1;
			this.uiLeftBorderWidth.TabIndex = 207;
			this.uiLeftBorderWidth.Text = "0";
			this.uiLeftBorderWidth.Value = 0;
			// 
			// uiLeftBorderColor
			// 
			this.uiLeftBorderColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiLeftBorderColor.LabelText = "";
			this.uiLeftBorderColor.LabelWidth = 0;
			this.uiLeftBorderColor.Location = new System.Drawing.Point(128, 216);
			this.uiLeftBorderColor.Name = "uiLeftBorderColor";
			this.uiLeftBorderColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiLeftBorderColor.Size = new System.Drawing.Size(64, 23);
			this.uiLeftBorderColor.TabIndex = 206;
			// 
			// uiFontStrikeout
			// 
			this.uiFontStrikeout.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFontStrikeout.Image = ((System.Drawing.Image)(resources.GetObject("uiFontStrikeout.Image")));
			this.uiFontStrikeout.LabelText = null;
			this.uiFontStrikeout.LabelWidth = 0;
			this.uiFontStrikeout.Location = new System.Drawing.Point(104, 72);
			this.uiFontStrikeout.Name = "uiFontStrikeout";
			this.uiFontStrikeout.Pushed = false;
			this.uiFontStrikeout.Size = new System.Drawing.Size(24, 23);
			this.uiFontStrikeout.TabIndex = 6;
			this.uiFontStrikeout.Text = "uiToggleButtonCtrl1";
			// 
			// uiFontUnderline
			// 
			this.uiFontUnderline.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFontUnderline.Image = ((System.Drawing.Image)(resources.GetObject("uiFontUnderline.Image")));
			this.uiFontUnderline.LabelText = null;
			this.uiFontUnderline.LabelWidth = 0;
			this.uiFontUnderline.Location = new System.Drawing.Point(72, 72);
			this.uiFontUnderline.Name = "uiFontUnderline";
			this.uiFontUnderline.Pushed = false;
			this.uiFontUnderline.Size = new System.Drawing.Size(24, 23);
			this.uiFontUnderline.TabIndex = 5;
			this.uiFontUnderline.Text = "uiToggleButtonCtrl1";
			// 
			// uiFontItalic
			// 
			this.uiFontItalic.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFontItalic.Image = ((System.Drawing.Image)(resources.GetObject("uiFontItalic.Image")));
			this.uiFontItalic.LabelText = null;
			this.uiFontItalic.LabelWidth = 0;
			this.uiFontItalic.Location = new System.Drawing.Point(40, 72);
			this.uiFontItalic.Name = "uiFontItalic";
			this.uiFontItalic.Pushed = false;
			this.uiFontItalic.Size = new System.Drawing.Size(24, 23);
			this.uiFontItalic.TabIndex = 4;
			// 
			// uiFontBold
			// 
			this.uiFontBold.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFontBold.Image = ((System.Drawing.Image)(resources.GetObject("uiFontBold.Image")));
			this.uiFontBold.LabelText = null;
			this.uiFontBold.LabelWidth = 0;
			this.uiFontBold.Location = new System.Drawing.Point(8, 72);
			this.uiFontBold.Name = "uiFontBold";
			this.uiFontBold.Pushed = false;
			this.uiFontBold.Size = new System.Drawing.Size(24, 23);
			this.uiFontBold.TabIndex = 3;
			this.uiFontBold.Text = "uiToggleButtonCtrl1";
			// 
			// uiFontCharset
			// 
			this.uiFontCharset.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFontCharset.LabelText = null;
			this.uiFontCharset.LabelWidth = 0;
			this.uiFontCharset.Location = new System.Drawing.Point(264, 40);
			this.uiFontCharset.Name = "uiFontCharset";
			this.uiFontCharset.SampleWidth = 0;
			this.uiFontCharset.Size = new System.Drawing.Size(120, 23);
			this.uiFontCharset.TabIndex = 2;
			this.uiFontCharset.Text = "uiCharsetButtonCtrl1";
			// 
			// uiFontSize
			// 
			this.uiFontSize.DefaultValue = 0;
			this.uiFontSize.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFontSize.LabelText = null;
			this.uiFontSize.LabelWidth = 0;
			this.uiFontSize.Location = new System.Drawing.Point(184, 40);
			this.uiFontSize.MaxValue = 9999;
			this.uiFontSize.MinValue = 0;
			this.uiFontSize.Name = "uiFontSize";
			this.uiFontSize.Step = 1;
			this.uiFontSize.TabIndex = 1;
			this.uiFontSize.Text = "0";
			this.uiFontSize.Value = 0;
			// 
			// uiFontName
			// 
			this.uiFontName.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFontName.FontFamily = null;
			this.uiFontName.LabelText = null;
			this.uiFontName.LabelWidth = 0;
			this.uiFontName.Location = new System.Drawing.Point(8, 40);
			this.uiFontName.Name = "uiFontName";
			this.uiFontName.Size = new System.Drawing.Size(168, 23);
			this.uiFontName.TabIndex = 0;
			this.uiFontName.Text = "uiFontFamilyButtonCtrl1";
			// 
			// uiTextFalse
			// 
			this.uiTextFalse.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTextFalse.LabelText = "False: ";
			this.uiTextFalse.LabelWidth = 40;
			this.uiTextFalse.Location = new System.Drawing.Point(272, 264);
			this.uiTextFalse.Name = "uiTextFalse";
			this.uiTextFalse.Size = new System.Drawing.Size(112, 24);
			this.uiTextFalse.TabIndex = 17;
			// 
			// uiTextTrue
			// 
			this.uiTextTrue.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTextTrue.LabelText = "True: ";
			this.uiTextTrue.LabelWidth = 40;
			this.uiTextTrue.Location = new System.Drawing.Point(140, 264);
			this.uiTextTrue.Name = "uiTextTrue";
			this.uiTextTrue.Size = new System.Drawing.Size(112, 24);
			this.uiTextTrue.TabIndex = 16;
			// 
			// uiTextNull
			// 
			this.uiTextNull.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTextNull.LabelText = "Null: ";
			this.uiTextNull.LabelWidth = 40;
			this.uiTextNull.Location = new System.Drawing.Point(8, 264);
			this.uiTextNull.Name = "uiTextNull";
			this.uiTextNull.Size = new System.Drawing.Size(112, 24);
			this.uiTextNull.TabIndex = 15;
			// 
			// uiFormatCustom
			// 
			this.uiFormatCustom.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFormatCustom.LabelText = "Custom Format: ";
			this.uiFormatCustom.LabelWidth = 82;
			this.uiFormatCustom.Location = new System.Drawing.Point(8, 232);
			this.uiFormatCustom.Name = "uiFormatCustom";
			this.uiFormatCustom.Size = new System.Drawing.Size(192, 24);
			this.uiFormatCustom.TabIndex = 13;
			// 
			// uiFormatType
			// 
			this.uiFormatType.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFormatType.EnumType = null;
			this.uiFormatType.LabelText = "Format:";
			this.uiFormatType.LabelWidth = 82;
			this.uiFormatType.Location = new System.Drawing.Point(8, 200);
			this.uiFormatType.Name = "uiFormatType";
			this.uiFormatType.SampleWidth = 0;
			this.uiFormatType.Size = new System.Drawing.Size(192, 23);
			this.uiFormatType.TabIndex = 12;
			// 
			// uiTrimEnd
			// 
			this.uiTrimEnd.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTrimEnd.LabelText = "";
			this.uiTrimEnd.LabelWidth = 0;
			this.uiTrimEnd.Location = new System.Drawing.Point(312, 168);
			this.uiTrimEnd.Name = "uiTrimEnd";
			this.uiTrimEnd.Pushed = false;
			this.uiTrimEnd.Size = new System.Drawing.Size(72, 23);
			this.uiTrimEnd.TabIndex = 11;
			this.uiTrimEnd.Text = "Trim End";
			// 
			// uiTrimStart
			// 
			this.uiTrimStart.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTrimStart.LabelText = "";
			this.uiTrimStart.LabelWidth = 0;
			this.uiTrimStart.Location = new System.Drawing.Point(216, 168);
			this.uiTrimStart.Name = "uiTrimStart";
			this.uiTrimStart.Pushed = false;
			this.uiTrimStart.Size = new System.Drawing.Size(72, 23);
			this.uiTrimStart.TabIndex = 10;
			this.uiTrimStart.Text = "Trim Start";
			// 
			// uiTextTrimming
			// 
			this.uiTextTrimming.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTextTrimming.EnumType = null;
			this.uiTextTrimming.LabelText = "Trimming:";
			this.uiTextTrimming.LabelWidth = 82;
			this.uiTextTrimming.Location = new System.Drawing.Point(8, 168);
			this.uiTextTrimming.Name = "uiTextTrimming";
			this.uiTextTrimming.SampleWidth = 0;
			this.uiTextTrimming.Size = new System.Drawing.Size(192, 23);
			this.uiTextTrimming.TabIndex = 9;
			// 
			// uiWordWrap
			// 
			this.uiWordWrap.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiWordWrap.LabelText = "";
			this.uiWordWrap.LabelWidth = 0;
			this.uiWordWrap.Location = new System.Drawing.Point(216, 136);
			this.uiWordWrap.Name = "uiWordWrap";
			this.uiWordWrap.Pushed = false;
			this.uiWordWrap.Size = new System.Drawing.Size(72, 23);
			this.uiWordWrap.TabIndex = 8;
			this.uiWordWrap.Text = "Word Wrap";
			// 
			// uiTextAlignment
			// 
			this.uiTextAlignment.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTextAlignment.EnumType = null;
			this.uiTextAlignment.LabelText = "Alignment:";
			this.uiTextAlignment.LabelWidth = 82;
			this.uiTextAlignment.Location = new System.Drawing.Point(8, 136);
			this.uiTextAlignment.Name = "uiTextAlignment";
			this.uiTextAlignment.SampleWidth = 0;
			this.uiTextAlignment.Size = new System.Drawing.Size(192, 23);
			this.uiTextAlignment.TabIndex = 7;
			// 
			// uiBaseStyle
			// 
			this.uiBaseStyle.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBaseStyle.LabelText = "Base: ";
			this.uiBaseStyle.LabelWidth = 50;
			this.uiBaseStyle.Location = new System.Drawing.Point(8, 72);
			this.uiBaseStyle.Name = "uiBaseStyle";
			this.uiBaseStyle.SampleWidth = 0;
			this.uiBaseStyle.Size = new System.Drawing.Size(272, 23);
			this.uiBaseStyle.TabIndex = 1;
			// 
			// uiStyleName
			// 
			this.uiStyleName.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiStyleName.LabelText = "Name:";
			this.uiStyleName.LabelWidth = 50;
			this.uiStyleName.Location = new System.Drawing.Point(8, 40);
			this.uiStyleName.Name = "uiStyleName";
			this.uiStyleName.Size = new System.Drawing.Size(272, 23);
			this.uiStyleName.TabIndex = 0;
			// 
			// uiBackColor
			// 
			this.uiBackColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBackColor.LabelText = "Color:";
			this.uiBackColor.LabelWidth = 92;
			this.uiBackColor.Location = new System.Drawing.Point(184, 40);
			this.uiBackColor.Name = "uiBackColor";
			this.uiBackColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiBackColor.Size = new System.Drawing.Size(184, 23);
			this.uiBackColor.TabIndex = 2;
			this.uiBackColor.Text = "uiColorButtonCtrl1";
			// 
			// uiBackStyle
			// 
			this.uiBackStyle.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBackStyle.EnumType = null;
			this.uiBackStyle.LabelText = "Style:";
			this.uiBackStyle.LabelWidth = 80;
			this.uiBackStyle.Location = new System.Drawing.Point(8, 40);
			this.uiBackStyle.Name = "uiBackStyle";
			this.uiBackStyle.SampleWidth = 28;
			this.uiBackStyle.Size = new System.Drawing.Size(144, 23);
			this.uiBackStyle.TabIndex = 1;
			// 
			// uiHatchStyle
			// 
			this.uiHatchStyle.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiHatchStyle.EnumType = null;
			this.uiHatchStyle.LabelText = "Hatch Style:";
			this.uiHatchStyle.LabelWidth = 80;
			this.uiHatchStyle.Location = new System.Drawing.Point(8, 72);
			this.uiHatchStyle.Name = "uiHatchStyle";
			this.uiHatchStyle.SampleWidth = 28;
			this.uiHatchStyle.Size = new System.Drawing.Size(144, 23);
			this.uiHatchStyle.TabIndex = 3;
			// 
			// uiColorBlending
			// 
			this.uiColorBlending.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiColorBlending.EnumType = null;
			this.uiColorBlending.LabelText = "Color Blending:";
			this.uiColorBlending.LabelWidth = 92;
			this.uiColorBlending.Location = new System.Drawing.Point(184, 104);
			this.uiColorBlending.Name = "uiColorBlending";
			this.uiColorBlending.SampleWidth = 0;
			this.uiColorBlending.Size = new System.Drawing.Size(184, 23);
			this.uiColorBlending.TabIndex = 6;
			// 
			// uiBackImage
			// 
			this.uiBackImage.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBackImage.Image = null;
			this.uiBackImage.LabelText = "Image:";
			this.uiBackImage.LabelWidth = 80;
			this.uiBackImage.Location = new System.Drawing.Point(8, 104);
			this.uiBackImage.Name = "uiBackImage";
			this.uiBackImage.Size = new System.Drawing.Size(144, 23);
			this.uiBackImage.TabIndex = 5;
			// 
			// uiBackImageAlignment
			// 
			this.uiBackImageAlignment.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBackImageAlignment.EnumType = null;
			this.uiBackImageAlignment.LabelText = "Image Align:";
			this.uiBackImageAlignment.LabelWidth = 92;
			this.uiBackImageAlignment.Location = new System.Drawing.Point(184, 72);
			this.uiBackImageAlignment.Name = "uiBackImageAlignment";
			this.uiBackImageAlignment.SampleWidth = 0;
			this.uiBackImageAlignment.Size = new System.Drawing.Size(184, 23);
			this.uiBackImageAlignment.TabIndex = 4;
			// 
			// uiAlphaButton
			// 
			this.uiAlphaButton.AlphaLevel = 255;
			this.uiAlphaButton.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiAlphaButton.LabelText = "Alpha:";
			this.uiAlphaButton.LabelWidth = 80;
			this.uiAlphaButton.Location = new System.Drawing.Point(8, 136);
			this.uiAlphaButton.Name = "uiAlphaButton";
			this.uiAlphaButton.Size = new System.Drawing.Size(144, 24);
			this.uiAlphaButton.TabIndex = 7;
			// 
			// uiGradientStartColor
			// 
			this.uiGradientStartColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiGradientStartColor.LabelText = "Start Color:";
			this.uiGradientStartColor.LabelWidth = 92;
			this.uiGradientStartColor.Location = new System.Drawing.Point(176, 200);
			this.uiGradientStartColor.Name = "uiGradientStartColor";
			this.uiGradientStartColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiGradientStartColor.Size = new System.Drawing.Size(184, 23);
			this.uiGradientStartColor.TabIndex = 10;
			// 
			// uiGradientMiddleColor
			// 
			this.uiGradientMiddleColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiGradientMiddleColor.LabelText = "Middle Color:";
			this.uiGradientMiddleColor.LabelWidth = 92;
			this.uiGradientMiddleColor.Location = new System.Drawing.Point(176, 232);
			this.uiGradientMiddleColor.Name = "uiGradientMiddleColor";
			this.uiGradientMiddleColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiGradientMiddleColor.Size = new System.Drawing.Size(184, 23);
			this.uiGradientMiddleColor.TabIndex = 11;
			// 
			// uiGradientStyle
			// 
			this.uiGradientStyle.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiGradientStyle.EnumType = null;
			this.uiGradientStyle.LabelText = "Style:";
			this.uiGradientStyle.LabelWidth = 80;
			this.uiGradientStyle.Location = new System.Drawing.Point(8, 200);
			this.uiGradientStyle.Name = "uiGradientStyle";
			this.uiGradientStyle.SampleWidth = 28;
			this.uiGradientStyle.Size = new System.Drawing.Size(144, 23);
			this.uiGradientStyle.TabIndex = 9;
			// 
			// uiGradientEndColor
			// 
			this.uiGradientEndColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiGradientEndColor.LabelText = "End Color:";
			this.uiGradientEndColor.LabelWidth = 92;
			this.uiGradientEndColor.Location = new System.Drawing.Point(176, 264);
			this.uiGradientEndColor.Name = "uiGradientEndColor";
			this.uiGradientEndColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiGradientEndColor.Size = new System.Drawing.Size(184, 23);
			this.uiGradientEndColor.TabIndex = 12;
			// 
			// uiTab
			// 
			this.uiTab.Controls.Add(this.tabBackground);
			this.uiTab.Controls.Add(this.tabForeground);
			this.uiTab.Controls.Add(this.tabEdges);
			this.uiTab.Controls.Add(this.tabText);
			this.uiTab.Controls.Add(this.tabOther);
			this.uiTab.Controls.Add(this.tabAll);
			this.uiTab.Dock = System.Windows.Forms.DockStyle.Fill;
			this.uiTab.HotTrack = true;
			this.uiTab.Location = new System.Drawing.Point(0, 0);
			this.uiTab.Name = "uiTab";
			this.uiTab.SelectedIndex = 0;
			this.uiTab.Size = new System.Drawing.Size(432, 368);
			this.uiTab.TabIndex = 1;
			// 
			// tabBackground
			// 
			this.tabBackground.Controls.Add(this.uiGroupLabel2);
			this.tabBackground.Controls.Add(this.uiGroupLabel1);
			this.tabBackground.Controls.Add(this.uiBackStyle);
			this.tabBackground.Controls.Add(this.uiHatchStyle);
			this.tabBackground.Controls.Add(this.uiBackImage);
			this.tabBackground.Controls.Add(this.uiAlphaButton);
			this.tabBackground.Controls.Add(this.uiBackImageAlignment);
			this.tabBackground.Controls.Add(this.uiBackColor);
			this.tabBackground.Controls.Add(this.uiColorBlending);
			this.tabBackground.Controls.Add(this.uiGradientStartColor);
			this.tabBackground.Controls.Add(this.uiGradientStyle);
			this.tabBackground.Controls.Add(this.uiGradientMiddleColor);
			this.tabBackground.Controls.Add(this.uiGradientEndColor);
			this.tabBackground.Location = new System.Drawing.Point(4, 22);
			this.tabBackground.Name = "tabBackground";
			this.tabBackground.Size = new System.Drawing.Size(424, 342);
			this.tabBackground.TabIndex = 0;
			this.tabBackground.Text = "Background";
			// 
			// uiGroupLabel2
			// 
			this.uiGroupLabel2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel2.Location = new System.Drawing.Point(0, 176);
			this.uiGroupLabel2.Name = "uiGroupLabel2";
			this.uiGroupLabel2.Size = new System.Drawing.Size(416, 23);
			this.uiGroupLabel2.TabIndex = 1;
			this.uiGroupLabel2.Text = "Gradient";
			// 
			// uiGroupLabel1
			// 
			this.uiGroupLabel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel1.Location = new System.Drawing.Point(0, 16);
			this.uiGroupLabel1.Name = "uiGroupLabel1";
			this.uiGroupLabel1.Size = new System.Drawing.Size(408, 23);
			this.uiGroupLabel1.TabIndex = 0;
			this.uiGroupLabel1.Text = "Background";
			// 
			// tabForeground
			// 
			this.tabForeground.Controls.Add(this.uiGroupLabel3);
			this.tabForeground.Controls.Add(this.uiForeColor);
			this.tabForeground.Controls.Add(this.uiForeImage);
			this.tabForeground.Controls.Add(this.uiForeImageAlign);
			this.tabForeground.Location = new System.Drawing.Point(4, 22);
			this.tabForeground.Name = "tabForeground";
			this.tabForeground.Size = new System.Drawing.Size(424, 342);
			this.tabForeground.TabIndex = 1;
			this.tabForeground.Text = "Foreground";
			// 
			// uiGroupLabel3
			// 
			this.uiGroupLabel3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel3.Location = new System.Drawing.Point(0, 16);
			this.uiGroupLabel3.Name = "uiGroupLabel3";
			this.uiGroupLabel3.Size = new System.Drawing.Size(416, 23);
			this.uiGroupLabel3.TabIndex = 16;
			this.uiGroupLabel3.Text = "Foreground";
			// 
			// uiForeColor
			// 
			this.uiForeColor.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiForeColor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.uiForeColor.LabelText = "Color:";
			this.uiForeColor.LabelWidth = 60;
			this.uiForeColor.Location = new System.Drawing.Point(8, 40);
			this.uiForeColor.Name = "uiForeColor";
			this.uiForeColor.SelectedColor = System.Drawing.Color.Empty;
			this.uiForeColor.Size = new System.Drawing.Size(132, 23);
			this.uiForeColor.TabIndex = 13;
			this.uiForeColor.Text = "uiForeColor";
			// 
			// uiForeImage
			// 
			this.uiForeImage.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiForeImage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.uiForeImage.Image = null;
			this.uiForeImage.LabelText = "Image:";
			this.uiForeImage.LabelWidth = 80;
			this.uiForeImage.Location = new System.Drawing.Point(192, 40);
			this.uiForeImage.Name = "uiForeImage";
			this.uiForeImage.Size = new System.Drawing.Size(168, 23);
			this.uiForeImage.TabIndex = 15;
			// 
			// uiForeImageAlign
			// 
			this.uiForeImageAlign.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiForeImageAlign.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.uiForeImageAlign.EnumType = null;
			this.uiForeImageAlign.LabelText = "Image Align:";
			this.uiForeImageAlign.LabelWidth = 80;
			this.uiForeImageAlign.Location = new System.Drawing.Point(192, 72);
			this.uiForeImageAlign.Name = "uiForeImageAlign";
			this.uiForeImageAlign.SampleWidth = 0;
			this.uiForeImageAlign.Size = new System.Drawing.Size(168, 23);
			this.uiForeImageAlign.TabIndex = 14;
			// 
			// tabEdges
			// 
			this.tabEdges.Controls.Add(this.panelCorners);
			this.tabEdges.Controls.Add(this.uiGroupLabel9);
			this.tabEdges.Controls.Add(this.uiGroupLabel5);
			this.tabEdges.Controls.Add(this.uiGroupLabel4);
			this.tabEdges.Controls.Add(this.panelMargin);
			this.tabEdges.Controls.Add(this.panelBorderSample);
			this.tabEdges.Controls.Add(this.uiRightBorderColor);
			this.tabEdges.Controls.Add(this.uiRightBorderStyle);
			this.tabEdges.Controls.Add(this.uiBottomBorderWidth);
			this.tabEdges.Controls.Add(this.uiTopBorderWidth);
			this.tabEdges.Controls.Add(this.uiLeftBorderWidth);
			this.tabEdges.Controls.Add(this.uiRightBorderWidth);
			this.tabEdges.Controls.Add(this.uiBottomBorderColor);
			this.tabEdges.Controls.Add(this.uiLeftBorderColor);
			this.tabEdges.Controls.Add(this.uiTopBorderColor);
			this.tabEdges.Controls.Add(this.uiTopBorderStyle);
			this.tabEdges.Controls.Add(this.uiLeftBorderStyle);
			this.tabEdges.Controls.Add(this.uiBottomBorderStyle);
			this.tabEdges.Location = new System.Drawing.Point(4, 22);
			this.tabEdges.Name = "tabEdges";
			this.tabEdges.Size = new System.Drawing.Size(424, 342);
			this.tabEdges.TabIndex = 2;
			this.tabEdges.Text = "Edges";
			// 
			// panelCorners
			// 
			this.panelCorners.Controls.Add(this.panelCornerSample);
			this.panelCorners.Controls.Add(this.uiTopRight);
			this.panelCorners.Controls.Add(this.uiBottomLeft);
			this.panelCorners.Controls.Add(this.uiBottomRight);
			this.panelCorners.Controls.Add(this.uiTopLeft);
			this.panelCorners.Controls.Add(this.uiRadiusX);
			this.panelCorners.Controls.Add(this.uiRadiusY);
			this.panelCorners.Location = new System.Drawing.Point(272, 40);
			this.panelCorners.Name = "panelCorners";
			this.panelCorners.Size = new System.Drawing.Size(144, 144);
			this.panelCorners.TabIndex = 222;
			// 
			// panelCornerSample
			// 
			this.panelCornerSample.Location = new System.Drawing.Point(24, 24);
			this.panelCornerSample.Name = "panelCornerSample";
			this.panelCornerSample.Size = new System.Drawing.Size(96, 64);
			this.panelCornerSample.TabIndex = 209;
			this.panelCornerSample.Paint += new System.Windows.Forms.PaintEventHandler(this.panelCornerSample_Paint);
			// 
			// uiTopRight
			// 
			this.uiTopRight.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTopRight.Image = ((System.Drawing.Image)(resources.GetObject("uiTopRight.Image")));
			this.uiTopRight.LabelText = null;
			this.uiTopRight.LabelWidth = 0;
			this.uiTopRight.Location = new System.Drawing.Point(120, 0);
			this.uiTopRight.Name = "uiTopRight";
			this.uiTopRight.Pushed = false;
			this.uiTopRight.Size = new System.Drawing.Size(24, 23);
			this.uiTopRight.TabIndex = 208;
			this.uiTopRight.Text = "uiToggleButtonCtrl4";
			// 
			// uiBottomLeft
			// 
			this.uiBottomLeft.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBottomLeft.Image = ((System.Drawing.Image)(resources.GetObject("uiBottomLeft.Image")));
			this.uiBottomLeft.LabelText = null;
			this.uiBottomLeft.LabelWidth = 0;
			this.uiBottomLeft.Location = new System.Drawing.Point(0, 88);
			this.uiBottomLeft.Name = "uiBottomLeft";
			this.uiBottomLeft.Pushed = false;
			this.uiBottomLeft.Size = new System.Drawing.Size(24, 23);
			this.uiBottomLeft.TabIndex = 207;
			this.uiBottomLeft.Text = "uiToggleButtonCtrl3";
			// 
			// uiBottomRight
			// 
			this.uiBottomRight.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiBottomRight.Image = ((System.Drawing.Image)(resources.GetObject("uiBottomRight.Image")));
			this.uiBottomRight.LabelText = null;
			this.uiBottomRight.LabelWidth = 0;
			this.uiBottomRight.Location = new System.Drawing.Point(120, 88);
			this.uiBottomRight.Name = "uiBottomRight";
			this.uiBottomRight.Pushed = false;
			this.uiBottomRight.Size = new System.Drawing.Size(24, 23);
			this.uiBottomRight.TabIndex = 206;
			this.uiBottomRight.Text = "uiToggleButtonCtrl2";
			// 
			// uiTopLeft
			// 
			this.uiTopLeft.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiTopLeft.Image = ((System.Drawing.Image)(resources.GetObject("uiTopLeft.Image")));
			this.uiTopLeft.LabelText = null;
			this.uiTopLeft.LabelWidth = 0;
			this.uiTopLeft.Location = new System.Drawing.Point(0, 0);
			this.uiTopLeft.Name = "uiTopLeft";
			this.uiTopLeft.Pushed = false;
			this.uiTopLeft.Size = new System.Drawing.Size(24, 23);
			this.uiTopLeft.TabIndex = 205;
			this.uiTopLeft.Text = "uiToggleButtonCtrl1";
			// 
			// uiRadiusX
			// 
			this.uiRadiusX.DefaultValue = 0;
			this.uiRadiusX.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiRadiusX.LabelText = "X";
			this.uiRadiusX.LabelWidth = 15;
			this.uiRadiusX.Location = new System.Drawing.Point(8, 120);
			this.uiRadiusX.MaxValue = 10;
			this.uiRadiusX.MinValue = 0;
			this.uiRadiusX.Name = "uiRadiusX";
			this.uiRadiusX.Size = new System.Drawing.Size(64, 23);
			this.uiRadiusX.Step = 1;
			this.uiRadiusX.TabIndex = 204;
			this.uiRadiusX.Text = "0";
			this.uiRadiusX.Value = 0;
			// 
			// uiRadiusY
			// 
			this.uiRadiusY.DefaultValue = 0;
			this.uiRadiusY.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiRadiusY.LabelText = "Y";
			this.uiRadiusY.LabelWidth = 15;
			this.uiRadiusY.Location = new System.Drawing.Point(72, 120);
			this.uiRadiusY.MaxValue = 10;
			this.uiRadiusY.MinValue = 0;
			this.uiRadiusY.Name = "uiRadiusY";
			this.uiRadiusY.Size = new System.Drawing.Size(64, 23);
			this.uiRadiusY.Step = 1;
			this.uiRadiusY.TabIndex = 203;
			this.uiRadiusY.Text = "0";
			this.uiRadiusY.Value = 0;
			// 
			// uiGroupLabel9
			// 
			this.uiGroupLabel9.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel9.Location = new System.Drawing.Point(248, 16);
			this.uiGroupLabel9.Name = "uiGroupLabel9";
			this.uiGroupLabel9.Size = new System.Drawing.Size(168, 23);
			this.uiGroupLabel9.TabIndex = 221;
			this.uiGroupLabel9.Text = "Corners";
			// 
			// uiGroupLabel5
			// 
			this.uiGroupLabel5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel5.Location = new System.Drawing.Point(0, 192);
			this.uiGroupLabel5.Name = "uiGroupLabel5";
			this.uiGroupLabel5.Size = new System.Drawing.Size(416, 23);
			this.uiGroupLabel5.TabIndex = 18;
			this.uiGroupLabel5.Text = "Borders";
			// 
			// uiGroupLabel4
			// 
			this.uiGroupLabel4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel4.Location = new System.Drawing.Point(0, 16);
			this.uiGroupLabel4.Name = "uiGroupLabel4";
			this.uiGroupLabel4.Size = new System.Drawing.Size(232, 23);
			this.uiGroupLabel4.TabIndex = 17;
			this.uiGroupLabel4.Text = "Margins";
			// 
			// tabText
			// 
			this.tabText.Controls.Add(this.uiFormatCustomAlignment);
			this.tabText.Controls.Add(this.uiGroupLabel7);
			this.tabText.Controls.Add(this.uiGroupLabel6);
			this.tabText.Controls.Add(this.uiFontStrikeout);
			this.tabText.Controls.Add(this.uiFontItalic);
			this.tabText.Controls.Add(this.uiFontSize);
			this.tabText.Controls.Add(this.uiFontBold);
			this.tabText.Controls.Add(this.uiFontName);
			this.tabText.Controls.Add(this.uiFontCharset);
			this.tabText.Controls.Add(this.uiFontUnderline);
			this.tabText.Controls.Add(this.uiFormatCustom);
			this.tabText.Controls.Add(this.uiTrimStart);
			this.tabText.Controls.Add(this.uiTrimEnd);
			this.tabText.Controls.Add(this.uiTextTrimming);
			this.tabText.Controls.Add(this.uiTextNull);
			this.tabText.Controls.Add(this.uiFormatType);
			this.tabText.Controls.Add(this.uiTextAlignment);
			this.tabText.Controls.Add(this.uiTextFalse);
			this.tabText.Controls.Add(this.uiTextTrue);
			this.tabText.Controls.Add(this.uiWordWrap);
			this.tabText.Location = new System.Drawing.Point(4, 22);
			this.tabText.Name = "tabText";
			this.tabText.Size = new System.Drawing.Size(424, 342);
			this.tabText.TabIndex = 3;
			this.tabText.Text = "Text";
			// 
			// uiFormatCustomAlignment
			// 
			this.uiFormatCustomAlignment.DefaultValue = 0;
			this.uiFormatCustomAlignment.EditedProperty = DataDynamics.Shared.StyleProperties.None;
			this.uiFormatCustomAlignment.LabelText = "Format Alignment:";
			this.uiFormatCustomAlignment.LabelWidth = 95;
			this.uiFormatCustomAlignment.Location = new System.Drawing.Point(216, 232);
			this.uiFormatCustomAlignment.MaxValue = 256;
			this.uiFormatCustomAlignment.MinValue = -256;
			this.uiFormatCustomAlignment.Name = "uiFormatCustomAlignment";
			this.uiFormatCustomAlignment.Size = new System.Drawing.Size(168, 23);
			this.uiFormatCustomAlignment.Step = 1;
			this.uiFormatCustomAlignment.TabIndex = 14;
			this.uiFormatCustomAlignment.Text = "0";
			this.uiFormatCustomAlignment.Value = 0;
			// 
			// uiGroupLabel7
			// 
			this.uiGroupLabel7.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel7.Location = new System.Drawing.Point(0, 112);
			this.uiGroupLabel7.Name = "uiGroupLabel7";
			this.uiGroupLabel7.Size = new System.Drawing.Size(416, 23);
			this.uiGroupLabel7.TabIndex = 19;
			this.uiGroupLabel7.Text = "Text Format";
			// 
			// uiGroupLabel6
			// 
			this.uiGroupLabel6.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel6.Location = new System.Drawing.Point(0, 16);
			this.uiGroupLabel6.Name = "uiGroupLabel6";
			this.uiGroupLabel6.Size = new System.Drawing.Size(416, 23);
			this.uiGroupLabel6.TabIndex = 18;
			this.uiGroupLabel6.Text = "Font";
			// 
			// tabOther
			// 
			this.tabOther.Controls.Add(this.uiGroupLabel8);
			this.tabOther.Controls.Add(this.uiStyleName);
			this.tabOther.Controls.Add(this.uiBaseStyle);
			this.tabOther.Location = new System.Drawing.Point(4, 22);
			this.tabOther.Name = "tabOther";
			this.tabOther.Size = new System.Drawing.Size(424, 342);
			this.tabOther.TabIndex = 4;
			this.tabOther.Text = "Other";
			// 
			// uiGroupLabel8
			// 
			this.uiGroupLabel8.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.uiGroupLabel8.Location = new System.Drawing.Point(0, 16);
			this.uiGroupLabel8.Name = "uiGroupLabel8";
			this.uiGroupLabel8.Size = new System.Drawing.Size(416, 23);
			this.uiGroupLabel8.TabIndex = 20;
			this.uiGroupLabel8.Text = "Other Options";
			// 
			// tabAll
			// 
			this.tabAll.Location = new System.Drawing.Point(4, 22);
			this.tabAll.Name = "tabAll";
			this.tabAll.Size = new System.Drawing.Size(424, 342);
			this.tabAll.TabIndex = 5;
			this.tabAll.Text = "All";
			// 
			// UiStyleEditCtrl
			// 
			this.Controls.Add(this.uiTab);
			this.Name = "UiStyleEditCtrl";
			this.Size = new System.Drawing.Size(432, 368);
			this.panelMargin.ResumeLayout(false);
			this.uiTab.ResumeLayout(false);
			this.tabBackground.ResumeLayout(false);
			this.tabForeground.ResumeLayout(false);
			this.tabEdges.ResumeLayout(false);
			this.panelCorners.ResumeLayout(false);
			this.tabText.ResumeLayout(false);
			this.tabOther.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

        void InitializeSelf()
		{
			// Always opens on the first page, Background, whatever index the designer left
			// selected.
			uiTab.SelectedIndex = 0;

			// The designer gives every editor StyleProperties.None, and each pair of lines here
			// replaces it with the flag the editor edits. That flag is the value ApplyProperty
			// switches on, so an editor given a flag without a case there would report changes
			// that never reach the style.
			uiBackColor.EditedProperty = StyleProperties.BackColor;
			uiBackColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiBackStyle.EditedProperty = StyleProperties.BackFillStyle;
			uiBackStyle.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiHatchStyle.EditedProperty = StyleProperties.BackHatchStyle;
			uiHatchStyle.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiAlphaButton.EditedProperty = StyleProperties.BackAlphaLevel;
			uiAlphaButton.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiBackImage.EditedProperty = StyleProperties.BackImage;
			uiBackImage.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiColorBlending.EditedProperty = StyleProperties.BackColorBlending;
			uiColorBlending.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiBackImageAlignment.EditedProperty = StyleProperties.BackImageAlignment;
			uiBackImageAlignment.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiGradientStyle.EditedProperty = StyleProperties.BackGradientStyle;
			uiGradientStyle.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiGradientStartColor.EditedProperty = StyleProperties.BackGradientStartColor;
			uiGradientStartColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiGradientMiddleColor.EditedProperty = StyleProperties.BackGradientMiddleColor;
			uiGradientMiddleColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiGradientEndColor.EditedProperty = StyleProperties.BackGradientEndColor;
			uiGradientEndColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiForeColor.EditedProperty = StyleProperties.ForeColor;
			uiForeColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiForeImage.EditedProperty = StyleProperties.ForeImage;
			uiForeImage.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiForeImageAlign.EditedProperty = StyleProperties.ForeImageAlignment;
			uiForeImageAlign.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiMarginLeft.EditedProperty = StyleProperties.MarginLeftWidth;
			uiMarginLeft.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiMarginTop.EditedProperty = StyleProperties.MarginTopWidth;
			uiMarginTop.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiMarginRight.EditedProperty = StyleProperties.MarginRightWidth;
			uiMarginRight.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiMarginBottom.EditedProperty = StyleProperties.MarginBottomWidth;
			uiMarginBottom.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiLeftBorderStyle.EditedProperty = StyleProperties.BorderLeftStyle;
			uiLeftBorderStyle.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiLeftBorderColor.EditedProperty = StyleProperties.BorderLeftColor;
			uiLeftBorderColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiLeftBorderWidth.EditedProperty = StyleProperties.BorderLeftWidth;
			uiLeftBorderWidth.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTopBorderStyle.EditedProperty = StyleProperties.BorderTopStyle;
			uiTopBorderStyle.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTopBorderColor.EditedProperty = StyleProperties.BorderTopColor;
			uiTopBorderColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTopBorderWidth.EditedProperty = StyleProperties.BorderTopWidth;
			uiTopBorderWidth.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiRightBorderStyle.EditedProperty = StyleProperties.BorderRightStyle;
			uiRightBorderStyle.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiRightBorderColor.EditedProperty = StyleProperties.BorderRightColor;
			uiRightBorderColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiRightBorderWidth.EditedProperty = StyleProperties.BorderRightWidth;
			uiRightBorderWidth.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiBottomBorderStyle.EditedProperty = StyleProperties.BorderBottomStyle;
			uiBottomBorderStyle.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiBottomBorderColor.EditedProperty = StyleProperties.BorderBottomColor;
			uiBottomBorderColor.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiBottomBorderWidth.EditedProperty = StyleProperties.BorderBottomWidth;
			uiBottomBorderWidth.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			// All four corner toggles carry the same RoundedCorners flag. For that reason
			// ApplyProperty rebuilds the whole flag set from the four Pushed states rather than
			// looking at which toggle fired.
			uiTopLeft.EditedProperty = StyleProperties.RoundedCorners;
			uiTopLeft.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTopRight.EditedProperty = StyleProperties.RoundedCorners;
			uiTopRight.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiBottomLeft.EditedProperty = StyleProperties.RoundedCorners;
			uiBottomLeft.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiBottomRight.EditedProperty = StyleProperties.RoundedCorners;
			uiBottomRight.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiRadiusX.EditedProperty = StyleProperties.RadiusX;
			uiRadiusX.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiRadiusY.EditedProperty = StyleProperties.RadiusY;
			uiRadiusY.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			// Font and text-format editors use the same wiring, but ApplyProperty passes their
			// values on to ApplyPropertyValue as boxed objects.
			uiFontName.EditedProperty = StyleProperties.FontName;
			uiFontName.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiFontSize.EditedProperty = StyleProperties.FontSize;
			uiFontSize.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiFontCharset.EditedProperty = StyleProperties.FontGdiCharSet;
			uiFontCharset.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);
	
			uiFontBold.EditedProperty = StyleProperties.FontBold;
			uiFontBold.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);
			
			uiFontItalic.EditedProperty = StyleProperties.FontItalic;
			uiFontItalic.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);
			
			uiFontUnderline.EditedProperty = StyleProperties.FontUnderline;
			uiFontUnderline.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);
			
			uiFontStrikeout.EditedProperty = StyleProperties.FontStrikeout;
			uiFontStrikeout.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTextAlignment.EditedProperty = StyleProperties.FormatTextAlignment;
			uiTextAlignment.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiWordWrap.EditedProperty = StyleProperties.FormatWordWrap;
			uiWordWrap.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTextTrimming.EditedProperty = StyleProperties.FormatTextTrimming;
			uiTextTrimming.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTrimStart.EditedProperty = StyleProperties.FormatTrimStart;
			uiTrimStart.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTrimEnd.EditedProperty = StyleProperties.FormatTrimEnd;
			uiTrimEnd.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiFormatType.EditedProperty = StyleProperties.FormatType;
			uiFormatType.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiFormatCustom.EditedProperty = StyleProperties.FormatCustom;
			uiFormatCustom.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiFormatCustomAlignment.EditedProperty = StyleProperties.FormatAlignmentCustom;
			uiFormatCustomAlignment.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTextNull.EditedProperty = StyleProperties.FormatDbNull;
			uiTextNull.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);
	
			uiTextTrue.EditedProperty = StyleProperties.FormatTrueText;
			uiTextTrue.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			uiTextFalse.EditedProperty = StyleProperties.FormatFalseText;
			uiTextFalse.StylePropertyChanged += new UiStyleChangedEventHandler(OnCommand);

			// Name and base style bypass OnCommand. They raise their own events, whose handlers
			// call InitStyleName and InitBaseStyle.
			uiStyleName.ControlTextChanged += new EventHandler(OnStyleNameTextChanged);
			uiBaseStyle.BaseStyleChanged += new EventHandler(OnStyleBaseChanged);

			// The grid gives the All tab a full view of the style. Its value changes and
			// base-style resets are routed back into this control so the other tab pages stay in
			// step.
			m_pgSub = new ResettablePropertyGrid(null);
			m_pgSub.CommandsVisibleIfAvailable = true;
			m_pgSub.TabIndex = 0;
			m_pgSub.PropertyValueChanged += new PropertyValueChangedEventHandler(OnPropertyValueChanged);
			m_pgSub.BaseStyleReset += new EventHandler(OnResetBaseStyle);
			// Filling the page lets the grid occupy the whole All tab, which the designer leaves
			// empty.
			m_pgSub.Dock = DockStyle.Fill;
			tabAll.Controls.Add(m_pgSub);
			
			// Runs last, after every editor it may hide has been created and wired.
			InitHiddenProperties();
		}

		/// <summary>
		/// Hides editors whose flags are set in m_hiddenProperties. Only BackColorBlending is
		/// tested, so other flags have no effect here.
		/// </summary>
		void InitHiddenProperties()
		{
			// Mask test: true whenever the BackColorBlending bit is present, whatever other bits
			// are also set.
			if ((m_hiddenProperties & StyleProperties.BackColorBlending) == StyleProperties.BackColorBlending)
				uiColorBlending.Hide();
		}

		/// <summary>
		/// This property gets or sets the style properties hidden from editing.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public StyleProperties HiddenProperties
		{
			get {return m_hiddenProperties;}
			// Only stores the flags. Hiding is done by InitHiddenProperties, which this class
			// calls from the constructor.
			set {m_hiddenProperties = value;}
		}

		/// <summary>
		/// This property gets or sets the edited style map object.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UiStyle Style
		{
			get {return m_style;}
			set 
			{
				// Detaches from the previous style first, so that style's later changes stop
				// raising StylePropertyChanged here. Removal works because a new delegate for the
				// same instance and method compares equal to the one added.
				if (m_style != null)
					m_style.Changed -= new UiStyleChangedEventHandler(OnPropertyChanged);
				m_style = value;
				// Also runs for null, which gives every editor a null EditedStyle and clears the
				// grid. Changed is attached afterwards and only to a non-null style.
				InitStyle(m_style);
				if(m_style != null)
					m_style.Changed += new UiStyleChangedEventHandler(OnPropertyChanged);
			}
		}

		/// <summary>
		/// Event, which is fired when some style property of the edited style map object
		/// was changed or new style applied.
		/// </summary>
		public event UiStyleChangedEventHandler StylePropertyChanged
		{
			// Synchronized on an instance accessor locks on this object, so concurrent add and
			// remove calls cannot lose a handler while delegates are being combined.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {m_eStylePropertyChanged += value;}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {m_eStylePropertyChanged -= value;}
		}

		/// <summary>
		/// Protected and virtual so subclasses can intercept the event. The null check skips
		/// invocation when no handler is attached.
		/// </summary>
		protected virtual void OnStylePropertyChanged(UiStyleChangedEventArgs e)
		{
			if (m_eStylePropertyChanged != null)
				m_eStylePropertyChanged(this, e);
		}

		/// <summary>
		/// Pairs the current Style with the changed flags. It is called for edits made in this
		/// control (OnCommand) and for Changed notifications coming from the style itself.
		/// </summary>
		void FireStylePropertyChanged(StyleProperties changedProperties)
		{
			UiStyleChangedEventArgs e = 
				new UiStyleChangedEventArgs(Style, changedProperties);
			OnStylePropertyChanged(e);
		}

		/// <summary>
		/// Event, which is fired when some style property of the edited style map object
		/// was reset.
		/// </summary>
		public event UiStyleChangedEventHandler StylePropertyReset
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {m_eStylePropertyReset += value;}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {m_eStylePropertyReset -= value;}
		}

		/// <summary>
		/// Same pattern as OnStylePropertyChanged, for the reset event.
		/// </summary>
		protected virtual void OnStylePropertyReset(UiStyleChangedEventArgs e)
		{
			if (m_eStylePropertyReset != null)
				m_eStylePropertyReset(this, e);
		}

		void FireStylePropertyReset(StyleProperties resetProperties)
		{
			UiStyleChangedEventArgs e = 
				new UiStyleChangedEventArgs(Style, resetProperties);
			OnStylePropertyReset(e);
		}

		/// <summary>
		/// Event, which is fired when the base style of the edited style map object
		/// was changed or reset.
		/// </summary>
		public event UiStyleChangedEventHandler BaseStyleChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {m_eBaseStyleChanged += value;}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {m_eBaseStyleChanged -= value;}
		}

		protected virtual void OnBaseStyleChanged(UiStyleChangedEventArgs e)
		{
			if (m_eBaseStyleChanged != null)
				m_eBaseStyleChanged(this, e);
		}

		/// <summary>
		/// Passes StyleProperties.None because the base style has no flag of its own. Listeners
		/// recognise this case by the event that fired, not by the flags.
		/// </summary>
		void FireBaseStyleChanged()
		{
			UiStyleChangedEventArgs e = 
				new UiStyleChangedEventArgs(Style, StyleProperties.None);
			OnBaseStyleChanged(e);
		}

		/// <summary>
		/// Initializes to change common properties
		/// </summary>
		void InitStyle(UiStyle style)
		{
			// Each editor wired in InitializeSelf gets the same style object here, including the
			// name and base-style editors at the end of the list.
			uiBackColor.EditedStyle        = style;
			uiColorBlending.EditedStyle    = style;
			uiAlphaButton.EditedStyle      = style;
			uiBackStyle.EditedStyle        = style;
			uiHatchStyle.EditedStyle       = style;
			uiBackImageAlignment.EditedStyle = style;
			uiBackImage.EditedStyle        = style;
			uiGradientStyle.EditedStyle    = style;
            
			uiGradientStartColor.EditedStyle = style;
			uiGradientMiddleColor.EditedStyle = style;
			uiGradientEndColor.EditedStyle = style;
            
			uiForeColor.EditedStyle        = style;
			uiForeImageAlign.EditedStyle   = style;
			uiForeImage.EditedStyle        = style;
            
			uiMarginLeft.EditedStyle        = style;
			uiMarginTop.EditedStyle         = style;
			uiMarginRight.EditedStyle       = style;
			uiMarginBottom.EditedStyle      = style;
            
			uiLeftBorderStyle.EditedStyle   = style;
			uiLeftBorderColor.EditedStyle   = style;
			uiLeftBorderWidth.EditedStyle   = style;
			uiTopBorderStyle.EditedStyle    = style;
			uiTopBorderColor.EditedStyle    = style;
			uiTopBorderWidth.EditedStyle    = style;
			uiRightBorderStyle.EditedStyle  = style;
			uiRightBorderColor.EditedStyle  = style;
			uiRightBorderWidth.EditedStyle  = style;
			uiBottomBorderStyle.EditedStyle = style;
			uiBottomBorderColor.EditedStyle = style;
			uiBottomBorderWidth.EditedStyle = style;
            
			uiTopLeft.EditedStyle           = style;
			uiTopRight.EditedStyle          = style;
			uiBottomLeft.EditedStyle        = style;
			uiBottomRight.EditedStyle       = style;
			uiRadiusX.EditedStyle           = style;
			uiRadiusY.EditedStyle           = style;
            
			uiFontName.EditedStyle          = style;
			uiFontSize.EditedStyle          = style;
			uiFontCharset.EditedStyle       = style;
			uiFontBold.EditedStyle          = style;
			uiFontItalic.EditedStyle        = style;
			uiFontUnderline.EditedStyle     = style;
			uiFontStrikeout.EditedStyle     = style;
            
			uiTextAlignment.EditedStyle     = style;
			uiWordWrap.EditedStyle          = style;
			uiTextTrimming.EditedStyle      = style;
			uiTrimStart.EditedStyle         = style;
			uiTrimEnd.EditedStyle           = style;
			uiFormatType.EditedStyle        = style;
			uiFormatCustom.EditedStyle      = style;
			uiFormatCustomAlignment.EditedStyle = style;
			uiTextNull.EditedStyle          = style;
			uiTextTrue.EditedStyle          = style;
			uiTextFalse.EditedStyle         = style;
			
			uiStyleName.EditedStyle         = style;
			uiBaseStyle.EditedStyle         = style;
			
			// The grid edits the same object directly, and OnPropertyValueChanged then brings the
			// tab pages back in line.
			m_pgSub.SelectedObject = style;

			// Values are loaded only after every editor already has the style, so they are shown
			// against it.
			InitControls(style);

			// Invalidate(true) also repaints the children, so the margin, corner and border
			// previews redraw from the new style.
			Invalidate(true);
		}

		/// <summary>
		/// Copies the style's current values into the editors and does nothing for null. Besides
		/// InitStyle, it runs after any grid edit other than Name or BaseStyle, which
		/// resynchronises every page at once.
		/// </summary>
		void InitControls(UiStyle style)
		{
			if (style != null)
			{
				//
				// background
				//
				uiBackColor.SelectedColor = style.BackColor;
				// On each enum editor EnumType is set before EnumValue, so the editor knows its
				// enumeration (the designer leaves it null) before it receives the integer value.
				uiBackStyle.EnumType = typeof(FillStyle);
				uiBackStyle.EnumValue = (int) style.BackOptions.Style;
				uiHatchStyle.EnumType = typeof(HatchStyle);
				uiHatchStyle.EnumValue = (int) style.BackOptions.HatchStyle;
				uiAlphaButton.AlphaLevel = style.BackOptions.AlphaLevel;
				uiBackImage.Image = style.BackOptions.Image;
				uiColorBlending.EnumType = typeof(ColorBlending);
				uiColorBlending.EnumValue = (int) style.BackOptions.ColorBlending;
				uiBackImageAlignment.EnumType = typeof(ImageAlignment);
				uiBackImageAlignment.EnumValue = (int) style.BackOptions.ImageAlignment;
				
				uiGradientStyle.EnumType = typeof(GradientStyle);
				uiGradientStyle.EnumValue = (int) style.BackOptions.GradientOptions.Style;
				uiGradientStartColor.SelectedColor = style.BackOptions.GradientOptions.StartColor;
				uiGradientMiddleColor.SelectedColor = style.BackOptions.GradientOptions.MiddleColor;
				uiGradientEndColor.SelectedColor = style.BackOptions.GradientOptions.EndColor;

				//
				// foreground
				//
				uiForeColor.SelectedColor = style.ForeColor;
				uiForeImage.Image = style.Image;
				uiForeImageAlign.EnumType = typeof(ImageAlignment);
				uiForeImageAlign.EnumValue = (int) style.ImageAlignment;
				
				//
				// borders
				//
				uiMarginLeft.Value = style.MarginLeft.Width;
				// Margin widths go into UpDown editors that the designer limits to 0..999.
				uiMarginTop.Value = style.MarginTop.Width;
				uiMarginRight.Value = style.MarginRight.Width;
				uiMarginBottom.Value = style.MarginBottom.Width;
				
				uiLeftBorderStyle.EnumType = typeof(BorderStyle);
				uiLeftBorderStyle.EnumValue = (int) style.BorderLeft.Style;
				uiLeftBorderColor.SelectedColor = style.BorderLeft.Color;
				uiLeftBorderWidth.Value = style.BorderLeft.Width;
				
				uiTopBorderStyle.EnumType = typeof(BorderStyle);
				uiTopBorderStyle.EnumValue = (int) style.BorderTop.Style;
				uiTopBorderColor.SelectedColor = style.BorderTop.Color;
				uiTopBorderWidth.Value = style.BorderTop.Width;
				
				uiRightBorderStyle.EnumType = typeof(BorderStyle);
				uiRightBorderStyle.EnumValue = (int) style.BorderRight.Style;
				uiRightBorderColor.SelectedColor = style.BorderRight.Color;
				uiRightBorderWidth.Value = style.BorderRight.Width;
				
				uiBottomBorderStyle.EnumType = typeof(BorderStyle);
				uiBottomBorderStyle.EnumValue = (int) style.BorderBottom.Style;
				uiBottomBorderColor.SelectedColor = style.BorderBottom.Color;
				uiBottomBorderWidth.Value = style.BorderBottom.Width;
				
				// Each toggle is pushed only when its bit is set. For example, RoundedCorners =
				// TopLeft | BottomRight pushes uiTopLeft and uiBottomRight and releases the other
				// two.
				uiTopLeft.Pushed    = (style.Corners.RoundedCorners & RoundedCornerFlags.TopLeft)     != 0;
				uiTopRight.Pushed   = (style.Corners.RoundedCorners & RoundedCornerFlags.TopRight)    != 0;
				uiBottomLeft.Pushed = (style.Corners.RoundedCorners & RoundedCornerFlags.BottomLeft)  != 0;
				uiBottomRight.Pushed= (style.Corners.RoundedCorners & RoundedCornerFlags.BottomRight) != 0;
				uiRadiusX.Value = style.Corners.RadiusX;
				uiRadiusY.Value = style.Corners.RadiusY;
				
				//
				// text
				//
				uiFontName.EditedProperty = StyleProperties.FontName;
				uiFontName.FontFamily = style.FontData.Name;
				// The size editor's designer range is 0..9999.
				uiFontSize.Value = style.FontData.SizeInPoints;
				uiFontCharset.EnumValue = style.FontData.GdiCharSet;
				uiFontBold.Pushed = style.FontData.Bold;
				uiFontItalic.Pushed = style.FontData.Italic;
				uiFontUnderline.Pushed      = style.FontData.Underline;
				uiFontStrikeout.Pushed = style.FontData.Strikeout;
				
				uiTextAlignment.EnumType = typeof(Alignment);
				uiTextAlignment.EnumValue = (int) style.TextFormat.TextAlignment;
				
				// The two-state enum becomes a toggle: only WordWrapping.Enabled shows as pushed.
				// ApplyPropertyValue maps it back the same way.
				uiWordWrap.Pushed = (style.TextFormat.WordWrap == WordWrapping.Enabled);
				
				uiTextTrimming.EnumType = typeof(StringTrimming);
				uiTextTrimming.EnumValue = (int) style.TextFormat.TextTrimming;
				
				// Trim toggles use the same rule as word wrap: pushed only for
				// TextTrimming.Enabled.
				uiTrimStart.Pushed = (style.TextFormat.TrimStart == TextTrimming.Enabled);
				uiTrimEnd.Pushed = (style.TextFormat.TrimEnd == TextTrimming.Enabled);
				
				uiFormatType.EnumType = typeof(FormatType);
				uiFormatType.EnumValue = (int) style.TextFormat.Type;
				uiFormatCustom.Text = style.TextFormat.CustomFormat;
				uiFormatCustomAlignment.Value = style.TextFormat.CustomFormatAlignment;
				
				uiTextNull.Text = style.TextFormat.NullText;
				uiTextTrue.Text = style.TextFormat.TrueText;
				uiTextFalse.Text = style.TextFormat.FalseText;

				//
				// other
				//
				uiStyleName.Text = style.Name;
				// The base-style picker lists the styles of the style's manager, or gets null when
				// the style belongs to none.
				uiBaseStyle.Styles = style.StyleManager != null ? style.StyleManager.Styles : null;
				uiBaseStyle.BaseStyle = style.BaseStyle;
			}
		}

		/// <summary>
		/// Ignores empty text and text equal to the current name, so echoing the style's own name
		/// back into the box does not rename it. A DDException thrown while renaming is shown in a
		/// message box instead of propagating.
		/// </summary>
		void OnStyleNameTextChanged(object sender, EventArgs e)
		{
			if (uiStyleName.Text != null && uiStyleName.Text.Length > 0
				&& m_style.Name != uiStyleName.Text)
			{
					try
					{
						InitStyleName(m_style, uiStyleName.Text);
					}
					catch (DDException ex)
					{
						MessageBox.Show(ex.Message);
					}
			}
		}

		/// <summary>
		/// Writes the picked base style into the edited style before notifying, so BaseStyleChanged
		/// handlers see the new value.
		/// </summary>
		void OnStyleBaseChanged(object sender, EventArgs e)
		{
			InitBaseStyle(m_style, uiBaseStyle.BaseStyle);
			FireBaseStyleChanged();
		}

		/// <summary>
		/// Handler for the edited style's own Changed event; it forwards the flags unchanged.
		/// </summary>
		void OnPropertyChanged(object sender, UiStyleChangedEventArgs e)
		{
			FireStylePropertyChanged(e.ChangedProperties);	
		}

		/// <summary>
		/// Handles edits from the tab-page editors. The style is updated first, so
		/// StylePropertyChanged handlers read the new value.
		/// </summary>
		void OnCommand(object sender, UiStyleChangedEventArgs e)
		{
			ApplyProperty(e.ChangedProperties);	
			FireStylePropertyChanged(e.ChangedProperties);
		}

		/// <summary>
		/// Handles a base-style reset from the grid. It only raises the event and does not call
		/// InitBaseStyle.
		/// </summary>
		void OnResetBaseStyle(object sender, EventArgs e)
		{
			FireBaseStyleChanged();	
		}

		/// <summary>
		/// Identifies the grid edit by display name and declaring type. A Name change is mirrored
		/// into the name box, a BaseStyle change is applied and announced, and any other edit
		/// reloads all editors from the style.
		/// </summary>
		void OnPropertyValueChanged(object s, PropertyValueChangedEventArgs e)
		{
			System.ComponentModel.PropertyDescriptor d = e.ChangedItem.PropertyDescriptor;
			if (d.DisplayName == "Name" && d.ComponentType == typeof(UiStyle) )
			{
				string name = e.ChangedItem.Value as string;
				// A null name becomes an empty string in the box, and OnStyleNameTextChanged never
				// writes an empty name back.
				if (name != null)
					uiStyleName.Text = name;
				else
					uiStyleName.Text = "";
			}
			else if (d.DisplayName == "BaseStyle" && d.ComponentType == typeof(UiStyle) )
			{
				// The as cast yields null for a cleared value, and InitBaseStyle stores that null
				// as the base style.
				UiStyle newBaseStyle = e.ChangedItem.Value as UiStyle;
				InitBaseStyle(m_style, newBaseStyle);
				FireBaseStyleChanged();	
			}
			else
			{
				// For example, changing the font size in the grid updates uiFontSize through this
				// reload.
				InitControls(m_style);
			}
		}

		/// <summary>
		/// Writes the value of the one editor matching prop into m_style and expects m_style to be
		/// set. prop is compared with single flags, so a combination of flags matches no case and
		/// nothing is written.
		/// </summary>
		void ApplyProperty(StyleProperties prop)
		{
			switch(prop)
			{
				case StyleProperties.BackColor:
					m_style.BackColor = uiBackColor.SelectedColor; break;
				case StyleProperties.BackColorBlending:
					m_style.BackOptions.ColorBlending = (ColorBlending)uiColorBlending.EnumValue; break;
				case StyleProperties.BackAlphaLevel:
					m_style.BackOptions.AlphaLevel = uiAlphaButton.AlphaLevel; break;
				case StyleProperties.BackFillStyle:
					m_style.BackOptions.Style = (FillStyle)uiBackStyle.EnumValue; break;
				case StyleProperties.BackImage:
					m_style.BackOptions.Image = uiBackImage.Image; break;
				case StyleProperties.BackImageAlignment:
					m_style.BackOptions.ImageAlignment = (ImageAlignment)uiBackImageAlignment.EnumValue; break;
				case StyleProperties.BackHatchStyle:
					m_style.BackOptions.HatchStyle = (HatchStyle)uiHatchStyle.EnumValue; break;
				case StyleProperties.BackGradientStyle:
					m_style.BackOptions.GradientOptions.Style = (GradientStyle)uiGradientStyle.EnumValue; break;
				case StyleProperties.BackGradientStartColor:
					m_style.BackOptions.GradientOptions.StartColor = uiGradientStartColor.SelectedColor; break;
				case StyleProperties.BackGradientMiddleColor:
					m_style.BackOptions.GradientOptions.MiddleColor = uiGradientMiddleColor.SelectedColor; break;
				case StyleProperties.BackGradientEndColor:
					m_style.BackOptions.GradientOptions.EndColor = uiGradientEndColor.SelectedColor; break;
				
				case StyleProperties.ForeColor:
					m_style.ForeColor = uiForeColor.SelectedColor; break;
				case StyleProperties.ForeImage:
					m_style.Image = uiForeImage.Image; break;
				case StyleProperties.ForeImageAlignment:
					m_style.ImageAlignment = (ImageAlignment)uiForeImageAlign.EnumValue; break;

				case StyleProperties.MarginLeftWidth:
					// The cast truncates the UpDown's double toward zero, so 12.7 becomes 12. The
					// 0..999 range fits in a short.
					m_style.MarginLeft.Width = (short) uiMarginLeft.Value; break;
				case StyleProperties.MarginTopWidth:
					m_style.MarginTop.Width = (short) uiMarginTop.Value; break;
				case StyleProperties.MarginRightWidth:
					m_style.MarginRight.Width = (short) uiMarginRight.Value; break;
				case StyleProperties.MarginBottomWidth:
					m_style.MarginBottom.Width = (short) uiMarginBottom.Value; break;
				case StyleProperties.BorderLeftStyle:
					m_style.BorderLeft.Style = (BorderStyle) uiLeftBorderStyle.EnumValue; break;
				case StyleProperties.BorderLeftColor:
					m_style.BorderLeft.Color = uiLeftBorderColor.SelectedColor; break;
				case StyleProperties.BorderLeftWidth:
					m_style.BorderLeft.Width = (short) uiLeftBorderWidth.Value; break;

				case StyleProperties.BorderTopStyle:
					m_style.BorderTop.Style = (BorderStyle) uiTopBorderStyle.EnumValue; break;
				case StyleProperties.BorderTopColor:
					m_style.BorderTop.Color = uiTopBorderColor.SelectedColor; break;
				case StyleProperties.BorderTopWidth:
					m_style.BorderTop.Width = (short) uiTopBorderWidth.Value; break;

				case StyleProperties.BorderRightStyle:
					m_style.BorderRight.Style = (BorderStyle) uiRightBorderStyle.EnumValue; break;
				case StyleProperties.BorderRightColor:
					m_style.BorderRight.Color = uiRightBorderColor.SelectedColor; break;
				case StyleProperties.BorderRightWidth:
					m_style.BorderRight.Width = (short) uiRightBorderWidth.Value; break;

				case StyleProperties.BorderBottomStyle:
					m_style.BorderBottom.Style = (BorderStyle) uiBottomBorderStyle.EnumValue; break;
				case StyleProperties.BorderBottomColor:
					m_style.BorderBottom.Color = uiBottomBorderColor.SelectedColor; break;
				case StyleProperties.BorderBottomWidth:
					m_style.BorderBottom.Width = (short) uiBottomBorderWidth.Value; break;

				case StyleProperties.RadiusX:
					m_style.Corners.RadiusX = (short) uiRadiusX.Value; break;
				case StyleProperties.RadiusY:
					m_style.Corners.RadiusY = (short) uiRadiusY.Value; break;

				case StyleProperties.FontName:
					// Font and format values from here down go out boxed. ApplyPropertyValue
					// unboxes them by exact type, so each editor's value type must match its case
					// there.
					ApplyPropertyValue(m_style, prop, uiFontName.FontFamily); break;
				case StyleProperties.FontGdiCharSet:
					ApplyPropertyValue(m_style, prop, uiFontCharset.EnumValue); break;
				case StyleProperties.FontSize:
					ApplyPropertyValue(m_style, prop, uiFontSize.Value); break;
				case StyleProperties.FontBold:
					ApplyPropertyValue(m_style, prop, uiFontBold.Pushed); break;
				case StyleProperties.FontItalic:
					ApplyPropertyValue(m_style, prop, uiFontItalic.Pushed); break;
				case StyleProperties.FontUnderline:
					ApplyPropertyValue(m_style, prop, uiFontUnderline.Pushed); break;
				case StyleProperties.FontStrikeout:
					ApplyPropertyValue(m_style, prop, uiFontStrikeout.Pushed); break;
 
				case StyleProperties.FormatTextAlignment:
					ApplyPropertyValue(m_style, prop, uiTextAlignment.EnumValue); break;
				case StyleProperties.FormatWordWrap:
					ApplyPropertyValue(m_style, prop, uiWordWrap.Pushed); break;
				case StyleProperties.FormatTextTrimming:
					ApplyPropertyValue(m_style, prop, uiTextTrimming.EnumValue); break;
				case StyleProperties.FormatTrimStart:
					ApplyPropertyValue(m_style, prop, uiTrimStart.Pushed); break;
				case StyleProperties.FormatTrimEnd:
					ApplyPropertyValue(m_style, prop, uiTrimEnd.Pushed); break;
				case StyleProperties.FormatType:
					ApplyPropertyValue(m_style, prop, uiFormatType.EnumValue); break;
				case StyleProperties.FormatCustom:
					ApplyPropertyValue(m_style, prop, uiFormatCustom.Text); break;
				case StyleProperties.FormatAlignmentCustom:
					ApplyPropertyValue(m_style, prop, uiFormatCustomAlignment.Value); break;
				case StyleProperties.FormatDbNull:
					ApplyPropertyValue(m_style, prop, uiTextNull.Text); break;
				case StyleProperties.FormatTrueText:
					ApplyPropertyValue(m_style, prop, uiTextTrue.Text); break;
				case StyleProperties.FormatFalseText:
					ApplyPropertyValue(m_style, prop, uiTextFalse.Text); break;
				// Rebuilt from all four toggles. For example, with only uiTopRight and
				// uiBottomLeft pushed, rf becomes TopRight | BottomLeft, whichever toggle raised
				// the event.
				case StyleProperties.RoundedCorners:
					RoundedCornerFlags rf = RoundedCornerFlags.None;
					if (uiTopLeft.Pushed) rf |= RoundedCornerFlags.TopLeft;
					if (uiTopRight.Pushed) rf |= RoundedCornerFlags.TopRight;
					if (uiBottomLeft.Pushed) rf |= RoundedCornerFlags.BottomLeft;
					if (uiBottomRight.Pushed) rf |= RoundedCornerFlags.BottomRight;
					m_style.Corners.RoundedCorners = rf;
					break;
			}
		}

		/// <summary>
		/// Unboxes newValue to the type each case expects: string for names and texts, int for
		/// EnumValue, double for UpDown values and bool for toggles. Unboxing needs the exact boxed
		/// type, so a boxed float for FontSize would throw InvalidCastException. A prop with no
		/// case is ignored.
		/// </summary>
		void ApplyPropertyValue(UiStyle style, StyleProperties prop, object newValue)
		{
			switch (prop)
			{
				case StyleProperties.FontName:
					style.FontData.Name = (string)newValue;
					break;
				case StyleProperties.FontGdiCharSet:
					// Unboxes to int first and then narrows. C# conversions are unchecked by
					// default, so a value of 256 would wrap to 0.
					style.FontData.GdiCharSet = (byte)((int)(newValue));
					break;
				case StyleProperties.FontSize:
					// The UpDown keeps sizes as double, and they are narrowed to float here; for
					// example, 10.5 stays 10.5.
					style.FontData.SizeInPoints = (float)((double)newValue);
					break;
				case StyleProperties.FontBold:
					style.FontData.Bold = (bool) newValue;
					break;
				case StyleProperties.FontItalic:
					style.FontData.Italic = (bool) newValue;
					break;
				case StyleProperties.FontUnderline:
					style.FontData.Underline = (bool) newValue;
					break;
				case StyleProperties.FontStrikeout:
					style.FontData.Strikeout = (bool) newValue;
					break;

				case StyleProperties.FormatTextAlignment:
					style.TextFormat.TextAlignment = (Alignment)((int)newValue);
					break;
				case StyleProperties.FormatWordWrap:
					// A pushed toggle maps to Enabled and a released one to Disabled, the inverse
					// of the test in InitControls.
					style.TextFormat.WordWrap = (bool) newValue ? WordWrapping.Enabled : WordWrapping.Disabled;
					break;
				case StyleProperties.FormatTextTrimming:
					style.TextFormat.TextTrimming = (StringTrimming)((int)newValue);
					break;
				case StyleProperties.FormatTrimStart:
					style.TextFormat.TrimStart = (bool) newValue ? TextTrimming.Enabled : TextTrimming.Disabled;
					break;
				case StyleProperties.FormatTrimEnd:
					style.TextFormat.TrimEnd = (bool) newValue ? TextTrimming.Enabled : TextTrimming.Disabled;
					break;
				case StyleProperties.FormatType:
					style.TextFormat.Type = (FormatType)((int)newValue);
					break;
				case StyleProperties.FormatCustom:
					style.TextFormat.CustomFormat = (string)newValue;
					break;
				case StyleProperties.FormatAlignmentCustom:
					// The designer range of −256..256 fits in a short; any fractional part is
					// dropped.
					style.TextFormat.CustomFormatAlignment = (short)((double)newValue);
					break;
				case StyleProperties.FormatDbNull:
					style.TextFormat.NullText = (string)newValue;
					break;
				case StyleProperties.FormatTrueText:
					style.TextFormat.TrueText = (string)newValue;
					break;
				case StyleProperties.FormatFalseText:
					style.TextFormat.FalseText = (string)newValue;
					break;
			}
		}

		/// <summary>
		/// Skips a null style or name. The setter may throw DDException, which
		/// OnStyleNameTextChanged catches.
		/// </summary>
		void InitStyleName(UiStyle style, string newName)
		{
			if (style != null && newName != null)
			{
				style.Name = newName;
			}
		}

		/// <summary>
		/// Only a null target is skipped; a null newBaseStyle is stored as it is.
		/// </summary>
		void InitBaseStyle(UiStyle style, UiStyle newBaseStyle)
		{
			if (style != null)
				style.BaseStyle = newBaseStyle;
		}

		/// <summary>
		/// Draws the margin preview: a framed grey box with a white content area shrunk by the
		/// style's four margins, each capped so the content never disappears.
		/// </summary>
		void OnPanelMarginPaint(object sender, PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			// These locals hide the control's BackColor property inside this method, so the
			// preview always uses system colours.
			Color BackColor        = SystemColors.Control;
			Color BorderColor      = SystemColors.ControlDark;
			Color ContentColor		= Color.White;
			
			Rectangle rect = panelMarginSample.ClientRectangle;
			
			Brush bc = new SolidBrush(BackColor);
			g.FillRectangle(bc, rect);
			bc.Dispose();
			
			// Shrinks the box by one pixel on each side so the 2-pixel frame is drawn inside the
			// panel.
			rect.Inflate(-1, -1);
			Pen p = new Pen(BorderColor, 2.0f);
			g.DrawRectangle(p, rect);
			p.Dispose();
			
			if (m_style != null)
			{
				// With the designer size of 96x82, rect is 94x80, so w = 43 and h = 36. The caps
				// keep left plus right at most 86 px inside a 92 px interior.
				int w = rect.Width/2 - 4;
				int h = rect.Height/2 - 4;

				int ml = m_style.MarginLeft.Width;
				if(ml > w)
					ml = w;
				int mr = m_style.MarginRight.Width;
				if(mr > w)
					mr = w;
				int mt = m_style.MarginTop.Width;
				if(mt > h)
					mt = h;
				int mb = m_style.MarginBottom.Width;
				if(mb > h)
					mb = h;

				Rectangle r = rect;
				r.Inflate(-1, -1);

				// Example: margins left 10, top 50, right 5, bottom 0. Top is capped to 36, and r
				// (2,2,92,78) becomes (12,38,77,42).
				r.X += ml; r.Width -= ml;
				r.Y += mt; r.Height -= mt;
				r.Width -= mr;
				r.Height -= mb;
							
				bc = new SolidBrush(ContentColor);
				g.FillRectangle(bc, r);
				bc.Dispose();
			}
		}

		/// <summary>
		/// Draws the corner preview: a white region with the style's corner rounding on a grey
		/// background.
		/// </summary>
		void panelCornerSample_Paint(object sender, PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			Color BackColor        = SystemColors.Control;
			Color BorderColor      = SystemColors.ControlDark;
			Color ContentColor		= Color.White;
			
			Rectangle rect = panelCornerSample.ClientRectangle;
			
			Brush bc = new SolidBrush(BackColor);
			g.FillRectangle(bc, rect);
			bc.Dispose();
			if (m_style != null)
			{
				rect.Inflate(-1, -1);
				Pen p = new Pen(BorderColor, 1.0f);

				// A temporary style carrying only the corner settings is handed to
				// Drawing.CreateRoundedRegion, so only the radii and flags shape the region.
				UiStyle r = new UiStyle();
				r.Corners.RadiusX = m_style.Corners.RadiusX;
				r.Corners.RadiusY = m_style.Corners.RadiusY;
				r.Corners.RoundedCorners = m_style.Corners.RoundedCorners;

				Region region = Drawing.CreateRoundedRegion(rect, r);
				bc = new SolidBrush(ContentColor);
				g.FillRegion(bc, region);
				bc.Dispose();
			
				p.Dispose();
				
				// The temporary style is disposed once the region has been built from it.
				r.Dispose();
			}
		}

		/// <summary>
		/// Draws the border preview. With a style set, Drawing.DrawBorders paints that style's
		/// borders over the grey background; without one, a plain 2-pixel frame stands in.
		/// </summary>
		void OnBorderSamplePaint(object sender, PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			Color BackColor        = SystemColors.Control;
			Color BorderColor      = SystemColors.ControlDark;

			Rectangle rect = panelBorderSample.ClientRectangle;
			Brush bc = new SolidBrush(BackColor);
			g.FillRectangle(bc, rect);
			bc.Dispose();
			
			if (m_style != null)
			{
				// DrawBorders is an instance method here, whereas CreateRoundedRegion above is
				// called on the type itself.
				Drawing d = new Drawing();
				d.DrawBorders(g, m_style, rect);
			}
			else
			{
				// Same frame as the margin preview: shrink by one pixel so the 2-pixel pen stays
				// inside the panel.
				rect.Inflate(-1, -1);
				Pen p = new Pen(BorderColor, 2.0f);
				g.DrawRectangle(p, rect);
				p.Dispose();
			}
		}
	}
}
