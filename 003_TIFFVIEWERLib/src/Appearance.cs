/*
 * Defines two COM-visible drawing styles, flat (0) or three-dimensional (1), under a fixed GUID.
 */
using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
namespace TIFFVIEWERLib
{
	[Guid("8F1FB85E-B9D4-44F2-9CB0-531D75B60323")]
	public enum Appearance
	{
		Flat = 0,
		Style3D = 1
	}
}
