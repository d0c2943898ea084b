/*
 * Handles mouse release, tool drag-and-drop, double-click completion and the routing of form-level
 * and screen-level mouse events for the band layout. Each entry point turns a form-relative or
 * screen point into a band plus a band-relative point, then passes it to ProcessToolHit (release),
 * ProcessBandMouseDown (press) or ProcessHitTest (move). While customizing, HandleDragOver tracks
 * the control under the cursor and places a marker through ShowDropIndicator, and CompleteDrop
 * then moves, copies, creates or removes the dragged tool. The fields isToolDragging, dragObject,
 * dropIndicatorVisible, activeTool, activeBand and the menu-mode flags carry state between these
 * calls. A drag starts in HandleDragOver or OnScreenMouseMove and ends in CompleteDrop, CancelDrag
 * or ProcessToolHit.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Drawing.Imaging;

#region Namespace

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class BandLayoutManager : CollectionBase
	{
		#region hit test

		/// <summary>
		/// Handles a mouse release over band, which may be null. The release is a customize hit at
		/// design time or while customizing, unless band is the visible popup menu or the visible
		/// popup toolbar. Customize hits finish any tool drag. Other releases fire tool clicks and
		/// the MDI and more-tools buttons. Afterwards it raises MouseUp and Click and clears the
		/// active band and tool.
		/// </summary>
		private void ProcessToolHit(Band band, Point ptParentCoord, Control ctrl, Point ptHitTest, bool bLeftButton)
		{
			bool customizeHit;
			if ( IsDesignTime || IsCustomizing )
			{
				if ( popupMenu == null || !popupMenu.Visible || band != popupMenu )
				{
					if ( popupToolbar != null && popupToolbar.Visible )
					{
						customizeHit = band != popupToolbar;
					}
					else
					{
						customizeHit = true;
					}
				}
				else
				{
					customizeHit = false;
				}
			}
			else
			{
				customizeHit = false;
			}
			bool bCustomize = customizeHit;
			// The drop marker is hidden on every release, before any branch runs.
			dropIndicatorVisible = false;
			Tool tool = null;
			BandHitTestValues hitValue = BandHitTestValues.Nothing;
			if ( band != null )
			{
				hitValue = band.HitTestInternal(ptHitTest, ref tool);
				if ( bCustomize )
				{
					// In customize mode a band's state is reset only when activeBand and armedBand
					// are both set, band is neither of them, and band is not already Normal.
					if ( band != activeBand && activeBand != null && band.State != PaneContentKind.Normal && band != armedBand && armedBand != null )
					{
						band.State = PaneContentKind.Normal;
					}
				}
				else
				{
					switch ( hitValue )
					{
						// A release on a pressed more-tools button exits menu mode and leaves the
						// button hot. A release while its dropdown is open only turns the state
						// back to Pressed, then returns early, skipping MouseUp and the active
						// band reset. For docked, non-floating bands, hover tracking starts over
						// the more-tools area in screen coordinates.
						case BandHitTestValues.MoreTools:
							if ( band.State == PaneContentKind.MoreToolsPressed )
							{
								ExitMenuMode();
								band.State = PaneContentKind.MoreToolsHot;
								if ( band is DockableBand && ((DockableBand) band).DockingArea != DockAreaTypes.Floating )
								{
									BeginBandHover(band, ctrl.RectangleToScreen(band.MoreToolsArea));
								}
							}
							else if ( band.State == PaneContentKind.MoreToolsDropDown )
							{
								band.State = PaneContentKind.MoreToolsPressed;
								return;
							}
							else
							{
								band.State = PaneContentKind.MoreToolsHot;
								if ( band is DockableBand && ((DockableBand) band).DockingArea != DockAreaTypes.Floating )
								{
									BeginBandHover(band, ctrl.RectangleToScreen(band.MoreToolsArea));
								}
							}
							break;

						// Each MDI button acts only if the band is still in that button's pressed
						// state, so the press must have begun on the same button. These cases
						// return early and raise no MouseUp.
						case BandHitTestValues.MdiClose:
							bool bPressed = band.State == PaneContentKind.MdiClosePressed;
							if ( bPressed )
							{
								CloseActiveMdiChild();
							}
							return;

						case BandHitTestValues.MdiMaxRestore:
							if ( band.State == PaneContentKind.MdiMaxRestorePressed )
							{
								RestoreActiveMdiChild();
							}
							band.State = PaneContentKind.Normal;
							return;

						case BandHitTestValues.MdiMinimize:
							if ( band.State == PaneContentKind.MdiMinimizePressed )
							{
								MaximizeActiveMdiChild();
							}
							band.State = PaneContentKind.Normal;
							return;

						// Hiding and then showing the popup again redraws it with FullMenu set, so
						// all of its items appear.
						case BandHitTestValues.ExpandMenu:
							if ( band is PopupMenu )
							{
								((PopupMenu) band).FullMenu = true;
								band.Visible = false;
								band.Visible = true;
							}
							return;

						default:
							band.State = PaneContentKind.Normal;
							break;
					}
				}
			}

			if ( bCustomize )
			{
				// A drop completes only while the customization form is visible or InMenuMode
				// is set. In every case the drag state below is cleared, so a release always ends
				// the drag.
				if ( ( ( toolbarManager.CustomizationForm != null && toolbarManager.CustomizationForm.Visible ) || InMenuMode ) )
				{
					if ( isToolDragging )
					{
						// OnScreenMouseMove can set isToolDragging without creating dragObject, so
						// the active tool is wrapped here.
						if ( dragObject == null )
						{
							dragObject = new TbmDragObject(activeTool);
						}

						Point ptMouse = Control.MousePosition;
						IToolDragHandler dragTarget = null;
						// Only a control that implements IToolDragHandler becomes the drop target.
						// With a null target, CompleteDrop removes the source tool unless this is
						// a copy. Holding Ctrl turns the drop into a copy.
						if ( ctrl != null && ctrl is IToolDragHandler )
						{
							dragTarget = ctrl as IToolDragHandler;
						}

						CompleteDrop(ptMouse, dragObject, dragTarget, (Control.ModifierKeys & Keys.Control) != 0);

					}
					Cursor.Current = Cursors.Default;
					dragObject = null;
					dropIndicatorVisible = false;
					isToolDragging = false;
				}
				
				// A customize drag ends with this release, which also switches CustomizeMode off.
				if ( customizeDragActive )
				{
					customizeDragActive = false;
					ToolbarManager.CustomizeMode = false;
				}

			}
			else
			{
				// In menu mode, a tool in a popup reacts only to the left button or when the menu
				// was opened from the keyboard.
				if ( InMenuMode )
				{
					if ( tool != null )
					{
						if ( tool != DropdownTool )
						{
							if ( tool.ParentBand is PopupBand && ( menuState == ToolbarDisplayMode.Keyboard || bLeftButton ) )
							{
								switch ( tool.InvokeHitTest(ptHitTest) )
								{
									// An enabled tool clicks. A focusable tool saves focus first.
									// A tool with input focus enters keyboard navigation instead
									// of closing the menu. Any other tool except a PopupButtonTool
									// stops the timers and exits menu mode before its click, so
									// the menu is closed when the click runs.
									case ToolHitTestValues.Normal:
										if ( tool.Enabled )
										{
											if ( tool.CanFocusTool )
												SaveFocus();
											if ( tool.HasInputFocusTool )
											{
												EnterNavigation(tool.ParentBand);
											}
											else if ( !( tool is PopupButtonTool ) )
											{
												if ( openDelayTimer.Enabled )
													openDelayTimer.Stop();
												ExitMenuMode();
												if ( fullMenuTimer.Enabled )
													fullMenuTimer.Stop();
											}
											tool.InvokeGenerateClick();
										}
										break;

									case ToolHitTestValues.None:
										if ( !( tool is PopupButtonTool ) )
										{
											ExitMenuMode();
											if ( fullMenuTimer.Enabled )
												fullMenuTimer.Stop();
										}
										break;
								}
							}
						}
						else
						{
							// Releasing on the dropdown tool after a sub tool was armed closes the
							// menu and disarms it.
							if ( tool == DropdownTool && subToolArmed )
							{
								ExitMenuMode();
								if ( fullMenuTimer.Enabled )
									fullMenuTimer.Stop();
								subToolArmed = false;
							}
						}

					}

				}
				else
				{
					// Outside menu mode, a release counts as a click only on the same tool that
					// the press made active.
					if ( tool != null && tool == activeTool )
					{
						// In WhatsThisHelp mode the release reports the tool and switches back to
						// Normal mode instead of clicking it.
						if ( toolbarManager.CurrentMode == CurrentModeTypes.WhatsThisHelp )
						{
							toolbarManager.NotifyToolClicked(tool);
							toolbarManager.CurrentMode = CurrentModeTypes.Normal;
						}
						else
						{
							switch ( tool.InvokeHitTest(ptHitTest) )
							{
								// A tool whose command has an AutoRepeatTime of 1 or more does not
								// click on release. The tool state returns to Normal only when no
								// sub band is shown.
								case ToolHitTestValues.SubBandArea:
									if ( bLeftButton && tool.Enabled )
									{
										if ( tool.Command == null || tool.Command.AutoRepeatTime < 1 )
											tool.InvokeGenerateClick();
									}
									if ( !activeTool.ToolSubBandDisplayed && activeTool != null )
										activeTool.State = ToolState.Normal;

									break;

								// In the normal area a click needs a left release, no open sub
								// band, and the tool still Sunken, which means the cursor did not
								// leave it after the press.
								case ToolHitTestValues.Normal:
									if ( bLeftButton && !( activeTool.ToolSubBandDisplayed ) )
									{
										if ( tool.Enabled )
										{
											if ( tool.Command == null || tool.Command.AutoRepeatTime < 1 )
											{
												if ( tool.State == ToolState.Sunken )
													tool.InvokeGenerateClick();
											}
										}
										if ( activeTool != null )
											activeTool.State = ToolState.Normal;

									}
									break;


							}
						}

					}
					else
					{
						// A release away from the active tool cancels its pressed look and forgets
						// it.
						if ( activeTool != null )
						{
							activeTool.State = ToolState.Normal;
							activeTool = null;
						}
					}
				}

			}
			// Any button other than Left is reported as Right. The tool's MouseUp uses
			// tool-relative coordinates: a hit at (50,10) on a tool located at (40,2) is reported
			// as (10,8).
			if ( band != null )
			{
				MouseButtons buttons;

				if ( bLeftButton )
					buttons = MouseButtons.Left;
				else
					buttons = MouseButtons.Right;
				
				band.RaiseMouseUp(buttons, 1, ptHitTest.X, ptHitTest.Y, 0);
				if ( band == CurrentBand )
				{
					band.RaiseClick();
				}
				if ( activeTool != null )
					activeTool.InvokeMouseUp(buttons, 1, ptHitTest.X - activeTool.Location.X, ptHitTest.Y - activeTool.Location.Y, 0);
			}
			// Outside menu mode and keyboard navigation, a visible active band returns to Normal.
			// It stays active only while its tool holds input focus or is in the Customize state.
			if ( !InMenuMode && !isKeyboardNavigating && activeBand != null )
			{
				if ( activeBand.State != PaneContentKind.Hidden )
				{
					activeBand.State = PaneContentKind.Normal;

					if ( activeTool == null || ( !activeTool.HasInputFocusTool && activeTool.State != ToolState.Customize ) )
					{
						activeBand = null;
						activeTool = null;
					}
				}
			}

			subToolArmed = false;
		}
		
		/// <summary>
		/// Drops the drag state only for a drag that is not committed; when dragCommitted is set,
		/// the state stays.
		/// </summary>
		internal void CancelDrag()
		{
			if ( isToolDragging && !dragCommitted )
			{
				isToolDragging = false;
				dropIndicatorVisible = false;
				dragObject = null;
			}
		}

		/// <summary>
		/// Updates drag feedback for the cursor at ptScreen over ctlTarget. The first call starts
		/// the drag with abd and marks it uncommitted. Returns None when there is no target, when
		/// customization is not allowed at run time, or when no band is under the cursor. Otherwise
		/// it returns Move, or Copy while Ctrl is held.
		/// </summary>
		internal DragDropEffects HandleDragOver(Point ptScreen, TbmDragObject abd, IToolDragHandler ctlTarget)
		{
			if ( !isToolDragging )
			{
				isToolDragging = true;
				dropIndicatorVisible = true;
				dragObject = abd;
				dragCommitted = false;
			}

			Band baTarget = null;
			if ( ctlTarget == null )
				return DragDropEffects.None;

			Point cqDragPoint = ctlTarget.DragControl.PointToClient(ptScreen);
			

			//Drag Enter in new Form?
			if ( currentDragTarget != ctlTarget )
			{
				// The previous target control loses its dragging flag and its marker bounds.
				if ( currentDragTarget != null )
				{
					currentDragTarget.IsDragging = false;
					currentDragTarget.DragBounds = Rectangle.Empty;
				}
				currentDragTarget = ctlTarget;
			}

			//Get the Hittest...
			Tool tlHit = null;
			bool ctBefore = true;
			// HitTestDrag fills tlHit with the tool under the point and ctBefore with whether the
			// drop falls before that tool.
			baTarget = ctlTarget.HitTestDrag(cqDragPoint, ref tlHit, ref ctBefore);

			//catch Invalid
			if ( !IsDesignTime )
			{
				// At design time these AllowCustomize checks are skipped.
				if ( ( baTarget != null && !baTarget.AllowCustomize ) || ( baTarget != null && !baTarget.UiToolbarManager.AllowCustomize ) )
					return DragDropEffects.None;
			}

			// Any movement away from dragStartPoint closes the active tool's open dropdown.
			if ( activeTool != null && activeTool.ToolSubBandDisplayed )
			{
				int Width, Height;
				Width = dragStartPoint.X - cqDragPoint.X;
				Height = dragStartPoint.Y - cqDragPoint.Y;
				if ( Width != 0 || Height != 0 )
					activeTool.HideDropdown();
			}
			if ( tlHit != null )
			{
				// On a dockable band, the other tools are reset only during a customize drag;
				// otherwise menu mode is exited. The dropdown tool is excluded. On other bands the
				// other tools are always reset.
				if ( tlHit != activeTool )
				{
					if ( baTarget is DockableBand )
					{
						if ( tlHit != DropdownTool )
						{
							if ( customizeDragActive )
							{
								int i;
								for ( i = 0; i < baTarget.Tools.Count; i++ )
								{
									Tool tItem = baTarget.Tools[i];
									if ( tItem != tlHit )
									{
										if ( tItem.ToolSubBandDisplayed )
											tItem.HideDropdown();
										if ( tItem.State != ToolState.Normal )
											tItem.State = ToolState.Normal;
									}
								}
							}
							else if ( InMenuMode )
							{
								ExitMenuMode();
							}
						}
					}
					else
					{

						int i;
						for ( i = 0; i < baTarget.Tools.Count; i++ )
						{
							Tool tItem = baTarget.Tools[i];
							if ( tItem != tlHit )
							{
								if ( tItem.ToolSubBandDisplayed )
									tItem.HideDropdown();
								if ( tItem.State != ToolState.Normal )
									tItem.State = ToolState.Normal;
							}
						}
					}

					// A tool with a closed sub band opens it so the drag can continue into the
					// submenu. Menu mode is entered only if it is not already on and no customize
					// drag is active; otherwise only menuState becomes Expanded.
					if ( tlHit.ToolHasSubBand && !tlHit.ToolSubBandDisplayed )
					{
						tlHit.State = ToolState.Customize;
						tlHit.ShowDropdownAnimated(false);
						if ( !InMenuMode && !customizeDragActive )
							EnterMenuModeCore(tlHit, baTarget as DockableBand, true);
						else
							menuState = ToolbarDisplayMode.Expanded;
					}
				}
			}
			else
			{
				// With no tool under the cursor, a customize drag closes the active dropdown, and
				// leaving every band ends menu mode.
				if ( customizeDragActive && activeTool != null && activeTool.ToolSubBandDisplayed )
				{
					activeTool.HideDropdown();
				}
				if ( baTarget == null && InMenuMode )
				{
					ExitMenuMode();
				}
			}


			if ( isToolDragging )
			{
				ShowDropIndicator(ctlTarget, baTarget, tlHit, ctBefore);

				if ( baTarget == null )
				{
					currentDragTarget.IsDragging = false;
					return DragDropEffects.None;
				}
				else
				{
					currentDragTarget.IsDragging = true;
					if ( ( Control.ModifierKeys & Keys.Control ) == 0 )
						return DragDropEffects.Move;
					else
						return DragDropEffects.Copy;
				}
			}

			return DragDropEffects.None;
		}

		/// <summary>
		/// Sets abdt.DragBounds to a 2-pixel marker. When CanDrop is true the marker is a vertical
		/// bar; otherwise it is a horizontal bar. Over a tool the marker sits on its leading edge,
		/// or on its trailing edge when bBefore is false. For example, a tool at (30,4) sized
		/// 23x22, drop after, CanDrop true, gives (53,4,2,22).
		/// </summary>
		private void ShowDropIndicator(IToolDragHandler abdt, Band bnd, Tool tl, bool bBefore)
		{
			Point ptMarker = Point.Empty;
			Rectangle rcMarker;

			if ( tl != null )
			{
				// The marker is placed in the tool's own band, whatever band was passed in.
				bnd = tl.ParentBand;

				ptMarker.X = tl.Location.X;
				ptMarker.Y = tl.Location.Y;
				if ( !( bBefore ) )
				{
					if ( abdt.CanDrop )
						ptMarker.X += tl.Size.Width;
					else
						ptMarker.Y += tl.Size.Height;
				}
				
				rcMarker = Rectangle.Empty;

				if ( abdt.CanDrop )
				{
					rcMarker.X = ptMarker.X;
					rcMarker.Y = ptMarker.Y;
					rcMarker.Width = 2;
					rcMarker.Height = tl.Size.Height;
				}
				else
				{
					// A horizontal marker starts at the band's left edge and is as wide as the
					// tool.
					rcMarker.X = bnd.Location.X;
					rcMarker.Y = ptMarker.Y;
					rcMarker.Width = tl.Size.Width;
					rcMarker.Height = 2;
				}

				abdt.DragBounds = rcMarker;
			}
			else if ( bnd != null )
			{
				//set the Location to the Band origin
				ptMarker.X = bnd.Location.X;
				ptMarker.Y = bnd.Location.Y;

				Rectangle rcBand = Rectangle.Empty;
				if ( abdt.CanDrop )
				{
					//which side of the Band was it dropped against?
					if ( bBefore )
					{
						// With only a band hit, the marker goes past the grab handle or just
						// inside the more-tools area. For a band at X 0, 200 wide, with a 5-wide
						// grab handle and an 11-wide more-tools area, before gives X 8 and after
						// gives 200-1-11 = 188.
						ptMarker.X += 3 + bnd.GrabHandleArea.Width;
					}
					else
					{
						ptMarker.X += bnd.Size.Width - 1 - bnd.MoreToolsArea.Width;
					}
					rcBand.X = ptMarker.X;
					rcBand.Y = bnd.Location.Y;
					rcBand.Width = 2;
					rcBand.Height = bnd.Size.Height;
				}
				else
				{
					if ( bBefore )
					{
						ptMarker.Y += 3 + bnd.GrabHandleArea.Height;
					}
					else
					{
						ptMarker.Y += bnd.Size.Height - 1 - bnd.MoreToolsArea.Height;
					}
					rcBand.X = bnd.Location.X;
					rcBand.Y = ptMarker.Y;
					rcBand.Width = bnd.Size.Width;
					rcBand.Height = 2;
				}

				abdt.DragBounds = rcBand;
			}
			else
			{
				// An empty rectangle means no marker.
				abdt.DragBounds = Rectangle.Empty;
			}
		}
		
		/// <summary>
		/// Finishes a drag at screen point pt and does nothing if no drag is active. Layout is
		/// suspended, and every path resumes it before returning. Dropping a command with no tool
		/// creates a new tool and forces a copy. Dropping on itself toggles BeginGroup or inserts a
		/// copy. Dropping in the same band reorders or copies. Dropping in another band moves the
		/// tool, with conversion, or copies it. Dropping elsewhere removes the source unless
		/// copying.
		/// </summary>
		internal void CompleteDrop(Point pt, TbmDragObject abd, IToolDragHandler abdt, bool bMakeCopy)
		{
			if ( !isToolDragging )
				return;

			toolbarManager.SuspendLayout();
			isToolDragging = false;
			dropIndicatorVisible = false;

			if ( abdt != null )
			{
				abdt.IsDragging = false;

				Tool tl = null;
				Tool ctNew = null;
				bool bnb = false;
				Tool tlD = abd.Tool;
				Point ctPt = abdt.DragControl.PointToClient(pt);
				Band baTarget = abdt.HitTestDrag(ctPt, ref tl, ref bnb);
				Band baEmpty = null;
				bool bIn = false;
				bool bUCom = false;
				bool bInfo = true;
				// A command not yet known is added to the manager, and bUCom records that so its
				// design component can be registered later. bInfo false makes the branches below
				// insert ctNew directly instead of cloning it with CreateToolInstance.
				if ( abd.Command != null && tlD == null )
				{
					//code to add new tool
					if ( !toolbarManager.Commands.Contains(abd.Command) )
					{
						bUCom = true;
						toolbarManager.Commands.Add(abd.Command);
					}
					ctNew = abd.Command.Create();
					ctNew.Command = abd.Command;
					bIn = true;
					bMakeCopy = true;
					bInfo = false;
					tlD = ctNew;
				}


				if ( tl != null && tlD == tl )
				{
					if ( !bMakeCopy )
					{
						// Dragging a tool onto itself compares positions along the band's layout
						// axis. For example, start X 100 and release X 108 gives iDelta -8, which
						// is below -4, so BeginGroup is set. Moving more than 4 pixels back clears
						// it.
						int iStart, iEnd, iDelta;
						iStart = abdt.CanDrop ? dragStartPoint.X : dragStartPoint.Y;
						Point ptNew = Host.PointToClient(pt);
						iEnd = abdt.CanDrop ? ptNew.X : ptNew.Y;
						iDelta = iStart - iEnd;
						NotifyToolChanging(abd.Tool, "BeginGroup");
						if ( iDelta > 4 && abd.Tool.BeginGroup )
							abd.Tool.BeginGroup = false;
						else if ( iDelta < -4 && !abd.Tool.BeginGroup )
							abd.Tool.BeginGroup = true;
						NotifyToolChanged(abd.Tool, "BeginGroup");
					}
					else
					{
						// The copy goes right after the original, or right before it when bnb is
						// set.
						int iIndex = baTarget.Tools.IndexOf(tlD);

						if ( !bnb )
							iIndex++;
						
						// The unique name is recorded as an added tool before the instance exists,
						// and the insert is wrapped in a designer transaction.
						string strName = baTarget.Tools.GenerateUniqueName("tool");
						toolbarManager.RecordToolAdded(strName, baTarget.Name, iIndex, tlD.GetType().ToString());
						System.ComponentModel.Design.DesignerTransaction dt = BeginDesignerTransaction();
						NotifyBandCollectionChanging();
						if ( bInfo )
							ctNew = CreateToolInstance(tlD, baTarget, tlD.GetType().ToString(), strName);
						baTarget.Tools.Insert(iIndex, ctNew);
						ctNew.Name = strName;
						if ( ctNew.Command != null )
							toolbarManager.RecordToolPropertyChange(ctNew, "Command", ctNew.Command.Name, ToolbarFeature.Both);

						NotifyBandCollectionChanged();
						if ( dt != null )
						{
							dt.Commit();
							dt = null;
						}
						baTarget.NeedsCalcSize = true;
						baTarget.NeedsLocationSet = true;
						ctNew.RefreshTool();
						bIn = true;
						toolbarManager.RaiseCustomizeToolCreated(ctNew, ctNew.Command);
					}
				}
				else if ( tlD != null && baTarget != null && baTarget == tlD.ParentBand )
				{
					System.ComponentModel.Design.DesignerTransaction dt = BeginDesignerTransaction();
					if ( !bMakeCopy )
					{
						NotifyBandChanging(baTarget);
						// preserveOnCleanUp is raised only around the Remove, because the same
						// tool is reinserted right after.
						tlD.preserveOnCleanUp = true;
						baTarget.Tools.Remove(tlD);
						tlD.preserveOnCleanUp = false;

						// The index is read after the removal. Moving A after C in A,B,C leaves
						// B,C; C is at index 1, so A is inserted at 2, giving B,C,A.
						if ( tl != null )
						{
							if ( bnb )
								baTarget.Tools.Insert(baTarget.Tools.IndexOf(tl), tlD);
							else
								baTarget.Tools.Insert(baTarget.Tools.IndexOf(tl) + 1, tlD);
						}
						else if ( bnb )
							baTarget.Tools.Insert(0, tlD);
						else
							baTarget.Tools.Add(tlD);

						
						NotifyBandChanged(baTarget);
						toolbarManager.RecordToolMove(tlD.Name, baTarget.Name, baTarget.Tools.IndexOf(tlD), ToolbarFeature.Move);
					}
					else
					{
						// The copy index is before or after the hit tool, or the band's end when
						// no tool is hit and bnb is false. It stays 0 when no tool is hit and bnb
						// is true.
						int iIt = 0;
						NotifyBandChanging(baTarget);
						if ( tl != null )
						{
							iIt = baTarget.Tools.IndexOf(tl);
							if ( !bnb )
								iIt++;
						}
						else if ( !bnb )
						{
							iIt = baTarget.Tools.Count;
						}

						string strName = baTarget.Tools.GenerateUniqueName("tool");
						toolbarManager.RecordToolAdded(strName, baTarget.Name, iIt, tlD.GetType().ToString());
						if ( bInfo )
							ctNew = CreateToolInstance(tlD, baTarget, tlD.GetType().ToString(), strName);
						baTarget.Tools.Insert(iIt, ctNew);
						ctNew.Name = strName;
						if ( ctNew.Command != null )
							toolbarManager.RecordToolPropertyChange(ctNew, "Command", ctNew.Command.Name, ToolbarFeature.Both);

						NotifyBandChanged(baTarget);
						ctNew.RefreshTool();

						toolbarManager.RaiseCustomizeToolCreated(ctNew, ctNew.Command);
						bIn = true;
					}
					if ( dt != null )
					{
						dt.Commit();
						dt = null;
					}
				}
				else if ( tlD != null && baTarget != null && baTarget != tlD.ParentBand && ( baTarget.AllowCustomize || IsDesignTime ) )
				{
					//move
					System.ComponentModel.Design.DesignerTransaction dt = BeginDesignerTransaction();
					if ( !bMakeCopy )
					{

						NotifyBandChanging(tlD.ParentBand);
						tlD.preserveOnCleanUp = true;
						tlD.ParentBand.Tools.Remove(tlD);
						tlD.preserveOnCleanUp = false;
						baEmpty = tlD.ParentBand;
						// ConvertToolInternal can return a tool of a different type for the target
						// band. In that case the original is destroyed and cleaned up, and bIn
						// marks the new tool for design-component registration.
						ctNew = baTarget.ConvertToolInternal(tlD);

						if ( ctNew.GetType() != tlD.GetType() )
						{
							toolbarManager.DestroyDesignComponent(tlD);
							tlD.CleanUpIfNotKept();
							bIn = true;
						}
						
						NotifyBandChanged(baEmpty);
						
						NotifyBandChanging(baTarget);

						if ( tl != null )
						{
							if ( bnb )
								baTarget.Tools.Insert(baTarget.Tools.IndexOf(tl), ctNew);
							else
								baTarget.Tools.Insert(baTarget.Tools.IndexOf(tl) + 1, ctNew);
						}
						else if ( bnb )
							baTarget.Tools.Insert(0, ctNew);
						else
							baTarget.Tools.Add(ctNew);
						
						NotifyBandChanged(baTarget);
						toolbarManager.RecordToolMove(tlD.Name, baTarget.Name, baTarget.Tools.IndexOf(ctNew), ToolbarFeature.Move);
					}
					else
					{
						int iIt = 0;
						if ( tl != null )
						{
							iIt = baTarget.Tools.IndexOf(tl);
							if ( !bnb )
								iIt++;
						}
						else if ( !bnb )
						{
							iIt = baTarget.Tools.Count;
						}

						NotifyBandChanging(baTarget);
						string strName = baTarget.Tools.GenerateUniqueName("tool");
						toolbarManager.RecordToolAdded(strName, baTarget.Name, iIt, tlD.GetType().ToString());
						if ( bInfo )
							ctNew = CreateToolInstance(tlD, baTarget, tlD.GetType().ToString(), strName);
						baTarget.Tools.Insert(iIt, ctNew);
						ctNew.Name = strName;
						if ( ctNew.Command != null )
							toolbarManager.RecordToolPropertyChange(ctNew, "Command", ctNew.Command.Name, ToolbarFeature.Both);
						
						NotifyBandChanged(baTarget);
						ctNew.RefreshTool();
						bIn = true;
						toolbarManager.RaiseCustomizeToolCreated(ctNew, ctNew.Command);
					}
					if ( dt != null )
					{
						dt.Commit();
						dt = null;
					}
				}
				else if ( tlD != null && tlD.ParentBand != null && !bMakeCopy )
				{
					//delete the tool source
					System.ComponentModel.Design.DesignerTransaction dt = BeginDesignerTransaction();
					NotifyBandChanging(tlD.ParentBand);
					tlD.ParentBand.Tools.Remove(tlD);
					baEmpty = tlD.ParentBand;
					toolbarManager.DestroyDesignComponent(tlD);
					NotifyBandChanged(baEmpty);
					toolbarManager.RecordToolMove(tlD.Name, "", -1, ToolbarFeature.Move);
					if ( dt != null )
					{
						dt.Commit();
						dt = null;
					}
				}
				// At design time the new tool and any newly added command are registered as design
				// components.
				if ( IsDesignTime )
				{
					if ( bIn && ctNew != null )
						toolbarManager.AddDesignComponent(ctNew, ctNew.Name);
					if ( bUCom && ctNew != null )
						toolbarManager.AddDesignComponent(ctNew.Command, ctNew.Command.Name);
				}
				if ( ctNew != null && ctNew is ControlTool )
				{
					((ControlTool)ctNew).UpdateControlState();
					((ControlTool)ctNew).NeedsCalcSize = true;

				}
				toolbarManager.ResumeLayout(false);

				// A finished drop leaves keyboard navigation and menu mode.
				if ( isKeyboardNavigating )
					LeaveNavigation();
				if ( InMenuMode )
					ExitMenuMode();
				// After a customize drag, every tool on the target is reset, and a popup target is
				// closed through its owner tool or hidden.
				if ( customizeDragActive && baTarget != null )
				{
					for ( Int32 i = 0;i < baTarget.Tools.Count; i++ )
					{
						Tool tItem = baTarget.Tools[i];
						if ( tItem.ToolSubBandDisplayed )
							tItem.HideDropdown();
						if ( tItem.State != ToolState.Normal )
							tItem.State = ToolState.Normal;
					}
					if ( baTarget is PopupBand )
					{
						if ( baTarget.OwnerTool != null )
							baTarget.OwnerTool.HideDropdown();
						else
							baTarget.Visible = false;
					}
				}
				if ( baTarget != null )
				{
					baTarget.Refresh();
					baTarget.NeedsLocationSet = true;
					baTarget.Refresh();
				}
				if ( baEmpty != null )
					baEmpty.Refresh();
				return;
			}

			// Without a drop target, a move of an existing tool deletes it from its band; a copy
			// changes nothing.
			if ( abd.Tool != null && !bMakeCopy )
			{
				System.ComponentModel.Design.DesignerTransaction dt = BeginDesignerTransaction();
				Band baSource = abd.Tool.ParentBand;
				NotifyBandChanging(baSource);
				abd.Tool.ParentBand.Tools.Remove(abd.Tool);
				toolbarManager.DestroyDesignComponent(abd.Tool);
				toolbarManager.ResumeLayout(false);
				NotifyBandChanged(baSource);
				if ( dt != null )
				{
					dt.Commit();
					dt = null;
				}
				toolbarManager.RecordToolMove(abd.Tool.Name, "", -1, ToolbarFeature.Move);
				abd.Tool.ParentBand.Refresh();
			}
			else
				toolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Clones tool by reflection. It resolves strType and calls a non-public instance
		/// constructor taking (that type, Band, string) with the source tool, band and name.
		/// Returns null if strType is null or empty, the type cannot be resolved, no such
		/// constructor exists, or the result is not a Tool. Type.GetType with a namespace-qualified
		/// name resolves only types in the calling assembly or mscorlib.
		/// </summary>
		private Tool CreateToolInstance(Tool tool, Band band, string strType, string name)
		{
			if(strType == null || strType.Length == 0)
				return null;
			//get the type of the selected control
			Type t = Type.GetType(strType);
			if(t == null)
				return null;

			//select an appropiate constructor
			Type classType = t;
			BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
			ConstructorInfo ci;

			ci = classType.GetConstructor(flags, null, new Type[] {t, typeof(Band), typeof(string)}, null);

			if(ci == null)
				return null;

			//construct the object
			object instance = ci.Invoke(new object[] {tool, band, name});

			if(!(instance is Tool))
				return null;

			tool = (Tool) instance;

			return tool;
		}
		
		/// <summary>
		/// Design-time double-click: for a single selected Band it binds Open; for a Tool with a
		/// Command it binds the command's Executed; otherwise it binds the tool's Click. If no
		/// handler name is set yet, a unique method name is created and assigned inside a designer
		/// transaction, and the code view then opens.
		/// </summary>
		private void CreateDefaultEventHandler()
		{
			System.ComponentModel.Design.ISelectionService selectionService = toolbarManager.Site.GetService(typeof(System.ComponentModel.Design.ISelectionService)) as System.ComponentModel.Design.ISelectionService;
			if ( selectionService.SelectionCount == 1 )
			{
				object comp = selectionService.PrimarySelection;
				if ( !( comp is Component ) )
					return;
				System.ComponentModel.Design.IEventBindingService esb = (System.ComponentModel.Design.IEventBindingService) toolbarManager.Site.GetService (typeof(System.ComponentModel.Design.IEventBindingService));
				System.ComponentModel.Design.IDesignerHost dhost = (System.ComponentModel.Design.IDesignerHost) toolbarManager.Site.GetService(typeof(System.ComponentModel.Design.IDesignerHost));
				System.ComponentModel.Design.DesignerTransaction trans = null;
				EventDescriptor ed = null;
				PropertyDescriptor prop = null;
				string propertyName = null;
				if ( comp is Band )
				{
					Band b = comp as Band;
					EventDescriptorCollection events = TypeDescriptor.GetEvents(b);
					ed = events["Open"];
				}
				else if ( comp is Tool )
				{

					Tool t = comp as Tool;
					if ( t.Command != null )
					{
						comp = t.Command;
						EventDescriptorCollection events = TypeDescriptor.GetEvents(t.Command);
						ed = events["Executed"];
					}
					else
					{
						EventDescriptorCollection events = TypeDescriptor.GetEvents(t);
						ed = events["Click"];
					}
				}
				else
				{
					return;
				}
				Component pcomp = comp as Component;
				if ( ed != null )
				{
					//Fire the DesignerTransaction
					try {
						prop = esb.GetEventProperty(ed);
						if ( dhost != null && trans == null )
						{
							trans = dhost.CreateTransaction(ed.Name);
						}
						// A handler name that is already bound is reused, not replaced.
						propertyName = (string) prop.GetValue(pcomp);
						if ( propertyName == null )
						{
							propertyName = esb.CreateUniqueMethodName(pcomp, ed);
							prop.SetValue(pcomp, propertyName);
						}
					}
					finally
					{
						if ( trans != null )
						{
							trans.Commit();
						}
					}

				}
				if ( InMenuMode )
					ExitMenuMode();
				if ( ed != null && propertyName != null)
					esb.ShowCode(pcomp, ed);
			}
		}

		/// <summary>
		/// Completes a double-click. It always clears the band drag flags. At design time it binds
		/// a default event handler and returns before lastClickTicks and lastClickPoint are reset.
		/// At run time it double-clicks the active tool, or the active band, or, when neither
		/// exists, opens customization.
		/// </summary>
		internal void EndClickSequence()
		{
			isDraggingBand = false;
			isDragArmed = false;
			
			if ( IsDesignTime )
			{
				CreateDefaultEventHandler();
				return;
			}
			if ( activeTool != null )
			{
				activeTool.InvokeDblClick();
				// A popup menu sub band that is not yet full is expanded to FullMenu and shown
				// again, entering menu mode if needed.
				if ( activeTool.ToolHasSubBand && activeTool.SubBand is PopupMenu )
				{

					PopupMenu pm = activeTool.SubBand as PopupMenu;
					if ( !( pm.FullMenu ) )
					{
						pm.FullMenu = true;
						pm.Visible = false;
						activeTool.ShowDropdownAnimated(true);
						if ( !InMenuMode )
							EnterMenuMode(activeTool, null);
					}
					subToolArmed = false;
				}
			}
			else
			{
				if ( activeBand != null )
				{
					activeBand.RaiseDblClick();
				}
				else
				{
					if ( activeTool == null && activeBand == null && !IsDesignTime )
					{
						toolbarManager.Customization();
					}
				}

			}
			lastClickTicks = -1;
			lastClickPoint = Point.Empty;
		}

		/// <summary>
		/// A right-button release during a drag is ignored. The form-relative point is converted to
		/// the coordinates FindBandAt searches, the band is found again there, and the point is
		/// mapped back to that band. A form that is neither floating nor a popup passes a null band
		/// and an empty point.
		/// </summary>
		internal void OnFormMouseUp(Form fwForm, MouseEventArgs e)
		{
			if ( IsDragging && ( ( e.Button & MouseButtons.Right ) != 0 ) )
				return;

			System.Drawing.Point ptBand = System.Drawing.Point.Empty;
			ptBand.X = e.X;
			ptBand.Y = e.Y;
			Band baHit = null;
			System.Drawing.Point ptScreen = System.Drawing.Point.Empty;
			if ( fwForm is FloatingWindow )
			{
				baHit = ((FloatingWindow) fwForm).Band;
				ptScreen = GetDockedBandOffset(ptBand, baHit as DockableBand);
				baHit = FindBandAt(ptScreen);
				if ( baHit != null )
					ptBand = GetDockedBandReverseOffset(ptScreen, baHit as DockableBand);
			}
			else if ( fwForm is PopupForm )
			{
				baHit = ((PopupForm) fwForm).Band;
				ptScreen = GetPopupBandOffset(ptBand, baHit as PopupBand);
				baHit = FindBandAt(ptScreen);
				if ( baHit != null )
					ptBand = GetPopupBandPoint(ptScreen, baHit as PopupBand);
			}
			ProcessToolHit(baHit, ptScreen, fwForm, ptBand, e.Button == MouseButtons.Left);
			InvalidateDocks();

		}
		
		/// <summary>
		/// Presses are ignored during a drag. The left-button test reads Control.MouseButtons
		/// rather than e.Button.
		/// </summary>
		internal void OnFormMouseDown(Form fwForm, MouseEventArgs e)
		{
			if ( IsDragging )
				return;
			System.Drawing.Point ptBand = System.Drawing.Point.Empty;
			System.Drawing.Point ptScreen = System.Drawing.Point.Empty;
			ptBand.X = e.X;
			ptBand.Y = e.Y;
			Band baHit = null;
			if ( fwForm is FloatingWindow )
			{
				baHit = ((FloatingWindow) fwForm).Band;
				ptScreen = GetDockedBandOffset(ptBand, baHit as DockableBand);
				baHit = FindBandAt(ptScreen);
				if ( baHit != null )
					ptBand = GetDockedBandReverseOffset(ptScreen, baHit as DockableBand);
			}
			else if ( fwForm is PopupForm )
			{
				baHit = ((PopupForm) fwForm).Band;
				ptScreen = GetPopupBandOffset(ptBand, baHit as PopupBand);
				baHit = FindBandAt(ptScreen);
				if ( baHit != null )
					ptBand = GetPopupBandPoint(ptScreen, baHit as PopupBand);
			}
			
			bool bInvalidate = ProcessBandMouseDown(baHit, ptScreen, fwForm, ptBand, Control.MouseButtons == MouseButtons.Left);
			if ( bInvalidate )
				InvalidateDocks();
		}

		internal void OnFormMouseMove(Form fwForm, MouseEventArgs e)
		{
			
			// The first move after a band drag flag is swallowed. An armed drag takes mouse
			// capture on the next move.
			if ( isDraggingBand )
			{
				isDraggingBand = false;
				return;
			}
			if ( isDragArmed )
			{
				isDragArmed = false;
				SetCapture(true);
			}
			//Capture Control
			if ( toolbarManager.CustomizationForm != null && toolbarManager.CustomizationForm.Visible == true )
				fwForm.Capture = false;

			
			System.Drawing.Point ptBand = System.Drawing.Point.Empty;
			System.Drawing.Point ptScreen = System.Drawing.Point.Empty;
			ptBand.X = e.X;
			ptBand.Y = e.Y;
			Band baHit = null;

			if ( fwForm is FloatingWindow )
			{
				baHit = ((FloatingWindow)fwForm).Band;
				ptScreen = GetDockedBandOffset(ptBand, baHit as DockableBand);
				baHit = FindBandAt(ptScreen);
				if ( baHit != null )
					ptBand = GetDockedBandReverseOffset(ptScreen, baHit as DockableBand);
			}
			else if ( fwForm is PopupForm )
			{
				baHit = ((PopupForm)fwForm).Band;
				ptScreen = GetPopupBandOffset(ptBand, baHit as PopupBand);
				baHit = FindBandAt(ptScreen);
				if ( baHit != null )
					ptBand = GetPopupBandPoint(ptScreen, baHit as PopupBand);
			}
			
			ProcessHitTest(baHit, ptScreen, fwForm, ptBand);
		}
		
		/// <summary>
		/// Converts the screen point to host client coordinates and finds the band there. The
		/// owning control is the popup form, the floating form, or the dock selected by indexing
		/// this collection with the DockingArea. Any band that is not a PopupBand is cast to
		/// DockableBand.
		/// </summary>
		internal void OnScreenMouseDown(Point ptScreen, bool bLeftButton)
		{
			System.Drawing.Point ptBand = System.Drawing.Point.Empty;
			System.Drawing.Point ptClient = Host.PointToClient(ptScreen);
			Control fwTarget = null;
			Band baTarget = FindBandAt(ptClient);
			if ( baTarget != null )
			{
				if ( baTarget is PopupBand )
				{
					ptBand = GetPopupBandPoint(ptClient, baTarget as PopupBand);
					fwTarget = FindPopupForm(baTarget as PopupBand);
				}
				else
				{
					if ( ((DockableBand) baTarget).DockingArea == DockAreaTypes.Floating )
					{
						ptBand = GetDockedBandReverseOffset(ptClient, baTarget as DockableBand);
						fwTarget = FindFloatingForm(baTarget);
					}
					else
					{
						ptBand = GetDockedBandReverseOffset(ptClient, baTarget as DockableBand);
						fwTarget = this[(int)((DockableBand)baTarget).DockingArea];
					}
				}
			}
			bool bInvalidate = ProcessBandMouseDown(baTarget, ptClient, fwTarget, ptBand, bLeftButton);
			if ( bInvalidate )
				InvalidateDocks();
		}
		/// <summary>
		/// Resolves the band and its control the same way as the mouse-down handler, except docked
		/// bands use GetDock, with the floating form as a fallback, and a miss uses the control at
		/// the point. Holding the left button and moving any distance from dragStartPoint starts a
		/// tool drag without creating dragObject.
		/// </summary>
		internal void OnScreenMouseMove(Point ptScreen)
		{
			System.Drawing.Point ptBand = System.Drawing.Point.Empty;
			System.Drawing.Point ptClient = Host.PointToClient(ptScreen);
			Band baTarget = FindBandAt(ptClient);
			Control fwTarget = null;
			if ( baTarget != null )
			{
				if ( baTarget is DockableBand )
				{
					ptBand = GetDockedBandReverseOffset(ptClient, baTarget as DockableBand);
					fwTarget = GetDock(((DockableBand)baTarget).DockingArea);
					if ( fwTarget == null )
						fwTarget = FindFloatingForm(baTarget as DockableBand);
				}
				else
				{
					ptBand = GetPopupBandPoint(ptClient, baTarget as PopupBand);
					fwTarget = FindPopupForm(baTarget);
				}
			}
			else
			{
				fwTarget = FindControlAt(ptClient);
			}

			int iWidth, iHeight;
			if ( ( Control.MouseButtons & MouseButtons.Left ) != 0 && !isToolDragging )
			{
				iWidth = dragStartPoint.X - ptClient.X;
				iHeight = dragStartPoint.Y - ptClient.Y;
				if ( iWidth != 0 || iHeight != 0 )
				{
					isToolDragging = true;
				}
			}
			bool bInvalidate = ProcessHitTest(baTarget, ptClient, fwTarget, ptBand);
			if ( bInvalidate )
				InvalidateDocks();
		}
		/// <summary>
		/// Resolves the target like OnScreenMouseMove, then always processes the release and
		/// invalidates the docks.
		/// </summary>
		internal void OnScreenMouseUp(Point ptScreen, bool bLeftButton)
		{
			System.Drawing.Point ptBand = System.Drawing.Point.Empty;
			System.Drawing.Point ptClient = Host.PointToClient(ptScreen);
			Control fwTarget = null;
			Band baTarget = FindBandAt(ptClient);
			if ( baTarget != null )
			{
				if ( baTarget is DockableBand )
				{
					ptBand = GetDockedBandReverseOffset(ptClient, baTarget as DockableBand);
					fwTarget = GetDock(((DockableBand)baTarget).DockingArea);
					if ( fwTarget == null )
						fwTarget = FindFloatingForm(baTarget as DockableBand);
				}
				else
				{
					ptBand = GetPopupBandPoint(ptClient, baTarget as PopupBand);
					fwTarget = FindPopupForm(baTarget);
				}
			}
			else
			{
				fwTarget = FindControlAt(ptClient);
			}

			ProcessToolHit(baTarget, ptClient, fwTarget, ptBand, bLeftButton);
			InvalidateDocks();
		}
		/// <summary>
		/// Exits menu mode, then resets the active band and tool. Each is cleared only if it was
		/// not already Normal, so an active band or tool that is already Normal stays referenced.
		/// </summary>
		internal void ResetSelection()
		{
			ExitMenuMode();
			if ( activeBand != null && activeBand.State != PaneContentKind.Normal )
			{
				activeBand.State = PaneContentKind.Normal;
				activeBand = null;
			}
			if ( activeTool != null && activeTool.State != ToolState.Normal )
			{
				activeTool.State = ToolState.Normal;
				activeTool = null;
			}
		}
		#endregion hit test
	}
}

#endregion Namespace
