using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DataDynamics.SharpUI.Toolbars;
using Xunit;

namespace DataDynamics.SharpUI.Toolbars.Tests
{
	/// <summary>
	/// The toolbar manager on a form: its bands docked at the form's edges in rows, clicks on
	/// tools and menu items, shortcut keys, and the layout saved and loaded. The mouse and the
	/// keyboard are the display's own (XInput), so every input goes the way a user's does.
	/// </summary>
	public class ToolbarTests : IDisposable
	{
		private readonly Form form = new Form();
		private readonly UiToolbarManager manager = new UiToolbarManager();

		public ToolbarTests()
		{
			form.FormBorderStyle = FormBorderStyle.None;
			form.StartPosition = FormStartPosition.Manual;
			// Off the place the other test programs' windows open at (the top left of the display).
			form.Location = new Point(700, 560);
			form.ClientSize = new Size(500, 320);
			manager.Parent = form;
		}

		public void Dispose()
		{
			manager.Dispose();
			form.Dispose();
		}

		private Command NewCommand(string name, string text)
		{
			Command command = new Command(name, "Test", text);
			manager.Commands.Add(command);
			return command;
		}

		private Toolbar NewToolbar(string name, DockAreaTypes area, int row, params Tool[] tools)
		{
			Toolbar bar = new Toolbar();
			bar.Name = name;
			bar.Text = name;
			bar.DockingArea = area;
			bar.DockingRow = row;
			foreach (Tool tool in tools)
			{
				bar.Tools.Add(tool);
			}
			manager.Bands.Add(bar);
			return bar;
		}

		private ButtonTool NewButton(string name, Command command)
		{
			ButtonTool tool = new ButtonTool();
			tool.Name = name;
			tool.Command = command;
			return tool;
		}

		private void Show()
		{
			manager.ResumeLayout(true);
			form.Show();
			XInput.Pump();
		}

		/// <summary>The middle of a tool of a docked band, on the screen.</summary>
		private Point OnScreen(DockableBand band, Tool tool)
		{
			Dock dock = manager.BandDockManager.GetDock(band.DockingArea);
			return dock.PointToScreen(new Point(band.Location.X + tool.Location.X + tool.Size.Width / 2,
				band.Location.Y + tool.Location.Y + tool.Size.Height / 2));
		}

		/// <summary>
		/// Runs the steps one by one from a timer while the menu's own message loop runs (it
		/// starts with the press that opens a menu); the last step must close the menu.
		/// </summary>
		private void WhileMenuRuns(Point opener, PopupBand menu, params Action[] steps)
		{
			int next = 0;
			Timer timer = new Timer();
			timer.Interval = 100;
			timer.Tick += delegate
			{
				if (next == 0 && !menu.Visible)
				{
					return;
				}
				if (next < steps.Length)
				{
					steps[next++]();
				}
				else
				{
					timer.Stop();
					manager.BandDockManager.ResetNavigation();
				}
			};
			timer.Start();
			try
			{
				XInput.Press(opener);
				XInput.PumpUntil(delegate { return !timer.Enabled; });
			}
			finally
			{
				timer.Dispose();
			}
		}

		[Fact]
		public void BandsDockAtTheFormsEdgesInRows()
		{
			Toolbar standard = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			Toolbar format = NewToolbar("format", DockAreaTypes.Top, 1, NewButton("bold", NewCommand("cmdBold", "Bold")));
			Toolbar drawing = NewToolbar("drawing", DockAreaTypes.Left, 0, NewButton("line", NewCommand("cmdLine", "Line")));
			Statusbar status = new Statusbar();
			status.Name = "status";
			manager.Bands.Add(status);
			Show();

			Dock top = manager.BandDockManager.GetDock(DockAreaTypes.Top);
			Dock left = manager.BandDockManager.GetDock(DockAreaTypes.Left);
			Dock bottom = manager.BandDockManager.GetDock(DockAreaTypes.Bottom);
			Assert.Equal(0, top.Top);
			Assert.Equal(form.ClientSize.Height, bottom.Bottom);
			Assert.Equal(0, left.Left);
			Assert.True(format.Location.Y >= standard.Location.Y + standard.Size.Height, "the second row lies under the first");
			Assert.True(top.Height >= format.Location.Y + format.Size.Height, "the top dock holds both rows");
			Assert.True(drawing.Size.Height > drawing.Size.Width, "a band on the left edge stands upright: " + drawing.Size);
			Assert.Equal(DockAreaTypes.Bottom, status.DockingArea);
			Assert.Equal(bottom.ClientSize, status.BandArea.Size);
		}

		[Fact]
		public void ClickOnAButtonRunsItsCommand()
		{
			Command open = NewCommand("cmdOpen", "Open");
			ButtonTool tool = NewButton("open", open);
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, tool);
			int executed = 0;
			Tool clicked = null;
			open.Executed += delegate { executed++; };
			manager.ToolClick += delegate(object sender, ToolClickEventArgs e) { clicked = e.Tool; };
			Show();

