using System;
using System.Text;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// The mask of a UiMaskEdit and the characters entered into it. The mask is read as in the
	/// classic masked edit box: # a digit, 9 a digit or space, ? a letter, A a letter or digit,
	/// a a letter, digit or space, &amp; any character, C any character or space; &gt; turns the
	/// letters after it to upper case and &lt; to lower case; \ makes the next character a
	/// literal, and every other character is a literal. Each placeholder is one input position
	/// of the text shown; without a mask the text is taken as it is.
	/// </summary>
	internal class MaskEditState
	{
		private string maskDefinition = "";
		private char[] placeholders = new char[0];
		private char[] characters = new char[0];
		private int[] letterCase = new int[0];
		private string plainText = "";
		private char promptChar = '_';
		private char paddingChar = '\0';
		private bool promptCharValid = false;

		/// <summary>
		/// Occurs when the entered text has changed.
		/// </summary>
		public event EventHandler TextChanged;

		private void OnTextChanged()
		{
			if (TextChanged != null)
				TextChanged(this, EventArgs.Empty);
		}

		#region Mask

		/// <summary>
		/// The mask as it was set.
		/// </summary>
		public string MaskDefinition
		{
			get { return maskDefinition; }
			set
			{
				maskDefinition = (value == null) ? "" : value;
				Parse();
			}
		}

		public string Mask
		{
			get { return maskDefinition; }
		}

		public bool IsMaskSet
		{
			get { return maskDefinition.Length != 0; }
		}

		private void Parse()
		{
			StringBuilder literalsAndPlaceholders = new StringBuilder();
			StringBuilder literals = new StringBuilder();
			System.Collections.ArrayList cases = new System.Collections.ArrayList();
			int currentCase = 0;
			for (int i = 0; i < maskDefinition.Length; i++)
			{
				char c = maskDefinition[i];
				switch (c)
				{
					case '>':
						currentCase = 1;
						continue;
					case '<':
						currentCase = -1;
						continue;
					case '\\':
						if (i + 1 < maskDefinition.Length)
							i++;
						literalsAndPlaceholders.Append('\0');
						literals.Append(maskDefinition[i]);
						break;
					case '#':
					case '9':
					case '?':
					case 'A':
					case 'a':
					case '&':
					case 'C':
						literalsAndPlaceholders.Append(c);
						literals.Append('\0');
						break;
					default:
						literalsAndPlaceholders.Append('\0');
						literals.Append(c);
						break;
				}
				cases.Add(currentCase);
			}
			placeholders = literalsAndPlaceholders.ToString().ToCharArray();
			characters = literals.ToString().ToCharArray();
			letterCase = (int[])cases.ToArray(typeof(int));
		}

		private bool IsInput(int position)
		{
			return position >= 0 && position < placeholders.Length && placeholders[position] != '\0';
		}

		#endregion

		#region Prompt and padding

		/// <summary>
		/// The character shown in an empty input position.
		/// </summary>
		public char PromptChar
		{
			get { return promptChar; }
			set { promptChar = value; }
		}

		/// <summary>
		/// The character an empty input position shows when the prompt is hidden; '\0' shows a
		/// space.
		/// </summary>
		public char PaddingChar
		{
			get { return paddingChar; }
			set { paddingChar = value; }
		}

		/// <summary>
		/// Whether the prompt character may be typed as input.
		/// </summary>
		public bool PromptCharValid
		{
			get { return promptCharValid; }
			set { promptCharValid = value; }
		}

		#endregion

		#region Texts

		/// <summary>
		/// The text with the prompt character in each empty input position.
		/// </summary>
		public string Instructions
		{
			get { return Compose(promptChar); }
		}

		/// <summary>
		/// The text with the padding character (or a space) in each empty input position.
		/// </summary>
		public string CharString
		{
			get { return Compose(paddingChar == '\0' ? ' ' : paddingChar); }
		}

		private string Compose(char empty)
		{
			if (!IsMaskSet)
				return plainText;
			StringBuilder sb = new StringBuilder(characters.Length);
			for (int i = 0; i < characters.Length; i++)
				sb.Append(characters[i] == '\0' ? empty : characters[i]);
			return sb.ToString();
		}

		/// <summary>
		/// The characters entered, without the literals and the empty positions. Setting it
		/// fills the input positions in order with the characters each accepts; the others are
		/// passed over, so a text with or without the literals can be given.
		/// </summary>
		public string ClipText
		{
			get
			{
				if (!IsMaskSet)
					return plainText;
				return GetClipText(0, characters.Length);
			}
			set
			{
				string text = (value == null) ? "" : value;
				string old = ClipText;
				if (!IsMaskSet)
				{
					plainText = text;
				}
				else
				{
					for (int i = 0; i < characters.Length; i++)
					{
						if (IsInput(i))
							characters[i] = '\0';
					}
					int position = FindNextInputPosition(0);
					foreach (char c in text)
					{
						if (position < 0)
							break;
						if (IsPermittedChar(c, position))
						{
							characters[position] = ApplyCase(c, position);
							position = FindNextInputPosition(position + 1);
						}
					}
				}
				if (old != ClipText)
					OnTextChanged();
			}
		}

		/// <summary>
		/// The characters entered in the positions from start up to, not including, end, without
		/// the literals and the empty positions.
		/// </summary>
		public string GetClipText(int start, int end)
		{
			StringBuilder sb = new StringBuilder();
			for (int i = Math.Max(start, 0); i < end && i < characters.Length; i++)
			{
				if (IsInput(i) && characters[i] != '\0')
					sb.Append(characters[i]);
			}
			return sb.ToString();
		}

		/// <summary>
		/// Whether every input position holds a character.
		/// </summary>
		public bool IsMaskFull
		{
			get
			{
				for (int i = 0; i < characters.Length; i++)
				{
					if (IsInput(i) && characters[i] == '\0')
						return false;
				}
				return true;
			}
		}

		#endregion

		#region Positions

		/// <summary>
		/// The first input position at or after the given one; -1 when there is none.
		/// </summary>
		public int FindNextInputPosition(int position)
		{
			for (int i = Math.Max(position, 0); i < placeholders.Length; i++)
			{
				if (IsInput(i))
					return i;
			}
			return -1;
		}

		/// <summary>
		/// Whether the position takes input; the caret moves between such positions.
		/// </summary>
		public bool IsPositionToSkip(int position)
		{
			return IsInput(position);
		}

		/// <summary>
		/// The first input position, 0 when there is none.
		/// </summary>
		public int FindRegionStart()
		{
			return Math.Max(FindNextInputPosition(0), 0);
		}

		/// <summary>
		/// The last input position, -1 when there is none.
		/// </summary>
		public int FindRegionEnd()
		{
			for (int i = placeholders.Length - 1; i >= 0; i--)
			{
				if (IsInput(i))
					return i;
			}
			return -1;
		}

		/// <summary>
		/// Where the caret goes when the box takes the focus.
		/// </summary>
		public int StartPosition
		{
			get { return FindRegionStart(); }
		}

		#endregion

		#region Editing

		/// <summary>
		/// Whether a character may be typed into an input position.
		/// </summary>
		public bool IsPermittedChar(char c, int position)
		{
			if (!IsInput(position))
				return false;
			if (c == promptChar)
				return promptCharValid;
			switch (placeholders[position])
			{
				case '#':
					return char.IsDigit(c);
				case '9':
					return char.IsDigit(c) || c == ' ';
				case '?':
					return char.IsLetter(c);
				case 'A':
					return char.IsLetterOrDigit(c);
				case 'a':
					return char.IsLetterOrDigit(c) || c == ' ';
				case '&':
					return !char.IsControl(c) && c != ' ';
				case 'C':
					return !char.IsControl(c);
			}
			return false;
		}

		private char ApplyCase(char c, int position)
		{
			if (letterCase[position] > 0)
				return char.ToUpper(c, System.Globalization.CultureInfo.CurrentCulture);
			if (letterCase[position] < 0)
				return char.ToLower(c, System.Globalization.CultureInfo.CurrentCulture);
			return c;
		}

		/// <summary>
		/// Writes a character into an input position, in the letter case the mask asks for.
		/// </summary>
		public void AssignCharacter(char c, int position)
		{
			if (!IsInput(position))
				return;
			characters[position] = ApplyCase(c, position);
			OnTextChanged();
		}

		/// <summary>
		/// Empties the input positions from start up to, not including, end.
		/// </summary>
		public void ClearPosition(int start, int end)
		{
			bool changed = false;
			for (int i = Math.Max(start, 0); i < end && i < characters.Length; i++)
			{
				if (IsInput(i) && characters[i] != '\0')
				{
					characters[i] = '\0';
					changed = true;
				}
			}
			if (changed)
				OnTextChanged();
		}

		#endregion
	}
}
