using System;
using System.Drawing;
using DataDynamics.SharpUI.Input;

namespace Barcode {
	internal partial class Pdf417Encoder : BarcodeRenderer
	{
		private const Int32 MinRows = 3; // minimum number of rows
		private const Int32 MaxRows = 90; // maximum number of rows
		private const Int32 MinColumns = 1; // minimum number of data columns
		private const Int32 MaxColumns = 30; // maximum number of data columns
		private const Int32 MinErrorLevel = 0; // minimum error correction level
		private const Int32 MaxErrorLevel = 8; // maximum error correction level
		private const short TextLatch = 0x384; // latch to text mode
		private const short ByteLatch = 0x385; // latch to byte mode
		private const short NumericLatch = 0x386; // latch to numeric mode
		private const short ByteLatch6 = 0x39c; // latch to byte mode, length a multiple of 6
		private const short ByteShift = 0x391; // shift to byte mode for one character
		private const short PadCodeword = 0x384; // padding codeword
		private const Int32 CodewordLimit = 929; // number of codeword values
		private const Int32 NumericGroupDigits = 44; // digits per numeric group
		private const Int32 NumericGroupCodewords = 15; // codewords per numeric group

		// Character attribute flags
		private const Byte AttrAlpha = 0x1;
		private const Byte AttrLower = 0x2;
		private const Byte AttrMixed = 0x4;
		private const Byte AttrPunctuation = 0x8;
		private const Byte AttrDigit = 0x10;

		// Bar and space patterns of the codewords for each cluster
		private static UInt32[][] ClusterPatterns;
		// Error correction coefficients for each level
		private static Int16[][] CorrectionFactors;
		private static System.String[] TextTables;
		// Attribute flags of each character
		private static Byte[] CharacterAttributes;

		public Int32 Rows = -1; // Number of rows
		public Int32 Columns = -1; // Number of data columns
		public Int32 ErrorLevel = -1; // Error correction level
		public Options.ExtendedOptions.PatternStyle Style;
		private Int16[] codewords; // Codewords of the symbol
		private Byte subMode;
		private Int32 rowHeight; // Height of one row

		/// <summary>
		/// Calculates the codeword of the row indicator.
		/// </summary>
		/// <param name="rowCnt">Number of Row</param>
		/// <param name="flgRight">Is	it right side ? </param>
		/// <returns>Row indicator codeword</returns>
		private Int32 GetRowIndicator(Int32 rowCnt, System.Boolean flgRight)
		{
			// Row indicators: each group of three rows adds 30, and the row number mod 3 (shifted
			// by 2 on the right side) picks rows, the error level with rows, or columns. With
			// Rows=10 and row 0 on the left, the value is 0 + (9/3) = 3.
			Int32 y = rowCnt/3*30;
			switch ((rowCnt + ((flgRight) ? 2: 0))%3)
			{
				case 0:
					return y+((Rows-1)/3);
				case 1:
					return y+ErrorLevel*3+((Rows-1)%3);
				case 2:
					return y+Columns-1;
				default:
					// No Operation Performed
					break;

			}
			return 0;
		}

		/// <summary>
		/// Converts a number to base 900 and registers the digits as codewords.
		/// </summary>
		/// <param name="num">Number to convert</param>
		/// <param name="posCode">Position of the first codeword</param>
		/// <returns>Number of codewords</returns>
		private Int32 AppendBase900(DataDynamics.SharpUI.Input.BigNumber num, Int32 posCode)
		{
			Int32 j = 0;
			// Numeric groups become 15 codewords, and six bytes fit in 5; fifteen slots are enough
			// for both.
			Int16[] code = new Int16[15];
			// Division by 900
			for (; BigNumber.GreaterLong(num, 0); num = BigNumber.DivideLong(num, 900))
			{
				// The base-900 digits come out lowest first and are written back in reverse so the
				// most significant one comes first. A value of 0 gives no codewords.
				code[j++] = (System.Int16)BigNumber.ToLong(BigNumber.RemainderLong(num, 900));
			}
			// Codeword registration
			for (Int32 i = j-1; i >= 0; i--)
			{
				codewords[posCode++] = code[i];
			}
			return j;
		}