			// Made again when another test program on the display moved the pointer meanwhile.
			for (int attempt = 0; attempt < 3 && executed == 0; attempt++)
			{
				XInput.Click(OnScreen(bar, tool));
				XInput.PumpUntil(delegate { return executed > 0; });
			}

			Assert.Equal(1, executed);
			Assert.Same(tool, clicked);
		}

		[Fact]
		public void ClickOnAMenuItemRunsItsCommandAndClosesTheMenu()
		{
			Command open = NewCommand("cmdOpen", "Open");
			ButtonTool item = NewButton("miOpen", open);
			PopupMenu fileMenu = new PopupMenu();
			fileMenu.Name = "mnuFile";
			fileMenu.Tools.Add(item);
			manager.Bands.Add(fileMenu);
			PopupTool file = new PopupTool();
			file.Name = "miFile";
			file.Command = NewCommand("cmdFile", "File");
			file.SubBand = fileMenu;
			Menubar menubar = new Menubar();
			menubar.Name = "menubar";
			menubar.Tools.Add(file);
			manager.Bands.Add(menubar);
			int executed = 0;
			open.Executed += delegate { executed++; };
			Show();
			Point itemOnScreen = Point.Empty;

			// The other test programs on the display move the pointer too; an attempt they spoil
			// is made again.
			for (int attempt = 0; attempt < 3 && executed == 0; attempt++)
			{
				WhileMenuRuns(OnScreen(menubar, file), fileMenu,
					delegate { XInput.Send(OnScreen(menubar, file), false); },
					delegate
					{
						PopupForm menuForm = manager.BandDockManager.FindPopupForm(fileMenu);
						itemOnScreen = menuForm.PointToScreen(new Point(item.Location.X + item.Size.Width / 2, item.Location.Y + item.Size.Height / 2));
						XInput.Send(itemOnScreen, true);
					},
					delegate { XInput.Send(itemOnScreen, false); });
				XInput.Release(XInput.Outside);
			}

			Assert.Equal(1, executed);
			Assert.False(fileMenu.Visible);
		}

		[Fact]
		public void ShortcutKeyRunsItsCommand()
		{
			Command refresh = NewCommand("cmdRefresh", "Refresh");
			refresh.Shortcuts.Add(new ShortcutKey("F5", "", false, false, false));
			NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("refresh", refresh));
			int executed = 0;
			refresh.Executed += delegate { executed++; };
			Show();

			// The keys go to the window under the pointer, which another test program on the
			// display may move away: then it is made again.
			for (int attempt = 0; attempt < 3 && executed == 0; attempt++)
			{
				XInput.Click(form.PointToScreen(new Point(250, 200)));
				XInput.Key(0xFFC2);
				XInput.PumpUntil(delegate { return executed > 0; });
			}

