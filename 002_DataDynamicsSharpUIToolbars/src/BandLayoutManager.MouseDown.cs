/*
 * Converts mouse points into the coordinate spaces of the host, a dock, a popup form or a floating
 * window, finds the popup or floating form that shows a band, and routes each mouse press on a
 * band. ProcessBandMouseDown first drops a press that falls within the system double-click time
 * and distance of the previous one. It then takes one of four paths: customize or design mode,
 * menu mode, keyboard navigation, or plain use. Each path updates shared fields such as
 * activeTool, activeBand, DropdownTool, menuState, the drag flags and mouse capture, and the
 * method reports whether a repaint is needed. ReleaseActiveTool, HideOtherSubBands and
 * CaptureBandContainer are helpers for those paths: they reset a tool, close an open sibling
 * dropdown and capture the mouse on a band's container.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace DataDynamics.SharpUI.Toolbars
{
    internal partial class BandLayoutManager : System.Collections.CollectionBase
    {
        /// <summary>
        /// Maps a point in host client coordinates to coordinates relative to the popup form
        /// showing the band. For example, with the host origin at screen (100,50), the popup at
        /// (300,200) and pt (10,20), the result is (10-200, 20-150) = (-190,-130). A null band, or
        /// a band with no popup form, gives Point.Empty.
        /// </summary>
        internal Point GetPopupBandPoint(Point pt, PopupBand band)
        {
            Point result = Point.Empty;
            if (band == null)
                return result;

            // Screen position of the host's client-area origin, used to turn host-relative points
            // into screen points.
            Point origin = this.hostControl.PointToScreen(Point.Empty);

            PopupForm popupForm = this.FindPopupForm(band);
            if (popupForm != null)
            {
                // The incoming point is relative to the host's client area. Adding origin gives
                // the point on screen, and subtracting the popup form's location makes it
                // relative to that form. This is the reverse of GetDockPoint, which takes a
                // screen point.
                result.X = pt.X - (popupForm.Location.X - origin.X);
                result.Y = pt.Y - (popupForm.Location.Y - origin.Y);
            }
            return result;
        }

        /// <summary>
        /// Takes a screen point and makes it relative to the host's client area, then also relative
        /// to the dock when one is given. For example, pt (500,300), host origin (100,50) and a
        /// dock at (0,40) give (400,210). With a null dock the result is just the host client
        /// point.
        /// </summary>
        internal Point GetDockPoint(Point pt, Dock dock)
        {
            Point origin = this.hostControl.PointToScreen(Point.Empty);

            Point result = Point.Empty;
            if (dock == null)
            {
                result.X = pt.X - origin.X;
                result.Y = pt.Y - origin.Y;
                return result;
            }
            result.X = pt.X - origin.X - dock.Location.X;
            result.Y = pt.Y - origin.Y - dock.Location.Y;
            return result;
        }

        /// <summary>
        /// Picks the coordinate space from where the band currently lives. Docked bands go through
        /// GetDockPoint, so pt is taken as a screen point there. Floating bands are measured from
        /// their window. Any other DockingArea value, or a missing dock or window, leaves
        /// Point.Empty.
        /// </summary>
        internal Point GetDockableBandPoint(Point pt, DockableBand band)
        {
            Point result = Point.Empty;
            if (band == null)
                return result;

            switch (band.DockingArea)
            {
                case DockAreaTypes.Top:
                case DockAreaTypes.Right:
                case DockAreaTypes.Bottom:
                case DockAreaTypes.Left:
                    Dock dock = this.GetDock(band.DockingArea);
                    if (dock != null)
                    {
                        result = this.GetDockPoint(pt, dock);
                    }
                    break;
                // For example, a floating window at (400,300) with BandOffset (5,20) maps screen
                // point (450,350) to (45,30).
                case DockAreaTypes.Floating:
                    FloatingWindow floatingWindow = this.FindFloatingForm(band);
                    if (floatingWindow != null)
                    {
                        // A floating band's point is relative to the band's corner in its window.
                        result.X = pt.X - floatingWindow.Location.X - floatingWindow.BandOffset.X;
                        result.Y = pt.Y - floatingWindow.Location.Y - floatingWindow.BandOffset.Y;
                    }
                    break;
            }
            return result;
        }

        /// <summary>
        /// Unlike GetPopupBandPoint, this adds no host origin: pt is already a screen point, and
        /// only the popup form's location is subtracted. A popup at (300,200) maps (320,215) to
        /// (20,15).
        /// </summary>
        internal Point GetPopupPoint(Point pt, PopupBand band)
        {
            Point result = Point.Empty;
            if (band == null)
                return result;

            PopupForm popupForm = this.FindPopupForm(band);
            if (popupForm != null)
            {
                result.X = pt.X - popupForm.Location.X;
                result.Y = pt.Y - popupForm.Location.Y;
            }
            return result;
        }

        /// <summary>
        /// Looks for the focused control starting from the host's top-level control, or from the
        /// host itself when it has none. It returns that control if it holds focus, a form's
        /// ActiveControl as reported, or a direct child that is focused. Only one level of children
        /// is searched, so focus deeper inside a non-form container yields null, as does focus
        /// outside the tree.
        /// </summary>
        internal Control GetFocusedControl()
        {
            Control control = this.Host.TopLevelControl;
            if (control == null)
                control = this.Host;

            if (control.ContainsFocus)
            {
                if (control.Focused)
                    return control;
                if (control is Form)
                    return ((Form)control).ActiveControl;
                for (int count = control.Controls.Count, index = 0; index < count; index++)
                {
                    if (control.Controls[index].Focused)
                        return control.Controls[index];
                }
            }
            return null;
        }

        /// <summary>
        /// Linear search of the manager's owned forms for the popup whose OwnerBand equals the
        /// band. The first match wins, and null means the band is not currently shown in a popup.
        /// </summary>
        internal PopupForm FindPopupForm(Band band)
        {
            if (band == null)
                return null;

            // The same OwnedPopupForms list also holds floating windows, so the type test filters
            // them out here.
            foreach (Form form in this.toolbarManager.OwnedPopupForms)
            {
                PopupForm popupForm = form as PopupForm;
                if (popupForm != null && popupForm.OwnerBand != null && popupForm.OwnerBand.Equals(band))
                    return popupForm;
            }
            return null;
        }

        /// <summary>
        /// Mirrors FindPopupForm over the same owned-form list, but matches FloatingWindow
        /// instances instead.
        /// </summary>
        internal FloatingWindow FindFloatingForm(Band band)
        {
            if (band == null)
                return null;

            foreach (Form form in this.toolbarManager.OwnedPopupForms)
            {
                FloatingWindow floatingWindow = form as FloatingWindow;
                if (floatingWindow != null && floatingWindow.OwnerBand != null && floatingWindow.OwnerBand.Equals(band))
                    return floatingWindow;
            }
            return null;
        }

        /// <summary>
        /// Depth-first walk that adds a tool's sub-band and then the sub-bands of every tool inside
        /// it. For example, a tool A whose sub-band S1 holds tool B with sub-band S2 adds S1, then
        /// S2. A null tool or a tool without a sub-band adds nothing. bndSubBands must be non-null.
        /// </summary>
        internal void CollectSubBands(Tool tl, BandCollection bndSubBands)
        {
            if (tl == null || tl.SubBand == null)
                return;

            bndSubBands.Add(tl.SubBand);
            for (int count = tl.SubBand.Tools.Count, index = 0; index < count; index++)
            {
                this.CollectSubBands(tl.SubBand.Tools[index], bndSubBands);
            }
        }

        /// <summary>
        /// Handles a press on a band, or on empty area when band is null. ptParentCoord becomes the
        /// drag start, ptHitTest is the point given to band and tool hit tests, and ctrl is the
        /// control that got the press, whose capture is released before menus or dropdowns open.
        /// Returns true when the caller should repaint. Early returns skip the band and tool
        /// MouseDown events raised at the end.
        /// </summary>
        internal bool ProcessBandMouseDown(Band band, Point ptParentCoord, Control ctrl, Point ptHitTest, bool bLeftButton)
        {
            Point mousePosition = Control.MousePosition;
            // DateTime ticks are 100-nanosecond units, so the difference becomes a TimeSpan
            // directly. A lastClickTicks of -1 means there is no earlier press to compare with.
            long ticks = DateTime.Now.Ticks;
            if (this.lastClickTicks != -1L)
            {
                TimeSpan elapsed = new TimeSpan(ticks - this.lastClickTicks);
                // For example, with a 500 ms double-click time and a 4x4 double-click size, a
                // press 300 ms after the last one and 2 pixels away ends the click sequence and is
                // ignored. The stored tick and point are then left as they were.
                if (elapsed.TotalMilliseconds <= SystemInformation.DoubleClickTime
                    && Math.Abs(this.lastClickPoint.X - mousePosition.X) <= SystemInformation.DoubleClickSize.Width
                    && Math.Abs(this.lastClickPoint.Y - mousePosition.Y) <= SystemInformation.DoubleClickSize.Height)
                {
                    this.EndClickSequence();
                    return false;
                }
            }
            // Each accepted press becomes the reference for the next double-click test.
            this.lastClickTicks = ticks;
            this.lastClickPoint = mousePosition;

            bool customizing = false;
            // In design time or customize mode, a press counts as customizing unless it lands on
            // the popupMenu or popupToolbar while that popup is visible. Presses on those popups
            // are handled like normal use, so they can still be operated.
            if (this.IsDesignTime || this.IsCustomizing)
            {
                if (this.popupMenu == null || !this.popupMenu.Visible || band != this.popupMenu)
                    customizing = this.popupToolbar == null || !this.popupToolbar.Visible || band != this.popupToolbar;
            }

            this.customizeDragActive = !customizing && Control.ModifierKeys == Keys.Alt;
            bool needsRepaint = false;
            this.EndToolHover();

            // A non-left press on a dock or floating window outside any customization either
            // cancels a running drag or opens the bands context menu. A status bar skips the menu
            // and falls through to normal handling.
            if (!customizing && !this.customizeDragActive && !bLeftButton && ctrl != null && (ctrl is Dock || ctrl is FloatingWindow))
            {
                // The drag is torn down in full: the flag, the drag form, capture and the dock's
                // MouseDrag. The press then does nothing else.
                if (this.IsDragging)
                {
                    this.IsDragging = false;
                    if (this.dragForm != null)
                    {
                        this.dragForm.IsDragging = false;
                        this.dragForm = null;
                    }
                    ctrl.Capture = false;
                    if (ctrl is Dock)
                        ((Dock)ctrl).MouseDrag = false;
                    return false;
                }
                // Menu mode, keyboard navigation and the tool highlight are cleared before the
                // menu opens, so they don't stay active underneath it.
                if (this.InMenuMode)
                    this.ExitMenuMode();
                if (this.isKeyboardNavigating)
                    this.LeaveNavigation();
                if (this.activeTool != null)
                    this.activeTool.State = ToolState.Normal;
                if (!(band is Statusbar))
                {
                    if (ctrl.Capture)
                        ctrl.Capture = false;
                    this.ShowBandsMenu();
                    return true;
                }
            }

            // A press outside every band. In normal use it closes navigation, menu mode, the
            // full-menu timer and any open tool dropdown. In customize mode it records the drag
            // start and clears band and tool highlighting.
            if (band == null)
            {
                if (!customizing)
                {
                    if (this.isKeyboardNavigating)
                    {
                        this.LeaveNavigation();
                        needsRepaint = true;
                    }
                    if (this.InMenuMode)
                    {
                        this.ExitMenuMode();
                        if (this.fullMenuTimer.Enabled)
                            this.fullMenuTimer.Stop();
                    }
                    if (this.activeTool != null)
                    {
                        // A tool that holds input focus hands focus back before it is dropped as
                        // the active tool.
                        if (this.activeTool.HasInputFocusTool)
                            this.RestoreFocus();
                        if (this.activeTool.State != ToolState.Normal)
                        {
                            this.activeTool.State = ToolState.Normal;
                            if (this.activeTool.ToolSubBandDisplayed)
                                this.activeTool.HideDropdown();
                            needsRepaint = true;
                        }
                        // The active tool is cleared even when its state was already Normal.
                        this.activeTool = null;
                    }
                }
                else
                {
                    // Stored so a later move can measure a customize drag from this point.
                    this.dragStartPoint = ptParentCoord;
                    if (this.InMenuMode)
                        this.ExitMenuMode();
                    if (this.activeBand != null && this.activeBand.State != PaneContentKind.Normal)
                    {
                        needsRepaint = true;
                        this.activeBand.State = PaneContentKind.Normal;
                    }
                    if (this.activeTool != null && this.activeTool.State != ToolState.Normal)
                    {
                        this.activeTool.State = ToolState.Normal;
                        this.activeTool = null;
                        needsRepaint = true;
                    }
                    // In the designer, a non-left press on empty space opens the new-band menu at
                    // the cursor.
                    if (this.IsDesignTime && !bLeftButton)
                        this.ShowNewBandMenu(Control.MousePosition);
                }
                return needsRepaint;
            }

            Tool tool = null;
            this.customizeDragActive &= band.AllowQuickCustomize && band.AllowCustomize && this.toolbarManager.AllowCustomize || this.IsDesignTime;
            // The hit test reports which region of the band was hit and sets tool, through the ref
            // argument, to the tool under the point, or leaves it null.
            BandHitTestValues hitTest = band.HitTestInternal(ptHitTest, ref tool);
            this.EndBandHover();

            // While customizing, the band's own buttons are not acted on. Only the active band
            // changes, and the previous band is reset if it was highlighted.
            if (customizing)
            {
                if (this.activeBand != band && this.activeBand != null && this.activeBand.State != PaneContentKind.Normal)
                    this.activeBand.State = PaneContentKind.Normal;
                this.activeBand = band;
            }
            else
            {
                switch (hitTest)
                {
                    // The grab handle keeps the band's current state, unlike the default branch.
                    case BandHitTestValues.GrabHandle:
                        break;
                    case BandHitTestValues.MoreTools:
                        if (band.State == PaneContentKind.MoreToolsClosing)
                            return false;
                        if (band.State == PaneContentKind.MoreToolsDropped)
                        {
                            band.State = PaneContentKind.MoreToolsClosing;
                            return false;
                        }
                        band.State = PaneContentKind.MoreToolsPressed;
                        break;
                    // The expand-menu and MDI buttons only enter a pressed state and return. The
                    // band MouseDown event is not raised for them.
                    case BandHitTestValues.ExpandMenu:
                        band.State = PaneContentKind.ExpandMenuPressed;
                        return false;
                    case BandHitTestValues.MdiIcon:
                        if (ctrl.Capture)
                            ctrl.Capture = false;
                        // The cast requires the band to be a DockableBand whenever the hit test
                        // reports the MDI icon.
                        this.ShowSystemMenu((DockableBand)band);
                        return false;
                    case BandHitTestValues.MdiClose:
                        band.State = PaneContentKind.MdiClosePressed;
                        this.activeBand = band;
                        this.dropIndicatorVisible = true;
                        return false;
                    case BandHitTestValues.MdiMinimize:
                        band.State = PaneContentKind.MdiMinimizePressed;
                        this.activeBand = band;
                        this.dropIndicatorVisible = true;
                        return false;
                    case BandHitTestValues.MdiMaxRestore:
                        band.State = PaneContentKind.MdiMaxRestorePressed;
                        this.activeBand = band;
                        this.dropIndicatorVisible = true;
                        return false;
                    // Any other region, such as the band body or a tool, clears special pressed
                    // states.
                    default:
                        band.State = PaneContentKind.Normal;
                        break;
                }
            }

            // The drop indicator is shown only for left presses that hit a tool or that come while
            // the More Tools list is closing or dropped.
            this.dropIndicatorVisible = (tool != null || band.State == PaneContentKind.MoreToolsClosing || band.State == PaneContentKind.MoreToolsDropped) && bLeftButton;

            // Opens the toolbar-options list. The band MouseDown event is raised here because this
            // path returns before the common event code at the end. The band must be a
            // DockableBand for the cast.
            if (hitTest == BandHitTestValues.MoreTools && !customizing)
            {
                if (this.InMenuMode)
                    this.ExitMenuMode();
                this.ReleaseActiveTool();
                this.activeBand = band;
                band.RaiseMouseDown(Control.MouseButtons, 1, ptHitTest.X, ptHitTest.Y, 0);
                if (ctrl.Capture)
                    ctrl.Capture = false;
                band.State = PaneContentKind.MoreToolsDropped;
                this.ShowToolbarOptions(band.MoreToolsArea, (DockableBand)band);
                return false;
            }

            if (this.customizeDragActive)
            {
                this.ToolbarManager.CustomizeMode = true;
                customizing = true;
                this.customizeStarted = true;
            }

            if (customizing)
            {
                this.dragStartPoint = ptParentCoord;
                this.dragFrameRect = Rectangle.Empty;
                this.bandFrameRect = Rectangle.Empty;
                // Designer selection is skipped for the popupMenu band and needs a manager. Each
                // selection below is gated on this flag.
                bool selectInDesigner = this.IsDesignTime && band != this.popupMenu && this.toolbarManager != null;

                // Customizing with menus open. A tool press falls into one of four cases. A right
                // press without an Alt drag opens the tool's context menu. A press on the active
                // tool toggles its dropdown. A tool without a sub-band becomes the customize
                // target. A tool with a sub-band opens its dropdown.
                if (this.InMenuMode)
                {
                    if (tool != null)
                    {
                        if (!bLeftButton && !this.customizeDragActive)
                        {
                            if (this.IsDesignTime || band.AllowCustomize && this.toolbarManager.AllowCustomize)
                            {
                                if (selectInDesigner)
                                    this.ToolbarManager.SelectDesignComponent(tool);
                                if (this.activeTool == null)
                                    this.activeTool = tool;
                                // The Customize state marks which tool the context menu refers to.
                                if (this.activeTool.State != ToolState.Customize)
                                {
                                    this.activeTool.State = ToolState.Customize;
                                    needsRepaint = true;
                                }
                                if (ctrl.Capture)
                                    ctrl.Capture = false;
                                this.ShowToolMenu(Point.Empty);
                            }
                        }
                        else if (tool == this.activeTool)
                        {
                            if (selectInDesigner)
                                this.ToolbarManager.SelectDesignComponent(tool);
                            // Pressing the active tool again closes its open dropdown. If that
                            // tool owned the menu-mode dropdown, menu mode ends as well.
                            if (this.activeTool.ToolSubBandDisplayed)
                            {
                                this.activeTool.HideDropdown();
                                if (this.activeTool == this.DropdownTool)
                                    this.ExitMenuMode();
                            }
                            else if (tool.ToolHasSubBand)
                            {
                                if (ctrl.Capture)
                                    ctrl.Capture = false;
                                tool.ShowDropdownAnimated(false);
                            }
                            // Records whether customization is allowed for this tool, from the
                            // band and manager flags.
                            this.canCustomizeTool = band.AllowCustomize && this.toolbarManager.AllowCustomize;
                        }
                        else if (!tool.ToolHasSubBand)
                        {
                            if (selectInDesigner)
                                this.ToolbarManager.SelectDesignComponent(tool);
                            // A tool on a docked band ends menu mode entirely, while one inside a
                            // popup only closes another open sub-band of that popup.
                            if (tool.ParentBand is DockableBand)
                            {
                                this.ExitMenuMode();
                            }
                            else if (this.HideOtherSubBands(tool))
                            {
                                needsRepaint = true;
                            }
                            if (this.ReleaseActiveTool())
                                needsRepaint = true;
                            this.activeTool = tool;
                            if (this.IsDesignTime || band.AllowCustomize && this.toolbarManager.AllowCustomize)
                            {
                                this.activeTool.State = ToolState.Customize;
                                needsRepaint = true;
                            }
                        }
                        else
                        {
                            if (selectInDesigner)
                                this.ToolbarManager.SelectDesignComponent(tool);
                            // Inside a popup, a press closes an open sibling sub-band and resets
                            // the old active tool unless its sub-band is showing. When
                            // customization is allowed, it then toggles the pressed tool's
                            // sub-band.
                            if (tool.ParentBand is PopupBand)
                            {
                                if (this.HideOtherSubBands(tool))
                                    needsRepaint = true;
                                if (this.activeTool != null && !this.activeTool.ToolSubBandDisplayed)
                                {
                                    this.activeTool.State = ToolState.Normal;
                                    needsRepaint = true;
                                }
                                this.activeTool = tool;
                                if (this.IsDesignTime || band.AllowCustomize && this.toolbarManager.AllowCustomize)
                                {
                                    if (this.activeTool.ToolHasSubBand)
                                    {
                                        if (this.activeTool.ToolSubBandDisplayed)
                                        {
                                            this.activeTool.HideDropdown();
                                        }
                                        else
                                        {
                                            if (ctrl.Capture)
                                                ctrl.Capture = false;
                                            this.activeTool.ShowDropdownAnimated(true);
                                        }
                                    }
                                    this.activeTool.State = ToolState.Customize;
                                    needsRepaint = true;
                                }
                            }
                            else if (this.DropdownTool == tool)
                            {
                                this.DropdownTool.HideDropdown();
                                this.DropdownTool = null;
                                this.activeTool = tool;
                                this.activeTool.State = ToolState.Customize;
                                needsRepaint = true;
                            }
                            else
                            {
                                // A different top-level tool with a sub-band. The current dropdown
                                // closes, and when customization is allowed this tool becomes the
                                // new DropdownTool with its full menu shown.
                                if (this.DropdownTool != null)
                                {
                                    this.DropdownTool.HideDropdown();
                                    this.DropdownTool.State = ToolState.Normal;
                                    needsRepaint = true;
                                }
                                if (this.IsDesignTime || band.AllowCustomize && this.toolbarManager.AllowCustomize)
                                {
                                    this.DropdownTool = tool;
                                    this.DockedBand = tool.ParentBand as DockableBand;
                                    if (this.activeTool != null)
                                        this.activeTool.State = ToolState.Normal;
                                    this.activeTool = tool;
                                    this.activeTool.State = ToolState.Customize;
                                    if (this.activeTool.SubBand is PopupMenu)
                                        ((PopupMenu)this.activeTool.SubBand).FullMenu = true;
                                    if (ctrl.Capture)
                                        ctrl.Capture = false;
                                    this.activeTool.ShowDropdownAnimated(true);
                                    // If menu mode is already on, only its state is updated,
                                    // rather than entering it again.
                                    if (this.InMenuMode)
                                        this.menuState = ToolbarDisplayMode.MenuOpen;
                                    else
                                        this.EnterMenuMode(this.activeTool, null);
                                    needsRepaint = true;
                                }
                            }
                        }

                        // Whatever the case above, the active tool is kept only in design time or
                        // for left presses where customization is allowed. A right press outside
                        // design time ends with no active tool, even after the tool menu was
                        // shown.
                        if (this.IsDesignTime || band.AllowCustomize && this.toolbarManager.AllowCustomize && bLeftButton)
                            this.activeTool = tool;
                        else
                            this.activeTool = null;
                    }
                    else
                    {
                        // Press on a band's background while in menu mode. Docked bands close the
                        // menu, and the band becomes active.
                        if (band is DockableBand)
                            this.ExitMenuMode();
                        if (this.ReleaseActiveTool())
                            needsRepaint = true;
                        this.activeTool = null;
                        this.activeBand = band;
                        this.activeBand.State = PaneContentKind.Normal;
                        // In the designer the band is selected, and a right press opens the menu
                        // for adding a new tool.
                        if (this.IsDesignTime)
                        {
                            this.activeBand.State = PaneContentKind.DesignSelected;
                            if (selectInDesigner)
                                this.ToolbarManager.SelectDesignComponent(this.activeBand);
                            needsRepaint = true;
                            if (!bLeftButton)
                            {
                                if (ctrl.Capture)
                                    ctrl.Capture = false;
                                this.ShowNewToolMenu(Point.Empty);
                            }
                        }
                    }
                }
                else
                {
                    // Customizing with no menu open. The pressed band becomes active, and any
                    // previous tool is released along with its open dropdown and menu mode.
                    this.activeBand = band;
                    this.activeBand.State = PaneContentKind.Normal;
                    if (this.activeTool != null)
                    {
                        if (this.activeTool.ToolSubBandDisplayed)
                        {
                            this.activeTool.HideDropdown();
                            this.ExitMenuMode();
                        }
                        this.ReleaseActiveTool();
                        this.activeTool = null;
                        needsRepaint = true;
                    }

                    if (tool != null)
                    {
                        // Only customizable tools can be picked up. A right press opens the tool
                        // menu. A left press on a tool with a sub-band toggles the dropdown and
                        // enters menu mode for the tool's docked band.
                        if (this.IsDesignTime || band.AllowCustomize && this.toolbarManager.AllowCustomize)
                        {
                            this.activeTool = tool;
                            if (selectInDesigner)
                                this.ToolbarManager.SelectDesignComponent(tool);
                            if (this.activeTool.State != ToolState.Customize)
                            {
                                this.activeTool.State = ToolState.Customize;
                                needsRepaint = true;
                            }
                            if (!bLeftButton && !this.customizeDragActive)
                            {
                                if (ctrl.Capture)
                                    ctrl.Capture = false;
                                // The manager's active tool is set before the menu opens so the
                                // menu acts on this tool.
                                this.toolbarManager.ActiveToolInternal = this.activeTool;
                                this.ShowToolMenu(Point.Empty);
                            }
                            else if (this.activeTool.ToolHasSubBand && !this.customizeDragActive)
                            {
                                if (this.activeTool.ToolSubBandDisplayed)
                                {
                                    this.activeTool.HideDropdown();
                                    if (this.activeTool == this.DropdownTool)
                                        this.ExitMenuMode();
                                }
                                else
                                {
                                    this.activeTool.ShowDropdownAnimated(true);
                                    if (!this.InMenuMode)
                                    {
                                        if (ctrl.Capture)
                                            ctrl.Capture = false;
                                        this.EnterMenuModeCore(this.activeTool, this.activeTool.ParentBand as DockableBand, false);
                                    }
                                    else
                                    {
                                        this.menuState = ToolbarDisplayMode.MenuOpen;
                                    }
                                }
                            }
                            // The previous cursor is kept in savedCursor while the tool-drag
                            // cursor is shown.
                            this.savedCursor = Cursor.Current;
                            Cursor.Current = Dock.ToolDragCursor;
                            needsRepaint = true;
                        }
                        else
                        {
                            // A tool that can't be customized gets neither a drop indicator nor
                            // active status.
                            this.dropIndicatorVisible = false;
                            this.activeTool = null;
                        }
                    }
                    else
                    {
                        if (selectInDesigner)
                            this.ToolbarManager.SelectDesignComponent(this.activeBand);
                        if (this.IsDesignTime)
                        {
                            this.activeBand.State = PaneContentKind.DesignSelected;
                            needsRepaint = true;
                            if (!bLeftButton)
                            {
                                if (ctrl.Capture)
                                    ctrl.Capture = false;
                                this.ShowNewToolMenu(Point.Empty);
                            }
                        }
                        // A background press on an unlocked docked band arms a band drag. The cast
                        // assumes a band under a Dock is a DockableBand.
                        if (hitTest != BandHitTestValues.MoreTools && ctrl is Dock && !((DockableBand)band).Locked)
                        {
                            this.isDraggingBand = true;
                            this.isDragArmed = true;
                            Dock dock = (Dock)ctrl;
                            dock.DraggingBand = band as DockableBand;
                        }
                    }
                }
            }
            else if (this.InMenuMode)
            {
                // Inside a popup, pressing a tool makes it the sunken active tool. Pressing its
                // sub-band area while enabled and closed opens that sub-band.
                if (band is PopupBand)
                {
                    if (tool != null)
                    {
                        if (this.activeTool != tool)
                        {
                            if (this.ReleaseActiveTool())
                                needsRepaint = true;
                            this.activeTool = tool;
                            this.activeTool.State = ToolState.Sunken;
                            needsRepaint = true;
                        }
                        if (tool.InvokeHitTest(ptHitTest) == ToolHitTestValues.SubBandArea
                            && this.activeTool.Enabled && !this.activeTool.ToolSubBandDisplayed)
                        {
                            this.activeTool.State = ToolState.SubBandDisplayed;
                            // With adaptive menus, the sub-band first opens in its short form, and
                            // ScheduleFullMenu is asked to bring up the full form later.
                            if (this.ToolbarManager.AdaptiveMenus && this.activeTool.SubBand is PopupMenu)
                            {
                                PopupMenu menu = (PopupMenu)this.activeTool.SubBand;
                                menu.FullMenu = false;
                                if (!menu.FullMenu)
                                    this.ScheduleFullMenu(menu);
                            }
                            if (ctrl.Capture)
                                ctrl.Capture = false;
                            this.activeTool.ShowDropdownAnimated(true);
                            // Checked again after the dropdown call, because showing the dropdown
                            // may change the active tool or whether its sub-band is displayed.
                            if (this.activeTool != null && this.activeTool.ToolSubBandDisplayed)
                            {
                                if (!this.InMenuMode)
                                {
                                    this.EnterMenuMode(this.activeTool, null);
                                }
                                else
                                {
                                    this.activeBand = this.activeTool.SubBand;
                                    this.menuState = ToolbarDisplayMode.MenuOpen;
                                }
                            }
                        }
                        needsRepaint = true;
                    }
                    else if (hitTest == BandHitTestValues.GrabHandle)
                    {
                        this.anchorPoint = ptHitTest;
                    }
                    else if (this.isKeyboardNavigating)
                    {
                        this.LeaveNavigation();
                        needsRepaint = true;
                    }
                }
                else if (this.DropdownTool == null || this.DropdownTool != tool)
                {
                    this.ExitMenuMode();
                    if (this.fullMenuTimer.Enabled)
                        this.fullMenuTimer.Stop();
                    if (this.ReleaseActiveTool())
                        needsRepaint = true;
                    this.activeTool = tool;
                    this.activeBand = band;
                    if (tool != null)
                    {
                        switch (tool.InvokeHitTest(ptHitTest))
                        {
                            case ToolHitTestValues.SubBandArea:
                                if (this.activeTool.Enabled)
                                {
                                    // A pending delayed open is cancelled so it doesn't open a
                                    // second dropdown after this one.
                                    if (this.openDelayTimer.Enabled)
                                        this.CancelToolOpen();
                                    this.activeTool.State = ToolState.SubBandDisplayed;
                                    if (this.ToolbarManager.AdaptiveMenus && this.activeTool.SubBand is PopupMenu)
                                    {
                                        PopupMenu menu = (PopupMenu)this.activeTool.SubBand;
                                        menu.FullMenu = false;
                                        this.ScheduleFullMenu(menu);
                                    }
                                    if (ctrl.Capture)
                                        ctrl.Capture = false;
                                    this.activeTool.ShowDropdownAnimated(true);
                                    if (!this.InMenuMode)
                                        this.EnterMenuMode(this.activeTool, null);
                                    else
                                        this.menuState = ToolbarDisplayMode.MenuOpen;
                                    // The sub-band becomes the active band so further input goes
                                    // to the opened menu.
                                    if (this.activeTool != null)
                                        this.activeBand = this.activeTool.SubBand;
                                }
                                break;
                            case ToolHitTestValues.Normal:
                                // Pressing the tool body closes its dropdown if open. Otherwise it
                                // captures the mouse on the tool's container so the release
                                // arrives there.
                                if (this.activeTool.ToolSubBandDisplayed)
                                    this.activeTool.HideDropdown();
                                else
                                    this.CaptureBandContainer(this.activeTool.ParentBand);
                                if (this.activeTool.State != ToolState.Sunken)
                                    this.activeTool.State = ToolState.Sunken;
                                this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                break;
                        }
                        tool.InvokeToolDown();
                        needsRepaint = true;
                    }
                }
                else
                {
                    this.subToolArmed = true;
                }
            }
            else if (this.isKeyboardNavigating)
            {
                this.LeaveNavigation();
                this.activeBand = band;
                if (this.ReleaseActiveTool())
                    needsRepaint = true;
                this.activeTool = tool;
                if (tool != null)
                {
                    switch (tool.InvokeHitTest(ptHitTest))
                    {
                        case ToolHitTestValues.SubBandArea:
                            if (this.activeTool.Enabled)
                            {
                                this.activeTool.State = ToolState.SubBandDisplayed;
                                if (this.ToolbarManager.AdaptiveMenus && this.activeTool.SubBand is PopupMenu)
                                {
                                    PopupMenu menu = (PopupMenu)this.activeTool.SubBand;
                                    menu.FullMenu = false;
                                    this.ScheduleFullMenu(menu);
                                }
                                if (ctrl.Capture)
                                    ctrl.Capture = false;
                                this.activeTool.ShowDropdownAnimated(true);
                                if (!this.InMenuMode)
                                    this.EnterMenuMode(this.activeTool, null);
                                else
                                    this.menuState = ToolbarDisplayMode.MenuOpen;
                                if (this.activeTool != null)
                                    this.activeBand = this.activeTool.SubBand;
                            }
                            break;
                        case ToolHitTestValues.Normal:
                            if (this.activeTool.ToolSubBandDisplayed)
                                this.activeTool.HideDropdown();
                            else
                                this.CaptureBandContainer(this.activeTool.ParentBand);
                            this.activeTool.State = ToolState.Sunken;
                            break;
                    }
                    tool.InvokeToolDown();
                    needsRepaint = true;
                }
            }
            else
            {
                this.activeBand = band;
                if (this.activeTool != null)
                {
                    if (this.ReleaseActiveTool())
                        needsRepaint = true;
                    this.activeTool = null;
                }

                if (tool != null)
                {
                    this.activeTool = tool;
                    // Only left presses run the tool hit test. A right press still makes the tool
                    // active and raises its tool-down and MouseDown events.
                    if (bLeftButton)
                    {
                        switch (tool.InvokeHitTest(ptHitTest))
                        {
                            case ToolHitTestValues.SubBandArea:
                                // The sub-band opens only if both tool and band are enabled. A
                                // second press on an already open sub-band closes it instead.
                                if (this.activeTool.Enabled && band.Enabled)
                                {
                                    if (!this.activeTool.ToolSubBandDisplayed)
                                    {
                                        this.activeTool.State = ToolState.SubBandDisplayed;
                                        if (this.ToolbarManager.AdaptiveMenus && this.activeTool.SubBand is PopupMenu)
                                        {
                                            PopupMenu menu = (PopupMenu)this.activeTool.SubBand;
                                            menu.FullMenu = false;
                                            if (!menu.FullMenu)
                                                this.ScheduleFullMenu(menu);
                                        }
                                        if (ctrl.Capture)
                                            ctrl.Capture = false;
                                        this.activeTool.ShowDropdownAnimated(true);
                                        if (this.activeTool != null && this.activeTool.ToolSubBandDisplayed)
                                        {
                                            if (!this.InMenuMode)
                                            {
                                                this.EnterMenuMode(this.activeTool, null);
                                            }
                                            else
                                            {
                                                this.activeBand = this.activeTool.SubBand;
                                                this.menuState = ToolbarDisplayMode.MenuOpen;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        this.activeTool.State = ToolState.Raised;
                                        // A PopupButtonTool keeps its dropdown open on a second
                                        // press and only turns Raised.
                                        if (!(this.activeTool is PopupButtonTool))
                                        {
                                            this.activeTool.HideDropdown();
                                            this.activeBand = band;
                                            if (this.DropdownTool != null && this.DropdownTool == this.activeTool)
                                            {
                                                this.ExitMenuMode();
                                                if (this.fullMenuTimer.Enabled)
                                                    this.fullMenuTimer.Stop();
                                            }
                                        }
                                    }
                                }
                                break;
                            case ToolHitTestValues.Normal:
                                if (this.activeTool.ToolSubBandDisplayed)
                                    this.activeTool.HideDropdown();
                                this.activeTool.State = ToolState.Sunken;
                                // Commands with an AutoRepeatTime above zero fire one click at
                                // once and then keep repeating through BeginAutoRepeat. Other
                                // tools only announce focus.
                                if (this.activeTool.Enabled && this.activeTool.Command != null && this.activeTool.Command.AutoRepeatTime > 0)
                                {
                                    this.activeTool.InvokeGenerateClick();
                                    this.BeginAutoRepeat(this.activeTool);
                                }
                                else
                                {
                                    this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                }
                                break;
                        }
                    }
                    tool.InvokeToolDown();
                    needsRepaint = true;
                }
                else if (hitTest != BandHitTestValues.MoreTools)
                {
                    if (ctrl is Dock)
                    {
                        if (!((DockableBand)band).Locked)
                        {
                            Dock dock = (Dock)ctrl;
                            dock.DraggingBand = band as DockableBand;
                            this.isDraggingBand = true;
                            this.isDragArmed = true;
                            Cursor.Current = Cursors.SizeAll;
                        }
                    }
                    else if (ctrl == this.Host && hitTest == BandHitTestValues.GrabHandle)
                    {
                        this.anchorPoint = ptHitTest;
                        Cursor.Current = Cursors.SizeAll;
                    }
                }
            }

            // The tool's button mask adds the button the caller reported to the current buttons.
            // The band event uses Control.MouseButtons unchanged, and both pass a click count of
            // 1.
            MouseButtons buttons = Control.MouseButtons;
            if (bLeftButton)
                buttons |= MouseButtons.Left;
            else
                buttons |= MouseButtons.Right;

            band.RaiseMouseDown(Control.MouseButtons, 1, ptHitTest.X, ptHitTest.Y, 0);
            if (this.activeTool != null)
            {
                this.toolbarManager.ActiveToolInternal = this.activeTool;
                // Tool coordinates are relative to the tool's location. For example, ptHitTest
                // (120,8) on a tool at (100,2) gives (20,6).
                this.activeTool.InvokeMouseDown(buttons, 1, ptHitTest.X - this.activeTool.Location.X, ptHitTest.Y - this.activeTool.Location.Y, 0);
            }
            return needsRepaint;
        }

        /// <summary>
        /// Resets the active tool to Normal and returns true only if that changed its state,
        /// meaning a repaint is needed. Focus is restored for input-focus tools even when no state
        /// changes. The caller is left to clear activeTool.
        /// </summary>
        private bool ReleaseActiveTool()
        {
            if (this.activeTool == null)
                return false;
            if (this.activeTool.HasInputFocusTool)
                this.RestoreFocus();
            if (this.activeTool.State == ToolState.Normal)
                return false;
            this.activeTool.State = ToolState.Normal;
            return true;
        }

        /// <summary>
        /// Closes the first sibling in the tool's band whose sub-band is showing, stops there, and
        /// makes that band active with focus. Returns false when no other sibling has an open
        /// sub-band. tool.ParentBand must be non-null.
        /// </summary>
        private bool HideOtherSubBands(Tool tool)
        {
            for (int count = tool.ParentBand.Tools.Count, index = 0; index < count; index++)
            {
                Tool sibling = tool.ParentBand.Tools[index];
                if (sibling.ToolSubBandDisplayed && sibling != tool)
                {
                    sibling.HideDropdown();
                    sibling.State = ToolState.Normal;
                    tool.ParentBand.hasFocus = true;
                    this.activeBand = tool.ParentBand;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Sets mouse capture on the container of a docked or floating band so later mouse events
        /// reach it even outside its bounds. Bands that aren't DockableBand are ignored.
        /// </summary>
        private void CaptureBandContainer(Band parentBand)
        {
            if (!(parentBand is DockableBand))
                return;

            Dock dock = this.GetDock(((DockableBand)parentBand).DockingArea);
            if (dock != null)
            {
                dock.Capture = true;
            }
            else
            {
                // Used when GetDock finds no dock for the band's docking area, as when the band
                // sits in a floating window.
                FloatingWindow floatingWindow = this.FindFloatingForm(parentBand);
                if (floatingWindow != null)
                    floatingWindow.Capture = true;
            }
        }
    }
}
