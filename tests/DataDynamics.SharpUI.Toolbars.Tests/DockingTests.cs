using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DataDynamics.SharpUI.Toolbars;
using Xunit;

namespace DataDynamics.SharpUI.Toolbars.Tests
{
	/// <summary>
	/// Tool windows on a form: docked to its edges, tabbed, floated and docked back, auto-hidden
	/// and slid out, resized by their splitters, closed and shown again, dragged over the dock
	/// arrows, and their layout saved and loaded. The mouse goes to the pane dock manager as the
	/// panes hand it on.
	/// </summary>
	public class DockingTests : IDisposable
	{
		private readonly Form form = new Form();
		private readonly UiToolbarManager manager = new UiToolbarManager();

		public DockingTests()
		{
			form.FormBorderStyle = FormBorderStyle.None;
			form.ClientSize = new Size(600, 400);
			manager.SuspendLayout();
			manager.Parent = form;
		}

		public void Dispose()
		{
			form.Dispose();
		}

		private ToolWindow Window(string name)
		{
			ToolWindow window = new ToolWindow();
			window.Name = name;
			window.Text = name;
			manager.ToolWindows.Add(window);
			window.HostedControl = new TextBox();
			return window;
		}

		private PaneDockManager Docking
		{
			get { return manager.PaneManager; }
		}

		/// <summary>Shows the form and lays the panes out as the form's layout does.</summary>
		private void Show()
		{
			manager.ResumeLayout(true);
			form.Show();
			LayOut();
		}

		private void LayOut()
		{
			Docking.RefreshDockLayout();
			Application.DoEvents();
		}

		/// <summary>The area the panes dock in, in the form's client coordinates.</summary>
		private Rectangle DockArea
		{
			get { return new Rectangle(new Point(Docking.ClientOffset), Docking.DockBounds.Size); }
		}

		private Pane ClientPane
		{
			get { return manager.Panes.FindPaneByIdentity(0); }
		}

		private static Point Center(Rectangle area)
		{
			return new Point(area.Left + area.Width / 2, area.Top + area.Height / 2);
		}

		private void Click(Pane pane, Point point)
		{
			Docking.HandlePaneMouseDown(point, pane, true);
			Docking.HandlePaneMouseUp(point, pane, true);
			Application.DoEvents();
		}

		[Fact]
		public void DockedWindowsSitOnTheirEdges()
		{
			ToolWindow left = Window("left"), right = Window("right"), top = Window("top"), bottom = Window("bottom");
			left.Dock(DockDirections.Left, Edges.Left);
			right.Dock(DockDirections.Right, Edges.Right);
			top.Dock(DockDirections.Top, Edges.Top);
			bottom.Dock(DockDirections.Bottom, Edges.Bottom);
			Show();

			Rectangle area = DockArea;
			Rectangle l = left.ToolWindowContainer.Bounds, r = right.ToolWindowContainer.Bounds;
			Rectangle t = top.ToolWindowContainer.Bounds, b = bottom.ToolWindowContainer.Bounds;
			Assert.Equal(new Rectangle(area.Left, area.Top, left.DockedSize.Width, area.Height), l);
			Assert.Equal(new Rectangle(area.Right - right.DockedSize.Width, area.Top, right.DockedSize.Width, area.Height), r);
			Assert.Equal(new Rectangle(l.Right, area.Top, r.Left - l.Right, top.DockedSize.Height), t);
			Assert.Equal(new Rectangle(l.Right, area.Bottom - bottom.DockedSize.Height, r.Left - l.Right, bottom.DockedSize.Height), b);
			Assert.Equal(Rectangle.FromLTRB(l.Right, t.Bottom, r.Left, b.Top), ClientPane.Bounds);
			Assert.Same(form, left.ToolWindowContainer.Parent);
			Assert.Equal(PinAreaTypes.Left, left.PinArea);
		}

