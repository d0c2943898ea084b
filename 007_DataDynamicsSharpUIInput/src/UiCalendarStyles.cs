/*
 * Holds the appearance data of a calendar control. UiCalendarStyles keeps two control styles,
 * background and header, whose per-draw-state defaults come from callbacks that also raise
 * OnStylesCreated. They can be reached by index or by case-insensitive name and are serialized as
 * one XML string. UiDateStyleCollection keeps seven predefined day styles, recreates a missing one
 * when it is accessed, and refuses to remove them. It relays its styles' Changed events as
 * StyleChanged and rebases them on a style manager's Calendar.* styles or on Normal.
 * UiDateStylesTypeConverter turns a UiDateStyleCollection into UTF-16 XML bytes and back.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Globalization;
using System.Text;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using BorderStyle = DataDynamics.Shared.BorderStyle;

namespace DataDynamics.SharpUI.Input
{
	#region UiCalendarStyles
	/// <summary>
	/// The <b>UiCalendarStyles</b> is a collection of the UiCalendar's styles.
	/// </summary>
	[TypeConverter(typeof(UiStylesTypeConverter))]
	[Description("The UiCalendarStyles is a collection of the UiCalendar's styles.")]
	[Serializable]
	public class UiCalendarStyles : UiControlStylesBase, ISerializable
	{
		/// <summary>
		/// Must equal the number of cases the integer indexer accepts (0 and 1). Adding a style
		/// means updating this value, both indexers, CreateStyles and ConnectToStyleManager
		/// together.
		/// </summary>
		private const int StyleCount = 2;

		#region Constructors

		internal UiCalendarStyles()
		{
			// Builds both control styles, so the properties and indexers return objects from the
			// start.
			CreateStyles();
		}

		/// <summary>
		/// This constructor is reserved for serialization
		/// when serialization the object.
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected UiCalendarStyles(SerializationInfo info, StreamingContext context) : this()
		{
			try
			{
				// The key must match the one written by SerializeStyles.
				string xml = info.GetString("UiCalendarStyles");	
			
				// Rebuilds both styles with their default callbacks so that FromXml loads the
				// saved values onto fresh objects.
				CreateStyles();	
				FromXml(xml);
			}
			catch(Exception)
			{
				throw;
			}
		}

		#endregion	
	
		#region Methods

		/// <summary>
		/// Create default styles
		/// </summary>
		private void CreateStyles()
		{
			// The name "Calendar" here is the same name ConnectToStyleManager uses for this style.
			// The callback supplies defaults per DrawState on demand.
			m_backgroundStyle = new UiControlStyle("Calendar",new UiProcessStyleDefaultValues(CreateInitBackgroundStyleValues),BorderEdges.Bottom);
			
			m_headerStyle = new UiControlStyle("Header",new UiProcessStyleDefaultValues(CreateInitHeaderStyleValues));		
		}
 
		/// <summary>
		/// Sets defaults only for Normal and Disabled and leaves other states untouched. Every path
		/// still ends in OnStylesCreated, so listeners can adjust the defaults of any state.
		/// </summary>
		void CreateInitBackgroundStyleValues(UiStyle style,DrawState drawState)
		{
			switch(drawState)
			{
				case DrawState.Normal:
					style.BackColor = SystemColors.Window;	
					style.ForeColor = SystemColors.WindowText;
					style.BackOptions.Style = FillStyle.Solid;
					style.BackOptions.ImageAlignment = ImageAlignment.Tile;
					style.Border.Color = Color.Black;
					style.Border.Style = BorderStyle.Solid;
					style.Border.Width = 1;
					break;
				case DrawState.Disabled:
					style.ForeColor = SystemColors.WindowText;
					style.Border.Color = SystemColors.ControlDark;
					style.Border.Style = BorderStyle.None;
					// This later assignment wins, so a disabled background ends with ControlDark
					// text rather than WindowText.
					style.ForeColor = SystemColors.ControlDark;
					break;
				default:
					break;
			}
			OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
		}

		/// <summary>
		/// Header defaults follow the same pattern as the background callback. Only Normal and
		/// Disabled get values, the Normal font is set through ButtonPainter, and OnStylesCreated
		/// is raised for every state.
		/// </summary>
		void CreateInitHeaderStyleValues(UiStyle style,DrawState drawState)
		{
			switch(drawState)
			{
				case DrawState.Normal:
					style.BackColor = SystemColors.Control;
					style.ForeColor = SystemColors.ControlText;
					style.BackOptions.Style = FillStyle.Solid;
					style.Border.Color = SystemColors.ControlDark;
					style.Border.Style = BorderStyle.Solid;
					style.Border.Width = 1;
					ButtonPainter.SetDefaultFont(style.FontData);
					break;
				case DrawState.Disabled:
					style.BackColor = SystemColors.Control;
					style.ForeColor = SystemColors.ControlDark;
					break;
			}
			OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
		}

		#endregion

		#region Properties

		UiControlStyle m_backgroundStyle;
		/// <summary>
		/// Styles associated with the calendar background.
		/// </summary>
		[Description("Styles associated with the calendar background.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle BackgroundStyle
		{
			get { return m_backgroundStyle; }
			set { m_backgroundStyle = value; }
		}

		UiControlStyle m_headerStyle;
		/// <summary>
		/// Styles associated with the calendar header.
		/// </summary>
		[Description("Styles associated with the calendar header.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle HeaderStyle
		{
			get { return m_headerStyle; }
			set { m_headerStyle = value; }
		}

		/// <summary>
		/// Returns the number of styles in the UiCalendarStyles.
		/// </summary>
		/// <remarks>This property does not represent number of UiStyle objects, but number of supported control styles.</remarks>
		[Description("Returns the number of styles in the UiCalendarStyles.")]
		[Browsable(false)]
		public override int Count
		{
			get { return StyleCount; }					
		}
		
		/// <summary>
		/// Returns a specified style in the UiCalendarStyles
		/// </summary> 
		/// <param name="index">A numeric value specifying the index of the UiControlStyle object in the collection.</param>
		/// <remarks>Remember that index values are zero-based.</remarks>
		/// <returns>Returns a UiControlStyle object.</returns>
		public override UiControlStyle this[int index]
		{
			get 
			{
				// Index 0 is the background and 1 is the header. Any other value throws a plain
				// Exception; for example, 2 gives "2 is out of range!".
				switch(index)
				{
					case 0:
						return m_backgroundStyle;
					case 1:
						return m_headerStyle;
					default:
						throw new Exception(index.ToString(CultureInfo.CurrentCulture) + " is out of range!");
				}
			}
			set 
			{ 
				switch(index)
				{
					case 0:
						m_backgroundStyle = value;
						break;
					case 1:
						m_headerStyle = value;
						break;
					default:
						throw new Exception(index.ToString(CultureInfo.CurrentCulture) + " is out of range!");
				}
			}
		} 

		/// <summary>
		/// Use to return a particular UiControlStyle object by name within a UiCalendarStyles.
		/// </summary>
		/// <remarks>
		/// This property is case-insensitive.
		/// </remarks>
		/// <param name="styleName">A string specifing name of the style object within a style collection.</param>
		/// <returns>Returns a UiControlStyle object specified by name.</returns>
		public override UiControlStyle this[string styleName]
		{
			get 
			{ 
				// Lower-casing with the invariant culture makes "HeaderStyle" and "HEADERSTYLE"
				// match alike. "background" and "backgroundstyle" are aliases, but "header" alone
				// is not one. A null name throws from ToLower.
				switch(styleName.ToLower(CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						return m_backgroundStyle;
					case "headerstyle":
						return m_headerStyle;						
				}	
				// Unknown names yield null here, unlike the integer indexer, which throws.
				return null;
			}
			set 
			{ 
				// Unknown names are ignored without error, and no style is replaced.
				switch(styleName.ToLower(CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						m_backgroundStyle = value;
						return;
					case "headerstyle":
						m_headerStyle = value;
						return;
				}	
			}
		} 

		#endregion

		#region Overrides

		protected override string ClassName
		{
			get { return "UiCalendarStyles"; }
		}

		protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			// These names match those passed to the UiControlStyle constructors in CreateStyles.
			UiControlStylesBase.ConnectStyleToManager(m_backgroundStyle,styleManager,"Calendar");
			UiControlStylesBase.ConnectStyleToManager(m_headerStyle,styleManager,"Header");
		}

		#endregion

		#region ISerializable Members
		
		protected void SerializeStyles(SerializationInfo info, StreamingContext context)
		{
			try
			{
				// The whole collection travels as one XML string under the key read by the
				// serialization constructor.
				string xml = this.ToXml();
				info.AddValue("UiCalendarStyles",xml);	
			}
			catch(Exception e)
			{
				throw e;
			}
		}
	
		#endregion
		
		#region ISerializable Members

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The ISerializable entry point only delegates, so the key and format are defined once
			// in SerializeStyles.
			SerializeStyles(info,context);
		}

		#endregion
	}
	#endregion
	
	#region UiDateStyleCollection
	/// <summary>
	/// The collection of styles used to draw the days of a calendar.
	/// </summary>
	[TypeConverter(typeof(UiDateStylesTypeConverter))]
	[Serializable]
	public class UiDateStyleCollection : UiStyles , ISerializable
	{
		#region Constructors

		internal UiDateStyleCollection()
		{
			// Creates all seven predefined day styles through base.Add.
			CreateStyles();
		}

		/// <summary>
		/// This constructor is reserved for serialization
		/// when serialization the object.
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected UiDateStyleCollection(SerializationInfo info, StreamingContext context) : this()
		{
			try
			{
				// The key must match the one SerializeStyles writes.
				string xml = info.GetString("UiDateStyleCollection");	
				
				((IXMLable)this).FromXml(xml);				

				// Subscribes each loaded style's Changed event so that edits surface through
				// StyleChanged.
				foreach(UiStyle style in this)
				{					
					style.Changed += new UiStyleChangedEventHandler(OnStyleChanged);	
				}
			}
			catch(Exception)
			{
				throw;
			}
		}

		#endregion

		#region Properties

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiStyle Normal
		{
			// Like the six properties below, this recreates the style with its defaults when the
			// collection holds no style by this name.
			get 
			{
				if(base["Normal"] == null)CreateNormalStyle();
				return base["Normal"];
			}
		} 

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiStyle Focused
		{
			get 
			{
				if(base["Focused"] == null)CreateFocusStyle();
				return base["Focused"];
			}
		} 

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiStyle Trailing
		{
			get 
			{
				if(base["Trailing"] == null)CreateTrailingStyle();
				return base["Trailing"];
			}
		} 

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiStyle Today
		{
			get 
			{
				if(base["Today"] == null)CreateTodayStyle();
				return base["Today"];
			}
		} 

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiStyle Special
		{
			get 
			{
				if(base["Special"] == null)CreateSpecialStyle();
				return base["Special"];
			}
		} 

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiStyle WeekdayCaption
		{
			get 
			{
				if(base["WeekdayCaption"] == null)CreateWeekdayCaptionStyle();
				return base["WeekdayCaption"];
			}
		} 

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiStyle WeekNumber
		{
			get 
			{
				if(base["WeekNumber"] == null)CreateWeekNumberStyle();
				return base["WeekNumber"];
			}
		} 
		#endregion

		#region Events

		[Category("Appearance")]
		[Description("Occurs whenever any style object changes.")]
		public event UiStyleChangedEventHandler StyleChanged;
		/// <summary>
		/// Raises StyleChanged with this collection as sender instead of the individual style.
		/// </summary>
		protected virtual void OnStyleChanged(UiStyleChangedEventArgs e)
		{
			if(StyleChanged != null)StyleChanged(this,e);
		}

		/// <summary>
		/// Adapts a style's Changed signature to the protected raiser, which replaces the sender
		/// with the collection.
		/// </summary>
		private void OnStyleChanged(object sender, UiStyleChangedEventArgs e)
		{
			OnStyleChanged(e);
		}

		#endregion
	
		#region Methods

		/// <summary>
		/// Remove a style object from a UiStyles.
		/// </summary>
		/// <param name="styleName">Specifies the name of the style object being removed.</param>
		/// <returns>Returns true if the style is being removed false if attempts to remove a predefined style object.</returns>
		public bool Remove(string styleName)
		{
			// The comparison is exact and case-sensitive. Remove("Today") shows a message box and
			// returns false, while Remove("today") is passed to the base collection.
			foreach(string styleNameIgnore in m_predefinedNames)
			{
				if(styleName == styleNameIgnore)
				{
					MessageBox.Show("Cannot delete predefined style!");
					return false;
				}
			}
			return base.Remove(styleName);
		}

		/// <summary>
		/// Removes a style from the collection at the given index.
		/// </summary>
		/// <param name="index">Specifies the index of the style being removed.</param>
		/// <returns>Returns true if the style is being removed false if attempts to remove a predefined style object.</returns>
		public bool RemoveAt(int index)
		{
			// Checks the bounds, then resolves the name, so the predefined-name check applies to
			// removal by index as well.
			if(index < 0 || index >= base.Count)
			{
				throw new System.ArgumentOutOfRangeException();
			}
			string styleName = base[index].Name;
			return Remove(styleName);
		}

		protected override void OnStylesLoaded(EventArgs e)
		{
			// After a bulk load, every style present is subscribed for change relaying.
			foreach(UiStyle style in this)
			{					
				style.Changed += new UiStyleChangedEventHandler(OnStyleChanged);	
			}
			base.OnStylesLoaded(e);
		}

		protected override void OnStyleAdded(UiStyleEventArgs e)
		{
			// Each added style is subscribed here, which also covers the styles created by the
			// Create*Style helpers through base.Add.
			e.Style.Changed += new UiStyleChangedEventHandler(OnStyleChanged);	
			base.OnStyleAdded(e);
		}

		protected override void OnStyleRemoved(UiStyleEventArgs e)
		{
			// Removing with a new delegate works because delegate equality compares the target and
			// the method, so the earlier subscription is dropped.
			e.Style.Changed -= new UiStyleChangedEventHandler(OnStyleChanged);	
			base.OnStyleRemoved(e);
		}
			
		/// <summary>
		/// The result of base.Contains is not used. The style is built, given its defaults and
		/// added.
		/// </summary>
		private void CreateNormalStyle()
		{
			base.Contains("Normal");
			UiStyle styleNormal = new UiStyle();
			styleNormal.Name = "Normal";
			ApplySpecialSettings(styleNormal);
			base.Add(styleNormal);
		}

		private void CreateTodayStyle()
		{
			UiStyle style = new UiStyle();
			style.Name = "Today";
			ApplySpecialSettings(style);
			base.Add(style);
		}
	
		private void CreateFocusStyle()
		{
			UiStyle style = new UiStyle();
			style.Name = "Focused";
			ApplySpecialSettings(style);
			base.Add(style);
		}

		private void CreateTrailingStyle()
		{
			UiStyle style = new UiStyle();
			style.Name = "Trailing";
			ApplySpecialSettings(style);
			base.Add(style);
		}

		private void CreateSpecialStyle()
		{
			UiStyle style = new UiStyle();
			style.Name = "Special";
			ApplySpecialSettings(style);
			base.Add(style);
		}
		private void CreateWeekdayCaptionStyle()
		{
			UiStyle style = new UiStyle();
			style.Name = "WeekdayCaption";
			ApplySpecialSettings(style);
			base.Add(style);
		}
		private void CreateWeekNumberStyle()
		{
			UiStyle style = new UiStyle();
			style.Name = "WeekNumber";
			ApplySpecialSettings(style);
			base.Add(style);
		}

		/// <summary>
		/// Creates the seven names listed in m_predefinedNames, which Remove protects.
		/// </summary>
		private void CreateStyles()
		{
			CreateNormalStyle();
			CreateTodayStyle();
			CreateFocusStyle();
			CreateTrailingStyle();
			CreateSpecialStyle();
			CreateWeekdayCaptionStyle();
			CreateWeekNumberStyle();
		}
		
		/// <summary>
		/// Applies per-name defaults and then calls ResetSaveFlags on the style. Names outside the
		/// seven return early, so their flags are left as they are.
		/// </summary>
		private void ApplySpecialSettings(UiStyle style)
		{
			switch(style.Name)
			{
				case "Normal":
					style.BackOptions.Image = null;	
					style.Border.Style = BorderStyle.None;
					break;
				case "Focused":
					style.Border.Style = BorderStyle.None;		
					style.BackOptions.Style = FillStyle.Solid;
					style.BackColor = SystemColors.Control;
					style.ForeColor = SystemColors.ControlLightLight;
					break;
				case "Trailing":
					style.Border.Style = BorderStyle.None;		
					style.ForeColor = SystemColors.ControlDark;
					break;
				case "Today":
					style.Border.Style = BorderStyle.Solid;		          
					style.Border.Color = Color.DarkRed;
					style.Border.Width = 1;
					break;
				case "Special":
					style.Border.Style = BorderStyle.None;		          
					break;
				case "WeekdayCaption":
					style.Border.Style = BorderStyle.None;					
					// WeekdayCaption draws only a bottom line under the captions, and WeekNumber
					// below draws only a right line.
					style.BorderBottom.Color = SystemColors.ControlDark;
					style.BorderBottom.Style = BorderStyle.Solid;
					style.BorderBottom.Width = 1;
					break;
				case "WeekNumber":
					style.Border.Style = BorderStyle.None;					
					style.BorderRight.Color = SystemColors.ControlDark;
					style.BorderRight.Style = BorderStyle.Solid;
					style.BorderRight.Width = 1;
					break;
				default:
					return;
			}				
			style.ResetSaveFlags();
		}

		#endregion

		#region Style manager

		/// <summary>
		/// Starts true. The disconnect branch of AttachToStyleManager runs once and then returns
		/// early until a connect sets this back to true.
		/// </summary>
		bool m_usePredefined = true;
		/// <summary>
		/// Checked by Remove. It must list the same seven names that CreateStyles builds.
		/// </summary>
		string [] m_predefinedNames = new string[7]{"Normal","Focused","Trailing","Today","Special","WeekdayCaption","WeekNumber"};
		UiStyleManager m_styleManager = null;

		/// <summary>
		/// A null manager rebases every style except Normal onto Normal. A non-null manager sets
		/// m_usePredefined and rebases each style except Normal onto the manager's style named
		/// "Calendar." plus the style name, falling back to Normal when that is absent.
		/// </summary>
		internal void AttachToStyleManager(UiStyleManager styleManager)
		{
			// Disconnect
			if(styleManager == null)
			{
				if(!m_usePredefined)return;
				m_usePredefined = false;
					
				foreach(UiStyle childStyle in this)
				{
					if(childStyle.Name != "Normal")
					{
						childStyle.BaseStyle = this["Normal"];
					}
				}
			}						
			// Connect
			else
			{
				m_usePredefined = true;
				// change parent style of all styles to control.item style or adjust
				foreach(UiStyle childStyle in this)
				{
					if(childStyle.Name != "Normal")
					{
						// For the Today style this looks up "Calendar.Today" in the manager's
						// styles.
						UiStyle defaultStyle = ((UiStyleManagerBase)styleManager).Styles["Calendar." + childStyle.Name];
						if(defaultStyle == null)
						{
							childStyle.BaseStyle = this.Normal;
						}
						else
						{
							// The child's unsaved properties are reset through ButtonPainter
							// before it takes the manager's style as its base.
							ButtonPainter.ResetUnsavedProperties(childStyle);
							childStyle.BaseStyle = defaultStyle;
						}
					}
				}
			}			
		}
		#endregion

		#region ISerializable Members

		protected void SerializeStyles(SerializationInfo info, StreamingContext context)
		{
			try
			{
				// The collection is stored as one XML string under the key that the serialization
				// constructor reads.
				string xml = this.ToXml();
				info.AddValue("UiDateStyleCollection",xml);	
			}
			catch(Exception e)
			{
				throw e;
			}
		}

		#endregion

		#region ISerializable Members

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The ISerializable entry point only delegates, so the key lives in SerializeStyles
			// alone.
			SerializeStyles(info,context);
		}

		#endregion
	}
	#endregion
	
	#region UiDateStylesTypeConverter
	/// <summary>
	/// Converts a UiDateStyleCollection from and to XML text and resource bytes.
	/// </summary>
	public sealed class UiDateStylesTypeConverter : ExpandableObjectConverter
	{
		/// <summary>
		/// Accepts XML text and resource bytes; other source types are left to the base converter.
		/// </summary>
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			if(sourceType == typeof(string))
			return true;
			else if(sourceType == typeof(byte[]))
			return true;
			else
				return base.CanConvertFrom (context, sourceType);
		}
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			// Only byte[] is advertised as a target; conversion to string is refused here.
			if(destinationType == typeof(string))
				return false;
			else if(destinationType == typeof(byte[]))
				return true;
			else
				return base.CanConvertTo(context, destinationType);
		}
		/// <summary>
		/// A non-empty string is loaded as XML into a new collection. Byte arrays are decoded as
		/// UTF-16 first. An empty string, a null value or any other type returns null without
		/// calling the base converter.
		/// </summary>
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			object result = null;
			if(value != null)
			{
				if(value.GetType()==typeof(string))
				{
					//deserialize from string
					string xml = value as string;
					if(xml.Length > 0)
					{
						UiDateStyleCollection dateStyles = new UiDateStyleCollection();
						((IXMLable)dateStyles).FromXml(xml);
						result = dateStyles;
					}
				}
				else if(value.GetType()==typeof(byte[]))
				{
					//deserialize from byte[]
					byte[] b = value as byte[];
					if(b!=null)
					{
						Decoder dec = (new UnicodeEncoding()).GetDecoder();
						// For a zero-based array this equals the length; 10 bytes decode to 5
						// UTF-16 chars.
						int ubound = b.GetUpperBound(0) + 1;
						int charCount = dec.GetCharCount(b, 0, ubound);
						char [] chArr = new Char[charCount];
						dec.GetChars(b, 0, ubound, chArr, 0);
						UiDateStyleCollection dateStyles = new UiDateStyleCollection();
						((IXMLable)dateStyles).FromXml(new string(chArr));
						result = dateStyles;   
					}
				}
			}
			return result;
		}
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			object result = null;
			// A null destination type is passed on to the base converter.
			if(destinationType != null)
			{
				UiDateStyleCollection dateStyles = value as UiDateStyleCollection;
				if(destinationType==typeof(string) && dateStyles != null)
				{
					result = dateStyles.ToXml();
					result = null;
				}
				else if(destinationType==typeof(byte[]) && dateStyles != null)
				{
					//serialize for .resx							
					string xml = dateStyles.ToXml();
					// Encodes the XML as UTF-16, the same encoding ConvertFrom decodes, so the
					// bytes round-trip. A 5-char string gives 10 bytes, and flushing with true
					// leaves no partial characters pending.
					char [] chArr = xml.ToCharArray();
					int ubound = chArr.GetUpperBound(0) + 1;
					Encoder enc = (new UnicodeEncoding()).GetEncoder();
					byte [] b = new byte[enc.GetByteCount(chArr, 0, ubound, false)];
					enc.GetBytes(chArr, 0, ubound, b, 0, true);
					result = b; 
				}
			}
			else
			{
				result = base.ConvertTo (context, culture, value, destinationType);
			}
			return result;
		}
	}
	#endregion
}
