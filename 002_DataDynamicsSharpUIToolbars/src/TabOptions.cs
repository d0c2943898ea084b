using System.ComponentModel;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The side of a pane its tabs are drawn on.
	/// </summary>
	public enum TabPositions
	{
		Top,
		Bottom,
		Left,
		Right
	}

	/// <summary>
	/// How the tabs of the tool windows, or of the EzMdi documents, look: their side, style and
	/// shape, whether they show the windows' icons and whether they can be dragged to reorder.
	/// The renderers and tabbed panes read them; the layout saves and loads them.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class TabOptions
	{
		private bool allowTabReorder = true;
		private bool isTabAngled = false;
		private bool showIcons = true;
		private TabPositions position;
		private TabStyles style = TabStyles.OfficeXP;

		public TabOptions() : this(TabPositions.Bottom)
		{
		}

		public TabOptions(TabPositions position)
		{
			this.position = position;
		}

		[DefaultValue(true), Description("Gets or sets whether the tabs can be dragged to a new order.")]
		public bool AllowTabReorder
		{
			get { return allowTabReorder; }
			set { allowTabReorder = value; }
		}

		[DefaultValue(false), Description("Gets or sets whether the tabs are drawn with angled sides.")]
		public bool IsTabAngled
		{
			get { return isTabAngled; }
			set { isTabAngled = value; }
		}

		[DefaultValue(true), Description("Gets or sets whether the tabs show the windows' icons.")]
		public bool ShowIcons
		{
			get { return showIcons; }
			set { showIcons = value; }
		}

		[Description("Gets or sets the side the tabs are drawn on.")]
		public TabPositions Position
		{
			get { return position; }
			set { position = value; }
		}

		[DefaultValue(TabStyles.OfficeXP), Description("Gets or sets the look of the tabs.")]
		public TabStyles Style
		{
			get { return style; }
			set { style = value; }
		}

		public override string ToString()
		{
			return string.Empty;
		}
	}
}
