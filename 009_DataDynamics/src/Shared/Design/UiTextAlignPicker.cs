/*
 * Shows a 3x3 grid of flat buttons plus a Default button for picking a text alignment, and stores
 * each button's Alignment value in its Tag. Every button's Click goes to CycleButton, which writes
 * that tag into the inherited EnumValue and calls NotifyStyleChanged. Setting Alignment, or the
 * control gaining focus, runs OnUpdateState, which moves keyboard focus to the button for the
 * current value.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Resources;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiTextAlignPicker : UiBaseUserControlPicker
	{
		#region Components

		private ToolTip toolTip1;
		private Panel panelTop;
		private Panel panelBottom;
		private Button btnTopLeft;
		private Button btnTop;
		private Button btnTopRight;
		private Button btnLeft;
		private Button btnRight;
		private Button btnBottomLeft;
		private Button btnBottom;
		private Button btnBottomRight;
		private Button btnCenter;
		private System.ComponentModel.IContainer components;
		private Panel panel1;
		private Button btnDefault;
		private Panel panel2;
		/// <summary>
		/// Starts as NearTop, so before any assignment the top-left button is the one that gets
		/// focus.
		/// </summary>
		private Alignment _alignment = Alignment.NearTop;

		#endregion

		public UiTextAlignPicker()
		{
			// The tags can only be set after InitializeComponent has created the buttons, and
			// every button wired to CycleButton needs one, because casting a null Tag to int
			// throws.
			InitializeComponent();

			btnTop.Tag = Alignment.CenterTop;
			btnLeft.Tag = Alignment.NearCenter;
			btnRight.Tag = Alignment.FarCenter;
			btnBottom.Tag = Alignment.CenterBottom;
			btnCenter.Tag = Alignment.CenterCenter;
			btnTopLeft.Tag = Alignment.NearTop;
			btnTopRight.Tag = Alignment.FarTop;
			btnBottomLeft.Tag = Alignment.NearBottom;
			btnBottomRight.Tag = Alignment.FarBottom;
			btnDefault.Tag = Alignment.Default;
		}

		/// <summary>
		/// The tooltip was built on the components container, so disposing the container here also
		/// disposes the tooltip.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Properties

		public Alignment Alignment
		{
			get{return _alignment;}
			// The setter does not raise any notification; it only moves focus to the matching
			// button.
			set
			{
				_alignment = value;
				OnUpdateState();
			}
		}

		#endregion


		#region Events

		/// <summary>
		/// Entering the picker puts keyboard focus on the button for the current alignment rather
		/// than the first tab stop.
		/// </summary>
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus (e);
			OnUpdateState();
		}

		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.panelTop = new System.Windows.Forms.Panel();
			this.btnTop = new System.Windows.Forms.Button();
			this.btnTopRight = new System.Windows.Forms.Button();
			this.btnTopLeft = new System.Windows.Forms.Button();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.btnCenter = new System.Windows.Forms.Button();
			this.btnRight = new System.Windows.Forms.Button();
			this.btnLeft = new System.Windows.Forms.Button();
			this.btnBottom = new System.Windows.Forms.Button();
			this.btnBottomRight = new System.Windows.Forms.Button();
			this.btnBottomLeft = new System.Windows.Forms.Button();
			this.btnDefault = new System.Windows.Forms.Button();
			this.panelBottom = new System.Windows.Forms.Panel();
			this.panel1 = new System.Windows.Forms.Panel();
			this.panel2 = new System.Windows.Forms.Panel();
			this.panelTop.SuspendLayout();
			this.panelBottom.SuspendLayout();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// panelTop
			// 
			this.panelTop.Controls.AddRange(new System.Windows.Forms.Control[] {
																				   this.btnTop,
																				   this.btnTopRight,
																				   this.btnTopLeft});
			this.panelTop.Dock = System.Windows.Forms.DockStyle.Top;
			this.panelTop.Name = "panelTop";
			this.panelTop.Size = new System.Drawing.Size(120, 24);
			this.panelTop.TabIndex = 10;
			// 
			// btnTop
			// 
			this.btnTop.Dock = System.Windows.Forms.DockStyle.Fill;
			this.btnTop.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnTop.Location = new System.Drawing.Point(24, 0);
			this.btnTop.Name = "btnTop";
			this.btnTop.Size = new System.Drawing.Size(72, 24);
			this.btnTop.TabIndex = 1;
			this.toolTip1.SetToolTip(this.btnTop, "Top");
			this.btnTop.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnTopRight
			// 
			this.btnTopRight.Dock = System.Windows.Forms.DockStyle.Right;
			this.btnTopRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnTopRight.Location = new System.Drawing.Point(96, 0);
			this.btnTopRight.Name = "btnTopRight";
			this.btnTopRight.Size = new System.Drawing.Size(24, 24);
			this.btnTopRight.TabIndex = 2;
			this.toolTip1.SetToolTip(this.btnTopRight, "Top right");
			this.btnTopRight.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnTopLeft
			// 
			this.btnTopLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.btnTopLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnTopLeft.Name = "btnTopLeft";
			this.btnTopLeft.Size = new System.Drawing.Size(24, 24);
			this.btnTopLeft.TabIndex = 0;
			this.toolTip1.SetToolTip(this.btnTopLeft, "Top left");
			this.btnTopLeft.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnCenter
			// 
			this.btnCenter.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCenter.Location = new System.Drawing.Point(24, 0);
			this.btnCenter.Name = "btnCenter";
			this.btnCenter.Size = new System.Drawing.Size(72, 24);
			this.btnCenter.TabIndex = 4;
			this.toolTip1.SetToolTip(this.btnCenter, "Center");
			this.btnCenter.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnRight
			// 
			this.btnRight.Dock = System.Windows.Forms.DockStyle.Right;
			this.btnRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnRight.Location = new System.Drawing.Point(96, 0);
			this.btnRight.Name = "btnRight";
			this.btnRight.Size = new System.Drawing.Size(24, 24);
			this.btnRight.TabIndex = 5;
			this.toolTip1.SetToolTip(this.btnRight, "Right");
			this.btnRight.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnLeft
			// 
			this.btnLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.btnLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnLeft.Name = "btnLeft";
			this.btnLeft.Size = new System.Drawing.Size(24, 24);
			this.btnLeft.TabIndex = 3;
			this.toolTip1.SetToolTip(this.btnLeft, "Left");
			this.btnLeft.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnBottom
			// 
			this.btnBottom.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnBottom.Location = new System.Drawing.Point(24, 0);
			this.btnBottom.Name = "btnBottom";
			this.btnBottom.Size = new System.Drawing.Size(72, 24);
			this.btnBottom.TabIndex = 8;
			this.toolTip1.SetToolTip(this.btnBottom, "Bottom");
			this.btnBottom.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnBottomRight
			// 
			this.btnBottomRight.Dock = System.Windows.Forms.DockStyle.Right;
			this.btnBottomRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnBottomRight.Location = new System.Drawing.Point(96, 0);
			this.btnBottomRight.Name = "btnBottomRight";
			this.btnBottomRight.Size = new System.Drawing.Size(24, 24);
			this.btnBottomRight.TabIndex = 9;
			this.toolTip1.SetToolTip(this.btnBottomRight, "Bottom right");
			this.btnBottomRight.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnBottomLeft
			// 
			this.btnBottomLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.btnBottomLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnBottomLeft.Name = "btnBottomLeft";
			this.btnBottomLeft.Size = new System.Drawing.Size(24, 24);
			this.btnBottomLeft.TabIndex = 7;
			this.toolTip1.SetToolTip(this.btnBottomLeft, "Bottom left");
			this.btnBottomLeft.Click += new System.EventHandler(this.CycleButton);
			// 
			// btnDefault
			// 
			this.btnDefault.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnDefault.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnDefault.Name = "btnDefault";
			this.btnDefault.Size = new System.Drawing.Size(120, 24);
			this.btnDefault.TabIndex = 10;
			this.btnDefault.Text = "Default";
			this.toolTip1.SetToolTip(this.btnDefault, "Center");
			this.btnDefault.Click += new System.EventHandler(this.CycleButton);
			// 
			// panelBottom
			// 
			this.panelBottom.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.btnBottomRight,
																					  this.btnBottomLeft,
																					  this.btnBottom});
			this.panelBottom.Location = new System.Drawing.Point(0, 48);
			this.panelBottom.Name = "panelBottom";
			this.panelBottom.Size = new System.Drawing.Size(120, 24);
			this.panelBottom.TabIndex = 14;
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnDefault});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.Location = new System.Drawing.Point(0, 72);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(120, 24);
			this.panel1.TabIndex = 15;
			// 
			// panel2
			// 
			this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnLeft,
																				 this.btnCenter,
																				 this.btnRight});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel2.Location = new System.Drawing.Point(0, 24);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(120, 24);
			this.panel2.TabIndex = 11;
			// 
			// UiTextAlignPicker
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel2,
																		  this.panel1,
																		  this.panelTop,
																		  this.panelBottom});
			this.Name = "UiTextAlignPicker";
			this.Size = new System.Drawing.Size(120, 96);
			this.panelTop.ResumeLayout(false);
			this.panelBottom.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// A value with no case here leaves focus where it was.
		/// </summary>
		private void OnUpdateState()
		{
			switch (_alignment)
			{
				case Alignment.CenterTop:
					btnTop.Focus();
					break;
				case Alignment.NearCenter:
					btnLeft.Focus();
					break;
				case Alignment.FarCenter:
					btnRight.Focus();
					break;
				case Alignment.CenterBottom:
					btnBottom.Focus();
					break;
				case Alignment.CenterCenter:
					btnCenter.Focus();
					break;
				case Alignment.NearTop:
					btnTopLeft.Focus();
					break;
				case Alignment.FarTop:
					btnTopRight.Focus();
					break;
				case Alignment.NearBottom:
					btnBottomLeft.Focus();
					break;
				case Alignment.FarBottom:
					btnBottomRight.Focus();
					break;
				case Alignment.Default:
					btnDefault.Focus();
					break;
			}
		}

		/// <summary>
		/// All ten buttons share this handler and are told apart only by their Tag.
		/// </summary>
		private void CycleButton(object sender, EventArgs e)
		{
			Button button = sender as Button;
			// The tag holds the Alignment given in the constructor and is stored as an int in the
			// inherited EnumValue.
			EnumValue = (int)button.Tag;
			NotifyStyleChanged();
		}
	}
}
