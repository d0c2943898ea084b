using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The window functions the bars call: the message pump of the menu and drop-down loops,
	/// showing and placing popups without activating them, the lock keys and the focus. On
	/// Windows they are the user32 functions. The Mono runtime has no user32: there the pump
	/// goes to the message queue of Mono's Windows Forms driver (the same WM_ messages), and the
	/// window calls go through the controls themselves.
	/// </summary>
	internal sealed class User32
	{
		private const uint PM_REMOVE = 1;
		private const uint SWP_NOSIZE = 0x0001;
		private const uint SWP_NOMOVE = 0x0002;
		private const uint SWP_SHOWWINDOW = 0x0040;
		private const uint SWP_HIDEWINDOW = 0x0080;
		private const uint SW_HIDE = 0;

		private User32()
		{
		}

		/// <summary>
		/// A window message as the pump hands it over (the layout of the Win32 MSG).
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		internal struct NativeMessage
		{
			internal IntPtr Hwnd;
			internal int MessageId;
			internal IntPtr WParam;
			internal IntPtr LParam;
			internal int Time;
			internal int PointX;
			internal int PointY;
		}

		internal static readonly bool onMono = Type.GetType("Mono.Runtime") != null;

		#region message pump
		/// <summary>
		/// Blocks until a message is waiting in this thread's queue.
		/// </summary>
		internal static bool WaitMessage()
		{
			if (!onMono)
			{
				return Win32WaitMessage();
			}
			MonoQueue queue = MonoQueue.Current;
			if (!queue.HasWaiting)
			{
				NativeMessage msg = new NativeMessage();
				if (!queue.Get(ref msg))
				{
					return false;
				}
				queue.PutBack(msg);
			}
			return true;
		}

		/// <summary>
		/// Looks at the next message; with PM_REMOVE in flags it is taken off the queue.
		/// </summary>
		internal static bool PeekMessage(ref NativeMessage msg, int hwnd, int filterMin, int filterMax, int flags)
		{
			if (!onMono)
			{
				return Win32PeekMessage(ref msg, new IntPtr(hwnd), filterMin, filterMax, flags);
			}
			return MonoQueue.Current.Peek(ref msg, ((uint)flags & PM_REMOVE) != 0);
		}

		/// <summary>
		/// Takes the next message off the queue, waiting for one; false for WM_QUIT.
		/// </summary>
		internal static bool GetMessage(ref NativeMessage msg, int hwnd, int filterMin, int filterMax)
		{
			if (!onMono)
			{
				return Win32GetMessage(ref msg, new IntPtr(hwnd), filterMin, filterMax) > 0;
			}
			return MonoQueue.Current.Get(ref msg);
		}

		internal static bool TranslateMessage(ref NativeMessage msg)
		{
			if (!onMono)
			{
				return Win32TranslateMessage(ref msg);
			}
			return MonoQueue.Translate(ref msg);
		}

		internal static IntPtr DispatchMessage(ref NativeMessage msg)
		{
			if (!onMono)
			{
				return Win32DispatchMessage(ref msg);
			}
			return MonoQueue.Dispatch(ref msg);
		}

		/// <summary>
		/// This thread's queue in Mono's Windows Forms driver, reached through the driver's own
		/// message functions. A message taken to see that one is waiting is kept and handed out
		/// first.
		/// </summary>
		private sealed class MonoQueue
		{
			private static readonly Type xplatUI = typeof(Form).Assembly.GetType("System.Windows.Forms.XplatUI");
			private static readonly Type msgType = typeof(Form).Assembly.GetType("System.Windows.Forms.MSG");
			private static readonly BindingFlags statics = BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
			private static readonly BindingFlags fields = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;
			private static readonly MethodInfo startLoop = xplatUI.GetMethod("StartLoop", statics);
			private static readonly MethodInfo getMessage = xplatUI.GetMethod("GetMessage", statics);
			private static readonly MethodInfo peekMessage = xplatUI.GetMethod("PeekMessage", statics);
			private static readonly MethodInfo translateMessage = xplatUI.GetMethod("TranslateMessage", statics);
			private static readonly MethodInfo dispatchMessage = xplatUI.GetMethod("DispatchMessage", statics);

			[ThreadStatic]
			private static MonoQueue current;

			private readonly object queueId;
			private NativeMessage waiting;
			private bool hasWaiting;

			private MonoQueue()
			{
				queueId = startLoop.Invoke(null, new object[] { Thread.CurrentThread });
			}

			internal static MonoQueue Current
			{
				get
				{
					if (current == null)
					{
						current = new MonoQueue();
					}
					return current;
				}
			}

			internal bool HasWaiting
			{
				get { return hasWaiting; }
			}

			internal void PutBack(NativeMessage msg)
			{
				waiting = msg;
				hasWaiting = true;
			}

			internal bool Get(ref NativeMessage msg)
			{
				if (hasWaiting)
				{
					msg = waiting;
					hasWaiting = false;
					return msg.MessageId != 0x0012;
				}
				object[] args = new object[] { queueId, Activator.CreateInstance(msgType), IntPtr.Zero, 0, 0 };
				bool result = (bool)getMessage.Invoke(null, args);
				msg = FromMono(args[1]);
				return result;
			}

			internal bool Peek(ref NativeMessage msg, bool remove)
			{
				if (hasWaiting)
				{
					msg = waiting;
					hasWaiting = !remove;
					return true;
				}
				// The driver only takes messages off its queue: one looked at without removing it
				// is kept here and handed out first.
				object[] args = new object[] { queueId, Activator.CreateInstance(msgType), IntPtr.Zero, 0, 0, PM_REMOVE };
				if (!(bool)peekMessage.Invoke(null, args))
				{
					return false;
				}
				msg = FromMono(args[1]);
				if (!remove)
				{
					PutBack(msg);
				}
				return true;
			}

			internal static bool Translate(ref NativeMessage msg)
			{
				object[] args = new object[] { ToMono(msg) };
				return (bool)translateMessage.Invoke(null, args);
			}

			internal static IntPtr Dispatch(ref NativeMessage msg)
			{
				object[] args = new object[] { ToMono(msg) };
				return (IntPtr)dispatchMessage.Invoke(null, args);
			}

			private static NativeMessage FromMono(object monoMsg)
			{
				NativeMessage msg = new NativeMessage();
				msg.Hwnd = (IntPtr)msgType.GetField("hwnd", fields).GetValue(monoMsg);
				msg.MessageId = Convert.ToInt32(msgType.GetField("message", fields).GetValue(monoMsg));
				msg.WParam = (IntPtr)msgType.GetField("wParam", fields).GetValue(monoMsg);
				msg.LParam = (IntPtr)msgType.GetField("lParam", fields).GetValue(monoMsg);
				msg.Time = unchecked((int)(uint)msgType.GetField("time", fields).GetValue(monoMsg));
				return msg;
			}

			private static object ToMono(NativeMessage msg)
			{
				object monoMsg = Activator.CreateInstance(msgType);
				FieldInfo message = msgType.GetField("message", fields);
				msgType.GetField("hwnd", fields).SetValue(monoMsg, msg.Hwnd);
				message.SetValue(monoMsg, Enum.ToObject(message.FieldType, msg.MessageId));
				msgType.GetField("wParam", fields).SetValue(monoMsg, msg.WParam);
				msgType.GetField("lParam", fields).SetValue(monoMsg, msg.LParam);
				msgType.GetField("time", fields).SetValue(monoMsg, unchecked((uint)msg.Time));
				return monoMsg;
			}
		}
		#endregion

		#region windows
		/// <summary>
		/// Shows or hides a window; shown it is not activated (SW_SHOWNOACTIVATE).
		/// </summary>
		internal static bool ShowWindow(IntPtr hWnd, uint nCmdShow)
		{
			if (!onMono)
			{
				return Win32ShowWindow(hWnd, nCmdShow);
			}
			Control control = Control.FromHandle(hWnd);
			if (control == null)
			{
				return false;
			}
			bool wasVisible = control.Visible;
			if (nCmdShow == SW_HIDE)
			{
				control.Visible = false;
			}
			else
			{
				ShowNoActivate(control);
			}
			return wasVisible;
		}

		/// <summary>
		/// Mono's Form takes the focus when it is shown, which a disabled window can't: the window
		/// is shown disabled, so the focus stays where it was (as with SW_SHOWNOACTIVATE), and on
		/// top of the windows it was made before (X maps a window where it was made in the stack).
		/// </summary>
		private static void ShowNoActivate(Control control)
		{
			if (control.Visible)
			{
				return;
			}
			bool enabled = control.Enabled;
			control.Enabled = false;
			control.Visible = true;
			control.BringToFront();
			control.Enabled = enabled;
		}

		/// <summary>
		/// Places and sizes a window, and shows (without activating it, the bars ask no other way) or
		/// hides it as the flags ask.
		/// </summary>
		internal static bool SetWindowPos(IntPtr hWnd, int hWndInsertAfter, int x, int y, int cx, int cy, uint flags)
		{
			if (!onMono)
			{
				return Win32SetWindowPos(hWnd, new IntPtr(hWndInsertAfter), x, y, cx, cy, flags);
			}
			Control control = Control.FromHandle(hWnd);
			if (control == null)
			{
				return false;
			}
			if ((flags & SWP_NOMOVE) == 0)
			{
				control.Location = new System.Drawing.Point(x, y);
			}
			if ((flags & SWP_NOSIZE) == 0)
			{
				control.Size = new System.Drawing.Size(cx, cy);
			}
			if ((flags & SWP_SHOWWINDOW) != 0)
			{
				ShowNoActivate(control);
			}
			else if ((flags & SWP_HIDEWINDOW) != 0)
			{
				control.Visible = false;
			}
			return true;
		}

		/// <summary>
		/// The state of a key; bit 0 is the toggle state of CapsLock, NumLock and Insert.
		/// </summary>
		internal static short GetKeyState(int virtualKey)
		{
			if (!onMono)
			{
				return Win32GetKeyState(virtualKey);
			}
			try
			{
				return (short)(Control.IsKeyLocked((Keys)virtualKey) ? 1 : 0);
			}
			catch (NotSupportedException)
			{
				return 0;
			}
		}

		/// <summary>
		/// Gives the keyboard focus to a window; a zero handle takes it away from the active
		/// form's control.
		/// </summary>
		internal static IntPtr SetFocus(IntPtr hWnd)
		{
			if (!onMono)
			{
				return Win32SetFocus(hWnd);
			}
			Control control = Control.FromHandle(hWnd);
			if (control != null)
			{
				control.Focus();
			}
			else if (hWnd == IntPtr.Zero && Form.ActiveForm != null)
			{
				Form.ActiveForm.ActiveControl = null;
			}
			return IntPtr.Zero;
		}
		#endregion

		#region user32
		[DllImport("user32.dll", EntryPoint = "WaitMessage")]
		private static extern bool Win32WaitMessage();

		[DllImport("user32.dll", EntryPoint = "PeekMessage")]
		private static extern bool Win32PeekMessage(ref NativeMessage msg, IntPtr hWnd, int filterMin, int filterMax, int flags);

		[DllImport("user32.dll", EntryPoint = "GetMessage")]
		private static extern int Win32GetMessage(ref NativeMessage msg, IntPtr hWnd, int filterMin, int filterMax);

		[DllImport("user32.dll", EntryPoint = "TranslateMessage")]
		private static extern bool Win32TranslateMessage(ref NativeMessage msg);

		[DllImport("user32.dll", EntryPoint = "DispatchMessage")]
		private static extern IntPtr Win32DispatchMessage(ref NativeMessage msg);

		[DllImport("user32.dll", EntryPoint = "ShowWindow")]
		private static extern bool Win32ShowWindow(IntPtr hWnd, uint nCmdShow);

		[DllImport("user32.dll", EntryPoint = "SetWindowPos")]
		private static extern bool Win32SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int x, int y, int cx, int cy, uint flags);

		[DllImport("user32.dll", EntryPoint = "GetKeyState")]
		private static extern short Win32GetKeyState(int virtualKey);

		[DllImport("user32.dll", EntryPoint = "SetFocus")]
		private static extern IntPtr Win32SetFocus(IntPtr hWnd);
		#endregion
	}
}
