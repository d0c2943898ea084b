/*
 * Named constants for the toolbar code: Windows message identifiers, a show command, single-bit
 * masks and plain numbers typed int, long or byte. The class has no behaviour; NoFocusForm reads
 * WmMouseActivate and WmPrint from it, while it compares against the literal 7 where WmSetFocus
 * holds the same value.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	internal class NativeConstants
	{
		/// <summary>
		/// The ShowWindow command for showing a window maximized; NoFocusForm keeps its own
		/// no-activate show value instead.
		/// </summary>
		internal const int ShowMaximized = 3;

		/// <summary>
		/// Windows message numbers as they arrive in Message.Msg; the names follow the standard WM_
		/// messages.
		/// </summary>
		internal const int WmSetFocus = 0x7;
		internal const int WmKillFocus = 0x8;
		internal const int WmPaint = 0xF;
		internal const int WmEraseBackground = 0x14;
		internal const int WmActivateApp = 0x1C;
		internal const int WmSetCursor = 0x20;
		internal const int WmMouseActivate = 0x21;
		internal const int WmGetFont = 0x31;
		internal const int WmWindowPosChanging = 0x46;
		internal const int WmWindowPosChanged = 0x47;
		internal const int WmContextMenu = 0x7B;
		internal const int WmNcHitTest = 0x84;
		internal const int WmNcPaint = 0x85;
		internal const int WmNcActivate = 0x86;
		internal const int WmNcMouseMove = 0xA0;
		internal const int WmNcLButtonDown = 0xA1;
		internal const int WmNcLButtonUp = 0xA2;
		internal const int WmNcRButtonDown = 0xA4;
		internal const int WmNcRButtonUp = 0xA5;
		internal const int WmNcMButtonDown = 0xA7;
		internal const int WmKeyDown = 0x100;
		internal const int WmKeyUp = 0x101;
		internal const int WmChar = 0x102;
		internal const int WmSysKeyDown = 0x104;
		internal const int WmSysKeyUp = 0x105;
		internal const int WmCommand = 0x111;
		/// <summary>
		/// Client-area mouse messages run from 0x200 through 0x20D, while the non-client mouse ones
		/// above sit in the 0xA0 range.
		/// </summary>
		internal const int WmMouseMove = 0x200;
		internal const int WmLButtonDown = 0x201;
		internal const int WmLButtonUp = 0x202;
		internal const int WmLButtonDoubleClick = 0x203;
		internal const int WmRButtonDown = 0x204;
		internal const int WmRButtonUp = 0x205;
		internal const int WmRButtonDoubleClick = 0x206;
		internal const int WmMButtonDown = 0x207;
		internal const int WmMButtonUp = 0x208;
		internal const int WmMButtonDoubleClick = 0x209;
		internal const int WmXButtonDown = 0x20B;
		internal const int WmXButtonUp = 0x20C;
		internal const int WmXButtonDoubleClick = 0x20D;
		internal const int WmEnterMenuLoop = 0x211;
		internal const int WmExitMenuLoop = 0x212;
		internal const int WmMouseHover = 0x2A1;
		internal const int WmMouseLeave = 0x2A3;
		internal const int WmPrint = 0x317;
		internal const int WmPrintClient = 0x318;

		/// <summary>
		/// Each mask sets a single bit whose power of two matches its name: Bit18 is 2 to the 18th,
		/// 0x40000.
		/// </summary>
		internal const int None = 0;
		internal const int Bit18 = 0x40000;
		internal const int Bit19 = 0x80000;
		internal const int Bit22 = 0x400000;
		internal const int Bit23 = 0x800000;
		/// <summary>
		/// Combines Bit22 and Bit23: 0x400000 | 0x800000 = 0xC00000.
		/// </summary>
		internal const int Bits22And23 = 0xC00000;
		internal const int Bit25 = 0x2000000;
		internal const int Bit26 = 0x4000000;
		internal const int Bit28 = 0x10000000;
		internal const int Bit30 = 0x40000000;
		/// <summary>
		/// Declared long because 0x80000000 exceeds int.MaxValue; as an int the same bit pattern
		/// needs an unchecked cast, as NoFocusForm uses for its style bit.
		/// </summary>
		internal const long Bit31Long = 0x80000000L;

		internal const int Eight = 8;
		internal const int Value128 = 128;
		internal const int Value256 = 256;
		/// <summary>
		/// Bit18Alt and Bit19Alt repeat Bit18 and Bit19, and Bit18B and Bit19B below repeat them
		/// again, so any of these names gives the same value.
		/// </summary>
		internal const int Bit18Alt = 0x40000;
		internal const int Bit19Alt = 0x80000;
		internal const int EightB = 8;
		internal const int Two = 2;
		internal const int Value2048 = 2048;
		internal const int One = 1;
		internal const int OneB = 1;
		internal const int TwoB = 2;

		internal const int Ten = 10;
		internal const int Eleven = 11;
		internal const int Twelve = 12;
		internal const int Thirteen = 13;
		internal const int Fourteen = 14;
		internal const int Fifteen = 15;
		internal const int Sixteen = 16;
		internal const int Seventeen = 17;
		internal const int Eighteen = 18;
		internal const int Twenty = 20;

		internal const int OneC = 1;
		internal const int TwoC = 2;
		internal const int SixteenB = 16;
		internal const int ThirtyTwo = 32;
		internal const int SixtyFour = 64;
		internal const int OneTwentyEight = 128;

		internal const int Zero = 0;
		internal const int OneD = 1;
		internal const int MinusOne = -1;
		internal const int MinusTwo = -2;
		internal const int EightC = 8;
		internal const int Three = 3;

		/// <summary>
		/// Typed byte, so each value must stay within 0 to 255.
		/// </summary>
		internal const byte Value144 = 144;
		internal const byte Value145 = 145;
		internal const byte TwentyB = 20;
		internal const byte FortyFive = 45;

		internal const int Value256B = 256;
		internal const int Value512 = 512;
		internal const int OneE = 1;
		internal const int TwoD = 2;
		internal const int Four = 4;
		internal const int EightD = 8;
		internal const int SixteenC = 16;
		/// <summary>
		/// 0x10000 and 0x20000 are 2 to the 16th and 17th, the two bits just below Bit18B.
		/// </summary>
		internal const int Value65536 = 0x10000;
		internal const int Value131072 = 0x20000;
		internal const int Bit18B = 0x40000;
		internal const int Bit19B = 0x80000;
	}
}
