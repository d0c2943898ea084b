// Stand-in for the report engine the Indexer names under DataDynamics.ActiveReports: the report's
// sections. A plain stand-in: each holds its controls and raises Format when the report runs it.
namespace DataDynamics.ActiveReports
{
	using System;
	using System.Collections.ObjectModel;
	using System.ComponentModel;

	public abstract class Section : Component
	{
		private readonly ControlCollection m_controls = new ControlCollection();

		public event EventHandler Format;

		public string Name { get; set; }

		public ControlCollection Controls
		{
			get { return m_controls; }
		}

		internal void RaiseFormat()
		{
			if (Format != null)
			{
				Format(this, EventArgs.Empty);
			}
		}
	}

	public class Detail : Section
	{
	}

	public class ReportHeader : Section
	{
	}

	public class ReportFooter : Section
	{
	}

	public class PageHeader : Section
	{
	}

	public class PageFooter : Section
	{
	}

	public class SectionCollection : Collection<Section>
	{
	}

	public class ControlCollection : Collection<ARControl>
	{
	}
}
