/*
 * Defines the argument types for toolbar manager events. Each one derives from
 * ToolbarManagerEventArgs, whose Cancel flag starts false and can be set by handlers. Each
 * subclass adds the object the event is about: a tool and command, a band, a form or a control.
 * The constructors are internal, so only this assembly creates the arguments. Where a
 * parameterless constructor exists, it leaves the carried objects null.
 */
using System;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	public class ToolbarManagerEventArgs : EventArgs
	{
        private bool cancel = false;
		public bool Cancel { get { return cancel; } set{ cancel = value; } }

		public ToolbarManagerEventArgs()
		{
		}
	}

	public class ToolClickEventArgs : ToolbarManagerEventArgs
	{
		private Tool tool;
		private Command cmd;
        private bool handled = false;
        private GeneratedByTypes generated;

        internal ToolClickEventArgs(Tool toolArg, GeneratedByTypes gbt)
		{
			this.tool = toolArg;
			// The command is read from the tool at construction, so a later change to the tool's
			// Command does not appear in this Command property.
			this.cmd = toolArg.Command;
            generated = gbt;
		}

        internal ToolClickEventArgs(Command cmdArg, GeneratedByTypes gbt)
        {
            // Clicks raised for a command alone carry no tool, so handlers must check Tool for
            // null.
            this.tool = null;
            this.cmd = cmdArg;
            generated = gbt;
        }

		/// <summary>
		/// Generated is not assigned here and keeps its type's default value.
		/// </summary>
		internal ToolClickEventArgs()
		{
			this.tool = null;
			this.cmd = null;
		}
        
		public Tool Tool {get {return tool;}}
		public Command Command {get {return cmd;}}
        /// <summary>
        /// Handled is kept apart from the inherited Cancel flag; both start false.
        /// </summary>
        public bool Handled { get { return handled; } set { handled = value; } }
        public GeneratedByTypes Generated {get {return generated;}}
	}

	public class BandEventArgs : ToolbarManagerEventArgs
	{
		private Band band;

		internal BandEventArgs(Band bandArg)
		{
			this.band = bandArg;
		}

		internal BandEventArgs()
		{
			this.band = null;
		}

		public Band Band {get {return band;}}
	}

	public class CustomizeEventArgs : ToolbarManagerEventArgs
	{
		private Form form;

		internal CustomizeEventArgs(Form form)
		{
			this.form = form;
		}

		internal CustomizeEventArgs()
		{
			this.form = null;
		}

		public Form Form {get {return form;}}
	}

	public class CustomizeToolEventArgs : ToolbarManagerEventArgs
	{
		private Tool tool;
		private Command cmd;

		internal CustomizeToolEventArgs(Tool tool, Command command)
		{
			this.tool = tool;
			this.cmd = command;
		}

		internal CustomizeToolEventArgs()
		{
			this.tool = null;
			this.cmd = null;
		}

		public Tool Tool {get {return tool;}}
		public Command Command {get {return cmd;}}
	}

	public class CustomizationHelpEventArgs : ToolbarManagerEventArgs
	{
		private Control _ctrl;

		internal CustomizationHelpEventArgs(Control control)
		{
			this._ctrl = control;
		}

		public Control Control {get {return _ctrl;}}
	}
}
