using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The source interface of the outline viewer. Its sink helper and the wrapper's multicaster
	/// forward no event, so it declares none. The Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("7B44EC4E-5FC0-4589-B80E-B7108ACDBED4")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFOutlineViewerXEvents
	{
	}
}
