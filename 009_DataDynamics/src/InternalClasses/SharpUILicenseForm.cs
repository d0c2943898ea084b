/*
 * A fixed-size modal dialog with an image banner across the top, a block of evaluation license
 * text, contact labels and an OK button. The evaluation banner opens it with ShowDialog, and OK
 * closes it. The banner image is loaded from the form's resources by ResourceManager when the form
 * is built.
 */
namespace DataDynamics.InternalClasses 
{
		using System;
		using System.Drawing;
		using System.ComponentModel;
		using System.Windows.Forms;
		using System.Resources;

		internal class SharpUILicenseForm : System.Windows.Forms.Form
		{
				//=======================================================================
				// Data members
				//=======================================================================
				private System.Windows.Forms.Button  m_bnOK;
				private System.Windows.Forms.Label   m_lbCopyRight;
				private System.Windows.Forms.Label   m_lbAddress;
				private System.Windows.Forms.LinkLabel	m_lbWebAddress;
				private System.Windows.Forms.Label   m_lbTelePhone;
				private System.Windows.Forms.Label   m_lbLicense;
				private System.Windows.Forms.Label label1;

				/// <summary>
				/// Required designer variable.
				/// </summary>
				private System.ComponentModel.Container components = null;

				public SharpUILicenseForm()
				{
						//
						// Required for Windows Form Designer support
						//
						InitializeComponent();
				}

				/// <summary>
				/// Clean up any resources being used.
				/// </summary>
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
						System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SharpUILicenseForm));
						this.m_lbLicense = new System.Windows.Forms.Label();
						this.m_bnOK = new System.Windows.Forms.Button();
						this.m_lbCopyRight = new System.Windows.Forms.Label();
						this.m_lbAddress = new System.Windows.Forms.Label();
						this.m_lbWebAddress = new System.Windows.Forms.LinkLabel();
						this.m_lbTelePhone = new System.Windows.Forms.Label();
						this.label1 = new System.Windows.Forms.Label();
						this.SuspendLayout();
						// 
						// m_lbLicense
						// 
						this.m_lbLicense.Location = new System.Drawing.Point(56, 80);
						this.m_lbLicense.Name = "m_lbLicense";
						this.m_lbLicense.Size = new System.Drawing.Size(320, 104);
						this.m_lbLicense.TabIndex = 2;
						this.m_lbLicense.Text = @"Thank you for choosing to evaluate SharpUI for .NET from Example Software, Ltd.  This version of the software is for evaluation purposes only and may be used for 30 days to determine if it meets your requirements.  To license the software, or to obtain assistance during the evaluation process, please call (555) 010-0100.  If you choose not to license the software, you need to remove it from your system.";
						// 
						// m_bnOK
						// 
						this.m_bnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
						this.m_bnOK.Location = new System.Drawing.Point(312, 272);
						this.m_bnOK.Name = "m_bnOK";
						this.m_bnOK.TabIndex = 3;
						this.m_bnOK.Text = "OK";
						this.m_bnOK.Click += new System.EventHandler(this.m_bnOK_Click);
						// 
						// m_lbCopyRight
						// 
						this.m_lbCopyRight.Location = new System.Drawing.Point(48, 200);
						this.m_lbCopyRight.Name = "m_lbCopyRight";
						this.m_lbCopyRight.Size = new System.Drawing.Size(336, 16);
						this.m_lbCopyRight.TabIndex = 4;
						this.m_lbCopyRight.Text = "Copyright 1996-2003 © Example Software, Ltd.  All Rights Reserved.";
						// 
						// m_lbAddress
						// 
						this.m_lbAddress.Location = new System.Drawing.Point(48, 232);
						this.m_lbAddress.Name = "m_lbAddress";
						this.m_lbAddress.Size = new System.Drawing.Size(120, 32);
						this.m_lbAddress.TabIndex = 5;
						this.m_lbAddress.Text = "100 Example Street Springfield, EX 00000";
						// 
						// m_lbWebAddress
						// 
						this.m_lbWebAddress.Location = new System.Drawing.Point(48, 264);
						this.m_lbWebAddress.Name = "m_lbWebAddress";
						this.m_lbWebAddress.Size = new System.Drawing.Size(136, 23);
						this.m_lbWebAddress.TabIndex = 6;
						this.m_lbWebAddress.TabStop = true;
						this.m_lbWebAddress.Text = "www.examplesoftware.example";
						// 
						// m_lbTelePhone
						// 
						this.m_lbTelePhone.Location = new System.Drawing.Point(208, 232);
						this.m_lbTelePhone.Name = "m_lbTelePhone";
						this.m_lbTelePhone.Size = new System.Drawing.Size(112, 32);
						this.m_lbTelePhone.TabIndex = 7;
						this.m_lbTelePhone.Text = "Tel: (555) 010-0100 Fax: (555) 010-0101";
						// 
						// label1
						// 
						this.label1.Dock = System.Windows.Forms.DockStyle.Top;
						this.label1.Image = ((System.Drawing.Bitmap)(resources.GetObject("label1.Image")));
						this.label1.Name = "label1";
						this.label1.Size = new System.Drawing.Size(402, 72);
						this.label1.TabIndex = 8;
						// 
						// SharpUILicenseForm
						// 
						this.AcceptButton = this.m_bnOK;
						this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
						this.ClientSize = new System.Drawing.Size(402, 304);
						this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                        this.label1,
                                        this.m_lbTelePhone,
                                        this.m_lbWebAddress,
                                        this.m_lbAddress,
                                        this.m_lbCopyRight,
                                        this.m_bnOK,
                                        this.m_lbLicense});
						this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
						this.MaximizeBox = false;
						this.MinimizeBox = false;
						this.Name = "LicenseForm";
						this.Text = "Evaluation";
						this.ResumeLayout(false);

				}
				#endregion

				private void m_bnOK_Click(object sender, System.EventArgs e)
				{
						// The button's DialogResult of OK would already end a modal showing. Close
						// also ends the form when it was shown modelessly.
						Close();
				}
		}
}
