using System;

namespace Base
{
	/// <summary>
	/// A value that tells its owner when it has changed.
	/// </summary>
	internal abstract class ChangeNotifierBase
	{
		/// <summary>
		/// Occurs when the value has changed.
		/// </summary>
		public event EventHandler Changed;

		/// <summary>
		/// Raises the Changed event.
		/// </summary>
		protected void NotifyChanged()
		{
			if (Changed != null)
				Changed(this, EventArgs.Empty);
		}
	}
}
