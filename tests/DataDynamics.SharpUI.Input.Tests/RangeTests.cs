/*
 * Drives UiSlider, UiScrollBar and UiProgressBar on a shown form through dialog keys, clicks and
 * mouse handlers called by reflection, then checks the values, event counts and painted pixels
 * that result. Each drag test first walks a point across the control until the private HitTest
 * returns a chosen code, presses there and moves far past the end, so what it measures is the
 * clamp to Minimum or Maximum. RedShare turns a snapshot of a progress bar into a per-cent reach
 * that can be checked against a range.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;
using Xunit;

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// Sliders, scroll bars and progress bars on a form.
	/// </summary>
	public class RangeTests : FormTests
	{
		[Fact]
		public void SliderMovesByKeysAndClicksWithinItsRange()
		{
			UiSlider slider = new UiSlider();
			slider.Maximum = 30;
			slider.LargeChange = 10;
			int scrolls = 0;
			int changes = 0;
			slider.Scroll += delegate { scrolls++; };
			slider.ValueChanged += delegate { changes++; };
			Form form = Ui.Show(slider);
			try
			{
				Ui.DialogKey(slider, Keys.Right);
				Assert.Equal(1, slider.Value);
				Ui.DialogKey(slider, Keys.PageDown);
				Ui.DialogKey(slider, Keys.PageDown);
				Ui.DialogKey(slider, Keys.PageDown);
				Ui.DialogKey(slider, Keys.PageDown);
				Assert.Equal(30, slider.Value);
				Ui.DialogKey(slider, Keys.Home);
				Ui.DialogKey(slider, Keys.Left);
				Assert.Equal(0, slider.Value);
				// Seven keys raise seven Scroll events, but only five change the value: Right to
				// 1, PageDown to 11, 21 and the clamped 30, and Home to 0. The fourth PageDown and
				// Left at 0 change nothing.
				Assert.Equal(7, scrolls);
				Assert.Equal(5, changes);

				// A value out of the range is refused.
				Assert.Throws<RankException>(delegate { slider.Value = 31; });

				// A click right of the thumb pages on.
				Ui.Click(slider, new Point(slider.Width * 3 / 4, 12));
				// From 0 the thumb sits at the left, so a click three quarters across lands right
				// of it and adds one LargeChange of 10.
				Assert.Equal(10, slider.Value);

				// The thumb dragged past the end stops at Maximum.
				Ui.Click(slider, new Point(slider.Width * 3 / 4, 12));
				Assert.Equal(20, slider.Value);
				Point thumb = new Point(slider.Width * 2 / 3, 12);
				// At value 20 of 30 the thumb lies near two thirds of the width, so the walk
				// starts there and moves left until HitTest returns 1. The X > 0 check stops it at
				// the edge.
				while (thumb.X > 0 && (int)Ui.Call(slider, "HitTest", thumb) != 1)
					thumb.X--;
				Ui.Call(slider, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, thumb.X, thumb.Y, 0));
				Ui.Call(slider, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, thumb.X + 500, thumb.Y, 0));
				Ui.Call(slider, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, thumb.X + 500, thumb.Y, 0));
				Assert.Equal(30, slider.Value);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void VerticalSliderPagesTowardAClickAboveItsThumb()
		{
			UiSlider slider = new UiSlider();
			slider.Orientation = Orientation.Vertical;
			slider.Maximum = 30;
			slider.LargeChange = 10;
			Form form = Ui.Show(slider);
			try
			{
				// Minimum stands at the bottom: the track above the thumb holds the higher values.
				Point above = new Point(slider.Width / 2, 1);
				// Walks down from the top until HitTest returns 2, the first point of the track
				// above the thumb.
				while ((int)Ui.Call(slider, "HitTest", above) != 2)
					above.Y++;
				// The cursor is put on the pressed point as well, because the repeat runs until
				// the thumb reaches the pointer.
				Cursor.Position = slider.PointToScreen(above);
				Ui.Call(slider, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, above.X, above.Y, 0));
				Assert.Equal(10, slider.Value);
				// Held, it repeats until the thumb reaches the pointer.
				DateTime end = DateTime.Now.AddSeconds(1);
				// Pumping messages with short sleeps for a second lets the repeat fire. The
				// pointer is near the top, so the value climbs to Maximum 30.
				while (DateTime.Now < end)
				{
					Application.DoEvents();
					System.Threading.Thread.Sleep(10);
				}
				Ui.Call(slider, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, above.X, above.Y, 0));
				Assert.Equal(30, slider.Value);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void ScrollBarStepsPagesAndDragsWithinItsRange()
		{
			UiScrollBar bar = new UiScrollBar();
			bar.Width = 200;
			bar.LargeChange = 10;
			ScrollEventType last = ScrollEventType.EndScroll;
			// EndScroll is skipped so that last keeps the type of the step that moved the bar.
			bar.Scroll += delegate(object sender, ScrollEventArgs e) { if (e.Type != ScrollEventType.EndScroll) last = e.Type; };
			Form form = Ui.Show(bar);
			try
			{
				int y = bar.Height / 2;
				// The thumb stops one page before the end.
				Ui.DialogKey(bar, Keys.End);
				// End stops at 91, one LargeChange of 10 short of 101, the first value refused
				// below.
				Assert.Equal(91, bar.Value);
				Ui.Click(bar, new Point(3, y));
				Assert.Equal(90, bar.Value);
				Assert.Equal(ScrollEventType.SmallDecrement, last);
				Ui.Click(bar, new Point(bar.Width / 4, y));
				Assert.Equal(80, bar.Value);
				Assert.Equal(ScrollEventType.LargeDecrement, last);
				// A delta of -240 is two notches of 120, each one small step like the arrow's move
				// from 91 to 90, so 80 becomes 82.
				Ui.Call(bar, "OnMouseWheel", new MouseEventArgs(MouseButtons.None, 0, 0, 0, -240));
				Assert.Equal(82, bar.Value);
				Assert.Throws<RankException>(delegate { bar.Value = 101; });

				// The thumb dragged to the start stops at Minimum.
				Point thumb = new Point(bar.Width - 20, y);
				// At value 82 the thumb lies near the right end, so the walk starts 20 pixels in
				// and moves left until HitTest returns 5.
				while ((int)Ui.Call(bar, "HitTest", thumb) != 5)
					thumb.X--;
				Ui.Call(bar, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, thumb.X, y, 0));
				Ui.Call(bar, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, thumb.X - 500, y, 0));
				Assert.Equal(ScrollEventType.ThumbTrack, last);
				Ui.Call(bar, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, thumb.X - 500, y, 0));
				Assert.Equal(0, bar.Value);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void ScrollBarTrackKeepsItsLookWhenThePointerLeavesAnArrow()
		{
			UiScrollBar bar = new UiScrollBar();
			bar.Width = 200;
			bar.Value = 50;
			Form form = Ui.Show(bar);
			try
			{
				Point track = new Point(bar.Width / 4, bar.Height / 2);
				int before;
				using (Bitmap shown = Ui.Snapshot(bar))
					before = shown.GetPixel(track.X, track.Y).ToArgb();
				// The pointer goes over the left arrow and then leaves the bar. The track pixel a
				// quarter in, left of the thumb at 50, must be painted as before.
				Ui.Call(bar, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, 3, track.Y, 0));
				Ui.Call(bar, "OnMouseLeave", EventArgs.Empty);
				using (Bitmap shown = Ui.Snapshot(bar))
					Assert.Equal(before, shown.GetPixel(track.X, track.Y).ToArgb());
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void ProgressBarStepsToItsMaximumAndPaintsItsShare()
		{
			UiProgressBar bar = new UiProgressBar();
			bar.Width = 200;
			bar.Step = 30;
			bar.ProgressColor = Color.Red;
			Form form = Ui.Show(bar);
			try
			{
				bar.PerformStep();
				Assert.Equal(30, bar.Value);
				Assert.InRange(RedShare(bar), 20, 40);
				for (int i = 0; i < 3; i++)
					bar.PerformStep();
				Assert.Equal(100, bar.Value);
				Assert.InRange(RedShare(bar), 90, 100);
				Assert.ThrowsAny<Exception>(delegate { bar.Value = 101; });
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// How far the red progress reaches along the bar's middle row, in per cent of its width.
		/// </summary>
		private static int RedShare(Control bar)
		{
			using (Bitmap bitmap = Ui.Snapshot(bar))
			{
				int end = 0;
				for (int x = 0; x < bitmap.Width; x++)
				{
					Color c = bitmap.GetPixel(x, bitmap.Height / 2);
					// A pixel counts as progress when it is strongly red. end keeps the column
					// just after the last such pixel.
					if (c.R > 180 && c.G < 120 && c.B < 120)
						end = x + 1;
				}
				// Integer per cent: red up to x = 59 in a 200-pixel bitmap gives end 60 and a
				// share of 30.
				return end * 100 / bitmap.Width;
			}
		}
	}
}