			Assert.Equal(1, executed);
			Assert.Equal("F5", refresh.Shortcuts[0].DisplayText);
		}

		[Theory]
		[InlineData(FileFormat.Xml)]
		[InlineData(FileFormat.Binary)]
		public void SavedLayoutLoadsBackTheSame(FileFormat format)
		{
			Command open = NewCommand("cmdOpen", "Open");
			open.Shortcuts.Add(new ShortcutKey("O", "", false, false, true));
			Toolbar standard = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", open));
			Toolbar format2 = NewToolbar("format", DockAreaTypes.Top, 1, NewButton("bold", NewCommand("cmdBold", "Bold")));
			Show();
			standard.DockingArea = DockAreaTypes.Bottom;
			format2.Visible = false;
			manager.ToolbarStyle = ToolbarStyles.Office2003;
			MemoryStream saved = new MemoryStream();
			manager.SaveLayout(saved, format, LayoutOptions.Tools | LayoutOptions.Commands);

			standard.DockingArea = DockAreaTypes.Left;
			format2.Visible = true;
			manager.ToolbarStyle = ToolbarStyles.OfficeXP;
			manager.Commands["cmdOpen"].Shortcuts.Clear();
			saved.Position = 0;
			manager.LoadLayout(saved, format, LayoutOptions.Tools | LayoutOptions.Commands);

			Assert.Equal(DockAreaTypes.Bottom, ((DockableBand)manager.Bands["standard"]).DockingArea);
			Assert.False(manager.Bands["format"].Visible);
			Assert.Equal(ToolbarStyles.Office2003, manager.ToolbarStyle);
			Assert.Equal("Ctrl+O", manager.Commands["cmdOpen"].Shortcuts[0].DisplayText);
			Assert.Equal("cmdOpen", manager.Bands["standard"].Tools[0].Command.Name);
		}
			[Fact]
		public void FloatedToolbarGetsItsOwnWindowAndDocksBack()
		{
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			Show();

			bar.DockingArea = DockAreaTypes.Floating;
			XInput.Pump();
			FloatingWindow window = manager.BandDockManager.FindFloatingForm(bar);
			Assert.NotNull(window);
			Assert.True(window.Visible);
			Assert.Equal(0, manager.BandDockManager.GetDock(DockAreaTypes.Top).Height);

			bar.DockingArea = DockAreaTypes.Left;
			XInput.Pump();
			Assert.Null(manager.BandDockManager.FindFloatingForm(bar));
			Assert.True(manager.BandDockManager.GetDock(DockAreaTypes.Left).Width >= bar.Size.Width);
		}

		[Fact]
		public void EachStyleHasItsOwnLook()
		{
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			Show();
			Dock top = manager.BandDockManager.GetDock(DockAreaTypes.Top);
			System.Collections.Generic.List<Color> looks = new System.Collections.Generic.List<Color>();

			foreach (ToolbarStyles style in new ToolbarStyles[] { ToolbarStyles.OfficeXP, ToolbarStyles.Office2003, ToolbarStyles.Office2000 })
			{
				manager.ToolbarStyle = style;
				XInput.Pump();
				using (Bitmap picture = new Bitmap(top.Width, top.Height))
				{
					top.DrawToBitmap(picture, new Rectangle(Point.Empty, picture.Size));
					looks.Add(picture.GetPixel(bar.Location.X + bar.Size.Width - 3, bar.Location.Y + bar.Size.Height / 2));
				}
			}

			Assert.Equal(3, new System.Collections.Generic.HashSet<Color>(looks).Count);
		}

		[Fact]
		public void CustomizeDialogHidesAToolbarUncheckedInItsList()
		{
			Toolbar standard = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			NewToolbar("format", DockAreaTypes.Top, 1, NewButton("bold", NewCommand("cmdBold", "Bold")));
			Show();

			manager.Customization();
			XInput.Pump();
			Form dialog = (Form)manager.CustomizationForm;
			CheckedListBox toolbars = (CheckedListBox)dialog.Controls.Find("lbToolbars", true)[0];
			Assert.Equal(new object[] { "format", "standard" }, new System.Collections.ArrayList(toolbars.Items).ToArray());
			Assert.Equal(CurrentModeTypes.Customize, manager.CurrentMode);

			toolbars.SetItemChecked(toolbars.Items.IndexOf("standard"), false);
			XInput.Pump();
			Assert.False(standard.Visible);

			dialog.Close();
			XInput.Pump();
			Assert.Equal(CurrentModeTypes.Normal, manager.CurrentMode);
		}

		[Fact]
		public void DesignerFormListsTheBandsAndCommands()
		{
			NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			Show();

			using (ToolbarsDesignerForm designer = new ToolbarsDesignerForm(manager))
			{
				designer.Show();
				XInput.Pump();
				TreeView bands = (TreeView)designer.Controls.Find("tvBands", true)[0];
				TreeView commands = (TreeView)designer.Controls.Find("tvCommands", true)[0];
				Assert.Contains("standard", Texts(bands.Nodes));
				Assert.Contains("cmdOpen", Texts(commands.Nodes));
			}
		}

		[Fact]
		public void EditControlAndListToolsAreLaidOutSideBySideWithTheHostedControlInPlace()
		{
			EditCommand editCommand = new EditCommand();
			editCommand.Name = "cmdEdit";
			manager.Commands.Add(editCommand);
			EditTool edit = new EditTool(editCommand);
			edit.Name = "edit";
			ControlTool host = new ControlTool();
			host.Name = "host";
			TextBox box = new TextBox();
			host.Control = box;
			ListCommand listCommand = new ListCommand();
			listCommand.Name = "cmdList";
			manager.Commands.Add(listCommand);
			listCommand.Items.Add(new ListItem("First", null));
			ListTool list = new ListTool(listCommand);
			list.Name = "list";
			Toolbar bar = NewToolbar("kinds", DockAreaTypes.Top, 0, edit, host, list);
			Show();

			Tool previous = null;
			foreach (Tool tool in bar.Tools)
			{
				Assert.True(tool.Size.Width > 0 && tool.Size.Height > 0, tool.Name + " " + tool.Size);
				if (previous != null)
				{
					Assert.True(tool.Location.X >= previous.Location.X + previous.Size.Width, tool.Name + " follows " + previous.Name);
				}
				previous = tool;
			}
			Assert.Same(manager.BandDockManager.GetDock(DockAreaTypes.Top), box.Parent);
			Rectangle hostArea = new Rectangle(bar.Location.X + host.Location.X, bar.Location.Y + host.Location.Y, host.Size.Width, host.Size.Height);
			Assert.True(hostArea.Contains(box.Bounds), hostArea + " holds " + box.Bounds);
		}

		private static string Texts(TreeNodeCollection nodes)
		{
			string texts = string.Empty;
			foreach (TreeNode node in nodes)
			{
				texts += node.Text + " " + Texts(node.Nodes);
			}
			return texts;
		}
	}
}