		/// <summary>
		/// Numeric compaction of the digits from a position.
		/// The codewords are also registered when a position is given.
		/// </summary>
		/// <param name="posSymbol">Position of the first character</param>
		/// <param name="posCode">Position of the first codeword, or -1</param>
		/// <param name="mode">current mode</param>
		/// <param name="len">output length</param>
		/// <returns>Number of codewords</returns>
		private Int32 EncodeNumeric(Int32 posSymbol, Int32 posCode, System.Int16 mode, ref Int32 len)
		{
			System.String textD = ""; // Character number string
			// len first holds the start position, and after the scan it becomes the number of
			// consecutive ASCII digits.
			len = posSymbol;
			for (; posSymbol < ByteData.Length && (0x30 <= ByteData[posSymbol] && ByteData[posSymbol] <= 0x39); posSymbol++)
			{
				textD += (System.Char)(ByteData[posSymbol]);
			}
			len = posSymbol-len;
			if (posCode != -1)
			{
				// Mode transfer
				if (mode != NumericLatch)
					codewords[posCode++] = NumericLatch;
				// Storing it in codewords
				for (; textD.Length >= NumericGroupDigits; )
				{
					// A leading '1' is added to each group before conversion so that leading zeros
					// in the digits are not lost.
					posCode += AppendBase900(BigNumber.FromString("\x0031" + textD.Substring(0, NumericGroupDigits)), posCode);
					textD = textD.Substring(NumericGroupDigits);
				}
				if (textD.Length != 0)
				{
					posCode += AppendBase900(BigNumber.FromString("\x0031" + textD), posCode);
				}
			}
			Int32 r = len%(NumericGroupDigits);
			// This is the estimate: 15 codewords for each full 44-digit group, plus r/3 + 1 for
			// the rest, plus 1 latch unless the mode is already numeric. For 50 digits from text
			// mode, 15 + 2 + 1 + 1 = 19.
			return (len/(NumericGroupDigits))*(NumericGroupCodewords) + (r/(3)) + (((r == 0)?0: 1)) + ((((mode == NumericLatch))?0: 1));
		}

		/// <summary>
		/// Measures the numeric compaction of the digits from a position.
		/// </summary>
		/// <param name="posSymbol">Position of the first character</param>
		/// <param name="mode">current mode</param>
		/// <param name="len">output length</param>
		/// <returns>Number of codewords</returns>
		private Int32 MeasureNumeric(Int32 posSymbol, System.Int16 mode, ref Int32 len)
		{
			return EncodeNumeric(posSymbol, -1, mode, ref len);
		}

		/// <summary>
		/// Mode transition code to the following mode is outputted from the present mode.
		/// </summary>
		/// <param name="curMode">Present mode</param>
		/// <param name="newMode">The following mode</param>
		/// <returns>Mode transition code</returns>
		private System.Byte GetLatchCode(System.Byte curMode, System.Byte newMode)
		{
			// Modes are the submode flag bits (alpha, lower, mixed, punctuation); the return value
			// is the text value of the latch, and 0 means there is no direct latch.
			switch (curMode)
			{
				case 0x0001:
					switch (newMode)
					{
						case 0x0002:
							return 0x1b;
						case 0x0004:
							return 0x1c;
						default:
							break;

					}
					break;
				case 0x0002:
					switch (newMode)
					{
						case 0x0004:
							return 0x1c;
						default:
							break;

					}
					break;
				case 0x0004:
					switch (newMode)
					{
						case 0x0008:
							return 0x19;
						case 0x0002:
							return 0x1b;
						case 0x0001:
							return 0x1c;
						default:
							break;

					}
					break;
				case 0x0008:
					switch (newMode)
					{
						case 0x0001:
							return 0x1d;
						default:
							break;

					}
					break;
				default:
					break;

			}
			return 0;
		}

