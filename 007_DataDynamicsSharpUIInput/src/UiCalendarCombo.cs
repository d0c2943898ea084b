namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Reflection;
    using System.Windows.Forms;
    using System.Globalization;
    using DataDynamics.SharpUI.Input;
    using DataDynamics.Shared;
    using DataDynamics.Shared.SharpGrid;
    using DataDynamics.InternalClasses;

    /// <summary>
	/// The UiCalendarCombo control allows the user to select a single item from a list of dates. It appears in two parts: a drop-down calendar with a date represented in an edit box.
	/// </summary>
	[DefaultProperty("Value"),
    DefaultEvent("ValueChanged"), LicenseProvider(typeof(DataDynamics.SharpUI.Input.Design.DataDynamicsLicenseProvider)),
    Description("The UiCalendarCombo control allows the user to select a single item from a list of dates. It appears in two parts: a drop-down calendar with a date represented in an edit box."),
    ToolboxBitmap(typeof(UiCalendarCombo), "ToolboxIcons.CalendarCombo.ico"), ToolboxItem(true)
    ]
    public partial class UiCalendarCombo : UiComboBase
    {
        #region Variables
        private EventHandler m_valueChanged;

        private Size m_dimensions = new Size(1, 1);
        private UiTextBoxBase m_edit;
        private DateTime m_value = DateTime.Today;
        private DateTime m_oldValue;
        private DateDropDown m_calUI;
        private DateTime m_oldCalendarValue;
        private FontRef m_fontRef;
        private DayOfWeek m_firstDayOfWeek = DayOfWeek.Monday;
        private DateTime m_max = new DateTime(9998, 12, 31);
        private DateTime m_min = new DateTime(1753, 1, 1);
        private UiSpecialDateCollection m_specialDates = new UiSpecialDateCollection();
        private bool m_showWeekNumbers = false;
        UiDateStyleCollection m_dateStyles = new UiDateStyleCollection();
        private Size m_calendarSize;
        private Point m_editLocation;
        private Point m_emptyLocation;
        private bool m_initializing;
        private bool m_isVisibilityChanged;
        private DataDynamics.Shared.SharpGrid.ICellEditorHost m_cellEditorHost;
        
        #endregion

        /// <summary>
        /// A date combo showing today.
        /// </summary>
        [Description("Initializes a new instance of the UiCalendarCombo class.")]
        public UiCalendarCombo() : base()
        {
            Initialize();
        }

		private void Initialize()
		{
            Type type = typeof( UiCalendarCombo );
            ValidateLicense(type);
            // The outer control is not selectable itself; focus goes to the edit box, see
            // OnGotFocus.
            SetStyle(ControlStyles.Selectable, false);

			SuspendLayout();
			try
			{
                this.Styles.DropDownStyles = new UiCalendarStyles();

                m_edit = new UiTextBoxBase();

                m_edit.Name= "SGDatePicker";
                m_edit.TabIndex = 0;
                m_edit.AutoSize = false;
                
                m_edit.KeyDown += new KeyEventHandler(this.OnSGDatePickerKeyDown);
                m_edit.KeyPress += new KeyPressEventHandler(this.OnSGDatePickerKeyPress);
                m_edit.KeyUp += new KeyEventHandler(this.OnSGDatePickerKeyUp);
                m_edit.MouseWheel += new MouseEventHandler(m_edit_MouseWheel);
                m_edit.TextChanged += new EventHandler(m_edit_TextChanged);
                m_edit.MouseEnter += new EventHandler(m_edit_MouseHover);
                m_edit.MouseLeave += new EventHandler(m_edit_MouseHover);
                m_edit.Leave += new EventHandler(m_edit_Leave);
                
                m_edit.BorderStyle = System.Windows.Forms.BorderStyle.None;
                m_edit.ForeColor = this.ForeColor;
                m_edit.ContextMenu = ContextMenu;

                m_value = DateTime.Today;
                ShowValue();
                m_edit.Visible = true;
                this.Controls.Add(m_edit);
				ResumeLayout( false );
			}
			catch (Exception e) 
			{
				throw e;
			}
		}

        #region Properties
        
        /// <summary>
        /// Gets the style collection associated with the days in the calendar.
        /// </summary>
        [ Category("Calendar"), Description("Gets the style collection associated with the days in the calendar."), 
            DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) ]
        public UiDateStyleCollection DateStyles
		{
			get { return m_dateStyles; }
			set { m_dateStyles = value; }
		}

        /// <summary>
        /// Gets or sets the number of columns and rows of months displayed.
        /// </summary>
        [ Category("Appearance"),
        Description("Gets or sets the number of columns and rows of months displayed.") ]
        public Size Dimensions 
		{ 
			get 
			{
				return m_dimensions;
			}
			set 
			{
				if ( m_dimensions.Equals( value ) )
					return;

				// Each side must be at least 1; the exception reports only the width.
				if (value.Width < 1 || value.Height < 1) 
				{
					ControlStringsProvider resMan = new ControlStringsProvider();
					throw new RankException("ERROR_CALENDAR_INVALIDDIMENSIONS (" + value.Width.ToString(CultureInfo.CurrentCulture) + ").");
				}

				// verify height and width requirements
				if ((value.Width * value.Height) > (3 * 4))
				{
					value.Width = 3;
					value.Height = 4;
				}

				m_dimensions = value;
			}

		} // Dimensions

        /// <summary>
        /// The first day of the week displayed in the calendar control.
        /// </summary>
        [ Category("Calendar"), Description("The first day of the week displayed in the calendar control."), 
        DefaultValue(System.DayOfWeek.Monday) ]
        public DayOfWeek FirstDayOfWeek 
		{ 
			get 
			{
				return m_firstDayOfWeek;
			}

			set 
			{
				if (!Enum.IsDefined(typeof(DayOfWeek), value))
					throw new InvalidEnumArgumentException("DayOfWeek", (int) value, typeof(DayOfWeek));
				m_firstDayOfWeek = value;
			}
        }

        /// <summary>
		/// Specifies the format for displaying date.
		/// </summary>
		[Editor(typeof(DataDynamics.SharpUI.Input.Design.UiStringFormatDesigner), typeof(System.Drawing.Design.UITypeEditor)),
        Category("Appearance"), Description("Specifies the format for displaying date."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string Format
		{
			get
			{
				string format = string.Empty;
				// An empty string is returned unless the Normal background style is customized,
				// even if a format was assigned.
				if ( Styles.BackgroundStyle.IsCustomized(DrawState.Normal) )
                    format = Styles.BackgroundStyle.Normal.TextFormat.CustomFormat;

				return format;
			}
			set 
			{
				// Null is stored as an empty string so readers of CustomFormat need not test for
				// null.
				if (null == value)
					value = string.Empty;
                Styles.BackgroundStyle.Normal.TextFormat.CustomFormat = value;
				Invalidate();
			}

		} //  Format

        /// <summary>
        /// The maximum date that can be selected for the calendar control.
        /// </summary>
        [Category("Behavior"), Description("The maximum date that can be selected for the calendar control."), 
        RefreshProperties(RefreshProperties.Repaint)]
        public DateTime MaxDate
        {
            get { return m_max; }
            set 
            {
                // The order check is skipped while Initializing so designer code can set MaxDate
                // before MinDate. Example: with MinDate 2000-01-01, setting MaxDate to 1999-12-31
                // throws outside initialization.
                if (value < m_min && !Initializing)
                {
        			ControlStringsProvider rm = new ControlStringsProvider();
                    throw new RankException(rm.GetLocalizedString("ERROR_CALENDAR_MAXMINDATE") );                    
                }                
                m_max = value;
                // Shrinking the range pulls the current value to the new bound through Value,
                // which raises ValueChanged.
                if (m_value > m_max)
                {
                    Value = m_max;
                }
            }
        }

        /// <summary>
        /// The minimum date that can be selected for the calendar control.
        /// </summary>
        [Category("Behavior"), Description("The minimum date that can be selected for the calendar control."), 
        RefreshProperties(RefreshProperties.Repaint)]
        public DateTime MinDate
        {
            get { return m_min; }
            set 
            {
                // Mirror of MaxDate: MinDate may not pass MaxDate unless Initializing.
                if (m_max < value && !Initializing)
                {
        			ControlStringsProvider rm = new ControlStringsProvider();
                    throw new RankException(rm.GetLocalizedString("ERROR_CALENDAR_MAXMINDATE"));                    
                }
                m_min = value;
                if (m_value < m_min && !IsValueEmpty())
                {
                    Value = m_min;
                }
            }
        }

        /// <summary>
        /// Gets or sets whether and when the combo button is shown.
        /// </summary>
        [Browsable(true), Category("Appearance"), Description("Gets or sets whether and when the combo button is shown."), 
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
        DefaultValue(ShowButton.ShowButtonAlways)]
        public new ShowButton ShowButton
        {
            get { return base.ShowButton; }
            set { base.ShowButton = value; }
        }
        
        /// <summary>
		/// Indicates whether the calendar will display week numbers to the left of each row of days.
		/// </summary>
		[ Category("Calendar"), Description("Indicates whether the calendar will display week numbers to the left of each row of days."),
        DefaultValue(false)]
		public bool ShowWeekNumbers
		{
			get { return this.m_showWeekNumbers; }
			set { this.m_showWeekNumbers = value; }
		}

        /// <summary>
        /// Indicates which dates will be displayed with different style.
        /// </summary>
        [Category("Calendar"), Description("Indicates which dates will be displayed with different style."),
        Editor(typeof(DataDynamics.SharpUI.Input.Design.UiSpecialDatesTypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UiSpecialDateCollection SpecialDates
        {
            get { return m_specialDates; }
            set { m_specialDates = value; }
        }
		
		/// <summary>
		/// Gets or sets the style object associated with the date picker.
		/// </summary>
		[ TypeConverter(typeof(ExpandableObjectConverter)), Category("Appearance"), 
        Description("Gets or sets the style object associated with the date picker."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) ]
		public new UiComboBoxStyles Styles 
		{ 
			get { return BaseStyles; } 
			set 
			{ 
				BaseStyles = value; 
				Invalidate(); 
			} 
		}
			
		/// <summary>
		/// Gets or sets the date value assigned to the control.
		/// </summary>
        [ Bindable(true), Category("Data"), Description("Gets or sets the date value assigned to the control.")]
        public DateTime Value
		{
			get 
			{
				return m_value;
			}
			
			set 
			{
				// Setting the same date is a no-op, so no ValueChanged and no repaint.
				if (m_value == value)
					return;

				DateTime oldValue = m_value;
				m_value = value;
				// ShowValue may clamp m_value into range, so old and new are compared again after
				// it; a set that clamps back to the old value raises no event.
				ShowValue();
				if (oldValue != m_value)
				{
					OnValueChanged( new EventArgs() );

					// While the edit box has focus it shows the text itself; the painted caption
					// is used only when unfocused or in the designer.
					if ( !Focused || DesignMode )
						Invalidate();
				}
			}
        
		} // Value

        public override bool Focused
        {
            get
            {
                // Focus is that of the inner edit box, which is what the paint path tests.
                if (DesignMode || null == m_edit) return base.Focused;
                return m_edit.Focused;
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
				if ( base.RightToLeft == value )
					return;

				if ( null != m_edit )
					m_edit.RightToLeft = value;

				base.RightToLeft = value;
			}
        }
        
        [Browsable(false),
        EditorBrowsable(EditorBrowsableState.Never),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Bindable(false)]
        public override string Text
        {
            get 
            { 
                if (null == m_edit) return String.Empty;
                return m_edit.Text; 
            }
            set
            {
                DateTimeConverter converter = new DateTimeConverter();
                string val = value;
                try
                {
                    if (null == val || val.Length == 0)
                    {
                        // An empty or null string maps to the empty sentinel, not to Today, so the
                        // box shows blank.
                        this.Value = new DateTime(0);
                    } else
                    {
                        this.Value = (DateTime)converter.ConvertFromString(val);
                    }
                }
                catch (FormatException)
                {
                    // Text that cannot be parsed also becomes the empty sentinel instead of
                    // throwing.
                    this.Value = new DateTime(0);
                }
            }
        }
        #endregion
      
        #region Serialization Methods
		
		/// <summary>
		/// Indicates whether the Styles property should be persisted.
		/// </summary>
		[ Description("Indicates whether the Styles property should be persisted.") ]
		public bool ShouldSerializeStyles() { return this.Styles.HasSaveFlags(); }

        /// <summary>
        ///   Returns true if the Dimension property should be persisted in code gen.
        /// </summary>
        public bool ShouldSerializeDimensions()
        {
            return (m_dimensions.Width != 1 || m_dimensions.Height != 1);
        }
        
        /// <summary>
        ///   Returns true if the MinDate property should be persisted in code gen.
        /// </summary>
        public bool ShouldSerializeMinDate()
        {
            return (m_min != new DateTime(1753, 1, 1));
        }
        
        /// <summary>
        ///   Returns true if the MaxDate property should be persisted in code gen.
        /// </summary>
        public bool ShouldSerializeMaxDate()
        {
            return (m_max != new DateTime(9998, 12, 31));
        }

				
        /// <summary>
        /// This method returns true if any of the date styles display have a customized property
        /// and need to be serialized.
        /// </summary>
        public bool ShouldSerializeDateStyles()
        {
            foreach (UiStyle s in m_dateStyles)
            {
                if (s.GetSaveFlags() != 0)
                    return (true);
            }
            return (false);
        }
        
        #endregion
        
        /// <summary>
        /// Opens the calendar below the control, set up as the control is, showing its value (or
        /// today when it has none). Browsing the calendar changes the value; Escape undoes that.
        /// </summary>
        [Description("Opens control's drop down.")]
        public override void OpenDropDown()
        {
            if (IsDropDownOpened) return;

            m_oldCalendarValue = this.Value;
            m_calUI = new DateDropDown(this);
            this.DropDownWindow = m_calUI;
            m_calUI.CloseWindow += new EventHandler(this.OnCloseCalendarUI);
            m_calUI.Disposed += new EventHandler(this.OnCalendarDispose);

            UiCalendar calendar = m_calUI.Calendar;
            calendar.Styles = this.Styles.DropDownStyles as UiCalendarStyles;
            calendar.DateStyles = m_dateStyles;
            calendar.FirstDayOfWeek = m_firstDayOfWeek;
            calendar.ShowWeekNumbers = m_showWeekNumbers;
            calendar.SpecialDates = m_specialDates;
            calendar.Dimensions = m_dimensions;
            calendar.MinDate = m_min;
            calendar.MaxDate = m_max;
            calendar.Value = IsValueEmpty() ? DateTime.Today : this.Value;
            // Hooked after the calendar is set up, so only the user's browsing changes the value.
            m_calUI.Changed += new EventHandler(this.OnCalendarUIChanged);

            m_calUI.Open();
            IsDropDownOpened = true;
            m_calUI.IsShown = true;
            this.OnDropDown(EventArgs.Empty);
        }

        /// <summary>
        /// Closes the drop down ui. If undoChanges is true
        /// then the changes to the value are discarded.
        /// </summary>
        [Description("Closes the drop down ui. If undoChanges is true then the changes to the value are discarded.")]
        public void CloseDropDown(bool undoChanges)
        {
            // we need to reset our value
            if (null == m_calUI) return;

            // The calendar is suspended before closing so closing does not push a further Changed
            // value into Value.
            m_calUI.SetSuspended(true);
            this.CloseDropDown();

            // Undo restores the value saved in m_oldCalendarValue; a false argument keeps what was
            // picked.
            if (undoChanges)
            {
                this.Value = m_oldCalendarValue;
            }
        }
        #region Events and Invokers

        /// <summary>
        /// Occurs when the Value property has been changed in some way.
        /// </summary>
        [Category("Behavior"), Description("Occurs when the Value property has been changed in some way.")]
        public event EventHandler ValueChanged
        {
            add 
			{
                m_valueChanged += value;
            }
            remove 
			{
                m_valueChanged -= value;
            }
        }
        
        /// <summary>
        ///   This method is a helper to raise the ValueChanged event.
        /// </summary>
        protected virtual void OnValueChanged(EventArgs e) 
		{
            if ( null != m_valueChanged )
                m_valueChanged( this, e );
        }
        
        #endregion
        
        #region Overrides
        protected override void Dispose( bool disposing )
        {
            if ( disposing)
            {
                if (m_edit != null)
                {
                    m_edit.Dispose();

                    // The cached font is released only when m_edit was created; m_fontRef is set
                    // only in the focused paint path.
                    if (m_fontRef != null)
                        GDICache.ReleaseFont(m_fontRef);
                }
            }
            base.Dispose (disposing);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint (e);

			DrawState	state = BackgroundDrawState;
			UiStyle	backgroundStyle = ButtonPainter.GetControlStyle(Styles.BackgroundStyle, state, this, false);

            if (GetEffectiveFlatStyle() != UiFlatStyle.Popup)
				Region = Drawing.CreateRoundedRegion( ClientRectangle, backgroundStyle );
			else
				Region = new Region( ClientRectangle );

			// When unfocused the text is painted from the style format; when focused the edit box
			// shows it and only its background and font are synced.
			if ( DesignMode || !Focused )
			{
				string t = backgroundStyle.TextFormat.CustomFormat == null?string.Empty:backgroundStyle.TextFormat.CustomFormat;
				// A custom format with a General type is switched to CustomFormat so the format
				// string is really applied.
				if ( t.Length > 0 && backgroundStyle.TextFormat.Type == FormatType.General )
				{
					backgroundStyle.TextFormat.CustomFormat = t;
					backgroundStyle.TextFormat.Type = FormatType.CustomFormat;
				}
				string s = IsValueEmpty()?string.Empty:(backgroundStyle.TextFormat.Type == FormatType.General)?Value.ToShortDateString():backgroundStyle.TextFormat.Format( Value );
                ButtonPainter.DrawCaptionText(e.Graphics, EditorRectangle, this, backgroundStyle, s);
			}
			else
			{
				ButtonPainter.DrawEditorBackground(e.Graphics, this, EditorRectangle, ButtonRectangle, backgroundStyle);
				ButtonPainter.ApplyTextBoxStyle(m_edit, backgroundStyle);
				Pen pen = GDICache.GetPen(m_edit.BackColor, 1f); 
				e.Graphics.DrawRectangle(pen, m_edit.Left - 1, m_edit.Top - 1, m_edit.Width+1, m_edit.Height+1);
				GDICache.ReleasePen(pen);
                
                // The previous cached font is released before a new one is taken so each paint
                // holds only one reference.
                if (m_fontRef != null)
                {
                    GDICache.ReleaseFont(m_fontRef);
                    m_fontRef = null;
                }
                m_fontRef = GDICache.GetFont(backgroundStyle.FontData);
				if (m_fontRef != null)
					m_edit.Font = m_fontRef.Font;
				else
					m_edit.Font = Font;
			}
			// A pending visibility change puts the edit box back in place only if focus is here;
			// otherwise it stays at the hidden location.
			if (m_isVisibilityChanged) 
			{
				m_isVisibilityChanged = false;
				if (Focused)
					m_edit.Location = m_editLocation;
			}
		}	

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp (e);

            try
            {
                if ( IsDropDownOpened )
                {
                    m_calUI.Calendar.Capture = true;
                }
            }
            catch (Exception exc)
            {
				throw exc;
            }
        }
        
        /// <summary>
        ///   This method is overridden to trap DialogKey events and process them with the calendar ui.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Enter:                
                case Keys.Tab:
                case (Keys.Shift | Keys.Tab):
                    // Navigation keys close any open drop-down before normal dialog handling moves
                    // focus or submits.
                    CloseDropDown();
                    return base.ProcessDialogKey(keyData);

                case Keys.F4:
                case (Keys.Alt | Keys.Down):
                    if (ShowButton == ShowButton.HideButton)
                        return base.ProcessDialogKey (keyData);

                    if (IsDropDownOpened)
                        this.CloseDropDown();
                    else
                    {
                        OpenDropDown();
                        // set the capture to allow clicks/deactivates outside
                        // the ui's bounds; this is basically so we disallow
                        // the process key messages until one of these capture
                        // losing events happen. This way we don't have to
                        // deal with back/forward control's processing them and
                        // causing unexpected behavior.                        
                        m_calUI.Calendar.Capture = true;
                    }
                    return true;

                default:
                    return base.ProcessDialogKey (keyData);
            }
        }
            
        /// <summary>
        /// Lays the edit box out in the editor area; without the focus it stands out of sight.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (null == m_edit) return;
            PlaceEditor(m_edit, out m_editLocation, out m_emptyLocation);
            m_edit.Location = Focused ? m_editLocation : m_emptyLocation;
        }

        /// <summary>
        /// The edit box is put back in place by the next paint after the control is shown.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            m_isVisibilityChanged = true;
            base.OnVisibleChanged(e);
        }

        /// <summary>
        /// Transfer the focus to the edit box
        /// </summary>
        protected override void  OnGotFocus(EventArgs e)
        {
            if (null == m_edit) return;

            m_edit.Focus();
			m_edit.Location = m_editLocation;
            base.OnGotFocus(e);
        }

        /// <summary>
        /// Hide the edit box
        /// </summary>
        protected override void  OnLostFocus(EventArgs e)
        {
			// Unfocused, the edit box is moved out to m_emptyLocation and the text is painted by
			// OnPaint; OnGotFocus moves it back.
			m_edit.Location = m_emptyLocation;
            Invalidate();
            base.OnLostFocus(e);
        }

        /// <summary>
        ///   This method overrides the ToString operator to return the date in string form. If the date is empty, then empty string is returned.
        /// </summary>        
        public override string  ToString()
        {
            if (IsValueEmpty())
                return "";            
                
            // VerifyRange may clamp m_value here without raising ValueChanged.
            VerifyRange();
            return m_value.ToString(DateTimeFormatInfo.CurrentInfo.ShortDatePattern, CultureInfo.CurrentCulture);
        }
        #endregion
        
        #region Helper Methods
        /// <summary>
        /// Passes the context menu on to the edit box.
        /// </summary>
        protected override void OnContextMenuChanged(EventArgs e)
        {
            base.OnContextMenuChanged (e);
            
            if (m_edit != null)
            {
                m_edit.ContextMenu = this.ContextMenu;
            }
        }
        
        /// <summary>
        ///   This method will increment the current date by dais number of days.
        /// </summary>
        private void AddDays(int dais)
        {            
            // With no calendar open the step goes straight to Value and an empty value is not
            // stepped; when open it moves the calendar, which reports back through
            // OnCalendarUIChanged.
            if (null == m_calUI || null == m_calUI.Calendar)
            {
                if ( IsValueEmpty() ) return;
               
                this.Value = this.Value.AddDays(dais);
                return;
            }

            // AddDays throws ArgumentOutOfRangeException past DateTime's range; clamping to
            // Min/Max happens later in ShowValue.
            DateTime newDate = m_calUI.Calendar.Value.AddDays (dais);
            m_calUI.Calendar.Value = newDate;
        }
        
        /// <summary>
        ///   This method will increment the current date by months number of months.
        /// </summary>
        private void AddMonths(int months)
        {
            if (null == m_calUI || null == m_calUI.Calendar)
            {
                if ( IsValueEmpty() ) return;

                this.Value = this.Value.AddMonths(months);
                return;
            }

            DateTime newDate = m_calUI.Calendar.Value.AddMonths (months);
            m_calUI.Calendar.Value = newDate;
        }
        
        /// <summary>
        /// Checks if the value isn't set (minDate). i.e the control value 
        /// has an empty value.
        /// </summary>
        /// <returns>true if value isn't set</returns>
        private bool IsValueEmpty()
        {
            // DateTime(0) (ticks zero, 1 Jan 0001) stands for "no date"; it lies below the default
            // MinDate, so it must be tested before VerifyRange would clamp it to MinDate.
            return (m_value == new DateTime(0));
        }
        
        /// <summary>
        /// Check to make sure the control value is within the bounds of
        /// MaxDate and MinDate
        /// </summary>
        private void VerifyRange()
        {
            if (m_value < m_min)
                m_value = m_min;
                
            if (m_value > m_max)
                m_value = m_max;
        }
        
        /// <summary>
        /// Shows the current value according to style
        /// </summary>
        private void ShowValue()
        {
            // The flag is raised while the text is rewritten so that setters guarded by
            // Initializing skip the MinDate/MaxDate order check during the update.
            m_initializing = true;

			if (!IsValueEmpty())
			{
                // VerifyRange writes m_value directly, so a clamp made here raises no
                // ValueChanged.
                VerifyRange();
				m_edit.Text = m_value.ToShortDateString();
			}
			else
			{
				m_edit.Text = "";
			}

			m_initializing = false;
        }
        
        #endregion
        
        #region Event Handlers
        
        /// <summary>
        /// Handles KeyDown for the edit box
        /// </summary>
        private void OnSGDatePickerKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Down:
                    // Alt+Down is left to ProcessDialogKey to open the drop-down; the key is still
                    // marked handled.
                    if( e.Modifiers != Keys.Alt )
                        AddDays (IsDropDownOpened ? 7 : 1);
                    e.Handled = true;
                    break;

                case Keys.Up:
                    AddDays (IsDropDownOpened ? -7 : -1);
                    e.Handled = true;
                    break;

                case Keys.Left:
                    // When closed, Left and Right go on to the edit box as caret moves.
                    if (!IsDropDownOpened) break;
                    AddDays (-1);
                    e.Handled = true;
                    break;

                case Keys.Right:
                    if (!IsDropDownOpened) break;
                    AddDays (1);
                    e.Handled = true;
                    break;

                case Keys.PageUp:
                    AddMonths (-1);
                    e.Handled = true;
                    break;

                case Keys.PageDown:
                    AddMonths (1);
                    e.Handled = true;
                    break;

                case Keys.Insert:
                    if (m_calUI == null)
                        this.Value = System.DateTime.Today;
                    else
                        m_calUI.Calendar.Value = System.DateTime.Today;
                    e.Handled = true;
                    break;
                
                case Keys.Enter:                    
                    e.Handled = true;    
                    break;
                
                case Keys.Escape:                    
                    // Escape restores m_oldValue through Value, which raises ValueChanged if it
                    // differs.
                    Value = m_oldValue;    
                    e.Handled = true;    
                    break;
            }
        }
        
        /// <summary>
        /// Typed text that reads as a date within MinDate and MaxDate becomes the value, without
        /// rewriting the text being typed; other text leaves the value as it is.
        /// </summary>
        private void m_edit_TextChanged(object sender, EventArgs e)
        {
            if (m_initializing) return;

            DateTime date;
            if (DateTime.TryParse(m_edit.Text, CultureInfo.CurrentCulture, DateTimeStyles.None, out date)
                && date >= m_min && date <= m_max && date != m_value)
            {
                m_value = date;
                OnValueChanged(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Handles KeyPress for the edit box
        /// </summary>
        private void OnSGDatePickerKeyPress(object sender, KeyPressEventArgs e)
        {
        }
        
        /// <summary>
        /// Handles KeyUp for the edit box
        /// </summary>
        private void OnSGDatePickerKeyUp(object sender, KeyEventArgs e)
        {
        }
        
        /// <summary>
        /// Handles Leave for the edit box
        /// </summary>
        private void m_edit_Leave(object sender, EventArgs e)
        {
        }
        private void m_edit_MouseHover(object sender, EventArgs e)
        {
            Invalidate();
        }
        private void m_edit_MouseWheel(object sender, MouseEventArgs e)
        {
            // One wheel notch is 120 units, so 240 steps 2 days and -120 steps one day back;
            // deltas under 120 step nothing.
            int delta = e.Delta / 120;
            AddDays(delta);
        }
        		
        /// <summary>
        /// Selects all of the text in the edit box
        /// </summary>
        [Description("Selects all text in the editable portion of the control.")]
        public void SelectAll()
        {
            m_edit.SelectAll();
        }

		[ Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Description("Gets or sets the starting point of text selected in the control.") ]
		public System.Int32 SelectionStart
		{
			get
			{
				return m_edit.SelectionStart;
			}
			set
			{
				m_edit.SelectionStart = value;
			}
		}

		[ Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
	        Description("Gets or sets the number of characters selected in the editable portion of the control.") ]
		public int SelectionLength
		{ 
			get 
			{ 
				return m_edit.SelectionLength;
			}
			set 
			{ 
				m_edit.SelectionLength = value;
			}
		}
		
		/// <summary><para>Gets or sets a value indicating the currently selected text.</para></summary>
		[ Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			Description("Gets or sets a value indicating the currently selected text in the control.") ]
		public string SelectedText
		{
			get
			{
				return m_edit.SelectedText;
			}
			set
			{
				try 
				{
					m_edit.SelectedText = value;
				}
				catch (Exception exc)
				{
					throw exc;
				}				
			}
		}

        /// <summary>
        ///   This method handles the CloseWindow method for the CalendarUI.
        /// </summary>
        private void OnCloseCalendarUI(object sender, EventArgs e)
        {
            this.CloseDropDown();
        }
        
        /// <summary>
        ///   This method handles the Changed event for the calendar ui.
        /// </summary>
        private void OnCalendarUIChanged(object sender, EventArgs e)
        {
            // The calendar's current date is pushed into Value at once, so ValueChanged fires
            // during browsing, not only on close.
            if (m_calUI != null && m_calUI.Calendar != null)
                Value = m_calUI.Calendar.Value;
        }		

        private void OnCalendarDispose(object sender, EventArgs e)
        {
            if (null == m_calUI) return;

            // Handlers are removed and the reference cleared so later calls see no drop-down and
            // take the direct Value path.
            m_calUI.CloseWindow -= new EventHandler(this.OnCloseCalendarUI);
            m_calUI.Changed -= new EventHandler(this.OnCalendarUIChanged);
            m_calUI.Disposed -= new EventHandler(this.OnCalendarDispose);

            m_calUI = null;
        }

		#endregion

        #region Sparse Implementation

		protected internal override void AttachTo(DataDynamics.Shared.SharpGrid.ICellEditorHost host, object initData)
        {
            m_cellEditorHost = host;
            base.AttachTo(host, initData);

            Name = "UiCalendarComboCellEditor";
            TabIndex = 0;
            Text = "";
            AutoSize = false;

            // The edit box defers key decisions to this control, which decides through
            // WillProcessKey.
            m_edit.SetProcessKey(this);

            this.m_cellEditorHost.CellEditorEventsSink.OnCellEditorCreated();
        }

		protected internal override DataDynamics.Shared.SharpGrid.Value GetData(DataDynamics.Shared.ValueVersion version)
        {
            DataDynamics.Shared.SharpGrid.Value ret = new DataDynamics.Shared.SharpGrid.Value();

            // An empty text yields a grid Value with V unset; otherwise the date goes to the grid
            // as a short-date string in the current culture.
            if (Text.Length != 0)
                ret.V = this.ToString();

            return ret;
        }

		protected internal override void SetData(DataDynamics.Shared.SharpGrid.Value data, DataDynamics.Shared.ValueVersion version)
        {
            if (data.IsNull())
            {
                Text = "";
                return;
            }

            // Data is passed through Text, so an unparsable value becomes the empty date.
            Text = data.V.ToString();
        }

		protected override bool WillProcessKey(Keys keyData)
		{
			bool ret = true;

            // While the calendar is open, Enter commits and Escape undoes before any other key
            // routing; only Tab, F4 and Alt+Down fall through so the host can move on or toggle
            // the drop-down.
            if (IsDropDownOpened)
                return ProcessOpenDropDownKeys(keyData);

            switch(keyData)
            {
                case Keys.Right:
                    // Right belongs to the edit box while the caret can still move right; once the
                    // caret is at the end (or the whole text is selected) the key is released to
                    // the grid.
                    if (SelectionLength != Text.Length && SelectionStart != Text.Length)
                        break;
                    ret = false;
                    break;

                case Keys.Down:
                case Keys.Up:
                    ret = false;
                    break;
                
                case Keys.PageDown:
                // PageUp and PageDown are left to the edit box's KeyDown handler, which steps the
                // date by one month whether or not the drop-down is open.
                case Keys.PageUp:
                    ret = false;
                    break;
                
                case Keys.Tab:
                    ret = false;
                        break;

                case Keys.Enter:
                    // Enter stays with the editor only while the drop-down is open; otherwise the
                    // grid takes it.
                    ret = this.IsDropDownOpened;
                    break;
                
                case Keys.Escape:
                    ret = false;
                    break;

                case Keys.Left:
                    // Same rule as Right, mirrored: Left is released to the grid only with the
                    // caret at position 0 or the whole text selected.
                    if (SelectionLength != Text.Length && SelectionStart != 0)
                        break;
                    ret = false;
                    break;

                case Keys.Clear:
                case Keys.End:
                case Keys.Home:
                case Keys.Delete:
                    // Editing keys keep ret at true so the edit box handles them.
                    break;

                case Keys.BrowserBack:
                case Keys.BrowserForward:
                    ret = false;
                    break;
                
                case Keys.F4:
                case (Keys.Alt | Keys.Down):
                    // With the button hidden there is no drop-down to toggle, so the key is kept
                    // here and not handed to ProcessDialogKey's toggle path.
                    ret = (this.ShowButton == ShowButton.HideButton);
                    break;

                default:
                    ret = base.WillProcessKey (keyData);
                    break;
            }

			return ret;
		}

        private bool ProcessOpenDropDownKeys(Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Enter:                
                    // Closing with false keeps the date picked in the calendar; Escape below
                    // restores the value saved in m_oldCalendarValue.
                    CloseDropDown(false);
                    break;

                case Keys.Escape:                
                    CloseDropDown(true);
                    break;

                case Keys.Tab:
                case Keys.F4:
                case (Keys.Alt | Keys.Down):
                    return false;

                default:
                    break;
            }

            return true;
        }

        #endregion
    }
}
