// Stand-in for the PDF toolkit's outline viewer ActiveX control (its wrapper AxgtPDFOutlineViewerX,
// an AxHost). Mono can't show an ActiveX control, so this is a plain, empty control that shows no
// outline. Its multicaster (AxgtPDFOutlineViewerXEventMulticaster) forwards no event.
using System.Windows.Forms;

namespace AxPDFtoolkitX {
	public class AxgtPDFOutlineViewerX: Control {
	}
}
