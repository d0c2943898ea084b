using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars.Tests
{
	/// <summary>
	/// The user's mouse and keyboard on the test display (Xvfb): presses, releases and moves go
	/// to the X server through its test extension, and come back to the forms as real input.
	/// </summary>
	internal static class XInput
	{
		[DllImport("libX11.so.6")]
		private static extern IntPtr XOpenDisplay(IntPtr name);

		[DllImport("libX11.so.6")]
		private static extern int XFlush(IntPtr display);

		[DllImport("libX11.so.6")]
		private static extern byte XKeysymToKeycode(IntPtr display, IntPtr keysym);

		[DllImport("libXtst.so.6")]
		private static extern int XTestFakeMotionEvent(IntPtr display, int screen, int x, int y, IntPtr delay);

		[DllImport("libXtst.so.6")]
		private static extern int XTestFakeButtonEvent(IntPtr display, uint button, bool press, IntPtr delay);

		[DllImport("libXtst.so.6")]
		private static extern int XTestFakeKeyEvent(IntPtr display, uint keycode, bool press, IntPtr delay);

		private static IntPtr display;

		/// <summary>A place on the display off the test forms.</summary>
		internal static readonly Point Outside = new Point(1270, 1010);

		private static IntPtr Display
		{
			get
			{
				if (display == IntPtr.Zero)
				{
					display = XOpenDisplay(IntPtr.Zero);
				}
				return display;
			}
		}

		/// <summary>Lets the forms take in what came from the display.</summary>
		internal static void Pump()
		{
			for (int i = 0; i < 10; i++)
			{
				Thread.Sleep(10);
				Application.DoEvents();
			}
		}

		/// <summary>Lets the forms take in input until the condition holds (at most 5 s).</summary>
		internal static void PumpUntil(Func<bool> done)
		{
			DateTime end = DateTime.Now.AddSeconds(5);
			while (!done() && DateTime.Now < end)
			{
				Thread.Sleep(10);
				Application.DoEvents();
			}
		}

		internal static void Move(Point screen)
		{
			XTestFakeMotionEvent(Display, -1, screen.X, screen.Y, IntPtr.Zero);
			XFlush(Display);
			PumpUntil(delegate { return Cursor.Position == screen; });
			Pump();
		}

		/// <summary>
		/// The pointer goes there and the button down in one request, which leaves no time for
		/// another program on the display to move the pointer in between.
		/// </summary>
		internal static void Press(Point screen)
		{
			XTestFakeMotionEvent(Display, -1, screen.X, screen.Y, IntPtr.Zero);
			XTestFakeButtonEvent(Display, 1, true, IntPtr.Zero);
			XFlush(Display);
			PumpUntil(delegate { return (Control.MouseButtons & MouseButtons.Left) != 0; });
		}

		internal static void Release(Point screen)
		{
			XTestFakeMotionEvent(Display, -1, screen.X, screen.Y, IntPtr.Zero);
			XTestFakeButtonEvent(Display, 1, false, IntPtr.Zero);
			XFlush(Display);
			PumpUntil(delegate { return Control.MouseButtons == MouseButtons.None; });
			Pump();
		}

		internal static void Click(Point screen)
		{
			Press(screen);
			Release(screen);
		}

		/// <summary>
		/// A click that is only sent: for a form's own message loop (an open menu's) to take in.
		/// </summary>
		internal static void Send(Point screen, bool press)
		{
			XTestFakeMotionEvent(Display, -1, screen.X, screen.Y, IntPtr.Zero);
			XTestFakeButtonEvent(Display, 1, press, IntPtr.Zero);
			XFlush(Display);
		}

		/// <summary>Presses and releases a key (an X keysym, such as 0xFFC2 for F5).</summary>
		internal static void Key(int keysym)
		{
			uint code = XKeysymToKeycode(Display, new IntPtr(keysym));
			XTestFakeKeyEvent(Display, code, true, IntPtr.Zero);
			XTestFakeKeyEvent(Display, code, false, IntPtr.Zero);
			XFlush(Display);
			Pump();
			Pump();
		}
	}
}
