/*
 * Declares the uxtheme.dll entry points used to detect the active visual style and to draw themed
 * parts, with rectangles passed as NativeRect by reference. Functions returning uint, and
 * GetCurrentThemeName, report an HRESULT where zero means success. IsThemeActive and IsAppThemed
 * return a BOOL.
 */
using System;
using System.Security;
using System.Text;
using System.Runtime.InteropServices;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// P/Invoke declarations for uxtheme.dll. Theme handles are pointer-sized, so they are IntPtr.
	/// </summary>
	internal class UxThemeNative
	{
		[DllImport("uxtheme.dll")]
		internal static extern bool IsAppThemed();
		/// <summary>
		/// The size arguments are character counts and must not exceed each StringBuilder's
		/// capacity. The buffer order is theme file, colour scheme, then size. CharSet.Auto selects
		/// the Unicode entry on NT-based Windows.
		/// </summary>
		[DllImport("uxtheme.dll", CharSet = CharSet.Auto)]
		internal static extern int GetCurrentThemeName(
			StringBuilder themeFileName, 
			int charactersAlowed, 
			StringBuilder colorThemeName, 
			int colorCharactersAllowed,
			StringBuilder sizeName, 
			int sizeAllowed
			);
		[DllImport("uxtheme.dll")]
		internal static extern int IsThemeActive();
		/// <summary>
		/// Returns IntPtr.Zero when the window has no theme data for the class list. Each non-zero
		/// handle needs a matching CloseThemeData.
		/// </summary>
		[DllImport("uxtheme.dll")]
		internal static extern IntPtr OpenThemeData(IntPtr handle, [MarshalAs(UnmanagedType.LPTStr)] string classList);
		[DllImport("uxtheme.dll")]
		internal static extern uint CloseThemeData(IntPtr hTheme);
		[DllImport("uxtheme.dll")]
		internal static extern uint DrawThemeBackground(IntPtr hTheme, IntPtr hDC, int partId, int stateId, ref NativeRect rect, ref NativeRect clipRect);
		[DllImport("uxtheme.dll")]
		internal static extern uint DrawThemeEdge(IntPtr hTheme, IntPtr hDC, int partId, int stateId, ref NativeRect destRect, uint edge, uint flags, ref NativeRect contentRect);
		[DllImport("uxtheme.dll")]
		internal static extern uint GetThemeBackgroundContentRect(IntPtr hTheme, IntPtr hDC, int partId, int stateId, ref NativeRect boundingRect, ref NativeRect contentRect);
		[DllImport("uxtheme.dll")]
		internal static extern uint DrawThemeIcon(IntPtr hTheme, IntPtr hDC, int partId, int stateId, ref NativeRect rect, IntPtr hIml, int imageIndex);
		/// <summary>
		/// A charCount of -1 tells the function the text is null-terminated and is drawn in full.
		/// </summary>
		[DllImport("uxtheme.dll")]
		internal static extern uint DrawThemeText(IntPtr hTheme, IntPtr hDC, int partId, int stateId, [MarshalAs(UnmanagedType.LPTStr)] string text, int charCount, uint textFlags, uint textFlags2, ref NativeRect rect);
		[DllImport("uxtheme.dll")]
		internal static extern uint DrawThemeParentBackground(IntPtr hWnd, IntPtr hDC, ref NativeRect rect);
		[DllImport("uxtheme.dll", CharSet = CharSet.Unicode)]
		internal static extern void SetWindowTheme(IntPtr hWnd, string subAppName, string subIdList);

	}
}
