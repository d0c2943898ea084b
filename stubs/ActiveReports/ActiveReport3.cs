// Stand-in for the report engine the Indexer names under DataDynamics.ActiveReports: the report
// base class. A plain stand-in: it renders nothing; Run raises the report's events in their order
// so the report's own code computes what each control shows, and the controls keep that text.
namespace DataDynamics.ActiveReports
{
	using System;
	using System.ComponentModel;

	public class ActiveReport3 : Component
	{
		private readonly SectionCollection m_sections = new SectionCollection();
		private readonly PageSettings m_pageSettings = new PageSettings();
		private readonly Document.Document m_document = new Document.Document();

		public delegate void FetchEventHandler(object sender, FetchEventArgs eArgs);

		/// <summary>
		/// FetchData's argument: the report's code clears EOF to ask for another detail.
		/// </summary>
		public class FetchEventArgs : EventArgs
		{
			public bool EOF { get; set; }
		}

		public event EventHandler ReportStart;
		public event EventHandler ReportEnd;
		public event FetchEventHandler FetchData;

		public SectionCollection Sections
		{
			get { return m_sections; }
		}

		/// <summary>
		/// The page's margins, in inches.
		/// </summary>
		public PageSettings PageSettings
		{
			get { return m_pageSettings; }
		}

		public Document.Document Document
		{
			get { return m_document; }
		}

		/// <summary>
		/// Runs the report on one page: ReportStart, the report header's and page header's Format,
		/// then FetchData and the detail's Format for each record, then the page footer's and report
		/// footer's Format, and ReportEnd. FetchData starts with EOF set, so the detail is formatted
		/// once unless the report's code clears EOF for a further record.
		/// </summary>
		public void Run()
		{
			OnReportStart(EventArgs.Empty);
			FormatSections<ReportHeader>();
			FormatSections<PageHeader>();
			FetchEventArgs fetch;
			do
			{
				fetch = new FetchEventArgs();
				fetch.EOF = true;
				OnFetchData(fetch);
				FormatSections<Detail>();
			}
			while (!fetch.EOF);
			FormatSections<PageFooter>();
			FormatSections<ReportFooter>();
			OnReportEnd(EventArgs.Empty);
		}

		protected virtual void OnReportStart(EventArgs e)
		{
			if (ReportStart != null)
			{
				ReportStart(this, e);
			}
		}

		protected virtual void OnReportEnd(EventArgs e)
		{
			if (ReportEnd != null)
			{
				ReportEnd(this, e);
			}
		}

		protected virtual void OnFetchData(FetchEventArgs e)
		{
			if (FetchData != null)
			{
				FetchData(this, e);
			}
		}

		private void FormatSections<T>() where T : Section
		{
			foreach (Section section in m_sections)
			{
				if (section is T)
				{
					section.RaiseFormat();
				}
			}
		}
	}

	public class PageSettings
	{
		private readonly Margins m_margins = new Margins();

		public Margins Margins
		{
			get { return m_margins; }
		}
	}

	/// <summary>
	/// Page margins in inches, one inch each until set.
	/// </summary>
	public class Margins
	{
		public Margins()
		{
			Left = 1f;
			Right = 1f;
			Top = 1f;
			Bottom = 1f;
		}

		public float Left { get; set; }
		public float Right { get; set; }
		public float Top { get; set; }
		public float Bottom { get; set; }
	}
}
