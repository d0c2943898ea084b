/*
 * Builds and tears down the toolbar options popup, and merges a child form's menubar and toolbars
 * into this toolbar manager. ShowToolbarOptions assembles floatingToolbar, whose last tool opens a
 * menu of per-band submenus. For a docked band, RestoreRowTools moves the row's hidden tools in
 * ahead of that last tool and records each tool's pendingBand and pendingIndex, so
 * OnOptionsPopupClosed can put them back before it disposes the popup. MergeToolWindowBands and
 * MergeMdiChildBands pick a source form's manager, undo an earlier merge with UnmergeBands, copy
 * in or merge its bands, and then rebind submenus with FixSubBandReferences. State shared across
 * these calls lives in fields such as floatingToolbar, popupMenu, dockHostType, lastToolbarManager
 * and MergeChanged.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.Windows.Forms;

	/// <summary>
	/// This class manages the docking of Bands
	/// </summary>
	internal partial class BandLayoutManager : CollectionBase
	{
		/// <summary>
		/// Opens the options popup for bndCaller beside rcTBOptions. The popup is floatingToolbar,
		/// and its last tool opens curPopupMenu. That menu has one entry per customizable band
		/// (bndCaller alone when floating, each band of its row when docked), each with a submenu
		/// listing that band's tools checked by visibility, then a Customize item. The method ends
		/// by entering menu mode.
		/// </summary>
		internal void ShowToolbarOptions(Rectangle rcTBOptions, DockableBand bndCaller)
		{
			toolbarManager.SuspendLayout();
			// ptTBOptions is the anchor for every later placement: the ToolForm location and the
			// popup's computed position.
			Point ptTBOptions = GetDockedBandLocation(rcTBOptions.Location, bndCaller);
			// An existing popup is reused with its tools cleared, so the AddRemoveButtonsTool
			// added next is its only tool at this point.
			if (floatingToolbar == null)
			{
				floatingToolbar = new PopupToolbar();
			}
			else
			{
				floatingToolbar.Tools.Clear();
			}
			// Only a band whose overflow shows more tools has its hidden tools pulled into the
			// popup; the flag is used only in the docked branch.
			bool saveState = (bndCaller.ToolsOverflow == ToolOverflowTypes.DisplayMoreTools);

			// This tool stays last in floatingToolbar: hidden tools are inserted before it, and it
			// later gets curPopupMenu as its SubBand.
			AddRemoveButtonsTool menuSep = new AddRemoveButtonsTool();
			floatingToolbar.Tools.Add(menuSep);

			// OnOptionsPopupClosed returns borrowed tools to their bands and disposes the popup
			// and its menus.
			floatingToolbar.Close +=
				new ToolbarManagerEventHandler(OnOptionsPopupClosed);
			floatingToolbar.UiToolbarManager = ToolbarManager;
			floatingToolbar.Name = "ToolbarOptionsPopup";
			floatingToolbar.NeedsCalcSize = true;

			ToolbarManager.Bands.Add(floatingToolbar);

			PopupMenu curPopupMenu = new PopupMenu();
			curPopupMenu.suppressLayout = true;
			curPopupMenu.UiToolbarManager = toolbarManager;
			// One handler instance is shared by every tool entry; OnOptionsToolClick finds the
			// real tool through the entry's Tag.
			EventHandler xx = new EventHandler(OnOptionsToolClick);
			if (bndCaller.DockingArea == DockAreaTypes.Floating)
			{
				if (bndCaller.AllowCustomize)
				{
					PopupTool newMainTool = new PopupTool();
					newMainTool.Command = new Command();
					newMainTool.Command.Name = "DDCommand_" + bndCaller.Text;
					// A null or empty Text falls back to the band's Name for the entry label.
					if (bndCaller.Text == null || bndCaller.Text.Length == 0)
					{
						newMainTool.Text = bndCaller.Name;
					}
					else
					{
						newMainTool.Text = bndCaller.Text;
					}
					newMainTool.AdaptiveUICounter = 100;
					curPopupMenu.Tools.Add(newMainTool);

					PopupMenu subMenu = new PopupMenu();
					subMenu.suppressLayout = true;
					subMenu.UiToolbarManager = ToolbarManager;
					//Fill with popup tools
					int nToolsCount = bndCaller.Tools.Count;
					for (int refToolCount = 0; refToolCount < nToolsCount; refToolCount++)
					{
						Tool curTool = bndCaller.Tools[refToolCount];
						PopupButtonTool newChildTool = new PopupButtonTool();
						newChildTool.Command = new Command();
						newChildTool.Text = curTool.Text;
						// The source command's ShortcutDisplayText is carried over only when that
						// command has at least one shortcut.
						if (curTool.Command != null && curTool.Command.Shortcuts.Count > 0)
						{
							newChildTool.Command.Shortcuts.Add(
								new ShortcutKey("A",
								curTool.Command.ShortcutDisplayText, true, false, false));
						}
						newChildTool.Image = curTool.Image;
						// Checked mirrors the tool's current visibility; OnOptionsToolClick flips
						// both together.
						newChildTool.Command.Checked = curTool.Visible;
						newChildTool.AdaptiveUICounter = 100;
						newChildTool.Click += xx;
						// The Tag links the entry to the real tool; CopyToolImages and
						// OnOptionsToolClick both read it.
						newChildTool.Tag = curTool;
						subMenu.Tools.Add(newChildTool);
					}

					if (bndCaller.AllowReset)
					{
						ButtonTool tlRest = new ButtonTool();
						tlRest.AdaptiveUICounter = 100;
						// A separator appears above Reset only when tool entries sit above it.
						tlRest.BeginGroup = bndCaller.Tools.Count > 0;
						tlRest.Command = new Command();
						tlRest.Command.Name = "DDCommand_Reset";
						tlRest.Text = Localization.ResourceStrings.GetStringOrDefault("ResetToolbar", "&Reset Toolbar");
						tlRest.Tag = bndCaller;
						tlRest.Click += new EventHandler(OnResetClick);
						subMenu.Tools.Add(tlRest);
					}

					// CopyToolImages reads the band from this Tag and copies each image from the
					// tool held in the entry's Tag, so Reset, tagged with its band, is skipped.
					subMenu.Tag = bndCaller;
					subMenu.FullMenu = true;

					ToolbarManager.Bands.Add(subMenu);
					// OnOptionsPopupClosed reaches subMenu through this SubBand to remove and
					// dispose it.
					newMainTool.SubBand = subMenu;
				}
			}
			else
			{
				//Rows
				int nRowCount = bndCaller.RowLocation.Count;
				// Docked: one entry for each band in bndCaller's row, skipping bands that don't
				// allow customizing.
				for (int refRowNumber = 0; refRowNumber < nRowCount; refRowNumber++)
				{
					Band curBand = bndCaller.RowLocation[refRowNumber];
					if (curBand.AllowCustomize)
					{
						PopupTool newMainTool = new PopupTool();
						newMainTool.AdaptiveUICounter = 100;
						newMainTool.Command = new Command();
						newMainTool.Command.Name = "DDCommand_" + curBand.Text;
						if (curBand.Text == null || curBand.Text.Length == 0)
						{
							newMainTool.Text = curBand.Name;
						}
						else
						{
							newMainTool.Text = curBand.Text;
						}
						curPopupMenu.Tools.Add(newMainTool);
						PopupMenu subMenu = new PopupMenu();
						subMenu.suppressLayout = true;
						subMenu.UiToolbarManager = ToolbarManager;
						//Fill with popup tools
						int nToolsCount = curBand.Tools.Count;
						for (int refToolCount = 0; refToolCount < nToolsCount; refToolCount++)
						{
							Tool curTool = curBand.Tools[refToolCount];
							PopupButtonTool newChildTool = new PopupButtonTool();
							newChildTool.Command = new Command();
							newChildTool.Command.Checked = curTool.Visible;
							newChildTool.Text = curTool.Text;
							if (curTool.Command != null
								&& curTool.Command.Shortcuts.Count > 0)
							{
								newChildTool.Command.Shortcuts.Add(
									new ShortcutKey("A",
									curTool.Command.ShortcutDisplayText, true, false, false));
							}
							newChildTool.Image = curTool.Image;
							newChildTool.AdaptiveUICounter = 100;
							newChildTool.Click += xx;
							newChildTool.Tag = curTool;
							subMenu.Tools.Add(newChildTool);
						}

						// Whether Reset appears follows bndCaller.AllowReset for each band of the
						// row, while its Tag is the row's own band, so a click resets that band.
						if (bndCaller.AllowReset)
						{
							ButtonTool tlRest = new ButtonTool();
							tlRest.BeginGroup = curBand.Tools.Count > 0;
							tlRest.Command = new Command();
							tlRest.Command.Name = "DDCommand_Reset";
							tlRest.Text = Localization.ResourceStrings.GetStringOrDefault("ResetToolbar", "&Reset Toolbar");
							tlRest.Tag = curBand;
							tlRest.Click += new EventHandler(OnResetClick);
							subMenu.Tools.Add(tlRest);
						}

						subMenu.Tag = curBand;
						subMenu.FullMenu = true;
						ToolbarManager.Bands.Add(subMenu);
						newMainTool.SubBand = subMenu;
					}
				}
				// Runs after the menus are built and before the popup is sized, so nCount below
				// includes the moved hidden tools.
				RestoreRowTools(bndCaller.RowLocation, saveState);
			}
			ButtonTool toolCustomize = new ButtonTool();
			// BeginGroup sets Customize apart from the band entries above it.
			toolCustomize.BeginGroup = true;
			toolCustomize.AdaptiveUICounter = 100;
			toolCustomize.Command = new Command();
			toolCustomize.Command.Name = "DDCommand_Customize";
			toolCustomize.Click += new EventHandler(OnCustomizeClick);
			toolCustomize.Text =
				Localization.ResourceStrings.GetStringOrDefault(
				"CustomizeToolbarOptions", "&Customize...");
			curPopupMenu.Tools.Add(toolCustomize);
			UiToolbarManager tbmngr = ToolbarManager;
			tbmngr.Bands.Add(curPopupMenu);
			int nCount = floatingToolbar.Tools.Count;
			// nCount - 1 is the AddRemoveButtonsTool, since every hidden tool was inserted before
			// it.
			floatingToolbar.Tools[nCount - 1].SubBand = curPopupMenu;
			tbmngr.ResumeLayout(false);
			floatingToolbar.Refresh();

			// More than one tool means hidden tools were moved in. The popup then stops autosizing
			// and wraps its tools. It takes the last tool's width plus 6 and a fixed height of
			// 200, so a last tool 40 wide gives a 46 by 200 popup.
			if (nCount > 1)
			{
				floatingToolbar.Tools[nCount - 1].BeginGroup = true;
				floatingToolbar.ToolsOverflow = ToolOverflowTypes.WrapTools;
				floatingToolbar.AutoSize = false;

				Size size = Size.Empty;
				size.Width = floatingToolbar.Tools[nCount - 1].Size.Width + 6;
				size.Height = 200;
				floatingToolbar.Size = size;
				floatingToolbar.NeedsLocationSet = true;
				floatingToolbar.Refresh();
			}
			// Bottom places the popup below the options area; it becomes Top only when the screen
			// has no room below.
			ToolbarLayoutMode popupSide = ToolbarLayoutMode.Bottom;
			// In these two styles the ToolForm covers the options area at rcTBOptions size and
			// shows bndCaller, with SharedSide still Bottom at this point.
			if (ToolbarManager.ToolbarStyle ==
				ToolbarStyles.OfficeXP ||
				ToolbarManager.ToolbarStyle == ToolbarStyles.Windows)
			{
				Point ptBandForm = ptTBOptions;
				ToolPopupForm tpForm = ToolbarManager.ToolForm;
				tpForm.DisplayTool = null;
				tpForm.DisplayBand = bndCaller;
				tpForm.ClientSize = rcTBOptions.Size;
				tpForm.Location = ptBandForm;
				tpForm.SharedSide = popupSide;
				tpForm = null;
			}
			// The popup is kept inside the working area of the screen that holds the options
			// point.
			Screen currentScreen = Screen.FromPoint(ptTBOptions);
			Rectangle rectWorkArea = currentScreen.WorkingArea;
			// The popup's right edge lines up with the options area's right edge, and its top sits
			// one pixel above the area's bottom, so the two overlap. For example, an area at (500,
			// 100) sized 20 by 24 with a 46-wide popup gives (474, 123).
			Point ptFloat = Point.Empty;
			ptFloat.X = ptTBOptions.X
				+ rcTBOptions.Width - floatingToolbar.Size.Width;
			ptFloat.Y = ptTBOptions.Y + rcTBOptions.Height - 1;
			// A popup past the left edge is pinned to it; one past the right edge is shifted left
			// by exactly the overflow.
			if (ptFloat.X < rectWorkArea.Left)
			{
				ptFloat.X = rectWorkArea.Left;
			}
			else if ((ptFloat.X + floatingToolbar.Size.Width)
				> rectWorkArea.Right)
			{
				ptFloat.X = ptFloat.X - ((ptFloat.X + floatingToolbar.Size.Width)
					- rectWorkArea.Right);
			}
			if (ptFloat.Y < rectWorkArea.Top)
			{
				ptFloat.Y = rectWorkArea.Top;
			}
			else if ((ptFloat.Y + floatingToolbar.Size.Height)
				> rectWorkArea.Bottom)
			{
				// With no room below, the popup moves above the area. For example, with the area
				// at Y 900 and 24 high and the popup 200 high, Y goes from 923 to 923 - 224 + 2 =
				// 701, so the popup's bottom at 901 is one pixel below the area's top.
				ptFloat.Y = ptFloat.Y
					- ((rcTBOptions.Height + floatingToolbar.Size.Height)) + 2;
				popupSide = ToolbarLayoutMode.Top;
			}
			floatingToolbar.FloatLocation = ptFloat;
			// The show order depends on the side: above, the popup shows before the ToolForm;
			// below, the ToolForm shows first.
			if (popupSide == ToolbarLayoutMode.Top)
			{
				floatingToolbar.ShowWithAnimation(true);
			}

			if (ToolbarManager.ToolbarStyle ==
				ToolbarStyles.OfficeXP ||
				ToolbarManager.ToolbarStyle == ToolbarStyles.Windows)
			{
				ToolbarManager.ToolForm.Visible = true;
			}
			if (popupSide == ToolbarLayoutMode.Bottom)
			{
				floatingToolbar.ShowWithAnimation(true);
			}
			// Under keyboard navigation the first popup tool is raised and becomes the active
			// tool, with its parent as the active band.
			if (isKeyboardNavigating)
			{
				floatingToolbar.Tools[0].State = ToolState.Raised;
				activeTool = floatingToolbar.Tools[0];
				activeBand = activeTool.ParentBand;
			}
			// The last argument is true only when menu mode was not already on.
			EnterMenuModeCore(null, bndCaller, !InMenuMode);
		}

		/// <summary>
		/// Moves row's hidden tools into floatingToolbar ahead of its last tool, after first
		/// returning any tools an earlier call moved there. Each moved tool keeps pendingBand and
		/// pendingIndex, its home band and position, which this method and OnOptionsPopupClosed use
		/// to put it back. With grabHiddenTools false, earlier tools are still returned but nothing
		/// new is taken.
		/// </summary>
		private void RestoreRowTools(
			BandRow row, bool grabHiddenTools)
		{
			//Repopulate Customize tbOptions Form with the popup toolbars
			//
			//First Remove all of it but last tool
			floatingToolbar.Tools.OwnerBand = null;
			Tool curTool = null;
			// Stops with only the last tool left. Each tool goes back at pendingIndex, or is
			// appended when its band now has pendingIndex tools or fewer; for example,
			// pendingIndex 5 in a band of 3 tools appends it.
			while (floatingToolbar.Tools.Count > 1)
			{
				curTool = floatingToolbar.Tools[0];
				floatingToolbar.Tools.RemoveAt(0);

				if (curTool.pendingBand.Tools.Count <= curTool.pendingIndex)
				{
					curTool.pendingBand.Tools.Add(curTool);
				}
				else
				{
					curTool.pendingBand.Tools.Insert(curTool.pendingIndex, curTool);
				}
			}
			floatingToolbar.Tools.OwnerBand = floatingToolbar;

			int nRowCount = row.Count;
			for (int refRowNumber = 0; refRowNumber < nRowCount; refRowNumber++)
			{
				Band curBand = row[refRowNumber];
				if (refRowNumber == 0)
				{
					((DockableBand)curBand).LayoutToolsWrap(true);
					curBand.Refresh();
				}
				int nToolsCount = curBand.Tools.Count;
				curBand.Tools.OwnerBand = null;
				// Walking backwards keeps the indices of unvisited tools valid after RemoveAt, so
				// pendingIndex is each tool's original position. Each moved tool goes just before
				// the last popup tool, so a band's hidden tools A, B, C appear in the popup as C,
				// B, A.
				for (int refToolCount = nToolsCount - 1;
					refToolCount >= 0;
					refToolCount--)
				{
					curTool = curBand.Tools[refToolCount];
					if (grabHiddenTools)
					{
						if (!curTool.InternalVisibleTool)
						{
							curTool.pendingBand = curBand;
							curTool.pendingIndex = refToolCount;
							// InternalBand points the tool at the popup, while pendingBand keeps
							// its home band.
							curTool.InternalBand = floatingToolbar;

							curBand.Tools.RemoveAt(refToolCount);
							floatingToolbar.Tools.Insert(
								floatingToolbar.Tools.Count - 1,
								curTool);
						}
					}
				}
				curBand.Tools.OwnerBand = curBand;
			}
		}

		/// <summary>
		/// Refills floatingToolbar with clones of row's hidden tools and keeps its last tool.
		/// Unlike RestoreRowTools, removed tools are not put back anywhere and the band keeps its
		/// own tools. Clones go in forward order, so the band's order holds. With grabHiddenTools
		/// false, only the last tool remains.
		/// </summary>
		private void CopyHiddenToolsFromBand(Band row, bool grabHiddenTools)
		{
			//First Remove all of it but last tool
			floatingToolbar.Tools.OwnerBand = null;

			//Remove all menu items
			while (floatingToolbar.Tools.Count > 1)
			{
				floatingToolbar.Tools.RemoveAt(0);
			}
			floatingToolbar.Tools.OwnerBand = floatingToolbar;

			//Now if it's not empty see if there's anything to copy
			//
			int nToolsCount = row.Tools.Count;
			for (int refToolCount = 0;
				refToolCount < nToolsCount;
				refToolCount++)
			{
				Tool curTool = row.Tools[refToolCount];
				if (grabHiddenTools)
				{
					if (!curTool.InternalVisibleTool)
					{
						Tool newTool = curTool.Clone();
						floatingToolbar.Tools.Insert(
							floatingToolbar.Tools.Count - 1,
							newTool);
					}
				}
			}
		}

		/// <summary>
		/// Handles a click on a tool entry in an options submenu. It flips the visibility of the
		/// tool in the entry's Tag and, if the popup is showing, rebuilds its hidden tools from
		/// DockedBand. It then flips the entry's check to match and places the ToolForm at
		/// DockedBand's more-tools area again.
		/// </summary>
		private void OnOptionsToolClick(object sender, System.EventArgs e)
		{
			if (sender is PopupButtonTool)
			{
				PopupButtonTool curButton = (PopupButtonTool)sender;
				if (curButton.Tag is Tool)
				{
					//
					//Toggle the menu's visible property
					//
					((Tool)curButton.Tag).Visible = !((Tool)curButton.Tag).Visible;
				}

				if (floatingToolbar != null)
				{
					if (floatingToolbar.Visible == true)
					{
						// A band with no row gets clones of its hidden tools; a docked band has
						// its row's hidden tools moved in, as in ShowToolbarOptions.
						if (DockedBand.RowLocation == null)
						{
							CopyHiddenToolsFromBand(DockedBand, true);
						}
						else
						{
							RestoreRowTools(
								DockedBand.RowLocation, true);
						}

						floatingToolbar.Refresh();
					}
				}
				Command curCommand = curButton.Command;
				if (curCommand != null)
				{
					// The check was set from Visible when the entry was built, so flipping both
					// keeps them equal; refreshing the parent band repaints the mark.
					curCommand.Checked = !curCommand.Checked;
					curButton.ParentBand.NeedsInvalidate = true;
					curButton.ParentBand.Refresh();
				}
				if (DockedBand != null)
				{
					// The ToolForm goes to the screen point of DockedBand's MoreToolsArea, and the
					// form hosting floatingToolbar, if found, is repainted.
					Point ptPosition =
						GetDockedBandLocation(
						DockedBand.MoreToolsArea.Location,
						DockedBand);
					ToolPopupForm opForm = ToolbarManager.ToolForm;
					opForm.Location = ptPosition;
					opForm = null;
					PopupForm cPForm = FindPopupForm(floatingToolbar);
					if (cPForm != null)
					{
						cPForm.Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Leaves menu mode and returns any active tool to Normal before Customization is called,
		/// so no tool stays raised.
		/// </summary>
		private void OnCustomizeClick(object sender, System.EventArgs e)
		{
			ExitMenuMode();
			if (activeTool != null)
			{
				activeTool.State = ToolState.Normal;
				activeTool = null;
			}
			ToolbarManager.Customization();
		}

		/// <summary>
		/// Hides the options popup without disposing it. Each popup tool closes its dropdown and
		/// returns to Normal, and DockedBand returns to Normal. A visible ToolForm is hidden,
		/// removed as an owned form of the parent's form, and dropped from OwnedPopupForms.
		/// </summary>
		internal void HideOptionsPopup()
		{
			if (floatingToolbar != null)
			{
				int nToolsCount = floatingToolbar.Tools.Count;
				for (int refLoopInd = 0;
					refLoopInd < nToolsCount;
					refLoopInd++)
				{
					floatingToolbar.Tools[refLoopInd].HideDropdown();
					floatingToolbar.Tools[refLoopInd].State =
						ToolState.Normal;
				}
				floatingToolbar.Visible = false;
			}

			if (DockedBand != null)
			{
				DockedBand.State = PaneContentKind.Normal;
			}

			if (ToolbarManager.ToolForm.Visible)
			{
				ToolbarManager.ToolForm.Visible = false;
				if (ToolbarManager.Parent.FindForm() != null)
					ToolbarManager.Parent.FindForm().RemoveOwnedForm(ToolbarManager.ToolForm);
				ToolbarManager.OwnedPopupForms.Remove(ToolbarManager.ToolForm);
			}
		}

		/// <summary>
		/// Close handler wired in ShowToolbarOptions; it walks the popup's tools from the end. The
		/// last tool is disposed along with its options menu, each entry's submenu and all their
		/// tools, with each band removed from Bands before disposal. Every other tool is a borrowed
		/// hidden tool, inserted back into pendingBand at pendingIndex. The popup is then removed,
		/// disposed and set to null, so the next ShowToolbarOptions builds a new one.
		/// </summary>
		internal void OnOptionsPopupClosed(object sender,
			ToolbarManagerEventArgs e)
		{
			toolbarManager.SuspendLayout();
			if (floatingToolbar != null
				&& floatingToolbar.Tools != null)
			{
				ToolCollection tlToolsColl = floatingToolbar.Tools;
				int nToolsCount = tlToolsColl.Count;
				if (nToolsCount > 0)
				{
					floatingToolbar.WrapToolRows(true);
					for (int refLoopInd = nToolsCount - 1;
						refLoopInd >= 0;
						refLoopInd--)
					{
						Tool curTool = tlToolsColl[refLoopInd];
						if (refLoopInd == nToolsCount - 1)
						{
							if (curTool.SubBand != null)
							{
								int nSubCount = curTool.SubBand.Tools.Count;
								for (int refSubLoop = 0;
									refSubLoop < nSubCount;
									refSubLoop++)
								{
									Tool curSubTool =
										curTool.SubBand.Tools[refSubLoop];
									if (curSubTool.SubBand != null)
									{
										int nSubSubCount =
											curSubTool.SubBand.Tools.Count;
										for (int refSubSubLoop = 0;
											refSubSubLoop < nSubSubCount;
											refSubSubLoop++)
										{
											curSubTool.SubBand.
												Tools[refSubSubLoop].Dispose();
										}
										toolbarManager.Bands.Remove(curSubTool.SubBand);
										curSubTool.SubBand.Dispose();
									}
									curSubTool.Dispose();
								}
								toolbarManager.Bands.Remove(curTool.SubBand);
								curTool.SubBand.Dispose();
							}
							curTool.Dispose();
						}
						else
						{
							curTool.pendingBand.Tools.Insert(
								curTool.pendingIndex, curTool);
							curTool.NeedsCalcSize = true;
							// A returned tool stays marked as not visible and is flagged for
							// resizing, then redrawn.
							curTool.InternalVisibleTool = false;
							curTool.RefreshTool();
						}
					}
				}
				toolbarManager.Bands.Remove(floatingToolbar);
				floatingToolbar.Dispose();
				floatingToolbar = null;
			}
			toolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Disposes every tool of bandMenu, empties it and removes it from Bands; bandMenu itself
		/// stays undisposed.
		/// </summary>
		internal void OnContextMenuDisposed(object sender,
			ToolbarManagerEventArgs e)
		{
			toolbarManager.SuspendLayout();
			//Clean up
			int nItems = bandMenu.Tools.Count;
			for (int refLoopInd = 0;
				refLoopInd < nItems;
				refLoopInd++)
			{
				bandMenu.Tools[refLoopInd].Dispose();
			}
			bandMenu.Tools.Clear();
			ToolbarManager.Bands.Remove(bandMenu);
			toolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Close handler for the rename menu. Text typed into the DD_TB_RenameToolTextBox edit tool
		/// becomes contextMenuTool's Text, and contextMenuTool then becomes the active tool and is
		/// cleared. The menu's sub bands, commands and band leave the manager, and the handler
		/// detaches itself.
		/// </summary>
		internal void OnRenameToolClosed(object sender,
			ToolbarManagerEventArgs e)
		{
			toolbarManager.SuspendLayout();
			//Let's move the text box string to the tool we started with
			Tool menuEditTool = popupMenu.Tools["DD_TB_RenameToolTextBox"];
			// Nothing is copied when there is no context tool, no edit tool by that name, or the
			// text is unchanged.
			if (contextMenuTool != null && menuEditTool != null
				&& menuEditTool is EditTool
				&& ((EditTool)menuEditTool).
				TextBoxControl.Text != contextMenuTool.Text)
			{
				contextMenuTool.Text = ((EditTool)menuEditTool).TextBoxControl.Text;
			}
			if (contextMenuTool != null)
			{
				activeTool = contextMenuTool;
				contextMenuTool = null;
			}

			ToolCollection tlToolsColl = popupMenu.Tools;
			int nMenuEditItems = tlToolsColl.Count;
			//Clean up
			if (nMenuEditItems > 0)
			{
				//Clean up tool commands
				for (int refLoopInd = 0;
					refLoopInd < nMenuEditItems;
					refLoopInd++)
				{
					Tool curMenuItem = tlToolsColl[refLoopInd];
					if (curMenuItem.SubBand != null)
					{
						ToolbarManager.Bands.Remove(curMenuItem.SubBand);
					}
					Command curCommand = curMenuItem.Command;
					if (curCommand != null)
					{
						// A menu command may not be registered in Commands, so an IndexOf result
						// of -1 is skipped.
						int nIndex = toolbarManager.Commands.IndexOf(
							curMenuItem.Command);
						if (nIndex != -1)
						{
							toolbarManager.Commands.RemoveAt(nIndex);
						}
					}
				}
			}
			ToolbarManager.Bands.Remove(popupMenu);
			// Removing a new delegate for the same instance method works because delegates compare
			// by target and method, so a later Close of popupMenu does not run this cleanup again.
			popupMenu.Close -=
				new ToolbarManagerEventHandler(OnRenameToolClosed);
			toolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Same cleanup as OnRenameToolClosed without the text copy: each menu tool's sub band and
		/// registered command are removed, then the menu band, and the handler detaches itself.
		/// </summary>
		internal void OnContextMenuClosed(object sender,
			ToolbarManagerEventArgs e)
		{
			toolbarManager.SuspendLayout();

			//Clean up tool commands
			ToolCollection tlToolsColl = popupMenu.Tools;
			int nMenuEditItems = tlToolsColl.Count;
			if (nMenuEditItems > 0)
			{
				for (int refLoopInd = 0;
					refLoopInd < nMenuEditItems;
					refLoopInd++)
				{
					Tool curMenuItem = tlToolsColl[refLoopInd];
					if (curMenuItem.SubBand != null)
					{
						ToolbarManager.Bands.Remove(curMenuItem.SubBand);
					}
					Command curCommand = curMenuItem.Command;
					if (curCommand != null)
					{
						int nIndex = toolbarManager.Commands.IndexOf(
							curMenuItem.Command);
						if (nIndex != -1)
						{
							toolbarManager.Commands.RemoveAt(nIndex);
						}
					}
				}
			}
			ToolbarManager.Bands.Remove(popupMenu);
			popupMenu.Close -=
				new ToolbarManagerEventHandler(OnContextMenuClosed);
			toolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Same steps as OnContextMenuClosed; only the handler it detaches differs.
		/// </summary>
		internal void OnOptionsMenuClosed(object sender,
			ToolbarManagerEventArgs e)
		{
			toolbarManager.SuspendLayout();

			//Clean up tool commands
			ToolCollection tlToolsColl = popupMenu.Tools;
			int nMenuEditItems = tlToolsColl.Count;
			if (nMenuEditItems > 0)
			{
				for (int refLoopInd = 0;
					refLoopInd < nMenuEditItems;
					refLoopInd++)
				{
					Tool curMenuItem = tlToolsColl[refLoopInd];
					if (curMenuItem.SubBand != null)
					{
						ToolbarManager.Bands.Remove(curMenuItem.SubBand);
					}
					Command curCommand = curMenuItem.Command;
					if (curCommand != null)
					{
						int nIndex = toolbarManager.Commands.IndexOf(
							curMenuItem.Command);
						if (nIndex != -1)
						{
							toolbarManager.Commands.RemoveAt(nIndex);
						}
					}
				}
			}
			ToolbarManager.Bands.Remove(popupMenu);
			popupMenu.Close -=
				new ToolbarManagerEventHandler(OnOptionsMenuClosed);
			toolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Reset items carry their band in Tag, and that band raises its own reset; any other
		/// sender or Tag is ignored.
		/// </summary>
		internal void OnResetClick(object sender, System.EventArgs e)
		{
			if (sender is ButtonTool)
			{
				ButtonTool curButton = (ButtonTool)sender;
				if (curButton.Tag is Band)
				{
					Band curBand = curButton.Tag as Band;
					curBand.RaiseReset();
				}
			}
		}

		/// <summary>
		/// Gives each menu tool a copy of the image of the tool in its Tag. The tool's own image takes precedence
		/// over its command's, and neither leaves no image.
		/// </summary>
		internal void CopyToolImages(object sender,
			ToolbarManagerEventArgs e)
		{
			if (sender is PopupMenu)
			{
				PopupMenu curMenu = (PopupMenu)sender;
				if (curMenu.Tag is Band)
				{
					Band curBand = (Band)curMenu.Tag;
					if (curBand != null)
					{
						int nCtrlsCount = curMenu.Tools.Count;
						Bitmap bmTmp = null;
						for (int refCtrlInd = 0;
							refCtrlInd < nCtrlsCount;
							refCtrlInd++)
						{
							Tool curTool = curMenu.Tools[refCtrlInd].Tag as Tool;
							if (curTool == null)
							{
								continue;
							}
							if (curTool.Image != null)
							{
								bmTmp = curTool.Image as Bitmap;
								// new Bitmap gives the entry its own copy instead of sharing the
								// source's Bitmap instance.
								curMenu.Tools[refCtrlInd].Image =
									new Bitmap(bmTmp);
							}
							else if (curTool.Command != null
								&& curTool.Command.Image != null)
							{
								bmTmp = curTool.Command.Image as Bitmap;
								curMenu.Tools[refCtrlInd].Image =
									new Bitmap(bmTmp);
							}
							else
							{
								curMenu.Tools[refCtrlInd].Image = null;
							}
						}
						if (bmTmp != null)
						{
							bmTmp = null;
						}
					}
				}
				// FullMenu is set for any PopupMenu sender, even when its Tag holds no band.
				curMenu.FullMenu = true;
			}
		}

		/// <summary>
		/// Keeps a menubar in line with MenuVisibility. With no menubar, nothing happens when
		/// CanNavigate() is true or MenuVisibility is zero or less. Otherwise one is created at the
		/// top in row 0 with no padding and ForceRedraw set. A menubar with ForceRedraw set, as a
		/// created one has, is removed once MenuVisibility is zero; any other is flagged for size
		/// and location and refreshed.
		/// </summary>
		internal void RefreshMenubar()
		{
			Menubar curModMenuBand = FindMenubar();
			if (curModMenuBand == null)
			{
				if (CanNavigate())
				{
					return;
				}
				if (MenuVisibility > 0)
				{
					curModMenuBand = new Menubar();
					curModMenuBand.DockingArea = DockAreaTypes.Top;
					curModMenuBand.ForceRedraw = true;
					toolbarManager.Bands.Add(curModMenuBand);
					curModMenuBand.DockingRow = 0;
					curModMenuBand.DockingOffset = 0;
					curModMenuBand.ToolsHPadding = 0;
					curModMenuBand.ToolsVPadding = 0;
				}
				else
				{
					return;
				}

			}

			curModMenuBand.ShowWindowButtons = MenuVisibility != 0;
			if (!curModMenuBand.ShowWindowButtons && curModMenuBand.ForceRedraw)
			{
				toolbarManager.Bands.Remove(curModMenuBand);
				return;
			}

			curModMenuBand.NeedsCalcSize = true;
			curModMenuBand.NeedsLocationSet = true;
			curModMenuBand.Refresh();

		}

		/// <summary>
		/// Merges one tool window's toolbar manager into this one; the source is the manager of the
		/// last visible Form-hosting window in tlTWCol. An earlier merge is undone first. Menubar
		/// tools go into the base menubar. With MergeToolbars set, a toolbar missing here is copied
		/// in as a pinned band, and one found by name has its tools merged. Without a source, an
		/// earlier merge is undone and the merge state cleared.
		/// </summary>
		internal void MergeToolWindowBands(ToolWindowCollection tlTWCol)
		{
			if (InMenuMode)
			{
				ExitMenuMode();
			}
			toolbarManager.SuspendLayout();
			Menubar baseMerMenu = FindMenubar();

			Form currentMdiForm;

			if (this.hostControl is Form)
			{
				currentMdiForm = (Form)this.hostControl;
			}
			else
			{
				currentMdiForm = this.hostControl.FindForm();
			}

			// Recomputed on each call: true only if some window hosting a Form is visible.
			HasVisibleToolWindow = false;

			// With no host form nothing merges, but layout is resumed here and the band refresh at
			// the end still runs.
			if (currentMdiForm == null)
			{
				toolbarManager.ResumeLayout(false);
			}
			if (currentMdiForm != null)
			{
				Form firstWindowShowing = null;
				int twCount = tlTWCol.Count;
				for (int refLoopInd = 0;
					refLoopInd < twCount;
					refLoopInd++)
				{
					ToolWindow curTW = tlTWCol[refLoopInd];
					Form afterFrame = null;
					if (curTW.HostedControl != null
						&& curTW.HostedControl is Form)
					{
						afterFrame = (Form)curTW.HostedControl;
					}
					if (afterFrame != null)
					{
						UiToolbarManager afterToolsMngr = FindToolbarManager(afterFrame);
						// Each hosted form's manager is flagged once for a pending redraw; one
						// already pending is left alone.
						if (afterToolsMngr != null
							&& !afterToolsMngr.BandDockManager.RedrawPending)
						{
							afterToolsMngr.BandDockManager.RedrawPending = true;
							afterToolsMngr.AutoRedraw = true;
						}
						// firstWindowShowing ends as the last visible form in collection order,
						// since later ones overwrite it.
						if (afterFrame.Visible)
						{
							firstWindowShowing = afterFrame;
							HasVisibleToolWindow = true;
						}
					}
				}
				UiToolbarManager newToolsMngr = FindToolbarManager(firstWindowShowing);
				if (newToolsMngr != null)
				{
					newToolsMngr.SuspendLayout();
					// With the same form type as the previous merge, UnmergeBands(false) keeps
					// pinned dockable bands but empties them, so the loop below finds them by name
					// and merges tools into them. A different type removes pinned bands
					// altogether.
					if (dockHostType != null)
					{
						if (dockHostType.Equals(firstWindowShowing.GetType()))
						{
							if (MergeChanged)
							{
								UnmergeBands(false);
								MergeChanged = false;
							}
						}
						else
						{
							if (MergeChanged)
							{
								UnmergeBands(true);
								MergeChanged = false;
							}
						}
					}
					// lastToolbarManager is where UnmergeBands copies settings back to;
					// dockHostType drives the type test on the next call.
					lastToolbarManager = newToolsMngr;
					dockHostType = firstWindowShowing.GetType();
					twCount = newToolsMngr.Bands.Count;
					for (int refLoopInd = 0;
						refLoopInd < twCount;
						refLoopInd++)
					{
						Band curModBand = newToolsMngr.Bands[refLoopInd];
						if (curModBand is Menubar)
						{
							if (baseMerMenu != null)
							{
								toolbarManager.SuspendLayout();
								// A child menubar merges only when this manager has a menubar;
								// otherwise it is skipped and does not set MergeChanged.
								MergeMenubarTools(baseMerMenu, curModBand as Menubar);
								baseMerMenu.ShowWindowButtons = !(MenuVisibility == 0);
								baseMerMenu.NeedsCalcSize = true;
								baseMerMenu.NeedsLocationSet = true;
								baseMerMenu.NeedsInvalidate = true;
								MergeChanged = true;
							}

						}
						else if (newToolsMngr.MergeToolbars
							&& curModBand is Toolbar)
						{
							Toolbar curModToolbar = curModBand as Toolbar;
							Band foundBandInBase = toolbarManager.Bands.FindBandByName(curModToolbar.Name);
							if (foundBandInBase == null)
							{
								// A toolbar with no same-named band here is copied. isPinned marks
								// it as brought in by merging, which is how UnmergeBands finds it.
								Toolbar newToolBand = new Toolbar(curModToolbar);
								newToolBand.isPinned = true;
								newToolBand.NeedsCalcSize = false;
								newToolBand.NeedsInvalidate = false;
								newToolBand.NeedsLocationSet = false;
								toolbarManager.Bands.Add(newToolBand);
								// A visible copy enters its dock at DockingRow, and the rows are
								// sorted and repositioned; a floating copy is shown and refreshed
								// instead.
								if (newToolBand.Visible)
								{
									Dock newDock = null;
									newDock = GetDock(newToolBand.DockingArea);
									if (newDock != null)
									{
										newDock.InsertBandIntoRow(newToolBand, false, newToolBand.DockingRow, false, false);
										newToolBand.NeedsLocationSet = true;
										newToolBand.NeedsCalcSize = true;
										newToolBand.RowLocation.SortBands();
										newDock.PositionRows();
									}
									else if (newToolBand.DockingArea == DockAreaTypes.Floating)
									{
										newToolBand.NeedsLocationSet = true;
										newToolBand.NeedsCalcSize = true;
										newToolBand.NeedsInvalidate = false;
										newToolBand.Visible = true;
										newToolBand.NeedsInvalidate = false;
										newToolBand.Refresh();
									}

									newToolBand.NeedsLocationSet = true;
									newToolBand.NeedsCalcSize = true;
									newToolBand.NeedsInvalidate = true;
								}
								MergeChanged = true;
							}
							else if (foundBandInBase is Toolbar)
							{
								toolbarManager.SuspendLayout();
								MergeToolbarTools(foundBandInBase as Toolbar, curModBand as Toolbar);
								foundBandInBase.NeedsLocationSet = true;
								foundBandInBase.NeedsCalcSize = true;
								foundBandInBase.NeedsInvalidate = true;
								MergeChanged = true;
							}
						}
					}
					toolbarManager.ResumeLayout(false);
					newToolsMngr.ResumeLayout(false);
					// When nothing was merged, no source manager is kept.
					if (!MergeChanged)
					{
						lastToolbarManager = null;
					}
				}
				else
				{
					// No source manager: the previous merge, if any, is undone with its pinned
					// bands removed.
					dockHostType = null;
					if (MergeChanged)
					{
						UnmergeBands(true);
					}
					MergeChanged = false;
					lastToolbarManager = null;
					toolbarManager.ResumeLayout(false);
					if (baseMerMenu != null && HasVisibleToolWindow)
					{
						baseMerMenu.NeedsCalcSize = true;
						baseMerMenu.NeedsLocationSet = true;
					}
				}
			}
			// Each toolbar and menubar here is recalculated and refreshed, and its tools' submenus
			// are rebound to bands of this manager.
			int nBndsCount = toolbarManager.Bands.Count;
			for (int refLoopInd = 0;
				refLoopInd < nBndsCount;
				refLoopInd++)
			{
				Band curBand = toolbarManager.Bands[refLoopInd];
				if (curBand is DockableBand)
				{
					if (curBand is Toolbar || curBand is Menubar)
					{
						curBand.NeedsLocationSet = true;
						curBand.NeedsCalcSize = true;
						curBand.Refresh();
						FixSubBandReferences(curBand);
					}
				}
			}
			toolbarManager.RefreshDockLayout();
		}

		/// <summary>
		/// Same merge as MergeToolWindowBands, with MDI children as the source. Each child's
		/// manager syncs its MDI state, and any visible child sets HasVisibleToolWindow. The bands
		/// of the active MDI child's manager are merged in; if that child has no manager, an
		/// earlier merge is undone.
		/// </summary>
		internal void MergeMdiChildBands()
		{
			if (InMenuMode)
			{
				ExitMenuMode();
			}
			toolbarManager.SuspendLayout();
			Menubar baseMerMenu = FindMenubar();

			Form currentMdiForm;

			if (this.hostControl is Form)
			{
				currentMdiForm = (Form)this.hostControl;
			}
			else
			{
				currentMdiForm = this.hostControl.FindForm();
			}

			HasVisibleToolWindow = false;

			if (currentMdiForm != null)
			{
				foreach (Form frmChld in currentMdiForm.MdiChildren)
				{
					UiToolbarManager afterToolsMngr = FindToolbarManager(frmChld);
					if (afterToolsMngr != null)
					{
						afterToolsMngr.BandDockManager.SyncMdiState();
					}
					if (frmChld != null && frmChld.Visible)
					{
						HasVisibleToolWindow = true;
					}
				}
				// The active child is the source, not the last visible one.
				Form firstWindowShowing = currentMdiForm.ActiveMdiChild;
				UiToolbarManager newToolsMngr = FindToolbarManager(firstWindowShowing);
				if (newToolsMngr != null)
				{
					newToolsMngr.SuspendLayout();
					if (dockHostType != null)
					{
						if (dockHostType.Equals(firstWindowShowing.GetType()))
						{
							if (MergeChanged)
							{
								UnmergeBands(false);
								MergeChanged = false;
							}
						}
						else
						{
							if (MergeChanged)
							{
								UnmergeBands(true);
								MergeChanged = false;
							}
						}
					}
					lastToolbarManager = newToolsMngr;
					dockHostType = firstWindowShowing.GetType();
					int twCount = newToolsMngr.Bands.Count;
					for (int refLoopInd = 0;
						refLoopInd < twCount;
						refLoopInd++)
					{
						Band curModBand = newToolsMngr.Bands[refLoopInd];
						if (curModBand is Menubar)
						{
							if (baseMerMenu != null)
							{
								toolbarManager.SuspendLayout();
								MergeMenubarTools(baseMerMenu, curModBand as Menubar);
								baseMerMenu.ShowWindowButtons = !(MenuVisibility == 0);
								baseMerMenu.NeedsCalcSize = true;
								baseMerMenu.NeedsLocationSet = true;
								baseMerMenu.NeedsInvalidate = true;
								MergeChanged = true;
							}

						}
						else if (newToolsMngr.MergeToolbars
							&& curModBand is Toolbar)
						{
							Toolbar curModToolbar = curModBand as Toolbar;
							Band foundBandInBase = toolbarManager.Bands.FindBandByName(curModToolbar.Name);
							if (foundBandInBase == null)
							{
								Toolbar newToolBand = new Toolbar(curModToolbar);
								newToolBand.isPinned = true;
								newToolBand.NeedsCalcSize = false;
								newToolBand.NeedsInvalidate = false;
								newToolBand.NeedsLocationSet = false;
								toolbarManager.Bands.Add(newToolBand);
								if (newToolBand.Visible)
								{
									Dock newDock = null;
									newDock = GetDock(newToolBand.DockingArea);
									if (newDock != null)
									{
										newDock.InsertBandIntoRow(newToolBand, false, newToolBand.DockingRow, false, false);
										newToolBand.NeedsLocationSet = true;
										newToolBand.NeedsCalcSize = true;
										newToolBand.RowLocation.SortBands();
										newDock.PositionRows();
									}
									else if (newToolBand.DockingArea == DockAreaTypes.Floating)
									{
										newToolBand.NeedsLocationSet = true;
										newToolBand.NeedsCalcSize = true;
										newToolBand.NeedsInvalidate = false;
										newToolBand.Visible = true;
										newToolBand.NeedsInvalidate = false;
										newToolBand.Refresh();
									}

									newToolBand.NeedsLocationSet = true;
									newToolBand.NeedsCalcSize = true;
									newToolBand.NeedsInvalidate = true;
								}
								MergeChanged = true;
							}
							else if (foundBandInBase is Toolbar)
							{
								toolbarManager.SuspendLayout();
								MergeToolbarTools(foundBandInBase as Toolbar, curModBand as Toolbar);
								foundBandInBase.NeedsLocationSet = true;
								foundBandInBase.NeedsCalcSize = true;
								foundBandInBase.NeedsInvalidate = true;
								MergeChanged = true;
							}
						}
					}
					toolbarManager.ResumeLayout(false);
					newToolsMngr.ResumeLayout(false);
					if (!MergeChanged)
					{
						lastToolbarManager = null;
					}
				}
				else
				{
					dockHostType = null;
					if (MergeChanged)
					{
						UnmergeBands(true);
					}
					MergeChanged = false;
					lastToolbarManager = null;
					toolbarManager.ResumeLayout(false);
					if (baseMerMenu != null && HasVisibleToolWindow)
					{
						baseMerMenu.NeedsCalcSize = true;
						baseMerMenu.NeedsLocationSet = true;
					}
				}
			}
			int nBndsCount = toolbarManager.Bands.Count;
			for (int refLoopInd = 0;
				refLoopInd < nBndsCount;
				refLoopInd++)
			{
				Band curBand = toolbarManager.Bands[refLoopInd];
				if (curBand is DockableBand)
				{
					if (curBand is Toolbar || curBand is Menubar)
					{
						curBand.NeedsLocationSet = true;
						curBand.NeedsCalcSize = true;
						curBand.Refresh();
						FixSubBandReferences(curBand);
					}
				}
			}
			toolbarManager.RefreshDockLayout();
		}

		/// <summary>
		/// Undoes a merge, walking bands from the end so RemoveAt leaves unvisited indices valid.
		/// With removeBands set, pinned bands are removed; dockable ones first copy settings to the
		/// same-named band in lastToolbarManager and leave their dock or floating state. A locked
		/// band not removed gets its MergedTools back. With removeBands clear, a pinned dockable
		/// band not locked is emptied but kept, and other pinned bands are removed.
		/// </summary>
		private void UnmergeBands(bool removeBands)
		{
			int nBndsCount = toolbarManager.Bands.Count;
			for (int refLoopInd = nBndsCount - 1;
				refLoopInd >= 0;
				refLoopInd--)
			{
				Band curBand = toolbarManager.Bands[refLoopInd];
				bool isExt = curBand.isPinned;
				bool merged = curBand.isLocked;
				if (removeBands && isExt != false)
				{
					if (curBand is DockableBand)
					{
						DockableBand curDb = curBand as DockableBand;
						if (lastToolbarManager != null)
						{
							// CopySettingsFrom carries this band's settings back to the source
							// manager's band of the same name.
							Band foundTBandInMngr =
								lastToolbarManager.Bands[curDb.Name];
							if (foundTBandInMngr != null && foundTBandInMngr is DockableBand)
							{
								((DockableBand)foundTBandInMngr).CopySettingsFrom(curDb);
							}
						}
						Dock dock = GetDock(curDb.DockingArea);
						if (dock != null)
						{
							dock.DockedBands.Remove(curDb);
							dock.Rows.DetachBand(curDb);
							// The band leaves its dock's list and rows before Bands; the dock is
							// then resized and repainted.
							toolbarManager.Bands.RemoveAt(refLoopInd);
							dock.UpdateDockSize(false);
							dock.Invalidate();
							dock.Update();
						}
						else if (curDb.DockingArea == DockAreaTypes.Floating)
						{
							curDb.Visible = false;
							toolbarManager.Bands.RemoveAt(refLoopInd);
							curDb.ReparentAllTools();
						}
					}
					else
					{
						toolbarManager.Bands.RemoveAt(refLoopInd);
					}
				}
				else if (merged)
				{
					//Remove tool collection
					curBand.Tools.Clear();
					//Add back all merged tools
					int nMrgCnt = curBand.MergedTools.Count - 1;
					for (int refInd = nMrgCnt;
						refInd >= 0;
						refInd--)
					{
						Tool curTool = curBand.MergedTools[refInd];
						curBand.MergedTools.RemoveAt(refInd);
						curBand.Tools.Add(curTool);
					}
					curBand.isLocked = false;
					curBand.NeedsCalcSize = true;
					curBand.NeedsLocationSet = true;
					curBand.NeedsInvalidate = true;
				}
				else if (isExt && curBand is DockableBand)
				{
					//Remove tool collection
					curBand.Tools.Clear();
				}
				else if (isExt)
				{
					toolbarManager.Bands.RemoveAt(refLoopInd);
				}
			}
		}

		/// <summary>
		/// Rebinds each tool's SubBand, recursively, to the PopupBand of the same name in this
		/// manager's Bands, or to null when there is none. Each kept sub band is pointed at this
		/// manager, so copied tools open submenus registered here.
		/// </summary>
		private void FixSubBandReferences(Band checkBand)
		{
			int nBndsCount = checkBand.Tools.Count;
			for (int refLoopInd = 0;
				refLoopInd < nBndsCount;
				refLoopInd++)
			{
				Tool curTool = checkBand.Tools[refLoopInd];
				if (curTool != null && curTool.SubBand != null)
				{
					Band forChildBand = toolbarManager.Bands.FindBandByName(curTool.SubBand.Name);
					if (forChildBand != null && forChildBand is PopupBand)
					{
						curTool.SubBand = forChildBand as PopupBand;
					}
					else
					{
						curTool.SubBand = null;
					}
					if (curTool.SubBand != null)
					{
						curTool.SubBand.UiToolbarManager = toolbarManager;
						FixSubBandReferences(curTool.SubBand);
					}
				}
			}
		}
	}
}
