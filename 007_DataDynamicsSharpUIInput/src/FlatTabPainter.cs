/*
 * Paints the tab view in a flat style: a one-pixel border, a bordered page rectangle below the tab
 * row, and each tab filled by state (hovered, selected or left plain) before its caption and
 * outline are drawn. All brushes and pens come from the shared GDI cache and are released at the
 * end. DrawCaption picks the style per tab through TabPainterHelpers.GetTabStyle.
 */
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	#region Class FlatTabPainter
	internal class FlatTabPainter
		: ITabViewRenderer
	{
		#region Ctor

		public FlatTabPainter ()
		{
		}

		#endregion

		#region ITabViewRenderer Members

		public void DrawTabView (Graphics g, Rectangle rc, TabPageCollection tpc, UiControlStyle styleSheet)
		{
			UiStyle normal = styleSheet.ResolvedNormal;
			UiStyle selected = styleSheet.ResolvedFocused;
			GDIObjectCache gdiCache = ButtonPainter.DefaultGdiCache;

			SolidBrush tabViewBrush = gdiCache.GetSolidBrush (normal.BackColor);
			SolidBrush tabColor = gdiCache.GetSolidBrush (ColorHelper.GetBorderColor (styleSheet.ResolvedNormal.BackColor));
			SolidBrush tabViewSelectedBrush = gdiCache.GetSolidBrush (selected.BackColor);
			Pen tabViewBorderPen = gdiCache.GetPen (ColorHelper.GetBorderColor (normal.BackColor), 1);
			Pen tabViewSelectedBorderPen = gdiCache.GetPen (selected.BackColor, 1);

			g.FillRectangle (tabViewBrush, rc);
			g.DrawRectangle (tabViewBorderPen, 0, 0, rc.Width - 1, rc.Height - 1);

			// Tabs start at x 3 to line up with the page rectangle, which is inset 3 below.
			tpc.Offset = 3;

			// rc is a copy, so shrinking it does not touch the caller's rectangle. For example, a
			// 200x100 client becomes (3, 2, 194, 96); with the first tab's bottom at 24, the lines
			// below give y 24, height 72 and width 193.
			rc.Inflate (-3, -2);

			// Needs at least one tab, since tpc[0] returns null on an empty collection.
			rc.Y =  tpc [0].Bounds.Bottom;

			rc.Height = rc.Height - tpc [0].Bounds.Bottom;

			rc.Width -= 1;

			g.FillRectangle (tabViewSelectedBrush, rc);
			g.DrawRectangle(tabViewBorderPen, rc);

			foreach (TabPage tp in tpc)
			{
				if (tp.IsHovered && !tp.IsSelected)
				{
					g.FillRectangle (tabColor, tp.Bounds);
				}
				else if (tp.IsSelected)
				{
					g.FillRectangle (tabViewSelectedBrush, tp.Bounds);
				}
						
				DrawCaption (g, tp, styleSheet, gdiCache);
				
				g.DrawRectangle (tabViewBorderPen, tp.Bounds);

				if (tp.IsSelected)
				{
					// Redraws the bottom edge of the selected tab in the page colour, so the tab
					// joins the page area.
					g.DrawLine (tabViewSelectedBorderPen, new Point (tp.Bounds.Left + 1, tp.Bounds.Bottom), new Point (tp.Bounds.Right - 1, tp.Bounds.Bottom));
				}
			}

			gdiCache.ReleaseSolidBrush(tabViewBrush);
			gdiCache.ReleaseSolidBrush(tabColor);
			gdiCache.ReleaseSolidBrush(tabViewSelectedBrush);
			gdiCache.ReleasePen(tabViewBorderPen);
			gdiCache.ReleasePen(tabViewSelectedBorderPen);
		}

		#endregion

		#region Utility Functions

		private void DrawCaption (Graphics g, TabPage tp, UiControlStyle ss, GDIObjectCache gdiCache)
		{
			UiStyle style = TabPainterHelpers.GetTabStyle (tp, ss);

			FontRef fontRef = gdiCache.GetFont (style.FontData);
			Font font = fontRef == null ? Control.DefaultFont : fontRef.Font;

			bool isHot = tp.IsHovered && !tp.IsSelected;

			// Hot text uses a very light form of the unresolved Normal back colour, not the tab
			// style's fore colour.
			Color color = isHot ? ControlPaint.LightLight (ss.Normal.BackColor) : style.ForeColor;
			SolidBrush textBrush = gdiCache.GetSolidBrush (color);

			Rectangle rr = tp.Bounds;
			rr.Height = rr.Height - (isHot ? 2 : 0); // juggling with height helps to preserve constant position of text in the middle of tab
        		
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			g.DrawString (tp.Caption, font, textBrush, rr, sf);

			gdiCache.ReleaseFont(fontRef);
			gdiCache.ReleaseSolidBrush(textBrush);
		}

		#endregion
	}
	#endregion
}