		/// <summary>
		/// Shift code for one character of the following mode is outputted from the present mode.
		/// </summary>
		/// <param name="curMode">Present mode</param>
		/// <param name="newMode">The following mode</param>
		/// <returns>Mode shift code</returns>
		private System.Byte GetShiftCode(System.Byte curMode, System.Byte newMode)
		{
			// Shifts are one-character switches; 0 means there is no shift for this pair.
			switch (curMode)
			{
				case 0x0001:
					switch (newMode)
					{
						case 0x0008:
							return 0x1d;
						default:
							break;

					}
					break;
				case 0x0002:
					switch (newMode)
					{
						case 0x0001:
							return 0x1b;
						case 0x0008:
							return 0x1d;
						default:
							break;

					}
					break;
				case 0x0004:
					switch (newMode)
					{
						case 0x0008:
							return 0x1d;
						default:
							break;

					}
					break;
				default:
					break;

			}
			return 0;
		}

		/// <summary>
		/// Measures the text compaction of the characters from a position.
		/// </summary>
		/// <param name="posSymbol">Position of the first character</param>
		/// <param name="mode">Present mode</param>
		/// <param name="len">output length</param>
		/// <returns>Number of codewords</returns>
		private Int32 MeasureText(Int32 posSymbol, System.Int16 mode, ref Int32 len)
		{
			return EncodeText(posSymbol, -1, mode, ref len);
		}

		/// <summary>
		/// Byte compaction of the characters from a position.
		/// The codewords are also registered when a position is given.
		/// </summary>
		/// <param name="posSymbol">Position of the first character</param>
		/// <param name="posCode">Position of the first codeword, or -1</param>
		/// <param name="mode">Present mode</param>
		/// <param name="newMode">The following mode</param>
		/// <param name="len">output length</param>
		/// <returns>Number of codewords</returns>
		private Int32 EncodeBytes(Int32 posSymbol, Int32 posCode, System.Int16 mode, ref System.Int16 newMode, ref Int32 len)
		{
			// This only decides whether a byte latch codeword is counted for the first stretch; it
			// is set to 0x42 after the first pass.
			Int32 mode_lenD = mode;
			len = 0;
			while (posSymbol < ByteData.Length)
			{
				Int32 beginPos = posSymbol;
				// Runs of bytes with no text attribute must be byte compacted; the text that
				// follows is absorbed too when byte mode costs less than switching to text.
				for (; posSymbol < ByteData.Length && CharacterAttributes[ByteData[posSymbol]] == 0; posSymbol++)
					continue;
				Int32 lenD = posSymbol-beginPos;
				Int32 lenCode = 0;
				Int32 lenCodeAll = MeasureText(posSymbol, mode, ref lenCode);
				Int32 allBytesCost = lenD + lenCode;
				// Six bytes pack into five codewords and the leftover bytes take one codeword
				// each; 13 bytes give 2*5 + 1 = 11.
				allBytesCost = allBytesCost/(6)*5 + (allBytesCost%(6));
				if (mode_lenD != ByteLatch)
					allBytesCost++;
				Int32 switchCost = lenD;
				// A single byte in text mode can use a one-character shift, which costs 2
				// codewords, before text resumes.
				if (lenD == 1 && mode == TextLatch)
				{
					switchCost = 2 + lenCodeAll;
				}
				else
				{
					// 9999 makes sure the loop stops when no text follows.
					switchCost = switchCost/(6)*5 + (switchCost%(6)) + ((lenCode == 0)?9999: lenCodeAll + 1);
				}
				len = len + lenD;
				if (switchCost < allBytesCost || lenCode == 0)
					break;
				else {
					len = len + lenCode;
				}
				posSymbol += lenCode;
				mode_lenD = 0x0042;
			}
			Int32 lenResult = len/(6)*5 + (len%(6));
			// A single byte from text mode is written with the byte shift, and the mode stays
			// text.
			if (len == 1 && mode == TextLatch)
			{
				newMode = mode;
				if (posCode != -1)
					codewords[posCode++] = ByteShift;
				lenResult++;
			}
			else if (mode != ByteLatch)
			{
				if (posCode != -1)
					codewords[posCode++] = (newMode = ((len%(6) == 0)?ByteLatch6: ByteLatch));
				lenResult++;
			}
			// Addition processing
			if (posCode != -1)
			{
				// posSymbol went forward only past the absorbed text, so the run start is rebuilt
				// from len.
				posSymbol -= len;
				Int32 pos = 0;
				for (; len-pos >= 6; )
				{
					BigNumber num = BigNumber.FromLong(0);
					for (Int32 j = 0; j < 6; j++)
					{
						// Six bytes are read as one base-256 number, at most 2^48, and written as
						// 5 base-900 digits.
						num = BigNumber.AddLong(BigNumber.MultiplyLong(num, 0x100), ByteData[posSymbol + pos]);
						pos++;
					}
					Int32 n = AppendBase900(num, posCode);
					Array.Copy(codewords, posCode, codewords, posCode + 5 - n, n);
					Array.Clear(codewords, posCode, 5 - n);
					posCode += 5;
				}
				for (; pos < len; pos++)
				{
					codewords[posCode++] = (System.Int16)ByteData[posSymbol + pos];
				}
			}
			return lenResult;
		}

