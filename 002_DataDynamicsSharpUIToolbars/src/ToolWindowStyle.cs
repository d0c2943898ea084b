using System.ComponentModel;
using System.Drawing;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The options of the tool windows (UiToolbarManager.ToolWindowOptions): how a dragged pane
	/// shows where it will dock (a translucent area of AlphaDockColor and AlphaDockOpacity, and
	/// the dock stickers), whether a splitter shows a tracking bar while it is dragged, and the
	/// tabs of the panes.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class ToolWindowStyle
	{
		private Color alphaDockColor = SystemColors.Highlight;
		private double alphaDockOpacity = 0.5;
		private bool enableAlphaDocking = false;
		private bool enableDockStickers = true;
		private bool enableSplitterTracker = true;
		private TabOptions tabs = new TabOptions(TabPositions.Bottom);

		/// <param name="manager">The manager whose options these are.</param>
		public ToolWindowStyle(UiToolbarManager manager)
		{
		}

		[Description("Gets or sets the color of the area a dragged pane will dock to.")]
		public Color AlphaDockColor
		{
			get { return alphaDockColor; }
			set { alphaDockColor = value; }
		}

		[DefaultValue(0.5), Description("Gets or sets the opacity (0 to 1) of the area a dragged pane will dock to.")]
		public double AlphaDockOpacity
		{
			get { return alphaDockOpacity; }
			set { alphaDockOpacity = value; }
		}

		[DefaultValue(false), Description("Gets or sets whether a dragged pane shows where it will dock as a translucent area.")]
		public bool EnableAlphaDocking
		{
			get { return enableAlphaDocking; }
			set { enableAlphaDocking = value; }
		}

		[DefaultValue(true), Description("Gets or sets whether dock stickers show while a pane is dragged.")]
		public bool EnableDockStickers
		{
			get { return enableDockStickers; }
			set { enableDockStickers = value; }
		}

		[DefaultValue(true), Description("Gets or sets whether a dragged splitter shows a tracking bar and resizes the panes when it is dropped.")]
		public bool EnableSplitterTracker
		{
			get { return enableSplitterTracker; }
			set { enableSplitterTracker = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Description("The tabs of the tool windows.")]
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
