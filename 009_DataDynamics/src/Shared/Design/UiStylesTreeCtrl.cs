/*
 * Shows a UiStyles collection in a Windows Forms tree, either as a flat list or as a base-style
 * inheritance tree, and edits it through a context menu. Each tree node carries a hierarchy node
 * that links it to its style, and Rebuild fills the tree from a hierarchy object chosen by Type,
 * clearing the undo stack first. Menu items and the public Cmd methods create small command
 * objects that change both the tree and the style collection. Every one except copy is pushed onto
 * an undo stack, which the Undo item pops. Copy and paste move one node through the clipboard as
 * an XML string in a private format. Style renames flow back into node text through each style's
 * NameChanged event.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
using DataDynamics;
using DataDynamics.InternalClasses;
using UndoRedo;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiStylesTreeCtrl : TreeView
	{
		#region Construction

		/// <summary>
		/// Name of the private clipboard format: the copy command writes under it, and the paste
		/// commands and IsClipboardFormatAvailable look for it, so all of them must use this one
		/// string.
		/// </summary>
		private const string UiStyleNodeClipboardFormat = @"UiStyleNodeClipboard";
		private const string HierNodeName = @"HierNode";
		/// <summary>
		/// Tree node that keeps a reference to its hierarchy node; GetTaggedHierarchyNode returns
		/// null for any other node type, which is how the code tells style nodes from plain ones.
		/// </summary>
		private class HierarchyTreeNode : TreeNode
		{
			public HierarchyTreeNode(string text) : base(text)
			{
			}
			IuiStyleHierarchyNode m_hierNode;
			public IuiStyleHierarchyNode HierNode
			{
				get { return m_hierNode; }
				set { m_hierNode = value; }
			}
		}

		/// <summary>
		/// Backing delegate for UiStyleChanged, invoked directly by OnUiStyleChanged.
		/// </summary>
		private UiStyleEventHandler m_uiStyleChangedDelegate;
		private StringResources m_mgr;
		private DisplayType m_type;
		private UiStyles m_styles;
		private string m_styleNameTemplate;
		/// <summary>
		/// Node under the cursor at the last mouse press; Menu_OnPopup uses it as the menu's target
		/// when the menu was not opened from the keyboard.
		/// </summary>
		private TreeNode m_lastMouseDownNode;
		private TreeNode m_dragDropDestinationNode;
		/// <summary>
		/// Node the open context menu acts on; Menu_OnPopup sets it and every menu handler passes
		/// it on, and it is null after a press over empty space.
		/// </summary>
		private TreeNode m_contextNode;
		/// <summary>
		/// True only when the last key routed through ProcessCmdKey was the Apps key, so the popup
		/// targets the selected node instead of the node last clicked.
		/// </summary>
		private bool m_isShortcutKeyPressed;
		private UndoStack m_undoStack;
		private MenuItem mnuResetStyle;
		private MenuItem mnuNewStyle;
		private MenuItem mnuAddChildStyle;
		private MenuItem mnuDelete;
		private MenuItem mnuCut;
		private MenuItem mnuCopy;
		private MenuItem mnuPasteSibling;
		private MenuItem mnuPasteChild;
		private MenuItem mnuUndo;

		/// <summary>
		/// The default template makes new styles named Style1, Style2 and so on; the context menu
		/// is built once here and its items are relabelled each time it opens.
		/// </summary>
		public UiStylesTreeCtrl()
		{
			m_mgr = new StringResources();
			m_type = DisplayType.Flat;
			m_styleNameTemplate = @"Style";
			m_isShortcutKeyPressed = false;
			m_undoStack = new UndoStack();
			InitContextMenu();
		}

		#endregion

		#region Destructor, Dispose
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		#endregion

		#region Public - Reachable

		/// <summary>
		/// Changing the value rebuilds the tree through OnDisplayTypeChanged; assigning the current
		/// value does nothing.
		/// </summary>
		public DisplayType Type
		{
			get { return m_type; }
			set
			{
				if (value != m_type)
				{
					m_type = value;
					OnDisplayTypeChanged();
				}
			}
		}

		/// <summary>
		/// Assigning a collection does not redraw the tree; Rebuild must be called afterwards to
		/// show it.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UiStyles Styles
		{
			get { return m_styles; }
			set
			{
				m_styles = value;
			}
		}

		/// <summary>
		/// Undo entries hold tree nodes and style copies from the tree about to be replaced, so
		/// they are disposed before rebuilding. With no styles assigned, the tree is only emptied.
		/// </summary>
		public void Rebuild()
		{
			UndoStack.DisposeAll();
			if (StylesInitialized)
			{
				switch (m_type)
				{
					case DisplayType.Flat:
						BuildFlatTree(base.Nodes, Styles);
						break;
					case DisplayType.Inheritance:
						BuildInheritanceTree(base.Nodes, Styles);
						break;
				}
			}
			else
			{
				base.Nodes.Clear();
			}
		}

		/// <summary>
		/// Looks the style up by node text, so it depends on node text matching the style name; the
		/// first match of a depth-first search wins, and the selection is unchanged when there is
		/// none.
		/// </summary>
		public void SelectStyle(UiStyle style)
		{
			if (style == null) return;
			TreeNode node = FindNode(base.Nodes, style.Name);
			if (node != null)
				base.SelectedNode = node;
		}

		public string StyleNameTemplate
		{
			get { return m_styleNameTemplate; }
			set { m_styleNameTemplate = value; }
		}
		#endregion

		#region Commands

		/// <summary>
		/// Resets all properties of the style held by the given node.
		/// </summary>
		/// <param name="nodeToReset"></param>
		public void CmdResetStyle(TreeNode nodeToReset)
		{
			// The command keeps a copy of the old values inside itself, so pushing it is what lets
			// Undo restore them.
			ResetStyleCommand cmd = new ResetStyleCommand(this);
			cmd.Execute(nodeToReset);
			UndoStack.Push(cmd, cmd.Tag);
		}

		/// <summary>
		/// Adds a new style root node to Flat or child node to Inheritance.
		/// </summary>
		public UiStyle CmdAddNewStyle(TreeNode parentNode)
		{
			// The command puts the created style in Tag, which becomes the result; in the flat
			// view the node argument is ignored, and in the inheritance view a null node means the
			// root.
			AddRootStyleCommand cmd = new AddRootStyleCommand(this);
			cmd.Execute(parentNode);
			UndoStack.Push(cmd, cmd.Tag);
			UiStyle style = cmd.Tag as UiStyle;
			return style;
		}

		// Returns true if node is deleted
		public bool CmdRemoveNode(TreeNode nodeToRemove)
		{
			// The next selection is chosen before the delete: the next sibling, else the previous
			// sibling, else the parent's next sibling; with none of these the selection becomes
			// null after a successful delete.
			TreeNode currentNode = null;
			if (nodeToRemove != null)
			{
				currentNode = nodeToRemove.NextNode;
				if (currentNode == null)
				{
					currentNode = nodeToRemove.PrevNode;
					if (currentNode == null && nodeToRemove.Parent != null) currentNode = nodeToRemove.Parent.NextNode;
				}
			}
			// A null node or one whose hierarchy node lacks CanDelete leaves Tag false, and the
			// command is still pushed.
			DeleteNodeCommand cmd = new DeleteNodeCommand(this);
			cmd.Execute(nodeToRemove);
			UndoStack.Push(cmd, cmd.Tag);
			bool retVal = (bool) cmd.Tag;
			if (retVal) base.SelectedNode = currentNode;
			return retVal;
		}

		/// <summary>
		/// Only writes to the clipboard, so nothing goes onto the undo stack.
		/// </summary>
		public void CmdCopyNode(TreeNode node)
		{
			CopyNodeCommand cmd = new CopyNodeCommand(this);
			cmd.Execute(node);
		}

		/// <summary>
		/// The pasted copy is appended as the last child of the target's parent, or to the root
		/// list, not placed right after the target.
		/// </summary>
		public void CmdPasteAsSibling(TreeNode node)
		{
			PasteSiblingCommand cmd = new PasteSiblingCommand(this);
			cmd.Execute(node);
			UndoStack.Push(cmd, node);
		}
		/// <summary>
		/// Only the inheritance view pastes anything; in the flat view the command is still pushed
		/// but changes nothing.
		/// </summary>
		public void CmdPasteAsChild(TreeNode node)
		{
			PasteChildCommand cmd = new PasteChildCommand(this);
			cmd.Execute(node);
			UndoStack.Push(cmd, node);
		}

		#endregion

		#region Event Handlers

		/// <summary>
		/// MethodImplOptions.Synchronized makes each add and remove lock on the control instance.
		/// </summary>
		public event UiStyleEventHandler UiStyleChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { m_uiStyleChangedDelegate += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { m_uiStyleChangedDelegate -= value; }
		}
		/// <summary>
		/// Derived classes can override this to see each change before or instead of the subscribed
		/// handlers.
		/// </summary>
		protected virtual void OnUiStyleChanged(UiStyleEventArgs e)
		{
			if (m_uiStyleChangedDelegate != null) m_uiStyleChangedDelegate(this, e);
		}
		/// <summary>
		/// Called by the reset command and by its Undo after a style's values change in place.
		/// </summary>
		private void RaiseUiStyleChangedEvent(UiStyle style)
		{
			UiStyleEventArgs eArgs = new UiStyleEventArgs(style);
			OnUiStyleChanged(eArgs);
		}
		#endregion

		#region Protected - Reachable
		protected virtual void OnDisplayTypeChanged()
		{
			Rebuild();
		}
		#endregion

		#region Protected - Unreachable

		#region Event Handlers
		/// <summary>
		/// Reverses whatever command sits on top of the stack, as shown in the Undo item's text.
		/// </summary>
		protected virtual void OnCmdUndo(object sender, EventArgs e)
		{
			UndoStack.Pop();
		}
		protected virtual void OnCmdResetStyle(object sender, EventArgs e)
		{
			CmdResetStyle(m_contextNode);
		}

		protected virtual void OnCmdAddRoot(object sender, EventArgs e)
		{
			// Passes null, so the new style goes to the root in either view.
			CmdAddNewStyle(null);
		}

		protected virtual void OnCmdAddChild(object sender, EventArgs e)
		{
			// Uses the same add command as the root item; in the inheritance view the context node
			// becomes the parent, and the item is disabled in the flat view.
			CmdAddNewStyle(m_contextNode);
		}

		protected virtual void OnCmdDelete(object sender, EventArgs e)
		{
			CmdRemoveNode(m_contextNode);
		}

		protected virtual void OnCmdCut(object sender, EventArgs e)
		{
		}

		protected virtual void OnCmdCopy(object sender, EventArgs e)
		{
			CmdCopyNode(m_contextNode);
		}

		protected virtual void OnCmdPasteAsSibling(object sender, EventArgs e)
		{
			CmdPasteAsSibling(m_contextNode);
		}
		protected virtual void OnCmdPasteAsChild(object sender, EventArgs e)
		{
			CmdPasteAsChild(m_contextNode);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			// The context node is cleared on every press, so a menu opened over empty space never
			// acts on an earlier node; the Apps key flag too, so a menu opened by the mouse takes
			// the clicked node, not the selected one.
			m_contextNode = null;
			m_isShortcutKeyPressed = false;
			m_dragDropDestinationNode = null;
			// Recorded for Menu_OnPopup, which runs later when the context menu opens.
			m_lastMouseDownNode = base.GetNodeAt(e.X, e.Y);
			base.OnMouseDown(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			m_dragDropDestinationNode = base.GetNodeAt(e.X, e.Y);
			base.OnMouseUp(e);
		}

		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			// Every key routed here clears the flag first, so only an Apps press just before the
			// popup marks the menu as keyboard-opened.
			m_isShortcutKeyPressed = false;
			if (keyData == Keys.Apps) m_isShortcutKeyPressed = true;
			return base.ProcessCmdKey (ref msg, keyData);
		}

		/// <summary>
		/// Picks the target node, then relabels and enables each item for it. The command objects
		/// are created only to read their localized labels. Example: a node whose behavior has
		/// CanCopy but not CanDelete gets Copy enabled and Delete disabled.
		/// </summary>
		private void Menu_OnPopup(object sender, EventArgs eArgs)
		{
			TreeNode clickedNode = m_lastMouseDownNode;
			if (m_isShortcutKeyPressed) clickedNode = base.SelectedNode;

			IuiStyleHierarchyNode hierNode = GetTaggedHierarchyNode(clickedNode);
			if (hierNode != null)
			{
				m_contextNode = clickedNode;
				string styleName = GetHierarchyNodeText(hierNode);
				ResetStyleCommand cmdReset = new ResetStyleCommand(this);
				AddRootStyleCommand cmdAddNew = new AddRootStyleCommand(this);
				AddChildStyleCommand cmdAddChild = new AddChildStyleCommand(this);
				DeleteNodeCommand cmdRemove = new DeleteNodeCommand(this);
				CopyNodeCommand cmdCopy = new CopyNodeCommand(this);
				PasteSiblingCommand cmdPasteSibling = new PasteSiblingCommand(this);
				PasteChildCommand cmdPasteChild = new PasteChildCommand(this);
					
				mnuResetStyle.Text = cmdReset.Label;
				mnuNewStyle.Text = cmdAddNew.Label;
				mnuAddChildStyle.Text = cmdAddChild.Label + " " + styleName;	
				mnuDelete.Text = cmdRemove.Label + " " + styleName;
				mnuCut.Text = m_mgr.GetString("IDS_MNU_STYLETREE_CUT") + " " + styleName;
				mnuCopy.Text = cmdCopy.Label + " " + styleName;
				mnuPasteSibling.Text = cmdPasteSibling.Label;
				mnuPasteChild.Text = cmdPasteChild.Label;
				// The Undo item shows the top command's tooltip, so the user sees what will be
				// reversed.
				if (m_undoStack.Count > 0)
					mnuUndo.Text = m_undoStack.Top.Command.Tooltip;
				else
					mnuUndo.Text = m_mgr.GetString("IDS_MNU_UNDO");

				mnuResetStyle.Enabled = hierNode.Style != null;

				mnuNewStyle.Enabled = true;
				// Adding a child is allowed only in the inheritance view.
				mnuAddChildStyle.Enabled = m_type != DisplayType.Flat;
				mnuDelete.Enabled = (hierNode.Behavior & NodeBehaviors.CanDelete) == NodeBehaviors.CanDelete;
				mnuCut.Enabled = (hierNode.Behavior & NodeBehaviors.CanCut) == NodeBehaviors.CanCut;
				mnuCopy.Enabled = (hierNode.Behavior & NodeBehaviors.CanCopy) == NodeBehaviors.CanCopy;
				// Both paste items follow the clipboard content at the moment the menu opens.
				mnuPasteSibling.Enabled = IsClipboardFormatAvailable;
				mnuPasteChild.Enabled = IsClipboardFormatAvailable;
				mnuUndo.Enabled = m_undoStack.Count > 0;
			}
			else
			{
				// disable all the menu items
				foreach (MenuItem menuItem in this.ContextMenu.MenuItems)
				{
					menuItem.Enabled = false;
				}
			}
		}
		
		/// <summary>
		/// Items are created with empty or placeholder text because Menu_OnPopup sets each label on
		/// opening; the menu order is reset, add root, add child, delete, copy, paste sibling,
		/// paste child and undo, with separators between groups.
		/// </summary>
		private void InitContextMenu()
		{
			this.ContextMenu = new ContextMenu();
			mnuResetStyle = new MenuItem("", new EventHandler(OnCmdResetStyle));
			this.ContextMenu.MenuItems.Add(this.mnuResetStyle);
			this.ContextMenu.MenuItems.Add("-");
			mnuNewStyle = new MenuItem("", new EventHandler(OnCmdAddRoot));
			this.ContextMenu.MenuItems.Add(this.mnuNewStyle);
			mnuAddChildStyle = new MenuItem("", new EventHandler(OnCmdAddChild));
			this.ContextMenu.MenuItems.Add(this.mnuAddChildStyle);
			mnuDelete = new MenuItem("", new EventHandler(OnCmdDelete));
			this.ContextMenu.MenuItems.Add(this.mnuDelete);
			mnuCut = new MenuItem("", new EventHandler(OnCmdCut));
			this.ContextMenu.MenuItems.Add("-");
			mnuCopy = new MenuItem("", new EventHandler(OnCmdCopy));
			this.ContextMenu.MenuItems.Add(this.mnuCopy);
			mnuPasteSibling = new MenuItem(m_mgr.GetString("IDS_MNU_STYLETREE_PASTE"), new EventHandler(OnCmdPasteAsSibling));
			this.ContextMenu.MenuItems.Add(this.mnuPasteSibling);
			mnuPasteChild = new MenuItem(m_mgr.GetString("IDS_MNU_STYLETREE_PASTE"), new EventHandler(OnCmdPasteAsChild));
			this.ContextMenu.MenuItems.Add(this.mnuPasteChild);
			this.ContextMenu.MenuItems.Add("-");
			mnuUndo = new MenuItem("", new EventHandler(OnCmdUndo));
			this.ContextMenu.MenuItems.Add(this.mnuUndo);
			// The popup handler is attached once; everything it shows depends on the state at each
			// opening.
			this.ContextMenu.Popup += new EventHandler(Menu_OnPopup);
		}
		#endregion

		#region Generic Node Routines
		/// <summary>
		/// Each build clears the target collection first, so calling it again replaces the nodes
		/// rather than appending. Lines and expand buttons are off in this view and on in the
		/// inheritance view.
		/// </summary>
		private void BuildFlatTree(TreeNodeCollection nodes, UiStyles styles)
		{
			if (nodes != null)
			{
				nodes.Clear();
				if (StylesInitialized)
				{
					IuiStyleHierarchy hier = new SingleStyleHierarchy(this.Styles);
					BuildTreeFromCollection(nodes, hier);
					base.ShowPlusMinus = false;
					base.ShowLines = false;
				}
			}
		}

		private void BuildInheritanceTree(TreeNodeCollection nodes, UiStyles styles)
		{
			if (nodes != null)
			{
				nodes.Clear();
				if (StylesInitialized)
				{
					// The hierarchy is filled from the styles before nodes are built from it.
					StyleTreeHierarchy hier = new StyleTreeHierarchy();
					hier.Rebuild(Styles);
					BuildTreeFromCollection(nodes, hier);
					base.ShowPlusMinus = true;
					base.ShowLines = true; 
				}
			}
		}

		private void BuildTreeFromCollection(TreeNodeCollection nodes, IuiStyleHierarchy hier)
		{
			AddNodes(nodes, null, hier, hier.RootNodes);
		}

		/// <summary>
		/// Depth-first: each hierarchy node is added, then its children from hier.Children go under
		/// it before the next sibling. Items that are not hierarchy nodes are skipped together with
		/// their subtrees.
		/// </summary>
		private void AddNodes(TreeNodeCollection nodes, TreeNode tvParentNode, IuiStyleHierarchy hier, ICollection styleNodes)
		{
			if (styleNodes != null)
			{
				IEnumerator ie = styleNodes.GetEnumerator();
				ie.Reset();
				while (ie.MoveNext())
				{
					IuiStyleHierarchyNode hierNode = ie.Current as IuiStyleHierarchyNode;
					if (hierNode != null)
					{
						TreeNode tvNode = AddNode(nodes, tvParentNode, hierNode);
						ICollection tch = hier.Children(hierNode);
						AddNodes(nodes, tvNode, hier, tch);
					}
				}
			}
		}

		/// <summary>
		/// Adds to the root collection when there is no parent, otherwise to the parent's own
		/// Nodes. Each node with a style subscribes to its NameChanged event so renames reach the
		/// tree text.
		/// </summary>
		private HierarchyTreeNode AddNode(TreeNodeCollection nodes, TreeNode tvParentNode, IuiStyleHierarchyNode hierNode)
		{
			string nodeText = GetHierarchyNodeText(hierNode);
			UiStyle style = hierNode.Style;
			if (style != null) style.NameChanged += new UiStyleNameChangeEventHandler(OnStyleNameChange);
			HierarchyTreeNode tvNode = new HierarchyTreeNode(nodeText);
			tvNode.HierNode = hierNode;
			if (tvParentNode == null)
				nodes.Add(tvNode);
			else
				tvParentNode.Nodes.Add(tvNode);
			return tvNode;
		}

		/// <summary>
		/// Pre-order search: a node is tested before its children, and the first hit ends the
		/// search. A null collection or text gives null.
		/// </summary>
		private TreeNode FindNode(TreeNodeCollection nodes, string nodeText)
		{
			if (nodes == null || nodeText == null) return null;

			TreeNode tvFound = null;

			foreach (TreeNode tvNode in nodes)
			{
				if (tvNode.Text == nodeText)
				{
					tvFound = tvNode;
					break;
				}
				else
				{
					tvFound = FindNode(tvNode.Nodes, nodeText);
					if (tvFound != null) break;
				}
			}
			return tvFound;
		}

		#endregion

		#region Flat-List Routines

		/// <summary>
		/// Most helpers check this, so a control with no styles assigned stays empty.
		/// </summary>
		private bool StylesInitialized
		{
			get { return m_styles != null; }
		}

		private UiStyle GetStyleAt(int index)
		{
			if (m_styles != null)
				return m_styles[index];
			return null;
		}

		private UiStyle GetStyleByName(string styleName)
		{
			if (m_styles != null)
				return m_styles[styleName];
			return null;
		}

		private void RemoveStyleByName(string styleName)
		{
			if (m_styles != null)
				m_styles.Remove(styleName);
		}

		private void OnStyleNameChange(object sender, UiStyleNameEventArgs e)
		{
			// Renames search from the root nodes; the first node whose text equals the old name is
			// renamed.
			OnStyleFlatNameChange(Nodes, e.OldName, e.NewName);
		}
		/// <summary>
		/// Returns true once a match is renamed, which stops the loop at every level of the
		/// recursion. The hierarchy node's Text is set too, so GetHierarchyNodeText agrees with the
		/// tree. Example: renaming Style2 to Title finds the node showing Style2 and sets both
		/// texts to Title.
		/// </summary>
		private bool OnStyleFlatNameChange(TreeNodeCollection nodes, string oldText, string newText)
		{
			bool bFound = false;
			if (nodes != null)
			{
				foreach (TreeNode node in nodes)
				{
					if (node.Text == oldText)
					{
						node.Text = newText;
						IuiStyleHierarchyNode hierNode = GetTaggedHierarchyNode(node);
						if (hierNode != null)
							hierNode.Text = newText;
						bFound = true;
						break;
					}
					else
					{
						bFound = OnStyleFlatNameChange(node.Nodes, oldText, newText);
						if (bFound) break;
					}
				}
			}
			return bFound;
		}
		#endregion
		
		#region Style-Related Overloads
		/// <summary>
		/// Tries the template plus 1, 2 and so on up to Int16.MaxValue, stopping at the first name
		/// not in Styles. Example: with template Style and Style1 and Style2 taken, it returns
		/// Style3. Styles must be assigned.
		/// </summary>
		private string GetNewStyleName()
		{
			string retVal = "";
			for (int idx=1; idx<=Int16.MaxValue; idx++)
			{
				retVal = m_styleNameTemplate + idx.ToString();
				if (!Styles.Contains(retVal))
					break;
			}
			return retVal;
		}
		/// <summary>
		/// A name not yet in Styles is kept unchanged; otherwise a numbered suffix is added.
		/// Example: pasting Header when Header and Header - 1 exist gives Header - 2. A null style
		/// gives an empty string.
		/// </summary>
		private string GetCopyStyleName(UiStyle style)
		{
			string retVal = "";
			if (style == null) return retVal;
			if (Styles.Contains(style.Name))
			{
				string basename = style.Name;
				for(int idx=1; idx<=Int16.MaxValue; idx++)
				{
					retVal = basename + " - " + idx.ToString();
					if (!Styles.Contains(retVal))
						break;
				}
			}
			else
			{
				retVal = style.Name;
			}
			return retVal;
		}

		#endregion

		#region TreeNodeData - Style-Related Overloads
		/// <summary>
		/// Null for a null or plain tree node, which callers treat as nothing to act on.
		/// </summary>
		private IuiStyleHierarchyNode GetTaggedHierarchyNode(TreeNode tvNode)
		{
			IuiStyleHierarchyNode hierNode = null;
			if (tvNode is HierarchyTreeNode)
				hierNode = ((HierarchyTreeNode)tvNode).HierNode;
			return hierNode;
		}
		private string GetTaggedHierarchyNodeText(HierarchyTreeNode tvNode)
		{
			return GetHierarchyNodeText(GetTaggedHierarchyNode(tvNode));
		}
		/// <summary>
		/// Prefers the hierarchy node's own Text, falls back to the style name, and returns an
		/// empty string instead of null. Nodes made by AddStyleUnder have null Text, so they show
		/// their style name.
		/// </summary>
		private string GetHierarchyNodeText(IuiStyleHierarchyNode hierNode)
		{
			string retVal = "";
			if (hierNode != null)
			{
				UiStyle style = hierNode.Style;
				retVal = hierNode.Text;
				if (retVal == null && style != null) retVal = style.Name;
				if (retVal == null) retVal = "";
			}
			return retVal;
		}
		#endregion

		#region Clipboard-Related Helpers
		/// <summary>
		/// Reads the clipboard on each call and checks the private format without conversion.
		/// </summary>
		private bool IsClipboardFormatAvailable
		{
			get
			{
				bool retVal = false;
				IDataObject clipboardObj = Clipboard.GetDataObject();
				if (clipboardObj != null && clipboardObj.GetDataPresent(UiStyleNodeClipboardFormat, false))
				{
					retVal = true;
				}
				return retVal;
			}
		}

		private UndoStack UndoStack
		{
			get { return m_undoStack; }
		}
		#endregion

		#region Clipboard Serialization
		/// <summary>
		/// Writes one Hrnd element holding the text when set, the behavior flags as an integer, and
		/// the style's XML in a CDATA section, each followed by a newline; DeserializeHierNode
		/// reads this layout back. A null node gives null.
		/// </summary>
		private static string SerializeHierNode(IuiStyleHierarchyNode hierNode)
		{
			string retVal = null;
			if (hierNode != null)
			{
				StringBuilder sb = new StringBuilder(512);
				StringWriter swWriter = new StringWriter(sb);
				XmlTextWriter writer = new XmlTextWriter(swWriter);
				writer.Formatting = Formatting.None;
				writer.Namespaces = false;
				writer.WriteStartElement(@"Hrnd");
				if (hierNode.Text != null)
				{
					writer.WriteElementString(@"HrndTxt", hierNode.Text);
					writer.WriteRaw("\n");
				}
				writer.WriteElementString(@"HrndBhvr", ((int)hierNode.Behavior).ToString());
				writer.WriteRaw("\n");
				if (hierNode.Style != null)
				{
					writer.WriteStartElement(@"HrndStyle");
					writer.WriteCData(hierNode.Style.ToXml());
					writer.WriteEndElement();
					writer.WriteRaw("\n");
				}
				writer.WriteEndElement();
				writer.Flush();
				retVal = sb.ToString();
			}
			return retVal;
		}
		/// <summary>
		/// Streams through the XML, keeping the last text or CDATA value and applying it when its
		/// element closes. A style element sets the text to the style name, so when present it wins
		/// over HrndTxt, which is written before it. Values closing before an Hrnd start are
		/// dropped, a non-numeric behavior makes Int32.Parse throw, and the reader is closed either
		/// way.
		/// </summary>
		private static IuiStyleHierarchyNode DeserializeHierNode(string sXml)
		{
			HierarchyNode hierNode = null;
			if (sXml != null && sXml.Length > 0)
			{
				StringReader sr = new StringReader(sXml);
				UiXmlReader reader = new UiXmlReader(sr);
				try
				{
					string data = "";
					while (reader.Read())
					{
						switch (reader.NodeType)
						{
							case XmlNodeType.Element:
								switch (reader.Name)
								{
									case "Hrnd":
										hierNode = new HierarchyNode();
										break;
								}
								break;
							case XmlNodeType.EndElement:
								switch (reader.Name)
								{
									case "Hrnd":
										break;
									case "HrndTxt":
										if (hierNode != null)
										{
											hierNode.Text = data;
										}
										break;
									case "HrndBhvr":
										if (hierNode != null)
										{
											hierNode.Behaviors = (NodeBehaviors) (Int32.Parse(data));
										}
										break;
									case "HrndStyle":
										if (hierNode != null)
										{
											UiStyle style = new UiStyle();
											style.FromXml(data);
											hierNode.Style = style;
											hierNode.Text = style.Name;
										}
										break;
									default:
										break;
								}
								break;
							case XmlNodeType.CDATA:
								// Held until the enclosing end element is read.
								data = reader.Value;
								break;
							case XmlNodeType.Text:
								data = reader.Value;
								break;
							case XmlNodeType.Attribute:
								break;
						}
					}
				}
				finally
				{
					if (reader != null) reader.Close();
				}
			}
			return hierNode;
		}

		#endregion

		#region Command Classes
		private enum MenuCommandId
		{
			Reset,
			AddRoot,
			AddChild,
			Delete,
			Cut,
			Copy,
			PasteSibling,
			PasteChild
		}

		private enum NodeCommandId
		{
			None,
			Root,
			Child,
			Sibling,
			CutNode,
			CopyNode,
			PasteNode,
			PasteNodeChild,
			ResetNode,
			UndoNode,
			DeleteNode,
			AddRootNode,
			AddChildNode,
			NodeMenuSeparator
		}

		#region StyleCommandBase
		/// <summary>
		/// Shared base for the menu commands: it keeps the tree control and the state a command
		/// saves for Undo, namely the target node, its parent, its index and any lifted children.
		/// The tooltip is the localized undo text, the label and a space, and most subclasses
		/// append the node text.
		/// </summary>
		private abstract class StyleCommandBase : UndoableCommand
		{
			private UiStylesTreeCtrl m_treeCtrl;
			private StringResources m_mgr;
			protected HierarchyTreeNode CurrentNode
			{
				get { return m_currentNode; }
				set { m_currentNode = value; }
			}
			private HierarchyTreeNode m_currentNode;
			public HierarchyTreeNode CurrentParentNode
			{
				get { return m_currentParentNode; }
				set { m_currentParentNode = value; }
			}
			private HierarchyTreeNode m_currentParentNode;
			public int CurrentIndex
			{
				get { return m_nodePos; }
				set { m_nodePos = value; }
			}
			private int m_nodePos;
			public ArrayList CurrentChildren
			{
				get { return m_nodeChildren; }
				set { m_nodeChildren = value; }
			}
			private ArrayList m_nodeChildren;

			public StyleCommandBase(UiStylesTreeCtrl treeView, int cmdID) : base(cmdID)
			{
				m_treeCtrl = treeView;
				m_mgr = m_treeCtrl.m_mgr;
				CurrentNode = null;
			}
			public UiStylesTreeCtrl TreeCtrl
			{
				get { return m_treeCtrl; }
			}
			public override string Label
			{
				get { return Title; }
			}
			public override string Tooltip
			{
				get { return Resources.GetString("IDS_MNU_UNDO") + Label + " "; }
			}
			protected StringResources Resources
			{
				get { return m_mgr; }
			}
		}
		#endregion

		#region AddStyleCommandBase
		/// <summary>
		/// Shared logic for the two add commands; Undo in each deletes the node the command
		/// created.
		/// </summary>
		private abstract class AddStyleCommandBase : StyleCommandBase
		{
			public AddStyleCommandBase(UiStylesTreeCtrl treeView, int cmdID) : base(treeView, cmdID)
			{
			}
			public override bool CanUndo() { return true; }

			/// <summary>
			/// A root style has no base style, so BaseStyle is cleared after the add.
			/// </summary>
			protected UiStyle AddStyleToRoot(TreeNodeCollection nodes, UiStyles styles)
			{
				UiStyle retVal = AddStyleUnder(nodes, null, styles);
				if (retVal != null) retVal.BaseStyle = null;
				return retVal;
			}

			/// <summary>
			/// Registers a new style under a fresh name, adds its node under parentTvNode or the
			/// root, makes the parent's style its base and selects the node. The node is kept in
			/// CurrentNode so Undo can find it; an empty generated name skips all of this and
			/// returns null.
			/// </summary>
			protected UiStyle AddStyleUnder(TreeNodeCollection nodes, TreeNode parentTvNode, UiStyles styles)
			{
				UiStyle retVal = null;
				string styleName = TreeCtrl.GetNewStyleName();
				if (styleName.Length > 0)
				{
					retVal = new UiStyle();
					styles.Add(retVal, styleName);
					// The hierarchy node gets null text, so the tree shows the style name.
					HierarchyNode hierNode = new HierarchyNode(null, retVal);
					HierarchyTreeNode tvNode = TreeCtrl.AddNode(nodes, parentTvNode, hierNode);
					this.CurrentNode = tvNode;
					if (tvNode != null && parentTvNode != null)
					{
						IuiStyleHierarchyNode hierParentNode = TreeCtrl.GetTaggedHierarchyNode(parentTvNode);
						if (hierParentNode != null)
							retVal.BaseStyle = hierParentNode.Style;
					}
					if (tvNode != null)
						TreeCtrl.SelectedNode = tvNode;
					else
					{
						retVal.Dispose();
						retVal = null;
					}
				}
				return retVal;
			}
		}
		#endregion
		
		#region AddRootStyleCommand
		private class AddRootStyleCommand : AddStyleCommandBase
		{
			public AddRootStyleCommand(UiStylesTreeCtrl treeView) : base(treeView, 1)
			{
			}
			public override string Title
			{
				get { return Resources.GetString("IDS_MNU_STYLETREE_ADDROOT"); }
			}
			/// <summary>
			/// In the flat view the parent argument is ignored; the new style goes into Tag for
			/// CmdAddNewStyle to return.
			/// </summary>
			public override void Execute(object data)
			{
				TreeNode parentNode = data as TreeNode;
				UiStyle newStyle = null;
				switch (TreeCtrl.Type)
				{
					case UiStylesTreeCtrl.DisplayType.Flat:
						newStyle = AddStyleToRoot(TreeCtrl.Nodes, TreeCtrl.Styles);
						break;
					case UiStylesTreeCtrl.DisplayType.Inheritance:
						newStyle = AddStyleUnder(TreeCtrl.Nodes, parentNode, TreeCtrl.Styles);
						break;
				}
				Tag = newStyle;
			}
			/// <summary>
			/// The delete also removes the style from Styles, and the CanDelete check of the delete
			/// command applies; the delete itself is not pushed.
			/// </summary>
			public override void Undo(object data)
			{
				if (this.CurrentNode != null)
				{
					DeleteNodeCommand cmd = new DeleteNodeCommand(this.TreeCtrl);
					cmd.Execute(this.CurrentNode);
				}
			}
		}
		#endregion

		#region AddChildStyleCommand
		private class AddChildStyleCommand : AddStyleCommandBase
		{
			public AddChildStyleCommand(UiStylesTreeCtrl treeView) : base(treeView, 2)
			{
			}
			public override string Title
			{
				get { return Resources.GetString("IDS_MNU_STYLETREE_ADDCHILD"); }
			}
			/// <summary>
			/// Only the inheritance view adds anything; in the flat view Tag stays null.
			/// </summary>
			public override void Execute(object data)
			{
				TreeNode parentNode = data as TreeNode;
				UiStyle newStyle = null;
				switch (TreeCtrl.Type)
				{
					case UiStylesTreeCtrl.DisplayType.Inheritance:
						newStyle = AddStyleUnder(TreeCtrl.Nodes, parentNode, TreeCtrl.Styles);
						break;
					case UiStylesTreeCtrl.DisplayType.Flat:
						break;
					default:
						break;
				}
				Tag = newStyle;
			}
			public override void Undo(object data)
			{
				if (this.CurrentNode != null)
				{
					DeleteNodeCommand cmd = new DeleteNodeCommand(this.TreeCtrl);
					cmd.Execute(this.CurrentNode);
				}
			}
		}
		#endregion
		
		#region CmdNodes
		/// <summary>
		/// The constructor stores the target tree node as CurrentNode; PasteNodeUnder does nothing
		/// without it.
		/// </summary>
		private abstract class PasteNodeCommandBase : StyleCommandBase
		{
			public PasteNodeCommandBase(UiStylesTreeCtrl treeView, TreeNode node, int cmdId) : base(treeView, cmdId)
			{
				CurrentNode = node as HierarchyTreeNode;
			}

			/// <summary>
			/// Only nodes with a style are pasted. The style is renamed with GetCopyStyleName
			/// before its node is added and before it goes into Styles. The node is appended after
			/// any existing children of parent, or to the root list when parent is null.
			/// </summary>
			protected TreeNode PasteNodeUnder(HierarchyTreeNode parent, IuiStyleHierarchyNode hierNode)
			{
				TreeNode tvNode = null;
				if (hierNode != null && CurrentNode != null)
				{
					UiStyle style = hierNode.Style;
					if (style != null)
					{
						string styleName = TreeCtrl.GetCopyStyleName(hierNode.Style);
						hierNode.Style.Name = styleName;
						hierNode.Text = styleName;
						tvNode = TreeCtrl.AddNode(TreeCtrl.Nodes, parent, hierNode);
						if (tvNode != null && CurrentNode != null)
						{
							// The base style comes from the parent the node was added under; with
							// no parent (root, or the flat view) no base style is set.
							IuiStyleHierarchyNode hierParentNode = TreeCtrl.GetTaggedHierarchyNode(parent);
							if (hierParentNode != null)
								hierNode.Style.BaseStyle = hierParentNode.Style;
							if (TreeCtrl.Styles != null) TreeCtrl.Styles.Add(hierNode.Style);
						}
					}
				}

				return tvNode;
			}
		}


		/// <summary>
		/// Used by PasteChildCommand; only the inheritance view pastes, under the target node
		/// itself.
		/// </summary>
		private class PasteNodeAsChild : PasteNodeCommandBase
		{
			public PasteNodeAsChild(UiStylesTreeCtrl treeView, TreeNode node) : base(treeView, node, 12)
			{
			}
			#region Overrides

			public override void Execute(object data)
			{
				IuiStyleHierarchyNode pasteNode = data as IuiStyleHierarchyNode;
				TreeNode retBase = null;
				switch (TreeCtrl.Type)
				{
					case UiStylesTreeCtrl.DisplayType.Inheritance:
						retBase = PasteNodeUnder(CurrentNode, pasteNode);
						break;
					case UiStylesTreeCtrl.DisplayType.Flat:
						break;
				}
				Tag = retBase;
			}
			#endregion
		}
		
		private class PasteNodeAsSibling : PasteNodeCommandBase
		{
			public PasteNodeAsSibling(UiStylesTreeCtrl treeView, TreeNode node) : base(treeView, node, 13)
			{
			}

			#region Overrides
			public override void Execute(object data)
			{
				IuiStyleHierarchyNode pasteNode = data as IuiStyleHierarchyNode;
				TreeNode retBase = null;
				switch (TreeCtrl.Type)
				{
					case UiStylesTreeCtrl.DisplayType.Flat:
						retBase = PasteNodeUnder(null, pasteNode);
						break;
					case UiStylesTreeCtrl.DisplayType.Inheritance:
						// The target's parent is null for a top-level node, and then the copy goes
						// to the root list.
						retBase = PasteNodeUnder(CurrentNode.Parent as HierarchyTreeNode, pasteNode);
						break;
				}
				Tag = retBase;
			}
			#endregion
		}
		
		/// <summary>
		/// Removes a node and its style, keeps a clone of the style for Undo, and lifts the node's
		/// children into the removed node's place.
		/// </summary>
		private class DeleteNodeCommand : StyleCommandBase
		{
			public DeleteNodeCommand(UiStylesTreeCtrl treeView) : base(treeView, 1)
			{
			}
			/// <summary>
			/// Disposes the saved clone only while this command still owns it; Undo hands the clone
			/// to Styles and clears the field.
			/// </summary>
			protected override void Dispose(bool disposing)
			{
				if (!this.Disposed)
				{
					if (disposing)
					{
						if (OldStyle != null)
						{
							OldStyle.Dispose();
							OldStyle = null;
						}
					}

					this.Disposed = true;
				}

			}
			private UiStyle OldStyle
			{
				get { return m_oldStyle; }
				set { m_oldStyle = value; }
			}
			private UiStyle m_oldStyle;
			public override string Title
			{
				get { return Resources.GetString("IDS_MNU_STYLETREE_DELETE"); }
			}
			public override bool CanUndo() { return true; }
			public override string Tooltip
			{
				get { return base.Tooltip + TreeCtrl.GetHierarchyNodeText(CurrentNode.HierNode); }
			}
			public override void Execute(object data)
			{
				bool retval = false;
				TreeNode tvNode = data as TreeNode;
				IuiStyleHierarchyNode hierNode = TreeCtrl.GetTaggedHierarchyNode(tvNode);
				// test to see if the current node can be deleted or not
				if (hierNode == null || (hierNode.Behavior & NodeBehaviors.CanDelete) != NodeBehaviors.CanDelete) 
				{ 
					Tag = retval;
					return;
				} 
				// save style information
				OldStyle = null;
				// The clone keeps the old name, so Undo can re-add it to Styles under that name
				// after the original is removed.
				if (hierNode.Style != null)
				{
					string styleName = hierNode.Style.Name;
					OldStyle = (UiStyle) hierNode.Style.Clone();
					OldStyle.Name = styleName;
					TreeCtrl.RemoveStyleByName(styleName);
					hierNode.Style = null;
				}
				this.CurrentIndex = tvNode.Index;
				this.CurrentNode = tvNode as HierarchyTreeNode;
				this.CurrentParentNode = tvNode.Parent as HierarchyTreeNode;
				// The removed node keeps its hierarchy node, now holding the clone, so Undo can
				// reinsert the same node object.
				this.CurrentNode.HierNode = hierNode;
				this.CurrentNode.HierNode.Style = OldStyle;
				if (this.CurrentParentNode != null)
				{
					this.CurrentParentNode.Nodes.RemoveAt(this.CurrentIndex);
				}
				else 
				{
					TreeCtrl.Nodes.RemoveAt(this.CurrentIndex);
				}
				CurrentChildren = null;
				// Children move into the parent's list, or the root list, starting at the removed
				// node's index and in order. Example: under P with children A, X, B where X has c1
				// and c2, deleting X leaves A, c1, c2, B.
				int childCount = tvNode.Nodes.Count;
				if (childCount > 0)
				{
					CurrentChildren = new ArrayList(childCount);
					foreach (TreeNode node in tvNode.Nodes)
					{
						CurrentChildren.Add(node);
					}
					// Removing index 0 childCount times empties the removed node's list, because a
					// tree node must leave one collection before it can be inserted into another.
					for (int idx=0; idx<childCount; idx++)
					{
						tvNode.Nodes.RemoveAt(0);
					}

					int childIdx = 0;
					foreach (TreeNode tvChildNode in CurrentChildren)
					{
						if (this.CurrentParentNode != null)
						{
							this.CurrentParentNode.Nodes.Insert(this.CurrentIndex + childIdx, tvChildNode);
						}
						else
						{
							TreeCtrl.Nodes.Insert(this.CurrentIndex + childIdx, tvChildNode);
						}
						childIdx ++;
					}

				}
				// clear the data
				tvNode.Tag = null;
				retval = true;

				Tag = retval;
			}
			public override void Undo(object data)
			{
				// Reinserts the node at its saved index, then gives the clone back both to the
				// hierarchy node and to Styles.
				IuiStyleHierarchyNode hierNode = TreeCtrl.GetTaggedHierarchyNode(this.CurrentNode);
				if (hierNode != null)
				{
					if (this.CurrentParentNode != null)
						this.CurrentParentNode.Nodes.Insert(this.CurrentIndex, this.CurrentNode);
					else
					{
						TreeCtrl.Nodes.Insert(this.CurrentIndex, CurrentNode);
					}
					hierNode.Style = this.OldStyle;
					if (this.OldStyle != null)
					{
						TreeCtrl.Styles.Add(this.OldStyle);
						// Clearing the field hands ownership of the clone to Styles, so Dispose
						// leaves a style in use alone.
						this.OldStyle = null;
					}
					// Children are moved back under the restored node from where Execute put them,
					// the parent node's list or the root list. Their base style is pointed back at
					// the restored style, since the deleted style object is not the one re-added.
					if (CurrentChildren != null)
					{
						TreeNodeCollection siblings = (CurrentParentNode != null) ? CurrentParentNode.Nodes : TreeCtrl.Nodes;
						int childCount = CurrentChildren.Count;
						for (int idx=0; idx<childCount; idx++)
						{
							HierarchyTreeNode childNode = CurrentChildren[idx] as HierarchyTreeNode;
							// Only children still in that list are moved back, so any moved
							// elsewhere since the delete stay where they are.
							if (siblings.Contains(childNode))
							{
								siblings.Remove(childNode);
								CurrentNode.Nodes.Add(childNode);
								if (childNode.HierNode != null && childNode.HierNode.Style != null && hierNode.Style != null)
									childNode.HierNode.Style.BaseStyle = hierNode.Style;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Puts a serialized copy of the node on the clipboard under the private format and leaves
		/// the tree and Styles unchanged; a null or plain node puts nothing there.
		/// </summary>
		private class CopyNodeCommand : StyleCommandBase
		{
			public CopyNodeCommand(UiStylesTreeCtrl treeView) : base(treeView, 5)
			{
			}
			#region Overrides
			public override string Title
			{
				get { return Resources.GetString("IDS_MNU_STYLETREE_COPY"); }
			}
			public override bool CanUndo() { return true; }
			public override string Tooltip
			{
				get { return base.Tooltip + TreeCtrl.GetHierarchyNodeText(CurrentNode.HierNode); }
			}
			public override void Execute(object data)
			{
				CurrentNode = data as HierarchyTreeNode;
				IuiStyleHierarchyNode hierNode = TreeCtrl.GetTaggedHierarchyNode(CurrentNode);
				string serializedObj = UiStylesTreeCtrl.SerializeHierNode(hierNode);
				if (serializedObj != null)
				{
					DataFormats.Format frmt = DataFormats.GetFormat(UiStylesTreeCtrl.UiStyleNodeClipboardFormat);
					DataObject dataObj = new DataObject();
					dataObj.SetData(frmt.Name, false, serializedObj);
					Clipboard.SetDataObject(dataObj);
				}
			}
			#endregion
		}

		/// <summary>
		/// Reads the private clipboard format, rebuilds a hierarchy node from its XML and hands it
		/// to PasteNodeAsSibling on the control that owns the target node. Each paste deserializes
		/// a fresh copy, so pasting Header twice gives Header - 1, then Header - 2.
		/// </summary>
		private class PasteSiblingCommand : StyleCommandBase
		{
			public PasteSiblingCommand(UiStylesTreeCtrl treeView) : base(treeView, 9)
			{
			}
			#region Overrides
			public override string Title
			{
				get { return Resources.GetString("IDS_MNU_STYLETREE_PASTESIBLING"); }
			}
			public override bool CanUndo() { return false; }
			public override string Tooltip
			{
				get { return base.Tooltip + TreeCtrl.GetHierarchyNodeText(CurrentNode.HierNode); }
			}
			public override void Execute(object data)
			{
				CurrentNode = data as HierarchyTreeNode;
				if (CurrentNode != null)
				{
					DataFormats.Format frmt = DataFormats.GetFormat(UiStylesTreeCtrl.UiStyleNodeClipboardFormat);
					IDataObject clipboardObj = Clipboard.GetDataObject();
					if (clipboardObj != null && clipboardObj.GetDataPresent(UiStylesTreeCtrl.UiStyleNodeClipboardFormat, false))
					{
						object clipboardData = clipboardObj.GetData(frmt.Name);
						if (clipboardData != null)
						{
							string sXml = clipboardData as string;
							IuiStyleHierarchyNode pasteNode = UiStylesTreeCtrl.DeserializeHierNode(sXml);
							if (pasteNode != null)
							{
								UiStylesTreeCtrl treeCtrl = CurrentNode.TreeView as UiStylesTreeCtrl;
								PasteNodeAsSibling cmd = new PasteNodeAsSibling(treeCtrl, CurrentNode);
								cmd.Execute(pasteNode);
							}
						}
					}
				}
			}
			#endregion
		}

		/// <summary>
		/// Same clipboard steps as the sibling paste, ending in PasteNodeAsChild, which pastes only
		/// in the inheritance view.
		/// </summary>
		private class PasteChildCommand : StyleCommandBase
		{
			public PasteChildCommand(UiStylesTreeCtrl treeView) : base(treeView, 10)
			{
			}
			#region Overrides
			public override string Title
			{
				get { return Resources.GetString("IDS_MNU_STYLETREE_PASTECHILD"); }
			}
			public override bool CanUndo() { return false; }
			public override string Tooltip
			{
				get { return base.Tooltip + TreeCtrl.GetHierarchyNodeText(CurrentNode.HierNode); }
			}
			public override void Execute(object data)
			{
				CurrentNode = data as HierarchyTreeNode;
				if (CurrentNode != null)
				{
					DataFormats.Format frmt = DataFormats.GetFormat(UiStylesTreeCtrl.UiStyleNodeClipboardFormat);
					IDataObject clipboardObj = Clipboard.GetDataObject();
					if (clipboardObj != null && clipboardObj.GetDataPresent(UiStylesTreeCtrl.UiStyleNodeClipboardFormat, false))
					{
						object clipboardData = clipboardObj.GetData(frmt.Name);
						if (clipboardData != null)
						{
							string sXml = clipboardData as string;
							IuiStyleHierarchyNode pasteNode = UiStylesTreeCtrl.DeserializeHierNode(sXml);
							if (pasteNode != null)
							{
								UiStylesTreeCtrl treeCtrl = CurrentNode.TreeView as UiStylesTreeCtrl;
								PasteNodeAsChild cmd = new PasteNodeAsChild(treeCtrl, CurrentNode);
								cmd.Execute(pasteNode);
							}
						}
					}
				}
			}
			#endregion
		}

		/// <summary>
		/// Resets a style's values in place and keeps a clone of the old values for Undo.
		/// </summary>
		private class ResetStyleCommand : StyleCommandBase
		{
			private UiStyle m_oldStyle;

			public ResetStyleCommand(UiStylesTreeCtrl treeView) : base(treeView, 11)
			{
			}
			protected override void Dispose(bool disposing)
			{
				if (!this.Disposed)
				{
					if (disposing)
					{
						if (m_oldStyle != null)
						{
							m_oldStyle.Dispose();
							m_oldStyle = null;
						}
					}

					this.Disposed = true;
				}

			}
			public override string Title
			{
				get { return Resources.GetString("IDS_MNU_STYLETREE_RESET_STYLE"); }
			}
			public override bool CanUndo() { return true; }
			public override string Tooltip
			{
				get { return base.Tooltip + TreeCtrl.GetHierarchyNodeText(CurrentNode.HierNode); }
			}
			/// <summary>
			/// Tag is true for any hierarchy node, even one with no style, in which case nothing is
			/// reset or saved.
			/// </summary>
			public override void Execute(object data)
			{
				bool retval = false;
				TreeNode tvNode = data as TreeNode;
				CurrentNode = tvNode as HierarchyTreeNode;
				IuiStyleHierarchyNode hierNode = TreeCtrl.GetTaggedHierarchyNode(tvNode);
				if (hierNode != null)
				{
					// save style information
					m_oldStyle = null;
					if (hierNode.Style != null)
					{
						string styleName = hierNode.Style.Name;
						m_oldStyle = (UiStyle) hierNode.Style.Clone();
						m_oldStyle.Name = styleName;
						hierNode.Style.ResetProperty(StyleProperties.All);
						TreeCtrl.RaiseUiStyleChangedEvent(hierNode.Style);
					}

					retval = true;
				}

				Tag = retval;
			}
			/// <summary>
			/// Copies the saved values back into the same style object rather than replacing it, so
			/// anything referring to that style sees them; the clone is then disposed and cleared,
			/// so a second Undo does nothing.
			/// </summary>
			public override void Undo(object data)
			{
				IuiStyleHierarchyNode hierNode = TreeCtrl.GetTaggedHierarchyNode(CurrentNode);
				if (hierNode != null && m_oldStyle != null)
				{
					hierNode.Style.CopyFrom(m_oldStyle);
					TreeCtrl.RaiseUiStyleChangedEvent(hierNode.Style);
					m_oldStyle.Dispose();
					m_oldStyle = null;
				}
			}
		}
		#endregion
		#endregion
		#endregion

		/// <summary>
		/// Picks the flat list or the inheritance tree; the constructor starts with Flat.
		/// </summary>
		public enum DisplayType
		{
			Flat,
			Inheritance
		}
	}
}
