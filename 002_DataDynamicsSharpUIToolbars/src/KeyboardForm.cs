/*
 * Lets the user browse the manager's commands by category and edit each command's Shortcuts
 * collection. Selection flows down a chain: setting UiToolbarManager fills categoryList and
 * selects its first entry, OnCategoryChanged fills commandList, and OnCommandChanged fills
 * keyList, each step clearing the list below it. A key pressed in newKeyBox waits in pressedKey
 * until Assign adds it to the selected command, and Remove deletes the selected key. Changes go
 * straight into the commands, so Close has nothing to apply or undo, and UpdateButtons enables
 * Assign and Remove only when they have something to act on.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The dialog that assigns keyboard shortcuts to the manager's commands: pick a category and
	/// a command, see its shortcuts, press a new key combination and assign it, or remove one.
	/// </summary>
	internal class KeyboardForm : Form
	{
		private UiToolbarManager toolbarManager;
		/// <summary>
		/// The last combination pressed that was not a modifier alone, or null; cleared after each
		/// Assign.
		/// </summary>
		private ShortcutKey pressedKey;

		private ListBox categoryList;
		private ListBox commandList;
		private ListBox keyList;
		private TextBox newKeyBox;
		private Button assignButton;
		private Button removeButton;
		private Button closeButton;

		internal KeyboardForm()
		{
			this.categoryList = new ListBox();
			this.commandList = new ListBox();
			this.keyList = new ListBox();
			this.newKeyBox = new TextBox();
			this.assignButton = new Button();
			this.removeButton = new Button();
			this.closeButton = new Button();
			this.SuspendLayout();

			AddLabel("KeyboardCategories", "Categories:", 8, 8);
			AddLabel("KeyboardCommands", "Commands:", 168, 8);
			AddLabel("KeyboardCurrentKeys", "Current keys:", 8, 180);
			AddLabel("KeyboardNewKey", "Press new shortcut key:", 168, 180);

			this.categoryList.Location = new Point(8, 26);
			this.categoryList.Size = new Size(150, 150);
			this.categoryList.SelectedIndexChanged += new EventHandler(this.OnCategoryChanged);

			this.commandList.Location = new Point(168, 26);
			this.commandList.Size = new Size(200, 150);
			this.commandList.SelectedIndexChanged += new EventHandler(this.OnCommandChanged);

			this.keyList.Location = new Point(8, 198);
			this.keyList.Size = new Size(150, 80);
			this.keyList.SelectedIndexChanged += new EventHandler(this.OnKeyChanged);

			this.newKeyBox.Location = new Point(168, 198);
			this.newKeyBox.Size = new Size(200, 20);
			this.newKeyBox.ReadOnly = true;
			this.newKeyBox.KeyDown += new KeyEventHandler(this.OnNewKeyDown);

			SetButton(this.assignButton, "KeyboardAssign", "Assign", 168, 226, new EventHandler(this.OnAssignClick));
			SetButton(this.removeButton, "KeyboardRemove", "Remove", 252, 226, new EventHandler(this.OnRemoveClick));
			SetButton(this.closeButton, "Close", "Close", 288, 286, null);
			this.closeButton.DialogResult = DialogResult.Cancel;

			this.CancelButton = this.closeButton;
			this.ClientSize = new Size(376, 318);
			this.Controls.AddRange(new Control[] { this.categoryList, this.commandList, this.keyList, this.newKeyBox, this.assignButton, this.removeButton, this.closeButton });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = Localization.ResourceStrings.GetStringOrDefault("KeyboardTitle", "Customize Keyboard");
			this.ResumeLayout(false);
			// Both buttons start disabled, as nothing is selected yet.
			UpdateButtons();
		}

		/// <summary>
		/// Labels are added straight to Controls, using the localized text or else the given
		/// default.
		/// </summary>
		private void AddLabel(string key, string text, int x, int y)
		{
			Label label = new Label();
			label.Text = Localization.ResourceStrings.GetStringOrDefault(key, text);
			label.Location = new Point(x, y);
			label.Size = new Size(200, 16);
			this.Controls.Add(label);
		}

		private void SetButton(Button button, string key, string text, int x, int y, EventHandler click)
		{
			button.Text = Localization.ResourceStrings.GetStringOrDefault(key, text);
			button.Location = new Point(x, y);
			button.Size = new Size(80, 24);
			if (click != null)
			{
				button.Click += click;
			}
		}

		/// <summary>
		/// The manager whose commands are shown; setting it fills the category list.
		/// </summary>
		internal UiToolbarManager UiToolbarManager
		{
			get { return toolbarManager; }
			set
			{
				toolbarManager = value;
				categoryList.Items.Clear();
				if (toolbarManager == null)
				{
					return;
				}
				// Each distinct category is listed once; a null category becomes the empty string
				// so it can be shown and matched in OnCategoryChanged. For example, File, null,
				// Edit, File give "", Edit, File after sorting.
				ArrayList categories = new ArrayList();
				foreach (Command command in toolbarManager.Commands)
				{
					string category = command.Category == null ? string.Empty : command.Category;
					if (!categories.Contains(category))
					{
						categories.Add(category);
					}
				}
				categories.Sort();
				categoryList.Items.AddRange(categories.ToArray());
				if (categoryList.Items.Count > 0)
				{
					// Selecting the first category raises SelectedIndexChanged, which fills the
					// command list.
					categoryList.SelectedIndex = 0;
				}
			}
		}

		private Command SelectedCommand
		{
			get { return commandList.SelectedItem as Command; }
		}

		private void OnCategoryChanged(object sender, EventArgs e)
		{
			commandList.Items.Clear();
			string category = categoryList.SelectedItem as string;
			if (toolbarManager != null && category != null)
			{
				foreach (Command command in toolbarManager.Commands)
				{
					// Same null-to-empty mapping as the setter, so commands without a category
					// appear under the empty entry.
					if ((command.Category == null ? string.Empty : command.Category) == category)
					{
						commandList.Items.Add(command);
					}
				}
			}
			// The items are Command objects, and DisplayMember shows their Name.
			commandList.DisplayMember = "Name";
			if (commandList.Items.Count > 0)
			{
				commandList.SelectedIndex = 0;
			}
			// Called directly because an empty category selects no command and so raises no event;
			// when a command was selected this runs a second time and rebuilds the same key list.
			OnCommandChanged(sender, e);
		}

		private void OnCommandChanged(object sender, EventArgs e)
		{
			// Rebuilt from the command's Shortcuts each time, which also clears the key selection
			// and so disables Remove.
			keyList.Items.Clear();
			if (SelectedCommand != null)
			{
				foreach (ShortcutKey key in SelectedCommand.Shortcuts)
				{
					keyList.Items.Add(key);
				}
			}
			UpdateButtons();
		}

		private void OnKeyChanged(object sender, EventArgs e)
		{
			UpdateButtons();
		}

		/// <summary>
		/// A key pressed in the box, with its modifiers, becomes the shortcut to assign; a
		/// modifier on its own is not a shortcut.
		/// </summary>
		private void OnNewKeyDown(object sender, KeyEventArgs e)
		{
			// The key is consumed here, so only the combination is recorded and nothing is typed
			// into the box.
			e.Handled = true;
			e.SuppressKeyPress = true;
			// Keys.Menu is Alt. A modifier pressed on its own returns early and keeps any earlier
			// pressedKey; Ctrl+Shift+F5 gives the key name "F5" with shift and control set.
			if (e.KeyCode == Keys.ControlKey || e.KeyCode == Keys.ShiftKey || e.KeyCode == Keys.Menu)
			{
				return;
			}
			pressedKey = new ShortcutKey(e.KeyCode.ToString(), string.Empty, e.Alt, e.Shift, e.Control);
			newKeyBox.Text = pressedKey.DisplayText;
			UpdateButtons();
		}

		private void OnAssignClick(object sender, EventArgs e)
		{
			if (SelectedCommand == null || pressedKey == null)
			{
				return;
			}
			// Added to the command at once; clearing pressedKey then disables Assign until another
			// key is pressed.
			SelectedCommand.Shortcuts.Add(pressedKey);
			pressedKey = null;
			newKeyBox.Text = string.Empty;
			// Refreshes the key list and the buttons.
			OnCommandChanged(sender, e);
		}

		private void OnRemoveClick(object sender, EventArgs e)
		{
			// Remove needs both a selected command and a key selected in keyList.
			ShortcutKey key = keyList.SelectedItem as ShortcutKey;
			if (SelectedCommand == null || key == null)
			{
				return;
			}
			SelectedCommand.Shortcuts.Remove(key);
			OnCommandChanged(sender, e);
		}

		private void UpdateButtons()
		{
			assignButton.Enabled = SelectedCommand != null && pressedKey != null;
			removeButton.Enabled = SelectedCommand != null && keyList.SelectedItem != null;
		}
	}
}
