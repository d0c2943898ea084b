using System.ComponentModel;
using System.Drawing;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// The tabs' colours under the names a form's designer sets. The gradient colours and the
	/// selected tab's frame are the tab styles' own: a gradient colour turns the tab's fill into a
	/// top to bottom gradient. FlatBorderColor frames the tabs in the flat look, which otherwise
	/// frames them in a dark shade of the back colour.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class UiTabAppearance
	{
		private UiTabView _tabView;
		private Color _flatBorderColor = Color.Empty;

		internal UiTabAppearance(UiTabView tabView)
		{
			_tabView = tabView;
		}

		public Color FlatBorderColor
		{
			get { return _flatBorderColor; }
			set
			{
				_flatBorderColor = value;
				_tabView.Invalidate();
			}
		}

		public Color GradientColor1
		{
			get { return _tabView.Styles.TabStyle.Normal.BackOptions.GradientOptions.StartColor; }
			set { SetGradient(_tabView.Styles.TabStyle.Normal, value, GradientColor2); }
		}

		public Color GradientColor2
		{
			get { return _tabView.Styles.TabStyle.Normal.BackOptions.GradientOptions.EndColor; }
			set { SetGradient(_tabView.Styles.TabStyle.Normal, GradientColor1, value); }
		}

		public Color SelectedGradientColor1
		{
			get { return _tabView.Styles.SelectedTabStyle.Normal.BackOptions.GradientOptions.StartColor; }
			set { SetGradient(_tabView.Styles.SelectedTabStyle.Normal, value, SelectedGradientColor2); }
		}

		public Color SelectedGradientColor2
		{
			get { return _tabView.Styles.SelectedTabStyle.Normal.BackOptions.GradientOptions.EndColor; }
			set { SetGradient(_tabView.Styles.SelectedTabStyle.Normal, SelectedGradientColor1, value); }
		}

		public Color SelectedBorderColor
		{
			get { return _tabView.Styles.SelectedTabStyle.Normal.Border.Color; }
			set { _tabView.Styles.SelectedTabStyle.Normal.Border.Color = value; }
		}

		public Color SelectedHotBorderColor
		{
			get { return _tabView.Styles.SelectedTabStyle.Hot.Border.Color; }
			set { _tabView.Styles.SelectedTabStyle.Hot.Border.Color = value; }
		}

		private static void SetGradient(UiStyle style, Color start, Color end)
		{
			style.BackOptions.GradientOptions.StartColor = start;
			style.BackOptions.GradientOptions.EndColor = end;
			style.BackOptions.Style = FillStyle.GradientVertical;
		}
	}

	/// <summary>
	/// The colours of the pages' titles and title buttons under the names a form's designer sets.
	/// A page's title stands on its tab, and its title button is the close button, so they are the
	/// tab style's and the tab button style's fore colours: hot while the mouse is over them,
	/// pressed (the styles' Focused look) while it is held down.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class UiPageAppearance
	{
		private UiTabView _tabView;

		internal UiPageAppearance(UiTabView tabView)
		{
			_tabView = tabView;
		}

		public Color TitleForegroundHot
		{
			get { return _tabView.Styles.TabStyle.Hot.ForeColor; }
			set { _tabView.Styles.TabStyle.Hot.ForeColor = value; }
		}

		public Color TitleForegroundPressed
		{
			get { return _tabView.Styles.TabStyle.Focused.ForeColor; }
			set { _tabView.Styles.TabStyle.Focused.ForeColor = value; }
		}

		public Color TitleButtonForegroundHot
		{
			get { return _tabView.Styles.TabButtonStyle.Hot.ForeColor; }
			set { _tabView.Styles.TabButtonStyle.Hot.ForeColor = value; }
		}

		public Color TitleButtonForegroundPressed
		{
			get { return _tabView.Styles.TabButtonStyle.Focused.ForeColor; }
			set { _tabView.Styles.TabButtonStyle.Focused.ForeColor = value; }
		}
	}
}