		/// <summary>
		/// A framed form shown with a docked window, a status bar and a control that fills it: its
		/// own layout pass places the pane in the dock area above the status bar, the filling
		/// control takes the client pane's place, and the form keeps its client size.
		/// </summary>
		[Fact]
		public void ShownFormLaysOutItsPaneAndFillingControlBesideTheBars()
		{
			form.FormBorderStyle = FormBorderStyle.Sizable;
			Statusbar status = new Statusbar();
			status.Name = "status";
			manager.Bands.Add(status);
			ToolWindow left = Window("left");
			left.Dock(DockDirections.Left, Edges.Left);
			Panel fill = new Panel();
			fill.Dock = DockStyle.Fill;
			form.Controls.Add(fill);
			fill.BringToFront();
			manager.ResumeLayout(true);
			form.Show();
			Application.DoEvents();

			Assert.Equal(new Size(600, 400), form.ClientSize);
			Assert.NotNull(left.ToolWindowContainer);
			Rectangle area = DockArea;
			Assert.True(area.Bottom <= manager.BandDockManager.GetDock(DockAreaTypes.Bottom).Top);
			Assert.Equal(new Rectangle(area.Left, area.Top, left.DockedSize.Width, area.Height), left.ToolWindowContainer.Bounds);
			Assert.Equal(ClientPane.Bounds, fill.Bounds);
		}

		[Fact]
		public void WindowsDockedAsTabsShareOnePaneAndTheClickedTabShows()
		{
			ToolWindow first = Window("first"), second = Window("second");
			first.Dock(DockDirections.Left, Edges.Left);
			second.Dock(DockDirections.Left, first, Edges.Right, true);
			Show();

			Pane pane = first.ToolWindowContainer;
			Assert.Same(pane, second.ToolWindowContainer);
			Assert.Equal(new ToolWindow[] { first, second }, new ToolWindow[] { pane.ToolWindows[0], pane.ToolWindows[1] });
			Assert.Same(second, pane.SelectedToolWindow);

			Click(pane, Center(first.TabArea));
			Assert.Same(first, pane.SelectedToolWindow);
			Assert.True(first.HostedControl.Visible);
			Assert.False(second.HostedControl.Visible);
		}

		[Fact]
		public void FloatedWindowDocksBackOnItsEdge()
		{
			ToolWindow left = Window("left"), right = Window("right");
			left.Dock(DockDirections.Left, Edges.Left);
			right.Dock(DockDirections.Right, Edges.Right);
			Show();
			Pane pane = right.ToolWindowContainer;
			Point title = new Point(pane.Width / 2, 8);

			// A double click on the title floats the pane; the client pane takes its place.
			Click(pane, title);
			Click(pane, title);
			Assert.True(right.Floating);
			Assert.IsType<FloatingPaneForm>(pane.Parent);
			Assert.True(pane.Parent.Visible);
			Assert.Equal(DockArea.Right, ClientPane.Bounds.Right);

			right.Floating = false;
			LayOut();
			Pane docked = right.ToolWindowContainer;
			Assert.False(right.Floating);
			Assert.Same(form, docked.Parent);
			Assert.Equal(DockArea.Right, docked.Bounds.Right);
			Assert.Equal(docked.Bounds.Left, ClientPane.Bounds.Right);
		}

		[Fact]
		public void AutoHiddenWindowSlidesOutAndIsPinnedBack()
		{
			ToolWindow right = Window("right");
			right.Dock(DockDirections.Right, Edges.Right);
			Show();
			Pane pane = right.ToolWindowContainer;

			// The pin button moves the pane into the right channel, which takes a strip of the
			// form; the client pane takes the pane's place. The pane stays slid out while active.
			Click(pane, Center(pane.PinButtonBounds));
			Assert.False(pane.Pinned);
			Assert.True(pane.Channel.PinnedPanes.ContainsPane(pane));
			Assert.Equal(PaneStates.AutoVisible, pane.PaneState);
			Assert.Equal(DockArea.Right, ClientPane.Bounds.Right);
			Assert.Equal(pane.Channel.Left, DockArea.Right);
			Assert.True(pane.Channel.Width > 0);

			right.Slide(SlideDirections.In, false);
			Assert.Equal(PaneStates.AutoHidden, pane.PaneState);
			Assert.False(pane.Visible);

			right.Slide(SlideDirections.Out, true);
			Assert.Equal(PaneStates.AutoVisible, pane.PaneState);
			Assert.True(pane.Visible);
			Assert.Equal(pane.Channel.Left, pane.Bounds.Right);

			pane.Pinned = true;
			LayOut();
			Assert.Equal(PaneStates.Docked, pane.PaneState);
			Assert.True(pane.Visible);
			Assert.Equal(DockArea.Right, pane.Bounds.Right);
		}

