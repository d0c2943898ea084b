using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	///<summary>
	/// An abstract definition of a Group that is contained in a UiGroupContainer.
	/// </summary>
	[Description("An abstract definition of a Group that is contained in a UiGroupContainer.")]
	[DefaultProperty("Text")]
	public abstract class UiGroup
	{
		///<summary>
		/// Gets or sets the Text associated with this group.
		/// </summary>
		[Description("Gets or sets the Text associated with this group.")]
		[DefaultValue(null)]
		[Localizable(true)]
		public string Text
		{
			get { return text; }
			set { text = value; }
		}

		///<summary>
		/// Gets or sets the user-defined data associated with this group.
		/// </summary>
		[Description("Gets or sets the user-defined data associated with this group.")]
		[DefaultValue(null)]
		[TypeConverter(typeof(StringConverter))]
		public object Tag
		{
			get { return _tag; }
			set { _tag = value; }
		}

		object _tag;

		///<summary>
		/// Definition of the method to layout a group.
		/// </summary>
		[Description("Definition of the method to layout a group.")]
		protected internal abstract bool UpdateLayout(Point point, Size size, Graphics g,
			bool horizontal, UiStyleInfo styleInfo);

		/// <summary>
		/// Gets or sets the Control that is displayed in this Group.
		/// </summary>
		[Description("Gets or sets the Control that is displayed in this Group.")]
		[TypeConverter(typeof(HostedControlConverter))]
		[DefaultValue(null)]
		public virtual Control HostedControl
		{
			// Assigning the control already hosted does nothing, so handlers are never attached
			// twice.
			set
			{
				if (hostedControl == value)
					return;
				// First assignment: nothing to release, so the new control is docked to none,
				// reparented and hooked up; a null value here would throw.
				if (hostedControl == null)
				{
					hostedControl = value;
					hostedControl.Visible = true;
					hostedControl.Dock = DockStyle.None; //	set the dock style to none, to prevent all sort of problems
					// Windows Forms refuses to parent a top-level form, so TopLevel is cleared
					// before Parent is set.
					if (hostedControl is Form && (hostedControl as Form).TopLevel == true)	//	if hosting a form, it can not be TopLevel
						(hostedControl as Form).TopLevel = false;	//	must be done in that order
					//	out of fairness, we make sure our parent is null if it is currently our parent
					if (hostedControl.Parent == parent)
						hostedControl.Parent = null;
					// Parenting to the group's container may be null until the group is added to
					// one; the Parent setter reparents later.
					hostedControl.Parent = parent;
					if (hostedControl is UiItemsView)
						(hostedControl as UiItemsView).Group = this;
					hostedControl.BringToFront();
					// These three handlers are removed in the else branch, so every control that
					// gets them must pass through that branch to lose them.
					hostedControl.ParentChanged += new EventHandler(hostedControlParentChanged);
					hostedControl.Disposed += new EventHandler(hostedControlDisposed);
					hostedControl.GotFocus += new EventHandler(hostedControlGotFocus);
				}
				else
				{
					//remove events
					hostedControl.ParentChanged -= new EventHandler(hostedControlParentChanged); //	remove the changed event
					hostedControl.Disposed -= new EventHandler(hostedControlDisposed);	//	remove the control disposed event
					hostedControl.GotFocus -= new EventHandler(hostedControlGotFocus);
					// The released control is handed to the container's own parent when one
					// exists, so it stays on the form instead of vanishing.
					if (parent != null && parent.Parent != null)
					{
						hostedControl.Dock = DockStyle.None;
						hostedControl.Parent = parent.Parent;	//	if the group is disposed, we throw the hostedControl back at the container
						hostedControl.Visible = true;
						hostedControl.BringToFront();
					}
					else
						hostedControl.Parent = null;	//	remove the hosted control
					// From here the new value may be null, which leaves the group empty after the
					// old control was released.
					hostedControl = value;
					if (hostedControl != null)
					{
						hostedControl.Visible = true;
						if (hostedControl is Form && (hostedControl as Form).TopLevel == true)	//	if hosting a form, it can not be TopLevel
							(hostedControl as Form).TopLevel = false; //	must be done in that order
						hostedControl.Parent = parent;
						if (hostedControl is UiItemsView)
							(hostedControl as UiItemsView).Group = this;
						//	set the new events
						hostedControl.ParentChanged += new EventHandler(hostedControlParentChanged);
						hostedControl.Disposed += new EventHandler(hostedControlDisposed);
						hostedControl.GotFocus += new EventHandler(hostedControlGotFocus);
						hostedControl.Dock = DockStyle.None;
					}
				}
			}

			get { return hostedControl; }
		}

		///<summary>
		/// Lets us know when our host was disposed so we can release it.
		/// </summary>
		private void hostedControlDisposed(object sender, System.EventArgs e)
		{
			// The handlers stay attached to the disposed control; only the reference is dropped so
			// the group does not dispose it again.
			if (hostedControl != null && hostedControl.Equals(sender))
				hostedControl = null;	//	we don't want to dispose it, so just null it
		}

		///<summary>
		/// Lets us know when our host's parent changed so we can
		///  remove it from the group.
		///</summary>
		private void hostedControlParentChanged(object sender, System.EventArgs e)
		{
			if (hostedControl == null)
				return;
			// The control is released only once the group has a parent and the control moved
			// somewhere else, so reparenting done before the group is placed keeps it.
			if (sender is Control && hostedControl.Equals(sender))
				if (this.Parent != null)
				{
					if (hostedControl.Parent == null || !Parent.Equals(hostedControl.Parent))
					{
						// Only this handler is removed here; Disposed and GotFocus remain
						// subscribed on the released control.
						hostedControl.ParentChanged -= new EventHandler(hostedControlParentChanged);
						hostedControl = null;
					}
				}
		}

		/// <summary>
		/// Handles the hosted control receiving focus.
		/// </summary>
		private void hostedControlGotFocus(object sender, System.EventArgs e)
		{
		}

		internal DrawState DrawState
		{
			get { return drawState; }
			set { drawState = value; }
		}

		internal Control Parent
		{
			get { return parent; }
			set
			{
				parent = value;
				// Keeps an already hosted control under the group's new parent; a null parent
				// detaches it.
				if (hostedControl != null && hostedControl.Parent != parent)
					hostedControl.Parent = parent;
			}
		}
		Control parent = null, hostedControl = null;
		private string text = "UiGroup";
		private DrawState drawState;
	}
}
