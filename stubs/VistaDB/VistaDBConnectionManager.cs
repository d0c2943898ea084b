// Stand-in for the embedded SQL database the Indexer names under VistaDB: the one connection the
// program works through. A small working replacement on SQLite (Mono.Data.Sqlite).
namespace VistaDB
{
	using System.Data;

	using VistaDB.Provider;

	/// <summary>
	/// Holds the program's database connection: the program sets it to the database it opens, and
	/// reading it opens the connection again when a reader has closed it.
	/// </summary>
	public static class VistaDBConnectionManager
	{
		private static VistaDBConnection m_connection;

		public static VistaDBConnection Connection
		{
			get
			{
				if (m_connection != null && m_connection.State != ConnectionState.Open)
				{
					m_connection.Open();
				}
				return m_connection;
			}
			set { m_connection = value; }
		}
	}
}
