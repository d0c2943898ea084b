/*
 * Exception for BigNumber arithmetic whose Message is the ErrorText field. The DisplayMode
 * constructor fills that text from ErrorTable, and the string constructors copy their message into
 * it.
 */
using System;

namespace DataDynamics.SharpUI.Input {
	[Serializable]
	internal class BigNumberException : System.ApplicationException
	{
		internal System.String ErrorText;
		public BigNumberException()
			: base()
		{
		}
		public BigNumberException(System.String message)
			: base(message)
		{
			this.ErrorText = message;
		}
		public BigNumberException(System.String message, System.Exception innerException)
			: base(message, innerException)
		{
			this.ErrorText = message;
		}
		protected BigNumberException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
		}
		public BigNumberException(DisplayMode cd)
		{
			// Linear scan that stops at the first entry with a matching code. When none matches,
			// index ends equal to Errors.Length and the fallback text "Error = " plus the code is
			// used.
			Int32 index = 0;
			for (; index < ErrorTable.Errors.Length; index++)
			{
				if (ErrorTable.Errors[index].Code == cd)
				{
					break;
				}
			}
			if (index < ErrorTable.Errors.Length)
			{
				this.ErrorText = ErrorTable.Errors[index].Message;
				return;
			}
			this.ErrorText = "Error = " + cd;
		}
		/// <summary>
		/// Message always returns ErrorText, which the message and DisplayMode constructors set; the
		/// others leave it null.
		/// </summary>
		public override System.String Message
		{
			get
			{
				return ErrorText;
			}
		}
	}
}
