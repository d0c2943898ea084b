using System;
using System.Collections;
using System.Drawing;
using System.Text;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Encodes a text in one of the bar code symbologies of UiBarCode and draws its bars. The
	/// linear codes are turned into modules, '1' a bar and '0' a space, each NormalBarWidth
	/// pixels wide (0 stretches the code over the rectangle); the postal codes into bars of full
	/// or partial height. A text the symbology cannot encode raises Error and draws nothing.
	/// </summary>
	internal class BarCodeEngine
	{
		/// <summary>
		/// The symbologies, with the values of BarCodeType.
		/// </summary>
		internal enum BarCodeKind
		{
			None = 0,
			Ansi39 = 1,
			Ansi39x = 2,
			Code2of5 = 3,
			Code2of5intlv = 4,
			Code2of5mat = 5,
			Code39 = 6,
			Code39x = 7,
			Code128A = 8,
			Code128B = 9,
			Code128C = 10,
			Code128auto = 11,
			Code93 = 12,
			Code93x = 13,
			MSI = 14,
			PostNet = 15,
			Codabar = 16,
			EAN8 = 17,
			EAN13 = 18,
			UpcA = 19,
			UpcE0 = 20,
			UpcE1 = 21,
			RM4SCC = 22,
			UCCEAN128 = 23
		}

		/// <summary>
		/// The directions the code is drawn in, with the values of BarCodeDirection.
		/// </summary>
		internal enum BarCodeOrientation
		{
			LeftToRight = 0,
			RightToLeft = 1,
			TopToBottom = 2,
			BottomToTop = 3
		}

		private BarCodeKind codeset = BarCodeKind.None;
		private BarCodeOrientation direction = BarCodeOrientation.LeftToRight;
		private int normalBarWidth = 1;
		private bool checksum = true;
		private Color foreColor = Color.Black;
		private Color backColor = Color.Empty;

		/// <summary>
		/// Occurs when the text cannot be encoded in the symbology.
		/// </summary>
		public event EventHandler Error;

		public BarCodeKind Codeset
		{
			get { return codeset; }
			set { codeset = value; }
		}

		public BarCodeOrientation Direction
		{
			get { return direction; }
			set { direction = value; }
		}

		/// <summary>
		/// The width of a narrow bar in pixels; 0 stretches the code over the rectangle.
		/// </summary>
		public int NormalBarWidth
		{
			get { return normalBarWidth; }
			set { normalBarWidth = value; }
		}

		/// <summary>
		/// Whether the symbologies whose check character is optional get one.
		/// </summary>
		public bool Checksum
		{
			get { return checksum; }
			set { checksum = value; }
		}

		public Color ForeColor
		{
			get { return foreColor; }
			set { foreColor = value; }
		}

		/// <summary>
		/// The color the rectangle is filled with first; Empty leaves it as it is.
		/// </summary>
		public Color BackColor
		{
			get { return backColor; }
			set { backColor = value; }
		}

		#region Drawing

		/// <summary>
		/// Draws the code of a text in the rectangle, centred along its length and as high as the
		/// rectangle across it.
		/// </summary>
		public void DrawBar(Graphics g, Rectangle rc, string text)
		{
			if (codeset == BarCodeKind.None || text == null || text.Length == 0 || rc.Width <= 0 || rc.Height <= 0)
				return;

			string modules = null;
			int[] heights = null;
			try
			{
				switch (codeset)
				{
					case BarCodeKind.PostNet:
						heights = EncodePostNet(text);
						break;
					case BarCodeKind.RM4SCC:
						DrawRM4SCC(g, rc, text);
						return;
					default:
						modules = Encode(text);
						break;
				}
			}
			catch (FormatException)
			{
				OnError(EventArgs.Empty);
				return;
			}
			catch (Barcode.BarcodeException)
			{
				OnError(EventArgs.Empty);
				return;
			}

			if (!backColor.IsEmpty)
			{
				using (SolidBrush back = new SolidBrush(backColor))
					g.FillRectangle(back, rc);
			}

			if (heights != null)
			{
				// A postal bar and the space after it each take a module; a half bar stands at
				// the bottom.
				StringBuilder sb = new StringBuilder();
				for (int i = 0; i < heights.Length; i++)
					sb.Append(i == heights.Length - 1 ? "1" : "10");
				modules = sb.ToString();
			}

			bool vertical = direction == BarCodeOrientation.TopToBottom || direction == BarCodeOrientation.BottomToTop;
			bool reversed = direction == BarCodeOrientation.RightToLeft || direction == BarCodeOrientation.BottomToTop;
			int length = vertical ? rc.Height : rc.Width;
			int thickness = vertical ? rc.Width : rc.Height;
			float module = normalBarWidth > 0 ? normalBarWidth : (float)length / modules.Length;
			float start = (length - module * modules.Length) / 2f;

			using (SolidBrush brush = new SolidBrush(foreColor.IsEmpty ? Color.Black : foreColor))
			{
				int bar = 0;
				for (int i = 0; i < modules.Length; i++)
				{
					if (modules[i] != '1')
						continue;
					// Runs of bar modules are filled at once.
					int run = 1;
					while (i + run < modules.Length && modules[i + run] == '1')
						run++;
					float position = start + i * module;
					if (reversed)
						position = length - position - run * module;
					float barThickness = thickness;
					float offset = 0;
					if (heights != null)
					{
						barThickness = heights[bar] == 2 ? thickness : thickness * 0.4f;
						offset = thickness - barThickness;
					}
					RectangleF r = vertical
						? new RectangleF(rc.Left + offset, rc.Top + position, barThickness, run * module)
						: new RectangleF(rc.Left + position, rc.Top + offset, run * module, barThickness);
					g.FillRectangle(brush, r);
					i += run - 1;
					bar++;
				}
			}
		}

		/// <summary>
		/// The four-state Royal Mail code is drawn by PatternBarCode of the Barcode folder, on a
		/// bitmap of its own size that is then stretched over the rectangle.
		/// </summary>
		private void DrawRM4SCC(Graphics g, Rectangle rc, string text)
		{
			Barcode.PatternBarCode code = new Barcode.PatternBarCode();
			code.Data = Encoding.ASCII.GetBytes(text.ToUpperInvariant());
			code.HideText = true;
			code.DpiX = 96;
			code.DpiY = 96;
			code.ModuleWidth = -1;
			code.OriginX = -1;
			code.OriginY = -1;
			code.ScalePercent = 100;
			code.SymbolSize = new Size(-1, -1);
			code.ForeColor = foreColor.IsEmpty ? Color.Black : foreColor;
			code.BackColor = backColor;
			code.Rotation = Base.Rotation.Angle0;
			Size size;
			try
			{
				size = code.AdjustLayout();
			}
			catch (Barcode.BarcodeException)
			{
				OnError(EventArgs.Empty);
				return;
			}
			using (Bitmap bitmap = new Bitmap(Math.Max(size.Width, 1), Math.Max(size.Height, 1)))
			{
				using (Graphics bg = Graphics.FromImage(bitmap))
					code.RenderTo(bg);
				switch (direction)
				{
					case BarCodeOrientation.RightToLeft:
						bitmap.RotateFlip(RotateFlipType.Rotate180FlipNone);
						break;
					case BarCodeOrientation.TopToBottom:
						bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone);
						break;
					case BarCodeOrientation.BottomToTop:
						bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone);
						break;
				}
				g.DrawImage(bitmap, rc);
			}
		}

		private void OnError(EventArgs e)
		{
			if (Error != null)
				Error(this, e);
		}

		#endregion

		#region Encoding

		/// <summary>
		/// The modules of a text in the linear symbology set; FormatException when the text has
		/// a character or a length the symbology does not take.
		/// </summary>
		internal string Encode(string text)
		{
			switch (codeset)
			{
				case BarCodeKind.Ansi39:
				case BarCodeKind.Code39:
					return EncodeCode39(text, false);
				case BarCodeKind.Ansi39x:
				case BarCodeKind.Code39x:
					return EncodeCode39(text, true);
				case BarCodeKind.Code93:
					return EncodeCode93(text, false);
				case BarCodeKind.Code93x:
					return EncodeCode93(text, true);
				case BarCodeKind.Code128A:
					return EncodeCode128(text, 'A', false);
				case BarCodeKind.Code128B:
					return EncodeCode128(text, 'B', false);
				case BarCodeKind.Code128C:
					return EncodeCode128(text, 'C', false);
				case BarCodeKind.Code128auto:
					return EncodeCode128(text, '\0', false);
				case BarCodeKind.UCCEAN128:
					return EncodeCode128(text, '\0', true);
				case BarCodeKind.Code2of5:
					return EncodeIndustrial2of5(text);
				case BarCodeKind.Code2of5intlv:
					return EncodeInterleaved2of5(text);
				case BarCodeKind.Code2of5mat:
					return EncodeMatrix2of5(text);
				case BarCodeKind.MSI:
					return EncodeMSI(text);
				case BarCodeKind.Codabar:
					return EncodeCodabar(text);
				case BarCodeKind.EAN8:
					return EncodeEAN8(text);
				case BarCodeKind.EAN13:
					return EncodeEAN13(text);
				case BarCodeKind.UpcA:
					return EncodeUpcA(text);
				case BarCodeKind.UpcE0:
					return EncodeUpcE(text, 0);
				case BarCodeKind.UpcE1:
					return EncodeUpcE(text, 1);
			}
			throw new FormatException();
		}

		/// <summary>
		/// Turns bar and space widths, starting with a bar, into modules.
		/// </summary>
		private static void AppendWidths(StringBuilder sb, string widths, bool startWithBar)
		{
			bool bar = startWithBar;
			foreach (char w in widths)
			{
				sb.Append(bar ? '1' : '0', w - '0');
				bar = !bar;
			}
		}

		/// <summary>
		/// Turns narrow (0) and wide (1) elements, starting with a bar, into modules, a wide one
		/// three modules.
		/// </summary>
		private static void AppendNarrowWide(StringBuilder sb, string elements, bool startWithBar)
		{
			bool bar = startWithBar;
			foreach (char e in elements)
			{
				sb.Append(bar ? '1' : '0', e == '1' ? 3 : 1);
				bar = !bar;
			}
		}

		private static void RequireDigits(string text)
		{
			foreach (char c in text)
			{
				if (c < '0' || c > '9')
					throw new FormatException();
			}
		}

		#region Code 39

		private const string Code39Chars = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%*";

		/// <summary>
		/// Nine elements a character, three of them wide; '*' is the start and stop.
		/// </summary>
		private static readonly string[] Code39Patterns =
		{
			"000110100", "100100001", "001100001", "101100000", "000110001", "100110000", "001110000", "000100101",
			"100100100", "001100100", "100001001", "001001001", "101001000", "000011001", "100011000", "001011000",
			"000001101", "100001100", "001001100", "000011100", "100000011", "001000011", "101000010", "000010011",
			"100010010", "001010010", "000000111", "100000110", "001000110", "000010110", "110000001", "011000001",
			"111000000", "010010001", "110010000", "011010000", "010000101", "110000100", "011000100", "010101000",
			"010100010", "010001010", "000101010", "010010100"
		};

		/// <summary>
		/// The full-ASCII pairs of extended Code 39, for the characters 0 to 127.
		/// </summary>
		private static string ExtendedPair(char c)
		{
			if (c == 0)
				return "%U";
			if (c <= 26)
				return "$" + (char)('A' + c - 1);
			if (c < 32)
				return "%" + (char)('A' + c - 27);
			if (c >= 'a' && c <= 'z')
				return "+" + char.ToUpperInvariant(c);
			return null;
		}

		private static string ExpandCode39(string text)
		{
			StringBuilder sb = new StringBuilder();
			foreach (char c in text)
			{
				if (c > 127)
					throw new FormatException();
				if (Code39Chars.IndexOf(c) >= 0 && c != '*' && c != '$' && c != '/' && c != '+' && c != '%')
				{
					sb.Append(c);
					continue;
				}
				string pair = ExtendedPair(c);
				if (pair == null)
				{
					switch (c)
					{
						case '!': pair = "/A"; break;
						case '"': pair = "/B"; break;
						case '#': pair = "/C"; break;
						case '$': pair = "/D"; break;
						case '%': pair = "/E"; break;
						case '&': pair = "/F"; break;
						case '\'': pair = "/G"; break;
						case '(': pair = "/H"; break;
						case ')': pair = "/I"; break;
						case '*': pair = "/J"; break;
						case '+': pair = "/K"; break;
						case ',': pair = "/L"; break;
						case '/': pair = "/O"; break;
						case ':': pair = "/Z"; break;
						case ';': pair = "%F"; break;
						case '<': pair = "%G"; break;
						case '=': pair = "%H"; break;
						case '>': pair = "%I"; break;
						case '?': pair = "%J"; break;
						case '@': pair = "%V"; break;
						case '[': pair = "%K"; break;
						case '\\': pair = "%L"; break;
						case ']': pair = "%M"; break;
						case '^': pair = "%N"; break;
						case '_': pair = "%O"; break;
						case '`': pair = "%W"; break;
						case '{': pair = "%P"; break;
						case '|': pair = "%Q"; break;
						case '}': pair = "%R"; break;
						case '~': pair = "%S"; break;
						case (char)127: pair = "%T"; break;
						default: throw new FormatException();
					}
				}
				sb.Append(pair);
			}
			return sb.ToString();
		}

		private string EncodeCode39(string text, bool extended)
		{
			string data = extended ? ExpandCode39(text) : text.ToUpperInvariant();
			int sum = 0;
			foreach (char c in data)
			{
				int value = Code39Chars.IndexOf(c);
				if (value < 0 || c == '*')
					throw new FormatException();
				sum += value;
			}
			if (checksum)
				data += Code39Chars[sum % 43];

			StringBuilder sb = new StringBuilder();
			foreach (char c in "*" + data + "*")
			{
				AppendNarrowWide(sb, Code39Patterns[Code39Chars.IndexOf(c)], true);
				sb.Append('0');
			}
			sb.Length--;
			return sb.ToString();
		}

		#endregion

		#region Code 93

		private const string Code93Chars = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%";

		/// <summary>
		/// Nine modules a character; 43 to 46 are the shift characters ($) (%) (/) (+), 47 the
		/// start and stop.
		/// </summary>
		private static readonly string[] Code93Patterns =
		{
			"100010100", "101001000", "101000100", "101000010", "100101000", "100100100", "100100010", "101010000",
			"100010010", "100001010", "110101000", "110100100", "110100010", "110010100", "110010010", "110001010",
			"101101000", "101100100", "101100010", "100110100", "100011010", "101011000", "101001100", "101000110",
			"100101100", "100010110", "110110100", "110110010", "110101100", "110100110", "110010110", "110011010",
			"101101100", "101100110", "100110110", "100111010", "100101110", "111010100", "111010010", "111001010",
			"101101110", "101110110", "110101110", "100100110", "111011010", "111010110", "100110010", "101011110"
		};

		/// <summary>
		/// The values weighted 1, 2, ... up to the limit and again from 1, from the right,
		/// modulo 47.
		/// </summary>
		private static int Code93Check(ArrayList values, int weightLimit)
		{
			int sum = 0;
			int weight = 1;
			for (int i = values.Count - 1; i >= 0; i--)
			{
				sum += (int)values[i] * weight;
				weight = (weight == weightLimit) ? 1 : weight + 1;
			}
			return sum % 47;
		}

		private string EncodeCode93(string text, bool extended)
		{
			ArrayList values = new ArrayList();
			foreach (char c in text)
			{
				int value = Code93Chars.IndexOf(c);
				if (value >= 0 && (!extended || (c != '$' && c != '%' && c != '/' && c != '+')))
				{
					values.Add(value);
					continue;
				}
				if (!extended || c > 127)
					throw new FormatException();
				// Full ASCII through the shift characters, as extended Code 39 does with its
				// pairs.
				string pair = ExpandCode39(c.ToString());
				int shift = pair[0] == '$' ? 43 : pair[0] == '%' ? 44 : pair[0] == '/' ? 45 : 46;
				values.Add(shift);
				values.Add(Code93Chars.IndexOf(pair[1]));
			}
			// The two check characters C and K are always added.
			values.Add(Code93Check(values, 20));
			values.Add(Code93Check(values, 15));

			StringBuilder sb = new StringBuilder(Code93Patterns[47]);
			foreach (int value in values)
				sb.Append(Code93Patterns[value]);
			sb.Append(Code93Patterns[47]);
			sb.Append('1');
			return sb.ToString();
		}

		#endregion

		#region Code 128

		/// <summary>
		/// Bar and space widths of the symbols 0 to 105, then the stop.
		/// </summary>
		private static readonly string[] Code128Patterns =
		{
			"212222", "222122", "222221", "121223", "121322", "131222", "122213", "122312", "132212", "221213",
			"221312", "231212", "112232", "122132", "122231", "113222", "123122", "123221", "223211", "221132",
			"221231", "213212", "223112", "312131", "311222", "321122", "321221", "312212", "322112", "322211",
			"212123", "212321", "232121", "111323", "131123", "131321", "112313", "132113", "132311", "211313",
			"231113", "231311", "112133", "112331", "132131", "113123", "113321", "133121", "313121", "211331",
			"231131", "213113", "213311", "213131", "311123", "311321", "331121", "312113", "312311", "332111",
			"314111", "221411", "431111", "111224", "111422", "121124", "121421", "141122", "141221", "112214",
			"112412", "122114", "122411", "142112", "142211", "241211", "221114", "413111", "241112", "134111",
			"111242", "121142", "121241", "114212", "124112", "124211", "411212", "421112", "421211", "212141",
			"214121", "412121", "111143", "111341", "131141", "114113", "114311", "411113", "411311", "113141",
			"114131", "311141", "411131", "211412", "211214", "211232", "2331112"
		};

		private const int StartA = 103, StartB = 104, StartC = 105, CodeA = 101, CodeB = 100, CodeC = 99, Fnc1 = 102, Stop = 106;

		private static int DigitRun(string text, int from)
		{
			int i = from;
			while (i < text.Length && text[i] >= '0' && text[i] <= '9')
				i++;
			return i - from;
		}

		private static int ValueInSet(char c, char set)
		{
			if (set == 'A')
			{
				if (c < 32)
					return c + 64;
				if (c < 96)
					return c - 32;
				return -1;
			}
			return (c >= 32 && c < 128) ? c - 32 : -1;
		}

		/// <summary>
		/// Code 128 in a fixed code set, or (set '\0') switching between the sets: C for runs of
		/// four or more digits, A for control characters, B otherwise. UCC/EAN-128 puts FNC1
		/// after the start. The check symbol is always added.
		/// </summary>
		private string EncodeCode128(string text, char fixedSet, bool ean)
		{
			ArrayList values = new ArrayList();
			char set;
			if (fixedSet == 'C')
			{
				if (text.Length % 2 != 0)
					throw new FormatException();
				RequireDigits(text);
				values.Add(StartC);
				for (int i = 0; i < text.Length; i += 2)
					values.Add((text[i] - '0') * 10 + (text[i + 1] - '0'));
			}
			else
			{
				int i = 0;
				if (fixedSet != '\0')
					set = fixedSet;
				else if (DigitRun(text, 0) >= 4 || (DigitRun(text, 0) == text.Length && text.Length >= 2))
					set = 'C';
				else
					set = (text.Length > 0 && text[0] < 32) ? 'A' : 'B';
				values.Add(set == 'A' ? StartA : set == 'B' ? StartB : StartC);
				if (ean)
					values.Add(Fnc1);
				while (i < text.Length)
				{
					if (fixedSet == '\0')
					{
						int run = DigitRun(text, i);
						if (set != 'C' && run >= 4)
						{
							// An odd run leaves its first digit in the current set.
							if (run % 2 != 0)
							{
								values.Add(ValueInSet(text[i], set));
								i++;
							}
							values.Add(CodeC);
							set = 'C';
						}
						else if (set == 'C' && run < 2)
						{
							set = (text[i] < 32) ? 'A' : 'B';
							values.Add(set == 'A' ? CodeA : CodeB);
						}
						else if (set != 'C' && ValueInSet(text[i], set) < 0)
						{
							set = (set == 'A') ? 'B' : 'A';
							values.Add(set == 'A' ? CodeA : CodeB);
						}
					}
					if (set == 'C')
					{
						if (DigitRun(text, i) < 2)
							throw new FormatException();
						values.Add((text[i] - '0') * 10 + (text[i + 1] - '0'));
						i += 2;
					}
					else
					{
						int value = ValueInSet(text[i], set);
						if (value < 0)
							throw new FormatException();
						values.Add(value);
						i++;
					}
				}
			}

			int sum = (int)values[0];
			for (int i = 1; i < values.Count; i++)
				sum += (int)values[i] * i;
			values.Add(sum % 103);
			values.Add(Stop);

			StringBuilder sb = new StringBuilder();
			foreach (int value in values)
				AppendWidths(sb, Code128Patterns[value], true);
			return sb.ToString();
		}

		#endregion

		#region 2 of 5, MSI, Codabar

		/// <summary>
		/// Narrow (0) and wide (1) elements of the digits 0 to 9, two of five wide.
		/// </summary>
		private static readonly string[] TwoOfFive =
		{
			"00110", "10001", "01001", "11000", "00101", "10100", "01100", "00011", "10010", "01010"
		};

		/// <summary>
		/// The mod 10 check digit of the 2 of 5 codes, EAN and UPC: the digits from the right
		/// weighted 3, 1, 3, ...
		/// </summary>
		private static char Mod10Weighted(string digits)
		{
			int sum = 0;
			for (int i = 0; i < digits.Length; i++)
			{
				int d = digits[digits.Length - 1 - i] - '0';
				sum += (i % 2 == 0) ? d * 3 : d;
			}
			return (char)('0' + (10 - sum % 10) % 10);
		}

		/// <summary>
		/// Industrial 2 of 5: the digits in the bars, each bar followed by a narrow space.
		/// </summary>
		private string EncodeIndustrial2of5(string text)
		{
			RequireDigits(text);
			if (checksum)
				text += Mod10Weighted(text);
			StringBuilder sb = new StringBuilder();
			AppendNarrowWide(sb, "10100", true);
			foreach (char c in text)
			{
				foreach (char e in TwoOfFive[c - '0'])
				{
					sb.Append('0');
					sb.Append('1', e == '1' ? 3 : 1);
				}
			}
			sb.Append('0');
			AppendNarrowWide(sb, "10001", true);
			return sb.ToString();
		}

		/// <summary>
		/// Interleaved 2 of 5: pairs of digits, the first in the bars and the second in the
		/// spaces; an odd count gets a leading zero.
		/// </summary>
		private string EncodeInterleaved2of5(string text)
		{
			RequireDigits(text);
			if (checksum)
			{
				if (text.Length % 2 == 0)
					text = "0" + text;
				text += Mod10Weighted(text);
			}
			else if (text.Length % 2 != 0)
			{
				text = "0" + text;
			}
			StringBuilder sb = new StringBuilder("1010");
			for (int i = 0; i < text.Length; i += 2)
			{
				string bars = TwoOfFive[text[i] - '0'];
				string spaces = TwoOfFive[text[i + 1] - '0'];
				for (int j = 0; j < 5; j++)
				{
					sb.Append('1', bars[j] == '1' ? 3 : 1);
					sb.Append('0', spaces[j] == '1' ? 3 : 1);
				}
			}
			AppendNarrowWide(sb, "100", true);
			return sb.ToString();
		}

		/// <summary>
		/// Matrix 2 of 5: each digit in three bars and the two spaces between them, then a
		/// narrow space.
		/// </summary>
		private string EncodeMatrix2of5(string text)
		{
			RequireDigits(text);
			if (checksum)
				text += Mod10Weighted(text);
			StringBuilder sb = new StringBuilder();
			AppendNarrowWide(sb, "10000", true);
			sb.Append('0');
			foreach (char c in text)
			{
				AppendNarrowWide(sb, TwoOfFive[c - '0'], true);
				sb.Append('0');
			}
			AppendNarrowWide(sb, "10000", true);
			return sb.ToString();
		}

		/// <summary>
		/// MSI: four bits a digit, a one a wide bar and narrow space, a zero the other way round;
		/// the check digit is the mod 10 (Luhn) digit.
		/// </summary>
		private string EncodeMSI(string text)
		{
			RequireDigits(text);
			if (checksum)
			{
				int sum = 0;
				for (int i = 0; i < text.Length; i++)
				{
					int d = text[text.Length - 1 - i] - '0';
					if (i % 2 == 0)
					{
						d *= 2;
						if (d > 9)
							d -= 9;
					}
					sum += d;
				}
				text += (char)('0' + (10 - sum % 10) % 10);
			}
			StringBuilder sb = new StringBuilder("110");
			foreach (char c in text)
			{
				int d = c - '0';
				for (int bit = 3; bit >= 0; bit--)
					sb.Append(((d >> bit) & 1) == 1 ? "110" : "100");
			}
			sb.Append("1001");
			return sb.ToString();
		}

		private const string CodabarChars = "0123456789-$:/.+ABCD";

		/// <summary>
		/// Seven elements a character, starting with a bar; wide elements are 1.
		/// </summary>
		private static readonly string[] CodabarPatterns =
		{
			"0000011", "0000110", "0001001", "1100000", "0010010", "1000010", "0100001", "0100100", "0110000", "1001000",
			"0001100", "0011000", "1000101", "1010001", "1010100", "0010101", "0011010", "0101001", "0001011", "0001110"
		};

		/// <summary>
		/// Codabar: a text without its own start and stop (A to D) gets A and B; the check
		/// character makes the sum of the values a multiple of 16.
		/// </summary>
		private string EncodeCodabar(string text)
		{
			string data = text.ToUpperInvariant();
			bool framed = data.Length >= 2 && "ABCD".IndexOf(data[0]) >= 0 && "ABCD".IndexOf(data[data.Length - 1]) >= 0;
			string body = framed ? data.Substring(1, data.Length - 2) : data;
			foreach (char c in body)
			{
				int value = CodabarChars.IndexOf(c);
				if (value < 0 || value > 15)
					throw new FormatException();
			}
			string start = framed ? data.Substring(0, 1) : "A";
			string stop = framed ? data.Substring(data.Length - 1) : "B";
			if (checksum)
			{
				int sum = CodabarChars.IndexOf(start[0]) + CodabarChars.IndexOf(stop[0]);
				foreach (char c in body)
					sum += CodabarChars.IndexOf(c);
				body += CodabarChars[(16 - sum % 16) % 16];
			}
			StringBuilder sb = new StringBuilder();
			foreach (char c in start + body + stop)
			{
				AppendNarrowWide(sb, CodabarPatterns[CodabarChars.IndexOf(c)], true);
				sb.Append('0');
			}
			sb.Length--;
			return sb.ToString();
		}

		#endregion

		#region EAN and UPC

		private static readonly string[] LeftOdd =
		{
			"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"
		};

		private static readonly string[] LeftEven =
		{
			"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"
		};

		private static readonly string[] Right =
		{
			"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"
		};

		/// <summary>
		/// The parities (O odd, E even) of the left digits of EAN-13 by its first digit.
		/// </summary>
		private static readonly string[] Ean13Parity =
		{
			"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"
		};

		/// <summary>
		/// The digits without their check digit take it, a full number keeps it when it is
		/// right.
		/// </summary>
		private static string WithCheckDigit(string text, int length)
		{
			RequireDigits(text);
			if (text.Length == length - 1)
				return text + Mod10Weighted(text);
			if (text.Length == length && text[length - 1] == Mod10Weighted(text.Substring(0, length - 1)))
				return text;
			throw new FormatException();
		}

		private static string EncodeEanHalves(string left, string parity, string right)
		{
			StringBuilder sb = new StringBuilder("101");
			for (int i = 0; i < left.Length; i++)
				sb.Append(parity[i] == 'E' ? LeftEven[left[i] - '0'] : LeftOdd[left[i] - '0']);
			sb.Append("01010");
			foreach (char c in right)
				sb.Append(Right[c - '0']);
			sb.Append("101");
			return sb.ToString();
		}

		private string EncodeEAN13(string text)
		{
			string digits = WithCheckDigit(text, 13);
			return EncodeEanHalves(digits.Substring(1, 6), Ean13Parity[digits[0] - '0'], digits.Substring(7, 6));
		}

		private string EncodeEAN8(string text)
		{
			string digits = WithCheckDigit(text, 8);
			return EncodeEanHalves(digits.Substring(0, 4), "OOOO", digits.Substring(4, 4));
		}

		/// <summary>
		/// UPC-A is EAN-13 with a leading zero.
		/// </summary>
		private string EncodeUpcA(string text)
		{
			string digits = WithCheckDigit(text, 12);
			return EncodeEanHalves(digits.Substring(0, 6), "OOOOOO", digits.Substring(6, 6));
		}

		/// <summary>
		/// The parities of the six digits of UPC-E with number system 0, by the check digit;
		/// number system 1 swaps them.
		/// </summary>
		private static readonly string[] UpcEParity =
		{
			"EEEOOO", "EEOEOO", "EEOOEO", "EEOOOE", "EOEEOO", "EOOEEO", "EOOOEE", "EOEOEO", "EOEOOE", "EOOEOE"
		};

		/// <summary>
		/// UPC-E of six digits in number system 0 or 1; the check digit, carried in the
		/// parities, is that of the UPC-A number the six digits stand for.
		/// </summary>
		private string EncodeUpcE(string text, int numberSystem)
		{
			RequireDigits(text);
			if (text.Length != 6)
				throw new FormatException();
			string upcA;
			char last = text[5];
			if (last <= '2')
				upcA = text.Substring(0, 2) + last + "0000" + text.Substring(2, 3);
			else if (last == '3')
				upcA = text.Substring(0, 3) + "00000" + text.Substring(3, 2);
			else if (last == '4')
				upcA = text.Substring(0, 4) + "00000" + text[4];
			else
				upcA = text.Substring(0, 5) + "0000" + last;
			char check = Mod10Weighted(numberSystem.ToString() + upcA);

			string parity = UpcEParity[check - '0'];
			StringBuilder sb = new StringBuilder("101");
			for (int i = 0; i < 6; i++)
			{
				bool even = (parity[i] == 'E') ^ (numberSystem == 1);
				sb.Append(even ? LeftEven[text[i] - '0'] : LeftOdd[text[i] - '0']);
			}
			sb.Append("010101");
			return sb.ToString();
		}

		#endregion

		#region Postal

		/// <summary>
		/// Full (1) and half (0) bars of the POSTNET digits.
		/// </summary>
		private static readonly string[] PostNetPatterns =
		{
			"11000", "00011", "00101", "00110", "01001", "01010", "01100", "10001", "10010", "10100"
		};

		/// <summary>
		/// The heights of the POSTNET bars, 2 full and 1 half, framed by full bars and with the
		/// check digit that makes the sum a multiple of 10. Dashes in a ZIP code are passed over.
		/// </summary>
		private static int[] EncodePostNet(string text)
		{
			string digits = text.Replace("-", "");
			RequireDigits(digits);
			if (digits.Length == 0)
				throw new FormatException();
			int sum = 0;
			foreach (char c in digits)
				sum += c - '0';
			digits += (char)('0' + (10 - sum % 10) % 10);

			ArrayList heights = new ArrayList();
			heights.Add(2);
			foreach (char c in digits)
			{
				foreach (char b in PostNetPatterns[c - '0'])
					heights.Add(b == '1' ? 2 : 1);
			}
			heights.Add(2);
			return (int[])heights.ToArray(typeof(int));
		}

		#endregion

		#endregion
	}
}
