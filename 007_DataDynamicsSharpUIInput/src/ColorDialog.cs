/*
 * Shows a fixed-size color picker form that takes its color from a UiColorPanel or from the system
 * color dialog. The panel's ValueChanged handler copies its value into the "new" swatch label, and
 * that label's BackColorChanged handler stores the color in _newColor. The same handler writes the
 * R;G;B text and a matching color name, or a hex form when no name matches. A second swatch keeps
 * the color passed to the constructor, and Cancel sets the stored color to Color.Empty.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input
{
	internal class ColorDialog : Form
	{
		private GroupBox groupBox3;
		private Label label1;
		private UiButton bntOK;
		private UiButton btnCancel;
		private UiTextBox txtValue;
		private Label label2;
		private UiButton btbnCustom;
		private UiButton btnSelect;
		private Label label4;
		private Label label5;
		private Label label6;
		private Label label8;
		private Label label7;
		private System.Windows.Forms.ColorDialog colorDlg;
		private UiColorPanel hcp;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// True from a press on the Select button until its release.
		/// </summary>
		private bool captureClick = false;
		/// <summary>
		/// Stays Color.Empty until a color is assigned or the new swatch changes.
		/// </summary>
		private Color _newColor = Color.Empty;

		public ColorDialog(Color color)
		{
			InitializeComponent();
			this.SelectedColor = color;
			// The current swatch keeps this initial color while the new swatch follows edits.
			this.label7.BackColor = color;
		}

		public ColorDialog()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Lets the form run on its own as an application entry point.
		/// </summary>
		[STAThread]
		static void Main()
		{
			Application.Run(new ColorDialog());
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof (ColorDialog));
			this.label1 = new Label();
			this.groupBox3 = new GroupBox();
			this.bntOK = new UiButton();
			this.btnCancel = new UiButton();
			this.txtValue = new UiTextBox();
			this.label4 = new Label();
			this.label2 = new Label();
			this.btbnCustom = new UiButton();
			this.btnSelect = new UiButton();
			this.label5 = new Label();
			this.label6 = new Label();
			this.label8 = new Label();
			this.label7 = new Label();
			this.colorDlg = new System.Windows.Forms.ColorDialog();
			this.hcp = new UiColorPanel();
			((System.ComponentModel.ISupportInitialize) (this.bntOK)).BeginInit();
			((System.ComponentModel.ISupportInitialize) (this.btnCancel)).BeginInit();
			((System.ComponentModel.ISupportInitialize) (this.txtValue)).BeginInit();
			((System.ComponentModel.ISupportInitialize) (this.btbnCustom)).BeginInit();
			((System.ComponentModel.ISupportInitialize) (this.btnSelect)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new Point(308, 40);
			this.label1.Name = "lblValue";
			this.label1.Size = new Size(72, 16);
			this.label1.TabIndex = 0;
			this.label1.Text = "&Value:";
			this.label1.TextAlign = ContentAlignment.MiddleRight;
			// 
			// groupBox3
			// 
			this.groupBox3.FlatStyle = FlatStyle.System;
			this.groupBox3.Location = new Point(16, 296);
			this.groupBox3.Name = "gbxLine";
			this.groupBox3.Size = new Size(468, 8);
			this.groupBox3.TabIndex = 1;
			this.groupBox3.TabStop = false;
			// 
			// bntOK
			// 
			this.bntOK.DialogResult = DialogResult.OK;
			this.bntOK.Location = new Point(328, 312);
			this.bntOK.Name = "btnOK";
			this.bntOK.Size = new Size(72, 24);
			this.bntOK.TabIndex = 2;
			this.bntOK.Text = "OK";
			this.bntOK.TextAlign = ContentAlignment.MiddleCenter;
			this.bntOK.Click += new EventHandler(bntOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(408, 312);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(72, 24);
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.TextAlign = ContentAlignment.MiddleCenter;
			this.btnCancel.Click += new EventHandler(btnCancel_Click);
			// 
			// txtValue
			// 
			this.txtValue.Location = new Point(384, 36);
			this.txtValue.Name = "txtValue";
			this.txtValue.ReadOnly = true;
			this.txtValue.Size = new Size(104, 20);
			this.txtValue.TabIndex = 4;
			// 
			// label4
			// 
			this.label4.Location = new Point(300, 68);
			this.label4.Name = "lblNameCaption";
			this.label4.RightToLeft = RightToLeft.No;
			this.label4.Size = new Size(80, 16);
			this.label4.TabIndex = 5;
			this.label4.Text = "Name:";
			this.label4.TextAlign = ContentAlignment.MiddleRight;
			// 
			// label2
			// 
			this.label2.Location = new Point(384, 64);
			this.label2.Name = "lblColorName";
			this.label2.Size = new Size(104, 20);
			this.label2.TabIndex = 7;
			this.label2.TextAlign = ContentAlignment.MiddleCenter;
			// 
			// btbnCustom
			// 
			this.btbnCustom.Location = new Point(384, 116);
			this.btbnCustom.Name = "btnCustom";
			this.btbnCustom.Size = new Size(104, 28);
			this.btbnCustom.TabIndex = 8;
			this.btbnCustom.Text = "&Custom...";
			this.btbnCustom.TextAlign = ContentAlignment.MiddleCenter;
			this.btbnCustom.Click += new EventHandler(btbnCustom_Click);
			// 
			// btnSelect
			// 
			this.btnSelect.ImageAlign = DataDynamics.Shared.ImageAlignment.BottomCenter;
			this.btnSelect.Location = new Point(384, 148);
			this.btnSelect.Name = "btnSelect";
			this.btnSelect.Size = new Size(104, 28);
			this.btnSelect.TabIndex = 9;
			this.btnSelect.Text = "&Select";
			this.btnSelect.TextAlign = ContentAlignment.MiddleCenter;
			this.btnSelect.Visible = false;
			this.btnSelect.MouseUp += new MouseEventHandler(btnSelect_MouseUp);
			this.btnSelect.MouseMove += new MouseEventHandler(btnSelect_MouseMove);
			this.btnSelect.MouseDown += new MouseEventHandler(btnSelect_MouseDown);
			// 
			// label5
			// 
			this.label5.Location = new Point(308, 264);
			this.label5.Name = "lblCurrentCaption";
			this.label5.Size = new Size(72, 16);
			this.label5.TabIndex = 11;
			this.label5.Text = "Current:";
			this.label5.TextAlign = ContentAlignment.MiddleRight;
			// 
			// label6
			// 
			this.label6.Location = new Point(308, 236);
			this.label6.Name = "lblNewCaption";
			this.label6.Size = new Size(72, 16);
			this.label6.TabIndex = 10;
			this.label6.Text = "New:";
			this.label6.TextAlign = ContentAlignment.MiddleRight;
			// 
			// label8
			// 
			this.label8.Location = new Point(384, 232);
			this.label8.Name = "lblNew";
			this.label8.Size = new Size(104, 20);
			this.label8.TabIndex = 12;
			this.label8.TextAlign = ContentAlignment.MiddleCenter;
			this.label8.BackColorChanged += new EventHandler(lblNew_BackColorChanged);
			// 
			// label7
			// 
			this.label7.Location = new Point(384, 260);
			this.label7.Name = "lblCurrent";
			this.label7.Size = new Size(104, 20);
			this.label7.TabIndex = 13;
			this.label7.TextAlign = ContentAlignment.MiddleCenter;
			// 
			// hcp
			// 
			this.hcp.Location = new Point(20, 16);
			this.hcp.Name = "hcp";
			this.hcp.Size = new Size(244, 256);
			this.hcp.TabIndex = 14;
			this.hcp.Value = Color.FromArgb(((int) (((byte) (255)))),
			                                ((int) (((byte) (255)))),
			                                ((int) (((byte) (255)))));
			this.hcp.ValueChanged += new EventHandler(hcp_ValueChanged);
			// 
			// ColorDialog
			// 
			this.AutoScaleBaseSize = new Size(5, 13);
			this.ClientSize = new Size(494, 340);
			this.Controls.AddRange(new Control[]
			                       	{
			                       		this.label7,
			                       		this.label8,
			                       		this.label5,
			                       		this.label6,
			                       		this.btnSelect,
			                       		this.btbnCustom,
			                       		this.label4,
			                       		this.txtValue,
			                       		this.btnCancel,
			                       		this.bntOK,
			                       		this.groupBox3,
			                       		this.label1,
			                       		this.label2,
			                       		this.hcp
			                       	});
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.HelpButton = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ColorDialog";
			this.Text = "More Colors";
			((System.ComponentModel.ISupportInitialize) (this.bntOK)).EndInit();
			((System.ComponentModel.ISupportInitialize) (this.btnCancel)).EndInit();
			((System.ComponentModel.ISupportInitialize) (this.txtValue)).EndInit();
			((System.ComponentModel.ISupportInitialize) (this.btbnCustom)).EndInit();
			((System.ComponentModel.ISupportInitialize) (this.btnSelect)).EndInit();
			this.ResumeLayout(false);
		}

		#region Properties

		public Color SelectedColor
		{
			get { return this._newColor; }
			set
			{
				this._newColor = value;
				// Pushing the value into the panel keeps the panel in step with the property.
				this.hcp.Value = this._newColor;
			}
		}
		#endregion // Properties

		private void btnSelect_MouseDown(object sender, MouseEventArgs e)
		{
			this.captureClick = true;
			// Capture keeps mouse messages going to the button while it is held, so a release
			// outside it still reaches MouseUp.
			this.btnSelect.Capture = true;
			// The cursor is loaded from a resource named relative to this form's type.
			Cursor cur = new Cursor(this.GetType(), "Resources.ColorPicker.cur");
			this.btnSelect.Cursor = cur;
		}

		private void btnSelect_MouseMove(object sender, MouseEventArgs e)
		{
		}

		private void btnSelect_MouseUp(object sender, MouseEventArgs e)
		{
			this.btnSelect.Capture = false;
			this.captureClick = false;
			this.btnSelect.Cursor = Cursors.Default;
		}

		private void lblNew_BackColorChanged(object sender, EventArgs e)
		{
			this._newColor = this.label8.BackColor;
			// Decimal components use the current culture, e.g. 255;128;0.
			this.txtValue.Text = this._newColor.R.ToString(System.Threading.Thread.CurrentThread.CurrentCulture)
				+ ";" + this._newColor.G.ToString(System.Threading.Thread.CurrentThread.CurrentCulture)
				+ ";" + this._newColor.B.ToString(System.Threading.Thread.CurrentThread.CurrentCulture);
			string name = GetCustomColorName(this._newColor);
			if (name.Length > 0)
			{
				this.label2.Text = name;
			}
			else
			{
				// "X" has no padding, so R=255, G=128, B=0 gives "Hex=(FF-80-0)".
				this.label2.Text = "Hex=(" + this._newColor.R.ToString("X", System.Threading.Thread.CurrentThread.CurrentCulture)
					+ "-" + this._newColor.G.ToString("X", System.Threading.Thread.CurrentThread.CurrentCulture)
					+ "-" + this._newColor.B.ToString("X", System.Threading.Thread.CurrentThread.CurrentCulture) + ")";
			}
		}

		private void btbnCustom_Click(object sender, EventArgs e)
		{
			this.colorDlg.FullOpen = true;
			// The system dialog starts at the new swatch's color, and the panel and swatch change
			// only when the user accepts.
			this.colorDlg.Color = this.label8.BackColor;
			if (this.colorDlg.ShowDialog(this) == DialogResult.OK)
			{
				this.hcp.Value = this.colorDlg.Color;
				this.label8.BackColor = this.colorDlg.Color;
			}
		}

		private void hcp_ValueChanged(object sender, EventArgs e)
		{
			this.label8.BackColor = this.hcp.Value;
		}

		private string GetCustomColorName(Color color)
		{
			Type t = typeof (Color);
			PropertyInfo[] props = t.GetProperties();
			foreach (PropertyInfo prop in props)
			{
				// Static readable properties of Color are the named colors; only RGB is compared,
				// so alpha is ignored and the first name in reflection order wins among equal RGB
				// values.
				if (prop.CanRead && prop.GetGetMethod().IsStatic)
				{
					Color namedColor = Color.FromName(prop.Name);
					if (namedColor.R == color.R && namedColor.G == color.G && namedColor.B == color.B)
					{
						return prop.Name;
					}
				}
			}
			return "";
		}

		private void bntOK_Click(object sender, EventArgs e)
		{
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			this.SelectedColor = Color.Empty;
			// Set directly as well: if the panel change feeds back through the swatch, the label
			// reports its ambient back color, not Empty.
			this._newColor = Color.Empty;
		}
	}
}
