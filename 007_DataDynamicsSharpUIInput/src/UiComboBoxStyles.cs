using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	#region UiComboBoxStyles
	/// <summary>
	/// The UiComboBoxStyles is a collection of the styles of a combo control: its editable
	/// background, its combo button and the styles of its drop-down.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	[Description("The UiComboBoxStyles is a collection of the styles of a combo control.")]
	public class UiComboBoxStyles : UiControlStylesBase, ISerializable
	{
		/// <summary>
		/// The background and the combo button come first; the drop-down's styles follow.
		/// </summary>
		private const int ownStyles = 2;
		private UiControlStyle backgroundStyle;
		private UiControlStyle comboButtonStyle;
		private UiControlStylesBase dropDownStyles;

		internal UiComboBoxStyles() : base()
		{
			Initialize();
		}

		protected UiComboBoxStyles(SerializationInfo info, StreamingContext context) : this()
		{
			string xml = info.GetString("UiComboBoxStyles");
			Initialize();
			FromXml(xml);
		}

		private void Initialize()
		{
			// The names are the categories ConnectToStyleManager uses.
			backgroundStyle = new UiControlStyle("Window", new UiProcessStyleDefaultValues(ProcessBackground));
			comboButtonStyle = new UiControlStyle("ComboButton", new UiProcessStyleDefaultValues(ProcessComboButton));
		}

		private void ProcessBackground(UiStyle style, DrawState drawState)
		{
			ProcessBackgroundDefaultValues(style, drawState);
			OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}

		private void ProcessComboButton(UiStyle style, DrawState drawState)
		{
			ProcessUpperButtonDefaultValues(style, drawState);
			OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}

		/// <summary>
		/// The look of an editable window: a window-colored face in a single border that takes
		/// the highlight color while hot or focused.
		/// </summary>
		internal static void InitEditStyle(UiStyle style, DrawState drawState)
		{
			switch (drawState)
			{
				case DrawState.Normal:
					style.BackColor = SystemColors.Window;
					style.ForeColor = SystemColors.WindowText;
					style.BackOptions.Style = FillStyle.Solid;
					style.Border.Style = BorderStyle.Solid;
					style.Border.Width = 1;
					style.Border.Color = SystemColors.ControlDark;
					style.TextFormat.TextAlignment = Alignment.MiddleLeft;
					break;
				case DrawState.Hot:
				case DrawState.Focused:
					style.Border.Color = SystemColors.Highlight;
					break;
				case DrawState.Disabled:
					style.BackColor = SystemColors.Control;
					style.ForeColor = SystemColors.GrayText;
					style.Border.Color = SystemColors.ControlDark;
					break;
			}
		}

		internal static void ProcessBackgroundDefaultValues(UiStyle style, DrawState drawState)
		{
			InitEditStyle(style, drawState);
		}

		/// <summary>
		/// The look of a combo or spin button: a control-colored face that lights up while hot
		/// and pressed (focused).
		/// </summary>
		internal static void ProcessUpperButtonDefaultValues(UiStyle style, DrawState drawState)
		{
			switch (drawState)
			{
				case DrawState.Normal:
					style.BackColor = SystemColors.Control;
					style.ForeColor = SystemColors.ControlText;
					style.BackOptions.Style = FillStyle.Solid;
					style.Border.Style = BorderStyle.Solid;
					style.Border.Width = 1;
					style.Border.Color = SystemColors.ControlDark;
					break;
				case DrawState.Hot:
					style.BackColor = ColorHelper.LighterHighlightColor;
					style.Border.Color = SystemColors.Highlight;
					break;
				case DrawState.Focused:
					style.BackColor = ColorHelper.LightHighlightColor;
					style.Border.Color = SystemColors.Highlight;
					break;
				case DrawState.Disabled:
					style.ForeColor = SystemColors.GrayText;
					break;
			}
		}

		protected override string ClassName
		{
			get { return "UiComboBoxStyles"; }
		}

		/// <summary>
		/// Styles associated with the editable portion of the control.
		/// </summary>
		[Description("Styles associated with the editable portion of the control.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle BackgroundStyle
		{
			get { return backgroundStyle; }
			set { backgroundStyle = value; }
		}

		/// <summary>
		/// Styles associated with the combo button.
		/// </summary>
		[Description("Styles associated with the combo button.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle ComboButtonStyle
		{
			get { return comboButtonStyle; }
			set { comboButtonStyle = value; }
		}

		/// <summary>
		/// Styles of the drop-down portion of the control; null when it has none.
		/// </summary>
		[Description("Styles associated with the drop-down portion of the control.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStylesBase DropDownStyles
		{
			get { return dropDownStyles; }
			set
			{
				dropDownStyles = value;
				if (dropDownStyles != null)
				{
					// The combo's styles own them; the drop-down's control borrows them.
					dropDownStyles.Lent = true;
					dropDownStyles.StyleManager = this.StyleManager;
				}
			}
		}

		[Browsable(false)]
		[Description("Returns the number of styles in the UiComboBoxStyles.")]
		public override int Count
		{
			get { return ownStyles + (dropDownStyles == null ? 0 : dropDownStyles.Count); }
		}

		public override UiControlStyle this[int index]
		{
			get
			{
				switch (index)
				{
					case 0: return backgroundStyle;
					case 1: return comboButtonStyle;
				}
				if (dropDownStyles == null)
					throw new Exception(index.ToString(System.Globalization.CultureInfo.CurrentCulture) + " is out of range!");
				return dropDownStyles[index - ownStyles];
			}
			set
			{
				switch (index)
				{
					case 0: backgroundStyle = value; return;
					case 1: comboButtonStyle = value; return;
				}
				if (dropDownStyles == null)
					throw new Exception(index.ToString(System.Globalization.CultureInfo.CurrentCulture) + " is out of range!");
				dropDownStyles[index - ownStyles] = value;
			}
		}

		/// <summary>
		/// Names ignore case; a name that is not the background's or the button's is looked up
		/// among the drop-down's styles.
		/// </summary>
		public override UiControlStyle this[string styleName]
		{
			get
			{
				switch (styleName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						return backgroundStyle;
					case "combobutton":
					case "combobuttonstyle":
						return comboButtonStyle;
				}
				return dropDownStyles == null ? null : dropDownStyles[styleName];
			}
			set
			{
				switch (styleName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						backgroundStyle = value;
						return;
					case "combobutton":
					case "combobuttonstyle":
						comboButtonStyle = value;
						return;
				}
				if (dropDownStyles != null)
					dropDownStyles[styleName] = value;
			}
		}

		protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			ConnectStyleToManager(backgroundStyle, styleManager, "Window");
			ConnectStyleToManager(comboButtonStyle, styleManager, "ComboButton");
			if (dropDownStyles != null)
				dropDownStyles.StyleManager = styleManager;
		}

		public override void Reset()
		{
			if (dropDownStyles != null)
				dropDownStyles.Reset();
			backgroundStyle.Clear();
			comboButtonStyle.Clear();
		}

		public override void Dispose()
		{
			if (dropDownStyles != null)
				dropDownStyles.Dispose();
			backgroundStyle.Dispose();
			comboButtonStyle.Dispose();
		}

		protected void SerializeStyles(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("UiComboBoxStyles", ToXml());
		}

		#region ISerializable Members
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			SerializeStyles(info, context);
		}
		#endregion
	}
	#endregion
}
