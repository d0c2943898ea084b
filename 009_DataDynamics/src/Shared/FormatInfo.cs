using System.ComponentModel;
using System.Drawing;

namespace DataDynamics.Shared
{
	#region FormatInfo
	/// <summary>
	/// Provides access to the text format settings of a style. Like the other sub-objects of
	/// UiStyle it keeps no values of its own: every property reads and writes the style's data.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class FormatInfo
	{
		private StyleData _data;

		internal FormatInfo(UiStyle style)
		{
			_data = style.Attributes;
		}

		public FormatType Type
		{
			get { return _data.FormatType; }
			set { _data.SetFormatType(value); }
		}
		public void ResetType()
		{
			_data.ClearProperty(StyleProperties.FormatType);
		}
		public bool ShouldSerializeType()
		{
			return _data.IsAssignedLow(StyleProperties.FormatType);
		}

		public string CustomFormat
		{
			get { return _data.FormatCustom; }
			set { _data.SetFormatCustom(value); }
		}
		public void ResetCustomFormat()
		{
			_data.ClearProperty(StyleProperties.FormatCustom);
		}
		public bool ShouldSerializeCustomFormat()
		{
			return _data.IsAssignedLow(StyleProperties.FormatCustom);
		}

		public short CustomFormatAlignment
		{
			get { return _data.FormatAlignmentCustom; }
			set { _data.SetFormatAlignmentCustom(value); }
		}

		public Alignment TextAlignment
		{
			get { return _data.FormatTextAlignment; }
			set { _data.SetFormatTextAlignment(value); }
		}
		public void ResetTextAlignment()
		{
			_data.ClearProperty(StyleProperties.FormatTextAlignment);
		}
		public bool ShouldSerializeTextAlignment()
		{
			return _data.IsAssignedLow(StyleProperties.FormatTextAlignment);
		}

		public StringTrimming TextTrimming
		{
			get { return _data.FormatTextTrimming; }
			set { _data.SetFormatTextTrimming(value); }
		}
		public void ResetTextTrimming()
		{
			_data.ClearProperty(StyleProperties.FormatTextTrimming);
		}
		public bool ShouldSerializeTextTrimming()
		{
			return _data.IsAssignedLow(StyleProperties.FormatTextTrimming);
		}

		public TextTrimming TrimStart
		{
			get { return (TextTrimming)_data.FormatFlags[StyleData.TrimStartSection]; }
			set { _data.SetFormatTrimStart(value); }
		}
		public void ResetTrimStart()
		{
			_data.ClearProperty(StyleProperties.FormatTrimStart);
		}
		public bool ShouldSerializeTrimStart()
		{
			return _data.IsAssignedHigh(StyleProperties.FormatTrimStart);
		}

		public TextTrimming TrimEnd
		{
			get { return (TextTrimming)_data.FormatFlags[StyleData.TrimEndSection]; }
			set { _data.SetFormatTrimEnd(value); }
		}
		public void ResetTrimEnd()
		{
			_data.ClearProperty(StyleProperties.FormatTrimEnd);
		}
		public bool ShouldSerializeTrimEnd()
		{
			return _data.IsAssignedHigh(StyleProperties.FormatTrimEnd);
		}

		public WordWrapping WordWrap
		{
			get { return (WordWrapping)_data.FormatFlags[StyleData.WordWrapSection]; }
			set { _data.SetFormatWordWrap(value); }
		}
		public void ResetWordWrap()
		{
			_data.ClearProperty(StyleProperties.FormatWordWrap);
		}
		public bool ShouldSerializeWordWrap()
		{
			return _data.IsAssignedHigh(StyleProperties.FormatWordWrap);
		}

		public string NullText
		{
			get { return _data.FormatDbNull; }
			set { _data.SetFormatDbNull(value); }
		}
		public void ResetNullText()
		{
			_data.ClearProperty(StyleProperties.FormatDbNull);
		}
		public bool ShouldSerializeNullText()
		{
			return _data.IsAssignedHigh(StyleProperties.FormatDbNull);
		}

		public string TrueText
		{
			get { return _data.FormatTrueText; }
			set { _data.SetFormatTrueText(value); }
		}
		public void ResetTrueText()
		{
			_data.ClearProperty(StyleProperties.FormatTrueText);
		}
		public bool ShouldSerializeTrueText()
		{
			return _data.IsAssignedHigh(StyleProperties.FormatTrueText);
		}

		public string FalseText
		{
			get { return _data.FormatFalseText; }
			set { _data.SetFormatFalseText(value); }
		}
		public void ResetFalseText()
		{
			_data.ClearProperty(StyleProperties.FormatFalseText);
		}
		public bool ShouldSerializeFalseText()
		{
			return _data.IsAssignedHigh(StyleProperties.FormatFalseText);
		}

		/// <summary>
		/// The text a value shows in this format: a null or DBNull value shows the null text, a
		/// value under a custom format shows through that format, a bool its true or false text
		/// where one is set, and any other value its own text.
		/// </summary>
		public string Format(object value)
		{
			if (value == null || System.Convert.IsDBNull(value))
				return NullText == null ? "" : NullText;
			if (value is bool)
			{
				string text = (bool)value ? TrueText : FalseText;
				if (text != null && text.Length > 0)
					return text;
			}
			if (Type == FormatType.Custom && value is System.IFormattable && CustomFormat != null && CustomFormat.Length > 0)
				return ((System.IFormattable)value).ToString(CustomFormat, System.Globalization.CultureInfo.CurrentCulture);
			return value.ToString();
		}

		/// <summary>
		/// Called after the style data was loaded from XML. Every property reads the data
		/// directly, so nothing is cached here that would need refreshing.
		/// </summary>
		internal void UpdateAlignmentCustomFromData()
		{
		}
	}
	#endregion FormatInfo
}
