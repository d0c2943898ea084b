/*
 * Win32-style rectangle stored as four edges rather than as a position and a size.
 */
using System.Drawing;

namespace DataDynamics.Shared.Native
{
	public struct RECT
	{
		public int Left;
		public int Top;
		public int Right;
		public int Bottom;

		public RECT(int left, int top, int right, int bottom)
		{
			Left = left;
			Top = top;
			Right = right;
			Bottom = bottom;
		}

		public RECT(Rectangle rectangle)
		{
			Left = rectangle.Left;
			Top = rectangle.Top;
			Right = rectangle.Right;
			Bottom = rectangle.Bottom;
		}

		public Rectangle GetRectangle()
		{
			// Turns edges back into a size: Left 10, Top 20, Right 110, Bottom 70 gives a 100 by
			// 50 rectangle at (10, 20).
			return new Rectangle(Left, Top, Right - Left, Bottom - Top);
		}
	}
}