		[Fact]
		public void DraggedSplitterResizesThePanesOnBothSides()
		{
			ToolWindow left = Window("left");
			left.Dock(DockDirections.Left, Edges.Left);
			Show();
			Pane pane = left.ToolWindowContainer;

			// The splitter lies across the border of the two panes; its new place is where it is let go.
			Point grip = new Point(pane.Width - 1, pane.Height / 2);
			Docking.HandlePaneMouseDown(grip, pane, true);
			Docking.HandlePaneMouseMove(new Point(grip.X + 60, grip.Y), pane);
			Docking.HandlePaneMouseUp(new Point(grip.X + 60, grip.Y), pane, true);

			Assert.Equal(grip.X + 60, pane.Width);
			Assert.Equal(pane.Right, ClientPane.Left);
			Assert.Equal(DockArea.Right, ClientPane.Right);
		}

		[Fact]
		public void SplitterLetGoWithoutTheTrackerNoLongerFollowsThePointer()
		{
			manager.ToolWindowOptions.EnableSplitterTracker = false;
			ToolWindow left = Window("left");
			left.Dock(DockDirections.Left, Edges.Left);
			Show();
			Pane pane = left.ToolWindowContainer;

			Point grip = new Point(pane.Width - 1, pane.Height / 2);
			Docking.HandlePaneMouseDown(grip, pane, true);
			Docking.HandlePaneMouseMove(new Point(grip.X + 60, grip.Y), pane);
			Docking.HandlePaneMouseUp(new Point(grip.X + 60, grip.Y), pane, true);
			Docking.HandlePaneMouseMove(new Point(grip.X + 100, grip.Y), pane);
			LayOut();

			Assert.Equal(grip.X + 60, pane.Width);
			Assert.Equal(pane.Right, ClientPane.Left);
		}

		/// <summary>
		/// A manager that holds the child forms as tabs (Ez MDI) goes on an MDI form, as a form's
		/// designer code puts it there.
		/// </summary>
		[Fact]
		public void EzMdiManagerGoesOnAnMdiFormWithItsClientPane()
		{
			Form mdi = new Form();
			mdi.IsMdiContainer = true;
			UiToolbarManager ez = new UiToolbarManager();
			ez.EzMdiContainer = true;
			try
			{
				ez.Parent = mdi;
				Assert.NotNull(ez.Panes.FindPaneByIdentity(0));
			}
			finally
			{
				mdi.Dispose();
			}
		}

		[Fact]
		public void ClosedWindowIsShownAgainWhereItWas()
		{
			ToolWindow left = Window("left");
			left.Dock(DockDirections.Left, Edges.Left);
			Show();
			Pane pane = left.ToolWindowContainer;

			Click(pane, Center(pane.HideButtonBounds));
			Assert.False(left.Visible);
			Assert.Null(left.ToolWindowContainer);
			Assert.Equal(DockArea.Left, ClientPane.Left);

			left.Visible = true;
			LayOut();
			Assert.NotNull(left.ToolWindowContainer);
			Assert.Equal(new Rectangle(DockArea.Left, DockArea.Top, left.DockedSize.Width, DockArea.Height), left.ToolWindowContainer.Bounds);
		}

		/// <summary>
		/// Dragging a pane by its title shows an arrow at each edge of the dock area and a compass
		/// over the pane under the pointer; dropping it on an arrow docks it to that edge, unless
		/// the pane may not dock there: then it floats.
		/// </summary>
		[Fact]
		public void DraggedPaneShowsTheDockArrowsAndDocksToTheOneDroppedOn()
		{
			ToolWindow left = Window("left"), right = Window("right"), bottom = Window("bottom");
			left.Dock(DockDirections.Left, Edges.Left);
			right.Dock(DockDirections.Right, Edges.Right);
			bottom.Dock(DockDirections.Bottom, Edges.Bottom);
			bottom.AllowDockLeft = false;
			Show();

			Pane pane = right.ToolWindowContainer;
			Point title = new Point(pane.Width / 2, 8);
			Docking.HandlePaneMouseDown(title, pane, true);
			Docking.HandlePaneMouseMove(pane.PointToClient(form.PointToScreen(Center(ClientPane.Bounds))), pane);
			Assert.Equal(PaneStates.Dragging, pane.PaneState);
			Assert.Equal(5, Docking.dockStickers.Count);
			Assert.Same(ClientPane, ((DockArrow)Docking.dockStickers[4]).Pane);
			DropOn(ToolItemKind.LeftSticker, pane);
			Assert.Equal(DockArea.Left, right.ToolWindowContainer.Left);
			Assert.Equal(PinAreaTypes.Left, right.PinArea);
			Assert.Equal(DockArea.Right, ClientPane.Right);

			pane = bottom.ToolWindowContainer;
			Docking.HandlePaneMouseDown(title, pane, true);
			Docking.HandlePaneMouseMove(new Point(title.X - 40, title.Y - 40), pane);
			DropOn(ToolItemKind.LeftSticker, pane);
			Assert.True(bottom.Floating);
		}

