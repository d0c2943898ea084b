/*
 * Renders every day cell the same way, using the disabled form of the calendar's background style
 * for frame, font and text colour. The constructor fetches the font and brush from the shared GDI
 * cache once. Both interface draw methods pass through to the private DrawCalendarCell, and
 * Dispose returns the cached objects.
 */
using System;
using System.Drawing;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Draws all calendar cells in the disabled background style.
	/// </summary>
	class SimpleCalendarPainter : ICalendarRenderer
	{
		private UiStyle			w_fs = null;
		private FontRef 		fontRef = null;		
		private Font			defaultFont = null;
		private SolidBrush		brush = null;
		private StringFormat	format= new StringFormat(StringFormatFlags.NoWrap);
		private GDIObjectCache 	objectCache = null;
		private CalendarLayout calendarBounds;

		

		public SimpleCalendarPainter(UiCalendar calendar)
		{
			try
			{
				w_fs= calendar.Styles.BackgroundStyle.ResolvedDisabled;
				this.objectCache= ButtonPainter.DefaultGdiCache;
				this.calendarBounds = calendar.CalendarBounds;

				this.fontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(w_fs.FontData, calendar.Font));
				// A null font reference falls back to the calendar's own font, which also fills
				// any missing font data.
				this.defaultFont = (fontRef== null) ? calendar.Font: fontRef.Font;
				this.brush = objectCache.GetSolidBrush(w_fs.ForeColor);

				this.format.Alignment = StringAlignment.Center;
				this.format.LineAlignment = StringAlignment.Center;
			}
			catch( Exception ex )
			{
				throw ex;
			}
		}

		#region ICalendarRenderer Members

		/// <summary>
		/// This method frees all resources used by the instance.
		/// </summary>
		void ICalendarRenderer.Dispose()
		{
			// defaultFont is not released separately, because it is either the cached font or the
			// calendar's font.
			objectCache.ReleaseFont(this.fontRef);
			objectCache.ReleaseSolidBrush(this.brush);
		}

		/// <summary>
		/// Draws a calendar cell.
		/// </summary>
		void ICalendarRenderer.DrawCalendarCell(Graphics g, CalendarDay cc, string text)
		{
			DrawCalendarCell(g, cc, text);
		}
		
		/// <summary>
		/// Draws a calendar cell.
		/// </summary>
		void ICalendarRenderer.DrawCalendarCell(Graphics g, CalendarDay cc)
		{
			// When no text is given, the day's string form is drawn.
			DrawCalendarCell(g, cc, cc.ToString());
		}

		#endregion
		
		/// <summary>
		/// Draws a calendar cell.
		/// </summary>
		private void DrawCalendarCell(Graphics g, CalendarDay cc, string text)
		{
			Rectangle rc = new Rectangle(cc.Left, cc.Top, calendarBounds.day.Width, calendarBounds.day.Height);
	
			ButtonPainter.DrawFrameWithDefaultCache(g, rc, w_fs); 

			g.DrawString(text, defaultFont, brush, rc, format);
		}
	}
}
