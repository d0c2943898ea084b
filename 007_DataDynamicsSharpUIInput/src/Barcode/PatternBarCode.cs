/*
 * Turns the input characters into a fixed run of bar-pattern indexes and draws them as a
 * four-state bar code. OnCodeConv builds RawBytes: a start code, 20 data or padding codes, a
 * modulo-19 check code and a stop code, so a successful conversion always yields 23 entries.
 * OnAdjustSize reads RawBytes to choose ModuleWidth and the image size. OnDrawImage then draws
 * three bars per entry, using ModuleWidth and OriginX as OnAdjustSize left them. Both later steps
 * depend on RawBytes, so conversion has to run first.
 */
using System;
using System.Drawing;

namespace Barcode
{
	/// <summary>
	/// Four-state postal bar code with a modulo-19 check character.
	/// </summary>
	internal class PatternBarCode : BarcodeRenderer
	{
		/// <summary>
		/// Three bar kinds for one code. Value 0 leaves a slot blank, and values 1 to 4 select the
		/// bar shapes drawn in OnDrawImage.
		/// </summary>
		private struct BarPattern
		{
			public byte[] Pattern;
			public BarPattern(byte b1, byte b2, byte b3)
			{
				this.Pattern = new byte[3];
				this.Pattern[0] = b1;
				this.Pattern[1] = b2;
				this.Pattern[2] = b3;
			}

			/// <summary>
			/// Indexed by the values stored in RawBytes. Index 19 is the start code and index 20 is
			/// the stop code.
			/// </summary>
			public static BarPattern[] Patterns =
				{
					new BarPattern(1, 4, 4), //0
					new BarPattern(1, 1, 4), //1
					new BarPattern(1, 3, 2), //2
					new BarPattern(3, 1, 2), //3
					new BarPattern(1, 2, 3), //4
					new BarPattern(1, 4, 1), //5
					new BarPattern(3, 2, 1), //6
					new BarPattern(2, 1, 3), //7
					new BarPattern(2, 3, 1), //8
					new BarPattern(4, 1, 1), //9
					new BarPattern(4, 1, 4), //-
					new BarPattern(3, 2, 4), //Control code 1
					new BarPattern(3, 4, 2), //Control code 2
					new BarPattern(2, 3, 4), //Control code 3
					new BarPattern(4, 3, 2), //Control code 4
					new BarPattern(2, 4, 3), //Control code 5
					new BarPattern(4, 2, 3), //Control code 6
					new BarPattern(4, 4, 1), //Control code 7
					new BarPattern(1, 1, 1), //Control code 8
					new BarPattern(0, 1, 3), //Start
					new BarPattern(3, 1, 0)  //Stop
				};
		}

		/// <summary>
		/// One row of the character lookup table. Digits, '-' and the \xc1 to \xc8 characters map
		/// to a single code. Letters map to a pair of codes, for example 'B' gives 11 then 1.
		/// </summary>
		private struct CharCodeMapping
		{
			public char Character;
			public byte PrimaryValue;
			/// <summary>
			/// Cflg here means the character produces only PrimaryValue.
			/// </summary>
			public byte SecondaryValue;

			public CharCodeMapping(char ch, byte primaryValue, byte secondaryValue)
			{
				this.Character = ch;
				this.PrimaryValue = primaryValue;
				this.SecondaryValue = secondaryValue;
			}

