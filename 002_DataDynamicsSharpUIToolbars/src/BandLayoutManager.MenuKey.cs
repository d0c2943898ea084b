/*
 * Decides whether a raw key code acts as a menu key for the band layout manager. Alt (Menu) or F10
 * puts the first visible dockable menubar into keyboard navigation. A Ctrl key press in an MDI
 * container re-applies the selected tab of the first pane's tabbed control. Both paths are skipped
 * when designing or customizing, when the host form's active control lacks focus, or when an owned
 * modal form is showing.
 */
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Collections;
using System.Xml.Serialization;
using System.Security.Permissions;
using System.Security;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class BandLayoutManager : System.Collections.CollectionBase
	{
        internal bool HandleMenuKey(int iKeyCode)
        {
            bool returnValue = false;

            // During design time or customizing, keys are ignored unless a visible popup menu or
            // popup toolbar is the active band.
            if ((IsDesignTime || IsCustomizing) &&
                !(null != popupMenu && popupMenu.Visible && activeBand == popupMenu) &&
                !(null != popupToolbar && popupToolbar.Visible && activeBand == popupToolbar))
            {
                return returnValue;
            }

            // The host may itself be a form; otherwise its containing form is looked up.
            Form frm = null;
            if (Host is Form)
            {
                frm = Host as Form;
            }
            if (null == frm)
            {
                frm = Host.FindForm();
            }
            if (frm != null)
            {
                // An active control other than a Dock, Pane or Form that neither has nor contains
                // focus means the key is not a menu key.
                if (frm.ActiveControl != null &&
                    !(frm.ActiveControl is Dock) &&
                    !(frm.ActiveControl is Pane) &&
                    !(frm.ActiveControl is Form) &&
                    (!frm.ActiveControl.Focused && !frm.ActiveControl.ContainsFocus))
                {
                    return false;
                }

                foreach (Form childFrm in frm.OwnedForms)
                    if (childFrm.Visible && childFrm.Modal) 
                        return false;
            }
           

            if (iKeyCode == (int) Keys.Menu || iKeyCode == (int) Keys.F10)
            {
                if (!customizeStarted && !isKeyboardNavigating && !downArrowPressed)
                {
                    foreach (Band b in ToolbarManager.Bands)
                    {
                        if (b is Menubar && b.Visible && b is DockableBand)
                        {
                            this.EnterNavigation(b);
                            this.InvalidateDocks();
                            break;
                        }
                    }
                    // Returns true whenever the three flags are clear, even if no menubar
                    // qualified.
                    returnValue = true;
                }
                // Cleared on every Alt/F10 press, so a set flag suppresses only one press.
                downArrowPressed = false;
            }
            else if (iKeyCode == (int)Keys.Control || iKeyCode == (int)Keys.ControlKey)
            {
                if (toolbarManager.EzMdiContainer && toolbarManager.PaneManager.resetCtrlTab == true)
                {
                    // The flag is consumed here, so the tab refresh runs once each time it is set.
                    toolbarManager.PaneManager.resetCtrlTab = false;

                    // Only the first pane is searched, and only its first TabbedPane child is
                    // used.
                    Pane docPane = toolbarManager.Panes[0];

                    TabbedPane tabCtrl = null;

                    if (docPane != null)
                    {
                        int j = docPane.Controls.Count;

                        for (int i = 0; i < j; i++)
                        {
                            Control c = docPane.Controls[i];

                            if (c is TabbedPane)
                            {
                                tabCtrl = c as TabbedPane;
                                break;
                            }
                        }
                    }
                    if (tabCtrl != null)
                    {
                        tabCtrl.Parent.SuspendLayout();
                        tabCtrl.SuspendLayout();
                        // Assigning the index to itself re-applies the current selection while
                        // layout is suspended; ResumeLayout(false) then skips an immediate layout
                        // pass.
                        tabCtrl.SelectedIndex = tabCtrl.SelectedIndex;
                        tabCtrl.ResumeLayout(false);
                        tabCtrl.Parent.ResumeLayout(false);
                    }
                }
            }
            return returnValue;
        }
	}
}
