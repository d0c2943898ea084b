/*
 * Builds the task bar's seven style sheets with default values, links their Normal styles into
 * base chains, and exposes them by property, by index 0 to 6 and by name. The base class walks the
 * sheets through Count and the integer indexer, so the index order also sets the order in which
 * sheets are written to XML, matched when read back and linked to a style manager. Runtime
 * serialization stores the whole set as one XML string and rebuilds it from that string.
 */
namespace DataDynamics.SharpUI.Panels
{
	#region using

	using System;
	using System.ComponentModel;
	using System.Runtime.Serialization;

	using DataDynamics.Shared;

	using System.Drawing;

	#endregion

	#region UiTaskBarStyle

	/// <summary>
	/// Style set for UiTaskBar: background, group, selected (expanded) group, special group,
	/// selected special group, and the group buttons of plain and special groups.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	public class UiTaskBarStyle : UiPanelStylesBase, ISerializable
	{
		#region Constructors

		/// <summary>
		/// Builds the default sheets; InitializeStyleSheets ends in OnStylesCreated, which also
		/// hooks each style's name change.
		/// </summary>
		internal UiTaskBarStyle()
		{
			InitializeStyleSheets();
		}

		/// <summary>
		/// Builds the same default sheets as the parameterless constructor.
		/// </summary>
		internal UiTaskBarStyle(string className)
		{
			this.InitializeStyleSheets();
		}

		protected UiTaskBarStyle(SerializationInfo info, StreamingContext context):this()
		{
			// Reads the XML that GetObjectData stored under this same key.
			string xml = info.GetString("UiTaskBarStyle");
			// Rebuilding the defaults before applying the XML means any style left out of the XML
			// (it held only defaults and was not renamed) keeps its default values.
			InitializeStyleSheets();
			FromXml(xml);
		}

		#endregion
		#region State

		/// <summary>
		/// Must equal the number of cases in the integer indexer, because the base enumerator asks
		/// for every index from 0 to Count - 1 and the indexer throws past 6.
		/// </summary>
		private const int count = 7;
		private UiPanelStyle backgroundStyle;
		private UiPanelStyle groupStyle;
		private UiPanelStyle selectedGroupStyle;
		private UiPanelStyle specialGroupStyle;
		private UiPanelStyle selectedSpecialGroupStyle;
		private UiPanelStyle taskBarButtonStyle;
		private UiPanelStyle specialTaskBarButtonStyle;

		#endregion

		#region Overrides

		/// <summary>
		/// Background -&gt; group -&gt; selected group, group -&gt; special group -&gt; selected
		/// special group, and background -&gt; buttons form the base chains.
		/// </summary>
		protected override void InitializeStyleSheets()
		{
			// Background's Normal style is the root of every chain below; a value set here shows
			// through in each sheet whose Normal style does not set its own.
			this.backgroundStyle = new UiPanelStyle("TaskBar.Background", ButtonPart.Disabled);
			backgroundStyle.Normal.BackOptions.Style = FillStyle.Solid;
			backgroundStyle.Normal.ForeColor = SystemColors.ControlText;
			TabPainter.ResetFont(backgroundStyle.Normal.FontData);
			backgroundStyle.Disabled.ForeColor = SystemColors.ControlDark;

			this.groupStyle = new UiPanelStyle("TaskBar.Group", ButtonPart.All);
			// Group, and through it both selected groups and the special group, inherits from
			// background.
			groupStyle.Normal.BaseStyle = this.backgroundStyle.Normal;
			TabPainter.ResetFont(groupStyle.Normal.FontData);

			this.selectedGroupStyle = new UiPanelStyle("TaskBar.SelectedGroup", ButtonPart.All);
			selectedGroupStyle.Normal.BaseStyle = groupStyle.Normal;

			this.specialGroupStyle = new UiPanelStyle("TaskBar.SpecialGroup", ButtonPart.All);
			specialGroupStyle.Normal.BaseStyle = groupStyle.Normal;

			this.selectedSpecialGroupStyle = new UiPanelStyle("TaskBar.SelectedSpecialGroup", ButtonPart.All);
			selectedSpecialGroupStyle.Normal.BaseStyle = specialGroupStyle.Normal;

			this.taskBarButtonStyle = new UiPanelStyle("TaskBar.TaskBarButton", ButtonPart.All);
			// Buttons inherit from background directly, not from group.
			taskBarButtonStyle.Normal.BaseStyle = this.backgroundStyle.Normal;

			this.specialTaskBarButtonStyle = new UiPanelStyle("TaskBar.SpecialTaskBarButton", ButtonPart.All);
			specialTaskBarButtonStyle.Normal.BaseStyle = taskBarButtonStyle.Normal;

			// Runs only after all seven sheets exist, since it enumerates them: save flags are
			// reset so the defaults set above count as defaults and are not written by ToXml.
			OnStylesCreated(EventArgs.Empty);
		}

		#endregion

		#region Properties

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle BackgroundStyle
		{
			get { return this.backgroundStyle; }
			// Replacing a sheet here does not reset its save flags, hook its name changes or link
			// it to a manager; those happen only in InitializeStyleSheets and
			// ConnectToStyleManager.
			set { this.backgroundStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle GroupStyle
		{
			get { return this.groupStyle; }
			set { this.groupStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle SelectedGroupStyle
		{
			get { return this.selectedGroupStyle; }
			set { this.selectedGroupStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle SpecialGroupStyle
		{
			get { return this.specialGroupStyle; }
			set { this.specialGroupStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle SelectedSpecialGroupStyle
		{
			get { return this.selectedSpecialGroupStyle; }
			set { this.selectedSpecialGroupStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle TaskBarButtonStyle
		{
			get { return this.taskBarButtonStyle; }
			set { this.taskBarButtonStyle = value; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle SpecialTaskBarButtonStyle
		{
			get { return this.specialTaskBarButtonStyle; }
			set { this.specialTaskBarButtonStyle = value; }
		}

		#endregion

		[Browsable(false)]
		public override int Count
		{
			get { return count; }
		}

		/// <summary>
		/// Order: 0 background, 1 group, 2 selected group, 3 special group, 4 selected special
		/// group, 5 button, 6 special button. Any other index throws.
		/// </summary>
		public override UiPanelStyle this[int index]
		{
			get
			{
				switch(index)
				{
					case 0: return this.backgroundStyle;
					case 1: return this.groupStyle;
					case 2: return this.selectedGroupStyle;
					case 3: return this.specialGroupStyle;
					case 4: return this.selectedSpecialGroupStyle;
					case 5: return this.taskBarButtonStyle;
					case 6: return this.specialTaskBarButtonStyle;
					default:
						throw new Exception(index.ToString() + " is out of range!");
				}
			}
			set
			{
				switch(index)
				{
					case 0: this.backgroundStyle = value; break;
					case 1: this.groupStyle = value; break;
					case 2: this.selectedGroupStyle = value; break;
					case 3: this.specialGroupStyle = value; break;
					case 4: this.selectedSpecialGroupStyle = value; break;
					case 5: this.taskBarButtonStyle = value; break;
					case 6: this.specialTaskBarButtonStyle = value; break;
					default:
						throw new Exception(index.ToString() + " is out of range!");
				}
			}
		}

		/// <summary>
		/// Matching ignores case and "background" is an alias; an unknown name reads as null and
		/// is ignored when set.
		/// </summary>
		public override UiPanelStyle this[string styleName]
		{
			get
			{
				// For example "SelectedGroupStyle" lowercases to "selectedgroupstyle", giving
				// index 2 and the selected group sheet.
				int index = IndexOf(styleName);
				return index < 0 ? null : this[index];
			}
			set
			{
				int index = IndexOf(styleName);
				if (index >= 0)
				{
					this[index] = value;
				}
			}
		}

		private static int IndexOf(string styleName)
		{
			// ToLower uses the current culture; a null name throws here rather than returning -1.
			switch(styleName.ToLower())
			{
				case "background":
				case "backgroundstyle": return 0;
				case "groupstyle": return 1;
				case "selectedgroupstyle": return 2;
				case "specialgroupstyle": return 3;
				case "selectedspecialgroupstyle": return 4;
				case "taskbarbuttonstyle": return 5;
				case "specialtaskbarbuttonstyle": return 6;
			}
			return -1;
		}

		protected override string ClassName
		{
			// Written as the ClassName attribute on the root element of ToXml.
			get { return "UiTaskBarStyle"; }
		}

		protected override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			// ConnectStyleSheetToManager returns at once for a null sheet or a null manager, so
			// passing null leaves every sheet unchanged.
			foreach (UiPanelStyle panelStyle in this)
			{
				UiPanelStylesBase.ConnectStyleSheetToManager(panelStyle, styleManager);
			}
		}

		#region ISerializable Members

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The key must match the one read in the deserializing constructor.
			info.AddValue("UiTaskBarStyle", ToXml());
		}

		#endregion
	}

	#endregion
}
