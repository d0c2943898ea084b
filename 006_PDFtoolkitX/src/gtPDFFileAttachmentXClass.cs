/*
 * Creates a COM object by its CLSID through the runtime and forwards one call, SetBounds, passing
 * four doubles by value in Left, Top, Rigth, Bottom order.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("BF943BEF-98F6-4E83-97AE-0105A7C88DF2")]
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class gtPDFFileAttachmentXClass : IgtPDFFileAttachmentX, gtPDFFileAttachmentX
	{
		[DispId(208)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetBounds([In] double Left, [In] double Top, [In] double Rigth, [In] double Bottom);
	}
}
