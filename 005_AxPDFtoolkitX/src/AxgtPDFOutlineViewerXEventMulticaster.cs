/*
 * Implements the outline viewer event interface and keeps the AxgtPDFOutlineViewerX given to its
 * constructor.
 */
using System.Windows.Forms;

namespace AxPDFtoolkitX
{
    public class AxgtPDFOutlineViewerXEventMulticaster : PDFtoolkitX.IgtPDFOutlineViewerXEvents
    {
        private AxgtPDFOutlineViewerX parent;
        public AxgtPDFOutlineViewerXEventMulticaster(AxgtPDFOutlineViewerX parent)
        {
            // A null parent is stored as given.
            this.parent = parent;
        }
    }
}
