/*
 * Draws calendar headers and backgrounds with the style's own frame through ButtonPainter, then
 * the centred caption and arrows through CalendarCellPainter. drawState is not consulted, so hot
 * and focused headers look the same as normal ones.
 */
using System.Drawing;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Draws calendar headers as plain style rectangles.
	/// </summary>
	class PlainHeaderRenderer : IHeaderRenderer
	{
		public PlainHeaderRenderer()
		{
		}

		#region IHeaderRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
		{
			ButtonPainter.DrawFrameAndGetContent(g, rc, style, ButtonPainter.DefaultGdiCache);	
		}

		public void DrawHeader(Graphics g, Rectangle rc, string s, UiStyle style, HeaderPosition position, DrawState drawState)
		{
			ButtonPainter.DrawFrameAndGetContent(g, rc, style, ButtonPainter.DefaultGdiCache);	

			CalendarCellPainter.DrawCaption(g, rc, s, style, ButtonPainter.DefaultGdiCache);

			CalendarCellPainter.DrawHeaderArrows(g, rc, position, style.ForeColor);
		}

		#endregion
	}
}
