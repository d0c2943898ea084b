/*
 * Subclasses a tool's native window. It answers WM_MOUSEACTIVATE with MA_NOACTIVATE so clicks do
 * not activate the window. Key-down messages for keys in forwardedKeys go to the dock manager and
 * are swallowed when it handles them. On focus, the tool's band becomes the current band.
 */
using System;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	internal class ToolMessageHook : NativeWindow
	{
		private Tool owner;
        private int[] forwardedKeys;

		protected override void WndProc(ref Message msg)
		{
            if (msg.Msg == 0x21)      // WM_MOUSEACTIVATE
            {
                msg.Result = new IntPtr(3); // MA_NOACTIVATE
                return;
            }
			if (msg.Msg == 0x100) // kb messages
			{
				int key = msg.WParam.ToInt32();
				bool process = false;
				// forwardedKeys must be set before the first key-down arrives, or this loop
				// throws.
				foreach (int t in forwardedKeys)
				{
					if (t == key)
					{
						process = true;
						break;
					}
				}
				if (process && this.owner.ParentBand != null && this.owner.ParentBand.UiToolbarManager != null)
				{
					if (this.owner.ParentBand.UiToolbarManager.BandDockManager.ProcessToolKey(key, false))
						return;
				}
			}			
			else if (msg.Msg == 0x7) // WM_SETFOCUS
			{
				if (this.owner.ParentBand != null && this.owner.ParentBand.UiToolbarManager != null)
					this.owner.ParentBand.UiToolbarManager.BandDockManager.CurrentBand = owner.ParentBand;
			}

			base.WndProc(ref msg);
		}
	}
}
