/*
 * Sends viewer and printer events as the component would and checks that they arrive. The first
 * two tests wrap a control in its event multicaster, call the multicaster through the event
 * interface and watch the wrapper's events, checking that each handler's sender is the wrapper.
 * The third test calls the sink helpers directly, first with no delegates set and then with one
 * delegate per event.
 */
using System;
using System.Collections.Generic;
using AxPDFtoolkitX;
using PDFtoolkitX;
using Xunit;

namespace AxInterop.PDFtoolkitX.Tests
{
	/// <summary>
	/// The viewer's and the printer's events, sent as the component sends them: into the wrapper's
	/// multicaster (through its event interface) and into the interop's sink helpers.
	/// </summary>
	public class ViewerAndPrinterEventsTests
	{
		/// <summary>
		/// The sink helpers' constructors are not public, so the nonPublic flag is passed.
		/// </summary>
		static T NewSinkHelper<T>() => (T)Activator.CreateInstance(typeof(T), true);

		[Fact]
		public void ViewerMouseEventsReachTheWrapperWithButtonShiftAndPosition()
		{
			var viewer = new AxgtPDFViewerX();
			// The multicaster is given the wrapper whose events it raises; the test calls it
			// through IgtPDFViewerXEvents as the control would.
			IgtPDFViewerXEvents sink = new AxgtPDFViewerXEventMulticaster(viewer);
			var seen = new List<string>();
			viewer.OnViewerMouseDown += (sender, e) => { Assert.Same(viewer, sender); seen.Add($"down {e.button} {e.shift} {e.x},{e.y}"); };
			viewer.OnViewerMouseMove += (sender, e) => { Assert.Same(viewer, sender); seen.Add($"move {e.shift} {e.x},{e.y}"); };
			viewer.OnViewerMouseUp += (sender, e) => { Assert.Same(viewer, sender); seen.Add($"up {e.button} {e.shift} {e.x},{e.y}"); };

			// ssShift | ssCtrl is a flags combination, so its text reads "ssShift, ssCtrl"; the 0
			// passed to OnViewerMouseUp prints as "0", as the expected text shows.
			sink.OnViewerMouseDown(TxgtMouseButton.mbRight, gtShiftStateX.ssShift | gtShiftStateX.ssCtrl, 10, 20);
			sink.OnViewerMouseMove(gtShiftStateX.ssAlt, 15, 25);
			sink.OnViewerMouseUp(TxgtMouseButton.mbMiddle, 0, 30, 40);

			Assert.Equal(new[] {
				"down mbRight ssShift, ssCtrl 10,20",
				"move ssAlt 15,25",
				"up mbMiddle 0 30,40" }, seen);
		}

		[Fact]
		public void PrintDialogShowAndCloseReachTheWrapper()
		{
			var printer = new AxgtPDFPrinterX();
			IgtPDFPrinterXEvents sink = new AxgtPDFPrinterXEventMulticaster(printer);
			var seen = new List<string>();
			printer.OnShow += (sender, e) => { Assert.Same(printer, sender); seen.Add("show"); };
			printer.OnClose += (sender, e) => { Assert.Same(printer, sender); seen.Add("close"); };

			sink.OnShow();
			sink.OnClose();

			Assert.Equal(new[] { "show", "close" }, seen);
		}

		[Fact]
		public void SinkHelpersForwardEachEventToItsDelegateAndIgnoreAnUnsetOne()
		{
			var viewerSink = NewSinkHelper<IgtPDFViewerXEvents_SinkHelper>();
			var printerSink = NewSinkHelper<IgtPDFPrinterXEvents_SinkHelper>();
			var seen = new List<string>();

			// Nothing is attached yet: each call is dropped.
			viewerSink.OnViewerMouseDown(TxgtMouseButton.mbLeft, 0, 1, 1);
			printerSink.OnShow();
			Assert.Empty(seen);

			// The delegates are set only after the dropped calls, so only the calls below are
			// recorded.
			viewerSink.m_OnViewerMouseDownDelegate = (button, shift, x, y) => seen.Add($"down {button} {shift} {x},{y}");
			viewerSink.m_OnViewerMouseMoveDelegate = (shift, x, y) => seen.Add($"move {shift} {x},{y}");
			viewerSink.m_OnViewerMouseUpDelegate = (button, shift, x, y) => seen.Add($"up {button} {shift} {x},{y}");
			printerSink.m_OnShowDelegate = () => seen.Add("show");
			printerSink.m_OnCloseDelegate = () => seen.Add("close");

			viewerSink.OnViewerMouseDown(TxgtMouseButton.mbLeft, gtShiftStateX.ssCtrl, 5, 6);
			viewerSink.OnViewerMouseMove(gtShiftStateX.ssShift, 7, 8);
			viewerSink.OnViewerMouseUp(TxgtMouseButton.mbRight, gtShiftStateX.ssAlt, 9, 10);
			printerSink.OnShow();
			printerSink.OnClose();

			Assert.Equal(new[] {
				"down mbLeft ssCtrl 5,6",
				"move ssShift 7,8",
				"up mbRight ssAlt 9,10",
				"show",
				"close" }, seen);
		}
	}
}
