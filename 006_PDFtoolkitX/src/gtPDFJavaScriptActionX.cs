using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// A JavaScript action, as the form fields' action setters take it. Nothing here calls a
	/// member of it, so it declares none. The Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("7F501C58-2A84-4262-B271-0EAE06189ADD")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface gtPDFJavaScriptActionX
	{
	}
}
