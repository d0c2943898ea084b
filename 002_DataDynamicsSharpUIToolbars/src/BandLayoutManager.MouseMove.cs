/*
 * Handles one mouse move over a toolbar band, or over no band when band is null, and returns
 * whether any band or tool state it set changed. The first phase hit-tests the band: it sets the
 * band's own areas (MDI buttons, more-tools, grab handle, expand menu) to hot or pressed and
 * starts band hover timers. The second phase moves tool states and activeTool, DropdownTool,
 * DockedBand, activeBand and menuState according to whether the button is held (read from
 * dropIndicatorVisible), menu mode, keyboard navigation and design or customize mode, where it
 * also starts tool drags. The cursor is built up in a local variable and applied once at the end,
 * after the move is forwarded to the band and the active tool; early returns skip both steps.
 */
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Collections;
using Dock = DataDynamics.SharpUI.Toolbars.Dock;
using DataDynamics.SharpUI;
using System.Security.Permissions;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class BandLayoutManager : CollectionBase
	{
		/// <summary>
		/// ptHitTest is passed to the band's hit test and to the band and tool mouse-move events;
		/// ptParentCoord is only compared with dragStartPoint for the drag threshold; ctrl is the
		/// hosting control, used for screen rectangles, tooltips and drag handling.
		/// </summary>
		internal bool ProcessHitTest(Band band, Point ptParentCoord, Control ctrl, Point ptHitTest)
		{
			// SkipNextHitTest lasts for a single call: that call clears it and returns false with
			// no state change, cursor update or event dispatch.
			if (SkipNextHitTest)
			{
				SkipNextHitTest = false;
				return false;
			}
			// With tracking disabled, only popup bands and an ongoing tool drag are still
			// processed.
			if (!IsTrackingEnabled)
			{
				if (!(band is PopupBand) && !isToolDragging)
					return false;
			}
			// While the active tool reports HasInputFocusTool, the move is ignored as a whole, so
			// tool states and the cursor stay as they are.
			if (activeTool != null && activeTool.HasInputFocusTool)
				return false;
			// c is the working cursor. Branches below only assign to it, and it is written to
			// Cursor.Current at the end if it differs. In WhatsThisHelp mode the current cursor is
			// kept in savedCursor first, so later branches can restore it.
			Cursor c = Cursor.Current;
			if (toolbarManager.CurrentMode == CurrentModeTypes.WhatsThisHelp && c != Cursors.Help)
			{
				savedCursor = c;
				c = Cursors.Help;
			}
			bool add;
			// add marks design-time or customize handling. Pointing at the visible popup menu or
			// the visible popup toolbar itself still gets runtime handling. Example: customizing
			// with popupToolbar shown and band == popupToolbar gives add = false, while any other
			// band gives true.
			if (IsDesignTime || IsCustomizing)
			{
				if (popupMenu != null && popupMenu.Visible && band == popupMenu)
					add = false;
				else if (popupToolbar != null && popupToolbar.Visible)
					add = !(band == popupToolbar);
				else
					add = true;
			}
			else
				add = false;
			bool bAdd = add;
			// Indicates the mouse is pressed.
			bool bPressed = dropIndicatorVisible;
			// Indicates whether state changed at all.
			bool bStateChanged = false;
			// The tool that mouse is over.
			Tool curtl = null;
			// Hit test results from the toolbar.
			BandHitTestValues whatHit = BandHitTestValues.Nothing;

			if (band != null)
			{
				// bbandok stays false only when keyboard navigation with an active tool rejects
				// this band. Every other case lets the band be hit-tested.
				bool bbandok = false;
				// While isKeyboardNavigating is set with an active tool, only the tool's own band, or a
				// band reached by walking OwnerTool.ParentBand upward, is hit-tested. Other bands
				// leave the open menu chain alone. The walk stops at a band with no OwnerTool.
				if (isKeyboardNavigating && activeTool != null)
				{
					if (activeTool.ParentBand == band)
						bbandok = true;
					else
					{
						Band ownerChainBand = null;
						if (activeTool.ParentBand.OwnerTool != null)
							ownerChainBand = activeTool.ParentBand.OwnerTool.ParentBand;
						while (ownerChainBand != null)
						{
							if (ownerChainBand == band)
							{
								bbandok = true;
								break;
							}
							else if (ownerChainBand.OwnerTool != null)
								ownerChainBand = ownerChainBand.OwnerTool.ParentBand;
							else
								break;
						}
					}
				}
				else
					bbandok = true;
				if (bbandok)
				{
					// When the pointer moves to another band, the previous hoverBand drops any
					// transient hot or pressed state. Normal, MoreToolsPressed, MoreToolsDropped
					// and Selected are kept because they stand for an open overflow or a
					// selection. hoverBand is only read here.
					if (hoverBand != null && band != hoverBand)
					{
						if (hoverBand.State != PaneContentKind.Normal &&
							hoverBand.State != PaneContentKind.MoreToolsPressed &&
							hoverBand.State != PaneContentKind.MoreToolsDropped &&
							hoverBand.State != PaneContentKind.Selected)
							hoverBand.State = PaneContentKind.Normal;
					}

					// See what the toolbar is reporting that it is over.
					whatHit = band.HitTestInternal(ptHitTest, ref curtl);
					// HitTestInternal fills curtl through the ref argument. Mouse leave and enter
					// events fire when the tool under the pointer differs from activeTool, but
					// activeTool itself is only reassigned in the second phase.
					if (curtl == null)
					{
						if (activeTool != null)
							activeTool.InvokeMouseLeave();
					}
					else if (curtl != activeTool)
					{
						if (activeTool != null)
							activeTool.InvokeMouseLeave();
						curtl.InvokeMouseEnter();
					}

					// Band-area states are tracked only in runtime handling. Design-time or
					// customize moves skip straight to the drag and cursor logic.
					if (!bAdd)
					{
						// While the button is held, each MDI button toggles between Pressed and
						// Hot as the pointer leaves and re-enters it. Example: press on close
						// gives MdiClosePressed, dragging off gives MdiCloseHot, dragging back
						// gives MdiClosePressed again. Each toggle returns false at once and skips
						// tool states, the cursor and event dispatch.
						if (bPressed)
						{
							if (band.State == PaneContentKind.MdiClosePressed && whatHit != BandHitTestValues.MdiClose)
							{
								band.State = PaneContentKind.MdiCloseHot;
								return false;
							}
							if (whatHit == BandHitTestValues.MdiClose && band.State == PaneContentKind.MdiCloseHot)
							{
								band.State = PaneContentKind.MdiClosePressed;
								return false;
							}
							if (band.State == PaneContentKind.MdiRestorePressed && whatHit != BandHitTestValues.MdiMaxRestore)
							{
								band.State = PaneContentKind.MdiRestoreHot;
								return false;
							}
							if (whatHit == BandHitTestValues.MdiMaxRestore && band.State == PaneContentKind.MdiRestoreHot)
							{
								band.State = PaneContentKind.MdiRestorePressed;
								return false;
							}
							if (band.State == PaneContentKind.MdiMinimizePressed && whatHit != BandHitTestValues.MdiMinimize)
							{
								band.State = PaneContentKind.MdiMinimizeHot;
								return false;
							}
							if (whatHit == BandHitTestValues.MdiMinimize && band.State == PaneContentKind.MdiMinimizeHot)
							{
								band.State = PaneContentKind.MdiMinimizePressed;
								return false;
							}
							// The expand area turns pressed once, with its tooltip set on entry,
							// and returns to Normal as soon as a held move leaves it.
							if (whatHit == BandHitTestValues.ExpandMenu)
							{
								if (band.State != PaneContentKind.ExpandMenuPressed)
								{
									ToolbarManager.SetToolTipText(ctrl, Localization.ResourceStrings.GetStringOrDefault("ExpandMenu", "Expand"), "");
									band.State = PaneContentKind.ExpandMenuPressed;
									bStateChanged = true;
								}
							}
							else if (band.State == PaneContentKind.ExpandMenuPressed)
							{
								band.State = PaneContentKind.Normal;
								bStateChanged = true;
							}
						}
						else
						{
							// No button held: the hit area picks the band's hover state.
							switch (whatHit)
							{
								case BandHitTestValues.MoreTools:
									if (band.State != PaneContentKind.MoreToolsHot)
									{
										// In menu mode, pointing at the overflow area of the band
										// that owns the open dropdown hands DropdownTool to
										// BeginDropdown, clears activeTool, and opens the overflow
										// through BeginToolOpen with no tool and the area's screen
										// rectangle. It then switches menuState to FullMenu and
										// returns bStateChanged, which is still false on this
										// path. Any other menu-mode case does nothing here.
										if (InMenuMode)
										{
											if (menuState == ToolbarDisplayMode.Dropdown && DropdownTool != null && DropdownTool.ParentBand == band)
											{
												BeginDropdown(DropdownTool, null);
												activeTool = null;
												band.State = PaneContentKind.MoreToolsDropped;
												BeginToolOpen(null, ctrl.RectangleToScreen(band.MoreToolsArea));
												menuState = ToolbarDisplayMode.FullMenu;
												return bStateChanged;
											}
											break;
										}
										ToolbarManager.SetToolTipText(ctrl, Localization.ResourceStrings.GetStringOrDefault("ToolbarOptions", "Toolbar Options"), "");
										// Outside isKeyboardNavigating the area hot-tracks with a hover
										// timer. Inside it, only the active band turns hot and
										// releases its active tool.
										if (!isKeyboardNavigating)
										{
											band.State = PaneContentKind.MoreToolsHot;
											EndBandHover();
											BeginBandHover(band, ctrl.RectangleToScreen(band.MoreToolsArea));
										}
										else if (activeBand == band)
										{
											band.State = PaneContentKind.MoreToolsHot;
											if (activeTool != null)
											{
												activeTool.State = ToolState.Normal;
												activeTool = null;
											}
										}
										bStateChanged = true;
									}
									else if (!isKeyboardNavigating)
									{
										EndBandHover();
										BeginBandHover(band, ctrl.RectangleToScreen(band.MoreToolsArea));
									}
									break;
								case BandHitTestValues.MdiClose:
									// The MDI buttons ignore hovering while InMenuMode is set.
									if (band.State != PaneContentKind.MdiCloseHot && band.State != PaneContentKind.MdiClosePressed)
									{
										if (!InMenuMode)
										{
											ToolbarManager.SetToolTipText(ctrl, Localization.ResourceStrings.GetStringOrDefault("CloseMdiChild", "Close Window"), "");
											band.State = PaneContentKind.MdiCloseHot;
											if (!isKeyboardNavigating)
												BeginBandHover(band, ctrl.RectangleToScreen(band.MdiCloseArea));
											bStateChanged = true;
										}
									}
									else if (!isKeyboardNavigating)
									{
										BeginBandHover(band, ctrl.RectangleToScreen(band.MdiCloseArea));
									}
									break;
								case BandHitTestValues.MdiMaxRestore:
									// Same pattern as close: the state turns hot only on entry and
									// outside menu mode, and later moves inside the area only
									// restart the hover.
									if (band.State != PaneContentKind.MdiRestoreHot && band.State != PaneContentKind.MdiRestorePressed)
									{
										if (!InMenuMode)
										{
											ToolbarManager.SetToolTipText(ctrl, Localization.ResourceStrings.GetStringOrDefault("RestoreMdiChild", "Restore Window"), "");
											band.State = PaneContentKind.MdiRestoreHot;
											if (!isKeyboardNavigating)
												BeginBandHover(band, ctrl.RectangleToScreen(band.MdiRestoreArea));
											bStateChanged = true;
										}
									}
									else if (!isKeyboardNavigating)
									{
										BeginBandHover(band, ctrl.RectangleToScreen(band.MdiRestoreArea));
									}
									break;
								case BandHitTestValues.MdiMinimize:
									if (band.State != PaneContentKind.MdiMinimizeHot && band.State != PaneContentKind.MdiMinimizePressed)
									{
										if (!InMenuMode)
										{
											ToolbarManager.SetToolTipText(ctrl, Localization.ResourceStrings.GetStringOrDefault("MinimizeMdiChild", "Minimize Window"), "");
											band.State = PaneContentKind.MdiMinimizeHot;
											if (!isKeyboardNavigating)
												BeginBandHover(band, ctrl.RectangleToScreen(band.MdiMinArea));
											bStateChanged = true;
										}
									}
									else if (!isKeyboardNavigating)
									{
										BeginBandHover(band, ctrl.RectangleToScreen(band.MdiMinArea));
									}
									break;
								// The grab handle starts its hover only on the move that makes it
								// hot.
								case BandHitTestValues.GrabHandle:
									if (band.State != PaneContentKind.GrabHandleHot)
									{
										band.State = PaneContentKind.GrabHandleHot;
										bStateChanged = true;
										BeginBandHover(band, ctrl.RectangleToScreen(band.GrabHandleArea));
									}
									break;
								case BandHitTestValues.ExpandMenu:
									if (band.State != PaneContentKind.ExpandMenuHot)
									{
										ToolbarManager.SetToolTipText(ctrl, Localization.ResourceStrings.GetStringOrDefault("ExpandMenu", "Expand"), "");
										band.State = PaneContentKind.ExpandMenuHot;
										bStateChanged = true;
										BeginBandHover(band, ctrl.RectangleToScreen(band.MoreToolsArea));
									}
									break;
								// Leaving the band's active areas while the overflow is dropped
								// calls BeginDropdown with the band as a DockableBand, or null if
								// it is not one.
								case BandHitTestValues.Border:
								case BandHitTestValues.Nothing:
									if (band.State == PaneContentKind.MoreToolsDropped)
										BeginDropdown(null, band as DockableBand);
									break;
								case BandHitTestValues.ScrollUp:
								case BandHitTestValues.ScrollDown:
									// Menu scrolling starts only while scrollTimer is idle, so
									// repeated moves over a scroll arrow do not restart it. The
									// band is passed as a PopupMenu, or null if it is not one.
									if (!scrollTimer.Enabled)
										BeginMenuScroll(band as PopupMenu, whatHit == BandHitTestValues.ScrollUp);
									break;
								default:
									// Over a tool or any other area, a pressed or dropped overflow
									// is handed to BeginDropdown. Any other non-Normal state is
									// reset to Normal.
									if (band.State == PaneContentKind.MoreToolsPressed || band.State == PaneContentKind.MoreToolsDropped)
									{
										BeginDropdown(null, band as DockableBand);
									}
									else if (band.State != PaneContentKind.Normal)
									{
										band.State = PaneContentKind.Normal;
										bStateChanged = true;
									}
									break;
							}
						}
					}
				}
			}
			else if (activeTool != null)
			{
				// With no band under the pointer, the active tool gets a mouse leave but stays the
				// active tool here.
				activeTool.InvokeMouseLeave();
			}

			// Second phase, tool states: held in design or customize mode (drag), held in menu
			// mode, held otherwise, then not held in menu mode and not held otherwise.
			if (bPressed)
			{
				if (bAdd)
				{
					// Drags shown while the customization form is open, or tool drags in menu
					// mode, are fed through HandleDragOver on each move instead of a separate drag
					// call.
					if ((toolbarManager.CustomizationForm != null && toolbarManager.CustomizationForm.Visible) || (InMenuMode && isToolDragging))
					{
						// Any movement starts the drag. Example: dragStartPoint (10,10) and
						// ptParentCoord (10,11) give offsetY = -1, so the drag begins; exactly
						// (10,10) returns false.
						if (!isToolDragging)
						{
							int offsetX = (dragStartPoint.X - ptParentCoord.X);
							int offsetY = (dragStartPoint.Y - ptParentCoord.Y);
							if ((offsetX == 0) && (offsetY == 0))
								return false;
							isToolDragging = true;
							dragCommitted = true;
						}
						// One drag object, wrapping activeTool, is created per drag and reused by
						// later moves until it is cleared.
						if (dragObject == null)
							dragObject = new TbmDragObject(activeTool);
						Point p = Control.MousePosition;

						IToolDragHandler i = null;
						if (ctrl != null && ctrl is IToolDragHandler)
						{
							i = ctrl as IToolDragHandler;
						}
						// The effect is computed at the screen mouse position. i is null when ctrl
						// is not a drag handler, and Dock.ToolDropCursor is then used as the drag
						// cursor.
						DragDropEffects fx = HandleDragOver(p, dragObject, i);
						Cursor dragCursor;
						if (isToolDragging)
						{
							if (i != null)
								dragCursor = i.GetDragCursor(fx);
							else
								dragCursor = Dock.ToolDropCursor;
						}
						else
						{
							dragCursor = savedCursor;
						}

						// A null drag cursor leaves the working cursor as it was.
						if (dragCursor != null)
						{
							c = dragCursor;
						}
					}
					else if (!isToolDragging)
					{
						// Same movement threshold as above. Here the first real move starts a
						// whole drag through the hosting control's DoDragTool, and the code after
						// the call treats the drag as finished.
						int offsetX = (dragStartPoint.X - ptParentCoord.X);
						int offsetY = (dragStartPoint.Y - ptParentCoord.Y);
						if ((offsetX == 0) && (offsetY == 0))
							return false;
						isToolDragging = true;

						if (activeTool != null)
						{
							Band bandBeforeDrag = activeTool.ParentBand;
							// Move, Copy and Scroll are only the starting value. The host's
							// DoDragTool result replaces it, and a host that is not a Dock,
							// PopupForm or FloatingWindow returns false without dragging.
							DragDropEffects dropEffects = DragDropEffects.Move;
							dropEffects |= DragDropEffects.Copy | DragDropEffects.Scroll;

							if (ctrl is Dock)
							{
								dropEffects = ((Dock)ctrl).DoDragTool(activeTool);
							}
							else if (ctrl is PopupForm)
							{
								dropEffects = ((PopupForm)ctrl).DoDragTool(activeTool);
							}
							else if (ctrl is FloatingWindow)
							{
								dropEffects = ((FloatingWindow)ctrl).DoDragTool(activeTool);
							}
							else
								return false;

							if (Control.MouseButtons != MouseButtons.None)
								isToolDragging = false;

							// A tool dropped nowhere without the Ctrl key is removed.
							if ((dropEffects == DragDropEffects.None) && ((Control.ModifierKeys & Keys.Control) == 0))
							{
								// draggedTool re-reads activeTool after the drag, and
								// bandAfterDrag is its parent band at that point.
								Tool draggedTool = activeTool;
								if (draggedTool != null)
								{
									Band bandAfterDrag = draggedTool.ParentBand;
									// The tool is removed only if it is still in bandBeforeDrag, the band
									// captured before the drag ran. A drop that moved it elsewhere
									// leaves it alone. The removal is grouped in a designer
									// transaction when one is returned, and still happens when
									// none is.
									if (bandAfterDrag != null && bandBeforeDrag.Tools.Contains(draggedTool))
									{
										DesignerTransaction transaction = BeginDesignerTransaction();
										NotifyBandChanging(bandAfterDrag);
										bandBeforeDrag.Tools.Remove(draggedTool);
										bandBeforeDrag.Invalidate();
										toolbarManager.DestroyDesignComponent(draggedTool);
										NotifyBandChanged(bandAfterDrag);

										if (transaction != null)
										{
											transaction.Commit();
											transaction = null;
										}
										// The removal is recorded as a move with an empty target,
										// index -1 and ToolbarFeature.SubBand.
										toolbarManager.RecordToolMove(draggedTool.Name, "", -1, ToolbarFeature.SubBand);
									}
								}
							}

							// Drag state is cleared in this order: drop indicator hidden, the
							// host's IsDragging reset, dragObject, dropIndicatorVisible and
							// isToolDragging cleared. Outside design time the manager mode returns
							// to Normal, and this path returns true.
							ShowDropIndicator(ctrl as IToolDragHandler, null, null, false);
							((IToolDragHandler)ctrl).IsDragging = false;
							c = savedCursor;
							dragObject = null;
							dropIndicatorVisible = false;
							isToolDragging = false;

							if (!IsDesignTime)
							{
								toolbarManager.CurrentMode = CurrentModeTypes.Normal;
							}
							return true;
						}
					}
				}
				else if (InMenuMode)
				{
					// Held in menu mode, with no tool under the pointer or the dropdown owner
					// under it. Off every band, an active tool without an open sub band goes back
					// to Normal. Over the expand area of the active tool's band, with its sub band
					// open, the tool goes to BeginDropdown and is reset.
					if (curtl == null || DropdownTool == curtl)
					{
						if (band == null)
						{
							if (activeTool != null && !activeTool.ToolSubBandDisplayed && activeTool.State != ToolState.Normal)
							{
								activeTool.State = ToolState.Normal;
								activeTool = null;
								bStateChanged = true;
							}
						}
						else if (whatHit == BandHitTestValues.ExpandMenu && activeTool != null &&
							activeTool.ParentBand == band && activeTool.ToolSubBandDisplayed)
						{
							BeginDropdown(activeTool, null);
							if (activeTool.State != ToolState.Normal)
							{
								activeTool.State = ToolState.Normal;
								activeTool = null;
								bStateChanged = true;
							}
						}
					}
					else if (curtl.ParentBand == DockedBand)
					{
						// On the docked menu bar, a plain tool ends menu mode and the full-menu
						// timer and becomes the raised active tool if enabled. Clearing
						// dropIndicatorVisible ends the held handling for later moves.
						if (!curtl.ToolHasSubBand)
						{
							ExitMenuMode();
							if (fullMenuTimer.Enabled)
							{
								fullMenuTimer.Stop();
							}
							if (curtl.Enabled)
							{
								activeTool = curtl;
								activeTool.State = ToolState.Raised;
							}
							dropIndicatorVisible = false;
						}
						else
						{
							// A tool with a sub band takes over as DropdownTool. The previous
							// dropdown is hidden directly when this band is dockable, and
							// otherwise handed to BeginDropdown.
							if (band is DockableBand)
							{
								if (DropdownTool != null)
									DropdownTool.HideDropdown();
							}
							else if (DropdownTool != null)
							{
								BeginDropdown(DropdownTool, null);
							}
							DropdownTool = curtl;
							DockedBand = curtl.ParentBand as DockableBand;
							activeTool = curtl;
							activeTool.State = ToolState.SubBandDisplayed;
							// With adaptive menus, the popup shows its full menu only when
							// fullMenuTimer is not running. Example: timer running gives FullMenu
							// = false, so the short menu shows.
							if (ToolbarManager.AdaptiveMenus && activeTool.SubBand != null && activeTool.SubBand is PopupMenu)
							{
								((PopupMenu)activeTool.SubBand).FullMenu = !fullMenuTimer.Enabled;
							}
							activeTool.ShowDropdownAnimated(false);
							menuState = ToolbarDisplayMode.Dropdown;
							bStateChanged = true;
						}
					}
					else if (curtl.ParentBand is PopupBand)
					{
						// Only the first sibling with a displayed sub band is handled. If it is
						// another tool, it goes to BeginDropdown and to Normal; if it is curtl,
						// curtl is put into SubBandDisplayed.
						for (int toolCount = curtl.ParentBand.Tools.Count, toolIndex = 0; toolIndex < toolCount; toolIndex++)
						{
							Tool tlInc = curtl.ParentBand.Tools[toolIndex];
							if (tlInc.ToolSubBandDisplayed == true)
							{
								if (tlInc != curtl)
								{
									BeginDropdown(tlInc, null);
									tlInc.State = ToolState.Normal;
									break;
								}
								else
								{
									if (tlInc.State == ToolState.SubBandDisplayed)
										break;
									tlInc.State = ToolState.SubBandDisplayed;
									break;
								}
							}
						}
						// The previous active tool goes back to Normal unless its own sub band is
						// still open.
						if (activeTool != null && curtl != activeTool && !activeTool.ToolSubBandDisplayed)
						{
							activeTool.State = ToolState.Normal;
							bStateChanged = true;
						}
						if (activeTool != curtl)
						{
							activeTool = curtl;
						}
						if (activeTool.Enabled)
						{
							if (activeTool.ToolHasSubBand)
							{
								// A pending open for a different tool is cancelled, except for
								// openDelayTool. A new open is started only when the timer is
								// idle.
								if (openDelayTimer.Enabled && activeTool != openDelayTool)
								{
									CancelToolOpen();
								}
								if (!openDelayTimer.Enabled)
								{
									// The open rectangle is the tool's bounds in ctrl coordinates
									// converted to screen coordinates.
									Rectangle rc = Rectangle.Empty;
									rc.Location = activeTool.Location;
									rc.Size = activeTool.Size;
									rc = ctrl.RectangleToScreen(rc);
									BeginToolOpen(activeTool, rc);
								}
							}
							// The tool is raised even when an open of its sub band has just been
							// scheduled.
							activeTool.State = ToolState.Raised;
							bStateChanged = true;
						}
					}
				}
				else if (activeTool != null)
				{
					// Held outside menu and design handling: the pressed tool shows Sunken while
					// under the pointer and SunkenAway after moving off, and the move always
					// counts as a change.
					if (curtl == activeTool)
						activeTool.State = ToolState.Sunken;
					else
						activeTool.State = ToolState.SunkenAway;
					bStateChanged = true;
				}
			}
			else if (!bAdd)
			{
				if (InMenuMode)
				{
					// No button held, menu mode, no tool under the pointer. Off every band, an
					// active tool is cleared unless keyboard navigation is on or its sub band is
					// open, and the cursor is restored.
					if (curtl == null)
					{
						if (band == null)
						{
							if (isKeyboardNavigating == false && activeTool != null)
							{
								if (this.activeTool.ToolSubBandDisplayed == false)
								{
									if (this.activeTool.State != ToolState.Normal)
									{
										this.activeTool.State = ToolState.Normal;
										activeTool = null;
										bStateChanged = true;
									}
								}
							}
							if (c != Cursors.Default && toolbarManager.CurrentMode != CurrentModeTypes.WhatsThisHelp)
							{
								c = savedCursor;
							}
						}
						else
						{
							if (isKeyboardNavigating == false)
							{
								// Over empty band space, the active tool on this band is released.
								// If its sub band is open it is first handed to BeginDropdown, and
								// it is reset only when the pointer is over the expand area.
								if (this.activeTool != null && activeTool.ParentBand == band)
								{
									if (this.activeTool.ToolSubBandDisplayed == true)
									{
										BeginDropdown(activeTool, null);
										if (whatHit == BandHitTestValues.ExpandMenu)
										{
											if (this.activeTool.State != ToolState.Normal)
											{
												this.activeTool.State = ToolState.Normal;
												activeTool = null;
												bStateChanged = true;
											}
										}
									}
									else
									{
										if (this.activeTool.State != ToolState.Normal)
										{
											this.activeTool.State = ToolState.Normal;
											activeTool = null;
											bStateChanged = true;
										}
									}
								}

								if (whatHit == BandHitTestValues.GrabHandle)
								{
									// The check keeps savedCursor from being overwritten with
									// SizeAll itself on later moves over the handle.
									if (c != Cursors.SizeAll)
									{
										savedCursor = c;
										c = Cursors.SizeAll;
									}
								}
								else
								{
									if (c != Cursors.Default && toolbarManager.CurrentMode != CurrentModeTypes.WhatsThisHelp)
									{
										c = savedCursor;
									}
								}
							}
						}
					}
					else if (DropdownTool == curtl)
					{
						// Back over the dropdown owner, a different active tool inside its chain
						// either goes to BeginDropdown, if it shows its sub band, or is reset to
						// Normal.
						if (this.activeTool != null && this.activeTool != this.DropdownTool)
						{
							if (activeTool.State == ToolState.SubBandDisplayed)
								BeginDropdown(activeTool, null);
							else
							{
								activeTool.State = ToolState.Normal;
								activeTool = null;
								bStateChanged = true;
							}
						}
					}
					else if (DropdownTool != null && curtl.ParentBand == DropdownTool.ParentBand)
					{
						// A sibling of DropdownTool on the same band. Disabled tools, and moves
						// while the active tool holds input focus, change nothing. The three cases
						// below are: a tool with no sub band, a sub-band tool on a popup band, and
						// switching to another top-level dropdown.
						if (curtl.Enabled == true && !(activeTool != null && activeTool.HasInputFocusTool))
						{
							if (curtl.ToolHasSubBand == false)
							{
								// Pointing at a plain sibling closes the open dropdown if it is
								// displayed, and otherwise leaves menu mode and stops the
								// full-menu timer.
								if (DropdownTool.ToolSubBandDisplayed)
								{
									BeginDropdown(DropdownTool, null);
								}
								else
								{
									ExitMenuMode();
									if (fullMenuTimer.Enabled == true)
									{
										fullMenuTimer.Stop();
									}
								}
								if (activeTool != curtl)
								{
									if (DropdownTool != activeTool)
									{
										if (activeTool != null)
											activeTool.State = ToolState.Normal;
									}
									activeTool = curtl;
								}
								if (activeTool.State != ToolState.Raised)
								{
									activeTool.State = ToolState.Raised;
								}

								if (isKeyboardNavigating == false && curtl.HasInputFocusTool == false)
								{
									Rectangle hoverRect = Rectangle.Empty;
									hoverRect.Location = curtl.Location;
									hoverRect.Size = curtl.Size;
									// Spring-sized tools hover over their MinimumSize rather than
									// their stretched size. Example: a spring tool 300x22 with
									// minimum 80x22 at (40,2) hovers over (40,2,80,22) before
									// screen conversion. The same rule is used by every hover
									// rectangle below.
									if (curtl is ISpringSizable)
									{
										ISpringSizable dext = (ISpringSizable)curtl;
										if(dext.IsSpring == true)
											hoverRect.Size = dext.MinimumSize;
									}
									hoverRect = ctrl.RectangleToScreen(hoverRect);
									BeginToolHover(curtl, hoverRect, ctrl);
								}
								dropIndicatorVisible = false;
							}
							else if (curtl.ParentBand is PopupBand)
							{
								BeginDropdown(curtl, null);
								activeTool = curtl;
								activeTool.State = ToolState.SubBandDisplayed;
								if (isKeyboardNavigating == false && curtl.HasInputFocusTool == false)
								{
									Rectangle hoverRect = Rectangle.Empty;
									hoverRect.Location = curtl.Location;
									hoverRect.Size = curtl.Size;
									if (curtl is ISpringSizable)
									{
										ISpringSizable dext = (ISpringSizable)curtl;
										if(dext.IsSpring == true)
											hoverRect.Size = dext.MinimumSize;
									}
									hoverRect = ctrl.RectangleToScreen(hoverRect);
									BeginToolHover(curtl, hoverRect, ctrl);
								}
								if (ToolbarManager.AdaptiveMenus && activeTool.SubBand != null && activeTool.SubBand is PopupMenu)
								{
									((PopupMenu)activeTool.SubBand).FullMenu = !fullMenuTimer.Enabled;
								}
								Rectangle rc = Rectangle.Empty;
								rc.Location = activeTool.Location; 
								rc.Size = activeTool.Size;
								rc = ctrl.RectangleToScreen(rc);
								BeginToolOpen(activeTool, rc);
							}
							else
							{
								// The rectangle is computed before the old dropdown is hidden and
								// is reused for the hover of the new DropdownTool.
								Rectangle rc = Rectangle.Empty;
								rc.Location = curtl.Location;
								rc.Size = curtl.Size;
								if (curtl is ISpringSizable)
								{
									ISpringSizable dext = (ISpringSizable)curtl;
									if(dext.IsSpring == true)
										rc.Size = dext.MinimumSize;
								}
								rc = ctrl.RectangleToScreen(rc);

								DropdownTool.HideDropdown();
								DropdownTool.State = ToolState.Normal;
								DropdownTool = curtl;
								if (activeTool != null && activeTool != curtl)
								{
									activeTool.State = ToolState.Normal;
								}
								activeTool = curtl;
								activeTool.State = ToolState.SubBandDisplayed;
								if (isKeyboardNavigating == false && curtl.HasInputFocusTool == false)
								{
									BeginToolHover(curtl, rc, ctrl);
								}
								if (ToolbarManager.AdaptiveMenus && activeTool.SubBand != null && activeTool.SubBand is PopupMenu)
								{
									((PopupMenu)activeTool.SubBand).FullMenu = !fullMenuTimer.Enabled;
								}
								activeTool.ShowDropdownAnimated(false);
								// activeBand follows the newly shown sub band, so
								// keyboard-navigation checks elsewhere in this method look at it.
								activeBand = activeTool.SubBand;
							}
							bStateChanged = true;
						}
					}
					else if (menuState == ToolbarDisplayMode.FullMenu && DockedBand == curtl.ParentBand)
					{
						// Full-menu mode on the docked bar. A disabled tool leaves menu mode. A
						// sub-band tool becomes DropdownTool, is opened through BeginToolOpen and
						// switches menuState back to Dropdown. Any other tool becomes the raised
						// active tool with a hover.
						if (curtl.Enabled == false)
						{
							ExitMenuMode();
						}
						else if (curtl.ToolHasSubBand == true)
						{
							activeTool = curtl;
							DropdownTool = curtl;
							activeTool.State = ToolState.SubBandDisplayed;
							if (isKeyboardNavigating == false && curtl.HasInputFocusTool == false)
							{
								Rectangle hoverRect = Rectangle.Empty;
								hoverRect.Location = curtl.Location;
								hoverRect.Size = curtl.Size;
								if (curtl is ISpringSizable)
								{
									ISpringSizable dext = (ISpringSizable)curtl;
									if(dext.IsSpring == true)
										hoverRect.Size = dext.MinimumSize;
								}
								hoverRect = ctrl.RectangleToScreen(hoverRect);
								BeginToolHover(curtl, hoverRect, ctrl);
							}
							Rectangle toolRect = Rectangle.Empty;
							toolRect.Location = curtl.Location;
							toolRect.Size = curtl.Size;
							toolRect = ctrl.RectangleToScreen(toolRect);
							BeginToolOpen(curtl, toolRect);
							menuState = ToolbarDisplayMode.Dropdown;
						}
						else 
						{
							if (this.activeTool != curtl)
							{
								if (this.activeTool != null)
									this.activeTool.State = ToolState.Normal;
								this.activeTool = curtl;
							}
							if (this.activeTool.State != ToolState.Raised)
							{
								this.activeTool.State = ToolState.Raised;
							}					
							if (isKeyboardNavigating == false && curtl.HasInputFocusTool == false)
							{
								Rectangle hoverRect = Rectangle.Empty;
								hoverRect.Location = curtl.Location;
								hoverRect.Size = curtl.Size;
								if (curtl is ISpringSizable)
								{
									ISpringSizable dext = (ISpringSizable)curtl;
									if(dext.IsSpring == true)
										hoverRect.Size = dext.MinimumSize;
								}
								hoverRect = ctrl.RectangleToScreen(hoverRect);
								BeginToolHover(curtl, hoverRect, ctrl);
							}
						}
					}
					else if (curtl.ParentBand is PopupBand)
					{
						// Reset all other menu tools by traversing
						// the ToolCollection.
						for (int toolCount = curtl.ParentBand.Tools.Count, toolIndex = 0; toolIndex < toolCount; toolIndex++)
						{
							Tool tlInc = curtl.ParentBand.Tools[toolIndex];
							if (tlInc.ToolSubBandDisplayed == true)
							{
								if (tlInc != curtl)
								{
									BeginDropdown(tlInc, null);
									tlInc.State = ToolState.Normal;
									break;
								}
								else
								{
									if (tlInc.State == ToolState.SubBandDisplayed)
										break;
									tlInc.State = ToolState.SubBandDisplayed;
									break;
								}
							}
						}
						// Leaving a sibling reverts it to Normal only if it has no open sub band.
						if (activeTool != null)
						{
							if (curtl != activeTool)
							{
								if (!activeTool.ToolSubBandDisplayed)
								{
									activeTool.State = ToolState.Normal;
									bStateChanged = true;
								}
							}
						}
						// A focus accessibility event is raised only when the active tool actually
						// changes.
						if (this.activeTool != curtl)
						{
							activeTool = curtl;
							activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
						}
						if (this.activeTool.Enabled)
						{
							// ControlTool instances never get a delayed sub-band open here, and
							// other tools get one only while their sub band is not yet displayed.
							if (activeTool is ControlTool == false)
							{
								if (this.activeTool.ToolHasSubBand && activeTool.ToolSubBandDisplayed == false)
								{
									if (openDelayTimer.Enabled == true && activeTool != openDelayTool)
									{
										CancelToolOpen();
									}
									if (openDelayTimer.Enabled == false)
									{
										Rectangle rc = Rectangle.Empty;
										rc.Location = activeTool.Location;
										rc.Size = activeTool.Size;
										rc = ctrl.RectangleToScreen(rc);
										BeginToolOpen(activeTool, rc);
									}
								}
							}
							// A tool whose sub band is open keeps SubBandDisplayed instead of
							// being raised.
							if (activeTool.ToolSubBandDisplayed == false)
							{
								activeTool.State = ToolState.Raised;
								if (isKeyboardNavigating == false && activeTool.HasInputFocusTool == false)
								{
									Rectangle rc = Rectangle.Empty;
									rc.Location = activeTool.Location;
									rc.Size = activeTool.Size;
									if (curtl is ISpringSizable)
									{
										ISpringSizable dext = (ISpringSizable)curtl;
										if(dext.IsSpring == true)
											rc.Size = dext.MinimumSize;
									}
									rc = ctrl.RectangleToScreen(rc);
									BeginToolHover(activeTool, rc, ctrl);
								}
								bStateChanged = true;
							}
						}
					}
				}
				else
				{
					// Outside menu mode, nothing happens during keyboard navigation. Otherwise the
					// tool hover ends, the active tool is cleared, and the cursor returns to
					// savedCursor in Normal mode. The tooltip is hidden except over the more-tools
					// and MDI areas, which set their own tooltips in the first phase.
					if (curtl == null)
					{
						if (isKeyboardNavigating == false)
						{
							this.EndToolHover();
							if (band == null)
							{
								ToolbarManager.HideToolTip();
								if (toolbarManager.CurrentMode == CurrentModeTypes.Normal && c != Cursors.Default)
								{
									c = savedCursor;
								}
								if (activeTool != null)
								{
									activeTool.State = ToolState.Normal;
									activeTool = null;
									bStateChanged = true;
								}
							}
							else
							{
								if (activeTool != null)
								{
									activeTool.State = ToolState.Normal;
									activeTool = null;
									bStateChanged = true;
								}
								// The grab handle shows SizeAll with no tooltip.
								if (whatHit == BandHitTestValues.GrabHandle)
								{
									ToolbarManager.HideToolTip();
									// save savedCursor
									savedCursor = c;
									c = Cursors.SizeAll;
								}
								else if (whatHit == BandHitTestValues.MoreTools ||
									whatHit == BandHitTestValues.MdiClose ||
									whatHit == BandHitTestValues.MdiMaxRestore ||
									whatHit == BandHitTestValues.MdiMinimize)
								{
									if (toolbarManager.CurrentMode == CurrentModeTypes.Normal &&
										c != Cursors.Default)
									{
										c = savedCursor;
									}
								}
								else
								{
									ToolbarManager.HideToolTip();
									if (toolbarManager.CurrentMode == CurrentModeTypes.Normal &&
										c != Cursors.Default)
									{
										c = savedCursor;
									}
								}
							}
						}
					}
					else if (curtl == activeTool)
					{
						// Staying on the active tool: in Normal mode the cursor follows the tool
						// type. An EditTool uses its text box cursor except over its sub-band
						// area, a ControlTool uses its hosted control's cursor, and others restore
						// savedCursor.
						EndToolHover();
						if (toolbarManager.CurrentMode == CurrentModeTypes.Normal)
						{
							if (curtl is EditTool)
							{
								EditTool ht = (EditTool)curtl;
								if (ht.InvokeHitTest(ptHitTest) == ToolHitTestValues.SubBandArea)
								{
									if (c != Cursors.Default)
									{
										c = savedCursor;
									}
								}
								else if (c != (ht.TextBoxControl).Cursor)
								{
									c = (ht.TextBoxControl).Cursor;
								}
							}
							else if (curtl is ControlTool)
							{
								ControlTool ct = (ControlTool)curtl;

								// Use the cursor of the control hosted by the tool.
								Control cp = ct.Control;
								if (cp != null && c != cp.Cursor)
								{
									c = cp.Cursor;
								}
							}
							else if (c != Cursors.Default)
							{
								c = savedCursor;
							}
						}
						// The tool is re-raised and its hover restarted on each move, unless its
						// sub band is open.
						if (activeTool.ToolSubBandDisplayed == false)
						{
							curtl.State = ToolState.Raised;
							if (isKeyboardNavigating == false && curtl.HasInputFocusTool == false)
							{
								Rectangle hoverRect = Rectangle.Empty;
								hoverRect.Location = curtl.Location;
								hoverRect.Size = curtl.Size;
								if (curtl is ISpringSizable)
								{
									ISpringSizable dext = (ISpringSizable)curtl;
									if(dext.IsSpring == true)
										hoverRect.Size = dext.MinimumSize;
								}
								hoverRect = ctrl.RectangleToScreen(hoverRect);
								BeginToolHover(curtl, hoverRect, ctrl);
							}
						}
					}
					else if (curtl != activeTool)
					{
						// A new tool under the pointer: the cursor is restored, the old hover
						// ends, and an active tool with an open sub band is handed to
						// BeginDropdown before the switch.
						if (toolbarManager.CurrentMode == CurrentModeTypes.Normal &&
							c != Cursors.Default)
						{
							c = savedCursor;
						}
						EndToolHover();
						if (activeTool != null)
						{
							if (activeTool.ToolSubBandDisplayed == true)
							{
								BeginDropdown(activeTool, null);
							}
						}
						// Under isKeyboardNavigating, hot-tracking is limited to tools on activeBand.
						if (isKeyboardNavigating == false || curtl.ParentBand == activeBand)
						{
							curtl.State = ToolState.Raised;
							if (activeTool != null)
							{
								activeTool.State = ToolState.Normal;
							}
							activeTool = curtl;
							// The tooltip combines the command's tooltip and shortcut text, and a
							// hosted control also gets it so it shows over that control. A tool
							// without a command hides any tooltip.
							if (curtl.Command != null)
							{
								if (curtl is ControlTool && ((ControlTool)curtl).Control != null)
								{
									ToolbarManager.SetToolTipText(((ControlTool)curtl).Control, curtl.Command.Tooltip,
										curtl.Command.ShortcutDisplayText);
								}
								ToolbarManager.SetToolTipText(ctrl, curtl.Command.Tooltip,
									curtl.Command.ShortcutDisplayText);
							}
							else
							{
								ToolbarManager.HideToolTip();
							}
							bStateChanged = true;
							if (isKeyboardNavigating == false && curtl.HasInputFocusTool == false)
							{
								Rectangle hoverRect = Rectangle.Empty;
								hoverRect.Location = curtl.Location;
								hoverRect.Size = curtl.Size;
								if (curtl is ISpringSizable)
								{
									ISpringSizable dext = (ISpringSizable)curtl;
									if(dext.IsSpring == true)
										hoverRect.Size = dext.MinimumSize;
								}
								hoverRect = ctrl.RectangleToScreen(hoverRect);
								BeginToolHover(curtl, hoverRect, ctrl);
							}
							else
							{
								// When no hover is started (keyboard navigation or an input-focus
								// tool), the manager's active tool is set directly.
								ToolbarManager.ActiveToolInternal = activeTool;
							}
						}
					}
				}
			}
			else if (whatHit == BandHitTestValues.GrabHandle)
			{
				// Save Cursor c in another variable and change c the cursor to SizeAll
				savedCursor = c;
				c = Cursors.SizeAll;
			}
			else if (toolbarManager.CurrentMode == CurrentModeTypes.Normal)
			{
				// Same cursor rule as for the active tool at runtime, applied to whatever tool is
				// under the pointer in design handling.
				if (curtl is EditTool)
				{
					EditTool ht = (EditTool)curtl;
					if (ht.InvokeHitTest(ptHitTest) == ToolHitTestValues.SubBandArea)
					{
						if (c != Cursors.Default)
						{
							c = savedCursor;
						}
					}
					else if (c != (ht.TextBoxControl).Cursor)
					{
						c = (ht.TextBoxControl).Cursor;
					}
				}
				else if (curtl is ControlTool)
				{
					ControlTool ct = (ControlTool)curtl;
					Control cp = ct.Control;
					if (cp != null && c != cp.Cursor)
					{
						c = cp.Cursor;
					}
				}
				else if (c != Cursors.Default)
				{
					c = savedCursor;
				}
			}
			// Dispatch mouse move messages to the band and the active tool.
			//
			if (band != null)
			{
				// The band gets coordinates in its own space, the active tool gets them relative
				// to its location, with a click count of 1 and a delta of 0. Example: ptHitTest
				// (50,8) with the tool at (40,2) gives (10,6).
				band.RaiseMouseMove(Control.MouseButtons, 1, ptHitTest.X, ptHitTest.Y, 0);

				if (activeTool != null)
				{
					activeTool.InvokeMouseMove(Control.MouseButtons, 1,
						ptHitTest.X - activeTool.Location.X,
						ptHitTest.Y - activeTool.Location.Y, 0);
				}
			}
			// The cursor is written only when it differs, so moves that change nothing leave
			// Cursor.Current alone.
			if (c != Cursor.Current)
			{
				System.Windows.Forms.Cursor.Current = c;
			}
			return bStateChanged;
		}
	}
}
