using System;
using System.Collections;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.ComponentModel;
using System.Security.Permissions;
using System.Security;
using System.Text.RegularExpressions;

using Localization;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class BandLayoutManager : System.Collections.CollectionBase
	{
		#region menu_at_band_location

		/// <summary>
		/// Creates and shows popup menu to toggle visibility of the various bands that can have their Visible property set to false.
		/// </summary>
		internal void ShowBandsMenu()
		{
			// Layout stays suspended while the menu is filled and is resumed without a layout pass
			// before the menu is shown.
			this.toolbarManager.SuspendLayout();			
			if (this.bandMenu == null)
			{		
				this.bandMenu = new PopupMenu();
				this.bandMenu.suppressLayout = true;
				this.bandMenu.UiToolbarManager = this.ToolbarManager;
				this.bandMenu.Close += new ToolbarManagerEventHandler(this.OnContextMenuDisposed);
			}

			// The menu is added to the bands before the loop, so the count taken below includes
			// the menu itself.
			this.ToolbarManager.Bands.Add(this.bandMenu);

			int i, z;
			// The band count is read once, before any tools are added.
			for(i = this.ToolbarManager.Bands.Count, z = 0; z < i; z++)
			{
				Band aad = this.ToolbarManager.Bands[z];
				if (null != aad)
				{
					if (aad is DockableBand)
					{
						DockableBand dockableBand = aad as DockableBand;

						// If hiding is not allowed, the user cannot hide it and thus will not be able to see it in the menu and show it again.
						if (dockableBand.AllowHide)
						{
							// Get the display text.
							string str = dockableBand.Text;
							if (null == str || str.Length == 0)
							{
								// Get the display text.
								str = dockableBand.Name;
								if (null == str || str.Length == 0)
								{
									// Cannot show this menu item without a text.
									continue;
								}
							}

							// Create a tool with the display text.
							ButtonTool tl = new ButtonTool();
							// Each band gets its own command so its check mark reflects only that
							// band's visibility.
							tl.Command = new Command();
							tl.Command.Checked = dockableBand.Visible;

							tl.Text = str;
							tl.Click += new System.EventHandler(this.ToggleBandVisibility);

							// Loads a reference to the actual object on the tool.
							tl.Tag = aad;
											
							// Puts it on the list.
							this.bandMenu.Tools.Add(tl);
						}
					}
				}
			}

			if (this.toolbarManager.AllowCustomize)
			{
				// Create the customize item.
				ButtonTool tlseperator = new ButtonTool();
				tlseperator.BeginGroup = true;
				tlseperator.AdaptiveUICounter = 100;
				tlseperator.Command = new Command();
				tlseperator.Command.Name = "DDCommand_Customize";
				tlseperator.Click += new System.EventHandler(this.OnCustomizeClick);
				tlseperator.Text = ResourceStrings.GetStringOrDefault("CustomizeToolbarList", "&Customize...");
				this.bandMenu.Tools.Add(tlseperator);
			}

			this.bandMenu.FullMenu = true;
			this.toolbarManager.ResumeLayout(false);
			// When the show event is declined, the close handler is called directly so the same
			// cleanup runs as when the menu closes.
			if (this.toolbarManager.RaiseToolbarsListShow(this.bandMenu))
			{
				// With no hideable, named bands and customizing not allowed, the menu is empty and
				// is not shown.
				if (this.bandMenu.Tools.Count  > 0)
					this.bandMenu.Show();
			}
			else
			{
				this.OnContextMenuDisposed(this.toolbarManager, new ToolbarManagerEventArgs());
			}
		}

		private void ToggleBandVisibility(object sender, System.EventArgs e)
		{
			if (sender is Tool)
			{
				Tool tool = sender as Tool;
				if (tool.Tag is Band)
				{
					// Flips the visible property of the band.
					((Band)tool.Tag).Visible = !((Band)tool.Tag).Visible;
					tool.Command.Checked = !tool.Command.Checked;
				}		
			}
		}
		
		#endregion 
		#region member_presentation_menu

		/// <summary>
		/// Builds the context menu for the active tool and shows it if the manager allows it.
	    /// </summary>
	    /// <param name="ptLoc"></param>
	    internal void ShowToolMenu(System.Drawing.Point ptLoc)
		{
			// This is here basically to improve speed when opening the context menu.
			this.toolbarManager.SuspendLayout();

			if (null == BuildToolMenu())
			{
				this.toolbarManager.ResumeLayout(false);
				return;
			}

		    // A declined show runs the close handler directly, as in ShowBandsMenu.
		    if ((this.toolbarManager.RaiseCustomizeMenuShow(this.popupMenu)))
		    {
				this.popupMenu.Show(ptLoc);
		    }
		    else 
		    {
				OnRenameToolClosed(this.toolbarManager, new ToolbarManagerEventArgs());
		    }
		}

		#endregion 
			
	    /// <summary>
	    /// Popup a context menu for the tool present the user with the various options
	    /// </summary>
	    internal PopupMenu BuildToolMenu()
		{
			// Prefer the manager's active tool and fall back to the tool saved before activation.
			// With neither there is nothing to customize and null is returned.
			this.contextMenuTool = this.toolbarManager.ActiveTool;

			// Usually the active tools will be null because the click doesn't actually activate them.
			// Use the saved preactivated tool.
			if (null == this.contextMenuTool)
				this.contextMenuTool = this.activeTool;

		    if (null == this.contextMenuTool)
		    {
		        return null;
		    }

			// Cleared so the next menu does not reuse this pre-activated tool; the tool for this
			// menu is held in contextMenuTool.
			this.activeTool = null;
			
			if (null == this.popupMenu)
			{
				this.popupMenu = new PopupMenu();
				this.popupMenu.suppressLayout = true;
				this.popupMenu.UiToolbarManager = this.ToolbarManager;
			}
			else
			{
				this.popupMenu.Tools.Clear();
			}

			// Both this method and ShowNewToolMenu reuse the same popupMenu; only its tool list is
			// cleared before it is refilled.
			this.popupMenu.Close += new ToolbarManagerEventHandler(this.OnRenameToolClosed);
			System.EventHandler ehandler = new System.EventHandler(this.HandleToolCommand);

			this.ToolbarManager.Bands.Add(this.popupMenu);

			// Reset
			ButtonTool tlReset = new ButtonTool();
			tlReset.BeginGroup = true;
			tlReset.Command = new Command();
			tlReset.Command.Name = "DD_CmdReset";
			tlReset.Command.UiToolbarManager = this.ToolbarManager;
			tlReset.Text = ResourceStrings.GetStringOrDefault("ResetTool", "&Reset");
			tlReset.Click += ehandler;
			this.popupMenu.Tools.Add(tlReset);

			// Delete
			ButtonTool tlDelete = new ButtonTool();
			tlDelete.Command = new Command();
			tlDelete.Command.Name = "DD_CmdDelete";
			tlDelete.Command.UiToolbarManager = this.ToolbarManager;
			tlDelete.Text = ResourceStrings.GetStringOrDefault("DeleteTool", "&Delete");
			tlDelete.Click += ehandler;
			this.popupMenu.Tools.Add(tlDelete);

			// Rename
			EditTool edRename = new EditTool();	
			edRename.ShowDropdownArrow = false;
			edRename.Name = "DD_TB_RenameToolTextBox";
			edRename.Text = ResourceStrings.GetStringOrDefault("RenameTool", "&Name");
			edRename.CaptionStyle = ToolCaptionStyles.IconAndText;
			// The rename box starts with the tool's current caption.
			edRename.TextBoxControl.Text = this.contextMenuTool.Text;
			edRename.BeginGroup = true;
			this.popupMenu.Tools.Add(edRename);

			// CopyButtonImage
			ButtonTool tlCopyButtonImage = new ButtonTool();
			tlCopyButtonImage.Command = new Command();
			tlCopyButtonImage.Command.Name = "DD_CmdCopyButtonImage";
			// Copying is offered only when the tool has an image.
			tlCopyButtonImage.Command.Enabled = (null != this.contextMenuTool.Image);
			tlCopyButtonImage.Command.UiToolbarManager = this.ToolbarManager;
		
			tlCopyButtonImage.Text = ResourceStrings.GetStringOrDefault("CopyToolImage", "&Copy Button Image");
			tlCopyButtonImage.BeginGroup = true;
			tlCopyButtonImage.Click += ehandler;
			this.popupMenu.Tools.Add(tlCopyButtonImage);

			// PasteButtonImage
			ButtonTool tlPasteButtonImage = new ButtonTool();
			tlPasteButtonImage.Command = new Command();
			tlPasteButtonImage.Command.Name = "DD_CmdPasteButtonImage";
			tlPasteButtonImage.Command.UiToolbarManager = this.ToolbarManager;
			// Only enable the paste command if there is bitmap data in the clipboard.
			tlPasteButtonImage.Command.Enabled = Clipboard.GetDataObject().GetDataPresent(typeof(System.Drawing.Bitmap));

			tlPasteButtonImage.Text = ResourceStrings.GetStringOrDefault("PasteToolImage", "&Paste Button Image");
			tlPasteButtonImage.Click += ehandler;
			this.popupMenu.Tools.Add(tlPasteButtonImage);

			// ResetButtonImage
			ButtonTool tlResetButtonImage = new ButtonTool();
			tlResetButtonImage.Command = new Command();
			tlResetButtonImage.Command.Name = "DD_CmdResetButtonImage";
			tlResetButtonImage.Command.UiToolbarManager = this.ToolbarManager;
		
			tlResetButtonImage.Text = ResourceStrings.GetStringOrDefault("ResetToolImage", "&Reset Button Image");
			tlResetButtonImage.Click += ehandler;
			this.popupMenu.Tools.Add(tlResetButtonImage);

			// EditButtonImage
			ButtonTool tlEditButtonImage = new ButtonTool();
			tlEditButtonImage.Command = new Command();
			tlEditButtonImage.Command.Name = "DD_CmdEditButtonImage";
			tlEditButtonImage.Command.UiToolbarManager = this.ToolbarManager;
		
			tlEditButtonImage.Text = ResourceStrings.GetStringOrDefault("EditToolImage", "&Edit Button Image");
			tlEditButtonImage.Click += ehandler;
			this.popupMenu.Tools.Add(tlEditButtonImage);

			// ChangeButtonImage
			PopupTool tlChangeButtonImage = new PopupTool();
			tlChangeButtonImage.Command = new Command();
			tlChangeButtonImage.Command.UiToolbarManager = this.ToolbarManager;
			tlChangeButtonImage.Text = ResourceStrings.GetStringOrDefault("ChangeToolImage", "&Change Button Image");
			tlChangeButtonImage.Click += ehandler;
			this.popupMenu.Tools.Add(tlChangeButtonImage);

			// The image submenu is built only when there are customize images; otherwise the entry
			// stays in the menu, disabled.
			if (this.ToolbarManager.CustomizeImages.Images.Count > 0)
			{			
				// Create the sub bar with our popup tools.
				this.popupToolbar = new PopupToolbar();
				this.popupToolbar.AutoSize = false;
				this.popupToolbar.UiToolbarManager = this.ToolbarManager;
				this.popupToolbar.Open += new ToolbarManagerEventHandler(this.RefreshImageToolbar);
				this.popupToolbar.ToolsOverflow = ToolOverflowTypes.WrapTools;
				tlChangeButtonImage.SubBand = this.popupToolbar;

				// We need to create a sigle command for all the popup sub menu items.
				Command cmdChangeImage = new Command();
				cmdChangeImage.Name = "DD_CmdChangeImage";

				// Create the tools for each custom bitmap.
				int intCount = this.ToolbarManager.CustomizeImages.Images.Count;
				for (int intImage = 0; intImage < intCount; intImage++)
				{
					// The buttons are created without images; RefreshImageToolbar fills them by
					// position each time the sub bar opens.
					ButtonTool tl = new ButtonTool();
					tl.Command = cmdChangeImage;
					tl.Click += ehandler;
					this.popupToolbar.Tools.Add(tl);
				}		

				// We need to try to get the bounds of the toolbar to fit the number of items in the list. There will be no auto-sizing.
				double dblTemp = Math.Sqrt(intCount);
				int intTemp = Convert.ToInt32(dblTemp);
				int intHeight = intTemp * (this.ToolbarManager.CustomizeImages.ImageSize.Height + 5);

				if (dblTemp > intTemp)
					intTemp ++;

				int intWidth = intTemp * (this.ToolbarManager.CustomizeImages.ImageSize.Width + 5);

				// Add some padding.
				intWidth = intWidth + 10;
				intHeight = intHeight + 10;

				Size sz = Size.Empty;
				sz.Width = intWidth;
				sz.Height = intHeight;
				this.popupToolbar.Size = sz;

				// Add the popup toolbar to the bands collection of the manager.
				this.ToolbarManager.Bands.Add(this.popupToolbar);
				this.popupToolbar.Refresh();
			}
			else
			{
				tlChangeButtonImage.Command.Enabled = false;
			}

			// Create the radio buttons (using a tools and adding it to a dropdown.
			ButtonTool tlDefaultStyle = new ButtonTool();
			tlDefaultStyle.Command = new Command();
			tlDefaultStyle.Command.UiToolbarManager = this.ToolbarManager;
		
			tlDefaultStyle.Command.Name = "DD_CmdDefaultStyle";
			// The four caption-style commands share the group "StyleGroup" and only the one
			// matching the tool's current style starts checked.
			tlDefaultStyle.Command.Group = "StyleGroup";

			tlDefaultStyle.Command.Checked = (this.contextMenuTool.CaptionStyle == ToolCaptionStyles.Default);
			tlDefaultStyle.Text = ResourceStrings.GetStringOrDefault("DefaultToolStyle", "&Default Style");

			tlDefaultStyle.BeginGroup = true;
			tlDefaultStyle.Click += ehandler;
			this.popupMenu.Tools.Add(tlDefaultStyle);

			// Create the radio buttons (using a tools and adding it to a dropdown.
			ButtonTool tlAlwaysTextStyle = new ButtonTool();
			tlAlwaysTextStyle.Command = new Command();
			tlAlwaysTextStyle.Command.UiToolbarManager = this.ToolbarManager;
		
			tlAlwaysTextStyle.Command.Name = "DD_CmdTextOnlyStyle";
			tlAlwaysTextStyle.Command.Group = "StyleGroup";

			tlAlwaysTextStyle.Command.Checked = (this.contextMenuTool.CaptionStyle == ToolCaptionStyles.TextOnly);
			tlAlwaysTextStyle.Text = ResourceStrings.GetStringOrDefault("TextOnlyAlwaysToolStyle", "&Text Only (Always)");
			tlAlwaysTextStyle.Click += ehandler;
			this.popupMenu.Tools.Add(tlAlwaysTextStyle);

			// Create the radio buttons (using a tools and adding it to a dropdown.
			ButtonTool tlInMenuTextStyle = new ButtonTool();
			tlInMenuTextStyle.Command = new Command();
			tlInMenuTextStyle.Command.UiToolbarManager = this.ToolbarManager;
		
			tlInMenuTextStyle.Command.Name = "DD_CmdTextInMenuStyle";
			tlInMenuTextStyle.Command.Group = "StyleGroup";

			tlInMenuTextStyle.Command.Checked = (this.contextMenuTool.CaptionStyle == ToolCaptionStyles.TextOnlyInMenus);
			tlInMenuTextStyle.Text = ResourceStrings.GetStringOrDefault("TextOnlyInMenuToolStyle", "&Text Only (In Menu)");
			tlInMenuTextStyle.Click += ehandler;
			this.popupMenu.Tools.Add(tlInMenuTextStyle);

			// Create the radio buttons (using a tools and adding it to a dropdown.
			ButtonTool tlTextAndImageStyle = new ButtonTool();
			tlTextAndImageStyle.Command = new Command();
			tlTextAndImageStyle.Command.UiToolbarManager = this.ToolbarManager;
		
			tlTextAndImageStyle.Command.Name = "DD_CmdImageAndTextStyle";
			tlTextAndImageStyle.Command.Group = "StyleGroup";

			tlTextAndImageStyle.Command.Checked = (this.contextMenuTool.CaptionStyle == ToolCaptionStyles.IconAndText);
			tlTextAndImageStyle.Text = ResourceStrings.GetStringOrDefault("ImageAndTextToolStyle", "&Image And Text");
			tlTextAndImageStyle.Click += ehandler;
			this.popupMenu.Tools.Add(tlTextAndImageStyle);

			// BeginGroup checkbox
			ButtonTool tlBeginGroup = new ButtonTool();
			tlBeginGroup.Command = new Command();
			tlBeginGroup.Command.UiToolbarManager = this.ToolbarManager;
		
			tlBeginGroup.Command.Name = "DD_CmdBeginGroup";
			// Mirrors the tool's current grouping; case 11 of HandleToolCommand toggles it.
			tlBeginGroup.Command.Checked = this.contextMenuTool.BeginGroup;
			tlBeginGroup.Text = ResourceStrings.GetStringOrDefault("BeginGroup", "&Begin Group");
			tlBeginGroup.BeginGroup = true;
			tlBeginGroup.Click += ehandler;
			this.popupMenu.Tools.Add(tlBeginGroup);
			
			this.popupMenu.FullMenu = true;
			this.toolbarManager.ResumeLayout(false);
			// If this is not done here the popup toolbar will be drawn transparent in the spot on the toolbars area where 
			// the popup menu opens. This is just a way to ensure that popup toolbar opens correctly rather than just "drawn" 
			// correctly.
			if (null != this.popupToolbar)
			{
				this.popupToolbar.Refresh();
			}
	
			return this.popupMenu;
		}

	    #region member_presentation_menu

		/// <summary>
	    /// Creates and shows the popup menu for adding new tools to a band.
	    /// </summary>
	    /// <param name="ptLoc"></param>
	    internal void ShowNewToolMenu(System.Drawing.Point ptLoc)
		{
			this.toolbarManager.SuspendLayout();

			// The commands act on armedBand, so they apply to the band that was active when this
			// menu opened.
			this.armedBand = this.activeBand;

			if (null == this.popupMenu)
			{
				this.popupMenu = new PopupMenu();
				this.popupMenu.suppressLayout = true;
				this.popupMenu.UiToolbarManager = this.ToolbarManager;
			}
			else
			{
				this.popupMenu.Tools.Clear();
			}

			this.popupMenu.Close += new ToolbarManagerEventHandler(this.OnContextMenuClosed);
			System.EventHandler ehandler = new System.EventHandler(this.HandleNewToolCommand);

			this.ToolbarManager.Bands.Add(this.popupMenu);

			// Reset
			ButtonTool tlReset = new ButtonTool();
			tlReset.Command = new Command();
			tlReset.Command.Name = "DD_CmdReset";
			tlReset.Command.UiToolbarManager = this.ToolbarManager;
			tlReset.Text = "&Reset";
			tlReset.Click += ehandler;
			this.popupMenu.Tools.Add(tlReset);

			tlReset.Name = "This_Is_Unused_I_Hope_1";

			// Delete
			ButtonTool tlDelete = new ButtonTool();
			tlDelete.Command = new Command();
			tlDelete.Command.Name = "DD_CmdDelete";
			tlDelete.Command.UiToolbarManager = this.ToolbarManager;
			tlDelete.Text = "&Delete";
			tlDelete.Click += ehandler;
			this.popupMenu.Tools.Add(tlDelete);

			tlDelete.Name = "This_Is_Unused_I_Hope_2";

			// NewGallery
			ButtonTool tlNewGallery = new ButtonTool();
			tlNewGallery.Command = new Command();
			tlNewGallery.Command.Name = "DD_CmdNewButtonTool";
			tlNewGallery.Command.UiToolbarManager = this.ToolbarManager;
			tlNewGallery.Text = "&New ButtonTool";
			tlNewGallery.Click += ehandler;
			tlNewGallery.Image = Dock.ButtonToolImage;
			tlNewGallery.BeginGroup = true;
			this.popupMenu.Tools.Add(tlNewGallery);

			tlNewGallery.Name = "This_Is_Unused_I_Hope_3";

			// NewPopup
			ButtonTool tlNewPopup = new ButtonTool();
			tlNewPopup.Command = new Command();
			tlNewPopup.Command.Name = "DD_CmdNewPopupTool";
			tlNewPopup.Command.UiToolbarManager = this.ToolbarManager;
			tlNewPopup.Text = "&New PopupTool";
			tlNewPopup.Click += ehandler;
			tlNewPopup.Image = Dock.PopupToolImage;
			this.popupMenu.Tools.Add(tlNewPopup);

			tlNewPopup.Name = "This_Is_Unused_I_Hope_4";

			// NewSplitPopup
			ButtonTool tlNewSplitPopup = new ButtonTool();
			tlNewSplitPopup.Command = new Command();
			tlNewSplitPopup.Command.Name = "DD_CmdNewSplitPopupTool";
			tlNewSplitPopup.Command.UiToolbarManager = this.ToolbarManager;
			tlNewSplitPopup.Text = "&New SplitPopupTool";
			tlNewSplitPopup.Click += ehandler;
			tlNewSplitPopup.Image = Dock.SplitPopupToolImage;
			this.popupMenu.Tools.Add(tlNewSplitPopup);

			tlNewSplitPopup.Name = "This_Is_Unused_I_Hope_4a";

			// NewSplitMruPopup
			ButtonTool tlNewSplitMruPopup = new ButtonTool();
			tlNewSplitMruPopup.Command = new Command();
			tlNewSplitMruPopup.Command.Name = "DD_CmdNewSplitMruPopupTool";
			tlNewSplitMruPopup.Command.UiToolbarManager = this.ToolbarManager;
			tlNewSplitMruPopup.Text = "&New SplitMruPopupTool";
			tlNewSplitMruPopup.Click += ehandler;
			tlNewSplitMruPopup.Image = Dock.SplitPopupToolImage;
			this.popupMenu.Tools.Add(tlNewSplitMruPopup);

			tlNewSplitMruPopup.Name = "This_Is_Unused_I_Hope_4c";

			// NewEdit
			ButtonTool tlNewEdit = new ButtonTool();
			tlNewEdit.Command = new Command();
			tlNewEdit.Command.Name = "DD_CmdNewEditTool";
			tlNewEdit.Command.UiToolbarManager = this.ToolbarManager;
			tlNewEdit.Text = "&New EditTool";
			tlNewEdit.Click += ehandler;
			tlNewEdit.Image = Dock.EditToolImage;
			this.popupMenu.Tools.Add(tlNewEdit);

			tlNewEdit.Name = "This_Is_Unused_I_Hope_5";

			// NewStatic
			ButtonTool tlNewStatic = new ButtonTool();
			tlNewStatic.Command = new Command();
			tlNewStatic.Command.Name = "DD_CmdNewStatic";
			tlNewStatic.Command.UiToolbarManager = this.ToolbarManager;
			tlNewStatic.Text = "&New StaticTool";
			tlNewStatic.Image = Dock.StaticToolImage;
			tlNewStatic.Click += ehandler;
			tlNewStatic.Image = Dock.StaticToolImage;
			if (this.activeBand is Statusbar)
			{
				// Not that I want to hard code the index but ...
				this.popupMenu.Tools.Insert(2, tlNewStatic);
			}
			else
			{
				this.popupMenu.Tools.Add(tlNewStatic);
			}
			
			tlNewStatic.Name = "This_Is_Unused_I_Hope_6";

			// NewControl
			ButtonTool tlNewControl = new ButtonTool();
			tlNewControl.Command = new Command();
			tlNewControl.Command.Name = "DD_CmdNewControlTool";
			tlNewControl.Command.UiToolbarManager = this.ToolbarManager;
			tlNewControl.Text = "&New ControlTool";
			tlNewControl.Click += ehandler;
			tlNewControl.Image = Dock.ControlToolImage;
			this.popupMenu.Tools.Add(tlNewControl);

			tlNewControl.Name = "This_Is_Unused_I_Hope_8";

			// NewList
			ButtonTool tlNewList = new ButtonTool();
			tlNewList.Command = new Command();
			tlNewList.Command.Name = "DD_CmdNewToolArray";
			tlNewList.Command.UiToolbarManager = this.ToolbarManager;
			tlNewList.Text = "&New ListTool";
			tlNewList.Click += ehandler;
			tlNewList.Image = Dock.ListToolImage;
			this.popupMenu.Tools.Add(tlNewList);

			tlNewList.Name = "This_Is_Unused_I_Hope_15";

			// NewMruList
			ButtonTool tlNewMRUList = new ButtonTool();
			tlNewMRUList.Command = new Command();
			tlNewMRUList.Command.Name = "DD_CmdNewMdiList";
			tlNewMRUList.Command.UiToolbarManager = this.ToolbarManager;
			tlNewMRUList.Text = "&New MdiListTool";
			tlNewMRUList.Image = Dock.MdiListToolImage;
			tlNewMRUList.Click += ehandler;
			this.popupMenu.Tools.Add(tlNewMRUList);

			tlNewMRUList.Name = "This_Is_Unused_I_Hope_14";
								
			// LaunchCustomizationUI
			ButtonTool tlLayoutEditor = new ButtonTool();
			tlLayoutEditor.Command = new Command();
			tlLayoutEditor.Command.Name = "DD_CmdLayoutEditor";
			tlLayoutEditor.Command.UiToolbarManager = this.ToolbarManager;
			tlLayoutEditor.Text = "&Layout Designer";
			tlLayoutEditor.BeginGroup = true;
			tlLayoutEditor.Click += ehandler;
			tlLayoutEditor.Image = Dock.LayoutEditorImage;
			this.popupMenu.Tools.Add(tlLayoutEditor);

			tlLayoutEditor.Name = "This_Is_Unused_I_Hope_13";

			this.popupMenu.FullMenu = true;
			this.toolbarManager.ResumeLayout(false);

			// Show the context menu
			this.popupMenu.Show(ptLoc);
		}
			
	    /// <summary>
	    /// Creates and shows the popup menu for adding new bands.
	    /// </summary>
	    /// <param name="ptLoc"></param>
	    internal void ShowNewBandMenu(System.Drawing.Point ptLoc)
		{
			this.toolbarManager.SuspendLayout();
			// Captured for the same reason as in ShowNewToolMenu.
			this.armedBand = this.activeBand;
			if (this.popupMenu == null)
			{
				this.popupMenu = new PopupMenu();
				this.popupMenu.suppressLayout = true;
				this.popupMenu.UiToolbarManager = this.ToolbarManager;
			}
			else
			{
				this.popupMenu.Tools.Clear();
			}

			this.popupMenu.Close += new ToolbarManagerEventHandler(this.OnOptionsMenuClosed);
			System.EventHandler ehandler = new System.EventHandler(this.HandleNewBandCommand);
			this.ToolbarManager.Bands.Add(this.popupMenu);

			// AddToolbar
			ButtonTool tlAddToolbar = new ButtonTool();
			tlAddToolbar.Command = new Command();
			tlAddToolbar.Command.Name = "DD_CmdAddToolbar";
			tlAddToolbar.Command.UiToolbarManager = this.ToolbarManager;
			tlAddToolbar.Text = "&Add Toolbar";
			tlAddToolbar.Click += ehandler;
			tlAddToolbar.Image = Dock.ToolbarImage;
			this.popupMenu.Tools.Add(tlAddToolbar);

			// Only offer a menubar or a statusbar when the manager does not have one yet.
			bool noMenubar = true;
			bool noStatusbar = true;
			int count = this.toolbarManager.Bands.Count;
			int ub;
			for (ub = 0; ub < count; ub++)
			{
				if (this.toolbarManager.Bands[ub] is Menubar)
				{
					noMenubar = false;
				}
				else if (this.toolbarManager.Bands[ub] is Statusbar)
				{
					noStatusbar = false;
				}
			}

			if (noMenubar)
			{
				ButtonTool tlAddMenubar = new ButtonTool();
				tlAddMenubar.Command = new Command();
				tlAddMenubar.Command.Name = "DD_CmdAddMenubar";
				tlAddMenubar.Command.UiToolbarManager = this.ToolbarManager;
				tlAddMenubar.Text = "&Add Menubar";
				tlAddMenubar.Click += ehandler;
				tlAddMenubar.Image = Dock.MenubarImage;
				this.popupMenu.Tools.Add(tlAddMenubar);
			}

			// AddPopupMenu
			ButtonTool tlAddPopupMenu = new ButtonTool();
			tlAddPopupMenu.Command = new Command();
			tlAddPopupMenu.Command.Name = "DD_CmdAddPopupMenu";
			tlAddPopupMenu.Command.UiToolbarManager = this.ToolbarManager;
			tlAddPopupMenu.Text = "&Add Popup Menu";
			tlAddPopupMenu.Click += ehandler;
			tlAddPopupMenu.Image = Dock.PopupMenuImage;
			this.popupMenu.Tools.Add(tlAddPopupMenu);

			// AddPopup
			ButtonTool tlAddPopup = new ButtonTool();
			tlAddPopup.Command = new Command();
			tlAddPopup.Command.Name = "DD_CmdAddPopupToolbar";
			tlAddPopup.Command.UiToolbarManager = this.ToolbarManager;
			tlAddPopup.Text = "&Add Popup Toolbar";
			tlAddPopup.Click += ehandler;
			tlAddPopup.Image = Dock.ToolbarImage;
			this.popupMenu.Tools.Add(tlAddPopup);

			if (noStatusbar)
			{
				ButtonTool tlAddStatusbar = new ButtonTool();
				tlAddStatusbar.Command = new Command();
				tlAddStatusbar.Command.Name = "DD_CmdAddStatusbar";
				tlAddStatusbar.Command.UiToolbarManager = this.ToolbarManager;
				tlAddStatusbar.Text = "&Add Statusbar";
				tlAddStatusbar.Click += ehandler;
				tlAddStatusbar.Image = Dock.StatusbarImage;
				this.popupMenu.Tools.Add(tlAddStatusbar);
			}

			// LaunchCustomizationUI
			ButtonTool tlLayoutEditor = new ButtonTool();
			tlLayoutEditor.Command = new Command();
			tlLayoutEditor.Command.Name = "DD_CmdLayoutEditor";
			tlLayoutEditor.Command.UiToolbarManager = this.ToolbarManager;
			tlLayoutEditor.Text = "&Layout Designer";
			tlLayoutEditor.BeginGroup = true;
			tlLayoutEditor.Click += ehandler;
			tlLayoutEditor.Image = Dock.LayoutEditorImage;
			this.popupMenu.Tools.Add(tlLayoutEditor);

			tlLayoutEditor.Name = "This_Is_Unused_I_Hope_13";

			this.popupMenu.FullMenu = true;
			this.toolbarManager.ResumeLayout(false);

			// Show the context menu
			this.popupMenu.Show(ptLoc);
		}

		#endregion

		// Change the list of available images to reflect the actual list of customize images.
		private void RefreshImageToolbar(object sender, ToolbarManagerEventArgs e)
		{
			// Always refresh the toolbar to show all available images.
			if (null != this.popupToolbar)
			{
				System.Windows.Forms.ImageList ilistToolbarImages = this.ToolbarManager.CustomizeImages;
				ToolCollection colTools = this.popupToolbar.Tools;
				int intCount = ilistToolbarImages.Images.Count;
			    // Assumes the sub bar holds one tool per customize image, in the order
			    // BuildToolMenu created them, so tool N shows image N.
			    for (int intImage = 0; intImage < intCount; intImage++)
			    {
			        colTools[intImage].Image = ilistToolbarImages.Images[intImage];
			    }

				this.popupToolbar.WrapToolRows(false);
			}
		}


		private void HandleToolCommand(object sender, System.EventArgs e)
		{

		    // The name table is built once, on first use, and kept in ToolbarLookupCache for all
		    // later clicks. Keys must equal the Command.Name values given in BuildToolMenu.
		    if (ToolbarLookupCache.ToolLookup == null)
			{
				Hashtable nameMap = new Hashtable(26, 0.5f);
				nameMap.Add("DD_CmdReset", 0);
				nameMap.Add("DD_CmdDelete", 1);
				nameMap.Add("DD_CmdName", 2);
				nameMap.Add("DD_CmdChangeImage", 3);
				nameMap.Add("DD_CmdPasteButtonImage", 4);
				nameMap.Add("DD_CmdCopyButtonImage", 5);
				nameMap.Add("DD_CmdEditButtonImage", 6);
				nameMap.Add("DD_CmdDefaultStyle", 7);
				nameMap.Add("DD_CmdTextOnlyStyle", 8);
				nameMap.Add("DD_CmdTextInMenuStyle", 9);
				nameMap.Add("DD_CmdImageAndTextStyle", 10);
				nameMap.Add("DD_CmdBeginGroup", 11);
				ToolbarLookupCache.ToolLookup = nameMap;
			}

			// Check the type first to cast right.
			string str = null;
			if (sender is Command)
			{
				str = ((Command)sender).Name;
			}
			else if (sender is Tool && null != ((Tool)sender).Command)
			{
				str = ((Tool)sender).Command.Name;
			}
			
			if (null == str)
			{
				return;
			}

		    string stag = str;
			
			EditTool toolRename;
			Tool toolSender;

			object index = null;
			if (stag != null)
				index = ToolbarLookupCache.ToolLookup[stag];
			if (null == index)
			{
				return;
			}

			// The case numbers must match the values stored in ToolLookup above; a command name
			// not in the table returns before this switch.
			switch ((int)index)
			{
				case 0:
				{
					// Reset the button.
				   this.activeTool.InvokeReset();
				   break;
				}
				case 1:
				{
					// Hide the button.
					this.activeTool.Visible = false;
					break;
				}
				case 2:
				{
					// Relies on item order in BuildToolMenu: Reset, Delete, then the rename box,
					// which makes the rename box index 2. Moving or inserting items before it
					// breaks this lookup.
					toolRename = this.popupMenu.Tools[2] as EditTool;
					if (toolRename != null)
						this.activeTool.Text = toolRename.TextBoxControl.Text;
					break;
				}
				case 3:
				{
					// Simply set the image.
					this.activeTool.Image = ((Tool)sender).Image;
					break;
				}
				case 4:
				{
					// Make sure this is a valid bitmap type.
					this.activeTool.Image = (Bitmap)Clipboard.GetDataObject().GetData(typeof(System.Drawing.Bitmap));
					break;
				}
				case 5:
				{
					// Copy the image to the clipboard and keep it there after the application exits.
					Clipboard.SetDataObject((Bitmap)this.activeTool.Image, true);
					break;
				}
				case 6:
				{
					// Load the editimage dialog box and allow the user to edit the userimage in the button.
					toolSender = this.activeTool;
					
					this.ExitMenuMode();

					// Load the form to allow the users to edit the image.
					ImageEditForm frmEditTB = new ImageEditForm();
					frmEditTB.RightToLeft = this.toolbarManager.RightToLeft;

					// The editor gets its own copy of the image, so the tool keeps its original
					// unless the dialog ends with OK.
					if (null == toolSender.Image)
						frmEditTB.bmpTheCurrentEditImage = null;
					else
						frmEditTB.bmpTheCurrentEditImage = new Bitmap(toolSender.Image);
					
					if (this.toolbarManager.LastImagePath != null && this.toolbarManager.LastImagePath.Length > 0)
						frmEditTB.LastImagePath = this.toolbarManager.LastImagePath;

					if (!(this.toolbarManager.LastImageEditorBounds.IsEmpty))
						frmEditTB.ImageEditBounds = this.toolbarManager.LastImageEditorBounds;

					// Show the dialog modally.
					this.imageEditing = true;
					if (DialogResult.OK == frmEditTB.ShowDialog())
					{
						// The tool gets a new Bitmap copied from the editor's, independent of the
						// form disposed below.
						Bitmap bmpNew = new Bitmap(frmEditTB.bmpTheCurrentEditImage);
						toolSender.Image = bmpNew;

						// Remember where the image was last opened from.
						if (frmEditTB.LastImagePath != null && frmEditTB.LastImagePath.Length > 0)
							this.toolbarManager.LastImagePath = frmEditTB.LastImagePath;

						// Save the bounds the dialog was when the OK button was clicked.
						Rectangle rEditor = Rectangle.Empty;
						// Bounds and last path are stored only on OK, and the next editor opens
						// with them.
						rEditor.Location = frmEditTB.Location;
						rEditor.Size = frmEditTB.Bounds.Size;
						this.toolbarManager.LastImageEditorBounds = rEditor;
					}
					
					this.imageEditing = false;
					frmEditTB.Dispose();
					break;
				}
				case 7:
				{
					// Deal with radio habits first. Not all buttons coming in here are radio buttons. Some are popups.
					if (sender is ButtonTool)
					{
						((ButtonTool)sender).Command.Checked = true;
					}
				
					this.activeTool.CaptionStyle = ToolCaptionStyles.Default;
					break;
				}
				case 8:
				{
					// Deal with radio habits first. Not all buttons coming in here are radio buttons. Some are popups.
					if (sender is ButtonTool)
					{
						((ButtonTool)sender).Command.Checked = true;
					}
				
					this.activeTool.CaptionStyle = ToolCaptionStyles.TextOnly;
					break;
				}
				case 9:
				{
					// Deal with radio habits first. Not all buttons coming in here are radio buttons. Some are popups.
					if (sender is ButtonTool)
					{
						((ButtonTool)sender).Command.Checked = true;
					}
				
					this.activeTool.CaptionStyle = ToolCaptionStyles.TextOnlyInMenus;
					break;
				}
				case 10:
				{
					// Deal with radio habits first. Not all buttons coming in here are radio buttons. Some are popups.
					if (sender is ButtonTool)
					{
						((ButtonTool)sender).Command.Checked = true;
					}
				
					this.activeTool.CaptionStyle = ToolCaptionStyles.IconAndText;
					break;
				}
				case 11:
				{
					// Toggles the real tool first, then sets the menu check from the tool's new
					// value so the two stay in step.
					this.activeTool.BeginGroup = !this.activeTool.BeginGroup;

					// Deal with button types only, easier.
					if (sender is ButtonTool)
					{
						((ButtonTool)sender).Command.Checked = this.activeTool.BeginGroup;
					}
				
					break;
				}
			}
	
		}

		private void HandleNewToolCommand(object sender, System.EventArgs e)
		{

		    // Built once and cached like ToolLookup; keys must equal the command names given in
		    // ShowNewToolMenu.
		    if (ToolbarLookupCache.BandLookup == null)
			{
				Hashtable nameMap = new Hashtable(26, 0.5f);
				nameMap.Add("DD_CmdReset", 0);
				nameMap.Add("DD_CmdDelete", 1);
				nameMap.Add("DD_CmdNewButtonTool", 2);
				nameMap.Add("DD_CmdNewPopupTool", 3);
				nameMap.Add("DD_CmdNewSplitPopupTool", 4);
				nameMap.Add("DD_CmdNewSplitMruPopupTool", 5);
				nameMap.Add("DD_CmdNewEditTool", 6);
				nameMap.Add("DD_CmdNewControlTool", 7);
				nameMap.Add("DD_CmdNewStatic", 8);
				nameMap.Add("DD_CmdNewToolArray", 9);
				nameMap.Add("DD_CmdNewMdiList", 10);
				nameMap.Add("DD_CmdLayoutEditor", 11);
				ToolbarLookupCache.BandLookup = nameMap;
			}

		    // Check the type first to cast right.
			string str = null;
			if (sender is Command)
			{
				str = ((Command)sender).Name;
			}
			else if (sender is Tool && null != ((Tool)sender).Command)
			{
				str = ((Tool)sender).Command.Name;
			}

		    if (null == str)
			{
				return;
			}
				
			string  stag = str;
			
			ButtonTool toolNewGallery;
			PopupTool toolNewPopup;
			SplitPopupTool toolNewSplitPopup;
			SplitMruPopupTool toolNewSplitMruPopup;
			EditTool toolNewEdit;
			ControlTool toolNewControl;
			StaticTool toolNewStatic;
			ListTool toolNewList;
			MdiListTool toolNewMRUList;
			ToolbarsDesignerForm frmDialog;

			object index = null;
			if (stag != null)
				index = ToolbarLookupCache.BandLookup[stag];
			if (null == index)
			{
				return;
			}

            switch ((int)index)
            {
                case 0:
                    {
                        // Reset the band. 
                        this.armedBand.RaiseReset();
                        break;
                    }
                case 1:
                    {
                        // Hide the band. 
                        this.armedBand.Visible = false;
                        break;
                    }
                case 2:
                    {
                        // Each new tool is added to the armed band, registered as a design
                        // component under its Name, and the band is then refreshed to show it.
                        toolNewGallery = new ButtonTool();
                        this.armedBand.Tools.Add(toolNewGallery);
                        this.toolbarManager.AddDesignComponent(toolNewGallery, toolNewGallery.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 3:
                    {
                        toolNewPopup = new PopupTool();
                        this.armedBand.Tools.Add(toolNewPopup);
                        this.toolbarManager.AddDesignComponent(toolNewPopup, toolNewPopup.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 4:
                    {
                        toolNewSplitPopup = new SplitPopupTool();
                        this.armedBand.Tools.Add(toolNewSplitPopup);
                        this.toolbarManager.AddDesignComponent(toolNewSplitPopup, toolNewSplitPopup.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 5:
                    {
                        toolNewSplitMruPopup = new SplitMruPopupTool();
                        this.armedBand.Tools.Add(toolNewSplitMruPopup);
                        this.toolbarManager.AddDesignComponent(toolNewSplitMruPopup, toolNewSplitMruPopup.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 6:
                    {
                        toolNewEdit = new EditTool();
                        this.armedBand.Tools.Add(toolNewEdit);
                        this.toolbarManager.AddDesignComponent(toolNewEdit, toolNewEdit.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 7:
                    {
                        toolNewControl = new ControlTool();
                        this.armedBand.Tools.Add(toolNewControl);
                        this.toolbarManager.AddDesignComponent(toolNewControl, toolNewControl.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 8:
                    {
                        toolNewStatic = new StaticTool();
                        // These kinds get a default caption, so the new tool shows visible text.
                        toolNewStatic.Text = "StaticTool";
                        this.armedBand.Tools.Add(toolNewStatic);
                        this.toolbarManager.AddDesignComponent(toolNewStatic, toolNewStatic.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 9:
                    {
                        toolNewList = new ListTool();
                        toolNewList.Text = "Tool Array";
                        this.armedBand.Tools.Add(toolNewList);
                        this.toolbarManager.AddDesignComponent(toolNewList, toolNewList.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 10:
                    {
                        toolNewMRUList = new MdiListTool();
                        toolNewMRUList.Text = "MdiListTool";
                        this.armedBand.Tools.Add(toolNewMRUList);
                        this.toolbarManager.AddDesignComponent(toolNewMRUList, toolNewMRUList.Name);
                        this.armedBand.Refresh();
                        break;
                    }
                case 11:
                    {
                        // This is a hack because we have to get rid of a seperate PopupMenu window that was used for this particular menu item invocation. 
                        // It will not go away since the UiToolbar code doesn't see this click as the menu click.
                        this.popupMenu.Visible = false;

                        foreach (Form form in this.toolbarManager.OwnedPopupForms)
                        {
                            if (form is ToolbarsDesignerForm)
                                return; // If there is already a designer form in the list then just exit.
                        }

                        frmDialog = new ToolbarsDesignerForm(this.toolbarManager);
                        // Add the dialog to owned forms of the managers.
                        // If a dialog is modal then it could steal the mouse focus from the form and
                        // if this happens the focus wouldn't be restored to the form because it's not shown.

                        if (this.Host.FindForm() != null)
                            this.toolbarManager.Parent.FindForm().AddOwnedForm(frmDialog);

                        // The designer is listed in OwnedPopupForms only while it is open; the
                        // loop above uses that list to allow one designer at a time.
                        this.toolbarManager.OwnedPopupForms.Add(frmDialog);

                        // Let the mgr know we show a designer form in order to restore the focus when we close it.
                        this.toolbarManager.DesignerShowing = true;
                        frmDialog.ShowDialog();
                        this.toolbarManager.DesignerShowing = false;

                        if (this.Host.FindForm() != null)
                            this.toolbarManager.Parent.FindForm().RemoveOwnedForm(frmDialog);

                        this.toolbarManager.OwnedPopupForms.Remove(frmDialog);

                        frmDialog.Dispose();
                        frmDialog = null;
                        break;
                    }
            }

		}

		private void HandleNewBandCommand(object sender, System.EventArgs e)
		{
			// Find the command name of the clicked item.
			string commandName = null;
			if (sender is Command)
			{
				commandName = ((Command)sender).Name;
			}
			else if (sender is Tool && null != ((Tool)sender).Command)
			{
				commandName = ((Tool)sender).Command.Name;
			}

			if (null == commandName)
			{
				return;
			}

			// Matches on the command names given in ShowNewBandMenu; an unknown name does nothing.
			switch (commandName)
			{
				case "DD_CmdAddToolbar":
				{
					// New bands are added to the manager and registered as design components under
					// their Name; this handler does not check again whether a menubar or statusbar
					// already exists.
					Toolbar newToolbar = new Toolbar();
					this.toolbarManager.Bands.Add(newToolbar);
					this.toolbarManager.AddDesignComponent(newToolbar, newToolbar.Name);
					break;
				}
				case "DD_CmdAddMenubar":
				{
					Menubar newMenubar = new Menubar();
					this.toolbarManager.Bands.Add(newMenubar);
					this.toolbarManager.AddDesignComponent(newMenubar, newMenubar.Name);
					break;
				}
				case "DD_CmdAddPopupToolbar":
				{
					PopupToolbar newPopupToolbar = new PopupToolbar();
					this.toolbarManager.Bands.Add(newPopupToolbar);
					this.toolbarManager.AddDesignComponent(newPopupToolbar, newPopupToolbar.Name);
					break;
				}
				case "DD_CmdAddPopupMenu":
				{
					PopupMenu newPopupMenu = new PopupMenu();
					this.toolbarManager.Bands.Add(newPopupMenu);
					this.toolbarManager.AddDesignComponent(newPopupMenu, newPopupMenu.Name);
					break;
				}
				case "DD_CmdAddStatusbar":
				{
					Statusbar newStatusbar = new Statusbar();
					this.toolbarManager.Bands.Add(newStatusbar);
					this.toolbarManager.AddDesignComponent(newStatusbar, newStatusbar.Name);
					break;
				}
				case "DD_CmdLayoutEditor":
				{
					// Close the menu before the designer opens.
					this.popupMenu.Visible = false;

					// Only one designer form at a time.
					foreach (Form ownedForm in this.toolbarManager.OwnedPopupForms)
					{
						if (ownedForm is ToolbarsDesignerForm)
							return;
					}

					ToolbarsDesignerForm designerForm = new ToolbarsDesignerForm(this.toolbarManager);

					if (this.Host.FindForm() != null)
						this.toolbarManager.Parent.FindForm().AddOwnedForm(designerForm);

					this.toolbarManager.OwnedPopupForms.Add(designerForm);

					// Same handling as the layout designer case of HandleNewToolCommand: one
					// designer at a time, listed in OwnedPopupForms, and flagged by
					// DesignerShowing while it is open.
					this.toolbarManager.DesignerShowing = true;
					designerForm.ShowDialog();
					this.toolbarManager.DesignerShowing = false;

					if (this.Host.FindForm() != null)
						this.toolbarManager.Parent.FindForm().RemoveOwnedForm(designerForm);

					this.toolbarManager.OwnedPopupForms.Remove(designerForm);

					designerForm.Dispose();
					designerForm = null;
					break;
				}
			}
		}
	}
}
