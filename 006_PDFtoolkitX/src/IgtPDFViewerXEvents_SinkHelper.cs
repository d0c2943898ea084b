/*
 * Passes the three mouse events of IgtPDFViewerXEvents to public delegate fields, handing the
 * button, shift state and X, Y coordinates through unchanged. An event whose field is null is
 * dropped without effect.
 */
namespace PDFtoolkitX
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using bstr = System.String;

    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IgtPDFViewerXEvents_SinkHelper : IgtPDFViewerXEvents
    {
        /// <summary>
        /// Int cookie, 0 after construction; this class never reads or changes it again.
        /// </summary>
        public int m_dwCookie;
        public PDFtoolkitX.IgtPDFViewerXEvents_OnViewerMouseMoveEventHandler
            m_OnViewerMouseMoveDelegate;
        public PDFtoolkitX.IgtPDFViewerXEvents_OnViewerMouseUpEventHandler
            m_OnViewerMouseUpDelegate;
        public PDFtoolkitX.IgtPDFViewerXEvents_OnViewerMouseDownEventHandler
            m_OnViewerMouseDownDelegate;

        /// <summary>
        /// Move carries only the shift state and position, with no button argument, unlike the up
        /// and down events.
        /// </summary>
        public void
        OnViewerMouseMove(PDFtoolkitX.gtShiftStateX Shift, int X, int Y)
        {
            if (null != m_OnViewerMouseMoveDelegate)
            {
                m_OnViewerMouseMoveDelegate(Shift, X, Y);
            }

        }

        public void
        OnViewerMouseUp
        (PDFtoolkitX.TxgtMouseButton Button, PDFtoolkitX.gtShiftStateX Shift, int X,
        int Y)
        {
            if (null != m_OnViewerMouseUpDelegate)
            {
                m_OnViewerMouseUpDelegate(Button, Shift, X, Y);
            }

        }

        public void
        OnViewerMouseDown
        (PDFtoolkitX.TxgtMouseButton Button, PDFtoolkitX.gtShiftStateX Shift, int X,
        int Y)
        {
            if (null != m_OnViewerMouseDownDelegate)
            {
                m_OnViewerMouseDownDelegate(Button, Shift, X, Y);
            }

        }



        /// <summary>
        /// Internal, so only this assembly creates sinks; all three delegates start null, so mouse
        /// events are ignored until a handler is assigned.
        /// </summary>
        internal IgtPDFViewerXEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_OnViewerMouseMoveDelegate = null;
            m_OnViewerMouseUpDelegate = null;
            m_OnViewerMouseDownDelegate = null;

        }

    }



}
