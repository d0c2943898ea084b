namespace PDFtoolkitX
{
	/// <summary>
	/// The kind of long operation whose progress the document reports. The sink helper passes it on
	/// as given, and no caller names an operation, so none is named here.
	/// </summary>
	public enum TxgtOperation
	{
	}
}
