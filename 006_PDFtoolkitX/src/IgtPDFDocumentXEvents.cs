/*
 * Declares the dispatch source interface of the PDF document and, for each of its fifteen methods,
 * a delegate with the same parameters. Parameters passed by ref are the ones a handler may write
 * back to the caller: the new attachment file name, the renamed field name and whether to keep
 * checking, a calculated variable's value, and the password with whether to close the file.
 */
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The source interface of the document: the events its sink helper receives. No DispIds or Guid come with the callers; the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("00E2D51F-3EB6-4674-9C64-F01E54B04EAA")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFDocumentXEvents
	{
		/// <summary>
		/// NewFileName arrives with a value and is passed by reference, so the handler can replace
		/// it.
		/// </summary>
		void OnAttachmentNameChange(string Attachment, ref string NewFileName);

		void OnEmail();

		void OnEmailSuccess();

		void OnEmailDisConnected();

		void OnEmailConnected();

		void OnEmailError(string Msg);

		void OnEndRead();

		void OnBeginRead();

		/// <summary>
		/// Counter is input only, while NewName and KeepChecking are read and written through.
		/// </summary>
		void OnRenameField(string OldName, ref string NewName, int Counter, ref bool KeepChecking);

		/// <summary>
		/// Value is passed by reference, so the handler can set the variable's value; Counter is
		/// input only.
		/// </summary>
		void OnCalcVariables(string Name, ref string Value, int Counter);

		/// <summary>
		/// NumTries is input only; Password and CloseFile come back from the handler.
		/// </summary>
		void OnPassword(ref string Password, ref bool CloseFile, int NumTries);

		void OnWarning(string Msg);

		void OnStatusMessage(string Msg);

		void OnIOProgress(int BytesRead);

		/// <summary>
		/// Operation is a TxgtOperation value; Position and Counter are plain ints.
		/// </summary>
		void OnOperationProgress(TxgtOperation Operation, int Position, int Counter);
	}

	/// <summary>
	/// ComVisible(false) keeps the delegates out of what COM sees; each mirrors one interface
	/// method, ref parameters included, so a handler receives the same arguments that method takes.
	/// </summary>
	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnAttachmentNameChangeEventHandler(string Attachment, ref string NewFileName);

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnEmailEventHandler();

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnEmailSuccessEventHandler();

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnEmailDisConnectedEventHandler();

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnEmailConnectedEventHandler();

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnEmailErrorEventHandler(string Msg);

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnEndReadEventHandler();

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnBeginReadEventHandler();

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnRenameFieldEventHandler(string OldName, ref string NewName, int Counter, ref bool KeepChecking);

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnCalcVariablesEventHandler(string Name, ref string Value, int Counter);

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnPasswordEventHandler(ref string Password, ref bool CloseFile, int NumTries);

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnWarningEventHandler(string Msg);

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnStatusMessageEventHandler(string Msg);

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnIOProgressEventHandler(int BytesRead);

	[ComVisible(false)]
	public delegate void IgtPDFDocumentXEvents_OnOperationProgressEventHandler(TxgtOperation Operation, int Position, int Counter);
}
