/*
 * Passes each event of IgtPDFDocumentXEvents to a matching public delegate field, and skips any
 * event whose field is null. Only code in this assembly can create an instance, and outside code
 * then fills the delegate fields. Each incoming call runs its handler on the calling thread with
 * the same arguments. Parameters passed by ref reach the handler by reference, so whatever the
 * handler assigns is what the caller of the interface method sees afterwards.
 */
namespace PDFtoolkitX
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using bstr = System.String;

    /// <summary>
    /// ClassInterfaceType.None stops COM interop from generating a class interface, so COM callers
    /// reach this object only through IgtPDFDocumentXEvents.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IgtPDFDocumentXEvents_SinkHelper : IgtPDFDocumentXEvents
    {
        /// <summary>
        /// Holds an int cookie that is 0 after construction; nothing in this class reads it or
        /// changes it afterwards, so any other value is set from outside.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// There is one field per event, and a null field means the event is ignored; combining
        /// delegates on a field with += makes one event call run every attached handler in order.
        /// </summary>
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnAttachmentNameChangeEventHandler
            m_OnAttachmentNameChangeDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnEmailEventHandler
            m_OnEmailDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnEmailSuccessEventHandler
            m_OnEmailSuccessDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnEmailDisConnectedEventHandler
            m_OnEmailDisConnectedDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnEmailConnectedEventHandler
            m_OnEmailConnectedDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnEmailErrorEventHandler
            m_OnEmailErrorDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnEndReadEventHandler
            m_OnEndReadDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnBeginReadEventHandler
            m_OnBeginReadDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnRenameFieldEventHandler
            m_OnRenameFieldDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnCalcVariablesEventHandler
            m_OnCalcVariablesDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnPasswordEventHandler
            m_OnPasswordDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnWarningEventHandler
            m_OnWarningDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnStatusMessageEventHandler
            m_OnStatusMessageDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnIOProgressEventHandler
            m_OnIOProgressDelegate;
        public PDFtoolkitX.IgtPDFDocumentXEvents_OnOperationProgressEventHandler
            m_OnOperationProgressDelegate;

        /// <summary>
        /// NewFileName passes through by ref: with no handler the caller gets back the name it
        /// passed in, and with a handler any value the handler assigns replaces it.
        /// </summary>
        public void
        OnAttachmentNameChange(string Attachment, ref string NewFileName)
        {
            if (null != m_OnAttachmentNameChangeDelegate)
            {
                m_OnAttachmentNameChangeDelegate(Attachment, ref NewFileName);
            }

        }

        public void
        OnEmail()
        {
            if (null != m_OnEmailDelegate)
            {
                m_OnEmailDelegate();
            }

        }

        public void
        OnEmailSuccess()
        {
            if (null != m_OnEmailSuccessDelegate)
            {
                m_OnEmailSuccessDelegate();
            }

        }

        public void
        OnEmailDisConnected()
        {
            if (null != m_OnEmailDisConnectedDelegate)
            {
                m_OnEmailDisConnectedDelegate();
            }

        }

        public void
        OnEmailConnected()
        {
            if (null != m_OnEmailConnectedDelegate)
            {
                m_OnEmailConnectedDelegate();
            }

        }

        public void
        OnEmailError(string Msg)
        {
            if (null != m_OnEmailErrorDelegate)
            {
                m_OnEmailErrorDelegate(Msg);
            }

        }

        public void
        OnEndRead()
        {
            if (null != m_OnEndReadDelegate)
            {
                m_OnEndReadDelegate();
            }

        }

        public void
        OnBeginRead()
        {
            if (null != m_OnBeginReadDelegate)
            {
                m_OnBeginReadDelegate();
            }

        }

        /// <summary>
        /// NewName and KeepChecking both flow back to the caller after the handler returns; with no
        /// handler both return unchanged, so a KeepChecking passed in as true stays true.
        /// </summary>
        public void
        OnRenameField(string OldName, ref string NewName, int Counter,
        ref bool KeepChecking)
        {
            if (null != m_OnRenameFieldDelegate)
            {
                m_OnRenameFieldDelegate(OldName, ref NewName, Counter,
                    ref KeepChecking);
            }

        }

        /// <summary>
        /// Value flows back to the caller by ref, so the handler can supply it; without a handler,
        /// Value comes back exactly as it was sent.
        /// </summary>
        public void
        OnCalcVariables(string Name, ref string Value, int Counter)
        {
            if (null != m_OnCalcVariablesDelegate)
            {
                m_OnCalcVariablesDelegate(Name, ref Value, Counter);
            }

        }

        /// <summary>
        /// The handler can set Password and CloseFile, and the caller receives them; NumTries is
        /// only read. Without a handler neither ref value changes.
        /// </summary>
        public void
        OnPassword(ref string Password, ref bool CloseFile, int NumTries)
        {
            if (null != m_OnPasswordDelegate)
            {
                m_OnPasswordDelegate(ref Password, ref CloseFile, NumTries);
            }

        }

        public void
        OnWarning(string Msg)
        {
            if (null != m_OnWarningDelegate)
            {
                m_OnWarningDelegate(Msg);
            }

        }

        public void
        OnStatusMessage(string Msg)
        {
            if (null != m_OnStatusMessageDelegate)
            {
                m_OnStatusMessageDelegate(Msg);
            }

        }

        public void
        OnIOProgress(int BytesRead)
        {
            if (null != m_OnIOProgressDelegate)
            {
                m_OnIOProgressDelegate(BytesRead);
            }

        }

        /// <summary>
        /// Operation, Position and Counter are passed by value, so the handler can read them but
        /// cannot change what the caller holds.
        /// </summary>
        public void
        OnOperationProgress(PDFtoolkitX.TxgtOperation Operation, int Position,
        int Counter)
        {
            if (null != m_OnOperationProgressDelegate)
            {
                m_OnOperationProgressDelegate(Operation, Position, Counter);
            }

        }



        /// <summary>
        /// The zero and null assignments repeat the field defaults, so a fresh sink ignores every
        /// event until a delegate is assigned.
        /// </summary>
        internal IgtPDFDocumentXEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_OnAttachmentNameChangeDelegate = null;
            m_OnEmailDelegate = null;
            m_OnEmailSuccessDelegate = null;
            m_OnEmailDisConnectedDelegate = null;
            m_OnEmailConnectedDelegate = null;
            m_OnEmailErrorDelegate = null;
            m_OnEndReadDelegate = null;
            m_OnBeginReadDelegate = null;
            m_OnRenameFieldDelegate = null;
            m_OnCalcVariablesDelegate = null;
            m_OnPasswordDelegate = null;
            m_OnWarningDelegate = null;
            m_OnStatusMessageDelegate = null;
            m_OnIOProgressDelegate = null;
            m_OnOperationProgressDelegate = null;

        }

    }



}
