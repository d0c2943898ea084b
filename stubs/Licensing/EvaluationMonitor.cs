// Stand-in for the licensing library the Indexer names under Infralution.Licensing: the monitor of
// the product's evaluation. The trial check stays in force: the monitor never reports a licensed or
// registered state and holds no key; it only counts the evaluation from the first-use record it
// keeps for the product.
namespace Infralution.Licensing
{
	using System;
	using System.Globalization;
	using System.IO;

	/// <summary>
	/// Creating the monitor records this use of the product: the first-use record (in the user's
	/// application data, one per product) is written on the first run and counted on from then.
	/// A record that can't be read counts as an evaluation begun long ago, and setting the clock
	/// back doesn't take days off.
	/// </summary>
	public class EvaluationMonitor
	{
		private readonly DateTime m_firstUseDate;
		private readonly DateTime m_lastUseDate;
		private readonly int m_usageCount;

		public EvaluationMonitor(string productId)
		{
			string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), productId);
			string recordPath = Path.Combine(folder, "evaluation");
			DateTime now = DateTime.UtcNow;
			m_firstUseDate = now;
			m_lastUseDate = now;
			m_usageCount = 1;
			if (File.Exists(recordPath))
			{
				string[] fields = File.ReadAllText(recordPath).Split(' ');
				long firstUse, lastUse;
				int usageCount;
				if (fields.Length == 3 &&
					long.TryParse(fields[0], NumberStyles.None, CultureInfo.InvariantCulture, out firstUse) &&
					long.TryParse(fields[1], NumberStyles.None, CultureInfo.InvariantCulture, out lastUse) &&
					int.TryParse(fields[2], NumberStyles.None, CultureInfo.InvariantCulture, out usageCount) &&
					firstUse <= lastUse && lastUse <= DateTime.MaxValue.Ticks)
				{
					m_firstUseDate = new DateTime(firstUse, DateTimeKind.Utc);
					m_lastUseDate = new DateTime(Math.Max(lastUse, now.Ticks), DateTimeKind.Utc);
					m_usageCount = usageCount < int.MaxValue ? usageCount + 1 : usageCount;
				}
				else
				{
					m_firstUseDate = DateTime.MinValue;
					m_usageCount = int.MaxValue;
				}
			}
			Directory.CreateDirectory(folder);
			File.WriteAllText(recordPath, string.Format(CultureInfo.InvariantCulture, "{0} {1} {2}",
				m_firstUseDate.Ticks, m_lastUseDate.Ticks, m_usageCount));
		}

		/// <summary>
		/// When the product was first used, in UTC.
		/// </summary>
		public DateTime FirstUseDate
		{
			get { return m_firstUseDate; }
		}

		/// <summary>
		/// Whole days from the first use to the latest use seen, whichever is later of now and the
		/// record's.
		/// </summary>
		public int DaysInUse
		{
			get { return (int)(m_lastUseDate - m_firstUseDate).TotalDays; }
		}

		/// <summary>
		/// How many times the product has been started, this time included.
		/// </summary>
		public int UsageCount
		{
			get { return m_usageCount; }
		}
	}
}
