/*
 * Routes each of the seven events of _DTiffViewerEvents_Event, through explicit interface
 * implementations, to the provider's add_ and remove_ methods, which keep m_aEventSinkHelpers and
 * m_ConnectionPoint. The finalizer works on that same state under a lock on the instance: it
 * unadvises each listed sink helper by its cookie, releases the connection point and nulls both
 * fields.
 */
using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
namespace TIFFVIEWERLib
{
	// The events of _DTiffViewerEvents_Event, each handed to the add_ and remove_ methods of the
	// provider; and the Finalize that Dispose runs.
	internal sealed partial class _DTiffViewerEvents_EventProvider
	{
		/// <summary>
		/// Explicit implementation: the event can be reached only through a
		/// _DTiffViewerEvents_Event reference, and the accessors pass the handler on unchanged.
		/// </summary>
		event _DTiffViewerEvents_ClickEventHandler _DTiffViewerEvents_Event.Click
		{
			add { add_Click(value); }
			remove { remove_Click(value); }
		}

		event _DTiffViewerEvents_DblClickEventHandler _DTiffViewerEvents_Event.DblClick
		{
			add { add_DblClick(value); }
			remove { remove_DblClick(value); }
		}

		event _DTiffViewerEvents_MouseDownEventHandler _DTiffViewerEvents_Event.MouseDown
		{
			add { add_MouseDown(value); }
			remove { remove_MouseDown(value); }
		}

		event _DTiffViewerEvents_MouseMoveEventHandler _DTiffViewerEvents_Event.MouseMove
		{
			add { add_MouseMove(value); }
			remove { remove_MouseMove(value); }
		}

		event _DTiffViewerEvents_MouseUpEventHandler _DTiffViewerEvents_Event.MouseUp
		{
			add { add_MouseUp(value); }
			remove { remove_MouseUp(value); }
		}

		event _DTiffViewerEvents_ThumbnailProcessingEventHandler _DTiffViewerEvents_Event.ThumbnailProcessing
		{
			add { add_ThumbnailProcessing(value); }
			remove { remove_ThumbnailProcessing(value); }
		}

		event _DTiffViewerEvents_ThumbnailCompleteEventHandler _DTiffViewerEvents_Event.ThumbnailComplete
		{
			add { add_ThumbnailComplete(value); }
			remove { remove_ThumbnailComplete(value); }
		}

		// Finalize: unadvises every sink helper still listed and releases the connection point.
		~_DTiffViewerEvents_EventProvider()
		{
			// Any exception is swallowed here, since one escaping a finalizer would end the
			// process.
			try
			{
				lock(this)
				{
					// A null connection point means there is nothing to unadvise or the cleanup
					// has already run; returning here still releases the lock.
					if(m_ConnectionPoint == null)
						return;
					int Count = m_aEventSinkHelpers.Count;
					for(int i = 0; i < Count; i ++)
					{
						_DTiffViewerEvents_SinkHelper EventSink = (_DTiffViewerEvents_SinkHelper)m_aEventSinkHelpers[i];
						m_ConnectionPoint.Unadvise(EventSink.m_dwCookie);
					}
					System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
					// Nulling both fields after the release makes any later run stop at the null
					// check above.
					m_ConnectionPoint = null;
					this.m_aEventSinkHelpers = null;
				}
			}
			catch(Exception)
			{
			}
		}
	}
}
