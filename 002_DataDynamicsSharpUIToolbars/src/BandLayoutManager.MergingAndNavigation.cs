/*
 * Merges a child menubar, toolbar or popup band into a parent band, and handles menu mode,
 * keyboard navigation, the MDI system menu and point conversion for bands. Each merge first
 * records the parent's tools in MergedTools and copies the child. It then drops Remove tools on
 * both sides and lets each Replace tool delete its Text-and-MergeOrder match on the other side.
 * Paired MergeItems tools recurse into their sub-bands, and the remaining child tools are inserted
 * by MergeOrder. ExitMenuMode and LeaveNavigation share activeTool, activeBand, capture and open
 * popups, and whichever runs after the other's flag is cleared releases them.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Localization;
namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class BandLayoutManager : CollectionBase
	{
		/// <summary>
		/// Merges mbChild's tools into mbParent in place and locks the parent. Edits on the child
		/// side go to a copy made with the Menubar copy constructor, not to mbChild.Tools. Replace
		/// and MergeItems pair tools only when both Text and MergeOrder are equal, and each inner
		/// search stops at its first match, scanning from the end.
		/// </summary>
		private void MergeMenubarTools(Menubar mbParent, Menubar mbChild)
		{
			// MergedTools is cleared before it is refilled, so a second merge records the parent's
			// current tools instead of adding to the old list.
			mbParent.MergedTools.Clear();
			mbParent.isLocked = true;
			Band ownerBand = mbParent.MergedTools.OwnerBand;
			// Parent tools are added from last to first, so MergedTools lists them in reverse
			// order.
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				mbParent.MergedTools.Add(mbParent.Tools[i]);
			}
			Menubar menubar = new Menubar(mbChild);
			// Remove tools are dropped from both sides before any matching, so they never take
			// part in Replace or MergeItems pairing.
			for (int i = menubar.Tools.Count - 1; i >= 0; i--)
			{
				if (menubar.Tools[i].MergeType == MergeTypes.Remove)
				{
					menubar.Tools.RemoveAt(i);
				}
			}
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				if (mbParent.Tools[i].MergeType == MergeTypes.Remove)
				{
					mbParent.Tools.RemoveAt(i);
				}
			}
			// A Replace child deletes at most one parent tool: the last one in list order with the
			// same Text and MergeOrder. The child itself stays and is inserted later.
			for (int i = menubar.Tools.Count - 1; i >= 0; i--)
			{
				Tool childTool = menubar.Tools[i];
				if (childTool.MergeType == MergeTypes.Replace)
				{
					for (int j = mbParent.Tools.Count - 1; j >= 0; j--)
					{
						Tool parentTool = mbParent.Tools[j];
						if (parentTool.Text.Equals(childTool.Text) && parentTool.MergeOrder == childTool.MergeOrder)
						{
							mbParent.Tools.RemoveAt(j);
							break;
						}
					}
				}
			}
			// A surviving Replace parent deletes one matching child. Because the child-driven pass
			// runs first, a parent already removed there can no longer remove anything.
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				Tool parentTool = mbParent.Tools[i];
				if (parentTool.MergeType == MergeTypes.Replace)
				{
					for (int j = menubar.Tools.Count - 1; j >= 0; j--)
					{
						Tool childTool = menubar.Tools[j];
						if (childTool.Text.Equals(parentTool.Text) && childTool.MergeOrder == parentTool.MergeOrder)
						{
							menubar.Tools.RemoveAt(j);
							break;
						}
					}
				}
			}
			// When both sides hold a MergeItems tool with equal MergeOrder and Text, the child
			// tool is dropped and its sub-band's tools are merged into the parent tool's sub-band.
			// A MergeItems child without a partner stays and is inserted like any other tool.
			for (int i = menubar.Tools.Count - 1; i >= 0; i--)
			{
				Tool childTool = menubar.Tools[i];
				if (childTool.MergeType == MergeTypes.MergeItems)
				{
					for (int j = mbParent.Tools.Count - 1; j >= 0; j--)
					{
						Tool parentTool = mbParent.Tools[j];
						if (parentTool.MergeType == MergeTypes.MergeItems && parentTool.MergeOrder == childTool.MergeOrder && parentTool.Text.Equals(childTool.Text))
						{
							menubar.Tools.RemoveAt(i);
							this.MergePopupBandTools(parentTool.SubBand, childTool.SubBand);
							break;
						}
					}
				}
			}
			// Child tools are inserted level by level. On the pass for a level, every remaining child tool
			// with MergeOrder <= level goes right after the last parent tool whose MergeOrder <=
			// level. Example: parent orders [0,0,2] and child orders [1,1] give [0,0,c,c,2]. There
			// is one pass per level up to the highest child MergeOrder, and negative orders are
			// placed on the first pass.
			int level = 0;
			ToolCollection childTools = menubar.Tools;
			ToolCollection parentTools = mbParent.Tools;
			while (childTools.Count > 0)
			{
				bool mergedAny = false;
				// This scan uses the parent count from before this pass's inserts. Tools inserted
				// on earlier passes are included, because their MergeOrder is below the current
				// level.
				int count = parentTools.Count;
				int insertIndex = 0;
				for (int i = 0; i < count; i++)
				{
					if (parentTools[i].MergeOrder <= level)
					{
						mergedAny = true;
						insertIndex = i;
					}
				}
				mergedAny = false;
				count = childTools.Count;
				for (int i = 0; i < count; i++)
				{
					if (childTools[i].MergeOrder <= level)
					{
						mergedAny = true;
						// insertIndex grows with each insert, so child tools of one level keep their own
						// relative order. With no parent tool at or below the level, insertIndex stays 0
						// and the first insert lands at index 1.
						if (++insertIndex >= mbParent.Tools.Count)
						{
							mbParent.Tools.Add(childTools[i]);
						}
						else
						{
							mbParent.Tools.Insert(insertIndex, childTools[i]);
						}
						// Each inserted tool has its image reset. Every band found under it by
						// CollectSubBands is pinned and added to the manager's Bands.
						childTools[i].InvokeResetImageReload();
						BandCollection bandCollection = new BandCollection();
						this.CollectSubBands(childTools[i], bandCollection);
						foreach (Band band in bandCollection)
						{
							band.isPinned = true;
							this.toolbarManager.Bands.Add(band);
						}
					}
				}
				// Placed tools are removed only after the insert loop, walking backward. Removing
				// them inside that loop would shift the indexes it reads with childTools[i].
				if (mergedAny)
				{
					for (int i = count - 1; i >= 0; i--)
					{
						if (childTools[i].MergeOrder <= level)
						{
							childTools.Remove(childTools[i]);
						}
					}
				}
				level++;
			}
		}
		/// <summary>
		/// Applies the same merge as MergeMenubarTools to toolbars, returning early if either
		/// argument is null. It has one extra step: each child tool placed on a pass, once removed
		/// from the child collection, gets its Tools set to mbParent.Tools.
		/// </summary>
		private void MergeToolbarTools(Toolbar mbParent, Toolbar mbChild)
		{
			if (mbParent == null || mbChild == null)
			{
				return;
			}
			mbParent.isLocked = true;
			mbParent.MergedTools.Clear();
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				mbParent.MergedTools.Add(mbParent.Tools[i]);
			}
			// The copy constructor gives a separate Toolbar whose tool list is filtered and
			// emptied during the merge.
			Toolbar toolbar = new Toolbar(mbChild);
			for (int i = toolbar.Tools.Count - 1; i >= 0; i--)
			{
				if (toolbar.Tools[i].MergeType == MergeTypes.Remove)
				{
					toolbar.Tools.RemoveAt(i);
				}
			}
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				if (mbParent.Tools[i].MergeType == MergeTypes.Remove)
				{
					mbParent.Tools.RemoveAt(i);
				}
			}
			for (int i = toolbar.Tools.Count - 1; i >= 0; i--)
			{
				Tool childTool = toolbar.Tools[i];
				if (childTool.MergeType == MergeTypes.Replace)
				{
					for (int j = mbParent.Tools.Count - 1; j >= 0; j--)
					{
						Tool parentTool = mbParent.Tools[j];
						if (parentTool.Text.Equals(childTool.Text) && parentTool.MergeOrder == childTool.MergeOrder)
						{
							mbParent.Tools.RemoveAt(j);
							break;
						}
					}
				}
			}
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				Tool parentTool = mbParent.Tools[i];
				if (parentTool.MergeType == MergeTypes.Replace)
				{
					for (int j = toolbar.Tools.Count - 1; j >= 0; j--)
					{
						Tool childTool = toolbar.Tools[j];
						if (childTool.Text.Equals(parentTool.Text) && childTool.MergeOrder == parentTool.MergeOrder)
						{
							toolbar.Tools.RemoveAt(j);
							break;
						}
					}
				}
			}
			for (int i = toolbar.Tools.Count - 1; i >= 0; i--)
			{
				Tool childTool = toolbar.Tools[i];
				if (childTool.MergeType == MergeTypes.MergeItems)
				{
					for (int j = mbParent.Tools.Count - 1; j >= 0; j--)
					{
						Tool parentTool = mbParent.Tools[j];
						if (parentTool.MergeType == MergeTypes.MergeItems && parentTool.MergeOrder == childTool.MergeOrder && parentTool.Text.Equals(childTool.Text))
						{
							toolbar.Tools.RemoveAt(i);
							this.MergePopupBandTools(parentTool.SubBand, childTool.SubBand);
							break;
						}
					}
				}
			}
			int level = 0;
			ToolCollection childTools = toolbar.Tools;
			ToolCollection parentTools = mbParent.Tools;
			while (childTools.Count > 0)
			{
				bool mergedAny = false;
				int count = parentTools.Count;
				int insertIndex = 0;
				for (int i = 0; i < count; i++)
				{
					if (parentTools[i].MergeOrder <= level)
					{
						mergedAny = true;
						insertIndex = i;
					}
				}
				mergedAny = false;
				count = childTools.Count;
				for (int i = 0; i < count; i++)
				{
					if (childTools[i].MergeOrder <= level)
					{
						mergedAny = true;
						if (++insertIndex >= mbParent.Tools.Count)
						{
							mbParent.Tools.Add(childTools[i]);
						}
						else
						{
							mbParent.Tools.Insert(insertIndex, childTools[i]);
						}
						childTools[i].InvokeResetImageReload();
						BandCollection bandCollection = new BandCollection();
						this.CollectSubBands(childTools[i], bandCollection);
						foreach (Band band in bandCollection)
						{
							band.isPinned = true;
							this.toolbarManager.Bands.Add(band);
						}
					}
				}
				if (mergedAny)
				{
					Tool tool = null;
					for (int i = count - 1; i >= 0; i--)
					{
						if (childTools[i].MergeOrder <= level)
						{
							// The reference is kept before Remove so the tool can still be updated
							// after it leaves the child collection.
							tool = childTools[i];
							childTools.Remove(childTools[i]);
							tool.Tools = mbParent.Tools;
						}
					}
				}
				level++;
			}
		}
		/// <summary>
		/// Popup counterpart of the merge, and the target of the MergeItems recursion from all
		/// three merge methods, so nested sub-bands are merged to any depth. The child copy takes
		/// the parent's kind: a PopupMenu when the parent is a PopupMenu, otherwise a PopupToolbar.
		/// </summary>
		private void MergePopupBandTools(PopupBand mbParent, PopupBand mbChild)
		{
			// A MergeItems pair where either tool has no sub-band arrives here with a null, which
			// ends that branch of the recursion.
			if (mbParent == null || mbChild == null)
			{
				return;
			}
			mbParent.isLocked = true;
			mbParent.MergedTools.Clear();
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				mbParent.MergedTools.Add(mbParent.Tools[i]);
			}
			PopupBand popupBand;
			if (mbParent is PopupMenu)
			{
				popupBand = new PopupMenu(mbChild as PopupMenu);
			}
			else
			{
				popupBand = new PopupToolbar(mbChild as PopupToolbar);
			}
			for (int i = popupBand.Tools.Count - 1; i >= 0; i--)
			{
				if (popupBand.Tools[i].MergeType == MergeTypes.Remove)
				{
					popupBand.Tools.RemoveAt(i);
				}
			}
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				if (mbParent.Tools[i].MergeType == MergeTypes.Remove)
				{
					mbParent.Tools.RemoveAt(i);
				}
			}
			for (int i = popupBand.Tools.Count - 1; i >= 0; i--)
			{
				Tool childTool = popupBand.Tools[i];
				if (childTool.MergeType == MergeTypes.Replace)
				{
					for (int j = mbParent.Tools.Count - 1; j >= 0; j--)
					{
						Tool parentTool = mbParent.Tools[j];
						if (parentTool.Text.Equals(childTool.Text) && parentTool.MergeOrder == childTool.MergeOrder)
						{
							mbParent.Tools.RemoveAt(j);
							break;
						}
					}
				}
			}
			for (int i = mbParent.Tools.Count - 1; i >= 0; i--)
			{
				Tool parentTool = mbParent.Tools[i];
				if (parentTool.MergeType == MergeTypes.Replace)
				{
					for (int j = popupBand.Tools.Count - 1; j >= 0; j--)
					{
						Tool childTool = popupBand.Tools[j];
						if (childTool.Text.Equals(parentTool.Text) && childTool.MergeOrder == parentTool.MergeOrder)
						{
							popupBand.Tools.RemoveAt(j);
							break;
						}
					}
				}
			}
			for (int i = popupBand.Tools.Count - 1; i >= 0; i--)
			{
				Tool childTool = popupBand.Tools[i];
				if (childTool.MergeType == MergeTypes.MergeItems)
				{
					for (int j = mbParent.Tools.Count - 1; j >= 0; j--)
					{
						Tool parentTool = mbParent.Tools[j];
						if (parentTool.MergeType == MergeTypes.MergeItems && parentTool.MergeOrder == childTool.MergeOrder && parentTool.Text.Equals(childTool.Text))
						{
							popupBand.Tools.RemoveAt(i);
							this.MergePopupBandTools(parentTool.SubBand, childTool.SubBand);
							break;
						}
					}
				}
			}
			int level = 0;
			ToolCollection childTools = popupBand.Tools;
			ToolCollection parentTools = mbParent.Tools;
			while (childTools.Count > 0)
			{
				bool mergedAny = false;
				int count = parentTools.Count;
				int insertIndex = 0;
				for (int i = 0; i < count; i++)
				{
					if (parentTools[i].MergeOrder <= level)
					{
						mergedAny = true;
						insertIndex = i;
					}
				}
				mergedAny = false;
				count = childTools.Count;
				for (int i = 0; i < count; i++)
				{
					if (childTools[i].MergeOrder <= level)
					{
						mergedAny = true;
						if (++insertIndex >= mbParent.Tools.Count)
						{
							mbParent.Tools.Add(childTools[i]);
						}
						else
						{
							mbParent.Tools.Insert(insertIndex, childTools[i]);
						}
						childTools[i].InvokeResetImageReload();
						BandCollection bandCollection = new BandCollection();
						this.CollectSubBands(childTools[i], bandCollection);
						foreach (Band band in bandCollection)
						{
							// isPinned is set through the Menubar or PopupBand type. A band of any
							// other kind is added without it.
							if (band is Menubar)
							{
								((Menubar)band).isPinned = true;
							}
							else if (band is PopupBand)
							{
								((PopupBand)band).isPinned = true;
							}
							this.toolbarManager.Bands.Add(band);
						}
					}
				}
				if (mergedAny)
				{
					for (int i = count - 1; i >= 0; i--)
					{
						if (childTools[i].MergeOrder <= level)
						{
							childTools.Remove(childTools[i]);
						}
					}
				}
				level++;
			}
		}
		internal bool CanNavigate()
		{
			return false;
		}
		internal bool CanRestoreFocus()
		{
			return false;
		}
		/// <summary>
		/// Returns the first band, in the manager's order, that is both a Menubar and a
		/// DockableBand, or null when there is none.
		/// </summary>
		internal Menubar FindMenubar()
		{
			Menubar result = null;
			for (int i = this.toolbarManager.Bands.Count, j = 0; j < i; j++)
			{
				Band band = this.toolbarManager.Bands[j];
				if (band is Menubar && band is DockableBand)
				{
					result = (band as Menubar);
					break;
				}
			}
			return result;
		}
		/// <summary>
		/// Builds and shows the system menu for the active MDI child just below the caller's MDI
		/// icon, and does nothing if that menu is already visible. The popup object is created once
		/// and reused until OnSystemMenuClosed disposes it and clears the field. Each call adds six
		/// fresh tools: Restore, Move, Size, Maximize, Minimize and Close. Move, Size and Maximize
		/// are disabled, and only Restore, Minimize and Close are wired to OnSystemCommandClick.
		/// </summary>
		internal void ShowSystemMenu(DockableBand bndCaller)
		{
			if (this.shortcutMenu != null && this.shortcutMenu.Visible)
			{
				return;
			}
			// The MDI icon area's band-local location is turned into screen coordinates, then
			// moved down by the icon's height so the menu opens right under the icon.
			Point point = this.GetDockedBandLocation(bndCaller.MdiIconArea.Location, bndCaller);
			point.Y += bndCaller.MdiIconArea.Height;
			// Layout stays suspended while the tools and the band are added, and is resumed
			// without a forced layout before Show.
			this.ToolbarManager.SuspendLayout();
			if (this.shortcutMenu == null)
			{
				this.shortcutMenu = new PopupMenu();
				this.shortcutMenu.suppressLayout = true;
				this.shortcutMenu.Close += new ToolbarManagerEventHandler(this.OnSystemMenuClosed);
				this.shortcutMenu.UiToolbarManager = this.ToolbarManager;
				this.shortcutMenu.Name = "SystemMenuPopup";
			}
			this.shortcutMenu.Refresh();
			EventHandler clickHandler = new EventHandler(this.OnSystemCommandClick);
			ButtonTool restoreTool = new ButtonTool();
			restoreTool.AdaptiveUICounter = 100;
			restoreTool.Command = new Command();
			restoreTool.Command.Name = "DDCommand_Restore";
			restoreTool.Text = ResourceStrings.GetStringOrDefault("SystemMenuRestore", "&Restore");
			this.shortcutMenu.Tools.Add(restoreTool);
			restoreTool.Image = Dock.MaxRestoreImage;
			restoreTool.Click += clickHandler;
			ButtonTool moveTool = new ButtonTool();
			moveTool.AdaptiveUICounter = 100;
			moveTool.Command = new Command();
			moveTool.Command.Enabled = false;
			moveTool.Text = ResourceStrings.GetStringOrDefault("SystemMenuMove", "&Move");
			moveTool.Command.Name = "DDCommand_Move";
			this.shortcutMenu.Tools.Add(moveTool);
			ButtonTool sizeTool = new ButtonTool();
			sizeTool.AdaptiveUICounter = 100;
			sizeTool.Command = new Command();
			sizeTool.Command.Enabled = false;
			sizeTool.Text = ResourceStrings.GetStringOrDefault("SystemMenuSize", "&Size");
			sizeTool.Command.Name = "DDCommand_Size";
			this.shortcutMenu.Tools.Add(sizeTool);
			ButtonTool maximizeTool = new ButtonTool();
			maximizeTool.AdaptiveUICounter = 100;
			maximizeTool.Command = new Command();
			maximizeTool.Command.Enabled = false;
			maximizeTool.Text = ResourceStrings.GetStringOrDefault("SystemMenuMaximize", "&Maximize");
			maximizeTool.Command.Name = "DDCommand_Maximize";
			this.shortcutMenu.Tools.Add(maximizeTool);
			ButtonTool minimizeTool = new ButtonTool();
			minimizeTool.AdaptiveUICounter = 100;
			minimizeTool.Command = new Command();
			minimizeTool.Command.Name = "DDCommand_Minimize";
			this.shortcutMenu.Tools.Add(minimizeTool);
			minimizeTool.Text = ResourceStrings.GetStringOrDefault("SystemMenuMinimize", "&Minimize");
			minimizeTool.Image = Dock.MinimizeImage;
			minimizeTool.Click += clickHandler;
			ButtonTool closeTool = new ButtonTool();
			// BeginGroup starts a new group at Close, separating it from the window-state
			// commands.
			closeTool.BeginGroup = true;
			closeTool.AdaptiveUICounter = 100;
			closeTool.Command = new Command();
			closeTool.Command.Shortcuts.Add(new ShortcutKey("W", "", false, false, true));
			closeTool.Command.Name = "DDCommand_Close";
			closeTool.Text = ResourceStrings.GetStringOrDefault("SystemMenuClose", "&Close");
			this.shortcutMenu.Tools.Add(closeTool);
			closeTool.Image = Dock.CloseImage;
			closeTool.Click += clickHandler;
			// The menu is added to the manager's Bands on every show, and OnSystemMenuClosed
			// removes it again.
			this.ToolbarManager.Bands.Add(this.shortcutMenu);
			this.shortcutMenu.FullMenu = true;
			this.shortcutMenu.FloatLocation = point;
			this.ToolbarManager.ResumeLayout(false);
			this.shortcutMenu.Show(point);
		}
		/// <summary>
		/// Takes the command name from the sender, which may be the Command itself or a Tool that
		/// carries one, and acts on it. DDCommand_Close closes the active MDI child,
		/// DDCommand_Minimize minimizes it, and DDCommand_Restore returns it to Normal. Any other
		/// name, or a sender with no command, does nothing.
		/// </summary>
		internal void OnSystemCommandClick(object sender, EventArgs e)
		{
			string commandName = null;
			if (sender is Command)
			{
				commandName = ((Command)sender).Name;
			}
			else if (sender is Tool && ((Tool)sender).Command != null)
			{
				commandName = ((Tool)sender).Command.Name;
			}
			if (commandName == null)
			{
				return;
			}
			string internedName;
			if ((internedName = commandName) != null)
			{
				// IsInterned returns null for a string that is not in the intern pool. The
				// compared names are literals, which are interned, so an equal name always
				// resolves and compares equal.
				internedName = String.IsInterned(internedName);
				if (internedName == "DDCommand_Close")
				{
					this.CloseActiveMdiChild();
					return;
				}
				if (internedName == "DDCommand_Minimize")
				{
					this.MaximizeActiveMdiChild();
					return;
				}
				if (!(internedName == "DDCommand_Restore"))
				{
					return;
				}
				this.RestoreActiveMdiChild();
				return;
			}
		}
		/// <summary>
		/// Close handler for the system menu. It disposes each of the menu's tools, removes the
		/// menu from Bands and disposes it, then sets shortcutMenu to null so the next
		/// ShowSystemMenu builds a fresh popup.
		/// </summary>
		internal void OnSystemMenuClosed(object sender, ToolbarManagerEventArgs e)
		{
			this.toolbarManager.SuspendLayout();
			ToolCollection tools = this.shortcutMenu.Tools;
			for (int i = tools.Count, j = 0; j < i; j++)
			{
				Tool tool = tools[j];
				tool.Dispose();
			}
			this.toolbarManager.Bands.Remove(this.shortcutMenu);
			this.shortcutMenu.Dispose();
			this.shortcutMenu = null;
			this.toolbarManager.ResumeLayout(false);
		}
		/// <summary>
		/// Closes the active MDI child of the Form that hosts the manager. It does nothing when the
		/// manager or its parent is missing, the parent is not a Form, or no child is active.
		/// </summary>
		internal void CloseActiveMdiChild()
		{
			if (this.toolbarManager == null || this.toolbarManager.Parent == null)
			{
				return;
			}
			if (this.toolbarManager.Parent is Form)
			{
				Form mdiParent = this.toolbarManager.Parent as Form;
				Form activeChild = mdiParent.ActiveMdiChild;
				if (activeChild != null)
				{
					activeChild.Close();
				}
			}
		}
		/// <summary>
		/// Sets the active MDI child's WindowState to Minimized, with the same guards as
		/// CloseActiveMdiChild.
		/// </summary>
		internal void MaximizeActiveMdiChild()
		{
			if (this.toolbarManager == null || this.toolbarManager.Parent == null)
			{
				return;
			}
			if (this.toolbarManager.Parent is Form)
			{
				Form mdiParent = this.toolbarManager.Parent as Form;
				Form activeChild = mdiParent.ActiveMdiChild;
				if (activeChild == null)
				{
					return;
				}
				activeChild.WindowState = FormWindowState.Minimized;
			}
		}
		/// <summary>
		/// Sets the active MDI child's WindowState back to Normal, with the same guards as
		/// CloseActiveMdiChild.
		/// </summary>
		internal void RestoreActiveMdiChild()
		{
			if (this.toolbarManager == null || this.toolbarManager.Parent == null)
			{
				return;
			}
			if (this.toolbarManager.Parent is Form)
			{
				Form mdiParent = this.toolbarManager.Parent as Form;
				Form activeChild = mdiParent.ActiveMdiChild;
				if (activeChild == null)
				{
					return;
				}
				activeChild.WindowState = FormWindowState.Normal;
			}
		}
		/// <summary>
		/// Undoes what the current menuState set up, then clears DropdownTool, DockedBand and
		/// menuState.
		/// </summary>
		internal void ExitMenuMode()
		{
			// This only acts while InMenuMode is set, and clears it first.
			if (!this.InMenuMode)
			{
				return;
			}
			this.InMenuMode = false;
			switch (this.menuState)
			{
			// Edit cancels any pending tool open. If there is a dropdown tool, it hides that
			// tool's sub-band and sets it back to Normal. Otherwise, for a docked band, it hides
			// the options popup and returns a floating window to normal alignment and window
			// state.
			case ToolbarDisplayMode.Edit:
				this.CancelToolOpen();
				if (this.DropdownTool != null)
				{
					if (this.DropdownTool.ToolSubBandDisplayed)
					{
						this.DropdownTool.HideDropdown();
					}
					this.DropdownTool.State = ToolState.Normal;
				}
				else if (this.DockedBand != null)
				{
					this.HideOptionsPopup();
					if (this.DockedBand.DockingArea == DockAreaTypes.Floating)
					{
						FloatingWindow floatingWindow = this.FindFloatingForm(this.DockedBand);
						if (floatingWindow != null)
						{
							floatingWindow.AlignMode = ToolbarAlignMode.Normal;
							floatingWindow.ToolWindowState = ToolWindowState.Normal;
						}
					}
				}
				break;
			// Button uses the same docked-band handling as Edit, without the dropdown-tool branch.
			case ToolbarDisplayMode.Button:
				if (this.DockedBand != null)
				{
					this.HideOptionsPopup();
					if (this.DockedBand.DockingArea == DockAreaTypes.Floating)
					{
						FloatingWindow floatingWindow = this.FindFloatingForm(this.DockedBand);
						if (floatingWindow != null)
						{
							floatingWindow.AlignMode = ToolbarAlignMode.Normal;
							floatingWindow.ToolWindowState = ToolWindowState.Normal;
						}
					}
				}
				break;
			case ToolbarDisplayMode.Menubar:
				if (this.activeBand != null)
				{
					// popupActive is computed before HideOpenPopups. When the active band was the
					// shared popup menu or popup toolbar and the active tool sits on a popup band,
					// menu mode restarts on that tool's root tool. The early return skips the
					// resets below.
					bool popupActive = this.activeBand == this.popupMenu || this.activeBand == this.popupToolbar;
					this.HideOpenPopups();
					if (popupActive && this.activeTool != null && this.activeTool.ParentBand != null && this.activeTool.ParentBand is PopupBand)
					{
						this.EnterMenuModeCore(this.GetRootTool(this.activeTool), null, false);
						return;
					}
				}
				break;
			case ToolbarDisplayMode.ComboBox:
				// ComboBox hides the combo dropdown of an EditTool, if it has one.
				if (this.DropdownTool != null && this.DropdownTool is EditTool)
				{
					EditTool editTool = this.DropdownTool as EditTool;
					if (editTool.ComboDropdown != null)
					{
						editTool.ComboDropdown.Visible = false;
					}
				}
				break;
			}
			this.DropdownTool = null;
			this.DockedBand = null;
			this.menuState = ToolbarDisplayMode.None;
			// While keyboard navigation (isKeyboardNavigating) is still active, the active tool, capture
			// and popups are left for LeaveNavigation.
			if (this.isKeyboardNavigating)
			{
				return;
			}
			this.ToolbarManager.ActiveToolInternal = null;
			this.SetCapture(false);
			this.HideOpenPopups();
		}
		/// <summary>
		/// Hides every visible floating dockable band and records its name in hiddenBandNames for
		/// RestoreHiddenBands. If the host is a Form and any of its owned forms contains focus,
		/// nothing is hidden.
		/// </summary>
		internal void HideFloatingBands()
		{
			if (this.hostControl is Form)
			{
				for (int i = ((Form)this.hostControl).OwnedForms.Length, j = 0; j < i; j++)
				{
					if (((Form)this.hostControl).OwnedForms[j].ContainsFocus)
					{
						return;
					}
				}
			}
			for (int i = this.ToolbarManager.Bands.Count, j = 0; j < i; j++)
			{
				Band band = this.ToolbarManager.Bands[j];
				if (band.Visible && band is DockableBand && ((DockableBand)band).DockingArea == DockAreaTypes.Floating)
				{
					this.hiddenBandNames.Add(band.Name);
					band.Visible = false;
				}
			}
		}
		/// <summary>
		/// Shows each band recorded by HideFloatingBands, looked up by name. Names with no matching
		/// band are skipped, and the list is cleared either way.
		/// </summary>
		internal void RestoreHiddenBands()
		{
			for (int i = this.hiddenBandNames.Count, j = 0; j < i; j++)
			{
				Band band = this.ToolbarManager.Bands[this.hiddenBandNames[j].ToString()];
				if (band != null)
				{
					band.Visible = true;
				}
			}
			this.hiddenBandNames.Clear();
		}
		/// <summary>
		/// Hides visible popup bands one at a time and restarts the scan after each one, until a
		/// full pass finds none. Before a band is hidden, each of its tools closes its dropdown and
		/// returns to Normal. Restarting means no scan keeps using a count or order from before a
		/// band was hidden.
		/// </summary>
		internal void HideOpenPopups()
		{
			bool hidOne = true;
			while (hidOne)
			{
				hidOne = false;
				int i = this.toolbarManager.Bands.Count;
				for (int j = 0; j < i; j++)
				{
					Band band = this.toolbarManager.Bands[j];
					if (band.Visible && band is PopupBand)
					{
						int count = band.Tools.Count;
						for (int k = 0; k < count; k++)
						{
							Tool tool = band.Tools[k];
							tool.HideDropdown();
							tool.State = ToolState.Normal;
						}
						band.Visible = false;
						hidOne = true;
						break;
					}
				}
			}
		}
		/// <summary>
		/// Follows ParentBand.OwnerTool links upward until it reaches a tool whose band is missing
		/// or has no owner tool, and returns that tool. For example, an item in a submenu of a
		/// menubar item returns the menubar item.
		/// </summary>
		internal Tool GetRootTool(Tool tlReference)
		{
			if (tlReference.ParentBand == null)
			{
				return tlReference;
			}
			if (tlReference.ParentBand.OwnerTool == null)
			{
				return tlReference;
			}
			return this.GetRootTool(tlReference.ParentBand.OwnerTool);
		}
		/// <summary>
		/// Starts keyboard navigation on band, or on the manager's first band when band is null.
		/// The focused control is saved for RestoreFocus only if none is saved yet. A band with no
		/// tools ends navigation at once. With no active tool, the first tool is raised and
		/// activated only when the band's State is Normal. An active tool from another band is
		/// replaced by this band's first tool, and the old tool is set back to Normal unless its
		/// sub-band is displayed.
		/// </summary>
		internal void EnterNavigation(Band band)
		{
			if (this.lastHostControl == null)
			{
				this.lastHostControl = this.GetFocusedControl();
			}
			this.isKeyboardNavigating = true;
			if (band == null)
			{
				this.activeBand = this.ToolbarManager.Bands[0];
			}
			else
			{
				this.activeBand = band;
			}
			if (this.activeBand.Tools.Count <= 0)
			{
				this.isKeyboardNavigating = false;
				return;
			}
			if (this.activeTool == null)
			{
				if (this.activeBand.State == PaneContentKind.Normal)
				{
					this.activeTool = this.activeBand.Tools[0];
					this.activeTool.State = ToolState.Raised;
					this.ToolbarManager.ActiveToolInternal = this.activeTool;
					this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
				}
			}
			else
			{
				if (this.activeTool.ParentBand != this.activeBand)
				{
					if (!this.activeTool.ToolSubBandDisplayed)
					{
						this.activeTool.State = ToolState.Normal;
					}
					this.activeTool = this.activeBand.Tools[0];
				}
				this.ToolbarManager.ActiveToolInternal = this.activeTool;
				this.activeTool.State = ToolState.Raised;
				this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
			}
			// The band and the tool are notified of focus first, and SetCapture(true) is called
			// last.
			this.activeBand.hasFocus = true;
			this.activeBand.RaiseGotFocus();
			if (this.activeTool != null)
			{
				this.activeTool.InvokeGotFocus();
			}
			this.SetCapture(true);
		}
		/// <summary>
		/// Lowers the active tool and fires its lost-focus event, resets the active band's focus
		/// and State, and sets both fields to null.
		/// </summary>
		internal void LeaveNavigation()
		{
			this.isKeyboardNavigating = false;
			if (this.activeTool != null)
			{
				this.activeTool.State = ToolState.Normal;
				this.activeTool.InvokeLostFocus();
				this.activeTool = null;
			}
			if (this.activeBand != null)
			{
				this.activeBand.hasFocus = false;
				this.activeBand.State = PaneContentKind.Normal;
				this.activeBand.RaiseLostFocus();
				this.activeBand = null;
			}
			// While InMenuMode is set, the active tool, capture and popups are left for
			// ExitMenuMode.
			if (this.InMenuMode)
			{
				return;
			}
			this.ToolbarManager.ActiveToolInternal = null;
			this.SetCapture(false);
			this.HideOpenPopups();
		}
		/// <summary>
		/// Always overwrites the saved control, unlike EnterNavigation, which only fills an empty
		/// slot.
		/// </summary>
		internal void SaveFocus()
		{
			this.lastHostControl = this.GetFocusedControl();
		}
		/// <summary>
		/// Tries to give focus back in this order: the saved control, if it is not disposed or
		/// disposing; the customization form, if it is visible; the next selectable control inside
		/// the host; and finally User32.SetFocus with a zero handle. The saved control is cleared
		/// in every case.
		/// </summary>
		internal void RestoreFocus()
		{
			bool focused = false;
			if (this.lastHostControl != null && !this.lastHostControl.IsDisposed && !this.lastHostControl.Disposing)
			{
				focused = this.lastHostControl.Focus();
			}
			if (!focused)
			{
				if (this.toolbarManager.CustomizationForm != null && this.toolbarManager.CustomizationForm.Visible)
				{
					this.toolbarManager.CustomizationForm.Focus();
				}
				else if (this.hostControl != null && !focused)
				{
					// Arguments: start from the host, go forward, do not require tab stops,
					// include nested children, and wrap around.
					focused = this.hostControl.SelectNextControl(this.hostControl, true, false, true, true);
					if (!focused)
					{
						User32.SetFocus(IntPtr.Zero);
					}
				}
			}
			this.lastHostControl = null;
		}
		/// <summary>
		/// Converts a band-local point to screen coordinates. For a docked band it adds the dock's
		/// location and the host's client origin on screen. For example, a dock at (0,24), pt (5,3)
		/// and a host origin of (100,200) give (105,227).
		/// </summary>
		internal Point GetDockedBandLocation(Point pt, DockableBand band)
		{
			Point location = Point.Empty;
			if (band == null)
			{
				return location;
			}
			Point point = this.hostControl.PointToScreen(Point.Empty);
			switch (band.DockingArea)
			{
			// A floating window's Location is already on screen, so only the band's offset in it
			// and pt are added. An unknown docking area, a missing window or a missing dock all
			// return Point.Empty.
			case DockAreaTypes.Floating:
			{
				FloatingWindow floatingWindow = this.FindFloatingForm(band);
				if (floatingWindow != null)
				{
					location.X = floatingWindow.Location.X + floatingWindow.BandOffset.X + pt.X;
					location.Y = floatingWindow.Location.Y + floatingWindow.BandOffset.Y + pt.Y;
				}
				break;
			}
			case DockAreaTypes.Top:
			case DockAreaTypes.Right:
			case DockAreaTypes.Bottom:
			case DockAreaTypes.Left:
			{
				Dock dock = this.GetDock(band.DockingArea);
				if (dock != null)
				{
					location.X = dock.Location.X + pt.X + point.X;
					location.Y = dock.Location.Y + pt.Y + point.Y;
				}
				break;
			}
			}
			return location;
		}
		/// <summary>
		/// Converts a popup-local point to screen coordinates by adding the location of the popup
		/// form that holds the band. With no such form, or a null band, the result is Point.Empty.
		/// </summary>
		internal Point GetPopupBandLocation(Point pt, PopupBand band)
		{
			Point location = Point.Empty;
			if (band == null)
			{
				return location;
			}
			Point point;
			if (this.hostControl.Parent == null)
			{
				point = this.hostControl.Location;
			}
			else if (this.hostControl is Form)
			{
				point = this.hostControl.Parent.PointToScreen(Point.Empty);
				point.X += this.hostControl.Location.X;
				point.Y += this.hostControl.Location.Y;
			}
			else if (this.hostControl.TopLevelControl != null)
			{
				point = this.hostControl.TopLevelControl.PointToScreen(Point.Empty);
				for (Control control = this.hostControl; control != null; control = control.Parent)
				{
					if (control == this.hostControl.TopLevelControl)
					{
						break;
					}
					point.X += control.Location.X;
					point.Y += control.Location.Y;
				}
			}
			else
			{
				point = this.hostControl.Parent.PointToScreen(this.hostControl.Location);
			}
			PopupForm popupForm = this.FindPopupForm(band);
			if (popupForm != null)
			{
				location.X = popupForm.Location.X + pt.X;
				location.Y = popupForm.Location.Y + pt.Y;
			}
			return location;
		}
		/// <summary>
		/// Converts a band-local point to host-relative coordinates. Floating bands are converted
		/// through the screen, while docked bands only add the dock's location. For example, a dock
		/// at (0,24) and pt (5,3) give (5,27). A null band, an unknown area or a missing window or
		/// dock returns Point.Empty.
		/// </summary>
		internal Point GetDockedBandOffset(Point pt, DockableBand band)
		{
			Point location = Point.Empty;
			if (band == null)
			{
				return location;
			}
			Point point = this.hostControl.PointToScreen(Point.Empty);
			switch (band.DockingArea)
			{
			case DockAreaTypes.Floating:
			{
				FloatingWindow floatingWindow = this.FindFloatingForm(band);
				if (floatingWindow != null)
				{
					// Converts pt into host-relative coordinates by removing the host's client
					// origin on screen.
					location.X = pt.X + floatingWindow.Location.X + floatingWindow.BandOffset.X - point.X;
					location.Y = pt.Y + floatingWindow.Location.Y + floatingWindow.BandOffset.Y - point.Y;
				}
				break;
			}
			case DockAreaTypes.Top:
			case DockAreaTypes.Right:
			case DockAreaTypes.Bottom:
			case DockAreaTypes.Left:
			{
				Dock dock = this.GetDock(band.DockingArea);
				if (dock != null)
				{
					location.X = pt.X + dock.Location.X;
					location.Y = pt.Y + dock.Location.Y;
				}
				break;
			}
			}
			return location;
		}
		/// <summary>
		/// Host-relative position of a popup-local point, found as the popup form's location plus
		/// pt minus the host's client origin on screen. For example, a form at (400,300), pt (2,4)
		/// and an origin of (100,200) give (302,104).
		/// </summary>
		internal Point GetPopupBandOffset(Point pt, PopupBand band)
		{
			Point location = Point.Empty;
			if (band == null)
			{
				return location;
			}
			Point point = this.hostControl.PointToScreen(Point.Empty);
			PopupForm popupForm = this.FindPopupForm(band);
			if (popupForm != null)
			{
				location.X = pt.X + popupForm.Location.X - point.X;
				location.Y = pt.Y + popupForm.Location.Y - point.Y;
			}
			return location;
		}
		/// <summary>
		/// Inverse of GetDockedBandOffset: it turns a host-relative point back into band-local
		/// coordinates. Docked bands subtract the dock's location, so (5,27) with a dock at (0,24)
		/// returns (5,3).
		/// </summary>
		internal Point GetDockedBandReverseOffset(Point pt, DockableBand band)
		{
			Point location = Point.Empty;
			if (band == null)
			{
				return location;
			}
			Point point = this.hostControl.PointToScreen(Point.Empty);
			switch (band.DockingArea)
			{
			case DockAreaTypes.Floating:
			{
				FloatingWindow floatingWindow = this.FindFloatingForm(band);
				if (floatingWindow != null)
				{
					// This is the exact inverse of the floating case in GetDockedBandOffset.
					// Example: window X 300, band offset X 3, host client origin X 108; an offset
					// of 10 becomes 10+303-108 = 205, and 205 reverses to 205-303+108 = 10.
					location.X = pt.X - (floatingWindow.Location.X + floatingWindow.BandOffset.X - point.X);
					location.Y = pt.Y - (floatingWindow.Location.Y + floatingWindow.BandOffset.Y - point.Y);
				}
				break;
			}
			case DockAreaTypes.Top:
			case DockAreaTypes.Right:
			case DockAreaTypes.Bottom:
			case DockAreaTypes.Left:
			{
				Dock dock = this.GetDock(band.DockingArea);
				if (dock != null)
				{
					location.X = pt.X - dock.Location.X;
					location.Y = pt.Y - dock.Location.Y;
				}
				break;
			}
			}
			return location;
		}
	}
}
