using System.Runtime.InteropServices;

namespace DataDynamics.Shared.SharpGrid
{
	/// <summary>
	/// Encapsulates the value of a cell.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct Value
	{
		/// <summary>
		/// Represents a Value object that is a null reference (Nothing).
		/// </summary>
		public static Value Null;

		public object V;

		public Value(object v)
		{
			V = v;
		}

		public bool CanDisplayAsText()
		{
			return true;
		}

		public bool IsDBNull()
		{
			// True for DBNull.Value, which a database null is stored as.
			return System.Convert.IsDBNull(V);
		}

		public bool IsNull()
		{
			// Treats both a null reference and DBNull as null.
			return V == null || IsDBNull();
		}

		public override string ToString()
		{
			// A null value shows as an empty string. DBNull shows through its own ToString.
			if (V != null)
				return V.ToString();
			return "";
		}
	}
}
