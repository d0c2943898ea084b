/*
 * Drives UiButton, UiCheckBox, UiRadioButton and UiLabel on real forms through the Ui helpers and
 * checks their state and the events they raise. Each test shows its controls on a form and closes
 * the form in a finally block, so a failed assertion does not leave the form open. The check box
 * look test compares two snapshots pixel by pixel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.SharpUI.Input;
using Xunit;

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// Buttons, check boxes, radio buttons and labels on a form.
	/// </summary>
	public class ButtonTests : FormTests
	{
		[Fact]
		public void ButtonClickedByMouseOrSpaceRaisesClickAndGivesTheFormItsResult()
		{
			UiButton button = new UiButton();
			button.Text = "OK";
			button.DialogResult = DialogResult.OK;
			int clicks = 0;
			button.Click += delegate { clicks++; };
			Form form = Ui.Show(button);
			try
			{
				Ui.Click(button, new Point(10, 10));
				Assert.Equal(1, clicks);
				// A button with a DialogResult hands that result to its form when it is clicked.
				Assert.Equal(DialogResult.OK, form.DialogResult);

				// The result is reset, so that the space press starts from None.
				form.DialogResult = DialogResult.None;
				Ui.Key(button, Keys.Space);
				Assert.Equal(2, clicks);

				// A press that ends outside the button is no click.
				Cursor.Position = button.PointToScreen(new Point(10, 10));
				// Ui.Call reaches the protected OnMouseDown and OnMouseUp by name. Before each
				// event the cursor is put at the event's point, the second time 50 pixels past the
				// button's right edge.
				Ui.Call(button, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0));
				Cursor.Position = button.PointToScreen(new Point(button.Width + 50, 10));
				Ui.Call(button, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, button.Width + 50, 10, 0));
				Assert.Equal(2, clicks);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void CheckBoxTogglesAndCyclesThroughThreeStates()
		{
			UiCheckBox check = new UiCheckBox();
			check.Text = "Case sensitive";
			int changed = 0;
			check.CheckedChanged += delegate { changed++; };
			Form form = Ui.Show(check);
			try
			{
				Ui.Click(check, new Point(5, 10));
				Assert.True(check.Checked);
				Ui.Click(check, new Point(5, 10));
				Assert.False(check.Checked);
				Assert.Equal(2, changed);

				// With ThreeState the states cycle from Unchecked to Checked, to Indeterminate,
				// and back to Unchecked, so two clicks give Indeterminate and a third gives
				// Unchecked.
				check.ThreeState = true;
				Ui.Click(check, new Point(5, 10));
				Ui.Click(check, new Point(5, 10));
				Assert.Equal(CheckState.Indeterminate, check.CheckState);
				Ui.Click(check, new Point(5, 10));
				Assert.Equal(CheckState.Unchecked, check.CheckState);
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// A drawn check box whose style has a true text and no false text shows the text when
		/// checked and the plain box when unchecked.
		/// </summary>
		[Fact]
		public void CheckBoxShowsItsTrueTextOnlyWhenChecked()
		{
			UiCheckBox plain = new UiCheckBox();
			UiCheckBox texted = new UiCheckBox();
			plain.FlatStyle = texted.FlatStyle = UiFlatStyle.Office2007;
			texted.Styles.CheckBoxStyle.Normal.TextFormat.TrueText = "X";
			Form form = Ui.Show(new UiButton(), plain, texted);
			try
			{
				// The cursor is sent to the screen's bottom-right corner, away from the controls,
				// so no hover look differs between the two snapshots.
				Cursor.Position = new Point(Screen.PrimaryScreen.Bounds.Right - 1, Screen.PrimaryScreen.Bounds.Bottom - 1);
				Assert.True(SameLook(plain, texted));
				plain.Checked = texted.Checked = true;
				// Pump lets the repaint after the Checked change run before the snapshots are
				// taken.
				Ui.Pump();
				Assert.False(SameLook(plain, texted));
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// Pixels are read over the first bitmap's size only, so the second bitmap must be at least
		/// as large.
		/// </summary>
		private static bool SameLook(Control first, Control second)
		{
			using (Bitmap a = Ui.Snapshot(first))
			using (Bitmap b = Ui.Snapshot(second))
			{
				for (int x = 0; x < a.Width; x++)
					for (int y = 0; y < a.Height; y++)
						if (a.GetPixel(x, y) != b.GetPixel(x, y))
							return false;
			}
			return true;
		}

		[Fact]
		public void RadioButtonCheckedByClickUnchecksItsSiblings()
		{
			UiRadioButton first = new UiRadioButton();
			UiRadioButton second = new UiRadioButton();
			first.Text = "Fit window";
			second.Text = "Actual size";
			Form form = Ui.Show(first, second);
			try
			{
				first.Checked = true;
				Ui.Click(second, new Point(5, 10));
				Assert.True(second.Checked);
				Assert.False(first.Checked);
				// The newly checked button takes the tab stop and its sibling loses it.
				Assert.True(second.TabStop);
				Assert.False(first.TabStop);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void LabelShowsItsTextAndGrowsWithItWhenAutoSized()
		{
			UiLabel label = new UiLabel();
			label.AutoSize = true;
			Form form = Ui.Show(label);
			try
			{
				label.Text = "A";
				// The width with one character, kept to compare against the width after the longer
				// text.
				int narrow = label.Width;
				label.Text = "A much longer caption for the label";
				// Pump lets the auto-size layout run before Width is read.
				Ui.Pump();
				Assert.Equal("A much longer caption for the label", label.Text);
				Assert.True(label.Width > narrow);
			}
			finally
			{
				form.Close();
			}
		}
	}
}
