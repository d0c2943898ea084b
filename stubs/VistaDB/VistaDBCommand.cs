// Stand-in for the embedded SQL database the Indexer names under VistaDB.Provider: a command. A
// small working replacement that runs the statement on SQLite (Mono.Data.Sqlite), translating the
// one form of the database's own dialect that SQLite lacks, "SELECT [DISTINCT] TOP n ...", into
// SQLite's "... LIMIT n". Values stay parameters.
namespace VistaDB.Provider
{
	using System;
	using System.Collections.Generic;
	using System.Data;
	using System.Globalization;
	using System.Text.RegularExpressions;

	using Mono.Data.Sqlite;

	public sealed class VistaDBCommand : IVistaDBCommand, IVistaDBParameterCollection
	{
		private static readonly Regex s_selectTop = new Regex(
			@"^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+(\d+)\s+(.*?)(\s*;?\s*)$",
			RegexOptions.IgnoreCase | RegexOptions.Singleline);

		private readonly SqliteCommand m_command;
		private readonly List<VistaDBParameter> m_parameters = new List<VistaDBParameter>();

		internal VistaDBCommand(SqliteConnection connection, string commandText)
		{
			m_command = connection.CreateCommand();
			m_command.CommandText = ToSqlite(commandText);
		}

		/// <summary>
		/// "SELECT Top 1 a FROM t WHERE b = 2" becomes "SELECT a FROM t WHERE b = 2 LIMIT 1"; any
		/// other statement is handed on as written.
		/// </summary>
		internal static string ToSqlite(string commandText)
		{
			return s_selectTop.Replace(commandText, "$1$3 LIMIT $2$4");
		}

		public IVistaDBParameterCollection Parameters
		{
			get { return this; }
		}

		public IVistaDBParameter Add(string parameterName, VistaDBType dbType, object value)
		{
			VistaDBParameter parameter = new VistaDBParameter(parameterName, dbType, value);
			m_parameters.Add(parameter);
			return parameter;
		}

		public IVistaDBParameter Add(string parameterName, object value)
		{
			VistaDBParameter parameter = new VistaDBParameter(parameterName, null, value);
			m_parameters.Add(parameter);
			return parameter;
		}

		public IVistaDBDataReader ExecuteReader(bool closeConnection)
		{
			Bind();
			return new VistaDBDataReader(m_command.ExecuteReader(
				closeConnection ? CommandBehavior.CloseConnection : CommandBehavior.Default));
		}

		public int ExecuteNonQuery()
		{
			Bind();
			return m_command.ExecuteNonQuery();
		}

		public void Dispose()
		{
			m_command.Dispose();
		}

		/// <summary>
		/// Hands the values on as SQLite parameters; a name without its '@' gets one, so "RecordID"
		/// binds "@RecordID".
		/// </summary>
		private void Bind()
		{
			m_command.Parameters.Clear();
			foreach (VistaDBParameter parameter in m_parameters)
			{
				string name = parameter.ParameterName;
				if (name.Length == 0 || "@:$".IndexOf(name[0]) < 0)
				{
					name = "@" + name;
				}
				SqliteParameter sqliteParameter = new SqliteParameter(name);
				if (parameter.VistaDBType == VistaDBType.Int64)
				{
					sqliteParameter.DbType = DbType.Int64;
					sqliteParameter.Value = parameter.Value == null || parameter.Value is DBNull
						? (object)DBNull.Value
						: Convert.ToInt64(parameter.Value, CultureInfo.InvariantCulture);
				}
				else
				{
					sqliteParameter.Value = parameter.Value ?? DBNull.Value;
				}
				m_command.Parameters.Add(sqliteParameter);
			}
		}
	}

	internal sealed class VistaDBParameter : IVistaDBParameter
	{
		private readonly string m_parameterName;
		private readonly VistaDBType? m_dbType;

		internal VistaDBParameter(string parameterName, VistaDBType? dbType, object value)
		{
			m_parameterName = parameterName;
			m_dbType = dbType;
			Value = value;
		}

		public string ParameterName
		{
			get { return m_parameterName; }
		}

		internal VistaDBType? VistaDBType
		{
			get { return m_dbType; }
		}

		public object Value { get; set; }
	}
}
