using System.ComponentModel;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The options of the EzMdi document tabs (UiToolbarManager.EzMdiOptions): their tabs, and
	/// what the tab strip does with tabs that don't fit.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class EzMdiStyle
	{
		private OverflowStyles overflowStyle = OverflowStyles.Arrows;
		private TabOptions tabs = new TabOptions(TabPositions.Top);

		/// <param name="manager">The manager whose options these are.</param>
		public EzMdiStyle(UiToolbarManager manager)
		{
		}

		[DefaultValue(OverflowStyles.Arrows), Description("Gets or sets what the tab strip does with tabs that don't fit.")]
		public OverflowStyles OverflowStyle
		{
			get { return overflowStyle; }
			set { overflowStyle = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Description("The tabs of the documents.")]
		public TabOptions Tabs
		{
			get { return tabs; }
		}

		public override string ToString()
		{
			return string.Empty;
		}
	}
}
