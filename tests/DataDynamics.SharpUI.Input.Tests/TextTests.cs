using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;
using Xunit;

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// Text boxes, masks and combo boxes on a form.
	/// </summary>
	public class TextTests : FormTests
	{
		[Fact]
		public void TextBoxTakesTypedTextInItsInnerBoxAndKeepsIt()
		{
			UiTextBox box = new UiTextBox();
			UiButton other = new UiButton();
			int changes = 0;
			box.TextChanged += delegate { changes++; };
			Form form = Ui.Show(box, other);
			try
			{
				Control inner = box.Controls[0];
				inner.Focus();
				Ui.Pump();
				Assert.True(box.Focused);
				Assert.True(box.ClientRectangle.Contains(inner.Bounds));

				Ui.Type(inner, "index");
				Assert.Equal("index", box.Text);
				Assert.Equal(5, changes);

				// Without the focus the box draws its text itself and keeps it.
				other.Focus();
				Ui.Pump();
				Assert.False(box.ClientRectangle.IntersectsWith(inner.Bounds));
				Assert.Equal("index", box.Text);

				// Taken off the form, it lets go of its styles last.
				box.Dispose();
				Assert.Equal(1, form.Controls.Count);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void MaskTakesOnlyTheCharactersItsPlacesAllowAndSkipsItsLiterals()
		{
			UiTextBox box = new UiTextBox();
			box.Mask = ">??-##";
			Form form = Ui.Show(box);
			try
			{
				Control inner = box.Controls[0];
				inner.Focus();
				Ui.Pump();
				Assert.Equal("__-__", inner.Text);

				Ui.Type(inner, "1ab2x3");
				Assert.Equal("AB-23", inner.Text);
				Assert.Equal("AB23", box.Value);
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// Without literals, copy and cut take only the characters entered in the selection.
		/// </summary>
		[Fact]
		public void MaskCopiesAndCutsOnlyTheSelectedCharacters()
		{
			UiTextBox box = new UiTextBox();
			box.Mask = ">??-##";
			Form form = Ui.Show(box);
			try
			{
				TextBox inner = (TextBox)box.Controls[0];
				inner.Focus();
				Ui.Pump();
				Ui.Type(inner, "ab23");
				inner.Select(3, 2);
				box.Copy();
				Assert.Equal("23", Clipboard.GetText());
				inner.Select(0, 3);
				box.Cut();
				Assert.Equal("AB", Clipboard.GetText());
				Assert.Equal("23", box.Value);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void ComboBoxSelectsByKeysAndFromItsDropDownList()
		{
			UiComboBox combo = new UiComboBox();
			combo.DropDownStyle = ComboBoxStyle.DropDownList;
			combo.Items.Add("Archive");
			combo.Items.Add("In place");
			combo.Items.Add("Copy");
			int changes = 0;
			combo.SelectedIndexChanged += delegate { changes++; };
			Form form = Ui.Show(combo);
			try
			{
				combo.Focus();
				Ui.DialogKey(combo, Keys.Down);
				Assert.Equal(0, combo.SelectedIndex);
				Assert.Equal("Archive", combo.Text);
				Ui.DialogKey(combo, Keys.End);
				Assert.Equal("Copy", combo.Text);
				Assert.Equal(2, changes);

				combo.OpenDropDown();
				Ui.Pump();
				UiListBox list = Ui.FindOpen<UiListBox>();
				Assert.NotNull(list);
				Assert.Equal(3, list.Items.Count);
				Point item = list.GetItemBounds(1, list.ClientRectangle).Location;
				item.Offset(10, 3);
				Ui.Click(list, item);
				Assert.Equal(1, combo.SelectedIndex);
				Assert.Equal("In place", combo.Text);
				Assert.False(list.Visible && list.FindForm().Visible);

				// The list borrows the combo's styles: it opens again after it was closed.
				combo.OpenDropDown();
				Ui.Pump();
				Assert.Equal(3, Ui.FindOpen<UiListBox>().Items.Count);
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
			}
		}

		/// <summary>
		/// A letter typed on the last item goes round to the first item with that initial; a list
		/// of one item finds it.
		/// </summary>
		[Fact]
		public void ComboBoxSearchFromTheLastItemStartsAtTheFirst()
		{
			UiComboBox combo = new UiComboBox();
			combo.DropDownStyle = ComboBoxStyle.DropDownList;
			combo.Items.Add("Archive");
			combo.Items.Add("Append");
			combo.Items.Add("Copy");
			Form form = Ui.Show(combo);
			try
			{
				combo.SelectedIndex = 2;
				Ui.Call(combo, "OnKeyPress", new KeyPressEventArgs('a'));
				Assert.Equal(0, combo.SelectedIndex);
				combo.Items.RemoveAt(2);
				combo.Items.RemoveAt(1);
				Assert.Equal(0, combo.FindStringExact("archive", 0));
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void BoundComboBoxLetsItsListBecomeEmpty()
		{
			System.ComponentModel.BindingList<string> places = new System.ComponentModel.BindingList<string>();
			places.Add("Archive");
			UiComboBox combo = new UiComboBox();
			Form form = Ui.Show(combo);
			try
			{
				combo.DataSource = places;
				Assert.Equal(0, combo.SelectedIndex);
				places.RemoveAt(0);
				Ui.Pump();
				Assert.Equal(-1, combo.SelectedIndex);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void ClearedDateComboStaysEmptyWhenItsMinimumIsSet()
		{
			UiCalendarCombo combo = new UiCalendarCombo();
			Form form = Ui.Show(combo);
			try
			{
				combo.Text = "";
				int changes = 0;
				combo.ValueChanged += delegate { changes++; };
				combo.MinDate = new DateTime(2000, 1, 1);
				Assert.Equal("", combo.Text);
				Assert.Equal(0, changes);
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// The base control with a button has no styles of its own: its editor area is then the
		/// content area less a pixel's frame.
		/// </summary>
		[Fact]
		public void ControlWithButtonAndNoStylesPlacesItsEditorInItsContentArea()
		{
			BareControlWithButton control = new BareControlWithButton();
			Form form = Ui.Show(control);
			try
			{
				Rectangle editor = control.Editor;
				Assert.False(editor.IsEmpty);
				Assert.True(control.ClientRectangle.Contains(editor));
			}
			finally
			{
				form.Close();
			}
		}

		private class BareControlWithButton : UiControlWithButtonBase
		{
			public Rectangle Editor { get { return EditorRectangle; } }
		}
	}
}
