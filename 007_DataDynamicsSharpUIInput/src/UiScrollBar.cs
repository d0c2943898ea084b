/*
 * Implements a themable scroll bar control that keeps an integer Value between Minimum and Maximum
 * and moves it in response to arrow, track and thumb clicks, the mouse wheel and dialog keys. Part
 * rectangles, thumb geometry and painting are handed to an IScrollBarLayout held in layout, which
 * is replaced when Orientation changes; while drawing and dragging, the layout reads back
 * LastMousePosition, dragOffset and focusBlinkOn. Mouse handlers set per-part draw states and a
 * scroll event type, change Value through SetValueClamped, then call OnScroll, which raises Scroll
 * and then ValueChanged only if the value really moved. Holding an arrow or track button starts a
 * repeat timer that keeps stepping while the cursor stays over the pressed part, and gaining focus
 * starts a second timer that blinks the thumb.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Reflection;
using System.Windows.Forms;
using System.Globalization;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Drawing2D;


using DataDynamics.Shared;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
	[
    ToolboxItem(true),
    Description("The UiScrollBar is standard Windows ScrollBar control with UiStyles support."),
    DefaultEvent("Scroll"),
    ToolboxBitmap(typeof(UiScrollBar),"ToolboxIcons.VScrollBar.ico"),
    LicenseProvider(typeof(DataDynamicsLicenseProvider))
	]
	public class UiScrollBar : UiControlBase
	{
        #region Constants...

        /// <summary>
        /// Upper bound for a new control and the designer default for Maximum.
        /// </summary>
        const int DefaultMaximum = 100;

        #endregion

        #region Delegate Dependencies...

        /// <summary>
        /// Backing delegate for the Scroll event; it stays null until a handler is added, which
        /// OnScroll checks.
        /// </summary>
        private ScrollEventHandler scrollHandler;

        /// <summary>
        /// Backing delegate for ValueChanged, invoked from OnValueChanged.
        /// </summary>
        private EventHandler valueChangedHandler;

        /// <summary>
        /// Non-null only while an arrow or track press is being auto-repeated; OnMouseMove skips
        /// hover updates while it exists.
        /// </summary>
        private Timer repeatTimer;

        /// <summary>
        /// Created on each GotFocus and dropped on LostFocus; each tick toggles focusBlinkOn.
        /// </summary>
        private Timer focusTimer;

        #endregion //End of Delegate Dependencies...
    
		#region Instance Variables...

		private int minimum = 0;

		private int maximum = DefaultMaximum;

		private Orientation orientation = Orientation.Horizontal;

		private int value = 0;

		/// <summary>
		/// Value last reported through ValueChanged; OnValueChanged compares against it so a second
		/// notification for the same value is suppressed.
		/// </summary>
		private int lastValue = 0;

		private int smallChange = 1;

		private int largeChange = 10;

		/// <summary>
		/// Event type carried by the next Scroll event; each input path sets it before calling
		/// OnScroll.
		/// </summary>
		private ScrollEventType scrollEventType = ScrollEventType.First;

		/// <summary>
		/// True when the last repeat tick found the cursor off the pressed part and so did not
		/// step.
		/// </summary>
		private bool repeatIdle = false;

		private bool mouseReleased = false;

		private bool thumbDragging = false;

		private bool firstTick = false;

		private bool repeating = false;

		/// <summary>
		/// Read by the layout while drawing: when the control has focus and the thumb is otherwise
		/// normal, true draws the thumb hot.
		/// </summary>
		internal bool focusBlinkOn = false;
		
		private Point lastMousePosition = Point.Empty;

		/// <summary>
		/// Pixel position of the thumb during a drag; the layout adds each mouse movement to it and
		/// converts it back to a Value. Changes to Minimum or Maximum reset it to zero.
		/// </summary>
		internal int dragOffset = 0;

		/// <summary>
		/// Part whose action the repeat timer keeps repeating.
		/// </summary>
		private HeaderPart pressedPart = HeaderPart.None;

	    private DrawState firstArrowState = DrawState.Normal;

		private DrawState secondArrowState = DrawState.Normal;

		private DrawState thumbState = DrawState.Normal;

		/// <summary>
		/// Supplies part rectangles, thumb geometry and drawing for the current orientation.
		/// </summary>
		private IScrollBarLayout layout;

		private UiScrollBarStyles styles;

		#endregion

		#region Constructors...

		/// <summary>
		/// Initializes a new instance of the UiScrollBar class.
		/// </summary>
        /// -----------------------------------------------------------------------------
        [
        Description("Initializes a new instance of the UiScrollBar class.")
		]
	    public UiScrollBar() 
		{
            ValidateLicense(typeof(UiScrollBar));
            
            // Assigning Styles runs OnStylesCreated, which hooks the part styles' change events
            // and sets UseTransparency.
            Styles = new UiScrollBarStyles();

		    TabStop = false;
		
            // The horizontal layout matches the default Orientation, and it must exist before the
            // OnFlatStyleChanged call below, which writes layout.FlatStyle.
            layout = new ScrollBarController(this);

		    SetStyle(ControlStyles.Selectable, true);
	        UpdateColors(base.BackColor);

		    OnFlatStyleChanged(EventArgs.Empty);
		}

		#endregion

		#region Public ...

		/// <summary>
		/// The position of the thumb.
		/// </summary>
		[
		DefaultValue(0),
		Description("The position of the thumb."),
		Category("Behavior")
		]
		public int Value
		{
			get 
			{
				return this.value;
			}
			set 
			{
				if(this.value != value) 
				{
					// Out-of-range values throw rather than clamp; this control's key, click and
					// wheel handlers go through SetValueClamped, so they stay inside the range.
					if(value < minimum || value > maximum) 
					{
						string pstr = "'" + value.ToString(CultureInfo.CurrentCulture) + "' is not a valid value for the Value property. The Value should be between the Minimum and the Maximum.";
						throw new RankException(pstr);
					}
					this.value = value;
					// Repaint only when the value differs from the last one reported; lastValue is
					// updated afterwards even when no ValueChanged handler is attached.
					if(lastValue != this.value) 
					{
						Invalidate();
					}
					OnValueChanged(EventArgs.Empty);
					lastValue = this.value;
				}
			}
		}
        
	    /// <summary>
	    /// The change in the position of the thumb when the user clicks one of the arrows.
	    /// </summary>
	    [
	    DefaultValue(1),
        Description("The change in the position of the thumb when the user clicks one of the arrows."),
        Category("Behavior")
	    ]
	    public int SmallChange
	    {
	        get
		    {
			    return smallChange;
		    }
		    set
		    {
			    if(value < 0) 
			    {
			        var strings = new ControlStringsProvider();

			        // The argument given to the string provider is the rejected value followed by
			        // the error key.
			        throw new RankException(strings.GetLocalizedString(value.ToString(CultureInfo.CurrentCulture) + " ERROR_SCROLLBAR_INVALIDSMALLCHANGE"));
			    }
			    if(value < minimum || value > maximum) 
			    {
				    smallChange = 1;
			    }
			    smallChange = value;
		    }
	    }

	    /// <summary>
	    /// The change in the position of the thumb when the user clicks in the scroll bar area.
	    /// </summary>
	    [
        Description("The change in the position of the thumb when the user clicks in the scroll bar area."),
        Category("Behavior"),
	    DefaultValue(10)
	    ]
	    public int LargeChange
	    {
	        get
            {
                return largeChange;
            }
		    set
		    {
			    if(value < 0) 
			    {
			        var strings = new ControlStringsProvider();

			        throw new RankException(strings.GetLocalizedString(value.ToString(CultureInfo.CurrentCulture) + " ERROR_SCROLLBAR_INVALIDLARGECHANGE"));
			    }
			    if(value < minimum || value > maximum) 
			    {
				    largeChange = 1;
			    }
			    largeChange = value;
                // The layouts and SetValueClamped both use LargeChange, so thumb length and the
                // highest reachable value can change and the bar is redrawn.
                Invalidate();
            }
		}

	    /// <summary>
	    /// The minimum position of the thumb.
	    /// </summary>
        /// -----------------------------------------------------------------------------
        [
        Description("The minimum position of the thumb."),
	    RefreshProperties(RefreshProperties.Repaint),
        Category("Behavior"),
        DefaultValue(0)
		]
		public int Minimum
		{
            get
			{
				return minimum;
			}
			set
			{
				if(minimum == value) 
				{
					return;
				}
				// A minimum at or above the maximum collapses the range; Maximum is raised first
				// so that the Value assignment passes its range check. For example, Minimum 150
				// with Maximum 100 leaves Minimum, Maximum and Value all at 150.
				if(value >= maximum) 
				{
					maximum = value;
					Value = value;
					dragOffset = 0x00;
				}
				else
				{
					// Value is pulled up to the new minimum while the old minimum still bounds the
					// check: with Value 5 and a new Minimum of 20, Value becomes 20 first and
					// minimum changes afterwards.
					Value = System.Math.Max(value, Value);
					dragOffset = 0x00; 
				}
				minimum = value;
                Invalidate();
			}
		}
    
	    /// <summary>
	    /// The maximum position of the thumb.
	    /// </summary>
        /// -----------------------------------------------------------------------------
        [
        Description("The maximum position of the thumb."),
	    RefreshProperties(RefreshProperties.Repaint),
        Category("Behavior"),
        DefaultValue(DefaultMaximum)
		]
		public int Maximum
		{
			get 
			{
				return maximum;
			}
			set 
			{
				int pint = value;
				// A maximum below the minimum lowers the minimum first, so the clamped Value
				// assigned next still passes the range check.
				if(pint < minimum) 
				{
					minimum = pint;
				}
				if(maximum != pint) 
				{
					// Value is clamped down while the old maximum is still in force; for example,
					// Value 80 with a new Maximum of 50 gives Value 50, and maximum becomes 50
					// afterwards.
					Value = System.Math.Min(pint, this.value);
					dragOffset = 0x00;
					maximum = pint;
                    Invalidate();
				} 
			}
		}

	    /// <summary>
	    /// Gets or sets a value indicating the horizontal or vertical orientation of the scroll bar.
	    /// </summary>
	    [
        Description("Gets or sets a value indicating the horizontal or vertical orientation of the scroll bar."),
        Category("Appearance"),
        DefaultValue(Orientation.Horizontal)
	    ]
	    public Orientation Orientation
	    {
		    get 
		    {
			    return orientation;
		    }
		    set 
		    {
				if (!Enum.IsDefined(typeof(Orientation), value))
				{
					throw new InvalidEnumArgumentException("Orientation", (int)value, typeof(Orientation));
				}

			    if(orientation == value) 
			    {
				    return;
			    }

				orientation = value;
				// Each change builds a fresh layout; the vertical layout's constructor also
				// resizes the control to one button wide and 80 pixels tall.
				switch(orientation)
				{
                    case Orientation.Vertical: 
						layout = new VerticalScrollBarLayout(this);
						break;
					default: 
						layout = new ScrollBarController(this);
						break;
				}
				// The new layout receives the control's current effective flat style so that it
				// selects a matching renderer.
				layout.FlatStyle = GetEffectiveFlatStyle();
				Invalidate();
		    }
	    }

	    /// <summary>
	    /// Gets or sets the style object associated with the scroll bar.
	    /// </summary>
	    [
	    Category("Appearance"),
	    Description("Gets or sets the style object associated with the scroll bar."),
	    DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
	    TypeConverter(typeof(ExpandableObjectConverter))
	    ]
	    public UiScrollBarStyles Styles
	    {
		    get
		    {
			    return styles;
		    }
		    set
		    {
			    // Null and the object already in use are ignored.
			    if (value == null || styles == value)
			    {
				    return;
			    }
    			
			    styles = value;
			
			    OnStylesCreated(this, new UiControlStyleEventArgs(null, DrawState.Normal)); 
			    
				// Later rebuilds and changes on this style object repaint the control and refresh
				// the hooks.
				styles.StylesCreated += new UiControlStyleEventHandler(OnStylesCreated);
			    styles.StyleChanged += new UiControlStyleEventHandler(OnStyleChanged);

                ApplyStyleManager();
		    }
	    }
		#endregion

		#region De-serialized behaviour...

		#region Internal Implementations...

		/// <summary>
		/// Span of Value; the layout divides by it to size and place the thumb.
		/// </summary>
		internal int Range
		{
			get
			{
				return Maximum - Minimum;
			}
		}

		[ DefaultValue( false ) ]
		public new bool TabStop
		{
			get
			{
				return base.TabStop;
			}
			set
			{
				base.TabStop = value;
			}
		}

        [
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false), 
        EditorBrowsable(EditorBrowsableState.Never)
        ]
        public override Color BackColor
		{
			get 
			{
			    // Reports Transparent whenever UseTransparency is set, which OnStylesCreated and
			    // OnTrackStyleChanged decide from the style alpha levels.
			    return UseTransparency ? Color.Transparent : base.BackColor;
			}
			set 
			{
				base.BackColor = value;
				UpdateColors(value);
			}
		}

        public override Image BackgroundImage
        {
			get
			{
			    // The image is stored on the track style's Normal state; without that state the
			    // base control's property is used instead.
			    if (styles == null || !styles.TrackStyle.HasState(DrawState.Normal))
			    {
			        return base.BackgroundImage;
			    }

				var style = styles.TrackStyle;

			    return style.Normal.BackOptions.Image;
			}
			set 
			{
				var style = styles.TrackStyle;
				style.Normal.BackOptions.Image = value;
				
				// With an image set, ControlStyles.Opaque is turned on, so WinForms skips painting
				// the background before OnPaint.
				SetStyle(ControlStyles.Opaque, value != null);
			    Invalidate();
			    OnBackgroundImageChanged(EventArgs.Empty);
			}
        }

        [
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), 
        EditorBrowsable(EditorBrowsableState.Never),
        Browsable(false)
        ]
        public override Color ForeColor
        {
            get
            {
                return base.ForeColor;
            }
            set
            {
                base.ForeColor = value;
            }
        }

        [
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), 
        EditorBrowsable(EditorBrowsableState.Never),
        Browsable(false)
        ]
        public override Font Font
        {
            get
            {
                return base.Font;
            }
            set
            {
                base.Font = value;
            }
        }

        [
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			Bindable( false ),
			Browsable(false),
            EditorBrowsable(EditorBrowsableState.Never)
		]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;
			}
		}

		/// <summary>
		/// Indicates whether the Styles property should be persisted.
		/// </summary>
		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{
			// Designer hook found by the ShouldSerialize naming convention; Styles is persisted
			// only when the style object reports saved changes.
			return styles.HasSaveFlags();
		}
		#endregion //End of De-serialized behaviour...

		#region Events...
		/// <summary>
		/// Occurs when either a mouse or keyboard action moves the slider.
		/// </summary>
        /// -----------------------------------------------------------------------------
        [
        Category("Action"),
        Description("Occurs when either a mouse or keyboard action moves the slider.")
		]
		public event ScrollEventHandler Scroll
		{
			add
			{
				scrollHandler += value;
			}
			remove
			{
				scrollHandler -= value;
			}
		}

		/// <summary>
		/// Occurs when the Value property of a slider bar changes, either by movement of the slider or by manipulation in code.
		/// </summary>
		[
        Category("Action"),
        Description("Occurs when the Value property of a slider bar changes, either by movement of the slider or by manipulation in code.")
		]
		public event EventHandler ValueChanged
		{
			add
			{
				valueChangedHandler += value;
			}
			remove
			{
				valueChangedHandler -= value;
			}
		}
		#endregion

		#region Protected...
		protected virtual void OnValueChanged(EventArgs e)
		{
			// ValueChanged fires only when Value differs from lastValue, so an OnScroll after a
			// press that could not move the value (at Minimum, say) raises Scroll but no
			// ValueChanged.
			if (valueChangedHandler != null && lastValue != Value) 
			{
				valueChangedHandler(this, e);
				lastValue = Value;
			}
		}
		protected virtual void OnScroll()
		{
			if (scrollHandler != null)
			{
				// The arguments carry the scrollEventType chosen by the caller and the current
				// Value.
				scrollHandler(this, new ScrollEventArgs(scrollEventType, Value));
			}
			OnValueChanged(EventArgs.Empty);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			// The track's Normal style supplies the corner shape used to clip the control, and it
			// is disposed once the region is built.
			var style = ButtonPainter.GetControlStyle(Styles.TrackStyle, DrawState.Normal, this, false);

			// Non-system flat styles clip to a rounded region; the system style keeps the full
			// client rectangle.
			if(GetEffectiveFlatStyle() != UiFlatStyle.System)
			{
				Region = Drawing.CreateRoundedRegion(ClientRectangle, style);
			}
			else
			{
				Region = new Region(ClientRectangle);
			}
			ButtonPainter.DisposeStyle(style);

			base.OnPaint(e);

			var g = e.Graphics;
		
			if (layout != null)
			{
				// The layout paints the track, the active page, the arrows and the thumb using the
				// per-part states set by the mouse handlers.
				layout.DrawScrollBar(g, firstArrowState, secondArrowState, thumbState);
			}
        }

		/// <summary>
		/// A press on an arrow steps by SmallChange, one on the track pages by LargeChange, and
		/// both repeat while the button is held; a press on the thumb starts a drag.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			// Only the left button scrolls.
			if(e.Button != System.Windows.Forms.MouseButtons.Left) 
			{
				return;
			}
			mouseReleased = false;
			// Each arm below moves Value and records the event type; afterwards a single Scroll is
			// raised and auto-repeat starts for the pressed part.
			HeaderPart hit = HitTest(new Point(e.X, e.Y));
			switch(hit) 
			{
				case HeaderPart.LowerRightArrow:
					firstArrowState = DrawState.Focused;
					// For example, Value 5 with SmallChange 1 becomes 4; a step below Minimum
					// stays at Minimum.
					SetValueClamped(value - SmallChange);
					scrollEventType = ScrollEventType.SmallDecrement;
					break;
				case HeaderPart.UpperLeftArrow:
					secondArrowState = DrawState.Focused;
					SetValueClamped(value + SmallChange);
					scrollEventType = ScrollEventType.SmallIncrement;
					break;
				case HeaderPart.LowerRightTrack:
					layout.Mode = ScrollBarMode.LowerRightTrack;
					SetValueClamped(value - LargeChange);
					scrollEventType = ScrollEventType.LargeDecrement;
					break;
				case HeaderPart.UpperLeftTrack:
					layout.Mode = ScrollBarMode.UpperLeftTrack;
					SetValueClamped(value + LargeChange);
					scrollEventType = ScrollEventType.LargeIncrement;
					break;
				case HeaderPart.Thumb:
					// The drag runs from the thumb's place on the track.
					thumbDragging = true;
					thumbState = DrawState.Focused;
					// Capture keeps move and up events arriving after the cursor leaves the
					// control.
					Capture = true;
					// PageLength is the thumb's pixel position, and lastMousePosition is the
					// reference the first drag move is measured against.
					dragOffset = layout.PageLength;
					lastMousePosition = new Point(e.X, e.Y);
					Invalidate();
					// A thumb press raises no Scroll and starts no repeat; mouse movement drives
					// the drag instead.
					return;
				default:
					return;
			}
			OnScroll();
			StartRepeatTimer(hit);
			Invalidate();
		}

		/// <summary>
		/// A dragged thumb follows the mouse; otherwise the part under it lights up.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if(thumbDragging) 
			{
				// The layout adds the movement since lastMousePosition to dragOffset and sets
				// Value, so lastMousePosition is updated only after this call.
				layout.UpdatePosition(e);
				lastMousePosition = new Point(e.X, e.Y);
				scrollEventType = ScrollEventType.ThumbTrack;
				OnScroll();
				return;
			}
			// While an arrow or track press repeats, hover highlighting is frozen.
			if(repeatTimer == null) 
			{
				ResetDrawStates();
				HeaderPart hit = HitTest(new Point(e.X, e.Y));
				// The page an arrow scrolls shows while the arrow is hovered.
				layout.Mode = (hit == HeaderPart.LowerRightArrow) ? ScrollBarMode.First
					: (hit == HeaderPart.UpperLeftArrow) ? ScrollBarMode.Second : ScrollBarMode.None;
				SetHotState(hit);
				Invalidate();
			}
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if(e.Button != System.Windows.Forms.MouseButtons.Left) 
			{
				return;
			}
			repeatIdle = true;
			// Stopping the timer also releases the mouse capture taken by the press.
			StopRepeatTimer();
			layout.Mode = ScrollBarMode.None;
			firstArrowState = DrawState.Normal;
			secondArrowState = DrawState.Normal;
			thumbState = DrawState.Normal;
			mouseReleased = true;
			if(thumbDragging) 
			{
				Capture = false;
				thumbState = DrawState.Normal;
				// A final position update catches any movement between the last move event and the
				// release.
				layout.UpdatePosition(e);
				thumbDragging = false;
			}
			// EndScroll is raised for every left-button release, including one over no part.
			scrollEventType = ScrollEventType.EndScroll;
			OnScroll();
			// Rerun the hover logic so the part under the cursor lights up again now that no press
			// or drag is active.
			OnMouseMove(e);
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter(e);
			// MousePosition is in screen coordinates, so it is converted to client coordinates
			// before hit testing.
			Point mousePos = Control.MousePosition;
			mousePos = PointToClient(mousePos);
			HeaderPart hit = HitTest(mousePos);
			SetHotState(hit);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			ResetDrawStates();
			layout.Mode = ScrollBarMode.None;
			Invalidate();
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			// One wheel notch reports a Delta of 120, so this counts whole notches, and a partial
			// delta truncates to zero. A Delta of -240 gives -2, and the first loop steps Value up
			// by SmallChange twice.
			var delta = (short)(e.Delta / 0x78);
			if(delta < 0) 
			{
			    for (short pos = 0x00; pos > delta; pos--) 
			    {
			        SetValueClamped(value + SmallChange);	
			    }
			} 
			else
			{
			    // Rolling away from the user moves toward Minimum; wheel steps change Value
			    // without raising Scroll.
			    for (short pos = 0x00; pos < delta; pos++) 
			    {
			        SetValueClamped(value - SmallChange);
			    }

			}
			base.OnMouseWheel(e);
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			Keys pkeys = keyData;
			// Handled keys return true so the dialog does not act on them as well; they change
			// Value without raising Scroll.
			switch (pkeys) 
			{
				case Keys.Left:
				case Keys.Up:
					SetValueClamped(Value - SmallChange);
					return true;
				case Keys.Right:
				case Keys.Down:                    
					SetValueClamped(Value + SmallChange);
					return true;
				case Keys.PageUp:
					SetValueClamped(Value - LargeChange);
					return true;
				case Keys.PageDown:
					SetValueClamped(Value + LargeChange);
					return true;
				case Keys.Home:
					SetValueClamped(Minimum);
					return true;
				case Keys.End:
					// End lands on the highest reachable value, Maximum - LargeChange + 1, which
					// is 91 for Maximum 100 and LargeChange 10.
					SetValueClamped(Maximum);
					return true;                
			}
			return base.ProcessDialogKey(keyData);
		}

		protected override void OnFlatStyleChanged(EventArgs e)
		{
		    layout.FlatStyle = GetEffectiveFlatStyle();
			Invalidate();
			base.OnFlatStyleChanged(e);
		}

		protected override void OnParentBackColorChanged(EventArgs e)
		{
			base.OnParentBackColorChanged(e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
		    focusTimer = new Timer();
			focusTimer.Tick += new EventHandler(OnFocusTimerTick);
			// Blink period of half a second; each tick repaints only the thumb rectangle.
			focusTimer.Interval = 500;
			focusTimer.Enabled = true;
			base.OnGotFocus(e);
		}    

		protected override void OnLostFocus(EventArgs e)
		{
			focusTimer.Enabled = false;
			focusTimer = null;
			// Clear the blink so the thumb is redrawn in its normal state.
			focusBlinkOn = false;
			Invalidate(layout.PageBounds);
			base.OnLostFocus(e);
		}

		protected override UiControlStylesBase ControlUIStyles
		{
			get { return styles; }
		}
		#endregion

		#endregion

		#region Private section...

		#region Logic...
		/// <summary>
		/// Clamps first to the range from Minimum to Maximum - LargeChange + 1 and then to the
		/// range from Minimum to Maximum. With 0, 100 and LargeChange 10, 120 becomes 91 and -5
		/// becomes 0. When LargeChange exceeds the range plus one, the first bound falls below
		/// Minimum and the second clamp pins every result to Minimum.
		/// </summary>
		private void SetValueClamped(int newValue)
		{
			newValue = System.Math.Min(System.Math.Max(minimum, newValue), maximum - (largeChange - 1));
			Value = System.Math.Min(System.Math.Max(minimum, newValue), maximum);
		}
		#endregion

        #region Timer Helpers...

        private void StopRepeatTimer()
		{
			if(repeatTimer != null) 
			{
				repeatTimer.Tick -= new EventHandler(OnRepeatTimerTick);
				repeatTimer.Stop();
				repeatTimer.Dispose();
				repeatTimer = null;
				repeating = false;
				// Releases the capture that StartRepeatTimer took.
				Capture = false;
			}
		}

		private void StartRepeatTimer(HeaderPart hit)
		{
			// Capture keeps MouseUp arriving here even if the button is released outside the
			// control, and that event is what stops the timer.
			Capture = true;
			// The first tick is skipped, so repeating begins about 200 ms after the press and then
			// continues every 100 ms.
			firstTick = true;
			repeatIdle = false;
			pressedPart = hit;
			repeatTimer = new Timer();
			repeatTimer.Tick += new EventHandler(OnRepeatTimerTick);
			repeatTimer.Interval = 100;
			repeatTimer.Start();
		}

		private void OnRepeatTimerTick(object timeObject, EventArgs eventArgs)
		{
			repeating = true;
			if(firstTick) 
			{
				firstTick = false;
				return;
			}
			Point mousePos = Control.MousePosition;
			mousePos = PointToClient(mousePos);
			// Assume idle until the pressed part is found still under the cursor; a tick with the
			// cursor elsewhere does nothing, and stepping resumes if the cursor moves back while
			// the button is held.
			repeatIdle = true;
			switch(pressedPart) 
			{
				case HeaderPart.LowerRightArrow:
					// Each part is checked against the same rectangle that HitTest mapped to it,
					// so a press repeats only while the cursor is over that part.
					if (layout.FirstArrowBounds.Contains(mousePos)) 
					{
						repeatIdle = false;
						SetValueClamped(value - SmallChange);
					}
					break;
				case HeaderPart.UpperLeftArrow:
					if (layout.SecondArrowBounds.Contains(mousePos)) 
					{
						repeatIdle = false;
						SetValueClamped(value + SmallChange);
					}
					break;
				case HeaderPart.LowerRightTrack:
					// In the vertical layout ThumbBounds and TrackBounds are the track pieces
					// above and below the thumb, so paging stops once the thumb moves under the
					// cursor.
					if (layout.ThumbBounds.Contains(mousePos)) 
					{
						repeatIdle = false;
						layout.Mode = ScrollBarMode.LowerRightTrack;
						SetValueClamped(value - LargeChange);
					}
					break;
				case HeaderPart.UpperLeftTrack:
					if (layout.TrackBounds.Contains(mousePos)) 
					{
						repeatIdle = false;
						layout.Mode = ScrollBarMode.UpperLeftTrack;
						SetValueClamped(value + LargeChange);
					}
					break;
			}
			if(!repeatIdle) 
			{
				scrollEventType = ScrollEventType.LargeIncrement;
				OnScroll();
			}
		}
		#endregion

        private void OnFocusTimerTick(object timeObject, EventArgs eventArgs)
		{
			// Only PageBounds, the thumb's rectangle, is invalidated, because only it changes with
			// the blink.
			focusBlinkOn = !focusBlinkOn;
			Invalidate(layout.PageBounds);
		}

		#region Hit Test Helpers... 
		/// <summary>
		/// Tests the arrows, then the two track pieces, then the thumb, and returns the first whose
		/// rectangle holds the point. In the vertical layout the pieces above and below the thumb
		/// map to LowerRightTrack and UpperLeftTrack, which OnMouseDown turns into a page back and
		/// a page forward.
		/// </summary>
		private HeaderPart HitTest(Point point)
		{
			if (layout.FirstArrowBounds.Contains(point))
			{
				return HeaderPart.LowerRightArrow;
			}
			if (layout.SecondArrowBounds.Contains(point))
			{
                return HeaderPart.UpperLeftArrow;
			}
			if (layout.ThumbBounds.Contains(point))
			{
				return HeaderPart.LowerRightTrack;
			}
			if (layout.TrackBounds.Contains(point))
			{
				return HeaderPart.UpperLeftTrack;
			}
			if (layout.PageBounds.Contains(point))
			{
				return HeaderPart.Thumb;
			}
			return HeaderPart.None;
		}

		private void ResetDrawStates()
		{
	        firstArrowState = DrawState.Normal;
			secondArrowState = DrawState.Normal;
			thumbState = DrawState.Normal;
		}

		private void SetHotState(HeaderPart hit)
		{
			// Only the arrows and the thumb have a hot look; a track hit changes nothing and skips
			// the repaint.
			switch(hit) 
			{
				case HeaderPart.LowerRightArrow:
			        firstArrowState = DrawState.Hot;
					break;
				case HeaderPart.UpperLeftArrow:
				    secondArrowState = DrawState.Hot;
					break;
				case HeaderPart.Thumb:
				    thumbState = DrawState.Hot;
					break;
				default:
					return;
			}
			Invalidate();
		}
		#endregion

        #region Internal helpers...

        /// <summary>
        /// Read by the layout during a drag to measure how far the mouse moved since the previous
        /// event.
        /// </summary>
        internal Point LastMousePosition
        {
            get
            {
                return lastMousePosition;
            }
        }

        private void UpdateColors(Color backColor)
        {
        }

        /// <summary>
        /// OnStylesCreated attaches this handler to the Normal style of every part, not only the
        /// track.
        /// </summary>
        private void OnTrackStyleChanged(object sender, UiStyleChangedEventArgs e)
        {
            if (!styles.TrackStyle.HasState(DrawState.Normal))
            {
                return;
            }

            var style = styles.TrackStyle.Normal;

		    // Whichever part changed, only the track's Normal alpha is consulted here; 255 means
		    // fully opaque.
		    if ((e.ChangedProperties & StyleProperties.BackImageOptions) != 0)
		    {
			    UseTransparency = (style.BackOptions.AlphaLevel != 255);
		    }
            
		    Invalidate();
		}

	    /// <summary>
	    /// Any change on the style collection only repaints.
	    /// </summary>
	    private void OnStyleChanged(object sender, UiControlStyleEventArgs e)
	    {
	        Invalidate();
	    }

        /// <summary>
        /// Runs when a style collection is assigned or rebuilds its parts: it subscribes to each
        /// part's Normal style and turns UseTransparency on if any of them has an alpha below 255.
        /// </summary>
        private void OnStylesCreated(object sender, UiControlStyleEventArgs e)
        {
	        bool useTransparency = false;

	        if (styles.FirstButtonStyle.HasState(DrawState.Normal))
	        {
		        styles.FirstButtonStyle.Normal.Changed += new UiStyleChangedEventHandler(OnTrackStyleChanged);
		        useTransparency = useTransparency || (styles.FirstButtonStyle.Normal.BackOptions.AlphaLevel != 255);
	        }

	        if (styles.SecondButtonStyle.HasState(DrawState.Normal))
	        {
		        styles.SecondButtonStyle.Normal.Changed += new UiStyleChangedEventHandler(OnTrackStyleChanged);
		        useTransparency = useTransparency || (styles.SecondButtonStyle.Normal.BackOptions.AlphaLevel != 255);
	        }

	        if (styles.ThumbStyle.HasState(DrawState.Normal))
	        {
		        styles.ThumbStyle.Normal.Changed += new UiStyleChangedEventHandler(OnTrackStyleChanged);
		        useTransparency = useTransparency || (styles.ThumbStyle.Normal.BackOptions.AlphaLevel != 255);
	        }

	        if (styles.TrackStyle.HasState(DrawState.Normal))
	        {
		        styles.TrackStyle.Normal.Changed += new UiStyleChangedEventHandler(OnTrackStyleChanged);
		        useTransparency = useTransparency || (styles.TrackStyle.Normal.BackOptions.AlphaLevel != 255);
	        }
                
	        UseTransparency = useTransparency;

		    Invalidate();
        }

        #endregion
		#endregion
    }
}
