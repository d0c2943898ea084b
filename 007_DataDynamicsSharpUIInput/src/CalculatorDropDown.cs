/*
 * Runs a pop-up calculator whose display text in m_value is the current operand; it is parsed with
 * the current culture whenever a number is needed. A running total sits in m_oldValue, and the
 * operator still waiting to be applied sits in m_oldOperation. Mouse clicks, shortcut keys and
 * typed characters all end up as button clicks, which are handled by key group: the digit and
 * operator grid, Back/CE/C, and memory. Calculate applies the operator pressed earlier and then
 * stores the new one, so the host can prime the state with LoadValue or BeginOperation before the
 * user types. Enter presses "=" and then asks the host to close the drop-down.
 */
namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Globalization;
	using DataDynamics.Shared;
	using DataDynamics.Shared.SharpGrid;

	/// <summary>
	/// Drop-down window hosting a calculator.
	/// </summary>
	internal class CalculatorDropDown : DropDownWindowBase
	{
		#region Private members

		#region Buttons Inforamtion
		private const int CalcButtonGap = 3;
		private const int CalcButtonPadding = 4;
		private const int CalcButtonCount = 20;
		/// <summary>
		/// The offsets leave a left column for the memory keys and mark, and a top strip for Back,
		/// CE and C, which are 21 pixels tall and placed at y = 4.
		/// </summary>
		private const int CalcButton_XPos = 40;
		private const int CalcButton_YPos = 33;
		private const int CalcButton_Width = 40;
		private const int CalcButton_Height = 33;
		private const int MemoryButtonCount = 4;
		private const int OpButtonCount = 3;
		#endregion

		private DataDynamics.Shared.UiFlatStyle m_flatStyle;
		private EventHandler m_Change;
		private string m_decimalSeparator;
		private UiButton[] m_buttons;
		private UiButton[] m_opButtons;
		private UiButton[] m_memoryButtons;
		/// <summary>
		/// Captions go row by row through a 5-wide grid, so index i sits at column i%5 and row i/5;
		/// column 3 holds the four operators, which are drawn red.
		/// </summary>
		private string[] m_btnText = {"7","8","9","/","sqr","4","5","6","*","%","1","2","3","-","1/x","0","+/-",".","+","="};
		private string[] m_memChars = {"MC","MR","MS","M+"};
		private string[] m_opChars = {"Back","CE","C"};
		private Size m_buttonSize = new Size(CalcButton_Width,CalcButton_Height);
		private Size m_opSize = new Size(CalcButton_Width,21);
		private Rectangle m_memoryRectangle;
		private string m_value;
		/// <summary>
		/// Running total, which is also the first operand; each operator key folds the typed
		/// operand into it.
		/// </summary>
		private double m_oldValue;
		private double m_currentValue;
		/// <summary>
		/// Set to 0 after Clear; Calculate raises it to 1 on the first typed operand and to 2 when
		/// a second one has been typed, then puts it back to 1 once the result is applied.
		/// </summary>
		private int m_operandState = 0;
		private EntryState m_internalEntryState = EntryState.Cleared;
		/// <summary>
		/// Holds the operator applied by the last Calculate, so that CE can put it back as the
		/// pending one.
		/// </summary>
		private string m_currentOperation = "";
		private string m_oldOperation = "";
		/// <summary>
		/// Set by a one-operand key: its result counts as the typed operand, but the next digit
		/// starts a new entry instead of adding to it.
		/// </summary>
		private bool m_unaryResult = false;
		/// <summary>
		/// A non-zero value makes OnPaint draw the memory mark, so storing exactly zero hides it.
		/// </summary>
		private double m_memoryValue = 0.0;
		private UiControlStyle m_backgroundStyle;

		#endregion

		/// <summary>
		/// Builds the calculator for a combo, drawn in the host's flat style and, when given, with
		/// the background style on the window and its buttons.
		/// </summary>
		public CalculatorDropDown(UiComboBase hostControl, UiControlStyle backgroundStyle) : base(hostControl)
		{
			m_backgroundStyle = backgroundStyle;
			m_flatStyle = hostControl.GetEffectiveFlatStyle();
			m_decimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
			m_value = "0";
			m_buttons = new UiButton[CalcButtonCount];
			m_opButtons = new UiButton[OpButtonCount];
			m_memoryButtons = new UiButton[MemoryButtonCount];
			// The memory mark sits left of the Back, CE and C row, above the memory buttons.
			m_memoryRectangle = new Rectangle(CalcButtonPadding, CalcButtonPadding, CalcButton_XPos - 2 * CalcButtonPadding, m_opSize.Height);
			InitializeComponent();
		}

		/// <summary>
		/// Creates and lays out the calculator buttons.
		/// </summary>
		private void InitializeComponent()
		{
			SuspendLayout();

			KeyPreview = true;

			if (m_backgroundStyle != null)
			{
				DataDynamics.Shared.UiStyle style = m_backgroundStyle.ResolvedNormal;
				Color backColor = style.BackColor;
				if (backColor != Color.Empty && !ButtonPainter.IsTransparentColor(backColor))
				{
					BackColor = backColor;
				}
				ButtonPainter.DisposeStyle(style);
			}
			switch(m_flatStyle)
			{
				case UiFlatStyle.Flat:
				case UiFlatStyle.Popup:
				case UiFlatStyle.Office2003:
					FormBorderStyle = FormBorderStyle.FixedDialog;
					break;
		
				default:
					FormBorderStyle = FormBorderStyle.FixedSingle;
					break;
			}
		
			Name = "sgColorDropDown";
			// The memory column and the 5 x 4 key grid, with the padding round them.
			ClientSize = new Size(CalcButton_XPos + 5 * (CalcButton_Width + CalcButtonGap) - CalcButtonGap + CalcButtonPadding, CalcButton_YPos + 4 * (CalcButton_Height + CalcButtonGap) - CalcButtonGap + CalcButtonPadding);

			for (int i = 0; i < CalcButtonCount; i++)
			{
				//calculate the start pos (start with col 1, row 0):
				Point pos = new Point(CalcButton_XPos + (m_buttonSize.Width+CalcButtonGap)*(i%5),CalcButton_YPos + (m_buttonSize.Height+CalcButtonGap)*(i/5));
				m_buttons[i] = new UiButton(HostControl.GetEffectiveFlatStyle(),true);
				Color c = ((i%5)==3)?Color.Red:Color.Blue;
				InitButton(m_buttons[i],m_btnText[i],pos,m_buttonSize,c);
				m_buttons[i].Click += new EventHandler(OnButtonClick);
			}
			if (m_backgroundStyle == null)
			{
				m_buttons[CalcButtonCount-1].ForeColor = Color.Red;
			}

			Controls.AddRange(m_buttons);

			for (int i = 0; i < OpButtonCount; i++)
			{
				Point pos = new Point(CalcButton_XPos + (m_opSize.Width+(CalcButtonGap+1))*i,CalcButtonPadding);
				m_opButtons[i] = new UiButton(HostControl.GetEffectiveFlatStyle(),false);
				InitButton(m_opButtons[i],m_opChars[i],pos,m_opSize,Color.Red);
				m_opButtons[i].Click += new EventHandler(OnOpClick);
			}

			Controls.AddRange(m_opButtons);

			for (int i = 0; i < MemoryButtonCount; i++)
			{
				Point pos = new Point(CalcButtonPadding,CalcButton_YPos + (m_buttonSize.Height+CalcButtonGap)*i);
				m_memoryButtons[i] = new UiButton(HostControl.GetEffectiveFlatStyle(),false);
				InitButton(m_memoryButtons[i],m_memChars[i],pos,m_buttonSize,Color.Red);
				m_memoryButtons[i].Click += new EventHandler(OnMemoryClick);
			}

			Controls.AddRange(m_memoryButtons);

			ResumeLayout(false);
		}

		/// <summary>
		/// When a background style is given it replaces the per-button text color; the same button
		/// is returned.
		/// </summary>
		private UiButton InitButton(UiButton btn,string caption,Point location, Size size, Color foreColor)
		{
			btn.Location = location;
			btn.Size = size;
			btn.Text = caption;
			if( m_backgroundStyle == null )
			{
				btn.ForeColor = foreColor;
			}
			else
			{
				btn.Styles.BackgroundStyle = m_backgroundStyle;
			}
			btn.Visible = true;
			return btn;
		}

		#region auxilaries

		/// <summary>
		/// Initializes the calculator values.
		/// </summary>
		public void LoadValue(double firstOperand)
		{
			m_oldValue = firstOperand;
			m_currentValue = 0.0;
			// Fills both the total and the display, so the value can serve at once as the first
			// operand or be edited.
			m_value = firstOperand.ToString(CultureInfo.CurrentCulture);
		}

		/// <summary>
		/// Leaves the state as if the first operand had been typed and oper pressed: the next digit
		/// starts a new entry and the next operator or "=" applies oper. For example,
		/// BeginOperation(10, "+"), then 5, then "=" shows 15.
		/// </summary>
		public void BeginOperation(double firstOperand, string oper)
		{
			LoadValue(firstOperand);
			m_oldOperation = oper;
			m_internalEntryState = EntryState.OperatorPending;
			m_operandState = 1;
		}

		private void Calculate(string oper)
		{
            // Only a newly typed entry counts as an operand, so two operator keys in a row just
            // swap the pending operator. One-operand results count too, because they set Typing.
            if (m_internalEntryState == EntryState.Typing)
            {
                m_operandState++;
            }

            // If the display doesn't parse, the exception comes before any assignment, so all
            // state, including the pending operator, stays as it was.
            try
            {
                // First operand: after C, typing 7 and pressing * stores 7 as the total and leaves
                // "*" pending.
                if (m_operandState == 1)
                {
                    m_oldValue = double.Parse(m_value, CultureInfo.CurrentCulture);
                }
                else
                {
                    m_currentValue = double.Parse(m_value, CultureInfo.CurrentCulture);

                    // The operator applied here is the one pressed earlier, not oper. After "="
                    // the pending operator is "=", so 2 + 3 = then 4 + makes the total 4, not 9.
                    switch (m_oldOperation)
                    {
                        case "+":
                            m_oldValue += m_currentValue;
                            break;

                        case "-":
                            m_oldValue -= m_currentValue;
                            break;

                        case "*":
                            m_oldValue *= m_currentValue;
                            break;

                        case "/":
                            // Division by zero shows a message and resets both total and operand
                            // to 0.
                            if (m_currentValue != 0.0)
                            {
                                m_oldValue /= m_currentValue;
                            }
                            else
                            {
                                MessageBox.Show("Cannot Divide by Zero!");
                                m_oldValue = 0.0;
                                m_currentValue = 0.0;
                            }
                            break;

                        case "=":
                            m_oldValue = m_currentValue;
                            break;
                    }
                    // Drops back to one operand so that the next typed entry again becomes the
                    // second.
                    m_operandState = 1;
                    m_value = m_oldValue.ToString(CultureInfo.CurrentCulture);
                }
                m_internalEntryState = EntryState.OperatorPending;
                m_currentOperation = m_oldOperation;
                m_oldOperation = oper;
            }
            catch (FormatException) { }
            catch (Exception ex)
            {
                throw ex;
            }
		}

		private void Clear()
		{
			m_oldValue = 0.0;
			m_currentValue = 0.0;
			m_operandState = 0;
			m_internalEntryState = EntryState.Idle;
			m_oldOperation = "";
			m_currentOperation = "";
			m_value = "0";
		}

		//internal member functions
		public bool HandleShortcutKey(Keys keyData)
		{
			// Letters are handled only here, because OnKeyPress ignores letter characters. Any key
			// not in the table returns false, so OnKeyDown goes on to its own cases.
			switch (keyData)
			{
				case Keys.Back:
					return PressButton("Back");
				case Keys.Delete:
				case Keys.E:
					return PressButton("CE");
				case Keys.C:
					return PressButton("C");
				case Keys.R:
					return PressButton("1/x");
				case Keys.S:
					return PressButton("sqr");
				case Keys.R | Keys.Control:
					return PressButton("MR");
				case Keys.A | Keys.Control:
					return PressButton("M+");
				case Keys.L | Keys.Control:
					return PressButton("MC");
				case Keys.M | Keys.Control:
					return PressButton("MS");
				case Keys.Add | Keys.Control:
				case Keys.Subtract | Keys.Control:
					return PressButton("+/-");
			}
			return false;
		}

		/// <summary>
		/// Looks up the caption in the grid, then in Back/CE/C, then in the memory keys. A match is
		/// clicked, so keyboard input runs through the same handlers as the mouse; false means that
		/// no key has this caption.
		/// </summary>
		public bool PressButton(string text)
		{
			if(CheckButtons(text,m_buttons))
			{
				return true;
			}
			if(CheckButtons(text,m_opButtons))
			{
				return true;
			}
			return CheckButtons(text,m_memoryButtons);
		}

		private bool CheckButtons(string text, UiButton[] buttons)
		{
			foreach (UiButton btn in buttons)
			{
				if (btn.Text == text)
				{
					// Focusing first moves the arrow-key position to the key just pressed.
					btn.Focus();
					btn.PerformClick();
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Does nothing if no child has that tab index.
		/// </summary>
		private void FocusButton(int tabIndex)
		{
			foreach (Control control in Controls)
			{
				if (control.TabIndex == tabIndex)
				{
					control.Focus();
					return;
				}
			}
		}

		#endregion

		#region protected members
		protected virtual void OnChange(EventArgs e)
		{
			if (m_Change != null)
			{
				m_Change(this, e);
			}
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			// Enter is a dialog key, so it arrives here and not in OnKeyDown; "=" finishes the
			// pending operation before the host closes the drop-down.
			if (keyData == Keys.Return)
			{
				PressButton("=");
				HostControl.CloseDropDown();
				return true;
			}
			return base.ProcessDialogKey(keyData);
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (HandleShortcutKey(e.KeyData))
			{
				e.Handled = true;
				return;
			}
			// Pasted text is accepted only if it parses as a number in the current culture; it is
			// then kept exactly as pasted and counts as typed, so later digits are appended to it.
			if (e.KeyData == (Keys.V | Keys.Control))
			{
				IDataObject data = Clipboard.GetDataObject();
				if (data != null && data.GetData("System.String") != null)
				{
					try
					{
						string text = (string)data.GetData("System.String");
						double.Parse(text, CultureInfo.CurrentCulture);
						m_value = text;
						m_internalEntryState = EntryState.Typing;
						OnChange(EventArgs.Empty);
					}
					catch (FormatException)
					{
					}
				}
				e.Handled = true;
				return;
			}
			switch (e.KeyData)
			{
				case Keys.Left:
					// The arrow cases rely on the grid keys having tab indices 0 to 19 in caption
					// order, with higher indices for the other keys. Left from 0 wraps to 19, the
					// "=" key.
					if (ActiveControl != null)
					{
						int index = ActiveControl.TabIndex;
						if (index == 0)
						{
							FocusButton(19);
						}
						else
						{
							FocusButton(index - 1);
						}
					}
					e.Handled = true;
					break;
				case Keys.Right:
					if (ActiveControl != null)
					{
						int index = ActiveControl.TabIndex;
						// Right wraps to the first key from 19 and from 26.
						if (index == 19 || index == 26)
						{
							FocusButton(0);
						}
						else
						{
							FocusButton(index + 1);
						}
					}
					e.Handled = true;
					break;
				case Keys.Up:
					if (ActiveControl != null)
					{
						int index = ActiveControl.TabIndex;
						// Inside the grid Up moves back one row of five; above 19 it steps back
						// one index.
						if (index < 20 && index > 4)
						{
							FocusButton(index - 5);
						}
						else if (index > 19)
						{
							FocusButton(index - 1);
						}
					}
					e.Handled = true;
					break;
				case Keys.Down:
					if (ActiveControl != null)
					{
						int index = ActiveControl.TabIndex;
						// The first three grid rows move down five; 26 wraps to 0, and other
						// indices above 19 step forward one.
						if (index < 15)
						{
							FocusButton(index + 5);
						}
						else if (index == 26)
						{
							FocusButton(0);
						}
						else if (index > 19)
						{
							FocusButton(index + 1);
						}
					}
					e.Handled = true;
					break;
			}
			base.OnKeyDown(e);
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			// A typed character presses the key with the same caption, such as "7", "+" or "="; a
			// character that matches no caption does nothing.
			if (!char.IsLetter(e.KeyChar))
			{
				PressButton(e.KeyChar.ToString(CultureInfo.InvariantCulture));
			}
			base.OnKeyPress(e);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			// Redrawn through the Invalidate(m_memoryRectangle) call in OnMemoryClick whenever a
			// memory key is used.
			if (m_memoryValue != 0.0)
			{
				Brush brush = new SolidBrush(ForeColor);
				StringFormat format = new StringFormat(StringFormatFlags.NoWrap);
				format.Alignment = StringAlignment.Center;
				format.LineAlignment = StringAlignment.Center;
				e.Graphics.DrawString("M", Font, brush, m_memoryRectangle, format);
				brush.Dispose();
			}
			base.OnPaint(e);
		}
		#endregion

		#region Event handlers
		private void OnButtonClick(object sender, EventArgs e)
		{
			UiButton btn = (UiButton)sender;
			string text = btn.Text;
			double result, memory;

			if(text.Length==1)
			{

				if (text == "%")
				{
					memory = double.Parse(m_value, CultureInfo.CurrentCulture);
					// Treats the display as a percentage of the total: with a total of 200 and 15
					// shown, the display becomes 30 and counts as a typed operand, so "=" after
					// 200 + gives 230.
					memory = (m_oldValue/100.0)*memory;
					m_internalEntryState = EntryState.Typing;
					m_value = memory.ToString(CultureInfo.CurrentCulture);
				}
				    
				else if (char.IsNumber(text, 0))
				{
					// After an operator, C, CE or a one-operand result the digit starts a new
					// entry; otherwise it is appended, so typing 1 then 2 gives "12".
					if (m_internalEntryState != EntryState.Typing || m_unaryResult)
					{
						m_value = text;
					}
					else
					{
						m_value = m_value + text;
					}
					m_internalEntryState = EntryState.Typing;
					m_unaryResult = false;
				}

				else if (text == m_decimalSeparator)
				{
					// A new entry starts as "0" plus the separator. An append that stops the text
					// parsing is undone, so "1.5" stays "1.5" when the separator is pressed again.
					string originalText = m_value;
					if (m_internalEntryState != EntryState.Typing || m_unaryResult)
					{
						m_value = "0" + m_decimalSeparator;
						m_internalEntryState = EntryState.Typing;
						m_unaryResult = false;
					}
					else
					{
						try
						{
							m_value = m_value + m_decimalSeparator;
							double.Parse(m_value, CultureInfo.CurrentCulture);
						}
						catch(FormatException)
						{
							m_value = originalText;
						}
					}
				}

				else
				{
					Calculate(text);
					// Set again here because Calculate leaves the state unchanged when the display
					// fails to parse.
					m_internalEntryState = EntryState.OperatorPending;
				}
			}

			else if (text == "+/-")
			{
				result = double.Parse(m_value, CultureInfo.CurrentCulture);
				result = result * -1;
				m_internalEntryState = EntryState.Typing;
				m_unaryResult = true;
				m_value = result.ToString(CultureInfo.CurrentCulture);
			}
			
			else if (text == "sqr")
			{
				result = double.Parse(m_value, CultureInfo.CurrentCulture);
				// Math.Sqrt of a negative number gives NaN, and that is what the display then
				// shows.
				result = Math.Sqrt(result);
				m_internalEntryState = EntryState.Typing;
				m_unaryResult = true;
				m_value = result.ToString(CultureInfo.CurrentCulture);
			}

			else if (text == "1/x")
			{
				result = double.Parse(m_value, CultureInfo.CurrentCulture);
				// For zero the display stays 0 rather than becoming infinity.
				if (result != 0.0)
				{
					result = 1.0/result;
				}
				m_internalEntryState = EntryState.Typing;
				m_unaryResult = true;
				m_value = result.ToString(CultureInfo.CurrentCulture);
			}

			// Raised for every click in this group, even when the display text did not change.
			OnChange(EventArgs.Empty);
		}

		private void OnOpClick(object sender, EventArgs e)
		{
			UiButton btn = (UiButton)sender;
			string s = btn.Text;
			switch (s)
			{
				case "Back":
					// Back only edits an entry still being typed, and the last remaining character
					// becomes "0".
					if (m_internalEntryState==EntryState.Typing)
					{                            
						if (m_value.Length == 1)
						{
							m_value = "0";
						}
						else
						{
							m_value = m_value.Substring(0, m_value.Length - 1);
						}
					}
					break;
				case "CE":
					// CE clears an entry being typed. Just after an operator key it puts back the
					// operator that was pending before that key. Either way the next digit starts
					// a new entry.
					if (m_internalEntryState==EntryState.Typing)
					{
						m_value = "0";
					}
					else if (m_internalEntryState==EntryState.OperatorPending)
					{
						m_oldOperation = m_currentOperation;
					}
					m_internalEntryState = EntryState.Cleared;
					break;
				case "C":
					// Memory survives C.
					Clear();
					break;
			}
			OnChange(EventArgs.Empty);
		}
        
		private void OnMemoryClick(object sender, EventArgs e)
		{
			UiButton btn = (UiButton)sender;
			string s = btn.Text;
			double memory;
			switch (s)
			{
				case "MC":
					m_memoryValue = 0.0;
					break;
				case "MR":
					// The recalled value counts as typed, so a following digit is appended to it.
					m_internalEntryState = EntryState.Typing;
					m_value = m_memoryValue.ToString(CultureInfo.CurrentCulture);
					OnChange(EventArgs.Empty);
					break;
				case "MS":
					try
					{
						m_memoryValue = double.Parse(m_value, CultureInfo.CurrentCulture);
						// The next digit then starts a new entry. If the display doesn't parse,
						// memory is set to 0, which hides the mark.
						m_internalEntryState = EntryState.OperatorPending;
					}
					catch (FormatException)
					{
						m_memoryValue = 0.0;
					}
					break;
				case "M+":
					memory = 0.0;
					try
					{
						memory = double.Parse(m_value, CultureInfo.CurrentCulture);
						// If the display doesn't parse, memory keeps its value.
						m_memoryValue = m_memoryValue + memory;
						m_internalEntryState = EntryState.OperatorPending;
					}
					catch (FormatException)
					{
						memory = 0.0;
					}
					break;
			}
			// Only the mark's area is repainted.
			Invalidate(m_memoryRectangle);
		}

		#endregion

		#region Public members

		/// <summary>
		/// Setting this raises no Change and leaves the entry state unchanged; operations read it
		/// back with the current culture.
		/// </summary>
		public string DisplayText
		{
			get
			{
				return m_value;
			}
			set
			{
				m_value = value;
			}
		}

		/// <summary>
		/// Event raised when the displayed value changes.
		/// </summary>
		public event EventHandler Change
		{
			// Synchronized makes add and remove lock the instance.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				m_Change += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				m_Change -= value;
			}
		}
		#endregion

		/// <summary>
		/// Only Typing and OperatorPending are tested; Idle and Cleared both count as not typing,
		/// so the next digit starts a new entry.
		/// </summary>
		private enum EntryState
		{
			Idle = 0,
			Typing = 1,
			OperatorPending = 2,
			Cleared = 3,
			Error = 4
		}
		
	}
}
