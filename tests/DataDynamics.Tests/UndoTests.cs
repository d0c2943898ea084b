/*
 * Tests the editor's undo history in two layers. UndoStack is driven directly with a command that
 * records the data handed to Undo. The style tree commands (add, delete, reset, paste) are run on
 * an inheritance-view tree over a manager's built-in styles and are reverted through the tree's
 * context menu. A final test uses reflection to raise the protected key, mouse and popup handlers,
 * checking which node a menu command acts on.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.Shared.Design;
using UndoRedo;
using BorderStyle = DataDynamics.Shared.BorderStyle;
using Xunit;

namespace DataDynamics.Tests
{
	/// <summary>
	/// The undo history of the style editor: UndoStack, and the commands of the style tree undone
	/// through its Undo menu item.
	/// </summary>
	public class UndoTests
	{
		#region UndoStack

		/// <summary>
		/// Appends the data given to Undo to a shared log so tests can see the order of undos;
		/// CanUndo returns whatever the constructor was given.
		/// </summary>
		private class RecordingCommand : UndoableCommand
		{
			private ArrayList m_log;
			private bool m_canUndo;

			public RecordingCommand(int id, ArrayList log, bool canUndo) : base(id)
			{
				m_log = log;
				m_canUndo = canUndo;
			}

			public override bool CanUndo()
			{
				return m_canUndo;
			}

			public override void Undo(object data)
			{
				m_log.Add(data);
			}
		}

		[Fact]
		public void UndoRevertsTheLastCommandFirst()
		{
			ArrayList log = new ArrayList();
			UndoStack stack = new UndoStack();
			// Each push stores a string as the command's data, and Pop hands that string back to
			// Undo, so the log ends up as "second" then "first".
			stack.Push(new RecordingCommand(1, log, true), "first");
			stack.Push(new RecordingCommand(2, log, true), "second");

			Assert.Equal(2, stack.Top.Command.Id);
			stack.Pop();
			stack.Pop();

			Assert.Equal(new object[] { "second", "first" }, log.ToArray());
			Assert.Equal(0, stack.Count);
			// Popping an empty stack throws rather than doing nothing.
			Assert.Throws<InvalidOperationException>(() => stack.Pop());
		}

		[Fact]
		public void ACommandThatCannotBeUndoneClearsTheHistory()
		{
			ArrayList log = new ArrayList();
			UndoStack stack = new UndoStack();
			stack.Push(new RecordingCommand(1, log, true), "first");
			// Pushing a command whose CanUndo is false empties the stack, including the earlier
			// undoable entry.
			stack.Push(new RecordingCommand(2, log, false), "second");

			Assert.Equal(0, stack.Count);
		}

		#endregion

		#region Style tree commands

		/// <summary>
		/// The inheritance view nests each node under its base style's node; Rebuild fills the
		/// nodes after Styles and Type are set.
		/// </summary>
		private static UiStylesTreeCtrl CreateTree(UiStyles styles)
		{
			UiStylesTreeCtrl tree = new UiStylesTreeCtrl();
			tree.Styles = styles;
			tree.Type = UiStylesTreeCtrl.DisplayType.Inheritance;
			tree.Rebuild();
			return tree;
		}

		/// <summary>
		/// Depth-first search by node text through all levels; returns null when no node matches.
		/// </summary>
		private static TreeNode Find(TreeNodeCollection nodes, string text)
		{
			foreach (TreeNode node in nodes)
			{
				if (node.Text == text)
					return node;
				TreeNode found = Find(node.Nodes, text);
				if (found != null)
					return found;
			}
			return null;
		}

		private static void ClickUndo(UiStylesTreeCtrl tree)
		{
			// The last context-menu item is taken as Undo, so every undo test here depends on that
			// menu order.
			MenuItem undo = tree.ContextMenu.MenuItems[tree.ContextMenu.MenuItems.Count - 1];
			undo.PerformClick();
		}

		[Fact]
		public void UndoOfAddRemovesTheNewChildStyle()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (UiStylesTreeCtrl tree = CreateTree(manager.Styles))
			{
				int count = manager.Styles.Count;
				// A new style added on a node is named "Style1" and takes that node's style as its
				// base.
				UiStyle added = tree.CmdAddNewStyle(Find(tree.Nodes, "Hot"));

				Assert.Equal("Style1", added.Name);
				Assert.Same(manager["Hot"], added.BaseStyle);
				Assert.NotNull(Find(Find(tree.Nodes, "Hot").Nodes, "Style1"));

				ClickUndo(tree);

				Assert.Equal(count, manager.Styles.Count);
				Assert.False(manager.Contains("Style1"));
				Assert.Null(Find(tree.Nodes, "Style1"));
			}
		}

		[Fact]
		public void UndoOfDeleteRestoresTheStyleAndItsChildren()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (UiStylesTreeCtrl tree = CreateTree(manager.Styles))
			{
				Color hotBack = manager["Hot"].BackColor;
				// After the delete, the removed style's children are rebased onto its own base,
				// "Normal".
				Assert.True(tree.CmdRemoveNode(Find(tree.Nodes, "Hot")));
				Assert.False(manager.Contains("Hot"));
				Assert.Same(manager["Normal"], manager["Hot.Button"].BaseStyle);

				// Undo must bring back the values, the base and the child links together, and
				// rebuild the node under "Hot".
				ClickUndo(tree);

				UiStyle hot = manager["Hot"];
				Assert.NotNull(hot);
				Assert.Equal(hotBack, hot.BackColor);
				Assert.Same(manager["Normal"], hot.BaseStyle);
				Assert.Same(hot, manager["Hot.Button"].BaseStyle);
				Assert.Same(hot, manager["Hot.Heading"].BaseStyle);
				Assert.NotNull(Find(Find(tree.Nodes, "Hot").Nodes, "Hot.Button"));
			}
		}

		[Fact]
		public void UndoOfDeletingARootPutsItsChildrenBackUnderIt()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (UiStylesTreeCtrl tree = CreateTree(manager.Styles))
			{
				// Removing the root leaves its children as roots with no base style.
				Assert.True(tree.CmdRemoveNode(Find(tree.Nodes, "Normal")));
				Assert.NotNull(Find(tree.Nodes, "Hot"));
				Assert.Null(manager["Hot"].BaseStyle);

				ClickUndo(tree);

				UiStyle normal = manager["Normal"];
				Assert.Same(normal, manager["Hot"].BaseStyle);
				Assert.Same(normal, manager["Normal.Button"].BaseStyle);
				// After undo, "Normal" is again the only root, with "Disabled" somewhere below it.
				Assert.Single(tree.Nodes);
				Assert.Equal("Normal", tree.Nodes[0].Text);
				Assert.NotNull(Find(tree.Nodes[0].Nodes, "Disabled"));
			}
		}

		[Fact]
		public void UndoOfResetRestoresTheStyleValues()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (UiStylesTreeCtrl tree = CreateTree(manager.Styles))
			{
				UiStyle button = manager["Normal.Button"];
				// Reset clears every changed property, so the border falls back to None.
				tree.CmdResetStyle(Find(tree.Nodes, "Normal.Button"));
				Assert.Equal(BorderStyle.None, button.Border.Style);
				Assert.Equal(StyleProperties.None, button.ChangedProperties);

				ClickUndo(tree);

				// Undo puts the old values back into the same instance instead of replacing it.
				Assert.Same(button, manager["Normal.Button"]);
				Assert.Equal(BorderStyle.ThreeDOutset, button.Border.Style);
				Assert.Equal(2, button.Border.Width);
				Assert.Same(manager["Normal"], button.BaseStyle);
			}
		}

		[Fact]
		public void PastedSiblingTakesTheParentAsBaseAndPastedChildTheClickedNode()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (UiStylesTreeCtrl tree = CreateTree(manager.Styles))
			{
				// Each paste of the copied style adds a numbered suffix: " - 1" for the first and
				// " - 2" for the second.
				tree.CmdCopyNode(Find(tree.Nodes, "Hot.Heading"));
				tree.CmdPasteAsSibling(Find(tree.Nodes, "Hot.Button"));
				tree.CmdPasteAsChild(Find(tree.Nodes, "Hot.Button"));

				// A pasted sibling takes the clicked node's parent as base, while a pasted child
				// takes the clicked node itself.
				Assert.Same(manager["Hot"], manager["Hot.Heading - 1"].BaseStyle);
				Assert.NotNull(Find(Find(tree.Nodes, "Hot").Nodes, "Hot.Heading - 1"));
				Assert.Same(manager["Hot.Button"], manager["Hot.Heading - 2"].BaseStyle);
			}
		}

		[Fact]
		public void PastedSiblingInTheFlatViewGetsNoBaseStyle()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (UiStylesTreeCtrl tree = CreateTree(manager.Styles))
			{
				// The flat view has no parent nodes, so a pasted sibling is left with no base
				// style.
				tree.Type = UiStylesTreeCtrl.DisplayType.Flat;
				tree.Rebuild();
				tree.CmdCopyNode(Find(tree.Nodes, "Hot.Heading"));
				tree.CmdPasteAsSibling(Find(tree.Nodes, "Hot.Button"));

				Assert.True(manager.Contains("Hot.Heading - 1"));
				Assert.Null(manager["Hot.Heading - 1"].BaseStyle);
			}
		}

		[Fact]
		public void MenuOpenedByMouseAfterTheAppsKeyActsOnTheClickedNode()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (Form host = new Form())
			{
				UiStylesTreeCtrl tree = CreateTree(manager.Styles);
				tree.Dock = DockStyle.Fill;
				host.Controls.Add(tree);
				// The form is shown and messages are pumped so the nodes have real Bounds for the
				// simulated click.
				host.Show();
				tree.ExpandAll();
				Application.DoEvents();
				BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
				// ContextMenu.OnPopup, ProcessCmdKey and TreeView.OnMouseDown are non-public, so
				// they are reached by reflection to stand in for real keyboard and mouse input.
				MethodInfo popup = typeof(Menu).Assembly.GetType("System.Windows.Forms.ContextMenu").GetMethod("OnPopup", flags);

				// The menu is opened once with the Apps key on the selected node.
				tree.SelectedNode = Find(tree.Nodes, "Normal.Button");
				typeof(UiStylesTreeCtrl).GetMethod("ProcessCmdKey", flags).Invoke(tree, new object[] { new Message(), Keys.Apps });
				popup.Invoke(tree.ContextMenu, new object[] { EventArgs.Empty });

				// Then a right-click on Hot opens it again and Reset is picked.
				Rectangle hot = Find(tree.Nodes, "Hot").Bounds;
				// The right-click lands inside Hot's label, 2 pixels in from its left edge and
				// halfway down.
				typeof(TreeView).GetMethod("OnMouseDown", flags).Invoke(tree, new object[] { new MouseEventArgs(MouseButtons.Right, 1, hot.X + 2, hot.Y + hot.Height / 2, 0) });
				popup.Invoke(tree.ContextMenu, new object[] { EventArgs.Empty });
				tree.ContextMenu.MenuItems[0].PerformClick();

				// Reset cleared "Hot", the node that was clicked, while "Normal.Button", the node
				// from the earlier Apps-key popup, keeps its border.
				Assert.Equal(StyleProperties.None, manager["Hot"].ChangedProperties);
				Assert.Equal(BorderStyle.ThreeDOutset, manager["Normal.Button"].Border.Style);
				host.Close();
			}
		}

		#endregion
	}
}
