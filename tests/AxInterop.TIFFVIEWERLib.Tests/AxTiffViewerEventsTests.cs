/*
 * Checks the TIFF viewer's events from both sides of the control's event interface. Three tests
 * call an AxTiffViewerEventMulticaster and watch the AxTiffViewer wrapper's events, checking the
 * sender and each argument. The last test builds one sink helper per delegate and calls every
 * event on every helper.
 */
using System;
using System.Collections.Generic;
using AxTIFFVIEWERLib;
using TIFFVIEWERLib;
using Xunit;

namespace AxInterop.TIFFVIEWERLib.Tests
{
	// The control calls the event sink through _DTiffViewerEvents; the multicaster hands each call
	// on to the wrapper, whose events reach the program's handlers.
	public class AxTiffViewerEventsTests
	{
		[Fact]
		public void MouseEventsReachTheViewerWithTheirArguments()
		{
			using (var viewer = new AxTiffViewer())
			{
				_DTiffViewerEvents sink = new AxTiffViewerEventMulticaster(viewer);
				var seen = new List<string>();
				viewer.MouseDownEvent += (sender, e) => { Assert.Same(viewer, sender); seen.Add($"down {e.button} {e.shift} {e.x} {e.y}"); };
				viewer.MouseMoveEvent += (sender, e) => { Assert.Same(viewer, sender); seen.Add($"move {e.button} {e.shift} {e.x} {e.y}"); };
				viewer.MouseUpEvent += (sender, e) => { Assert.Same(viewer, sender); seen.Add($"up {e.button} {e.shift} {e.x} {e.y}"); };

				sink.MouseDown(1, 2, 30, 40);
				// -5 and 70000 check that signed and large coordinates arrive unchanged; 70000
				// does not fit in 16 bits.
				sink.MouseMove(0, 1, -5, 70000);
				sink.MouseUp(2, 4, 31, 41);

				Assert.Equal(new[] { "down 1 2 30 40", "move 0 1 -5 70000", "up 2 4 31 41" }, seen);
			}
		}

		[Fact]
		public void ClickDblClickAndThumbnailCompleteReachTheViewer()
		{
			using (var viewer = new AxTiffViewer())
			{
				_DTiffViewerEvents sink = new AxTiffViewerEventMulticaster(viewer);
				var seen = new List<string>();
				viewer.ClickEvent += (sender, e) => { Assert.Same(viewer, sender); seen.Add("click"); };
				viewer.DblClick += (sender, e) => { Assert.Same(viewer, sender); seen.Add("dblclick"); };
				viewer.ThumbnailComplete += (sender, e) => { Assert.Same(viewer, sender); seen.Add("complete"); };

				sink.Click();
				sink.DblClick();
				sink.ThumbnailComplete();

				Assert.Equal(new[] { "click", "dblclick", "complete" }, seen);
			}
		}

		[Fact]
		public void ThumbnailProcessingReachesTheViewerWithItsProgressEachTimeAnew()
		{
			using (var viewer = new AxTiffViewer())
			{
				_DTiffViewerEvents sink = new AxTiffViewerEventMulticaster(viewer);
				// The argument objects themselves are kept and are read only after both raises; if
				// one object were reused, seen[0].iCurValue would read 6 and not 3.
				var seen = new List<_DTiffViewerEvents_ThumbnailProcessingEvent>();
				viewer.ThumbnailProcessing += (sender, e) => { Assert.Same(viewer, sender); seen.Add(e); };

				sink.ThumbnailProcessing(3, 12);
				sink.ThumbnailProcessing(6, 12);

				Assert.Equal(2, seen.Count);
				Assert.Equal(3, seen[0].iCurValue);
				Assert.Equal(12, seen[0].iMax);
				Assert.Equal(6, seen[1].iCurValue);
				Assert.Equal(12, seen[1].iMax);
			}
		}

		// The event provider gives each handler its own sink helper holding that one delegate; the
		// control calls every event on every helper.
		[Fact]
		public void EachSinkHelperRaisesOnlyItsOwnDelegateWithTheArguments()
		{
			var seen = new List<string>();
			var helpers = new List<_DTiffViewerEvents_SinkHelper>();
			// Each call makes a new helper through its non-public constructor and records it, so
			// the loop below reaches every helper.
			Func<_DTiffViewerEvents_SinkHelper> newHelper = () =>
			{
				var helper = (_DTiffViewerEvents_SinkHelper)Activator.CreateInstance(typeof(_DTiffViewerEvents_SinkHelper), true);
				helpers.Add(helper);
				return helper;
			};
			// Each helper gets exactly one delegate, and its other delegate fields stay unset.
			newHelper().m_ClickDelegate = () => seen.Add("click");
			newHelper().m_DblClickDelegate = () => seen.Add("dblclick");
			newHelper().m_MouseDownDelegate = (button, shift, x, y) => seen.Add($"down {button} {shift} {x} {y}");
			newHelper().m_MouseMoveDelegate = (button, shift, x, y) => seen.Add($"move {button} {shift} {x} {y}");
			newHelper().m_MouseUpDelegate = (button, shift, x, y) => seen.Add($"up {button} {shift} {x} {y}");
			newHelper().m_ThumbnailProcessingDelegate = (iCurValue, iMax) => seen.Add($"processing {iCurValue} {iMax}");
			newHelper().m_ThumbnailCompleteDelegate = () => seen.Add("complete");

			// A helper drops each event whose delegate is unset, so every event is recorded once,
			// by its own helper. The order of seen follows the order in which the helpers were
			// made, which matches the order of the calls here.
			foreach (_DTiffViewerEvents sink in helpers)
			{
				sink.Click();
				sink.DblClick();
				sink.MouseDown(1, 2, 30, 40);
				sink.MouseMove(0, 1, -5, 70000);
				sink.MouseUp(2, 4, 31, 41);
				sink.ThumbnailProcessing(3, 12);
				sink.ThumbnailComplete();
			}

			// Seven entries from 49 calls: seven helpers, each sent seven events.
			Assert.Equal(new[] { "click", "dblclick", "down 1 2 30 40", "move 0 1 -5 70000", "up 2 4 31 41", "processing 3 12", "complete" }, seen);
		}
	}
}
