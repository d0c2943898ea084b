/*
 * Caches, in static fields, whether visual styles apply to this application and which colour
 * scheme is active. Initialize runs the detection. Until it does, IsThemeEnabled reads false and
 * CurrentTheme holds the enum's zero value. Either setter can later override the detected values.
 */
using System;
using System.Security;
using System.Text;
using System.Windows.Forms;
using System.Security.Permissions;

namespace DataDynamics.SharpUI.Toolbars
{
	internal class VisualTheme
	{
		internal static bool IsThemeEnabled
		{
			get
			{
				return VisualTheme.themeEnabled;
			}
			set
			{
				VisualTheme.themeEnabled = value;
			}
		}

		internal static DragSource CurrentTheme
		{
			get
			{
				return VisualTheme.currentTheme;
			}
			set
			{
				VisualTheme.currentTheme = value;
			}
		}

		internal static void Initialize()
		{
			VisualTheme.themeEnabled = DetectTheme();
		}

		private static bool DetectTheme()
		{
			// OSFeature reports whether the operating system supports themes at all. Only then is
			// uxtheme called.
			bool returnValue = OSFeature.Feature.IsPresent(OSFeature.Themes);
			if (returnValue)
			{
				// Demand throws SecurityException when a caller lacks unmanaged-code permission,
				// and the catch below turns that into an unthemed result.
				try
				{
					(new SecurityPermission(SecurityPermissionFlag.UnmanagedCode)).Demand();
					(new SecurityPermission(SecurityPermissionFlag.UnmanagedCode)).Assert();
					CodeAccessPermission.RevertAssert();
					returnValue = UxThemeNative.IsAppThemed();
				}
				catch (System.Security.SecurityException)
				{
					returnValue = false;
				}
				catch (DllNotFoundException)
				{
					// No theme library (uxtheme) on this system: the bars draw unthemed.
					returnValue = false;
				}
			}
			if (returnValue)
			{
				// Each buffer starts as one space with capacity 1000, matching the 1000-character
				// sizes passed to the call.
				StringBuilder themeFileName = new StringBuilder(" ", 1000);
				StringBuilder sizeName = new StringBuilder(" ", 1000);
				StringBuilder colorName = new StringBuilder(" ", 1000);
				int result = UxThemeNative.GetCurrentThemeName(themeFileName, 1000, colorName, 1000, sizeName, 1000);
				if (result == 0)
				{
					// colorName receives the colour scheme name. Names the code does not list map
					// to unknown. If the call fails, currentTheme keeps its previous value.
					switch (colorName.ToString().ToLower())
					{
						case "metallic":
							currentTheme = DragSource.metallic;
							break;

						case "homestead":
							currentTheme = DragSource.homestead;
							break;

						case "normalcolor":
							currentTheme = DragSource.normal_color;
							break;

						default:
							currentTheme = DragSource.unknown;
							break;
					}
				}
			}
			return returnValue;
		}


		private static bool themeEnabled = false;

		private static DragSource currentTheme;
	}
}
