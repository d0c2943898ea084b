using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFFileAttachmentXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("992AC355-4FA5-4F35-B591-DDCEAA539804")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFFileAttachmentX
	{
		[DispId(208)]
		void SetBounds([In] double Left, [In] double Top, [In] double Rigth, [In] double Bottom);
	}

	/// <summary>
	/// The coclass interface: it shares the Guid of IgtPDFFileAttachmentX, and
	/// new gtPDFFileAttachmentX() creates a gtPDFFileAttachmentXClass.
	/// </summary>
	[ComImport]
	[Guid("992AC355-4FA5-4F35-B591-DDCEAA539804")]
	[CoClass(typeof(gtPDFFileAttachmentXClass))]
	public interface gtPDFFileAttachmentX : IgtPDFFileAttachmentX
	{
	}
}
