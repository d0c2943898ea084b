/*
 * Paints the tab view through XPThemes with the window handle it was built with, which is
 * IntPtr.Zero for the parameterless constructor. It draws the themed body and a highlight border,
 * then the pane below the tab row. Unselected tabs come next in their hot or normal state, and the
 * selected tab is drawn last so it overlaps the others and the pane. Captions are drawn by
 * TabPainterHelpers.DrawTabText.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	#region Class ThemedTabPainter
	internal class ThemedTabPainter
		: ITabViewRenderer
	{
		#region Ctor

		private XPThemes xpt = new XPThemes();
		private IntPtr hwnd = IntPtr.Zero;

		public ThemedTabPainter()
		{
		}

		public ThemedTabPainter(IntPtr handle)
		{
			hwnd = handle;
		}

		#endregion

		#region ITabViewRenderer Members

		public void DrawTabView (Graphics g, Rectangle rc, TabPageCollection tpc, UiControlStyle styleSheet)
		{
			GDIObjectCache gdiCache = ButtonPainter.DefaultGdiCache;

			// Tabs start at x 9 for this style.
			tpc.Offset = 9;

			xpt.DrawTab (hwnd, g, rc, NativeMethods.TabPart.TABP_BODY, NativeMethods.TabState.TIS_NORMAL);
			g.DrawRectangle (SystemPens.Highlight, 0, 0, rc.Right - 1, rc.Bottom - 1);

			rc.Inflate(-3, -1);

			// Needs at least one tab, because tpc[0] is null on an empty collection.
			rc.Y = tpc [0].Bounds.Bottom;

			rc.Height = rc.Height - tpc[0].Bounds.Bottom;

			xpt.DrawTab (hwnd, g, rc, NativeMethods.TabPart.TABP_PANE, NativeMethods.TabState.TIS_NORMAL);

			TabPage selTab = null;
			foreach (TabPage tp in tpc)
			{
				if (!tp.IsSelected)
				{
					NativeMethods.TabState state = (tp.IsHovered) ? NativeMethods.TabState.TIS_HOT : NativeMethods.TabState.TIS_NORMAL;

					xpt.DrawTab(hwnd, g, tp.Bounds, NativeMethods.TabPart.TABP_TABITEM,state);

					TabPainterHelpers.DrawTabText (g, tp, styleSheet, gdiCache);
				}
				else
				{
					selTab = tp;
				}
			}

			// Two pixels taller than its bounds, so the selected tab covers the pane's top edge.
			// This needs a selected tab, since selTab is used without a null check.
			Rectangle selRect = new Rectangle (selTab.Bounds.Location, new Size (selTab.Bounds.Width, selTab.Bounds.Height + 2));
			xpt.DrawTab (hwnd,g, selRect, NativeMethods.TabPart.TABP_TABITEM, NativeMethods.TabState.TIS_SELECTED);
			TabPainterHelpers.DrawTabText (g, selTab, styleSheet, gdiCache);
		}

		#endregion
	}
	#endregion
}
