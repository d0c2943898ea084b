/*
 * Carries one ListItem to event handlers; the internal constructor sets the item, and afterwards
 * it can only be read.
 */
using System;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
    internal class ListItemEventArgs : EventArgs
    {
        private ListItem item;
        internal ListItemEventArgs(ListItem item)
        {
            this.item = item;
        }
        internal ListItem Item { get { return item; } }
    }
}
