/// <summary>
/// Holds three shared static Hashtable fields; each stays null until some code assigns it.
/// </summary>
internal class CacheTables
{
	internal static System.Collections.Hashtable ItemTable;
	internal static System.Collections.Hashtable KeyTable;
	internal static System.Collections.Hashtable ValueTable;
}
