/*
 * Builds one window that shows the library's controls filled with sample data. The constructor
 * suspends the toolbar manager's layout and parents the manager to the form. It then adds the menu
 * bar, toolbar, status bar and popup menus to the manager as bands, and creates four tool windows
 * through the manager and docks them. Last it adds a tab view whose three pages come from the
 * static builder methods, and resumes layout. Menu, Popup and Window add what they create to the
 * shared manager field; Page stacks each page's controls top to bottom.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;
using DataDynamics.SharpUI.Panels;
using DataDynamics.SharpUI.Toolbars;

namespace ControlsExample
{
	/// <summary>
	/// One form with each public control of the input, panel and toolbar libraries, filled with a
	/// few items of made-up data.
	/// </summary>
	public class ExampleForm : Form
	{
		/// <summary>
		/// The manager that owns every band and tool window; the instance helpers Menu, Popup and
		/// Window add to it, while the static builders don't touch it.
		/// </summary>
		private readonly UiToolbarManager manager = new UiToolbarManager();

		public ExampleForm()
		{
			Text = "Controls example";
			ClientSize = new Size(1000, 700);
			// Layout stays suspended from here until ResumeLayout(true) at the end of the
			// constructor, while every band and tool window is added.
			manager.SuspendLayout();
			manager.Parent = this;

			// Menu bar, toolbar, status bar and a popup menu (right click on the folders).
			Menubar menu = new Menubar();
			menu.Name = "mbMain";
			// Popup builds its submenu through Menu, which adds it to manager.Bands, so these
			// three calls add three PopupMenu bands before the menu bar itself is added.
			menu.Tools.Add(Popup("&File", "&New", "&Open...", "&Save", "E&xit"));
			menu.Tools.Add(Popup("&Edit", "Cu&t", "&Copy", "&Paste"));
			menu.Tools.Add(Popup("&Help", "&About"));
			manager.Bands.Add(menu);

			Toolbar toolbar = new Toolbar();
			toolbar.Name = "tbStandard";
			toolbar.Text = "Standard";
			toolbar.DockingArea = DockAreaTypes.Top;
			toolbar.Tools.Add(Button("New"));
			toolbar.Tools.Add(Button("Open"));
			toolbar.Tools.Add(Button("Save"));
			EditTool find = new EditTool();
			find.Name = "tlFind";
			find.Items.Add("invoices");
			find.Items.Add("letters");
			find.Items.Add("photos");
			find.SelectedIndex = 0;
			toolbar.Tools.Add(find);
			SplitPopupTool zoom = new SplitPopupTool();
			zoom.Name = "tlZoom";
			zoom.Text = "Zoom";
			zoom.CaptionStyle = ToolCaptionStyles.TextOnly;
			// Menu also adds this submenu to the manager as a band.
			zoom.SubBand = Menu("50%", "100%", "200%");
			toolbar.Tools.Add(zoom);
			manager.Bands.Add(toolbar);

			Statusbar status = new Statusbar();
			status.Name = "sbMain";
			status.Tools.Add(Static("Ready"));
			status.Tools.Add(Static("12 records"));
			status.Tools.Add(Static("Page 1 of 3"));
			manager.Bands.Add(status);

			// Built once here and captured by the MouseUp handler below; like every Menu result,
			// it is also one of the manager's bands.
			PopupMenu context = Menu("Open", "Rename", "Delete", "Properties");

			// Tool windows: two tabbed on the left, one docked on the right, one floating.
			UiTaskBar taskBar = new UiTaskBar();
			taskBar.GroupLayoutType = GroupLayoutType.Horizontal;
			taskBar.Groups.Add(TaskGroup("File tasks", "Open a file", "Print", "Send by mail"));
			taskBar.Groups.Add(TaskGroup("Places", "Documents", "Pictures", "Network"));
			UiListBar listBar = new UiListBar();
			listBar.Groups.Add(ListGroup("Mail", "Inbox", "Sent", "Drafts"));
			listBar.Groups.Add(ListGroup("Notes", "Shopping", "Ideas"));
			UiItemsView itemsView = Items("Images", "Documents", "Videos", "Music");
			itemsView.MouseUp += delegate(object sender, MouseEventArgs e)
			{
				// Only a right-button release opens the menu; other buttons do nothing.
				if (e.Button == MouseButtons.Right)
					context.Show();
			};

			ToolWindow tasks = Window("Tasks", taskBar);
			ToolWindow shortcuts = Window("Shortcuts", listBar);
			ToolWindow folders = Window("Folders", itemsView);
			ToolWindow colors = Window("Colours", new UiColorPanel());
			tasks.Dock(DockDirections.Left, Edges.Left);
			// Docked against the Right edge of tasks, which has to be docked first, on the line
			// above.
			shortcuts.Dock(DockDirections.Left, tasks, Edges.Right, true);
			folders.Dock(DockDirections.Right, Edges.Right);
			// The colours window gets a docked place under folders first, then FloatLocation and
			// FloatingSize, and only then Floating is set.
			colors.Dock(DockDirections.Right, folders, Edges.Bottom);
			colors.FloatLocation = new Point(600, 380);
			colors.FloatingSize = new Size(230, 250);
			colors.Floating = true;

			// The tab view in the middle holds the input controls.
			UiTabView tabView = new UiTabView();
			tabView.Dock = DockStyle.Fill;
			tabView.TabPages.Add(Page("Buttons and text", ButtonsAndText()));
			tabView.TabPages.Add(Page("Lists and combos", ListsAndCombos()));
			tabView.TabPages.Add(Page("Dates and ranges", DatesAndRanges()));
			Controls.Add(tabView);
			// The tab view fills what the bars and tool windows leave: it docks last.
			tabView.BringToFront();

			manager.ResumeLayout(true);
		}

		/// <summary>
		/// Builds the first page's controls; none sets Location, because Page stacks them and
		/// widens any narrower than 200.
		/// </summary>
		private static Control[] ButtonsAndText()
		{
			UiButton button = new UiButton();
			button.Text = "OK";
			UiCheckBox check = new UiCheckBox();
			check.Text = "Case sensitive";
			check.Checked = true;
			UiRadioButton fit = new UiRadioButton();
			fit.Text = "Fit window";
			fit.Checked = true;
			UiRadioButton actual = new UiRadioButton();
			actual.Text = "Actual size";
			UiLabel label = new UiLabel();
			label.Text = "Customer name:";
			UiTextBox text = new UiTextBox();
			text.Text = "Ada Lovelace";
			UiTextBox mask = new UiTextBox();
			mask.Mask = ">??-####";
			UiNumericEditBox number = new UiNumericEditBox();
			number.Maximum = 100;
			number.Value = 42;
			UiTimePicker time = new UiTimePicker();
			time.Value = new DateTime(2024, 5, 17, 9, 30, 0);
			return new Control[] { button, check, fit, actual, label, text, mask, number, time };
		}

		private static Control[] ListsAndCombos()
		{
			UiComboBox combo = new UiComboBox();
			combo.Items.Add("Archive");
			combo.Items.Add("In place");
			combo.Items.Add("Copy");
			combo.SelectedIndex = 0;
			UiListBox list = new UiListBox();
			list.Height = 90;
			list.ListBoxView = ListBoxView.CheckBoxList;
			foreach (string city in new string[] { "Berlin", "Lisbon", "Oslo", "Rome", "Vienna", "Warsaw" })
				list.Items.Add(city);
			UiColorCombo color = new UiColorCombo();
			color.Value = Color.SteelBlue;
			UiPictureCombo picture = new UiPictureCombo();
			// A 64 by 48 bitmap drawn in memory: a light yellow fill with an orange-red ellipse 8
			// px from the left and 4 px from the top; the using block disposes the Graphics before
			// the bitmap goes to the combo.
			Bitmap image = new Bitmap(64, 48);
			using (Graphics g = Graphics.FromImage(image))
			{
				g.Clear(Color.LightYellow);
				g.FillEllipse(Brushes.OrangeRed, 8, 4, 48, 40);
			}
			picture.Picture = image;
			UiCalendarCombo date = new UiCalendarCombo();
			date.Value = new DateTime(2024, 3, 15);
			UiCalculatorCombo calculator = new UiCalculatorCombo();
			calculator.Value = 12.5;
			return new Control[] { combo, list, color, picture, date, calculator };
		}

		private static Control[] DatesAndRanges()
		{
			UiCalendar calendar = new UiCalendar();
			UiSlider slider = new UiSlider();
			slider.Width = 200;
			slider.Maximum = 10;
			slider.Value = 4;
			UiScrollBar scroll = new UiScrollBar();
			scroll.Width = 200;
			scroll.Value = 30;
			UiProgressBar progress = new UiProgressBar();
			progress.Width = 200;
			progress.Value = 65;
			UiBarCode barCode = new UiBarCode();
			barCode.BarCodeType = BarCodeType.Code39;
			barCode.Text = "AB-1234";
			barCode.Size = new Size(260, 60);
			return new Control[] { calendar, slider, scroll, progress, barCode };
		}

		/// <summary>
		/// Places controls down one column at x = 10, starting at y = 10 with 8 px between them.
		/// For example, a 23 px high first control fills 10 to 33, and the next starts at 41.
		/// Controls wider than 200 px, such as the 260 px barcode, keep their width.
		/// </summary>
		private UiTabPage Page(string text, Control[] controls)
		{
			UiTabPage page = new UiTabPage();
			page.Text = text;
			int top = 10;
			foreach (Control control in controls)
			{
				control.Location = new Point(10, top);
				if (control.Width < 200)
					control.Width = 200;
				top += control.Height + 8;
				page.Controls.Add(control);
			}
			return page;
		}

		/// <summary>
		/// Name and Text both take text, and the window is added to the manager before it gets its
		/// hosted control.
		/// </summary>
		private ToolWindow Window(string text, Control hosted)
		{
			ToolWindow window = new ToolWindow();
			window.Name = text;
			window.Text = text;
			manager.ToolWindows.Add(window);
			window.HostedControl = hosted;
			return window;
		}

		/// <summary>
		/// Adds one UiItem per string, in order; with no strings, the view is empty.
		/// </summary>
		private static UiItemsView Items(params string[] texts)
		{
			UiItemsView itemsView = new UiItemsView();
			foreach (string text in texts)
				itemsView.Items.Add(new UiItem(text));
			return itemsView;
		}

		private static UiTaskBarGroup TaskGroup(string text, params string[] items)
		{
			UiTaskBarGroup group = new UiTaskBarGroup();
			group.Text = text;
			// Each group gets a new view from Items, so no two groups share one control.
			group.HostedControl = Items(items);
			return group;
		}

		private static UiListBarGroup ListGroup(string text, params string[] items)
		{
			UiListBarGroup group = new UiListBarGroup();
			group.Text = text;
			group.HostedControl = Items(items);
			return group;
		}

		private static ButtonTool Button(string text)
		{
			ButtonTool tool = new ButtonTool();
			// The name is "tl" plus the text as given, so Button("New") is named "tlNew". Menu
			// items keep their '&' and '...': "Cu&t" becomes "tlCu&t".
			tool.Name = "tl" + text;
			tool.Text = text;
			tool.CaptionStyle = ToolCaptionStyles.TextOnly;
			return tool;
		}

		private static StaticTool Static(string text)
		{
			StaticTool tool = new StaticTool();
			// Spaces are removed from the name, so "Page 1 of 3" becomes "tlPage1of3".
			tool.Name = "tl" + text.Replace(" ", "");
			tool.Text = text;
			return tool;
		}

		private PopupMenu Menu(params string[] items)
		{
			PopupMenu popup = new PopupMenu();
			foreach (string item in items)
				popup.Tools.Add(Button(item));
			manager.Bands.Add(popup);
			return popup;
		}

		private PopupTool Popup(string text, params string[] items)
		{
			PopupTool tool = new PopupTool();
			// Only '&' is removed from the name, so "&File" becomes "tlFile", while Text keeps the
			// '&'.
			tool.Name = "tl" + text.Replace("&", "");
			tool.Text = text;
			tool.SubBand = Menu(items);
			return tool;
		}

		/// <summary>
		/// Windows Forms needs the main thread in a single-threaded apartment; visual styles are
		/// enabled before the form is created.
		/// </summary>
		[STAThread]
		public static void Main()
		{
			Application.EnableVisualStyles();
			Application.Run(new ExampleForm());
		}
	}
}
