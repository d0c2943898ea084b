using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// A launch action, as the form fields' action setters take it. Nothing here calls a
	/// member of it, so it declares none. The Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("A1D588D8-575E-4B6C-9E20-8C4170BF7FE3")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface gtPDFLaunchActionX
	{
	}
}
