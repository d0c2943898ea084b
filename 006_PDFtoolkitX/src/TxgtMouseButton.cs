namespace PDFtoolkitX
{
	/// <summary>
	/// The mouse button of a viewer mouse down or up event.
	/// </summary>
	public enum TxgtMouseButton
	{
		mbLeft = 0,
		mbRight = 1,
		mbMiddle = 2
	}
}
