/*
 * A drop-down picker for how an image is placed, built as a three-by-three grid of position
 * buttons with Default, Stretch and Tile buttons under it. The constructor stores each button's
 * ImageAlignment in its Tag. Every button shares one click handler, which turns that Tag into the
 * inherited EnumValue and then sends the change notification. The Alignment property goes the
 * other way: setting it, or the control getting focus, moves keyboard focus onto the button that
 * matches the stored value.
 */
namespace DataDynamics.Shared.Design
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	/// <summary>
	///	Control for picking the alignment of an image.
	/// </summary>
	[ToolboxItem(false)]
	public class UiImageAlignPicker : UiBaseUserControlPicker
	{
		private System.Windows.Forms.ToolTip tt;
		private System.Windows.Forms.Panel panelTop;
		private System.Windows.Forms.Panel panelBottom;
		private System.Windows.Forms.Button btnTop;
		private System.Windows.Forms.Button btnTopRight;
		private System.Windows.Forms.Button btnCenter;
		private System.Windows.Forms.Button btnRight;
		private System.Windows.Forms.Button btnLeft;
		private System.Windows.Forms.Button btnBottom;
		private System.Windows.Forms.Button btnBottomRight;
		private System.Windows.Forms.Button btnTopLeft;
		private System.Windows.Forms.Button btnBottomLeft;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Until Alignment is set, focus goes to the top-left button.
		/// </summary>
		private ImageAlignment _alignment = ImageAlignment.NearTop;

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnDefault;
		private System.Windows.Forms.Button btnTile;
		private System.Windows.Forms.Button btnStretch;
		private System.Windows.Forms.Panel panel2;

		/// <summary>
		/// The Tags must be assigned after InitializeComponent, because the buttons only exist from
		/// that call on. A button without a Tag would make the cast in btnItem_Click fail.
		/// </summary>
		public UiImageAlignPicker()
		{
			InitializeComponent();

			btnTop.Tag = ImageAlignment.CenterTop;
			btnLeft.Tag = ImageAlignment.NearCenter;
			btnRight.Tag = ImageAlignment.FarCenter;
			btnBottom.Tag = ImageAlignment.CenterBottom;

			btnCenter.Tag = ImageAlignment.CenterCenter;
			btnTopLeft.Tag = ImageAlignment.NearTop;
			btnTopRight.Tag = ImageAlignment.FarTop;
			btnBottomLeft.Tag = ImageAlignment.NearBottom;
			btnBottomRight.Tag = ImageAlignment.FarBottom;

			btnDefault.Tag = ImageAlignment.Default;
			btnStretch.Tag = ImageAlignment.Stretch;
			btnTile.Tag = ImageAlignment.Tile;
		}

		/// <summary>
		/// Setting this only stores the value and moves focus; it sends no change notification.
		/// </summary>
		public ImageAlignment Alignment
		{
			get
			{
				return _alignment;
			}
			set
			{
				_alignment = value;
				UpdateFocused();
			}
		}

		/// <summary>
		/// Whenever the picker itself gets focus, focus is handed straight to the button for the
		/// current alignment, so that button shows as the current choice.
		/// </summary>
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			UpdateFocused();
		}

		protected override void Dispose(bool disposing)
		{
			if( disposing && (components != null) )
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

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
			this.tt = new System.Windows.Forms.ToolTip(this.components);
			this.btnCenter = new System.Windows.Forms.Button();
			this.btnRight = new System.Windows.Forms.Button();
			this.btnLeft = new System.Windows.Forms.Button();
			this.btnBottom = new System.Windows.Forms.Button();
			this.btnBottomRight = new System.Windows.Forms.Button();
			this.btnBottomLeft = new System.Windows.Forms.Button();
			this.btnDefault = new System.Windows.Forms.Button();
			this.btnTile = new System.Windows.Forms.Button();
			this.btnStretch = new System.Windows.Forms.Button();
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
			this.btnTop.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnTop.Location = new System.Drawing.Point(24, 0);
			this.btnTop.Name = "btnTop";
			this.btnTop.Size = new System.Drawing.Size(72, 24);
			this.btnTop.TabIndex = 1;
			this.tt.SetToolTip(this.btnTop, "Top");
			this.btnTop.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnTopRight
			// 
			this.btnTopRight.Dock = System.Windows.Forms.DockStyle.Right;
			this.btnTopRight.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnTopRight.Location = new System.Drawing.Point(96, 0);
			this.btnTopRight.Name = "btnTopRight";
			this.btnTopRight.Size = new System.Drawing.Size(24, 24);
			this.btnTopRight.TabIndex = 2;
			this.tt.SetToolTip(this.btnTopRight, "Top right");
			this.btnTopRight.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnTopLeft
			// 
			this.btnTopLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.btnTopLeft.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnTopLeft.Name = "btnTopLeft";
			this.btnTopLeft.Size = new System.Drawing.Size(24, 24);
			this.btnTopLeft.TabIndex = 0;
			this.tt.SetToolTip(this.btnTopLeft, "Top left");
			this.btnTopLeft.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnCenter
			// 
			this.btnCenter.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnCenter.Location = new System.Drawing.Point(24, 0);
			this.btnCenter.Name = "btnCenter";
			this.btnCenter.Size = new System.Drawing.Size(72, 24);
			this.btnCenter.TabIndex = 4;
			this.tt.SetToolTip(this.btnCenter, "Center");
			this.btnCenter.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnRight
			// 
			this.btnRight.Dock = System.Windows.Forms.DockStyle.Right;
			this.btnRight.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnRight.Location = new System.Drawing.Point(96, 0);
			this.btnRight.Name = "btnRight";
			this.btnRight.Size = new System.Drawing.Size(24, 24);
			this.btnRight.TabIndex = 5;
			this.tt.SetToolTip(this.btnRight, "Right");
			this.btnRight.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnLeft
			// 
			this.btnLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.btnLeft.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnLeft.Name = "btnLeft";
			this.btnLeft.Size = new System.Drawing.Size(24, 24);
			this.btnLeft.TabIndex = 3;
			this.tt.SetToolTip(this.btnLeft, "Left");
			this.btnLeft.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnBottom
			// 
			this.btnBottom.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnBottom.Location = new System.Drawing.Point(24, 0);
			this.btnBottom.Name = "btnBottom";
			this.btnBottom.Size = new System.Drawing.Size(72, 24);
			this.btnBottom.TabIndex = 8;
			this.tt.SetToolTip(this.btnBottom, "Bottom");
			this.btnBottom.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnBottomRight
			// 
			this.btnBottomRight.Dock = System.Windows.Forms.DockStyle.Right;
			this.btnBottomRight.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnBottomRight.Location = new System.Drawing.Point(96, 0);
			this.btnBottomRight.Name = "btnBottomRight";
			this.btnBottomRight.Size = new System.Drawing.Size(24, 24);
			this.btnBottomRight.TabIndex = 9;
			this.tt.SetToolTip(this.btnBottomRight, "Bottom right");
			this.btnBottomRight.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnBottomLeft
			// 
			this.btnBottomLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.btnBottomLeft.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnBottomLeft.Name = "btnBottomLeft";
			this.btnBottomLeft.Size = new System.Drawing.Size(24, 24);
			this.btnBottomLeft.TabIndex = 7;
			this.tt.SetToolTip(this.btnBottomLeft, "Bottom left");
			this.btnBottomLeft.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnDefault
			// 
			this.btnDefault.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnDefault.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnDefault.Name = "btnDefault";
			this.btnDefault.Size = new System.Drawing.Size(120, 24);
			this.btnDefault.TabIndex = 10;
			this.btnDefault.Text = "Default";
			this.tt.SetToolTip(this.btnDefault, "Center");
			this.btnDefault.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnTile
			// 
			this.btnTile.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.btnTile.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnTile.Location = new System.Drawing.Point(0, 48);
			this.btnTile.Name = "btnTile";
			this.btnTile.Size = new System.Drawing.Size(120, 24);
			this.btnTile.TabIndex = 12;
			this.btnTile.Text = "Tile";
			this.tt.SetToolTip(this.btnTile, "Center");
			this.btnTile.Click += new System.EventHandler(this.btnItem_Click);
			// 
			// btnStretch
			// 
			this.btnStretch.Dock = System.Windows.Forms.DockStyle.Fill;
			this.btnStretch.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnStretch.Location = new System.Drawing.Point(0, 24);
			this.btnStretch.Name = "btnStretch";
			this.btnStretch.Size = new System.Drawing.Size(120, 24);
			this.btnStretch.TabIndex = 11;
			this.btnStretch.Text = "Stretch";
			this.tt.SetToolTip(this.btnStretch, "Center");
			this.btnStretch.Click += new System.EventHandler(this.btnItem_Click);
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
			this.panelBottom.TabIndex = 123;
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnStretch,
																				 this.btnTile,
																				 this.btnDefault});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.Location = new System.Drawing.Point(0, 72);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(120, 72);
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
			this.panel2.TabIndex = 16;
			// 
			// UiImageAlignPicker
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel2,
																		  this.panel1,
																		  this.panelTop,
																		  this.panelBottom});
			this.Name = "UiImageAlignPicker";
			this.Size = new System.Drawing.Size(120, 144);
			this.panelTop.ResumeLayout(false);
			this.panelBottom.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Event Handling
		/// <summary>
		/// Each case matches one constructor Tag to its button. A value with no case leaves focus
		/// where it is.
		/// </summary>
		private void UpdateFocused()
		{
			switch(_alignment)
			{
				case ImageAlignment.CenterTop:
					this.btnTop.Focus();
					break;
				case ImageAlignment.NearCenter:
					this.btnLeft.Focus();
					break;
				case ImageAlignment.FarCenter:
					this.btnRight.Focus();
					break;
				case ImageAlignment.CenterBottom:
					this.btnBottom.Focus();
					break;
				case ImageAlignment.CenterCenter:
					this.btnCenter.Focus();
					break;
				case ImageAlignment.NearTop:
					this.btnTopLeft.Focus();
					break;
				case ImageAlignment.FarTop:
					this.btnTopRight.Focus();
					break;
				case ImageAlignment.NearBottom:
					this.btnBottomLeft.Focus();
					break;
				case ImageAlignment.FarBottom:
					this.btnBottomRight.Focus();
					break;
				case ImageAlignment.Default:
					this.btnDefault.Focus();
					break;
				case ImageAlignment.Stretch:
					this.btnStretch.Focus();
					break;
				case ImageAlignment.Tile:
					this.btnTile.Focus();
					break;
			}
		}

		/// <summary>
		/// The click path writes the inherited EnumValue, not Alignment, so _alignment keeps its
		/// old value after a click.
		/// </summary>
		private void btnItem_Click(object sender, EventArgs e)
		{
			Button btn = sender as Button;
			EnumValue = (int)btn.Tag;
			// This runs after EnumValue is stored, so it comes after the new value is in place.
			this.NotifyStyleChanged();
		}
		#endregion
	}
}
