/*
 * Base for input controls that carry a collection of UiControlButton objects at their left or
 * right edges. Changes to the collection, to RightToLeft or to the layout run
 * AdjustContentRectangle, which places each button inside the border offsets, and AdjustHeightTo.
 * When AutoSize is on, AdjustHeightTo sizes the control from the font, any picture and the border,
 * and font changes also run it. EditorRectangle gives derived controls the space that remains
 * after the border, rounded corners, picture and shown buttons. Geometry that depends on the style
 * comes from GetStyle, which resolves the first control style for the current draw state; callers
 * dispose that style after use.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using DataDynamics.Shared;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
    /// <summary>
    /// ToolboxItem(false) keeps this base class out of the designer toolbox.
    /// </summary>
    [ToolboxItem(false)]
	[Description("Implements the basic functionality required by controls with buttons collection.")]
	public class UiControlWithButtonCollectionBase : UiControlBase
	{
		private Size m_buttonSize = new Size(17, 17);
		private ShowButton m_showControlButtons = ShowButton.ShowButtonAlways;
		private UiControlButtonCollection m_buttons = null;
		private ImageList m_imageList = null;

		/// <summary>
		/// Starts with no buttons and with AutoSize on; a change to the buttons lays the control
		/// out again.
		/// </summary>
		public UiControlWithButtonCollectionBase() : base()
		{
			// The collection is created once and Buttons has no setter, so this single
			// CollectionChanged subscription lasts for the control's lifetime.
			m_buttons = new UiControlButtonCollection();
			m_buttons.CollectionChanged += new EventHandler(OnButtonsChanged);
			// The FixedHeight style bit is the only storage for AutoSize.
			SetStyle(ControlStyles.FixedHeight, true);
		}

		#region Settable Properties

		/// <summary>
		/// Gets or sets a value indicating whether the control is resized
		/// to fit its content.
		/// </summary>
		[DefaultValue(true)]
		[Category("Behavior")]
		[Description("Enables automatic resizing based on font size.")]
		[Browsable(true)]
		public virtual bool AutoSize
		{
			get
			{
				return GetStyle(ControlStyles.FixedHeight);
			}
			set
			{
				// Compares against the non-virtual GetAutoSize, so an override of the AutoSize
				// getter does not change this no-change test. A real change stores the bit and
				// recomputes the height at once.
				if(GetAutoSize()==value) return;

				SetStyle(ControlStyles.FixedHeight,value);

				AdjustHeightTo();
			}
		}

		/// <summary>
		/// Returns the collection of UiControlButton.
		/// </summary>
		[Category("Appearance")]
		[Description("")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(UiControlButtonTypeEditor),typeof(System.Drawing.Design.UITypeEditor))]
		public UiControlButtonCollection Buttons
		{
			get
			{
				return m_buttons;
			}
		}

		/// <summary>Gets and sets the image list to draw button images from.</summary>
		[DefaultValue(null)]
		[Category("Appearance")]
		[Description("The image list to get images to display on a control buttons.")]
		public ImageList ImageList
		{
			get
			{
				return m_imageList;
			}
			set 
			{
				// Only a different list is pushed to the current buttons; buttons added later
				// receive it in OnButtonsChanged.
				if(m_imageList != value) 
				{
					m_imageList = value; 
                    foreach (UiControlButton button in m_buttons)
                    {
                        button.ImageList = m_imageList;                    
                    }
				}
			}
		}

		/// <summary>
		/// Returns or sets whether and when the combo button is shown.
		/// </summary>
		[DefaultValue(ShowButton.ShowButtonAlways)]
		[Category("Appearance")]
		[Description("Returns or sets whether and when the combo button is shown.")]
		[Browsable(true)]
		internal ShowButton ShowControlButtons
		{
			get 
            {
                return m_showControlButtons;                
            }
			set
			{
                try
                {
					// An undefined enum value throws before anything changes. A real change reruns
					// resize handling and repaints, because whether buttons are shown affects
					// EditorRectangle.
					if(!Enum.IsDefined(typeof(ShowButton),value))
						throw new InvalidEnumArgumentException("ShowButton",(int)value,typeof(ShowButton));
                
                    if(m_showControlButtons == value) 
                        return;

					m_showControlButtons = value;
					OnResize(EventArgs.Empty);
                    Invalidate();
				}
				catch(Exception exc)
				{
					throw exc;
				}
			}
		}

		public override RightToLeft RightToLeft
		{
			get
			{
				return base.RightToLeft;
			}
			set
			{
				if(base.RightToLeft == value) 
					return;

				base.RightToLeft = value;
				// Runs layout again with RightToLeft as the affected property, so OnLayout places
				// the buttons again and checks the height.
				OnLayout(new LayoutEventArgs(this,"RightToLeft"));
			}
		}

		#endregion
		#region Derived Properties

		protected override Rectangle ContentRectangle
		{
			get
			{
				bool hasBorders = HasBorders;
				
                Rectangle rect = ClientRectangle;

				// The border inset depends on the flat style: 1 pixel per side for Flat, System,
				// Popup and Office2007, 2 for Standard, and none when the style has no border. For
				// example, a 100x21 client area under Standard with borders gives (2,2,96,17). Any
				// other flat style takes its content area from the resolved UiStyle, or the whole
				// client area when no style resolves.
				switch(GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Flat:
					case UiFlatStyle.System:
                    case UiFlatStyle.Popup:
                    case UiFlatStyle.Office2007:
						if(hasBorders)
							rect.Inflate(-1,-1);
						return OffsetContentRectangle(rect);
					case UiFlatStyle.Standard:
						if(hasBorders)
							rect.Inflate(-2,-2);
						return OffsetContentRectangle(rect);
				}

				UiStyle style = GetStyle();
				if(style!=null)
				{
					UiStyleInfo info = new UiStyleInfo(style);
					rect = info.GetContentRectangle(base.ClientRectangle);
					rect = OffsetContentRectangle(rect);
					style.Dispose();
				}

				return rect;
			}
		}

		protected virtual Rectangle EditorRectangle
		{
			get
			{
				// Starts one pixel inside the content area; a rounded top-left or bottom-left
				// corner then moves the left edge in by RadiusX.
				Rectangle contentRect = ContentRectangle;
				Rectangle rect = Rectangle.Inflate(contentRect,-1,-1);

				Rectangle rectPicture = PictureRectangle;
				
				if(rectPicture!=Rectangle.Empty)
				{
					UiStyle style = GetStyle();
					ImageAlignment ialign = style==null?ImageAlignment.MiddleLeft:style.ImageAlignment;

					if(style!=null && ((style.Corners.RoundedCorners & RoundedCornerFlags.TopLeft)>0 || 
                       (style.Corners.RoundedCorners & RoundedCornerFlags.BottomLeft)>0 ))
						{
							rect.Width -= style.Corners.RadiusX;
							rect.X +=style.Corners.RadiusX;
						}
					ButtonPainter.DisposeStyle(style);

					// A picture on the near side moves the left edge right by its width, and one
					// on the far side trims the width. Both changes are capped at the remaining
					// width, so the width never goes below zero.
					StringAlignment alignment = ButtonPainter.ImageAlignToStringAlignmentRtl(ialign, RightToLeft);
					if(alignment == StringAlignment.Near)
					{
						rect.X += Math.Min(rectPicture.Width,rect.Width);						
						rect.Width -= Math.Min(rectPicture.Width,rect.Width);
					}
					else if(alignment == StringAlignment.Far)
						rect.Width -= Math.Min(rectPicture.Width,rect.Width);
				}
				else
				{
					UiStyle style = GetStyle();

					if(style!=null && ((style.Corners.RoundedCorners & RoundedCornerFlags.TopLeft)>0 || 
						(style.Corners.RoundedCorners & RoundedCornerFlags.BottomLeft)>0 ))
					{
						rect.Width -= style.Corners.RadiusX;
						rect.X +=style.Corners.RadiusX;
					}

					ButtonPainter.DisposeStyle(style);				
				}

				// Buttons take space only when shown: always, or while the control has focus. Each
				// button's width is removed, clamped at 0, and a left-aligned button also moves X.
				// Example: content 100 wide gives 98; a 16-pixel near picture leaves X+16 and
				// width 82; two 17-pixel right buttons leave 48.
				if(ShowControlButtons == ShowButton.ShowButtonAlways || 
                  (ShowControlButtons == ShowButton.ShowButtonFocused && this.Focused))
				{
					foreach(UiControlButton button in this.Buttons)
					{
						rect.Width= Math.Max(rect.Width - button.Bounds.Width,0);						
						if(ButtonPainter.ResolveButtonAlignment(this,button.ButtonAlignment) == ButtonAlignment.Left)
							rect.X +=button.Bounds.Width;
					}
				}
				return rect;
			}
		}

		protected virtual Rectangle PictureRectangle
		{
			get
			{
				// A picture width of zero, as in this base class, means no picture and an empty
				// rectangle.
				if(PictureSize.Width==0)
					return Rectangle.Empty;

				Rectangle rect = ContentRectangle;
				rect.Inflate(-1,-1);				

				UiStyle style = GetStyle();
				ImageAlignment ialign = style==null?ImageAlignment.MiddleLeft:style.ImageAlignment;
                ButtonPainter.DisposeStyle(style);

                Rectangle rectPicture = ButtonPainter.AlignSizeToImage(rect,PictureSize,ialign,RightToLeft);							
				if(style!=null)
					style.Dispose();
								
				return rectPicture;
			}
		}

		/// <summary>
		/// The base returns Size.Empty, so PictureRectangle stays empty and AdjustHeightTo uses
		/// only the font unless a derived control overrides this.
		/// </summary>
		protected virtual Size PictureSize
		{
			get
			{
				return Size.Empty;
			}
		}

		private bool HasBorders
		{
			get
			{
				// Borders are assumed when no style resolves; a border of zero width or of style
				// None counts as no border.
				UiStyle style = GetStyle();
				if(style==null)
					return true;

				bool hasBorders = true;
				if(style.Border.Width==0 || 
					style.Border.Style == DataDynamics.Shared.BorderStyle.None)
					hasBorders = false;

				style.Dispose();
				return hasBorders;
			}
		}

		private Rectangle OffsetContentRectangle(Rectangle clientRect)
		{			
			if(ShowControlButtons != ShowButton.ShowButtonAlways && 
			   ShowControlButtons ==  ShowButton.ShowButtonFocused && !Focused)
				return clientRect;
			return clientRect;
		}

		protected internal virtual DrawState BackgroundDrawState
		{
			get
			{
				// The order of these checks sets precedence: design mode, then disabled, then
				// focus, then the mouse over the control. The hover test compares the screen
				// cursor position with the control's bounds converted to screen coordinates.
				// GetStyle resolves its style for this state, so geometry can change with focus
				// and hover.
				if(DesignMode)return DrawState.Normal;
				if(!Enabled)return DrawState.Disabled;
				if(Focused)return DrawState.Focused;

				Point pt = Cursor.Position;
				Rectangle bounds = new Rectangle(PointToScreen(new Point(0,0)),Size);
				if(bounds.Contains(pt))
					return DrawState.Hot;
				return DrawState.Normal;
			}
		}
		#endregion

		

		#region Events

		protected override void OnInit()
		{
			// Both helpers do nothing while Initializing is true.
			base.OnInit();

			AdjustContentRectangle();
			AdjustHeightTo();
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
            // Skipped during initialization and for layout caused by a Parent change. Every other
            // layout, including those this class raises for Buttons and RightToLeft, places the
            // buttons again and resizes before the base handles the event.
            if (!Initializing && e.AffectedProperty != "Parent")
            {
                AdjustContentRectangle();
                AdjustHeightTo();
            }
            base.OnLayout(e);
		}

		protected override void OnFontChanged(EventArgs e)
		{
			// The height depends on the font height, so it is recomputed before the base raises
			// FontChanged.
			AdjustHeightTo();
			base.OnFontChanged (e);			
		}

		#endregion

		#region Private Methods

		private int AdjustHeightTo()
		{
			if(Initializing)
				return Height;

            if (!AutoSize)
			{
				return Height;
			}

            // Text gets at least 15 pixels even with a smaller font. borderSize is the flat-style
            // border width plus whatever the content rectangle loses from the full height.
            // Example: font height 13, bounds height 21, content height 17, border width b gives
            // Height = max(15, picture height) + b + 4.
            int hMin = Math.Max(Font.Height, 15);

			Rectangle rect = ContentRectangle;
			int borderSize = ButtonPainter.GetFlatStyleBorderWidth(GetEffectiveFlatStyle()) + (this.Bounds.Height- rect.Height);
			
            Height = Math.Max(hMin + borderSize, PictureSize.Height + borderSize);

			return Height;
		}

		private UiStyle GetStyle()
		{			
			DrawState drawState = BackgroundDrawState;
			UiControlStylesBase styles = ControlUIStyles;
			if(styles==null)
				return null;            
			// Only the first entry of ControlUIStyles is resolved, for the current
			// BackgroundDrawState; the result may be null, and callers dispose it.
			return ButtonPainter.ResolveControlStyle(styles[0],drawState,this,false,(PartFlags)47);
		}

		private void OnButtonsChanged(object sender,EventArgs e)
        {
            // A collection change is treated as a layout change, so buttons are placed again. The
            // image list is then reassigned to every button, which covers any button just added.
            OnLayout(new LayoutEventArgs(this,"Buttons"));
			
            foreach (UiControlButton button in this.m_buttons)
			{
				button.ImageList = this.ImageList;
			}
			Invalidate();
		}

        private void AdjustContentRectangle()
        {
            if (Initializing)
                return;

            UiStyle style = GetStyle();
            // Default offsets, used when no style resolves: 2 pixels per side for Standard and 1
            // for the others.
            int offsetLeft = (GetEffectiveFlatStyle() == UiFlatStyle.Standard) ? 2 : 1;
            int offsetTop = offsetLeft;
            int offsetBottom = offsetLeft;
            int offsetRight = offsetLeft;
            int width = ClientRectangle.Width;

            if (style != null)
            {
                // Caps the border width on the resolved style (2 for Standard, 1 for the other
                // flat styles, uncapped for Office2007) before UiStyleInfo derives the content
                // offsets from it. The style is disposed right after.
                switch (GetEffectiveFlatStyle())
                {
                    case UiFlatStyle.Standard:
                        style.Border.Width = Math.Min(style.Border.Width, (short)2);
                        break;
                    case UiFlatStyle.Office2007:
                        break;
                    default:
                        style.Border.Width = Math.Min(style.Border.Width, (short)1);
                        break;
                }

                UiStyleInfo info = new UiStyleInfo(style);
                offsetLeft = info.ContentOffsetLeft;
                offsetTop = info.ContentOffsetTop;
                offsetBottom = info.ContentOffsetBottom;
                offsetRight = info.ContentOffsetRight;
                
                ButtonPainter.DisposeStyle(style);                
            }

            // Left-aligned buttons are placed left to right in collection order, starting at
            // offsetLeft. Example: offsetLeft 1 and widths 17 and 20 give X 1 and X 18. Each spans
            // the client height less the top and bottom offsets.
            int next = offsetLeft;
            int prev = offsetLeft;
            foreach (UiControlButton button in this.Buttons)
            {
                // The width comes from the button's image, not from earlier bounds, so it is known
                // before the first placement.
                int buttonWidth = button.Bounds.Width;
                if (ButtonPainter.ResolveButtonAlignment(this, button.ButtonAlignment) == ButtonAlignment.Left)
                {

                    prev = next;
                    next += buttonWidth;
                    Rectangle rect = new Rectangle(prev, offsetTop, buttonWidth, ClientRectangle.Height - (offsetTop + offsetBottom));
                    button.SetBounds(rect);

                }
            }

            // Right-aligned buttons are placed from the last one backwards, so the last one in the
            // collection is rightmost. Example: client width 100, offsetRight 1 and two 17-wide
            // buttons; the last lands at X 82 and width drops to 83, so the earlier one lands at
            // 65, flush against it.
            for (int i = Buttons.Count - 1; i >= 0; --i)
            {
                UiControlButton button = Buttons[i];
                int buttonWidth = button.Bounds.Width;
                if (ButtonPainter.ResolveButtonAlignment(this, button.ButtonAlignment) == ButtonAlignment.Right)
                {
                    prev = width - buttonWidth - offsetRight;
                    width -= buttonWidth;
                    Rectangle rect = new Rectangle(prev, offsetTop, buttonWidth, ClientRectangle.Height - (offsetTop + offsetBottom));
                    button.SetBounds(rect);
                }
            }			
		}

		/// <summary>
		/// Reads the FixedHeight bit directly, bypassing any override of the AutoSize getter.
		/// </summary>
		private bool GetAutoSize()
		{
			return GetStyle(ControlStyles.FixedHeight);
		}

		#endregion
	}
}
