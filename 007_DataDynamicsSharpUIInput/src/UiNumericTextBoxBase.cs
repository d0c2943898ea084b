namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.Drawing;
	using System.Globalization;
	using System.Runtime.CompilerServices;

    using DataDynamics.Shared;
    using DataDynamics.SharpUI;
    using DataDynamics.Shared.SharpGrid;

	/// <summary>
	/// Represents a Windows edit control that is specialized for display of and
	/// editing of numbers.
	/// </summary>
	[ToolboxBitmap(typeof(UiNumericTextBoxBase),"ToolboxIcons.NumericEditBox.ico")]
	[ToolboxItem(false)]
	[DefaultEvent("ValueChanged")]
	internal class UiNumericTextBoxBase : UiTextBoxBase
	{
		#region Member vars

		private EventHandler m_valueChanged;

		ICellEditorHost m_CellEditorHost = null;
		
		private double m_min = 0;
		private double m_max = 0;
		private double m_value = 0;
		private string m_decimalSepStr = ".";

		//Text formatting string
		private string m_displayFormat = string.Empty;
		private bool reEntry = false;
		private bool m_textMatchesValue = false;
		private bool decimalState = false;
		private string realNumber = string.Empty;
		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the UiNumericTextBoxBase class.
		/// </summary>
		[Description("Initializes a new instance of the UiNumericTextBoxBase class.")]
		public UiNumericTextBoxBase()
		{
			Initialize();
		}

		/// <summary>
		/// Initializes a new instance of the UiNumericTextBoxBase class.
		/// </summary>
		[Description("Initializes a new instance of the UiNumericTextBoxBase class.")]
		public UiNumericTextBoxBase(int minimum, int maximum)
		{
			m_min = minimum;
			m_max = maximum;
			Initialize();
		}
		#endregion Constructors

		#region Public properties
		/// <summary>
		/// Specifies the format for displaying numbers.
		/// </summary>
		[Category("Appearance")]
		[Description("Specifies the format for displaying numbers.")]
		public string Format
		{
			get
			{
				return m_displayFormat;
			}
			set
			{
				if (value == m_displayFormat)
				{
					return;
				}
				if (value == null)
				{
					value = string.Empty;
				}
				m_displayFormat = value;
				UpdateDisplay();
			}
		}

		/// <summary>
		/// Indicates the maximum value for the numeric text box
		/// </summary>
		[Category("Data")]
		[Description("Indicates the maximum value for the numeric text box")]
		[DefaultValue(0)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double Maximum
		{
			get
			{
				return m_max;
			}
			set 
			{
				// Lowering the maximum below the minimum drags the minimum down with it, which
				// keeps min <= max.
				double newMax = value;
				if (newMax < m_min)
				{
					m_min = newMax;
				}
				if (m_max != newMax)
				{
					// The value is clamped before m_max changes, and the Value setter then clamps
					// again against the old bounds.
					Value = Math.Min(newMax, m_value);
					m_max = newMax;
				}
				Value = Math.Min(m_max, m_value);
			}
		}
		/// <summary>
		/// Indicates the minimum value for the numeric text box.
		/// </summary>
		[Category("Data")]
		[Description("Indicates the minimum value for the numeric text box.")]
		[DefaultValue(0)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double Minimum
		{
			get
			{
				return m_min;
			}
			set
			{
				if(m_min == value)
				{
					return; 
				}
				// Raising the minimum to the maximum or beyond also raises the maximum. Range
				// width becomes 0, which turns off clamping.
				if(value >= m_max)
				{
					m_max = value;
				}
				m_min = value;
				Value = Math.Max(m_min, m_value);
			}
		}
		/// <summary>
		/// Maintains value
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Bindable(false)]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				string text = value;
				if (text.Length == 0)
				{
					Value = 0;
					return;
				}
				try
				{
					// reEntry stops the Value setter from writing formatted text, so the text
					// shown is the culture string of the stored value.
					reEntry = true;
					if (text == m_decimalSepStr)
					{
						Value = 0;
					}
					else
					{
						Value = double.Parse(text, CultureInfo.CurrentCulture);
						text = m_value.ToString(CultureInfo.CurrentCulture);
					}
					base.Text = text;
				}
				catch (FormatException)
				{
					Value = 0;
				}
				catch (OverflowException)
				{
					Value = 0;
				}
				finally
				{
					reEntry = false;
				}
			}
		}
		/// <summary>
		/// The current value of the numeric text box.
		/// </summary>
		[Category("Appearance")]
		[Description("The current value of the numeric text box.")]
		[Bindable(true)]
		public double Value
		{
			get
			{
				return m_value;
			}
			set
			{
				double old = m_value;
				m_value = value;
				// A width of zero, the default with min and max both 0, means no range is applied.
				if(constrained)
				{
					//Constraint valuee to lay within max and min.
					m_value = Math.Min(m_value, m_max);
					m_value = Math.Max(m_value, m_min);
				}
				// This flag suppresses OnTextChanged while the code itself writes the text, which
				// prevents reparsing of the formatted text.
				m_textMatchesValue = true; 
				if(!reEntry)
					base.Text = string.Format("{0:"+ Format +"}", m_value);
				m_textMatchesValue = false;
				if (old != m_value)
				{
                    OnValueChanged(new EventArgs());
				}
			}
		}
		#endregion

		#region Event definitions

		/// <summary>
		/// Occurs when the Value property has been changed in some way.
		/// </summary>
		[Description("Occurs when the Value property has been changed in some way.")]
		public event EventHandler ValueChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				m_valueChanged += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				m_valueChanged -= value;
			}
		}
		#endregion Events 

		#region Protected members

		/// <summary>
		/// Invokes the delegates that are registered with this event.
		/// </summary>
		protected virtual void OnValueChanged(EventArgs e)
		{
			if (m_valueChanged != null)
		    {
				m_valueChanged(this, e);
			}
		}
		/// <summary>
		/// Raises the TextBox.KeyDown event.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Decimal)
			{
				decimalState = true;
			}
			if (e.Modifiers == Keys.Control)
			{
				switch (e.KeyCode)
				{
					case Keys.V:
					    Paste();
					    break;
					case Keys.C:
					    Copy();
					    break;
					case Keys.X:
					    Cut();
					    break;
				}
			}

			base.OnKeyDown(e);
		}

		/// <summary>
		/// Raises the Control.KeyPress event.
		/// </summary>
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			// Character 8 is Backspace, and it is tested against the range like a digit.
			if (char.IsNumber(e.KeyChar) || e.KeyChar == 8 )
			{
				e.Handled = !TestText(e.KeyChar);
			}
			else if (e.KeyChar == '-' && Focused)
			{
				if (SelectionStart == 0)
			    {
					e.Handled = !TestText(e.KeyChar);
				}
				else
				{
					e.Handled = true;
				}
			}
			else if (e.KeyChar.ToString(CultureInfo.InvariantCulture) == m_decimalSepStr)
			{
				decimalState = false;
				//Only handle the decimal point key press if
				//the text doesn't currently have one.
				e.Handled = (Text.IndexOf(m_decimalSepStr) > 0);
			}
			else if (decimalState)
			{
				if (Text.IndexOf(m_decimalSepStr) > 0)
				{
					//Only handle the number key press if
					//the text is missing the decimal point key.
					decimalState = false;
					e.Handled = true;
				}
				else
				{
					// The key following a keypad Decimal press is recorded, and OnTextChanged then
					// replaces that character with the culture separator.
					realNumber = e.KeyChar.ToString(CultureInfo.InvariantCulture);
				}
			}
			else
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// Raises the Control.TextChanged event.
		/// </summary>
		protected override void OnTextChanged(EventArgs e)
		{
			if (m_textMatchesValue)
			{
				return;
			}
			double old = m_value;
			string text = Text;
			if (decimalState)
			{
				text = text.Replace(realNumber, m_decimalSepStr);
			}
			// Partial entries such as "", "-" and a lone separator count as 0, and the text stays
			// as typed.
			if(text.Length == 0 ||
			   text == "-" ||
			   text == m_decimalSepStr || text=="-" + m_decimalSepStr)
			{
				m_value =0;
				if (old != m_value)
				{
					OnValueChanged(new EventArgs());
				}
			}
			else
			{
				try
				{
					//By assigning the parsed value we allow constraining 
					//the value if user tries to type too many digits.
					reEntry = true;
					// With reEntry set, the parsed and clamped value is stored without rewriting
					// the text the user is typing.
					Value = double.Parse(text, CultureInfo.CurrentCulture);
					if (decimalState)
					{
						// The caret position is saved and restored because assigning Text resets
						// it.
						int pos = this.SelectionStart;
						m_textMatchesValue = true;
						base.Text = text;
						decimalState = false;
						m_textMatchesValue = false;
						SelectionStart = pos;
					}
					reEntry = false;
				}
				catch (FormatException)
				{
					Text = "0";
				}
				catch (OverflowException)
				{
					Text = "0";
				}
			}
			base.OnTextChanged(e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			// When a display format is set, focus shows the raw value for editing, and the format
			// is applied again on losing focus.
			if (this.m_displayFormat.Length != 0)
			{
			base.Text = m_value.ToString(CultureInfo.CurrentCulture);
			}
			else
			UpdateDisplay();
			base.OnGotFocus(e);
		}
		
		protected override void OnLostFocus(EventArgs e)
		{
			UpdateDisplay();	
			base.OnLostFocus(e);
		}

		#endregion

		#region Private members

		private void Initialize()
		{
			this.TextAlign = HorizontalAlignment.Right;

			m_decimalSepStr = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
		}

		private bool constrained
		{
			get
			{
				return (m_max - m_min) > 0;
			}
		}

		///Test whether the key enterd is valid relative to constraints
		private bool TestText(char newEntry)
		{
			if (!constrained)
			{
				return true;
			}

			try
			{
				string text = BuildTextWithKey(newEntry);
				
				if (text.Length == 0 || text == "-")
				{
					return true;
				}
				
				// A value below the minimum is still accepted, so a number can be typed upward
				// toward the range. Only overshooting the maximum is refused.
				double dblValue = Convert.ToDouble(text, CultureInfo.CurrentCulture);
                			
				if (constrained)
				{
					if (dblValue > m_max)
					{
						return false;
					}
					if (dblValue < m_min)
					{
						return true;
					}
				}
				return true;
			}
			catch (System.FormatException)
			{
				return false;
			}
			catch (System.OverflowException)
			{
				return false;
			}
		}

		///Update the text seen in the control and keep internal
		///value in sink.
		private void UpdateDisplay()
		{
			//Update display
			try
			{
				if (m_displayFormat.Length != 0)
				{
					m_textMatchesValue = true;
					base.Text = m_value.ToString(m_displayFormat, CultureInfo.CurrentCulture);
					m_textMatchesValue = false;
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}

		#endregion

		#region ICellEditor implementation

		protected internal override void AttachTo(DataDynamics.Shared.SharpGrid.ICellEditorHost host,object initData)
		{
			m_CellEditorHost=host;

			base.AttachTo(host,initData);

			this.Name = "UiNumericTextBoxCellEditor";
			this.TabIndex = 0;
			this.Text = "";
			this.AutoSize = false;

			m_CellEditorHost.CellEditorEventsSink.OnCellEditorCreated();
		}

		protected internal override Value GetData(ValueVersion version)
		{
			Value value = default(Value);
			if (this.Text.Length != 0)
			{
				// An empty text gives a default Value, which is treated as no data.
				value.V=m_value;
			}

			return value;
		}

		protected internal override void SetData(Value data, ValueVersion version)
		{
			if(data.IsNull())
			{
				this.Text="";
				return;
			}

			this.Text=data.V.ToString();
			this.SelectionStart=this.Text.Length;
			this.SelectAll();
		}

		#endregion

		#region CellEditor

		/// <summary>
		/// Processes a command key before passing it to the editor.
		/// </summary>
		/// <param name="keyData"></param>
		/// <returns></returns>
		protected override bool WillProcessKey(Keys keyData)
		{
			bool willProcess = true;

			switch (keyData)
			{
				case Keys.Left :
					// Left stays in the editor unless the caret is at the start or all text is
					// selected. In those cases it goes to the grid.
					if(this.SelectionLength != this.Text.Length && this.SelectionStart !=0)
						break;
					
					willProcess = false;
					break;

				case Keys.Right :

					if(this.SelectionLength != this.Text.Length && this.SelectionStart !=this.Text.Length)
						break;
					
					willProcess = false;
					break;
				
				case Keys.Up :

					willProcess = false;
					break;

				case Keys.Down :

					willProcess = false;
					break;

				case Keys.PageUp :

					willProcess = false;
					break;
				
				case Keys.PageDown :

					willProcess = false;
					break;

				case Keys.End :
					break;

				case Keys.Home :
					break;

				case Keys.Clear :
					break;
				
				case Keys.Tab :
					willProcess = false;
					break;

				case Keys.Return  :

					willProcess = false;
					break;

				case Keys.Escape :

					willProcess = false;
					break;

				case Keys.Delete :

					break;

				case Keys.BrowserBack :

					willProcess = false;
					break;

				case Keys.BrowserForward :

					willProcess = false;
					break;

				default :

					willProcess = base.WillProcessKey(keyData);
					break;
			}
			return willProcess;
		}

		#endregion
	}
}
