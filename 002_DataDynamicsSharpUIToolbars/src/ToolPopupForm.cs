/*
 * Shows a popup that paints either a single tool or the MoreToolsArea part of a band, and keeps
 * the toolbar manager's two shared shadow windows beside it. When ShowPopupShadow is set and the
 * style is Office2003 or OfficeXP, the constructor registers the shadows with the owner's form and
 * with the manager's OwnedPopupForms. The Visible setter shows the shadows just before the popup
 * and unregisters them on hide, and OnClosed and Dispose hide and detach them. Every move or
 * resize of the popup calls PositionShadows. Painting goes through an off-screen bitmap, so only
 * the needed slice of the tool or band reaches the screen.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Imaging;

namespace DataDynamics.SharpUI.Toolbars
{
	public class ToolPopupForm : NoFocusForm
	{
		/// <summary>
		/// These are Win32 SetWindowPos arguments: HWND_NOTOPMOST places a window above all
		/// non-topmost windows, SWP_NOACTIVATE leaves activation unchanged, and SWP_SHOWWINDOW
		/// shows the window in the same call.
		/// </summary>
		private const int HWND_NOTOPMOST = -2;
		private const uint SWP_NOACTIVATE = 0x0010;
		private const uint SWP_SHOWWINDOW = 0x0040;

		/// <summary>
		/// OnPaint draws the tool whenever one is set, and falls back to the band only when the
		/// tool is null.
		/// </summary>
		private Tool m_tool= null;
		private DockableBand m_band= null;
		Control m_owner = null;
		private UiToolbarManager m_uiToolbarManager= null;
		private System.ComponentModel.Container components = null;
        /// <summary>
        /// Names the edge whose border OnPaint overdraws in the manager's BackColor; any value
        /// other than the four sides leaves the border whole.
        /// </summary>
        private ToolbarLayoutMode sharedSide;

		public ToolPopupForm(UiToolbarManager abCreator, Control parent)
		{
			InitializeComponent();
			this.m_uiToolbarManager = abCreator;
			this.m_owner = parent;

            //Add Drop Shadow
			if (abCreator.ShowPopupShadow)
			{
                //need this for office xp style, too
                if (this.m_uiToolbarManager.ToolbarStyle == ToolbarStyles.Office2003
                    || this.m_uiToolbarManager.ToolbarStyle == ToolbarStyles.OfficeXP)
                {
                    // If the owner is not yet on a form, the shadow gets no owning form but is
                    // still registered with the manager.
                    if (m_owner.FindForm() != null)
					m_owner.FindForm().AddOwnedForm(this.m_uiToolbarManager.ToolShadowRight);

                    this.m_uiToolbarManager.OwnedPopupForms.Add(this.m_uiToolbarManager.ToolShadowRight);

                    // Every popup subscribes to the shared shadow's Resize event, and Dispose
                    // removes these same handlers.
                    this.m_uiToolbarManager.ToolShadowRight.Resize += new EventHandler(this.m_uiToolbarManager_ToolShadowRight_Resize);
                    // The right shadow is held at exactly 4 pixels wide, with a height from 4 to
                    // 10000; the bottom shadow below gets the mirrored limits.
                    Size minSize = Size.Empty;
                    Size maxSize = Size.Empty;
                    minSize.Width = 4; minSize.Height = 4;
                    maxSize.Width = 4; maxSize.Height = 10000;
                    this.m_uiToolbarManager.ToolShadowRight.MinimumSize = minSize;
                    this.m_uiToolbarManager.ToolShadowRight.MaximumSize = maxSize;

                    if (m_owner.FindForm() != null)
                        parent.FindForm().AddOwnedForm(this.m_uiToolbarManager.ToolShadowBottom);

                    this.m_uiToolbarManager.OwnedPopupForms.Add(this.m_uiToolbarManager.ToolShadowBottom);

                    this.m_uiToolbarManager.ToolShadowBottom.Resize += new EventHandler(this.m_uiToolbarManager_ToolShadowBottom_Resize);
                    minSize = Size.Empty;
                    maxSize = Size.Empty;
                    minSize.Width = 4; minSize.Height = 4;
                    maxSize.Width = 10000; maxSize.Height = 4;
                    this.m_uiToolbarManager.ToolShadowBottom.MinimumSize = minSize;
                    this.m_uiToolbarManager.ToolShadowBottom.MaximumSize = maxSize;
                }
			}
			
			// With double buffering and the empty OnPaintBackground, each frame is composed in one
			// pass without a separate background erase.
			SetStyle(ControlStyles.AllPaintingInWmPaint|ControlStyles.DoubleBuffer, true);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
            // The shadow windows belong to the manager and are shared by popups, so only their
            // entries in the list and this popup's handlers on them are removed, never the windows
            // themselves.
            if (disposing && this.m_uiToolbarManager != null)
            {
				if (this.m_uiToolbarManager.OwnedPopupForms.Contains(this.m_uiToolbarManager.ToolShadowRight))
					this.m_uiToolbarManager.OwnedPopupForms.Remove(this.m_uiToolbarManager.ToolShadowRight);
				if (this.m_uiToolbarManager.OwnedPopupForms.Contains(this.m_uiToolbarManager.ToolShadowBottom))
					this.m_uiToolbarManager.OwnedPopupForms.Remove(this.m_uiToolbarManager.ToolShadowBottom);
                if (this.m_uiToolbarManager.OwnedPopupForms.Contains(this))
					this.m_uiToolbarManager.OwnedPopupForms.Remove(this);
				// Removing a handler that was never added, as when shadows were off in the
				// constructor, has no effect.
				this.m_uiToolbarManager.ToolShadowRight.Resize -= new EventHandler(this.m_uiToolbarManager_ToolShadowRight_Resize);
				this.m_uiToolbarManager.ToolShadowBottom.Resize -= new EventHandler(this.m_uiToolbarManager_ToolShadowBottom_Resize);

                this.m_uiToolbarManager = null;
            }

			this.m_band = null;
			this.m_owner = null;
			this.m_tool = null;

			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.Size = new System.Drawing.Size(300,300);
			this.Text = "ToolPopupForm";
		}
		#endregion

		public Tool DisplayTool
		{
			get{return this.m_tool;}
			set{this.m_tool = value;}
		}

		public DockableBand DisplayBand
		{
            get { return this.m_band; }
			set{this.m_band = value;}
		}

        internal ToolbarLayoutMode SharedSide
        {
            get { return this.sharedSide; }
            set { this.sharedSide = value; }
        }

		protected override void OnPaint(PaintEventArgs e)
		{
            // With neither a tool nor a band set, the popup is simply filled with Bisque.
            if (this.m_tool == null)
            {
                if (this.m_band != null)
                {
                    #region Band

                    // A floating band draws its own frame at the origin at its full size; a docked
                    // band is rendered off-screen, and only its MoreToolsArea slice is copied in.
                    bool isFloating = this.m_band.DockingArea == DockAreaTypes.Floating;

                    e.Graphics.FillRectangle(new SolidBrush(this.m_band.UiToolbarManager.ToolbarBackColor), 0, 0, this.m_band.MoreToolsArea.Width, this.m_band.MoreToolsArea.Height);
                    if (isFloating)
                    {
                        //draw the band
                        Rectangle r = Rectangle.Empty;
                        r.Size = this.m_band.Size;
                        this.m_band.DrawFloatingFrame(e.Graphics, r);
                    }
                    else //dump the image to a bitmap, and then draw that bitmap to the screen in the correct area.
                    {
                        // The bitmap reaches from the origin to BandArea's right and bottom edges,
                        // so the frame can be drawn at its real coordinates. The frame is drawn
                        // horizontal unless the band is docked Left or Right.
                        Bitmap b = new Bitmap(this.m_band.BandArea.Right, this.m_band.BandArea.Bottom);
                        Graphics panelGraphics = Graphics.FromImage(b);
                        e.Graphics.FillRectangle(new SolidBrush(this.m_band.UiToolbarManager.ToolbarBackColor), 0, 0, b.Width, b.Height);
                        this.m_band.DrawFrame(panelGraphics, this.m_band.BandArea,
                            (this.m_band.DockingArea != DockAreaTypes.Left)
                            && (this.m_band.DockingArea != DockAreaTypes.Right));
                        // Copies the MoreToolsArea rectangle of the band image, stretched to fill
                        // the client rectangle.
                        e.Graphics.DrawImage(b, this.ClientRectangle, m_band.MoreToolsArea.X, m_band.MoreToolsArea.Y, this.m_band.MoreToolsArea.Width, this.m_band.MoreToolsArea.Height, GraphicsUnit.Pixel);
                        panelGraphics.Dispose();
                        b.Dispose();
                    }

                    // Band popups in Office2003 style get no outline; other styles get a solid
                    // border in PopupBorderColor.
                    if (this.m_band.UiToolbarManager.ToolbarStyle != ToolbarStyles.Office2003)
					    ControlPaint.DrawBorder(e.Graphics, this.ClientRectangle, this.m_band.UiToolbarManager.PopupBorderColor, ButtonBorderStyle.Solid);

                    // Overdraws one border edge in the manager's BackColor, starting and ending a
                    // pixel in so that the corners keep the border colour. With a 100x40 client
                    // rectangle, Top draws from (1,0) to (99,0) and Down from (1,39) to (98,39).
                    switch (this.sharedSide)
					{
						case ToolbarLayoutMode.Top:
							e.Graphics.DrawLine(new Pen(new SolidBrush(this.m_band.UiToolbarManager.BackColor)), this.ClientRectangle.X + 1, this.ClientRectangle.Top, this.ClientRectangle.Right - 1, this.ClientRectangle.Top);
							break;
						case ToolbarLayoutMode.Right:
							e.Graphics.DrawLine(new Pen(new SolidBrush(this.m_band.UiToolbarManager.BackColor)), this.ClientRectangle.Right - 1, this.ClientRectangle.Top + 1, this.ClientRectangle.Right - 1, this.ClientRectangle.Bottom - 2);
							break;
						case ToolbarLayoutMode.Down:
							e.Graphics.DrawLine(new Pen(new SolidBrush(this.m_band.UiToolbarManager.BackColor)), this.ClientRectangle.X + 1, this.ClientRectangle.Bottom - 1, this.ClientRectangle.Right - 2, this.ClientRectangle.Bottom - 1);
							break;
						case ToolbarLayoutMode.Left:
							e.Graphics.DrawLine(new Pen(new SolidBrush(this.m_band.UiToolbarManager.BackColor)), this.ClientRectangle.Left, this.ClientRectangle.Top + 1, this.ClientRectangle.Left, this.ClientRectangle.Bottom - 2);
							break;
						default: break;
					}
                    #endregion
                }
                else
                {
                    e.Graphics.FillRectangle(Brushes.Bisque, this.ClientRectangle);
                }
            }
            else
            {
                #region Tool

                // The bitmap reaches from the origin to the tool's far corner, so Draw can paint
                // at the tool's own Location. For a tool at (10,2) sized 23x22, the bitmap is
                // 33x24 and the copied source rectangle is (10,2,23,22).
                Bitmap b = new Bitmap(this.m_tool.Location.X + this.m_tool.Size.Width, this.m_tool.Location.Y + this.m_tool.Size.Height);
                Graphics panelGraphics = Graphics.FromImage(b);
                panelGraphics.FillRectangle(new SolidBrush(this.m_tool.ParentBand.UiToolbarManager.ToolbarBackColor), 0, 0,b.Width, b.Height);
                this.m_tool.Draw(panelGraphics,this.m_tool.Location);
                e.Graphics.DrawImage(b, this.ClientRectangle, m_tool.Location.X, m_tool.Location.Y, this.m_tool.Size.Width, this.m_tool.Size.Height, GraphicsUnit.Pixel);
                panelGraphics.Dispose();
                b.Dispose();

                // Tool popups get the border in every style, unlike band popups.
                ControlPaint.DrawBorder(e.Graphics, this.ClientRectangle, this.m_tool.ParentBand.UiToolbarManager.PopupBorderColor, ButtonBorderStyle.Solid);

                switch (this.sharedSide)
                {
                    case ToolbarLayoutMode.Top:
                        e.Graphics.DrawLine(new Pen(new SolidBrush(this.m_tool.ParentBand.UiToolbarManager.BackColor)), this.ClientRectangle.X + 1, this.ClientRectangle.Top, this.ClientRectangle.Right - 1, this.ClientRectangle.Top);
                        break;
                    case ToolbarLayoutMode.Right:
                        e.Graphics.DrawLine(new Pen(new SolidBrush(this.m_tool.ParentBand.UiToolbarManager.BackColor)), this.ClientRectangle.Right - 1, this.ClientRectangle.Top + 1, this.ClientRectangle.Right - 1, this.ClientRectangle.Bottom - 2);
                        break;
                    case ToolbarLayoutMode.Down:
                        e.Graphics.DrawLine(new Pen(new SolidBrush(this.m_tool.ParentBand.UiToolbarManager.BackColor)), this.ClientRectangle.X + 1, this.ClientRectangle.Bottom - 1, this.ClientRectangle.Right - 2, this.ClientRectangle.Bottom - 1);
                        break;
                    case ToolbarLayoutMode.Left:
                        e.Graphics.DrawLine(new Pen(new SolidBrush(this.m_tool.ParentBand.UiToolbarManager.BackColor)), this.ClientRectangle.Left, this.ClientRectangle.Top + 1, this.ClientRectangle.Left, this.ClientRectangle.Bottom - 2);
                        break;
                    default: break;
                }
                #endregion
            }
		}


		/// <summary>
		/// Puts the bottom shadow directly below the popup, 4 pixels in from its left and Width-2
		/// wide, and the right shadow directly right of it, 4 pixels down and Height-2 tall. For
		/// example, a popup at (100,50) sized 120x80 gets a bottom shadow at (104,130) of 118x4 and
		/// a right shadow at (220,54) of 4x78.
		/// </summary>
		private void PositionShadows()
		{
			if(this.m_uiToolbarManager == null)
				return;

			// Only the bottom shadow's presence is checked, and that check gates the updates to
			// both shadows.
			if (this.m_uiToolbarManager.ToolShadowBottom != null)
			{
				this.m_uiToolbarManager.ToolShadowBottom.Width = this.Width - 2;
				this.m_uiToolbarManager.ToolShadowBottom.Height = 4; 
				Point loc = Point.Empty;
				loc.X = this.Left + 4; loc.Y = this.Bottom;
				this.m_uiToolbarManager.ToolShadowBottom.Location = loc; 	

				this.m_uiToolbarManager.ToolShadowRight.Width = 4; 
				this.m_uiToolbarManager.ToolShadowRight.Height = this.Height - 2; 
				loc = Point.Empty;
				loc.X = this.Right; loc.Y = this.Top + 4;
				this.m_uiToolbarManager.ToolShadowRight.Location = loc; 				
			}
		}

		/// <summary>
		/// Any change that moves the right shadow's width away from 4 snaps it back through
		/// PositionShadows. PositionShadows itself sets the width to 4, so the Resize it raises
		/// does not call back in.
		/// </summary>
		private void m_uiToolbarManager_ToolShadowRight_Resize(object sender, EventArgs e)
		{
			if(this.m_uiToolbarManager.ToolShadowRight.Width != 4)
				this.PositionShadows();
		}

		private void m_uiToolbarManager_ToolShadowBottom_Resize(object sender, EventArgs e)
		{
			if(this.m_uiToolbarManager.ToolShadowBottom.Height != 4)
				this.PositionShadows();
		}

		/// <summary>
		/// Paints only while the shadow is 4 pixels high. A dark-to-light gradient fills the strip.
		/// Then a black-to-white gradient fills a staircase, built from this popup's
		/// ClientRectangle, of four one-pixel rows, each shifted one pixel right and down and made
		/// one pixel wider.
		/// </summary>
		private void ToolShadowBottom_Paint(object sender, PaintEventArgs e)
		{
			if(this.m_uiToolbarManager.ToolShadowBottom.Height != 4)
				return;
			
			Point gradientStart = Point.Empty;
			Point gradientEnd = Point.Empty;
			gradientEnd.Y = 4;

			System.Drawing.Drawing2D.LinearGradientBrush topGrad = new System.Drawing.Drawing2D.LinearGradientBrush(gradientStart, gradientEnd, Color.DarkGray, Color.LightGray);
			e.Graphics.FillRectangle(topGrad, this.m_uiToolbarManager.ToolShadowBottom.ClientRectangle);

			// Create a gradient brush whose colors blend from
			// black to white.
			System.Drawing.Drawing2D.LinearGradientBrush brush = new System.Drawing.Drawing2D.LinearGradientBrush(gradientStart, gradientEnd,
				System.Drawing.Color.FromArgb(0, 0, 0), System.Drawing.Color.FromArgb(255, 255, 255) );

			// Build a stepped region from the client rectangle.
			Rectangle newRect = this.ClientRectangle;

			newRect.Width -= 3;
			newRect.Height = 1;
			Region r = new Region(newRect);
			newRect.Offset(1,1);
			newRect.Width += 1;
			r.Union(newRect);

			newRect.Offset(1,1);
			newRect.Width += 1;
			r.Union(newRect);

			newRect.Offset(1,1);
			newRect.Width += 1;
			r.Union(newRect);

			// Fill the region with the gradient brush.
			e.Graphics.FillRegion(brush,r);
		}

		/// <summary>
		/// Uses the same construction turned on its side: four one-pixel columns, each shifted one
		/// pixel right and down and made one pixel taller, with both gradients running across the
		/// 4-pixel width.
		/// </summary>
		private void ToolShadowRight_Paint(object sender, PaintEventArgs e)
		{
			if(this.m_uiToolbarManager.ToolShadowRight.Width != 4)
				return;

			Point gradientStart = Point.Empty;
			Point gradientEnd = Point.Empty;
			gradientEnd.X = 4;

			System.Drawing.Drawing2D.LinearGradientBrush leftGrad = new System.Drawing.Drawing2D.LinearGradientBrush(gradientStart, gradientEnd, Color.DarkGray, Color.LightGray);
			e.Graphics.FillRectangle(leftGrad, this.m_uiToolbarManager.ToolShadowRight.ClientRectangle);

			// Create a gradient brush whose colors blend from
			// black to white.
			System.Drawing.Drawing2D.LinearGradientBrush brush = new System.Drawing.Drawing2D.LinearGradientBrush(gradientStart, gradientEnd,
				System.Drawing.Color.FromArgb(0, 0, 0), System.Drawing.Color.FromArgb(255, 255, 255) );

			// Build a stepped region from the client rectangle.
			Rectangle newRect = this.ClientRectangle;

			newRect.Height -= 3;
			newRect.Width = 1;
			Region r = new Region(newRect);
			newRect.Offset(1,1);
			newRect.Height += 1;
			r.Union(newRect);

			newRect.Offset(1,1);
			newRect.Height += 1;
			r.Union(newRect);

			newRect.Offset(1,1);
			newRect.Height += 1;
			r.Union(newRect);
			
			// Fill the region with the gradient brush.
			e.Graphics.FillRegion(brush,r);
		}
		
		/// <summary>
		/// Every resize and every move of the popup drags the shadows along with it.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			PositionShadows();
		}

		protected override void OnLocationChanged(EventArgs e)
		{
			PositionShadows();
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			//No need. All paint is done in OnPaint event.
		}

		/// <summary>
		/// Declared with new, so it hides Control.Visible rather than overriding it. The shadow
		/// handling runs only when the popup is reached through a ToolPopupForm reference.
		/// </summary>
		new public bool Visible
		{
			get{return base.Visible;}
			set
			{	
				if(value)
				{
					if (this.m_uiToolbarManager.ShowPopupShadow)
					{
                        if (this.m_uiToolbarManager.ToolbarStyle == ToolbarStyles.Office2003
                            || this.m_uiToolbarManager.ToolbarStyle == ToolbarStyles.OfficeXP)
                        {
						//shadow to be displayed at the bottom of the popup form
						User32.SetWindowPos(this.m_uiToolbarManager.ToolShadowBottom.Handle, HWND_NOTOPMOST, this.Left + (4), this.Bottom, this.Width -2, 4, SWP_NOACTIVATE | SWP_SHOWWINDOW);
						User32.SetWindowPos(this.m_uiToolbarManager.ToolShadowRight.Handle, HWND_NOTOPMOST, this.Right, this.Top + (4), 4, this.Height - 2, SWP_NOACTIVATE | SWP_SHOWWINDOW);
                        }
					}
					base.Visible = value;
				}
				else
				{
					if (this.m_uiToolbarManager.ShowPopupShadow)
					{
                        if (this.m_uiToolbarManager.ToolbarStyle == ToolbarStyles.Office2003
                            || this.m_uiToolbarManager.ToolbarStyle == ToolbarStyles.OfficeXP)
                        {
                            // Hiding also unregisters each shadow from the owner's form and from
                            // OwnedPopupForms, undoing the constructor's registration.
                            this.m_uiToolbarManager.ToolShadowBottom.IsVisible = false;
						if (m_owner.FindForm() != null)
							m_owner.FindForm().RemoveOwnedForm(this.m_uiToolbarManager.ToolShadowBottom);
                        
                        this.m_uiToolbarManager.OwnedPopupForms.Remove(this.m_uiToolbarManager.ToolShadowBottom);

                        this.m_uiToolbarManager.ToolShadowRight.IsVisible = false;
						if (m_owner.FindForm() != null)
							m_owner.FindForm().RemoveOwnedForm(this.m_uiToolbarManager.ToolShadowRight);
                        
                        this.m_uiToolbarManager.OwnedPopupForms.Remove(this.m_uiToolbarManager.ToolShadowRight);
                    }
					}
					base.Visible = false;
				}
			}
		}

		/// <summary>
		/// Runs after the base close handling and hides whichever shadow is still visible; it does
		/// not unregister them.
		/// </summary>
		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed (e);

            if (this.m_uiToolbarManager.ToolShadowBottom != null
                && this.m_uiToolbarManager.ToolShadowBottom.IsVisible)
            {
				this.m_uiToolbarManager.ToolShadowBottom.IsVisible = false;
            }
            
            if (this.m_uiToolbarManager.ToolShadowRight != null 
                && this.m_uiToolbarManager.ToolShadowRight.IsVisible)
            {
				this.m_uiToolbarManager.ToolShadowRight.IsVisible = false;
            }
		}
	}
}
