// Stand-in for the word-processing control the Indexer names under TXTextControl. A small working
// replacement on a WinForms RichTextBox: it loads a document from a file (RTF, or plain text), finds
// and selects text, zooms, and counts the document's pages.
namespace TXTextControl
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing;
	using System.Globalization;
	using System.IO;
	using System.Text.RegularExpressions;
	using System.Windows.Forms;

	/// <summary>
	/// The form of a document file. The control's own format is RTF.
	/// </summary>
	public enum StreamType
	{
		/// <summary>
		/// The control's own format; loading a file of another form throws FormatException.
		/// </summary>
		InternalUnicodeFormat,

		/// <summary>
		/// RTF when the file starts as RTF does, plain text otherwise.
		/// </summary>
		AutoDetect
	}

	[Flags]
	public enum FindOptions
	{
		MatchCase = 1
	}

	public class TextControl : RichTextBox
	{
		private const string RtfStart = @"{\rtf";

		// The page's text area: a letter-size page less one inch on each side, at 96 dpi.
		private const int PageTextWidth = 624;
		private const int PageTextHeight = 864;

		private static readonly Regex s_fontSize = new Regex(@"\\fs(\d+)");

		private int m_zoomFactor = 100;
		private string m_unzoomedRtf;
		private bool m_zooming;
		private List<int> m_pageStarts;

		public event EventHandler Scroll;

		public TextControl()
		{
			EditMode = true;
			AutoPageSwitch = true;
			HideSelection = false;
		}

		/// <summary>
		/// False makes the document read-only.
		/// </summary>
		[DefaultValue(true)]
		public bool EditMode
		{
			get { return !ReadOnly; }
			set { ReadOnly = !value; }
		}

		/// <summary>
		/// True while CurrentPage follows the page shown at the top of the view as it scrolls.
		/// </summary>
		[DefaultValue(true)]
		public bool AutoPageSwitch { get; set; }

		public int Length
		{
			get { return TextLength; }
		}

		/// <summary>
		/// The zoom in percent; 100 shows the document's own font sizes.
		/// </summary>
		[DefaultValue(100)]
		public new int ZoomFactor
		{
			get { return m_zoomFactor; }
			set
			{
				int zoomFactor = Math.Max(1, value);
				if (zoomFactor == m_zoomFactor)
				{
					return;
				}
				if (m_unzoomedRtf == null)
				{
					m_unzoomedRtf = ScaleFontSizes(Rtf, 100.0 / m_zoomFactor);
				}
				int selectionStart = SelectionStart;
				int selectionLength = SelectionLength;
				m_zoomFactor = zoomFactor;
				m_zooming = true;
				Rtf = ScaleFontSizes(m_unzoomedRtf, zoomFactor / 100.0);
				m_zooming = false;
				Select(selectionStart, selectionLength);
			}
		}

		/// <summary>
		/// Multiplies each font size (\fs, in half points) of the RTF by scale, to one point at least.
		/// </summary>
		private static string ScaleFontSizes(string rtf, double scale)
		{
			return s_fontSize.Replace(rtf, match => @"\fs" + Math.Max(2,
				(int)Math.Round(int.Parse(match.Groups[1].Value, CultureInfo.InvariantCulture) * scale)));
		}

		public int PageCount
		{
			get { return PageStarts.Count; }
		}

		/// <summary>
		/// The page whose text is at the top of the view, from 1; while the control isn't shown,
		/// the page that holds the caret.
		/// </summary>
		public int CurrentPage
		{
			get
			{
				int topCharacter = Visible && IsHandleCreated ? GetCharIndexFromPosition(new Point(1, 1)) : SelectionStart;
				int page = 0;
				while (page < PageStarts.Count && PageStarts[page] <= topCharacter)
				{
					page++;
				}
				return Math.Max(1, page);
			}
		}

		public void Load(string path, StreamType streamType)
		{
			string text = File.ReadAllText(path);
			bool isRtf = text.StartsWith(RtfStart, StringComparison.Ordinal);
			if (streamType == StreamType.InternalUnicodeFormat && !isRtf)
			{
				throw new FormatException(path + " is not in the control's own format.");
			}
			int zoomFactor = m_zoomFactor;
			m_zoomFactor = 100;
			m_unzoomedRtf = null;
			m_pageStarts = null;
			if (isRtf)
			{
				Rtf = text;
			}
			else
			{
				Text = text;
			}
			ZoomFactor = zoomFactor;
			Select(0, 0);
		}

		/// <summary>
		/// Finds text after the selection and selects it; returns where it starts, or -1.
		/// </summary>
		public new int Find(string text)
		{
			return Find(text, -1, 0);
		}

		/// <summary>
		/// Finds text from start, or after the selection when start is -1, and selects it; returns
		/// where it starts, or -1.
		/// </summary>
		public int Find(string text, int start, FindOptions options)
		{
			if (start < 0)
			{
				start = SelectionStart + SelectionLength;
			}
			StringComparison comparison = (options & FindOptions.MatchCase) != 0
				? StringComparison.Ordinal
				: StringComparison.CurrentCultureIgnoreCase;
			int index = start <= TextLength ? Text.IndexOf(text, start, comparison) : -1;
			if (index >= 0)
			{
				Select(index, text.Length);
				ScrollToCaret();
			}
			return index;
		}

		protected override void OnTextChanged(EventArgs e)
		{
			m_pageStarts = null;
			if (!m_zooming)
			{
				m_unzoomedRtf = null;
			}
			base.OnTextChanged(e);
		}

		protected override void OnVScroll(EventArgs e)
		{
			base.OnVScroll(e);
			OnScroll(e);
		}

		protected override void OnHScroll(EventArgs e)
		{
			base.OnHScroll(e);
			OnScroll(e);
		}

		protected virtual void OnScroll(EventArgs e)
		{
			if (Scroll != null)
			{
				Scroll(this, e);
			}
		}

		/// <summary>
		/// Where each page's text starts: the document is laid out in the control's font, unzoomed,
		/// on the page's text area, and a form feed starts a new page.
		/// </summary>
		private List<int> PageStarts
		{
			get
			{
				if (m_pageStarts == null)
				{
					m_pageStarts = new List<int>();
					m_pageStarts.Add(0);
					int linesPerPage = Math.Max(1, PageTextHeight / Font.Height);
					int lines = 0;
					int paragraphStart = 0;
					string text = Text;
					while (paragraphStart <= text.Length)
					{
						int paragraphEnd = text.IndexOfAny(new char[] { '\n', '\f' }, paragraphStart);
						if (paragraphEnd < 0)
						{
							paragraphEnd = text.Length;
						}
						string paragraph = text.Substring(paragraphStart, paragraphEnd - paragraphStart);
						int paragraphLines = Math.Max(1, TextRenderer.MeasureText(paragraph, Font,
							new Size(PageTextWidth, int.MaxValue), TextFormatFlags.WordBreak).Height / Font.Height);
						for (int line = 0; line < paragraphLines; line++)
						{
							if (lines == linesPerPage)
							{
								m_pageStarts.Add(paragraphStart + paragraph.Length * line / paragraphLines);
								lines = 0;
							}
							lines++;
						}
						if (paragraphEnd < text.Length && text[paragraphEnd] == '\f')
						{
							m_pageStarts.Add(paragraphEnd + 1);
							lines = 0;
						}
						paragraphStart = paragraphEnd + 1;
					}
				}
				return m_pageStarts;
			}
		}
	}
}
