using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// A remote go-to action (a page in another file), as the form fields' action setters take it. Nothing here calls a
	/// member of it, so it declares none. The Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("1284BAD6-A827-4A6D-9B27-8309BCAC425D")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface gtPDFGoToRActionX
	{
	}
}
