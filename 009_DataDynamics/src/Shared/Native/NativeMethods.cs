using System;
using System.Runtime.InteropServices;

namespace DataDynamics.Shared.Native
{
	/// <summary>
	/// Declarations of the visual theme API (uxtheme.dll) and the few user32 calls that XPThemes
	/// uses, with the theme's part and state ids. The parts and states are the ids the theme
	/// classes define; several names stand for the same id.
	/// </summary>
	public sealed class NativeMethods
	{
		private NativeMethods()
		{
		}

		#region Functions

		[DllImport("uxtheme.dll", CharSet = CharSet.Unicode)]
		public static extern IntPtr OpenThemeData(IntPtr hWnd, string classList);

		[DllImport("uxtheme.dll")]
		public static extern int CloseThemeData(IntPtr hTheme);

		[DllImport("uxtheme.dll")]
		public static extern int DrawThemeBackground(IntPtr hTheme, IntPtr hDC, int partId, int stateId, ref RECT rect, ref RECT clipRect);

		[DllImport("uxtheme.dll")]
		public static extern int DrawThemeParentBackground(IntPtr hWnd, IntPtr hDC, ref RECT rect);

		[DllImport("uxtheme.dll")]
		public static extern int GetThemeBackgroundContentRect(IntPtr hTheme, IntPtr hDC, int partId, int stateId, ref RECT boundingRect, ref RECT contentRect);

		[DllImport("uxtheme.dll", CharSet = CharSet.Unicode)]
		public static extern int DrawThemeText(IntPtr hTheme, IntPtr hDC, int partId, int stateId, string text, int charCount, uint textFlags, uint textFlags2, ref RECT rect);

		[DllImport("uxtheme.dll")]
		public static extern int DrawThemeIcon(IntPtr hTheme, IntPtr hDC, int partId, int stateId, ref RECT rect, IntPtr hImageList, int imageIndex);

		[DllImport("uxtheme.dll")]
		public static extern bool IsAppThemed();

		[DllImport("user32.dll")]
		public static extern int IsWindow(IntPtr hWnd);

		#endregion

		#region Part and state ids

		// PROGRESS parts
		public const int PP_BAR = 1;
		public const int PP_BARVERT = 2;
		public const int PP_CHUNK = 3;
		public const int PP_CHUNKVERT = 4;

		// SCROLLBAR parts
		public const int SBP_ARROWBTN = 1;
		public const int SBP_THUMBBTNHORZ = 2;
		public const int SBP_THUMBBTNVERT = 3;
		public const int SBP_LOWERTRACKHORZ = 4;
		public const int SBP_UPPERTRACKHORZ = 5;
		public const int SBP_LOWERTRACKVERT = 6;
		public const int SBP_UPPERTRACKVERT = 7;

		// TREEVIEW glyph part and states
		public const int TVP_GLYPH = 2;
		public const int GLPS_CLOSED = 1;
		public const int GLPS_OPENED = 2;

		// TRACKBAR normal state
		public const int TUS_NORMAL = 1;

		/// <summary>Push button states of the BUTTON and COMBOBOX classes.</summary>
		public enum ButtonState
		{
			Normal		= 1,
			Hot			= 2,
			Hover		= 2,
			Highlighted	= 2,
			Pressed		= 3,
			Pushed		= 3,
			Graded		= 3,
			Disabled	= 4,
			Disable		= 4,
			Inactive	= 4,
			Default		= 5
		}

		/// <summary>Check box states of the BUTTON class (1 to 12); callers cast them from ints.</summary>
		public enum CheckBoxState
		{
		}

		/// <summary>Radio button states of the BUTTON class (1 to 8); callers cast them from ints.</summary>
		public enum RadioButtonState
		{
		}

		/// <summary>Arrow button states of the SCROLLBAR class (1 to 16); callers cast them from ints.</summary>
		public enum ArrowButtonState
		{
		}

		/// <summary>Parts of the SPIN class.</summary>
		public enum SpinPart
		{
			SPNP_UP		= 1,
			SPNP_DOWN	= 2
		}

		/// <summary>Track and thumb states of the SCROLLBAR class.</summary>
		public enum ScrollBarState
		{
			SCRBS_NORMAL	= 1,
			Normal			= 1,
			Hot				= 2,
			Pressed			= 3,
			Disabled		= 4
		}

		/// <summary>Parts of the TAB class.</summary>
		public enum TabPart
		{
			TABP_TABITEM	= 1,
			TabItem			= 1,
			TABP_PANE		= 9,
			Pane			= 9,
			TABP_BODY		= 10,
			Body			= 10
		}

		/// <summary>Tab item states of the TAB class.</summary>
		public enum TabState
		{
			TIS_NORMAL		= 1,
			TST_NORMAL		= 1,
			Normal			= 1,
			TIS_HOT			= 2,
			Hot				= 2,
			TIS_SELECTED	= 3,
			TST_SELECTED	= 3,
			Selected		= 3,
			Disabled		= 4,
			Focused			= 5
		}

		/// <summary>Thumb parts of the TRACKBAR class.</summary>
		public enum TrackBarPart
		{
			Thumb			= 3,
			ThumbBottom		= 4,
			ThumbTop		= 5,
			ThumbVertical	= 6,
			ThumbLeft		= 7,
			ThumbRight		= 8
		}

		/// <summary>Thumb states of the TRACKBAR class.</summary>
		public enum TrackBarState
		{
			Normal		= 1,
			Hot			= 2,
			Focused		= 4,
			Disabled	= 5
		}

		/// <summary>Parts of the HEADER class.</summary>
		public enum HeaderPart
		{
			Item	= 1
		}

		/// <summary>Item states of the HEADER class.</summary>
		public enum HeaderState
		{
			Normal	= 1,
			Hot		= 2,
			Pressed	= 3
		}

		/// <summary>Parts of the EXPLORERBAR class.</summary>
		public enum ExplorerBarPart
		{
			Background				= 1,
			HeaderClose				= 2,
			BackgroundPane			= 5,
			NormalGroupCollapse		= 6,
			NormalGroupExpand		= 7,
			NormalGroupHead			= 8,
			SpecialGroupCollapse	= 10,
			SpecialGroupExpand		= 11,
			SpecialGroupHead		= 12
		}

		/// <summary>Button states of the EXPLORERBAR class.</summary>
		public enum ExplorerBarState
		{
			Normal	= 1,
			Hot		= 2,
			Pressed	= 3
		}

		/// <summary>Parts of the WINDOW class; callers cast them from ints.</summary>
		public enum ThemeParts
		{
			FP_SMALLCAPTION		= 2,
			FP_MINCLOSEBUTTON	= 15,
			FP_CLOSEBUTTON		= 19,
			FP_DONTCAREBUTTON	= 23
		}

		/// <summary>States of the WINDOW class parts; callers cast them from ints.</summary>
		public enum ThemeStates
		{
			FST_ACTIVE		= 1,
			FST_INACTIVE	= 2
		}

		/// <summary>Text drawing flags (DT_...) for DrawThemeText.</summary>
		[Flags]
		public enum WindowOptions : uint
		{
			TextAlignCenter		= 0x00000001,
			TextVerticalCenter	= 0x00000004
		}

		#endregion
	}
}

namespace DataDynamics.Shared
{
	/// <summary>
	/// Window message ids that the editors check in PreProcessMessage.
	/// </summary>
	internal sealed class Win32
	{
		private Win32()
		{
		}

		internal const int WM_KEYDOWN = 0x0100;
	}
}
