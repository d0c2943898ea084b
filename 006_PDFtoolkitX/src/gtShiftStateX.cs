using System;

namespace PDFtoolkitX
{
	/// <summary>
	/// The keys held down during a viewer mouse event, as a set of flags.
	/// </summary>
	[Flags]
	public enum gtShiftStateX
	{
		ssShift = 1,
		ssAlt = 2,
		ssCtrl = 4
	}
}
