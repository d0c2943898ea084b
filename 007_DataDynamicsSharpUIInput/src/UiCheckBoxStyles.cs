/*
 * Holds the two style entries of a check box: its background and its check rectangle. Each is a
 * UiControlStyle created in Initialize with a callback of this collection that fills per-state
 * defaults and then raises StylesCreated through the base class. Entries are reached by index 0/1,
 * by case-insensitive name or by enumeration. They are linked to a style manager under the same
 * category names they were created with. Serialization stores the whole collection as one XML
 * string from the base ToXml and reads it back with FromXml.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	#region UiCheckBoxStyles
	/// <summary>
	/// The UiCheckBoxStyles is a collection of the UiCheckBox styles.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	[Description("The UiCheckBoxStyles is a collection of the UiCheckBox styles.")]
	public class UiCheckBoxStyles : UiControlStylesBase,ISerializable
	{
		/// <summary>
		/// Must equal the number of index cases in the indexer; the base enumerator and XML code
		/// walk 0 to Count-1.
		/// </summary>
		private const int styleCount = 2;
		private UiControlStyle backgroundStyle;
		private UiControlStyle checkBoxStyle;
				

		internal UiCheckBoxStyles():base()
		{
			Initialize();
		}

		/// <summary>
		/// Chains to this(), so Initialize runs twice; the second call replaces the styles with
		/// fresh ones before FromXml fills them by position.
		/// </summary>
		protected UiCheckBoxStyles(SerializationInfo info,StreamingContext context):this()
		{
			try
			{
				// The key must match the one written in SerializeStyles.
				string xml = info.GetString("UiCheckBoxStyles");
				Initialize();
				this.FromXml(xml);
			}
			catch(Exception)
			{
				throw;
			}
		}
		
		private void Initialize()
		{
			backgroundStyle = new UiControlStyle("CheckBox.Background",new UiProcessStyleDefaultValues(ProcessDefaultValuesForBackground));
			checkBoxStyle = new UiControlStyle("CheckBox",new UiProcessStyleDefaultValues(ProcessDefaultValuesForCheckBox));
		}
		
		/// <summary>
		/// Normal gets a flat border, a solid tiled background and no word wrap; Disabled is
		/// grayed; other states keep their values. OnStylesCreated may then rebase the style onto a
		/// manager style of the same name.
		/// </summary>
		private void ProcessDefaultValuesForBackground(UiStyle style,DrawState drawState)
		{
			switch(drawState)
			{
				case DrawState.Normal:
					style.Border.Style = BorderStyle.Flat;
					style.BackOptions.Style = FillStyle.Solid;
					style.BackOptions.ImageAlignment = ImageAlignment.Tile;
					style.TextFormat.WordWrap = WordWrapping.NoWrap;
					break;
				case DrawState.Disabled:
					style.Border.Color = SystemColors.ControlDark;
					style.ForeColor =  SystemColors.ControlDark;
					break;
			}
			this.OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
		}
		
		/// <summary>
		/// The check rectangle takes the shared defaults from DrawingHelpers.ApplyDefaultStyle.
		/// </summary>
		private void ProcessDefaultValuesForCheckBox(UiStyle style,DrawState drawState)
		{
			DrawingHelpers.ApplyDefaultStyle(style,drawState);
			this.OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
		}
		
		protected override string ClassName
		{
			get{ return "UiCheckBoxStyles";}
		}

		/// <summary>
		/// Styles associated with the check-box background.
		/// </summary>
		[Description("Styles associated with the check-box background.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle BackgroundStyle
		{
			get{ return backgroundStyle;}
			set{ backgroundStyle = value;}
		}

		/// <summary>
		/// Styles associated with the check-box rectangle.
		/// </summary>
		[Description("Styles associated with the check-box rectangle.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle CheckBoxStyle
		{
			get{ return checkBoxStyle;}
			set{ checkBoxStyle = value;}
		}

		/// <summary>
		/// Returns the number of styles in the UiCheckBoxStyles.
		/// </summary>
		[Description("Returns the number of styles in the UiCheckBoxStyles.")]
		[Browsable(false)]
		public override int Count
		{
			get { return styleCount;}
		}
		
		/// <summary>
		/// Index 0 is the background and 1 the check box. This order is also the enumeration order
		/// and the StyleSheet order in XML. Any other index throws.
		/// </summary>
		public override UiControlStyle this[int index]
		{
			get
			{
				switch(index)
				{
					case 0: return backgroundStyle;
					case 1: return checkBoxStyle;
					default:throw new Exception(index.ToString(System.Globalization.CultureInfo.CurrentCulture) + " is out of range!");
				}
			}
			set
			{
				switch(index)
				{
					case 0: backgroundStyle = value;return;
					case 1: checkBoxStyle = value;return;
					default:throw new Exception(index.ToString(System.Globalization.CultureInfo.CurrentCulture) + " is out of range!");
				}
			}
		}
		
		public override UiControlStyle this[string styleName]
		{
			get
			{
				// Names are matched lower-cased with the invariant culture, so "Background",
				// "BackgroundStyle" and "CheckBoxStyle" match in any case. An unknown name returns
				// null on get and is ignored on set; a null name throws.
				switch (styleName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						return backgroundStyle;
					case "checkboxstyle":
						return checkBoxStyle;
				}
				return null;
			}
			set
			{
				switch (styleName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						backgroundStyle = value;
						break;
					case "checkboxstyle":
						checkBoxStyle = value;
						break;
				}
			}
		}

		protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			// Category strings are the same names the styles were created with in Initialize.
			UiControlStylesBase.ConnectStyleToManager( this.backgroundStyle, styleManager, "CheckBox.Background" );
			UiControlStylesBase.ConnectStyleToManager( this.checkBoxStyle, styleManager, "CheckBox" );
		}
		
		protected void SerializeStyles(SerializationInfo info,StreamingContext context)
		{
			try
			{
				string xml = this.ToXml();
				info.AddValue("UiCheckBoxStyles",xml);
			}
			catch(Exception exc)
			{
				throw exc;
			}
		}
		
		#region ISerializable Members
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			SerializeStyles (info,context);
		}
		#endregion
	}
	#endregion
}