			/// <summary>
			/// Lower-case letters give the same codes as upper case. The '\0' row ends the linear
			/// search.
			/// </summary>
			public static  CharCodeMapping[] Entries =
				{
					new CharCodeMapping('0', (byte)0, Cflg), 
					new CharCodeMapping('1', (byte)1, Cflg),
					new CharCodeMapping('2', (byte)2, Cflg),
					new CharCodeMapping('3', (byte)3, Cflg),
					new CharCodeMapping('4', (byte)4, Cflg),
					new CharCodeMapping('5', (byte)5, Cflg),
					new CharCodeMapping('6', (byte)6, Cflg),
					new CharCodeMapping('7', (byte)7, Cflg),
					new CharCodeMapping('8', (byte)8, Cflg),
					new CharCodeMapping('9', (byte)9, Cflg),
					new CharCodeMapping('-', (byte)10, Cflg),
					new CharCodeMapping('\xc1', (byte)11, Cflg),
					new CharCodeMapping('\xc2', (byte)12, Cflg),
					new CharCodeMapping('\xc3', (byte)13, Cflg),
					new CharCodeMapping('\xc4', (byte)14, Cflg),
					new CharCodeMapping('\xc5', (byte)15, Cflg),
					new CharCodeMapping('\xc6', (byte)16, Cflg),
					new CharCodeMapping('\xc7', (byte)17, Cflg),
					new CharCodeMapping('\xc8', (byte)18, Cflg),
					new CharCodeMapping('A', (byte)11, 0),
					new CharCodeMapping('B', (byte)11, 1),
					new CharCodeMapping('C', (byte)11, 2),
					new CharCodeMapping('D', (byte)11, 3),
					new CharCodeMapping('E', (byte)11, 4),
					new CharCodeMapping('F', (byte)11, 5),
					new CharCodeMapping('G', (byte)11, 6),
					new CharCodeMapping('H', (byte)11, 7),
					new CharCodeMapping('I', (byte)11, 8),
					new CharCodeMapping('J', (byte)11, 9),
					new CharCodeMapping('K', (byte)12, 0),
					new CharCodeMapping('L', (byte)12, 1),
					new CharCodeMapping('M', (byte)12, 2),
					new CharCodeMapping('N', (byte)12, 3),
					new CharCodeMapping('O', (byte)12, 4),
					new CharCodeMapping('P', (byte)12, 5),
					new CharCodeMapping('Q', (byte)12, 6),
					new CharCodeMapping('R', (byte)12, 7),
					new CharCodeMapping('S', (byte)12, 8),
					new CharCodeMapping('T', (byte)12, 9),
					new CharCodeMapping('U', (byte)13, 0),
					new CharCodeMapping('V', (byte)13, 1),
					new CharCodeMapping('W', (byte)13, 2),
					new CharCodeMapping('X', (byte)13, 3),
					new CharCodeMapping('Y', (byte)13, 4),
					new CharCodeMapping('Z', (byte)13, 5), 
					new CharCodeMapping('a', (byte)11, 0),
					new CharCodeMapping('b', (byte)11, 1),
					new CharCodeMapping('c', (byte)11, 2),
					new CharCodeMapping('d', (byte)11, 3),
					new CharCodeMapping('e', (byte)11, 4),
					new CharCodeMapping('f', (byte)11, 5),
					new CharCodeMapping('g', (byte)11, 6),
					new CharCodeMapping('h', (byte)11, 7),
					new CharCodeMapping('i', (byte)11, 8),
					new CharCodeMapping('j', (byte)11, 9),
					new CharCodeMapping('k', (byte)12, 0),
					new CharCodeMapping('l', (byte)12, 1),
					new CharCodeMapping('m', (byte)12, 2),
					new CharCodeMapping('n', (byte)12, 3),
					new CharCodeMapping('o', (byte)12, 4),
					new CharCodeMapping('p', (byte)12, 5),
					new CharCodeMapping('q', (byte)12, 6),
					new CharCodeMapping('r', (byte)12, 7),
					new CharCodeMapping('s', (byte)12, 8),
					new CharCodeMapping('t', (byte)12, 9),
					new CharCodeMapping('u', (byte)13, 0),
					new CharCodeMapping('v', (byte)13, 1),
					new CharCodeMapping('w', (byte)13, 2),
					new CharCodeMapping('x', (byte)13, 3),
					new CharCodeMapping('y', (byte)13, 4),
					new CharCodeMapping('z', (byte)13, 5),
					new CharCodeMapping('\0', (byte)0, 0)
				};
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public PatternBarCode() : base()
		{
		}

		/// <summary>
		/// Marks "no second code" in CharCodeMapping.
		/// </summary>
		private const byte Cflg = 0xFF;
		/// <summary>
		/// Index 14 into BarPattern.Patterns, used to fill unused data slots.
		/// </summary>
		private const byte Pitch = 0x0E;

		/// <summary>
		/// Make buffer for back drawing to draw one character at a time. Call from DrawCode.
		/// </summary>
		protected override void OnCodeConv()
		{
			base.OnCodeConv ();

			// Limits the input to 20 characters. Letters use two codes each, so longer code runs
			// are cut off further below.
			if(ByteData.Length>20)
				throw new BarcodeException(BarcodeException.BarcodeErrorCode.DataTooLong); 

			int i,j;
			int c=0;
			byte [] tmp=new byte[24];
			// Index 19 in BarPattern.Patterns is the start pattern.
			tmp[c++]=0x13;

			// Each character is found by scanning Entries until it matches or reaches the '\0'
			// row. Reaching that row means the character is invalid.
			for (i=0;i<ByteData.Length;i++ ) 
			{
				//Search character
				for (j=0;(CharCodeMapping.Entries[j].Character!=0 && CharCodeMapping.Entries[j].Character!=ByteData[i]);j++) ;
				//character not found
				if (CharCodeMapping.Entries[j].Character==0)
					throw new BarcodeException(BarcodeException.BarcodeErrorCode.InvalidCharacter);

				tmp[c++]=CharCodeMapping.Entries[j].PrimaryValue;
				// Letters add a second code here.
				if (CharCodeMapping.Entries[j].SecondaryValue!=Cflg) 
				{
					tmp[c++]=CharCodeMapping.Entries[j].SecondaryValue;
				}
				// Once past 21 the loop stops early, so c can reach 23 at most. That still fits in
				// the 24-byte buffer.
				if (c>21) break;
			}
			//compensate pitch;
			while (c<21)
			{
				// Pads up to 20 data codes. For example, "123" gives 1, 2, 3 followed by seventeen
				// 14s.
				tmp[c++]=Pitch;
			}
			// Forcing c to 21 drops any codes beyond the 20th data slot.
			c=21;
			int sum=0;
			// Sums only the data slots tmp[1] to tmp[20] and leaves out the start code.
			for (i=1;i<c;i++) 
			{  
				sum=sum+tmp[i];
			}
			// The check code makes the data sum plus check a multiple of 19. For "123" the sum is
			// 6 + 17×14 = 244, 244 % 19 = 16, so the check is 3.
			int chk=sum%19;
			if (chk!=0)
			{
				chk=19-chk;
			}
            
			tmp[c++] = (byte)chk;
			// Index 20 in BarPattern.Patterns is the stop pattern.
			tmp[c++]=0x14;
			
			this.RawBytes=new byte[c];
			// Copies only the 23 used entries.
			Array.Copy ((Array)tmp, (Array)RawBytes, c);
		}

