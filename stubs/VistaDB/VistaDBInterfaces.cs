// Stand-in for the embedded SQL database the Indexer names under VistaDB: the command, parameter
// and reader interfaces it calls. A small working replacement that hands every statement on to
// SQLite (Mono.Data.Sqlite); see VistaDB.Provider.VistaDBCommand.
namespace VistaDB
{
	using System;

	/// <summary>
	/// The column types a parameter can be given. The value is converted to the type before it
	/// is bound.
	/// </summary>
	public enum VistaDBType
	{
		Int64
	}

	public interface IVistaDBParameter
	{
		string ParameterName { get; }
		object Value { get; set; }
	}

	public interface IVistaDBParameterCollection
	{
		/// <summary>
		/// Adds a value of the given type. A name the statement doesn't hold binds to nothing.
		/// </summary>
		IVistaDBParameter Add(string parameterName, VistaDBType dbType, object value);

		/// <summary>
		/// Adds a value bound as it is, e.g. Add("@RecordID", 12) for "... where recordid = @RecordID".
		/// </summary>
		IVistaDBParameter Add(string parameterName, object value);
	}

	public interface IVistaDBCommand : IDisposable
	{
		IVistaDBParameterCollection Parameters { get; }

		/// <summary>
		/// Runs the statement and returns its rows; closeConnection closes the connection when the
		/// reader is closed.
		/// </summary>
		IVistaDBDataReader ExecuteReader(bool closeConnection);

		/// <summary>
		/// Runs the statement and returns the number of rows it changed.
		/// </summary>
		int ExecuteNonQuery();
	}

	public interface IVistaDBDataReader : IDisposable
	{
		/// <summary>
		/// Moves to the next row; False when there is none.
		/// </summary>
		bool Read();

		/// <summary>
		/// The value of the column at this position in the select list, as text (a number or date
		/// as its text, Null as "").
		/// </summary>
		string GetString(int ordinal);

		void Close();
	}
}
