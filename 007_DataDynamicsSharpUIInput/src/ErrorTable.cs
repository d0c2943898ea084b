/*
 * Maps DisplayMode codes to message text. BigNumberException takes the first entry whose code
 * matches, so later duplicates go unread.
 */
using System;

namespace DataDynamics.SharpUI.Input {
	internal class ErrorTable
	{
		public static ErrorEntry[] Errors = new ErrorEntry[] { 
			new ErrorEntry(DisplayMode.Overflow, "Overflow") , 
		};

		public class ErrorEntry
		{
			internal DisplayMode Code;
			internal System.String Message;
			internal ErrorEntry(DisplayMode code, System.String message)
			{
				this.Code = code;
				this.Message = message;
			}
		}
	}
}
