/*
 * An About dialog. The constructor that takes an owner fills the product label's {0} placeholder
 * with the version of the assembly that defines the owner's type. The OK button and the Enter and
 * Escape keys close the dialog, and the link label opens the address it shows in the system's
 * default handler.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.InternalClasses
{
	public class AboutBoxForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.PictureBox pb;
		private System.Windows.Forms.Label lblProductName;
		private System.Windows.Forms.Label lblCopyright;
		private System.Windows.Forms.Label lblLicensedTo;
		private System.Windows.Forms.Panel pnlLicenseInfo;
		private System.Windows.Forms.Label lblUserName;
		private System.Windows.Forms.Label lblCompanyName;
		private System.Windows.Forms.Label lblSerial;
		private System.Windows.Forms.Label lblWarning;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.LinkLabel linkWebSite;
		private System.ComponentModel.Container components = null;

		public AboutBoxForm()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The about box of the product the owner belongs to, with its assembly's version.
		/// </summary>
		public AboutBoxForm(object owner) : this()
		{
			lblProductName.Text = string.Format(lblProductName.Text, owner.GetType().Assembly.GetName().Version);
		}

		/// <summary>
		/// Disposes the components container only when disposing is true. The base call then
		/// disposes the form and its child controls.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager( typeof( AboutBoxForm ) );
			this.pb = new System.Windows.Forms.PictureBox();
			this.lblProductName = new System.Windows.Forms.Label();
			this.lblCopyright = new System.Windows.Forms.Label();
			this.lblLicensedTo = new System.Windows.Forms.Label();
			this.pnlLicenseInfo = new System.Windows.Forms.Panel();
			this.lblUserName = new System.Windows.Forms.Label();
			this.lblCompanyName = new System.Windows.Forms.Label();
			this.lblSerial = new System.Windows.Forms.Label();
			this.lblWarning = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.linkWebSite = new System.Windows.Forms.LinkLabel();
			this.pnlLicenseInfo.SuspendLayout();
			this.SuspendLayout();
			// 
			// pb
			// 
			this.pb.Image = ( ( System.Drawing.Bitmap )( resources.GetObject( "pb.Image" ) ) );
			this.pb.Location = new System.Drawing.Point( 8, 8 );
			this.pb.Name = "pb";
			this.pb.Size = new System.Drawing.Size( 56, 240 );
			this.pb.TabIndex = 0;
			this.pb.TabStop = false;
			// 
			// lblProductName
			// 
			this.lblProductName.Location = new System.Drawing.Point( 72, 8 );
			this.lblProductName.Name = "lblProductName";
			this.lblProductName.Size = new System.Drawing.Size( 320, 16 );
			this.lblProductName.TabIndex = 1;
			this.lblProductName.Text = "Data Dynamics SharpUI for .NET.  Version {0}";
			// 
			// lblCopyright
			// 
			this.lblCopyright.Location = new System.Drawing.Point( 72, 24 );
			this.lblCopyright.Name = "lblCopyright";
			this.lblCopyright.Size = new System.Drawing.Size( 320, 16 );
			this.lblCopyright.TabIndex = 2;
			this.lblCopyright.Text = "Copyright (c) 2002, Data Dynamics, Ltd.  All Rights Reserved.";
			// 
			// lblLicensedTo
			// 
			this.lblLicensedTo.Location = new System.Drawing.Point( 72, 96 );
			this.lblLicensedTo.Name = "lblLicensedTo";
			this.lblLicensedTo.Size = new System.Drawing.Size( 320, 16 );
			this.lblLicensedTo.TabIndex = 3;
			this.lblLicensedTo.Text = "This product is licensed to:";
			// 
			// pnlLicenseInfo
			// 
			this.pnlLicenseInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pnlLicenseInfo.Controls.AddRange( new System.Windows.Forms.Control[] {
																						  this.lblSerial,
																						  this.lblCompanyName,
																						  this.lblUserName} );
			this.pnlLicenseInfo.Location = new System.Drawing.Point( 72, 112 );
			this.pnlLicenseInfo.Name = "pnlLicenseInfo";
			this.pnlLicenseInfo.Size = new System.Drawing.Size( 320, 64 );
			this.pnlLicenseInfo.TabIndex = 4;
			// 
			// lblUserName
			// 
			this.lblUserName.Location = new System.Drawing.Point( 8, 8 );
			this.lblUserName.Name = "lblUserName";
			this.lblUserName.Size = new System.Drawing.Size( 304, 16 );
			this.lblUserName.TabIndex = 0;
			this.lblUserName.Text = "User: {0}";
			// 
			// lblCompanyName
			// 
			this.lblCompanyName.Location = new System.Drawing.Point( 8, 24 );
			this.lblCompanyName.Name = "lblCompanyName";
			this.lblCompanyName.Size = new System.Drawing.Size( 304, 16 );
			this.lblCompanyName.TabIndex = 1;
			this.lblCompanyName.Text = "Company: {0}";
			// 
			// lblSerial
			// 
			this.lblSerial.Location = new System.Drawing.Point( 8, 40 );
			this.lblSerial.Name = "lblSerial";
			this.lblSerial.Size = new System.Drawing.Size( 304, 16 );
			this.lblSerial.TabIndex = 2;
			this.lblSerial.Text = "Serial: {0}";
			// 
			// lblWarning
			// 
			this.lblWarning.Location = new System.Drawing.Point( 72, 184 );
			this.lblWarning.Name = "lblWarning";
			this.lblWarning.Size = new System.Drawing.Size( 320, 72 );
			this.lblWarning.TabIndex = 5;
			this.lblWarning.Text = "Warning: This computer program is protected by copyright law and international tr" +
				"eaties.  Unauthorized reproduction or distribution of this program, or any porti" +
				"on of it, may result in server civil and criminal penalties, and will be prosecu" +
				"ted to the maximum extent possible under the law.";
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnOK.Location = new System.Drawing.Point( 312, 264 );
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size( 80, 24 );
			this.btnOK.TabIndex = 6;
			this.btnOK.Text = "&OK";
			this.btnOK.Click += new System.EventHandler( this.btnOK_Click );
			// 
			// linkWebSite
			// 
			this.linkWebSite.Location = new System.Drawing.Point( 8, 272 );
			this.linkWebSite.Name = "linkWebSite";
			this.linkWebSite.Size = new System.Drawing.Size( 296, 16 );
			this.linkWebSite.TabIndex = 7;
			this.linkWebSite.TabStop = true;
			this.linkWebSite.Text = "www.datadynamics.example";
			this.linkWebSite.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler( this.linkWebSite_LinkClicked );
			// 
			// AboutBoxForm
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size( 5, 14 );
			this.CancelButton = this.btnOK;
			this.ClientSize = new System.Drawing.Size( 402, 295 );
			this.Controls.AddRange( new System.Windows.Forms.Control[] {
																		   this.linkWebSite,
																		   this.btnOK,
																		   this.lblWarning,
																		   this.pnlLicenseInfo,
																		   this.lblLicensedTo,
																		   this.lblCopyright,
																		   this.lblProductName,
																		   this.pb} );
			this.Font = new System.Drawing.Font( "Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ( ( System.Byte )( 0 ) ) );
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AboutBoxForm";
			this.Text = "About Data Dynamics SharpUI for .NET";
			this.pnlLicenseInfo.ResumeLayout( false );
			this.ResumeLayout( false );
		}
		#endregion

		private void btnOK_Click( object sender, System.EventArgs e )
		{
			this.Close();
		}

		private void linkWebSite_LinkClicked( object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e )
		{
			// Process.Start is given a web address rather than an executable, so the operating
			// system chooses the program that opens it.
			System.Diagnostics.Process.Start( "http://www.datadynamics.example" );
		}
	}
}
