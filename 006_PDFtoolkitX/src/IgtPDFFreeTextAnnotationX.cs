using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFFreeTextAnnotationXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("B23522D0-3199-4B59-9AB3-9C3765704A8F")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFFreeTextAnnotationX
	{
		[DispId(211)]
		void SetBounds([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);
	}

	/// <summary>
	/// The coclass interface: it shares the Guid of IgtPDFFreeTextAnnotationX, and
	/// new gtPDFFreeTextAnnotationX() creates a gtPDFFreeTextAnnotationXClass.
	/// </summary>
	[ComImport]
	[Guid("B23522D0-3199-4B59-9AB3-9C3765704A8F")]
	[CoClass(typeof(gtPDFFreeTextAnnotationXClass))]
	public interface gtPDFFreeTextAnnotationX : IgtPDFFreeTextAnnotationX
	{
	}
}
