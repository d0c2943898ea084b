using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;
using Xunit;

// The controls share one evaluation banner and one message loop: the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// Tests of controls on forms: the evaluation host is up before a test makes its controls.
	/// </summary>
	public abstract class FormTests
	{
		protected FormTests()
		{
			Ui.EnsureHost();
		}
	}

	/// <summary>
	/// Shows controls on a form and drives them as a user does: mouse, keys and the protected
	/// handlers Windows Forms calls.
	/// </summary>
	internal static class Ui
	{
		private static Form host;

		/// <summary>
		/// The controls run unlicensed: the first one shown brings up the evaluation banner, which
		/// follows the form it was shown for and asks for a licence when that form closes. That
		/// form is a host kept open for the whole run.
		/// </summary>
		public static void EnsureHost()
		{
			if (host != null)
				return;
			host = new Form();
			host.Text = "Evaluation host";
			host.Show();
			host.Controls.Add(new UiLabel());
			Application.DoEvents();
		}

		public static Form Show(params Control[] controls)
		{
			EnsureHost();
			Form form = new Form();
			form.ClientSize = new Size(400, 300);
			int top = 5;
			foreach (Control control in controls)
			{
				control.Location = new Point(5, top);
				top += control.Height + 5;
				form.Controls.Add(control);
			}
			form.Show();
			Pump();
			return form;
		}

		public static void Pump()
		{
			for (int i = 0; i < 3; i++)
				Application.DoEvents();
		}

		/// <summary>
		/// Calls a protected or private method of a control, as Windows Forms would.
		/// </summary>
		public static object Call(object target, string method, params object[] args)
		{
			for (Type type = target.GetType(); type != null; type = type.BaseType)
			{
				foreach (MethodInfo m in type.GetMethods(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly))
				{
					if (m.Name == method && m.GetParameters().Length == args.Length)
					{
						try
						{
							return m.Invoke(target, args);
						}
						catch (TargetInvocationException e)
						{
							System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
						}
					}
				}
			}
			throw new MissingMethodException(target.GetType().Name, method);
		}

		/// <summary>
		/// A private field of an object, as its own code sees it.
		/// </summary>
		public static object Field(object target, string name)
		{
			for (Type type = target.GetType(); type != null; type = type.BaseType)
			{
				FieldInfo field = type.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly);
				if (field != null)
					return field.GetValue(target);
			}
			throw new MissingFieldException(target.GetType().Name, name);
		}

		public static void Click(Control control, Point point)
		{
			Cursor.Position = control.PointToScreen(point);
			Call(control, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0));
			Call(control, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0));
			// Windows Forms raises Click itself only for controls with the standard click; the
			// others raise it from their mouse handlers.
			if ((bool)Call(control, "GetStyle", ControlStyles.StandardClick))
				Call(control, "OnClick", EventArgs.Empty);
			Pump();
		}

		public static void Key(Control control, Keys key)
		{
			Call(control, "OnKeyDown", new KeyEventArgs(key));
			Call(control, "OnKeyUp", new KeyEventArgs(key));
			Pump();
		}

		/// <summary>
		/// Types a character into a text box as the keyboard does: a WM_CHAR message.
		/// </summary>
		public static void Type(Control box, string text)
		{
			foreach (char c in text)
			{
				object[] args = { Message.Create(box.Handle, 0x0102, (IntPtr)c, IntPtr.Zero) };
				box.GetType().GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(box, args);
			}
			Pump();
		}

		/// <summary>
		/// A dialog key (arrows, pages, Home, End) as the form hands it to the focused control.
		/// </summary>
		public static bool DialogKey(Control control, Keys key)
		{
			bool handled = (bool)Call(control, "ProcessDialogKey", key);
			Pump();
			return handled;
		}

		/// <summary>
		/// The first visible control of a kind on the open forms (a drop-down's list or calendar).
		/// </summary>
		public static T FindOpen<T>() where T : Control
		{
			foreach (Form open in Application.OpenForms)
			{
				T found = Find<T>(open);
				if (found != null)
					return found;
			}
			return null;
		}

		private static T Find<T>(Control parent) where T : Control
		{
			foreach (Control control in parent.Controls)
			{
				if (control is T && control.Visible)
					return (T)control;
				T inner = Find<T>(control);
				if (inner != null)
					return inner;
			}
			return null;
		}

		/// <summary>
		/// Renders a control into a bitmap, as it paints on the screen.
		/// </summary>
		public static Bitmap Snapshot(Control control)
		{
			Bitmap bitmap = new Bitmap(control.Width, control.Height);
			control.DrawToBitmap(bitmap, new Rectangle(Point.Empty, control.Size));
			return bitmap;
		}
	}
}
