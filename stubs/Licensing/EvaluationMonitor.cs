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
		public EvaluationMonitor(string productId)
		{
			string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), productId);
			string recordPath = Path.Combine(folder, "evaluation");
			DateTime now = DateTime.UtcNow;
			DateTime firstUseDate = now;
			DateTime lastUseDate = now;
			int useCount = 1;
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
					firstUseDate = new DateTime(firstUse, DateTimeKind.Utc);
					lastUseDate = new DateTime(Math.Max(lastUse, now.Ticks), DateTimeKind.Utc);
					useCount = usageCount < int.MaxValue ? usageCount + 1 : usageCount;
				}
				else
				{
					firstUseDate = DateTime.MinValue;
					useCount = int.MaxValue;
				}
			}
			Directory.CreateDirectory(folder);
			File.WriteAllText(recordPath, string.Format(CultureInfo.InvariantCulture, "{0} {1} {2}",
				firstUseDate.Ticks, lastUseDate.Ticks, useCount));
		}
	}
}
