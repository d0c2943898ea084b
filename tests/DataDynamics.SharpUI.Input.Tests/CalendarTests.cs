using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;
using Xunit;

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// The calendar, alone and dropped down from its combo.
	/// </summary>
	public class CalendarTests : FormTests
	{
		[Fact]
		public void CalendarMovesByMonthAndSelectsTheDayMovedTo()
		{
			UiCalendar calendar = new UiCalendar();
			int selected = 0;
			calendar.DateSelected += delegate { selected++; };
			Form form = Ui.Show(calendar);
			try
			{
				calendar.Focus();
				Ui.DialogKey(calendar, Keys.Insert);
				DateTime today = DateTime.Today;
				Assert.Equal(today, calendar.SelectionStart);
				Assert.Equal(new DateTime(today.Year, today.Month, 1), Shown(calendar));

				// A year of pages carries into the next year.
				for (int i = 0; i < 12; i++)
					Ui.DialogKey(calendar, Keys.PageDown);
				Assert.Equal(new DateTime(today.Year + 1, today.Month, 1), Shown(calendar));

				// The arrows in the header page back and on.
				int middle = calendar.Height / 12;
				Ui.Click(calendar, new Point(8, middle));
				Ui.Click(calendar, new Point(8, middle));
				Ui.Click(calendar, new Point(calendar.Width - 8, middle));
				Assert.Equal(new DateTime(today.Year, today.Month, 1).AddMonths(11), Shown(calendar));

				// Moving the selection past the month's end shows the next month.
				Ui.DialogKey(calendar, Keys.Insert);
				DateTime end = new DateTime(today.Year, today.Month, DateTime.DaysInMonth(today.Year, today.Month));
				for (DateTime day = today; day <= end; day = day.AddDays(1))
					Ui.DialogKey(calendar, Keys.Right);
				Assert.Equal(end.AddDays(1), calendar.SelectionStart);
				Assert.Equal(end.AddDays(1), Shown(calendar));
				Assert.True(selected > 0);
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// Week numbers count seven-day blocks from the 1st of January: in 2023 the row of the
		/// 1st of April (the 91st day) is week 13.
		/// </summary>
		[Fact]
		public void CalendarNumbersTheWeekOfEachRowFromTheFirstOfJanuary()
		{
			UiCalendar calendar = new UiCalendar();
			calendar.ShowWeekNumbers = true;
			Form form = Ui.Show(calendar);
			try
			{
				calendar.Value = new DateTime(2023, 4, 1);
				Ui.Pump();
				Assert.Equal(new DateTime(2023, 4, 1), Shown(calendar));
				object months = typeof(UiCalendar).GetField("months", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(calendar);
				CalendarDayCollection month = (CalendarDayCollection)months.GetType().GetProperty("Item").GetValue(months, new object[] { 0 });
				Assert.Equal(new string[] { "13", "14", "15", "16", "17" }, Array.ConvertAll(month.WeekNumberCells, cell => cell.ToString()));
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// A range from the end of 2023 into leap year 2024 counts the days of 2023 between.
		/// </summary>
		[Fact]
		public void CalendarRangeEndsOnTheDayGivenAcrossTheTurnOfALeapYear()
		{
			UiCalendar calendar = new UiCalendar();
			Form form = Ui.Show(calendar);
			try
			{
				calendar.Value = new DateTime(2023, 12, 30);
				calendar.SelectionStart = new DateTime(2023, 12, 30);
				calendar.SelectionEnd = new DateTime(2024, 1, 2);
				Assert.Equal(new DateTime(2023, 12, 30), calendar.SelectionStart);
				Assert.Equal(new DateTime(2024, 1, 2), calendar.SelectionEnd);
			}
			finally
			{
				form.Close();
			}
		}

		[Fact]
		public void CalendarComboStepsItsDateAndTakesTheDayClickedInItsDropDown()
		{
			UiCalendarCombo combo = new UiCalendarCombo();
			combo.Value = new DateTime(2024, 3, 15);
			combo.MaxDate = new DateTime(2024, 12, 31);
			int changes = 0;
			combo.ValueChanged += delegate { changes++; };
			Form form = Ui.Show(combo);
			try
			{
				Control edit = combo.Controls[0];
				edit.Focus();
				Ui.Pump();
				Ui.Call(edit, "OnKeyDown", new KeyEventArgs(Keys.Down));
				Assert.Equal(new DateTime(2024, 3, 16), combo.Value);

				// Open, the keys move the calendar a week or a month, and the value with it.
				Ui.DialogKey(combo, Keys.F4);
				UiCalendar calendar = Ui.FindOpen<UiCalendar>();
				Assert.NotNull(calendar);
				Ui.Call(edit, "OnKeyDown", new KeyEventArgs(Keys.Down));
				Assert.Equal(new DateTime(2024, 3, 23), combo.Value);
				Ui.Call(edit, "OnKeyDown", new KeyEventArgs(Keys.PageDown));
				Assert.Equal(new DateTime(2024, 4, 23), combo.Value);
				Assert.Equal(new DateTime(2024, 4, 1), Shown(calendar));

				// A click on a day takes it and closes the calendar.
				Point day = new Point(calendar.Width / 2, calendar.Height * 2 / 3);
				Assert.Equal(CalendarHitTestInfo.Date, calendar.HitTest(day.X, day.Y));
				Ui.Click(calendar, day);
				Assert.Equal(4, combo.Value.Month);
				Assert.NotEqual(23, combo.Value.Day);
				Assert.False(calendar.IsHandleCreated && calendar.Visible && calendar.FindForm().Visible);
				Assert.Equal(4, changes);

				// Typed dates past MaxDate are not taken.
				edit.Text = new DateTime(2025, 1, 2).ToShortDateString();
				Assert.Equal(4, combo.Value.Month);
				edit.Text = new DateTime(2024, 5, 2).ToShortDateString();
				Assert.Equal(new DateTime(2024, 5, 2), combo.Value);
			}
			finally
			{
				combo.CloseDropDown(false);
				form.Close();
			}
		}

		/// <summary>
		/// The first day of the month the calendar shows.
		/// </summary>
		private static DateTime Shown(UiCalendar calendar)
		{
			object months = typeof(UiCalendar).GetField("months", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(calendar);
			object month = months.GetType().GetProperty("Item").GetValue(months, new object[] { 0 });
			int y = (int)month.GetType().GetProperty("Year").GetValue(month, null);
			int m = (int)month.GetType().GetProperty("Month").GetValue(month, null);
			return new DateTime(y, m, 1);
		}
	}
}
