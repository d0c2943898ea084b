/*
 * Passes the two events of IgtPDFPrinterXEvents, OnShow and OnClose, to public delegate fields,
 * and calls each field only when it is non-null.
 */
namespace PDFtoolkitX
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using bstr = System.String;

    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IgtPDFPrinterXEvents_SinkHelper : IgtPDFPrinterXEvents
    {
        public int m_dwCookie;
        public PDFtoolkitX.IgtPDFPrinterXEvents_OnShowEventHandler
            m_OnShowDelegate;
        public PDFtoolkitX.IgtPDFPrinterXEvents_OnCloseEventHandler
            m_OnCloseDelegate;

        public void
        OnShow()
        {
            if (null != m_OnShowDelegate)
            {
                m_OnShowDelegate();
            }

        }

        public void
        OnClose()
        {
            if (null != m_OnCloseDelegate)
            {
                m_OnCloseDelegate();
            }

        }



        /// <summary>
        /// Starts with cookie 0 and both delegates null, so neither event runs any code until
        /// outside code assigns a handler.
        /// </summary>
        internal IgtPDFPrinterXEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_OnShowDelegate = null;
            m_OnCloseDelegate = null;

        }

    }



}