		/// <summary>
		/// Measures the byte compaction of the characters from a position.
		/// </summary>
		/// <param name="posSymbol">Position of the first character</param>
		/// <param name="mode">Present mode</param>
		/// <param name="len">output length</param>
		/// <returns>Number of codewords</returns>
		private Int32 MeasureBytes(Int32 posSymbol, System.Int16 mode, ref Int32 len)
		{
			System.Int16 ignoredMode = 0;
			return EncodeBytes(posSymbol, -1, mode, ref ignoredMode, ref len);
		}

		/// <summary>
		/// Calculates the error correction codewords and adds them after the data codewords.
		/// </summary>
		/// <param name="dataLength">Number of data codewords</param>
		/// <param name="level">Error correction level</param>
		/// <returns>Number of error correction codewords</returns>
		private Int32 AppendErrorCorrection(Int32 dataLength, Int32 level)
		{
			Int32 j, k;
			System.UInt32[] correction = new System.UInt32[800];
			System.UInt32[] rest = new System.UInt32[800];
			// Level L uses 2^(L+1) correction codewords: level 0 gives 2 and level 8 gives 512.
			System.Int32 correctionNum = (Int32)System.Math.Pow(2, level + 1);
			// Fetching of correction coefficients
			for (j = 0; j < correctionNum; j++)
				correction[j] = (System.UInt32)CorrectionFactors[level][j];
			for (j = 0; j < correctionNum; j++)
				rest[j] = 0;
			System.UInt32 leadingTerm, negatedTerm;
			for (j = 0; j < dataLength; j++)
			{
				// Polynomial division mod 929: rest holds the remainder as it is built, with the
				// highest term at index correctionNum-1.
				leadingTerm = (System.UInt32)((rest[correctionNum-1] + codewords[j])%CodewordLimit);
				for (k = correctionNum-1; k > 0; k--)
				{
					negatedTerm = (correction[correctionNum-1-k] * leadingTerm)%CodewordLimit;
					negatedTerm = (CodewordLimit-negatedTerm)%CodewordLimit;
					rest[k] = (rest[k-1] + negatedTerm)%CodewordLimit;
				}
				negatedTerm = (correction[correctionNum-1] * leadingTerm)%CodewordLimit;
				negatedTerm = (CodewordLimit-negatedTerm)%CodewordLimit;
				rest[0] = negatedTerm;
			}
			// The remainder is negated mod 929 and written highest term first after the data.
			for (j = 0; j < correctionNum; j++)
				rest[j] = (CodewordLimit-rest[j])%CodewordLimit;
			Int32 posInputD = dataLength;
			for (j = 0; j < correctionNum; j++)
			{
				codewords[posInputD++] = (System.Int16)rest[correctionNum-1-j];
			}
			return correctionNum;
		}

