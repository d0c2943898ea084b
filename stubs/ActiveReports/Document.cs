// Stand-in for the report engine the Indexer names under DataDynamics.ActiveReports.Document: the
// document a report runs into and the printer it goes to. A plain stand-in: it keeps no pages; the
// printer is chosen among the system's printers.
namespace DataDynamics.ActiveReports.Document
{
	using System.Drawing.Printing;

	public class Document
	{
		private readonly Printer m_printer = new Printer();

		public Printer Printer
		{
			get { return m_printer; }
		}
	}

	public class Printer
	{
		private PrinterSettings m_settings = new PrinterSettings();

		/// <summary>
		/// "" chooses the default printer. Choosing one that isn't installed, or the default when
		/// none is set, throws InvalidPrinterException.
		/// </summary>
		public string PrinterName
		{
			get { return m_settings.PrinterName; }
			set
			{
				PrinterSettings settings = new PrinterSettings();
				if (value.Length > 0)
				{
					bool installed = false;
					foreach (string name in PrinterSettings.InstalledPrinters)
					{
						installed |= name == value;
					}
					if (!installed)
					{
						throw new InvalidPrinterException(settings);
					}
					settings.PrinterName = value;
				}
				if (!settings.IsValid)
				{
					throw new InvalidPrinterException(settings);
				}
				m_settings = settings;
			}
		}
	}
}
