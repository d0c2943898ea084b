using System;
using System.Collections;

namespace Barcode
{
	/// <summary>
	/// The text compaction of the PDF417 encoder and the tables it and the error correction
	/// work with. The bar and space patterns of the codewords (ClusterPatterns) are not among
	/// the files and are not rebuilt here.
	/// </summary>
	internal partial class Pdf417Encoder
	{
		/// <summary>
		/// Fills the text tables, the character attributes and the error correction factors.
		/// </summary>
		static Pdf417Encoder()
		{
			// The 30 values of the alpha, lower, mixed and punctuation submodes; '\0' stands for
			// a latch or shift value.
			TextTables = new string[]
			{
				"ABCDEFGHIJKLMNOPQRSTUVWXYZ \0\0\0",
				"abcdefghijklmnopqrstuvwxyz \0\0\0",
				"0123456789&\r\t,:#-.$/+%*=^\0 \0\0\0",
				";<>@[\\]_`~!\r\t,:\n-.$/\"|*()?{}'\0"
			};

			CharacterAttributes = new byte[256];
			byte[] submodes = { AttrAlpha, AttrLower, AttrMixed, AttrPunctuation };
			for (int table = 0; table < TextTables.Length; table++)
			{
				foreach (char c in TextTables[table])
				{
					if (c != '\0')
						CharacterAttributes[c] |= submodes[table];
				}
			}
			for (char c = '0'; c <= '9'; c++)
				CharacterAttributes[c] |= AttrDigit;

			// The generator polynomial of each level, (x - 3)(x - 9)...(x - 3^k) over GF(929)
			// with k = 2^(level+1), without its leading 1 and highest power first.
			CorrectionFactors = new short[MaxErrorLevel + 1][];
			for (int level = MinErrorLevel; level <= MaxErrorLevel; level++)
			{
				int k = 2 << level;
				long[] g = new long[k + 1];
				g[0] = 1;
				long root = 1;
				for (int j = 1; j <= k; j++)
				{
					root = root * 3 % CodewordLimit;
					// Multiplies g by (x - root); g[i] is the factor of x^i.
					for (int i = j; i > 0; i--)
						g[i] = (g[i - 1] + (CodewordLimit - root) * g[i]) % CodewordLimit;
					g[0] = (CodewordLimit - root) * g[0] % CodewordLimit;
				}
				CorrectionFactors[level] = new short[k];
				for (int i = 0; i < k; i++)
					CorrectionFactors[level][i] = (short)g[k - 1 - i];
			}
		}

		private static int TableOf(byte submode)
		{
			switch (submode)
			{
				case AttrLower: return 1;
				case AttrMixed: return 2;
				case AttrPunctuation: return 3;
				default: return 0;
			}
		}

		/// <summary>
		/// The submode a character is best written in, among those it belongs to.
		/// </summary>
		private static byte FirstSubmode(byte attr)
		{
			if ((attr & AttrAlpha) != 0) return AttrAlpha;
			if ((attr & AttrLower) != 0) return AttrLower;
			if ((attr & AttrMixed) != 0) return AttrMixed;
			return AttrPunctuation;
		}

		/// <summary>
		/// Text compaction of the characters from a position, as far as they are text and no
		/// run of 13 digits (which numeric compaction writes shorter) begins. Two submode values
		/// make a codeword; the submodes are changed by latches, or by a shift for a single
		/// character when the next one is back in the current submode. The codewords are also
		/// registered when a position is given.
		/// </summary>
		/// <param name="posSymbol">Position of the first character</param>
		/// <param name="posCode">Position of the first codeword, or -1</param>
		/// <param name="mode">Present mode</param>
		/// <param name="len">output length</param>
		/// <returns>Number of codewords</returns>
		private Int32 EncodeText(Int32 posSymbol, Int32 posCode, System.Int16 mode, ref Int32 len)
		{
			// Latching to text compaction starts in the alpha submode.
			byte sub = (mode == TextLatch && subMode != 0) ? subMode : AttrAlpha;
			ArrayList values = new ArrayList();
			Int32 start = posSymbol;
			while (posSymbol < ByteData.Length)
			{
				byte attr = (byte)(CharacterAttributes[ByteData[posSymbol]] & 0x0F);
				if (attr == 0)
					break;
				Int32 digits = 0;
				while (posSymbol + digits < ByteData.Length && ByteData[posSymbol + digits] >= 0x30 && ByteData[posSymbol + digits] <= 0x39)
					digits++;
				if (digits >= 13)
					break;

				if ((attr & sub) == 0)
				{
					byte target = FirstSubmode(attr);
					byte latch = GetLatchCode(sub, target);
					byte shift = GetShiftCode(sub, target);
					bool nextInCurrent = posSymbol + 1 < ByteData.Length && (CharacterAttributes[ByteData[posSymbol + 1]] & sub) != 0;
					if (shift != 0 && (latch == 0 || nextInCurrent))
					{
						values.Add((int)shift);
						values.Add(TextTables[TableOf(target)].IndexOf((char)ByteData[posSymbol]));
						posSymbol++;
						continue;
					}
					if (latch == 0)
					{
						// No direct latch: through the alpha submode from punctuation, else
						// through the mixed one.
						byte via = (sub == AttrPunctuation) ? AttrAlpha : AttrMixed;
						values.Add((int)GetLatchCode(sub, via));
						sub = via;
						latch = GetLatchCode(sub, target);
					}
					values.Add((int)latch);
					sub = target;
				}
				values.Add(TextTables[TableOf(sub)].IndexOf((char)ByteData[posSymbol]));
				posSymbol++;
			}
			len = posSymbol - start;
			// An odd value count is padded with the punctuation shift.
			if (values.Count % 2 != 0)
				values.Add(29);

			Int32 count = values.Count / 2 + ((mode != TextLatch) ? 1 : 0);
			if (posCode != -1)
			{
				if (mode != TextLatch)
					codewords[posCode++] = TextLatch;
				for (int i = 0; i < values.Count; i += 2)
					codewords[posCode++] = (Int16)(30 * (int)values[i] + (int)values[i + 1]);
				subMode = sub;
			}
			return count;
		}
	}

	/// <summary>
	/// The options of the PDF417 encoder.
	/// </summary>
	internal class Options
	{
		internal class ExtendedOptions
		{
			/// <summary>
			/// A standard symbol, or one truncated to a single stop bar.
			/// </summary>
			internal enum PatternStyle
			{
				Standard,
				Truncated
			}
		}
	}
}
