using System;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	#region UiPanelStylesBase
	/// <summary>
	/// The UiPanelStylesBase implements the basic functionality of the panel controls' style
	/// collections: indexed style sheets (UiPanelStyle), their link to a style manager by name,
	/// and their XML form.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	public abstract class UiPanelStylesBase : IEnumerable, IXMLable
	{
		private UiStyleManager styleManager = null;

		internal UiPanelStylesBase()
		{
		}

		public abstract int Count
		{
			get;
		}

		public abstract UiPanelStyle this[int index]
		{
			get;
			set;
		}

		public abstract UiPanelStyle this[string styleName]
		{
			get;
			set;
		}

		protected abstract string ClassName
		{
			get;
		}

		/// <summary>
		/// Creates the style sheets with their default values and raises StylesCreated.
		/// </summary>
		protected abstract void InitializeStyleSheets();

		/// <summary>
		/// Connects the style sheets to the styles of the manager of the same name.
		/// </summary>
		protected virtual void ConnectToStyleManager(UiStyleManager styleManager)
		{
		}

		/// <summary>
		/// Occurs whenever a style of the collection has changed.
		/// </summary>
		[Category("Appearance")]
		public event EventHandler StyleChanged;

		/// <summary>
		/// Occurs whenever the style sheets were created anew.
		/// </summary>
		[Category("Appearance")]
		public event EventHandler StylesCreated;

		protected virtual void OnStyleChanged(EventArgs e)
		{
			if (StyleChanged != null)
			{
				StyleChanged(this, e);
			}
		}

		protected virtual void OnStylesCreated(EventArgs e)
		{
			foreach (UiPanelStyle panelStyle in this)
			{
				if (panelStyle == null)
				{
					continue;
				}
				foreach (UiStyle style in panelStyle)
				{
					if (style == null)
					{
						continue;
					}
					style.ResetSaveFlags();
					style.NameChanged += new UiStyleNameChangeEventHandler(OnStyleNameChanged);
				}
			}
			if (StylesCreated != null)
			{
				StylesCreated(this, e);
			}
		}

		/// <summary>
		/// Returns to the state just after construction: the style sheets are built again with
		/// their defaults, linked to no style manager.
		/// </summary>
		public virtual void Reset()
		{
			foreach (UiPanelStyle panelStyle in this)
			{
				if (panelStyle != null)
				{
					panelStyle.Dispose();
				}
			}
			styleManager = null;
			InitializeStyleSheets();
		}

		/// <summary>
		/// True when a style of the collection holds values or a name other than its defaults.
		/// </summary>
		internal bool IsDirty()
		{
			foreach (UiPanelStyle panelStyle in this)
			{
				if (panelStyle == null)
				{
					continue;
				}
				foreach (UiStyle style in panelStyle)
				{
					if (ShouldSaveStyle(panelStyle, style))
					{
						return true;
					}
				}
			}
			return false;
		}

		public IEnumerator GetEnumerator()
		{
			for (int i = 0; i < Count; i++)
			{
				yield return this[i];
			}
		}

		internal UiStyleManager StyleManager
		{
			get { return styleManager; }
			set
			{
				if (styleManager == null && value == null)
				{
					return;
				}
				styleManager = value;
				if (styleManager == null)
				{
					// Without a manager the sheets keep only their own values.
					string xml = ToXml();
					Reset();
					FromXml(xml);
				}
				ConnectToStyleManager(styleManager);
				OnStyleChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// Links each style of the sheet to the manager's style of the same name, keeping only
		/// its own values.
		/// </summary>
		internal static void ConnectStyleSheetToManager(UiPanelStyle panelStyle, UiStyleManager styleManager)
		{
			if (panelStyle == null || styleManager == null)
			{
				return;
			}
			panelStyle.DisposeResolvedStyles();
			foreach (UiStyle style in panelStyle)
			{
				if (style == null)
				{
					continue;
				}
				UiStyle baseStyle = styleManager[style.Name];
				if (baseStyle != null)
				{
					string xml = style.ToXml();
					style.Reset();
					style.FromXml(xml);
					style.BaseStyle = baseStyle;
				}
			}
		}

		private void OnStyleNameChanged(object sender, UiStyleNameEventArgs e)
		{
			if (styleManager != null)
			{
				e.Style.BaseStyle = styleManager[e.NewName];
				OnStyleChanged(EventArgs.Empty);
			}
		}

		#region IXMLable

		public virtual string ToXml()
		{
			StringBuilder sb = new StringBuilder(512);
			StringWriter sw = new StringWriter(sb, CultureInfo.InvariantCulture);
			XmlTextWriter writer = new XmlTextWriter(sw);
			writer.Formatting = Formatting.None;
			writer.Namespaces = false;
			writer.WriteStartElement("UiPanelStyles");
			writer.WriteAttributeString("ClassName", ClassName);
			int index = 0;
			foreach (UiPanelStyle panelStyle in this)
			{
				index++;
				writer.WriteStartElement("StyleSheet");
				writer.WriteAttributeString("Index", index.ToString(CultureInfo.InvariantCulture));
				if (panelStyle != null)
				{
					WriteStyle(panelStyle, panelStyle.Normal, writer, "Normal");
					WriteStyle(panelStyle, panelStyle.Hot, writer, "Hot");
					WriteStyle(panelStyle, panelStyle.Disabled, writer, "Disabled");
					WriteStyle(panelStyle, panelStyle.Focused, writer, "Focused");
				}
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
			writer.Flush();
			return sb.ToString();
		}

		public virtual void FromXml(string xml)
		{
			if (xml == null || xml.Length == 0)
			{
				return;
			}
			XmlTextReader reader = new XmlTextReader(new StringReader(xml));
			reader.DtdProcessing = DtdProcessing.Prohibit;
			reader.XmlResolver = null;
			UiPanelStyle panelStyle = null;
			int index = 0;
			string stateName = "";
			try
			{
				while (reader.Read())
				{
					if (reader.NodeType != XmlNodeType.Element)
					{
						continue;
					}
					switch (reader.Name)
					{
						case "StyleSheet":
							// Sheets are matched to slots by their order.
							panelStyle = index < Count ? this[index] : null;
							index++;
							break;
						case "Style":
							stateName = reader.GetAttribute("Name");
							break;
						case "UiStyle":
							if (panelStyle == null)
							{
								break;
							}
							switch (stateName)
							{
								case "Normal":
									ReadStyle(panelStyle.Normal, reader);
									break;
								case "Hot":
									ReadStyle(panelStyle.Hot, reader);
									break;
								case "Disabled":
									ReadStyle(panelStyle.Disabled, reader);
									break;
								case "Focused":
									ReadStyle(panelStyle.Focused, reader);
									break;
							}
							break;
					}
				}
			}
			finally
			{
				reader.Close();
			}
		}

		private static void ReadStyle(UiStyle style, XmlTextReader reader)
		{
			if (style == null)
			{
				return;
			}
			// The UiStyle element carries the style's own name too.
			style.FromXml(reader.ReadOuterXml());
		}

		private static void WriteStyle(UiPanelStyle panelStyle, UiStyle style, XmlTextWriter writer, string stateName)
		{
			if (!ShouldSaveStyle(panelStyle, style))
			{
				return;
			}
			writer.WriteStartElement("Style");
			writer.WriteAttributeString("Name", stateName);
			writer.WriteRaw(style.ToXml());
			writer.WriteEndElement();
		}

		/// <summary>
		/// A style is saved when it was renamed or holds values of its own.
		/// </summary>
		private static bool ShouldSaveStyle(UiPanelStyle panelStyle, UiStyle style)
		{
			if (style == null)
			{
				return false;
			}
			if (style.Name != DefaultName(panelStyle, style))
			{
				return true;
			}
			return style.GetSaveFlags() != 0;
		}

		private static string DefaultName(UiPanelStyle panelStyle, UiStyle style)
		{
			if (style == panelStyle.Normal) return panelStyle.Name + ".Normal";
			if (style == panelStyle.Hot) return panelStyle.Name + ".Hot";
			if (style == panelStyle.Disabled) return panelStyle.Name + ".Disabled";
			return panelStyle.Name + ".Focused";
		}

		#endregion
	}
	#endregion
}
