using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFImageElementXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("5ACBC893-7C9F-4397-9B6C-E606C0862C4F")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFImageElementX
	{
		[DispId(303)]
		void SaveToFile([In][MarshalAs(UnmanagedType.BStr)] string FileName);
	}

	/// <summary>
	/// The coclass interface: it shares the Guid of IgtPDFImageElementX, and
	/// new gtPDFImageElementX() creates a gtPDFImageElementXClass.
	/// </summary>
	[ComImport]
	[Guid("5ACBC893-7C9F-4397-9B6C-E606C0862C4F")]
	[CoClass(typeof(gtPDFImageElementXClass))]
	public interface gtPDFImageElementX : IgtPDFImageElementX
	{
	}
}
