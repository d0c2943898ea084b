// Stand-in for the PDF toolkit's printer ActiveX control (its wrapper AxgtPDFPrinterX, an AxHost).
// Mono can't show an ActiveX control, so this is a plain control that prints nothing. It holds the
// designer's saved state and raises the print dialog's show and close events that its multicaster
// (AxgtPDFPrinterXEventMulticaster) hands on.
using System;
using System.Windows.Forms;

namespace AxPDFtoolkitX {
	public class AxgtPDFPrinterX: Control {
		/// <summary>The control's state as the designer saved it; null when none was saved.</summary>
		public AxHost.State OcxState { get; set; }

		public event EventHandler OnShow;
		public event EventHandler OnClose;

		internal void RaiseOnOnShow(object sender, EventArgs e) => OnShow?.Invoke(sender, e);

		internal void RaiseOnOnClose(object sender, EventArgs e) => OnClose?.Invoke(sender, e);
	}
}
