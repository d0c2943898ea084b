using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
namespace TIFFVIEWERLib
{
	/// <summary>
	/// The coclass interface: it carries the Guid of the default interface _DTiffViewer, and
	/// `new TiffViewer()` creates a TiffViewerClass.
	/// </summary>
	[ComImport]
	[Guid("3C06F849-2B55-491F-B421-E1E2948329D1")]
	[CoClass(typeof(TiffViewerClass))]
	public interface TiffViewer : _DTiffViewer, _DTiffViewerEvents_Event
	{
	}
}
