using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFInkAnnotationXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("6834E1C8-8115-4AC9-B285-F95E73125E29")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFInkAnnotationX
	{
		[DispId(211)]
		void SetBounds([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);
	}

	/// <summary>
	/// The coclass interface: it shares the Guid of IgtPDFInkAnnotationX, and
	/// new gtPDFInkAnnotationX() creates a gtPDFInkAnnotationXClass.
	/// </summary>
	[ComImport]
	[Guid("6834E1C8-8115-4AC9-B285-F95E73125E29")]
	[CoClass(typeof(gtPDFInkAnnotationXClass))]
	public interface gtPDFInkAnnotationX : IgtPDFInkAnnotationX
	{
	}
}
