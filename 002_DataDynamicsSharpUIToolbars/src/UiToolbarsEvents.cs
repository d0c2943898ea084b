/*
 * Defines an event argument that wraps a Component and a drag payload built from either a Command
 * or a Tool. The unused drag member stays null, so receivers check which property is set.
 */
using System;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;

namespace DataDynamics.SharpUI.Toolbars
{
	public class TbmComponentEventArgs : EventArgs
	{
		private System.ComponentModel.Component _c;
		internal TbmComponentEventArgs(System.ComponentModel.Component c)
		{
			this._c = c;
		}

		public Component Component {get {return this._c;}}
	}

	public class TbmDragObject
	{
		protected Tool tool;
		protected Command command;

		public TbmDragObject(Command cmd)
		{
			command = cmd;
		}

		public TbmDragObject(Tool tool)
		{
			this.tool = tool;
		}

		public Tool Tool {get {return tool;}}
		public Command Command {get {return command;}}
	}
}
