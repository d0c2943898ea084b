/*
 * Drops left-button-down messages for the window it is attached to whenever the owning EditTool is
 * not interactive. All other messages go through to the normal window procedure.
 */
using System;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	#region Native Window - for EditTool


	internal class EditToolMessageFilter : NativeWindow
	{
		private const int WM_LBUTTONDOWN = 0x0201;

		private EditTool editTool;

		internal EditToolMessageFilter ( EditTool et )
		{
			editTool = et;
			return;
		}
		
		protected override void WndProc ( ref Message msg )
		{
			switch ( msg.Msg )
			{
				case WM_LBUTTONDOWN:
					if(!editTool.IsInteractive())
					{
						// Returning without calling base swallows the click, so the control never
						// sees the button press.
						msg.Result=IntPtr.Zero;
						return;
					}
					else
					{
						base.WndProc ( ref msg );
					}
					break;
				default:
					base.WndProc ( ref msg );
					break;
			}
			return;
		}
	}

	#endregion
	
}
