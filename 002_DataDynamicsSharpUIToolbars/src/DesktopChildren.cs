/*
 * Reads basic facts about native windows and lists the visible windows stacked above a given one.
 * ChildWindow holds only a handle and calls User32 on each property read, so title, style and
 * bounds reflect the window at call time. DesktopChildren walks the z-order once in its
 * constructor, wraps each qualifying handle in a ChildWindow and keeps them in a list that Dispose
 * empties.
 */
#region Using directives

using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace DataDynamics.SharpUI.Toolbars
{
	public class ChildWindow
	{
		public const int WS_VISIBLE = 0x10000000;
		private IntPtr _handle;
		internal struct NativeRect
		{
			public int Left;
			public int Top;
			public int Right;
			public int Bottom;
		}
		public enum GetWindowLongOptions
		{
			GWL_WNDPROC=(-4),
			GWL_HINSTANCE=(-6),
			GWL_HWNDPARENT=(-8),
			GWL_STYLE=(-16),
			GWL_EXSTYLE=(-20),
			GWL_USERDATA=(-21),
			GWL_ID=(-12)
		}
		[System.Security.SuppressUnmanagedCodeSecurity]
		[DllImport("User32.dll")]
		internal static extern int GetWindowText(IntPtr hWnd,[MarshalAs(UnmanagedType.LPTStr)]string text , int length);
		[System.Security.SuppressUnmanagedCodeSecurity]
		[DllImport("User32.dll", CharSet = CharSet.Auto)]
		private static extern int GetWindowText(IntPtr hWnd, System.Text.StringBuilder text, int length);
		[System.Security.SuppressUnmanagedCodeSecurity]
		[DllImport("User32.dll")]
		internal static extern int GetWindowLong(IntPtr hWnd,GetWindowLongOptions option);
		[System.Security.SuppressUnmanagedCodeSecurity]
		[DllImport("User32.dll")]
		private static extern bool GetWindowRect(IntPtr hWnd, out NativeRect rect);

		public ChildWindow(IntPtr handle)
		{
			_handle = handle;
		}
		public string Name
		{
			get
			{
				// The buffer is 128 characters, so longer titles are cut off; Trim drops
				// surrounding whitespace.
				System.Text.StringBuilder name = new System.Text.StringBuilder(128);
				GetWindowText(_handle, name, 128);
				return name.ToString().Trim();
			}
		}
		public int Style
		{
			get
			{
				return GetWindowLong(_handle, GetWindowLongOptions.GWL_STYLE);
			}
		}
		public Rectangle Window
		{
			get
			{
				NativeRect rect;
				GetWindowRect(_handle, out rect);
				// Converts edges to position and size: Left 10, Top 20, Right 110, Bottom 70 gives
				// X 10, Y 20, Width 100, Height 50, in screen coordinates.
				return Rectangle.FromLTRB(
					rect.Left, rect.Top, rect.Right, rect.Bottom);
			}
		}
	}
	public class DesktopChildren
	{
		public enum GetWindowOptions
		{
			GW_HWNDFIRST = 0,
			GW_HWNDLAST  = 1,
			GW_HWNDNEXT  = 2,
			GW_HWNDPREV  = 3,
			GW_OWNER     = 4,
			GW_CHILD     = 5,
		}
		[System.Security.SuppressUnmanagedCodeSecurity]
		[DllImport("User32.dll")]
		internal static extern IntPtr GetWindow(IntPtr hWnd,GetWindowOptions uCmd);

		private ArrayList _children = new ArrayList();
		public DesktopChildren(IntPtr handle)
		{
			// GW_HWNDPREV steps to the window above in z-order, so the walk starts just above
			// handle, leaves handle itself out and ends when GetWindow returns zero past the
			// topmost window.
			IntPtr pWnd = GetWindow(handle, GetWindowOptions.GW_HWNDPREV);
			while(pWnd!=IntPtr.Zero)
			{
				// FromHandle finds only windows that are Controls of this process; other windows
				// give null, fail the type test and stay eligible.
				Control control = Control.FromHandle(pWnd);
				if (control is FloatingPaneForm)
				{
					// The handle must advance before continue, or the loop would keep testing the
					// same floating pane.
					pWnd = GetWindow(pWnd, GetWindowOptions.GW_HWNDPREV);
					continue;
				}
				ChildWindow child = new ChildWindow(pWnd);
				// Only windows whose style has the WS_VISIBLE bit are collected; hidden ones are
				// still stepped past.
				if ( (child.Style&ChildWindow.WS_VISIBLE)!=0 )
				{
					_children.Add( child );
				}
				pWnd = GetWindow(pWnd,GetWindowOptions.GW_HWNDPREV);
			}
		}
		public ArrayList Children
		{
			get { return _children; }
		}

		/// <summary>
		/// Holds no native resources; it only empties the list that Children returns.
		/// </summary>
		public void Dispose()
		{
			_children.Clear();
		}
	}
}
