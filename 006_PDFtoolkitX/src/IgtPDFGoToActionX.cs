using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// A go-to action (a page in this document), as the form fields' action setters take it. Nothing here calls a
	/// member of it, so it declares none. The Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("2035DCDF-69BC-430A-9221-FA0E97977CA9")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFGoToActionX
	{
	}
}
