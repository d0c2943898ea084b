using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// A URI action, as the form fields' action setters take it. Nothing here calls a
	/// member of it, so it declares none. The Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("86DEA8E8-B03D-4019-9C67-E45572DD7BC5")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface gtPDFURIActionX
	{
	}
}
