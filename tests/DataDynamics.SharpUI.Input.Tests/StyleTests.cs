/*
 * Checks that the input controls paint with the style of their current state, and that the styles
 * editor writes straight into a control's own styles. Each test shows its controls through Ui.Show
 * on a new form and closes that form in a finally block. Painted colours are read back by Middle,
 * which samples the centre pixel of a snapshot.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.SharpUI.Input;
using DataDynamics.SharpUI.Input.Design;
using Xunit;

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// The styles of the controls and the editor that sets them.
	/// </summary>
	public class StyleTests : FormTests
	{
		[Fact]
		public void ButtonPaintsWithTheStyleOfItsState()
		{
			UiButton button = new UiButton();
			button.Size = new Size(100, 30);
			UiControlStyle background = button.Styles.BackgroundStyle;
			background.Normal.BackColor = Color.Red;
			background.Hot.BackColor = Color.Blue;
			Form form = Ui.Show(button);
			try
			{
				// A state inherits what it does not set from the normal style.
				background.Normal.ForeColor = Color.Green;
				using (UiStyle hot = background.ResolvedHot)
				{
					Assert.Equal(Color.Blue, hot.BackColor);
					Assert.Equal(Color.Green, hot.ForeColor);
				}

				// Colours are compared by ToArgb because a named colour such as Color.Red is not
				// equal to the unnamed colour GetPixel returns, even when the channels match.
				Assert.Equal(Color.Red.ToArgb(), Middle(button).ToArgb());
				// The pointer goes to the button's centre, the same point Middle samples, before
				// the enter handler is raised and the form repaints.
				Cursor.Position = button.PointToScreen(new Point(50, 15));
				Ui.Call(button, "OnMouseEnter", EventArgs.Empty);
				Ui.Pump();
				Assert.Equal(Color.Blue.ToArgb(), Middle(button).ToArgb());
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void DisabledOffice2003ButtonKeepsItsBackColor()
		{
			UiButton button = new UiButton();
			button.Size = new Size(100, 30);
			button.FlatStyle = UiFlatStyle.Office2003;
			button.Styles.BackgroundStyle.Normal.BackColor = Color.Red;
			button.Enabled = false;
			Form form = Ui.Show(button);
			try
			{
				Assert.Equal(Color.Red.ToArgb(), Middle(button).ToArgb());
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void StylesEditorEditsTheControlsOwnStylesAndFlatStyle()
		{
			UiCheckBox check = new UiCheckBox();
			Form form = Ui.Show(check);
			UiControlStylesEditor editor = new UiControlStylesEditor(check);
			try
			{
				editor.Show();
				Ui.Pump();
				UiComboBox styles = (UiComboBox)Ui.Field(editor, "cmbControlStyles");
				PropertyGrid grid = (PropertyGrid)Ui.Field(editor, "propertyGrid1");
				Assert.Equal(check.Styles.Count, styles.Items.Count);
				Assert.Same(check.Styles[0].Normal, grid.SelectedObject);

				// The hot state of the second style.
				styles.SelectedIndex = 1;
				UiRadioButton hot = (UiRadioButton)Ui.Field(editor, "rbtHot");
				Ui.Click(hot, new Point(5, hot.Height / 2));
				Assert.Same(check.Styles[1].Hot, grid.SelectedObject);

				UiComboBox flat = (UiComboBox)Ui.Field(editor, "cmbFlatStyle");
				// The cast relies on the flat style combo listing its items in the enum's order.
				flat.SelectedIndex = (int)UiFlatStyle.Office2003;
				Assert.Equal(UiFlatStyle.Office2003, check.FlatStyle);
				Assert.Equal(1, editor.IsDirty);
			}
			finally
			{
				editor.Close();
				form.Close();
			}
		}

		/// <summary>
		/// For the 100 by 30 buttons above this samples (50, 15); the bitmap is disposed once the
		/// pixel is read.
		/// </summary>
		private static Color Middle(Control control)
		{
			using (Bitmap bitmap = Ui.Snapshot(control))
				return bitmap.GetPixel(control.Width / 2, control.Height / 2);
		}
	}
}
