/*
 * Implements IgtPDFOutlineViewerXEvents and declares no event methods, only an int cookie that
 * starts at 0.
 */
namespace PDFtoolkitX
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using bstr = System.String;

    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IgtPDFOutlineViewerXEvents_SinkHelper : IgtPDFOutlineViewerXEvents
    {
        public int m_dwCookie;


        internal IgtPDFOutlineViewerXEvents_SinkHelper()
        {
            m_dwCookie = 0;


        }

    }



}
