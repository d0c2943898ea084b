/*
 * Provides a spin control that shows and edits a time through an inner TimeMaskEdit box; Value,
 * Text, the selection, colors and font all pass through to that box. When focused, the box sits at
 * prevPoint and draws itself. Otherwise it is moved to innerPoint and OnPaint draws the caption
 * instead. Up/Down keys and the spin buttons step the field at the caret and then restore the
 * caret. ValueChanged fires from the box's TextChanged, but only when the DateTime really differs
 * from the last reported one. Two header painters follow: a classic one drawing raised faces, and
 * one drawing through XP themes for a window handle.
 */
namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Drawing;
	using System.Drawing.Design;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Globalization;
	using System.Runtime.CompilerServices;
	using System.Timers;
	using DataDynamics.Shared;
	using DataDynamics.Shared.Native;
	using DataDynamics.InternalClasses;
	using DataDynamics.Shared.SharpGrid;
	
	[DefaultEvent("ValueChanged"),ToolboxItem(true),ToolboxBitmap(typeof(UiTimePicker),"ToolboxIcons.TimePicker.ico")]
	[LicenseProvider(typeof(DataDynamics.SharpUI.Input.Design.DataDynamicsLicenseProvider))]
	[DefaultProperty("Value")]
	public class UiTimePicker : UiSpinBase
	{
		public UiTimePicker()
		{
			InitializeComponent();
		}

		#region Initialize
		
		/// <summary>
		/// Creates the repeat timer and the inner box and wires its events. The key handlers drive
		/// stepping, TextChanged drives ValueChanged, and mouse enter/leave repaint the control.
		/// </summary>
		private void InitializeComponent()
		{
			ValidateLicense(typeof(UiTimePicker));
			this.SuspendLayout();
			
			this.ResizeRedraw = true; // important!
			
			try
			{				
				this.m_repeatTimer = new System.Timers.Timer(REPEAT_INTERVAL);
				this.m_repeatTimer.Elapsed += new ElapsedEventHandler(OnTimerElapsed);
				
				this.textbox = new TimeMaskEdit();
				this.textbox.AutoSize=false;
				this.textbox.AutoAdvance = false;
				this.textbox.BorderStyle = System.Windows.Forms.BorderStyle.None;
				this.textbox.KeyDown += new KeyEventHandler(textbox_KeyDown);
				this.textbox.KeyUp += new KeyEventHandler(textbox_KeyUp);
				this.textbox.TextChanged += new EventHandler(textbox_TextChanged);
				this.textbox.MouseEnter += new EventHandler(textbox_RefreshNeeded);
				this.textbox.MouseLeave += new EventHandler(textbox_RefreshNeeded);
				this.Controls.Add(this.textbox);
				
				this.ResumeLayout(false);
			}
			catch(Exception ex)
			{
				throw ex;
			}
		}
		#endregion

		#region Constants and Fields

		/// <summary>
		/// Starting repeat interval in milliseconds; KeyUp restores it after stepping has shortened
		/// it.
		/// </summary>
		private const int REPEAT_INTERVAL=450;
		
		private EventHandler ValueChangedEvent;
		private System.Timers.Timer m_repeatTimer;
		/// <summary>
		/// Step direction used by OnTimerElapsed: 1 is up, -1 is down, and 0 does nothing.
		/// </summary>
		private int m_repeatUpDown = 0;
		private TimeMaskEdit textbox = null;
		private TimeFormat format = TimeFormat.LongTime;
		/// <summary>
		/// Last value reported through ValueChanged; it starts as the default DateTime.
		/// </summary>
		private DateTime previousValue;
		/// <summary>
		/// prevPoint is the box location while focused and innerPoint the location while unfocused;
		/// PlaceEditor fills both in OnResize.
		/// </summary>
		private Point prevPoint = new Point(0,0);
		private Point innerPoint = new Point(0,0);

		/// <summary>
		/// Font taken from GDICache while painting focused; it is released before each new fetch
		/// and in Dispose, so at most one is held.
		/// </summary>
		FontRef m_fontRef = null;
		ICellEditorHost m_host = null;
		
		#endregion

		#region Public Properties

		[Category("Behavior"),
		DefaultValue(""),
		Description("The string used to format time displayed in the control.")]
		
		public string CustomFormat
		{
		    
			get
			{
                // Guards access before InitializeComponent has created the inner box.
                if (textbox == null)
                    return string.Empty; ;
				return textbox.CustomFormat;
			}
			set
			{
				if (textbox==null)
					return;
					
				textbox.CustomFormat = value;
			}
		}
		
		[
		Category("Appearance"),
		DefaultValue(TimeFormat.LongTime),
		Description("Determines how time will be displayed.")]
		public TimeFormat Format
		{
			get
			{
				return format;
			}
			set
			{
				// An undefined TimeFormat throws InvalidEnumArgumentException before anything
				// changes.
				if (!Enum.IsDefined(typeof(TimeFormat), value))
					throw new InvalidEnumArgumentException("TimeFormat", (int) value, typeof(TimeFormat));

				format = value;
				// The time read before ShowSeconds is toggled is written back afterwards, so the
				// box holds the same time under the new layout.
				DateTime tmp = Value;
				textbox.ShowSeconds = format == TimeFormat.LongTime;
				Value = tmp;
				Invalidate();
			}
		}

		[
		Description("Gets or sets the style object associated with the time picker."),
		Category("Appearance"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		TypeConverterAttribute(typeof(ExpandableObjectConverter))]
		public UiSpinBoxStyles Styles
		{
			get
			{
				return this.BaseStyles;
			}
			set
			{
				BaseStyles = value;
				Invalidate();
			}
		}

		[Bindable(true),Category("Data"),Description("Gets or sets the time value assigned to the control."),Editor(typeof(DataDynamics.SharpUI.Input.Design.UiTimeValueDesigner),typeof(UITypeEditor))]
		public DateTime Value
		{
			// Reads and writes go to the inner box, so this needs InitializeComponent to have run.
			get { return textbox.Time; }
			set
			{
				textbox.Time=value;
				// A focused box redraws itself; unfocused, the control paints the caption, so it
				// must be invalidated.
				if(!this.Focused)
					Invalidate();
			}
		}

		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get
			{
				return base.BackColor;
			}
			set
			{
				if (textbox!=null)
					textbox.BackColor = ButtonPainter.IsTransparentColor(value) ? SystemColors.Window : value;
				
				base.BackColor = value;
			}
		}
		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get
			{
				return base.ForeColor;
			}
			set
			{
				if (textbox!=null)
					textbox.ForeColor = value;
				
				base.ForeColor = value;
			}
		}
		
		public override Font Font
		{
			get
			{
				return base.Font;
			}
			set
			{
				base.Font = value;
				
				if (textbox!=null)
					textbox.Font = value;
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
				// Setting the current value again does nothing.
				if (RightToLeft==value) return;
				
				if (textbox!=null)
					textbox.RightToLeft = value;
				
				base.RightToLeft = value;
			}
		}
		
		[Browsable(false),EditorBrowsable(EditorBrowsableState.Never),Bindable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override string Text
		{
			get
			{
				if (textbox==null)
					return string.Empty;
					
				return textbox.Text;
			}
			set
			{
				// Parses with the current culture; a string that is not a time is ignored and
				// Value stays unchanged.
				try
				{
					Value = DateTime.Parse(value,System.Globalization.CultureInfo.CurrentCulture);
				}
				catch(FormatException){}
			}
		}

		public override bool Focused 
		{
			// Focus is reported from the inner box, which takes keyboard input; Value, OnPaint and
			// OnResize all branch on this.
			get 
			{ 
                if (textbox == null)
                    return base.Focused;
                return textbox.Focused; 
			}
		}

		#endregion

		#region Events
		[Category("Behavior"),Description("Occurs when the Value property has been changed in some way.")]
		public event EventHandler ValueChanged
		{
			// Synchronized add and remove lock the instance while the delegate is combined.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { ValueChangedEvent += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { ValueChangedEvent -= value; }
		}

		protected virtual void OnValueChanged(EventArgs e)
		{
			if (ValueChangedEvent!=null)
				ValueChangedEvent(this, e);
		}

		#endregion		

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
			    textbox.Dispose();
				if (m_fontRef!=null)
				{
					GDICache.ReleaseFont(m_fontRef); 
					m_fontRef=null;
				}
			}
			base.Dispose( disposing );
		}


		#region Overriden Members
		protected override void OnPaint(PaintEventArgs e) 
		{
			// In design mode or when unfocused, only the caption is drawn into EditorRectangle.
			base.OnPaint(e);

			DrawState drawState = BackgroundDrawState;
			UiStyle style = ButtonPainter.GetControlStyle(Styles.BackgroundStyle, drawState, this, false);

			if (DesignMode || !Focused)
			{
				ButtonPainter.DrawControlCaption(e.Graphics, EditorRectangle, this, style);
			}
			else
			{
				// Focused painting draws the editor background, styles the box and frames it in
				// its own back color.
				ButtonPainter.DrawEditorBackground(e.Graphics, this, EditorRectangle, ButtonRectangle, style);
				ButtonPainter.ApplyTextBoxStyle(textbox, style);
				Pen p = GDICache.GetPen(textbox.BackColor, 1f);
				// The frame runs one pixel outside the box. Example: a box at (4,3) of size 60x16
				// gives a rectangle at (3,2) with width 64-3 = 61 and height 19-2 = 17.
				int left = textbox.Left - 1;
				int top = textbox.Top - 1;
				int right = textbox.Right;
				int bottom = textbox.Bottom;

				e.Graphics.DrawRectangle(p, left, top, right - left, bottom - top);
				GDICache.ReleasePen(p);
                
				// The earlier font is released before the next fetch, so repeated paints do not
				// pile up cache references.
				if (m_fontRef!=null)
				{
					GDICache.ReleaseFont(m_fontRef);
					m_fontRef=null;
				}

				m_fontRef = GDICache.GetFont(style.FontData);
                if (m_fontRef != null)
					textbox.Font = m_fontRef.Font;
				else
					textbox.Font = this.Font;

			}
			// Flat style clips to the plain client rectangle; other styles get a rounded region
			// built from the style.
			if (GetEffectiveFlatStyle() != UiFlatStyle.Flat)
				this.Region = Drawing.CreateRoundedRegion(this.ClientRectangle, style);
			else
				this.Region = new Region(this.ClientRectangle);

			// The style is disposed only after the region that uses it has been built.
			ButtonPainter.DisposeStyle(style);
		}

		protected override void OnUpperButtonClick() 
		{
			// The caret position is saved so the same field stays active after the step rewrites
			// the text.
			int selStart = textbox.SelectionStart;
			textbox.IncrementCurrent();
			textbox.SelectionStart = selStart;
			base.OnUpperButtonClick();
		}

		protected override void OnLowerButtonClick() 
		{
			int selStart = textbox.SelectionStart;
			textbox.DecrementCurrent();
			textbox.SelectionStart = selStart;
			base.OnLowerButtonClick();
		}

		/// <summary>
		/// Lays the inner box out in the editor area, beside the spin buttons; without the focus
		/// it stands out of sight and the control draws the time.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			if (textbox == null)
				return;
			// Both locations are recomputed on every resize; the box goes to the one that matches
			// the current focus.
			PlaceEditor(textbox, out prevPoint, out innerPoint);
			textbox.Location = Focused ? prevPoint : innerPoint;
		}

		protected override void OnGotFocus(EventArgs e)
		{
            // Focus is passed on to the inner box, which is moved into view; the repaint switches
            // to focused drawing.
            if (textbox == null)
                return;
			textbox.Focus();
			textbox.Location = prevPoint;
			this.Invalidate();
			base.OnGotFocus (e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			textbox.Location = innerPoint;
			this.Invalidate();
			base.OnLostFocus (e);
		}

		public override string ToString()
		{
			if (this.Format == TimeFormat.LongTime)
				return this.Value.ToString(DateTimeFormatInfo.CurrentInfo.LongTimePattern, CultureInfo.CurrentCulture);
			return this.Value.ToString(DateTimeFormatInfo.CurrentInfo.ShortTimePattern, CultureInfo.CurrentCulture);
		}

		#endregion

		#region Event Handlers
		private void textbox_KeyDown(object sender, KeyEventArgs e)
		{
			// While acting as a cell editor, this flag leaves arrow keys unhandled here.
			if (this.cellEditorHandlesKeys)
				return;

			if (e.KeyCode == Keys.Down)
			{
				// Calls the timer handler directly, so each KeyDown, including keyboard
				// auto-repeat, makes one step.
				m_repeatUpDown = -1;
				OnTimerElapsed(null, null);
				e.Handled = true;
				return;
			}
			
			if (e.KeyCode == Keys.Up)
			{
				m_repeatUpDown = 1;
				OnTimerElapsed(null, null);
				e.Handled = true;
				return;
			}
		}

		private void textbox_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.KeyData == Keys.Down || e.KeyData == Keys.Up)
			{
				// Releasing an arrow key stops the timer and restores the starting interval.
				m_repeatTimer.Enabled = false;
				m_repeatTimer.Interval = REPEAT_INTERVAL;
				e.Handled = true;
			}
		}

		private void textbox_TextChanged(object sender, EventArgs e)
		{
			// Compares DateTime values, not text, so edits that leave the same time raise nothing.
			if (this.previousValue==this.Value)
				return;
			OnValueChanged(new EventArgs());
			previousValue = this.Value;
		}

		private void textbox_RefreshNeeded(object sender, EventArgs e)
		{
			this.Invalidate();
		}

		private void OnTimerElapsed(object sender, ElapsedEventArgs e)
		{
			// Each step shortens the interval by 50 ms while it is above 50. From 450 it goes 400,
			// 350 and so on down to 50 after eight steps, then stays there.
			if (m_repeatTimer.Interval > 50)
				m_repeatTimer.Interval = m_repeatTimer.Interval - 50;

			if (m_repeatUpDown == 1)
				OnUpperButtonClick();
			else if (m_repeatUpDown == -1)
				OnLowerButtonClick();
		}
		#endregion

		#region ICellEditor Implementation
		[Browsable(false),Description("Gets or sets the starting point of text selected in the control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionStart
		{
			get{return textbox.SelectionStart;}
			set{textbox.SelectionStart = value;}
		}
		
		[Description("Gets or sets the number of characters selected in the editable portion of the control."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public int SelectionLength
		{
			get{return textbox.SelectionLength;}
			set{textbox.SelectionLength=value;}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Description("Gets or sets a value indicating the currently selected text in the control."),Browsable(false)]
		public string SelectedText
		{
			get{return textbox.SelectedText;}
			set  
			{
				try 
				{
					textbox.SelectedText=value;
				}
				catch(Exception e) 
				{
					throw e;
				}
				
			}
		}

		[Browsable(false)]
		public int TextLength
		{
			get {return this.textbox.Text.Length;}
		}


		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{
			// Designer convention: Styles is persisted only when it reports saved flags.
			return this.Styles.HasSaveFlags();
		}


		protected internal override void AttachTo(ICellEditorHost host, object initData)
		{
            // The host is stored before base.AttachTo runs, and the inner box's key decisions are
            // then routed back to this control.
            m_host = host;
            base.AttachTo(host, initData);
			base.Name = "UiTimePickerCellEditor";
			this.TabIndex = 0;
			this.AutoSize =false;
            textbox.SetProcessKey(this);
			m_host.CellEditorEventsSink.OnCellEditorCreated();
		}
		protected internal override Value GetData(ValueVersion version)
		{
			Value data = new Value();
			// Always returns the current time, never a null Value, even after the text has been
			// cleared.
			data.V = this.Value;
			return data;
		}
		protected internal override void SetData(Value data, ValueVersion version)
		{
			if (data.IsNull ())
			{
				// Text = "" goes through the Text setter. DateTime.Parse("") throws
				// FormatException, which is caught there, so Value stays unchanged.
				this.Text = "";
				return;
			}

			// A non-null V must be a DateTime, or the cast throws.
			this.Value = (DateTime)data.V;
		}
		/// <summary>
		/// Uses the inner box's selection for Left and Right, with the same rules as the text box
		/// version. Clear, End, Home and Delete are always kept by the editor, and unlisted keys
		/// defer to the base rule.
		/// </summary>
		protected override bool WillProcessKey(Keys keyData)
		{
            bool bDefault = true;

            switch (keyData)
            {
                case Keys.Escape:  // in case of Escape allow default processing
                case Keys.BrowserBack:
                case Keys.BrowserForward:
                    bDefault = false;
                    break;
                case Keys.PageDown:  // in case of PageDown allow default processing
                case Keys.PageUp:	// in case of PageUp allow default processing
                    bDefault = false;
                    break;
                case Keys.Down:
                    bDefault = false;
                    break;
                case Keys.Up:
                    bDefault = false;
                    break;
                case Keys.Left:
                    if (textbox.SelectionLength != textbox.TextLength && textbox.SelectionStart != 0)
                        break;
                    bDefault = false;
                    break;
                case Keys.Right:
                    if (textbox.SelectionLength != textbox.TextLength && textbox.SelectionStart != textbox.TextLength)
                        break;
                    bDefault = false;
                    break;
                case Keys.Enter:
                case Keys.Tab:
                    bDefault = false;
                    break;
                case Keys.Clear:
                case Keys.End:
                case Keys.Home:
                case Keys.Delete:
                    break;
                default:
                    bDefault = base.WillProcessKey(keyData);
                    break;
            }

            return bDefault;

		}
		#endregion
	}

    /// <summary>
    /// Draws calendar headers classically: a sunken border as background, and a raised face with
    /// caption and arrows for each header.
    /// </summary>
    internal class ClassicHeaderPainter : IHeaderRenderer
    {
		public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
        {
            ButtonPainter.DrawSunkenBorder(g, rc, style, ButtonPainter.DefaultGdiCache, System.Drawing.SystemColors.Control);
        }

		public void DrawHeader(Graphics g, Rectangle rc, string s, UiStyle style, HeaderPosition position, DrawState drawState)
        {
            //get the background color
            Color backColor = style.BackColor;
            // An empty style back color falls back to the system control color.
            if (backColor.IsEmpty)
                backColor = System.Drawing.SystemColors.Control;

            //draw complete rectangle
            ButtonPainter.DrawRaisedFace(g, rc, backColor, style);

            //draw text
            CalendarCellPainter.DrawCaption(g, rc, s, style, ButtonPainter.DefaultGdiCache);
            //draw arrows
            CalendarCellPainter.DrawHeaderArrows(g, rc, position, style.ForeColor);
        }
    }

    /// <summary>
    /// Draws calendar headers through XP themes for the given window handle, then adds the caption
    /// and arrows on top.
    /// </summary>
    internal class ThemedHeaderPainter : IHeaderRenderer
    {
        private IntPtr m_hwnd = IntPtr.Zero;
        private XPThemes m_xpthemes = new XPThemes();

        public ThemedHeaderPainter(IntPtr hwnd)
        {
            m_hwnd = hwnd;
        }
		public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
        {
            ButtonPainter.DrawFrameAndGetContent(g, rc, style, ButtonPainter.DefaultGdiCache);
        }

		public void DrawHeader(Graphics g, Rectangle rc, string s, UiStyle style, HeaderPosition position, DrawState drawState)
        {

            // Hot maps to the themed hot state and Focused to pressed; any other state draws as
            // normal.
            NativeMethods.HeaderState headerState = NativeMethods.HeaderState.Normal;
            if (drawState == DrawState.Hot)
                headerState = NativeMethods.HeaderState.Hot;
            else if (drawState == DrawState.Focused)
                headerState = NativeMethods.HeaderState.Pressed;

            m_xpthemes.DrawHeader(m_hwnd, g, rc, NativeMethods.HeaderPart.Item, headerState);

            //Draw text
            CalendarCellPainter.DrawCaption(g, rc, s, style, ButtonPainter.DefaultGdiCache);
            //draw arrows
            CalendarCellPainter.DrawHeaderArrows(g, rc, position, style.ForeColor);
        }
    }
}
