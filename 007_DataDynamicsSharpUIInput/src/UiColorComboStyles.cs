/*
 * Groups the styles of a color combo into one collection that can be addressed by index or by
 * name. The background and combo button styles belong to a UiComboBoxStyles object, which can be
 * shared with a caller. The drop-down style is built in Init, with per-state defaults from
 * ColorComboDefaults. Two UiListBoxStyles hold the web and system color list styles. Indices 0–2
 * map to the background, combo button and drop-down styles, and later indices map to the web
 * styles and then the system styles. Serialization stores the whole collection as one XML string
 * under the key "UiColorComboStyles".
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	#region UiColorComboStyles Class

	/// <summary>
	/// The UiColorComboStyles is a collection of the UiColorCombo styles.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	[Description("The UiColorComboStyles is a collection of the UiColorCombo styles.")]
	public class UiColorComboStyles : UiControlStylesBase, ISerializable
	{
		/// <summary>
		/// Counts the background, combo button and drop-down styles, which take indices 0–2.
		/// </summary>
		const int _specialStyles = 3;
		UiComboBoxStyles _comboBoxStyle;
		UiControlStyle _dropDownStyle;
		/// <summary>
		/// Both list box style sets start created; their getters rebuild one only after null has
		/// been assigned, attaching the current StyleManager.
		/// </summary>
		UiListBoxStyles _webListBoxStyles = new UiListBoxStyles();
		UiListBoxStyles _systemListBoxStyles = new UiListBoxStyles();

		internal UiColorComboStyles() : base()
		{
			_comboBoxStyle = new UiComboBoxStyles();
			Init();
		}

		internal UiColorComboStyles(UiComboBoxStyles comboBoxStyle) : base()
		{
			// The given object is kept by reference, so setting BackgroundStyle or
			// ComboButtonStyle here changes that caller's object too.
			_comboBoxStyle = comboBoxStyle;
			Init();
		}

		protected UiColorComboStyles(SerializationInfo info, StreamingContext context) : this()
		{
			// this() has already built these, so they are replaced once more before FromXml loads
			// the saved values.
			_comboBoxStyle = new UiComboBoxStyles();
			Init();

			try
			{
				string xml = info.GetString("UiColorComboStyles");
				FromXml(xml);
			}
			catch (Exception)
			{
				throw;
			}
		}

		private void Init()
		{
			// Styles the drop-down under the name "ColorCombo", with borders on the top and right
			// edges only.
			this._dropDownStyle = new UiControlStyle(
				"ColorCombo",
				new UiProcessStyleDefaultValues(ColorComboDefaults),
				BorderEdges.Top | BorderEdges.Right);
		}

		/// <summary>
		/// Sets up the default values for the ColorCombo styles
		/// </summary>
		/// <param name="style">Style object to be defaulted</param>
		/// <param name="drawState">Draw state for the style being defaulted</param>
		private void ColorComboDefaults(UiStyle style, DrawState drawState)
		{
			// Normal sets the full base look, Hot only overrides the back color, and Disabled adds
			// nothing; every state then raises OnStylesCreated.
			switch (drawState)
			{
				case DrawState.Normal:

					ButtonPainter.SetDefaultFont(style.FontData);
					style.BackOptions.Style = FillStyle.Solid;
					style.ForeColor = SystemColors.ControlText;
					style.BackColor = SystemColors.Control;
					style.Border.Width = 1;
					style.Border.Color = Color.Black;
					style.Border.Style = BorderStyle.Solid;
					break;

				case DrawState.Hot:

					style.BackColor = ColorHelper.LighterHighlightColor;
					break;

				case DrawState.Disabled:

					break;
			}
			OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}


		#region Public Properties

		/// <summary>
		/// Styles associated with background of the editable portion of the control.
		/// </summary>
		[Description("Styles associated with background of the editable portion of the control.")]
		[TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
		public UiControlStyle BackgroundStyle
		{
			get { return _comboBoxStyle.BackgroundStyle; }
			set { _comboBoxStyle.BackgroundStyle = value; }
		}

		/// <summary>
		/// Styles associated with the combo button.
		/// </summary>
		[Description("Styles associated with the combo button.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle ComboButtonStyle
		{
			get { return _comboBoxStyle.ComboButtonStyle; }
			set { _comboBoxStyle.ComboButtonStyle = value; }
		}

		/// <summary>
		/// Styles associated with the drop-down portion of the control.
		/// </summary>
		[Description("Styles associated with the drop-down portion of the control.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle DropDownStyles
		{
			get { return _dropDownStyle; }
			set { _dropDownStyle = value; }
		}

		/// <summary>
		/// Styles associated with the Web color list box.
		/// </summary>
		[Description("Styles associated with the Web color list box.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiListBoxStyles WebListBoxStyles
		{
			get
			{
				if (_webListBoxStyles == null)
				{
					_webListBoxStyles = new UiListBoxStyles();
					_webListBoxStyles.StyleManager = this.StyleManager;
				}
				return _webListBoxStyles;
			}
			set { _webListBoxStyles = value; }
		}

		/// <summary>
		/// Styles associated with the System color list box.
		/// </summary>
		[Description("Styles associated with the System color list box.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiListBoxStyles SystemListBoxStyles
		{
			get
			{
				if (_systemListBoxStyles == null)
				{
					_systemListBoxStyles = new UiListBoxStyles();
					_systemListBoxStyles.StyleManager = this.StyleManager;
				}
				return _systemListBoxStyles;
			}
			set { _systemListBoxStyles = value; }
		}


		/// <summary>
		/// Returns or sets the style to the given style name.
		/// </summary>
		public override UiControlStyle this[string styleName]
		{
			get
			{
				// Names are matched case-insensitively, so "BackgroundStyle" hits
				// "backgroundstyle". Any other name goes to the web list styles, so no name
				// reaches the system list styles.
				switch (styleName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						return _comboBoxStyle.BackgroundStyle;

					// "comboboxstyle" maps to the combo button style.
					case "comboboxstyle":
						return _comboBoxStyle.ComboButtonStyle;

					case "dropdownstyle":
						return this.DropDownStyles;
				}
				return this.WebListBoxStyles[styleName];
			}
			set
			{
				switch (styleName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						{
							_comboBoxStyle.BackgroundStyle = value;
							break;
						}

					case "comboboxstyle":
						{
							_comboBoxStyle.ComboButtonStyle = value;
							break;
						}

					case "dropdownstyle":
						{
							_dropDownStyle = value;
							break;
						}
					default:
						this.WebListBoxStyles[styleName] = value;
						break;
				}
			}
		}


		///<summary>
		/// Returns the number of styles in the UiColorComboStyles.
		///</summary>
		[Browsable(false)]
		[Description("Returns the number of styles in the UiColorComboStyles.")]
		public override int Count
		{
			get
			{
				if (_systemListBoxStyles != null)
				{
					// With 4 web and 5 system styles, this gives 3 + 4 + 5 = 12.
					return UiColorComboStyles._specialStyles + WebListBoxStyles.Count + this._systemListBoxStyles.Count;
				}
				if (_webListBoxStyles != null)
				{
					return UiColorComboStyles._specialStyles + WebListBoxStyles.Count;
				}
				if (this._dropDownStyle != null)
				{
					return UiColorComboStyles._specialStyles;
				}
				// Reached only when the drop-down style and both list style sets are null.
				return 2;
			}
		}

		/// <summary>
		/// Returns or sets the UiControlStyle at the specified index.
		/// </summary>
		public override UiControlStyle this[int index]
		{
			get
			{
				switch (index)
				{
					case 0:
						return _comboBoxStyle.BackgroundStyle;

					case 1:
						return _comboBoxStyle.ComboButtonStyle;

					case 2:
						return this.DropDownStyles;
				}
				// With 4 web styles, index 5 satisfies 5 <= 4 + 3 - 1 = 6 and maps to web index 2,
				// while index 7 maps to system index 7 - 3 - 4 = 0.
				int webCount = WebListBoxStyles.Count;

				// UiListBoxStyles has styles for combos dropdown
				if (index <= webCount + _specialStyles - 1) return WebListBoxStyles[index - _specialStyles];
				return SystemListBoxStyles[index - _specialStyles - webCount];
			}
			set
			{
				int webCount;

				switch (index)
				{
					case 0:
						_comboBoxStyle.BackgroundStyle = value;
						break;

					case 1:
						_comboBoxStyle.ComboButtonStyle = value;
						break;

					case 2:
						_dropDownStyle = value;
						break;

					default:
						// Uses the same split as the getter, so a value set at an index is read
						// back from that index.
						webCount = WebListBoxStyles.Count;

						// UiListBoxStyles hold styles for combos dropdown
						if (index <= webCount + _specialStyles - 1)
							WebListBoxStyles[index - _specialStyles] = value;
						else
							SystemListBoxStyles[index - _specialStyles - webCount] = value;
						break;
				}
			}
		}

		#endregion // Public Properties

		#region Internal Properties

		internal UiComboBoxStyles ComboBoxStyles
		{
			get { return _comboBoxStyle; }
		}

		protected override string ClassName
		{
			get { return "UiColorComboStyles"; }
		}
		#endregion // Internal Properties

		#region Internal Methods

		internal protected override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			//member styles
			ConnectStyleToManager(_comboBoxStyle.BackgroundStyle, styleManager, "Window");
			// The background is registered under "Window" and the button under "ComboButton"; the
			// list style sets take the manager directly.
			ConnectStyleToManager(_comboBoxStyle.ComboButtonStyle, styleManager, "ComboButton");
			if (this._systemListBoxStyles != null) this._systemListBoxStyles.StyleManager = styleManager;
			if (this._webListBoxStyles != null) this._webListBoxStyles.StyleManager = styleManager;
			if (this._dropDownStyle != null) ConnectStyleToManager(_dropDownStyle, styleManager, "ColorCombo");
		}

		/// <summary>
		/// Resets all the styles to their default values.
		/// </summary>
		public override void Reset()
		{
			// Each part resets only if it is present, and the base reset runs last.
			if (this._dropDownStyle != null) this._dropDownStyle.Reset();
			_comboBoxStyle.Reset();

			if (this._webListBoxStyles != null) this._webListBoxStyles.Reset();
			if (this._systemListBoxStyles != null) this._systemListBoxStyles.Reset();
			base.Reset();
		}

		#endregion // Internal Methods

		#region ISerializable members
		protected void SerializeStyles(SerializationInfo info, StreamingContext context)
		{
			try
			{
				string xml = this.ToXml();
				// This key must match the one read by the deserialization constructor.
				info.AddValue("UiColorComboStyles", xml);
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
		#endregion // ISerializable members

		#region ISerializable Implementation

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Forwards to SerializeStyles, which derived classes can call because the interface
			// method is explicit.
			SerializeStyles(info, context);
		} 
		#endregion // ISerializable Implementation
	}
	#endregion // UiColorComboStyles Class
}
