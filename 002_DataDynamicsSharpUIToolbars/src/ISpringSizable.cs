using System.Drawing;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// A tool that can spring: on a horizontal band it takes the length the other tools leave.
	/// The band asks IsSpring, gives the length through SetSpringSize, and reads SpringSize back;
	/// MinimumSize is the size it may not shrink below.
	/// </summary>
	internal interface ISpringSizable
	{
		bool IsSpring
		{
			get;
		}

		Size SpringSize
		{
			get;
		}

		Size MinimumSize
		{
			get;
		}

		void SetSpringSize(Size szSpring, Graphics graphics);
	}
}
