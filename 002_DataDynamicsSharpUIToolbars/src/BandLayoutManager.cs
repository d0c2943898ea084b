/*
 * Keeps the host's four dock areas (top, right, bottom, left) as an ordered collection indexed by
 * DockAreaTypes, and places the toolbar manager's bands into those docks or into owned floating
 * and popup forms. RefreshLayout rebuilds everything in order: it empties the docks, closes forms
 * whose band is gone, sorts and renumbers rows, re-adds each band and repaints. Dragging a band
 * shares draggedBand, dragForm and two frame rectangles across IsDragging, BeginWindowDrag,
 * EndWindowDrag, BeginBandDrag and EndDragForm. TryDockHorizontal and TryDockVertical decide from
 * the mouse position whether a floating band snaps into a dock. The constructor wires the hover,
 * delay, scroll and repeat timers.
 */
using System;
using System.Collections;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ControlPaint = System.Windows.Forms.ControlPaint;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class BandLayoutManager : System.Collections.CollectionBase
	{
		internal PaneWindow dockHandle;
		/// <summary>
		/// Band of the current menu mode, set by EnterMenuModeCore; when a tool is given it is the
		/// tool's parent band, or null if that parent is not a DockableBand.
		/// </summary>
		internal DockableBand DockedBand;
		/// <summary>
		/// Tool that started the current menu mode, or null for a band or context menu, as set by
		/// EnterMenuModeCore.
		/// </summary>
		internal Tool DropdownTool;

		private PopupMenu popupMenu;

		private PopupToolbar floatingToolbar;
		private PopupToolbar popupToolbar;

		private Tool contextMenuTool;

		private MdiClientWindow mdiClientWindow;

		private PopupMenu bandMenu;

		private BandLayoutManager.ToolbarMessageFilter messageFilter;

		private PopupMenu shortcutMenu;

		/// <summary>
		/// Wires every timer's Tick handler but starts none of them. Hover, band hover and scroll
		/// tick every 100 ms. The open delay equals the system double-click time. The dropdown
		/// delay is slightly shorter. The full-menu and auto-repeat timers keep the Windows Forms
		/// default interval here.
		/// </summary>
		internal BandLayoutManager(UiToolbarManager ab)
		{
			this.toolbarManager = ab;
			this.hoverTimer.Interval = 100;
			this.hoverTimer.Tick += new EventHandler(this.HandleToolHoverTick);
			this.bandHoverTimer.Interval = 100;
			this.bandHoverTimer.Tick += new EventHandler(this.HandleBandHoverTick);
			this.openDelayTimer.Interval = SystemInformation.DoubleClickTime;
			this.openDelayTimer.Tick += new EventHandler(this.HandleToolOpenTick);
			// 95% of the double-click time, rounded by Convert.ToInt32; with a 500 ms double-click
			// time this gives 475 ms, so it fires just before openDelayTimer.
			this.dropdownTimer.Interval = Convert.ToInt32(SystemInformation.DoubleClickTime * 0.95);
			this.dropdownTimer.Tick += new EventHandler(this.HandleDropdownTick);
			this.scrollTimer.Interval = 100;
			this.scrollTimer.Tick += new EventHandler(this.HandleScrollTick);
			this.fullMenuTimer.Tick += new EventHandler(this.HandleFullMenuTick);
			this.autoRepeatTimer.Tick += new EventHandler(this.HandleAutoRepeatTick);
		}

		/// <summary>
		/// Setting the same control again returns at once, so handlers are subscribed only when the
		/// host actually changes.
		/// </summary>
		internal Control Host
		{
			get
			{
				return this.hostControl;
			}
			set
			{
				if (this.hostControl == value)
				{
					return;
				}
				this.hostControl = value;
				if (this.hostControl is Form)
				{
					Form hostForm = this.hostControl as Form;
					// KeyPreview lets the form see key events before the focused child control
					// does.
					hostForm.KeyPreview = true;
					// RedrawPending mirrors whether the host form is an MDI child; while it is
					// set, RefreshLayout leaves out menubars, and also toolbars when MergeToolbars
					// is on.
					this.RedrawPending = hostForm.IsMdiChild;
					hostForm.Activated += new EventHandler(this.HandleHostActivated);
				}
				else
				{
					// A non-form host relies on its containing form's Activated event; if the
					// control is not yet inside a form, no activation handler is attached.
					Form parentForm = this.hostControl.FindForm();
					if (parentForm != null)
					{
						parentForm.Activated += new EventHandler(this.HandleHostActivated);
					}
				}
				this.hostControl.HandleDestroyed += new EventHandler(this.HandleDisposed);
				this.hostControl.GotFocus += new EventHandler(this.HandleHostActivated);
				this.hostControl.RightToLeftChanged += new EventHandler(this.OnRightToLeftChanged);
				// Handles are attached now only if the host window already exists; the
				// HandleCreated subscription below covers a handle that is created later.
				if (this.hostControl.Created)
				{
					this.AttachHandles();
				}
				this.hostControl.HandleCreated += new EventHandler(this.HandleHostCreated);
				// Any docks already created are moved under the new host; GetDock yields null for
				// areas whose dock does not exist yet, so those are skipped.
				Dock dock = this.GetDock(DockAreaTypes.Top);
				if (dock != null)
				{
					dock.Parent = value;
				}
				dock = this.GetDock(DockAreaTypes.Right);
				if (dock != null)
				{
					dock.Parent = value;
				}
				dock = this.GetDock(DockAreaTypes.Bottom);
				if (dock != null)
				{
					dock.Parent = value;
				}
				dock = this.GetDock(DockAreaTypes.Left);
				if (dock != null)
				{
					dock.Parent = value;
				}
			}
		}

		private void OnRightToLeftChanged(object sender, EventArgs e)
		{
			this.RefreshLayout();
		}

		/// <summary>
		/// Re-reads IsMdiChild and rebuilds the layout only when it differs from RedrawPending, for
		/// example when the form becomes an MDI child after it was assigned as host.
		/// </summary>
		internal void SyncMdiState()
		{
			if (this.hostControl is Form)
			{
				Form hostForm = this.hostControl as Form;
				if (this.RedrawPending != hostForm.IsMdiChild)
				{
					this.RedrawPending = hostForm.IsMdiChild;
					this.RefreshLayout();
				}
			}
		}

		/// <summary>
		/// Depth-first search through all nested child controls; returns true at the first Dock
		/// found at any depth and false for an empty collection.
		/// </summary>
		internal bool ContainsDock(Control.ControlCollection children)
		{
			foreach (Control control in children)
			{
				if (control is Dock)
				{
					return true;
				}
				if (control.Controls.Count > 0 && this.ContainsDock(control.Controls))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Unlike ContainsDock, only the direct children are checked; returns the manager of the
		/// first Dock found, or null for a null control or when no child is a Dock.
		/// </summary>
		internal UiToolbarManager FindToolbarManager(Control ctlChild)
		{
			if (ctlChild != null)
			{
				foreach (Control control in ctlChild.Controls)
				{
					if (control is Dock)
					{
						return ((Dock)control).UiToolbarManager;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Needs all four docks in list order top, right, bottom, left, the same order GetDock
		/// relies on. With fewer than four it does nothing.
		/// </summary>
		internal void ArrangeDocks()
		{
			if (this.toolbarManager == null)
			{
				return;
			}
			if (base.List.Count < 4)
			{
				return;
			}
			Dock topDock = base.List[0] as Dock;
			Dock rightDock = base.List[1] as Dock;
			Dock bottomDock = base.List[2] as Dock;
			Dock leftDock = base.List[3] as Dock;
			topDock.Dock = DockStyle.Top;
			bottomDock.Dock = DockStyle.Bottom;
			rightDock.Dock = DockStyle.Right;
			leftDock.Dock = DockStyle.Left;
			// Windows Forms lays out docked controls starting from the back of the z-order, so the
			// docks sent to the back take the full edge. Without TopBottomFull the side docks span
			// the full height and the top and bottom docks fit between them; with it the top and
			// bottom docks span the full width.
			if (!this.toolbarManager.TopBottomFull)
			{
				rightDock.SendToBack();
				leftDock.SendToBack();
				return;
			}
			topDock.SendToBack();
			bottomDock.SendToBack();
		}

		/// <summary>
		/// Assigning a different manager also makes that manager's Parent the host; assigning null
		/// keeps the current host.
		/// </summary>
		internal UiToolbarManager ToolbarManager
		{
			get
			{
				return this.toolbarManager;
			}
			set
			{
				if (this.toolbarManager != value)
				{
					this.toolbarManager = value;
					if (this.toolbarManager != null)
					{
						this.Host = this.toolbarManager.Parent;
					}
				}
			}
		}

		internal bool IsDesignTime
		{
			get
			{
				return this.toolbarManager != null && this.toolbarManager.DesignTimeMode;
			}
		}

		/// <summary>
		/// True at design time or while the manager is in CustomizeMode; false when no manager is
		/// set.
		/// </summary>
		internal bool IsCustomizing
		{
			get
			{
				return this.IsDesignTime || (this.toolbarManager != null && this.toolbarManager.CustomizeMode);
			}
		}

		internal bool IsDragging
		{
			get
			{
				return this.isDragging;
			}
			set
			{
				// Computed before the field is overwritten, so the setter can tell a real start of
				// dragging from a repeated true.
				bool changed = this.isDragging != value;
				this.isDragging = value;
				if (this.isDragging)
				{
					this.SetCapture(true);
				}
				// In live-content mode a repeated true while already dragging returns early. This
				// matters because BeginWindowDrag sets IsDragging to true again through
				// BeginBandDrag, and without this check it would rebuild the floating window a
				// second time.
				if (value)
				{
					if (this.toolbarManager != null && this.toolbarManager.ShowWindowContentsForBand && !changed)
					{
						return;
					}
					this.BeginWindowDrag();
					return;
				}
				else
				{
					// Clearing the flag ends the drag; EndWindowDrag has an effect only in frame
					// mode.
					this.EndWindowDrag();
				}
			}
		}

		internal DockableBand GrabbedBand
		{
			get
			{
				return this.draggedBand;
			}
			set
			{
				this.draggedBand = value;
			}
		}

		internal Band CurrentBand
		{
			get
			{
				return this.activeBand;
			}
			// A docked band that sits in a row is also moved to the front of that row when it
			// becomes current.
			set
			{
				this.activeBand = value;
				if (this.activeBand != null && this.activeBand is DockableBand && ((DockableBand)this.activeBand).RowLocation != null)
				{
					((DockableBand)this.activeBand).RowLocation.MoveToFront((DockableBand)this.activeBand);
				}
			}
		}

		internal bool IsKeyboardNavigating
		{
			get
			{
				return this.isKeyboardNavigating;
			}
		}

		/// <summary>
		/// Exposes menuState, the same field that EnterMenuModeCore sets.
		/// </summary>
		internal ToolbarDisplayMode DragMode
		{
			get
			{
				return this.menuState;
			}
			set
			{
				this.menuState = value;
			}
		}

		/// <summary>
		/// isRefreshing is true only while the bands are being re-added, and is cleared before the
		/// final repaint.
		/// </summary>
		internal void RefreshLayout()
		{
			if (this.toolbarManager == null)
			{
				return;
			}
			this.isRefreshing = true;
			// Docks are created when none exist yet or the first slot is empty.
			if (base.Count == 0 || this[0] == null)
			{
				this.toolbarManager.EnsureDockAreas();
			}
			// Every dock is emptied first so that re-adding cannot place a band twice.
			foreach (Dock dock in base.List)
			{
				dock.ClearBands();
			}
			// Forms whose band was removed are closed before re-adding, so no window is left
			// behind for a band that is gone.
			this.CloseOrphanForms();
			BandCollection bands = this.toolbarManager.Bands;
			// RenumberRows expects bands grouped by area and ordered by row, which is why the sort
			// comes first.
			bands.SortBands();
			this.RenumberRows();
			int count = bands.Count;
			for (int i = 0; i < count; i++)
			{
				Band band = bands[i];
				if (band != null)
				{
					bool isDockable = band is DockableBand;
					band.UiToolbarManager = this.toolbarManager;
					// Popup bands are always processed; dockable bands only when Visible.
					if (!isDockable || band.Visible)
					{
						if (!this.RedrawPending || (!(band is Menubar) && (!this.toolbarManager.MergeToolbars || !(band is Toolbar))))
						{
							// After placement, DockingRowInternal is overwritten with the row
							// index the dock actually used.
							if (isDockable)
							{
								// A DockingRow of -1 means no row was requested, so the band is
								// appended to its area instead.
								if (((DockableBand)band).DockingRow != -1)
								{
									this.AddBandToRow((DockableBand)band, ((DockableBand)band).DockingArea, ((DockableBand)band).DockingRow);
								}
								else
								{
									this.AddBandToArea((DockableBand)band, ((DockableBand)band).DockingArea);
								}
								((DockableBand)band).DockingRowInternal = ((DockableBand)band).RowsIndex;
							}
							else
							{
								this.InvalidatePopup((PopupBand)band);
							}
							// The three flags make RecalcAllTools recompute size, painting and
							// position.
							band.ReparentAllTools();
							band.NeedsCalcSize = true;
							band.NeedsInvalidate = true;
							band.NeedsLocationSet = true;
							band.RecalcAllTools();
							// Only popup bands are refreshed here; docked bands repaint through
							// InvalidateAll at the end.
							if (!isDockable)
							{
								band.Refresh();
							}
						}
					}
				}
			}
			this.isRefreshing = false;
			this.InvalidateAll();
		}

		/// <summary>
		/// Closes gaps in the row numbers of each dock area. Example for visible bands in Top with
		/// rows 0, 2, 2, 5: row 0 sets nextRow to 1; the first row-2 band is greater than 1, so it
		/// and the following row-2 band both become row 1 and nextRow becomes 2; row 5 becomes 2.
		/// The result is 0, 1, 1, 2. Only DockingRowInternal is written.
		/// </summary>
		private void RenumberRows()
		{
			int nextRow = 0;
			DockAreaTypes area = DockAreaTypes.Top;
			BandCollection bands = this.toolbarManager.Bands;
			int count = bands.Count;
			for (int i = 0; i < count; i++)
			{
				if (bands[i] is DockableBand)
				{
					DockableBand dockableBand = (DockableBand)bands[i];
					if (dockableBand.Visible)
					{
						// Numbering restarts at 0 whenever the area changes, which works because
						// the bands are sorted by area.
						if (dockableBand.DockingArea != area)
						{
							nextRow = 0;
							area = dockableBand.DockingArea;
						}
						if (dockableBand.DockingRow > nextRow)
						{
							// Counts this band plus the bands right after it that share its area
							// and row, so the whole row gets the same new number; i then skips
							// past them.
							int rowBandCount = 1;
							while (i + rowBandCount < count && bands[i + rowBandCount] is DockableBand && ((DockableBand)bands[i + rowBandCount]).DockingArea == area && ((DockableBand)bands[i + rowBandCount]).DockingRow == dockableBand.DockingRow)
							{
								((DockableBand)bands[i + rowBandCount]).DockingRowInternal = nextRow;
								rowBandCount++;
							}
							dockableBand.DockingRowInternal = nextRow;
							nextRow++;
							i += rowBandCount - 1;
						}
						else
						{
							// A row that is already compact leaves its number alone; the next free
							// number is one past it. Two bands on row 0 both keep 0.
							nextRow = dockableBand.DockingRow + 1;
						}
					}
				}
			}
		}

		/// <summary>
		/// First recalculates the dock layouts and pane sizes, then repaints the docks and visible
		/// owned forms, and then repaints visible popup and floating forms once more.
		/// </summary>
		internal void InvalidateAll()
		{
			this.UpdateDockState();
			this.InvalidateDocks();
			if (this.toolbarManager != null)
			{
				int count = this.toolbarManager.OwnedPopupForms.Count;
				for (int i = 0; i < count; i++)
				{
					Form form = this.toolbarManager.OwnedPopupForms[i] as Form;
					if (form is PopupForm || form is FloatingWindow)
					{
						if (form.Visible)
						{
							form.Invalidate();
						}
					}
				}
			}
		}

		/// <summary>
		/// Only Top through Left map to a dock, using the enum value as the list index; Floating
		/// and any other value yield null.
		/// </summary>
		internal Dock GetDock(DockAreaTypes dlLocation)
		{
			if (dlLocation >= DockAreaTypes.Top && dlLocation <= DockAreaTypes.Left)
			{
				return this[(int)dlLocation];
			}
			return null;
		}

		/// <summary>
		/// IndexerName exposes this indexer under the name Docks instead of Item. It returns null
		/// for an index at or past Count, meaning a dock that has not been created yet.
		/// </summary>
		[IndexerName("Docks")]
		internal Dock this[int index]
		{
			get
			{
				if (index >= base.Count)
				{
					return null;
				}
				return (Dock)base.List[index];
			}
		}

		/// <summary>
		/// A docked area appends the band to the end of the dock. For Floating, DockingArea is only
		/// reassigned when the band has no floating window yet.
		/// </summary>
		internal void AddBandToArea(DockableBand bndNew, DockAreaTypes dlLocation)
		{
			Dock dock = this.GetDock(dlLocation);
			if (dock != null)
			{
				dock.AppendBand(bndNew, false, false);
				return;
			}
			if (dlLocation == DockAreaTypes.Floating)
			{
				FloatingWindow floatingForm = this.FindFloatingForm(bndNew);
				if (floatingForm == null)
				{
					bndNew.DockingArea = DockAreaTypes.Floating;
				}
			}
		}

		internal void AddBandToRow(DockableBand bndNew, DockAreaTypes dlLocation, int iRow)
		{
			if (this.toolbarManager == null)
			{
				return;
			}
			Dock dock = this.GetDock(dlLocation);
			if (dock != null)
			{
				dock.AddBandAsNewRow(bndNew, iRow);
				return;
			}
			// For a floating area, nothing is done for the band currently grabbed during a
			// wire-frame drag; other bands are handled as in AddBandToArea.
			if (dlLocation == DockAreaTypes.Floating && (this.GrabbedBand != bndNew || this.toolbarManager.BandWindowDrag != WindowDragTypes.WireFrame))
			{
				FloatingWindow floatingForm = this.FindFloatingForm(bndNew);
				if (floatingForm == null)
				{
					bndNew.DockingArea = DockAreaTypes.Floating;
				}
			}
		}

		/// <summary>
		/// Repaints the popup form of the band if one exists; otherwise it does nothing.
		/// </summary>
		internal void InvalidatePopup(PopupBand bndNew)
		{
			if (this.toolbarManager == null)
			{
				return;
			}
			PopupForm popupForm = this.FindPopupForm(bndNew);
			if (popupForm == null)
			{
				return;
			}
			popupForm.Invalidate();
		}

		/// <summary>
		/// Walks the list backwards because entries are removed inside the loop. A form counts as
		/// orphaned when its band is no longer in Bands. Forms with no band are kept. Each orphan
		/// is closed, removed from the host form's owned forms and dropped from OwnedPopupForms.
		/// </summary>
		internal void CloseOrphanForms()
		{
			if (this.toolbarManager != null)
			{
				for (int i = this.toolbarManager.OwnedPopupForms.Count - 1; i >= 0; i--)
				{
					Form form = this.toolbarManager.OwnedPopupForms[i] as Form;
					if (form is FloatingWindow)
					{
						FloatingWindow floatingForm = form as FloatingWindow;
						if (floatingForm.flj != null && this.toolbarManager.Bands.IndexOfBand(floatingForm.flj) == -1)
						{
							floatingForm.Close();
							if (this.hostControl != null && this.hostControl.FindForm() != null)
							{
								this.hostControl.FindForm().RemoveOwnedForm(floatingForm);
							}
							this.toolbarManager.OwnedPopupForms.Remove(floatingForm);
						}
					}
					else
					{
						if (form is PopupForm)
						{
							PopupForm popupForm = form as PopupForm;
							if (popupForm.OwnerBand != null && this.toolbarManager.Bands.IndexOfBand(popupForm.OwnerBand) == -1)
							{
								popupForm.Close();
								if (this.hostControl != null && this.hostControl.FindForm() != null)
								{
									this.hostControl.FindForm().RemoveOwnedForm(popupForm);
								}
								this.toolbarManager.OwnedPopupForms.Remove(popupForm);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Closes the window of every band that has one. Floating windows are found only for bands
		/// whose DockingArea is Floating, and popup forms for every non-dockable band. Each window
		/// is also removed from the owner form and from OwnedPopupForms.
		/// </summary>
		internal void CloseAllForms()
		{
			if (this.toolbarManager != null)
			{
				BandCollection bands = this.toolbarManager.Bands;
				foreach (Band band in bands)
				{
					if (band is DockableBand)
					{
						if (((DockableBand)band).DockingArea == DockAreaTypes.Floating)
						{
							FloatingWindow floatingForm = this.FindFloatingForm(band);
							if (floatingForm != null)
							{
								floatingForm.Close();
								if (this.Host.FindForm() != null)
								{
									this.Host.FindForm().RemoveOwnedForm(floatingForm);
								}
								this.toolbarManager.OwnedPopupForms.Remove(floatingForm);
							}
						}
					}
					else
					{
						PopupForm popupForm = this.FindPopupForm(band);
						if (popupForm != null)
						{
							popupForm.Close();
							if (this.Host.FindForm() != null)
							{
								this.Host.FindForm().RemoveOwnedForm(popupForm);
							}
							this.toolbarManager.OwnedPopupForms.Remove(popupForm);
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns at once if the slot is already filled. Lookup order is an existing control with
		/// that name, then a design component with that name (searched only when no control
		/// matched). Failing both, a new Dock is made: through the designer at design time, or
		/// constructed directly at run time.
		/// </summary>
		internal void CreateDock(DockAreaTypes dlLocation, string strName)
		{
			if (this[(int)dlLocation] != null)
			{
				return;
			}
			Control control = this.toolbarManager.FindControlByName(strName);
			object component = null;
			Dock dock;
			if (control == null)
			{
				component = this.toolbarManager.FindDesignComponent(strName);
			}
			if (control != null && control is Dock)
			{
				dock = (control as Dock);
			}
			else
			{
				if (component != null && component is Dock)
				{
					dock = (component as Dock);
				}
				else
				{
					if (this.IsDesignTime)
					{
						component = this.toolbarManager.CreateNamedDesignComponent(typeof(Dock), strName);
						dock = (component as Dock);
						if (this.hostControl != null)
						{
							this.hostControl.Controls.Add(dock);
						}
					}
					else
					{
						dock = new Dock(dlLocation, this.hostControl, this.toolbarManager);
					}
					// Only a newly made dock is renamed; one found by name already has it.
					dock.Name = strName;
				}
			}
			// The dock is appended, so this[(int)dlLocation] reaches it only when docks are
			// created in DockAreaTypes order, starting with Top at index 0, then Right, Bottom and
			// Left.
			base.List.Add(dock);
			// The setup that follows applies to found and new docks alike.
			this[(int)dlLocation].Parent = this.hostControl;
			this[(int)dlLocation].DockedAt = dlLocation;
			this[(int)dlLocation].LoadResources();
			this[(int)dlLocation].BandDockManager = this;
			if (this[(int)dlLocation].UiToolbarManager != this.toolbarManager)
			{
				this[(int)dlLocation].UiToolbarManager = this.toolbarManager;
			}
			this[(int)dlLocation].Rows.DockHost = this[(int)dlLocation];
			this[(int)dlLocation].AllowDrop = true;
		}

		/// <summary>
		/// Docks of zero width or height are skipped. The others drop their cached background so it
		/// is repainted from scratch.
		/// </summary>
		internal void InvalidateDocks()
		{
			int count = base.List.Count;
			for (int i = 0; i < count; i++)
			{
				if (this[i] != null)
				{
					if (this[i].Height > 0 && this[i].Width > 0)
					{
						this[i].ClearBackgroundCache();
						this[i].Invalidate();
					}
				}
			}
			foreach (Form form in this.toolbarManager.OwnedPopupForms)
			{
				if (form.Visible)
				{
					form.Invalidate();
				}
			}
		}

		/// <summary>
		/// Marks every band and its tools for an image reload and a new size and position, but does
		/// not repaint.
		/// </summary>
		internal void ResetBands()
		{
			if (this.toolbarManager != null)
			{
				BandCollection bands = this.toolbarManager.Bands;
				foreach (Band band in bands)
				{
					band.UiToolbarManager = this.toolbarManager;
					foreach (Tool tool in band.Tools)
					{
						tool.InvokeResetImageReload();
					}
					band.NeedsCalcSize = true;
					band.NeedsLocationSet = true;
				}
			}
		}

		internal void RefreshBands()
		{
			if (this.toolbarManager != null)
			{
				BandCollection bands = this.toolbarManager.Bands;
				foreach (Band band in bands)
				{
					band.Refresh();
				}
			}
		}

		/// <summary>
		/// Recalculates every existing dock's layout, then asks the pane manager, if there is one,
		/// to resize its panes.
		/// </summary>
		internal void UpdateDockState()
		{
			int count = base.List.Count;
			for (int i = 0; i < count; i++)
			{
				if (this[i] != null)
				{
					this[i].RecalcLayout();
				}
			}
			if (this.ToolbarManager != null && this.ToolbarManager.PaneManager != null)
			{
				this.ToolbarManager.PaneManager.ResizePanes();
			}
		}

		/// <summary>
		/// DrawReversibleFrame inverts screen pixels, so drawing the same screen rectangle a second
		/// time erases the frame. An empty rectangle means nothing is on screen.
		/// </summary>
		private void DrawDragFrame()
		{
			if (this.dragFrameRect == Rectangle.Empty)
			{
				return;
			}
			ControlPaint.DrawReversibleFrame(this.dragFrameRect, Color.White, FrameStyle.Thick);
		}

		private void DrawBandFrame()
		{
			if (this.bandFrameRect == Rectangle.Empty)
			{
				return;
			}
			ControlPaint.DrawReversibleFrame(this.bandFrameRect, Color.White, FrameStyle.Thick);
		}

		/// <summary>
		/// Records the floating window about to be moved and marks a drag as pending; only the
		/// capture flag is set.
		/// </summary>
		internal void BeginDragForm(FloatingWindow dfForm)
		{
			this.dragForm = dfForm;
			this.dragPending = true;
			this.SetCapture(true);
		}

		/// <summary>
		/// Takes the band back from the floating window into draggedBand, hides the window and ends
		/// dragging. dragForm must already be set.
		/// </summary>
		internal void EndDragForm()
		{
			this.draggedBand = this.dragForm.flj;
			this.dragForm.Visible = false;
			this.IsDragging = false;
		}

		/// <summary>
		/// In live-content mode the band stays in its floating window. bOutsideCaller sets the
		/// field directly, so the setter and BeginWindowDrag are bypassed.
		/// </summary>
		internal void BeginBandDrag(Band bndForm, bool bOutsideCaller)
		{
			if (bndForm != null)
			{
				this.dragForm = this.FindFloatingForm(bndForm);
			}
			this.SetCapture(true);
			if (this.ToolbarManager.ShowWindowContentsForBand)
			{
				this.draggedBand = null;
				if (bOutsideCaller)
				{
					this.isDragging = true;
					return;
				}
				this.IsDragging = true;
				return;
			}
			else
			{
				// Frame mode: EndDragForm erases any frame and reloads draggedBand from the
				// window. The window is then shown again, and the IsDragging setter draws a fresh
				// frame around that band.
				this.EndDragForm();
				this.dragForm.Visible = true;
				this.IsDragging = true;
				return;
			}
		}

		/// <summary>
		/// In frame mode, redrawing dragFrameRect erases the inverted frame. Both rectangles are
		/// then reset so nothing is erased twice, and Host.Update repaints at once.
		/// </summary>
		private void EndWindowDrag()
		{
			if (!this.ToolbarManager.ShowWindowContentsForBand)
			{
				this.DrawDragFrame();
				this.dragFrameRect = Rectangle.Empty;
				this.bandFrameRect = Rectangle.Empty;
				this.Host.Update();
			}
		}

		private void BeginWindowDrag()
		{
			this.SetCapture(true);
			if (this.ToolbarManager.ShowWindowContentsForBand)
			{
				// The band's existing floating window is reused unless it is disposed or being
				// disposed; in that case it is detached from the owner form and the list so a new
				// one can be made.
				FloatingWindow floatingForm = this.FindFloatingForm(this.draggedBand);
				if (floatingForm != null)
				{
					if (floatingForm.IsDisposed || floatingForm.Disposing)
					{
						if (this.Host.FindForm() != null)
						{
							this.Host.FindForm().RemoveOwnedForm(floatingForm);
						}
						this.ToolbarManager.OwnedPopupForms.Remove(floatingForm);
						floatingForm = null;
					}
				}
				if (floatingForm == null)
				{
					floatingForm = new FloatingWindow(this.ToolbarManager, this.Host);
					if (this.Host.FindForm() != null)
					{
						this.Host.FindForm().AddOwnedForm(floatingForm);
					}
					this.ToolbarManager.OwnedPopupForms.Add(floatingForm);
				}
				// Hidden while being moved, so it shows only once, at the cursor, and without taking
				// the focus from the main form.
				floatingForm.Visible = false;
				floatingForm.ActivateOnShow = false;
				floatingForm.TopLevel = true;
				// The grip offset keeps the cursor on the same point of the band. With the mouse
				// at (300, 200) and a GrabBandOffset of 12, the window is placed at (288, 195).
				Point grabOffset = Point.Empty;
				grabOffset.X = this.draggedBand.GrabBandOffset;
				grabOffset.Y = 5;
				floatingForm.flc = grabOffset;
				Point formLocation = Point.Empty;
				formLocation.X = Control.MousePosition.X - floatingForm.flc.X;
				formLocation.Y = Control.MousePosition.Y - floatingForm.flc.Y;
				floatingForm.Location = formLocation;
				floatingForm.flg = true;
				this.draggedBand.RecalcAllTools();
				this.draggedBand.Refresh();
				// Ownership of the band passes to the window and draggedBand is cleared. The later
				// BeginBandDrag call returns early in the IsDragging setter because dragging is
				// already on.
				floatingForm.flj = this.draggedBand;
				this.draggedBand = null;
				floatingForm.Visible = true;
				floatingForm.AdjustFormSize();
				this.BeginBandDrag(floatingForm.flj, false);
				return;
			}
			this.Host.Update();
			Point frameLocation = Point.Empty;
			// Frame mode: the frame starts at the band's location minus the grip offset and has
			// the band's size. Both rectangles are identical so that EndWindowDrag's DrawDragFrame
			// erases what DrawBandFrame drew.
			frameLocation.X = this.draggedBand.BandArea.Location.X - this.draggedBand.GrabBandOffset;
			frameLocation.Y = this.draggedBand.BandArea.Location.Y;
			this.bandFrameRect.Location = frameLocation;
			this.bandFrameRect.Size = this.draggedBand.Size;
			this.dragFrameRect.Location = frameLocation;
			this.dragFrameRect.Size = this.draggedBand.Size;
			this.DrawBandFrame();
		}

		/// <summary>
		/// The mouse position is in host client coordinates. The top zone is checked before the
		/// bottom zone, and the first match docks the band and ends the drag. With a DragThreshold
		/// of 8 and a 26-pixel top dock at the client top 0, Y from -8 to 34 matches. Above the
		/// client area the band goes into row 0, past the dock's height it is appended, and
		/// otherwise it is inserted at the screen point.
		/// </summary>
		internal bool TryDockHorizontal(int iMouseX, int iMouseY, ref DockableBand bndFloat)
		{
			int dragThreshold = bndFloat.DragThreshold;
			Dock dock = this.GetDock(DockAreaTypes.Top);
			if (bndFloat.AllowDockTop && dock != null)
			{
				Rectangle hostClient = this.Host.ClientRectangle;
				Rectangle dockClient = dock.ClientRectangle;
				if (iMouseY <= hostClient.Top + dockClient.Height + dragThreshold && iMouseY >= hostClient.Top - dragThreshold && iMouseX > dockClient.Left - dragThreshold && iMouseX < dockClient.Width + dragThreshold)
				{
					bndFloat.DockingAreaInternal = DockAreaTypes.Top;
					Point point = this.GetDockPoint(Control.MousePosition, dock);
					// The offset along the dock is the cursor's X in dock coordinates minus the
					// grip offset, so the band lands where it was held.
					int dockingOffsetInternal = point.X - bndFloat.GrabBandOffset;
					bndFloat.DockingOffsetInternal = dockingOffsetInternal;
					if (this.dragForm.flj == bndFloat)
					{
						this.dragForm.Visible = false;
					}
					if (iMouseY < 0)
					{
						dock.InsertBandIntoRow(bndFloat, true, 0, true, true);
					}
					else
					{
						if (iMouseY > hostClient.Top + dockClient.Height)
						{
							dock.AppendBand(bndFloat, true, true);
						}
						else
						{
							Point value = Point.Empty;
							value.X = iMouseX;
							value.Y = iMouseY;
							dock.InsertBandAtPoint(bndFloat, true, this.Host.PointToScreen(value), true, true);
						}
					}
					this.IsDragging = false;
					this.EndDragForm();
					return true;
				}
			}
			if (bndFloat.AllowDockBottom)
			{
				dock = this.GetDock(DockAreaTypes.Bottom);
				if (dock != null)
				{
					Rectangle hostClient = this.Host.ClientRectangle;
					Rectangle dockClient = dock.ClientRectangle;
					// With a host height of 400, a 22-pixel dock and a threshold of 8, Y from 370
					// to 408 matches. Below 400 the band goes into a new edge row; under 378 it is
					// appended; otherwise it is inserted at the point.
					if (iMouseY >= hostClient.Height - (dockClient.Height + dragThreshold) && iMouseY <= hostClient.Height + dragThreshold && iMouseX > dockClient.Left - dragThreshold && iMouseX < dockClient.Width + dragThreshold)
					{
						bndFloat.DockingAreaInternal = DockAreaTypes.Bottom;
						Point point = this.GetDockPoint(Control.MousePosition, dock);
						int dockingOffsetInternal = point.X - bndFloat.GrabBandOffset;
						bndFloat.DockingOffsetInternal = dockingOffsetInternal;
						if (this.dragForm.flj == bndFloat)
						{
							this.dragForm.Visible = false;
						}
						if (iMouseY > hostClient.Height)
						{
							// Below the client area the band is inserted at row 1 when
							// dock.Rows.FirstRowIsStatusbar is set, otherwise at row 0.
							int bIncreaseRow = 0;
							if (dock.Rows.FirstRowIsStatusbar)
							{
								bIncreaseRow = 1;
							}
							dock.InsertBandIntoRow(bndFloat, true, bIncreaseRow, true, true);
						}
						else
						{
							if (iMouseY < hostClient.Height - dockClient.Height)
							{
								dock.AppendBand(bndFloat, true, true);
							}
							else
							{
								Point value = Point.Empty;
								value.X = iMouseX;
								value.Y = iMouseY;
								dock.InsertBandAtPoint(bndFloat, true, this.Host.PointToScreen(value), false, true);
							}
						}
						this.IsDragging = false;
						this.EndDragForm();
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// The same scheme along X: the right zone is tested before the left one, and each spans
		/// the dock width plus DragThreshold on both sides. Y must lie within the client height
		/// plus the threshold.
		/// </summary>
		internal bool TryDockVertical(int iMouseX, int iMouseY, ref DockableBand bndFloat)
		{
			int dragThreshold = bndFloat.DragThreshold;
			if (bndFloat.AllowDockRight)
			{
				Dock dock = this.GetDock(DockAreaTypes.Right);
				if (dock != null)
				{
					Rectangle hostClient = this.Host.ClientRectangle;
					Rectangle dockClient = dock.ClientRectangle;
					if (iMouseX >= hostClient.Width - (dockClient.Width + dragThreshold) && iMouseX <= hostClient.Width + dragThreshold && iMouseY > hostClient.Top - dragThreshold && iMouseY < hostClient.Height + dragThreshold)
					{
						bndFloat.DockingAreaInternal = DockAreaTypes.Right;
						Point point = this.GetDockPoint(Control.MousePosition, dock);
						int dockingOffsetInternal = point.Y - bndFloat.GrabBandOffset;
						bndFloat.DockingOffsetInternal = dockingOffsetInternal;
						if (this.dragForm.flj == bndFloat)
						{
							this.dragForm.Visible = false;
						}
						if (iMouseX > hostClient.Width)
						{
							dock.InsertBandIntoRow(bndFloat, true, 0, true, true);
						}
						else
						{
							if (iMouseX < hostClient.Width - dockClient.Width)
							{
								dock.AppendBand(bndFloat, true, true);
							}
							else
							{
								Point value = Point.Empty;
								value.X = iMouseX;
								value.Y = iMouseY;
								dock.InsertBandAtPoint(bndFloat, true, this.Host.PointToScreen(value), false, true);
							}
						}
						this.IsDragging = false;
						this.EndDragForm();
						return true;
					}
				}
			}
			if (bndFloat.AllowDockLeft)
			{
				Dock dock = this.GetDock(DockAreaTypes.Left);
				if (dock != null)
				{
					Rectangle hostClient = this.Host.ClientRectangle;
					Rectangle dockClient = dock.ClientRectangle;
					if (iMouseX <= hostClient.Left + dockClient.Width + dragThreshold && iMouseX >= hostClient.Left - dragThreshold && iMouseY > hostClient.Top - dragThreshold && iMouseY < hostClient.Height + dragThreshold)
					{
						bndFloat.DockingAreaInternal = DockAreaTypes.Left;
						Point point = this.GetDockPoint(Control.MousePosition, dock);
						int dockingOffsetInternal = point.Y - bndFloat.GrabBandOffset;
						bndFloat.DockingOffsetInternal = dockingOffsetInternal;
						if (this.dragForm.flj == bndFloat)
						{
							this.dragForm.Visible = false;
						}
						if (iMouseX < 0)
						{
							dock.InsertBandIntoRow(bndFloat, true, 0, true, true);
						}
						else
						{
							if (iMouseX > hostClient.Left + dockClient.Width)
							{
								dock.AppendBand(bndFloat, true, true);
							}
							else
							{
								Point value = Point.Empty;
								value.X = iMouseX;
								value.Y = iMouseY;
								dock.InsertBandAtPoint(bndFloat, true, this.Host.PointToScreen(value), true, true);
							}
						}
						this.IsDragging = false;
						this.EndDragForm();
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Only records the flag in isCaptureActive; no mouse-capture call is made here.
		/// </summary>
		internal void SetCapture(bool bCapture)
		{
			this.isCaptureActive = bCapture;
		}

		/// <summary>
		/// Visible owned forms are tested from last added to first, against the current cursor
		/// position rather than pt. The docks are then tested against pt in host coordinates.
		/// Returns null when nothing matches.
		/// </summary>
		internal Control FindControlAt(Point pt)
		{
			int count = this.toolbarManager.OwnedPopupForms.Count;
			for (int i = count - 1; i >= 0; i--)
			{
				Form form = this.toolbarManager.OwnedPopupForms[i] as Form;
				if (form.Visible && form.Bounds.Contains(Control.MousePosition))
				{
					if (form is PopupForm)
					{
						return form;
					}
					if (form is FloatingWindow)
					{
						return form;
					}
				}
			}
			int dockCount = base.Count;
			for (int j = 0; j < dockCount; j++)
			{
				Dock dock = this[j];
				if (dock.Bounds.Contains(pt))
				{
					return dock;
				}
			}
			return null;
		}

		/// <summary>
		/// Visible popup and floating forms are checked first, newest first, after pt is converted
		/// into each band's location. Then docked, visible bands are tested, with their BandArea
		/// shifted by the dock's location. Floating bands are skipped in this second pass.
		/// </summary>
		internal Band FindBandAt(Point pt)
		{
			int count = this.toolbarManager.OwnedPopupForms.Count;
			for (int i = count - 1; i >= 0; i--)
			{
				Form form = this.toolbarManager.OwnedPopupForms[i] as Form;
				if (form.Visible)
				{
					if (form is PopupForm)
					{
						PopupForm popupForm = (PopupForm)form;
						PopupBand popupBand = popupForm.OwnerBand;
						Point popupPoint = this.GetPopupBandPoint(pt, popupBand);
						popupPoint = this.GetPopupBandLocation(popupPoint, popupBand);
						if (popupForm.Bounds.Contains(popupPoint))
						{
							return popupBand;
						}
					}
					else
					{
						if (form is FloatingWindow)
						{
							FloatingWindow floatingForm = (FloatingWindow)form;
							DockableBand dockableBand = floatingForm.flj;
							Point floatingPoint = this.GetDockedBandReverseOffset(pt, dockableBand);
							floatingPoint = this.GetDockedBandLocation(floatingPoint, dockableBand);
							if (floatingForm.Bounds.Contains(floatingPoint))
							{
								return dockableBand;
							}
						}
					}
				}
			}
			BandCollection bands = this.ToolbarManager.Bands;
			int bandCount = bands.Count;
			for (int j = 0; j < bandCount; j++)
			{
				Band band = bands[j];
				bool isDockable = band is DockableBand;
				if (isDockable && (band as DockableBand).DockingArea != DockAreaTypes.Floating && band.Visible)
				{
					Dock dock = this.GetDock((band as DockableBand).DockingArea);
					if (dock != null)
					{
						Rectangle bandArea = (band as DockableBand).BandArea;
						bandArea.X += dock.Location.X;
						bandArea.Y += dock.Location.Y;
						if (bandArea.Contains(pt))
						{
							return band;
						}
					}
				}
			}
			return null;
		}

		internal bool IsToolDragging
		{
			get
			{
				return this.isToolDragging;
			}
		}

		/// <summary>
		/// Returns any highlighted tool to Normal and clears it, then wraps the command for
		/// dragging and turns on the drop indicator.
		/// </summary>
		internal void BeginCommandDrag(Command cmd)
		{
			if (this.activeTool != null && this.activeTool.State != ToolState.Normal)
			{
				this.activeTool.State = ToolState.Normal;
			}
			this.activeTool = null;
			this.dropIndicatorVisible = true;
			this.dragObject = new TbmDragObject(cmd);
			this.isToolDragging = true;
		}

		internal void EnterMenuMode(Tool tool, DockableBand band)
		{
			this.EnterMenuModeCore(tool, band, true);
		}

		/// <summary>
		/// The menu state follows the arguments: a tool gives Dropdown, a band without a tool gives
		/// Docked, and neither gives ContextMenu. The message loop runs only when bCapture is true
		/// and isStartupComplete is still false.
		/// </summary>
		internal void EnterMenuModeCore(Tool tool, DockableBand band, bool bCapture)
		{
			this.InMenuMode = true;
			this.DropdownTool = tool;
			if (tool == null)
			{
				this.DockedBand = band;
				if (band == null)
				{
					this.menuState = ToolbarDisplayMode.ContextMenu;
				}
				else
				{
					this.menuState = ToolbarDisplayMode.Docked;
				}
			}
			else
			{
				this.DockedBand = (tool.ParentBand as DockableBand);
				this.menuState = ToolbarDisplayMode.Dropdown;
			}
			if (bCapture && !this.isStartupComplete)
			{
				this.RunMessageLoop();
			}
		}

		#region Initial Fields

		private bool isDragging = false;
		private bool dragPending = false;
		private bool isDraggingBand = false;
		private bool isDragArmed = false;
		private bool subToolArmed = false;
		private Point dragStartPoint = Point.Empty;
		/// <summary>
		/// Screen rectangles of the reversible drag frame; Rectangle.Empty means no frame is drawn.
		/// </summary>
		private Rectangle dragFrameRect;
		private Rectangle bandFrameRect;
		private bool dropIndicatorVisible = false;
		private bool customizeStarted = false;
		private bool customizeDragActive = false;
		private Point anchorPoint;
		private ToolbarDisplayMode menuState = ToolbarDisplayMode.None;
		internal int MenuVisibility = 0;
		internal bool isInitialized = false;
		/// <summary>
		/// Last known IsMdiChild value of the host form, compared by SyncMdiState.
		/// </summary>
		internal bool RedrawPending = false;
		private bool MergeChanged = false;
		private bool canCustomizeTool = false;
		private bool isToolDragging = false;
		private bool dragCommitted = false;
		internal bool isRefreshing = false;
		private long lastClickTicks = -1;
		private Point lastClickPoint = Point.Empty;
		private Cursor savedCursor = Cursors.Default;
		private Control hostControl;
		private UiToolbarManager toolbarManager;
		/// <summary>
		/// Band being dragged; it is cleared once handed to a floating window and reloaded by
		/// EndDragForm.
		/// </summary>
		private DockableBand draggedBand = null;
		private Band activeBand = null;
		private Band armedBand = null;
		private Tool activeTool;
		/// <summary>
		/// Floating window involved in the current drag; the docking and drag-end methods expect it
		/// to be set.
		/// </summary>
		private FloatingWindow dragForm;
		internal bool InMenuMode = false;
		private bool isKeyboardNavigating = false;
		private System.Windows.Forms.Timer hoverTimer = new System.Windows.Forms.Timer();
		private Tool hoverTargetTool = null;
		private Control hoverOwnerControl = null;
		private Rectangle hoverBounds = Rectangle.Empty;
		private System.Windows.Forms.Timer bandHoverTimer = new System.Windows.Forms.Timer();
		private Band hoverBand = null;
		private Rectangle bandHoverRect = Rectangle.Empty;
		private System.Windows.Forms.Timer openDelayTimer = new System.Windows.Forms.Timer();
		private Tool openDelayTool = null;
		private Rectangle openDelayRect = Rectangle.Empty;
		private System.Windows.Forms.Timer dropdownTimer = new System.Windows.Forms.Timer();
		private Tool dropdownTool = null;
		private DockableBand dropdownBand = null;
		private Rectangle popupDelayRect = Rectangle.Empty;
		private System.Windows.Forms.Timer fullMenuTimer = new System.Windows.Forms.Timer();
		private PopupMenu fullMenuPending = null;
		private System.Windows.Forms.Timer scrollTimer = new System.Windows.Forms.Timer();
		private PopupMenu scrollingMenu = null;
		private ShortcutKey pendingShortcut;
		private bool isScrollingUp = true;
		private Rectangle autoHideRect = Rectangle.Empty;
		private System.Windows.Forms.Timer autoRepeatTimer = new System.Windows.Forms.Timer();
		internal bool IsTrackingEnabled = true;
		internal bool SkipNextHitTest = false;
		private TbmDragObject dragObject;
		private bool imageEditing = false;
		internal bool isCaptureActive = false;
		private UiToolbarManager lastToolbarManager;
		private Tool autoRepeatTool;
		private bool HasVisibleToolWindow = false;
		internal System.Type dockHostType = null;
		internal System.Collections.ArrayList hiddenBandNames = new System.Collections.ArrayList();
		private IToolDragHandler currentDragTarget;
		private bool isBlocked = false;
		internal bool downArrowPressed = false;
		private Control lastHostControl;
		/// <summary>
		/// While false, EnterMenuModeCore runs the message loop when capture is requested.
		/// </summary>
		private bool isStartupComplete = false;
		#endregion
	}
}
