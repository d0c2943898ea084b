/*
 * Keeps an ordered list of month pages (CalendarDayCollection) and builds new pages with the
 * stored first weekday and layout. Lookup and re-classification walk every page and every day
 * through the typed enumerators. FindCellForDate relies on the days coming out in ascending date
 * order.
 */
using System;
using System.ComponentModel;

namespace DataDynamics.SharpUI.Input
{
	[Serializable]
	[DefaultEvent("CollectionChanged")]
	class DateCellCollection : System.Collections.CollectionBase
	{
		private CalendarLayout calendar;
		private System.DayOfWeek startDayOfWeek = DayOfWeek.Monday;

		internal DateCellCollection(System.DayOfWeek dayOfWeek, CalendarLayout layout)
		{
			this.startDayOfWeek= dayOfWeek;
			this.calendar= layout;
		}

		internal DateCellCollection(int year, int month, DayOfWeek dayOfWeek, CalendarLayout layout)
		{
			this.startDayOfWeek= dayOfWeek;
			this.calendar= layout;
			Clear();
			AddMonth(year, month);
		}

		/// <summary>
		/// The copy and array constructors leave startDayOfWeek at Monday and calendar null, and
		/// AddMonth passes those values to any page it builds later.
		/// </summary>
		public DateCellCollection(DateCellCollection value)
		{
			CopyFrom(value);
		}

		public DateCellCollection(CalendarDayCollection[] value)
		{
			AddRange(value);
		}

		public CalendarDayCollection this[int index]
		{
			get
			{
				// The getter throws IndexOutOfRangeException for an index outside 0 to Count-1;
				// the setter leaves range checks to the underlying list.
				if( ( index < 0 ) || ( index >= List.Count ) )
				{
					throw new IndexOutOfRangeException();
				}
				else
				{
					return ((CalendarDayCollection)(List[index]));
				}
			}
			set
			{
				List[index]= value;
			}
		}

		public int AddCell(CalendarDayCollection value)
		{
			return List.Add(value);
		}

		public int AddMonth(int year, int month)
		{
			return AddCell(new CalendarDayCollection(year, month, this.startDayOfWeek, this.calendar));
		}

		public int AddMonthAt(int year, int month, System.Drawing.Point location, bool first, bool last)
		{
			return AddCell(new CalendarDayCollection(year, month, location, first, last, this.startDayOfWeek, this.calendar));
		}

		public void AddRange(CalendarDayCollection[] value)
		{
			for( int i= 0; i < value.Length; i++ )
				AddCell(value[i]);
		}

		public void CopyFrom(DateCellCollection value)
		{
			for( int i= 0; i < value.Count; i++ )
				AddCell(value[i]);
		}

		public bool ContainsCell(CalendarDayCollection value)
		{
			return List.Contains(value);
		}

		public void CopyCellsTo(CalendarDayCollection[] array, int index)
		{
			((System.Collections.ICollection)List).CopyTo(array, index);
		}

		public int IndexOfCell(CalendarDayCollection value)
		{
			return List.IndexOf(value);
		}

		public void InsertCell(int index, CalendarDayCollection value)
		{
			List.Insert(index, value);
		}

		public DateCellEnumerator GetCellEnumerator()
		{
			return new DateCellEnumerator(this);
		}

		public void RemoveCell(CalendarDayCollection value)
		{
			List.Remove(value);
		}

		/// <summary>
		/// Returns the day cell showing the given date, or null if there is none.
		/// </summary>
		public CalendarDay FindCellForDate(DateTime date)
		{
			DateCellEnumerator months = GetCellEnumerator();
			while( months.MoveNextCell() )
			{
				CalendarDayCollection.DayCellEnumerator days = months.CurrentCell.GetCellEnumerator();
				while( days.MoveToNextDay() )
				{
					CalendarDay day = days.CurrentDay;
					// The first day not earlier than date decides. An equal date returns that day,
					// and a later one returns null at once, because the following days are taken
					// to be later still. A date after every day also gives null.
					if( date <= day.Date )
					{
						if( date < day.Date )
							return null;
						return day;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Sorts the focused day cells into previous, current and next month.
		/// </summary>
		public void UpdateCellKinds()
		{
			DateCellEnumerator months = GetCellEnumerator();
			while( months.MoveNextCell() )
			{
				CalendarDayCollection page = months.CurrentCell;
				CalendarDayCollection.DayCellEnumerator days = page.GetCellEnumerator();
				while( days.MoveToNextDay() )
				{
					CalendarDay day = days.CurrentDay;
					if( day.Kind == ButtonPart.InFocus )
					{
						DateTime date = day.Date;
						// The page month is shifted by 12 when the day lies in another year, so
						// months compare across the year end. On a December 2023 page, 5 January
						// 2024 compares 1 with 0 and becomes NextMonth. On a January 2024 page, 31
						// December 2023 compares 12 with 13 and becomes PreviousMonth.
						int month = date.Year < page.Year ? page.Month + 12 : date.Year > page.Year ? page.Month - 12 : page.Month;
						day.Kind = date.Month < month ? ButtonPart.PreviousMonth : date.Month > month ? ButtonPart.NextMonth : ButtonPart.CurrentMonth;
					}
				}
			}
		}

		/// <summary>
		/// Wraps the list's own enumerator and adds typed members; the explicit IEnumerator members
		/// forward to the same cursor, so using both kinds advances one shared position.
		/// </summary>
		public class DateCellEnumerator : System.Collections.IEnumerator
		{
			private System.Collections.IEnumerator Enumerator;
			private System.Collections.IEnumerable Enumerable;

			public DateCellEnumerator(DateCellCollection mappings)
			{
				this.Enumerable= mappings;
				this.Enumerator= this.Enumerable.GetEnumerator();
			}

			public CalendarDayCollection CurrentCell
			{
				get
				{
					return (CalendarDayCollection)this.Enumerator.Current;
				}
			}

			object System.Collections.IEnumerator.Current
			{
				get
				{
					return this.Enumerator.Current;
				}
			}

			public bool MoveNextCell()
			{
				return this.Enumerator.MoveNext();
			}

			bool System.Collections.IEnumerator.MoveNext()
			{
				return this.Enumerator.MoveNext();
			}

			public void ResetCursor()
			{
				this.Enumerator.Reset();
			}

			void System.Collections.IEnumerator.Reset()
			{
				this.Enumerator.Reset();
			}
		}
	}
}
