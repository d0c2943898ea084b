/*
 * Provides a drop-down panel for choosing an alpha level from 0 to 255 with a vertical trackbar,
 * next to a live sample of SampleColor painted at that opacity over a checkerboard. Dragging the
 * trackbar updates the number label and repaints the sample panel, whose Paint handler calls the
 * static DrawAlphaSample. Releasing the mouse on the trackbar raises Picked and then asks a parent
 * implementing IDropDownNotify to close.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
	//Hide this class
	[ToolboxItem(false)]
	internal class UiAlphaLevelPicker : UiBaseUserControlPicker
	{
		/// <summary>
		/// Raised with null event arguments on every mouse-up over the trackbar, whether or not the
		/// value moved.
		/// </summary>
		public event EventHandler Picked;

		public Color SampleColor
		{
			get { return m_FillColor; }
			set { m_FillColor = value; }
		}

		Color m_FillColor;

		/// <summary>
		/// The byte cast loses nothing because the trackbar range is 0 to 255; the setter refreshes
		/// the label itself but does not repaint the sample.
		/// </summary>
		public byte AlphaLevel
		{
			get { return (byte)tbAlpha.Value; }
			set 
			{ 
				tbAlpha.Value = value;
				lblValue.Text = tbAlpha.Value.ToString();
			}
		}

		private void tbAlpha_Scroll(object sender, System.EventArgs e)
		{
			panelSample.Invalidate ();
			lblValue.Text = tbAlpha.Value.ToString();
		}

		public static void DrawAlphaSample(Graphics gr, Rectangle rc, int alphaLevel, Color fillColor)
		{
			if (fillColor == Color.Empty)
				fillColor = SystemColors.ControlDark;

			Rectangle r = rc;

			using (Brush br = new HatchBrush(HatchStyle.LargeCheckerBoard, Color.White, Color.DarkGray))
				gr.FillRectangle(br, r);

			using (Brush fillBrush = new SolidBrush(Color.FromArgb(alphaLevel, fillColor)))
			{
				// Shrinks by a sixth per side, so a 108 by 108 panel gets a 72 by 72 colour square
				// at (18, 18), with checkerboard showing around it.
				r.Inflate(-r.Width/6, -r.Height/6);
				gr.FillRectangle(fillBrush, r);
			}
		}


		private void tbAlpha_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (Picked != null)
				Picked(this, null);

			IDropDownNotify dd = Parent as IDropDownNotify;
			if (dd != null)
				dd.OnClose();
		}


		private System.Windows.Forms.TrackBar tbAlpha;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private DataDynamics.Shared.Design.FlickerFreePanel panelSample;
		private System.Windows.Forms.Label lblValue;
		private System.ComponentModel.Container components = null;

		public UiAlphaLevelPicker()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if ( components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.tbAlpha = new System.Windows.Forms.TrackBar();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.panelSample = new DataDynamics.Shared.Design.FlickerFreePanel();
			this.label3 = new System.Windows.Forms.Label();
			this.lblValue = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.tbAlpha)).BeginInit();
			this.SuspendLayout();
			// 
			// tbAlpha
			// 
			this.tbAlpha.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left)));
			this.tbAlpha.AutoSize = false;
			this.tbAlpha.LargeChange = 32;
			this.tbAlpha.Location = new System.Drawing.Point(80, 4);
			this.tbAlpha.Maximum = 255;
			this.tbAlpha.Name = "tbAlpha";
			this.tbAlpha.Orientation = System.Windows.Forms.Orientation.Vertical;
			this.tbAlpha.Size = new System.Drawing.Size(45, 128);
			this.tbAlpha.SmallChange = 16;
			this.tbAlpha.TabIndex = 0;
			this.tbAlpha.TickFrequency = 0;
			this.tbAlpha.TickStyle = System.Windows.Forms.TickStyle.TopLeft;
			this.tbAlpha.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tbAlpha_MouseUp);
			this.tbAlpha.Scroll += new System.EventHandler(this.tbAlpha_Scroll);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(4, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(72, 16);
			this.label1.TabIndex = 1;
			this.label1.Text = "Opaque";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label2
			// 
			this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom 
				| System.Windows.Forms.AnchorStyles.Left)));
			this.label2.Location = new System.Drawing.Point(4, 112);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(72, 16);
			this.label2.TabIndex = 1;
			this.label2.Text = "Transparent";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// panelSample
			// 
			this.panelSample.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.panelSample.Location = new System.Drawing.Point(124, 20);
			this.panelSample.Name = "panelSample";
			this.panelSample.Size = new System.Drawing.Size(108, 108);
			this.panelSample.TabIndex = 2;
			this.panelSample.Paint += new System.Windows.Forms.PaintEventHandler(this.panelSample_Paint);
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(124, 4);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(64, 16);
			this.label3.TabIndex = 1;
			this.label3.Text = "Sample:";
			this.label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// lblValue
			// 
			this.lblValue.Location = new System.Drawing.Point(0, 56);
			this.lblValue.Name = "lblValue";
			this.lblValue.Size = new System.Drawing.Size(72, 16);
			this.lblValue.TabIndex = 3;
			this.lblValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// UiAlphaLevelPicker
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.lblValue,
																		  this.panelSample,
																		  this.label1,
																		  this.tbAlpha,
																		  this.label2,
																		  this.label3});
			this.Name = "UiAlphaLevelPicker";
			this.Size = new System.Drawing.Size(240, 136);
			((System.ComponentModel.ISupportInitialize)(this.tbAlpha)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void panelSample_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			Rectangle r = panelSample.Bounds;
			r.Location = Point.Empty;

			DrawAlphaSample (e.Graphics, r, this.AlphaLevel, this.SampleColor);
		}

	}
}
