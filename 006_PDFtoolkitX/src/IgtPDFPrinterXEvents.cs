using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The source interface of the printer (its print dialog): the events its sink helper and the
	/// wrapper's multicaster receive. No DispIds or Guid come with the callers; the Guid is this
	/// assembly's own.
	/// </summary>
	[ComImport]
	[Guid("D653FF11-5003-4870-BC1C-AEF7E5BF41E7")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFPrinterXEvents
	{
		void OnShow();

		void OnClose();
	}

	[ComVisible(false)]
	public delegate void IgtPDFPrinterXEvents_OnShowEventHandler();

	[ComVisible(false)]
	public delegate void IgtPDFPrinterXEvents_OnCloseEventHandler();
}
