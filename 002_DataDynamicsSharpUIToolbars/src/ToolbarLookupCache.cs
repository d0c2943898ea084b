using System.Collections;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The tables that turn the names of the customize menus' commands into their case numbers,
	/// each built on first use and kept for the process.
	/// </summary>
	internal static class ToolbarLookupCache
	{
		internal static Hashtable ToolLookup;
		internal static Hashtable BandLookup;
		internal static Hashtable ChannelLookup;
	}
}
