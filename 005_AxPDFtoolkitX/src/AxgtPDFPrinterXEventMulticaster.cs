/*
 * Receives the printer's show and close callbacks through IgtPDFPrinterXEvents and re-raises each
 * one on the wrapping AxgtPDFPrinterX, with that control as sender and an empty EventArgs.
 */
using System;
using System.Windows.Forms;

using PDFtoolkitX;

namespace AxPDFtoolkitX {
	public class AxgtPDFPrinterXEventMulticaster: IgtPDFPrinterXEvents {
		AxgtPDFPrinterX parent;

		public AxgtPDFPrinterXEventMulticaster(AxgtPDFPrinterX parent) => this.parent = parent;
		public virtual void OnShow() {
			EventArgs e = new EventArgs();
			parent.RaiseOnOnShow(parent, e);
		}

		public virtual void OnClose() {
			EventArgs e = new EventArgs();
			parent.RaiseOnOnClose(parent, e);
		}
    }
}
