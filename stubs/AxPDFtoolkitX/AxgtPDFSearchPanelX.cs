// Stand-in for the PDF toolkit's search panel ActiveX control (its wrapper AxgtPDFSearchPanelX, an
// AxHost). Mono can't show an ActiveX control, so this is a plain, empty control that searches
// nothing; the form places it with the Control members alone.
using System.Windows.Forms;

namespace AxPDFtoolkitX {
	public class AxgtPDFSearchPanelX: Control {
	}
}
