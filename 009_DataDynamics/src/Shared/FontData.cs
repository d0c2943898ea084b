/*
 * FontData is a property-grid view over the font settings of a StyleData. Every property reads and
 * writes straight through to that StyleData, so no value is held here. Changes show up in every
 * FontData built over the same StyleData. Each property has Reset and ShouldSerialize methods,
 * which the Windows Forms designer finds by name to clear a setting and to decide whether to write
 * it out. ToString builds the text the expandable converter shows on the collapsed row.
 */
namespace DataDynamics.Shared
{
		using System.Drawing.Design;
		using System.ComponentModel;
		using System.Text;

		using DataDynamics.InternalClasses;

		[LocalizedDescription("DESC_FONTDATA")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public sealed class FontData
		{
				//===========================================================================
				// Construction/Destruction
				//===========================================================================
				internal FontData(StyleData styleData)
				{
						// The StyleData is kept, not copied, and is not checked for null, although
						// every member dereferences it.
						m_styleData = styleData;
				}

				//===========================================================================
				// Properties
				//===========================================================================
				[LocalizedDescription("DESC_FONTDATA_NAME")]
				[Editor(typeof(FontNameEditor), typeof(UITypeEditor))]
				public string Name
				{
						get { return m_styleData.FontName; }
						set { m_styleData.SetFontName(value); }
				}

				public void ResetName()
				{ m_styleData.ClearProperty(StyleProperties.FontName); }

				public bool ShouldSerializeName()
				{ return m_styleData.IsAssignedLow(StyleProperties.FontName); }

				[LocalizedDescription("DESC_FONTDATA_BOLD")]
				public bool Bold
				{
						get { return m_styleData.FontBold; }
						set { m_styleData.SetFontBold(value); }
				}

				public void ResetBold()
				{ m_styleData.ClearProperty(StyleProperties.FontBold); }

				public bool ShouldSerializeBold()
				{ return m_styleData.IsAssignedLow(StyleProperties.FontBold); }

				[LocalizedDescription("DESC_FONTDATA_ITALIC")]
				public bool Italic
				{
						get { return m_styleData.FontItalic; }
						set { m_styleData.SetFontItalic(value); }
				}

				public void ResetItalic()
				{ m_styleData.ClearProperty(StyleProperties.FontItalic); }

				public bool ShouldSerializeItalic()
				{ return m_styleData.IsAssignedLow(StyleProperties.FontItalic); }

				[LocalizedDescription("DESC_FONTDATA_STRIKEOUT")]
				public bool Strikeout
				{
						get { return m_styleData.FontStrikeout; }
						set { m_styleData.SetFontStrikeout(value); }
				}

				public void ResetStrikeout()
				{ m_styleData.ClearProperty(StyleProperties.FontStrikeout); }

				public bool ShouldSerializeStrikeout()
				{ return m_styleData.IsAssignedLow(StyleProperties.FontStrikeout); }

				[LocalizedDescription("DESC_FONTDATA_UNDERLINE")]
				public bool Underline
				{
						get { return m_styleData.FontUnderline; }
						set { m_styleData.SetFontUnderline(value); }
				}

				public void ResetUnderline()
				{ m_styleData.ClearProperty(StyleProperties.FontUnderline); }

				public bool ShouldSerializeUnderline()
				{ return m_styleData.IsAssignedLow(StyleProperties.FontUnderline); }

				[LocalizedDescription("DESC_FONTDATA_SIZEINPOINTS")]
				public float SizeInPoints
				{
						// GDIFontCache rejects sizes above 128 points and returns no font for
						// sizes of zero or below.
						get { return m_styleData.FontSize; }
						set { m_styleData.SetFontSize(value); }
				}

				public void ResetSizeInPoints()
				{ m_styleData.ClearProperty(StyleProperties.FontSize); }

				public bool ShouldSerializeSizeInPoints()
				{ return m_styleData.IsAssignedLow(StyleProperties.FontSize); }

				[LocalizedDescription("DESC_FONTDATA_GDICHARSET")]
				public byte GdiCharSet
				{
						// GDIFontCache uses this value to choose a per-charset size table; 0
						// shares the default one.
						get { return m_styleData.FontGdiCharSet; }
						set { m_styleData.SetFontGdiCharSet(value); }
				}

				public void ResetGdiCharSet()
				{ m_styleData.ClearProperty(StyleProperties.FontGdiCharSet); }

				public bool ShouldSerializeGdiCharSet()
				{ return m_styleData.IsAssignedLow(StyleProperties.FontGdiCharSet); }

				//===========================================================================
				// Member functions
				//===========================================================================
				[LocalizedDescription("DESC_FONTDATA_TOSTRING")]
				public override string ToString()
				{
						StringBuilder sb = new StringBuilder(64);
						// Parts appear in a fixed order: name, size, Bold, Italic, Strikeout,
						// Underline. Each separator is added only when something comes before it.
						// Arial at 10.5 points, bold and underlined, gives
						// Arial;10.5pt;Bold;Underline, and nothing set gives an empty string. The
						// charset is not shown.
						if (m_styleData.FontName != null && m_styleData.FontName.Length > 0)
								sb.Append(m_styleData.FontName);
						if (m_styleData.FontSize > 0)
						{
								if (sb.Length > 0) sb.Append(';');
								// float.ToString uses the current culture, so the decimal
								// separator may be a comma.
								sb.Append(m_styleData.FontSize.ToString());
								sb.Append("pt");
						}
						if (m_styleData.FontBold)
						{
								if (sb.Length > 0)	sb.Append(';');
								sb.Append("Bold");
						}
						if (m_styleData.FontItalic)
						{
								if (sb.Length > 0) sb.Append(';');
								sb.Append("Italic");
						}
						if (m_styleData.FontStrikeout)
						{
								if (sb.Length > 0) sb.Append(';');
								sb.Append("Strikeout");
						}
						if (m_styleData.FontUnderline)
						{
								if (sb.Length > 0) sb.Append(';');
								sb.Append("Underline");
						}
						return sb.ToString();
				}

				//===========================================================================
				// Data members
				//===========================================================================
				private StyleData m_styleData;
		}
}
