/*
 * Mirrors the Win32 RECT as four edge coordinates for the uxtheme calls and converts to and from
 * Rectangle.
 */
using System.Drawing;
using System.Drawing.Imaging;


namespace DataDynamics.SharpUI.Toolbars
{
	internal struct NativeRect
	{

		public NativeRect(int left, int top, int right, int bottom)
		{
			Left = left;
			Top = top;
			Right = right;
			Bottom = bottom;
		}



		public NativeRect(Rectangle rectangle)
		{
			Left = rectangle.Left;
			Top = rectangle.Top;
			Right = rectangle.Right;
			Bottom = rectangle.Bottom;
		}

		public Rectangle ToRectangle()
		{
			// Edges 10,20,110,70 give a rectangle at (10,20) sized 100 by 50.
			return new Rectangle(Left, Top, Right - Left, Bottom - Top);
		}


		/// <summary>
		/// Field order must stay Left, Top, Right, Bottom to match RECT.
		/// </summary>
		public int Left;
		public int Top;
		public int Right;
		public int Bottom;
	}
}
