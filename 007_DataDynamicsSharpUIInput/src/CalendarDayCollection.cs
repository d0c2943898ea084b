/*
 * Lays out one month of a calendar as cells with pixel positions: CalendarDay holds a date, a kind
 * and a top-left corner, and CalendarDayCollection fills itself with those cells. The constructors
 * store year, month, origin and layout settings, then Reset builds a six-by-seven grid of days
 * plus separate arrays of weekday captions above it and week numbers to its left, all offset from
 * the origin by the settings' ShiftDayTable. HitTest and GetCellBounds use the settings' day cell
 * size, and DayCellEnumerator walks the day cells in the order Reset added them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace DataDynamics.SharpUI.Input
{
	#region CalendarDay

	/// <summary>
	/// One drawable cell; its date and Kind decide the text ToString gives, and its size comes from
	/// the owning collection's settings.
	/// </summary>
	internal class CalendarDay
	{
		private DateTime _day;
		/// <summary>
		/// Pixel coordinates of the cell's top-left corner, set by the collection when it lays the
		/// cell out.
		/// </summary>
		public int Left = 0;
		public int Top = 0;
        public ButtonPart Kind = ButtonPart.Normal;

		public CalendarDay(DateTime day)
		{
			_day = day;
		}
		
        public CalendarDay(DateTime day, ButtonPart kind)
		{
			_day = day;
		    Kind = kind;
		}

        public CalendarDay(DateTime day, ButtonPart kind, int left, int top)
		{
			_day = day;
		    Kind = kind;
		    Left = left;
			Top = top;
		}

		public DateTime Date
		{
			get { return _day; }
			set { _day = value; }
		}

		public override string ToString()
		{
			switch (Kind)
			{
			case ButtonPart.WeakDay:
				// Two letters of the weekday's enum name, e.g. Monday gives Mo; only the weekday
				// of the date matters here.
				return _day.DayOfWeek.ToString(CultureInfo.CurrentCulture).Substring(0, 2);
			case ButtonPart.Week:
				// Week cells are numbered from the day of the year, e.g. day 10 gives (10 - 1) / 7 + 1 =
				// 2.
				int i = (_day.DayOfYear - 1) / 7 + 1;
				return i.ToString(CultureInfo.CurrentCulture);
			default:
				// Normal, previous-month and next-month cells all show the day of the month.
				return _day.Day.ToString(CultureInfo.CurrentCulture);
			}
		}
	}

	[Serializable]
	[DefaultEvent("CollectionChanged")]
	internal partial class CalendarDayCollection : CollectionBase
	{
		#region ctor

		public DrawState State;
		private Rectangle _area;
		private Point _coordinate;
		private int _year;
		private int _month;
		/// <summary>
		/// _showWeakDay receives the first flag and _showWeek the last flag; Reset keeps
		/// previous-month cells only when _showWeakDay is set and next-month cells only when
		/// _showWeek is set.
		/// </summary>
		private bool _showWeek;
		private bool _showWeakDay;
		private CalendarLayout _settings;
		private DayOfWeek _firstDayOfWeek;
		/// <summary>
		/// Filled by Reset but kept outside the list, so HitTest and the enumerator only see day
		/// cells.
		/// </summary>
		private CalendarDay[] _weeks = null;
		private CalendarDay[] _dows = null; //week of days

		#endregion

		#region Construction

		/// <summary>
		/// A month on its own, at the origin, showing the days of the months before and after it.
		/// </summary>
		internal CalendarDayCollection(int year, int month, DayOfWeek firstDayOfWeek, CalendarLayout settings)
			: this(year, month, Point.Empty, true, true, firstDayOfWeek, settings)
		{
		}

		/// <summary>
		/// A month of a calendar whose block starts at location. Only the first month shows the
		/// days of the month before it and only the last one the days of the month after it, so
		/// no date stands twice and the cells run in date order from month to month.
		/// </summary>
		internal CalendarDayCollection(int year, int month, Point location, bool first, bool last, DayOfWeek firstDayOfWeek, CalendarLayout settings)
		{
			_year = year;
			_month = month;
			_coordinate = location;
			_showWeakDay = first;
			_showWeek = last;
			_firstDayOfWeek = firstDayOfWeek;
			_settings = settings;
			// Runs before Reset, which builds a DateTime from _year and _month.
			CalendarCellPainter.NormalizeMonth(ref _year, ref _month);
			Reset();
		}

		/// <summary>
		/// Builds the cells of the month: six weeks of seven days from the first day of the week
		/// on or before the 1st, the weekday captions above them and a week number before each
		/// week that holds days of the month.
		/// </summary>
		internal void Reset()
		{
			List.Clear();
			Size cell = _settings.dayNormalDimension;
			DateTime first = new DateTime(_year, _month, 1);
			// Days to step back to the first day of the week, e.g. a 1st on Wednesday with Sunday
			// first gives (3 - 0 + 7) % 7 = 3, and a 1st on Sunday with Monday first gives (0 - 1
			// + 7) % 7 = 6.
			int offset = ((int)first.DayOfWeek - (int)_firstDayOfWeek + 7) % 7;
			DateTime start = first.AddDays(-offset);
			int left = _coordinate.X + _settings.ShiftDayTable.X;
			int top = _coordinate.Y + _settings.ShiftDayTable.Y;

			for (int row = 0; row < 6; row++)
			{
				for (int column = 0; column < 7; column++)
				{
					DateTime date = start.AddDays(row * 7 + column);
					// Dates before the 1st belong to the previous month, later dates outside the
					// month to the next one.
					ButtonPart kind = (date.Month == _month) ? ButtonPart.Normal : (date < first ? ButtonPart.PreviousMonth : ButtonPart.NextMonth);
					if ((kind == ButtonPart.PreviousMonth && !_showWeakDay) || (kind == ButtonPart.NextMonth && !_showWeek))
						continue;
					AddDayAt(date, kind, left + column * cell.Width, top + row * cell.Height);
				}
			}
			// Covers the whole grid, including cells skipped above, so HitTest can still return
			// null inside it.
			_area = new Rectangle(left, top, 7 * cell.Width, 6 * cell.Height);

			CreateWeakDays(_firstDayOfWeek);
			// Counts only rows holding days of the month, e.g. offset 6 with 31 days gives (6 + 31
			// + 6) / 7 = 6 rows.
			CreateWeeks((short)((offset + DateTime.DaysInMonth(_year, _month) + 6) / 7));
		}

		#endregion

		#region Base

		/// <summary>
		/// Sets the name the indexer property is compiled under.
		/// </summary>
		[IndexerName("TheMapping")]
		public CalendarDay this[int index]
		{
			get
			{
				// The getter throws IndexOutOfRangeException itself; the setter leaves range
				// checks to List.
				if (index < 0 || index >= Count)
					throw new IndexOutOfRangeException();
				return (CalendarDay) List[index];
			}
			set { List[index] = value; }
		}

		public int Add(CalendarDay value)
		{
			// Returns the new cell's position in the list.
			return List.Add(value);
		}


		public int AddDay(DateTime day)
		{
			return Add(new CalendarDay(day));
		}

        public int AddDayAt(DateTime day, ButtonPart kind, int left, int top)
		{
            return Add(new CalendarDay(day, kind, left, top));
		}

		public void AddRange(CalendarDay[] value)
		{
			for (int i = 0; i < value.Length; i++)
			{
				Add(value[i]);
			}
		}

		public void AddAll(CalendarDayCollection value)
		{
			for (int i = 0; i < value.Count; i++)
			{
				Add(value[i]);
			}
		}

		public bool Contains(CalendarDay value)
		{
			return List.Contains(value);
		}

		public void CopyTo3(CalendarDay[] array, int index)
		{
			List.CopyTo(array, index);
		}

		public int IndexOf(CalendarDay value)
		{
			return List.IndexOf(value);
		}

		public void Insert(int index, CalendarDay value)
		{
			List.Insert(index, value);
		}

		public DayCellEnumerator GetCellEnumerator()
		{
			return new DayCellEnumerator(this);
		}

		public void Remove(CalendarDay value)
		{
			List.Remove(value);
		}

		#endregion

		#region Propeties

		public Rectangle Bounds
		{
			// Built from the settings' month size, not from the day grid in _area.
			get { return new Rectangle(_coordinate.X, _coordinate.Y, _settings.MonthDimension.Width, _settings.TotalHeight); }
		}

		public Point Origin
		{
			get { return _coordinate; }
			// Only stores the point; cells keep their old positions until Reset runs.
			set { _coordinate = value; }
		}

		public int Year
		{
			get { return _year; }
			// Unlike Month, does not call Reset, so the cells keep the old year until Reset runs.
			set { _year = value; }
		}

		public int Month
		{
			get { return _month; }
			set
			{
				_month = value;
				CalendarCellPainter.NormalizeMonth(ref _year, ref _month);
				Reset();
			}
		}

		public Rectangle GetCellBounds(CalendarDay cc)
		{
			return new Rectangle(cc.Left, cc.Top, _settings.dayNormalDimension.Width, _settings.dayNormalDimension.Height);
		}

		public CalendarDay HitTest(int x, int y)
		{
			// The cheap rectangle test skips the cell scan for points outside the grid.
			if (_area.Contains(x, y))
			{
				CalendarDay result = null;
                DayCellEnumerator itc = GetCellEnumerator();
				// Linear scan that returns the first cell in list order containing the point.
				while (itc.MoveToNextDay())
				{
					CalendarDay tc = itc.CurrentDay;
					Rectangle rect = new Rectangle(tc.Left, tc.Top, _settings.dayNormalDimension.Width,
					                               _settings.dayNormalDimension.Height);
					if (rect.Contains(x, y))
					{
                        result = tc;
						break;
					}
				}
				return result;
			}
			return null;
		}

		public CalendarDay[] WeekdayHeaderCells
		{
            get { return _dows; }
		}

		public CalendarDay[] WeekNumberCells
		{
            get { return _weeks; }
		}

		public override string ToString()
		{
			// A zero year or month would make the DateTime constructor throw, so an empty string
			// is returned instead.
			if (_year == 0 || _month == 0)
				return "";
			DateTime dt = new DateTime(_year, _month, 1);
            return dt.ToString("MMMM", CultureInfo.CurrentCulture) + " " + _year.ToString(CultureInfo.CurrentCulture);
		}

		#endregion

		#region Internal

		private void CreateWeakDays(DayOfWeek dayOfWeek)
		{
			DateTime first = new DateTime(_year, _month, 1);
			// Finds the first date on or after the 1st with the wanted weekday, at most six steps,
			// so day + 6 stays at or below 13 and inside the month.
			while (first.DayOfWeek != dayOfWeek)
			{
				first = first.AddDays(1);
			}
			int day = first.Day;
			// The seven dates give the weekday names in column order, matching the grid's columns.
			this._dows = new CalendarDay[]
			             	{
			             		new CalendarDay(new DateTime(_year, _month, day), ButtonPart.WeakDay),
			             		new CalendarDay(new DateTime(_year, _month, day + 1), ButtonPart.WeakDay),
			             		new CalendarDay(new DateTime(_year, _month, day + 2), ButtonPart.WeakDay),
			             		new CalendarDay(new DateTime(_year, _month, day + 3), ButtonPart.WeakDay),
			             		new CalendarDay(new DateTime(_year, _month, day + 4), ButtonPart.WeakDay),
			             		new CalendarDay(new DateTime(_year, _month, day + 5), ButtonPart.WeakDay),
			             		new CalendarDay(new DateTime(_year, _month, day + 6), ButtonPart.WeakDay)
			             	};

			int sx = _coordinate.X + _settings.ShiftDayTable.X;
			// One cell height above the grid with a two-pixel gap.
			int sy = _coordinate.Y + (_settings.ShiftDayTable.Y - _settings.dayNormalDimension.Height - 2);
			foreach (CalendarDay tc in this._dows)
			{
				tc.Left = sx;
				tc.Top = sy;
				sx += _settings.dayNormalDimension.Width;
			}
		}

		private void CreateWeeks(short weekCount)
		{
			_weeks = new CalendarDay[weekCount];
			// One cell width left of the grid, one cell per grid row.
			int sx = _coordinate.X + _settings.ShiftDayTable.X - _settings.dayNormalDimension.Width;
			int sy = _coordinate.Y + _settings.ShiftDayTable.Y;

			int i = 1;
			for (short week = 0; week < weekCount; week++)
			{
				_weeks[week] = new CalendarDay(new DateTime(_year, _month, i), ButtonPart.Week, sx, sy);
				i += 7;
				// Dates run 1, 8, 15, 22, 29 and are then capped at the month's last day, e.g. six
				// weeks in a 31-day month give 1, 8, 15, 22, 29, 31.
				i = Math.Min(i, DateTime.DaysInMonth(_year, _month));
				sy += _settings.dayNormalDimension.Height;
			}
		}

		#endregion

		#region Overrides

		/// <summary>
		/// Typed wrapper over the collection's own enumerator; adding or removing cells while
		/// walking makes MoveNext throw InvalidOperationException.
		/// </summary>
		public class DayCellEnumerator : IEnumerator
		{
			private IEnumerator enumerator;
			private IEnumerable days;

			public DayCellEnumerator(CalendarDayCollection mappings)
			{
				days = mappings;
				enumerator = days.GetEnumerator();
			}

			public CalendarDay CurrentDay
			{
				get { return (CalendarDay) enumerator.Current; }
			}

			object IEnumerator.Current
			{
				get { return enumerator.Current; }
			}

			/// <summary>
			/// Same as IEnumerator.MoveNext, exposed under a typed-friendly name for HitTest and
			/// callers.
			/// </summary>
			public bool MoveToNextDay()
			{
				return enumerator.MoveNext();
			}

			bool IEnumerator.MoveNext()
			{
				return enumerator.MoveNext();
			}

			public void ResetPosition()
			{
				enumerator.Reset();
			}

			void IEnumerator.Reset()
			{
				enumerator.Reset();
			}
		}

		#endregion
	}

	#endregion
}
