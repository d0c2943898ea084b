/*
 * Receives the viewer's mouse callbacks through IgtPDFViewerXEvents, packs the button, shift state
 * and x/y position into an argument object for each event, and re-raises it on the wrapping
 * AxgtPDFViewerX with that control as sender.
 */
using System.Windows.Forms;

using PDFtoolkitX;

namespace AxPDFtoolkitX {
	public class AxgtPDFViewerXEventMulticaster: IgtPDFViewerXEvents {
		AxgtPDFViewerX parent;

		public AxgtPDFViewerXEventMulticaster(AxgtPDFViewerX parent) => this.parent = parent;
		/// <summary>
		/// Mouse move has no button parameter, so its argument object holds only the shift state
		/// and the coordinates.
		/// </summary>
		public virtual void OnViewerMouseMove(gtShiftStateX shift, int x, int y){
			IgtPDFViewerXEvents_OnViewerMouseMoveEvent e = new IgtPDFViewerXEvents_OnViewerMouseMoveEvent(shift, x, y);
			parent.RaiseOnOnViewerMouseMove(parent, e);
		}

		public virtual void OnViewerMouseUp(TxgtMouseButton button, gtShiftStateX shift, int x, int y){
			IgtPDFViewerXEvents_OnViewerMouseUpEvent e = new IgtPDFViewerXEvents_OnViewerMouseUpEvent(button, shift, x, y);
			parent.RaiseOnOnViewerMouseUp(parent, e);
		}

		public virtual void OnViewerMouseDown(TxgtMouseButton button, gtShiftStateX shift, int x, int y){
			IgtPDFViewerXEvents_OnViewerMouseDownEvent e = new IgtPDFViewerXEvents_OnViewerMouseDownEvent(button, shift, x, y);
			parent.RaiseOnOnViewerMouseDown(parent, e);
		}
	}
}
