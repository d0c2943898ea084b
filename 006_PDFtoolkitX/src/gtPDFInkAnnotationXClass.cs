/*
 * Creates the COM coclass from the CLSID in GuidAttribute and forwards SetBounds, passing four
 * edge doubles by value under dispatch id 211.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	[GuidAttribute("4411CE4E-83D3-49B2-A355-1032C528370B")]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class gtPDFInkAnnotationXClass : IgtPDFInkAnnotationX, gtPDFInkAnnotationX
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(211)]
		public virtual extern void SetBounds([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);
	}
}
