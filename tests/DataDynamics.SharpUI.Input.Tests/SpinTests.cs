/*
 * Drives UiNumericEditBox and UiTimePicker on a shown form through typed text, keys and presses on
 * the spin buttons that Upper and Lower locate, then checks the resulting values and change
 * events. The inner TextBox, the first child control, is focused and pumped before any typing. The
 * time picker tests set the caret and call OnMouseUp, so the picker takes the part of the time
 * under the caret as the one its buttons spin.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;
using Xunit;

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// The numeric box and the time picker: spin boxes on a form.
	/// </summary>
	public class SpinTests : FormTests
	{
		[Fact]
		public void NumericBoxKeepsItsBoundsForSetTypedAndSpunValues()
		{
			UiNumericEditBox box = new UiNumericEditBox();
			box.Width = 200;
			box.Maximum = 50;
			box.Minimum = -10;
			box.Increment = 20;
			double reported = 0;
			box.ValueChanged += delegate { reported = box.Value; };
			Form form = Ui.Show(box);
			try
			{
				// 70 is above Maximum 50, yet the handler reads 50, so the value is clamped before
				// ValueChanged is raised.
				box.Value = 70;
				Assert.Equal(50d, reported);

				TextBox inner = (TextBox)box.Controls[0];
				inner.Focus();
				Ui.Pump();
				inner.SelectAll();
				// Only "9" stays: the letter is dropped, and so is the second 9, which would have
				// made 99.
				Ui.Type(inner, "9x9");
				Assert.Equal("9", inner.Text);
				Assert.Equal(9d, box.Value);

				// The spin buttons step by Increment and stop at the bounds.
				Ui.Click(box, Upper(box));
				// 9 plus Increment 20 gives 29. Two more presses give 49 and then 50, which is
				// held at Maximum.
				Assert.Equal(29d, box.Value);
				Ui.Click(box, Upper(box));
				Ui.Click(box, Upper(box));
				Assert.Equal(50d, box.Value);
				Ui.Call(inner, "OnKeyDown", new KeyEventArgs(Keys.Down));
				Ui.Call(inner, "OnKeyUp", new KeyEventArgs(Keys.Down));
				// The Down arrow steps one Increment down, from 50 to 30.
				Assert.Equal(30d, box.Value);
				for (int i = 0; i < 3; i++)
					Ui.Click(box, Lower(box));
				// 30 becomes 10, then -10, and the third press stays at Minimum.
				Assert.Equal(-10d, box.Value);
				Assert.Equal(-10d, reported);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void NumericBoxKeepsTheDigitsLeftByACutAndReportsEachChangeOnce()
		{
			UiNumericEditBox box = new UiNumericEditBox();
			box.Width = 200;
			box.Value = 1234;
			int changes = 0;
			box.ValueChanged += delegate { changes++; };
			UiButton other = new UiButton();
			Form form = Ui.Show(box, other);
			try
			{
				TextBox inner = (TextBox)box.Controls[0];
				inner.Focus();
				Ui.Pump();
				inner.SelectionStart = 4;
				inner.SelectionLength = 0;
				Ui.Type(inner, "5");
				Assert.Equal(12345d, box.Value);
				Assert.Equal(1, changes);

				// Selects "345" of "12345", so the cut leaves "12".
				inner.SelectionStart = 2;
				inner.SelectionLength = 3;
				Ui.Call(inner, "OnKeyDown", new KeyEventArgs(Keys.Control | Keys.X));
				Ui.Pump();
				Assert.Equal("12", inner.Text);
				Assert.Equal(12d, box.Value);

				// With a display format the box is edited in its plain digits.
				box.Format = "#,##0.00";
				// Focus goes to the other button and back, so the box leaves editing under its
				// format and then enters editing again.
				other.Focus();
				Ui.Pump();
				inner.Focus();
				Ui.Pump();
				Assert.Equal("12", inner.Text);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void NumericBoxRepeatsOnTheFormsThreadWhileASpinButtonIsHeld()
		{
			UiNumericEditBox box = new UiNumericEditBox();
			box.Width = 200;
			int uiThread = System.Threading.Thread.CurrentThread.ManagedThreadId;
			int steps = 0;
			bool elsewhere = false;
			box.ValueChanged += delegate
			{
				steps++;
				// Records whether any ValueChanged ran off the thread that built the form.
				elsewhere |= System.Threading.Thread.CurrentThread.ManagedThreadId != uiThread;
			};
			Form form = Ui.Show(box);
			try
			{
				// The pointer stays off the box: a move over it with no button down (the test
				// presses none on the display) would end the press.
				Point upper = Upper(box);
				Cursor.Position = form.PointToScreen(new Point(form.ClientSize.Width + 50, 0));
				Ui.Call(box, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, upper.X, upper.Y, 0));
				// Holding for 1.5 seconds while pumping gives the repeat time to step more than
				// twice.
				DateTime end = DateTime.Now.AddSeconds(1.5);
				while (DateTime.Now < end)
				{
					Application.DoEvents();
					System.Threading.Thread.Sleep(10);
				}
				Ui.Call(box, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, upper.X, upper.Y, 0));
				Assert.True(steps > 2);
				Assert.False(elsewhere);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void TimePickerSpinsThePartUnderTheCaret()
		{
			UiTimePicker picker = new UiTimePicker();
			picker.CustomFormat = "hh:mm";
			picker.Value = new DateTime(2000, 1, 1, 23, 59, 0);
			int changes = 0;
			picker.ValueChanged += delegate { changes++; };
			Form form = Ui.Show(picker);
			try
			{
				TextBox inner = (TextBox)picker.Controls[0];
				inner.Focus();
				Ui.Pump();
				// The caret, where a click puts it, chooses the part the buttons spin.
				inner.SelectionStart = 0;
				Ui.Call(inner, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
				Ui.Click(picker, Upper(picker));
				// A caret at 0 is in the hours: 23 steps up to 00 and the minutes stay 59.
				Assert.Equal(new TimeSpan(0, 59, 0), picker.Value.TimeOfDay);
				inner.SelectionStart = 4;
				Ui.Call(inner, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
				Ui.Click(picker, Lower(picker));
				// A caret at 4 is in the minutes, and 59 steps down to 58.
				Assert.Equal(new TimeSpan(0, 58, 0), picker.Value.TimeOfDay);
				Assert.Equal(2, changes);

				Ui.Type(inner, "7");
				// Typing 7 replaces the 8 of 58, which gives 57.
				Assert.Equal(new TimeSpan(0, 57, 0), picker.Value.TimeOfDay);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void TimePickerLeavesTheCaretWhereARefusedDigitWasTyped()
		{
			UiTimePicker picker = new UiTimePicker();
			picker.CustomFormat = "hh:mm";
			picker.Value = new DateTime(2000, 1, 1, 18, 49, 0);
			Form form = Ui.Show(picker);
			try
			{
				TextBox inner = (TextBox)picker.Controls[0];
				inner.Focus();
				Ui.Pump();
				inner.SelectionStart = 3;
				Ui.Type(inner, "72");
				// At the first minute digit of 18:49, a 7 would make 79 and is refused. The caret
				// stays put, so the 2 lands there and gives 29.
				Assert.Equal(new TimeSpan(18, 29, 0), picker.Value.TimeOfDay);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void TimePickerKeepsTheAfternoonWhileAMinuteIsTyped()
		{
			UiTimePicker picker = new UiTimePicker();
			picker.CustomFormat = "hh:mm tt";
			picker.Value = new DateTime(2000, 1, 1, 13, 30, 0);
			Form form = Ui.Show(picker);
			try
			{
				TextBox inner = (TextBox)picker.Controls[0];
				inner.Focus();
				Ui.Pump();
				inner.SelectionStart = 3;
				Ui.Type(inner, "4");
				// The hour shows as 01 under hh. Typing 4 at the first minute digit gives 40 and
				// keeps the hour at 13, not 1.
				Assert.Equal(new TimeSpan(13, 40, 0), picker.Value.TimeOfDay);
				// Noon stays noon.
				picker.Value = new DateTime(2000, 1, 1, 12, 5, 0);
				inner.SelectionStart = 4;
				Ui.Type(inner, "7");
				// Typing 7 over the 5 of 12:05 gives 12:07, not 00:07.
				Assert.Equal(new TimeSpan(12, 7, 0), picker.Value.TimeOfDay);
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// The spin buttons stand one over the other at the right end of the box.
		/// </summary>
		private static Point Upper(Control spin)
		{
			return new Point(spin.Width - 6, 4);
		}

		private static Point Lower(Control spin)
		{
			// Both points lie 6 pixels in from the right: 4 pixels below the top for the upper
			// button and 4 above the bottom for the lower one.
			return new Point(spin.Width - 6, spin.Height - 4);
		}
	}
}
