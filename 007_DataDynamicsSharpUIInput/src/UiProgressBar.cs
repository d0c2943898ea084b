using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input.Design;
using DataDynamics.Shared;
using DataDynamics.Shared.SharpGrid;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// The progress bar is an indicator widget that offers feedback on ongoing operations.
	/// </summary>
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	[ToolboxBitmapAttribute(typeof(UiProgressBar), "ToolboxIcons.ProgressBar.ico")]
	[ToolboxItem(true)]
	public class UiProgressBar : UiControlBase
	{
		#region private members
		/// <summary>
		/// Bit mask over StyleProperties; a style change with any of these bits set is
		/// treated as a font change and copied back into the control's Font.
		/// </summary>
		private const long FontChangedPropertiesMask = 0x047E0000L;

		private KeyEventHandler m_del_KeyDown;
		private KeyEventHandler m_del_KeyUp;
		private KeyPressEventHandler m_del_KeyPress;
		private IProgressBarRenderer m_renderer;
		private UiProgressBarStyles m_Styles;
		private Orientation m_Orientation = Orientation.Horizontal;
		private int m_Value = 0;
		private int m_Minimum = 0;
		private int m_Maximum = 100;
		private int m_Step = 10;
		/// <summary>
		/// Reentrancy guard shared by the Font setter and Style_Changed, so that pushing a font
		/// into the style does not come back and set Font again.
		/// </summary>
		private bool m_delChangeFonfHandler = false;
		private ICellEditorHost cellEditorHost = null;
		private UiNumericEditBox m_numericEditBox = null;
		#endregion

		/// <summary>
		/// Initializes a new instance of the UiProgressBar class.
		/// </summary>
		public UiProgressBar()
		{
			ValidateLicense(typeof(UiProgressBar));

			base.BackColor = SystemColors.Control;
			ForeColor = SystemColors.Highlight;
			Size = new Size(100,23);

			// Called here to pick the renderer; OnPaint calls m_renderer without a null check, so
			// it must be set before the first paint.
			OnFlatStyleChanged(EventArgs.Empty);
			SetStyle(ControlStyles.Selectable, false);

			// Assigned through the property so the style event handlers get attached; the field
			// alone would leave style changes unseen.
			Styles = new UiProgressBarStyles();
		} 
		
		#region DataDynamics.SharpUI.Input.UiProgressBar properties
		/// <summary>
		/// Gets or sets the maximum value of the range of the control.
		/// </summary>
		[Category("Behavior"),Description("Gets or sets the maximum value of the range of the control."),
		DefaultValue(100),RefreshProperties(RefreshProperties.Repaint)]
		public int Maximum
		{
			set
			{
				// Lowering Maximum below Minimum drags Minimum down with it, so Minimum <= Maximum
				// always holds after this setter.
				if ( value < m_Minimum )
				{
					m_Minimum = value;
				}
				m_Maximum = value;
				// Clamps Value into the new range before it is stored, since the Value setter
				// throws for out-of-range input. Example: with Value 80, Maximum = 50 gives Value
				// 50.
				Value = Math.Min( m_Maximum, m_Value );
				Invalidate();
			}
			get {return m_Maximum;}
		}

		/// <summary>
		/// Gets or sets the minimum value of the range of the control.
		/// </summary>
		[Category("Behavior"),Description("Gets or sets the minimum value of the range of the control."),
		DefaultValue(0),RefreshProperties(RefreshProperties.Repaint)]
		public int Minimum
		{
			set
			{
				// Raising Minimum above Maximum pushes Maximum up with it, so the range never
				// inverts.
				if ( value > m_Maximum )
				{
					m_Maximum = value;
				}
				m_Minimum = value;
				// Clamps Value up to the new Minimum. Example: with Value 5, Minimum = 20 gives
				// Value 20.
				Value = Math.Max( m_Minimum, m_Value );
				Invalidate();
			}
			get {return m_Minimum;}
		}

		/// <summary>
		/// Gets or sets a value indicating the horizontal or vertical orientation of the progress bar.
		/// </summary>
		[Category("Appearance"),Description("Gets or sets a value indicating the horizontal or vertical orientation of the progress bar."),
		DefaultValue(Orientation.Horizontal)]
		public Orientation Orientation
		{
			get { return m_Orientation; }
			set { m_Orientation = value; Invalidate(); }
		}

		/// <summary>
		/// Gets or sets a color of the progress portion of the control.
		/// </summary>
		[Category("Appearance"),Description("Gets or sets a color of the progress portion of the control."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Color ProgressColor
		{
			get 
			{
				// Falls back to the system highlight color when no Normal progress style is
				// defined; ShouldSerializeProgressColor compares against the same color.
				if ( m_Styles.ProgressBarStyle.IsDefined( DrawState.Normal ) )
				{
					return m_Styles.ProgressBarStyle.Normal.BackColor;
				}
				return SystemColors.Highlight;
			}
			set 
			{
				UiControlStyle style = m_Styles.ProgressBarStyle;
				if ( style.Normal.BackColor != value )
				{
					style.Normal.BackColor = value;
					Invalidate();
				}
			}
		}

        /// <summary>
		/// The amount to jump the current value when the PerformStep method is called.
		/// </summary>
		[Category("Behavior"),Description("The amount to jump the current value when the PerformStep method is called."),
		DefaultValue(10)]
		public int Step
		{
			get { return m_Step; }
			set { m_Step = value; }
		}

		/// <summary>
		/// Gets or sets the style object associated with the progress bar.
		/// </summary>
		[Category("Appearance"),Description("Gets or sets the style object associated with the progress bar."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
		TypeConverter(typeof(ExpandableObjectConverter))]
		public UiProgressBarStyles Styles
		{
			get { return m_Styles; }
			set 
			{
				// Null and a repeat of the same instance are ignored, so handlers are never
				// attached twice to one styles object.
				if ( value == null || m_Styles == value ) return;
				m_Styles = value;
				
				// Syncs the back color, transparency and per-style Changed handlers from the new
				// styles at once, before the event subscriptions below.
				Styles_StylesCreated(this,new UiControlStyleEventArgs(null,DrawState.Normal));
				m_Styles.StylesCreated		+= new UiControlStyleEventHandler(Styles_StylesCreated);
				m_Styles.StyleChanged		+= new UiControlStyleEventHandler(Styles_StyleChanged);
				ApplyStyleManager();
			}
		}

		/// <summary>
		/// Indicates whether the Styles property should be persisted.
		/// </summary>
		public bool ShouldSerializeStyles()
		{
			return m_Styles.HasSaveFlags();
		}
		
		/// <summary>
		/// Indicates whether the ProgressColor property should be persisted.
		/// </summary>
		public bool ShouldSerializeProgressColor()
		{
			return ProgressColor != SystemColors.Highlight;
		}
		
		/// <summary>
		/// This property is ignored on UiProgressBar.
		/// </summary>
		[Browsable(false),EditorBrowsable( EditorBrowsableState.Never),Bindable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override string Text {get {return base.Text;} set {base.Text = value;}}

		/// <summary>
		/// Gets or sets the current position of the progress bar.
		/// </summary>
		[Category("Appearance"),Description("Gets or sets the current position of the progress bar."),
		Bindable(true),DefaultValue(0)]
		public int Value
		{
			get {return m_Value;}
			set 
			{
				// A repeated value returns before the range check, so assigning the current value
				// never throws.
				if ( m_Value == value )	return;
				// Rejects values outside [Minimum, Maximum] with an exception instead of clamping;
				// Increment and the range setters clamp first so they never reach this.
				if (value < m_Minimum || value > m_Maximum) {
					throw new Exception(value + " is not a valid value for the Value. The Value should be between the Minimum and the Maximum.");
				}
				m_Value = value;
				Invalidate();
			}
		}
		#endregion
		#region DataDynamics.SharpUI.Input.UiProgressBar methods
		/// <summary>
		/// Changes the Value of the progress bar by the amount of the Step property.
		/// </summary>
		public void PerformStep() 
		{
			// A negative Step moves the bar backward; Increment clamps the result to the range.
			Increment(m_Step);
		}

		/// <summary>
		/// Increments the Value of the progress bar by the specified amount.
		/// </summary>
		public void Increment(int value) 
		{
			value += m_Value;
			// Clamps instead of throwing. Example: range 0..100, Value 95, Increment(10) gives
			// 100.
			Value = Math.Max( m_Minimum, Math.Min( m_Maximum, value ) );
		}
		#endregion

		#region DataDynamics.SharpUI.Input.UiControlBase overrides
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get 
			{
				if ( UseTransparency )
					return Color.Transparent;
				return base.BackColor;
			}
			set 
			{
				// Color.Empty resets to SystemColors.Control through the property itself, so the
				// background style gets the same update.
				if (value == Color.Empty)
				{
					BackColor = SystemColors.Control;
				}
				else
				{
					base.BackColor = value;
					UiControlStyle style = m_Styles.BackgroundStyle;
					if ( style.Normal.BackColor != value )
					{
						// Keeps the background style in step with the control color; Style_Changed
						// syncs the other way, and the inequality checks stop the two from
						// looping.
						style.Normal.BackColor = value;
						Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the background image of the control.
		/// </summary>
		public override Image BackgroundImage
		{
			get
			{
				UiControlStyle style = m_Styles.BackgroundStyle;
				if ( style.IsDefined( DrawState.Normal ) )
				{
					return style.Normal.BackOptions.Image;		
				}
				return base.BackgroundImage;
			}
			set
			{
				UiControlStyle style = m_Styles.BackgroundStyle;
				style.Normal.BackOptions.Image = value;
					
				// With an image the control is painted opaque, skipping the background erase
				// before OnPaint.
				SetStyle( ControlStyles.Opaque, value != null );
				Invalidate();
				OnBackgroundImageChanged( EventArgs.Empty );
			}
		}

		public override Font Font
		{
			get {return base.Font;}
			set 
			{
				if ( value == null )
				{
					Font = Control.DefaultFont;
				}
				else if ( base.Font != value ) 
				{
					if ( !m_delChangeFonfHandler )
					{
						// apply new font to the style, if it was changed
						m_delChangeFonfHandler = true;
						// Copies the new font into the progress style's font data; the flag keeps
						// Style_Changed from turning that edit back into another Font assignment.
						ButtonPainter.UpdateFontData(m_Styles.ProgressBarStyle.Normal.FontData, value,base.Font );
						m_delChangeFonfHandler = false;
					}
					base.Font = value;
					Invalidate();
				}
			}
		}

		[Browsable(false),EditorBrowsable( EditorBrowsableState.Never),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor 
		{
			get {return base.ForeColor;}
			set {base.ForeColor = value;}
		}
		
		[Browsable(false),EditorBrowsable(EditorBrowsableState.Never),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Bindable(false)]
		public override RightToLeft RightToLeft 
		{
			get { return base.RightToLeft; }
			set {/* not supported */} 
		}

		/// <summary>
		/// Paints the control.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle rcBounds = new Rectangle(new Point(0,0),Size); 
			// Float division so the percentage is not cut to 0 by integer math. Example: range
			// 0..200, Value 50 gives 25. Equal Minimum and Maximum divide by zero, and the NaN
			// result is cast to int.
			float dif = m_Maximum - m_Minimum;
			int percent = (int)(((m_Value - m_Minimum) / dif) * 100);
			DrawState state = Enabled ? DrawState.Normal : DrawState.Disabled;
			UiStyle backStyle = ButtonPainter.GetControlStyle(m_Styles.BackgroundStyle,state,this,false);
			UiStyle progressStyle= ButtonPainter.GetControlStyle(m_Styles.ProgressBarStyle,state,this,true);
			m_renderer.DrawProgressBar( e.Graphics, backStyle, progressStyle, rcBounds, Orientation, percent );
			m_renderer.DrawText( e.Graphics, rcBounds, progressStyle, backStyle, Orientation, percent );

			// Non-system styles clip the control to a rounded outline from the progress style;
			// System resets to the full client rectangle.
			if ( GetEffectiveFlatStyle() != UiFlatStyle.System ) 
				Region = DataDynamics.Shared.Drawing.CreateRoundedRegion( base.ClientRectangle, progressStyle );
            else
                Region = new Region( base.ClientRectangle );

			// The styles from GetControlStyle are released here once both draw calls are done with
			// them.
			ButtonPainter.DisposeStyle(backStyle);
			ButtonPainter.DisposeStyle(progressStyle);
		}

		/// <summary>
		/// Converts the value of the UiProgressBar to its equivalent <see cref="string"/> representation.
		/// </summary>
		public override string ToString()
		{
			// Appends "%" to the raw Value, not to a percentage of the range, so the two match
			// only when the range is 0..100.
			return Value.ToString() + "%";
		}
		#endregion

		#region DataDynamics.SharpUI.Input.UiProgressBar internals
		/// <summary>
		/// Hides the base member with new insets: 2 pixels per side for Flat and System, 1
		/// otherwise, with width and height never below zero.
		/// </summary>
		public Rectangle ClientRectangle
		{
			get
			{
				Rectangle rc = base.ClientRectangle;
				switch ( GetEffectiveFlatStyle() ) 		
				{ 
					case UiFlatStyle.Flat: 
					case UiFlatStyle.System: 
						return new Rectangle( 2, 2, Math.Max(0,rc.Width - 2*2), Math.Max(0,rc.Height - 2*2)); 
					default: 
						return new Rectangle( 1, 1, Math.Max(0,rc.Width - 1*2), Math.Max(0,rc.Height - 1*2));
				}
			}
		}

		protected override void OnFlatStyleChanged(EventArgs e)
		{
			switch ( GetEffectiveFlatStyle() )
			{
				case UiFlatStyle.Standard:
					m_renderer = new ProgressBarLayeredPainter();
					break;
				case UiFlatStyle.System:
					// The theme renderer gets the window handle; reading Handle creates it if it
					// does not exist yet.
					m_renderer = new XpThemeProgressRenderer(Handle);
					break;
				case UiFlatStyle.Flat:
					m_renderer = new SegmentedProgressRenderer(false);
					break;
				case UiFlatStyle.Office2003:
					m_renderer = new ProgressBarBarOnlyPainter();
					break;
				case UiFlatStyle.Popup:
					m_renderer = new SegmentedProgressRenderer(true);
					break;
				default:
					m_renderer = new ProgressBarPainter();
					break;
			}
			base.OnFlatStyleChanged(e);
		}

		protected override UiControlStylesBase ControlUIStyles { get { return m_Styles; } }
		#endregion

		#region Events
		/// <summary>
		/// Invoked by UiControlBase.SetStyle(); to initialize styles.
		/// </summary>
		private void Styles_StylesCreated(object sender, UiControlStyleEventArgs e)
		{
			// Hooks Changed on each Normal style that is defined; styles that are not defined are
			// left without a handler.
			if ( m_Styles.BackgroundStyle.IsDefined( DrawState.Normal) )
			{
				m_Styles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(Style_Changed);
				UpdateTransparency();
				
				// sync controls background color
				UiStyle bs = Styles.BackgroundStyle.Normal;
				Color c = bs.BackColor;
				if ( c != Color.Empty && c != BackColor )
				{
					BackColor = bs.BackColor;
				}
			}

			if ( m_Styles.ProgressBarStyle.IsDefined( DrawState.Normal) )
			{
				m_Styles.ProgressBarStyle.Normal.Changed += new UiStyleChangedEventHandler(Style_Changed);
			}
			Invalidate();
		}

		/// <summary>
		/// Invoked when any o styles has been changed.
		/// </summary>
		private void Styles_StyleChanged(object sender, UiControlStyleEventArgs e)
		{
			Invalidate();
		}

		/// <summary>
		/// Invoked when a style has been changed
		/// </summary>
		private void Style_Changed(object sender, UiStyleChangedEventArgs e)
		{
			// sync controls background color
			UiStyle bs = m_Styles.BackgroundStyle.Normal;
			Color c = bs.BackColor;
			if ( c != Color.Empty && c != BackColor )
			{
				BackColor = bs.BackColor;
			}

			// take care of transparency
			if ( (e.ChangedProperties & StyleProperties.AlphaLevel) != 0)
			{
				// Any alpha below full opacity (255) turns on transparency, and BackColor then
				// reports Transparent.
				UseTransparency = (bs.BackOptions.AlphaLevel != 255);
			}

			// store font information if it was changed
			if ( !m_delChangeFonfHandler && 
				 m_Styles.ProgressBarStyle.IsDefined( DrawState.Normal) && 
				 (((long)e.ChangedProperties & FontChangedPropertiesMask) != 0) )	
			{
				UiStyle ps = m_Styles.ProgressBarStyle.Normal;
				m_delChangeFonfHandler = true;
				// A null font from the style data leaves the current Font in place.
				Font font = ButtonPainter.CreateFontFromData(ps.FontData,Font);
				if ( font != null )
					Font = font;
				m_delChangeFonfHandler = false;
			}
			Invalidate();
		}

		/// <summary>
		/// Occurs when a key is pressed while the control has focus.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never),Browsable(false)]
		public event KeyEventHandler KeyDown
		{
			add {m_del_KeyDown += value;}
			remove {m_del_KeyDown -= value;}
		}

		/// <summary>
		/// Occurs when a key is released while the control has focus.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never),Browsable(false)]
		public event KeyEventHandler KeyUp
		{
			add {m_del_KeyUp += value;}
			remove {m_del_KeyUp -= value;}
		}

		/// <summary>
		/// Occurs when a key is pressed while the control has focus.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never),Browsable(false)]
		public event KeyPressEventHandler KeyPress
		{
			add {m_del_KeyPress += value;}
			remove {m_del_KeyPress -= value;}
		}
		#endregion

		#region ICellEditor implementation
		/// <summary>
		/// Attaches the cell editor to a host control. May be used to do any initialization
		/// tasks when the editor control is attached to its host control.
		/// </summary>
		protected internal override void AttachTo(ICellEditorHost host,object initData)
		{
			cellEditorHost = host;

			// A new numeric edit box is made for each attach and carries the progress bar's range;
			// it is the control the host actually shows.
			m_numericEditBox = new UiNumericEditBox();
			m_numericEditBox.Minimum = Minimum;
			m_numericEditBox.Maximum = Maximum;
			m_numericEditBox.AttachTo(host,initData);

			Name		= "UiProgressBarCellEditor";
			TabIndex	= 0;
			Text = "";

			cellEditorHost.CellEditorEventsSink.OnCellEditorCreated();
		}
		
		/// <summary>
		/// Retrieves the editor value from the host.
		/// </summary>
		protected internal override Value GetData(ValueVersion version)
		{
			Value value = new Value();
			// Reads the edit box value into Value, which throws if it falls outside
			// Minimum..Maximum.
			Value = (int)m_numericEditBox.Value;
			value.V = Value;
			return value;
		}

		/// <summary>
		/// Stores the editor value into the host.
		/// </summary>
		protected internal override void SetData(Value data,ValueVersion version)
		{
			int value = m_Minimum;
			try
			{
				// Null data and unparsable text both leave value at Minimum, which then goes through
				// Value's range check.
				if ( !data.IsNull() )
				{
					Text = data.V.ToString();
					value = Convert.ToInt32(data.V);
				}
			} 
			catch (FormatException) { }
			m_numericEditBox.Value = value;	
			Value = value;
		}

		/// <summary>
		/// Gets the actual Win32 control of the cell editor.
		/// </summary>
		protected internal override Control Control { get { return m_numericEditBox; } }

		/// <summary>
		/// The WillProcessKey method stops the parent grid or other cell host from performing certain key routines it does with cell editors.
		/// Since we are using the grid's default painter, these won't cause us problems, so return false.
		/// </summary>
		protected override bool WillProcessKey(Keys keyData) 
		{
			bool result = false;
			switch ( keyData )
			{
				case Keys.Tab:		// Fall through
				case Keys.Enter:	// Fall through
				case Keys.Escape:	// Fall through
				case Keys.PageUp:	// Fall through
				case Keys.PageDown:	// Fall through
				case Keys.End:		// Fall through
				case Keys.Home:		// Fall through
				case Keys.Left:		// Fall through
				case Keys.Up:		// Fall through
				case Keys.Right:	// Fall through
				case Keys.Down:		// Fall through
				case Keys.BrowserBack:	// Fall through
				case Keys.BrowserForward:
					result = false;
					break;
				case Keys.Delete:
					break;
			}
			return result;
		}

		/// <summary>
		/// Gets the painter used to draw the progress bar inside a cell.
		/// </summary>
		protected internal override ICellEditorPainter CellPainter
		{
			get
			{
				// A new painter is returned on every get; the painter keeps its own cached
				// renderer.
				return new EditorCellPainter(this);
			}
			set { base.CellPainter = value; }
		}

		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new ProgressAccessibleObject(this);
		}
		#endregion

		#region ICellEditor painter implementation
		private class EditorCellPainter : ICellEditorPainter
		{
			private UiProgressBar m_progressBar = null;
			private IProgressBarRenderer m_renderer 	= null;
			private UiFlatStyle m_flatStyle	= UiFlatStyle.Popup;

			public EditorCellPainter(UiProgressBar progressBar)
			{
				m_progressBar = progressBar;
			}

			private void CreateRenderer(UiFlatStyle flatStyle)
			{
				// Reuses the cached renderer while the flat style has not changed.
				if ( m_flatStyle == flatStyle && m_renderer != null ) return;
				m_flatStyle = flatStyle;
				switch ( m_flatStyle )
				{
					case UiFlatStyle.Standard:
						m_renderer = new ProgressBarLayeredPainter();
						break;
					case UiFlatStyle.System:
						// No window handle exists for a grid cell, so the theme renderer gets
						// IntPtr.Zero.
						m_renderer = new XpThemeProgressRenderer(IntPtr.Zero);
						break;
					case UiFlatStyle.Flat:
						m_renderer = new SegmentedProgressRenderer(false);
						break;
					case UiFlatStyle.Office2003:
						m_renderer = new ProgressBarBarOnlyPainter();
						break;
					case UiFlatStyle.Popup:
						m_renderer = new SegmentedProgressRenderer(true);
						break;
					default:
						m_renderer = new ProgressBarPainter();
						break;
				}
			}
			
			#region ICellEditorPainter implementation
			/// <summary>
			/// Draws the progress bar on the specified surface, within the specified bounds.
			/// </summary>
			void ICellEditorPainter.Draw(Graphics gr,Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, Rectangle rc)
			{
				// The progress bar's own FlatStyle wins over the cell's unless it is Inherit.
				flatStyle = m_progressBar.FlatStyle == UiFlatStyle.Default ? flatStyle : m_progressBar.FlatStyle;
				CreateRenderer(flatStyle);
				try
				{
					// Null or DBNull cells are drawn as Minimum, which gives 0 percent.
					int value = (data.V == null || data.V == DBNull.Value) ? m_progressBar.Minimum : Convert.ToInt32(data.V);
					float dif = m_progressBar.Maximum - m_progressBar.Minimum;
					int percent = (int)( ((value - m_progressBar.Minimum) / dif) * 100 );
					// The cell style is cloned before the progress style is applied, so the host's
					// style object is left untouched.
					UiStyle editStyle = (UiStyle)style.Clone();
					editStyle.Apply(m_progressBar.Styles.ProgressBarStyle.Normal);
					UiStyle backStyle = m_progressBar.Styles.BackgroundStyle.Normal;
					m_renderer.DrawProgressBar( gr, backStyle, editStyle, rc, Orientation.Horizontal, percent );
					m_renderer.DrawText( gr, rc, editStyle, backStyle, Orientation.Horizontal, percent );
                return;
				}
				catch (FormatException) {}
			}

			/// <summary>
			/// Gets the layout used to measure the progress bar cell.
			/// </summary>
			ICellEditorPaintLayout ICellEditorPainter.PaintLayout
			{
				get {return new CellPaintLayout();}
			}
			#endregion

			internal class CellPaintLayout : ICellEditorPaintLayout
			{
				/// <summary>
				/// Fixed cell size of 64 by 16 pixels, whatever the data or font.
				/// </summary>
				private const int sm_BarWidth  = 4*16;
				private const int sm_BarHeight = 1*16;

				public Size GetSize(Graphics gr,Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle)
				{
					return new Size(sm_BarWidth,sm_BarHeight);
				}

				public int GetWidth(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, int height)
				{
					return sm_BarWidth;
				}
				public int GetHeight(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, int width)
				{
					return sm_BarHeight;
				}
			}
		}

		private class ProgressAccessibleObject : Control.ControlAccessibleObject {

			public ProgressAccessibleObject(UiProgressBar progressBar) : base(progressBar) {} 

			public override AccessibleRole Role {
				get {
					return AccessibleRole.ProgressBar;
				}
			} 

			public override AccessibleStates State {
				get {
					// Checks run in order, so only one of Invisible, Unavailable, Focused or
					// Focusable is added.
					if (!((UiProgressBar)Owner).Visible) {
						return base.State | AccessibleStates.Invisible;
					}
					else if (!((UiProgressBar)Owner).Enabled) {
						return base.State | AccessibleStates.Unavailable;
					}
					else if (((UiProgressBar)Owner).Focused) {
						return base.State | AccessibleStates.Focused;
					}
					return base.State | AccessibleStates.Focusable;
				}
			} 

			public override string Value {
				get {
					UiProgressBar progress = (UiProgressBar)Owner;
					float dif = progress.Value-progress.Minimum;
					float max = progress.Maximum-progress.Minimum;
					Double value = max == 0 ? 0 : dif/max;
					// Rounds to the nearest whole percent, unlike OnPaint, which truncates.
					// Example: 2 of 3 gives "67 %".
					return (Convert.ToInt32(value * 100)).ToString() + " %";

				}
			}			
		}
		#endregion
	}
}
