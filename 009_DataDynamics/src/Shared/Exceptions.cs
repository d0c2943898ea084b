using System;

namespace DataDynamics.Shared
{
	/// <summary>
	/// Base of the exceptions the style classes throw.
	/// </summary>
	public class DDException : ApplicationException
	{
		public DDException(string message) : base(message)
		{
		}
	}

	/// <summary>
	/// A style name that is already taken, or a rename that a handler cancelled.
	/// </summary>
	public class UiStyleNameExistsException : DDException
	{
		public UiStyleNameExistsException(string styleName)
			: base(String.Format("A style named '{0}' already exists.", styleName))
		{
		}
	}

	/// <summary>
	/// A null or empty style name.
	/// </summary>
	public class InvalidUiStyleNameException : DDException
	{
		public InvalidUiStyleNameException(string styleName)
			: base(String.Format("'{0}' is not a valid style name.", styleName))
		{
		}
	}

	/// <summary>
	/// A base style that would make the style inherit from itself.
	/// </summary>
	public class UiStyleBaseLoopException : DDException
	{
		public UiStyleBaseLoopException(string styleName)
			: base(String.Format("The base style of '{0}' would make it inherit from itself.", styleName))
		{
		}
	}

	/// <summary>
	/// EndUpdate without a matching BeginUpdate.
	/// </summary>
	public class UiStyleEndUpdateException : DDException
	{
		public UiStyleEndUpdateException()
			: base("EndUpdate was called without a matching BeginUpdate.")
		{
		}
	}

	/// <summary>
	/// A styles collection that a style manager refuses because it lacks the predefined styles.
	/// </summary>
	public class UiStyleManagerNoPredefinedStylesException : DDException
	{
		public UiStyleManagerNoPredefinedStylesException()
			: base("The styles collection lacks the predefined styles.")
		{
		}
	}
}
