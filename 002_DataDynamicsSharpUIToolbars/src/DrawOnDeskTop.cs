/*
 * Paints straight onto the screen through a device context taken from the desktop window. The
 * constructor obtains the context with GetDCEx and wraps it in a Graphics; the Draw overloads fill
 * rectangles or copy bitmap areas through it, and Dispose frees the Graphics and brush before
 * handing the context back with ReleaseDC.
 */
#region Using directives

using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Resources;

#endregion

namespace DataDynamics.SharpUI.Toolbars
{
	public class DrawOnDeskTop : IDisposable
	{
		private Graphics _graphics = null;
		private Brush _brush = null;
		private IntPtr _hdc = IntPtr.Zero;
		[System.Security.SuppressUnmanagedCodeSecurity]
		[DllImport("User32.dll")]
		internal static extern int ReleaseDC( IntPtr hwnd, IntPtr hdc );
		[System.Security.SuppressUnmanagedCodeSecurity]
		[DllImport("User32.dll")]
		internal static extern IntPtr GetDCEx( IntPtr hwnd, IntPtr rgn, int flags );
		[System.Security.SuppressUnmanagedCodeSecurity]
		[DllImport("User32.dll")]
		internal static extern IntPtr GetDesktopWindow();
		public DrawOnDeskTop()
		{
			int options = 0x403; //Window, Cache and Lock Window Update
			IntPtr handle = GetDCEx( GetDesktopWindow(), IntPtr.Zero, options );
			_hdc = handle;
			_graphics = Graphics.FromHdc( handle );
		}
		public void Draw(Rectangle rc,Color color)
		{
			// The brush is made from the first call's colour and reused, so later calls paint with
			// that first colour whatever colour they pass.
			if ( _brush==null )
			{
				_brush = new SolidBrush( color );
			}
			_graphics.FillRectangle( _brush, rc );
		}
		public void Draw(Bitmap bmpScreen, Rectangle rc)
		{
			// Source and destination are the same rectangle, so the bitmap's pixel at (x, y) lands
			// at screen point (x, y); the bitmap must be laid out in screen coordinates.
			_graphics.DrawImage(bmpScreen, rc, rc, GraphicsUnit.Pixel);
		}
		public Graphics Graphics
		{
			get
			{
				return _graphics;
			}
		}
		#region IDisposable Members

		public void Dispose()
		{
			if ( _graphics!=null )
				_graphics.Dispose();
			if ( _brush!=null )
				_brush.Dispose();
			if ( _hdc!=IntPtr.Zero )
			{
				ReleaseDC( GetDesktopWindow(), _hdc );
				_hdc = IntPtr.Zero;
			}
		}
		#endregion
	}
}
