/*
 * Paints the tab view with a raised, bevelled look: a 3D frame, a strip of tab headers and a page
 * area below it in the focused style's back colour. DrawTabView gets every pen, brush and font
 * from ButtonPainter.DefaultGdiCache and releases each one before it returns, while DrawCaption
 * only draws with what it is given. Each tab is first drawn in the normal style. The selected tab
 * is then filled and redrawn on top in the focused style, and a final line joins it to the page.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	#region Class BeveledTabPainter
	internal class BeveledTabPainter
		: ITabViewRenderer
	{
		/// <summary>
		/// Height of the caption strip; the page fill, the right-hand bevel lines and the line
		/// under the strip are placed from it.
		/// </summary>
		private const int TAB_CAPTION_HEIGHT = 24;

		#region Ctor

		public BeveledTabPainter  ()
		{
		}

		#endregion

		#region ITabViewRenderer Members

		/// <summary>
		/// Needs one tab in tpc to be selected, because selTab is used after the loop without a
		/// null check.
		/// </summary>
		public void DrawTabView (Graphics g, Rectangle rc, TabPageCollection tpc, UiControlStyle styleSheet)
		{
			UiStyle normal = styleSheet.ResolvedNormal;
			UiStyle selected = styleSheet.ResolvedFocused;
			GDIObjectCache gdiCache = ButtonPainter.DefaultGdiCache;

			SolidBrush tabViewBrush = gdiCache.GetSolidBrush (normal.BackColor);
			SolidBrush tabViewSelectedBrush = gdiCache.GetSolidBrush (selected.BackColor);
			Pen tabViewBorderPen = gdiCache.GetPen (normal.Border.Color, 1);
			Pen darkPen = gdiCache.GetPen (ColorHelper.GetBorderColor (normal.BackColor), 1);
			Pen darkDarkPen = gdiCache.GetPen (ControlPaint.DarkDark (normal.BackColor), 1);
			Pen lightPen = gdiCache.GetPen (ControlPaint.LightLight (normal.BackColor), 1);
			Pen backPen = gdiCache.GetPen (normal.BackColor, 1);
			Pen tabViewSelectedPen = gdiCache.GetPen (selected.BackColor, 1);

			SolidBrush textBrush = gdiCache.GetSolidBrush (normal.ForeColor);
			FontRef fontRef = gdiCache.GetFont (normal.FontData);

			Rectangle selectedRect = new Rectangle (1, 1, rc.Width - 1, TAB_CAPTION_HEIGHT - 1);

			// Lays the tabs out from x 1. The collection only moves them when this value differs
			// from its current offset.
			tpc.Offset = 1;

			g.FillRectangle (tabViewBrush, rc);

			g.FillRectangle (tabViewSelectedBrush, 2, TAB_CAPTION_HEIGHT + 1, rc.Right - 2, rc.Height - (TAB_CAPTION_HEIGHT + 2));

			g.DrawRectangle (tabViewBorderPen, 0, 0, rc.Width - 1, rc.Height - 1);
			g.DrawLine (lightPen, 1, 1, 1, rc.Bottom - 2);
			// An outer dark shadow runs along the bottom and up the right side to the strip, with
			// a second shadow one pixel inside it.
			g.DrawLines (darkDarkPen, new Point []{new Point (1, rc.Bottom - 2), new Point (rc.Right - 2, rc.Bottom - 2), new Point (rc.Right - 2, TAB_CAPTION_HEIGHT)});
			g.DrawLines (darkPen, new Point []{new Point (2, rc.Bottom - 3), new Point (rc.Right - 3, rc.Bottom - 3), new Point (rc.Right - 3, TAB_CAPTION_HEIGHT + 1)});

			TabPage selTab = null;
			foreach (TabPage tp in tpc)
			{
				DrawCaption (g, tp, darkPen, darkDarkPen, lightPen, backPen, textBrush, fontRef);
				if (tp.IsSelected)
				{
					selTab = tp;
				}
			}

			// Swaps the normal text brush and font for the focused ones, releasing the old pair so
			// each Get has one Release.
			gdiCache.ReleaseSolidBrush(textBrush);
			gdiCache.ReleaseFont(fontRef);
			textBrush = gdiCache.GetSolidBrush(selected.ForeColor);
			fontRef = gdiCache.GetFont(selected.FontData);

			g.FillRectangle (tabViewSelectedBrush, selTab.Bounds);

			DrawCaption (g, selTab, darkPen, darkDarkPen, lightPen, backPen, textBrush, fontRef);

			g.DrawLine (lightPen, 2, selectedRect.Bottom, selectedRect.Right - 2, selectedRect.Bottom);
			// Paints the page colour over the light line under the selected tab so it looks open
			// to the page: a tab at y 0 with height 24 has its bottom at y 24, the same row.
			g.DrawLine (tabViewSelectedPen, selTab.Bounds.Left + 1, selTab.Bounds.Bottom, selTab.Bounds.Right - 2, selTab.Bounds.Bottom);

			gdiCache.ReleaseSolidBrush(tabViewBrush);
			gdiCache.ReleaseSolidBrush(tabViewSelectedBrush);
			gdiCache.ReleaseSolidBrush(textBrush);
			gdiCache.ReleasePen(tabViewBorderPen);
			gdiCache.ReleasePen(darkPen);
			gdiCache.ReleasePen(darkDarkPen);
			gdiCache.ReleasePen(lightPen);
			gdiCache.ReleasePen(backPen);
			gdiCache.ReleasePen(tabViewSelectedPen);
			gdiCache.ReleaseFont(fontRef);
		}

		#endregion

		#region Utility Functions

		/// <summary>
		/// Draws light left and top edges, a dark and a darker right edge, the centred caption,
		/// then the corner touch-up.
		/// </summary>
		private void DrawCaption(Graphics g, TabPage tp, Pen darkPen, Pen darkDarkPen, Pen lightPen, Pen backPen, System.Drawing.Brush textBrush, FontRef fontRef)
		{
			g.DrawLine (lightPen, tp.Bounds.Left, tp.Bounds.Bottom, tp.Bounds.Left, tp.Bounds.Top);
			g.DrawLine (lightPen, tp.Bounds.Left, tp.Bounds.Top, tp.Bounds.Right - 1, tp.Bounds.Top);
			g.DrawLine (darkPen, tp.Bounds.Width + tp.Bounds.Left - 1, tp.Bounds.Top + 1, tp.Bounds.Right - 1, tp.Bounds.Bottom);
			g.DrawLine (darkDarkPen, tp.Bounds.Right, tp.Bounds.Top + 2, tp.Bounds.Right, tp.Bounds.Bottom);
		
			// Draw Text
			
			StringFormat sf = new StringFormat();
			
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			    Font font = fontRef == null ? Control.DefaultFont : fontRef.Font;

			g.DrawString(tp.Caption, font, textBrush, tp.Bounds, sf);

			// AddPage numbers pages from 1, so every page added that way passes this test.
			if (tp.IsSelected || tp.Index != 0)
			{
				// Clears the corner pixel and its neighbours to the back colour, leaving one light
				// pixel at (Left+1, Top+1) so the corner looks rounded.
				g.DrawLine (backPen, tp.Bounds.Left, tp.Bounds.Top, tp.Bounds.Left + 1, tp.Bounds.Top);
				g.DrawLine (backPen, tp.Bounds.Left, tp.Bounds.Top, tp.Bounds.Left, tp.Bounds.Top + 1);

				g.DrawLine (lightPen, tp.Bounds.Left + 1, tp.Bounds.Top + 1, tp.Bounds.Left + 1, tp.Bounds.Top + 3);
				g.DrawLine (backPen, tp.Bounds.Left + 1, tp.Bounds.Top + 2, tp.Bounds.Left + 1, tp.Bounds.Top + 3);
			}
		}

		#endregion
	}
	#endregion
}
