// Stand-in for the PDF toolkit's viewer ActiveX control (its wrapper AxgtPDFViewerX, an AxHost).
// Mono can't show an ActiveX control, so this is a plain control that renders no PDF. It holds the
// document it is bound to and the zoom factor, and raises the viewer's mouse events that its
// multicaster (AxgtPDFViewerXEventMulticaster) hands on.
using System.Windows.Forms;

namespace AxPDFtoolkitX {
	public class AxgtPDFViewerX: Control {
		public AxgtPDFViewerX() => Presentation = new AxgtPDFViewerXPresentation();

		/// <summary>The document component the viewer shows.</summary>
		public AxgtPDFDocumentX Document { get; set; }

		/// <summary>How the viewer presents the document.</summary>
		public AxgtPDFViewerXPresentation Presentation { get; }

		public event IgtPDFViewerXEvents_OnViewerMouseMoveEventHandler OnViewerMouseMove;
		public event IgtPDFViewerXEvents_OnViewerMouseUpEventHandler OnViewerMouseUp;
		public event IgtPDFViewerXEvents_OnViewerMouseDownEventHandler OnViewerMouseDown;

		internal void RaiseOnOnViewerMouseMove(object sender, IgtPDFViewerXEvents_OnViewerMouseMoveEvent e) => OnViewerMouseMove?.Invoke(sender, e);

		internal void RaiseOnOnViewerMouseUp(object sender, IgtPDFViewerXEvents_OnViewerMouseUpEvent e) => OnViewerMouseUp?.Invoke(sender, e);

		internal void RaiseOnOnViewerMouseDown(object sender, IgtPDFViewerXEvents_OnViewerMouseDownEvent e) => OnViewerMouseDown?.Invoke(sender, e);
	}

	/// <summary>
	/// The viewer's presentation settings: the zoom factor, in percent.
	/// </summary>
	public class AxgtPDFViewerXPresentation {
		public int ZoomFactor { get; set; }
	}
}
