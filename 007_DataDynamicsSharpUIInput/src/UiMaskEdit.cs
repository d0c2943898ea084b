using DataDynamics.Shared;
using DataDynamics.Shared.SharpGrid;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Text box that restricts its input to a mask.
	/// </summary>
	/// <exclude/>
	[DefaultEvent("ValueChanged")]
	[ToolboxBitmap(typeof (UiMaskEdit), "ToolboxIcons.MaskEdit.ico")]
	[ToolboxItem(false)]
	internal class UiMaskEdit : UiTextBoxBase
	{
		private const int WM_KEYDOWN = 0x0100;
		private const int WM_SYSKEYDOWN = 0x0104;
		private const int WM_CHAR = 0x0102;
		private EventHandler ValueChangedEvent;
		private MaskEditState MR;
		private bool mAutoTab = false;
		private MaskEditClipMode mClipMode = MaskEditClipMode.ExcludeLiterals;
		private MaskEditShowPrompt mShowPrompt = MaskEditShowPrompt.ShowPromptFocused;
		private int mMaxLength = 0;
		private string mOldText = "";
		private string mFormat = string.Empty;
		
		public UiMaskEdit()
		{
			MR = new MaskEditState();
			MR.TextChanged += new EventHandler(MaskRegion_TextChanged);
		}

		#region Properties

		/// <summary>
		/// Determines whether or not the prompt character is a valid (permitted) input character.
		/// </summary>
		[DescriptionAttribute("Determines whether or not the prompt character is a valid input character.")]
		[DefaultValue(false)]
		[Category("Text")]
		public bool PromptAllowsInput
		{
			get
			{
				return MR.PromptCharValid;
			}
			set
			{
				MR.PromptCharValid = value;
			}
		}

		/// <summary>
		/// Determines the input mask for the control.
		/// </summary>
		[DescriptionAttribute("Determines the input mask for the control.")]
		[Category("Text")]
		public string Mask
		{
			get
			{
				return MR.Mask;
			}
			set
			{
				//Value cannot be null. 
				if (value == null)
				{
					value = string.Empty;
				}

				// so no work is done if they are the value            
				if (MR.MaskDefinition == value)
				{
					return;
				}
				
				// set mask and calculate a new display string
				MR.MaskDefinition = value;
                
				// With a mask the maximum length is fixed by the mask's instruction string and the
				// MaxLength setter is ignored.
				if (MR.IsMaskSet)
					mMaxLength = MR.Instructions.Length;
				else
					mMaxLength = 0;
                
				// Any previous value is dropped when a new mask is applied, since it may not fit
				// the new layout.
				if (MR.IsMaskSet)
					MR.ClipText = "";
                
				// Remove the context menu.
				ContextMenu cm = new ContextMenu();
				// An empty context menu replaces the default one, so its cut, copy and paste items
				// cannot bypass the mask handling.
				this.ContextMenu = cm;
				ProcessMask();
			}
		}

		/// <summary>
		/// Determines whether or not the next control in the tab order receives the focus 
		/// as soon as the Text property of the Masked Edit control is filled with valid data. 
		/// The Mask property determines whether the values in the Text property are valid.
		/// </summary>
		[DescriptionAttribute("Determines whether or not the next control in the tab order receives the focus as soon as the Text property of the Masked Edit control is filled with valid data. The Mask property determines whether the values in the Text property are valid.")]
		[Category("Behavior")]
		[DefaultValue(false)]
		public bool AutoAdvance
		{
			get
			{
				return mAutoTab;
			}
			set
			{
				mAutoTab = value;
			}
		}

		/// <summary>
		/// Specifies the format for displaying numbers.
		/// </summary>
		[DescriptionAttribute("Specifies the format for displaying numbers.")]
		[Category("Appearance")]
		public string DisplayFormat
		{
			get
			{
				return mFormat;
			}
			set
			{
				if (value == mFormat)
					return;
				if (value == null)
					value = string.Empty;

				mFormat = value;
				
				ProcessMask();
			}
		}
        
		/// <summary>
		/// Determines whether to include or exclude the literal characters 
		/// in the input mask when doing a cut or copy command.
		/// </summary>
		[DescriptionAttribute("Determines whether to include or exclude the literal characters in the input mask when doing a cut or copy command.")]
		[DefaultValue(MaskEditClipMode.ExcludeLiterals)]
		[Category("Text")]
		public MaskEditClipMode ClipMode
		{
			get
			{
				return mClipMode;
			}
			set
			{
				if (!Enum.IsDefined(typeof (MaskEditClipMode), value))
					throw new InvalidEnumArgumentException("MaskEditClipMode", (int) value, typeof (MaskEditClipMode));

				mClipMode = value;
			}
		}

		/// <summary>
		/// Determines whether to hide or show the prompt character in the input mask.
		/// </summary>
		[DescriptionAttribute("Determines whether to hide or show the prompt character in the input mask.")]
		[Category("Text")]
		[DefaultValue(MaskEditShowPrompt.ShowPromptFocused)]
		public MaskEditShowPrompt ShowPrompt
		{
			get
			{
				return mShowPrompt;
			}
			set
			{
				if (!Enum.IsDefined(typeof (MaskEditShowPrompt), value))
					throw new InvalidEnumArgumentException("MaskEditShowPrompt", (int) value, typeof (MaskEditShowPrompt));

				if (mShowPrompt == value)
					return;

				mShowPrompt = value;
				
				ProcessMask();
			}
		}

		/// <summary>
		/// Sets or returns the maximum length of the Masked Edit control.
		/// </summary>
		[Category("Text")]
		[DescriptionAttribute("Sets or returns the maximum length of the Masked Edit control.")]
		[DefaultValue(0)]
		public override int MaxLength
		{
			get
			{
				return mMaxLength;
			}
			set
			{
				if (!MR.IsMaskSet)
					mMaxLength = value;
			}
		}

		/// <summary>
		/// Sets or returns the character used to prompt a user for input.
		/// </summary>
		[DescriptionAttribute("Sets or returns the character used to prompt a user for input.")]
		[DefaultValue('_')]
		[Category("Text")]
		public char PromptChar
		{
			get
			{
				return MR.PromptChar;
			}
			set
			{
				MR.PromptChar = value;
				ProcessMask();
			}
		}

		[DefaultValue('\0')]
		[DescriptionAttribute("")]
		[Category("Text")]
		public char PaddingChar
		{
			get
			{
				return MR.PaddingChar;
			}
			set
			{
				MR.PaddingChar = value;
			}
		}

		/// <summary>
		/// Sets or returns the text contained in the control. 
		/// This property is not available at design time.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[DescriptionAttribute("Sets or returns the text contained in the control. This property is not available at design time.")]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				// Setting Text goes through ClippedText, so assigned text is treated as raw input
				// and reformatted by the mask.
				ClippedText = value;
			}
		}

        /// <summary>
        /// Copies the current selection in the MaskEditBox to the Clipboard.
        /// </summary>
		[DescriptionAttribute("Copies the current selection in the MaskEditBox to the Clipboard.")]
		public void CopySelection()
		{
			if (mClipMode == MaskEditClipMode.IncludeLiterals || MR.IsMaskSet == false)
			{
				// If include clipcode is on 
				// or if no input mask, just call base.
				base.Copy();				
			}
			else
			{
				// Else copy the characters entered in the selection to the clipboard.
				Clipboard.SetDataObject(MR.GetClipText(this.SelectionStart, this.SelectionStart + this.SelectionLength));
			}
		}

        /// <summary>
        /// Replaces the current selection in the MaskEditBox 
        /// with the contents of the Clipboard.
        /// </summary>
		[DescriptionAttribute("Replaces the current selection in the MaskEditBox with the contents of the Clipboard.")]
		public void PasteSelection()
		{
			if (MR.IsMaskSet == false)
			{
				// Call base if no input mask.
				base.Paste();
			}
			else
			{
				// otherwise continue...
				ClearSelection();
                
				// clipboard contents in.				
				string data = null;
				IDataObject clipboardData;
				clipboardData = Clipboard.GetDataObject();

				if (clipboardData.GetDataPresent(DataFormats.Text))
				{					
					data = clipboardData.GetData(DataFormats.Text).ToString();
					// Clipboard text replaces the whole clip value rather than being inserted at
					// the caret.
					if (data != null)
					{
						MR.ClipText = data;
						ProcessMask();
					}
				}
			}
		}

        /// <summary>
        /// Moves the current selection in the MaskEditBox to the Clipboard.
        /// </summary>
		[DescriptionAttribute("Moves the current selection in the MaskEditBox to the Clipboard.")]
		public void CutSelection()
		{
			if (MR.IsMaskSet == false)
			{
				//Call base if no input mask.
				base.Cut();
                
				//calling this.Text here insures that the clipped text value is properly set.
				ClippedText = this.Text;
			}
			else
			{
				//Otherwise continue...
				CopySelection();
				ClearSelection();
			}
		}

        /// <summary>
        /// Clears all text from the MaskEditBox control.
        /// </summary>
		[DescriptionAttribute("Clears all text from the MaskEditBox control.")]
		public void ClearText()
		{
			//first call base to clear the value of the text property.
			base.Clear();
            
			//clear out the cliptext value.
			MR.ClipText = "";
            
			// Second: clear out the result of the text mask combination.
            
			//Display the initial mask, which is just prompt chars.
			ProcessMask();
		}

		/// <summary>
		/// Sets or returns the cliped text in the control.
		/// </summary>
		[Bindable(true)]
		[DescriptionAttribute("Sets or returns the cliped text in the control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Category("Data")]
		public string ClippedText
		{
			get
			{
				return MR.ClipText;
			}
			set
			{
				MR.ClipText = value;
				ProcessMask();
			}
		}
		#endregion

		#region value changed event

		[DescriptionAttribute("Occurs when the Value property has been changed in some way.")]
		public event EventHandler ValueChanged
		{
			add
			{
				ValueChangedEvent += value;
			}
			remove
			{
				ValueChangedEvent -= value;
			}
		}
		
		protected virtual void OnValueChanged(EventArgs e)
		{
			if (ValueChangedEvent != null)
				ValueChangedEvent(this, e);
		}

		#endregion

		#region base overrides

		protected virtual void DesignTimeText()
		{
			base.Text = MR.Mask;
		}

		/// <summary>
		/// Handles the keystrokes itself while a mask is set; without a mask it
		/// enforces the maximum length and uses the default processing.
		/// </summary>
		protected override bool ProcessKeyMessage(ref Message m)
		{
			// Key preview runs first so a parent can see the message before the mask logic
			// consumes it; the result is ignored.
			base.ProcessKeyPreview(ref m);

			// The modifier state is OR-ed into the key code, so switch tests mask with 0xffff to
			// recover the bare key; keyPress is the low 16 bits of the same combined value.
			int keyData = (int)m.WParam | (int)ModifierKeys;
			char keyPress = (char) keyData;

			if (MR.IsMaskSet == false)
			{
				// Without a mask, stop printable characters once the maximum length is reached.
				if (m.Msg == WM_CHAR && mMaxLength != 0 && base.Text.Length >= mMaxLength && this.SelectionLength == 0)
				{
					if (Char.IsLetterOrDigit(keyPress) || Char.IsSymbol(keyPress) || Char.IsPunctuation(keyPress) || Char.IsSeparator(keyPress))
					{
						return true;
					}
				}
				// Without a mask the control text is mirrored into ClipText on every key message,
				// so ClippedText and ValueChanged stay in step with free typing.
				MR.ClipText = this.Text;
				return base.ProcessKeyEventArgs(ref m);
			}

			int modifiers = (int)ModifierKeys;
			int position = this.SelectionStart;
			
			switch (m.Msg)
			{
				case WM_CHAR :
				{
					// Typing over a literal lands on the next input slot; the character is checked
					// against that slot, not the caret.
					position = MR.FindNextInputPosition(position);
					if (MR.IsPermittedChar(keyPress, position))
					{	
						// ClearSelection empties any selected range first and returns the input
						// slot the character is written to.
						position = ClearSelection();						
						MR.AssignCharacter(keyPress, position);

						// After writing, the caret moves past literals to the next editable slot
						// and is capped at MaxCursorPosition, so it never passes the last input
						// position; a character the owner refused (its old one put back) leaves
						// the caret where it was.
						if (Char.ToUpper(MR.Instructions[position]) == Char.ToUpper(keyPress))
							position = FindNextValidPosition(position + 1, true);						
						this.SelectionStart = Math.Min(position, MaxCursorPosition);

						if ((mAutoTab == true) && (MR.IsMaskFull == true))
						{
							// AutoAdvance only fires once every input slot is filled; SendKeys
							// moves focus as a Tab press would.
							SendKeys.Send("{TAB}");
						}					
					}					
					
					// Raises the KeyPress event.
					base.OnKeyPress(new KeyPressEventArgs(keyPress));

					// Returning true marks the character as handled, so the base text box never
					// inserts it itself.
					return true;
				}
				case WM_SYSKEYDOWN :					
				{					
					// Clipboard shortcuts are routed to the mask-aware methods so cut, copy and
					// paste honour ClipMode and the mask.
					if (modifiers == (int)Keys.Control)
					{					
						switch (keyData & 0xffff)
						{
							// Ctrl+W is swallowed here and then falls back to default processing.
							case ((int)'W') :
                            {
								break;
							}
							case ((int)'C') :
							{
								CopySelection();
								return true;
							}
							case ((int)'X') :
							{
								CutSelection();
								return true;
							}
							case ((int)'V') :
							{
								PasteSelection();
								return true;
							}
						}
					}                    
					
					if (modifiers == (int)Keys.Shift && (keyData & 0xffff) == ((int)Keys.Insert))
					{
						PasteSelection();
						return true;
					}
					break;
				}
				case WM_KEYDOWN :
				{
					// Shift alone skips this block so Shift+Home and Shift+End keep extending the
					// selection by default handling.
					if (modifiers != (int)Keys.Shift)
					{
						switch (keyData & 0xffff)
						{
							case ((int)Keys.Back) :
							{
								if (this.SelectionLength == 0)
								{
									int oldSelectionStart = position;
									// Backspace steps back one and then onto the nearest editable
									// slot, clearing from there up to the old caret, so literals
									// are jumped over rather than deleted.
									position--;									
									position = FindNextValidPosition(position, false);									
									MR.ClearPosition(position, oldSelectionStart);
									this.SelectionStart = position;
								}
								else
								{
									ClearSelection();
								}
								return true;
							}
							case ((int)Keys.Delete) :
							{
								if (this.SelectionLength == 0)
								{
									// Delete clears just the slot under the caret and leaves the
									// caret in place.
									MR.ClearPosition(position, position + 1);
									this.SelectionStart = position;
								}
								else
								{
									ClearSelection();
								}
								return true;
							}
							case ((int)Keys.Home) :
							{
								this.SelectionLength = 0;
								this.SelectionStart = MinCursorPosition;
								return true;
							}
							case ((int)Keys.End) :
							{
								this.SelectionLength = 0;
								this.SelectionStart = MaxCursorPosition;
								return true;
							}
						}
					}
					goto case WM_SYSKEYDOWN;
				}
			}
			return base.ProcessKeyEventArgs(ref m);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			
			//if the mask is set, the display value is processed and displayed.
			if (MR.IsMaskSet)
			{
				// The display is rebuilt first because the focused layout differs from the
				// unfocused one, then the caret goes to the mask's start.
				ProcessMask();
                
				// Set the selection start to the mask's start position.
				this.SelectionStart = MR.StartPosition;
			}
			else
			{
				// Otherwise, if a display format is set, show the unformatted text.
				if (mFormat.Length != 0)
				{
					// A formatted number is swapped back to its raw text so the user edits the
					// unformatted value.
					base.Text = MR.ClipText;
				}
				// always set the selection start to the end of the string.
				this.SelectionStart = this.Text.Length;
				// select any text that is in the textbox.
				this.SelectAll();
			}
		}

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e); 			
			ProcessMask();
		}

		public override string ToString()
		{
			return MR.ClipText;
		}
		#endregion


		#region private members

		/// <summary>
		/// Walks from newPosition to the first position IsPositionToSkip accepts. Forward, the end
		/// of the mask counts as a stop; backward, reaching -1 means none was found and the current
		/// SelectionStart is kept. The result is always clamped to
		/// MinCursorPosition..MaxCursorPosition.
		/// </summary>
		private int FindNextValidPosition(int newPosition, bool increase)
		{
			int actual = -1;

			// walk the mask in the appropriate direction.
			if (increase == true)
			{
				for (int i = newPosition;i <= MR.Mask.Length; i++)
				{
					if (i == MR.Mask.Length)
					{
						actual = i;
						break;
					}

					if (MR.IsPositionToSkip(i))
					{
						actual = i;
						break;
					}
				}
			}				
			else
			{
				for (int i = newPosition; i > -1; i--)
				{
					if (MR.IsPositionToSkip(i))
					{
						actual = i;
						break;
					}
				}
			}
			// if we didn't set the position int actual, then don't do anything...
			if (actual > MR.Mask.Length || actual < 0)
			{
				actual = this.SelectionStart;
			}

			// Don't let the cursor position go outside of the start and end.
			actual = Math.Max(actual, MinCursorPosition);
			actual = Math.Min(actual, MaxCursorPosition);

			// return the new position
			return actual;
		}

		private int ClearSelection()
		{
			// For a selection of 3 starting at 4 the cleared range is 4 to 7, end exclusive.
			int oldSelectionStart = this.SelectionStart;
			int oldSelectionEnd = oldSelectionStart + this.SelectionLength;
			if (this.SelectionLength != 0)
			{
				MR.ClearPosition(oldSelectionStart, oldSelectionEnd);
			}

			// next find the next input position starting with the selectionstart.
			oldSelectionStart = MR.FindNextInputPosition(oldSelectionStart);
			this.SelectionLength = 0;
			// A negative result from FindNextInputPosition leaves the caret where it is, but the
			// negative value is still returned to the caller.
			if (oldSelectionStart >= 0)
			{
				this.SelectionStart = oldSelectionStart;
			}
			return oldSelectionStart;
		}

		/// <summary>
		/// Rebuilds the displayed text from the mask state by focus and ShowPrompt: focused shows
		/// prompts unless HidePrompt; unfocused shows them only with ShowPromptAlways, otherwise
		/// the trimmed text. ValueChanged is raised only when ClipText differs from the last value
		/// seen, so repeated refreshes raise nothing.
		/// </summary>
		private void ProcessMask()
		{
			// In the designer only the mask itself is shown and ValueChanged is never raised.
			if (this.DesignMode)
			{
				this.DesignTimeText();
				return;
			}
			else
			{
				//Determine how we are supposed to display our text.
				if (this.Focused == true)
				{
					//if we have the focus show the prompt chars if ShowPromptFocused
					//and don't show the prompt chars if HidePrompt.
					if (mShowPrompt == MaskEditShowPrompt.HidePrompt)
					{
						base.Text = MR.CharString;
					}
					else
					{
						base.Text = MR.Instructions;
					}
				}
				else
				{
					//we don't have the focus... if we are set to show them in that case..
					//show them, otherwise...
					//strip the prompt chars and format the string from the mask. if we don't have the 
					//focus and we are supposed to hide the prompt chars, strip the prompt chars from the
					//result.
					if (mShowPrompt == MaskEditShowPrompt.ShowPromptAlways)
					{
						base.Text = MR.Instructions;
					}
					else
					{
						base.Text = TrimInstructions(MR.CharString);
					}
				}
			}
            
			if (mOldText != MR.ClipText)
			{
				OnValueChanged(new EventArgs());
				mOldText = MR.ClipText;
			}
		}		
		
		private string TrimInstructions(string strText)
		{
			// The display format applies only when no mask is set and a format is given; masked
			// text is returned unchanged.
			if (MR.IsMaskSet || mFormat.Length == 0)
			{
				return strText;
			}

			try
			{
				// The raw unformatted text is kept in ClipText so OnGotFocus can restore it for
				// editing.
				MR.ClipText = strText;
				return ButtonPainter.FormatNumericText(strText, mFormat);
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}

		internal int MaxCursorPosition
		{
			get
			{
				// One past the last editable slot, so the caret can sit after the final input
				// character.
				return MR.FindRegionEnd() + 1;
			}
		}

		internal int MinCursorPosition
		{
			get
			{
				return MR.FindRegionStart();
			}
		}

		private void MaskRegion_TextChanged(object sender, EventArgs e)
		{
			ProcessMask();
		}

		#endregion

		#region cell editor

        protected internal override void AttachTo(ICellEditorHost host, object initData)
		{            
			base.AttachTo(host, initData);
            
			Name = "UiMaskEditCellEditor";			
		}
		
		protected internal override Value GetData(ValueVersion version)
	    {	        
			Value value = new Value();
			// Empty text yields an empty Value rather than an empty string, so the grid sees no
			// data.
			if (Text.Length != 0) 
				value.V = Text;
            
			return value;
        }

        protected internal override void SetData(Value data, ValueVersion version)
        {			
			// A null cell value clears the editor.
			if (data.IsNull())
			{
				Text = "";
				return;
			}
			Text = data.V.ToString();
			// After loading, the caret is put at the end and all text is selected so typing
			// replaces the old value.
			SelectionStart = Text.Length;
			SelectAll();		
        }		

		/// <exclude/>
		protected override bool WillProcessKey(Keys keyData)
		{
			bool willProcessKey = true;
			
			switch (keyData)
			{
				case Keys.Up:					
				case Keys.Down:	
				case Keys.PageUp:
				case Keys.PageDown:
				case Keys.Tab:
				case Keys.Enter:
				case Keys.Escape:
				case Keys.Left:				
				case Keys.Right:
				{
					// Left and Right stay in the editor while the caret can still move within the
					// mask; at the edge, or with everything selected, the grid takes the key.
					if ((keyData == Keys.Left) && (SelectionLength != Text.Length) && (SelectionStart != MinCursorPosition))
						break;
                    
					if ((keyData == Keys.Right) && (SelectionLength != Text.Length) &&  (SelectionStart != MaxCursorPosition))
						break;
                    
					willProcessKey = false;                    
				}				
				break;
				
				case Keys.BrowserBack:
					return false;
				case Keys.BrowserForward:
					return false;
				// These keys are always kept by the editor for in-mask editing.
				case Keys.Clear:
				case Keys.Home:
				case Keys.End:
				case Keys.Delete:
					break;
				default :
					willProcessKey = base.WillProcessKey( keyData );
					break;            
			}
            
			return willProcessKey;
		}

		#endregion
	}
}
