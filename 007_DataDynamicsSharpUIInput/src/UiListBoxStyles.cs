using System;
using System.Globalization;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;


using DataDynamics.Shared;
namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// The UiListBoxStyles is a collection of the UiListBox styles.
	/// </summary>
	[Serializable,
		Description("The UiListBoxStyles is a collection of the UiListBox styles."),
		TypeConverter(typeof(UiStylesTypeConverter))]
	public class UiListBoxStyles : UiControlStylesBase, ISerializable
	{
		/// <summary>
		/// Counts only the background, item and check box styles. Scroll bar styles are added in
		/// Count.
		/// </summary>
		private const int _uiStylesCount = 3;
		private UiControlStyle	m_backgroundStyle;
		private UiControlStyle	m_itemStyle;
		private UiControlStyle	m_checkBoxStyle;
		private UiScrollBarStyles	m_scrollbarStyle;

		#region FormatInfoStyles.ctor
		internal UiListBoxStyles()
			: base()
		{
			InitChildStyles();
		}

		#endregion
		#region FormatInfoStyles. Deserialization implementation
		///<summary>
		///This constructor is required for deserialization
		///of UiListBoxStyles serialized using ISerializable.
		///</summary>
		protected UiListBoxStyles(SerializationInfo info,
			StreamingContext context) : this()
		{
			try
			{
				string styles = info.GetString("UiListBoxStyles");
				//Reset all styles to default
				this.InitChildStyles();
				//apply all saved styles to the UiListBoxStyles
				this.FromXml(styles);
			}
			catch(Exception)
			{
				// Rethrows with the original stack.
				throw;
			}
		}
		#endregion

		private void InitChildStyles()
		{
			//Init the basic control style
			this.m_backgroundStyle = new UiControlStyle("Window",new UiProcessStyleDefaultValues(InitWindowStyle));
			//Init the item style
			this.m_itemStyle = new UiControlStyle("ItemStyle", new UiProcessStyleDefaultValues(InitItemStyle));
			//Init the checkbox style
			this.m_checkBoxStyle = new UiControlStyle("CheckBox", new UiProcessStyleDefaultValues(InitCheckBoxStyle));
			this.m_scrollbarStyle = new UiScrollBarStyles();
		}

		private void InitItemStyle(UiStyle style, DrawState drawState)
		{
			switch(drawState)
			{
				case DrawState.Normal:
					style.BackColor = Color.Empty;
					style.ForeColor = SystemColors.WindowText;
					style.Border.Style = BorderStyle.None;
					style.BackOptions.Style = FillStyle.Solid;
					style.ImageAlignment = ImageAlignment.MiddleLeft;
					style.TextFormat.TextAlignment = Alignment.MiddleLeft;
				break;
				// Focused items use the system highlight colours with a dashed border as the focus
				// cue.
				case DrawState.Focused :
					style.BackColor = SystemColors.Highlight;
					style.ForeColor = SystemColors.HighlightText;
					style.BackOptions.Style = FillStyle.Solid;
					style.Border.Style = BorderStyle.Dash;
				break;
				case DrawState.Disabled :
					style.BackColor = SystemColors.Control;
					style.ForeColor = SystemColors.ControlDark;
					break;
			}
			// Every state initializer raises StylesCreated so listeners can hook the new state
			// style.
			this.OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}

		private void InitCheckBoxStyle(UiStyle style, DrawState drawState)
		{
			DrawingHelpers.ApplyDefaultStyle(style, drawState);
			this.OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}

		private void InitWindowStyle(UiStyle style, DrawState drawState)
		{
			// The window style reuses the combo box edit defaults, so both controls start from the
			// same base look.
			UiComboBoxStyles.InitEditStyle(style, drawState);
			this.OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}


		#region class name
		///<summary>
		///Returns this class string representation
		///</summary>
		protected override string ClassName
		{
			get {return "UiListBoxStyles";}
		}
		#endregion


		#region Styles
		/// <summary>
		/// Gets/sets the main style.
		/// </summary>
		[Description(""),
			TypeConverter(typeof(ExpandableObjectConverter)),]
		public UiControlStyle BackgroundStyle
		{
			get
			{
				return this.m_backgroundStyle;
			}
			set
			{
				this.m_backgroundStyle = value;
			}
		}

		/// <summary>
		/// Gets/sets the item style.
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter)),
			Description("")]
		public UiControlStyle ItemStyle
		{
			get
			{
				return this.m_itemStyle;
			}
			set
			{
				this.m_itemStyle = value;
			}
		}

		/// <summary>
		/// Gets/sets the checkbox style.
		/// </summary>
		[Description(""),
			TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle CheckBoxStyle
		{
			get
			{
				return this.m_checkBoxStyle;
			}
			set
			{
				this.m_checkBoxStyle = value;
			}
		}

		/// <summary>
		/// Gets/sets the scrollbar styles.
		/// </summary>
		[Description(""),
			TypeConverter(typeof(ExpandableObjectConverter))]
		public UiScrollBarStyles ScrollBarStyle
		{
			get
			{
				return this.m_scrollbarStyle;
			}
			set
			{
				this.m_scrollbarStyle = value;
			}
	}
		#endregion

        #region UiControlStylesBase Overrides
		/// <summary>		
		///     Returns the UI styles count.
		///</summary>
		///<remarks>It doesn't count properties which are UiControlStyle objects.</remarks>
		[Browsable(false)]
		public override int Count
		{
			get
			{
				// Indexes 0 to 2 are the own styles, and scroll bar styles follow from index 3.
				return this.m_scrollbarStyle == null ? _uiStylesCount : _uiStylesCount + this.m_scrollbarStyle.Count; 
			}
		}
		/// <summary>
		/// Returns a UI Styles object for a specific style.
		/// </summary>
		/// <param name="styleName">The UI style name.</param>
		/// <returns>Returns a UiControlStyle.</returns>
		public override UiControlStyle this[string styleName]
		{
			get
			{
				// Names match without regard to case and have aliases. An unknown name returns
				// null from the getter and is ignored by the setter.
				switch(styleName.ToLower(CultureInfo.InvariantCulture))
				{
					case "background":
					case "listbox":
						return this.m_backgroundStyle;
					case "itemstyle":
						return this.m_itemStyle;
					case "checkbox":
					case "radiobutton":
						return this.m_checkBoxStyle;
					case "firstbutton":
					case "firstbuttonstyle":		
						return this.m_scrollbarStyle.FirstButtonStyle;
					case "secondbutton":
					case "secondbuttonstyle":
						return this.m_scrollbarStyle.SecondButtonStyle;
					case "thumb":
					case "thumbstyle":
						return this.m_scrollbarStyle.ThumbStyle;
					case "track":
					case "trackstyle":
						return this.m_scrollbarStyle.TrackStyle;
				}
				return null;
			}
			set
			{
				switch(styleName.ToLower(CultureInfo.InvariantCulture))
				{
					case "background":
					case "listbox":
					this.m_backgroundStyle = value;
						break;
					case "itemstyle":
					this.m_itemStyle = value;
						break;
					case "checkbox":
					case "radiobutton":
					this.m_checkBoxStyle = value;
						break;
					case "firstbutton":
					case "firstbuttonstyle":	
					this.m_scrollbarStyle.FirstButtonStyle = value;			
						break;
					case "secondbutton":
					case "secondbuttonstyle":
					this.m_scrollbarStyle.SecondButtonStyle = value;
						break;
					case "thumb":
					case "thumbstyle":
					this.m_scrollbarStyle.ThumbStyle = value;
						break;
					case "track":
					case "trackstyle":
					this.m_scrollbarStyle.TrackStyle = value;
						break;
				}
			}
		}
		/// <summary>
		/// Returns a UI Styles object for a specific style index.
		/// </summary>
		public override UiControlStyle this[int index]
		{
			get
			{
				switch( index )
				{
					case 0:
						return this.m_backgroundStyle;
					case 1:
						return this.m_itemStyle;
					case 2:
						return this.m_checkBoxStyle;
					default:
						// Any other index, including a negative one, is passed on to the scroll
						// bar styles, shifted down by 3.
						return this.m_scrollbarStyle[index - 3];
				}
			}
			set
			{
				switch( index )
				{
					case 0:
						this.m_backgroundStyle = value;
						break;
					case 1:
						this.m_itemStyle = value;
						break;
					case 2:
						this.m_checkBoxStyle = value;
						break;
					default:
						this.m_scrollbarStyle[index - 3]= value;
						break;
				}
			}
		}
		#region UiControlStylesBase.ConnectToStyleManager
		/// <summary>
		/// Connects all UiStyles from the UiStyleManager to the current UiStyles object.
		/// </summary>
		/// <param name="styleManager">Style manager object</param>
		protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			// The names given here must match the names used in InitChildStyles so the manager's
			// styles line up with the local ones.
			UiControlStylesBase.ConnectStyleToManager(this.m_backgroundStyle, styleManager,"Window");
			UiControlStylesBase.ConnectStyleToManager(this.m_itemStyle, styleManager,"ItemStyle");
			UiControlStylesBase.ConnectStyleToManager(this.m_checkBoxStyle, styleManager,"CheckBox");
			// Scroll bar styles connect through their own StyleManager property.
			this.m_scrollbarStyle.StyleManager = styleManager;
		}
		#endregion
        #endregion

        public override void Reset()
        {
            // Scroll bar styles are reset separately before the base reset.
            m_scrollbarStyle.Reset();
            base.Reset();
        }
        #region Serialization
		/// <summary>
		///         ISerializable specific members.
		///<para>
		///        If a parent control is serialable and has its own Cells properties
		///        set, this data will be serialized along with control properties using
		///        these ISerializable members and properly restored.
		///  </para>
		/// </summary>
		protected void SerializeToInfo(SerializationInfo info,
			StreamingContext context) 
		{
			try
			{
				string styles = ToXml();
				// Stored under the same key the deserializing constructor reads.
				info.AddValue("UiListBoxStyles", styles);
			}
			catch(Exception ex)
			{
				throw ex;
			}
		}

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			this.SerializeToInfo(info,context);
		}

		#endregion
	}
}
