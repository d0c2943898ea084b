/*
 * Creates the COM coclass registered under this CLSID and forwards SetBounds, which passes Left,
 * Top, Right and Bottom as doubles under dispatch id 211.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[Guid("9268FD01-9FAF-48E1-97F3-085BD0170D57")]
	public class gtPDFFreeTextAnnotationXClass : IgtPDFFreeTextAnnotationX, gtPDFFreeTextAnnotationX
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(211)]
		public virtual extern void SetBounds([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);
	}
}
