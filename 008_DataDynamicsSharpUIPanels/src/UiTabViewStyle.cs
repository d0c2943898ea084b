/*
 * Defines the five named panel styles of a tab view (background, tab, selected tab, tab button,
 * tab page) and builds their default appearance. Each style can be reached through a property,
 * through an index 0–4 or through a case-insensitive name. The tab, selected-tab and tab-button
 * Normal styles inherit through BaseStyle links from the background or tab style, so a change to a
 * base shows up in the styles built on it. Binary serialization stores the whole set as a single
 * XML string under the key "UiTabViewStyle", and the protected constructor rebuilds the defaults
 * before applying that XML.
 */
using System;
using System.Xml.Serialization;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Runtime.Serialization;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	public class UiTabViewStyle : UiPanelStylesBase, ISerializable
	{
		/// <summary>
		/// Must match the number of cases in the integer indexer, since Count returns it and the
		/// editor loops 0..Count−1.
		/// </summary>
		private const int MaxStyles = 5;

		private UiPanelStyle backgroundStyle = null;
		private UiPanelStyle tabStyle = null;
		private UiPanelStyle selectedTabStyle = null;
		private UiPanelStyle tabButtonStyle = null;
		private UiPanelStyle tabPageStyle = null;
		private string _className = "UiTabViewStyle";

		internal UiTabViewStyle() : base()
		{
			InitializeStyleSheets();
		}

		internal UiTabViewStyle(string className) : base()
		{
			InitializeStyleSheets();
		}

		/// <summary>
		/// this() already builds the defaults. They are built again after _className is read from
		/// the XML, so that FromXml then overlays stored values onto fresh sheets.
		/// </summary>
		protected UiTabViewStyle(SerializationInfo info, StreamingContext context) : this()
		{
			try
			{
				string xml = (string)info.GetValue("UiTabViewStyle", typeof(string));
				_className = UiStylesTypeConverter.GetClassNameFromXml (xml);
				InitializeStyleSheets();
				FromXml (xml);
			}
			catch (Exception)
			{
				throw;
			}
		}

		protected override void InitializeStyleSheets()
		{
			#region TabView Background
			// ButtonPart.Disabled requests a Disabled state beside Normal, which is why
			// Disabled.Border can be set just below.
			BackgroundStyle = new UiPanelStyle("TabView.Background", ButtonPart.Disabled);
			BackgroundStyle.Normal.Border.Style = BorderStyle.ThreeDSimple;
			BackgroundStyle.Normal.BackOptions.Style = FillStyle.Image;
			BackgroundStyle.Normal.BackOptions.ImageAlignment = ImageAlignment.FarBottom;
			BackgroundStyle.Normal.ForeColor = SystemColors.ControlText;
			TabPainter.ResetFont (BackgroundStyle.Normal.FontData);
			
			BackgroundStyle.Disabled.Border.Color = SystemColors.ControlDark;
			BackgroundStyle.Disabled.ForeColor = SystemColors.ControlDark;
			#endregion

			#region TabView Tab
			// Tabs get Hot and Focused states as well as Normal.
			TabStyle = new UiPanelStyle("TabView.Tab", ButtonPart.NormalOrHot | ButtonPart.Focused);

			TabStyle.Normal.BackOptions.Style = FillStyle.Image;
			TabStyle.Normal.ForeColor = SystemColors.ControlText;

			// BaseStyle links need their target created first, so Background must be built before
			// Tab, and Tab before SelectedTab.
			TabStyle.Normal.BaseStyle = BackgroundStyle.Normal;
			TabStyle.Normal.Border.Width = 1;
			TabStyle.Normal.Border.Color = Color.Black;
			TabPainter.ResetFont (TabStyle.Normal.FontData);
			TabStyle.Normal.Margin.Width = 3;
			#endregion

			#region TabView Selected Tab
			SelectedTabStyle = new UiPanelStyle("TabView.SelectedTab", ButtonPart.NormalOrHot);

			// The selected tab inherits everything from the normal tab and changes only its
			// margin.
			SelectedTabStyle.Normal.BaseStyle = TabStyle.Normal;

			SelectedTabStyle.Normal.Margin.Width = 3;
			#endregion

			#region TabView Tab Button
			TabButtonStyle = new UiPanelStyle("TabView.TabButton", ButtonPart.NormalOrHot | ButtonPart.Focused);

			TabButtonStyle.Normal.Border.Color = Color.Black;
			TabButtonStyle.Normal.Border.Width = 1;
			TabButtonStyle.Normal.Border.Style = BorderStyle.ThreeDSimple;
			TabButtonStyle.Normal.BaseStyle = BackgroundStyle.Normal;
			#endregion

			#region TabView Page
			// The tab page has only a Normal state.
			TabPageStyle = new UiPanelStyle("TabView.TabPage", ButtonPart.Normal);
			#endregion

			// Raised only after all five styles are assigned, so listeners see a complete set.
			OnStylesCreated (EventArgs.Empty);
		}

		/// <summary>
		/// Applies a fixed look to the given style: image fill anchored far-bottom, a 1-pixel 3D
		/// simple border in ControlDark, Control background and Highlight text.
		/// </summary>
		void CreateSheet(UiStyle backStyle)
		{
			backStyle.BackOptions.Style = FillStyle.Image;
			backStyle.BackOptions.ImageAlignment = ImageAlignment.FarBottom;
			backStyle.Border.Style = BorderStyle.ThreeDSimple;
			backStyle.Border.Width = 1;
			backStyle.Border.Color = SystemColors.ControlDark;
			backStyle.BackColor = SystemColors.Control;
			backStyle.ForeColor = SystemColors.Highlight;
		}

		#region Properties
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Description("")]
		public UiPanelStyle BackgroundStyle
		{
			get { return backgroundStyle; }
			set { backgroundStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Description("")]
		public UiPanelStyle TabStyle
		{
			get { return tabStyle; }
			set { tabStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Description("")]
		public UiPanelStyle SelectedTabStyle
		{
			get { return selectedTabStyle; }
			set { selectedTabStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Description("")]
		public UiPanelStyle TabButtonStyle
		{
			get { return tabButtonStyle; }
			set { tabButtonStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Description("")]
		public UiPanelStyle TabPageStyle
		{
			get { return tabPageStyle; }
			set { tabPageStyle = value; }
		}
		#endregion

		[Browsable(false)]
		public override int Count
		{
			get { return MaxStyles; }
		}

		/// <summary>
		/// Index order is 0 background, 1 tab, 2 selected tab, 3 tab button, 4 tab page. Any other
		/// index throws on both get and set.
		/// </summary>
		public override UiPanelStyle this[int index]
		{
			get 
			{
				switch (index)
				{
					case 0: return backgroundStyle;
					case 1: return tabStyle;
					case 2: return selectedTabStyle;
					case 3: return tabButtonStyle;
					case 4: return tabPageStyle;	
					default:
						throw new Exception(index.ToString() + " is out of range!");
				}
			}
			set
			{
				switch (index)
				{
					case 0: backgroundStyle = value; break;
					case 1: tabStyle = value; break;
					case 2: selectedTabStyle = value; break;
					case 3: tabButtonStyle = value; break;
					case 4: tabPageStyle = value; break;
					default:
						throw new Exception(index.ToString() + " is out of range!");
				}
			}
		}

		/// <summary>
		/// Matching ignores case, and "background" is accepted as an alias for "backgroundstyle".
		/// An unknown name returns null on get and is silently ignored on set. A null name throws
		/// when ToLower is called.
		/// </summary>
		public override UiPanelStyle this[string styleName]
		{
			get 
			{
				switch (styleName.ToLower())
				{
					case "background":
					case "backgroundstyle":
						return backgroundStyle;
					case "tabstyle":
						return tabStyle;
					case "selectedtabstyle":
						return selectedTabStyle;
					case "tabbuttonstyle":
						return tabButtonStyle;
					case "tabpagestyle":
						return tabPageStyle;
				}
				return null;
			}
			set
			{
				switch (styleName.ToLower())
				{
					case "background":
					case "backgroundstyle":
						backgroundStyle = value; break;
					case "tabstyle":
						tabStyle = value; break;
					case "selectedtabstyle":
						selectedTabStyle = value; break;
					case "tabbuttonstyle":
						tabButtonStyle = value; break;
					case "tabpagestyle":
						tabPageStyle = value; break;
				}
			}
		}

		protected override string ClassName
		{
			get { return "UiTabViewStyle"; }
		}

		/// <summary>
		/// Hands each of the five styles to the shared base helper in turn.
		/// </summary>
		protected override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			UiPanelStylesBase.ConnectStyleSheetToManager (backgroundStyle, styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager (tabStyle, styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager (selectedTabStyle, styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager (tabButtonStyle, styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager (tabPageStyle, styleManager);
		}

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			try
			{
				// Written under the same key that the deserialization constructor reads back.
				string xml = this.ToXml();
				info.AddValue ("UiTabViewStyle", xml);
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
	}
}
