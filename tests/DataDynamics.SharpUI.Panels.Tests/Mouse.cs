/*
 * Replays a left click on a control by calling its protected mouse handlers through reflection, in
 * the order a window delivers them, then pumps messages once.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Panels.Tests
{
	/// <summary>
	/// Hands a control's own mouse handlers a left click (move there, press, release), as the
	/// window would.
	/// </summary>
	internal static class Mouse
	{
		private static void Raise(Control control, string handler, MouseButtons button, Point point)
		{
			// The lookup asks for the overload taking MouseEventArgs; the move carries no button
			// and a click count of zero, while press and release carry a count of one.
			MethodInfo method = control.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic, null, new Type[] { typeof(MouseEventArgs) }, null);
			method.Invoke(control, new object[] { new MouseEventArgs(button, button == MouseButtons.None ? 0 : 1, point.X, point.Y, 0) });
		}

		public static void Click(Control control, Point point)
		{
			Raise(control, "OnMouseMove", MouseButtons.None, point);
			Raise(control, "OnMouseDown", MouseButtons.Left, point);
			Raise(control, "OnMouseUp", MouseButtons.Left, point);
			Application.DoEvents();
		}

		public static void Click(Control control, Rectangle area)
		{
			// Finds the rectangle's centre by integer division, so (10, 20, 30, 10) gives (25,
			// 25).
			Click(control, new Point(area.Left + area.Width / 2, area.Top + area.Height / 2));
		}
	}
}
