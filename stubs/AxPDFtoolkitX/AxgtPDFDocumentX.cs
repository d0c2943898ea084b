// Stand-in for the PDF toolkit's document ActiveX control (its wrapper AxgtPDFDocumentX, an
// AxHost). Mono can't show an ActiveX control, so this is a plain control that reads no PDF. It
// holds the designer's saved state, and a viewer is bound to it through AxgtPDFViewerX.Document.
using System.Windows.Forms;

namespace AxPDFtoolkitX {
	public class AxgtPDFDocumentX: Control {
		/// <summary>The control's state as the designer saved it; null when none was saved.</summary>
		public AxHost.State OcxState { get; set; }
	}
}