		/// <summary>
		/// Function to calculate size from image size.
		/// </summary>
		/// <returns>size of image</returns>
		protected override Size OnAdjustSize()
		{
			Size sz = new Size(0, 0);

			int iBar;
			int i;

			int	iChr = this.RawBytes.Length;

			// Width in tenths of a module. For 23 codes: 23×50 + 22×10 = 1370.
			iBar = iChr * 5 * 10 + (iChr - 1) * 10;

			// -1 means unset. It falls back to 470.
			if (this.ModuleWidth == -1)
			{
				this.ModuleWidth = 470;
			}

			if (this.DpiX != -1)	//scale up
			{
				this.ScaleSizes();
			}

			// With no requested width, i is set but not used afterwards.
			if (this.SymbolSize.Width == -1)
			{
				i = this.ModuleWidth;
			}
			else
			{
                int iWidth = this.SymbolSize.Width;
				if (OriginX != -1)
				{
					iWidth -= (OriginX + this.OriginY);
				}
				if (iWidth < 0)
				{
					iWidth = 0;
				}
				// Module width that would fit the requested width. It only ever raises
				// ModuleWidth, never lowers it.
				i = (iWidth * 10) / iBar;
				ModuleWidth = (i < ModuleWidth) ? ModuleWidth : i;
			}

			// An unset origin makes both margins zero.
			if(OriginX == -1)
			{
				OriginX = OriginY = 0;
			}

			// For 23 codes this is 137 × ModuleWidth, which is 64390 at the default of 470.
			TextWidth = iChr * 5 * ModuleWidth + (iChr - 1) * ModuleWidth;
			sz.Width = TextWidth + OriginX + OriginY;

			// Height is 6 modules. When DpiX is set it is scaled by DpiY/DpiX for non-square
			// pixels.
			if(this.DpiX != -1)
			{
				sz.Height = (ModuleWidth * DpiY * 6) / DpiX;
			}
			else
			{
				sz.Height = ModuleWidth * 6;
			}

			return sz;
		}

		/// <summary>
		/// Draw image.
		/// </summary>
		protected override void OnDrawImage()
		{
			int ih = this.BaseSize.Height;
			// Splits the height into thirds, one per bar band.
			int hgth = ih / 3;

			int iMax = RawBytes.Length;

			int	xcsum = this.OriginX;

			int s;
			int cnt = 0;
			while(cnt < iMax)
			{
				s=0;
				// Each RawBytes value selects one pattern of three bars.
				byte[] pattern = BarPattern.Patterns[RawBytes[cnt]].Pattern;
				cnt++;

				while(s < 3)
				{
					// 1 fills all three thirds, 2 the top two, 3 the bottom two, and 4 only the
					// middle third. Other values, such as the 0 in the start and stop patterns,
					// draw nothing.
					switch(pattern[s])
					{
							//Long bar
						case 1:
							this.FillBox(xcsum, 0, xcsum + this.ApplyScale(ModuleWidth), hgth * 3);
							break;
							//Upper bar
						case 2:
							this.FillBox(xcsum, 0, xcsum + this.ApplyScale(ModuleWidth), hgth * 2);
							break;
							//Lower bar
						case 3:
							this.FillBox(xcsum, hgth, xcsum + this.ApplyScale(ModuleWidth), hgth * 3);
							break;
							//Timing bar
						case 4:
							this.FillBox(xcsum, hgth, xcsum + this.ApplyScale(ModuleWidth), hgth * 2);
							break;

						default:
							break;
					}
					
					// Each slot advances two modules whether or not a bar was drawn.
					xcsum += ModuleWidth * 2;
					s++;
				}
			}

			return;
		}
	}
}
