using PDFtoolkitX;

namespace AxPDFtoolkitX {
	/// <summary>
	/// The viewer's mouse move as the wrapper raises it: the keys held and the position.
	/// </summary>
	public class IgtPDFViewerXEvents_OnViewerMouseMoveEvent {
		public gtShiftStateX shift;
		public int x;
		public int y;

		public IgtPDFViewerXEvents_OnViewerMouseMoveEvent(gtShiftStateX shift, int x, int y) {
			this.shift = shift;
			this.x = x;
			this.y = y;
		}
	}

	/// <summary>
	/// The viewer's mouse up as the wrapper raises it: the button, the keys held and the position.
	/// </summary>
	public class IgtPDFViewerXEvents_OnViewerMouseUpEvent {
		public TxgtMouseButton button;
		public gtShiftStateX shift;
		public int x;
		public int y;

		public IgtPDFViewerXEvents_OnViewerMouseUpEvent(TxgtMouseButton button, gtShiftStateX shift, int x, int y) {
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}
	}

	/// <summary>
	/// The viewer's mouse down as the wrapper raises it: the button, the keys held and the position.
	/// </summary>
	public class IgtPDFViewerXEvents_OnViewerMouseDownEvent {
		public TxgtMouseButton button;
		public gtShiftStateX shift;
		public int x;
		public int y;

		public IgtPDFViewerXEvents_OnViewerMouseDownEvent(TxgtMouseButton button, gtShiftStateX shift, int x, int y) {
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}
	}

	public delegate void IgtPDFViewerXEvents_OnViewerMouseMoveEventHandler(object sender, IgtPDFViewerXEvents_OnViewerMouseMoveEvent e);

	public delegate void IgtPDFViewerXEvents_OnViewerMouseUpEventHandler(object sender, IgtPDFViewerXEvents_OnViewerMouseUpEvent e);

	public delegate void IgtPDFViewerXEvents_OnViewerMouseDownEventHandler(object sender, IgtPDFViewerXEvents_OnViewerMouseDownEvent e);
}
