/*
 * A WinForms text box used inside toolbars. Its IsInputKey override keeps Tab, Shift+Tab and the
 * four arrow keys as input to the box itself, so the form does not use them to move focus.
 * AutoSize carries a designer default of false.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	[DesignTimeVisible(false), ToolboxItem(false)]
	public class DDTextBox : System.Windows.Forms.TextBox
	{
		[DefaultValue(false)]
		public override bool AutoSize
		{
			get
			{
				return base.AutoSize;
			}
			set
			{
				base.AutoSize = value;
			}
		}

		protected override bool IsInputKey(Keys keyData)
		{
			switch (keyData)
			{
				case Keys.Tab:
				case Keys.Left:
				case Keys.Right:
				case Keys.Up:
				case Keys.Down:
				case Keys.Tab | Keys.Shift:
					return true;
				default:
					break;
			}

			return base.IsInputKey(keyData);
		}

		/// <summary>
		/// Passes disposal on to the base text box.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
	}
}
