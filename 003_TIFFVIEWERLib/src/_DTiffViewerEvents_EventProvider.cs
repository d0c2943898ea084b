/*
 * Connects .NET event subscriptions to a COM connection point. Each add_ call makes a sink helper
 * that carries one delegate, advises it and keeps it in a list. Each remove_ call finds the
 * matching sink, unadvises it and drops it. The connection point is found lazily on the first
 * subscription and released when the last sink goes, after which the next add looks it up again
 * from the stored container. Every add and remove locks the instance, so the list and the
 * connection point change together.
 */
using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
using System.Reflection;
namespace TIFFVIEWERLib
{
	// Event provider interface implementation
	// Class responsible for instantiating sink helpers and for connecting and disconnecting sink
	// helpers from the connection points.
	internal sealed partial class _DTiffViewerEvents_EventProvider : _DTiffViewerEvents_Event, IDisposable
	{
		/// <summary>
		/// Set by the constructor and kept for the provider's lifetime, so Init can find the
		/// connection point again after it has been released.
		/// </summary>
		System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Holds the advised sinks in subscription order. It is null before the first add and null
		/// again after the last remove.
		/// </summary>
		System.Collections.ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Null means no sink is connected and Init must run before the next Advise.
		/// </summary>
		IConnectionPoint m_ConnectionPoint;
		/// <summary>
		/// Looks up the connection point for the interface IID held in the byte array and starts an
		/// empty sink list. Add methods call it under the lock, only while the connection point is
		/// null.
		/// </summary>
		void Init()
		{
			Guid CONNECTIONPOINT_IID = new Guid(new Byte[] { 191, 113, 65, 80, 234, 217, 189, 75, 174, 175, 99, 134, 169, 102, 199, 134 });
			m_ConnectionPointContainer.FindConnectionPoint(ref CONNECTIONPOINT_IID, out m_ConnectionPoint);
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}
        /// <summary>
        /// Gives the handler its own sink helper, so two subscriptions make two sinks with two
        /// cookies. The COM source calls every advised sink for each event, and only the sink
        /// holding a matching delegate acts on it.
        /// </summary>
        public void add_Click(_DTiffViewerEvents_ClickEventHandler NewSink)
		{
			lock(this)
			{
				if(m_ConnectionPoint == null)
					Init();
				_DTiffViewerEvents_SinkHelper EventSink = new _DTiffViewerEvents_SinkHelper();
				// Advise returns the cookie that Unadvise needs later. The delegate is assigned
				// only afterwards, so a call arriving in between meets the sink's null check and
				// does nothing.
				this.m_ConnectionPoint.Advise(EventSink, out EventSink.m_dwCookie);
                EventSink.m_ClickDelegate = NewSink;
				this.m_aEventSinkHelpers.Add(EventSink);
			}
		}

