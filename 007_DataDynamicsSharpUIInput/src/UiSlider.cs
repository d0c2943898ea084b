/*
 * A Windows Forms slider control that keeps an integer Value between Minimum and Maximum and
 * raises Scroll and ValueChanged. Mouse presses, drags, the wheel and keys become clamped value
 * steps through SetValueByInputCoordinates. Drawing and hit geometry come from an ISliderRenderer
 * that is replaced whenever Orientation changes. The vertical renderer here lays out the track and
 * thumb, and turns drag pixels back into values through the slider's shared logicalPosition and
 * LastMousePosition. A press on the track repeats on a 100 ms timer while the button is held.
 * Style objects supply colors and transparency, and the control can also act as a grid cell editor
 * and report its position as an accessible percentage.
 */
#pragma warning disable 1591

#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input.Design;
using BorderStyle=DataDynamics.Shared.BorderStyle;

#endregion

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Represents a control that acts as a slider with which a user can select values.
	/// </summary>
	[ToolboxBitmap(typeof(UiSlider),"ToolboxIcons.Slider.ico")]
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	[Description("The UiSlider is standard Windows Slider control with UiStyles support.")]
    [DefaultProperty("Value")]
	[DefaultEvent("Scroll")]
	[ToolboxItem(true)] 
    
	public class UiSlider : UiControlBase
	{
		#region fields

		private int			m_minTrackBarWidth			= 100;
		private int			m_minTrackBarHeight			= 32;
		/// <summary>
		/// Scroll and ValueChanged keep their own delegate fields; the event accessors combine into
		/// these, and the On methods call them only when they are not null.
		/// </summary>
		private EventHandler m_scrollHandler			= null;
		private EventHandler m_valueChangedHandler		= null;
		/// <summary>
		/// Auto-repeat timer for presses on the track; SetupTimer creates it and StopTimer tears it
		/// down and nulls it, so null means no repeat is running.
		/// </summary>
		private Timer		m_timer						= null;
        /// <summary>
        /// Draws the control and supplies the rectangles that HitTest and the drag code measure
        /// against; replaced whenever Orientation changes.
        /// </summary>
        private ISliderRenderer m_painter					= null;
		private UiSliderStyles	m_styles				= null;

		private int			m_minimum					= 0;
		private int			m_maximum					= 20;
		private Orientation	m_orientation				= Orientation.Horizontal;
		private int			m_value						= 0;
		/// <summary>
		/// Value before the latest change; OnValueChanged compares against it so a change is
		/// reported once.
		/// </summary>
		private int			m_lastValue					= 0;
		private int			m_smallChange				= 1;
		private int			m_largeChange				= 5;
		private int			m_tickFrequency				= 1;
		private TickStyle	m_tickStyle					= TickStyle.BottomRight;
		/// <summary>
		/// Cleared by SetupTimer and by each timer tick that takes a step; OnTimerTimeout raises
		/// Scroll only while it is false.
		/// </summary>
		private bool		m_isAutoScroll				= false;
    
		private bool		m_drawScroll				= false;
		/// <summary>
		/// Set by SetupTimer so the first tick after a press does nothing and repeating starts one
		/// interval later.
		/// </summary>
		private bool		m_blockTimerTick			= false;
		/// <summary>
		/// True from a press on the thumb until the left button is released; while set, OnMouseMove
		/// drags instead of updating the hover look.
		/// </summary>
		private bool		m_blockPainting				= false;
		private bool		m_isTimer					= false;
		/// <summary>
		/// Mouse point at the previous drag step; the painter reads it through LastMousePosition to
		/// get the pixel delta.
		/// </summary>
		private Point		m_lastMousePos				= System.Drawing.Point.Empty;
		/// <summary>
		/// Running drag offset in pixels along the track, seeded in OnMouseDown and advanced by the
		/// painter's UpdatePosition; the Minimum and Maximum setters reset it to 0.
		/// </summary>
		internal int		logicalPosition				= 0;
		/// <summary>
		/// Part of the slider that started the current auto-repeat, read by each timer tick.
		/// </summary>
		private ItemState	m_lastHit					= ItemState.None;
		/// <summary>
		/// Thumb look passed to the painter: Hot under the pointer, Focused while dragged, Normal
		/// otherwise.
		/// </summary>
		private DrawState	m_thumbDrawState			= DrawState.Normal;
        /// <summary>
        /// Grid host set by AttachTo when the slider serves as a cell editor.
        /// </summary>
        private DataDynamics.Shared.SharpGrid.ICellEditorHost cellEditorHost = null;

		#endregion

		#region ctor/dtor
		/// <summary>
		/// Initializes a new instance of the UiSlider class.
		/// </summary>
		[Description("Initializes a new instance of the UiSlider class.")]
		public UiSlider()
			: base()
		{
			this.ValidateLicense(typeof(UiSlider));
			
			this.Styles = new UiSliderStyles();
			
			// The painter must exist before OnFlatStyleChanged runs below, because that override
			// writes the flat style into m_painter.
			this.m_painter = new SliderPainter( this, GetEffectiveFlatStyle() );

            this.SetStyle(ControlStyles.Selectable,true);
			
			OnFlatStyleChanged( EventArgs.Empty );
		}
		#endregion

		#region Public Interface

		#region public properties

		/// <summary>
		/// Gets or sets a numeric value that represents the current position of the slider on the control. 
		/// </summary>
		[
		Bindable(true),
		Category("Behavior"),
		DefaultValue(0),
		Description("Gets or sets a numeric value that represents the current position of the slider on the control.")
		]
		public int Value
		{
			get
			{
				return m_value;
			}
            // Out-of-range values throw instead of being clamped; input paths go through
            // SetValueByInputCoordinates, which clamps first. Example: with range 0..20, setting
            // 21 throws, while going from 3 to 7 stores 3 in m_lastValue, repaints and raises
            // ValueChanged.
            set
            {
                if ( m_value != value )
                {
					if (value < m_minimum || value > m_maximum)
					{
						string msg = "'"+value.ToString(System.Globalization.CultureInfo.CurrentCulture)+ "' is not a valid value for the Value property. The Value should be between the Minimum and the Maximum.";
						throw(new RankException(msg));
					}

                    m_lastValue = m_value;

                    m_value = value;
                    if (m_lastValue != m_value)//Optimization, probably value has been set to the same value
	                    Invalidate();
                    OnValueChanged(EventArgs.Empty);
                }
            }
		}

		// small as caret keys are pressed.
		/// <summary>
		/// Gets or sets the value added to or subtracted from the Value property when the slider is moved a small distance.
		/// </summary>
		[
		Category("Behavior"),
		DefaultValue(1),
		Description("Gets or sets the value added to or subtracted from the Value property when the slider is moved a small distance.")
		]
		public int SmallChange
		{
			get
			{
				return m_smallChange;
			}
			set
			{
				if ( value < m_minimum || value > m_maximum )
					m_smallChange = 1;
				
				m_smallChange = value;
			}
		}

		// large as from pageup/down keys.
		/// <summary>
		/// Gets or sets a value to be added to or subtracted from the Value property when the scroll box is moved a large distance.
		/// </summary>
		[
		Category("Behavior"),
		DefaultValue(5),
		Description("Gets or sets a value to be added to or subtracted from the Value property when the scroll box is moved a large distance.")

		]
		public int LargeChange
		{
			get
			{
				return m_largeChange;
			}
			set
			{
				if ( value < m_minimum || value > m_maximum )
					m_largeChange = 1;
				
				m_largeChange = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the lower limit of the range this TrackBar is working with.
		/// </summary>
		[
		Category("Behavior"),
		DefaultValue(0),
		RefreshProperties(RefreshProperties.Repaint),
		Description("Gets or sets the lower limit of the range this TrackBar is working with.")

		]
		public int Minimum
		{
			get
			{
				return m_minimum;
			}
			// A minimum at or above the maximum first lifts the maximum to it so the Value setter
			// accepts it; otherwise Value rises only if it sits below the new minimum. m_minimum
			// is written last because the Value setter still checks the old one. Example: range
			// 0..20 at Value 3, Minimum = 5 gives Value 5 and range 5..20; Minimum = 30 gives
			// 30..30 at 30.
			set
			{
			    if (m_minimum == value)
				{
					return;
				}

				if (value >= m_maximum)
				{
					m_maximum = value;
					Value = value;
					logicalPosition = 0;
				}
				else
				{
					Value = Math.Max(value, Value);
					logicalPosition = 0;
				}

				m_minimum = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the upper limit of the range this Slider is working with.
		/// </summary>
		[
		Category("Behavior"),
		DefaultValue(20),
		RefreshProperties(RefreshProperties.Repaint),
		Description("Gets or sets the upper limit of the range this Slider is working with.")

		]
		public int Maximum
		{
			get
			{
				return m_maximum;
			}
			// A maximum below the current minimum pulls the minimum down to it. Value is cut to
			// the new maximum before m_maximum changes, so the setter checks it against the old,
			// wider bound. Example: range 0..20 at Value 15, Maximum = 10 sets Value to 10, then
			// the range becomes 0..10.
			set
			{
				int v = value;
				
				if (v < m_minimum)
				{
					m_minimum = v;
				}

				if (m_maximum != v )
				{
					Value = Math.Min(v, m_value);
					logicalPosition = 0;
					m_maximum = v;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating the horizontal or vertical orientation of the slider.
		/// </summary>
		[
		Category("Appearance"),
		DefaultValue(Orientation.Horizontal),
		Description("Gets or sets a value indicating the horizontal or vertical orientation of the slider.")
		]
		public Orientation Orientation
		{
			get
			{
				return m_orientation;
			}
			// Switching replaces the painter with a new one for the new direction and sets the
			// cross-axis size to m_minTrackBarHeight. The vertical painter's constructor first
			// sizes the control to 34 by 104, so the result is 32 wide and 104 tall.
			set
			{
				if (!Enum.IsDefined(typeof(Orientation), value))
				{
					throw new InvalidEnumArgumentException("Orientation", (int)value, typeof(Orientation));
				}
				if (m_orientation == value)
				{
					return;
				}
				m_orientation = value;
				if (m_orientation == Orientation.Vertical)
				{
                    m_painter = new VerticalSliderPainter( this, GetEffectiveFlatStyle() );
					Width = m_minTrackBarHeight;
				}
				else
				{
                    m_painter = new SliderPainter( this, GetEffectiveFlatStyle() );
					Height= m_minTrackBarHeight;

				}
			}
		}

		/// <summary>
		/// Gets or sets the style object associated with the Slider.
		/// </summary>
		[
		Category("Appearance"),
		Description("Gets or sets the style object associated with the Slider."),
		TypeConverter(typeof(ExpandableObjectConverter)),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)
		]
		public UiSliderStyles Styles
		{
			get
			{
				return m_styles;
			}
			// Null and the current instance are ignored. The handler runs at once, so the new
			// set's Normal background and thumb styles are hooked now, and StylesCreated hooks
			// them again whenever the set rebuilds them; StyleChanged only repaints.
			set
			{
                if (value == null || m_styles == value)
				    return;
                m_styles = value;
				
				this.m_styles_StylesCreated( this, new UiControlStyleEventArgs(null, DrawState.Normal) );
				this.m_styles.StylesCreated += new UiControlStyleEventHandler(m_styles_StylesCreated);
				
				m_styles.StyleChanged += new UiControlStyleEventHandler(OnStyleChanged);

				ApplyStyleManager();
			}
		}

		/// <summary>
		/// Gets or sets a value that specifies the delta between ticks drawn on the control.
		/// </summary>
		[
		Category("Appearance"),
		DefaultValue(1),
		Description("Gets or sets a value that specifies the delta between ticks drawn on the control.")
		]
		public int TickFrequency
		{
			get
			{
				return m_tickFrequency;
			}
			set
			{
				if (m_tickFrequency != value)
				{
					m_tickFrequency = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Specifies the location of tick marks in a Slider control.
		/// </summary>
		[
		Category("Appearance"),
		DefaultValue(TickStyle.BottomRight),
		Description("Specifies the location of tick marks in a Slider control.")
		]
		public TickStyle TickStyle
		{
			get
			{
				return m_tickStyle;
			}
			set
			{
				if (m_tickStyle != value)
				{
					m_tickStyle = value;
					Invalidate();
				}
			}
		}
       
		/// <summary>
		/// Indicates the range from maximum to minimum
		/// </summary>
        internal int Range
        {
	        // Zero when Minimum equals Maximum. OnMouseDown and the accessible Value test for zero
	        // before dividing, and the vertical painter's ThumbTop returns early because Value
	        // then equals Minimum.
	        get
	        {
		        return Maximum - Minimum;
	        }
        }

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			// Transparency takes precedence; otherwise the Normal background style's color is
			// reported, falling back to the base color when that style is absent or its color is
			// Empty.
			get
			{
                if (base.UseTransparency)
                    return Color.Transparent;

				UiControlStyle _style = this.m_styles.BackgroundStyle;
				if (!this.m_styles.BackgroundStyle.HasStyle(DrawState.Normal) || _style.Normal.BackColor == Color.Empty)
				{
					return base.BackColor;
				}
				return _style.Normal.BackColor;
			}
			// Empty becomes the system control color through a second pass of this setter. The
			// color goes both to the base control and into the Normal background style, which is
			// what the getter reads back.
			set
			{
				if(value == Color.Empty)
				{
					this.BackColor = SystemColors.Control;
					return;
				}

				base.BackColor = value;

				UiControlStyle _style = this.m_styles.BackgroundStyle;

				if (_style.Normal.BackColor != value)
				{
					_style.Normal.BackColor = value;
					Invalidate();
				}
			}
		}

        public override Image BackgroundImage
        {
            // The image lives in the Normal background style's back options; without that style
            // the base image is returned.
            get
            {
                if (!this.m_styles.BackgroundStyle.HasStyle(DrawState.Normal))
                    return base.BackgroundImage;
                UiControlStyle _style = this.m_styles.BackgroundStyle;
                return _style.Normal.BackOptions.Image;
            }
            // Opaque is on while an image is set, so Windows Forms does not erase the background
            // before OnPaint. OnBackgroundImageChanged is raised here because base.BackgroundImage
            // is never assigned.
            set
            {
                UiControlStyle _style = this.m_styles.BackgroundStyle;

                _style.Normal.BackOptions.Image = value;
                SetStyle(ControlStyles.Opaque, (value != null));
                Invalidate();
                OnBackgroundImageChanged(EventArgs.Empty);
            }
        }
		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get
			{
				return base.ForeColor;
			}
			// Empty becomes the system text color through a second pass; the color is stored both
			// in the base control and in the Normal background style.
			set
			{
				if(value == Color.Empty)
				{
					this.ForeColor = SystemColors.ControlText;
					return;
				}
				
				base.ForeColor = value;

				UiControlStyle _style = this.m_styles.BackgroundStyle;

				if (_style.Normal.ForeColor != value)
				{
					_style.Normal.ForeColor = value;
					Invalidate();
				}
			}
		}
		
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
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
		
		/// <summary>
		/// Passed through to the base control but hidden and not bindable; AttachTo clears it when
		/// the slider becomes a cell editor.
		/// </summary>
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Bindable(false)]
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
		[
		Description("Indicates whether the Styles property should be persisted.")
		]
		public bool ShouldSerializeStyles()
		{
			// The designer persists Styles only when the style set reports save flags.
			return m_styles.HasSaveFlags();
		}
		#endregion

		#region public events	
		/// <summary>
		/// Occurs when either a mouse or keyboard action moves the slider.
		/// </summary>
		[
		Category("Action"),
		Description("Occurs when either a mouse or keyboard action moves the slider.")
		]
		public event EventHandler Scroll
		{
			add
			{
				m_scrollHandler += value;
			}
			remove
			{
				m_scrollHandler -= value;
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
				m_valueChangedHandler += value;
			}

			remove
			{
				m_valueChangedHandler -= value;
			}
		}
		#endregion

		#region event overrides
		/// <summary>
		/// Fires only when a handler exists and Value differs from m_lastValue, then records Value,
		/// so the call OnScroll makes right after finds nothing new. Example: 3 to 4 stores 3 in
		/// the setter, fires here and stores 4; the follow-up call sees 4 equal to 4 and stays
		/// silent.
		/// </summary>
		protected virtual void OnValueChanged(EventArgs e)
		{
			if (m_valueChangedHandler != null && m_lastValue != this.Value)//Optimization, probably value has been set to the same value
			{
				m_valueChangedHandler(this,e);
				m_lastValue = this.Value;
			}
		}

		/// <summary>
		/// Scroll goes first, then ValueChanged is offered again; it fires only if the value moved
		/// without having been reported.
		/// </summary>
		protected virtual void OnScroll(EventArgs e)
		{
			if (m_scrollHandler != null)
			{
				m_scrollHandler(this,e);
			}
			OnValueChanged(new EventArgs());
		}
		
		/// <summary>
		/// Base painting runs first, then the current painter draws the track and thumb in the
		/// thumb state the mouse handlers keep.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);

			Graphics g = e.Graphics;

			if (m_painter != null)
			{
				m_painter.DrawSlider(g, m_thumbDrawState);
			}
		}
		
		/// <summary>
		/// A press on the thumb starts dragging it; a press on the track before or after it
		/// takes a page off or adds one, and repeats while the button is held.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (e.Button != MouseButtons.Left)
			{
				return;
			}
			if (CanSelect && !Focused)
			{
				Focus();
			}
			Point pt = new Point(e.X, e.Y);
			ItemState hit = HitTest(pt);
			if (hit == ItemState.Thumb)
			{
				// m_blockPainting marks the drag for OnMouseMove and OnMouseUp; capturing the
				// mouse keeps move and up events coming after the pointer leaves the control.
				m_blockPainting = true;
				Capture = true;
				m_thumbDrawState = DrawState.Focused;
				m_lastMousePos = pt;
				// The drag starts from the thumb's place on the track, in pixels from its
				// Minimum end: the left one, or the bottom one of a vertical slider.
				int trackLength = (m_orientation == Orientation.Horizontal)
					? m_painter.TrackBounds.Width + m_painter.TrackRegion.Width + m_painter.ThumbBounds.Width
					: m_painter.TrackBounds.Height + m_painter.TrackRegion.Height + m_painter.ThumbBounds.Height;
				// The three rectangles are the parts HitTest tells apart; in the vertical painter
				// TrackRegion is the thumb. Example, vertical, range 0..20, Value 5, track length
				// 100: offset 15 gives logicalPosition 15 * 100 / 20 = 75, and a track body also
				// 100 high turns 75 back into 20 - 20 * 75 / 100 = 5.
				int offset = (m_orientation == Orientation.Horizontal) ? Value - Minimum : Maximum - Value;
				logicalPosition = (Range == 0) ? 0 : offset * trackLength / Range;
				Invalidate();
			}
			else if (hit == ItemState.UpperBody || hit == ItemState.LowerBody)
			{
				// The sign depends on both part and orientation: horizontally UpperBody steps down
				// and LowerBody up, and a vertical slider swaps them because its upper part lies
				// toward Maximum. Example: horizontal, Value 10, LargeChange 5, a press on
				// UpperBody gives 5.
				SetValueByInputCoordinates((hit == ItemState.UpperBody) != (m_orientation == Orientation.Vertical) ? Value - LargeChange : Value + LargeChange);
				SetupTimer(hit);
			}
		}

		/// <summary>
		/// While the thumb is dragged it follows the mouse; otherwise it lights up under it.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			Point pt = new Point(e.X, e.Y);
			if (m_blockPainting && e.Button == MouseButtons.Left)
			{
				// The painter reads LastMousePosition before the next line overwrites it, so it
				// applies the distance moved since the previous event.
				m_painter.UpdatePosition(e);
				m_lastMousePos = pt;
				if (m_scrollHandler != null)
				{
					// The handler is called directly here; ValueChanged during a drag comes only
					// from the Value setter inside UpdatePosition.
					m_scrollHandler(this, new UiSlider.SliderScrollEventArgs(this.m_value));
				}
			}
			else if (!m_blockPainting)
			{
				// Without a drag the thumb is hot only while the pointer is over it, and a repaint
				// happens only when that state flips.
				DrawState state = (HitTest(pt) == ItemState.Thumb) ? DrawState.Hot : DrawState.Normal;
				if (state != m_thumbDrawState)
				{
					m_thumbDrawState = state;
					Invalidate();
				}
			}
			base.OnMouseMove(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if (e.Button != MouseButtons.Left)
			{
				return;
			}
			m_isAutoScroll = true;
			m_thumbDrawState = DrawState.Normal;
			m_drawScroll =  true;

			StopTimer();
			//MUST go after StopTimer, so painting isn't blocked
			if (m_blockPainting)
			{
				Capture = false;
				m_thumbDrawState = DrawState.Normal;
				// A final UpdatePosition applies the release point, so the value matches where the
				// button came up.
				m_painter.UpdatePosition(e);
				m_blockPainting = false;
			}
			// Scroll is raised on every left release, whether the press dragged, hit the track or
			// hit nothing; replaying the move then restores the hover look now that the drag flag
			// is clear.
			OnScroll(new UiSlider.SliderScrollEventArgs(this.m_value));
			OnMouseMove(e);
		}
		
		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter (e);

			// The event carries no point, so the cursor position is read in screen coordinates and
			// mapped into client coordinates before hit testing.
			Point pt = Control.MousePosition;

			pt = PointToClient(pt);

			// Who was hit?
			ItemState hit = HitTest(pt);
			Thumb(hit);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave (e);

			Unthumb();
			Invalidate();
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			// One notch reports 120, so wheelDelta counts whole notches and drops partial ones; 60
			// steps nothing. Positive notches lower a horizontal slider, and the sign flip makes
			// rolling up raise a vertical one. Example: horizontal, Delta -240 gives -2, so two
			// clamped steps of +SmallChange, each raising Scroll.
			short wheelDelta = (short)(e.Delta/120);

            if (Orientation == Orientation.Vertical)
            {
                wheelDelta *= -1;
            }

            if (wheelDelta < 0)
            {
                for (short i = 0; i > wheelDelta; i--)
                {
                    SetValueByInputCoordinates(this.m_value + this.SmallChange);
                }
            }
            else
            {
                for (short i = 0; i < wheelDelta; i++)
                {
                    SetValueByInputCoordinates(this.m_value - this.SmallChange);
                }
            }

            base.OnMouseWheel(e);
		}
		
		protected override void OnGotFocus(EventArgs e)
		{
			// Repaints so the painter can switch its background between focused and normal states.
			Invalidate();
			base.OnGotFocus(e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			Invalidate();
			base.OnLostFocus(e);
			
		}
		
		protected override void OnFlatStyleChanged(EventArgs e)
		{
			// The vertical painter may build a new drawing unit when this style differs from its
			// current one.
			m_painter.FlatStyle = GetEffectiveFlatStyle();

			Invalidate();

			base.OnFlatStyleChanged(e);
		}

		protected override bool ProcessDialogKey(Keys keyData) 
		{
			// Arrow, page, Home and End keys are consumed by returning true, so they move the
			// slider instead of focus. Left and Right always step by SmallChange; on a vertical
			// slider Up and PageUp raise the value because Maximum is at the top, on a horizontal
			// one they lower it. Every step raises Scroll, even End at Maximum.
			Keys key = keyData ;
			switch ( key )
			{
				case Keys.Left :
					SetValueByInputCoordinates(Value-SmallChange);
					return true;
				case Keys.Up :
					if (this.m_orientation == Orientation.Vertical)
					{
						SetValueByInputCoordinates(Value+SmallChange);
					}
					else
					{
						SetValueByInputCoordinates(Value-SmallChange);
					}
					return true;
				case Keys.Right :
					SetValueByInputCoordinates(Value+SmallChange);
					return true;
				case Keys.Down :
					if (this.m_orientation == Orientation.Vertical)
					{
						SetValueByInputCoordinates(Value-SmallChange);
					}
					else
					{
						SetValueByInputCoordinates(Value+SmallChange);
					}
					return true;
				case Keys.PageUp :
					if (this.m_orientation == Orientation.Vertical)
					{
						SetValueByInputCoordinates(Value+LargeChange);
					}
					else
					{
						SetValueByInputCoordinates(Value-LargeChange);
					}
					return true;
				case Keys.PageDown :
					if (this.m_orientation == Orientation.Vertical)
					{
						SetValueByInputCoordinates(Value-LargeChange);
					}
					else
					{
						SetValueByInputCoordinates(Value+LargeChange);
					}
					return true;
				case Keys.Home :
					SetValueByInputCoordinates(Minimum);
					return true;
				case Keys.End :
					SetValueByInputCoordinates(Maximum);
					return true;
				
			}
			return base.ProcessDialogKey(keyData);
		}
		#endregion

		#endregion // Public Interface

		#region Implementation
		protected override UiControlStylesBase ControlUIStyles
		{
			// Hands the base class this slider's own style set.
			get
			{
				return m_styles;
			}
		}

		private void SetValueByInputCoordinates(int newValue)
		{
			// Clamping keeps the Value setter from throwing, and Scroll is raised even when the
			// value did not change. Example: range 0..20, Value 18, a request for 23 becomes 20.
			newValue = Math.Min(Math.Max(this.m_minimum,newValue), this.m_maximum);

			this.Value = Math.Min(Math.Max(this.m_minimum,newValue), this.m_maximum);

			OnScroll(new UiSlider.SliderScrollEventArgs(this.m_value));
		}
		/// <summary>
		/// Unhooks, stops and disposes the repeat timer and releases capture; with no timer it does
		/// nothing, so a thumb drag's capture is released in OnMouseUp instead.
		/// </summary>
		private void StopTimer()
		{
			if (m_timer != null)
			{
				m_timer.Tick -= new EventHandler(OnTimerTimeout);
				m_timer.Stop();
				m_timer.Dispose();
				m_timer = null;
				m_isTimer = false;
				Capture = false;
			}
		}

		
		private void SetupTimer(ItemState hit)
		{
			// Capture keeps the release visible even off the control. The press already took one
			// step, and since the first 100 ms tick is skipped, the first repeat comes about 200
			// ms later.
			Capture = true;
			m_blockTimerTick = true;
			m_isAutoScroll = false;
			m_lastHit = hit;
			m_timer = new Timer();
			m_timer.Tick +=new EventHandler(OnTimerTimeout);
			m_timer.Interval = 100;
			m_timer.Start();
		}

		
		private void OnTimerTimeout(Object timeObject, EventArgs eventArgs)
		{
			m_isTimer = true;
			if( m_blockTimerTick)
			{
				m_blockTimerTick = false;
				return;
			}

			// Get the current mouse position
			Point pt = System.Windows.Forms.Control.MousePosition;
			pt  = this.PointToClient(pt);

			m_isAutoScroll = true;
	 
			switch(m_lastHit)
			{
				// Steps the same way as the first step taken in OnMouseDown for this part.
				case ItemState.UpperBody:
					if (m_painter.TrackBounds.Contains(pt))
					{
						m_isAutoScroll = false;
						SetValueByInputCoordinates(m_orientation == Orientation.Vertical ? Value + LargeChange : Value - LargeChange);
						
					}
					break;
			
				case ItemState.LowerBody:
					if (m_painter.ThumbBounds.Contains(pt))
					{
						m_isAutoScroll = false;
						SetValueByInputCoordinates(m_orientation == Orientation.Vertical ? Value - LargeChange : Value + LargeChange);
					}
					break;

				case ItemState.None:
				case ItemState.Thumb:
                default:
					break;
			}

			
			// Scroll is raised here only on ticks that took a step.
			if (!m_isAutoScroll)
			{
				OnScroll(new UiSlider.SliderScrollEventArgs(this.m_value));
			}
		}


		private ItemState HitTest(Point point)
		{
			// Rectangles are tested thumb first, so a point inside the thumb and a track part
			// counts as the thumb. In the vertical painter TrackBounds is the part above the thumb
			// and ThumbBounds the part below; a point in none gives None.
			if (m_painter.TrackRegion.Contains(point))
			{
				return ItemState.Thumb;
			}
			else if (m_painter.TrackBounds.Contains(point))
			{
				return ItemState.UpperBody;
			}
			else if (m_painter.ThumbBounds.Contains(point))
			{
				return ItemState.LowerBody;
			}
			return ItemState.None;
		}

		
		/// <summary>
		/// Drops the hover look; OnMouseLeave repaints afterwards.
		/// </summary>
		private void Unthumb()
		{
			m_thumbDrawState = DrawState.Normal;
		}

		private void Thumb( ItemState hit )
		{
			// Only a thumb hit changes the state; other hits leave it as it was.
			if (hit == ItemState.Thumb)
			{
				m_thumbDrawState = DrawState.Hot;
				Invalidate();
			}
		}
		#endregion

		internal Point LastMousePosition
		{
			// Read by the painter's UpdatePosition as the previous drag point.
			get { return m_lastMousePos; }
		}
        
        private void stylesChanged(object sender, DataDynamics.Shared.UiStyleChangedEventArgs e)
        {
			// Copies non-empty colors from the Normal background style into BackColor and
			// ForeColor; those setters write back into the same style, so equal colors are
			// skipped. When bit 128 of ChangedProperties is set, any alpha level other than 255
			// turns transparency on.
			DataDynamics.Shared.UiStyle _style = this.Styles.BackgroundStyle.Normal;

			Color color = this.Styles.BackgroundStyle.Normal.BackColor;
			if (color != Color.Empty && color != this.BackColor)
			{
				this.BackColor = this.Styles.BackgroundStyle.Normal.BackColor;
			}

			color = _style.ForeColor;
			if (color != Color.Empty && color != this.ForeColor)
			{
				this.ForeColor = _style.ForeColor;
			}

            if (((long)e.ChangedProperties & 128) != 0)
            {
                base.UseTransparency = _style.BackOptions.AlphaLevel != 255;
            }
			
			Invalidate();
		}
		
		private void OnStyleChanged(object sender, UiControlStyleEventArgs e)
		{
			Invalidate();
		}

        private void m_styles_StylesCreated( object sender, UiControlStyleEventArgs e )
        {
			// Hooks stylesChanged only on styles that exist now; missing ones stay unhooked until
			// the set raises StylesCreated again.
			DataDynamics.Shared.UiStyleChangedEventHandler onStyleChanged = new DataDynamics.Shared.UiStyleChangedEventHandler(stylesChanged);

			if(this.Styles.BackgroundStyle.HasStyle(DrawState.Normal))
			{
				this.Styles.BackgroundStyle.Normal.Changed += onStyleChanged;
                UpdateTransparency();
			}
			if(this.Styles.ThumbStyle.HasStyle(DrawState.Normal))
			{
				this.Styles.ThumbStyle.Normal.Changed += onStyleChanged;
			}
			Invalidate();
        }

        protected internal override void AttachTo(DataDynamics.Shared.SharpGrid.ICellEditorHost host, object initData)
        {
            // Keeps the host and lets the base attach first, so the settings after it are applied
            // on top. The slider then drops its focused border, gets a white background, a fixed
            // name, tab index and empty text, and finally tells the host's event sink the editor
            // exists.
            this.cellEditorHost = host;

            base.AttachTo(host, initData);

            this.Styles.BackgroundStyle.Focused.Border.Style = BorderStyle.None;

            BackColor = Color.White;
            this.Name = "UiSliderCellEditor";
            this.TabIndex = 0;
            this.Text = "";
            cellEditorHost.CellEditorEventsSink.OnCellEditorCreated();
        }

        protected internal override DataDynamics.Shared.SharpGrid.Value GetData(DataDynamics.Shared.ValueVersion version)
        {
            // Wraps the current Value as the cell data.
            return new DataDynamics.Shared.SharpGrid.Value { V = Value};
        }

        protected internal override void SetData(DataDynamics.Shared.SharpGrid.Value data, DataDynamics.Shared.ValueVersion version)
        {
            try
            {
                // A null cell resets to Minimum through the Value setter, which raises no Scroll;
                // other data is cast to int, clamped and raises Scroll.
                if (data.IsNull())
                {
                    Value = Minimum;
                }
                else
                {
                    SetValueByInputCoordinates((int)data.V);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        protected override bool WillProcessKey(Keys keyData)
        {
            // Plain navigation keys, Enter, Escape, Tab and the two browser keys give false. Ctrl
            // with Left or Right steps by SmallChange immediately and gives true unless the value
            // now sits at Minimum or Maximum. Clear and Delete keep true; other keys go to the
            // base class. Example: range 0..20 at 1, Ctrl+Left sets 0 and returns false.
            bool result = true;
            switch (keyData)
            {
                case Keys.Down:
                case Keys.End:
                case Keys.Enter:
                case Keys.Escape:
                case Keys.Home:
                case Keys.Left:
                case Keys.PageDown:
                case Keys.PageUp:
                case Keys.Right:
                case Keys.Tab:
                case Keys.Up:
                    result = false;
                    break;
                case Keys.Left | Keys.Control:
                    this.SetValueByInputCoordinates(this.Value - this.SmallChange);
                    result = this.Value != this.Minimum;
                    break;
                case Keys.Right | Keys.Control:
                    SetValueByInputCoordinates(Value + SmallChange);
                    result = Value != Maximum;
                    break;

                case Keys.BrowserBack:
                    result = false;
                    break;
                case Keys.BrowserForward:
                    result = false;
                    break;
                case Keys.Clear:
                case Keys.Delete:
                    break;
                default:
                    result = base.WillProcessKey(keyData);
                    break;
            }
            return result;
        }

        internal ISliderRenderer Painter
        {
            // Lets CellEditorPainter draw with the slider's own renderer.
            get { return m_painter; }
        }

		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new SliderAccessibleObject(this);
		}

		#region Nested classes
		
		
		/// <summary>
		/// Carries the value at the moment of a scroll; it is passed where plain EventArgs is
		/// expected, and only ToString exposes the number, formatted for the current culture.
		/// </summary>
		private class SliderScrollEventArgs : EventArgs
		{
			private int m_value = 0;
			
			public SliderScrollEventArgs(int sliderValue)
			{
				m_value = sliderValue;
			}
			
			public override string ToString() 
			{
				return m_value.ToString(System.Globalization.CultureInfo.CurrentCulture);
			}
		}


		private class CellEditorPainter : DataDynamics.Shared.SharpGrid.ICellEditorPainter
		{
            private UiSlider slider;

            public CellEditorPainter(UiSlider slider)
            {
                this.slider = slider;
            }

			[Description("Draws the slider on the specified surface, within the specified bounds.")]
            void DataDynamics.Shared.SharpGrid.ICellEditorPainter.Draw(System.Drawing.Graphics gr, DataDynamics.Shared.SharpGrid.Value data, object displayValue, DataDynamics.Shared.UiStyle style, DataDynamics.Shared.UiFlatStyle flatStyle, Rectangle rc)
            {
                // Data that is not a number in the current culture falls back to Minimum; other
                // conversion errors propagate. The slider then takes the value, flat style and
                // cell size and is drawn normally; the value step also raises the slider's Scroll.
                int value = 0;
                try
                {
                    value = Convert.ToInt32(data.V, System.Globalization.CultureInfo.CurrentCulture);
                }
                catch (FormatException)
                {
                    value = this.slider.Minimum;
                }
                slider.SetValueByInputCoordinates(value);
                slider.FlatStyle = flatStyle;
                slider.Size = rc.Size;
                
                slider.Painter.DrawSlider(gr, DrawState.Normal);
            }

            DataDynamics.Shared.SharpGrid.ICellEditorPaintLayout DataDynamics.Shared.SharpGrid.ICellEditorPainter.PaintLayout
            {
                // No layout is supplied; the host receives null.
                get { return null; }
            }
		}

		private class SliderAccessibleObject : System.Windows.Forms.Control.ControlAccessibleObject
		{
			public SliderAccessibleObject(UiSlider ownerControl)
				: base(ownerControl)
			{
			}

			public override AccessibleRole Role
			{
				get { return AccessibleRole.Slider ; }
			}

			public override AccessibleStates State
			{
				// Checks run in order, so an invisible slider reports Offscreen even when also
				// disabled or focused; a visible, enabled, unfocused one reports Focusable.
				get 
				{
					if ( !((UiSlider)Owner).Visible )
					{
						return base.State | AccessibleStates.Offscreen;
					}
					else if ( !((UiSlider)Owner).Enabled)
					{
						return base.State | AccessibleStates.Unavailable;
					}
					else if ( ((UiSlider)Owner).Focused )
					{
						return base.State | AccessibleStates.Focused;
					}
					else
						return base.State | AccessibleStates.Focusable;
				}
			}
			public override string Value
			{
				get 
				{
					// Reports a whole percentage of the range, 0 for an empty range. Example:
					// range 0..20 at 5 gives 0.25 and "25"; range 0..8 at 1 gives 12.5, which
					// Convert.ToInt32 rounds to the even 12.
					UiSlider ownerControl = (UiSlider)Owner;
					float val = ( ownerControl.Value - ownerControl.Minimum );
					float pos = ( ownerControl.Maximum - ownerControl.Minimum );
					double newVal = pos == 0 ? 0 : val / pos;
					return (Convert.ToInt32(newVal * 100)).ToString();
				}
			}
		}
		#endregion

		#region Look a form's designer sets

		/// <summary>
		/// The track's gradient starts with BeginColor and ends with EndColor.
		/// </summary>
		public Color BeginColor
		{
			get { return Styles.BackgroundStyle.Normal.BackOptions.GradientOptions.StartColor; }
			set
			{
				// Writes into the Normal background style's gradient, the same style BackColor
				// uses, then repaints.
				Styles.BackgroundStyle.Normal.BackOptions.GradientOptions.StartColor = value;
				Invalidate();
			}
		}

		public Color EndColor
		{
			get { return Styles.BackgroundStyle.Normal.BackOptions.GradientOptions.EndColor; }
			set
			{
				Styles.BackgroundStyle.Normal.BackOptions.GradientOptions.EndColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The thumb's color.
		/// </summary>
		public Color BoxColor
		{
			get { return Styles.ThumbStyle.Normal.BackColor; }
			set
			{
				// Stored in the Normal thumb style, which the painters draw the thumb with.
				Styles.ThumbStyle.Normal.BackColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The form's ToolTip that holds the slider's tip.
		/// </summary>
		[DefaultValue(null)]
		public ToolTip ToolTip { get; set; }

		#endregion
		}

    #region VerticalSliderPainter
    /// <summary>
    /// Lays out and draws a vertical slider with Maximum at the top: the track body is a thumb-wide
    /// column inset at both ends, the thumb's top is interpolated from Value, and drag distance in
    /// pixels is turned back into a value. The actual drawing goes to a unit chosen by flat style.
    /// </summary>
    class VerticalSliderPainter : ISliderRenderer
    {
        /// <summary>
        /// Thumb size in pixels; thumbWidth is also the track body's width.
        /// </summary>
        private const int thumbWidth = 22;
        private const int thumbHeight = 11;
        /// <summary>
        /// Margin above and below the track body.
        /// </summary>
        private const int control3DOffset = 13;
        /// <summary>
        /// Left inset of the body when ticks are absent or on the right only; slideRectangleOffset
        /// applies otherwise.
        /// </summary>
        private const int kiPersistWidth = 2;

        private const int slideRectangleOffset = 10;
        private const int tickHeight = 6;

        private UiSlider slider;
        private ITrackBarRenderer unit;
        private DataDynamics.Shared.UiFlatStyle flatStyle = DataDynamics.Shared.UiFlatStyle.Flat;

        public VerticalSliderPainter(UiSlider slider, DataDynamics.Shared.UiFlatStyle flatStyle)
        {
            // flatStyle is stored before AssignFlatStyle runs, but the unit is still built because
            // it is null.
            this.slider = slider;
            this.slider.Size = new Size(34, 104);
            this.flatStyle = flatStyle;
            AssignFlatStyle(flatStyle);
        }

        public void DrawSlider(Graphics g, DrawState thumbDrawState)
        {
            // Background and track use the control's enabled and focus state, the thumb the state
            // passed in; each fetched style is disposed right after use. A disabled slider gets no
            // thumb, and the two flat styles mapped to ClassicSliderPainter always draw it Normal.
            DrawState eState = slider.Enabled ?
               (slider.Focused ? DrawState.Focused : DrawState.Normal) : DrawState.Disabled;

            DataDynamics.Shared.UiStyle style = ButtonPainter.GetControlStyle(slider.Styles.BackgroundStyle, eState, slider, false);
            unit.DrawBackground(g, slider.ClientRectangle, style, Orientation.Vertical, eState);
            unit.DrawTrack(g, TrackBody, style, Orientation.Vertical, DrawState.Normal);
            ButtonPainter.DisposeStyle(style);
            if (slider.Enabled)
            {
                thumbDrawState = (flatStyle == DataDynamics.Shared.UiFlatStyle.Office2003 ||
                   flatStyle == DataDynamics.Shared.UiFlatStyle.Popup)
                   ? DrawState.Normal : thumbDrawState;
                style = ButtonPainter.GetControlStyle(slider.Styles.ThumbStyle, thumbDrawState, slider, true);
                unit.DrawThumb(g, ThumbRect, style, Orientation.Vertical, thumbDrawState);
                ButtonPainter.DisposeStyle(style);
            }
        }

        public void UpdatePosition(MouseEventArgs mouseEvent)
        {
            // Get the current mouse position
            int newMousePos = mouseEvent.Y;

            // Both branches give the signed move since the last event. Example: range 0..20, body
            // 78 high, logicalPosition 39 and a 13 pixel move down give 52, which converts to 20 -
            // 20 * 52 / 78 = 20 - 13 = 7.
            int deltaPos = 0;
            if (newMousePos >= slider.LastMousePosition.Y)
            {
                deltaPos = newMousePos - slider.LastMousePosition.Y;
            }
            else
            {
                deltaPos = (slider.LastMousePosition.Y - newMousePos) * -1;
            }

            //Update offset
            slider.logicalPosition += deltaPos;
            //And calculate the new at this offset..
            slider.Value = ConvertLogicalPositionToValue(slider.logicalPosition);
        }

        public DataDynamics.Shared.UiFlatStyle PaintFlatStyle
        {
            get { return flatStyle; }
            set
            {
                // AssignFlatStyle compares against the old flatStyle, so it must run before the
                // field changes or an existing unit would never be replaced.
                AssignFlatStyle(value);
                flatStyle = value;
            }
        }

        public Rectangle TrackLowerRect
        {
            get
            {
                // Runs from the thumb's bottom to the body's bottom. Example: body 13..91 with
                // ThumbTop 67 gives y 78 and height 13. At Minimum the thumb bottom is 97, the
                // height is -6 and Contains matches no point.
                Rectangle trackBody = TrackBody;
                int y = ThumbRect.Bottom;
                return new Rectangle(trackBody.Left, y, trackBody.Width, trackBody.Bottom - y);
            }
        }

        public Rectangle TrackUpperRect
        {
            get
            {
                // Starts at the body's top and takes ThumbRect.Top as its height.
                Rectangle body = TrackBody;
                return new Rectangle(body.Left, body.Top, body.Width, ThumbRect.Top);
            }
        }

        private int LogicalSize
        {
            get
            {
                // Pixel length the whole range maps onto, shared by ThumbTop and
                // ConvertLogicalPositionToValue.
                return TrackBody.Height;
            }
        }

        public int ThumbHeight
        {
            get
            {
                return thumbHeight;
            }
        }
        public Rectangle ThumbRect
        {
            get
            {
                return new Rectangle(TrackBody.Left, ThumbTop, thumbWidth, thumbHeight);
            }
        }

        public int ThumbTop
        {
            get
            {
                // The thumb is centered on its position, so its top runs from half a thumb above
                // the body's top at Maximum to half a thumb above its bottom at Minimum. Example:
                // body Top 13, height 78 gives 8 and 86; range 0..20 at 5 gives 86 - 5 * 78 / 20 =
                // 86 - 19 = 67.
                Rectangle body = TrackBody;
                int minThumbTop = body.Top - ThumbHeight / 2;
                int maxThumbTop = body.Bottom - ThumbHeight / 2;

                if (slider.Value == slider.Minimum)
                    return maxThumbTop;
                if (slider.Value == slider.Maximum)
                    return minThumbTop;

                int delta = slider.Value - slider.Minimum;
                int rawPosition = maxThumbTop - delta * LogicalSize / slider.Range;

                return Math.Min(Math.Max(rawPosition, minThumbTop), maxThumbTop);
            }
        }

        Rectangle ISliderRenderer.TrackBounds
        {
            get { return TrackUpperRect; }
        }

        Rectangle ISliderRenderer.ThumbBounds
        {
            get { return TrackLowerRect; }
        }

        Rectangle ISliderRenderer.TrackRegion
        {
            get { return ThumbRect; }
        }

        /// <summary>
        /// Thumb height and top along the vertical axis.
        /// </summary>
        int ISliderRenderer.ThumbLength
        {
            get { return ThumbHeight; }
        }

        int ISliderRenderer.ThumbOffset
        {
            get { return ThumbTop; }
        }

        DataDynamics.Shared.UiFlatStyle ISliderRenderer.FlatStyle
        {
            get { return PaintFlatStyle; }
            set { PaintFlatStyle = value; }
        }

        private int ConvertLogicalPositionToValue(int logicalPos)
        {
            float pos = (int)(logicalPos);  // avoids EE with long conversion

            // Position 0 maps to Maximum and LogicalSize to Minimum, and clamping pins drags past
            // either end. Example: range 10..30, LogicalSize 78, position 39 gives 20 - 10 = 10,
            // plus Minimum 10 = 20.
            int val = slider.Range - (int)((slider.Range * pos) / this.LogicalSize);

            // offset for Minimum
            val += slider.Minimum;

            // Ensure we respect the bounds
            val = Math.Max(slider.Minimum, Math.Min(val, slider.Maximum));

            return val;
        }

        private Rectangle TrackBody
        {
            get
            {

                // Height is the client height less 13 at each end, floored at 0. Example: client
                // height 104 gives a body from y 13 to 91, 78 high.
                int clientHeight = slider.ClientRectangle.Height;
                int sliceHeight = Math.Max(clientHeight - control3DOffset * 2, 0);

                if (slider.TickStyle == TickStyle.None || slider.TickStyle == TickStyle.BottomRight)
                {
                    return new Rectangle(
                       kiPersistWidth, control3DOffset,
                       thumbWidth, sliceHeight);
                }
                return new Rectangle(
                   slideRectangleOffset, control3DOffset,
                   thumbWidth, sliceHeight);
            }
        }

        private void AssignFlatStyle(DataDynamics.Shared.UiFlatStyle flatStyle)
        {
            // Rebuilds the drawing unit only when the style differs from the stored one or no unit
            // exists yet; Standard and any unlisted style get ImageSliderRenderer.
            if (this.flatStyle == flatStyle && this.unit != null)
                return;
            switch (flatStyle)
            {
                case DataDynamics.Shared.UiFlatStyle.Flat:
                    this.unit = new XpSliderPainter(slider);
                    break;
                case DataDynamics.Shared.UiFlatStyle.Popup:
                case DataDynamics.Shared.UiFlatStyle.Office2003:
                    this.unit = new ClassicSliderPainter(slider);
                    break;
                case DataDynamics.Shared.UiFlatStyle.Default:
                    this.unit = new ClassicSliderRenderer(slider);
                    break;
                case DataDynamics.Shared.UiFlatStyle.System:
                    this.unit = new StandardSliderRenderer(slider);
                    break;
                case DataDynamics.Shared.UiFlatStyle.Standard:
                default:
                    this.unit = new ImageSliderRenderer(slider);
                    break;
            }
        }
    }
    #endregion
}
#pragma warning restore 1591