		protected override void OnCodeConv()
		{
			base.OnCodeConv();
			// 929 is the most codewords a symbol can hold; adding the input length gives room for
			// worst-case padding.
			codewords = new Int16[929 + ByteData.Length];
			// Start in text mode; the first codeword holds the length
			Int16 mode = TextLatch;
			Int32 posInput = 0;
			// Slot 0 is kept for the length codeword, which is filled in at the end.
			Int32 posCode = posInput + 1;
			for (; posInput < ByteData.Length; )
			{
				// The attribute of the character at the current position
				Byte attr = CharacterAttributes[ByteData[posInput]];
				// Characters covered by the chosen mode
				Int32 lenPre = 0;
				Int32 lenPost = 0;
				// Codewords of a mode
				Int32 lenLast = 0;
				// Codewords of the chosen mode
				Int32 newLast = 999999;
				// Chosen mode
				Int16 newMode = 0;
				// Text compaction
				if ((attr & 0x0F) != 0)
				{
					lenLast = MeasureText(posInput, mode, ref lenPre);
					if (lenPre != 0 && lenLast < newLast)
					{
						newMode = TextLatch;
						newLast = lenLast;
						lenPost = lenPre;
					}
				}
				// Numeric compaction
				if ((attr & AttrDigit) != 0)
				{
					lenLast = MeasureNumeric(posInput, mode, ref lenPre);
					// Numeric mode wins only if it is shorter and covers at least as many
					// characters as text mode.
					if (lenPre != 0 && lenLast < newLast && lenPre >= lenPost)
					{
						newMode = NumericLatch;
						newLast = lenLast;
						lenPost = lenPre;
					}
				}
				// Byte compaction
				lenLast = MeasureBytes(posInput, mode, ref lenPre);
				if (lenPre != 0)
				{
					Int32 lenCurPost = lenPost + lenPre;
					// This is the cost of taking the whole span as bytes against the chosen mode's
					// cost plus the bytes afterwards.
					lenCurPost = lenCurPost/6*5 + (lenCurPost%6) + ((mode != 0x0042)?1: 0);
					Int32 lenCurNew = newLast + lenLast;
					if (lenCurPost < lenCurNew)
					{
						newMode = ByteLatch;
						newLast = lenLast;
						lenPost = lenPre;
					}
				}
				switch (newMode)
				{
					case TextLatch:
						lenLast = EncodeText(posInput, posCode, mode, ref lenPre);
						break;
					case NumericLatch:
						lenLast = EncodeNumeric(posInput, posCode, mode, ref lenPre);
						break;
					case ByteLatch:
						// EncodeBytes can set newMode to the six-multiple latch or leave text mode
						// after a shift, and the next pass sees that mode.
						lenLast = EncodeBytes(posInput, posCode, mode, ref newMode, ref lenPre);
						break;
					default:
						throw new BarcodeException(BarcodeException.BarcodeErrorCode.InternalError);
				}
				mode = newMode;
				posInput += lenPost;
				posCode += newLast;
			}
			// Error Correction Level Select
			if (ErrorLevel == -1)
			{
				// Automatic level: up to 40 data codewords give level 2, up to 160 level 3, up to
				// 320 level 4, and anything more level 5.
				if (posCode <= 40)
					ErrorLevel = 2;
				else if (posCode <= 160)
					ErrorLevel = 3;
				else if (posCode <= 320)
					ErrorLevel = 4;
				else
					ErrorLevel = 5;
			}
			// The number of error correction codewords
			Int32 posCodeRemain = (Int32)System.Math.Pow(2, ErrorLevel + 1);
			Int32 posCodeA = posCode + posCodeRemain;
			// Check of Overflow
			if (929 < posCodeA)
				throw new BarcodeException(BarcodeException.BarcodeErrorCode.Overflow);
			if (Columns == -1 && Rows == -1)
			{
				// About ten codewords per row to start with, held between 1 and 10 columns, then
				// the rows needed; 95 codewords give 9 columns and 11 rows.
				Columns = posCodeA / 10;
				if (Columns < 1)
				{
					Columns = 1;
				}
				if (Columns > 10)
				{
					Columns = 10;
				}
				Rows = posCodeA / Columns + (((posCodeA % Columns == 0) ? 0 : 1));
				if (Rows > 90)
				{
					Rows = 90;
					// When capped at 90 rows, the columns are worked out again; the loop gives up
					// once 30 columns cannot stay within 929 cells.
					for (; ; )
					{
						Columns = posCodeA / Rows + (((posCodeA % Rows == 0) ? 0 : 1));
						if (Columns*Rows <= 929)
						{
							break;
						}
						if (Columns > 30)
						{
							throw new BarcodeException(BarcodeException.BarcodeErrorCode.Overflow);
						}
						else
						{
							Rows --;
						}
					}
				}
			}
			if (Columns == -1)
			{
				Columns = posCodeA / Rows + (((posCodeA % Rows == 0) ? 0 : 1));
				if (Columns < 1)
				{
					Columns = 1;
				}
				else if (Columns > 30)
				{
					Columns = 30;
				}
			}
			// Padding up to a whole row
			while ((posCode + posCodeRemain)%Columns != 0)
			{
				codewords[posCode++] = PadCodeword;
			}
			posCodeA = posCode + posCodeRemain;
			if (Rows == (-1))
			{
				// Number of rows required by the columns
				Rows = posCodeA / Columns;
				// Symbols need at least 3 rows, so short data is padded out to 3 rows below.
				if (Rows < 3)
				{
					Rows = 3;
				}
				else if (Rows > 90)
				{
					throw new BarcodeException(BarcodeException.BarcodeErrorCode.Overflow);
				}
			}
			while (posCode < (Rows*Columns) - posCodeRemain)
			{
				codewords[posCode++] = PadCodeword;
			}
			posCodeA = posCode + posCodeRemain;
			if (((Columns*Rows) < posCodeA) || (929 < posCodeA))
			{
				throw new BarcodeException(BarcodeException.BarcodeErrorCode.Overflow);
			}
			// The length codeword counts itself and the padding, but not the correction codewords.
			codewords[0] = (System.Int16)posCode;
			AppendErrorCorrection(posCode, ErrorLevel);
		}
		protected override System.Drawing.Size OnAdjustSize()
		{
			System.Drawing.Size result = new System.Drawing.Size(0, 0);
			// Width of start, stop and row indicator patterns in modules
			System.Int32 kNumber_of_length = (Style == Options.ExtendedOptions.PatternStyle.Truncated)?35: 69;
			// Width of the symbol in tenths of a module
			System.Int32 number_of_pixel = 170*Columns + kNumber_of_length*10;
			if (OriginX == -1)
			{
				number_of_pixel += 40;
			}
			if (ModuleWidth == -1)
			{
				ModuleWidth = 191;
			}
			if (DpiX != -1)
			{
				ScaleSizes();
			}
			System.Int32 fw = SymbolSize.Width;
			if (OriginX != -1)
			{
				fw -= OriginX+OriginY;
				if (fw < 0) 
				{
					fw = 0;
				}
			}
			System.Int32 enlarge_D;
			if (SymbolSize.Width != -1)
			{
				// The module width is fitted to the requested width but never goes below the set
				// or default ModuleWidth.
				enlarge_D = fw*10/number_of_pixel;
			}
			else
			{
				enlarge_D = ModuleWidth;
			}
			if (enlarge_D < ModuleWidth)
			{
				enlarge_D = ModuleWidth;
			}
			ModuleWidth = enlarge_D;
			if (OriginX == -1)
			{
				OriginX = OriginY = ModuleWidth*2;
			}
			TextWidth = 17*Columns*ModuleWidth + kNumber_of_length*ModuleWidth;
			result.Width = TextWidth + OriginX + OriginY;
			Padding = ModuleWidth;
			if (DpiX != -1)
			{
				Padding = Padding*DpiY/DpiX;
			}
			if (Padding < 1)
				Padding = 1;
			// Each row is three units of Padding high, with two units of margin above and below.
			result.Height = Rows*Padding*3 + 4*Padding;
			rowHeight = (result.Height - 4*Padding)/(Rows); // Height of one row
			result.Height = rowHeight*Rows + 4*Padding;
			return result;
		}

