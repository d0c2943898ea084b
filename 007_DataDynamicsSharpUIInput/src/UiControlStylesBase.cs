/*
 * Base for a control's styles collections: subclasses expose a fixed number of UiControlStyle
 * entries by index and name, and this class adds enumeration over those indexes, reset and
 * dispose, XML round-tripping and linking to a UiStyleManager. The XML has a UiControlStyles root
 * with a ClassName attribute and one StyleSheet per entry in index order. Each StyleSheet holds a
 * Style element for every draw state worth saving, and FromXml reads them back by position. With a
 * manager attached, each style's BaseStyle is taken from the manager style of the same name.
 * Creating or renaming a style rebases it the same way.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	#region UiControlStylesBase
	/// <summary>
	/// The UiControlStylesBase implements the basic functionality of controls styles collections.
	/// </summary>
	[Serializable]
	[Description("The UiControlStylesBase implements the basic functionality of controls styles collections.")]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	public abstract class UiControlStylesBase : IEnumerable, IXMLable
	{
		/// <summary>
		/// Null means no manager; changed only through the StyleManager property.
		/// </summary>
		private UiStyleManager styleManager = null;

		/// <summary>
		/// Set on the styles a control lends to a control it shows (its drop-down's list or
		/// calendar, its list's scroll bar): that control draws with them and leaves them to
		/// their owner.
		/// </summary>
		internal bool Lent;

		internal UiControlStylesBase()
		{
		}

		public abstract int Count
		{
			get;
		}

		public abstract UiControlStyle this[int index]
		{
			get;
			set;
		}

		public abstract UiControlStyle this[string styleName]
		{
			get;
			set;
		}

		protected abstract string ClassName
		{
			get;
		}

		public virtual void Dispose()
		{
			foreach(UiControlStyle controlStyle in this)
			{
				controlStyle.Dispose();
			}
		}

		/// <summary>
		/// Reinitializes object to the state equal to state just after the object construction. Resets the all properties back to their defaults.
		/// </summary>
		[Description("Reinitializes object to the state equal to state just after the object construction. Resets the all properties back to their defaults.")]
		public virtual void Reset()
		{
			foreach(UiControlStyle controlStyle in this)
			{
				controlStyle.Clear();
			}
		}

		/// <summary>
		/// Occurs whenever the Style has changed.
		/// </summary>
		[Description("Occurs whenever the Style has changed.")]
		[Category("Appearance")]
		public event UiControlStyleEventHandler StyleChanged;

		protected virtual void OnStyleChanged(UiControlStyleEventArgs e)
		{
			if(StyleChanged != null)
			{
				StyleChanged(this,e);
			}
		}

		/// <summary>
		/// Occurs whenever the Style has created.
		/// </summary>
		[Description("Occurs whenever the Style has created.")]
		[Category("Appearance")]
		public event UiControlStyleEventHandler StylesCreated;

		/// <summary>
		/// If the manager has a style named like the new one, the style is reset and inherits from
		/// it. Save flags are then cleared so a freshly created style is not treated as changed by
		/// ShouldSaveStyle. The NameChanged subscription rebases the style later if it is renamed.
		/// </summary>
		protected virtual void OnStylesCreated(UiControlStyleEventArgs e)
		{
			if(StyleManager != null)
			{
				UiStyle baseStyle = StyleManager[e.Style.Name];
				if(baseStyle != null)
				{
					e.Style.Reset();
					e.Style.BaseStyle = baseStyle;
				}
			}
			e.Style.ResetSaveFlags();
			e.Style.NameChanged += new UiStyleNameChangeEventHandler(OnStyleNameChanged);
			if(StylesCreated != null)
			{
				StylesCreated(this,e);
			}
		}

		/// <summary>
		/// StyleSheet Index is 1-based, incremented before writing; two entries give Index="1" and
		/// "2". FromXml ignores it and relies on order.
		/// </summary>
		public virtual string ToXml()
		{
			StringBuilder sb = new StringBuilder(512);
			StringWriter sw = new StringWriter(sb,CultureInfo.InvariantCulture);
			UiXmlWriter writer = new UiXmlWriter(sw);
			int index = 0;
			writer.Formatting = Formatting.None;
			writer.Namespaces = false;
			writer.WriteStartElement("UiControlStyles");
			writer.WriteAttributeString("ClassName",GetClassName());
			foreach(UiControlStyle controlStyle in this)
			{
				index++;
				writer.WriteStartElement("StyleSheet");
				writer.WriteAttributeString("Index",index.ToString(CultureInfo.InvariantCulture));
				// WriteRaw inserts the fragment unescaped, so the state elements nest directly
				// inside StyleSheet.
				writer.WriteRaw(StyleSheetToXml(controlStyle));
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
			writer.Flush();
			return sb.ToString();
		}

		/// <summary>
		/// Null input is a no-op. Each StyleSheet advances to the next entry via this[index], each
		/// Style records the state name, and each UiStyle is read into that state of the current
		/// entry. Unknown state names are skipped. More StyleSheets than entries fail in the
		/// subclass indexer. Every Style element must carry a Name attribute.
		/// </summary>
		public virtual void FromXml(string xml)
		{
			if(xml == null)
			{
				return;
			}
			StringReader sr = new StringReader(xml);
			XmlTextReader reader = new XmlTextReader(sr);
			// DTDs are refused and no resolver is set, so no external entities are loaded.
			reader.DtdProcessing = DtdProcessing.Prohibit;
			reader.XmlResolver = null;
			UiControlStyle controlStyle = null;
			int index = 0;
			string styleName = "";
			try
			{
				while(reader.Read())
				{
					if(reader.NodeType != XmlNodeType.Element)
					{
						continue;
					}
					switch(reader.Name)
					{
						case "StyleSheet":
							controlStyle = this[index];
							index++;
							break;
						case "Style":
							styleName = reader.GetAttribute("Name").ToString(CultureInfo.InvariantCulture);
							break;
						case "UiStyle":
							switch(styleName)
							{
								case "Normal":
									ReadStyle(controlStyle.Normal,reader);
									break;
								case "Hot":
									ReadStyle(controlStyle.Hot,reader);
									break;
								case "Focused":
									ReadStyle(controlStyle.Focused,reader);
									break;
								case "Disabled":
									ReadStyle(controlStyle.Disabled,reader);
									break;
							}
							break;
					}
				}
			}
			finally
			{
				if(reader != null)
				{
					reader.Close();
				}
			}
		}

		/// <summary>
		/// ReadInnerXml moves the reader past the element. The name is set after FromXml so the
		/// Name attribute wins over anything the inner XML sets.
		/// </summary>
		private void ReadStyle(UiStyle style,XmlTextReader reader)
		{
			if(style == null)
			{
				return;
			}
			string name = reader.GetAttribute("Name").ToString(CultureInfo.InvariantCulture);
			string innerXml = reader.ReadInnerXml();
			style.FromXml(innerXml);
			style.Name = name;
		}

		/// <summary>
		/// States are checked in the order Normal, Hot, Focused, Disabled. One is written only when
		/// bqu holds for it and ShouldSaveStyle accepts it against the name bqr returns.
		/// </summary>
		private string StyleSheetToXml(UiControlStyle ss)
		{
			StringBuilder sb = new StringBuilder(512);
			StringWriter sw = new StringWriter(sb,CultureInfo.InvariantCulture);
			UiXmlWriter writer = new UiXmlWriter(sw);
			writer.Formatting = Formatting.None;
			writer.Namespaces = false;
			if(ss.bqu(DrawState.Normal) && ShouldSaveStyle(ss.Normal,ss.bqr(DrawState.Normal)))
			{
				WriteStyle(ss.Normal,writer,"Normal");
			}
			if(ss.bqu(DrawState.Hot) && ShouldSaveStyle(ss.Hot,ss.bqr(DrawState.Hot)))
			{
				WriteStyle(ss.Hot,writer,"Hot");
			}
			if(ss.bqu(DrawState.Focused) && ShouldSaveStyle(ss.Focused,ss.bqr(DrawState.Focused)))
			{
				WriteStyle(ss.Focused,writer,"Focused");
			}
			if(ss.bqu(DrawState.Disabled) && ShouldSaveStyle(ss.Disabled,ss.bqr(DrawState.Disabled)))
			{
				WriteStyle(ss.Disabled,writer,"Disabled");
			}
			return sb.ToString();
		}

		/// <summary>
		/// The Name attribute carries the state label that FromXml matches on.
		/// </summary>
		private void WriteStyle(UiStyle style,UiXmlWriter writer,string styleName)
		{
			if(style == null)
			{
				return;
			}
			writer.WriteStartElement("Style");
			writer.WriteAttributeString("Name",styleName);
			writer.WriteRaw(style.ToXml());
			writer.WriteEndElement();
		}

		/// <summary>
		/// Combo-box styles are reported under a name chosen by the type of their drop-down styles;
		/// all others use ClassName.
		/// </summary>
		private string GetClassName()
		{
			string className = ClassName;
			if(this is UiComboBoxStyles)
			{
				UiComboBoxStyles comboStyles = (UiComboBoxStyles)this;
				if(comboStyles.DropDownStyles is UiListBoxStyles)
				{
					return "DataDynamics.SharpUI.Input.UiComboBoxWithListStyles";
				}
				if(comboStyles.DropDownStyles is UiSimpleControlStyles)
				{
					return "DataDynamics.SharpUI.Input.UiComboBoxWithButtonStyles";
				}
				if(comboStyles.DropDownStyles is UiCalendarStyles)
				{
					return "DataDynamics.SharpUI.Input.UiComboBoxWithCalendarStyles";
				}
				return className;
			}
			return className;
		}

		/// <summary>
		/// Each call returns a new enumerator over indexes 0 to Count-1.
		/// </summary>
		public IEnumerator GetEnumerator()
		{
			return new UiControlStylesBase.ControlStylesEnumerator(this);
		}

		internal UiStyleManager StyleManager
		{
			get{ return styleManager;}
			set
			{
				// Clearing an already empty manager does nothing. Clearing a set one round-trips
				// through XML, so only the values ToXml saves survive the reset. Any other
				// assignment, even the same manager, reconnects.
				if(styleManager == null && value == null)
				{
					return;
				}
				styleManager = value;
				if(styleManager == null)
				{
					string xml = ToXml();
					Reset();
					FromXml(xml);
				}
				ConnectToStyleManager(styleManager);
			}
		}

		/// <summary>
		/// Connects styles from the collection and from the StyleManager by them name. Uses the BaseStyle property of styles from the collection to connect to the StyleManager.
		/// </summary>
		[Description("Connects styles from the collection and from the StyleManager by them name. Uses the BaseStyle property of styles from the collection to connect to the StyleManager.")]
		protected internal virtual void ConnectToStyleManager(UiStyleManager styleManager)
		{
		}

		/// <summary>
		/// States that are null are skipped.
		/// </summary>
		internal void ResetAllSaveFlags()
		{
			foreach(UiControlStyle controlStyle in this)
			{
				foreach(UiStyle style in controlStyle)
				{
					if(style != null)
					{
						style.ResetSaveFlags();
					}
				}
			}
		}

		/// <summary>
		/// Without a manager nothing happens. Otherwise the style inherits from the manager style
		/// with the new name, or from none if there is none. StyleChanged is raised with
		/// DrawState.Normal whichever state was renamed.
		/// </summary>
		private void OnStyleNameChanged(object sender,UiStyleNameEventArgs e)
		{
			if(styleManager != null)
			{
				UiStyle baseStyle = styleManager[e.NewName];
				if(baseStyle != null)
				{
					e.Style.BaseStyle = baseStyle;
				}
				else
				{
					e.Style.BaseStyle = null;
				}
				OnStyleChanged(new UiControlStyleEventArgs(e.Style,DrawState.Normal));
			}
		}

		/// <summary>
		/// A state counts as renamed when bqu holds for it and its name differs from what bqr
		/// returns for it.
		/// </summary>
		private bool HasRenamedStyles(UiControlStyle controlStyle)
		{
			if(controlStyle.bqu(DrawState.Normal) && controlStyle.Normal.Name != controlStyle.bqr(DrawState.Normal))
			{
				return true;
			}
			if(controlStyle.bqu(DrawState.Hot) && controlStyle.Hot.Name != controlStyle.bqr(DrawState.Hot))
			{
				return true;
			}
			if(controlStyle.bqu(DrawState.Focused) && controlStyle.Focused.Name != controlStyle.bqr(DrawState.Focused))
			{
				return true;
			}
			if(controlStyle.bqu(DrawState.Disabled) && controlStyle.Disabled.Name != controlStyle.bqr(DrawState.Disabled))
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// True as soon as any entry has a renamed state or any state with non-zero save flags.
		/// </summary>
		internal bool HasSaveFlags()
		{
			foreach(UiControlStyle controlStyle in this)
			{
				if(HasRenamedStyles(controlStyle))
				{
					return true;
				}
				foreach(UiStyle style in controlStyle)
				{
					if(style != null && style.GetSaveFlags() != 0)
					{
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// A null style is never saved, a renamed one always is, and otherwise only one with
		/// non-zero save flags is saved.
		/// </summary>
		private bool ShouldSaveStyle(UiStyle style,string defaultName)
		{
			if(style == null)
			{
				return false;
			}
			if(style.Name != defaultName)
			{
				return true;
			}
			return style.GetSaveFlags() != 0;
		}

		/// <summary>
		/// A null manager is a no-op. Each non-null style with a matching manager style is
		/// serialized, reset and reloaded before being linked, so only its saved values override
		/// the inherited ones.
		/// </summary>
		internal static void ConnectStyleToManager(UiControlStyle controlStyle,UiStyleManager styleManager,string category)
		{
			if(styleManager == null)
			{
				return;
			}
			controlStyle.bqj();
			controlStyle.bqi();
			foreach(UiStyle style in controlStyle)
			{
				if(style == null)
				{
					continue;
				}
				UiStyle baseStyle = styleManager[style.Name];
				if(baseStyle != null)
				{
					string xml = style.ToXml();
					style.Reset();
					style.FromXml(xml);
					style.BaseStyle = baseStyle;
				}
			}
			controlStyle.bqk();
		}

		/// <summary>
		/// Starts before the first entry; MoveNext increments first, then compares with the live
		/// Count. Current outside 0 to Count-1 returns null instead of throwing.
		/// </summary>
		public class ControlStylesEnumerator : IEnumerator
		{
			private UiControlStylesBase styles;
			private int position = -1;

			public ControlStylesEnumerator(UiControlStylesBase styles)
			{
				this.styles = styles;
			}

			public UiControlStyle Current
			{
				get{ return GetStyle(position);}
			}

			object IEnumerator.Current
			{
				get{ return GetStyle(position);}
			}

			bool IEnumerator.MoveNext()
			{
				position++;
				return position < styles.Count;
			}

			void IEnumerator.Reset()
			{
				position = -1;
			}

			private UiControlStyle GetStyle(int index)
			{
				if(index < 0 || index >= styles.Count)
				{
					return null;
				}
				return styles[index];
			}
		}
	}
	#endregion
}
