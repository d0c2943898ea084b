/*
 * A Windows Forms control that draws a framed panel and handles a row of caption buttons. The
 * chosen border style picks a renderer, and that renderer supplies the border extents behind
 * DisplayRectangle, the test for whether a point is in the caption, the painting and any
 * transparent margins. Mouse events that fall inside the caption are passed to Action, which
 * tracks hover and press state on the buttons, captures the mouse while a button is held, keeps
 * the caption tooltip up to date and raises ButtonClicked on release. The Buttons collection is
 * created on first use and tied to this panel, so changes to it repaint the panel.
 */
using System;
using System.Windows.Forms;
using System.Runtime.Serialization.Formatters;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Design;
using System.ComponentModel;
using DataDynamics.SharpUI.Panels.Design;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Panel Control
	/// </summary>
	[Serializable]
	[ToolboxItem(false)]
	[Designer(typeof(UiPanelDesigner))]
	[DefaultProperty("Caption")]
	[DefaultEvent("ButtonClicked")]
	[ToolboxBitmap(typeof(UiPanel), "Res.UiPanel.ico")]
	internal class UiPanel : Control
	{
		/// <summary>
		/// Holds the value last given to FrameStyle; the renderer built from it is stored
		/// separately in border.
		/// </summary>
		private PanelBorderStyle borderStyle;
		/// <summary>
		/// Null for styles that have no renderer; the FrameRenderer getter then substitutes the
		/// shared defaultBorder.
		/// </summary>
		PanelRenderer	border;		// border used by this panel

		// tooltip of the caption, created on first use
		private ToolTip CaptionToolTip
		{
			// Any read creates the tooltip, including the null test in Action, so that test always
			// passes.
			get
			{
				if (tooltip == null)
					tooltip = new ToolTip(new Container());

				return tooltip;
			}
		}


		#region Properties
		
		/// <summary>
		/// When a PanelButton has been clicked
		/// </summary>
		[Category("#Panel")]
		public event EventHandler ButtonClicked;

		// border color
		[Category("Appearance")]
		public System.Drawing.Color BorderColor
		{
			// Backed by the captionBackColor field; setting it only repaints and, unlike
			// BorderWidth, does not relayout.
			get{return captionBackColor;}
			set{captionBackColor = value;Invalidate();}
		}

		// color of caption text
		[Category("Caption Appearance")]
		 public System.Drawing.Color CaptionColor
		{
			get{return captionForeColor;}
			set{captionForeColor = value;Invalidate();}
		}

		// caption font
		[Category("Caption Appearance")]
		[DefaultValue(null)]
		public System.Drawing.Font CaptionFont
		{
			get
			{
				// A null font falls back to the parent's font, and with no parent the result is
				// null.
				if (captionFont == null && null != Parent) 
					return Parent.Font;

				return captionFont;
			}
			set
			{
				// Setting null here brings back the parent fallback.
				captionFont = value;
				Invalidate();
				PerformLayout();
			}
		}

		/// <summary>
		/// Border look & style
		/// </summary>
		[DefaultValue(PanelBorderStyle.Shadow)]
		[Category("Appearance")]
		internal PanelBorderStyle FrameStyle
		{
			// return border style
			get
			{
				return borderStyle;
			}
			set
			{
				borderStyle = value;
				// A new renderer is built on every assignment; the numeric arguments are passed as
				// they stand. Liquid also gets a caption layout, and None and Custom fall to the
				// default, which stores null so the getter returns the shared defaultBorder.
				switch(borderStyle)
				{
					case PanelBorderStyle.Flat:
						FrameRenderer = new ClassicPanelRenderer(0, 2);
						break;
					case PanelBorderStyle.Bevel:
						FrameRenderer = new ShadowPanelRenderer(75, 25);
						break;
					case PanelBorderStyle.Embos:
						FrameRenderer = new ShadowPanelRenderer(25, 75);
						break;
					case PanelBorderStyle.Shadow:
						FrameRenderer = new ShadowPanelRenderer(-100, 100);
						break;
					case PanelBorderStyle.SolidFrame:
						FrameRenderer = new SkinPanelRenderer(4, "SolidFrame.png", 18, 18, 26, 26, 2, 2, 6, 6, false);
						break;
					case PanelBorderStyle.BrushedMetal:
						FrameRenderer = new SkinPanelRenderer(2, "BrushedMetal.png", 18, 18, 22, 22, 2, 2, 6, 6, false);
						break;
					case PanelBorderStyle.Bubble:
						FrameRenderer = new SkinPanelRenderer(2, "Bubble.png", 26, 26, 30, 30, 2, 12, 8, 20, false);
						break;
					case PanelBorderStyle.Film:
						FrameRenderer = new SkinPanelRenderer(2, "FilmStrip.png", 14, 20, 10, 17, 2, 10, 2, 12, false);
						break;
					case PanelBorderStyle.Liquid:
						FrameRenderer = new SkinPanelRenderer(0, "Liquid.png", 13, 44, 20, 40, 2, 8, 6, 11, true);
						((SkinPanelRenderer)FrameRenderer).SetCaptionLayout(3, 30, 6, 30);
						break;
					default:
						FrameRenderer = null;
						break;
				}
				//
				Invalidate();
				// Relayout is needed because the new renderer may report different border extents,
				// which DisplayRectangle reads.
				PerformLayout();
			}
		}

		/// <summary>
		/// Border width
		/// </summary>
		[Category("Appearance"),
		 DefaultValue(4)]
		public int BorderWidth
		{
			// Backed by captionHeight, which starts at 4 to match DefaultValue(4).
			get{return captionHeight;}
			set{captionHeight = value;Invalidate();PerformLayout();}
		}

		/// <summary>
		/// Collection to hold CaptionButtons
		/// </summary>
		[Category("Caption Appearance"),
		 DescriptionAttribute("Collection of caption buttons"),
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ButtonsCollection Buttons
		{
			// The collection is created lazily and bound to this panel, which becomes the owner of
			// every button added through it.
			get
			{
				// create a new collection if not already there
				if (buttonsCollection == null)
					buttonsCollection = new ButtonsCollection(this);
				//
				return buttonsCollection;
			}
		}

		/// <summary>
		/// Alignment of caption string
		/// </summary>
		[DefaultValue(CaptionAlignment.TopLeft)]
		[Category("Caption Appearance")]
		public CaptionAlignment CaptionAlignmentMode
		{
			get{return captionAlignment;}
			set{captionAlignment = value;Invalidate();PerformLayout();}
		}

		public override Rectangle DisplayRectangle
		{
			get
			{
				// The client area is shrunk by the renderer's extents and clamped at zero:
				// ClientSize 100x50 with extents 4, 20, 4, 4 gives (4, 20, 92, 26), and a width of
				// 6 gives 0, not -2.
				Size sz = ClientSize;
				int x = 0;
				int y = 0;
				int r = 0;
				int b = 0;
				//
				FrameRenderer.GetBorderExtents(this, out x, out y, out r, out b);
				//
				return new Rectangle(x, y, Math.Max(sz.Width - x - r, 0), Math.Max(sz.Height - y - b, 0));
			}
		}

		[Browsable(false)]
		public override Image BackgroundImage
		{
			get
			{
				return base.BackgroundImage;
			}
			set
			{
				base.BackgroundImage = value;
			}
		}

		/// <summary>
		/// text at the caption
		/// </summary>
		[Category("Caption Appearance")]
		[Localizable(true)]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				// Relayout only when the text switches between empty and non-empty: "" to "A"
				// gives true, while "A" to "B" gives false and only repaints.
				bool createTextLayout =  value == string.Empty ^ base.Text == string.Empty;
				base.Text = value;
				Invalidate();
				if (createTextLayout)
					PerformLayout();
			}
		}

		/// <summary>
		/// Border style
		/// </summary>
		[Browsable(false),
		 EditorBrowsable(EditorBrowsableState.Never)]
		internal PanelRenderer FrameRenderer
		{
			// return border object
			get
			{
				// Falling back to defaultBorder means this getter never returns null, which
				// DisplayRectangle, painting and mouse handling depend on.
				if (border == null)
					return defaultBorder;

				return border;
			}

			set
			{
				border = value;
			}
		}
		public UiPanel()
		{
			// set our user draw style
			//
			SetStyle(ControlStyles.ContainerControl, true);
			// With UserPaint and AllPaintingInWmPaint, all drawing happens in OnPaintBackground
			// and OnPaint, DoubleBuffer stops flicker, and ResizeRedraw repaints the panel on
			// every resize.
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.ResizeRedraw, true);
			//
			TabStop = false;
			// Assigning through the property builds the shadow renderer, so a new panel has a real
			// frame that matches the DefaultValue.
			FrameStyle = PanelBorderStyle.Shadow;
		}

		#endregion

		
		#region CUSTOM Code
		protected override void OnMouseMove(System.Windows.Forms.MouseEventArgs me)
		{
			base.OnMouseMove(me);
			// Movement outside the caption counts as leaving, so button highlights clear as soon
			// as the pointer moves into the body of the panel.
			if (FrameRenderer.IsInsideCaption(me.X, me.Y))
				Action(me.X, me.Y, MouseAction.Hover);
			else
				Action(-1, -1, MouseAction.Leave);
		}
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			Action(-1, -1, MouseAction.Leave);
		}
		protected override void OnMouseDown(MouseEventArgs me)
		{
			base.OnMouseDown(me);
			if (FrameRenderer.IsInsideCaption(me.X, me.Y))
			{
				// Only the left button presses or releases caption buttons, and only inside the
				// caption.
				if (me.Button == MouseButtons.Left)
					Action(me.X, me.Y, MouseAction.Press);
			}
		}
		protected override void OnMouseUp(MouseEventArgs me)
		{
			base.OnMouseUp(me);
			if (FrameRenderer.IsInsideCaption(me.X, me.Y))
			{
				if (me.Button == MouseButtons.Left)
					Action(me.X, me.Y, MouseAction.Release);
			}
		}
		/// <summary>
		/// A small state machine for the caption buttons. It finds the button under the point,
		/// resets the one hit previously, updates the tooltip, then picks the new state from the
		/// action and the mouse capture.
		/// </summary>
		private void Action(int x, int y, MouseAction action)
		{
			// handle leaving
			if (action == MouseAction.Leave)
			{
				// remove all pressing and highlight effects
				bool rc = false;
				// Every button that is not Normal is reset, and there is one invalidate for all of
				// them. A disabled button reports Disabled, so it is reset and counted as a change
				// here too.
				foreach(PanelButton button in Buttons)
				{
					if (button.buttonState != PanelButtonState.Normal)
					{
						button.buttonState = PanelButtonState.Normal;
						rc = true;
					}
				}
				// redraw the button ?
				if (rc)
					Invalidate();
				// tell that we dont have captured the mouse
				Capture = false;
				return;
			}

			// get hit item under mouse cursor ?
			PanelButton hotitem = null;
			// When several hit rectangles overlap the point, the first button in collection order
			// wins.
			foreach(PanelButton button in Buttons)
			{
				if (button.hitBounds.Contains(x, y))
				{
					hotitem = button;
					break;
				}
			}

			// When the pointer moves from one button to another, the old one goes back to Normal
			// and only its rectangle is repainted.
			if (lastbutton != hotitem &&  null != lastbutton)
			{
				lastbutton.buttonState = PanelButtonState.Normal;
				Invalidate(lastbutton.hitBounds);
			}

			// tooltip info ?
			if ((CaptionToolTip != null) && (action == MouseAction.Hover) && (!Capture))
			{
				// The tooltip follows the hovered button, or empty text over bare caption space.
				// It is not updated while a button is held, and SetToolTip is called only when the
				// text actually changes.
				string tooltipcaption;
				//
				if (hotitem != null)
					tooltipcaption = hotitem.Tooltip;
				//
				else 
					tooltipcaption = string.Empty;
				//
				if (CaptionToolTip.GetToolTip(this) != tooltipcaption)
					CaptionToolTip.SetToolTip(this, tooltipcaption);	// set string
			}

			// action for item below mouse pointer ?
			if ( null == hotitem )
				return;


			// Starts from the current state, which reads as Disabled for a button that is not
			// enabled.
			PanelButtonState ChangeState = hotitem.buttonState;

			// Capture means a press began on an enabled button. Release returns it to Normal,
			// clicks it if enabled and ends the capture, and any other action keeps an enabled
			// button pressed.
			if (Capture)
			{
				// button up ?
				if (action == MouseAction.Release)
				{
					ChangeState = PanelButtonState.Normal;

					// fire ButtonClicked event
					if (hotitem.Enabled)
					   OnButtonClicked(hotitem, new EventArgs());
					//
					Capture=false;
				}
				// if inside button then make it pressed
				else if (hotitem.Enabled)
					ChangeState = PanelButtonState.Pressed;
			}
			// pushed down ?
			else if (action == MouseAction.Press)
			{
				// enabled button ?
				if (hotitem.Enabled)
				{
					// Capturing the mouse keeps mouse events coming to this panel while the button
					// is held.
					ChangeState = PanelButtonState.Pressed;
					Capture = true;
				}
			}
			// otherwise, unless pressed
			else if (hotitem.buttonState != PanelButtonState.Pressed)
			{
				// make it as normal
				ChangeState = PanelButtonState.Normal;
			}

			// redraw button if state has changed
			if (hotitem.buttonState != ChangeState)
			{
				// Only the button's hit rectangle is repainted, not the whole panel.
				hotitem.buttonState = ChangeState;

				// redraw button area
				Invalidate(hotitem.hitBounds);
			}
			// Reached only when a button was hit, so lastbutton keeps the last hit button while
			// the pointer is over empty caption space.
			lastbutton = hotitem;
		}
		#endregion
		#region Paint/Drawing
		/// <summary>
		/// The renderer draws the frame, caption and buttons.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			// draw caption background
			FrameRenderer.Draw(e, this);
		}
		protected override void OnPaintBackground(PaintEventArgs e)
		{
			// The float clip bounds are truncated to whole pixels.
			Rectangle clip = new Rectangle((int)e.Graphics.ClipBounds.X, (int)e.Graphics.ClipBounds.Y, (int)e.Graphics.ClipBounds.Width, (int)e.Graphics.ClipBounds.Height);
			if (FrameRenderer.HasTransparentArea(this))
			{
				// Bounds is in parent coordinates, so it is moved to the origin and then inset by
				// the transparent margins: a 200x100 panel with margins 2, 2, 6, 6 gives (2, 2,
				// 192, 92).
				Rectangle backRect = Bounds;
				backRect.Location = Point.Empty;
				int left = 0;
				int top = 0;
				int right = 0;
				int bottom = 0;
				FrameRenderer.GetTransparentBorderExtents(this, out left, out top, out right, out bottom);
				backRect.Offset(left, top);
				backRect.Width -= left + right;
				backRect.Height -= top + bottom;
				if (backRect.IntersectsWith(clip))
				{
					if (backRect.Contains(clip))
						e.Graphics.FillRectangle(new SolidBrush(BackColor), clip);
					else
					{
						// Partial overlap fills the clip with the parent's color and then paints
						// this panel's color over the overlap. This path and the one below read
						// Parent.BackColor, so they assume the panel has a parent.
						e.Graphics.FillRectangle(new SolidBrush(Parent.BackColor), clip);
						Rectangle thisZone = clip;
						thisZone.Intersect(backRect);
						e.Graphics.FillRectangle(new SolidBrush(BackColor), thisZone);
					}
				}
				else
					e.Graphics.FillRectangle(new SolidBrush(Parent.BackColor), clip);
			}
			else
				e.Graphics.FillRectangle(new SolidBrush(BackColor), clip);
		}
		#endregion

		#region Event Handling
		#region Overrides
		protected override void OnFontChanged(EventArgs e)
		{
			// Repaints, raises FontChanged, then relayouts, since a null CaptionFont falls back to
			// the parent's font rather than this control's.
			Invalidate();
			base.OnFontChanged(e);
			PerformLayout();
		}
		#endregion
		#endregion
		
		#region Internal methods
		/// <summary>
		/// The clicked PanelButton is passed as the sender, not the panel.
		/// </summary>
		protected virtual void OnButtonClicked(PanelButton sender, EventArgs e)
		{
			if (ButtonClicked != null)
				ButtonClicked(sender, e);
		}

		#endregion

		#region CUSTOM members
		[NonSerialized]
		private ToolTip			tooltip=null;		// tooltip of the caption
		/// <summary>
		/// The button found by the last Action call, reset to Normal when the pointer reaches
		/// another button.
		/// </summary>
		private PanelButton lastbutton=null;	// last used pannel button
		// home of the shared static blank border
		[NonSerialized]
		private static PanelRenderer defaultBorder = new NullPanelRenderer();

		// stuff
		private int captionHeight = 4;
		private CaptionAlignment captionAlignment = CaptionAlignment.TopLeft;
		private ButtonsCollection buttonsCollection=null;
		private Color captionBackColor = SystemColors.Control;
		private Color captionForeColor = SystemColors.ControlText;
		private Font captionFont = null;

		// mouse actions on the caption
		private enum MouseAction
		{
			/// <summary>
			/// Hover and Leave come from movement, and Press and Release come from left-button
			/// clicks inside the caption.
			/// </summary>
			Hover = 0,
			Leave = 1,
			Press = 2,
			Release = 3
		}
		#endregion
	}
}
