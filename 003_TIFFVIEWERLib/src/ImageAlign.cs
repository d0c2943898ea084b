/*
 * Names eight image placements, None plus seven positions, numbered 0 to 7 under a fixed GUID for
 * COM callers.
 */
using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
namespace TIFFVIEWERLib
{
	[Guid("48EE1E57-45B3-412D-A831-3029921E86E2")]
	public enum ImageAlign
	{
		None = 0,
		Top = 1,
		TopLeft = 2,
		TopRight = 3,
		Center = 4,
		Bottom = 5,
		BottomLeft = 6,
		BottomRight = 7
	}
}
