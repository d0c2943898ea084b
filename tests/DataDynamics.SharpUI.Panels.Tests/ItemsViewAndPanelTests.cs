/*
 * Exercises UiItemsView and UiPanel on throwaway forms: selection by click and by key, selection
 * flags, scrolling to an item, replacing an item, and accessibility roles. It also checks how each
 * panel frame style lays out its client area and caption button. Clicks go through Mouse.Click at
 * the centre of an item's or button's bounds, after the form has been shown and pumped so those
 * bounds are laid out.
 */
using System.Drawing;
using System.Reflection;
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
				// Items are stacked downwards, so the second starts at or below the first one's
				// bottom.
				Assert.True(itemsView.Items[0].Bounds.Bottom <= documents.Bounds.Top);
				Mouse.Click(itemsView, documents.Bounds);
				Assert.Same(documents, clicked);
				Assert.Same(documents, itemsView.SelectedItem);
				Assert.True(documents.Selected);

				clicked = null;
				UiItem videos = itemsView.Items[2];
				videos.Enabled = false;
				// A disabled item neither raises ItemClick nor changes the selection.
				Mouse.Click(itemsView, videos.Bounds);
				Assert.Null(clicked);
				Assert.Same(documents, itemsView.SelectedItem);
			}
		}

		/// <summary>
		/// Places a 150 by 80 view at the form's origin with count items named from Item 0, and
		/// pumps once after showing so their bounds exist. Repeated calls stack more views on the
		/// same spot of the same form.
		/// </summary>
		private static UiItemsView ShowItems(Form form, SelectionType selection, int count)
		{
			UiItemsView itemsView = new UiItemsView();
			itemsView.Bounds = new Rectangle(0, 0, 150, 80);
			itemsView.SelectionType = selection;
			form.Controls.Add(itemsView);
			for (int i = 0; i < count; i++)
			{
				UiItem item = new UiItem();
				item.Text = "Item " + i;
				itemsView.Items.Add(item);
			}
			form.Show();
			Application.DoEvents();
			return itemsView;
		}

		[Fact]
		public void AViewWithSelectionReportsAListRoleAndOneWithoutAClientRole()
		{
			using (Form form = new Form())
			{
				Assert.Equal(AccessibleRole.List, ShowItems(form, SelectionType.Single, 1).AccessibilityObject.Role);
				Assert.Equal(AccessibleRole.List, ShowItems(form, SelectionType.Multiple, 1).AccessibilityObject.Role);
				Assert.Equal(AccessibleRole.Client, ShowItems(form, SelectionType.None, 1).AccessibilityObject.Role);
			}
		}

		[Fact]
		public void UpAndDownOnAnEmptyMultipleSelectionViewSelectNothing()
		{
			using (Form form = new Form())
			{
				UiItemsView itemsView = ShowItems(form, SelectionType.Multiple, 0);
				MethodInfo onKeyDown = typeof(UiItemsView).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic);
				// The handler is invoked by reflection; on the empty view any exception it throws
				// surfaces wrapped in TargetInvocationException and fails the test.
				foreach (Keys key in new Keys[] { Keys.Up, Keys.Down })
					onKeyDown.Invoke(itemsView, new object[] { new KeyEventArgs(key) });
				Assert.Equal(0, itemsView.SelectedItems.Count);
			}
		}

		[Fact]
		public void SettingSelectedToFalseDeselectsTheItem()
		{
			using (Form form = new Form())
			{
				UiItemsView single = ShowItems(form, SelectionType.Single, 2);
				single.Items[0].Selected = true;
				single.Items[0].Selected = false;
				Assert.False(single.Items[0].Selected);
				Assert.Null(single.SelectedItem);

				UiItemsView multiple = ShowItems(form, SelectionType.Multiple, 2);
				multiple.Items[0].Selected = true;
				multiple.Items[1].Selected = true;
				multiple.Items[0].Selected = false;
				// Clearing an item that is already cleared must not select it again or touch the
				// other selected item.
				multiple.Items[0].Selected = false;
				Assert.False(multiple.Items[0].Selected);
				Assert.True(multiple.Items[1].Selected);
			}
		}

		[Fact]
		public void EnsureVisibleBringsAnItemIntoViewWhenTheViewIsScrolled()
		{
			using (Form form = new Form())
			{
				// With thirty items in an 80 pixel high view, the order 20, 25, 10 asks for items
				// further down twice and then back up; the index labels a failing assert.
				UiItemsView itemsView = ShowItems(form, SelectionType.Single, 30);
				foreach (int index in new int[] { 20, 25, 10 })
				{
					UiItem item = itemsView.Items[index];
					item.EnsureVisible();
					Assert.True(itemsView.ClientRectangle.Contains(item.Bounds), index.ToString());
				}
			}
		}

		[Fact]
		public void AnItemPutInPlaceOfAnotherIsLaidOutAndTakesClicks()
		{
			using (Form form = new Form())
			{
				UiItemsView itemsView = ShowItems(form, SelectionType.Single, 2);
				UiItem clicked = null;
				itemsView.ItemClick += delegate(object sender, UiItemEventArgs e) { clicked = e.Item; };
				UiItem music = new UiItem();
				music.Text = "Music";
				// Replacing an item through the indexer must give the new one layout and hit
				// testing, checked after one pump.
				itemsView.Items[1] = music;
				Application.DoEvents();

				Assert.True(itemsView.Items[0].Bounds.Bottom <= music.Bounds.Top);
				Mouse.Click(itemsView, music.Bounds);
				Assert.Same(music, clicked);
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

				// For every frame style, the client area has to start below the caption button's
				// top and stay inside the panel's own bounds.
				foreach (PanelBorderStyle style in new PanelBorderStyle[] { PanelBorderStyle.Flat, PanelBorderStyle.Shadow, PanelBorderStyle.SolidFrame, PanelBorderStyle.Liquid })
				{
					panel.FrameStyle = style;
					Application.DoEvents();
					Rectangle client = panel.DisplayRectangle;
					Assert.True(client.Top > close.hitBounds.Top, style.ToString());
					Assert.True(new Rectangle(Point.Empty, panel.Size).Contains(client), style.ToString());
				}

				// Clicking the centre of the button's hit area raises ButtonClicked with the
				// button as sender; once the button is disabled, the same click raises nothing.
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