		/// <summary>Moves the dragged pane onto the arrow at one edge and lets it go there.</summary>
		private void DropOn(ToolItemKind side, Pane pane)
		{
			Point point = pane.PointToClient(Center(EdgeArrow(side).Area));
			Docking.HandlePaneMouseMove(point, pane);
			Assert.True(EdgeArrow(side).Active);
			Docking.HandlePaneMouseUp(point, pane, true);
			Application.DoEvents();
		}

		private DockArrow EdgeArrow(ToolItemKind side)
		{
			foreach (DockArrow sticker in Docking.dockStickers)
			{
				if (sticker.Pane == null && sticker.Side == side)
					return sticker;
			}
			return null;
		}

		/// <summary>A control that fills what the panes leave, as a form's main control does.</summary>
		private Panel Fill()
		{
			Panel fill = new Panel();
			fill.Dock = DockStyle.Fill;
			form.Controls.Add(fill);
			fill.BringToFront();
			return fill;
		}

		/// <summary>A point on the title bar Mono draws for a floating window.</summary>
		private static Point Caption(ToolWindow window)
		{
			return window.ToolWindowContainer.Parent.PointToScreen(new Point(40, -10));
		}

		/// <summary>Floats the window at runtime, off the form.</summary>
		private Form FloatOffTheForm(ToolWindow window)
		{
			window.FloatLocation = new Point(form.Right + 100, form.Top + 100);
			window.Floating = true;
			XInput.Pump();
			return (Form)window.ToolWindowContainer.Parent;
		}

		[Fact]
		public void DockedWindowDraggedByItsTitleFloats()
		{
			ToolWindow left = Window("left");
			left.Dock(DockDirections.Left, Edges.Left);
			Show();
			Pane pane = left.ToolWindowContainer;
			Point title = pane.PointToScreen(new Point(pane.Width / 2, 8));

			XInput.Press(title);
			XInput.Move(new Point(title.X + 100, title.Y + 60));
			XInput.Release(new Point(title.X + 200, title.Y + 120));
			Assert.True(left.Floating);
			Assert.True(pane.Parent.Visible);
			Assert.Equal(DockArea.Left, ClientPane.Left);
		}

		[Fact]
		public void FloatingWindowDraggedByItsCaptionMovesWhereItIsLetGo()
		{
			ToolWindow window = Window("float");
			window.Dock(DockDirections.Right, Edges.Right);
			Show();
			Form frame = FloatOffTheForm(window);
			Point start = frame.Location, caption = Caption(window);

			XInput.Press(caption);
			XInput.Move(new Point(caption.X + 50, caption.Y + 30));
			XInput.Release(new Point(caption.X + 100, caption.Y + 60));
			Assert.Equal(PaneStates.Floating, window.ToolWindowContainer.PaneState);
			Assert.Equal(new Point(start.X + 100, start.Y + 60), window.ToolWindowContainer.Parent.Location);
		}

		[Fact]
		public void CloseBoxOfAFloatingWindowHidesIt()
		{
			ToolWindow window = Window("float");
			window.Dock(DockDirections.Right, Edges.Right);
			Show();
			Form frame = FloatOffTheForm(window);

			XInput.Click(frame.PointToScreen(new Point(frame.ClientSize.Width - 9, -10)));
			XInput.PumpUntil(delegate { return !window.Visible; });
			Assert.False(window.Visible);
			Assert.False(frame.Visible);
		}