        /// <summary>
        /// Removes the first sink whose Click delegate equals the given one. A handler that was
        /// never added, or a call made after every sink is gone, changes nothing.
        /// </summary>
        public void remove_Click(_DTiffViewerEvents_ClickEventHandler NewSink)
		{
			lock(this)
			{
				if(m_aEventSinkHelpers != null)
				{
					// Count is read before removal, so it still includes the sink about to be
					// removed.
					int Count = m_aEventSinkHelpers.Count;
					for(int i = 0; i < Count; i ++)
					{
						_DTiffViewerEvents_SinkHelper EventSink = (_DTiffViewerEvents_SinkHelper)m_aEventSinkHelpers[i];
                        // Only sinks created by add_Click have this slot set, so sinks for other
                        // events are skipped.
                        if (EventSink.m_ClickDelegate != null && EventSink.m_ClickDelegate.Equals(NewSink))

						{
							// RemoveAt shifts later entries down, so the loop must stop with break
							// rather than continue against the stale Count.
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(EventSink.m_dwCookie);
							// A Count of 1 means the list is now empty. Release the connection
							// point and clear both fields so the next add runs Init. Example:
							// adding Click and then DblClick gives two sinks; removing Click sees
							// Count 2 and keeps the connection, then removing DblClick sees Count
							// 1 and releases it.
							if(Count <= 1)
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
		}
		/// <summary>
		/// Same steps as add_Click, but the handler goes into the sink's DblClick slot.
		/// </summary>
		public void add_DblClick(_DTiffViewerEvents_DblClickEventHandler NewSink)
		{
			lock(this)
			{
				if(m_ConnectionPoint == null)
					Init();
				_DTiffViewerEvents_SinkHelper EventSink = new _DTiffViewerEvents_SinkHelper();
				this.m_ConnectionPoint.Advise(EventSink, out EventSink.m_dwCookie);
				EventSink.m_DblClickDelegate = NewSink;
				this.m_aEventSinkHelpers.Add(EventSink);
			}
		}

		/// <summary>
		/// Matches on the DblClick slot only. The last removal of any event releases the shared
		/// connection point.
		/// </summary>
		public void remove_DblClick(_DTiffViewerEvents_DblClickEventHandler NewSink)
		{
			lock(this)
			{
				if(m_aEventSinkHelpers != null)
				{
					int Count = m_aEventSinkHelpers.Count;
					for(int i = 0; i < Count; i ++)
					{
						_DTiffViewerEvents_SinkHelper EventSink = (_DTiffViewerEvents_SinkHelper)m_aEventSinkHelpers[i];
						if(EventSink.m_DblClickDelegate != null && EventSink.m_DblClickDelegate.Equals(NewSink))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(EventSink.m_dwCookie);
							if(Count <= 1)
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// Mouse handlers receive the button and shift states and the X and Y position exactly as
		/// the COM source passes them.
		/// </summary>
		public void add_MouseDown(_DTiffViewerEvents_MouseDownEventHandler NewSink)
		{
			lock(this)
			{
				if(m_ConnectionPoint == null)
					Init();
				_DTiffViewerEvents_SinkHelper EventSink = new _DTiffViewerEvents_SinkHelper();
				this.m_ConnectionPoint.Advise(EventSink, out EventSink.m_dwCookie);
				EventSink.m_MouseDownDelegate = NewSink;
				this.m_aEventSinkHelpers.Add(EventSink);
			}
		}

		/// <summary>
		/// A sink is matched only by its own event's delegate, so a handler added to both MouseDown
		/// and MouseUp needs two removals.
		/// </summary>
		public void remove_MouseDown(_DTiffViewerEvents_MouseDownEventHandler NewSink)
		{
			lock(this)
			{
				if(m_aEventSinkHelpers != null)
				{
					int Count = m_aEventSinkHelpers.Count;
					for(int i = 0; i < Count; i ++)
					{
						_DTiffViewerEvents_SinkHelper EventSink = (_DTiffViewerEvents_SinkHelper)m_aEventSinkHelpers[i];
						if(EventSink.m_MouseDownDelegate != null && EventSink.m_MouseDownDelegate.Equals(NewSink))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(EventSink.m_dwCookie);
							if(Count <= 1)
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
		}

		public void add_MouseMove(_DTiffViewerEvents_MouseMoveEventHandler NewSink)
		{
			lock(this)
			{
				if(m_ConnectionPoint == null)
					Init();
				_DTiffViewerEvents_SinkHelper EventSink = new _DTiffViewerEvents_SinkHelper();
				this.m_ConnectionPoint.Advise(EventSink, out EventSink.m_dwCookie);
				EventSink.m_MouseMoveDelegate = NewSink;
				this.m_aEventSinkHelpers.Add(EventSink);
			}
		}

		public void remove_MouseMove(_DTiffViewerEvents_MouseMoveEventHandler NewSink)
		{
			lock(this)
			{
				if(m_aEventSinkHelpers != null)
				{
					int Count = m_aEventSinkHelpers.Count;
					for(int i = 0; i < Count; i ++)
					{
						_DTiffViewerEvents_SinkHelper EventSink = (_DTiffViewerEvents_SinkHelper)m_aEventSinkHelpers[i];
						if(EventSink.m_MouseMoveDelegate != null && EventSink.m_MouseMoveDelegate.Equals(NewSink))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(EventSink.m_dwCookie);
							if(Count <= 1)
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
		}

		public void add_MouseUp(_DTiffViewerEvents_MouseUpEventHandler NewSink)
		{
			lock(this)
			{
				if(m_ConnectionPoint == null)
					Init();
				_DTiffViewerEvents_SinkHelper EventSink = new _DTiffViewerEvents_SinkHelper();
				this.m_ConnectionPoint.Advise(EventSink, out EventSink.m_dwCookie);
				EventSink.m_MouseUpDelegate = NewSink;
				this.m_aEventSinkHelpers.Add(EventSink);
			}
		}

		public void remove_MouseUp(_DTiffViewerEvents_MouseUpEventHandler NewSink)
		{
			lock(this)
			{
				if(m_aEventSinkHelpers != null)
				{
					int Count = m_aEventSinkHelpers.Count;
					for(int i = 0; i < Count; i ++)
					{
						_DTiffViewerEvents_SinkHelper EventSink = (_DTiffViewerEvents_SinkHelper)m_aEventSinkHelpers[i];
						if(EventSink.m_MouseUpDelegate != null && EventSink.m_MouseUpDelegate.Equals(NewSink))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(EventSink.m_dwCookie);
							if(Count <= 1)
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// The progress handler gets the current and maximum values unchanged from the sink.
		/// </summary>
		public void add_ThumbnailProcessing(_DTiffViewerEvents_ThumbnailProcessingEventHandler NewSink)
		{
			lock(this)
			{
				if(m_ConnectionPoint == null)
					Init();
				_DTiffViewerEvents_SinkHelper EventSink = new _DTiffViewerEvents_SinkHelper();
				this.m_ConnectionPoint.Advise(EventSink, out EventSink.m_dwCookie);
				EventSink.m_ThumbnailProcessingDelegate = NewSink;
				this.m_aEventSinkHelpers.Add(EventSink);
			}
		}

		/// <summary>
		/// Matches on the ThumbnailProcessing slot. Otherwise it behaves like the other remove_
		/// methods.
		/// </summary>
		public void remove_ThumbnailProcessing(_DTiffViewerEvents_ThumbnailProcessingEventHandler NewSink)
		{
			lock(this)
			{
				if(m_aEventSinkHelpers != null)
				{
					int Count = m_aEventSinkHelpers.Count;
					for(int i = 0; i < Count; i ++)
					{
						_DTiffViewerEvents_SinkHelper EventSink = (_DTiffViewerEvents_SinkHelper)m_aEventSinkHelpers[i];
						if(EventSink.m_ThumbnailProcessingDelegate != null && EventSink.m_ThumbnailProcessingDelegate.Equals(NewSink))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(EventSink.m_dwCookie);
							if(Count <= 1)
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
		}

		public void add_ThumbnailComplete(_DTiffViewerEvents_ThumbnailCompleteEventHandler NewSink)
		{
			lock(this)
			{
				if(m_ConnectionPoint == null)
					Init();
				_DTiffViewerEvents_SinkHelper EventSink = new _DTiffViewerEvents_SinkHelper();
				this.m_ConnectionPoint.Advise(EventSink, out EventSink.m_dwCookie);
				EventSink.m_ThumbnailCompleteDelegate = NewSink;
				this.m_aEventSinkHelpers.Add(EventSink);
			}
		}

		/// <summary>
		/// The last of the remove_ methods. Any of them can be the one that empties the list and
		/// releases the connection point.
		/// </summary>
		public void remove_ThumbnailComplete(_DTiffViewerEvents_ThumbnailCompleteEventHandler NewSink)
		{
			lock(this)
			{
				if(m_aEventSinkHelpers != null)
				{
					int Count = m_aEventSinkHelpers.Count;
					for(int i = 0; i < Count; i ++)
					{
						_DTiffViewerEvents_SinkHelper EventSink = (_DTiffViewerEvents_SinkHelper)m_aEventSinkHelpers[i];
						if(EventSink.m_ThumbnailCompleteDelegate != null && EventSink.m_ThumbnailCompleteDelegate.Equals(NewSink))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(EventSink.m_dwCookie);
							if(Count <= 1)
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
		}
		// Constructor
		public _DTiffViewerEvents_EventProvider(Object RCWConnectionContainer)
		{
			// The cast asks the COM object for its connection-point container. No connection is
			// made until the first add.
			this.m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)RCWConnectionContainer;
		}
		// Dispose
		public void Dispose()
		{
			// Runs the type's non-public Finalize through reflection, then suppresses finalization
			// so the garbage collector does not run it again.
			this.GetType().GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
			System.GC.SuppressFinalize(this);
		}
	}

}
