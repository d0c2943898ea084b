/*
 * Tests for the toolbar manager: bands docked on a form, clicks on tools and menu items, shortcut
 * keys, layout save and load, customizing, and drawing. xUnit builds a new instance for each test,
 * so every test gets a fresh form and manager from the constructor, and Dispose releases them. The
 * helpers create commands, bands, tools and menus and register them with that manager. Show lays
 * the bands out and pumps messages. OnScreen turns a tool's position into screen coordinates for
 * XInput. WhileMenuRuns drives a menu's own message loop from a timer. Many tests retry up to
 * three times, because other programs on the same display move the pointer too.
 */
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
		/// <summary>
		/// A new form for each test instance; the constructor sets its place and size, and the
		/// manager docks its bands along its edges.
		/// </summary>
		private readonly Form form = new Form();
		/// <summary>
		/// The manager under test; every helper adds its commands and bands here, so a test's state
		/// lives only in this instance.
		/// </summary>
		private readonly UiToolbarManager manager = new UiToolbarManager();

		public ToolbarTests()
		{
			// Windows Forms applies Location only when StartPosition is Manual; without it the
			// next line would have no effect.
			form.StartPosition = FormStartPosition.Manual;
			// Off the place the other test programs' windows open at (the top left of the display).
			form.Location = new Point(700, 560);
			// A 500 by 320 client area; the bottom dock must end at this height, and the pointer
			// positions used later, such as (250, 200), fall inside it.
			form.ClientSize = new Size(500, 320);
			// Setting Parent attaches the manager to the form, which is where GetDock finds the
			// docks used throughout.
			manager.Parent = form;
		}

		/// <summary>
		/// xUnit calls this after each test, on the instance it made for that test.
		/// </summary>
		public void Dispose()
		{
			manager.Dispose();
			form.Dispose();
		}

		private Command NewCommand(string name, string text)
		{
			// Every command goes into the "Test" category and is registered with the manager, so
			// tools, layouts and Commands["name"] can find it by name.
			Command command = new Command(name, "Test", text);
			manager.Commands.Add(command);
			return command;
		}

		private Toolbar NewToolbar(string name, DockAreaTypes area, int row, params Tool[] tools)
		{
			// The tools go into the band before the band joins the manager, so the manager sees a
			// complete band when it is added; row 0 is the row nearest the form's edge.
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
			// The button is not registered anywhere; it reaches the manager only through the band
			// it is added to.
			ButtonTool tool = new ButtonTool();
			tool.Name = name;
			tool.Command = command;
			return tool;
		}

		/// <summary>
		/// A menu bar (added to the manager) whose one tool opens the menu of the given item; the
		/// menu, its opener and its command are named after the text.
		/// </summary>
		private PopupMenu NewMenu(string text, Tool item, out PopupTool opener, out Menubar menubar)
		{
			// The names come from the text: for "File" they are "mnuFile", "miFile" and "cmdFile".
			// The menu band is registered before the menu bar whose opener points to it through
			// SubBand.
			PopupMenu menu = new PopupMenu();
			menu.Name = "mnu" + text;
			menu.Tools.Add(item);
			manager.Bands.Add(menu);
			opener = new PopupTool();
			opener.Name = "mi" + text;
			opener.Command = NewCommand("cmd" + text, text);
			opener.SubBand = menu;
			menubar = new Menubar();
			menubar.Name = "menubar";
			menubar.Tools.Add(opener);
			manager.Bands.Add(menubar);
			return menu;
		}

		private void Show()
		{
			// ResumeLayout(true) lays the bands out before the form appears. Pump then handles the
			// pending messages, so the sizes and locations the tests read have been set.
			manager.ResumeLayout(true);
			form.Show();
			XInput.Pump();
		}

		/// <summary>The middle of a tool of a docked band, on the screen.</summary>
		private Point OnScreen(DockableBand band, Tool tool)
		{
			// Band.Location is in dock coordinates and tool.Location in band coordinates, so their
			// sum plus half the tool's size is the tool's middle within the dock. For example, a
			// band at (2, 0) with a 24 by 22 tool at (10, 3) gives (24, 14), which PointToScreen
			// then converts.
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
			// The press that opens the menu blocks inside the menu's loop, so it is passed as the
			// open action and runs after the timer has started; the menu counts as open once it is
			// Visible.
			WhileMenuRuns(delegate { XInput.Press(opener); }, delegate { return menu.Visible; }, steps);
		}

		/// <summary>The same, for a menu or list that opens some other way.</summary>
		private void WhileMenuRuns(Action open, Func<bool> opened, params Action[] steps)
		{
			// Index of the next step; the tick handler and this method share it through the
			// closure.
			int next = 0;
			// A Windows Forms timer ticks on the UI thread. Any message loop that pumps, including
			// the menu's modal loop, therefore runs the steps.
			Timer timer = new Timer();
			timer.Interval = 100;
			timer.Tick += delegate
			{
				// Before the first step, ticks are skipped until the menu or list is open. Once
				// steps have started, they run even if it has closed, which the final checks of a
				// closed menu need.
				if (next == 0 && !opened())
				{
					return;
				}
				// One step per 100 ms tick. With three steps, ticks one to three run them and the
				// fourth stops the timer, so the last step is followed by at least one more tick.
				if (next < steps.Length)
				{
					steps[next++]();
				}
				else
				{
					timer.Stop();
					// Leaving menu mode after the steps ends the manager's menu mode, so the next
					// test or attempt starts from normal mode.
					manager.BandDockManager.ExitMenuMode();
				}
			};
			timer.Start();
			try
			{
				// open may not return until the menu's loop ends; the pump that follows then runs
				// until the fourth tick has disabled the timer.
				open();
				XInput.PumpUntil(delegate { return !timer.Enabled; });
			}
			finally
			{
				// The timer is disposed even when open or the pump throws, so no stray tick from a
				// failed test reaches a later one.
				timer.Dispose();
			}
		}

		[Fact]
		public void BandsDockAtTheFormsEdgesInRows()
		{
			// Two top toolbars in rows 0 and 1, one on the left, and a status bar given no docking
			// area.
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
			// The top dock starts at the form's top edge, the bottom dock ends at the client
			// height (320), and the left dock starts at x 0.
			Assert.Equal(0, top.Top);
			Assert.Equal(form.ClientSize.Height, bottom.Bottom);
			Assert.Equal(0, left.Left);
			// The row-1 band must begin at or below the bottom of the row-0 band, and the top dock
			// must be tall enough for both rows.
			Assert.True(format.Location.Y >= standard.Location.Y + standard.Size.Height, "the second row lies under the first");
			Assert.True(top.Height >= format.Location.Y + format.Size.Height, "the top dock holds both rows");
			Assert.True(drawing.Size.Height > drawing.Size.Width, "a band on the left edge stands upright: " + drawing.Size);
			// A status bar with no area set is expected at the bottom, filling that dock's client
			// area exactly.
			Assert.Equal(DockAreaTypes.Bottom, status.DockingArea);
			Assert.Equal(bottom.ClientSize, status.BandArea.Size);
		}

		/// <summary>
		/// Moving to the next or previous tool with none current, on a menu bar or a menu whose
		/// tools are all hidden, ends with no tool.
		/// </summary>
		[Fact]
		public void NextAndPreviousToolOverOnlyHiddenToolsEnd()
		{
			// Both the only item and the menu bar's only tool are hidden, so each band holds
			// nothing but hidden tools.
			ButtonTool open = NewButton("open", NewCommand("cmdOpen", "Open"));
			PopupTool opener;
			Menubar menubar;
			PopupMenu menu = NewMenu("File", open, out opener, out menubar);
			manager.AdaptiveMenus = false;
			open.Visible = false;
			opener.Visible = false;
			Show();

			foreach (Band band in new Band[] { menubar, menu })
			{
				// Both start as a non-null tool, so a walk that never assigns them fails the
				// Assert.Null checks.
				Tool next = open, previous = open;
				// The walk runs on its own background thread, so a search that never ends makes
				// Join time out after 5000 ms instead of hanging the test. As a background thread,
				// it does not keep the process alive.
				System.Threading.Thread walk = new System.Threading.Thread(delegate ()
				{
					next = band.GetNextTool(null);
					previous = band.GetPreviousTool(null);
				});
				walk.IsBackground = true;
				walk.Start();
				Assert.True(walk.Join(5000), band.Name + " goes round for ever");
				Assert.Null(next);
				Assert.Null(previous);
			}
		}

		[Fact]
		public void UnnamedToolsAddedTogetherGetNamesOfTheirOwn()
		{
			// No tool is given a name; the one AddRange call must still give the two distinct
			// names.
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0);
			ButtonTool first = new ButtonTool(), second = new ButtonTool();
			bar.Tools.AddRange(new Tool[] { first, second });
			Assert.NotEqual(first.Name, second.Name);
		}

		/// <summary>
		/// A list tool shown as a menu keeps the state the program gave its command, and lists its
		/// own items before those of its command.
		/// </summary>
		[Fact]
		public void PopupListToolListsItsOwnItemsFirstAndStaysDisabled()
		{
			// Own is added to the tool and Shared to the command, and the command is disabled
			// before the tool is placed on a band.
			ListCommand listCommand = new ListCommand();
			listCommand.Name = "cmdRecent";
			manager.Commands.Add(listCommand);
			listCommand.Items.Add(new ListItem("Shared", null));
			ListTool list = new ListTool(listCommand);
			list.Name = "recent";
			list.Items.Add(new ListItem("Own", null));
			list.DisplayAs = ListToolDisplayTypes.PopupMenu;
			listCommand.Enabled = false;
			NewToolbar("standard", DockAreaTypes.Top, 0, list);
			Show();
			// Refresh paints the form straight away, so the band has been drawn once before the
			// asserts.
			form.Refresh();

			Assert.False(listCommand.Enabled);
			// Two item tools, the tool's own first; EndsWith leaves room for anything the tool
			// puts before an item's text.
			Assert.Equal(2, list.Tools.Count);
			Assert.EndsWith("Own", list.Tools[0].Text);
			Assert.EndsWith("Shared", list.Tools[1].Text);
		}

		/// <summary>
		/// A cloned list tool shows its items with buttons of its own, so its clicks reach it and
		/// the original keeps its buttons.
		/// </summary>
		[Fact]
		public void ClonedListToolHasButtonsOfItsOwn()
		{
			ListTool list = new ListTool();
			list.Name = "recent";
			list.Items.Add(new ListItem("Open", null));
			NewToolbar("standard", DockAreaTypes.Top, 0, list);
			Show();

			// The clone is taken after Show, when the original already has its item button, so the
			// test compares two built sets of buttons.
			ListTool clone = (ListTool)list.Clone();

			Assert.Equal(1, clone.Tools.Count);
			Assert.NotSame(list.Tools[0], clone.Tools[0]);
		}

		[Fact]
		public void MdiListListsANewChildFormAfterACloseWasCancelled()
		{
			// The form must be an MDI container before children can set MdiParent to it.
			form.IsMdiContainer = true;
			MdiListCommand windows = new MdiListCommand();
			windows.Name = "cmdWindows";
			manager.Commands.Add(windows);
			MdiListTool list = new MdiListTool(windows);
			list.Name = "miWindows";
			PopupTool window;
			Menubar menubar;
			NewMenu("Window", list, out window, out menubar);
			Show();
			Form kept = new Form();
			kept.Text = "Kept";
			kept.MdiParent = form;
			// The handler cancels the close, so kept.Close() leaves the child open. It is removed
			// straight after, so the form.Close at the end can close that child.
			System.ComponentModel.CancelEventHandler keep = delegate (object sender, System.ComponentModel.CancelEventArgs e) { e.Cancel = true; };
			kept.Closing += keep;
			kept.Show();
			XInput.Pump();
			kept.Close();
			kept.Closing -= keep;
			Form added = new Form();
			added.Text = "Added";
			added.MdiParent = form;
			added.Show();
			XInput.Pump();

			// The kept child and the added one make two entries in the list.
			Assert.Equal(2, list.Tools.Count);
			form.Close();
		}

		[Fact]
		public void ClickOnAButtonRunsItsCommand()
		{
			Command open = NewCommand("cmdOpen", "Open");
			ButtonTool tool = NewButton("open", open);
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, tool);
			// Counts the command's runs; the exact value 1 later shows that the click did not run
			// it twice.
			int executed = 0;
			Tool clicked = null;
			open.Executed += delegate { executed++; };
			manager.ToolClick += delegate(object sender, ToolClickEventArgs e) { clicked = e.Tool; };
			Show();

			// Made again when another test program on the display moved the pointer meanwhile.
			for (int attempt = 0; attempt < 3 && executed == 0; attempt++)
			{
				// A click in the middle of the tool, then pumping until the command has run; a
				// spoiled attempt leaves executed at 0 and the loop tries again.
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
			PopupTool file;
			Menubar menubar;
			PopupMenu fileMenu = NewMenu("File", item, out file, out menubar);
			int executed = 0;
			open.Executed += delegate { executed++; };
			Show();
			// Shared by the second and third steps: the press finds the item's point and the
			// release reuses it.
			Point itemOnScreen = Point.Empty;

			// The other test programs on the display move the pointer too; an attempt they spoil
			// is made again.
			for (int attempt = 0; attempt < 3 && executed == 0; attempt++)
			{
				// The press on "File" opens the menu. The steps release on the opener, press the
				// item's middle (item.Location is in the popup form's coordinates), and release
				// it, which runs the command and closes the menu.
				WhileMenuRuns(OnScreen(menubar, file), fileMenu,
					delegate { XInput.Send(OnScreen(menubar, file), false); },
					delegate
					{
						PopupForm menuForm = manager.BandDockManager.FindPopupForm(fileMenu);
						itemOnScreen = menuForm.PointToScreen(new Point(item.Location.X + item.Size.Width / 2, item.Location.Y + item.Size.Height / 2));
						XInput.Send(itemOnScreen, true);
					},
					delegate { XInput.Send(itemOnScreen, false); });
				// Releasing somewhere outside the form leaves no button held if an attempt was
				// spoiled between its press and its release.
				XInput.Release(XInput.Outside);
			}

			Assert.Equal(1, executed);
			Assert.False(fileMenu.Visible);
		}

		[Fact]
		public void MenuNarrowerThanAFormsLeastSizeShowsAtItsBandsSize()
		{
			PopupTool file;
			Menubar menubar;
			PopupMenu fileMenu = NewMenu("File", NewButton("miNew", NewCommand("cmdNew", "New")), out file, out menubar);
			Show();
			Size shown = Size.Empty;

			// A window manager holds a window it manages at the least size Mono gives a form.
			WhileMenuRuns(OnScreen(menubar, file), fileMenu,
				delegate { XInput.Send(OnScreen(menubar, file), false); },
				delegate { },
				delegate { shown = manager.BandDockManager.FindPopupForm(fileMenu).Size; },
				delegate { XInput.SendKey(0xFF1B); });

			Assert.Equal(fileMenu.Size, shown);
		}

		[Fact]
		public void PopupToolbarOpensJoinedToTheToolThatOpenedIt()
		{
			// A popup toolbar opened by a PopupTool on a docked toolbar, drawn in the OfficeXP
			// style.
			PopupToolbar palette = new PopupToolbar();
			palette.Name = "palette";
			palette.Tools.Add(NewButton("red", NewCommand("cmdRed", "Red")));
			manager.Bands.Add(palette);
			PopupTool colors = new PopupTool();
			colors.Name = "colors";
			colors.Command = NewCommand("cmdColors", "Colors");
			colors.SubBand = palette;
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, colors);
			manager.ToolbarStyle = ToolbarStyles.OfficeXP;
			Show();
			Color edge = Color.Empty;

			// The popup's top edge, where it meets the wider tool above it, is drawn in the back
			// colour, not the border colour.
			WhileMenuRuns(OnScreen(bar, colors), palette,
				delegate
				{
					// The popup form is drawn to a bitmap while it is still open, and the pixel
					// read is at the middle of its top row, where it meets the tool.
					PopupForm popup = manager.BandDockManager.FindPopupForm(palette);
					using (Bitmap picture = new Bitmap(popup.Width, popup.Height))
					{
						popup.DrawToBitmap(picture, new Rectangle(Point.Empty, picture.Size));
						edge = picture.GetPixel(popup.Width / 2, 0);
					}
				},
				delegate { XInput.SendKey(0xFF1B); });
			// The button pressed to open the popup is released outside, so no button stays down
			// after the key closes it.
			XInput.Release(XInput.Outside);

			// Colours are compared by ToArgb, because a Color from GetPixel is never equal to a
			// named Color with the same value.
			Assert.Equal(manager.BackColor.ToArgb(), edge.ToArgb());
		}

		[Fact]
		public void ShortcutKeyRunsItsCommand()
		{
			Command refresh = NewCommand("cmdRefresh", "Refresh");
			// The shortcut's display text is checked at the end to be "F5".
			refresh.Shortcuts.Add(new ShortcutKey("F5", "", false, false, false));
			NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("refresh", refresh));
			int executed = 0;
			refresh.Executed += delegate { executed++; };
			Show();

			// The keys go to the window under the pointer, which another test program on the
			// display may move away: then it is made again.
			for (int attempt = 0; attempt < 3 && executed == 0; attempt++)
			{
				// The click puts the pointer and the focus on the form, because the key goes to
				// the window under the pointer; the command's run count ends the loop.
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
			// The Ctrl flag is set on the shortcut, and after the layout loads back its display
			// text reads "Ctrl+O".
			Command open = NewCommand("cmdOpen", "Open");
			open.Shortcuts.Add(new ShortcutKey("O", "", false, false, true));
			Toolbar standard = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", open));
			// Named format2 because the test's parameter is already called format.
			Toolbar format2 = NewToolbar("format", DockAreaTypes.Top, 1, NewButton("bold", NewCommand("cmdBold", "Bold")));
			Show();
			// The state that is saved: standard at the bottom, format hidden, Office2003 style,
			// and the Ctrl+O shortcut.
			standard.DockingArea = DockAreaTypes.Bottom;
			format2.Visible = false;
			manager.ToolbarStyle = ToolbarStyles.Office2003;
			MemoryStream saved = new MemoryStream();
			manager.SaveLayout(saved, format, LayoutOptions.Tools | LayoutOptions.Commands);

			// Every saved value is then changed, and the shortcut removed, so each assert shows
			// the load restored it.
			standard.DockingArea = DockAreaTypes.Left;
			format2.Visible = true;
			manager.ToolbarStyle = ToolbarStyles.OfficeXP;
			manager.Commands["cmdOpen"].Shortcuts.Clear();
			// SaveLayout leaves the stream at its end; without rewinding, the load would read from
			// the end of the stream.
			saved.Position = 0;
			manager.LoadLayout(saved, format, LayoutOptions.Tools | LayoutOptions.Commands);

			Assert.Equal(DockAreaTypes.Bottom, ((DockableBand)manager.Bands["standard"]).DockingArea);
			Assert.False(manager.Bands["format"].Visible);
			Assert.Equal(ToolbarStyles.Office2003, manager.ToolbarStyle);
			Assert.Equal("Ctrl+O", manager.Commands["cmdOpen"].Shortcuts[0].DisplayText);
			// The loaded tool must still be bound to the command of that name.
			Assert.Equal("cmdOpen", manager.Bands["standard"].Tools[0].Command.Name);
		}

		[Fact]
		public void LayoutSavedToAFileByNameLoadsBack()
		{
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			// GetTempFileName creates an empty file; the one-argument save writes over it.
			string file = Path.GetTempFileName();
			manager.SaveLayout(file);
			bar.DockingArea = DockAreaTypes.Left;

			// The load names FileFormat.Xml, so the test passes only if the one-argument save
			// wrote a layout that loads back as Xml.
			manager.LoadLayout(file, FileFormat.Xml);
			// The file is deleted before the assert, so a failing assert still leaves no file
			// behind.
			File.Delete(file);

			Assert.Equal(DockAreaTypes.Top, bar.DockingArea);
		}

		[Fact]
		public void LayoutSavedToAFileThatCannotBeWrittenReportsTheError()
		{
			NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			// The folder is a new Guid under the temp path that is never created, so the file
			// cannot be written. ThrowsAny also accepts types derived from IOException, such as
			// DirectoryNotFoundException.
			string file = Path.Combine(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()), "layout.xml");

			Assert.ThrowsAny<IOException>(delegate { manager.SaveLayout(file, FileFormat.Xml); });
		}

		/// <summary>Types of the program's own, which the layout names but the library cannot find.</summary>
		private class OwnCommand : Command { }
		private class OwnTool : ButtonTool { }
		private class OwnBand : DockableBand
		{
			protected override void DrawTools(Graphics g, Rectangle rcDrawLoc, bool horizontal) { }
		}

		[Fact]
		public void LayoutWithACommandOfTheProgramsOwnTypeLoadsTheOthers()
		{
			// The command of the program's own type is saved with the others; it is removed before
			// the load so the library cannot match it.
			manager.Commands.Add(new OwnCommand { Name = "cmdOwn" });
			Command open = NewCommand("cmdOpen", "Open");
			Show();
			MemoryStream saved = new MemoryStream();
			manager.SaveLayout(saved, FileFormat.Binary, LayoutOptions.Commands);
			manager.Commands.Remove(manager.Commands["cmdOwn"]);
			// Disabling cmdOpen after the save means that only a load that gets past cmdOwn makes
			// it enabled again.
			open.Enabled = false;

			saved.Position = 0;
			manager.LoadLayout(saved, FileFormat.Binary, LayoutOptions.Commands);

			Assert.True(manager.Commands["cmdOpen"].Enabled);
		}

		[Fact]
		public void LayoutWithAToolOfTheProgramsOwnTypeLoadsTheOthers()
		{
			OwnTool own = new OwnTool();
			own.Name = "own";
			ButtonTool open = NewButton("open", NewCommand("cmdOpen", "Open"));
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, own, open);
			MemoryStream saved = new MemoryStream();
			// Only this band is saved. The own tool is then removed, and the saved bytes are
			// loaded from a new stream, which starts at position 0.
			bar.Save(saved, FileFormat.Binary);
			bar.Tools.Remove(own);
			open.Visible = false;

			bar.Load(new MemoryStream(saved.ToArray()), FileFormat.Binary);

			Assert.True(open.Visible);
		}

		[Fact]
		public void LayoutWithABandAndAToolOfTheProgramsOwnTypesLoadsTheOthers()
		{
			// An own band and an own tool in one layout; after the save, both are removed and the
			// standard bar's docking area and its tool's visibility are changed.
			OwnBand own = new OwnBand();
			own.Name = "own";
			manager.Bands.Add(own);
			OwnTool ownTool = new OwnTool();
			ownTool.Name = "ownTool";
			ButtonTool open = NewButton("open", NewCommand("cmdOpen", "Open"));
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, ownTool, open);
			Show();
			MemoryStream saved = new MemoryStream();
			manager.SaveLayout(saved, FileFormat.Binary, LayoutOptions.Tools);
			manager.Bands.Remove(own);
			bar.Tools.Remove(ownTool);
			bar.DockingArea = DockAreaTypes.Left;
			open.Visible = false;

			saved.Position = 0;
			manager.LoadLayout(saved, FileFormat.Binary, LayoutOptions.Tools);

			Assert.Equal(DockAreaTypes.Top, ((DockableBand)manager.Bands["standard"]).DockingArea);
			Assert.True(open.Visible);
		}

			[Fact]
		public void FloatedToolbarGetsItsOwnWindowAndDocksBack()
		{
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			Show();

			// The floating window is expected once the change has been pumped, and the top dock is
			// expected to shrink to zero height.
			bar.DockingArea = DockAreaTypes.Floating;
			XInput.Pump();
			FloatingWindow window = manager.BandDockManager.FindFloatingForm(bar);
			Assert.NotNull(window);
			Assert.True(window.Visible);
			Assert.Equal(0, manager.BandDockManager.GetDock(DockAreaTypes.Top).Height);

			// Docking left again must remove the floating window and widen the left dock to at
			// least the band's width.
			bar.DockingArea = DockAreaTypes.Left;
			XInput.Pump();
			Assert.Null(manager.BandDockManager.FindFloatingForm(bar));
			Assert.True(manager.BandDockManager.GetDock(DockAreaTypes.Left).Width >= bar.Size.Width);
		}

		[Fact]
		public void FloatedToolbarShowsItsToolsAndOptionsMovesAndDocksBackOnADoubleClick()
		{
			// A band in row 0 keeps the top dock in use; the band under test sits in row 1.
			NewToolbar("menu", DockAreaTypes.Top, 0, NewButton("bold", NewCommand("cmdBold", "Bold")));
			ButtonTool open = NewButton("open", NewCommand("cmdOpen", "Open"));
			open.CaptionStyle = ToolCaptionStyles.TextOnly;
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 1, open);
			Show();

			Dock top = manager.BandDockManager.GetDock(DockAreaTypes.Top);
			// GrabHandleArea is used as dock coordinates, with no band location added, unlike
			// MoreToolsArea further down.
			Point grip = top.PointToScreen(new Point(bar.GrabHandleArea.X + bar.GrabHandleArea.Width / 2, bar.GrabHandleArea.Y + bar.GrabHandleArea.Height / 2));
			XInput.Press(grip);
			// The drag moves 150 pixels down, which is expected to pull the band out of the top
			// dock into a floating window.
			XInput.Move(new Point(grip.X + 20, grip.Y + 150));
			XInput.Release(new Point(grip.X + 20, grip.Y + 150));
			FloatingWindow window = manager.BandDockManager.FindFloatingForm(bar);
			Assert.True(new Rectangle(Point.Empty, bar.Size).Contains(open.Location), "the tool lies in the band: " + open.Location);
			// A point 5 pixels inside the left of the caption, at its half height. Dragging it by
			// (-40, +30) must move the window by exactly that offset.
			Point caption = window.PointToScreen(new Point(window.CaptionArea.Left + 5, window.CaptionArea.Top + window.CaptionArea.Height / 2));
			Point from = window.Location;
			XInput.Press(caption);
			XInput.Move(new Point(caption.X - 40, caption.Y + 30));
			XInput.Release(new Point(caption.X - 40, caption.Y + 30));
			Assert.Equal(new Point(from.X - 40, from.Y + 30), window.Location);
			Rectangle button = window.RectangleToScreen(window.OptionsButtonArea);
			Point more = new Point(button.X + button.Width / 2, button.Y + button.Height / 2);
			int optionsTop = 0;
			bool closedByEscape = false;
			// The options popup band is looked up by name. The steps release the button, read the
			// popup's top, send the key, wait one tick, and record whether the popup has closed.
			WhileMenuRuns(delegate { XInput.Send(more, true); }, delegate { return manager.Bands["ToolbarOptionsPopup"] != null && manager.Bands["ToolbarOptionsPopup"].Visible; },
				delegate { XInput.Send(more, false); },
				delegate { optionsTop = manager.BandDockManager.FindPopupForm((PopupBand)manager.Bands["ToolbarOptionsPopup"]).Top; },
				delegate { XInput.SendKey(0xFF1B); },
				delegate { },
				delegate { closedByEscape = manager.Bands["ToolbarOptionsPopup"] == null || !manager.Bands["ToolbarOptionsPopup"].Visible; });
			// The options popup must open right under the options button, within 2 pixels of its
			// bottom.
			Assert.InRange(optionsTop, button.Bottom - 2, button.Bottom + 2);
			Assert.True(closedByEscape, "Escape closes the options");

			// The caption point follows the window's move, so the double click lands on the
			// caption again.
			caption.Offset(-40, 30);
			// Waiting one double-click time keeps the earlier clicks from pairing with these.
			System.Threading.Thread.Sleep(SystemInformation.DoubleClickTime);
			// i = 0 and 2 press and i = 1 and 3 release, so this is two clicks within the
			// double-click time, which is expected to dock the band back at the top.
			for (int i = 0; i < 4; i++)
				XInput.Send(caption, i % 2 == 0);
			XInput.PumpUntil(delegate { return bar.DockingArea == DockAreaTypes.Top; });
			Assert.Equal(DockAreaTypes.Top, bar.DockingArea);
			Assert.Equal(CurrentModeTypes.Normal, manager.CurrentMode);
		}

		/// <summary>
		/// With the focus in a floating toolbar (its edit box), Escape closes the toolbar's options
		/// into keyboard navigation; a click on the menu bar then opens its menu and a second click
		/// closes it, and the program goes on.
		/// </summary>
		[Fact]
		public void MenuBarClickAfterAFloatingToolbarsOptionsClosedByEscapeOpensAndClosesItsMenu()
		{
			PopupTool file;
			Menubar menubar;
			PopupMenu fileMenu = NewMenu("File", NewButton("miNew", NewCommand("cmdNew", "New")), out file, out menubar);
			EditCommand findCommand = new EditCommand();
			findCommand.Name = "cmdFind";
			manager.Commands.Add(findCommand);
			EditTool find = new EditTool(findCommand);
			find.Name = "find";
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 1, find);
			Show();
			// The toolbar is floated by setting its area, and its window is looked up once the
			// change has been pumped.
			bar.DockingArea = DockAreaTypes.Floating;
			XInput.Pump();
			FloatingWindow window = manager.BandDockManager.FindFloatingForm(bar);
			// BandOffset is where the band starts in the floating window, so it is added to the
			// tool's band coordinates. The click puts the focus in the edit box.
			XInput.Click(window.PointToScreen(new Point(window.BandOffset.X + find.Location.X + find.Size.Width / 2, window.BandOffset.Y + find.Location.Y + find.Size.Height / 2)));
			Rectangle button = window.RectangleToScreen(window.OptionsButtonArea);
			Point more = new Point(button.X + button.Width / 2, button.Y + button.Height / 2);
			Point opener = OnScreen(menubar, file);

			// The options popup opens with a press. The steps release, send the key, and wait one
			// empty tick before the loop is ended.
			WhileMenuRuns(delegate { XInput.Send(more, true); }, delegate { return manager.Bands["ToolbarOptionsPopup"] != null && manager.Bands["ToolbarOptionsPopup"].Visible; },
				delegate { XInput.Send(more, false); },
				delegate { XInput.SendKey(0xFF1B); },
				delegate { });
			// Here the opener gets a full click inside the open action. The first step waits a
			// double-click time before the second press so the two clicks are not paired, and the
			// last step releases, which is expected to close the menu.
			WhileMenuRuns(delegate { XInput.Send(opener, true); XInput.Send(opener, false); }, delegate { return fileMenu.Visible; },
				delegate
				{
					System.Threading.Thread.Sleep(SystemInformation.DoubleClickTime);
					XInput.Send(opener, true);
				},
				delegate { XInput.Send(opener, false); });
			XInput.Release(XInput.Outside);

			// An exception there ends the program (Application.Exit), which closes the form.
			Assert.True(form.Visible);
			Assert.False(fileMenu.Visible);
		}

		[Fact]
		public void EachStyleHasItsOwnLook()
		{
			// One band, drawn in three styles in turn.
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
					// The pixel is 3 pixels inside the band's right end, at its half height; the
					// band's Location is in top-dock coordinates, as the bitmap is.
					looks.Add(picture.GetPixel(bar.Location.X + bar.Size.Width - 3, bar.Location.Y + bar.Size.Height / 2));
				}
			}

			// The set keeps only distinct colours, so a count of 3 means each style drew that
			// pixel differently.
			Assert.Equal(3, new System.Collections.Generic.HashSet<Color>(looks).Count);
		}

		[Fact]
		public void ManagerWithoutAParentTakesASystemColourChange()
		{
			// A manager never given a parent; the test passes if the call returns without
			// throwing, and the using block disposes it.
			using (UiToolbarManager unplaced = new UiToolbarManager())
			{
				unplaced.OnUserPreferenceChanged(null, new Microsoft.Win32.UserPreferenceChangedEventArgs(Microsoft.Win32.UserPreferenceCategory.Color));
			}
		}

		[Fact]
		public void CustomizeDialogHidesAToolbarUncheckedInItsList()
		{
			Toolbar standard = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			NewToolbar("format", DockAreaTypes.Top, 1, NewButton("bold", NewCommand("cmdBold", "Bold")));
			Show();

			// Opening the customize dialog puts the manager in Customize mode until the dialog
			// closes.
			manager.Customization();
			XInput.Pump();
			Form dialog = (Form)manager.CustomizationForm;
			// Controls.Find with true also searches nested controls; [0] fails the test with an
			// exception if no such control is found.
			CheckedListBox toolbars = (CheckedListBox)dialog.Controls.Find("lbToolbars", true)[0];
			// The list holds the two toolbars in the order "format", "standard".
			Assert.Equal(new object[] { "format", "standard" }, new System.Collections.ArrayList(toolbars.Items).ToArray());
			Assert.Equal(CurrentModeTypes.Customize, manager.CurrentMode);

			// Unchecking the item in code must hide the band once messages have been pumped.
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

			// The designer form is disposed by the using block. Texts flattens each tree, and
			// Assert.Contains on two strings checks for a substring.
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
			// An edit tool, a tool hosting a text box, and a list tool with one item, in one band.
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
			// Each tool must have a non-zero size and start at or after the previous tool's right
			// end.
			foreach (Tool tool in bar.Tools)
			{
				Assert.True(tool.Size.Width > 0 && tool.Size.Height > 0, tool.Name + " " + tool.Size);
				if (previous != null)
				{
					Assert.True(tool.Location.X >= previous.Location.X + previous.Size.Width, tool.Name + " follows " + previous.Name);
				}
				previous = tool;
			}
			// The hosted text box is expected to be a child of the top dock itself, inside the
			// host tool's area. That area is the band's location plus the tool's location, in dock
			// coordinates.
			Assert.Same(manager.BandDockManager.GetDock(DockAreaTypes.Top), box.Parent);
			Rectangle hostArea = new Rectangle(bar.Location.X + host.Location.X, bar.Location.Y + host.Location.Y, host.Size.Width, host.Size.Height);
			Assert.True(hostArea.Contains(box.Bounds), hostArea + " holds " + box.Bounds);
		}

		[Fact]
		public void EscapeClosesAContextMenu()
		{
			// A context menu is registered as a band but opened by no tool.
			PopupMenu context = new PopupMenu();
			context.Name = "mnuContext";
			context.Tools.Add(NewButton("miOpen", NewCommand("cmdOpen", "Open")));
			manager.Bands.Add(context);
			Show();
			bool closedByEscape = false;

			// The key goes to the window under the pointer, which another test program on the
			// display may move away: then it is made again.
			for (int attempt = 0; attempt < 3 && !closedByEscape; attempt++)
			{
				// The click puts the pointer on the form, because the key goes to the window under
				// the pointer.
				XInput.Click(form.PointToScreen(new Point(100, 100)));
				// Shown from a message the form takes in, as from a click on it.
				WhileMenuRuns(delegate { form.BeginInvoke((MethodInvoker)delegate { context.Show(); }); }, delegate { return context.Visible; },
					delegate { XInput.SendKey(0xFF1B); },
					delegate { },
					delegate { closedByEscape = !context.Visible; });
			}

			Assert.True(closedByEscape);
		}

		[Fact]
		public void EscapeClosesAContextMenuAfterTheCustomizeDialogAndInADockedToolWindow()
		{
			PopupMenu context = new PopupMenu();
			context.Name = "mnuContext";
			context.Tools.Add(NewButton("miOpen", NewCommand("cmdOpen", "Open")));
			manager.Bands.Add(context);
			// A tool window hosting a UserControl, docked at the right edge, and a text box on the
			// form that takes the focus before the customize dialog opens and closes.
			ToolWindow folders = new ToolWindow();
			folders.Name = "folders";
			manager.ToolWindows.Add(folders);
			UserControl view = new UserControl();
			folders.HostedControl = view;
			folders.Dock(DockDirections.Right, Edges.Right);
			TextBox text = new TextBox();
			form.Controls.Add(text);
			Show();
			XInput.Click(form.PointToScreen(new Point(100, 100)));
			text.Focus();
			manager.Customization();
			XInput.Pump();
			((Form)manager.CustomizationForm).Close();
			XInput.Pump();

			// First with the focus where the dialog gives it back, then in the tool window's view.
			foreach (Control focus in new Control[] { null, view })
			{
				if (focus != null)
					focus.Focus();
				bool closedByEscape = false;
				WhileMenuRuns(delegate { form.BeginInvoke((MethodInvoker)delegate { context.Show(); }); }, delegate { return context.Visible; },
					delegate { XInput.SendKey(0xFF1B); },
					delegate { },
					delegate { closedByEscape = !context.Visible; });
				Assert.True(closedByEscape, focus == null ? "after the dialog" : "in the tool window");
			}
		}

		[Fact]
		public void ComboTakesAPickFromItsListAndRaisesItsEvent()
		{
			// An edit tool with three items and no command; the handler counts index changes.
			EditTool combo = new EditTool();
			combo.Name = "find";
			combo.Items.Add("invoices");
			combo.Items.Add("letters");
			combo.Items.Add("photos");
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, combo);
			int changed = 0;
			combo.SelectedIndexChanged += delegate { changed++; };
			Show();
			// The drop-down arrow is at the right end of the tool.
			Point arrow = OnScreen(bar, combo);
			// Half the width from the middle puts the point at the right end, and -5 brings it 5
			// pixels inside: for a 100-pixel tool, 45 pixels right of the middle.
			arrow.X += combo.Size.Width / 2 - 5;

			for (int attempt = 0; attempt < 3 && changed == 0; attempt++)
			{
				Point letters = Point.Empty;
				// The list counts as open once DroppedDown is true. The steps release the arrow,
				// press at x 10 at the list's half height, release, and close the list.
				WhileMenuRuns(delegate { XInput.Press(arrow); }, delegate { return combo.DroppedDown; },
					delegate { XInput.Send(arrow, false); },
					delegate
					{
						ComboDropList list = combo.ComboDropdown;
						// The half height of a three-item list lies on the second item, index 1,
						// which the asserts expect to be "letters".
						letters = list.PointToScreen(new Point(10, list.ClientSize.Height / 2));
						XInput.Send(letters, true);
					},
					delegate { XInput.Send(letters, false); },
					delegate { combo.DroppedDown = false; });
				XInput.Release(XInput.Outside);
			}

			Assert.Equal(1, changed);
			Assert.Equal(1, combo.SelectedIndex);
			Assert.Equal("letters", combo.TextBoxControl.Text);
		}

		[Fact]
		public void MdiListListsTheChildFormsAndActivatesTheClickedOne()
		{
			// An MDI list in the Window menu; its command's Executed count shows that an item was
			// clicked.
			form.IsMdiContainer = true;
			MdiListCommand windows = new MdiListCommand();
			windows.Name = "cmdWindows";
			manager.Commands.Add(windows);
			MdiListTool list = new MdiListTool(windows);
			list.Name = "miWindows";
			PopupTool window;
			Menubar menubar;
			PopupMenu windowMenu = NewMenu("Window", list, out window, out menubar);
			int executed = 0;
			windows.Executed += delegate { executed++; };
			Show();
			Form first = new Form();
			first.Text = "First";
			first.MdiParent = form;
			first.Show();
			Form second = new Form();
			second.Text = "Second";
			second.MdiParent = form;
			second.Show();
			XInput.Pump();
			// The child shown last is active, and each child appears as one item in the list.
			Assert.Same(second, form.ActiveMdiChild);
			Assert.Equal(2, list.Tools.Count);
			Tool firstItem = null;
			// The item for the first child is found by its text ending, since the item's text may
			// begin with more than the form's title.
			foreach (Tool item in list.Tools)
			{
				if (item.Text.EndsWith("First"))
				{
					firstItem = item;
				}
			}
			Assert.NotNull(firstItem);
			Point itemOnScreen = Point.Empty;

			for (int attempt = 0; attempt < 3 && executed == 0; attempt++)
			{
				// The menu opens and the steps click the first child's item; OnScreen(Tool) finds
				// the item in the open popup's coordinates.
				WhileMenuRuns(OnScreen(menubar, window), windowMenu,
					delegate { XInput.Send(OnScreen(menubar, window), false); },
					delegate
					{
						itemOnScreen = OnScreen(firstItem);
						XInput.Send(itemOnScreen, true);
					},
					delegate { XInput.Send(itemOnScreen, false); });
				XInput.Release(XInput.Outside);
			}

			// The active child is read before Close, because closing the MDI parent also closes
			// its children.
			Form active = form.ActiveMdiChild;
			// As the program ends: the MDI parent closes with its children.
			form.Close();

			Assert.Equal(1, executed);
			Assert.Same(first, active);
		}

		[Fact]
		public void AddOrRemoveButtonsHidesATool()
		{
			ButtonTool open = NewButton("open", NewCommand("cmdOpen", "Open"));
			ButtonTool save = NewButton("save", NewCommand("cmdSave", "Save"));
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, open, save);
			Show();
			Dock top = manager.BandDockManager.GetDock(DockAreaTypes.Top);
			// MoreToolsArea is offset by the band's location, so it is in band coordinates.
			Point more = top.PointToScreen(new Point(bar.Location.X + bar.MoreToolsArea.X + bar.MoreToolsArea.Width / 2,
				bar.Location.Y + bar.MoreToolsArea.Y + bar.MoreToolsArea.Height / 2));
			Point entry = Point.Empty;
			Band options = null;

			// The toolbar's options button opens the add/remove entry, a click on it the bands of
			// the row, a click on the band its tools, and a click on a tool hides or shows it.
			for (int attempt = 0; attempt < 3 && open.Visible; attempt++)
			{
				// The predicate stores the options band as it checks it, so the steps below can
				// use it.
				WhileMenuRuns(delegate { XInput.Press(more); }, delegate { return (options = manager.Bands["ToolbarOptionsPopup"]) != null && options.Visible; },
					delegate { XInput.Send(more, false); },
					delegate
					{
						// The last options entry opens the bands of the row, the first of those
						// opens that band's tools, and the first tool there is open. Clicking it
						// toggles it hidden; the loop ends once open is hidden.
						entry = OnScreen(options.Tools[options.Tools.Count - 1]);
						XInput.Send(entry, true);
					},
					delegate { XInput.Send(entry, false); },
					delegate
					{
						entry = OnScreen(options.Tools[options.Tools.Count - 1].SubBand.Tools[0]);
						XInput.Send(entry, true);
					},
					delegate { XInput.Send(entry, false); },
					delegate
					{
						entry = OnScreen(options.Tools[options.Tools.Count - 1].SubBand.Tools[0].SubBand.Tools[0]);
						XInput.Send(entry, true);
					},
					delegate { XInput.Send(entry, false); });
				XInput.Release(XInput.Outside);
			}

			Assert.False(open.Visible);
			Assert.True(save.Visible);
		}

		/// <summary>The middle of a tool of an open popup band, on the screen.</summary>
		private Point OnScreen(Tool tool)
		{
			// The cast throws if the tool's band is not a PopupBand. The tool's Location is in the
			// coordinates of that band's popup form.
			PopupForm popup = manager.BandDockManager.FindPopupForm((PopupBand)tool.ParentBand);
			return popup.PointToScreen(new Point(tool.Location.X + tool.Size.Width / 2, tool.Location.Y + tool.Size.Height / 2));
		}

		private static string Texts(TreeNodeCollection nodes)
		{
			// Depth first, with a space after each text: a node "standard" with a child "open"
			// gives "standard open ". A string is returned so Assert.Contains can search it.
			string texts = string.Empty;
			foreach (TreeNode node in nodes)
			{
				texts += node.Text + " " + Texts(node.Nodes);
			}
			return texts;
		}

		[Fact]
		public void BandSavedAsXmlLoadsBackItsCaption()
		{
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, NewButton("open", NewCommand("cmdOpen", "Open")));
			bar.Text = "Standard";
			Show();
			MemoryStream saved = new MemoryStream();
			// Saves only this band as Xml; the load reads the bytes from a new stream that starts
			// at 0.
			bar.Save(saved, FileFormat.Xml);

			bar.Text = "Changed";
			bar.Load(new MemoryStream(saved.ToArray()), FileFormat.Xml);

			Assert.Equal("Standard", bar.Text);
		}

		[Fact]
		public void PopupShowsItsShadowsAfterAnEarlierPopupWasDisposed()
		{
			// Shadows are checked in the Office2003 style, after Show.
			manager.ToolbarStyle = ToolbarStyles.Office2003;
			Show();
			// ToolForm is read again after the Dispose. Setting its size must still size the
			// bottom shadow, which is expected to be 98 by 4 for a 100 by 50 form.
			manager.ToolForm.Dispose();

			manager.ToolForm.Size = new Size(100, 50);

			Assert.Equal(new Size(98, 4), manager.ToolShadowBottom.Size);
		}

		[Fact]
		public void CommandsCopiedOutRaiseNoChange()
		{
			NewCommand("cmdOpen", "Open");
			Show();
			int changes = 0;
			manager.Commands.CollectionChanged += delegate { changes++; };

			// The one registered command fills an array of length 1 exactly; copying it out must
			// not raise CollectionChanged.
			manager.Commands.CopyTo(new Command[1], 0);

			Assert.Equal(0, changes);
		}

		[Fact]
		public void SpringToolFillsAStatusbarDockedAtTheSideWithoutCustomizing()
		{
			// Customizing is turned off and the stretched status bar is docked on the left side,
			// where the bar's length runs vertically.
			manager.AllowCustomize = false;
			StaticTool spring = new StaticTool();
			spring.Name = "spring";
			spring.Text = "Ready";
			spring.AutoSize = AutoSizeTypes.Spring;
			Statusbar status = new Statusbar();
			status.Name = "status";
			status.Tools.Add(spring);
			manager.Bands.Add(status);
			status.DockingArea = DockAreaTypes.Left;
			status.Stretch = true;
			Show();

			// The spring takes the spare length of the stretched bar, beyond its own text.
			Assert.True(spring.BorderArea.Height > spring.Size.Height, spring.BorderArea.Height + " against " + spring.Size.Height);
		}

		[Fact]
		public void ToolInsertedIntoABandWithoutAManagerKeepsItsName()
		{
			// Neither the band nor the tool belongs to a manager.
			Toolbar bar = new Toolbar();
			ButtonTool open = new ButtonTool();
			open.Name = "open";

			bar.Tools.Insert(0, open);

			Assert.Equal("open", open.Name);
		}

		[Fact]
		public void BandsAddedTogetherWithoutNamesGetNamesOfTheirOwn()
		{
			// Both bands are added in one AddRange call after Show; both start without names.
			Show();
			Toolbar first = new Toolbar();
			Toolbar second = new Toolbar();

			manager.Bands.AddRange(new Band[] { first, second });

			Assert.NotEqual(first.Name, second.Name);
		}

		[Fact]
		public void ImageSetWhileTheLayoutIsSuspendedShowsOnResume()
		{
			ButtonTool open = NewButton("open", NewCommand("cmdOpen", "Open"));
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, open);
			// Both images are solid 16 by 16 squares, so the tool's middle shows the image's
			// colour wherever the image is drawn.
			open.Image = Solid(Color.Red);
			Show();

			// The image is changed while the layout is suspended; after ResumeLayout(true) the
			// band must show the new image.
			manager.SuspendLayout();
			open.Image = Solid(Color.Blue);
			manager.ResumeLayout(true);
			XInput.Pump();

			Dock top = manager.BandDockManager.GetDock(DockAreaTypes.Top);
			using (Bitmap picture = new Bitmap(top.Width, top.Height))
			{
				top.DrawToBitmap(picture, new Rectangle(Point.Empty, picture.Size));
				// The tool's middle in top-dock coordinates is the band's location plus the tool's
				// location plus half its size.
				Color middle = picture.GetPixel(bar.Location.X + open.Location.X + open.Size.Width / 2, bar.Location.Y + open.Location.Y + open.Size.Height / 2);
				Assert.Equal(Color.Blue.ToArgb(), middle.ToArgb());
			}
		}

		private static Bitmap Solid(Color color)
		{
			// The Graphics is disposed after filling; the bitmap goes to the caller.
			Bitmap picture = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(picture))
			{
				g.Clear(color);
			}
			return picture;
		}

		[Fact]
		public void DeleteInTheMenuOfTheSelectedToolHidesIt()
		{
			ButtonTool open = NewButton("open", NewCommand("cmdOpen", "Open"));
			ButtonTool save = NewButton("save", NewCommand("cmdSave", "Save"));
			Toolbar bar = NewToolbar("standard", DockAreaTypes.Top, 0, open, save);
			Show();
			// The tool's menu reads the clipboard, of which Mono gives no data object while it is empty.
			Clipboard.SetDataObject("text");
			// The customize dialog puts the manager in customizing mode; setting tab index 1
			// selects the dialog's second tab.
			manager.Customization();
			XInput.Pump();
			Form dialog = (Form)manager.CustomizationForm;
			((TabControl)dialog.Controls.Find("tcTabs", true)[0]).SelectedIndex = 1;
			XInput.Pump();
			// In customizing mode, clicking open selects it rather than running its command.
			XInput.Click(OnScreen(bar, open));
			Button modify = (Button)dialog.Controls.Find("btnModifySelection", true)[0];
			Point delete = Point.Empty;
			Band menu = null;

			// The modify button opens the selected tool's menu. ToolMenu runs in the predicate, so
			// the menu counts as open once that band exists and is visible.
			WhileMenuRuns(delegate { XInput.Click(modify.PointToScreen(new Point(modify.Width / 2, modify.Height / 2))); }, delegate { return (menu = ToolMenu()) != null && menu.Visible; },
				delegate
				{
					// Index 1 is the delete item, the same item ToolMenu matches on.
					delete = OnScreen(menu.Tools[1]);
					XInput.Send(delete, true);
				},
				delegate { XInput.Send(delete, false); });
			// Releases outside, then closes the dialog so the manager leaves customizing before
			// the asserts.
			XInput.Release(XInput.Outside);
			dialog.Close();
			XInput.Pump();

			Assert.False(open.Visible);
			Assert.True(save.Visible);
		}

		/// <summary>The menu of a tool in customizing: the band whose second item deletes.</summary>
		private Band ToolMenu()
		{
			// Returns the first PopupMenu whose second tool runs the command named "DD_CmdDelete",
			// or null if no band matches. A band with fewer than two tools, or with no command on
			// its second tool, is skipped before the name is compared.
			foreach (Band band in manager.Bands)
			{
				if (band is PopupMenu && band.Tools.Count > 1 && band.Tools[1].Command != null && band.Tools[1].Command.Name == "DD_CmdDelete")
					return band;
			}
			return null;
		}
	}
}
