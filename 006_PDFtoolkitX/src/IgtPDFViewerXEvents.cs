using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The source interface of the viewer: the events its sink helper and the wrapper's multicaster
	/// receive. No DispIds or Guid come with the callers; the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("1FA9EA48-6F5D-4187-B151-F40236E0E233")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFViewerXEvents
	{
		void OnViewerMouseMove(gtShiftStateX Shift, int X, int Y);

		void OnViewerMouseUp(TxgtMouseButton Button, gtShiftStateX Shift, int X, int Y);

		void OnViewerMouseDown(TxgtMouseButton Button, gtShiftStateX Shift, int X, int Y);
	}

	[ComVisible(false)]
	public delegate void IgtPDFViewerXEvents_OnViewerMouseMoveEventHandler(gtShiftStateX Shift, int X, int Y);

	[ComVisible(false)]
	public delegate void IgtPDFViewerXEvents_OnViewerMouseUpEventHandler(TxgtMouseButton Button, gtShiftStateX Shift, int X, int Y);

	[ComVisible(false)]
	public delegate void IgtPDFViewerXEvents_OnViewerMouseDownEventHandler(TxgtMouseButton Button, gtShiftStateX Shift, int X, int Y);
}
