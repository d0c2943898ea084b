/*
 * Shows a small borderless, topmost evaluation banner in the bottom-right corner of the screen, at
 * most once per process. Any click on the banner, or the closing of the form it was tied to, leads
 * to one modal showing of the license dialog. ApplicationLicense keeps the single banner in a
 * static field. SharpUIEvalForm routes its owner's Closed event and clicks on each of its parts
 * into OnClicked, whose flag limits the dialog to one showing.
 */
namespace DataDynamics.InternalClasses 
{
		using System;
		using System.Drawing;
		using System.ComponentModel;
		using System.Windows.Forms;
		using System.Drawing.Design;
		using System.Resources;
		using DataDynamics.Shared;

		public class ApplicationLicense
		{
				//=======================================================================
				// Member functions
				//=======================================================================
				internal static SharpUIEvalForm evalForm;
				/// <summary>
				/// The banner for a product whose caller has no form at hand: it goes with the
				/// active form, if any.
				/// </summary>
				public static void ShowEvaluationForm( ProductType prodType)
				{
						ShowEvaluationForm(prodType, Form.ActiveForm);
				}

				/// <summary>
				/// Only ProductType.SharpUI does anything; other values fall through the switch.
				/// Once the static banner exists, later calls return at once. The field is not
				/// cleared when the banner closes, so a closed banner is never shown again.
				/// </summary>
				public static void ShowEvaluationForm( ProductType prodType, Form form)
				{
						switch(prodType)
						{
								case ProductType.SharpUI:
										if (evalForm != null)
												return;

										// A null form, as Form.ActiveForm gives when no form is
										// active, leaves the banner with no owner to watch.
										evalForm = new SharpUIEvalForm(form);
										evalForm.Show();
										break;
						}
				}
		}
  
		public class SharpUIEvalForm : Form
		{
				//=======================================================================
				// Data members
				//=======================================================================
				private Label m_lbTitle;
				private System.Windows.Forms.Button m_bnInfo;
				private System.Windows.Forms.Button m_bnClose;
				private ToolTip m_tipText;
				private System.ComponentModel.IContainer components;
				/// <summary>
				/// Set by the first OnClicked, so the license dialog appears only once, whether the
				/// user clicks first or the owner form closes first.
				/// </summary>
				bool m_bClicked = false;

				//===========================================================================
				// Construction/Destruction
				//===========================================================================
				public SharpUIEvalForm(Form form)
				{
						InitializeComponent();
						if (form != null)
								form.Closed += new EventHandler(OnOwnerFormClosed);
				}

				//=====================================================================
				// Member functions
				//=====================================================================
				private void OnOwnerFormClosed(object sender, EventArgs e)
				{
						OnClicked();
				}

				private void OnClicked()
				{
						if (m_bClicked) 
								return;

						m_bClicked = true;
						SharpUILicenseForm license = new SharpUILicenseForm();
						// ShowDialog blocks until the dialog closes, so each click handler's Close
						// of the banner happens only after that.
						license.ShowDialog();
				}
			
				protected override void Dispose( bool disposing )
				{
						if( disposing && components != null )
						{
								components.Dispose();
						}
						base.Dispose( disposing );
				}

				#region Windows Form Designer generated code
				private void InitializeComponent()
				{
						this.components = new System.ComponentModel.Container();
						this.m_lbTitle = new System.Windows.Forms.Label();
						this.m_bnInfo = new System.Windows.Forms.Button();
						this.m_bnClose = new System.Windows.Forms.Button();
						this.m_tipText = new System.Windows.Forms.ToolTip(this.components);
						this.SuspendLayout();
						// 
						// m_lbTitle
						// 
						this.m_lbTitle.Dock = System.Windows.Forms.DockStyle.Fill;
						this.m_lbTitle.Name = "label1";
						this.m_lbTitle.Size = new System.Drawing.Size(104, 19);
						this.m_lbTitle.TabIndex = 0;
						this.m_lbTitle.Text = "SharpUI Evaluation";
						this.m_lbTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
						this.m_lbTitle.Click += new System.EventHandler(this.m_lbTitle_Click);
						// 
						// m_bnInfo
						// 
						this.m_bnInfo.Dock = System.Windows.Forms.DockStyle.Right;
						this.m_bnInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
						this.m_bnInfo.Location = new System.Drawing.Point(104, 0);
						this.m_bnInfo.Name = "button1";
						this.m_bnInfo.Size = new System.Drawing.Size(16, 19);
						this.m_bnInfo.TabIndex = 1;
						this.m_bnInfo.Text = "?";
						this.m_tipText.SetToolTip(this.m_bnInfo, "Information about registration");
						this.m_bnInfo.Click += new System.EventHandler(this.button1_Click);
						// 
						// m_bnClose
						// 
						this.m_bnClose.Dock = System.Windows.Forms.DockStyle.Right;
						this.m_bnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
						this.m_bnClose.Location = new System.Drawing.Point(120, 0);
						this.m_bnClose.Name = "button2";
						this.m_bnClose.Size = new System.Drawing.Size(16, 19);
						this.m_bnClose.TabIndex = 2;
						this.m_bnClose.Text = "X";
						this.m_tipText.SetToolTip(this.m_bnClose, "Close");
						this.m_bnClose.Click += new System.EventHandler(this.button2_Click);
						// 
						// SharpUIEvalForm
						// 
						this.AcceptButton = this.m_bnClose;
						this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
						this.BackColor = System.Drawing.SystemColors.ControlDarkDark;
						this.ClientSize = new System.Drawing.Size(136, 19);
						this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                        this.m_lbTitle,
                                        this.m_bnInfo,
                                        this.m_bnClose});
						this.ForeColor = System.Drawing.SystemColors.ControlLightLight;
						this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
						this.Name = "SharpUIEvalForm";
						this.ShowInTaskbar = false;
						this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
						this.Text = "EvalForm";
						this.TopMost = true;
						this.Click += new System.EventHandler(this.SharpUIEvalForm_Click);
						this.VisibleChanged += new System.EventHandler(this.SharpUIEvalForm_VisibleChanged);
						this.ResumeLayout(false);

				}
				#endregion

				private void SharpUIEvalForm_Click(object sender, System.EventArgs e)
				{
						OnClicked();		
						Close();
				}

				private void m_lbTitle_Click(object sender, System.EventArgs e)
				{
						OnClicked();
						Close();
				}

				private void button2_Click(object sender, System.EventArgs e)
				{
						OnClicked();
						Close();		
				}

				private void button1_Click(object sender, System.EventArgs e)
				{
						OnClicked();
						Close();
				}

				private void SharpUIEvalForm_VisibleChanged(object sender, System.EventArgs e)
				{
						if (!Visible)
								return;

						Screen s = Screen.FromControl(this);
						Rectangle r = s.WorkingArea;
						// Docks the banner to the bottom-right of the working area of its screen,
						// 19 pixels high. For example, a working area with Right 1920 and Bottom
						// 1040 and the designer width of 136 gives bounds (1784, 1021, 136, 19).
						// StartPosition is Manual, so this placement is what holds.
						SetBounds(r.Right - Width, r.Bottom - 19, Width, 19);
				}
		}
}
