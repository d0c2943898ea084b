using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;
using DataDynamics.SharpUI.Toolbars.Tests;
using Xunit;

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// The list box and the combos with their own drop-downs, on a form.
	/// </summary>
	public class ListTests : FormTests
	{
		[Fact]
		public void ListBoxSortsSelectsChecksAndScrollsItsItems()
		{
			UiListBox list = new UiListBox();
			list.Height = 80;
			list.ListBoxView = ListBoxView.CheckBoxList;
			for (int i = 20; i > 0; i--)
				list.Items.Add(1 << (i % 8), "Item " + i.ToString("00"));
			list.SortOrder = SortOrder.Ascending;
			int checks = 0;
			int selections = 0;
			list.ItemCheck += delegate { checks++; };
			list.SelectedIndexChanged += delegate { selections++; };
			Form form = Ui.Show(list);
			try
			{
				Assert.Equal("Item 01", list.Items[0].Text);

				// A click on an item's check box checks and selects it; Space unchecks it.
				Rectangle second = list.GetItemBounds(1, list.ClientRectangle);
				Ui.Click(list, new Point(second.Left + 6, second.Top + second.Height / 2));
				Assert.Equal(1, list.SelectedIndex);
				Assert.True(list.GetChecked(1));
				Assert.Equal(1 << 2, list.Value);
				Ui.Key(list, Keys.Down);
				Ui.Key(list, Keys.Space);
				Assert.Equal((1 << 2) | (1 << 3), list.Value);
				Assert.Equal(2, list.CheckedItems.Count);
				Ui.Key(list, Keys.Space);
				Assert.Equal(1, list.CheckedItems.Count);
				Assert.Equal(3, checks);

				// The selection stays in sight; the scroll bar moves the list back.
				Ui.Key(list, Keys.End);
				Assert.Equal(19, list.SelectedIndex);
				Assert.True(list.TopIndex > 0);
				int top = list.TopIndex;
				UiScrollBar bar = (UiScrollBar)list.Controls[0];
				Ui.Click(bar, new Point(bar.Width / 2, 3));
				Assert.Equal(top - 1, list.TopIndex);
				Assert.Equal(3, selections);
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// A list box's items, one shown with an image list, read back from the stream they were
		/// serialized to, with their own values and without the image list.
		/// </summary>
		[Fact]
		public void ListBoxItemsReadBackFromTheirSerializedStream()
		{
			UiListBox list = new UiListBox();
			UiListItem item = new UiListItem("Item 01", null, 2);
			list.Items.Add(item);
			item.ImageList = new ImageList();
			System.IO.MemoryStream stream = new System.IO.MemoryStream();
			BinaryFormatter formatter = new BinaryFormatter();
			formatter.Serialize(stream, list.Items);
			stream.Position = 0;
			UiListItemCollection copy = (UiListItemCollection)formatter.Deserialize(stream);
			Assert.Equal("Item 01", copy[0].Text);
			Assert.Equal(2, copy[0].ImageIndex);
		}

		/// <summary>
		/// A drop-down closes on a press outside it and on a second press on its arrow: the list
		/// learns of it through its mouse capture, the calculator through its deactivation.
		/// </summary>
		[Fact]
		public void ComboDropDownsCloseOnAPressOutsideThemOrOnTheirArrow()
		{
			UiComboBox list = new UiComboBox();
			list.Items.Add("One");
			list.Items.Add("Two");
			Form form = Ui.Show(list, new UiCalculatorCombo());
			try
			{
				foreach (UiComboBase combo in form.Controls)
				{
					Point arrow = combo.PointToScreen(new Point(combo.Width - 6, combo.Height / 2));
					XInput.Click(arrow);
					Assert.True(combo.IsDropDownOpened);
					XInput.Click(form.PointToScreen(new Point(300, 250)));
					Assert.False(combo.IsDropDownOpened);
					XInput.Click(arrow);
					Assert.True(combo.IsDropDownOpened);
					XInput.Click(arrow);
					Assert.False(combo.IsDropDownOpened);
				}
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void ColorComboReadsTypedColorsAndTakesTheOnePickedInItsDropDown()
		{
			UiColorCombo combo = new UiColorCombo();
			combo.Value = Color.Red;
			int changes = 0;
			combo.ValueChanged += delegate { changes++; };
			Form form = Ui.Show(combo);
			try
			{
				Assert.Equal("Red", combo.Text);
				Control edit = combo.Controls[0];
				edit.Focus();
				Ui.Pump();
				edit.Text = "0;128;255";
				Ui.Call(edit, "OnKeyUp", new KeyEventArgs(Keys.D5));
				Assert.Equal(Color.FromArgb(0, 128, 255).ToArgb(), combo.Value.ToArgb());
				edit.Text = "Blue";
				Ui.Call(edit, "OnKeyUp", new KeyEventArgs(Keys.E));
				Assert.Equal(Color.Blue, combo.Value);

				// A known color opens on the named colors; the one clicked is taken. (The list
				// selects what the mouse moves over: it is kept away.)
				Cursor.Position = new Point(Screen.PrimaryScreen.Bounds.Right - 1, Screen.PrimaryScreen.Bounds.Bottom - 1);
				combo.OpenDropDown();
				Ui.Pump();
				UiListBox names = Ui.FindOpen<UiListBox>();
				Assert.Equal(Color.Blue.Name, names.SelectedItem.Text);
				Rectangle item = names.GetItemBounds(names.TopIndex + 1, names.ClientRectangle);
				string picked = names.Items[names.TopIndex + 1].Text;
				Ui.Click(names, new Point(item.X + 30, item.Y + item.Height / 2));
				Assert.Equal(Color.FromName(picked), combo.Value);
				Assert.Equal(picked, combo.Text);
				Assert.Null(Ui.FindOpen<UiListBox>());
				Assert.Equal(3, changes);
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
			}
		}

		[Fact]
		public void ColorComboTabOpensByAClickAndItsPickIsTaken()
		{
			UiColorCombo combo = new UiColorCombo();
			combo.Value = Color.Blue;
			Form form = Ui.Show(combo);
			try
			{
				combo.OpenDropDown();
				Ui.Pump();
				UiTabView tabs = Ui.FindOpen<UiTabView>();
				Ui.Click(tabs, new Point(20, 12));
				Assert.Equal("Custom", tabs.SelectedTab.Caption);
				// The custom grid's first cell of its second row is red.
				Ui.Click(Ui.FindOpen<PictureBox>(), new Point(11, 30));
				Assert.Equal(Color.Red.ToArgb(), combo.Value.ToArgb());
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
			}
		}

		/// <summary>
		/// A tab view given a new collection of tabs selects the first tab added to it.
		/// </summary>
		[Fact]
		public void TabViewSelectsTheFirstTabAddedToANewCollection()
		{
			using (UiTabView tabs = new UiTabView())
			{
				tabs.Tabs = new TabPageCollection();
				tabs.Tabs.AddPage("Custom");
				Assert.Same(tabs.Tabs[0], tabs.SelectedTab);
			}
		}

		/// <summary>
		/// Tab in a drop-down of one panel (no tabs) goes on as a dialog key; Cancel in the color
		/// dialog picks no color.
		/// </summary>
		[Fact]
		public void ColorComboOfOnePanelTakesTabAndItsDialogCancelPicksNoColor()
		{
			UiColorCombo combo = new UiColorCombo();
			combo.ColorPanels = ColorPanels.Web;
			combo.Value = Color.Blue;
			Form form = Ui.Show(combo);
			try
			{
				Cursor.Position = new Point(Screen.PrimaryScreen.Bounds.Right - 1, Screen.PrimaryScreen.Bounds.Bottom - 1);
				combo.OpenDropDown();
				Ui.Pump();
				Control dropDown = Ui.FindOpen<UiListBox>().FindForm();
				Ui.DialogKey(dropDown, Keys.Tab);
				Ui.DialogKey(dropDown, Keys.Shift | Keys.Tab);
				Assert.Equal(Color.Blue, combo.Value);
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
			}

			ColorDialog dialog = new ColorDialog(Color.Red);
			dialog.Show();
			try
			{
				Ui.Pump();
				Control cancel = (Control)Ui.Field(dialog, "btnCancel");
				Ui.Click(cancel, new Point(5, 5));
				Assert.Equal(Color.Empty, dialog.SelectedColor);
			}
			finally
			{
				dialog.Close();
			}
		}

		[Fact]
		public void ColorComboShowsTheSwatchOfItsColorBesideTheText()
		{
			UiColorCombo combo = new UiColorCombo();
			combo.Value = Color.Red;
			Form form = Ui.Show(combo);
			try
			{
				using (Bitmap shown = Ui.Snapshot(combo))
					Assert.Equal(Color.Red.ToArgb(), shown.GetPixel(9, combo.Height / 2).ToArgb());
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void PictureComboShowsTheLoadedPictureAndClearsItFromItsDropDown()
		{
			string file = System.IO.Path.GetTempFileName();
			using (Bitmap red = new Bitmap(60, 40))
			{
				using (Graphics g = Graphics.FromImage(red))
					g.Clear(Color.Red);
				red.Save(file, System.Drawing.Imaging.ImageFormat.Png);
			}
			UiPictureCombo combo = new UiPictureCombo();
			int opened = 0;
			int cleared = 0;
			combo.FileOpened += delegate { opened++; };
			combo.ClearComplete += delegate { cleared++; };
			Form form = Ui.Show(combo);
			try
			{
				// A handler may refuse the file.
				PictureComboCancelEventHandler refuse = delegate(object sender, PictureComboCancelEventArgs e) { e.Cancel = true; };
				combo.FileOpening += refuse;
				combo.Load(file);
				Assert.Null(combo.Picture);
				combo.FileOpening -= refuse;
				combo.Load(file);
				Assert.Equal(1, opened);
				Assert.Equal(new Size(60, 40 + 29), combo.DropDownSize);

				combo.OpenDropDown();
				Ui.Pump();
				Form popup = (Form)Application.OpenForms[Application.OpenForms.Count - 1];
				using (Bitmap shown = Ui.Snapshot(popup))
					Assert.Equal(Color.Red.ToArgb(), shown.GetPixel(30, 20).ToArgb());

				// The third button of the row under the picture deletes it.
				int row = popup.ClientSize.Height - 27 + 2 + 12;
				Ui.Click(popup, new Point(2 + 2 * 26 + 8, row));
				Assert.Null(combo.Picture);
				Assert.Equal(1, cleared);
				// The last button closes it.
				Ui.Click(popup, new Point(2 + 3 * 26 + 8, row));
				Assert.False(combo.IsDropDownOpened);
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
				System.IO.File.Delete(file);
			}
		}

		/// <summary>
		/// Two releases inside the picture drop-down within 250 ms start two timers that take the
		/// mouse again: each fires once and is then disposed. A timer still pending when the
		/// drop-down closes never fires.
		/// </summary>
		[Fact]
		public void PictureDropDownFiresEachCaptureTimerOnceAndNoneAfterItCloses()
		{
			UiPictureCombo combo = new UiPictureCombo();
			Form form = Ui.Show(combo);
			try
			{
				combo.OpenDropDown();
				Ui.Pump();
				Form popup = (Form)Application.OpenForms[Application.OpenForms.Count - 1];
				Point inside = new Point(popup.ClientSize.Width / 2, 5);
				Cursor.Position = popup.PointToScreen(inside);
				int ticks = 0;
				int disposed = 0;
				for (int i = 0; i < 2; i++)
				{
					Ui.Call(popup, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, inside.X, inside.Y, 0));
					Timer timer = (Timer)Ui.Field(popup, "ResizeTimer");
					timer.Tick += delegate { ticks++; };
					timer.Disposed += delegate { disposed++; };
				}
				DateTime until = DateTime.Now.AddMilliseconds(1000);
				while (DateTime.Now < until)
					Application.DoEvents();
				Assert.Equal(2, ticks);
				Assert.Equal(2, disposed);

				// A release outside closes it: the timer an inside release started just before
				// never fires for the closed window.
				Ui.Call(popup, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, inside.X, inside.Y, 0));
				((Timer)Ui.Field(popup, "ResizeTimer")).Tick += delegate { ticks++; };
				Cursor.Position = popup.PointToScreen(new Point(popup.Width + 50, popup.Height + 50));
				Ui.Call(popup, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, popup.Width + 50, popup.Height + 50, 0));
				Assert.False(combo.IsDropDownOpened);
				until = DateTime.Now.AddMilliseconds(600);
				while (DateTime.Now < until)
					Application.DoEvents();
				Assert.Equal(2, ticks);
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
			}
		}

		[Fact]
		public void CalculatorComboWorksOutTheSumStartedInItsBox()
		{
			UiCalculatorCombo combo = new UiCalculatorCombo();
			combo.Value = 12;
			int changes = 0;
			combo.ValueChanged += delegate { changes++; };
			Form form = Ui.Show(combo);
			try
			{
				Control edit = combo.Controls[0];
				edit.Focus();
				Ui.Pump();
				// An operator key in the box opens the calculator with the sum begun.
				Ui.Call(edit, "OnKeyDown", new KeyEventArgs(Keys.Add));
				Ui.Pump();
				foreach (string key in new string[] { "3", "=", "*", "2", "=", "MS", "C" })
					Press(key);
				Assert.Equal(0d, combo.Value);
				Press("MR");
				Assert.Equal(30d, combo.Value);
				Assert.True(changes >= 3);
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
			}
		}

		/// <summary>
		/// A one-operand key works on the entry and leaves the sum begun before it pending; the
		/// next digit starts a new entry. An entry begun with the separator reads as 0.
		/// </summary>
		[Fact]
		public void CalculatorKeepsTheSumPendingAcrossAOneOperandKey()
		{
			UiCalculatorCombo combo = new UiCalculatorCombo();
			Form form = Ui.Show(combo);
			try
			{
				combo.OpenDropDown();
				Ui.Pump();
				foreach (string key in new string[] { "5", "+", "9", "sqr", "=" })
					Press(key);
				Assert.Equal(8d, combo.Value);
				foreach (string key in new string[] { "9", "sqr", "4", "+", "1", "=" })
					Press(key);
				Assert.Equal(5d, combo.Value);
				foreach (string key in new string[] { "C", ".", "+/-", ".", "5" })
					Press(key);
				Assert.Equal(0.5d, combo.Value);
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
			}
		}

		[Fact]
		public void CalculatorOpensLargeEnoughForEveryKey()
		{
			UiCalculatorCombo combo = new UiCalculatorCombo();
			Form form = Ui.Show(combo);
			try
			{
				combo.OpenDropDown();
				Ui.Pump();
				Form calculator = Application.OpenForms[Application.OpenForms.Count - 1];
				foreach (Control button in calculator.Controls)
					Assert.True(calculator.ClientRectangle.Contains(button.Bounds), button.Text);
			}
			finally
			{
				combo.CloseDropDown();
				form.Close();
			}
		}

		[Fact]
		public void ColorPanelTakesTheCellClickedOrMovedTo()
		{
			UiColorPanel panel = new UiColorPanel();
			int changes = 0;
			panel.ValueChanged += delegate { changes++; };
			Form form = Ui.Show(panel);
			try
			{
				Assert.Equal(Color.White.ToArgb(), panel.Value.ToArgb());
				Point middle = new Point(panel.Width / 2, 214 / 2);
				Color shown;
				using (Bitmap bitmap = Ui.Snapshot(panel))
					shown = bitmap.GetPixel(middle.X, middle.Y);
				Assert.Equal(shown.ToArgb(), panel.HitTest(middle).ToArgb());
				Ui.Click(panel, middle);
				Assert.Equal(shown.ToArgb(), panel.Value.ToArgb());

				Ui.DialogKey(panel, Keys.Right);
				Assert.NotEqual(shown.ToArgb(), panel.Value.ToArgb());
				Ui.DialogKey(panel, Keys.Left);
				Assert.Equal(shown.ToArgb(), panel.Value.ToArgb());
				Assert.Equal(3, changes);

				// A color out of the palette selects nothing.
				panel.Value = Color.FromArgb(1, 2, 3);
				Assert.Equal(Color.Empty, panel.Value);
				panel.Value = Color.Black;
				Assert.Equal(Color.Black.ToArgb(), panel.Value.ToArgb());
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// A combo bound to a list keeps each check mark on its row when rows of the list go or come.
		/// </summary>
		[Fact]
		public void BoundComboKeepsItsCheckMarksOnTheirRows()
		{
			BindingList<string> rows = new BindingList<string>(new List<string> { "a", "b", "c", "d" });
			UiComboBox combo = new UiComboBox();
			combo.DropDownStyle = ComboBoxStyle.DropDownList;
			combo.DropDownView = ListBoxView.CheckBoxList;
			Form form = Ui.Show(combo);
			try
			{
				combo.DataSource = rows;
				combo.SetChecked(1, true);
				combo.SetChecked(3, true);
				// "c" goes: "b" and "d" stay checked, now at 1 and 2.
				rows.RemoveAt(2);
				Assert.Equal(new bool[] { false, true, true }, Checks(combo));
				// "x" comes in before "b": "b" and "d" stay checked, now at 2 and 3.
				rows.Insert(1, "x");
				Assert.Equal(new bool[] { false, false, true, true }, Checks(combo));
			}
			finally
			{
				form.Close();
			}
		}

		private static bool[] Checks(UiComboBox combo)
		{
			bool[] checks = new bool[combo.Items.Count];
			for (int i = 0; i < checks.Length; i++)
				checks[i] = combo.GetChecked(i);
			return checks;
		}

		/// <summary>
		/// Clicks the button of the open calculator that bears the text.
		/// </summary>
		private static void Press(string text)
		{
			Form calculator = Application.OpenForms[Application.OpenForms.Count - 1];
			foreach (Control button in calculator.Controls)
			{
				if (button is UiButton && button.Text == text)
				{
					Ui.Click(button, new Point(button.Width / 2, button.Height / 2));
					return;
				}
			}
			throw new ArgumentException(text);
		}
	}
}
