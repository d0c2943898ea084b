using System;
using System.ComponentModel;
using System.Windows.Forms;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	///<summary>
	/// A definition of a Container for UiGroups.
	///</summary>
	[Description("A definition of a Container for UiGroups.")]
	public abstract class UiGroupContainer : UserControl, ISupportInitialize
	{
		/// <summary>
		/// Gets or sets the animation to use when a Group is expanded or collapsed.
		/// </summary>
		[DefaultValue(AnimationType.None)]
		[Description("Gets or sets the animation to use when a Group is expanded or collapsed.")]
		[Localizable(true)]
		public AnimationType Animation
		{
			get { return animation; }
			set { animation = value; }
		}

		/// <summary>
		/// Gets or sets if the groups in this container will automatically expand durring a drag.
		/// </summary>
		[DefaultValue(true)]
		[Description("Gets or sets if the groups in this container will automatically expand durring a drag.")]
		[Localizable(true)]
		public bool ExpandOnHover
		{
			get { return expandHovers; }
			set { expandHovers = value; }
		}

		/// <summary>
		/// Gets or sets if the user can edit the label when double clicked.
		/// </summary>
		[DefaultValue(false)]
		[Description("Gets or sets if the user can edit the label when double clicked.")]
		[Localizable(true)]
		public bool AllowLabelEdit
		{
			get { return labelEdits; }
			set { labelEdits = value; }
		}

		/// <summary>
		/// Gets or sets the StyleManager associated with this container.
		/// </summary>
		[DefaultValue(null)]
		[Category("Appearance")]
		[Description("Gets or sets the StyleManager associated with this container.")]
		public virtual UiStyleManager StyleManager
		{
			set
			{
				// The Disposed handler is moved from the old manager to the new one so a disposed
				// manager only clears this container while still assigned.
				if (styleManager != null)
					styleManager.Disposed -= new EventHandler(styleManager_Disposed);
				styleManager = value;
				if (styleManager != null)
				{
					// Connects before subscribing; during designer initialisation this also runs
					// again from EndInit.
					ConnectToStyleManager();
					styleManager.Disposed += new EventHandler(styleManager_Disposed);
				}
			}

			get { return styleManager; }
		}

		/// <summary>
		/// Method of assigning a style manager to this container.
		/// </summary>
		[Description("Method of assigning a style manager to this container.")]
		protected abstract void ConnectToStyleManager();

		///<summary>
		/// Lets us know when our style manager was disposed so we can release it.
		///</summary>
		private void styleManager_Disposed(object sender, System.EventArgs e)
		{
			// Going through the setter unhooks the handler and leaves StyleManager null;
			// ConnectToStyleManager is not called for null.
			StyleManager = null;
		}

		void ISupportInitialize.BeginInit()
		{
			// AllowUpdate stays false between BeginInit and EndInit so derived code can skip work
			// while properties are still being set in any order.
			allowUpdate = false;
			this.SuspendLayout();
		}

		void ISupportInitialize.EndInit()
		{
			allowUpdate = true;
			// Style connection is repeated after all properties are set, since StyleManager may
			// have been assigned before the other properties it depends on.
			ConnectToStyleManager();	//	now that we are initialized, make sure the container is connected to the style manager
			// ResumeLayout(true) forces the layout that was held back during initialisation.
			this.ResumeLayout(true);
		}

		///<summary>
		/// Gets whether this control is not supposed to update until EndInit() is called.
		///</summary>
		[Description("Gets whether this control is not supposed to update until EndInit() is called.")]
		protected bool AllowUpdate
		{
			get { return allowUpdate; }
		}

		/// <summary>
		/// Gets or sets the how the Container and the groups are to be painted.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets the how the Container and the groups are to be painted.")]
		[Localizable(true)]
		public virtual UiFlatStyle FlatStyle
		{
			get { return flatStyle; }
			set { flatStyle = value; }
		}

		UiFlatStyle flatStyle = UiFlatStyle.System;
		bool expandHovers = true;
		bool labelEdits = false;
		AnimationType animation;
		bool allowUpdate = true;
		UiStyleManager styleManager = null;
	}
}
