/*
 * Hosts a single picker control in a small popup form and runs its own message loop until the
 * popup goes away. A caller adds the control with AttachControl, then calls DoDropDown, which
 * blocks while the form is visible. The popup closes itself on Escape, Tab, F4, Alt+Up or
 * Alt+Down, on losing activation when CloseOnDeactivate is set, or when a hosted control calls
 * IDropDownNotify.OnClose. Dispose detaches the hosted controls before the form itself is
 * disposed.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.ComponentModel;

namespace DataDynamics.Shared.Design
{
    public class DropDownHost : Form, IDropDownNotify
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private Container components = null;
        /// <summary>
        /// Set to true in the constructor; when false, losing activation leaves the popup open.
        /// </summary>
        private bool m_bCloseOnDeactivate;
        private bool m_bSupressControls;

        public DropDownHost()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            m_bCloseOnDeactivate = true;
        }

        public bool CloseOnDeactivate
        {
            get
            {
                return m_bCloseOnDeactivate;
            }
            set
            {
                m_bCloseOnDeactivate = value;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Controls are removed from the end so each RemoveAt leaves the remaining indexes
                // unchanged, and removing them before base.Dispose keeps the form from disposing
                // the attached controls along with itself.
                if (!m_bSupressControls)
                {
                    int i = Controls.Count;
                    while ((--i) >= 0)
                    {
                        this.Controls.RemoveAt(i);
                    }
                }
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(50, 108);
            this.ControlBox = false;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.Name = "DropDownHost";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
        }
        #endregion

        public void AttachControl(Control control)
        {
            SuspendLayout();
            Controls.Add(control);
            // The client area takes the control's current size before docking, so the popup opens
            // as large as the control, and Fill then keeps the control covering the form.
            ClientSize = control.Size;
            control.Dock = DockStyle.Fill;
            control.Visible = true;
            ResumeLayout(true);
        }

        public IWin32Window HostOwner = null;

        public void DoDropDown(IWin32Window owner)
        {
            // Returns at once when nothing is attached; otherwise the call blocks, because Show is
            // modeless and the loop below pumps messages every 10 ms until Close or Hide makes the
            // form invisible.
            if (Controls.Count == 0) return;

            // HostOwner is set only while the loop runs and is cleared once the popup is gone.
            HostOwner = owner;
            Show();
            for (int i = 0; this.Visible; i++)
            {
                // One forced repaint on the third pass (i == 2), after the first batches of
                // messages have been handled.
                if (i == 2) Refresh();
                Thread.Sleep(10);
                Application.DoEvents();
            }
            HostOwner = null;
        }

        #region IDropDownNotify Members

        void IDropDownNotify.OnClose()
        {
            Close();
        }
        #endregion

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);

            // KeyPreview is set in InitializeComponent, so these keys reach the form even while
            // the hosted control has focus.
            switch (e.KeyCode)
            {
                case Keys.Escape:
                case Keys.Tab:
                case Keys.F4:
                    Close();
                    break;
                case Keys.Down:
                case Keys.Up:
                    if (e.Alt) Close();
                    break;
            }
        }

        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);
            if (m_bCloseOnDeactivate)
            {
                // A form shown modally is left open on deactivation; only a modeless popup, as
                // started by DoDropDown, is closed.
                if (!Modal)
                {
                    Close();
                }
            }
        }
    }
}
