/*
 * Drives a UiTabView on a shown form along the paths a user takes. AddPage fills the view with
 * labelled pages and ShowTabView docks it and shows the form. Each test then changes the selection
 * or the pages by property, click, key message or close button and reads back visibility, counts
 * and tab areas. Application.DoEvents after layout-changing steps lets pending messages run, so
 * TabArea and CloseButtonBounds hold laid-out values when the Mouse helper clicks them.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using DataDynamics.SharpUI.Panels;
using Xunit;

namespace DataDynamics.SharpUI.Panels.Tests
{
	/// <summary>
	/// The tab view on a form: pages are added, one is selected by code or by a click on its tab,
	/// the selected page alone shows its controls, the events fire, the close button closes
	/// the selected page unless TabPageClosing cancels or the page is pinned, and a page's fixed
	/// tab width holds.
	/// </summary>
	public class TabViewTests
	{
		/// <summary>
		/// Each page gets one Label, so a test can check the visibility of the page's own content
		/// as well as the page.
		/// </summary>
		private static UiTabPage AddPage(UiTabView tabView, string text)
		{
			UiTabPage page = new UiTabPage();
			page.Text = text;
			Label label = new Label();
			label.Text = text + " content";
			page.Controls.Add(label);
			tabView.TabPages.Add(page);
			return page;
		}

		/// <summary>
		/// The form is shown before any page exists, so pages added later lay out on a control that
		/// already has a handle.
		/// </summary>
		private static UiTabView ShowTabView(Form form)
		{
			UiTabView tabView = new UiTabView();
			tabView.Dock = DockStyle.Fill;
			form.Controls.Add(tabView);
			form.Show();
			return tabView;
		}

		[Fact]
		public void SelectingByCodeOrClickShowsThatPageAndRaisesSelectedIndexChanged()
		{
			using (Form form = new Form())
			{
				UiTabView tabView = ShowTabView(form);
				UiTabPage general = AddPage(tabView, "General");
				UiTabPage files = AddPage(tabView, "Files");
				UiTabPage options = AddPage(tabView, "Options");
				// The handler is hooked only after the pages are added, so whatever selection
				// adding made goes uncounted. The first counted change is setting index 1.
				int changes = 0;
				tabView.SelectedIndexChanged += delegate { changes++; };
				Application.DoEvents();

				// With no explicit selection, the first page added is selected, and only it is
				// visible.
				Assert.Same(general, tabView.SelectedTab);
				Assert.True(general.Visible);
				Assert.False(files.Visible);

				tabView.SelectedIndex = 1;
				Application.DoEvents();
				Assert.Same(files, tabView.SelectedTab);
				Assert.True(files.Visible);
				Assert.True(files.Controls[0].Visible);
				Assert.False(general.Visible);
				Assert.Equal(1, changes);

				// A click inside a page's TabArea selects that page and counts as the second
				// change.
				Mouse.Click(tabView, options.TabArea);
				Assert.Same(options, tabView.SelectedTab);
				Assert.True(options.Visible);
				Assert.False(files.Visible);
				Assert.Equal(2, changes);

				// A disabled page's tab takes no click.
				files.Enabled = false;
				Mouse.Click(tabView, files.TabArea);
				Assert.Same(options, tabView.SelectedTab);
				Assert.Equal(2, changes);
			}
		}

		[Fact]
		public void OneRightKeyMovesOneTab()
		{
			using (Form form = new Form())
			{
				UiTabView tabView = ShowTabView(form);
				AddPage(tabView, "General");
				UiTabPage files = AddPage(tabView, "Files");
				AddPage(tabView, "Options");
				Application.DoEvents();
				// The key press as Mono's message loop hands it on: preprocessed, then to the window.
				Message m = Message.Create(tabView.Handle, 0x0100, (IntPtr)Keys.Right, IntPtr.Zero);
				// If preprocessing does not consume the key, the protected WndProc is reached
				// through reflection. One Right press must move from General at index 0 to Files,
				// not past it.
				if (tabView.PreProcessControlMessage(ref m) != PreProcessControlState.MessageProcessed)
					typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(tabView, new object[] { m });
				Assert.Same(files, tabView.SelectedTab);
			}
		}

		[Fact]
		public void TheCloseButtonClosesTheSelectedPageUnlessClosingIsCancelled()
		{
			using (Form form = new Form())
			{
				UiTabView tabView = ShowTabView(form);
				tabView.TabButtons = TabButtons.CloseTab;
				AddPage(tabView, "General");
				UiTabPage files = AddPage(tabView, "Files");
				tabView.SelectedTab = files;
				Application.DoEvents();
				// The closing handler captures cancel, so setting it to false later changes the
				// second click's outcome without a new subscription.
				bool cancel = true;
				UiTabPage closing = null, closed = null;
				tabView.TabPageClosing += delegate(object sender, UiTabViewCancelEventArgs e) { closing = e.TabPage; e.Cancel = cancel; };
				tabView.TabPageClosed += delegate(object sender, UiTabViewEventArgs e) { closed = e.TabPage; };

				Mouse.Click(tabView, tabView.CloseButtonBounds);
				Assert.Same(files, closing);
				// A cancelled close keeps both pages and raises no TabPageClosed.
				Assert.Null(closed);
				Assert.Equal(2, tabView.TabPages.Count);

				cancel = false;
				Mouse.Click(tabView, tabView.CloseButtonBounds);
				Assert.Same(files, closed);
				Assert.Equal(1, tabView.TabPages.Count);
				Assert.False(tabView.TabPages.Contains(files));
				// Once the selected Files page closes, the selection moves to the only page left,
				// General.
				Assert.Equal("General", tabView.SelectedTab.Text);
			}
		}

		[Fact]
		public void AFixedTabItemWidthStandsInForTheMeasuredWidth()
		{
			using (Form form = new Form())
			{
				UiTabView tabView = ShowTabView(form);
				UiTabPage general = AddPage(tabView, "General");
				UiTabPage files = AddPage(tabView, "A much longer caption");
				Application.DoEvents();
				// measured keeps the width taken from the caption, so the -1 reset can be compared
				// with it.
				int measured = files.TabArea.Width;

				// A fixed width of 40 makes TabArea exactly 40 wide, while the tab still starts
				// where General's tab ends.
				files.TabItemWidth = 40;
				Assert.Equal(40, files.TabArea.Width);
				Assert.Equal(general.TabArea.Right, files.TabArea.Left);

				// A width of -1 turns the fixed width off and brings back the measured width.
				files.TabItemWidth = -1;
				Assert.Equal(measured, files.TabArea.Width);
			}
		}

		[Fact]
		public void TitleButtonsShowTheCloseButtonWhichLeavesAPinnedPage()
		{
			using (Form form = new Form())
			{
				UiTabView tabView = ShowTabView(form);
				tabView.ShowTitleButtons = true;
				UiTabPage general = AddPage(tabView, "General");
				// General is pinned and, as the first page added, is the selected one. The close
				// button therefore leaves it in place and two pages remain.
				general.Pinned = true;
				AddPage(tabView, "Files");
				Application.DoEvents();
				Assert.False(tabView.CloseButtonBounds.IsEmpty);

				Mouse.Click(tabView, tabView.CloseButtonBounds);
				Assert.Equal(2, tabView.TabPages.Count);
				Assert.Same(general, tabView.SelectedTab);
			}
		}

		[Fact]
		public void APagePutInPlaceOfAnotherIsShownInsteadOfIt()
		{
			using (Form form = new Form())
			{
				UiTabView tabView = ShowTabView(form);
				UiTabPage general = AddPage(tabView, "General");
				AddPage(tabView, "Files");
				Application.DoEvents();

				UiTabPage summary = new UiTabPage();
				summary.Text = "Summary";
				// Assigning through the indexer replaces page 0. The new page becomes the tab
				// view's child and the old page leaves its Controls.
				tabView.TabPages[0] = summary;
				tabView.SelectedIndex = 0;
				Application.DoEvents();

				Assert.Same(tabView, summary.Parent);
				Assert.True(summary.Visible);
				Assert.False(tabView.Controls.Contains(general));
			}
		}
	}
}
