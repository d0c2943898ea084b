/*
 * Shared text and style helpers for the tab painters. GetTabStyle picks the resolved style by tab
 * state. DrawTabText draws the caption centred in the tab's Bounds with that style's font and
 * colour, getting them from the cache and releasing both afterwards.
 */
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	#region Class TabPainterHelpers
	internal class TabPainterHelpers
	{
		#region Ctor

		public TabPainterHelpers()
		{
		}

		#endregion

		internal static void DrawTabText (Graphics g, TabPage tp, UiControlStyle ss, GDIObjectCache gdiCache)
		{
			UiStyle style = GetTabStyle (tp, ss);

			FontRef fontRef = gdiCache.GetFont (style.FontData);
			SolidBrush textBrush = gdiCache.GetSolidBrush (style.ForeColor);

			StringFormat sf = new StringFormat();
			
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			Font font = fontRef == null ? Control.DefaultFont : fontRef.Font;

			g.DrawString (tp.Caption, font, textBrush, tp.Bounds, sf);

			gdiCache.ReleaseFont(fontRef);
			gdiCache.ReleaseSolidBrush(textBrush);
		}

		/// <summary>
		/// A selected tab uses the focused style even while hovered; otherwise a hovered tab uses
		/// the hot style and any other tab uses the normal style.
		/// </summary>
		internal static UiStyle GetTabStyle(TabPage tp, UiControlStyle styleSheet)
		{
			if (tp.IsSelected) 
			{
				return styleSheet.ResolvedFocused;
			}
			
			if (tp.IsHovered) 
			{
				return styleSheet.ResolvedHot;				
			}

			return styleSheet.ResolvedNormal;			
		}
	}
	#endregion
}
