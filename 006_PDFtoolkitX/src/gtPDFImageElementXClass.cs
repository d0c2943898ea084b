/*
 * Creates the COM coclass registered under this CLSID and forwards SaveToFile, passing the file
 * name string marshalled as a BSTR under dispatch id 303.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	[Guid("4CAE9853-BE36-40FA-8CDF-CF883906EA18")]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class gtPDFImageElementXClass : IgtPDFImageElementX, gtPDFImageElementX
	{
		[DispId(303)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SaveToFile([In][MarshalAs(UnmanagedType.BStr)] string FileName);
	}
}
