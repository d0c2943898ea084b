/*
 * Lists 54 background fill styles, numbered 0 through 53 with no gaps, as an enum with a fixed
 * GUID so COM callers see a stable type.
 */
using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
namespace TIFFVIEWERLib
{
	[Guid("EA02843F-B932-49FD-822D-5935414DC972")]
	public enum BackStyle
	{
		/// <summary>
		/// Zero is a plain solid fill and every other member names a pattern. The integers are what
		/// crosses COM, so renumbering a member changes what the other side receives.
		/// </summary>
		Solid = 0,
		Horizontal = 1,
		Vertical = 2,
		ForwardDiagonal = 3,
		BackwardDiagonal = 4,
		Cross = 5,
		DiagonalCross = 6,
		/// <summary>
		/// The dot members rise in coverage from 5 to 90 percent across values 7 through 18.
		/// </summary>
		Dot05Percent = 7,
		Dot10Percent = 8,
		Dot20Percent = 9,
		Dot25Percent = 10,
		Dot30Percent = 11,
		Dot40Percent = 12,
		Dot50Percent = 13,
		Dot60Percent = 14,
		Dot70Percent = 15,
		Dot75Percent = 16,
		Dot80Percent = 17,
		Dot90Percent = 18,
		LightDownwardDiagonal = 19,
		LightUpwardDiagonal = 20,
		DarkDownwardDiagonal = 21,
		DarkUpwardDiagonal = 22,
		WideDownwardDiagonal = 23,
		WideUpwardDiagonal = 24,
		LightVertical = 25,
		LightHorizontal = 26,
		NarrowVertical = 27,
		NarrowHorizontal = 28,
		DarkVertical = 29,
		DarkHorizontal = 30,
		DashedDownwardDiagonal = 31,
		DashedUpwardDiagonal = 32,
		DashedHorizontal = 33,
		DashedVertical = 34,
		SmallConfetti = 35,
		LargeConfetti = 36,
		ZigZag = 37,
		Wave = 38,
		DiagonalBrick = 39,
		HorizontalBrick = 40,
		Weave = 41,
		Plaid = 42,
		Divot = 43,
		DottedGrid = 44,
		DottedDiamond = 45,
		Shingle = 46,
		Trellis = 47,
		Sphere = 48,
		SmallGrid = 49,
		SmallCheckerBoard = 50,
		LargeCheckerBoard = 51,
		OutlinedDiamond = 52,
		SolidDiamond = 53
	}
}
