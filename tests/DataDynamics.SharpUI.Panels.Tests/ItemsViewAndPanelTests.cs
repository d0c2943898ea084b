using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Panels;
using Xunit;

namespace DataDynamics.SharpUI.Panels.Tests
{
	/// <summary>
	/// The items view on its own (a click selects an item and raises ItemClick, a disabled item
	/// takes no click) and the caption panel (its frames, its caption buttons).
	/// </summary>
	public class ItemsViewAndPanelTests
	{
		[Fact]
		public void AClickedItemIsSelectedAndRaisesItemClickUnlessDisabled()
		{
			using (Form form = new Form())
			{
				UiItemsView itemsView = new UiItemsView();
				itemsView.Dock = DockStyle.Fill;
				itemsView.SelectionType = SelectionType.Single;
				form.Controls.Add(itemsView);
				foreach (string text in new string[] { "Images", "Documents", "Videos" })
				{
					UiItem item = new UiItem();
					item.Text = text;
					itemsView.Items.Add(item);
				}
				UiItem clicked = null;
				itemsView.ItemClick += delegate(object sender, UiItemEventArgs e) { clicked = e.Item; };
				form.Show();
				Application.DoEvents();

				UiItem documents = itemsView.Items[1];
				Assert.True(itemsView.Items[0].Bounds.Bottom <= documents.Bounds.Top);
				Mouse.Click(itemsView, documents.Bounds);
				Assert.Same(documents, clicked);
				Assert.Same(documents, itemsView.SelectedItem);
				Assert.True(documents.Selected);

				clicked = null;
				UiItem videos = itemsView.Items[2];
				videos.Enabled = false;
				Mouse.Click(itemsView, videos.Bounds);
				Assert.Null(clicked);
				Assert.Same(documents, itemsView.SelectedItem);
			}
		}

		[Fact]
		public void APanelFramesItsClientAreaAndItsEnabledCaptionButtonsRaiseButtonClicked()
		{
			using (Form form = new Form())
			{
				UiPanel panel = new UiPanel();
				panel.Bounds = new Rectangle(10, 10, 240, 180);
				form.Controls.Add(panel);
				panel.Text = "Caption";
				PanelButton close = new PanelButton();
				close.Caption = "X";
				panel.Buttons.Add(close);
				object sender = null;
				panel.ButtonClicked += delegate(object button, System.EventArgs e) { sender = button; };
				form.Show();

				foreach (PanelBorderStyle style in new PanelBorderStyle[] { PanelBorderStyle.Flat, PanelBorderStyle.Shadow, PanelBorderStyle.SolidFrame, PanelBorderStyle.Liquid })
				{
					panel.FrameStyle = style;
					Application.DoEvents();
					Rectangle client = panel.DisplayRectangle;
					Assert.True(client.Top > close.hitBounds.Top, style.ToString());
					Assert.True(new Rectangle(Point.Empty, panel.Size).Contains(client), style.ToString());
				}

				Mouse.Click(panel, close.hitBounds);
				Assert.Same(close, sender);

				sender = null;
				close.Enabled = false;
				Mouse.Click(panel, close.hitBounds);
				Assert.Null(sender);

				// Without a frame the whole panel is client area and there is no caption.
				panel.FrameStyle = PanelBorderStyle.None;
				Assert.Equal(new Rectangle(Point.Empty, panel.ClientSize), panel.DisplayRectangle);
			}
		}
	}
}
