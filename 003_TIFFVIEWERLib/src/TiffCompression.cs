/*
 * Chooses one of five TIFF compression schemes, valued 0 to 4. CompressionNone is 4, not 0, so a
 * zero value means LZW.
 */
using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
namespace TIFFVIEWERLib
{
	[Guid("057EB885-18A3-4BD2-8599-E89A2C081A08")]
	public enum TiffCompression
	{
		CompressionLZW = 0,
		CompressionCCITT3 = 1,
		CompressionCCITT4 = 2,
		CompressionRle = 3,
		CompressionNone = 4
	}
}
