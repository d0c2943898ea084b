using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// The sizes a UiCalendar lays its months out with, worked out from its font: a day cell, the
	/// header with the month's name, the place of the day table in a month and the size of a
	/// month.
	/// </summary>
	internal class CalendarLayout
	{
		/// <summary>
		/// The space around the day table inside a month.
		/// </summary>
		private const int Margin = 4;

		/// <summary>
		/// The size of a day cell: two digits with room around them.
		/// </summary>
		internal Size dayNormalDimension;

		/// <summary>
		/// The height of a month's header.
		/// </summary>
		internal int HeaderHeight;

		/// <summary>
		/// Where the day table starts within a month: right of the week numbers (when shown)
		/// and below the header and the weekday captions.
		/// </summary>
		internal Point ShiftDayTable;

		/// <summary>
		/// The size of a month: its header, captions and six weeks.
		/// </summary>
		internal Size MonthSize;

		/// <summary>
		/// The top left corner of the first month, inside the calendar's borders.
		/// </summary>
		internal Point Origin;

		internal CalendarLayout(UiCalendar calendar, Point origin, bool showWeekNumbers)
		{
			Font font = calendar.Font;
			Size digits = TextRenderer.MeasureText("00", font);
			dayNormalDimension = new Size(digits.Width + 6, font.Height + 4);
			HeaderHeight = font.Height + 8;
			ShiftDayTable = new Point(
				Margin + (showWeekNumbers ? dayNormalDimension.Width : 0),
				HeaderHeight + Margin + dayNormalDimension.Height + 2);
			MonthSize = new Size(
				ShiftDayTable.X + 7 * dayNormalDimension.Width + Margin,
				ShiftDayTable.Y + 6 * dayNormalDimension.Height + Margin);
			Origin = origin;
		}

		internal Size day
		{
			get { return dayNormalDimension; }
		}

		internal Size MonthDimension
		{
			get { return MonthSize; }
		}

		/// <summary>
		/// The height of the part of a month drawn as its header.
		/// </summary>
		internal int TotalHeight
		{
			get { return HeaderHeight; }
		}
	}
}
