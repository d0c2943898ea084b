using System;

namespace DataDynamics.Shared
{
	/// <summary>
	/// Base for objects that release resources through Dispose(bool). Dispose() runs it once with
	/// true and takes the object off the finalizer queue; a finalizer of a derived class calls it
	/// with false. Disposed tells whether it has run.
	/// </summary>
	public abstract class DisposableObject : IDisposable
	{
		private bool m_disposed;

		protected DisposableObject()
		{
			m_disposed = false;
		}

		protected bool Disposed
		{
			get { return m_disposed; }
			set { m_disposed = value; }
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
			m_disposed = true;
		}
	}
}
