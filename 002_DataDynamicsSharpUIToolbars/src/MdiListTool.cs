using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Collections;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Defines a <see cref="ListTool"/> that displays the Windows-type Ez Mdi Form menus.
	/// </summary>
	[DefaultProperty("Text")]
	public sealed class MdiListTool : ListTool 
	{
		#region Member variables

		/// <summary>
		/// The MDI parent form that hosts the toolbar manager.
		/// </summary>
		private Form ownerMdiForm;

		/// <summary>
		/// The child form that is currently closing.
		/// </summary>
		private Form ezActiveMdiChild;

		/// <summary>
		/// The list item of the child form that is currently closing.
		/// </summary>
		private ListItem activeListItem;

		/// <summary>
		/// The window handle of the child form that is currently closing.
		/// </summary>
		private IntPtr mdiActiveChild;

		/// <summary>
		/// Flag indicating whether Mdi detection still has to be set up.
		/// </summary>
		private bool needsInit = true;

		/// <summary>
		/// Maps child window handles to their list items.
		/// </summary>
		private Hashtable windowHandleListItemMap = new Hashtable();

		/// <summary>
		/// Flag indicating whether a child form is being closed.
		/// </summary>
		private bool changingList = false;

		/// <summary>
		/// Flag indicating whether the owner form is closing.
		/// </summary>
		private bool ownerClosing = false;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes an instance of <see cref="MdiListTool"/>.
		/// </summary>
		public MdiListTool()			
		{
			this.maxItems = 10;
			this.isGrouped = true;
			this.mruDisplayed = false;
		}

		/// <summary>
		/// Initializes an instance of <see cref="MdiListTool"/>.
		/// </summary>
		/// <param name="command">The command to be associated with the created tool.</param>
		public MdiListTool(MdiListCommand command)
			: this()
		{
			this.Command = command;
		}

		/// <summary>
		/// Intializes an instance of <see cref="MdiListTool"/>.  This Constructor is used when cloning tools.
		/// </summary>
		/// <param name="mdi">MdiListTool that we are cloning information from.</param>
		/// <param name="bnd">Parent Band.</param>
		/// <param name="name">The unique Tool name.</param>
		internal MdiListTool(MdiListTool mdi, Band bnd, string name)
			: base(mdi, bnd, name)
		{
		}

		#endregion

		#region Base Class Overrides

		/// <see cref="Tool.Clone()"/>
		public override Tool Clone()
		{
			return new MdiListTool(this, this.ownerBand, string.Empty);
		}

		/// <summary>
		/// Remove all of ourself from the garbage collection queue.
		/// </summary>
		protected override void CleanUp()
		{
			if (ownerMdiForm != null)
			{
				ownerMdiForm.Closed -= new EventHandler(this.OwnerMdiForm_Closed);
				ownerMdiForm.Closing -= new System.ComponentModel.CancelEventHandler(this.OwnerMdiForm_Closing);
				ownerMdiForm.MdiChildActivate -= new EventHandler(ToolbarManager_EzMdiChildActivate);
			}
			this.Click -= new EventHandler(this.OnItemClicked);
			if ((ownerBand != null) && (ownerBand.UiToolbarManager != null) && ownerBand.UiToolbarManager.EzMdiContainer)
			{
				ownerBand.UiToolbarManager.EzMdiChildActivate -= new EventHandler(ToolbarManager_EzMdiChildActivate);
				PaneCollection panes = ownerBand.UiToolbarManager.Panes;
				Pane mdiPane = (panes.PaneCount > 0) ? panes[0] : null;
				if (mdiPane != null)
				{
					for (int i = 0 ; i < mdiPane.Controls.Count ; i++)
					{
						TabbedPane tp = mdiPane.Controls[i] as TabbedPane;
						if (tp != null)
							tp.SelectedIndexChanged -= new ToolbarManagerEventHandler(ToolbarManager_EzMdiActivate);
					}
				}
			}
			ownerMdiForm = null;
			if (windowHandleListItemMap != null)
			{
				foreach (IntPtr h in windowHandleListItemMap.Keys)
				{
					Form f = Control.FromHandle(h) as Form;
					if (f != null)
						UnhookChild(f);
				}
				windowHandleListItemMap.Clear();
				windowHandleListItemMap = null;
			}
			if (ezActiveMdiChild != null)
			{
				UnhookChild(ezActiveMdiChild);
				ezActiveMdiChild = null;
			}
			mdiActiveChild = System.IntPtr.Zero;
			if ( activeListItem != null )
			{
				activeListItem = null;
			}
			
			base.CleanUp ();
		}

		/// <summary>
		/// Detaches this tool's handlers from a child form.
		/// </summary>
		private void UnhookChild(Form f)
		{
			f.TextChanged -= new EventHandler(mdiChild_TextChanged);
			f.Closing -= new System.ComponentModel.CancelEventHandler(this.EzChild_Closing);
			f.Closed -= new EventHandler(this.EzChild_Closed);
			f.Disposed -= new EventHandler(this.childWindow_Disposed);
		}

        /// <summary>
        /// See <see cref="Tool.InternalBand"/>
        /// </summary>
        internal override Band InternalBand
		{
			set
			{
				// Cloning and band moves call this setter with the same band, so the base setter
				// only runs when the band actually changes; MDI setup is still retried on every
				// assignment until it has succeeded once.
				if (value != this.ownerBand)
				{
					base.InternalBand = value;
				}
                if (this.needsInit)
				{
					SetupMdiDetection();
				}
			}
		}

		/// <summary>
		/// Setup Mdi Detection and Association if needed.
		/// </summary>
		private void SetupMdiDetection()
		{
			// Every early return leaves needsInit set, so setup is retried later from
			// InternalBand, CalcSize or UpdateToolCollection once the band, manager and parent
			// form are all available.
			if (ownerBand == null)
			{
				return;
			}
			UiToolbarManager utm = ownerBand.UiToolbarManager;
			if (utm == null)
				return;

			// Only continue if the manager is hosted on a Form.
			if (utm.Parent == null)
				return;
			if (!(utm.Parent is Form))
				return;
            
			// MDI Parent Form
			ownerMdiForm = utm.Parent as Form;

			// In Ez MDI mode the child forms live as tool windows in the first internal pane's
			// TabbedPane, not in Form.MdiChildren, so both tab selection and the manager's
			// activation event are hooked.
			if (utm.EzMdiContainer)
			{
				// Ez MDI
				Pane mdiPane= utm.Panes[0];
				TabbedPane mdiTabControl = null;

				if (mdiPane != null)
				{
					int ctrlCount = mdiPane.Controls.Count;
					for (int i = 0 ; i < ctrlCount ; i++)
					{
						Control ctrlTemp = mdiPane.Controls[i];
						if (ctrlTemp is TabbedPane)
						{
							// This is the TabControl.
							mdiTabControl = (TabbedPane)ctrlTemp;
							break;
						}
					}
				}

				if (mdiTabControl != null)
				{
					// Hook TabPage selection changed event.
					mdiTabControl.SelectedIndexChanged += new ToolbarManagerEventHandler(ToolbarManager_EzMdiActivate);
					utm.EzMdiChildActivate += new EventHandler(ToolbarManager_EzMdiChildActivate);
				}
				else
				{
					// Without a tab control nothing is hooked and needsInit stays true, so a later
					// call can complete the setup once the pane is built.
					return;
				}

			}
			else
			{
				// Mdi Window
				ownerMdiForm.MdiChildActivate += new EventHandler(ToolbarManager_EzMdiChildActivate);
			}
            
			// Add OwnerFOrm handler.
			ownerMdiForm.Closed += new EventHandler(this.OwnerMdiForm_Closed);
			ownerMdiForm.Closing += new System.ComponentModel.CancelEventHandler(this.OwnerMdiForm_Closing);
			this.Click += new EventHandler(this.OnItemClicked);
			// Cleared only after every handler is attached; hooking twice would refresh the list
			// twice per event.
			needsInit = false;

			// Set up the Window List Menu.
			bool autoRedraw = utm.AutoRedraw;
			// Layout is suspended only when the manager redraws automatically, so the item inserts
			// in RefreshMdiItems cause a single relayout.
			if (autoRedraw)
				utm.SuspendLayout();

			RefreshMdiItems();

			if (autoRedraw)
				utm.ResumeLayout(false);
			// Done.
		}

		protected override void CalcSize(Graphics graphics)
		{
			if (needsInit)
			{
				SetupMdiDetection();
			}
			
			base.CalcSize(graphics);
			// The list can change its item count on every refresh, so the band must recompute tool
			// positions after each size pass.
			ParentBand.NeedsLocationSet = true;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets the tools collection associated with this MdiListTool.
		/// </summary>
		/// <remarks>
		/// The Tools collection shouldn't be visible to the user on the MdiListTool because
		/// its edited by the software.
		/// </remarks>
		[Browsable(false)]
		[ReadOnly(true)]
		public override ToolCollection Tools
		{
			get
			{
				return base.Tools;
			}
		}

		/// <summary>
		/// Gets or sets the maximum number of child forms to display on the menu.
		/// </summary>
		[DefaultValue(10)]
		[Localizable(true)]
		public int MaxDisplayItems
		{
			get{return base.MaxDisplayItems;}
			set
			{
				// Values below 1 are rejected here before they reach the base property, so at
				// least one child entry can always be shown.
				if (value<1)
				{
					throw new ArgumentOutOfRangeException("value must be at least 1");
				}
				if (base.MaxDisplayItems != value)
				{
					base.MaxDisplayItems = value;
				}
			}
		}
		#endregion

		#region event handlers
		
		#region EzMDI/MDI events
		/// <summary>
		/// Event handler for EzMdi detection.
		/// </summary>
		private void ToolbarManager_EzMdiActivate(object sender, ToolbarManagerEventArgs e)
		{
			RefreshMdiItems();
		}

		/// <summary>
		/// Event handler for Mdi Child change deteciton.
		/// </summary>
		private void ToolbarManager_EzMdiChildActivate(object sender, EventArgs e)
		{
			// While a child form is closing, its entry is still in the map; a refresh now would
			// see a stale count, so the refresh is left to childWindow_Disposed.
			if (!changingList)
			{
				RefreshMdiItems();
			}
		}

		/// <summary>
		/// <see cref="Form.TextChanged"/> event implementation.
		/// </summary>
		private void mdiChild_TextChanged(object sender, EventArgs e)
		{
			// The map is keyed by window handle, so the sender's handle must be the same one it
			// had when its item was added; a form whose handle was recreated finds no item and is
			// ignored.
			ListItem curListItem = windowHandleListItemMap[((Form)sender).Handle] as ListItem;
			if (curListItem != null)
			{
				curListItem.Text = ((Form)sender).Text;
				// Update list
				RefreshItems();
			}
		}

		/// <summary>
		/// Event handler for when the Owner form is closing.
		/// </summary>
		private void OwnerMdiForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Another Closing handler may have cancelled the close; the flag is set only when the
			// form will really close, so child disposals during shutdown skip the refresh.
			if (!e.Cancel)
			{
				ownerClosing = true;
			}
		}

		/// <summary>
		/// Event handler for when the Owner Form has closed.
		/// </summary>
		private void OwnerMdiForm_Closed(object sender, EventArgs e)
		{
			ownerClosing = false;
		}

		/// <summary>
		/// Event handler for <see cref="Control.Disposed"/>, to be hooked to a child form.
		/// </summary>
		private void childWindow_Disposed(object sender, EventArgs e)
		{
			// If a child form was closing, unhook it and drop its list item.
			if (changingList && ezActiveMdiChild != null)
			{
				ezActiveMdiChild.Closing -= new System.ComponentModel.CancelEventHandler(this.EzChild_Closing);
				ezActiveMdiChild.Closed -= new EventHandler(this.EzChild_Closed);
				ezActiveMdiChild.TextChanged -= new EventHandler(mdiChild_TextChanged);
				ezActiveMdiChild.Disposed -= new EventHandler(this.childWindow_Disposed);
				ezActiveMdiChild = null;
				windowHandleListItemMap.Remove(mdiActiveChild);
				mdiActiveChild = IntPtr.Zero;
				if (activeListItem!=null && listItems.Contains(activeListItem))
					listItems.Remove(activeListItem);
			}
			// Reset even when no child was recorded, so a cancelled close cannot leave refreshes
			// blocked for good.
			changingList = false;
			if (!ownerClosing)
			{
				RefreshMdiItems();
			}
		}


		/// <summary>
		/// Event handler for when a child form is closing.
		/// </summary>
		private void EzChild_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Prevent a recursive Window events...ie infinite loop.
			ownerBand.UiToolbarManager.SuspendLayout();
			// The handle and list item are captured now, while the form still has its handle; by
			// Disposed the handle may no longer be valid for the lookup.
			ezActiveMdiChild = (Form)sender;
			activeListItem = windowHandleListItemMap[ezActiveMdiChild.Handle] as ListItem;
			mdiActiveChild = ezActiveMdiChild.Handle;
			// Resume
			ownerBand.UiToolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Event handler for when a child form has closed.
		/// </summary>
		private void EzChild_Closed(object sender, EventArgs e)
		{
			// The close can no longer be cancelled, so refreshes are held until Disposed.
			changingList = true;
		}
		#endregion

        #endregion

        #region Methods
		protected override void UpdateToolCollection()
		{
			// Rebuilding tools while a child is closing would still list the closing form.
			if (changingList)
			{
				return;
			}
			if (needsInit)
			{
				SetupMdiDetection();
			}
			base.UpdateToolCollection ();
			// Update the checked value of the list items.
			UpdateChecked();
		}


		/// <summary>
		/// Called when a sub menu item is clicked.
		/// </summary>
		/// <param name="sender">The <see cref="Command"/> that was clicked.</param>
		/// <param name="e">The event arguments.</param>
		internal void OnItemClicked(object sender, System.EventArgs e)
		{
			if ((ownerBand == null) || (ownerBand.UiToolbarManager == null))
			{
				return;
			}
			if (sender is Tool)
			{
				ownerBand.UiToolbarManager.BandDockManager.HideFloatingBands();
				// Place the child window associated with sender at the top.
				if (ownerBand.UiToolbarManager.EzMdiContainer)
				{
					/* Ez Mdi */
					Pane mdiPane= ownerBand.UiToolbarManager.Panes[0];
					TabbedPane mdiTabControl = null;

					if (mdiPane != null)
					{
						int ctrlCount = mdiPane.Controls.Count;
						for (int i = 0 ; i < ctrlCount ; i++)
						{
							Control ctrlTemp = mdiPane.Controls[i];
							if (ctrlTemp is TabbedPane)
							{
								// This is the TabControl.
								mdiTabControl = (TabbedPane)ctrlTemp;
								break;
							}
						}
					}
					if (mdiTabControl != null)
					{
						// Suspend Layouts.
						mdiTabControl.PaneManager.HostControl.SuspendLayout();
						mdiTabControl.SuspendLayout();

						// Activate child
						int senderIndex = this.toolItems.IndexOf((Tool)sender);
						if ((senderIndex >= 0) && (senderIndex<listItems.Count))
						{
							ListItem cf = this.listItems[senderIndex];
							// Search out Mdi ChildWindow.
							foreach (ToolWindow tw in mdiTabControl.ToolWindows)
							{
								if (tw.HostedControl!=null && tw.HostedControl is Form)
								{
									Form checkForm = tw.HostedControl as Form ;
									// The matching child is found by comparing list item
									// references through the handle map rather than by title,
									// since titles can repeat.
									if ((ListItem)windowHandleListItemMap[checkForm.Handle] == cf)
									{
										checkForm.Show();
										break;
									}
								}
							}
						}
						// Resume layouts.
						mdiTabControl.ResumeLayout(true);
						mdiTabControl.PaneManager.HostControl.ResumeLayout(false);
						// Done.
					}
				}
				else
				{
					/* Standard Mdi */
					int senderIndex = this.toolItems.IndexOf((Tool)sender);
					if ((senderIndex >= 0) && (senderIndex<listItems.Count))
					{
						ListItem wm = this.listItems[senderIndex];
						foreach (Form checkForm in this.ownerMdiForm.MdiChildren)
						{
							if ((ListItem)windowHandleListItemMap[checkForm.Handle] == wm)
							{
								checkForm.Activate();
								break;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Update the checked value of our Menu Tools.
		/// </summary>
		protected override void UpdateChecked()
		{
			if ((ownerBand == null) || (ownerBand.UiToolbarManager == null))
			{
				return;
			}
			if (ownerBand.UiToolbarManager.EzMdiContainer)
			{
				Pane mdiPane= ownerBand.UiToolbarManager.Panes[0];
				TabbedPane mdiTabControl = null;
				if (mdiPane != null)
				{
					int ctrlCount = mdiPane.Controls.Count;
					for (int i = 0 ; i < ctrlCount ; i++)
					{
						Control ctrlTemp = mdiPane.Controls[i];
						if (ctrlTemp is TabbedPane)
						{
							// This is the TabControl.
							mdiTabControl = (TabbedPane)ctrlTemp;
							break;
						}
					}
				}
				if (mdiTabControl != null)
				{
					// Update all checked items.
					if (this.toolItems.Count != mdiTabControl.ToolWindowCount)
					{
						return;
					}
					int nNumWindows = mdiTabControl.ToolWindowCount;
					Form curActiveChild = ownerBand.UiToolbarManager.ActiveEzMdiChild;
					if (curActiveChild != null)
					{
						ListItem wm = windowHandleListItemMap[curActiveChild.Handle] as ListItem;
						for (int i = 0 ; i < nNumWindows ; i++)
						{
							if (this.toolItems[i].Command == null)
							{
								this.toolItems[i].Command = new Command();
							}
							this.toolItems[i].Command.Checked = false;
						}
						// The item's Tag holds the tool built for it; an item without a tool yet
						// simply gets no check mark.
						if (wm != null && wm.Tag != null)
						{
							((Tool)wm.Tag).Command.Checked = true;
							ownerBand.NeedsInvalidate = true;
						}
					}
				}
			}
			else
			{
				int nNumWindows = this.toolItems.Count;
				Form curActiveChild = this.ownerMdiForm.ActiveMdiChild;
				if (curActiveChild != null)
				{
					ListItem wm = windowHandleListItemMap[curActiveChild.Handle] as ListItem;
					// The active tool is checked first and skipped in the loop below, so it is
					// never cleared and rechecked in one pass.
					int activeFormIdx = -1;
					if (wm != null && wm.Tag!=null)
					{
						if (((Tool)wm.Tag).Command == null)
						{
							((Tool)wm.Tag).Command = new Command();
						}
						((Tool)wm.Tag).Command.Checked = true;
						activeFormIdx = this.toolItems.IndexOf((Tool)wm.Tag);
						if (!ownerBand.NeedsInvalidate)
						{
							ownerBand.NeedsInvalidate = true;
						}
					}
					for (int i = 0 ; i<nNumWindows ; i++)
					{
						if (i != activeFormIdx)
						{
							if (this.toolItems[i].Command == null)
							{
								this.toolItems[i].Command = new Command();
							}
							this.toolItems[i].Command.Checked = false;
						}
					}
				}
			}
		}

		/// <summary>
		/// Scans ToolbarManager collection for ctive ChildWinodws and collects them
		/// in our menu collection.
		/// </summary>
		internal void RefreshMdiItems()
		{
			if ((ownerBand == null) || (ownerBand.UiToolbarManager == null))
			{
				return;
			}

			if (ownerMdiForm == null)
			{
				return;
			}
			if (ownerBand.UiToolbarManager.EzMdiContainer)
			{
				Pane mdiPane= ownerBand.UiToolbarManager.Panes[0];
				TabbedPane mdiTabControl = null;
				if (mdiPane != null)
				{
					int ctrlCount = mdiPane.Controls.Count;
					for (int i = 0 ; i < ctrlCount ; i++)
					{
						Control ctrlTemp = mdiPane.Controls[i];
						if (ctrlTemp is TabbedPane)
						{
							// This is the TabControl.
							mdiTabControl = (TabbedPane)ctrlTemp;
							break;
						}
					}
				}
				if (mdiTabControl != null)
				{
					// Add list items for child forms that are not listed yet.
					int numOfWindows = mdiTabControl.ToolWindowCount;
					// Only additions are detected by count; removals happen in
					// childWindow_Disposed, which keeps the map size equal to the number of listed
					// children.
					if (windowHandleListItemMap.Count < numOfWindows)
					{
						// Walking from the last window to the first while inserting at position 0
						// keeps the menu in the same order as the windows; the loop stops as soon
						// as every window has an entry.
						for (int i = numOfWindows-1 ; i>=0 && windowHandleListItemMap.Count!=numOfWindows; i--)
						{
							ToolWindow tw = mdiTabControl.ToolWindows[i];
							if (tw != null && tw.HostedControl != null && tw.HostedControl is Form)
							{
								Form wTemp = tw.HostedControl as Form ;
								if (!windowHandleListItemMap.ContainsKey(wTemp.Handle))
								{
									System.Drawing.Image imgTemp = null ;
									if (wTemp.Icon != null)
									{
										// A 16 by 16 icon size is requested so that menu images
										// stay at small-icon size whatever the form's icon holds.
										Icon iconTemp = new Icon(wTemp.Icon, 16 ,16);
										imgTemp = iconTemp.ToBitmap();
									}
									ListItem cw = new ListItem(wTemp.Text, imgTemp);
									wTemp.TextChanged += new EventHandler(mdiChild_TextChanged);
									wTemp.Closing +=new System.ComponentModel.CancelEventHandler(this.EzChild_Closing);
									wTemp.Closed +=new EventHandler(this.EzChild_Closed);
									wTemp.Disposed +=new EventHandler(childWindow_Disposed);
									windowHandleListItemMap.Add(wTemp.Handle, cw);
									ownerBand.UiToolbarManager.SuspendLayout();
									listItems.Insert(0,cw);
									ownerBand.UiToolbarManager.ResumeLayout(false);
								}
							}
						}
					}
					else
					{
						// Update check marks.
						UpdateChecked();
					}
				}
			}
			else
			{
				int numOfWindows = this.ownerMdiForm.MdiChildren.Length;
				if (windowHandleListItemMap.Count < numOfWindows)
				{
					for (int i = numOfWindows-1 ; i>=0 && windowHandleListItemMap.Count!=numOfWindows; i--)
					{
						Form wTemp = this.ownerMdiForm.MdiChildren[i];
						if (wTemp != null)
						{
							// Forms without a handle or already being torn down are skipped,
							// because the map key is the window handle and reading Handle would
							// create one.
							if (!(wTemp.Disposing || wTemp.IsDisposed || !wTemp.IsHandleCreated))
							{
								if (!windowHandleListItemMap.ContainsKey(wTemp.Handle))
								{
									System.Drawing.Image imgTemp = null ;
									if (wTemp.Icon != null)
									{
										Icon iconTemp = new Icon(wTemp.Icon, 16 ,16);
										imgTemp = iconTemp.ToBitmap();
									}
									ListItem cw = new ListItem(wTemp.Text, imgTemp);
									wTemp.TextChanged +=new EventHandler(mdiChild_TextChanged);
									wTemp.Closing +=new System.ComponentModel.CancelEventHandler(this.EzChild_Closing);
									wTemp.Closed +=new EventHandler(this.EzChild_Closed);
									wTemp.Disposed +=new EventHandler(childWindow_Disposed);
									windowHandleListItemMap.Add(wTemp.Handle, cw);
									ownerBand.UiToolbarManager.SuspendLayout();
									listItems.Insert(0, cw);
									ownerBand.UiToolbarManager.ResumeLayout(false);
								}
							}
						}
					}
				}
				else
				{
					// Update check marks.
					UpdateChecked();
				}
			}

			// Update GUI.
			if (ownerBand.Visible)
				ownerBand.Refresh();
		}
		#endregion
	}
    
    /// <summary>
	/// Defines a command that will create a <see cref="MdiListTool"/>.
	/// </summary>
	public class MdiListCommand : ListCommand
	{
		/// <summary>
		/// Flag indicating whether a tool is being created.
		/// </summary>
		private bool creating = false;

		/// <summary>
		/// Initializes an instance of <see cref="MdiListCommand"/>.
		/// </summary>
		public MdiListCommand()
		{
		}

		/// <see cref="Command.Create(Tool)"/>
		protected internal override Tool Create(Tool tool)
		{
			// Create can be re-entered through the Command setter, so a nested call hands back the
			// tool unchanged instead of building another.
			if (creating)
			{
				return tool;
			}
			creating = true;
			MdiListTool mtl = null;
			// A tool of any other type is replaced by a new MdiListTool rather than adapted.
			if ((tool == null) || !(tool is MdiListTool))
			{
				mtl = new MdiListTool();
			}
			else
			{
				mtl = tool as MdiListTool ;
			}

			mtl.DisplayItemNumbers = this.DisplayItemNumbers;
			mtl.Grouped = this.Grouped;
			mtl.ShowMruTool = this.ShowMruTool;
			mtl.DisplayAs = this.DisplayAs;
			// The MaxDisplayItems setter throws for values below 1, so an invalid setting on the
			// command fails here.
			mtl.MaxDisplayItems = this.MaxDisplayItems;
			tool = mtl;
			tool.Command = this;
			creating = false;
			return tool;
		}
	}
}
