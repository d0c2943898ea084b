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
				Assert.Equal(7, scrolls);
				Assert.Equal(5, changes);

				// A value out of the range is refused.
				Assert.Throws<RankException>(delegate { slider.Value = 31; });

				// A click right of the thumb pages on.
				Ui.Click(slider, new Point(slider.Width * 3 / 4, 12));
				Assert.Equal(10, slider.Value);

				// The thumb dragged past the end stops at Maximum.
				Ui.Click(slider, new Point(slider.Width * 3 / 4, 12));
				Assert.Equal(20, slider.Value);
				Point thumb = new Point(slider.Width * 2 / 3, 12);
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
	}
}