		protected override void OnDrawImage()
		{
			System.Int32 imageHeight = Padding*2;
			//-- Start pattern
			System.Int32 imageWidth = OriginX;
			FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*8), imageHeight + rowHeight*Rows);
			// The start pattern is 17 modules wide; the steps of 9, 2, 2 and 4 skip its bars and
			// spaces.
			imageWidth += (ModuleWidth*9);
			FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*1), imageHeight + rowHeight*Rows);
			imageWidth += (ModuleWidth*2);
			FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*1), imageHeight + rowHeight*Rows);
			imageWidth += (ModuleWidth*2);
			FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*1), imageHeight + rowHeight*Rows);
			imageWidth += (ModuleWidth*4);
			//-- Stop pattern
			if (Style == Options.ExtendedOptions.PatternStyle.Standard)
			{
				// This jumps from the end of the start pattern past the two row indicators and the
				// data to the stop pattern.
				imageWidth += (ModuleWidth*(17*Columns + 17 + 17));
				FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*7), imageHeight + rowHeight*Rows);
				imageWidth += (ModuleWidth*8);
				FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*1), imageHeight + rowHeight*Rows);
				imageWidth += (ModuleWidth*4);
				FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*1), imageHeight + rowHeight*Rows);
				imageWidth += (ModuleWidth*2);
				FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*1), imageHeight + rowHeight*Rows);
				imageWidth += (ModuleWidth*3);
				FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*1), imageHeight + rowHeight*Rows);
			}
			else
			{
				imageWidth += (ModuleWidth*(17*Columns + 17));
				FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(ModuleWidth*1), imageHeight + rowHeight*Rows);
			}
			Int32 imagePos = 0;
			UInt32 linePattern, linePatternBase;
			for (Int32 j = 0; j < Rows; j++)
			{
				//-- Left row indicator
				imageWidth = OriginX + ModuleWidth*17;
				linePattern = ClusterPatterns[j%3][GetRowIndicator(j, false)];
				// A codeword pattern is 17 bits wide, read from bit 16 down, alternating bar runs
				// and space runs.
				linePatternBase = 0x10000; // bit check
				while (linePatternBase != 0)
				{
					// Bar
					Int32 num_of_one_length = 0;
					for (; ((linePattern & linePatternBase) != 0) && linePatternBase != 0; linePatternBase >>=
					 1)
					{
						num_of_one_length++;
					}
					num_of_one_length *= ModuleWidth;
					FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(num_of_one_length), imageHeight + rowHeight);
					imageWidth += num_of_one_length;
					// Space
					num_of_one_length = 0;
					for (; ((linePattern & linePatternBase) == 0) && linePatternBase != 0; linePatternBase >>=
					 1)
					{
						num_of_one_length++;
					}
					num_of_one_length *= ModuleWidth;
					imageWidth += num_of_one_length;
				}
				//-- Data codewords
				for (Int32 i = 0; i < Columns; i++)
				{
					// Codewords are laid out row by row; row j uses cluster j mod 3.
					linePattern = ClusterPatterns[j%3][(System.Int32)codewords[imagePos]];
					linePatternBase = 0x10000; // bit check
					while (linePatternBase != 0)
					{
						// Bar
						Int32 num_of_one_length = 0;
						for (; ((linePattern & linePatternBase) != 0) && linePatternBase != 0; linePatternBase >>=
						 1)
						{
							num_of_one_length++;
						}
						num_of_one_length *= ModuleWidth;
						FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(num_of_one_length), imageHeight + rowHeight);
						imageWidth += num_of_one_length;
						// Space
						num_of_one_length = 0;
						for (; ((linePattern & linePatternBase) == 0) && linePatternBase != 0; linePatternBase >>=
						 1)
						{
							num_of_one_length++;
						}
						num_of_one_length *= ModuleWidth;
						imageWidth += num_of_one_length;
					}
					imagePos++;
				}
				//-- Right row indicator
				if (Style == Options.ExtendedOptions.PatternStyle.Standard)
				{
					linePattern = ClusterPatterns[j%3][GetRowIndicator(j, true)];
					linePatternBase = 0x10000; // bit check
					while (linePatternBase != 0)
					{
						// Bar
						Int32 num_of_one_length = 0;
						for (; ((linePattern & linePatternBase) != 0) && linePatternBase != 0; linePatternBase >>=
						 1)
						{
							num_of_one_length++;
						}
						num_of_one_length *= ModuleWidth;
						FillBox(imageWidth, imageHeight, imageWidth + ApplyScale(num_of_one_length), imageHeight + rowHeight);
						imageWidth += num_of_one_length;
						// Space
						num_of_one_length = 0;
						for (; ((linePattern & linePatternBase) == 0) && linePatternBase != 0; linePatternBase >>=
						 1)
						{
							num_of_one_length++;
						}
						num_of_one_length *= ModuleWidth;
						imageWidth += num_of_one_length;
					}
				}
				imageHeight += rowHeight;
			}
		}
	}
}
