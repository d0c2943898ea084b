using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Timers;
using System.Runtime.CompilerServices;
using DataDynamics.SharpUI;
using DataDynamics.SharpUI.Input.Design;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.Shared.SharpGrid;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Represents a Windows UiNumericEditBox control.
	/// </summary>
	[ToolboxItem(true)]
	[DefaultProperty("Value")]
	[LicenseProvider(typeof(DataDynamics.SharpUI.Input.Design.DataDynamicsLicenseProvider))]
	[ToolboxBitmap(typeof(UiNumericEditBox), "ToolboxIcons.NumericEditBox.ico")]
	[DefaultEvent("ValueChanged")]
	public class UiNumericEditBox : UiSpinBase
	{
		private EventHandler ValueChangedHandler;
		private ICellEditorHost _host = null;
		private const int KeyRepeatStandardInterval = 450;
		private int _SpinDirection = 0;
		private System.Timers.Timer SpinTimer;
		private FontRef currentFont;
		private UiNumericTextBoxBase _numericTextBox = null;
		private double _increment = 1d;
		private Point _inPlaceControlOnFocusLocation = Point.Empty;
		private Point _inPlaceControlOnLostFocusLocation = Point.Empty;

		[EditorBrowsable(EditorBrowsableState.Never)]
		[BindableAttribute(false)]
		[BrowsableAttribute(false)]
		[DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		public override string Text
		{
			get
			{
				// Until InitializeNumericEdit has created the inner box, the text is reported as
				// empty instead of throwing.
				if (_numericTextBox == null) return String.Empty;
				return _numericTextBox.Text;
			}
			// The setter dereferences the inner box directly, so it only works after construction
			// has created it.
			set{ _numericTextBox.Text = value; }
		}

		/// <summary>
		/// 
		/// </summary>
		public UiNumericEditBox() 
		{
			InitializeNumericEdit();
		}

		#region Public Properties

		/// <summary>
		/// Gets or sets the format string for how the value of the combo numeric edit
		/// is displayed. IE: "N0" will display no decimal places and "P" will
		/// display your value as a percent value.
		/// </summary>
		[DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		[Description("Specifies the format for displaying numbers.")]
		[Category("Appearance")]
		[Editor(typeof(UiStringFormatDesigner), typeof(UITypeEditor))]
		public string Format
		{
			get
			{
				// An unset Normal background state yields an empty format rather than reading a
				// default style.
				if (Styles.BackgroundStyle.IsSet(DrawState.Normal))
					return Styles.BackgroundStyle.Normal.TextFormat.CustomFormat;
				return String.Empty;
			}
			set
			{
				// A null format is stored as an empty string, so the getter and OnPaint never see
				// null from this path.
				if (value == null) 
				{ 
					value = String.Empty; 
				}
				Styles.BackgroundStyle.Normal.TextFormat.CustomFormat = value;

				if (_numericTextBox != null)
				{
					// The inner box gets the same format so text typed while focused is parsed
					// with the displayed format.
					_numericTextBox.Format = value;
				}
				Invalidate();
			}
		}

		#region TextBox properties
		/// <summary>
		/// If the NumericEditBox is in edit mode and SelectionLength = 0 it 
		/// returns the character position that will be added to what is typed next.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		[Description("Gets or sets the starting point of text selected in the control.")]
		public int SelectionStart
		{
			get{ return _numericTextBox.SelectionStart; }
			set{ _numericTextBox.SelectionStart = value; }
		}

		/// <summary>
		/// Indicates the number of highlighted characters.
		/// IE: if the full text of the box is "ABCDEFG" and the "BCDE" is highlighted this
		/// property will be 4.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		[Description("Gets or sets the number of characters selected in the editable portion of the control.")]
		public int SelectionLength
		{
			get{ return _numericTextBox.SelectionLength;}
			set{ _numericTextBox.SelectionLength = value;}
		}

		/// <summary>
		/// Indicates the currently highlighted portion of the text.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		[Description("Gets or sets a value indicating the currently selected text in the control.")]
		public string SelectedText
		{
			get{ return _numericTextBox.SelectedText; }
			set
			{
				try
				{
					_numericTextBox.SelectedText = value;
				}
				catch(Exception exc) 
				{
					throw exc;
				}
			}
		}

		#endregion

		#region UiSpinControl properties

		/// <summary>
		/// Indicates whether the button should be drawn.
		/// </summary>
		[Browsable(true)]
		[DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Visible )]
		[DefaultValue(ShowButton.ShowButtonAlways)]
		[Description("Gets or sets whether and when the combo button is shown.")]
		[Category("Appearance")]
		public new ShowButton ShowButton
		{
			get{ return base.ShowButton; }
			set{ base.ShowButton = value; }
		}

		#endregion

		#region UiSpinBoxBase properties

		/// <summary>
		/// Indicates how much to change the value of the spin edit on each button click.
		/// </summary>
		[DefaultValue(1d)]
		[Description("Indicates the amount to increment/decrement on each button click.")]
		[Category("Data")]
		public new double Increment
		{
			get { return _increment; }
			set { _increment = value; }
		}

		/// <summary>
		/// Indicates the maximum value for the spin edit.
		/// </summary>
		[DefaultValue(0d)]
		[Description("Indicates the maximum value for the numeric up-down.")]
		[RefreshProperties( RefreshProperties.Repaint )]
		[Category("Data")]
		public new double Maximum
		{
			get{ return _numericTextBox.Maximum; }
			set{ _numericTextBox.Maximum = value; }
		}

		/// <summary>
		/// Indicates the minimum value for the spin edit.
		/// </summary>
		[Category("Data")]
		[DefaultValue(0d)]
		[Description("Indicates the minimum value for the numeric up-down.")]
		[RefreshProperties( RefreshProperties.Repaint )]
		public new double Minimum
		{
			get{ return _numericTextBox.Minimum;}
			set{ _numericTextBox.Minimum = value;}
		}

		#endregion

		#region TextBox properties

		/// <summary>
		/// Alignment of the entered text within the edit box.
		/// </summary>
		[DefaultValue(HorizontalAlignment.Left)]
		[Category("Appearance")]
		[Description("Gets or sets how text is aligned in a TextBox control.")]
		public HorizontalAlignment TextAlign 
		{
			get{ return _numericTextBox.TextAlign; }
			set
			{
				if (!Enum.IsDefined(typeof(HorizontalAlignment), value))
					throw new System.ComponentModel.InvalidEnumArgumentException("TextAlign", (int)value, typeof(HorizontalAlignment)); 
				// Only a real change rewrites the style, so repeated assignments leave saved style
				// flags untouched.
				if (_numericTextBox.TextAlign != value)
				{
					_numericTextBox.TextAlign = value;
					// The stored text alignment depends on the effective right-to-left setting,
					// which may come from a parent.
					RightToLeft rle = ButtonPainter.GetEffectiveRightToLeft(this);
					Styles.BackgroundStyle.Normal.TextFormat.TextAlignment = ButtonPainter.HorizontalToTextAlignment(value, rle);
				}
			}
		}

		#endregion

		/// <summary>
		/// Indicates whether the Styles property should be persisted.
		/// </summary>
		/// <returns></returns>
		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles() { return Styles.HasSaveFlags(); }

		/// <summary>
		/// Selects all text in the numeric edit box.
		/// </summary>
		[Description("Selects all text in the numeric edit box.")]
		public void SelectAll()
		{
			_numericTextBox.SelectAll();
		}

		/// <summary>
		/// Sets the style object associated with the numeric edit box.  Can be
		/// set through the properties and all public methods.
		/// </summary>
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Category("Appearance")]
		[Description("Gets or sets the style object associated with the numeric up-down control.")]
		public UiSpinBoxStyles Styles
		{
			get { return BaseStyles; }
			set
			{
				BaseStyles = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the simulated back color of the control
		/// </summary>
		[DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		public override Color BackColor
		{
			get{return base.BackColor;}
			set
			{
				// The inner TextBox cannot show a transparent background, so it falls back to the
				// window color while the outer control keeps the transparent value for its own
				// painting.
				if (_numericTextBox != null) _numericTextBox.BackColor = ButtonPainter.IsTransparentColor(value) ? SystemColors.Window : value;
				base.BackColor = value;
			}
		}
		/// <summary>
		/// Gets or sets the simulated fore color of the control
		/// </summary>
		[DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		public override Color ForeColor
		{
			get{return base.ForeColor;}
			set
			{
				if (_numericTextBox != null) _numericTextBox.ForeColor = value;
				base.ForeColor = value;
			}
		}

		/// <summary>
		/// Indicates the text direction within the control.
		/// </summary>
		public override System.Windows.Forms.RightToLeft RightToLeft 
		{
			get
			{
				return base.RightToLeft;
			}
			set
			{
				// Returning early on an equal value avoids pushing the setting to the inner box
				// and base again.
				if (RightToLeft == value)
					return;
				if (_numericTextBox != null)
					_numericTextBox.RightToLeft = value;
				base.RightToLeft = value;
			}
		}

		/// <summary>
		/// Indicates whether the inner edit box has the input focus.
		/// </summary>
		public override bool Focused
		{
			get
			{
				// Focus is reported from the inner box because it takes focus on behalf of this
				// control.
				if (_numericTextBox == null) return base.Focused;
				return _numericTextBox.Focused;
			}
		}

		/// <summary>
		/// Represents the numerical Value of the input
		/// </summary>
		[Category("Appearance"), DefaultValue(0d)]
		[Description("The current value of the numeric up-down.")]
		[Bindable(true)]
		public double Value
		{
			get
			{
				return _numericTextBox.Value;
			}
			set
			{
				double oldValue = _numericTextBox.Value;

				// Only a real change reaches the inner box and raises TextChanged; ValueChanged
				// itself comes from the inner box's event.
				if (oldValue != value)
				{
					_numericTextBox.Value = value;

					// While focused, the inner box shows the value itself, so this control only
					// repaints when it draws the formatted caption.
					if (!Focused || DesignMode)
						Invalidate();

					OnTextChanged( EventArgs.Empty );
				}
			}
		}
		#region ValueChanged

		/// <summary>
		/// Raised when the Value Property has been changed.
		/// </summary>
		[Description("Occurs when the Value property has been changed in some way.")]
		[Category("Behavior")]
		public event EventHandler ValueChanged
		{
			// Synchronized accessors lock the instance while the delegate is combined or removed.
			[MethodImpl( MethodImplOptions.Synchronized )]
			add { ValueChangedHandler += value; }

			[MethodImpl( MethodImplOptions.Synchronized )]
			remove { ValueChangedHandler -= value; }
		}

		// Raises the ValueChanged event.
		protected virtual void OnValueChanged(EventArgs e)
		{
			if( ValueChangedHandler != null )
				ValueChangedHandler(this, e);
		}
		#endregion

		#endregion

		#region Redraw

		protected override void OnPaint(PaintEventArgs e)
		{	
			// The base paints first so the caption or editor background below is drawn over it.
			base.OnPaint (e);

			//Get the DrawStyle
			DrawState drawState = BackgroundDrawState;

			UiStyle style = ButtonPainter.GetControlStyle(Styles.BackgroundStyle, drawState, this, false);

			// In display mode the control paints the formatted value itself; in edit mode the
			// inner TextBox shows the raw text.
			if (DesignMode || !Focused)
			{
				string format = style.TextFormat.CustomFormat == null ? string.Empty : style.TextFormat.CustomFormat;
				// A custom format on a Normal style is switched to the custom format type so
				// TextFormat.Format applies it.
				if (format.Length>0 &&style.TextFormat.Type == FormatType.Normal) 
				{
					style.TextFormat.CustomFormat = format;
					style.TextFormat.Type = FormatType.CustomWithMultiColumnCompatibility;
				}

				string visibleText = style.TextFormat.Format(_numericTextBox.Value);
				ButtonPainter.DrawCaptionText(e.Graphics, EditorRectangle, this, style, visibleText);
			}
			else
			{
				ButtonPainter.DrawEditorBackground(e.Graphics, this, EditorRectangle, ButtonRectangle, style);

				ButtonPainter.ApplyTextBoxStyle(_numericTextBox, style);

				//Make the numeric area look as nice as possible.
				Pen pn = GDICache.GetPen(_numericTextBox.BackColor, 1.0f);
				e.Graphics.DrawRectangle(pn, this._numericTextBox.Left-1, this._numericTextBox.Top-1,_numericTextBox.Width+1,_numericTextBox.Height+1);
				GDICache.ReleasePen(pn);

				// The font from the previous paint is released before a new one is taken, so each
				// paint holds at most one cached font.
				if (this.currentFont != null) 
				{
					GDICache.ReleaseFont(this.currentFont);
					this.currentFont = null;
				}
				try 
				{
					this.currentFont = GDICache.GetFont(style.FontData);
					if (this.currentFont!=null)
						_numericTextBox.Font = this.currentFont.Font;
					else 
						_numericTextBox.Font = this.Font;
				}
				catch (System.NullReferenceException) 
				{
					_numericTextBox.Font = this.Font;
				}
			}

			// Popup flat style keeps square corners; every other style clips the control to a
			// rounded region.
			if (GetEffectiveFlatStyle() != UiFlatStyle.Popup)
				Region = Drawing.CreateRoundedRegion(this.ClientRectangle, style);
			else
				Region = new Region(this.ClientRectangle);

			// The resolved style is disposed at the end of every paint, so it must not be kept
			// beyond this method.
			ButtonPainter.DisposeStyle(style); 
		}


		#endregion Redraw

		#region Event Handling

		/// <summary>
		/// Set focus on text portion and set the format back to the current so
		/// the incomplete entry can still be parsed correctly.
		/// </summary>
		/// <summary>
		/// Lays the inner box out in the editor area, beside the spin buttons; without the focus
		/// it stands out of sight and the control draws the formatted value.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			if (_numericTextBox == null) return;
			PlaceEditor(_numericTextBox, out _inPlaceControlOnFocusLocation, out _inPlaceControlOnLostFocusLocation);
			_numericTextBox.Location = Focused ? _inPlaceControlOnFocusLocation : _inPlaceControlOnLostFocusLocation;
		}

		protected override void OnGotFocus(EventArgs e)
		{
			if (_numericTextBox == null) return;
			// The edit format is restored so a partly typed entry still parses.
			_numericTextBox.Format = this.Format;

			_numericTextBox.Focus();

			// The inner box is moved to its focused position before repainting so the caption and
			// editor do not overlap.
			_numericTextBox.Location = _inPlaceControlOnFocusLocation;
			Invalidate();

			base.OnGotFocus (e);
		}

		/// <summary>
		/// When the control loses focus the numeric edit box reverts back to having an up/down
		/// button with border.
		/// </summary>
		protected override void OnLostFocus(EventArgs e)
		{
			_numericTextBox.Format = this.Format;
			_numericTextBox.Location = _inPlaceControlOnLostFocusLocation;

			Invalidate();

			base.OnLostFocus (e);
		}

		/// <summary>
		/// Event handling that causes the NumericEditBox's numerical numerical value
		/// to increase.  May do additional event handling if the increase 
		/// causes the control to go out of range.  Increments the "Value" inside
		/// the NumericEditControl (could be byte, long ... it's a
		/// double so you'll have to convert).
		/// </summary>
		protected override void OnUpperButtonClick()
		{
			try 
			{
				double tmpValue = _numericTextBox.Value;
				// The sum is done in decimal so a step such as 0.1 + 0.2 gives 0.3 rather than
				// 0.30000000000000004. Convert.ToDecimal throws OverflowException for values
				// beyond the decimal range, about 7.9e28.
				tmpValue = Convert.ToDouble(Convert.ToDecimal(tmpValue) + Convert.ToDecimal(_increment));
				_numericTextBox.Value = tmpValue;
				OnTextChanged( EventArgs.Empty );
			}
			catch(Exception exc) 
			{
				throw exc;
			}

			base.OnUpperButtonClick ();
		}

		/// <summary>
		/// Event handling that causes the NumericEditBox's numerical numerical value
		/// to decrease.  May do additional event handling if the decrease 
		/// causes the control to go out of range. Decrements the "Value" inside
		/// the NumericEditControl (could be byte, long ... it's a
		/// double so you'll have to convert).
		/// </summary>
		protected override void OnLowerButtonClick()
		{
			try 
			{
				double tmpValue = _numericTextBox.Value;
				// Decimal arithmetic as in the upper button; only FormatException is caught here,
				// so an OverflowException still propagates.
				tmpValue = Convert.ToDouble(Convert.ToDecimal(tmpValue) - Convert.ToDecimal(_increment));
				_numericTextBox.Value = tmpValue;
				OnTextChanged( EventArgs.Empty );
			}
			catch(FormatException) 
			{
				//do nothing
			}

			base.OnLowerButtonClick ();	
		}

		#endregion

		#region Cleanup
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if ( disposing )
			{
				// The cached font is released only when the inner box exists, because a font is
				// only taken while it is painted.
				if ( _numericTextBox != null ) 
				{
					_numericTextBox.Dispose();
					if (currentFont != null) 
					{
						GDICache.ReleaseFont(this.currentFont);
						currentFont = null;
					}
				}
			}
			base.Dispose( disposing );
		}
		#endregion Cleanup

		/// <summary>
		/// Pass the context menu onto the inner control
		/// </summary>
		protected override void OnContextMenuChanged(EventArgs e)
		{
			base.OnContextMenuChanged (e);

			// The inner box receives every right click over the text, so it needs the same context
			// menu.
			if (_numericTextBox != null)
				_numericTextBox.ContextMenu = ContextMenu;
		}

		#region Initialization

		/// <summary>
		/// Initializes the NumericEditBox and its embedded inner controls.
		/// </summary>
		private void InitializeNumericEdit()
		{	
			//Set up the control itself.
			ValidateLicense(typeof(UiNumericEditBox));
			
			// Layout is suspended while the inner box is configured and added, and resumed without
			// an immediate layout pass.
			SuspendLayout();
			this.ResizeRedraw = true;
			try 
			{
				//Next set up the inner textbox
				_numericTextBox = new UiNumericTextBoxBase();
		
				_numericTextBox.AutoSize = false;
				this._numericTextBox.Name = "UiNumericEditBox";
				// Text is empty here because the getter returns an empty string while the inner
				// box is still null.
				_numericTextBox.Text = this.Text;
				_numericTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
				_numericTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
				_numericTextBox.ForeColor = this.ForeColor;
				// OnResize runs before the box is added so its size and position are set up front.
				OnResize( EventArgs.Empty );

				//========================================
				//We're done, enable this control to be seen and added to controls.
				_numericTextBox.Visible = true;
				_numericTextBox.Parent = this;
				this.Controls.Add( _numericTextBox );

				// The timer starts at 450 ms; OnSpinRepeat shortens it on each tick.
				// System.Timers.Timer raises Elapsed on a thread-pool thread, not the UI thread.
				this.SpinTimer = new System.Timers.Timer(KeyRepeatStandardInterval);
				this.SpinTimer.Elapsed += new System.Timers.ElapsedEventHandler(OnSpinRepeat);

				_numericTextBox.ValueChanged += new EventHandler(OnNumericTextBoxValueChanged);
				//Event handling for the inner controls
				_numericTextBox.KeyDown += new KeyEventHandler(_numericTextBox_KeyDown);
				_numericTextBox.KeyUp += new KeyEventHandler(_numericTextBox_KeyUp);

				//Event handling of the NumericEditBox, these events just Invalidate the
				//NumericEditBox due to complicated rectangles.
				_numericTextBox.MouseEnter += new EventHandler(NumericTextBox_MouseEnter_Leave);
				_numericTextBox.MouseLeave += new EventHandler(NumericTextBox_MouseEnter_Leave);
				_numericTextBox.MouseWheel += new MouseEventHandler(this.OnNumericTextBoxMouseWheel);
				_numericTextBox.ContextMenu = this.ContextMenu;
				ResumeLayout(false);
			}
			catch(Exception exc) 
			{
				throw exc;
			}
		}

		#endregion 
	
		#region Event Handling

		#region Event Handling for the NumericEditControl


		/// <summary>
		/// Handles the KeyDown event of the numeric edit control
		/// </summary>
		private void _numericTextBox_KeyDown(object sender, KeyEventArgs e)
		{
			// When hosted as a grid cell editor, arrow keys are left to the grid.
			if (cellEditorHandlesKeys) return;

			switch(e.KeyCode)
			{
				case Keys.Down:
					this._SpinDirection = -1;
					// The first step is applied immediately on key down instead of waiting for a
					// timer tick.
					OnSpinRepeat(null, null);
					e.Handled = true;
					break;
				case Keys.Up:
					this._SpinDirection = 1;
					OnSpinRepeat(null, null);
					e.Handled = true;
					break;
				case Keys.Right:
				case Keys.Left:
					return;
				default:
					return;
			}
		}

		/// <summary>
		/// Stops the spin repeat
		/// </summary>
		private void _numericTextBox_KeyUp( object sender, KeyEventArgs e )
		{
			// Releasing an arrow key stops the repeat and restores the 450 ms start interval for
			// the next press.
			if (e.KeyData == Keys.Down || e.KeyData == Keys.Up)
			{
				this.SpinTimer.Enabled = false;
				this.SpinTimer.Interval = KeyRepeatStandardInterval;
				e.Handled = true;
			}
		}

		/// <summary>
		/// Raises the change
		/// </summary>
		private void OnNumericTextBoxValueChanged(object sender, EventArgs e)
		{
			OnValueChanged(new EventArgs());
		}

		/// <summary>
		/// Just invalidates the NumericEditBox regardless of what the mouse is
		/// doing.
		/// </summary>
		private void NumericTextBox_MouseEnter_Leave(object sender, EventArgs e)
		{
			Invalidate();
		}

		/// <summary>
		/// Scrolls Value by the number of spins in the MouseEventArgs
		/// </summary>
		private void OnNumericTextBoxMouseWheel(object sender, MouseEventArgs e)
		{
			// One roll of the mouse wheel...
			int spinCount=e.Delta/120;
			// The wheel steps by 1 per notch regardless of Increment and goes through Value, which
			// ignores unchanged values.
			this.Value += spinCount;
		}

		#endregion

		#region Event Handling for the Numeric Control
		/// <summary>
		/// Spins the value and shortens the repeat interval
		/// </summary>
		private void OnSpinRepeat( object sender, ElapsedEventArgs e )
		{
			// The interval shrinks until the value is
			// incremented/decremented at 50 millisecond intervals
			if (this.SpinTimer.Interval>50)
				this.SpinTimer.Interval = this.SpinTimer.Interval -50;
			
			// Spinning Upwards
			if (_SpinDirection == 1)
			{
				OnUpperButtonClick();
				return;
			}
			// Spinning downwards
			else if (_SpinDirection == -1)
			{
				OnLowerButtonClick();
				return;
			}
		}
		#endregion
		#endregion
		
		protected internal override void AttachTo(ICellEditorHost host, object initData)
		{
			_host = host;
			base.AttachTo(host, initData);
			this.Name = "UiNumericEditBoxCellEditor";

			// This will maintain editing mode
			// within the UiSdkGrid
			this.TabIndex = 0;
			this.AutoSize = false;
			// The inner box routes its key decisions back through this control's WillProcessKey.
			this._numericTextBox.SetProcessKey(this);
			// The host is notified only after the editor has been fully configured.
			_host.CellEditorEventsSink.OnCellEditorCreated();
		}

		protected internal override Value GetData(ValueVersion version)
		{
			Value v = new Value();
			// An empty text leaves the value null
			if (Text.Length > 0)
				v.V = Text;
			return v;
		}

		protected internal override void SetData(Value data, ValueVersion version)
		{
			if (data.IsNull())
			{
				Text = "";
			}
			else
			{
				// Setting SelectionStart before SelectAll places the caret at the end first;
				// SelectAll then selects the whole text.
				Text = data.V.ToString();
				this.SelectionStart = this.Text.Length;
				this.SelectAll();
			}
		}
		
		protected override bool WillProcessKey(Keys keyData)
		{
			// True means the editor consumes the key; false passes it to the hosting grid.
			bool funcHandled = true;

			Keys k = keyData;

			switch(k)
			{
				case Keys.Left:
					// Left stays in the editor unless the caret is at the start or the whole text
					// is selected, in which case the grid moves to the previous cell.
					if (this.SelectionLength != this.Text.Length && SelectionStart != 0)
						funcHandled = true;
					else
						funcHandled = false;
					break;
				case Keys.Right:
					// Right stays in the editor unless the caret is at the end or everything is
					// selected.
					if (this.SelectionLength != this.Text.Length && SelectionStart != this.Text.Length)
						funcHandled = true;
					else
						funcHandled = false;
					break;
				case Keys.Up:
					// With the whole text selected, Up and Down go to the grid for row navigation
					// instead of spinning.
					funcHandled = SelectionLength != this.Text.Length;
					break;
				case Keys.Down:
					funcHandled = SelectionLength != this.Text.Length;
					break;
				case Keys.PageUp:
					// Paging, Escape, Tab, Return and browser navigation keys always go to the
					// grid.
					funcHandled = false;
					break;
				case Keys.PageDown:
					funcHandled = false;
					break;
				case Keys.Escape:		
					funcHandled = false;
					break;
				case Keys.Tab:		
					funcHandled = false;
					break;
				case Keys.Return:		
					funcHandled = false;
					break;
				case Keys.BrowserBack:					
					funcHandled = false;
					break;
				case Keys.BrowserForward:					
					funcHandled = false;		
					break;
				// These editing keys always stay in the editor.
				case Keys.Clear:
				case Keys.End:
				case Keys.Home:
				case Keys.Delete:
					funcHandled = true;
					break;
				default:	
					funcHandled = base.WillProcessKey(keyData);				
					break;
			}

			return funcHandled;
		}
	}
}
