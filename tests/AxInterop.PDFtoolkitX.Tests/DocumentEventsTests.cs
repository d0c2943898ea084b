/*
 * Checks the PDF document's event sink helper directly. Each test builds a helper through its
 * non-public constructor, sets its public delegate fields by hand and calls the event methods as
 * the component would. One test shows that what a handler writes into a ref parameter comes back
 * to the caller. One shows that with no delegates set the calls return and leave the ref values as
 * given. One shows that the reading, mail and progress events arrive in call order with their
 * arguments.
 */
using System;
using System.Collections.Generic;
using PDFtoolkitX;
using Xunit;

namespace AxInterop.PDFtoolkitX.Tests
{
	/// <summary>
	/// The document's events through its sink helper: values reach the handlers, and what a handler
	/// writes into a ref parameter flows back to the component.
	/// </summary>
	public class DocumentEventsTests
	{
		/// <summary>
		/// The helper's constructor is not public, so Activator.CreateInstance is called with
		/// nonPublic set to true; the helper comes back with none of its delegate fields set.
		/// </summary>
		static IgtPDFDocumentXEvents_SinkHelper NewSinkHelper() =>
			(IgtPDFDocumentXEvents_SinkHelper)Activator.CreateInstance(typeof(IgtPDFDocumentXEvents_SinkHelper), true);

		[Fact]
		public void HandlersChangesToRefParametersFlowBack()
		{
			var sink = NewSinkHelper();
			// With numTries 3 the password becomes "secret3", and closeFile is true because 3 is
			// above 2.
			sink.m_OnPasswordDelegate = (ref string password, ref bool closeFile, int numTries) => { password = "secret" + numTries; closeFile = numTries > 2; };
			sink.m_OnRenameFieldDelegate = (string oldName, ref string newName, int counter, ref bool keepChecking) => { newName = oldName + "_" + counter; keepChecking = false; };
			sink.m_OnCalcVariablesDelegate = (string name, ref string value, int counter) => value = name + "=" + counter;
			sink.m_OnAttachmentNameChangeDelegate = (string attachment, ref string newFileName) => newFileName = "saved_" + attachment;

			// Each starting value differs from what the handler writes, so an assertion can pass
			// only if the change came back through the ref parameter.
			string password = "", newName = "Name", value = "", fileName = "a.txt";
			bool closeFile = false, keepChecking = true;
			sink.OnPassword(ref password, ref closeFile, 3);
			sink.OnRenameField("Field", ref newName, 2, ref keepChecking);
			sink.OnCalcVariables("Total", ref value, 4);
			sink.OnAttachmentNameChange("b.pdf", ref fileName);

			Assert.Equal(("secret3", true), (password, closeFile));
			Assert.Equal(("Field_2", false), (newName, keepChecking));
			Assert.Equal("Total=4", value);
			Assert.Equal("saved_b.pdf", fileName);
		}

		[Fact]
		public void WithoutHandlersRefParametersReturnUnchanged()
		{
			// Typed as the event interface, so the calls go through it as the component's calls
			// do.
			IgtPDFDocumentXEvents sink = NewSinkHelper();
			string password = "given", newName = "Name", value = "1", fileName = "a.txt";
			bool closeFile = true, keepChecking = true;

			sink.OnPassword(ref password, ref closeFile, 1);
			sink.OnRenameField("Field", ref newName, 1, ref keepChecking);
			sink.OnCalcVariables("Total", ref value, 1);
			sink.OnAttachmentNameChange("b.pdf", ref fileName);
			// OnEmail and OnIOProgress have no ref parameters; they are called to show that an
			// event with no delegate set throws nothing.
			sink.OnEmail();
			sink.OnIOProgress(100);

			Assert.Equal(("given", true, "Name", true), (password, closeFile, newName, keepChecking));
			Assert.Equal(("1", "a.txt"), (value, fileName));
		}

		[Fact]
		public void ReadingMailAndProgressEventsReachTheirHandlersWithTheirValues()
		{
			var sink = NewSinkHelper();
			var seen = new List<string>();
			sink.m_OnBeginReadDelegate = () => seen.Add("begin read");
			sink.m_OnEndReadDelegate = () => seen.Add("end read");
			sink.m_OnIOProgressDelegate = bytesRead => seen.Add("io " + bytesRead);
			// The operation is cast to int so the text holds its number, 2, and not the name of an
			// enum member.
			sink.m_OnOperationProgressDelegate = (operation, position, counter) => seen.Add($"operation {(int)operation} {position}/{counter}");
			sink.m_OnStatusMessageDelegate = msg => seen.Add("status " + msg);
			sink.m_OnWarningDelegate = msg => seen.Add("warning " + msg);
			sink.m_OnEmailDelegate = () => seen.Add("email");
			sink.m_OnEmailConnectedDelegate = () => seen.Add("connected");
			sink.m_OnEmailSuccessDelegate = () => seen.Add("success");
			sink.m_OnEmailErrorDelegate = msg => seen.Add("error " + msg);
			sink.m_OnEmailDisConnectedDelegate = () => seen.Add("disconnected");

			sink.OnBeginRead();
			sink.OnIOProgress(4096);
			sink.OnOperationProgress((TxgtOperation)2, 30, 120);
			sink.OnStatusMessage("page 1");
			sink.OnWarning("font missing");
			sink.OnEndRead();
			sink.OnEmail();
			sink.OnEmailConnected();
			sink.OnEmailSuccess();
			sink.OnEmailError("refused");
			sink.OnEmailDisConnected();

			// The entries follow the order of the calls, so each handler ran during its own call.
			Assert.Equal(new[] {
				"begin read", "io 4096", "operation 2 30/120", "status page 1", "warning font missing", "end read",
				"email", "connected", "success", "error refused", "disconnected" }, seen);
		}
	}
}
