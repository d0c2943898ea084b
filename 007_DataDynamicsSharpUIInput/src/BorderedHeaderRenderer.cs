/*
 * Paints the title strip of a calendar month: a plain fill or a single-line border first, then the
 * centred caption and navigation arrows from the CalendarCellPainter helpers. Hot and focused
 * states switch to highlight colours only when the style leaves BackColor empty.
 */
using System.Drawing;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Draws calendar headers with a border and highlight colours for hot and focused states.
	/// </summary>
	internal class BorderedHeaderRenderer : IHeaderRenderer
	{
		public BorderedHeaderRenderer()
		{
		}

		#region IHeaderRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
		{
			ButtonPainter.DrawFrameAndGetContent(g, rc, style, ButtonPainter.DefaultGdiCache);		
		}

		public void DrawHeader(Graphics g, Rectangle rc, string s, UiStyle style, HeaderPosition position, DrawState drawState)
		{
			Color backColor = style.BackColor;
			Color lineColor = style.Border.Color;

			// Only Hot and Focused change colours, and only for a style without BackColor; a style
			// that sets BackColor keeps its own back and border colours in every state.
			switch( drawState)
			{
				case DrawState.Hot:
				{
					if( style.BackColor == Color.Empty)
					{
						backColor = ColorHelper.LighterHighlightColor;
						lineColor = ColorHelper.HighlightColor;
					}
					break;
				}
				case DrawState.Focused:
				{
					if( style.BackColor == Color.Empty)
					{
						backColor = ColorHelper.LightHighlightColor;
						lineColor = ColorHelper.HighlightColor;
					}
					break;
				}
			}
	
			if( style.Border.Style == DataDynamics.Shared.BorderStyle.None )
			{			
				SolidBrush brush = ButtonPainter.DefaultGdiCache.GetSolidBrush(backColor);
				g.FillRectangle(brush, rc);
				ButtonPainter.DefaultGdiCache.ReleaseSolidBrush(brush);
			}
			else
			{
				ButtonPainter.DrawSingleBorder(g, rc, backColor, lineColor, style);
			}

			// Caption and arrows are drawn after the background so they appear on top of it.
			CalendarCellPainter.DrawCaption(g, rc, s, style, ButtonPainter.DefaultGdiCache);

			CalendarCellPainter.DrawHeaderArrows(g, rc, position, style.ForeColor);
		}

		#endregion
	}
}
