/*
 * Decides whether a key press reaching the toolbar layer is consumed, returning true to swallow it
 * and false to let the window handle it. It first reads the modifier state. It then checks that
 * focus lies in the host's form or in a floating window, and that no modal form or unfocused
 * control is active. After that, isKeyboardNavigating picks one of two paths: outside navigation
 * it runs shortcuts, Escape cleanup, entry into navigation, tool-window paging, Alt/F10 and
 * accelerators; inside navigation it moves activeTool and activeBand between tools, opens and
 * closes sub bands and clicks tools on Enter. The fields activeBand, activeTool, DropdownTool and
 * menuState carry the position between calls.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Toolbars
{
    internal partial class BandLayoutManager : CollectionBase
    {
        /// <summary>
        /// Returns keyHandled. useKey is tracked separately and only decides, at the end, whether
        /// the active band is refreshed or the docks are invalidated. iKeyCode is compared against
        /// Keys values cast to int.
        /// </summary>
        internal bool ProcessToolKey(int iKeyCode, bool altKey)
        {
            // popupDisplayed is true only outside image editing, in design time or while
            // customizing, when the popup menu is not the visible active band and the popup
            // toolbar is either hidden or not the active band. Example: design time, popupMenu
            // null and popupToolbar hidden gives true; at run time outside customizing it is
            // false. When true, Escape only exits menu mode and navigation keys are swallowed.
            bool popupDisplayed;
            if (!this.imageEditing && (this.IsDesignTime || this.IsCustomizing) &&
                (this.popupMenu == null || !this.popupMenu.Visible || this.activeBand != this.popupMenu))
            {
                // Reached only when the outer test passes; a visible popup toolbar that is itself
                // the active band clears the flag.
                if (this.popupToolbar != null && this.popupToolbar.Visible)
                    popupDisplayed = this.activeBand != this.popupToolbar;
                else
                    popupDisplayed = true;
            }
            else
                popupDisplayed = false;
            // useKey requests a repaint at the end, and keyHandled is what the caller receives.
            // They are set independently, so a key can be reported handled without any repaint, as
            // Alt and F10 are outside navigation.
            bool useKey = false;
            bool modalDisplayed = false;
            bool ctrlKeyDown = (0 != (Control.ModifierKeys & Keys.Control));
            // Alt comes from the caller's argument, while Ctrl and Shift are sampled from the live
            // Control.ModifierKeys state.
            bool altKeyDown = altKey;
            bool shiftKeyDown = (0 != (Control.ModifierKeys & Keys.Shift));
            bool keyHandled = false;
            Form parentForm = null;
            // The form is the host itself when the host is a Form, otherwise the form that
            // contains it. If neither exists, the focus and modal checks are skipped and
            // modalDisplayed stays false.
            if (this.Host is Form)
                parentForm = this.Host as Form;
            if (parentForm == null)
                parentForm = this.Host.FindForm();
            if (parentForm != null)
            {
                // Keys are left alone when neither the host's form nor one of the manager's
                // floating windows has focus or contains it.
                bool floatingFocused = false;
                // Accumulated with |= over every owned popup form, so any one FloatingWindow that
                // contains focus is enough; other form types are ignored.
                foreach (Form form in this.toolbarManager.OwnedPopupForms)
                    floatingFocused |= form is FloatingWindow && form.ContainsFocus;
                if (!parentForm.Focused && !parentForm.ContainsFocus && !floatingFocused)
                    return false; // Not our problem.
                // An active control that is not a Dock, Pane or Form and that has no focus counts
                // as a modal state (not on Mono, where it can lag behind the focus). The
                // owned-form scan below is then skipped.
                if (parentForm.ActiveControl != null && !User32.onMono && !(parentForm.ActiveControl is Dock) && !(parentForm.ActiveControl is Pane) &&
                    !(parentForm.ActiveControl is Form) && !parentForm.ActiveControl.Focused && !parentForm.ActiveControl.ContainsFocus)
                    modalDisplayed = true;
                else
                {
                    // Any visible modal owned form marks the state modal; the loop keeps going
                    // after a match, which does not change the result.
                    foreach (Form formIter in parentForm.OwnedForms)
                    {
                        if (formIter.Visible && formIter.Modal)
                            modalDisplayed = true;
                    }
                }
            }
            // CapsLock, NumLock and Insert refresh every band's static tools before any other
            // handling. This switch sets neither flag, so these keys then continue through the
            // branches below like any other key.
            switch (iKeyCode)
            {
                case (int)Keys.CapsLock:
                case (int)Keys.NumLock:
                case (int)Keys.Insert:
                    {
                        int cBands;
                        int iBand;
                        // Count is read once before the loop, and bands are walked by index from 0
                        // to Count - 1.
                        for (cBands = this.toolbarManager.Bands.Count, iBand = 0; iBand < cBands; ++iBand)
                            this.toolbarManager.Bands[iBand].UpdateStaticTools();
                        break;
                    }
            }
            // When isKeyboardNavigating is false, keys go through shortcut, Escape, Alt and F10
            // handling. Otherwise the tool-by-tool navigation branch below runs.
            if (!this.isKeyboardNavigating)
            {
                // Shortcuts are tried only in Normal mode, and before the modal check below. A
                // match marks the key handled and skips the rest of this branch.
                if (this.toolbarManager.CurrentMode == CurrentModeTypes.Normal && this.ProcessShortcutKey(iKeyCode, ctrlKeyDown, shiftKeyDown, altKeyDown))
                {
                    useKey = true;
                    keyHandled = true;
                }
                else if (!altKeyDown || iKeyCode == (int)Keys.Menu || iKeyCode == (int)Keys.F10)
                {
                    // Returning false here leaves every field untouched, so the key goes on to the
                    // modal form.
                    if (modalDisplayed)
                        return false;
                    switch (iKeyCode)
                    {
                        // Escape is tried in a fixed order. First What's This help is left, then a
                        // displayed popup is closed, and then whatever the active band, active
                        // tool, menu, drag or pending drag shows is undone. Earlier tests win, so
                        // a drag is only cancelled when there is no active band.
                        case (int)Keys.Escape:
                            {
                                // Leaving What's This help consumes the key without setting
                                // useKey, so nothing is repainted.
                                if (this.toolbarManager.CurrentMode == CurrentModeTypes.WhatsThisHelp)
                                {
                                    this.toolbarManager.CurrentMode = CurrentModeTypes.Normal;
                                    return true; // Escape eaten, no beep.
                                }
                                // Returns true without setting useKey, so no refresh or
                                // invalidation follows for this case.
                                if (popupDisplayed)
                                {
                                    this.ExitMenuMode();
                                    return true;
                                }
                                // The drop indicator is cleared for every Escape that gets this
                                // far, whichever branch follows.
                                this.dropIndicatorVisible = false;
                                if (this.activeBand != null)
                                {
                                    // A sunken band goes back to raised and navigation restarts on
                                    // it. Menu mode is left first when it is active.
                                    if (this.activeBand.State == PaneContentKind.Sunken)
                                    {
                                        if (this.InMenuMode)
                                            this.ExitMenuMode();
                                        this.activeBand.State = PaneContentKind.Raised;
                                        this.EnterNavigation(this.activeBand);
                                        useKey = true;
                                        keyHandled = true;
                                    }
                                    else if (this.activeTool != null && this.activeTool.State == ToolState.SubBandDisplayed)
                                    {
                                        this.activeTool.HideDropdown();
                                        this.EnterNavigation(this.activeBand);
                                        useKey = true;
                                        keyHandled = true;
                                        this.activeTool.State = ToolState.Raised;
                                    }
                                    else if (this.activeTool != null && this.activeTool.State == ToolState.Customize)
                                        this.ExitMenuMode();
                                    else if (this.activeTool != null && this.activeTool.State == ToolState.Sunken)
                                        this.activeTool.State = ToolState.Raised;
                                    else if (this.activeTool != null && this.activeTool.State == ToolState.SunkenAway)
                                        this.activeTool.State = ToolState.Normal;
                                    else if (this.InMenuMode)
                                    {
                                        // In menu mode Escape steps out one level. For a band
                                        // opened by a tool, that tool's dropdown is hidden and
                                        // navigation moves to the tool's parent band, which is
                                        // read before HideDropdown runs.
                                        if (this.activeBand.OwnerTool != null)
                                        {
                                            Band parentBand = this.activeBand.OwnerTool.ParentBand;
                                            this.activeBand.OwnerTool.HideDropdown();
                                            this.EnterNavigation(parentBand);
                                        }
                                        else if (this.menuState == ToolbarDisplayMode.Docked)
                                        {
                                            // Docked menus return to DockedBand. It is assigned
                                            // before ExitMenuMode, so the raised state and the
                                            // navigation that follow apply to the docked band.
                                            this.activeBand = this.DockedBand;
                                            this.ExitMenuMode();
                                            this.activeBand.State = PaneContentKind.Raised;
                                            this.EnterNavigation(this.activeBand);
                                            useKey = true;
                                            keyHandled = true;
                                        }
                                        else if (this.menuState == ToolbarDisplayMode.ContextMenu)
                                        {
                                            // A context menu is dismissed and activeBand is
                                            // cleared. keyHandled is set but useKey is not, so
                                            // nothing is refreshed.
                                            this.ExitMenuMode();
                                            this.activeBand = null;
                                            keyHandled = true;
                                        }
                                        else
                                        {
                                            // Other menu states leave menu mode and re-enter
                                            // navigation on the same band, with neither flag set.
                                            this.ExitMenuMode();
                                            this.EnterNavigation(this.activeBand);
                                        }
                                    }
                                }
                                else if (this.IsDragging)
                                {
                                    // Dragging is cancelled both on the manager and on the drag
                                    // form, and the form reference is dropped.
                                    this.IsDragging = false;
                                    if (this.dragForm != null)
                                    {
                                        this.dragForm.IsDragging = false;
                                        this.dragForm = null;
                                    }
                                    keyHandled = true; // Escape eaten, no beep.
                                }
                                else if (this.dragPending)
                                {
                                    // A pending drag is cancelled and keyHandled is returned at
                                    // once. It is still false here, because no earlier branch of
                                    // this Escape set it, so the caller also sees the key and no
                                    // repaint runs.
                                    this.dragPending = false;
                                    if (this.dragForm != null)
                                    {
                                        this.dragForm.IsDragPending = false;
                                        this.dragForm = null;
                                    }
                                    return keyHandled;
                                }
                                // Paths that set neither flag end up returning false without a
                                // repaint. These are the Customize, Sunken and SunkenAway tool
                                // cases and the menu-mode owner-tool and fallback branches.
                                break;
                            }
                        case (int)Keys.Tab:
                        case (int)Keys.Left:
                        case (int)Keys.Up:
                        case (int)Keys.Right:
                        case (int)Keys.Down:
                            {
                                // Tab and the arrows are swallowed while a popup is displayed,
                                // with no state change.
                                if (popupDisplayed)
                                    return true;

                                // An active tool with an open sub band starts navigation inside
                                // that sub band. A tool on a popup band navigates its parent band
                                // instead. Any other active tool returns false at once.
                                if (null != this.activeTool)
                                {
                                    if (this.activeTool.ToolSubBandDisplayed)
                                        this.EnterNavigation(this.activeTool.SubBand);
                                    else if (this.activeTool.ParentBand is PopupBand)
                                        this.EnterNavigation(this.activeTool.ParentBand);
                                    else
                                        return false; // Why are we here?
                                    useKey = true; // Gotta return nonzero.
                                    keyHandled = true;
                                }
                                else if (this.activeBand != null)
                                {
                                    // With no active tool, navigation starts on the active band
                                    // itself. If both are null, neither flag is set, but the Tab
                                    // handling below still runs.
                                    this.EnterNavigation(this.activeBand);
                                    useKey = true; // Gotta return nonzero.
                                    keyHandled = true;
                                }
                                // Tab also hands input focus to the active tool when it lacks an
                                // input focus tool. Otherwise Ctrl+Tab selects the first
                                // displayable tool window, or the last one with Shift.
                                if (iKeyCode == (int)Keys.Tab)
                                {
                                    if (this.activeTool != null && !this.activeTool.HasInputFocusTool)
                                        this.activeTool.SetInputFocusTool();
                                    else if (ctrlKeyDown)
                                    {
                                        // In the EzMdiContainer case, the first TabbedPane among
                                        // the first pane's child controls is used. If none is
                                        // found, the activeTabbedPane path below runs instead.
                                        if (this.toolbarManager.EzMdiContainer)
                                        { // nav the Ez MDI content
                                            Pane paneToScanForDocuments = this.toolbarManager.Panes[0];
                                            TabbedPane ezContainer = null;
                                            if (paneToScanForDocuments != null)
                                                for (int countChildControls = paneToScanForDocuments.Controls.Count, childControlIndex = 0; childControlIndex < countChildControls; ++childControlIndex)
                                                {
                                                    Control childControl = paneToScanForDocuments.Controls[childControlIndex];
                                                    if (childControl is TabbedPane)
                                                    {
                                                        ezContainer = (TabbedPane)childControl;
                                                        break;
                                                    }
                                                }
                                            if (ezContainer != null)
                                            { // We ignore these and nav the content directly.
                                                // pendingFlushSelectedToolWindow is set before the
                                                // selection changes. Both the manager's parent and
                                                // the container suspend layout around the change,
                                                // and ResumeLayout(false) resumes without forcing an
                                                // immediate layout pass.
                                                this.toolbarManager.PaneManager.pendingFlushSelectedToolWindow = true;
                                                this.toolbarManager.Parent.SuspendLayout();
                                                ezContainer.SuspendLayout();
                                                // Shift selects the last displayable tool window,
                                                // and plain Ctrl+Tab the first.
                                                if (shiftKeyDown)
                                                    ezContainer.SelectedToolWindow = ezContainer.GetLastDisplayableToolWindow();
                                                else
                                                    ezContainer.SelectedToolWindow = ezContainer.GetFirstDisplayableToolWindow();
                                                ezContainer.ResumeLayout(false);
                                                this.toolbarManager.Parent.ResumeLayout(false);
                                                // activeTabbedPane is cleared, and the break leaves
                                                // the switch, so the activeTabbedPane branch below
                                                // is skipped.
                                                if (this.toolbarManager.PaneManager.activeTabbedPane != null)
                                                    this.toolbarManager.PaneManager.activeTabbedPane = null;
                                                break;
                                            }
                                        }
                                        // Outside the EzMdiContainer case, only an active tabbed
                                        // pane with a non-zero IdentityId is cycled.
                                        if (this.toolbarManager.PaneManager.activeTabbedPane != null && this.toolbarManager.PaneManager.activeTabbedPane.IdentityId != 0)
                                        {
                                            if (shiftKeyDown)
                                                this.toolbarManager.PaneManager.activeTabbedPane.SelectedToolWindow =
                                                    this.toolbarManager.PaneManager.activeTabbedPane.GetLastDisplayableToolWindow();
                                            else
                                                this.toolbarManager.PaneManager.activeTabbedPane.SelectedToolWindow =
                                                    this.toolbarManager.PaneManager.activeTabbedPane.GetFirstDisplayableToolWindow();
                                        }
                                    }
                                }

                                break;
                            }
                        case (int)Keys.PageDown:
                            {
                                // PageDown does nothing in design time or without an active tabbed
                                // pane; otherwise it selects the pane's first displayable tool
                                // window. Neither flag is set, so the key returns false and also
                                // reaches the window.
                                if (this.toolbarManager.DesignTimeMode || (this.toolbarManager.PaneManager.activeTabbedPane == null))
                                    break;
                                ToolWindow twThisPane = this.toolbarManager.PaneManager.activeTabbedPane.GetFirstDisplayableToolWindow();
                                if (twThisPane == null)
                                    break; // No can do.
                                this.toolbarManager.PaneManager.activeTabbedPane.SelectedToolWindow = twThisPane;
                                break;
                            }
                        case (int)Keys.PageUp:
                            {
                                // PageUp mirrors PageDown, using the last displayable tool window;
                                // a null result leaves the selection unchanged.
                                if (this.toolbarManager.DesignTimeMode || (this.toolbarManager.PaneManager.activeTabbedPane == null))
                                    break;
                                ToolWindow twThisPane = this.toolbarManager.PaneManager.activeTabbedPane.GetLastDisplayableToolWindow();
                                if (twThisPane == null)
                                    break; // No can do.
                                this.toolbarManager.PaneManager.activeTabbedPane.SelectedToolWindow = twThisPane;
                                break;
                            }
                        case (int)Keys.Menu:
                        case (int)Keys.F10:
                            // Alt and F10 always count as handled. customizeStarted is set, after
                            // a navigation reset, only under InMenuMode.
                            if (this.InMenuMode)
                            {
                                this.ExitMenuMode();
                                this.customizeStarted = true;
                            }
                            else
                                this.customizeStarted = false;
                            // Only keyHandled is set, so the key is consumed without a repaint.
                            keyHandled = true;
                            break;
                        default:
                            // A tool with an input focus tool receives the key itself. Otherwise a
                            // displayed popup swallows it, and only InMenuMode tries
                            // accelerators.
                            if (this.activeTool != null && this.activeTool.HasInputFocusTool)
                            {
                                useKey = false;
                                keyHandled = false; // Let normal window keys do the job.
                                break;
                            }
                            if (popupDisplayed)
                                return true;
                            if (this.InMenuMode)
                            {
                                // The accelerator result drives both flags, so an unmatched key
                                // returns false.
                                useKey = this.ProcessAcceleratorKey(iKeyCode);
                                keyHandled = useKey;
                            }
                            break;
                    }
                }
                else if (!popupDisplayed)
                {
                    // Alt with any other key reaches here when no shortcut matched. Accelerators
                    // are tried unless a popup is displayed, and the modal check above is not
                    // applied on this path.
                    useKey = this.ProcessAcceleratorKey(iKeyCode);
                    keyHandled = useKey;
                }
            }
            else
            {
                // No navigation field has changed before this check.
                if (modalDisplayed)
                    return false; // Let them handle it.
                // While navigating, every key is reported handled by default. Only the
                // input-focus-tool cases clear keyHandled, so even an unmatched accelerator
                // returns true.
                keyHandled = true;
                // bContext is true except for a PopupMenu or a DockableBand docked Left or Right.
                // When it is true, Left and Right step between tools and Up and Down open sub
                // bands. When it is false, Up and Down step between tools and Left and Right open
                // or close sub menus. Example: a toolbar docked Left makes Down call GetNextTool.
                bool bContext = true;
                if (this.activeBand != null)
                {
                    if (this.activeBand is PopupMenu)
                        bContext = false;
                    else if (this.activeBand is DockableBand)
                    {
                        if (((DockableBand)this.activeBand).DockingArea == DockAreaTypes.Left ||
                            ((DockableBand)this.activeBand).DockingArea == DockAreaTypes.Right)
                        {
                            bContext = false;
                        }
                    }
                }
                switch (iKeyCode)
                {
                    case (int)Keys.Escape:
                        {
                            // An input focus tool keeps Escape for itself; the key is neither
                            // consumed nor repainted here.
                            if (this.activeTool != null && this.activeTool.HasInputFocusTool)
                            { // need to exit the input focus
                                keyHandled = false;
                                useKey = false; // Let normal window keys do the job.
                                break;
                            }
                            if (null != this.activeBand)
                            {
                                // Escape on a popup band returns to the tool that opened it. Its
                                // dropdown is hidden, the current tool goes back to Normal, and
                                // the opener becomes the raised active tool in its parent band.
                                if (this.activeBand is PopupBand)
                                {
                                    if (null != this.activeBand.OwnerTool)
                                    {
                                        Tool toolHideAfterExit = this.activeBand.OwnerTool;
                                        toolHideAfterExit.HideDropdown();
                                        if (null != this.activeTool)
                                            this.activeTool.State = ToolState.Normal;
                                        this.activeTool = toolHideAfterExit;
                                        this.activeBand = toolHideAfterExit.ParentBand;
                                        // Menu mode ends only when the parent band has no owner
                                        // tool and the menu is not docked. Example: Escape in a
                                        // second-level sub menu lands in the first-level popup,
                                        // whose OwnerTool is set, so menu mode stays on.
                                        if (null == this.activeBand.OwnerTool && this.menuState != ToolbarDisplayMode.Docked)
                                            this.ExitMenuMode();
                                        this.activeTool.State = ToolState.Raised;
                                    }
                                    else if (this.InMenuMode)
                                    {
                                        // An ownerless popup under InMenuMode returns to
                                        // DockedBand when docked. Otherwise navigation is left.
                                        if (this.menuState == ToolbarDisplayMode.Docked)
                                        {
                                            this.activeBand = this.DockedBand;
                                            this.ExitMenuMode();
                                            this.activeBand.State = PaneContentKind.Raised;
                                            // activeTool is cleared, so the docked band itself,
                                            // not one of its tools, becomes the navigation
                                            // position.
                                            this.activeTool = null;
                                            useKey = true;
                                            keyHandled = true;
                                        }
                                        else
                                        {
                                            this.ExitMenuMode();
                                            keyHandled = true;
                                            // Non-docked menus also leave navigation entirely
                                            // after exiting menu mode.
                                            this.LeaveNavigation();
                                        }
                                    }
                                    // useKey is set for every popup-band Escape, including an
                                    // ownerless popup outside menu mode, where nothing else
                                    // changes.
                                    useKey = true;
                                    break;
                                }
                                // A sunken band, or an Emphasized one left by an arrow key showing
                                // its toolbar options, only returns to raised.
                                if (this.activeBand.State == PaneContentKind.Sunken ||
                                    this.activeBand.State == PaneContentKind.Emphasized)
                                {
                                    this.activeBand.State = PaneContentKind.Raised;
                                    useKey = true;
                                    break;
                                }
                                // Only the tool's state is reset here; navigation and menu mode
                                // are kept.
                                if (this.activeTool != null && this.activeTool.State == ToolState.SubBandDisplayed)
                                {
                                    this.activeTool.State = ToolState.Raised;
                                    useKey = true;
                                    break;
                                }
                            }
                            // All other cases, including a null activeBand, leave navigation and
                            // then menu mode.
                            this.LeaveNavigation();
                            if (this.InMenuMode)
                                this.ExitMenuMode();
                            useKey = true;
                            break;
                        }
                    case (int)Keys.Menu:
                    case (int)Keys.F10:
                    case (int)Keys.Alt:
                        {
                            // Unlike the non-navigating path, customizeStarted is set true whether
                            // or not menu mode was active, and Keys.Alt is accepted as well.
                            this.LeaveNavigation();
                            if (this.InMenuMode)
                                this.ExitMenuMode();
                            useKey = true;
                            this.customizeStarted = true;
                            break;
                        }
                    case (int)Keys.Tab:
                        {
                            // Ctrl+Tab moves to the next visible band and Ctrl+Shift+Tab to the
                            // previous one. Nothing happens when the lookup returns null or the
                            // same band.
                            if (ctrlKeyDown)
                            {
                                if (null != this.activeBand)
                                {
                                    Band nextBand;
                                    if (shiftKeyDown)
                                        nextBand = this.GetPreviousVisibleBand(this.activeBand);
                                    else
                                        nextBand = this.GetNextVisibleBand(this.activeBand);
                                    if (nextBand != null && nextBand != this.activeBand)
                                    {
                                        if (this.InMenuMode)
                                            this.ExitMenuMode();
                                        // The outgoing band loses the highlight on its active tool
                                        // if there is one, otherwise on the band itself. Its focus
                                        // flag and lost-focus event follow.
                                        if (this.activeTool != null)
                                            this.activeTool.State = ToolState.Normal;
                                        else
                                            this.activeBand.State = PaneContentKind.Normal;
                                        this.activeBand.hasFocus = false;
                                        this.activeBand.RaiseLostFocus();
                                        this.activeBand = nextBand;
                                        // The incoming band's first tool becomes active and
                                        // raised. A band without tools is raised itself, and
                                        // activeTool is left as it was.
                                        if (this.activeBand.Tools.Count > 0)
                                        {
                                            this.activeTool = nextBand.Tools[0];
                                            this.activeTool.State = ToolState.Raised;
                                            this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                        }
                                        else
                                            this.activeBand.State = PaneContentKind.Raised;
                                        // The new band's focus flag and got-focus event come after
                                        // its highlight has been set.
                                        this.activeBand.hasFocus = true;
                                        this.activeBand.RaiseGotFocus();
                                        useKey = true;
                                    }
                                }
                            }
                            else
                            {
                                // Plain Tab first returns focus from an input focus tool, then
                                // steps one tool along the band.
                                if (this.activeTool != null && this.activeTool.HasInputFocusTool)
                                    this.RestoreFocus();
                                if (null != this.activeBand)
                                {
                                    Tool toolOuter;
                                    // Shift+Tab steps back and Tab steps forward; the direction is
                                    // reversed when right-to-left and bContext is true. Example:
                                    // in a right-to-left horizontal toolbar, Tab without Shift
                                    // calls GetPreviousTool.
                                    if (shiftKeyDown)
                                    {
                                        if (this.toolbarManager.RightToLeftInternal && bContext != false)
                                            toolOuter = this.activeBand.GetNextTool(this.activeTool);
                                        else
                                            toolOuter = this.activeBand.GetPreviousTool(this.activeTool);
                                    }
                                    else if (this.toolbarManager.RightToLeftInternal && bContext != false)
                                        toolOuter = this.activeBand.GetPreviousTool(this.activeTool);
                                    else
                                        toolOuter = this.activeBand.GetNextTool(this.activeTool);
                                    // The old position is cleared first. A band-level position
                                    // returns the band to Normal, and a different tool goes to
                                    // Normal with a lost-focus event. If the same tool comes back,
                                    // it keeps its state.
                                    if (null == this.activeTool)
                                        this.activeBand.State = PaneContentKind.Normal;
                                    else if (this.activeTool != toolOuter)
                                    {
                                        this.activeTool.State = ToolState.Normal;
                                        this.activeTool.InvokeLostFocus();
                                    }
                                    this.activeTool = toolOuter;
                                    // With no tool found, the position falls back to the band. A
                                    // PopupMenu is marked Disabled; other bands are raised, and
                                    // docked ones raise an accessibility focus change.
                                    if (null == this.activeTool)
                                    {
                                        if (this.activeBand is PopupMenu)
                                            this.activeBand.State = PaneContentKind.Disabled;
                                        else
                                        {
                                            this.activeBand.State = PaneContentKind.Raised;
                                            if (this.activeBand is DockableBand)
                                                ((DockableBand)this.activeBand).NotifyAccessibilityChange(AccessibleEvents.Focus);
                                        }
                                    }
                                    else
                                    {
                                        this.activeTool.State = ToolState.Raised;
                                        // Unlike the arrow keys, Tab also hands input focus to the
                                        // new tool before its got-focus and accessibility events.
                                        this.activeTool.SetInputFocusTool();
                                        if (null != this.activeTool)
                                        {
                                            this.activeTool.InvokeGotFocus();
                                            this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                        }
                                    }
                                    useKey = true;
                                }
                            }
                            break;
                        }
                    case (int)Keys.Left:
                        // Left, like the other arrows, passes through to the window while a tool
                        // owns input focus.
                        if (this.activeTool != null && this.activeTool.HasInputFocusTool)
                        {
                            useKey = false;
                            keyHandled = false; // Let normal window keys do the job.
                        }
                        else if (null != this.activeBand)
                        {
                            // In a horizontal context Left steps to the previous tool, or to the
                            // next one when right-to-left. The old and new positions are updated
                            // as for Tab, but without input focus.
                            if (bContext)
                            {
                                Tool toolAfter;
                                if (this.toolbarManager.RightToLeftInternal)
                                    toolAfter = this.activeBand.GetNextTool(this.activeTool);
                                else
                                    toolAfter = this.activeBand.GetPreviousTool(this.activeTool);
                                if (null == this.activeTool)
                                    this.activeBand.State = PaneContentKind.Normal;
                                else if (this.activeTool != toolAfter)
                                {
                                    this.activeTool.State = ToolState.Normal;
                                    this.activeTool.InvokeLostFocus();
                                }
                                this.activeTool = toolAfter;
                                if (null == this.activeTool)
                                {
                                    if (this.activeBand is PopupMenu)
                                        this.activeBand.State = PaneContentKind.Disabled;
                                    else
                                    {
                                        this.activeBand.State = PaneContentKind.Raised;
                                        if (this.activeBand is DockableBand)
                                            ((DockableBand)this.activeBand).NotifyAccessibilityChange(AccessibleEvents.Focus);
                                    }
                                }
                                else
                                {
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.InvokeGotFocus();
                                }
                                useKey = true;
                            }
                            else if (this.activeTool == null)
                            {
                                // With no active tool on a raised band, Left shows the band's
                                // toolbar options for MoreToolsArea and marks the band Emphasized;
                                // a later Escape turns it back to raised.
                                if (null != this.activeBand && this.activeBand.State == PaneContentKind.Raised)
                                {
                                    Point ptFake = this.GetDockedBandLocation(this.activeBand.MoreToolsArea.Location,
                                        this.activeBand as DockableBand);
                                    ptFake.Y += (this.activeBand.MoreToolsArea.Height - 1);
                                    this.activeBand.State = PaneContentKind.Emphasized;
                                    this.ShowToolbarOptions(this.activeBand.MoreToolsArea, this.activeBand as DockableBand);
                                    useKey = true;
                                }
                            }
                            else if (this.activeTool.ToolHasSubBand && this.toolbarManager.RightToLeftInternal)
                                // Expand the popup menu.
                            {
                                // In a vertical context Left opens a sub band only when
                                // right-to-left, mirroring Right in left-to-right layouts, and
                                // focuses the sub band's first tool.
                                this.activeTool.State = ToolState.SubBandDisplayed;
                                // Adaptive popup menus open in full form only when fullMenuTimer
                                // is not running.
                                if (this.ToolbarManager.AdaptiveMenus && null != this.activeTool.SubBand && this.activeTool.SubBand is PopupMenu)
                                    ((PopupMenu)this.activeTool.SubBand).FullMenu = !this.fullMenuTimer.Enabled;
                                this.activeTool.ShowDropdownAnimated(false);
                                // activeBand moves into the sub band even when it has no tools; in
                                // that case activeTool stays on the opener.
                                this.activeBand = this.activeTool.SubBand;
                                if (this.activeBand.Tools.Count > 0)
                                {
                                    this.activeTool = this.activeBand.Tools[0];
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                }
                                useKey = true;
                            }
                            else if (this.activeTool.ToolHasSubBand && this.activeBand is DockableBand)
                                // Expand the popup menu.
                            {
                                // On a DockableBand this opens the sub band without any
                                // right-to-left check.
                                this.activeTool.State = ToolState.SubBandDisplayed;
                                if (this.ToolbarManager.AdaptiveMenus && null != this.activeTool.SubBand && this.activeTool.SubBand is PopupMenu)
                                    ((PopupMenu)this.activeTool.SubBand).FullMenu = !this.fullMenuTimer.Enabled;
                                this.activeTool.ShowDropdownAnimated(false);
                                this.activeBand = this.activeTool.SubBand;
                                if (this.activeBand.Tools.Count > 0)
                                {
                                    this.activeTool = this.activeBand.Tools[0];
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                }
                                useKey = true;
                            }
                            else if (this.activeBand is PopupMenu)
                            { // close the current menu
                                // Inside a popup menu, Left closes the current menu level.
                                // Left-to-right, a menu nested in another popup returns to its
                                // owner tool in that parent popup.
                                if (!this.toolbarManager.RightToLeftInternal && this.activeTool.ParentBand is PopupBand && null != this.activeTool.ParentBand.OwnerTool && this.activeTool.ParentBand.OwnerTool.ParentBand is PopupBand)
                                {
                                    this.activeTool = this.activeBand.OwnerTool;
                                    this.activeTool.HideDropdown();
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeBand = this.activeTool.ParentBand;
                                    useKey = true;
                                }
                                else if (!this.toolbarManager.RightToLeftInternal && this.activeTool.ParentBand is PopupBand && null != this.activeTool.ParentBand.OwnerTool && this.activeTool.ParentBand.OwnerTool.ParentBand is DockableBand && (((DockableBand)this.activeTool.ParentBand.OwnerTool.ParentBand).DockingArea == DockAreaTypes.Left || ((DockableBand)this.activeTool.ParentBand.OwnerTool.ParentBand).DockingArea == DockAreaTypes.Right))
                                {
                                    // A menu opened from a band docked Left or Right also returns
                                    // to its owner tool, and SkipNextHitTest is set.
                                    this.SkipNextHitTest = true;
                                    this.activeTool = this.activeBand.OwnerTool;
                                    this.activeTool.HideDropdown();
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeBand = this.activeTool.ParentBand;
                                    useKey = true;
                                }
                                else if (null != this.DropdownTool && null != this.DropdownTool.ParentBand)
                                {
                                    // Otherwise the menu hangs from DropdownTool. Left moves to
                                    // the previous tool in its parent band (the next one when
                                    // right-to-left), hides the current dropdown, and opens the
                                    // new tool's sub band with its first tool active. Example: on
                                    // a bar holding File then Edit with Edit open, Left closes
                                    // Edit's menu and opens File's.
                                    Tool toolAfter;
                                    if (this.toolbarManager.RightToLeftInternal)
                                        toolAfter = this.DropdownTool.ParentBand.GetNextTool(this.DropdownTool);
                                    else
                                        toolAfter = this.DropdownTool.ParentBand.GetPreviousTool(this.DropdownTool);
                                    if (this.DropdownTool != toolAfter)
                                    {
                                        this.SkipNextHitTest = true;
                                        this.DropdownTool.HideDropdown();
                                        this.DropdownTool.State = ToolState.Normal;
                                    }
                                    // When the neighbour has no sub band, it becomes the raised
                                    // active tool without opening anything.
                                    if (null != toolAfter)
                                    {
                                        this.DropdownTool = toolAfter;
                                        if (null != this.DropdownTool.SubBand)
                                        {
                                            if (this.ToolbarManager.AdaptiveMenus && this.DropdownTool.SubBand is PopupMenu)
                                                ((PopupMenu)this.DropdownTool.SubBand).FullMenu = !this.fullMenuTimer.Enabled;
                                            this.DropdownTool.ShowDropdownAnimated(false);
                                            this.DropdownTool.State = ToolState.SubBandDisplayed;
                                            this.activeBand = this.DropdownTool.SubBand;
                                            if (this.DropdownTool.SubBand.Tools.Count > 0)
                                            {
                                                this.activeTool = this.DropdownTool.SubBand.Tools[0];
                                                this.activeTool.State = ToolState.Raised;
                                                this.activeTool.NotifyAccessibilityEvent(
                                                    AccessibleEvents.Focus);
                                            }
                                        }
                                        else
                                        {
                                            this.activeTool = toolAfter;
                                            this.activeTool.State = ToolState.Raised;
                                        }
                                    }
                                    useKey = true;
                                }
                            }
                            // The accessibility focus event is raised for whichever tool ends up
                            // active, even when a branch has already raised it.
                            if (null != this.activeTool)
                                this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                        }
                        break;
                    case (int)Keys.Right:
                        // Right mirrors Left with the directions swapped.
                        if (this.activeTool != null && this.activeTool.HasInputFocusTool)
                        {
                            useKey = false;
                            keyHandled = false; // Let normal window keys do the job.
                        }
                        else if (null != this.activeBand)
                        {
                            if (bContext)
                            {
                                Tool toolAfter;
                                if (this.toolbarManager.RightToLeftInternal)
                                    toolAfter = this.activeBand.GetPreviousTool(this.activeTool);
                                else
                                    toolAfter = this.activeBand.GetNextTool(this.activeTool);
                                if (null == this.activeTool)
                                    this.activeBand.State = PaneContentKind.Normal;
                                else if (this.activeTool != toolAfter)
                                {
                                    this.activeTool.State = ToolState.Normal;
                                    this.activeTool.InvokeLostFocus();
                                }
                                this.activeTool = toolAfter;
                                if (null == this.activeTool)
                                {
                                    // Running out of tools marks a Menubar Disabled here, where
                                    // Left checks for PopupMenu instead.
                                    if (this.activeBand is Menubar)
                                        this.activeBand.State = PaneContentKind.Disabled;
                                    else
                                    {
                                        this.activeBand.State = PaneContentKind.Raised;
                                        if (this.activeBand is DockableBand)
                                            ((DockableBand)this.activeBand).NotifyAccessibilityChange(AccessibleEvents.Focus);
                                    }
                                }
                                else
                                {
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.InvokeGotFocus();
                                }
                                useKey = true;
                            }
                            else if (this.activeTool == null)
                            {
                                if (null != this.activeBand && this.activeBand.State == PaneContentKind.Raised)
                                {
                                    Point ptFake = this.GetDockedBandLocation(this.activeBand.MoreToolsArea.Location,
                                        this.activeBand as DockableBand);
                                    ptFake.Y += (this.activeBand.MoreToolsArea.Height - 1);
                                    this.activeBand.State = PaneContentKind.Emphasized;
                                    this.ShowToolbarOptions(this.activeBand.MoreToolsArea, this.activeBand as DockableBand);
                                    useKey = true;
                                }
                            }
                            else if (this.activeTool.ToolHasSubBand && !this.toolbarManager.RightToLeftInternal)
                                // Expand the popup menu.
                            {
                                this.activeTool.State = ToolState.SubBandDisplayed;
                                if (this.ToolbarManager.AdaptiveMenus && null != this.activeTool.SubBand && this.activeTool.SubBand is PopupMenu)
                                    ((PopupMenu)this.activeTool.SubBand).FullMenu = !this.fullMenuTimer.Enabled;
                                this.activeTool.ShowDropdownAnimated(false);
                                this.activeBand = this.activeTool.SubBand;
                                if (this.activeBand.Tools.Count > 0)
                                {
                                    this.activeTool = this.activeBand.Tools[0];
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                }
                                useKey = true;
                            }
                            else if (this.activeBand is PopupMenu)
                            { // close the current menu
                                // Right-to-left, Right closes a nested menu level, mirroring
                                // Left's left-to-right case.
                                if (this.toolbarManager.RightToLeftInternal && this.activeTool.ParentBand is PopupBand && null != this.activeTool.ParentBand.OwnerTool && this.activeTool.ParentBand.OwnerTool.ParentBand is PopupBand)
                                {
                                    this.activeTool = this.activeBand.OwnerTool;
                                    this.activeTool.HideDropdown();
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeBand = this.activeTool.ParentBand;
                                    useKey = true;
                                }
                                else if (this.toolbarManager.RightToLeftInternal && this.activeTool.ParentBand is PopupBand && null != this.activeTool.ParentBand.OwnerTool && this.activeTool.ParentBand.OwnerTool.ParentBand is DockableBand && (((DockableBand)this.activeTool.ParentBand.OwnerTool.ParentBand).DockingArea == DockAreaTypes.Left || ((DockableBand)this.activeTool.ParentBand.OwnerTool.ParentBand).DockingArea == DockAreaTypes.Right))
                                {
                                    this.SkipNextHitTest = true;
                                    this.activeTool = this.activeBand.OwnerTool;
                                    this.activeTool.HideDropdown();
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeBand = this.activeTool.ParentBand;
                                    useKey = true;
                                }
                                else if (null != this.DropdownTool)
                                {
                                    // Right moves DropdownTool to the next tool (the previous one
                                    // when right-to-left) and opens its sub band only when that
                                    // band has at least one tool. Otherwise the neighbour becomes
                                    // active in DropdownTool's parent band. When the lookup
                                    // returns the same tool, nothing changes and useKey stays
                                    // false.
                                    Tool toolAfter;
                                    if (this.toolbarManager.RightToLeftInternal)
                                        toolAfter = this.DropdownTool.ParentBand.GetPreviousTool(this.DropdownTool);
                                    else
                                        toolAfter = this.DropdownTool.ParentBand.GetNextTool(this.DropdownTool);
                                    if (this.DropdownTool != toolAfter)
                                    {
                                        this.SkipNextHitTest = true;
                                        this.DropdownTool.HideDropdown();
                                        this.DropdownTool.State = ToolState.Normal;
                                        if (null != toolAfter)
                                        {
                                            this.DropdownTool = toolAfter;
                                            if (null != this.DropdownTool.SubBand && 0 < this.DropdownTool.SubBand.Tools.Count)
                                            {
                                                if (this.ToolbarManager.AdaptiveMenus && null != this.DropdownTool.SubBand && this.DropdownTool.SubBand is PopupMenu)
                                                    ((PopupMenu)this.DropdownTool.SubBand).FullMenu = !this.fullMenuTimer.Enabled;
                                                // activeTool is taken from the sub band before
                                                // ShowDropdownAnimated runs, whereas Left shows the
                                                // dropdown first.
                                                this.activeTool = this.DropdownTool.SubBand.Tools[0];
                                                this.DropdownTool.ShowDropdownAnimated(false);
                                                this.DropdownTool.State = ToolState.SubBandDisplayed;
                                                this.activeBand = this.DropdownTool.SubBand;
                                            }
                                            else
                                            {
                                                this.activeBand = this.DropdownTool.ParentBand;
                                                this.activeTool = this.DropdownTool;
                                            }
                                            this.activeTool.State = ToolState.Raised;
                                            this.activeTool.NotifyAccessibilityEvent(
                                                AccessibleEvents.Focus);
                                        }
                                        useKey = true;
                                    }
                                }
                            }
                            if (null != this.activeTool)
                                this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                        }
                        break;
                    case (int)Keys.Down:
                        if (this.activeTool != null && this.activeTool.HasInputFocusTool)
                        {
                            useKey = false;
                            keyHandled = false; // Let normal window keys do the job.
                        }
                        else if (null != this.activeBand)
                        {
                            // Down steps to the next tool in a vertical context. In a horizontal
                            // one it opens the active tool's sub band, or shows the band's options
                            // when no tool is active.
                            if (bContext == false)
                            {
                                Tool toolOuter = this.activeBand.GetNextTool(this.activeTool);
                                if (null == this.activeTool)
                                    this.activeBand.State = PaneContentKind.Normal;
                                else if (this.activeTool != toolOuter)
                                {
                                    this.activeTool.State = ToolState.Normal;
                                    this.activeTool.InvokeLostFocus();
                                }
                                this.activeTool = toolOuter;
                                if (null == this.activeTool)
                                {
                                    if (this.activeBand is Menubar)
                                        this.activeBand.State = PaneContentKind.Disabled;
                                    else
                                    {
                                        this.activeBand.State = PaneContentKind.Raised;
                                        if (this.activeBand is DockableBand)
                                            ((DockableBand)this.activeBand).NotifyAccessibilityChange(AccessibleEvents.Focus);
                                    }
                                }
                                else
                                {
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.InvokeGotFocus();
                                }
                                useKey = true;
                            }
                            else if (null == this.activeTool)
                            {
                                if (null != this.activeBand && this.activeBand.State == PaneContentKind.Raised)
                                {
                                    Point ptFake = this.GetDockedBandLocation(this.activeBand.MoreToolsArea.Location,
                                        this.activeBand as DockableBand);
                                    ptFake.Y += (this.activeBand.MoreToolsArea.Height - 1);
                                    this.activeBand.State = PaneContentKind.Emphasized;
                                    this.ShowToolbarOptions(this.activeBand.MoreToolsArea, this.activeBand as DockableBand);
                                    useKey = true;
                                }
                            }
                            else if (this.activeTool.ToolHasSubBand)
                            {
                                this.activeTool.State = ToolState.SubBandDisplayed;
                                // With adaptive menus and InMenuMode off, the sub band first
                                // opens in its short form and the full form is scheduled. Up
                                // applies this without the InMenuMode check.
                                if (!this.InMenuMode && this.ToolbarManager.AdaptiveMenus && null != this.activeTool.SubBand && this.activeTool.SubBand is PopupMenu)
                                {
                                    ((PopupMenu)this.activeTool.SubBand).FullMenu = false;
                                    this.ScheduleFullMenu((PopupMenu)this.activeTool.SubBand);
                                }
                                this.activeTool.ShowDropdownAnimated(false);
                                this.activeBand = this.activeTool.SubBand;
                                if (this.activeBand.Tools.Count > 0)
                                {
                                    // The opener is kept before activeTool moves to the sub band's
                                    // first tool, because EnterMenuMode must receive the opener.
                                    Tool toolLastPopup = this.activeTool;
                                    this.activeTool = this.activeBand.Tools[0];
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                    if (!this.InMenuMode)
                                        this.EnterMenuMode(toolLastPopup, null);
                                }
                                // useKey is set even when the sub band is empty; activeBand still
                                // moves into it, but menu mode is not entered.
                                useKey = true;
                            }
                            if (null != this.activeTool)
                                this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                        }
                        break;
                    case (int)Keys.Up:
                        if (this.activeTool != null && this.activeTool.HasInputFocusTool)
                        {
                            useKey = false;
                            keyHandled = false; // Let normal window keys do the job.
                        }
                        else if (null != this.activeBand)
                        {
                            if (bContext == false)
                            {
                                // Up steps to the previous tool in a vertical context. Running out
                                // of tools marks a Menubar Disabled; other bands are raised
                                // without the accessibility notice that Down sends.
                                Tool toolOuter = this.activeBand.GetPreviousTool(this.activeTool);
                                if (null == this.activeTool)
                                    this.activeBand.State = PaneContentKind.Normal;
                                else if (this.activeTool != toolOuter)
                                {
                                    this.activeTool.State = ToolState.Normal;
                                    this.activeTool.InvokeLostFocus();
                                }
                                this.activeTool = toolOuter;
                                if (null == this.activeTool)
                                {
                                    if (this.activeBand is Menubar)
                                        this.activeBand.State = PaneContentKind.Disabled;
                                    else
                                        this.activeBand.State = PaneContentKind.Raised;
                                }
                                else
                                {
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.InvokeGotFocus();
                                }
                                useKey = true;
                            }
                            else if (null == this.activeTool)
                            {
                                if (null != this.activeBand && this.activeBand.State == PaneContentKind.Raised)
                                {
                                    Point ptFake = this.GetDockedBandLocation(this.activeBand.MoreToolsArea.Location,
                                        this.activeBand as DockableBand);
                                    ptFake.Y += (this.activeBand.MoreToolsArea.Height - 1);
                                    this.activeBand.State = PaneContentKind.Emphasized;
                                    this.ShowToolbarOptions(this.activeBand.MoreToolsArea, this.activeBand as DockableBand);
                                    useKey = true;
                                }
                            }
                            else if (this.activeTool.ToolHasSubBand)
                            {
                                this.activeTool.State = ToolState.SubBandDisplayed;
                                if (this.ToolbarManager.AdaptiveMenus && null != this.activeTool.SubBand && this.activeTool.SubBand is PopupMenu)
                                {
                                    ((PopupMenu)this.activeTool.SubBand).FullMenu = false;
                                    this.ScheduleFullMenu((PopupMenu)this.activeTool.SubBand);
                                }
                                this.activeTool.ShowDropdownAnimated(false);
                                this.activeBand = this.activeTool.SubBand;
                                if (this.activeBand.Tools.Count > 0)
                                {
                                    Tool toolLastPopup = this.activeTool;
                                    this.activeTool = this.activeBand.Tools[0];
                                    this.activeTool.State = ToolState.Raised;
                                    this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                    // Under InMenuMode, menuState becomes Menu, so a later
                                    // Escape no longer takes the Docked path.
                                    if (this.InMenuMode == false)
                                        this.EnterMenuMode(toolLastPopup, null);
                                    else
                                        this.menuState = ToolbarDisplayMode.Menu;
                                }
                                useKey = true;
                            }
                            if (null != this.activeTool)
                                this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                        }
                        break;
                    case (int)Keys.Enter:
                        {
                            // Enter either opens the active tool's sub band, as Down does, or
                            // clicks the tool.
                            if (this.activeTool != null)
                            {
                                if (this.activeTool.HasInputFocusTool)
                                {
                                    keyHandled = false;
                                    useKey = false; // Let normal window keys do the job.
                                }
                                else
                                {
                                    keyHandled = true;
                                    useKey = true;

                                    if (this.activeTool.ToolHasSubBand)
                                    {
                                        this.activeTool.State = ToolState.SubBandDisplayed;
                                        if (!this.InMenuMode && this.ToolbarManager.AdaptiveMenus && null != this.activeTool.SubBand && this.activeTool.SubBand is PopupMenu)
                                        {
                                            ((PopupMenu)this.activeTool.SubBand).FullMenu = false;
                                            this.ScheduleFullMenu((PopupMenu)this.activeTool.SubBand);
                                        }
                                        this.activeTool.ShowDropdownAnimated(false);
                                        this.activeBand = this.activeTool.SubBand;
                                        if (this.activeBand.Tools.Count > 0)
                                        {
                                            this.activeTool = this.activeBand.Tools[0];
                                            this.activeTool.State = ToolState.Raised;
                                            this.activeTool.NotifyAccessibilityEvent(AccessibleEvents.Focus);
                                            // Unlike Down and Up, Enter passes the sub band's
                                            // first tool to EnterMenuMode, not the opener.
                                            if (this.InMenuMode == false)
                                                this.EnterMenuMode(this.activeTool, null);
                                            else
                                                this.menuState = ToolbarDisplayMode.Menu;
                                        }
                                    }
                                    else
                                    {
                                        // The tool is captured before any menus are closed, so the
                                        // click goes to it whatever the exit calls do to
                                        // activeTool.
                                        Tool thisButton = this.activeTool;
                                        // A PopupButtonTool is clicked without closing any menus.
                                        // Any other tool first unwinds the popup levels up to the
                                        // first non-popup band, hiding each owner's dropdown, or
                                        // hides an ownerless popup. It then leaves menu mode and
                                        // navigation.
                                        if (!(this.activeTool is PopupButtonTool))
                                        {
                                            if (null != this.activeBand)
                                            {
                                                while (this.activeBand is PopupBand)
                                                {
                                                    if (null != this.activeBand.OwnerTool)
                                                    {
                                                        Tool toolHideAfterExit = this.activeBand.OwnerTool;
                                                        toolHideAfterExit.HideDropdown();
                                                        this.activeBand = toolHideAfterExit.ParentBand;
                                                    }
                                                    else
                                                    {
                                                        if (this.activeBand.Visible)
                                                            this.activeBand.Visible = false;
                                                        break;
                                                    }
                                                }
                                            }
                                            this.ExitMenuMode();
                                            this.LeaveNavigation();
                                        }
                                        // Disabled tools are not clicked, but the menus are still
                                        // closed for them.
                                        if (thisButton.Enabled)
                                            thisButton.InvokeGenerateClick();
                                    }
                                }
                            }
                            else if (this.activeBand is PopupMenu &&
                                this.activeBand.State == PaneContentKind.Disabled)
                            {
                                // This handles Enter on a PopupMenu marked Disabled, the state
                                // that Tab and Left set when no tool remains. It cancels a running
                                // full-menu timer, sets FullMenu, and hides and shows the menu
                                // again.
                                if (this.fullMenuTimer.Enabled)
                                    this.CancelFullMenu();
                                ((PopupMenu)this.activeBand).FullMenu = true;
                                this.activeBand.Visible = false;
                                this.activeBand.Visible = true;
                            }
                            break;
                        }
                    default:
                        // Other keys are tried as accelerators. keyHandled stays true even when no
                        // accelerator matches, while useKey follows the result.
                        if (this.activeTool != null && this.activeTool.HasInputFocusTool)
                        {
                            useKey = false;
                            keyHandled = false; // Let normal window keys do the job.
                        }
                        else
                            useKey = this.ProcessAcceleratorKey(iKeyCode);
                        break;
                }
                // Every key that passes the modal check publishes the resulting activeTool to the
                // manager here.
                this.ToolbarManager.ActiveToolInternal = this.activeTool;
            }
            if (useKey != false)
            {
                // The repaint targets the active band when there is one; otherwise all docks are
                // invalidated.
                if (null != this.activeBand)
                    this.activeBand.Refresh();
                else
                    this.InvalidateDocks();
            }
            // The caller consumes the key when this is true.
            return keyHandled;
        }
    } // End of class BandLayoutManager
} // End of namespace DataDynamics.SharpUI.Toolbars
