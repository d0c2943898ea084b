// Stand-in for the embedded SQL database the Indexer names under VistaDB.Provider: the rows of a
// query. A small working replacement that reads them from SQLite (Mono.Data.Sqlite).
namespace VistaDB.Provider
{
	using System;
	using System.Globalization;

	using Mono.Data.Sqlite;

	public sealed class VistaDBDataReader : IVistaDBDataReader
	{
		private readonly SqliteDataReader m_reader;

		internal VistaDBDataReader(SqliteDataReader reader)
		{
			m_reader = reader;
		}

		public bool Read()
		{
			return m_reader.Read();
		}

		public string GetString(int ordinal)
		{
			return Convert.ToString(m_reader.GetValue(ordinal), CultureInfo.CurrentCulture);
		}

		public void Close()
		{
			m_reader.Close();
		}

		public void Dispose()
		{
			m_reader.Dispose();
		}
	}
}
