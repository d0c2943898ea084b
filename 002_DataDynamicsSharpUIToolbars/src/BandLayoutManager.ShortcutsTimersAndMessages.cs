/*
 * Routes keyboard, mouse and timer events for the manager's bands. ProcessShortcutKey and
 * ProcessAcceleratorKey turn key codes into command runs or menu navigation. The Begin/Cancel/End
 * method pairs arm timers whose tick handlers open, expand, scroll, repeat or un-highlight tools
 * and bands. RunMessageLoop pumps the Win32 queue itself while menus are active, and
 * ToolbarMessageFilter, installed by AttachHandles, passes key messages from the normal pump to
 * ProcessToolKey and HandleMenuKey. All of these share fields such as activeTool, activeBand,
 * pendingShortcut and each timer's target, and ReleaseResources gives back what AttachHandles and
 * the timers hold.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing.Text;

namespace DataDynamics.SharpUI.Toolbars
{
	#region ToolbarsManager

	internal partial class BandLayoutManager : CollectionBase 
	{
		/// <summary>
		/// Win32 window message identifiers, matching the standard WM_ constants, that
		/// RunMessageLoop and ToolbarMessageFilter switch on.
		/// </summary>
		private const int WmClose = 0x0010;
		private const int WmNcLButtonDown = 0x00A1;
		private const int WmNcRButtonDown = 0x00A4;
		private const int WmKeyDown = 0x0100;
		private const int WmSysKeyDown = 0x0104;
		private const int WmSysKeyUp = 0x0105;
		private const int WmMouseMove = 0x0200;
		private const int WmLButtonDown = 0x0201;
		private const int WmLButtonUp = 0x0202;
		private const int WmRButtonDown = 0x0204;
		private const int WmRButtonUp = 0x0205;

		/// <summary>
		/// Builds a one- or two-key chord in pendingShortcut across calls and runs the matching
		/// commands. Example: Ctrl+K then C. The first press finds no exact command but one whose
		/// shortcut starts with Ctrl+K, so pendingShortcut is kept and false is returned. The
		/// second press fills SecondKeyCode and runs the commands bound to the whole chord. The
		/// result is the last Execute result, or false when nothing ran.
		/// </summary>
		private bool ProcessShortcutKey( int iKeyCode, bool bCtrl, bool bShift, bool bAlt )
		{
			bool b = false;

			// A lone Alt, Ctrl or Shift press only changes modifiers, so it neither starts nor
			// breaks a chord. In customize mode no shortcut is run.
			if( iKeyCode == (int)Keys.Menu )
				return b;
			if( iKeyCode == (int)Keys.ControlKey )
				return b;
			if( iKeyCode == (int)Keys.ShiftKey )
				return b;
			if( toolbarManager.CustomizeMode == true )
				return b;
			if( pendingShortcut == null )
				pendingShortcut = new ShortcutKey();
			
			// Escape drops a half-typed chord without running anything.
			if( iKeyCode == (int)Keys.Escape )
			{
				pendingShortcut.Clear();
				return b;
			}

			bool bFirstKey = true;
			// Modifier flags are overwritten on every press, so the modifiers held at the second
			// key decide the chord.
			pendingShortcut.Alt = bAlt;
			pendingShortcut.Control = bCtrl;
			pendingShortcut.Shift = bShift;
			if( pendingShortcut.FirstKeyCode == -1 )
			{
				pendingShortcut.FirstKeyCode = iKeyCode;
			}
			else if( pendingShortcut.SecondKeyCode == -1 )
			{
				pendingShortcut.SecondKeyCode = iKeyCode;
				bFirstKey = false;
			}
			else
			{
				return b;
			}

			// An empty DisplayText means the keys cannot form a shortcut. The pending state is
			// dropped so the next key starts fresh.
			if( pendingShortcut.DisplayText == null || pendingShortcut.DisplayText.Length == 0 )
			{
				pendingShortcut.Clear();
				return b;
			}

			CommandCollection cmdCol = toolbarManager.Commands.CommandsByShortcut( pendingShortcut );
			if( cmdCol == null || cmdCol.Count == 0 )
			{
				// After a first key with no exact match, the chord survives only if some command's
				// shortcut begins with it. After a second key, any miss resets it.
				if( bFirstKey == true )
				{
					cmdCol = toolbarManager.Commands.CommandsByShortcutKey( pendingShortcut );
					if( cmdCol == null || cmdCol.Count == 0 )
						pendingShortcut.Clear();
				}
				else
				{
					pendingShortcut.Clear();
				}
				return b;
			}

			// Commands sharing the shortcut run in collection order. Disabled ones are skipped,
			// and a false Execute stops the rest.
			foreach (Command cmd in cmdCol)
			{
				if (true == cmd.Enabled)
				{
					b = cmd.Execute();
					if (b == false)
						break;
				}
			}
			// Cleared after any run, so the next key begins a new shortcut.
			pendingShortcut.Clear();

			return b;
		}
		
		/// <summary>
		/// Handles a letter or digit as a menu accelerator and returns true when a tool matched. It
		/// first picks the band to search: the open sub band of the active band, else the active
		/// band. A dockable band without the accelerator gives way to a visible menu bar, then to
		/// any other visible dockable band. The match works because Keys.A–Keys.Z and
		/// Keys.D0–Keys.D9 equal the character codes of 'A'–'Z' and '0'–'9'. So accelerator "f",
		/// upper-cased to 'F', equals Keys.F.
		/// </summary>
		private bool ProcessAcceleratorKey( int iKeyCode )
		{
			bool b = false;

			// downArrowPressed is only set here, for other members to read.
			if( iKeyCode == (int)Keys.Down )
				downArrowPressed = true;

			if( (	(iKeyCode >= (int)Keys.A && iKeyCode <= (int)Keys.Z)	) 
				|| (iKeyCode >= (int)Keys.D0 && iKeyCode <= (int)Keys.D9) )
			{
				// When a tool of the active band has its sub band open, the letter goes to that
				// dropdown, not its parent.
				Band bSearchDropdown = activeBand;
				if( activeBand != null )
				{
					foreach( Tool t in activeBand.Tools )
					{
						if( t.ToolSubBandDisplayed == true )
						{
							bSearchDropdown = t.SubBand;
							break;
						}
					}
				}
				if( bSearchDropdown != null && bSearchDropdown is DockableBand )
				{
					if( bSearchDropdown.HasAccelerator( iKeyCode ) == false )
						bSearchDropdown = null;
				}
				
				if( bSearchDropdown == null )
				{
					// search for a menu bar that can be activated
					for( int i = 0; i < ToolbarManager.Bands.Count; i++ )
					{
						Band tempBand = ToolbarManager.Bands[ i ];
						if( tempBand.Visible == true )
						{
							// Menu bars are not considered while RedrawPending is set.
							if( tempBand is Menubar && tempBand is DockableBand && this.RedrawPending == false )
							{
								if( tempBand.HasAccelerator( iKeyCode ) == true )
								{
									bSearchDropdown = tempBand;
									break;
								}
							}
						}
					}
				}
				if( bSearchDropdown == null )
				{
					// search for a dockable band that can be activated
					for( int i = 0; i < ToolbarManager.Bands.Count; i++ )
					{
						Band tempBand = ToolbarManager.Bands[ i ];
						if( tempBand.Visible == true )
						{
							if( !( tempBand is Menubar ) && tempBand is DockableBand )
							{
								if( tempBand.HasAccelerator( iKeyCode ) == true )
								{
									bSearchDropdown = tempBand;
									break;
								}
							}
						}
					}
				}
				if( null == bSearchDropdown )
					return false;
				// These drive the circular scan below. An iCurrentTool of -1 means the band has no
				// starting tool.
				int iFirstTool = 0;
				int iCurrentTool = -1;
				// Get matching shortcut given code
				if( activeTool != null && activeTool.ParentBand == bSearchDropdown )
				{
					if( activeTool.ToolAccelerator.Length > 0 && activeTool.ToolAccelerator.ToUpper()[ 0 ] == iKeyCode )
					{
						// Opening a sub band enters menu mode, shows it, raises its first tool and
						// starts keyboard navigation in it. With adaptive menus the popup opens
						// short, and ScheduleFullMenu expands it after the configured delay.
						if( activeTool.ToolHasSubBand == true )
						{
							if( InMenuMode == false )
								EnterMenuModeCore( activeTool, null, false );
							activeTool.State = ToolState.SubBandDisplayed;
							if( ToolbarManager.AdaptiveMenus == true && activeTool.SubBand is PopupMenu)
							{
								((PopupMenu)activeTool.SubBand).FullMenu = false;
								ScheduleFullMenu( (PopupMenu)activeTool.SubBand );
							}
							activeTool.ShowDropdownAnimated( false );
							activeBand = activeTool.SubBand;
							Tool tempBase = null;
							if( activeBand.Tools.Count > 0 )
							{
								tempBase = activeTool;
								activeTool = activeBand.Tools [ 0 ];
								activeTool.State = ToolState.Raised;
								activeTool.NotifyAccessibilityEvent( AccessibleEvents.Focus );
								if( InMenuMode == false )
									EnterMenuMode( tempBase, null );
							}
							if( isKeyboardNavigating == false )
								EnterNavigation( activeBand );
							return true;
						}
						else
						{
							// If another tool in the band shares the accelerator, the press moves
							// the highlight to that tool instead of clicking. Repeated presses
							// therefore step between duplicates.
							bool bUnique = true;
							Tool outTool = activeTool;
							foreach( Tool t in bSearchDropdown.Tools )
							{
								if( t != activeTool && t.ToolAccelerator.ToUpper() == activeTool.ToolAccelerator.ToUpper() )
								{
									bUnique = false;
									outTool = t;
									break;
								}
							}
							if( bUnique == true )
							{
								// A tool that takes input focus gets it and stays raised. Any
								// other tool first leaves menu mode and navigation, then fires its
								// click if it is enabled.
								activeTool.SetInputFocusTool();
								if( activeTool.HasInputFocusTool == true )
								{
									activeTool.State = ToolState.Raised;
									if( isKeyboardNavigating == false )
										EnterNavigation( bSearchDropdown );
								}
								else
								{
									ExitMenuMode();
									LeaveNavigation();
									if( true == outTool.Enabled )
										outTool.InvokeGenerateClick();
								}
							}
							else
							{
								if( activeTool != null )
								{
									activeTool.State = ToolState.Normal;
								}
								activeTool = outTool;
								activeTool.State = ToolState.Raised;
							}
							return true;
						}
					}
					else
					{
						// Save the index of the current tool so we know when we've
						// made a complete pass through the tools; it's used below
						iCurrentTool = bSearchDropdown.Tools.IndexOf( activeTool );
						// Starting one past the active tool lets a repeated press find the next
						// tool with the same accelerator. Example: with 5 tools and the active one
						// at index 2, the scan checks 3, 4, 0 and 1, then stops when iFirstTool
						// wraps back to 2.
						iFirstTool = iCurrentTool + 1;
						if( iFirstTool >= bSearchDropdown.Tools.Count )
							iFirstTool = 0;
					}
				}
				// With no starting tool, iCurrentTool takes the first index checked. The loop then
				// ends once iFirstTool wraps round to it, after Count steps.
				while( iCurrentTool != iFirstTool )
				{
					if( iCurrentTool == -1 )
						iCurrentTool = iFirstTool;
					Tool t = bSearchDropdown.Tools[ iFirstTool ];
					// Tools that are hidden, internally hidden or have no accelerator never match.
					if( t.Visible == true && t.InternalVisibleTool == true && t.ToolAccelerator.Length > 0 && t.ToolAccelerator.ToUpper()[ 0 ] == iKeyCode )
					{
						if( t.ToolHasSubBand == true )
						{
							if( InMenuMode == false )
								EnterMenuModeCore( t, null, false );
							t.State = ToolState.SubBandDisplayed;
							if( ToolbarManager.AdaptiveMenus == true && t.SubBand is PopupMenu )
							{
								((PopupMenu)t.SubBand).FullMenu = false;
								ScheduleFullMenu( (PopupMenu)t.SubBand );
							}
							t.ShowDropdownAnimated( false );
							activeBand = t.SubBand;
							if( activeBand.Tools.Count > 0 )
							{
								activeTool = activeBand.Tools [ 0 ];
								activeTool.State = ToolState.Raised;
								activeTool.NotifyAccessibilityEvent( AccessibleEvents.Focus );
								if( InMenuMode == false )
									EnterMenuMode( t, null );
							}
							if( isKeyboardNavigating == false )
								EnterNavigation( t.SubBand );
						}
						else
						{
							// Because we are looping through each tool in the band until we
							// find the one with the matching accelerator, we need to
							// check to see if any other tools with the same accelerator
							// exist in the same band.  If so, don't call the tool method,
							// just set it to raised state
							bool bContinue = true;
							foreach( Tool temp in bSearchDropdown.Tools )
							{
								if( temp != t )
								{
									if( temp.ToolAccelerator.ToUpper() == t.ToolAccelerator.ToUpper() )
									{
										bContinue = false;
										break;
									}
								}
							}
							if( bContinue == true )
							{
								t.SetInputFocusTool();
								if( t.HasInputFocusTool == true )
								{
									if( activeTool != null )
									{
										activeTool.State = ToolState.Normal;
									}
									activeTool = t;
									activeTool.State = ToolState.Raised;
									if( isKeyboardNavigating == false )
										EnterNavigation( bSearchDropdown );
								}
								else
								{
									ExitMenuMode();
									LeaveNavigation();
									if( t.Enabled == true )
										t.InvokeGenerateClick();
								}
							}
							else
							{
								if( activeTool != null )
								{
									activeTool.State = ToolState.Normal;
								}
								activeTool = t;
								activeTool.State = ToolState.Raised;
							}
						}
						// b becomes true once any tool matched, whichever branch handled it, and
						// the scan stops at that first match.
						b = true;
						break;
					}
					iFirstTool++;
					if( iFirstTool >= bSearchDropdown.Tools.Count )
						iFirstTool = 0;
				} // end loop through tools
			}
			
			return b;
		}

        /// <summary>
        /// Undoes AttachHandles and the timers: it removes the message filter, detaches the window
        /// subclasses, empties and disposes the docks, and disposes the timers. Each field is
        /// nulled after release and the dock list is cleared, so a repeated call finds nothing
        /// left.
        /// </summary>
        internal void ReleaseResources()
		{
			if( messageFilter != null )
			{
				Application.RemoveMessageFilter( messageFilter );
				messageFilter = null;
			}
			if( dockHandle != null )
			{
                // The host window is released only when FindToolbarManager finds none for the host
                // and its controls contain no Dock. The field is dropped in either case.
                if (FindToolbarManager(Host) == null && ContainsDock(Host.Controls) == false)
                    dockHandle.ReleaseHandle();
				dockHandle = null;
			}
            if (mdiClientWindow != null)
            {
                mdiClientWindow.ReleaseHandle();
                mdiClientWindow = null;
            }

            // only destroy controls if it is not design-time
            if (toolbarManager != null && toolbarManager.DesignTimeMode == false)
            {
                // Each dock's rows are emptied one by one before the dock itself is disposed, and
                // the list is cleared afterwards.
                foreach (Dock dockLoop in this.List)
                {
                    if (dockLoop.Rows != null)
                    {
                        foreach (BandRow rowLoop in dockLoop.Rows)
                        {
                            rowLoop.Clear();
                        }
                        dockLoop.Rows.Clear();
                    }
                    dockLoop.Dispose();
                }
                this.List.Clear();
            }

            // Each timer is disposed and nulled so none of the tick handlers runs after release.
            if (bandHoverTimer != null)
            {
                bandHoverTimer.Dispose();
                bandHoverTimer = null;
            }
            if (fullMenuTimer != null)
            {
                fullMenuTimer.Dispose();
                fullMenuTimer = null;
            }
            if (dropdownTimer != null)
            {
                dropdownTimer.Dispose();
                dropdownTimer = null;
            }
            if (openDelayTimer != null)
            {
                openDelayTimer.Dispose();
                openDelayTimer = null;
            }
            if (scrollTimer != null)
            {
                scrollTimer.Dispose();
                scrollTimer = null;
            }
            if (hoverTimer != null)
            {
                hoverTimer.Dispose();
                hoverTimer = null;
            }
            if (autoRepeatTimer != null)
            {
                autoRepeatTimer.Dispose();
                autoRepeatTimer = null;
            }
        }

        /// <summary>
        /// Event handler that releases everything once the object it is subscribed to is disposed.
        /// </summary>
        protected void HandleDisposed(object obj, EventArgs e)
        {
            ReleaseResources();
        }
        
		/// <summary>
		/// Installs the application-wide message filter and attaches window listeners to the host
		/// and, in an MDI parent form, to the MdiClient. It can run again after the host recreates
		/// its handle: an existing dockHandle is released and reassigned to the new Host.Handle.
		/// </summary>
		private void AttachHandles()
		{
			if( toolbarManager != null )
			{
				// this should be done first, so that the hook cannot see the message pump
				// until the filter is actually in place
				if( messageFilter == null )
				{
					messageFilter = new ToolbarMessageFilter( this );
					Application.AddMessageFilter( messageFilter );
				}
                // The pane layout is refreshed only with AutoRedraw on. HandleHostCreated switches
                // it off first, so no refresh happens on that path.
                if (toolbarManager.PaneManager != null && toolbarManager.AutoRedraw == true)
                    toolbarManager.PaneManager.RefreshPaneLayout();
			}

            if (Host != null)
            {
				if( dockHandle == null )
                    dockHandle = new PaneWindow(this, toolbarManager.PaneManager);
				else
					dockHandle.ReleaseHandle();
				dockHandle.AssignHandle( Host.Handle );

                Form frmParent;
                // The form is hostControl itself or the form that contains it.
                if (hostControl is Form)
                    frmParent = (Form)hostControl;
                else
                    frmParent = hostControl.FindForm();
                // The MDI client is attached only once, while mdiClientWindow is still null.
                if (frmParent != null && frmParent.IsMdiContainer == true && mdiClientWindow == null)
                {
                    foreach (Control ctlMDIParentCtls in frmParent.Controls)
                        if (ctlMDIParentCtls is MdiClient)
                        {
                            mdiClientWindow = new MdiClientWindow(this);
                            mdiClientWindow.AssignHandle(ctlMDIParentCtls.Handle);
                        }
                }
            }
		}

		/// <summary>
		/// Runs when the host gets its window handle. AutoRedraw is off during AttachHandles so the
		/// pane layout is not refreshed there, and the change log is cleared once redraw is back
		/// on.
		/// </summary>
		protected void HandleHostCreated(object obj, EventArgs e)
		{
            toolbarManager.AutoRedraw = false;
			AttachHandles();
            toolbarManager.AutoRedraw = true;
            toolbarManager.ClearChangeLog();
        }

		/// <summary>
		/// Every band updates its static tools on each activation. Hidden bands are restored only
		/// when focus is inside the host and the host is a visible Form that is not minimized.
		/// </summary>
		internal void HandleHostActivated( object sender, EventArgs e )
		{
			int iBandCount = toolbarManager.Bands.Count;
			for( int i = 0; i < iBandCount; i++ )
				toolbarManager.Bands[ i ].UpdateStaticTools();

			if( Host.Focused == false && Host.ContainsFocus == false )
			{
				return;
			}

			if( Host is Form && ((Form)Host).WindowState != FormWindowState.Minimized && Host.Visible == true )
			{
				RestoreHiddenBands();
			}
		}

		/// <summary>
		/// Calls ClearDirtyTools on each of the manager's bands, in collection order.
		/// </summary>
		internal void RefreshBandLayouts()
		{
			BandCollection bands = this.toolbarManager.Bands;
			int iBandCount = bands.Count;
			for( int i = 0; i < iBandCount; i++ )
				bands[ i ].ClearDirtyTools();
		}

		/// <summary>
		/// Tick for hoverTimer. hoverBounds is in screen coordinates, like Control.MousePosition,
		/// so the containment test needs no conversion. Nothing changes while the cursor is inside
		/// or the tool holds input focus. Otherwise the timer stops and a tool with its sub band
		/// closed gets a mouse leave (if active), Normal state and a repaint of its docked band.
		/// The hover fields are cleared in both cases.
		/// </summary>
		private void HandleToolHoverTick( object obj, EventArgs e )
		{
            Tool t = hoverTargetTool;

			if( hoverBounds.Contains( Control.MousePosition ) == false && t.HasInputFocusTool == false )
			{
				this.hoverTimer.Stop();
                if (t.ToolSubBandDisplayed == false)
                {
					if( t == this.activeTool )
					{
						t.InvokeMouseLeave();
						activeTool = null;
					}

                    t.State = ToolState.Normal;

                    Band toolsBand = t.ParentBand;
                    if (null != toolsBand)
                    {
	                    if (toolsBand is DockableBand)
	                    {
	                        DockableBand dockableBand = t.ParentBand as DockableBand;
	                        // Floating bands are skipped; only a docked band's area in its dock
	                        // host is invalidated.
	                        if (null != dockableBand && dockableBand.RowLocation != null && dockableBand.DockingArea != DockAreaTypes.Floating)
	                            dockableBand.RowLocation.Owner.DockHost.Invalidate(dockableBand.BandArea);
	                    }
                    }
                }

				hoverOwnerControl = null;
                hoverTargetTool = null;
				hoverBounds = Rectangle.Empty;
            }
        }
		
		/// <summary>
		/// Arms the repeating hover check for one tool. rcToDesktop must be in screen coordinates,
		/// and a new call replaces the previous target.
		/// </summary>
		internal void BeginToolHover( Tool tool, Rectangle rcToDesktop, System.Windows.Forms.Control ctlOwner )
		{
            hoverTargetTool = tool;
			hoverOwnerControl = ctlOwner;
			this.hoverTimer.Start();
			hoverBounds = rcToDesktop;
        }
		
		/// <summary>
		/// Stops hover tracking without touching the tool's state, unlike the tick, which resets it
		/// to Normal.
		/// </summary>
		internal void EndToolHover()
		{
			hoverOwnerControl = null;
            hoverTargetTool = null;
			this.hoverTimer.Stop();
			hoverBounds = Rectangle.Empty;
		}

		/// <summary>
		/// Driven by bandHoverTimer. The band returns to Normal once the cursor leaves
		/// bandHoverRect.
		/// </summary>
		private void HandleBandHoverTick( object obj, EventArgs e )
		{
			Band band = this.hoverBand;

			if( bandHoverRect.Contains( Control.MousePosition ) == false )
			{
				this.bandHoverTimer.Stop();
                band.State = PaneContentKind.Normal;

				if( band is DockableBand )
				{
					DockableBand bandDock = (DockableBand)band;
					// A docked band repaints its area in the dock host so the hover look goes
					// away; a floating band is not invalidated here.
					if( bandDock.DockingArea != DockAreaTypes.Floating )
						bandDock.RowLocation.Owner.DockHost.Invalidate( bandDock.BandArea );
                }

                hoverBand = null;
				bandHoverRect = Rectangle.Empty;
            }
        }
		
		/// <summary>
		/// Same pattern as BeginToolHover: rcToDesktop is in screen coordinates and replaces any
		/// previous band.
		/// </summary>
		internal void BeginBandHover( Band band, Rectangle rcToDesktop )
		{
            hoverBand = band;
			this.bandHoverTimer.Start();
			bandHoverRect = rcToDesktop;
		}
		
		internal void EndBandHover()
		{
			hoverBand = null;
			this.bandHoverTimer.Stop();
			bandHoverRect = Rectangle.Empty;
		}

		/// <summary>
		/// Tick for openDelayTimer. With no tool, the delay was for DockedBand. A cursor over its
		/// more-tools area then opens the toolbar options at openDelayRect, and anywhere else the
		/// band is reset. With a tool, the dropdown opens only if that tool is still the active
		/// one. Moving to another tool during the delay therefore cancels the open.
		/// </summary>
		private void HandleToolOpenTick( object obj, EventArgs e )
		{
			// Stopping first makes this one tick per BeginToolOpen.
			this.openDelayTimer.Stop();

			Tool t = openDelayTool;
			Point ptToLocation = Control.MousePosition;
		
			if( t == null )
			{
				if( DockedBand != null )
				{
					Tool tempTool = null;
					BandHitTestValues bhtv = DockedBand.HitTestInternal( GetDockableBandPoint( ptToLocation, DockedBand ), ref tempTool );
					if( bhtv == BandHitTestValues.MoreTools )
					{
						this.ShowToolbarOptions( openDelayRect, DockedBand );
					}
					else
					{
						DockedBand.State = PaneContentKind.Normal;
					}
				}
			}
			else if( this.activeTool == t )
			{
				// If the full-menu delay on fullMenuTimer is still running, the dropdown opens
				// short; otherwise it opens full.
				if( ToolbarManager.AdaptiveMenus == true && t.SubBand != null && t.SubBand is PopupMenu )
				{
					((PopupMenu)t.SubBand).FullMenu = !this.fullMenuTimer.Enabled;
				}
				t.ShowDropdownAnimated( true );
				t.State = ToolState.SubBandDisplayed;
				activeBand = t.SubBand;

                // From FloatingMenu the state becomes MenuActive only for a tool on DockedBand.
                // From any other state it always becomes MenuActive.
                if (menuState == ToolbarDisplayMode.FloatingMenu)
                {
                    if (DockedBand != null && t.ParentBand == DockedBand)
                        menuState = ToolbarDisplayMode.MenuActive;
                }
                else
                    menuState = ToolbarDisplayMode.MenuActive;
			}
			
			// The targets are cleared on every path, so a stale tool cannot be opened by a later
			// tick.
			openDelayTool = null;
			openDelayRect = Rectangle.Empty;
		}

		/// <summary>
		/// A null tool makes the tick check DockedBand's more-tools area instead of opening a
		/// dropdown.
		/// </summary>
		internal void BeginToolOpen( Tool tool, Rectangle rcToDesktop )
		{
            openDelayTool = tool;
			this.openDelayTimer.Start();
			openDelayRect = rcToDesktop;
		}

		internal void CancelToolOpen()
		{
			this.openDelayTool = null;
			this.openDelayTimer.Stop();
			openDelayRect = Rectangle.Empty;
		}

		/// <summary>
		/// One-shot: it expands every visible popup menu still in short form, not only
		/// fullMenuPending.
		/// </summary>
		private void HandleFullMenuTick( object obj, EventArgs e )
		{
			fullMenuTimer.Stop();
            int iBandCount = toolbarManager.Bands.Count;
            for (int i = 0; i < iBandCount; i++)
            {
                Band bLoop = toolbarManager.Bands[ i ];
                if (bLoop is PopupMenu && bLoop.Visible == true && ((PopupMenu)bLoop).FullMenu == false)
                    ((PopupMenu)bLoop).FullMenu = true;
            }
        }

		/// <summary>
		/// Does nothing unless ShowFullMenusAfterDelay is on. The interval is re-read from
		/// FullMenusDelay on each call.
		/// </summary>
		internal void ScheduleFullMenu( PopupMenu mb )
		{
			if( ToolbarManager.ShowFullMenusAfterDelay == true )
			{
				fullMenuPending = mb;
				this.fullMenuTimer.Interval = ToolbarManager.FullMenusDelay;
				this.fullMenuTimer.Start();
			}
		}
		
		internal void CancelFullMenu()
		{
			fullMenuPending = null;
			fullMenuTimer.Stop();
		}

		/// <summary>
		/// Tick for dropdownTimer, run once per BeginDropdown. With a null dropdownTool it decides
		/// whether the band's menu state should close. With a tool, it decides whether that tool's
		/// sub band stays open, based on where the cursor is now.
		/// </summary>
		private void HandleDropdownTick( object obj, EventArgs e )
		{
			this.dropdownTimer.Stop();

			Tool t = this.dropdownTool;

			if( t == null )
			{
				Tool tempTool = null;
				Point ptToLocation = Control.MousePosition;
				BandHitTestValues bhtv = dropdownBand.HitTestInternal( GetDockableBandPoint( ptToLocation, dropdownBand ), ref tempTool );
				if( bhtv != BandHitTestValues.MoreTools )
				{
					// A cursor over the visible floating toolbar keeps everything open, and
					// dropdownBand is left as it was.
					if( this.floatingToolbar != null && this.floatingToolbar.Visible == true )
					{
						if( this.floatingToolbar.HitTestInternal( GetPopupPoint( ptToLocation, this.floatingToolbar ), ref tempTool ) != BandHitTestValues.Nothing )
						{
							return;
						}
					}

					HideOptionsPopup();
					// Menu mode is kept while an open delay is pending, so that delay's tick can
					// still open its dropdown.
					if( this.openDelayTimer.Enabled == false )
					{
						ExitMenuMode();
					}
					if( this.dropdownBand != null )
						this.dropdownBand.State = PaneContentKind.Normal;
				}
			}
			else
			{
				Tool popLocalTool = null;
				Point ptToLocation = Control.MousePosition;
				// Without a host control the check ends and dropdownTool stays set.
				if( this.hostControl == null )
					return;
				Band tempBand = FindBandAt( this.hostControl.PointToClient( ptToLocation ) );

				// The tool under the cursor is found in the coordinate space of the parent band's
				// type: dock space for dockable bands, popup space otherwise.
				if( t.ParentBand is DockableBand )
				{
					t.ParentBand.HitTestInternal( GetDockableBandPoint( ptToLocation, (DockableBand)t.ParentBand ), ref popLocalTool );
				}
				else
					t.ParentBand.HitTestInternal( GetPopupPoint( ptToLocation, (PopupBand)t.ParentBand ), ref popLocalTool );

				// On a menu bar, a cursor over no tool leaves the dropdown open and only clears
				// dropdownTool.
				if( t.ParentBand is Menubar && popLocalTool == null )
				{
					this.dropdownTool = null;
					return;
				}

				// If the cursor left the tool and did not move into its own sub band, that sub
				// band is hidden. The exception is a cursor on another tool that shares the same
				// sub band.
				if( popLocalTool != t )
				{
					if( t.SubBand == null || t.SubBand != tempBand )
					{
						if( t.SubBand != null && (popLocalTool == null || popLocalTool.SubBand != t.SubBand) && t.SubBand.Visible == true )
						{
							t.HideDropdown();
							t.State = ToolState.Normal;
						}
						this.dropdownTool = null;
						return;
					}
				}

				// The cursor is still on the tool or inside its sub band, so the tool keeps or
				// regains the opened state.
				if( t.State != ToolState.SubBandDisplayed )
				{
					t.State = ToolState.SubBandDisplayed;
				}

				this.dropdownTool = null;
			}
		}
		
		/// <summary>
		/// While the timer runs, only the first request counts. Later calls are ignored until the
		/// tick or CancelDropdown. A null tool makes the tick check the band's more-tools area and
		/// the floating toolbar instead.
		/// </summary>
		internal void BeginDropdown( Tool tool, DockableBand band )
		{
			if( dropdownTimer.Enabled == true )
				return;

			this.dropdownTool = tool;
			dropdownBand = band;
			this.dropdownTimer.Start();
		}

		internal void CancelDropdown()
		{
			dropdownTool = null;
			dropdownBand = null;
			this.dropdownTimer.Stop();
		}

		/// <summary>
		/// Runs on scrollTimer, upward while isScrollingUp is set. Scrolling continues
		/// while the cursor stays on the arrow and the menu can still move, and ends otherwise.
		/// </summary>
		private void HandleScrollTick( object obj, EventArgs e )
		{
			// A menu that is gone or hidden ends scrolling at once.
			if( this.scrollingMenu == null || scrollingMenu.Visible == false )
			{
				EndMenuScroll();
				return;
			}
			Tool t = null;
			System.Drawing.Point pointLocal = GetPopupPoint( Control.MousePosition, this.scrollingMenu );

			BandHitTestValues pmhtv = this.scrollingMenu.HitTestInternal( pointLocal, ref t );
			if( isScrollingUp == true )
			{
				if( pmhtv != BandHitTestValues.ScrollUp || this.scrollingMenu.TryScrollBackward() == false )
				{
					this.EndMenuScroll();
					return;
				}
				scrollingMenu.Refresh();
				return;
			}
			else
			{
				if( pmhtv != BandHitTestValues.ScrollDown || this.scrollingMenu.TryScrollForward() == false )
				{
					this.EndMenuScroll();
					return;
				}
				scrollingMenu.Refresh();
			}
		}

		/// <summary>
		/// A new call replaces the menu and direction of any scroll already running.
		/// </summary>
		private void BeginMenuScroll( PopupMenu pm, bool IsScrollingUp )
		{
			this.scrollTimer.Enabled = true;

			isScrollingUp = IsScrollingUp;

			scrollingMenu = pm;
		}

		/// <summary>
		/// isScrollingUp goes back to true as its resting value.
		/// </summary>
		private void EndMenuScroll()
		{
			scrollTimer.Enabled = false;
			isScrollingUp = true;
			scrollingMenu = null;
		}

		/// <summary>
		/// Runs on autoRepeatTimer. It repeats the click while the tool is active, enabled and still
		/// pressed (Sunken or SunkenAway). Any other state stops the timer.
		/// </summary>
		private void HandleAutoRepeatTick( object obj, EventArgs e )
		{
			if( this.autoRepeatTool != null && this.autoRepeatTool.Enabled == true && this.activeTool == this.autoRepeatTool )
			{
				if( this.activeTool.State == ToolState.Sunken 
					|| this.activeTool.State == ToolState.SunkenAway )
				{
					this.autoRepeatTool.InvokeGenerateClick();
					return;
				}
			}
			this.autoRepeatTimer.Stop();
		}

		/// <summary>
		/// A null tool is ignored. The interval comes from tool.Command.AutoRepeatTime, so the tool
		/// needs a Command.
		/// </summary>
		private void BeginAutoRepeat( Tool tool )
		{
			if( tool != null )
			{
				this.autoRepeatTool = tool;
				this.autoRepeatTimer.Start();
				this.autoRepeatTimer.Interval = tool.Command.AutoRepeatTime;
			}
		}

		/// <summary>
		/// Only the timer is disabled; autoRepeatTool keeps its value until the next
		/// BeginAutoRepeat.
		/// </summary>
		private void EndAutoRepeat()
		{
			this.autoRepeatTimer.Enabled = false;
		}

		/// <summary>
		/// Pumps the thread's Win32 message queue directly while menus are active. PeekMessage with
		/// no flags leaves each message in the queue for inspection. GetMessage then removes it,
		/// and bProceed decides between dispatching and dropping it. Clicks and moves over a
		/// control hosted in a band are dispatched, retargeted to that control through
		/// ipProcWindowHandle, while other mouse input goes to this manager's band handlers. Key
		/// presses are removed early and offered to ProcessToolKey.
		/// </summary>
		private void RunMessageLoop()
		{
			bool bProceed = true;
			bool bToKeepProcessing = true;
			bool bMessageUnprocessed = true;
			IntPtr ipProcWindowHandle = IntPtr.Zero;
			
			while( bToKeepProcessing == true )
			{
				isStartupComplete = true;
				if( User32.WaitMessage() == true )
				{
					// Because we know a message is waiting, this call returns immediately
					// and allows us to determine the type of message
					User32.NativeMessage msg = new User32.NativeMessage();
					while( bToKeepProcessing == true && User32.PeekMessage( ref msg, 0, 0, 0, 0 ) == true )
					{
						bMessageUnprocessed = true;
						ipProcWindowHandle = IntPtr.Zero;
						switch( msg.MessageId )
						{
							// A close message is removed from the queue without being dispatched.
							case WmClose:
								bProceed = false;
								break;
							case WmNcLButtonDown:
							case WmNcRButtonDown:
							case WmLButtonDown:
							case WmRButtonDown:
							{
                                // While a tool holds input focus, clicks pass through unchanged so
                                // that control keeps working.
                                if( activeTool != null && activeTool.HasInputFocusTool == true )
								{
									bProceed = true;
									break;
								}

								Control targetEtControl = Control.FromHandle( msg.Hwnd );
								Point ptScreen = Control.MousePosition;
								Band bandHover = UpdateHoverState();
								// Outside menu mode the click is dispatched and the loop ends.
								if( InMenuMode == false )
								{
									bProceed = true;
									bToKeepProcessing = false;
									break;
								}

								bProceed = false;
								// The low word of LParam is X; with bit 15 set it is turned into a
								// negative value. Y comes from the high bits, and shifting the int
								// right keeps its sign. The point is relative to msg.Hwnd's
								// control, whose PointToScreen turns it into screen coordinates.
								int iX = msg.LParam.ToInt32() & 0xFFFF;
								if( ( iX & 0x8000 ) > 0 )
								{
									iX = iX ^ 0xFFFF;
									iX = iX * -1;
								}
								int iY = msg.LParam.ToInt32() >> 16;
								
								Point point = new Point();
								point.X = iX;
								point.Y = iY;

								if( targetEtControl != null )
									ptScreen = targetEtControl.PointToScreen( point );

								// Let a control hosted in the band under the mouse take the click
								bool bKeep = false;
								// With no band under the cursor the click passes through. A hosted
								// control under the click is focused and receives the message
								// itself.
								if( bandHover == null )
								{
									bKeep = true;
								}
								else
								{
									if( bandHover is PopupBand )
										point = GetPopupPoint( ptScreen, bandHover as PopupBand );
									else
										point = GetDockableBandPoint( ptScreen, bandHover as DockableBand );
									int iBandToolsCount = bandHover.Tools.Count;
									for( int i = 0; i < iBandToolsCount; i++ )
									{
										ControlTool controlTool = bandHover.Tools[ i ] as ControlTool;
										if( controlTool != null && controlTool.Control != null )
										{
											// A control matches when the band-local point lies in
											// its bounds or the message already targets its
											// window.
											if( controlTool.Control.Bounds.Contains( point ) || controlTool.Control.Handle == msg.Hwnd )
											{
												if( controlTool.Control.Focused == false )
													controlTool.Control.Focus();
												bKeep = true;
												ipProcWindowHandle = controlTool.Control.Handle;
												break;
											}
										}
									}
								}
								if( bKeep == true )
								{
									bProceed = true;
									break;
								}

								// Any other click goes to ProcessBandMouseDown with the
								// host-client point, the band-local point for hit testing, and
								// true for the left button.
								point = hostControl.PointToClient( ptScreen );
								Band tempBand = FindBandAt( point );
								Point testPoint = point;
								if( tempBand != null )
								{
									if( tempBand is DockableBand )
										testPoint = GetDockableBandPoint( ptScreen, (DockableBand)tempBand );
									else
										testPoint = GetPopupPoint( ptScreen, (PopupBand)tempBand );
								}
								ProcessBandMouseDown( tempBand, point, hostControl, testPoint, msg.MessageId == WmLButtonDown );
							}
								break;
							// Moves are dropped unless they are over a hosted control or over no
							// band. HandleBandMouseDown still receives the dock-space point even
							// for a move that is passed on, so band tracking keeps up.
							case WmMouseMove:
							{
								if( activeTool != null && activeTool.HasInputFocusTool == true )
								{
									bProceed = true;
									break;
								}
								bProceed = false;

								int iMouseX = msg.LParam.ToInt32() & 0xFFFF;
								if( ( iMouseX & 0x8000 ) > 0 )
								{
									iMouseX = iMouseX ^ 0xFFFF;
									iMouseX = iMouseX * -1;
								}
								int iMouseY = msg.LParam.ToInt32() >> 16;
								
								Point ptMouseMove = Point.Empty;
								ptMouseMove.X = iMouseX;
								ptMouseMove.Y = iMouseY;

								Control targetEtMouseMove = Control.FromHandle( msg.Hwnd );
								Point ptMousePos = Control.MousePosition;
								if( targetEtMouseMove != null )
									ptMousePos = targetEtMouseMove.PointToScreen( ptMouseMove );

								Band bandUnder = FindBandAt( hostControl.PointToClient( ptMousePos ) );
								bool bKeep = false;
								if( bandUnder == null )
								{
									bKeep = true;
								}
								else
								{
									if( bandUnder is PopupBand )
										ptMouseMove = GetPopupPoint( ptMousePos, bandUnder as PopupBand );
									else
										ptMouseMove = GetDockableBandPoint( ptMousePos, bandUnder as DockableBand );
									int iBandToolsCount = bandUnder.Tools.Count;
									for( int i = 0; i < iBandToolsCount; i++ )
									{
										ControlTool controlTool = bandUnder.Tools[ i ] as ControlTool;
										if( controlTool != null && controlTool.Control != null )
										{
											if( controlTool.Control.Bounds.Contains( ptMouseMove ) )
											{
												bKeep = true;
												ipProcWindowHandle = controlTool.Control.Handle;
												break;
											}
										}
									}
								}
								if( bKeep == true )
									bProceed = true;

								ptMouseMove = GetDockPoint( ptMousePos, null );
								HandleBandMouseDown( ptMouseMove );
							}
								break;
							// A release on a control other than a Dock or NoFocusForm passes
							// through when no band is under the cursor or when the control is
							// hosted by that band; a ComboDropList always counts as such a
							// control. Otherwise the point is moved into host-client coordinates
							// for HandlePopupMouseUp.
							case WmLButtonUp:
							case WmRButtonUp:
							{
                                if( activeTool != null && activeTool.HasInputFocusTool == true )
								{
									bProceed = true;
									break;
								}
								bProceed = false;

								int iX = msg.LParam.ToInt32() & 0xFFFF;
								if( ( iX & 0x8000 ) > 0 )
								{
									iX = iX ^ 0xFFFF;
									iX = iX * -1;
								}
								int iY = msg.LParam.ToInt32() >> 16;
								
								Point point = new Point();
								point.X = iX;
								point.Y = iY;

								Band bandSelected = FindBandAt( hostControl.PointToClient( Control.MousePosition ) );
								Control targetEtControl = Control.FromHandle( msg.Hwnd );
								if( targetEtControl != null )
								{
									if( ( !( targetEtControl is Dock ) && !( targetEtControl is NoFocusForm ) ) || targetEtControl is ComboDropList )
									{
										bool bKeep = false;
										if( bandSelected == null )
										{
											bKeep = true;
										}
										else
										{
											int iCurrentBandToolsCount = bandSelected.Tools.Count;
											for( int i = 0; i < iCurrentBandToolsCount; i++ )
												if( bandSelected.Tools[ i ] is ControlTool && ((ControlTool)bandSelected.Tools[ i ]).Control == targetEtControl )
												{
													bKeep = true;
													break;
												}
										}
										if( bKeep == true )
										{
											bProceed = true;
											break;
										}
									}

									Point pTranslatedPoint = targetEtControl.PointToScreen( point );
									point = hostControl.PointToClient( pTranslatedPoint );
								}
								else
								{
									point = this.hostControl.PointToClient( Control.MousePosition );
								}
								HandlePopupMouseUp( point, msg.MessageId == WmLButtonUp );
							}
								break;
							case WmKeyDown:
							case WmSysKeyDown:
							{
								bProceed = false;
								// Bit 30 of LParam marks an auto-repeat of a key already down. A
								// held Alt is therefore dropped rather than handled again.
								if( msg.WParam.ToInt32() == (int)Keys.Menu )
								{
									int previousKeyState = ( msg.LParam.ToInt32() >> 30 ) & 0x1;
									if( previousKeyState > 0 )
										break;
								}
								// Key messages are removed here, before handling.
								// bMessageUnprocessed stops the code below from removing a second
								// message. Bit 29 reports Alt held, and a key ProcessToolKey does
								// not handle is dispatched normally.
								User32.GetMessage( ref msg, 0, 0, 0 );
								bMessageUnprocessed = false;
								int altDown = ( msg.LParam.ToInt32() >> 29 ) & 0x1;
								bool handled = ProcessToolKey( msg.WParam.ToInt32(), altDown == 1 );
								if( handled == false )
								{
									User32.TranslateMessage( ref msg );
									User32.DispatchMessage( ref msg );
								}
							}
								break;
							// Alt-key releases are always removed and go to HandleMenuKey.
							case WmSysKeyUp:
								bProceed = false;
								HandleMenuKey( msg.WParam.ToInt32() );
								break;
							default:
								bProceed = true;
								break;
						}
	
						// Unless InMenuMode is set, one message ends the loop, and
						// isStartupComplete is reset along with it.
						if( InMenuMode == false )
						{
							bToKeepProcessing = false;
							isStartupComplete = false;
							if( msg.MessageId == WmClose )
								System.Windows.Forms.Application.DoEvents();
						}
						
						// Messages the switch left in the queue are removed here: dropped when
						// bProceed is false, otherwise dispatched. Those over a hosted control are
						// retargeted to its window. A NullReferenceException thrown while
						// dispatching is caught, so the loop keeps running.
						if( bMessageUnprocessed == true )
						{
							if( bProceed == false )
							{
								User32.GetMessage( ref msg, 0, 0, 0 );
							}
							else
							{
								if( User32.GetMessage( ref msg, 0, 0, 0 ) )
								{
									if( ipProcWindowHandle != IntPtr.Zero )
										msg.Hwnd = ipProcWindowHandle;
									User32.TranslateMessage( ref msg );
									try{User32.DispatchMessage( ref msg );}catch(NullReferenceException){}
								}
							}
						}
					}
				}
			}	// end while( bToKeepProcessing == true )
		}	// end RunMessageLoop()

		/// <summary>
		/// Registered with Application.AddMessageFilter, so it sees messages from the application's
		/// normal pump; returning true from PreFilterMessage keeps a message from being dispatched.
		/// For key messages the owner's key handlers decide the result, while clicks only refresh
		/// hover state and always pass on.
		/// </summary>
		private class ToolbarMessageFilter : IMessageFilter
		{
            private BandLayoutManager owner = null;  // the manager associated with the filter

            public ToolbarMessageFilter( BandLayoutManager manager )
            {
                this.owner = manager;
            }

			public bool PreFilterMessage( ref Message m )
			{
                // don't filter messages if the app's form isn't the active form
				Form form = null;
				// The form checked is the host itself or the form that contains it.
				if( owner.Host is Form )
				{
					form = owner.Host as Form;
				}
				if( form == null )
				{
					form = owner.Host.FindForm();
				}
				if( form != null )
				{
					// The filter stays out of the way while the host form is inactive, while focus
					// sits in a control other than a Dock, Pane or Form, and while a visible modal
					// owned form exists. On Mono the ActiveControl can lag behind the focus (a user
					// control in a pane that takes it), and no window but a control holds it.
					if( form.Focused == false && form.ContainsFocus == false )
						return false;
					if( form.ActiveControl != null && !User32.onMono )
						if( !( form.ActiveControl is Dock ) && !( form.ActiveControl is Pane ) && !( form.ActiveControl is Form ) )
							if( form.ActiveControl.Focused == false && form.ActiveControl.ContainsFocus == false )
								return false;
					// A visible modal form owned by the host form keeps all its messages away from
					// the toolbars.
					foreach( Form ownedForm in form.OwnedForms )
					{
						if( ownedForm.Visible == true && ownedForm.Modal == true )
							return false;
					}
				}

				switch( m.Msg )
				{
					case WmSysKeyDown:
					{
                        // While UiToolbarManager.reservedFlagTwo is set, key and click messages
                        // pass through untouched.
                        if (UiToolbarManager.reservedFlagTwo == true)
                            return false;
						if( m.WParam.ToInt32() == (int)Keys.Menu )
						{
							// An auto-repeated Alt (bit 30 set) is swallowed without processing,
							// so holding Alt does not act again.
							int iRetVal = ( m.LParam.ToInt32() >> 30 ) & 0x1;
							if( iRetVal > 0 )
							{
								return true;
							}
						}
						// Bit 29 of LParam is set when Alt is held with the key.
						int iContext = ( m.LParam.ToInt32() >> 29 ) & 0x1;
						return owner.ProcessToolKey( m.WParam.ToInt32(), iContext == 1 );
					}
					case WmSysKeyUp:
					{
                        if (UiToolbarManager.reservedFlagTwo == true)
                            return false;
						return owner.HandleMenuKey( m.WParam.ToInt32() );
					}
					case WmKeyDown:
					{
                        if (UiToolbarManager.reservedFlagTwo == true)
                            return false;
						// A plain key-down is always handled as pressed without Alt.
						return owner.ProcessToolKey( m.WParam.ToInt32(), false );
					}
					case WmNcLButtonDown:
					case WmNcRButtonDown:
					case WmLButtonDown:
					case WmRButtonDown:
						// Clicks are never swallowed here; they only bring the hover state up to
						// date.
						if( UiToolbarManager.reservedFlagTwo == true )
							return false;
						owner.UpdateHoverState();
						return false;
					default:
						return false;
				}
			}
		}
	}
	
	#endregion ToolbarsManager
}
