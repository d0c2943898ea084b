// Stand-in for the embedded SQL database the Indexer names under VistaDB.Provider: a connection to
// one database file. A small working replacement that opens the file with SQLite
// (Mono.Data.Sqlite), which makes it when it doesn't exist yet.
namespace VistaDB.Provider
{
	using System;
	using System.Data;
	using System.Data.Common;

	using Mono.Data.Sqlite;

	public sealed class VistaDBConnection : IDisposable
	{
		private readonly SqliteConnection m_connection;

		/// <summary>
		/// connectionString names the database file as "Data Source=path"; a string without '='
		/// is taken as the path itself.
		/// </summary>
		public VistaDBConnection(string connectionString)
		{
			string dataSource = connectionString;
			if (connectionString.IndexOf('=') >= 0)
			{
				DbConnectionStringBuilder builder = new DbConnectionStringBuilder();
				builder.ConnectionString = connectionString;
				dataSource = (string)builder["Data Source"];
			}
			SqliteConnectionStringBuilder sqlite = new SqliteConnectionStringBuilder();
			sqlite.DataSource = dataSource;
			m_connection = new SqliteConnection(sqlite.ConnectionString);
		}

		public ConnectionState State
		{
			get { return m_connection.State; }
		}

		public void Open()
		{
			m_connection.Open();
		}

		public void Close()
		{
			m_connection.Close();
		}

		public void Dispose()
		{
			m_connection.Dispose();
		}

		public IVistaDBCommand CreateCommand(string commandText)
		{
			return new VistaDBCommand(m_connection, commandText);
		}
	}
}