		/// <summary>
		/// A window floated before the form was shown (the layout applied it docked first) docks
		/// back where it was set to dock on a double click on its caption, in front of the panels.
		/// </summary>
		[Fact]
		public void DoubleClickOnTheCaptionDocksAWindowFloatedBeforeItShowedWhereItWasSetToDock()
		{
			ToolWindow right = Window("right"), below = Window("below");
			right.Dock(DockDirections.Right, Edges.Right);
			below.Dock(DockDirections.Right, right, Edges.Bottom);
			below.FloatLocation = new Point(900, 700);
			below.Floating = true;
			Show();

			XInput.Click(Caption(below));
			XInput.Click(Caption(below));
			XInput.PumpUntil(delegate { return !below.Floating; });
			Pane pane = below.ToolWindowContainer;
			Assert.Same(form, pane.Parent);
			Assert.Equal(right.ToolWindowContainer.Bottom, pane.Top);
			Assert.Equal(DockArea.Right, pane.Right);
			Assert.Same(pane, form.GetChildAtPoint(Center(pane.Bounds)));
		}

		/// <summary>
		/// An unpinned window slides into its channel when the pointer leaves it, slides out over
		/// the filling control at the first hover on its tab, and docks again with both its tabs
		/// when pinned.
		/// </summary>
		[Fact]
		public void UnpinnedWindowSlidesOutOnHoverAndIsPinnedBackWithItsTabs()
		{
			ToolWindow first = Window("first"), second = Window("second");
			first.Dock(DockDirections.Left, Edges.Left);
			second.Dock(DockDirections.Left, first, Edges.Right, true);
			Panel fill = Fill();
			Show();
			Pane pane = first.ToolWindowContainer;

			XInput.Click(pane.PointToScreen(Center(pane.PinButtonBounds)));
			XInput.Move(form.PointToScreen(Center(fill.Bounds)));
			XInput.PumpUntil(delegate { return !pane.Visible; });
			Point tab = Center(pane.Channel.RectangleToScreen(pane.Channel.GetPaneBounds(pane)));
			XInput.Move(tab);
			XInput.Move(new Point(tab.X, tab.Y + 1));
			XInput.PumpUntil(delegate { return pane.Visible; });
			Assert.True(pane.Visible);
			Assert.Equal(pane.Channel.Right, pane.Left);
			Assert.Equal(ClientPane.Bounds, fill.Bounds);

			XInput.Click(pane.PointToScreen(Center(pane.PinButtonBounds)));
			pane = first.ToolWindowContainer;
			Assert.Equal(PaneStates.Docked, pane.PaneState);
			Assert.Same(pane, second.ToolWindowContainer);
			Assert.Same(pane, second.HostedControl.Parent);
			Assert.Equal(pane.Right, fill.Left);
		}

		[Fact]
		public void SplitterDraggedThroughTheDisplayLaysOutTheFillingControl()
		{
			ToolWindow left = Window("left");
			left.Dock(DockDirections.Left, Edges.Left);
			Panel fill = Fill();
			Show();
			Pane pane = left.ToolWindowContainer;
			int width = pane.Width;
			Point grip = pane.PointToScreen(new Point(width - 1, pane.Height / 2));

			XInput.Press(grip);
			XInput.Move(new Point(grip.X + 30, grip.Y));
			XInput.Release(new Point(grip.X + 60, grip.Y));
			Assert.Equal(width + 59, pane.Width);
			Assert.Equal(ClientPane.Bounds, fill.Bounds);
		}

