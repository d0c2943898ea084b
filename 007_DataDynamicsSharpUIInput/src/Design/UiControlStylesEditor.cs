/*
 * A design-time dialog that edits a UiControlBase's styles in a PropertyGrid while showing a copy
 * of the control as a live preview. The constructor builds that copy by reflection and fills the
 * style combo from the control's ControlStyles. Choosing a style or one of four draw-state radio
 * buttons loads the matching UiStyle into the grid and pushes resolved styles into the preview's
 * own styles. Grid edits change the original control's style objects and raise one of two dirty
 * flags, which callers read through IsDirty. The flat-style combo writes straight to the original
 * control.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using System.Resources;
using DataDynamics.Shared;
using System.Drawing.Design;
using System.ComponentModel.Design;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input.Design
{
	public class UiControlStylesEditor : Form
	{
		#region Fields
		private GroupBox		gboControlStyles	= null;
		private UiLabel			lblControlStyle		= null;
		private GroupBox		gboControlPreview	= null;
		private UiComboBox		cmbControlStyles		= null;
		private UiRadioButton	rbtNormal			= null;
		private UiRadioButton	rbtHot				= null;
		private UiRadioButton	rbtDisabled			= null;
		private UiRadioButton	rbtFocused			= null;
		private UiCheckBox		chbStyleManager		= null;
		private UiCheckBox		chkUseInherited		= null;
		private Panel			panel1				= null;
		private UiButton		button1				= null;
		private PropertyGrid	propertyGrid1		= null;
		private UiLabel			uiLabel2            = null;
		private UiComboBox		cmbFlatStyle		= null;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// PREVIEW CONTROL
		/// </summary>
		private UiControlBase previewControl = null;

		/// <summary>
		/// ORIGINAL CONTROL
		/// </summary>
		private UiControlBase currentControl = null;
		UiControlStylesBase controlStyles = null;
		bool dirty = false;
		bool styleManagerDirty = false;
		bool overrideInherited = true;

		#endregion

		#region Constructor
		public UiControlStylesEditor(UiControlBase control)
		{
			// FormHelper.EvaluationShown is forced true while the child controls are created, and
			// the saved value is restored on the constructor's last line.
			bool restoreValue=FormHelper.EvaluationShown;
			FormHelper.EvaluationShown=true;

			InitializeComponent();
			// This is wired before DataSource is assigned, so the SelectedIndexChanged raised by
			// binding reaches the handler while previewControl is still null, and the handler
			// returns early.
			this.cmbFlatStyle.SelectedIndexChanged += new EventHandler(this.cmbFlatStyle_SelectedIndexChanged);
			currentControl=control;
			// GetSelectedStyle reads currentControl.StyleManager whenever this box is checked, so
			// the box is only usable when a StyleManager exists.
			this.chbStyleManager.Enabled=(control.StyleManager != null);
			this.Text += " : " + control.ToString();
			this.cmbFlatStyle.DataSource = Enum.GetNames(typeof(UiFlatStyle));

			// Throws InvalidCastException if the control does not implement IStyleDesigner; the
			// ControlStyles setter repopulates cmbControlStyles.
			IStyleDesigner sd = (IStyleDesigner)control;
			this.ControlStyles = sd.ControlStyles;

			// The preview must exist before the two selections below, because their handlers write
			// to previewControl.
			CreatePreview(control);
			
			this.cmbFlatStyle.SelectedIndex=(int)control.FlatStyle;
			if(this.cmbControlStyles.Items.Count > 0)
			{
				// Raises cmbControlStyles_SelectedIndexChanged, which enables the state buttons
				// and loads the Normal style into the grid.
				this.cmbControlStyles.SelectedIndex=0;
			}
			
			FormHelper.EvaluationShown=restoreValue;
		}
		#endregion 

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof(UiControlStylesEditor));
			this.gboControlStyles = new System.Windows.Forms.GroupBox();
			this.chbStyleManager = new UiCheckBox();
			this.lblControlStyle = new UiLabel();
			this.rbtDisabled = new UiRadioButton();
			this.rbtFocused = new UiRadioButton();
			this.rbtHot = new UiRadioButton();
			this.rbtNormal = new UiRadioButton();
			this.cmbControlStyles = new UiComboBox();
			this.chkUseInherited = new UiCheckBox();
			this.gboControlPreview = new System.Windows.Forms.GroupBox();
			this.panel1 = new System.Windows.Forms.Panel();
			this.button1 = new UiButton();
			this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
			this.uiLabel2 = new UiLabel();
			this.cmbFlatStyle = new UiComboBox();
			this.gboControlStyles.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.chbStyleManager)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.lblControlStyle)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.rbtDisabled)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.rbtFocused)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.rbtHot)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.rbtNormal)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cmbControlStyles)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkUseInherited)).BeginInit();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.button1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uiLabel2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cmbFlatStyle)).BeginInit();
			this.SuspendLayout();
			// 
			// gboControlStyles
			// 
			this.gboControlStyles.Controls.AddRange(new System.Windows.Forms.Control[] {
																							this.chbStyleManager,
																							this.lblControlStyle,
																							this.rbtDisabled,
																							this.rbtFocused,
																							this.rbtHot,
																							this.rbtNormal,
																							this.cmbControlStyles,
																							this.chkUseInherited});
			this.gboControlStyles.Location = new System.Drawing.Point(8, 40);
			this.gboControlStyles.Name = "groupBox1";
			this.gboControlStyles.Size = new System.Drawing.Size(256, 128);
			this.gboControlStyles.TabIndex = 11;
			this.gboControlStyles.TabStop = false;
			this.gboControlStyles.Text = "Style selection";
			// 
			// chbStyleManager
			// 
			this.chbStyleManager.Location = new System.Drawing.Point(24, 104);
			this.chbStyleManager.Name = "chbStyleManager";
			this.chbStyleManager.Size = new System.Drawing.Size(180, 16);
			this.chbStyleManager.TabIndex = 8;
			this.chbStyleManager.Text = "&Edit Style Manager styles";
			this.chbStyleManager.CheckedChanged += new EventHandler(this.chbStyleManager_CheckedChanged);
			// 
			// lblControlStyle
			// 
			this.lblControlStyle.Location = new System.Drawing.Point(8, 24);
			this.lblControlStyle.Name = "uiLabel1";
			this.lblControlStyle.Size = new System.Drawing.Size(84, 16);
			this.lblControlStyle.TabIndex = 2;
			this.lblControlStyle.Text = "&Control style:";
			// 
			// rbtDisabled
			// 
			this.rbtDisabled.Location = new System.Drawing.Point(132, 72);
			this.rbtDisabled.Name = "rbtDisabled";
			this.rbtDisabled.Size = new System.Drawing.Size(92, 20);
			this.rbtDisabled.TabIndex = 7;
			this.rbtDisabled.TabStop = false;
			this.rbtDisabled.Text = "&Disabled";
			this.rbtDisabled.Click += new EventHandler(this.rbtNormal_Click);
			// 
			// rbtFocused
			// 
			this.rbtFocused.Location = new System.Drawing.Point(24, 72);
			this.rbtFocused.Name = "rbtFocused";
			this.rbtFocused.Size = new System.Drawing.Size(92, 20);
			this.rbtFocused.TabIndex = 6;
			this.rbtFocused.TabStop = false;
			this.rbtFocused.Text = "&Focused";
			this.rbtFocused.Click += new EventHandler(this.rbtNormal_Click);
			// 
			// rbtHot
			// 
			this.rbtHot.Location = new System.Drawing.Point(132, 48);
			this.rbtHot.Name = "rbtHot";
			this.rbtHot.Size = new System.Drawing.Size(92, 20);
			this.rbtHot.TabIndex = 5;
			this.rbtHot.TabStop = false;
			this.rbtHot.Text = "&Hot";
			this.rbtHot.Click += new EventHandler(this.rbtNormal_Click);
			// 
			// rbtNormal
			// 
			this.rbtNormal.Checked = true;
			this.rbtNormal.Location = new System.Drawing.Point(24, 48);
			this.rbtNormal.Name = "rbtNormal";
			this.rbtNormal.Size = new System.Drawing.Size(92, 20);
			this.rbtNormal.TabIndex = 4;
			this.rbtNormal.Text = "&Normal";
			this.rbtNormal.Click += new EventHandler(this.rbtNormal_Click);
			// 
			// cmbControlStyles
			// 
			this.cmbControlStyles.Location = new System.Drawing.Point(92, 24);
			this.cmbControlStyles.Name = "cmbControlStyles";
			this.cmbControlStyles.Size = new System.Drawing.Size(156, 20);
			this.cmbControlStyles.TabIndex = 3;
			this.cmbControlStyles.SelectedIndexChanged += new EventHandler(this.cmbControlStyles_SelectedIndexChanged);
			// 
			// chkUseInherited
			// 
			this.chkUseInherited.CheckState=System.Windows.Forms.CheckState.Checked;
			this.chkUseInherited.Location = new System.Drawing.Point(24, 104);
			this.chkUseInherited.Name = "chkUseInheritedStyles";
			this.chkUseInherited.Size = new System.Drawing.Size(180, 16);
			this.chkUseInherited.TabIndex = 10;
			this.chkUseInherited.Text = "&Use inherited styles";
			this.chkUseInherited.Visible = false;
			this.chkUseInherited.CheckedChanged += new EventHandler(this.chkUseInherited_CheckedChanged);
			// 
			// gboControlPreview
			// 
			this.gboControlPreview.Location = new System.Drawing.Point(8, 180);
			this.gboControlPreview.Name = "gbxControlPreview";
			this.gboControlPreview.Size = new System.Drawing.Size(256, 186);
			this.gboControlPreview.TabIndex = 12;
			this.gboControlPreview.TabStop = false;
			this.gboControlPreview.Text = "Control preview";
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.button1,
																				 this.propertyGrid1});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
			this.panel1.Location = new System.Drawing.Point(266, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(296, 368);
			this.panel1.TabIndex = 15;
			// 
			// button1
			// 
			this.button1.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.button1.ImageAlign = ImageAlignment.MiddleCenter;
			this.button1.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.button1.Location = new System.Drawing.Point(192, 324);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(96, 32);
			this.button1.TabIndex = 10;
			this.button1.Text = "Close";
			this.button1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// propertyGrid1
			// 
			this.propertyGrid1.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
			this.propertyGrid1.CommandsVisibleIfAvailable = true;
			this.propertyGrid1.LargeButtons = false;
			this.propertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.propertyGrid1.Name = "propertyGrid1";
			this.propertyGrid1.Size = new System.Drawing.Size(296, 316);
			this.propertyGrid1.TabIndex = 9;
			this.propertyGrid1.Text = "PropertyGrid";
			this.propertyGrid1.ViewBackColor = System.Drawing.SystemColors.Window;
			this.propertyGrid1.ViewForeColor = System.Drawing.SystemColors.WindowText;
			this.propertyGrid1.PropertyValueChanged += new PropertyValueChangedEventHandler(this.propertyGrid1_PropertyValueChanged);
			// 
			// uiLabel2
			// 
			this.uiLabel2.Location = new System.Drawing.Point(8, 12);
			this.uiLabel2.Name = "uiLabel2";
			this.uiLabel2.Size = new System.Drawing.Size(84, 16);
			this.uiLabel2.TabIndex = 0;
			this.uiLabel2.Text = "F&lat style:";
			// 
			// cmbFlatStyle
			// 
			this.cmbFlatStyle.Location = new System.Drawing.Point(96, 8);
			this.cmbFlatStyle.Name = "cmbFlatStyle";
			this.cmbFlatStyle.Size = new System.Drawing.Size(156, 20);
			this.cmbFlatStyle.TabIndex = 1;
			// 
			// UiControlStylesEditor
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(562, 368);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel1,
																		  this.gboControlPreview,
																		  this.gboControlStyles,
																		  this.uiLabel2,
																		  this.cmbFlatStyle});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "UiControlStylesEditor";
			this.ShowInTaskbar = false;
			this.Text = "Control Styles Editor";
			this.Load += new EventHandler(this.FrmUiControlStyle_Load);
			this.gboControlStyles.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.chbStyleManager)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.lblControlStyle)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.rbtDisabled)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.rbtFocused)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.rbtHot)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.rbtNormal)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cmbControlStyles)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkUseInherited)).EndInit();
			this.panel1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.button1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uiLabel2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cmbFlatStyle)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		#region Properties
		/// <summary>
		/// The setter swaps the preview and centres it in the group box; for example, a 200x20
		/// control in the 256x186 box lands at (28, 83), and oversized controls are clamped to 0.
		/// </summary>
		UiControlBase Control
		{
			get 
			{
				return previewControl;
			}

			set
			{
				this.gboControlPreview.Controls.Clear();
				previewControl = value;
				if	(previewControl != null)
				{
					this.gboControlPreview.Controls.Add(previewControl);
					int x = Math.Max(0, (this.gboControlPreview.Width  - previewControl.Width) / 2);
					int y = Math.Max(0, (this.gboControlPreview.Height - previewControl.Height) / 2);
					previewControl.Location = new Point(x,y);
					previewControl.Visible = true;
				}
			}
		}

		/// <summary>
		/// A null value leaves the previous combo items untouched; each item carries the
		/// UiControlStyle as its value, which the handlers read back through SelectedValue.
		/// </summary>
		UiControlStylesBase ControlStyles
		{
			get {return this.controlStyles;}
			set
			{
				this.controlStyles=value;
				if(this.controlStyles != null)
				{
					this.cmbControlStyles.Items.Clear();
					foreach (UiControlStyle controlStyle in this.controlStyles)
					{
						this.cmbControlStyles.Items.Add(controlStyle,controlStyle.Name);
					}
				}
			}
		}

		/// <summary>
		/// Returns 1 for control-style or flat-style changes, 2 for style-manager changes, 3 for
		/// both and 0 for none, so the two flags combine like bits.
		/// </summary>
		internal int IsDirty
		{
			get 
			{
				if(this.dirty && this.styleManagerDirty)
				{
					return 3;
				}
				else if(this.dirty)
				{
					return 1;
				}
				else if(this.styleManagerDirty)
				{
					return 2;
				}
				else
				{
					return 0;
				}
			}
		}
		#endregion

		#region Methods
		/// <summary>
		/// Activator.CreateInstance needs a public parameterless constructor on the control's type.
		/// Every public property that is readable, writable and browsable is then copied from the
		/// original control.
		/// </summary>
		private void CreatePreview(UiControlBase control)
		{
			System.Type		   controlType=control.GetType();
			object			   newObj=Activator.CreateInstance(controlType);
			UiControlBase   newControl=(UiControlBase)newObj;

			int i;
			int x = gboControlPreview.Width - 20;
			int y = gboControlPreview.Height - 20;

			PropertyInfo[] properties = controlType.GetProperties();
			for	(i=0; i<properties.Length; i++)
			{
				if	(properties[i].CanWrite && properties[i].CanRead)
				{
					// Styles and StyleManager are left out of the copy, so the preview keeps its
					// own style objects. rbtNormal_Click later overwrites those styles with
					// resolved values.
					if	(properties[i].Name != "Styles"&& properties[i].Name != "StyleManager" && this.IsPropertyBrowsable(properties[i]))
					{
						properties[i].SetValue(newControl, properties[i].GetValue(control, null), null);
					}
				}
			}

			// Caps the preview at the group box size minus 20 in each direction; for example, a
			// 400x30 control becomes 236x30.
			newControl.Size = new System.Drawing.Size(Math.Min(x, control.Width), Math.Min(y, control.Height));

			if(newControl is UiTextBox)
			{
				UiTextBox source=(UiTextBox)control;
				UiTextBox destination=(UiTextBox)newControl;
				UiControlButton[] buttons=new UiControlButton[source.Buttons.Count];
				
				source.Buttons.CopyTo(buttons,0);
				destination.Buttons.AddRange(buttons);
			}

			this.Control = newControl;

			// Both calendars call SyncNormalDateStyle only after the preview has been placed in
			// the group box.
			if(newControl is UiCalendar)
			{
				UiCalendar calendar=(UiCalendar)newControl;
				calendar.SyncNormalDateStyle();
				UiCalendar orCalendar=(UiCalendar)control;
				orCalendar.SyncNormalDateStyle();
			}
		}

		/// <summary>
		/// Only attributes declared directly on the property count, because inherit is false. A
		/// property without a Browsable attribute counts as browsable.
		/// </summary>
		private bool IsPropertyBrowsable(PropertyInfo pi)
		{
			object[] atts = pi.GetCustomAttributes(typeof(BrowsableAttribute),false);
			if	(atts != null && atts.Length > 0)
			{
				if	(atts[0] is BrowsableAttribute)
				{
					BrowsableAttribute ba = (BrowsableAttribute)atts[0];
					return ba.Browsable;
				}
			}
			return true; // default is true
		}

		/// <summary>
		/// If the style-manager box is checked, the chosen state style is replaced by the style
		/// with the same name in the manager. When no such style exists, null is returned and the
		/// grid is left empty.
		/// </summary>
		private UiStyle GetSelectedStyle()
		{
			UiControlStyle cs= (UiControlStyle) this.cmbControlStyles.SelectedValue;
			UiStyle retVal=null;

			if (rbtNormal.Checked)
			{
				retVal=cs.Normal; 
			}
			else if (this.rbtHot.Checked)
			{
				retVal=cs.Hot; 
			}
			else if (this.rbtFocused.Checked)
			{
				retVal=cs.Focused; 
			}
			else if (this.rbtDisabled.Checked)
			{
				retVal=cs.Disabled; 
			}

			if(this.chbStyleManager.Checked)
			{
				UiStyleManager styleManager=currentControl.StyleManager;
				if(styleManager.Styles.Contains(retVal.Name))
				{
					return styleManager.Styles[retVal.Name];
				}
				else 
				{
					return null;
				}
			}

			return retVal;
		}

		/// <summary>
		/// A state with no style of its own falls back to the Normal style at the same index.
		/// </summary>
		private UiStyle GetInheritedStyle(DrawState drawState, int index)
		{
			UiStyle retVal= this.ControlStyles[index].GetStyle(drawState);
			if(retVal==null)
			{
				return this.ControlStyles[index].Normal;
			}
			return retVal;
		}

		private UiStyle GetResolvedStyle(DrawState drawState, int index)
		{
			UiStyle retVal= this.ControlStyles[index].GetResolvedStyle(drawState);
			if(retVal==null)
			{
				return this.ControlStyles[index].ResolvedNormal;
			}
			return retVal;
		}
		#endregion

		#region EventHandlers
		// -------------------------------------------------------------
		// EVENT HANDLERS
		// -------------------------------------------------------------
		private void cmbControlStyles_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Normal is always available, and the other states only when the style defines them.
			// Setting Checked in code raises no Click event, so the handler is called directly.
			UiControlStyle controlStyle = (UiControlStyle)this.cmbControlStyles.SelectedValue;

			this.rbtHot.Enabled = (controlStyle.Hot != null);
			this.rbtFocused.Enabled = (controlStyle.Focused != null);
			this.rbtDisabled.Enabled = (controlStyle.Disabled != null);

			this.rbtNormal.Checked = true;
			this.rbtNormal_Click(this, EventArgs.Empty);
		}

		/// <summary>
		/// This is the shared Click handler for all four radio buttons. It pairs the preview's
		/// styles with this.ControlStyles by position, so both collections must list styles in the
		/// same order.
		/// </summary>
		private void rbtNormal_Click(object sender, EventArgs e)
		{
			DrawState drawState=this.SelectedDrawState;

			this.previewControl.Enabled = !this.rbtDisabled.Checked;
			this.propertyGrid1.SelectedObject=this.GetSelectedStyle();

			if	(previewControl != null)
			{
				IStyleDesigner sd= (IStyleDesigner)previewControl;
				UiControlStylesBase resStyles = sd.ControlStyles;
				
				int index=0;
				foreach	(UiControlStyle style in resStyles)
				{
					
					// overrideInherited starts true and follows the hidden chkUseInherited. When
					// false, the preview gets an empty resolved style, and its Normal style
					// inherits from the original's state style.
					if(this.overrideInherited)
					{
						style.SetResolvedStyle(this.GetResolvedStyle(drawState,index));
					}
					else
					{
						style.SetResolvedStyle(new UiStyle());
						style.Normal.BaseStyle=this.GetInheritedStyle(drawState,index);
					}
					index++;
				}

				previewControl.Refresh();
			}
		}

		/// <summary>
		/// Only one flag is raised, according to which set of styles the grid holds. Style-manager
		/// edits refresh the control's parent instead of the control itself.
		/// </summary>
		private void propertyGrid1_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
		{
			if	(this.chbStyleManager.Checked)
			{
				this.styleManagerDirty = true;
				currentControl.Parent.Refresh();
			}
			else 
			{
				this.dirty = true;				
				currentControl.Refresh();
			}
			if	(previewControl != null)
			{

				if(this.overrideInherited)
				{
					this.rbtNormal_Click(this,EventArgs.Empty);
				}
				previewControl.Refresh();
			}
		}

		/// <summary>
		/// Normal is the fallback when none of the other three buttons is checked.
		/// </summary>
		private DrawState SelectedDrawState
		{
			get
			{
				if (rbtHot.Checked)
				{
					return DrawState.Hot;
				}
				else if	(rbtFocused.Checked)
				{
					return DrawState.Focused;
				}
				else if	(rbtDisabled.Checked)
				{
					return DrawState.Disabled;
				}
				return DrawState.Normal;
			}
		}

		private void chbStyleManager_CheckedChanged(object sender, EventArgs e)
		{
			this.propertyGrid1.SelectedObject=this.GetSelectedStyle();
		}

		private void FrmUiControlStyle_Load(object sender, EventArgs e)
		{
			this.rbtNormal_Click(this,EventArgs.Empty);	}

		/// <summary>
		/// The original control is only changed and marked dirty when the chosen style differs from
		/// its current one.
		/// </summary>
		private void cmbFlatStyle_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (previewControl == null)
			{
				return;
			}
			UiFlatStyle style = (UiFlatStyle)this.cmbFlatStyle.SelectedIndex;
			previewControl.FlatStyle=style;
			if(this.currentControl.FlatStyle!=style)
			{
				this.currentControl.FlatStyle=style;
				this.dirty=true;
				previewControl.Refresh();
			}
		}

		private void chkUseInherited_CheckedChanged(object sender, EventArgs e)
		{
			this.overrideInherited=this.chkUseInherited.Checked;
			this.rbtNormal_Click(this,EventArgs.Empty);		
		}

		#endregion
	}
}
