using System.Drawing;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Draws the tab view of a tab control.
	/// </summary>
	internal class TabViewPainterAlt : ITabViewRenderer
	{
		public TabViewPainterAlt()
		{}
		
		#region DrawTabView
		/// <summary>
		/// Draws the tab view for a UiTab 
		/// </summary>
		/// <param name="g">Graphics object for drawing</param>
		/// <param name="rc">Rectangle object which defines the total area for drawing the UiTab</param>
		/// <param name="tpc">The collection of tab pages to draw</param>
		/// <param name="styleSheet">The control style used to determine colors and styles</param>
		public  void DrawTabView(Graphics g, Rectangle rc, TabPageCollection tpc, UiControlStyle styleSheet)
		{
			// Paints a bordered background, the page area below the tab strip, then each tab;
			// cached GDI objects are released at the end.
			UiStyle style = styleSheet.ResolvedNormal;
			UiStyle styleFocused = styleSheet.ResolvedFocused;
			GDIObjectCache cache = ButtonPainter.DefaultGdiCache;
			//Compute our insides:
			SolidBrush bgBrush = cache.GetSolidBrush(style.BackColor);
			SolidBrush bgBrushHot = cache.GetSolidBrush(styleSheet.ResolvedHot.BackColor);
			SolidBrush bgBrushFocused = cache.GetSolidBrush(styleFocused.BackColor);
			Pen pen = cache.GetPen(style.Border.Color, 1.0f);
			Pen penFocused = cache.GetPen(styleFocused.BackColor, 1.0f);

			g.FillRectangle(bgBrush,rc);
			g.DrawRectangle(pen, 0, 0, rc.Width-1, rc.Height-1);

			// The offset must be set before reading tpc[0]; at least one tab page is required.
			tpc.Offset = 3;
			rc.Inflate(-3,-2);
			// The page area starts below the first tab, so all tabs are taken to be on one row.
			rc.Y = tpc[0].Bounds.Bottom;
			rc.Height = rc.Height - tpc[0].Bounds.Bottom;
			rc.Width -=1;
			g.FillRectangle(bgBrushFocused,rc);
			g.DrawRectangle(pen ,rc);

			foreach(TabPage tabPage in tpc)
			{
				if (tabPage.IsHovered && !tabPage.IsSelected)
					g.FillRectangle(bgBrushHot, tabPage.Bounds);
				else
					if (tabPage.IsSelected)
					g.FillRectangle(bgBrushFocused, tabPage.Bounds);
				
				TabPainterHelpers.DrawTabText(g, tabPage, styleSheet,cache);

				g.DrawRectangle(pen , tabPage.Bounds);
				
				if (tabPage.IsSelected)
				{
					// A line in the focused background color removes the border under the selected
					// tab so it merges with the page.
					g.DrawLine(penFocused, new Point(tabPage.Bounds.Left+1,tabPage.Bounds.Bottom), new Point(tabPage.Bounds.Right-1, tabPage.Bounds.Bottom));
				}
				
			}

			cache.ReleaseSolidBrush(bgBrush);
			cache.ReleaseSolidBrush(bgBrushHot);
			cache.ReleaseSolidBrush(bgBrushFocused);
			cache.ReleasePen(pen);
			cache.ReleasePen(penFocused);
		}
		#endregion
	}
}