		/// <summary>
		/// A toolbar dragged off the top dock by its grip: the docked window moves up with the
		/// filling control into the row the toolbar leaves, and back under it when it docks again.
		/// </summary>
		[Fact]
		public void DockedWindowFollowsTheTopDockWhenItsToolbarFloatsAndDocksBack()
		{
			ButtonTool open = new ButtonTool();
			open.Name = "open";
			open.Command = new Command("cmdOpen", "Test", "Open");
			manager.Commands.Add(open.Command);
			open.CaptionStyle = ToolCaptionStyles.TextOnly;
			Toolbar bar = new Toolbar();
			bar.Name = "standard";
			bar.Tools.Add(open);
			manager.Bands.Add(bar);
			ToolWindow left = Window("left");
			left.Dock(DockDirections.Left, Edges.Left);
			Panel fill = Fill();
			Show();
			Dock top = manager.BandDockManager.GetDock(DockAreaTypes.Top);
			Point grip = top.PointToScreen(Center(bar.GrabHandleArea));

			XInput.Press(grip);
			XInput.Move(new Point(grip.X + 20, grip.Y + 150));
			XInput.Release(new Point(grip.X + 20, grip.Y + 150));
			Assert.Equal(0, top.Height);
			Assert.Equal(fill.Top, left.ToolWindowContainer.Top);
			Assert.Equal(left.ToolWindowContainer.Right, fill.Left);
			bar.DockingArea = DockAreaTypes.Top;
			XInput.Pump();
			Assert.True(fill.Top >= top.Bottom);
			Assert.Equal(fill.Top, left.ToolWindowContainer.Top);
		}

		[Theory]
		[InlineData(TabStyles.Office2003)]
		[InlineData(TabStyles.VisualStudio2005)]
		public void PaneBackgroundDrawsWhileTheManagersPanelHasNoWidth(TabStyles style)
		{
			Panel panel = new Panel();
			panel.Size = form.ClientSize;
			form.Controls.Add(panel);
			manager.Parent = panel;
			manager.ToolWindowOptions.Tabs.Style = style;
			ToolWindow left = Window("left");
			left.Dock(DockDirections.Left, Edges.Left);
			Show();
			panel.Width = 0;

			using (Bitmap picture = new Bitmap(10, 10))
			using (Graphics g = Graphics.FromImage(picture))
			{
				Docking.tabPainter.DrawBackground(g, left.ToolWindowContainer);
			}
		}

		[Fact]
		public void PaneSplitsShowTheirFieldsInThePropertyGrid()
		{
			PaneSplits splits = new PaneSplits(120, 80, new int[0], new ToolbarGripStyle[0], PaneStates.Docked, false, 0, ToolDragState.Top, 7);

			PropertyDescriptorCollection fields = TypeDescriptor.GetConverter(splits).GetProperties(splits);

			Assert.Equal(9, fields.Count);
			Assert.Equal(7, fields[0].GetValue(splits));
			Assert.Equal(120, fields["Height"].GetValue(splits));
		}

		[Theory]
		[InlineData(FileFormat.Xml)]
		[InlineData(FileFormat.Binary)]
		public void SavedLayoutLoadsBackTheSame(FileFormat format)
		{
			ToolWindow left = Window("left"), tab = Window("tab"), right = Window("right");
			left.Dock(DockDirections.Left, Edges.Left);
			tab.Dock(DockDirections.Left, left, Edges.Right, true);
			right.Dock(DockDirections.Right, Edges.Right);
			Show();
			int leftWidth = left.ToolWindowContainer.Width, rightWidth = right.ToolWindowContainer.Width;
			MemoryStream saved = new MemoryStream();
			manager.SaveLayout(saved, format);

			right.Floating = true;
			left.Visible = false;
			saved.Position = 0;
			manager.LoadLayout(saved, format);
			LayOut();

			Assert.Same(left.ToolWindowContainer, tab.ToolWindowContainer);
			Assert.Same(tab, left.ToolWindowContainer.SelectedToolWindow);
			Assert.Equal(new Rectangle(DockArea.Left, DockArea.Top, leftWidth, DockArea.Height), left.ToolWindowContainer.Bounds);
			Assert.False(right.Floating);
			Assert.Equal(new Rectangle(DockArea.Right - rightWidth, DockArea.Top, rightWidth, DockArea.Height), right.ToolWindowContainer.Bounds);
		}

		[Fact]
		public void BinaryLayoutLoadedOverItsWindowsListsEachOnce()
		{
			ToolWindow left = Window("left"), right = Window("right");
			left.Dock(DockDirections.Left, Edges.Left);
			right.Dock(DockDirections.Right, Edges.Right);
			Show();
			MemoryStream saved = new MemoryStream();
			manager.SaveLayout(saved, FileFormat.Binary);

			saved.Position = 0;
			manager.LoadLayout(saved, FileFormat.Binary);

			Assert.Equal(2, manager.ToolWindows.Count);
		}
	}
}
