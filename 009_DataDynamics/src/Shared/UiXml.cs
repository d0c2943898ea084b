using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Xml;

namespace DataDynamics.Shared
{
	#region UiXmlWriter

	/// <summary>
	/// XML writer for styles. Each WriteElement... method writes one element holding one value in
	/// the text form that UiXmlReader's Extract... methods read back: numbers and booleans in
	/// invariant XML form, colors as their known name, "Empty", or "A,R,G,B", images as base64 PNG.
	/// </summary>
	public class UiXmlWriter : XmlTextWriter
	{
		public UiXmlWriter(TextWriter writer) : base(writer)
		{
		}

		public void WriteElementInteger(string name, int value)
		{
			WriteElementString(name, XmlConvert.ToString(value));
		}

		public void WriteElementShort(string name, short value)
		{
			WriteElementString(name, XmlConvert.ToString(value));
		}

		public void WriteElementFloat(string name, float value)
		{
			WriteElementString(name, XmlConvert.ToString(value));
		}

		public void WriteElementBool(string name, bool value)
		{
			WriteElementString(name, XmlConvert.ToString(value));
		}

		public void WriteElementColor(string name, Color value)
		{
			WriteElementString(name, ColorToString(value));
		}

		public void WriteElementImage(string name, Image value)
		{
			WriteStartElement(name);
			if (value != null)
			{
				MemoryStream stream = new MemoryStream();
				// A copy is saved, so images whose own format has no encoder are written too.
				using (Bitmap bitmap = new Bitmap(value))
				{
					bitmap.Save(stream, ImageFormat.Png);
				}
				byte[] bytes = stream.ToArray();
				WriteBase64(bytes, 0, bytes.Length);
			}
			WriteEndElement();
		}

		internal static string ColorToString(Color color)
		{
			if (color.IsEmpty)
				return "Empty";
			if (color.IsKnownColor)
				return color.Name;
			return String.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", color.A, color.R, color.G, color.B);
		}
	}

	#endregion

	#region UiXmlReader

	/// <summary>
	/// XML reader for styles. ReadInnerXml and ReadOuterXml leave the reader on the node after the
	/// element they read; the next Read then stays on that node instead of skipping it, so a loop
	/// of Read calls that hands whole elements on to ReadInnerXml or ReadOuterXml sees every
	/// element.
	/// </summary>
	public class UiXmlReader : XmlTextReader
	{
		private bool m_onUnreadNode;

		public UiXmlReader(TextReader reader) : base(reader)
		{
			m_onUnreadNode = false;
		}

		public override bool Read()
		{
			if (m_onUnreadNode)
			{
				m_onUnreadNode = false;
				return ReadState == ReadState.Interactive;
			}
			return base.Read();
		}

		public override string ReadInnerXml()
		{
			bool onElement = (NodeType == XmlNodeType.Element);
			string xml = base.ReadInnerXml();
			if (onElement)
				m_onUnreadNode = true;
			return xml;
		}

		public override string ReadOuterXml()
		{
			bool onElement = (NodeType == XmlNodeType.Element);
			string xml = base.ReadOuterXml();
			if (onElement)
				m_onUnreadNode = true;
			return xml;
		}

		public int ExtractIntValue(string text)
		{
			return XmlConvert.ToInt32(text.Trim());
		}

		public short ExtractShortValue(string text)
		{
			return XmlConvert.ToInt16(text.Trim());
		}

		public byte ExtractByteValue(string text)
		{
			return XmlConvert.ToByte(text.Trim());
		}

		public float ExtractFloatValue(string text)
		{
			return XmlConvert.ToSingle(text.Trim());
		}

		public bool ExtractBoolValue(string text)
		{
			return XmlConvert.ToBoolean(text.Trim());
		}

		public Color ExtractColorValue(string text)
		{
			text = text.Trim();
			if (text.Length == 0 || text == "Empty")
				return Color.Empty;
			string[] parts = text.Split(',');
			if (parts.Length == 4)
			{
				return Color.FromArgb(
					XmlConvert.ToInt32(parts[0].Trim()),
					XmlConvert.ToInt32(parts[1].Trim()),
					XmlConvert.ToInt32(parts[2].Trim()),
					XmlConvert.ToInt32(parts[3].Trim()));
			}
			return Color.FromName(text);
		}

		/// <summary>
		/// Reads an image back from the base64 text of its element; an empty element gives null.
		/// </summary>
		public Image ExtractImageValue(string text)
		{
			text = text.Trim();
			if (text.Length == 0)
				return null;
			byte[] bytes = Convert.FromBase64String(text);
			using (MemoryStream stream = new MemoryStream(bytes))
			using (Image image = Image.FromStream(stream))
			{
				// The copy keeps no link to the stream, which is closed here.
				return new Bitmap(image);
			}
		}
	}

	#endregion

	#region StyleXmlCodes

	/// <summary>
	/// Table from the element names of style data XML to the codes StyleData reads them by; the
	/// reader builds it on first use.
	/// </summary>
	internal sealed class StyleXmlCodes
	{
		private StyleXmlCodes()
		{
		}

		internal static Hashtable ElementCodes;
	}

	#endregion
}
