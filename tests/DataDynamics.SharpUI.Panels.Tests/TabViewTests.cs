using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Panels;
using Xunit;

namespace DataDynamics.SharpUI.Panels.Tests
{
	/// <summary>
	/// The tab view on a form: pages are added, one is selected by code or by a click on its tab,
	/// the selected page alone shows its controls, and the events fire.
	/// </summary>
	public class TabViewTests
	{
		/// <summary>
		/// Hands the mouse handlers a click as the window would.
		/// </summary>
		private class ClickableTabView : UiTabView
		{
			public void Click(Point point)
			{
				MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0);
				OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, point.X, point.Y, 0));
				OnMouseDown(e);
				OnMouseUp(e);
			}
		}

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

		private static Point Center(Rectangle rc)
		{
			return new Point(rc.Left + rc.Width / 2, rc.Top + rc.Height / 2);
		}

		[Fact]
		public void SelectingByCodeOrClickShowsThatPageAndRaisesSelectedIndexChanged()
		{
			using (Form form = new Form())
			{
				ClickableTabView tabView = new ClickableTabView();
				tabView.Dock = DockStyle.Fill;
				form.Controls.Add(tabView);
				UiTabPage general = AddPage(tabView, "General");
				UiTabPage files = AddPage(tabView, "Files");
				UiTabPage options = AddPage(tabView, "Options");
				int changes = 0;
				tabView.SelectedIndexChanged += delegate { changes++; };
				form.Show();
				Application.DoEvents();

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

				tabView.Click(Center(options.TabArea));
				Application.DoEvents();
				Assert.Equal("Options", tabView.TabAtPoint(Center(options.TabArea)).Text);
				Assert.Equal(2, tabView.SelectedIndex);
				Assert.True(options.Visible);
				Assert.False(files.Visible);
				Assert.Equal(2, changes);
			}
		}
	}
}
