/*
 * Serves as the COM event sink by implementing the source's event interface. It holds one delegate
 * slot per event plus the cookie from Advise, and forwards each incoming call to that event's
 * delegate when one is set. The provider fills exactly one slot per instance, so each sink ignores
 * every event except the one it was made for.
 */
using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
namespace TIFFVIEWERLib
{
	// Define the sink helper
	[System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
	[System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
	public sealed class _DTiffViewerEvents_SinkHelper : _DTiffViewerEvents
	{
        /// <summary>
        /// One slot per event. The remove_ methods find a sink by comparing the slot for their
        /// event with the handler using Equals.
        /// </summary>
        public _DTiffViewerEvents_ClickEventHandler m_ClickDelegate;
		public _DTiffViewerEvents_DblClickEventHandler m_DblClickDelegate;
		public _DTiffViewerEvents_MouseDownEventHandler m_MouseDownDelegate;
		public _DTiffViewerEvents_MouseMoveEventHandler m_MouseMoveDelegate;
		public _DTiffViewerEvents_MouseUpEventHandler m_MouseUpDelegate;
		public _DTiffViewerEvents_ThumbnailProcessingEventHandler m_ThumbnailProcessingDelegate;
		public _DTiffViewerEvents_ThumbnailCompleteEventHandler m_ThumbnailCompleteDelegate;
		/// <summary>
		/// Holds the cookie written by Advise, which is handed to Unadvise when this sink is
		/// removed. It stays zero until Advise fills it in.
		/// </summary>
		public int m_dwCookie;
		// Event raise functions
		public void Click()
		{
            // The COM source calls this for every Click. Without a Click delegate the call is
            // dropped.
            if (m_ClickDelegate != null)
			{
                m_ClickDelegate();
				return;
			}
		}

		public void DblClick()
		{
            if (m_DblClickDelegate != null)
			{
                m_DblClickDelegate();
				return;
			}
		}

		public void MouseDown(System.Int16 Button, System.Int16 Shift, System.Int32 X, System.Int32 Y)
		{
			if(this.m_MouseDownDelegate != null)
			{
				// Arguments reach the handler unchanged: 16-bit button and shift states and 32-bit
				// coordinates.
				this.m_MouseDownDelegate(Button, Shift, X, Y);
                return;
			}
		}

        public void MouseMove(System.Int16 Button, System.Int16 Shift, System.Int32 X, System.Int32 Y)
		{
			if(this.m_MouseMoveDelegate != null)
			{
				this.m_MouseMoveDelegate(Button, Shift, X, Y);
				return;
			}
		}

		public void MouseUp(System.Int16 Button, System.Int16 Shift, System.Int32 X, System.Int32 Y)
		{
			if(this.m_MouseUpDelegate != null)
			{
				this.m_MouseUpDelegate(Button, Shift, X, Y);
				return;
			}
		}

		public void ThumbnailProcessing(double iCurValue, double iMax)
		{
			if(this.m_ThumbnailProcessingDelegate != null)
			{
				// Both doubles are passed on as received, and no ratio is computed here.
				this.m_ThumbnailProcessingDelegate(iCurValue, iMax);
				return;
			}
		}

		public void ThumbnailComplete()
		{
			if(this.m_ThumbnailCompleteDelegate != null)
			{
				this.m_ThumbnailCompleteDelegate();
				return;
			}
		}
		// Constructor
		internal _DTiffViewerEvents_SinkHelper()
		{
			// Every slot starts null, so a new sink forwards nothing until the provider assigns
			// its one delegate.
			m_dwCookie = 0;
			this.m_ClickDelegate = null;
			this.m_DblClickDelegate = null;
			this.m_MouseDownDelegate = null;
			this.m_MouseMoveDelegate = null;
			this.m_MouseUpDelegate = null;
			this.m_ThumbnailProcessingDelegate = null;
			this.m_ThumbnailCompleteDelegate = null;
		}
	}
}
