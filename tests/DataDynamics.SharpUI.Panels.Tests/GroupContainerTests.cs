/*
 * Builds task bars and list bars on throwaway forms and clicks them with Mouse.Click at the centre
 * of a group's header or an item's bounds. It then checks expansion, visibility, events and which
 * control parents a hosted control. Each form is shown and pumped with Application.DoEvents before
 * any click, so header and item bounds come from a real layout. The using block disposes the form
 * and everything on it. The edit test reaches the task bar's private message filter by reflection
 * and feeds it mouse presses directly.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.SharpUI.Panels;
using Xunit;

namespace DataDynamics.SharpUI.Panels.Tests
{
	/// <summary>
	/// The group containers on a form: the task bar's groups collapse and expand by a click on
	/// their header and their items raise ItemClick; the list bar shows the group whose header is
	/// clicked; a group hands its hosted control to its container and back.
	/// </summary>
	public class GroupContainerTests
	{
		/// <summary>
		/// Adds one item per text in the order given, so Items[i] carries texts[i]; no texts gives
		/// an empty view.
		/// </summary>
		private static UiItemsView CreateItems(params string[] texts)
		{
			UiItemsView itemsView = new UiItemsView();
			foreach (string text in texts)
			{
				UiItem item = new UiItem();
				item.Text = text;
				itemsView.Items.Add(item);
			}
			return itemsView;
		}

		[Fact]
		public void ATaskBarGroupCollapsesAndExpandsOnItsHeaderAndItsItemsRaiseItemClick()
		{
			using (Form form = new Form())
			{
				UiTaskBar taskBar = new UiTaskBar();
				taskBar.Dock = DockStyle.Fill;
				form.Controls.Add(taskBar);
				UiTaskBarGroup tasks = new UiTaskBarGroup();
				tasks.Text = "Tasks";
				UiItemsView items = CreateItems("Open", "Save");
				tasks.HostedControl = items;
				taskBar.Groups.Add(tasks);
				UiTaskBarGroup details = new UiTaskBarGroup();
				details.Text = "Details";
				details.AllowExpandCollapse = false;
				details.HostedControl = new Panel();
				taskBar.Groups.Add(details);
				int toggles = 0;
				// The handler fails the test if any group other than tasks reports a toggle, so
				// the click on details below also proves that group raises nothing.
				taskBar.GroupExpandCollapse += delegate(object sender, UiTaskBarEventArgs e) { Assert.Same(tasks, e.Group); toggles++; };
				UiItem clicked = null;
				items.ItemClick += delegate(object sender, UiItemEventArgs e) { clicked = e.Item; };
				form.Show();
				Application.DoEvents();
				Assert.True(tasks.Expanded);
				Assert.True(items.Visible);

				// A header click toggles the group and hides or shows its hosted control with it;
				// two clicks bring it back to the start and count two toggles.
				Mouse.Click(taskBar, tasks.HeaderBounds);
				Assert.False(tasks.Expanded);
				Assert.False(items.Visible);
				Assert.Equal(1, toggles);

				Mouse.Click(taskBar, tasks.HeaderBounds);
				Assert.True(tasks.Expanded);
				Assert.True(items.Visible);
				Assert.Equal(2, toggles);

				// A group that may not collapse stays open.
				Mouse.Click(taskBar, details.HeaderBounds);
				Assert.True(details.Expanded);
				Assert.Equal(2, toggles);

				// Item bounds are handed to the items view's own handlers, not the task bar's.
				Mouse.Click(items, items.Items[1].Bounds);
				Assert.Same(items.Items[1], clicked);
			}
		}

		[Fact]
		public void AListBarShowsTheGroupWhoseHeaderIsClicked()
		{
			using (Form form = new Form())
			{
				UiListBar listBar = new UiListBar();
				listBar.Dock = DockStyle.Fill;
				form.Controls.Add(listBar);
				UiListBarGroup mail = new UiListBarGroup();
				mail.Text = "Mail";
				UiItemsView folders = CreateItems("Inbox", "Sent");
				mail.HostedControl = folders;
				listBar.Groups.Add(mail);
				UiListBarGroup notes = new UiListBarGroup();
				notes.Text = "Notes";
				Panel notesPanel = new Panel();
				notes.HostedControl = notesPanel;
				listBar.Groups.Add(notes);
				int changes = 0;
				listBar.SelectedIndexChanged += delegate { changes++; };
				form.Show();
				Application.DoEvents();
				// Before any click, the first group added is the expanded one and only its control
				// is visible.
				Assert.Same(mail, listBar.ExpandedGroup);
				Assert.True(folders.Visible);
				Assert.False(notesPanel.Visible);

				Mouse.Click(listBar, notes.HeaderBounds);
				Assert.Same(notes, listBar.ExpandedGroup);
				Assert.Equal(1, listBar.SelectedIndex);
				Assert.Equal(1, changes);
				Assert.True(notesPanel.Visible);
				Assert.False(folders.Visible);
				// The shown control sits below the clicked header, not over it.
				Assert.True(notesPanel.Top >= notes.HeaderBounds.Bottom);
			}
		}

		[Fact]
		public void AGroupHandsItsHostedControlToItsContainerAndBack()
		{
			using (Form form = new Form())
			{
				UiTaskBar taskBar = new UiTaskBar();
				form.Controls.Add(taskBar);
				UiTaskBarGroup group = new UiTaskBarGroup();
				Panel first = new Panel();
				group.HostedControl = first;
				taskBar.Groups.Add(group);
				// Adding the group to the bar reparents a control that was set on the group
				// beforehand.
				Assert.Same(taskBar, first.Parent);

				// A replaced control goes back to the container's own parent.
				Panel second = new Panel();
				group.HostedControl = second;
				Assert.Same(taskBar, second.Parent);
				Assert.Same(form, first.Parent);

				// A hosted control moved elsewhere leaves the group.
				form.Controls.Add(second);
				Assert.Null(group.HostedControl);

				// A container whose style manager is disposed lets go of it.
				UiStyleManager styleManager = new UiStyleManager();
				taskBar.StyleManager = styleManager;
				// Disposing the manager after assigning it must clear the bar's reference to it.
				styleManager.Dispose();
				Assert.Null(taskBar.StyleManager);
			}
		}

		[Fact]
		public void AGroupKeepsItsHostedControlWhenOneMovedOutOfItIsDisposed()
		{
			using (Form form = new Form())
			{
				UiTaskBar taskBar = new UiTaskBar();
				form.Controls.Add(taskBar);
				UiTaskBarGroup group = new UiTaskBarGroup();
				Panel first = new Panel();
				group.HostedControl = first;
				taskBar.Groups.Add(group);
				// Moved elsewhere, the first control leaves the group.
				form.Controls.Add(first);
				Panel second = new Panel();
				group.HostedControl = second;

				// Disposing the control the group has already let go of must not clear the group's
				// current one.
				first.Dispose();
				Assert.Same(second, group.HostedControl);
			}
		}

		[Fact]
		public void AGroupPutInPlaceOfAnotherHostsItsControlInsteadOfIt()
		{
			using (Form form = new Form())
			{
				UiTaskBar taskBar = new UiTaskBar();
				taskBar.Dock = DockStyle.Fill;
				form.Controls.Add(taskBar);
				UiTaskBarGroup tasks = new UiTaskBarGroup();
				Panel tasksPanel = new Panel();
				tasks.HostedControl = tasksPanel;
				taskBar.Groups.Add(tasks);
				form.Show();

				UiTaskBarGroup details = new UiTaskBarGroup();
				details.Text = "Details";
				// The indexer replaces the first group. Its control is set after it is in the bar,
				// and the old group's panel must leave the bar.
				taskBar.Groups[0] = details;
				Panel detailsPanel = new Panel();
				details.HostedControl = detailsPanel;
				Application.DoEvents();

				Assert.Same(taskBar, detailsPanel.Parent);
				Assert.False(taskBar.Controls.Contains(tasksPanel));
				Assert.True(detailsPanel.Top >= details.HeaderBounds.Bottom);
			}
		}

		[Fact]
		public void AClickInTheLabelEditBoxKeepsEditingAndAClickElsewhereCommits()
		{
			using (Form form = new Form())
			{
				UiTaskBar taskBar = new UiTaskBar();
				taskBar.Dock = DockStyle.Fill;
				form.Controls.Add(taskBar);
				UiTaskBarGroup group = new UiTaskBarGroup();
				group.Text = "Tasks";
				taskBar.Groups.Add(group);
				form.Show();
				Application.DoEvents();

				group.BeginEdit();
				TextBox editBox = null;
				// BeginEdit puts the edit box among the bar's child controls; the last TextBox
				// found is taken.
				foreach (Control control in taskBar.Controls)
					if (control is TextBox)
						editBox = (TextBox)control;
				editBox.Text = "Jobs";
				// The left button press as the message loop hands it to the application's filters.
				IMessageFilter filter = (IMessageFilter)typeof(UiTaskBar).GetField("m_EditMessageFilter", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(taskBar);
				// 0x0201 is WM_LBUTTONDOWN. A press on the edit box's own handle must leave the
				// edit open and the group's text unchanged.
				Message press = Message.Create(editBox.Handle, 0x0201, IntPtr.Zero, IntPtr.Zero);
				filter.PreFilterMessage(ref press);
				Assert.False(editBox.IsDisposed);
				Assert.Equal("Tasks", group.Text);

				// The same press on the bar's handle ends the edit: the box is disposed and its
				// text becomes the group's.
				press = Message.Create(taskBar.Handle, 0x0201, IntPtr.Zero, IntPtr.Zero);
				filter.PreFilterMessage(ref press);
				Assert.True(editBox.IsDisposed);
				Assert.Equal("Jobs", group.Text);
			}
		}
	}
}
