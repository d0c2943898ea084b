/*
 * A Windows Forms month calendar that shows a grid of up to twelve months, paints their headers
 * and day cells through renderer objects, and keeps the selection as one anchor cell plus a signed
 * day offset. Mouse clicks, keys, the month popup and a repeat timer all lead to SetVisibleMonth,
 * which renumbers the existing month units, and to SetSelection or SelectedCell, which move the
 * anchor and raise ValueChanged and DateSelected. Style objects supply colors, fonts, borders and
 * transparency. Their change events rebuild the CalendarLayout and call Dimension, which resizes
 * the control and recreates the month grid. Borders and layout must be set before the header
 * renderer or the dimensions are computed, because both read them.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Globalization;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using DataDynamics.SharpUI;
using DataDynamics.SharpUI.Input;
using DataDynamics.SharpUI.Input.Design;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Represents a calendar control
	/// </summary>
	[ToolboxItem(true)]
	[ToolboxBitmap(typeof(UiCalendar),"ToolboxIcons.Calendar.ico")]
	[DefaultProperty("Value")]
	[DefaultEvent("ValueChanged")]
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	[Serializable]
	public class UiCalendar:UiControlBase
	{
		#region Declarations

		/// <summary>
		/// Backing delegate for ValueChanged, marked NonSerialized so that subscribers are not
		/// serialized with the control.
		/// </summary>
		[NonSerialized]
		private EventHandler ValueChangedEvent;

		[NonSerialized]
		private DateRangeEventHandler DateSelectedEvent;
		
		const int clickInterval=200;

		/// <summary>
		/// Bit masks tested against UiStyleChangedEventArgs.ChangedProperties in
		/// BackgroundStyleChanged to decide whether transparency, border widths or the font must be
		/// refreshed.
		/// </summary>
		private const long AlphaLevelProperty=128L;
		private const long BorderProperties=64424574720L;
		private const long FontProperties=75366400L;
		
		/// <summary>
		/// Set when the month popup is shown and cleared after a month is picked;
		/// DisplayPopupExecute builds menu items only while it is set.
		/// </summary>
		internal bool ContextMenuActive;
		
		private Point leftClick;
		/// <summary>
		/// Anchor day of the selection. SelectionStart, SelectionEnd and Value are all derived from
		/// it, the first two together with selectedCellsCount.
		/// </summary>
		private CalendarDay selectedCell;
		
		/// <summary>
		/// Total number of cells after arrow key is pressed for multiple day selection.
		/// For example, pressing the SHIFT+RIGHT ARROW five times results in a value of 4.
		/// </summary>
		private int selectedCellsCount;
		
		/// <summary>
		/// Month units in row-major order. months[0] is the top-left month, and paging, popup and
		/// key handling all measure from it. InitializeCalendarPainter replaces the whole
		/// collection.
		/// </summary>
		private DateCellCollection months;
		private IHeaderRenderer headerRenderer;
		
		/// <summary>
		/// Signed month step that TimerClicked repeats while an arrow button is held down.
		/// </summary>
		private int timerIncrement;
		private Timer clickTimer;
		/// <summary>
		/// Makes the first timer tick do nothing, so repeating starts one interval after the press.
		/// </summary>
		private bool timerFirstClick;
		private DayOfWeek firstDayOfWeek;
		private DateTime maxDate;
		private DateTime minDate;
		private int maxSelectionCount;
		private UiSpecialDateCollection specialDates;
		private UiDateStyleCollection dateStyles;
		private bool showWeekNumbers;
		private UiCalendarStyles styles;
		private CalendarLayout layout;
		/// <summary>
		/// Columns (Width) by rows (Height) of months; the Dimensions setter keeps the product at
		/// 12 or less.
		/// </summary>
		private Size dimensions;
		/// <summary>
		/// Re-entrancy guard between the Font setter, the Styles setter and BackgroundStyleChanged,
		/// so copying font data into the style and back does not loop.
		/// </summary>
		private bool updatingFont;
		/// <summary>
		/// Year digits collected by OnKeyPress and used by the Enter key; 0 means nothing has been
		/// typed.
		/// </summary>
		private int typedYear;
		/// <summary>
		/// Last range reported through DateSelected; RaiseDateSelected compares against it so that
		/// the same range is not reported twice in a row.
		/// </summary>
		private DateTime lastSelectionStart;
		private DateTime lastSelectionEnd;
		/// <summary>
		/// While true, RaiseDateSelected does nothing. It is set during a mouse press and around
		/// Shift+arrow moves, so that each gesture reports one final range.
		/// </summary>
		private bool selecting;
		/// <summary>
		/// True only for the collection that InitializeCalendar creates; Dispose disposes
		/// dateStyles only in that case.
		/// </summary>
		private bool ownsDateStyles;
		/// <summary>
		/// Border widths in pixels, set by UpdateBorderWidths. They shift the layout origin and are
		/// added to the ideal control size in Dimension.
		/// </summary>
		private int borderBottom;
		private int borderLeft;
		private int borderTop;
		private int borderRight;
		
		/// <summary>
		/// Initializes a new instance of the UiCalendar class, showing one month with today
		/// selected.
		/// </summary>
		[Description("Initializes a new instance of the UiCalendar class.")]
		public UiCalendar() : this(true)
		{
		}

		/// <summary>
		/// A calendar that can take the focus or, inside a drop-down, one that cannot.
		/// </summary>
		internal UiCalendar(bool selectable)
		{
			firstDayOfWeek=DayOfWeek.Monday;
			minDate=new DateTime(1753,1,1);
			maxDate=new DateTime(9998,12,31);
			maxSelectionCount=7;
			// One month by default; these fields are assigned before InitializeCalendar, which
			// reads them while sizing and building the grid.
			dimensions=new Size(1,1);
			InitializeCalendar();
			// A non-selectable instance cannot receive focus.
			SetStyle(ControlStyles.Selectable,selectable);
		}

		/// <summary>
		/// Sets up styles, the starting selection, the layout and the header renderer. The order
		/// matters: the layout must exist before CreateHeaderRenderer calls UpdateDimensions.
		/// </summary>
		private void InitializeCalendar()
		{
			ValidateLicense(typeof(UiCalendar));
			base.SetStyle(ControlStyles.StandardClick,true);
			
			base.SetStyle(ControlStyles.StandardDoubleClick,true);
			base.SetStyle(ControlStyles.UserMouse,true);
			
			// Assigning through the property subscribes to style changes. ownsDateStyles is set
			// afterwards because the setter clears it.
			DateStyles = new UiDateStyleCollection();
			ownsDateStyles=true;
			
			// The Styles setter also computes border widths, builds a layout, sizes the control
			// and creates the months collection.
			Styles = new UiCalendarStyles();
			
			SpecialDates = new UiSpecialDateCollection();

			// The selection starts on today with offset 0, so SelectionStart and SelectionEnd both
			// return today.
			selectedCell=new CalendarDay(DateTime.Today);
			
			// Rebuilt here with the border offsets that the Styles setter has just computed.
			layout=new CalendarLayout(this,new Point(borderLeft,borderTop),ShowWeekNumbers);
			CreateHeaderRenderer();
			HandleStylesCreated(this,new UiControlStyleEventArgs(null,DrawState.Normal));
			styles.StylesCreated+=new UiControlStyleEventHandler(this.HandleStylesCreated);
			styles.StyleChanged+=new UiControlStyleEventHandler(this.HandleStyleChanged);
		}

		/// <summary>
		/// Gets/sets the style collection associated with the days in the calendar.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets the style collection associated with the days in the calendar.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public UiDateStyleCollection DateStyles
		{
			get{return dateStyles;}
			set
			{
				// Null is ignored and the current collection is kept.
				if(value==null) return;
				dateStyles=value;
				dateStyles.StyleChanged+=new UiStyleChangedEventHandler(DateStylesChanged);
				// Bases the "Normal" date style on the control's background style before
				// repainting.
				SyncNormalDateStyle();
				Invalidate();
				ownsDateStyles=false; // We are using user-provided collection not internal

			}
		}
		
		/// <summary>
		/// Gets/sets the dimensions of the calendar control.
		/// E.g. (2 - it will display 2 months horizontally)
		/// or (2 - it will display 2 months vertically)
		/// or (2,2 - it will display 4 months -- 2 by 2)
		/// </summary>
		/// <remarks>Cannot be more than 12 months displayed</remarks>
		[Category("Appearance")]
		[Description("Gets or sets the number of columns and rows of months displayed.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)] 
		public Size Dimensions
		{
			get{return dimensions;}
			set
			{
				if(dimensions==value)return;
				// Either side below 1 throws a RankException.
				if(value.Width<1 ||value.Height<1)
				{
					new ControlStringsProvider();
					throw new RankException("ERROR_CALENDAR_INVALIDDIMENSIONS ("+value.Width.ToString(CultureInfo.CurrentCulture)+").");
				}
				// Any product above 12, for example 5 by 3 = 15, is replaced by 3 columns by 4
				// rows rather than scaled down.
				if(value.Width*value.Height>12) 
				{
					value.Width=3;
					value.Height=4;
				}

				dimensions=value;
				// Passing true forces a resize and a rebuild of the month grid even when the pixel
				// size is unchanged.
				Dimension(true);
			}
		}
		
		/// <summary>
		/// Use this property to get/set the the first day of the week
		/// displayed in the calendar control.
		/// </summary>
		[Category("Behavior")]
		[Description("The first day of the week displayed in the calendar control.")]
		[DefaultValue(DayOfWeek.Monday)]
		public DayOfWeek FirstDayOfWeek
		{
			get{return this.firstDayOfWeek;}
			set
			{
				// Values outside the enum, such as a cast 9, are rejected before anything changes.
				if(!Enum.IsDefined(typeof(DayOfWeek),value))
					throw new InvalidEnumArgumentException("DayOfWeek",(int) value,typeof(DayOfWeek));
				if(firstDayOfWeek==value) return;
				firstDayOfWeek=value;
				// Rebuilds the grid starting at the current first month so that every unit uses
				// the new first day.
				InitializeCalendarPainter();
				Invalidate();
			}
		}
		
		/// <summary>
		/// Use this property to get/set the maximium date that can be selected
		/// for the calendar control.
		/// </summary>
		[Category("Behavior")]
		[Description("The maximum date that can be selected for the calendar control.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public DateTime MaxDate
		{
			get{return maxDate;}
			set
			{
				// The range check is skipped while Initializing is true, so MaxDate and MinDate
				// can be set in either order during initialization.
				if(value<minDate && !Initializing)
				{
					ControlStringsProvider p=new ControlStringsProvider();
					throw new RankException(p.GetLocalizedString("ERROR_CALENDAR_MAXMINDATE"));
				}
				maxDate=value;
				// Moves the selection inside the new bound through the Value setter, which also
				// navigates the grid.
				if(Value > maxDate)
					Value = maxDate;
			}
		}
		
		/// <summary>
		/// Use this property to get/set the minimum date that can be selected
		/// for the calendar control.
		/// </summary>
		[Category("Behavior")]
		[Description("The minimum date that can be selected for the calendar control.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public DateTime MinDate
		{
			get{return minDate;}
			set
			{
				// Mirror of the MaxDate check: a minimum later than the current maximum throws
				// unless Initializing is true.
				if(maxDate<value && !Initializing)
				{
					ControlStringsProvider p=new ControlStringsProvider();
					throw new RankException(p.GetLocalizedString("ERROR_CALENDAR_MAXMINDATE"));
				}
				minDate=value;
				if(Value < minDate)
					Value = minDate;
			}
		}
		
		/// <summary>
		/// Gets/sets the total number of days that can be selected for the control.
		/// </summary>
		[Category("Behavior")]
		[Description("The total number of days that can be selected for the control.")]
		[DefaultValue(7)]
		public int MaxSelectionCount
		{
			get{return maxSelectionCount;}
			set
			{
				// Zero or negative values throw. A value of 1 makes SelectedCellsCount clamp every
				// offset to 0, which limits the selection to a single day.
				if(value<=0)
				{
					ControlStringsProvider p=new ControlStringsProvider();
					throw new RankException(p.GetLocalizedString("ERROR_CALENDAR_MAXSELECTIONCOUNT"));
				}
				maxSelectionCount=value;
			}
		}

		/// <summary>
		/// Use this property to get/set the date representing the first day of a
		/// selected group of days.
		/// </summary>
		[Category("Behavior")]
		[Description("The first date in the selected range in a calendar control.")]
		public DateTime SelectionStart
		{
			get
			{
				// With no anchor, new DateTime(0) is returned, the zero-tick value.
				if (selectedCell == null)
					return new DateTime(0);

				// A zero or positive offset means the anchor is the first day of the range.
				if(selectedCellsCount >= 0)
					return selectedCell.Date;
				else
				{
					// A negative offset places the start before the anchor; for example, anchor
					// day 10 with offset -3 gives day 7.
					CalendarDay selectionStart = months.FindCellForDate(
						selectedCell.Date.AddDays(selectedCellsCount));
					// If that day has no displayed cell, the first cell of the first month is
					// returned.
					if (selectionStart == null)
						return months[0][0].Date;
					else
						return selectionStart.Date;
				}
			}

			set
			{
				// With no anchor, or with value after the current end, the selection collapses to
				// the single day value.
				if (selectedCell == null || SelectionEnd < value)
				{
					SetSelection(value);
					return;
				}
				// value<=SelectionEnd
				
				int selCount = 0;
				// When value lies between the anchor and the end, the offset is computed before
				// SetSelection, because selecting through SelectedCell calls ClearSelection, which
				// resets the offset to 0. Example: anchor day 3, end day 8, value day 5 gives
				// anchor 5 and offset 3.
				if (selectedCell.Date <= value)
				{
					selCount = SelectedCellsTotal(SelectionEnd, value);
					SetSelection(value);
				}
				else
				{
					// When value lies before the anchor, the anchor stays and the offset becomes
					// negative: value day 5 with anchor day 8 gives -3.
					selCount = SelectedCellsTotal(value, selectedCell.Date);
				}
				SelectedCellsCount = selCount;
			}
		}

		/// <summary>
		/// Use this property to get/set the date representing the last day of a
		/// selected group of days.
		/// </summary>
		[Category("Behavior")]
		[Description("The last date in the selected range in a calendar control.")]
		public DateTime SelectionEnd
		{
			get
			{
				if (selectedCell == null)
					return new DateTime(0);
				
				// A zero or negative offset means the anchor is the last day of the range.
				if (selectedCellsCount <= 0)
					return selectedCell.Date;
				else
				{
					CalendarDay selectionEnd = months.FindCellForDate(
						selectedCell.Date.AddDays(selectedCellsCount));
					// An end day with no displayed cell falls back to the last cell of the last
					// month.
					if (selectionEnd == null)
						return months[months.Count-1][months[months.Count-1].Count-1].Date;
					else
						return selectionEnd.Date;
				}
			}

			set
			{
				// A value before the current start collapses the selection to the single day
				// value.
				if (selectedCell == null || SelectionStart > value)
				{
					SetSelection(value);
					return;
				}
				// value>=SelectionStart
				
				if (selectedCell.Date > value)
					SetSelection(SelectionStart);

				int selCount = SelectedCellsTotal(value, selectedCell.Date);
				SelectedCellsCount = selCount;
			}
		}

		/// <summary>
		/// Can be used to get/set whether the calendar will display week numbers
		/// to the left of each row of days.
		/// </summary>
		[Category("Appearance")]
		[Description("Indicates whether the calendar will display week numbers to the left of each row of days.")]
		[DefaultValue(false)]
		public bool ShowWeekNumbers
		{
			get{ return showWeekNumbers; }
			set
			{
				if(showWeekNumbers==value) return;
				showWeekNumbers=value;
				// Showing the week column changes the month size, so the layout is rebuilt and the
				// control resized.
				layout=new CalendarLayout(this,new Point(borderLeft,borderTop),ShowWeekNumbers);
				UpdateDimensions();
			}
		}

		/// <summary>
		/// Use this property to set which dates will be displayed with a custom
		/// style.
		/// </summary>
		[Category("Data")]
		[Description("Indicates which dates will be displayed with different style.")]
		[Localizable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(UiSpecialDatesTypeEditor),typeof(System.Drawing.Design.UITypeEditor))]
		public UiSpecialDateCollection SpecialDates
		{
			get{return specialDates;}
			set
			{
				// Null is accepted; a non-null collection repaints the calendar when its contents
				// change.
				specialDates=value;
				if(specialDates!=null) specialDates.CollectionChanged += new EventHandler(SpecialDatesChanged);
			}
		}

		/// <summary>
		/// <para> A style object associated with the control.</para>
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets the style object associated with the calendar control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiCalendarStyles Styles
		{
			get{return styles;}
			set
			{
				// Null or the same object is ignored, so handlers are not attached twice for one
				// assignment.
				if(value==null || styles==value) return;
				styles=value;
				HandleStylesCreated(this,new UiControlStyleEventArgs(null,DrawState.Normal));
				styles.StylesCreated+=new UiControlStyleEventHandler(this.HandleStylesCreated);
				styles.StyleChanged+=new UiControlStyleEventHandler(this.HandleStyleChanged);
				ApplyStyleManager();
				UpdateBorderWidths();
				// If the background style names a font or gives a positive size, that font is
				// applied. updatingFont stops the Font setter from writing it back into the style.
				DataDynamics.Shared.UiStyle style=ButtonPainter.GetControlStyle(styles.BackgroundStyle,DrawState.Normal,this,false);
				if (style.FontData.Name!=null&&style.FontData.Name.Length>0||style.FontData.SizeInPoints>0)
				{
					updatingFont=true;
					Font=ButtonPainter.CreateFontFromData(style.FontData,Font);
					updatingFont=false;
				}
				((DisposableObject)style).Dispose();
				// Border widths may have changed, so the layout origin and the control size are
				// recomputed.
				layout=new CalendarLayout(this,new Point(borderLeft,borderTop),ShowWeekNumbers);
				UpdateDimensions();
			}
		}
		
		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{
			// Styles are persisted only when the style object reports save flags.
			return styles.HasSaveFlags();
		}
		
		public bool ShouldSerializeMinDate()
		{
			// Matches the constructor default, so only a changed minimum is persisted.
			return !minDate.Equals(new DateTime(1753,1,1,0,0,0));
		}

		public bool ShouldSerializeMaxDate()
		{
			return !maxDate.Equals(new DateTime(9998,12,31,0,0,0));
		}
		
		public bool ShouldSerializeDateStyles()
		{
			// True as soon as any date style has non-zero save flags; an empty collection gives
			// false.
			foreach(DataDynamics.Shared.UiStyle style in dateStyles)
			{
				if(style.GetSaveFlags()!=0)
				{
					return true;
				}
			}
			return false;
		}
		
		/// <summary>
		/// Determines which element of the calendar is at a specified location.
		/// </summary>
		/// <param name="x">The x-coordinate of the location to test, specified in client coordinates.</param>
		/// <param name="y">The y-coordinate of the location to test, specified in client coordinates.</param>
		[Description("Determines which element of the calendar is at a specified location.")]
		public CalendarHitTestInfo HitTest(int x, int y)
		{
			// The arrow buttons are tested before the months, so a point on an arrow reports
			// Button.
			if(LeftButtonBounds.Contains(x,y))
				return CalendarHitTestInfo.Button;
			
			if(RightButtonBounds.Contains(x,y))
				return CalendarHitTestInfo.Button;

			// For each month, its Bounds (the area the header is drawn in) is tested before its
			// day cells; the first hit wins.
			DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
			while(enumerator.MoveNextCell())
			{
				CalendarDayCollection painterUnit=enumerator.CurrentCell;
				if(painterUnit.Bounds.Contains(x,y))
					return CalendarHitTestInfo.Header;
				CalendarDay day=painterUnit.HitTest(x,y);
				if(day!=null)
					return CalendarHitTestInfo.Date;
			}
			return CalendarHitTestInfo.Nowhere;
		}
		#endregion
		#region Overrides
		protected override void OnPaint(PaintEventArgs e)
		{
			// Nothing is painted while Initializing is true.
			if(Initializing) return;
			DrawState drawState=Enabled?DrawState.Normal:DrawState.Disabled;
			DataDynamics.Shared.UiStyle mainStyle=ButtonPainter.GetControlStyle(styles.BackgroundStyle,drawState,this,false);
			// The background is drawn first, then the headers, then the day cells on top.
			headerRenderer.DrawBackground(e.Graphics,base.ClientRectangle,mainStyle,drawState);
			
			DrawMonths(e.Graphics);
			DrawDays(e.Graphics);
			// The window region follows the style's rounded shape unless the System flat style is
			// in effect.
			if(GetEffectiveFlatStyle()!=DataDynamics.Shared.UiFlatStyle.System)
			{
				Region=DataDynamics.Shared.Drawing.CreateRoundedRegion(base.ClientRectangle,mainStyle);
			}
			else
			{
				Region=new Region(base.ClientRectangle);
			}
			
			ButtonPainter.DisposeStyle(mainStyle);

			base.OnPaint(e);
		}
		
		protected override void OnMouseDown(MouseEventArgs e)
		{
			// Holds back DateSelected until mouse up, so a click or drag reports one final range.
			selecting=true;
			if(e.Button==MouseButtons.Left)
			{
				if(LeftButtonBounds.Contains(e.X,e.Y))
				{
					SetHeaderState(e.X,e.Y,DrawState.Focused);
					// The left arrow pages back by the number of months shown (three months gives
					// -3) and starts the repeat timer with the same step.
					ScrollMonths(-months.Count);
					StartScrollTimer(-months.Count);
				}
				else if(RightButtonBounds.Contains(e.X,e.Y))
				{
					SetHeaderState(e.X,e.Y,DrawState.Focused);
					ScrollMonths(months.Count);
					StartScrollTimer(months.Count);
				}
				else
				{
					DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
					while(enumerator.MoveNextCell())
					{
						CalendarDayCollection painterUnit=enumerator.CurrentCell;
						if(e.Button==MouseButtons.Right && painterUnit.Bounds.Contains(e.X,e.Y))
						{
							DisplayPopupCalendar(painterUnit.Bounds.X,painterUnit.Bounds.Y);
							return;
						}
						else
						{
							CalendarDay day=painterUnit.HitTest(e.X,e.Y);
							
							if(day!=null)
							{
								// Shift+click extends the range: an earlier day moves the start
								// and a later day moves the end; the start day itself changes
								// nothing. Keys must equal Shift exactly, so Ctrl+Shift selects a
								// single day.
								if(ModifierKeys==Keys.Shift)
								{
									if(SelectionStart>day.Date)
										SelectionStart=day.Date;
									else if(SelectionStart<day.Date)
										SelectionEnd=day.Date;
								}
								else
									SelectedCell=day;
								break;
							}
						}
						
					}
				}
			}
			else
			{
				// For buttons other than the left one, a right-click on a month's Bounds opens the
				// month popup, and a hit on a day cell selects as above.
				DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
				while(enumerator.MoveNextCell())
				{
					CalendarDayCollection painterUnit=enumerator.CurrentCell;
					if(e.Button==MouseButtons.Right && painterUnit.Bounds.Contains(e.X,e.Y))
					{
						DisplayPopupCalendar(painterUnit.Bounds.X,painterUnit.Bounds.Y);
						return;
					}
					else
					{
						CalendarDay day=painterUnit.HitTest(e.X,e.Y);
							
						if(day!=null)
						{
							if(ModifierKeys==Keys.Shift)
							{
								if(SelectionStart>day.Date)
									SelectionStart=day.Date;
								else if(SelectionStart<day.Date)
									SelectionEnd=day.Date;
							}
							else
								SelectedCell=day;
							break;
						}
					}
				}
			}
			base.OnMouseDown(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			// The repeat timer stops, the header under the pointer goes back to Hot, and the final
			// range is reported now that selecting is false.
			StopScrollTimer();
			SetHeaderState(e.X, e.Y, DrawState.Hot);
			selecting=false;
			RaiseDateSelected();
			base.OnMouseUp(e);
		}

		protected override void OnMouseLeave(System.EventArgs e)
		{
			// Clears hover highlighting from every header once the pointer leaves the control.
			DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
			while(enumerator.MoveNextCell())
			{
				CalendarDayCollection painterUnit=enumerator.CurrentCell;
				if(painterUnit.State==DrawState.Hot)
				{
					painterUnit.State=DrawState.Normal;
					Invalidate(painterUnit.Bounds);
				}
			}
			base.OnMouseLeave(e);
		}
		
		protected override void OnMouseMove(MouseEventArgs e)
		{
			DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
			while(enumerator.MoveNextCell())
			{
				CalendarDayCollection painterUnit=enumerator.CurrentCell;
				// Hot-tracks the month header under the pointer and repaints only the units whose
				// state changes.
				if(painterUnit.Bounds.Contains(e.X,e.Y))
				{
					painterUnit.State=DrawState.Hot;
					Invalidate(painterUnit.Bounds);
				}
				else
				{
					if(painterUnit.State==DrawState.Hot)
					{
						painterUnit.State=DrawState.Normal;
						Invalidate(painterUnit.Bounds);
					}
					
					// Dragging with the left button sets the offset to hovered day minus anchor;
					// for example, anchor day 10 and hover on day 13 give 3, before the
					// MaxSelectionCount clamp.
					if(e.Button==MouseButtons.Left)
					{
						CalendarDay day=painterUnit.HitTest(e.X,e.Y);
						
						if(day!=null && selectedCell!=null)
						{
							SelectedCellsCount=SelectedCellsTotal(day.Date,selectedCell.Date);
							break;
						}
					}
				}
			}
			base.OnMouseMove(e);
		}
		
		/// <summary>
		/// Processes keyboard navigation for the calendar control.
		/// </summary>
		/// <param name="keyData">One of the Keys values that represents the key to process. </param>
		protected override bool ProcessDialogKey(Keys keyData)
		{
			// Without an anchor, every key falls through to the default handling.
			if(selectedCell == null)
				return base.ProcessDialogKey(keyData);

			switch(keyData)
			{
				// Arrow keys to navigate around the calendar.
				case Keys.Right:
				// Ctrl+arrow behaves like the plain arrow and moves the anchor, collapsing any
				// range.
				case Keys.Right|Keys.Control:
					NavigateToDate(selectedCell.Date.AddDays(1));
					return true;
				case Keys.Right|Keys.Shift:
				{
					// Shift+Right keeps the old start fixed: the anchor moves one day with events
					// suppressed, then the offset becomes old start minus new anchor. Start day 10
					// with the anchor moved to day 11 gives -1, so the range is days 10 to 11.
					DateTime prevSelEnd=SelectionStart;
					selecting=true;
					NavigateToDate(selectedCell.Date.AddDays(1));
					selecting=false;
					SelectedCellsCount=SelectedCellsTotal(prevSelEnd,selectedCell.Date);
					return true;
				}

				case Keys.Down:
				case Keys.Down|Keys.Control:
					NavigateToDate(selectedCell.Date.AddDays(7));
					return true;
				case Keys.Down|Keys.Shift:
				{
					DateTime prevSelEnd=SelectionStart;
					selecting=true;
					NavigateToDate(selectedCell.Date.AddDays(7));
					selecting=false;
					SelectedCellsCount=SelectedCellsTotal(prevSelEnd,selectedCell.Date);
					return true;
				}

				case Keys.Left:
				case Keys.Left|Keys.Control:
					NavigateToDate(selectedCell.Date.AddDays(-1));
					return true;
				case Keys.Left|Keys.Shift:	
				{
					// Shift+Left keeps the old end fixed: end day 10 with the anchor moved to day
					// 9 gives offset +1, so the range is days 9 to 10.
					DateTime prevSelEnd=SelectionEnd;
					selecting=true;
					NavigateToDate(selectedCell.Date.AddDays(-1));
					selecting=false;
					SelectedCellsCount=SelectedCellsTotal(prevSelEnd,selectedCell.Date);
					return true;
				}

				case Keys.Up:
				case Keys.Up|Keys.Control:
					NavigateToDate(selectedCell.Date.AddDays(-7));
					return true;
				case Keys.Up|Keys.Shift:
				{
					DateTime prevSelEnd=SelectionEnd;
					selecting=true;
					NavigateToDate(selectedCell.Date.AddDays(-7));
					selecting=false;
					SelectedCellsCount=SelectedCellsTotal(prevSelEnd,selectedCell.Date);
					return true;
				}

				// Pg Dn/Up to increment months, Home/End to increment years.
				case Keys.PageDown:
					// The month number may go past 12 or below 1; CanDisplayMonths normalizes it
					// for its range check.
					ChangeMonth(months[0].Month+1);
					return true;

				case Keys.PageUp:
					ChangeMonth(months[0].Month-1);
					return true;

				case Keys.Home:
					// Home and End move one year back or forward and keep the first visible month.
					ChangeMonth(months[0].Year-1, months[0].Month);
					return true;

				case Keys.End:
					ChangeMonth(months[0].Year+1, months[0].Month);
					return true;

				// Insert to return to the current date.
				case Keys.Insert:
					// Insert shows today's month before selecting today, so the day is already on
					// screen.
					SetVisibleMonth(DateTime.Today.Year, DateTime.Today.Month);
					NavigateToDate(DateTime.Today);
					return true;
				
				case Keys.Enter:
				{
					// Enter with no typed digits is left to the default handling.
					if(typedYear==0) return false;
					
					int year=DateTime.Today.Year;
					// Short typed years complete the current year. If the current year were 1987,
					// typing 5 gives 1980 + 5 = 1985, typing 42 gives 1900 + 42 = 1942, and typing
					// 123 gives 1000 + 123 = 1123. Values from 1000 up to MinDate.Year - 1 also
					// take the last branch.
					if(typedYear<10)
					{
						year-=year%10;
						ChangeMonth(year+typedYear, months[0].Month);
					}
					else if(typedYear<100)
					{
						year-=year%100;
						ChangeMonth(year+typedYear, months[0].Month);
					}
					else if(typedYear<1000 || typedYear<MinDate.Year)
					{
						year-=year%1000;
						ChangeMonth(year+typedYear, months[0].Month);
					}
					else
						ChangeMonth(typedYear, months[0].Month);

					// The typed digits are consumed, so the next Enter without digits is not
					// handled here.
					typedYear=0;
					return true;
				}
			}
			return base.ProcessDialogKey(keyData);
		}
		
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			if(Char.IsNumber(e.KeyChar))
			{
				// Each digit shifts the value one decimal place. Once the result would exceed
				// MaxDate.Year it restarts: with a maximum year of 9998, typing 1, 9, 8, 7 gives
				// 1987, and a fifth digit starts over from that digit.
				typedYear*=10;
				if(typedYear > MaxDate.Year)
					typedYear = 0;
				typedYear+=Convert.ToInt32(e.KeyChar.ToString(CultureInfo.CurrentCulture),CultureInfo.CurrentCulture);
			}

			base.OnKeyPress(e);
		}
		
		protected override void OnResize(EventArgs e)
		{
			try
			{
				// Counts how many whole months fit: a width of 500 with a month width of 180 gives
				// 2 columns, and never fewer than 1.
				Size newDimensions = new Size(
					Math.Max(Size.Width / layout.MonthSize.Width, 1), 
					Math.Max(Size.Height / layout.MonthSize.Height, 1));
				// When the count is unchanged, the size is snapped back to an exact multiple of
				// the month size. Dimension sets Size, which re-enters OnResize; the second pass
				// finds the size already ideal and returns.
				if (Dimensions == newDimensions) {
				        UpdateDimensions();
				} else {
				        Dimensions = newDimensions;
				}
			}
			catch(Exception ex)
			{
				throw ex;
			}
			base.OnResize(e);
		}
		
		protected override void OnFontChanged(EventArgs e)
		{
			// Cell sizes depend on the font, so the layout is rebuilt and the control resized.
			layout=new CalendarLayout(this,new Point(borderLeft,borderTop),ShowWeekNumbers);
			UpdateDimensions();
			base.OnFontChanged(e);
		}

		public new Rectangle ClientRectangle
		{
			get
			{
				Rectangle r=base.ClientRectangle;
				// Shrinks the client area by the borders without going below zero: a 200 by 150
				// area with 2-pixel borders gives (2, 2, 196, 146). This member is declared with
				// new, so calls made through a Control reference get the base value instead.
				return new Rectangle(r.Left+borderLeft,r.Top+borderTop,Math.Max(0,r.Width-(borderLeft+borderRight)),Math.Max(0,r.Height-(borderTop+borderBottom)));
			}
		}
		#endregion
		
		#region NewOverrides
		#region Properties
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get
			{
				// With transparency on, BackColor always reports Transparent.
				if(UseTransparency)
				{
					return Color.Transparent;
				}
				if(styles!=null)
				{
					UiControlStyle style=styles.BackgroundStyle;
					//If control has style defined lets inherit from it
					if(style.HasStyle(DrawState.Normal) && style.Normal.BackColor!=Color.Empty)
					{
						return style.Normal.BackColor;
					}
					return base.BackColor;
				}		
				return base.BackColor;
			}
			set
			{
				// Empty resets to SystemColors.Window through a recursive set.
				if(value==Color.Empty)
				{
					BackColor=SystemColors.Window;
					return;
				}
				base.BackColor=value;
				UiControlStyle style=styles.BackgroundStyle;
				if(style.Normal.BackColor!=value)
				{
					// The color is also written into the Normal style, which painting reads.
					style.Normal.BackColor=value;
					Invalidate();
				}
				OnBackColorChanged(EventArgs.Empty);
			}
		}
		
		public override Image BackgroundImage
		{
			get
			{
				if(styles!=null)
				{
					UiControlStyle style=styles.BackgroundStyle;
					//If control has style defined lets inherit from it
					if(style.HasStyle(DrawState.Normal))
					{
						// When a Normal style exists, its image is returned, even if that image is
						// null.
						return style.Normal.BackOptions.Image;
					}
					return base.BackgroundImage;
				}		
				return base.BackgroundImage;
			}
			set
			{
				UiControlStyle style=styles.BackgroundStyle;
				// The image is stored only in the style; base.BackgroundImage is not changed.
				style.Normal.BackOptions.Image=value;
				Invalidate();
				OnBackgroundImageChanged(EventArgs.Empty);
			}
		}

		public override Font Font
		{
			get{return base.Font;}
			set
			{
				// Null resets to DefaultFont through a recursive set.
				if(value==null)
				{
					Font=DefaultFont;
					return;
				}
					
				if(Font!=value)
				{
					// Copies the new font into the style's font data unless the change came from
					// the style itself.
					if(!updatingFont)
					{
						updatingFont=true;
						ButtonPainter.UpdateFontData(styles.BackgroundStyle.Normal.FontData,value,Font);
						updatingFont=false;
					}
					
					base.Font=value;
					
					Invalidate();
				}
			}
		}
		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get
			{
				if(styles!=null)
				{
					UiControlStyle style=styles.BackgroundStyle;
					//If control has style defined lets inherit from it
					if(style.HasStyle(DrawState.Normal) && style.Normal.ForeColor!=Color.Empty)
					{
						return style.Normal.ForeColor;
					}
					return base.ForeColor;
				}		
				return base.ForeColor;
			}
			set
			{
				// Empty resets to SystemColors.WindowText, mirroring BackColor.
				if(value==Color.Empty)
				{
					ForeColor=SystemColors.WindowText;
					return;
				}
				base.ForeColor=value;
				UiControlStyle style=styles.BackgroundStyle;
				if(style.Normal.ForeColor!=value)
				{
					style.Normal.ForeColor=value;
					Invalidate();
				}
				OnForeColorChanged(EventArgs.Empty);
			}
		}

		[Bindable(false)]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override string Text
		{
			get{return base.Text;}
			set
			{
				base.Text=value;
			}
		}
		#endregion
		#region Methods
		protected override void OnFlatStyleChanged(EventArgs e)
		{
			// Border widths and the header painter depend on the flat style; CreateHeaderRenderer
			// also resizes and repaints.
			base.OnFlatStyleChanged(e);
			UpdateBorderWidths();
			CreateHeaderRenderer();
		}
		#endregion
		#endregion
		#region UiControlBase
		
		protected override UiControlStylesBase ControlUIStyles
		{
			// Gives the base class the calendar's style object.
			get{return styles;}
		}
	
		protected override void OnStyleManagerChanged(EventArgs e)
		{
			// The "Normal" date style must follow the background style that the new manager
			// provides.
			SyncNormalDateStyle();
			base.OnStyleManagerChanged(e);
		}
		#endregion
		#region IDisposable Members

		protected override void Dispose( bool disposing )
		{
			if(disposing)
			{
				// Detaches the handlers attached in InitializeCalendar, the Styles setter and
				// HandleStylesCreated.
				styles.StylesCreated-=new UiControlStyleEventHandler(this.HandleStylesCreated);
				styles.StyleChanged-=new UiControlStyleEventHandler(this.HandleStyleChanged);
				
				styles.HeaderStyle.Normal.Changed-=new UiStyleChangedEventHandler(BackgroundStyleChanged);
				styles.BackgroundStyle.Normal.Changed-=new UiStyleChangedEventHandler(BackgroundStyleChanged);
				
				// Only the collection this control created is disposed; a collection supplied by
				// the caller is left alone.
				if(ownsDateStyles && dateStyles!=null)
				{
					((DisposableObject)dateStyles).Dispose();
					dateStyles=null;
				}
	
			}

			base.Dispose( disposing );
		}

		#endregion
		#region Events
		/// <summary>
		/// Raised when the value of the Value property changes.
		/// </summary>
		[Category("Action")]
		[Description("Occurs when the Value property has changed.")]
		public event EventHandler ValueChanged
		{
			// Synchronized add and remove accessors lock on the instance while the delegate is
			// combined.
			[MethodImpl(MethodImplOptions.Synchronized)] 
			add
			{
				ValueChangedEvent+=value;
			}

			[MethodImpl(MethodImplOptions.Synchronized)] 
			remove
			{
				ValueChangedEvent-=value;
			}
		}

		/// <summary>
		/// Fires the ValueChanged event.
		/// </summary>
		protected virtual void OnValueChanged(EventArgs e)
		{
			// Raised only when at least one handler is attached.
			if(ValueChangedEvent!=null)
				ValueChangedEvent(this,e);
		}

		/// <summary>
		/// Raised when a date in the month calendar is selected.
		/// </summary>
		[Category("Action")]
		[Description("Occurs when a date in the month calendar is selected.")]
		public event DateRangeEventHandler DateSelected
		{
			[MethodImpl(MethodImplOptions.Synchronized)] 
			add
			{
				DateSelectedEvent+=value;
			}

			[MethodImpl(MethodImplOptions.Synchronized)] 
			remove
			{
				DateSelectedEvent-=value;
			}
		}

		/// <summary>
		/// Fires the DateSelected event.
		/// </summary>
		protected virtual void OnDateSelected(DateRangeEventArgs e)
		{
			if(DateSelectedEvent!=null)
				DateSelectedEvent(this,e);
		}
		#endregion
		#region Member Functions
		private void DrawMonths(Graphics g)
		{
			// A 1-based running index across months in row-major order picks the header shape.
			int calendarIndex=1;

			DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
			while(enumerator.MoveNextCell())
			{
				CalendarDayCollection painterUnit=enumerator.CurrentCell;
				HeaderPosition position=GetCalendarIndex(calendarIndex);
				
				// A disabled control draws every header as Disabled, whatever the unit's hover
				// state.
				DrawState drawState=Enabled?painterUnit.State:DrawState.Disabled;
				DataDynamics.Shared.UiStyle headerStyle=ButtonPainter.GetControlStyle(styles.HeaderStyle,drawState,this,false);
				
				headerRenderer.DrawHeader(g,painterUnit.Bounds,painterUnit.ToString(),headerStyle,position,drawState);
				
				ButtonPainter.DisposeStyle(headerStyle);
				
				calendarIndex++;
			}
		}
		
		private void DrawDays(Graphics g)
		{
			try
			{
				ICalendarRenderer cellRenderer;
				
				// Marks the cells covered by the offset as Selected before painting. Offset 3
				// marks anchor +1 to +3; offset -3 marks -3, -2 and -1. Days with no displayed
				// cell are skipped.
				for(int j=1;j<=Math.Abs(selectedCellsCount);j++)
				{
					CalendarDay day=months.FindCellForDate(
						selectedCell.Date.AddDays((selectedCellsCount>0)?j:selectedCellsCount+(j-1)));
					if(day!=null)
						day.Kind=ButtonPart.Selected;
				}

				// A disabled control uses the simpler painter.
				cellRenderer= Enabled? (ICalendarRenderer) new CalendarCellPainter(this): new SimpleCalendarPainter(this);
				
				DataDynamics.Shared.UiStyle weekdayCaptionStyle=DateStyles.WeekdayCaption.ResolvedStyle;
				
				// The weekday abbreviation length is the length of the caption's CustomFormat,
				// defaulting to 3 when it is null or empty. A format of "dd" gives two letters.
				int chars=(weekdayCaptionStyle.TextFormat.CustomFormat==null ? 3 : weekdayCaptionStyle.TextFormat.CustomFormat.Length);
				chars=(chars>0?chars:3);
				
				((DisposableObject)weekdayCaptionStyle).Dispose();
				DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
				while(enumerator.MoveNextCell())
				{
					CalendarDayCollection painterUnit=enumerator.CurrentCell;
					string[] dayNames=CultureInfo.CurrentCulture.DateTimeFormat.DayNames;
					for(int i=dayNames.GetLowerBound(0);i<=dayNames.GetUpperBound(0);i++)
					{
						// Rotates the culture's day names so that column 0 is firstDayOfWeek. With
						// Monday (1), column 6 gives (6 + 1) % 7 = 0, which is Sunday.
						int d=(i+(int)firstDayOfWeek)%7;
						string dayName=dayNames[d].ToLower(CultureInfo.CurrentCulture);
						// Names are not shortened when the current language is "zh".
						if(CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower(CultureInfo.CurrentCulture)!="zh" && dayName.Length>chars)
							dayName=dayName.Substring(0,chars);
						cellRenderer.DrawCalendarCell(g,painterUnit.WeekdayHeaderCells[i],dayName);
					}
					if(ShowWeekNumbers)
					{
						foreach(CalendarDay weekNumber in painterUnit.WeekNumberCells)
						{
							cellRenderer.DrawCalendarCell(g,weekNumber);
						}
					}

					CalendarDayCollection.DayCellEnumerator monthDayEnum=painterUnit.GetCellEnumerator();
					while(monthDayEnum.MoveToNextDay())
					{
						CalendarDay day=monthDayEnum.CurrentDay;
						cellRenderer.DrawCalendarCell(g,day);
					}
				}

				cellRenderer.Dispose();
				// After painting, cell kinds are reset and the anchor is marked again, so the
				// range marks are rebuilt on every paint.
				UpdateSelectedCellKinds();
			}
			catch(Exception e)
			{
				throw e;
			}
		}

		private HeaderPosition GetCalendarIndex(int calendarIndex)
		{
			// With 3 columns, index 1 is FirstInRow, 2 MiddleInRow, 3 LastInRow, and 4 or more
			// NotFirstInRow. With 1 column, index 1 is SingleCalendar and later ones
			// NotFirstInRow.
			if(calendarIndex==1)
				return (dimensions.Width==1)?HeaderPosition.SingleCalendar:HeaderPosition.FirstInRow;
			else if(calendarIndex==dimensions.Width) 
				return HeaderPosition.LastInRow;
			else
				return (calendarIndex < dimensions.Width ? HeaderPosition.MiddleInRow : HeaderPosition.NotFirstInRow);
		}
		
		private void DisplayPopupCalendar(int left, int top)
		{
			// A new ContextMenu is created on every call; its items are built when it pops up.
			ContextMenu=new ContextMenu();
			ContextMenu.Popup+=new System.EventHandler(this.DisplayPopupExecute);
			ContextMenuActive=true;
			// Shifts the menu up by half of 11 rows so the middle entry appears near the clicked
			// header.
			int targetHeight=SystemInformation.MenuHeight*11;
			ContextMenu.Show(this,new Point(left+32,top+16-targetHeight/2));
		}
		
		void DisplayPopupExecute(object sender, System.EventArgs e)
		{
			ContextMenu.MenuItems.Clear();

			// Items are cleared before this check, so an inactive popup shows an empty menu.
			if(ContextMenuActive==false)
				return;
			
			// Display current +5 and -5 months
			DateTime month=Value.AddMonths(-6);
			string[] monthNames = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.MonthNames;
			for(int k=1;k<=11;k++)
			{
				month=month.AddMonths(1);
				MenuItem monthItem=new MenuItem(month.Year.ToString(CultureInfo.CurrentCulture)+" - "+monthNames[month.Month-1],new System.EventHandler(this.DisplayPopupClicked));
				ContextMenu.MenuItems.Add(monthItem);
			}

			// Select current
			ContextMenu.MenuItems[5].PerformSelect();
        
		}

		void DisplayPopupClicked(object sender, System.EventArgs e)
		{
			if(sender is MenuItem)
			{
				MenuItem popupitem=(MenuItem)sender;
				// Item index k maps back to Value.AddMonths(-5 + k), the same order used to build
				// the menu.
				DateTime selectedDate=Value.AddMonths(-5+popupitem.Index);
				// Now we have year & month selected 
				ChangeMonth(selectedDate.Year,selectedDate.Month);
				ContextMenuActive=false;
			}
		}

		private void InitializeCalendarPainter()
		{
			// Keeps the current first month, or uses today's month when no grid exists yet.
			int year=(months==null) ? DateTime.Today.Year : months[0].Year;
			int month=(months==null) ? DateTime.Today.Month : months[0].Month;
			InitializeCalendarPainter(year,month);
		}

		private void InitializeCalendarPainter(int year, int month)
		{
			// A new collection replaces the old one, so all per-unit hover states start afresh.
			months=new DateCellCollection(firstDayOfWeek,layout);
					
			int xIndex=borderLeft;
			int yIndex=borderTop;
		
			for(int i=1;i<=dimensions.Height;i++)
			{
				for(int j=1;j<=dimensions.Width;j++)
				{
					// Each unit's top-left corner is the border offset plus whole month sizes:
					// with 180 by 160 months and 1-pixel borders, row 2 column 3 sits at (361,
					// 161).
					Point topLeft=new Point((j-1)*layout.MonthSize.Width+xIndex,(i-1)*layout.MonthSize.Height+yIndex);
					// Months are numbered consecutively and may pass 12; the flags mark only the
					// first and the last unit.
					months.AddMonthAt(year,month,topLeft,i==1 && j==1, i==dimensions.Height && j==dimensions.Width);
					month++;
				}
			}
		}
		
		private bool ChangeMonth(int month)
		{
			int y=(months[0].Year);
			return ChangeMonth(y,month);
		}

		private bool ChangeMonth(int year,int month)
		{
			// The date to keep selected after paging is read before the visible months change.
			DateTime currentDate=(selectedCell==null) ? DateTime.Today : selectedCell.Date;
			if(SetVisibleMonth(year,month))
			{
				// If the old date has a normal cell in the new window, it stays selected.
				// Otherwise its day is clamped to the first visible month: day 31 moved into a
				// 28-day month becomes day 28.
				if(!SetSelection(currentDate))
				{
					int leftmostYear=months[0].Year;
					int leftmostMonth=months[0].Month;
					int newDay=Math.Min(DateTime.DaysInMonth(leftmostYear,leftmostMonth),currentDate.Day);
					DateTime newDate=new DateTime(leftmostYear,leftmostMonth,newDay);
					SetSelection(newDate);
				}
				return true;
			}
			return false;
		}

		private bool SetVisibleMonth(int month)
		{
			int year=(months[0].Year);
			return SetVisibleMonth(year,month);
		}
		
		private bool SetVisibleMonth(int year, int month)
		{
			// A window entirely outside MinDate and MaxDate is refused, and the repeat timer stops
			// so that holding an arrow ends at the limit.
			if(!CanDisplayMonths(year,month))
			{
				StopScrollTimer();
				return false;
			}

			DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
			while(enumerator.MoveNextCell())
			{
				CalendarDayCollection painterUnit=enumerator.CurrentCell;
				// Units are renumbered in place, keeping their positions and bounds.
				painterUnit.Year=year;
				painterUnit.Month=month;
				month++;
			}
			Invalidate();

			return true;
		}
		
		private void NavigateToDate(DateTime day)
		{
			// Days outside MinDate and MaxDate are ignored.
			if(!IsInRange(day))
				return;
			if(SetSelection(day))
				return;
			
			// When the day is not visible, the window moves by one month toward it, then the day
			// is selected if it is now shown.
			int middleMonth=(months[0].Month);
			DateTime currentDate=new DateTime(
				months[0].Year,middleMonth,1);
			
			int newLeftMonth;
			if(day<currentDate)
			{
				newLeftMonth=middleMonth-1;
			}
			else
			{
				newLeftMonth=middleMonth+1;
			}
			SetVisibleMonth(newLeftMonth);
			SetSelection(day);
		}

		private bool SetSelection(DateTime day)
		{
			// Out-of-range days return true, so callers treat them as handled and do not page.
			if(!IsInRange(day))
				return true;

			DateCellCollection.DateCellEnumerator enumerator=months.GetCellEnumerator();
			while(enumerator.MoveNextCell())
			{
				CalendarDayCollection painterUnit=enumerator.CurrentCell;
				CalendarDayCollection.DayCellEnumerator monthDayEnum=painterUnit.GetCellEnumerator();
				while(monthDayEnum.MoveToNextDay())
				{
					CalendarDay calendarDay=monthDayEnum.CurrentDay;
					// Only Normal cells match; cells of adjacent months and a cell already marked
					// Selected are skipped.
					if(calendarDay.Date == day && calendarDay.Kind == ButtonPart.Normal)
					{
						SelectedCell=calendarDay;
						return true;
					}
				}
			}
			return false;
		}
		
		private bool IsInRange(DateTime day)
		{
			return (day>=minDate && day<=maxDate);
		}
		
		private bool CanDisplayMonths(int year, int month)
		{
			try
			{
				// Month numbers outside 1 to 12 are normalized into the year before DateTime is
				// built.
				CalendarCellPainter.NormalizeMonth(ref year,ref month);
				DateTime maxValueDate=new DateTime(
					year,month,
					DateTime.DaysInMonth(year,month));
				// maxValueDate is the last day of the first shown month and minValueDate the first
				// day of the last shown month. With January to March shown, the window is refused
				// only if MinDate is after January 31 or MaxDate is before March 1.
				month=month+months.Count-1;
				CalendarCellPainter.NormalizeMonth(ref year,ref month);

				DateTime minValueDate=new DateTime(
					year,month,1);

				if(MinDate > maxValueDate)
					return false;
				if(MaxDate < minValueDate)
					return false;
			
				return true;
			}
			catch(Exception ex)
			{
				throw ex;
			}
		}
		
		private void ClearSelection()
		{
			if(selectedCell!=null)
			{
				selectedCell.Kind=ButtonPart.Normal;
				// A single day repaints just its cell; a range repaints the whole control.
				if(selectedCellsCount==0)
					Invalidate(months[0].GetCellBounds(selectedCell));
				else
					Invalidate();
				selectedCell=null;
				selectedCellsCount=0;
			}
		}
		
		private void SetBorderWidths(int width)
		{
			borderBottom=width;
			borderLeft=width;
			borderTop=width;
			borderRight=width;
		}
		
		private void UpdateBorderWidths()
		{
			DataDynamics.Shared.UiStyle mainStyle=(Enabled ? styles.BackgroundStyle.ResolvedNormal:styles.BackgroundStyle.ResolvedDisabled);

			UiStyleInfo mainStyleInfo=new UiStyleInfo(mainStyle);
			
			// A style without a border gives zero widths. Standard uses 2 pixels, Office2003 uses
			// 1, and the other flat styles use the style's content offsets.
			if(mainStyle.Border.Style==DataDynamics.Shared.BorderStyle.None)
			{
				SetBorderWidths(0);
			}
			else
			{
				switch(GetEffectiveFlatStyle())
				{
					case DataDynamics.Shared.UiFlatStyle.Standard:
						SetBorderWidths(2);
						break;
					case DataDynamics.Shared.UiFlatStyle.Office2003:
						SetBorderWidths(1);
						break;
					default:
						borderBottom=mainStyleInfo.ContentOffsetBottom;
						borderLeft=mainStyleInfo.ContentOffsetLeft;
						borderTop=mainStyleInfo.ContentOffsetTop;
						borderRight=mainStyleInfo.ContentOffsetRight;
						break;
				}
			}
			((DisposableObject)mainStyle).Dispose();
		}

		private void UpdateDimensions()
		{
			Dimension(false);
		}
		
		private void Dimension(bool createCalendar)
		{
			int extraWidth = borderLeft+borderRight;
			int extraHeight = borderTop+borderBottom;
			// Ideal size is months times month size plus borders: 2 by 1 months of 180 by 160 with
			// 1-pixel borders give 362 by 162.
			Size idealSize = 
				new Size(
				layout.MonthSize.Width*dimensions.Width+extraWidth,
				layout.MonthSize.Height*dimensions.Height+extraHeight);

			// Does nothing when the size already fits, unless createCalendar forces a rebuild.
			if(Size==idealSize && !createCalendar)
				return;

			// Setting Size raises OnResize, which re-enters here and finds the size already ideal.
			Size = idealSize;
			InitializeCalendarPainter();
			Invalidate();
		}
		
		private void StartScrollTimer(int increment)
		{
			timerIncrement=increment;
			// A new timer is created for each press; StopScrollTimer detaches, stops and disposes
			// it on mouse up or at a date limit.
			clickTimer=new Timer();
			clickTimer.Tick+=new EventHandler(TimerClicked);
			timerFirstClick=true;
			clickTimer.Interval=200;
			clickTimer.Start();
		}
		
		private void StopScrollTimer()
		{
			if(clickTimer!=null)
			{
				clickTimer.Tick-=new EventHandler(TimerClicked);
				clickTimer.Stop();
				clickTimer.Dispose();
				clickTimer=null;
			}
		}
		
		private void TimerClicked(object timeObject, EventArgs e)
		{
			// The first tick is skipped, so repeating starts about two intervals after the press.
			if(timerFirstClick)
			{
				timerFirstClick=false;
				return;
			}
			// Each later tick pages by the same signed step as the initial click.
			ScrollMonths(timerIncrement);
		}
		
		private void SpecialDatesChanged(object sender, EventArgs e)
		{
			Invalidate();
		}

		private void BackgroundStyleChanged(object sender, UiStyleChangedEventArgs e)
		{
			// Without a Normal background style there is nothing to copy, so the control only
			// repaints.
			if(!styles.BackgroundStyle.HasStyle(DrawState.Normal))
			{
				Invalidate();
				return;
			}
			DataDynamics.Shared.UiStyle normalStyle=Styles.BackgroundStyle.Normal;
			Color color=normalStyle.BackColor;
			// Non-empty style colors are pushed into the control's properties when they differ.
			if(color!=Color.Empty && color!=BackColor)
			{
				BackColor=normalStyle.BackColor;
			}
			color=normalStyle.ForeColor;
			if(color!=Color.Empty && color!=ForeColor)
			{
				ForeColor=normalStyle.ForeColor;
			}
			if(((long)e.ChangedProperties & AlphaLevelProperty)!=0)
			{
				// Transparency is on whenever the alpha level is below 255.
				UseTransparency=normalStyle.BackOptions.AlphaLevel!=255;
			}
			if(((long)e.ChangedProperties & BorderProperties)!=0)
			{
				UpdateBorderWidths();
			}
			// Skipped while a font update is already running, to avoid a loop with the Font
			// setter.
			if(!updatingFont && ((long)e.ChangedProperties & FontProperties)!=0)
			{
				updatingFont=true;
				Font=ButtonPainter.CreateFontFromData(normalStyle.FontData,Font);
				updatingFont=false;
			}
			// Any style change may alter the borders or the font, so the layout is rebuilt and the
			// control resized.
			layout=new CalendarLayout(this,new Point(borderLeft,borderTop),ShowWeekNumbers);
			UpdateDimensions();
			Invalidate();
		}

		internal void SyncNormalDateStyle()
		{
			// Needs both collections and a "Normal" date style; otherwise nothing happens.
			if(styles==null || dateStyles==null || dateStyles["Normal"]==null)
				return;
			
			// The "Normal" date style inherits from the control's Normal background style.
			dateStyles["Normal"].BaseStyle=styles.BackgroundStyle.Normal;
			ClearNormalBackgroundImage();
			dateStyles.AttachToStyleManager(StyleManager);
		}
		
		private void HandleStyleChanged(object sender,UiControlStyleEventArgs e)
		{
			Invalidate();
		}
		
		private void HandleStylesCreated(object sender,UiControlStyleEventArgs e)
		{
			// Watches the Normal styles of the header and the background so that their changes
			// reach BackgroundStyleChanged.
			if(styles.HeaderStyle.HasStyle(DrawState.Normal))
			{
				styles.HeaderStyle.Normal.Changed+=new UiStyleChangedEventHandler(BackgroundStyleChanged);
			}
			if(styles.BackgroundStyle.HasStyle(DrawState.Normal))
			{
				styles.BackgroundStyle.Normal.Changed+=new UiStyleChangedEventHandler(BackgroundStyleChanged);
				// Transparency is on if either the background or the header is less than fully
				// opaque (alpha 255).
				UseTransparency=styles.BackgroundStyle.Normal.BackOptions.AlphaLevel!=255 || styles.HeaderStyle.Normal.BackOptions.AlphaLevel!=255;
			}
			SyncNormalDateStyle();
			Invalidate();
		}

		private void CreateHeaderRenderer()
		{
			switch(GetEffectiveFlatStyle())
			{
				case DataDynamics.Shared.UiFlatStyle.System:
	                   // The themed painter takes the window handle; reading Control.Handle
	                   // creates the handle if it does not exist yet.
	                   headerRenderer=new ThemedHeaderPainter(base.Handle);
	                   break;
	               case DataDynamics.Shared.UiFlatStyle.Standard:
	                   headerRenderer=new ClassicHeaderPainter();
	                   break;
	               case DataDynamics.Shared.UiFlatStyle.Flat:
	                   headerRenderer=new BorderedHeaderRenderer();
	                   break;
	               case DataDynamics.Shared.UiFlatStyle.Popup:
	                   headerRenderer=new FlatHeaderPainter();
	                   break;
	               case DataDynamics.Shared.UiFlatStyle.Office2003:
	                   headerRenderer=new RaisedHeaderPainter();
	                   break;
	               default:
	                   headerRenderer=new PlainHeaderRenderer();
	                   break;
	           }
			
			// Header painters can differ in the space they need, so the control is resized.
			UpdateDimensions();
			Invalidate();
		}

		private void UpdateSelectedCellKinds()
		{
			if(selectedCell==null)
				return;
			// Resets cell kinds, then marks the anchor as Selected again.
			months.UpdateCellKinds();
			selectedCell.Kind=ButtonPart.Selected;
		}

		/// <summary>
		/// Signed day distance dt1 minus dt2, walking whole years so leap years count. Example: dt1
		/// 2024-01-02 (day 2), dt2 2023-12-30 (day 364) gives 2-364+365 = 3. When dt1 is the later
		/// year, each step adds the length of the year below currentYear and moves down one year, so currentYear walks from
		/// dt1.Year toward dt2.Year.
		/// </summary>
		private int SelectedCellsTotal(DateTime dt1,DateTime dt2)
		{
			int timeValue= dt1.DayOfYear - dt2.DayOfYear;
			if (dt1.Year == dt2.Year)
				return timeValue;
			else
			{
				int currentYear;
				currentYear=dt1.Year;
				while(currentYear!=dt2.Year)
				{
					if(dt1.Year>dt2.Year)
					{
						// Going down, the length of the year below currentYear is added before
						// stepping down.
						timeValue+=System.DateTime.IsLeapYear(currentYear-1)? 366:365;
						currentYear--;
					}
					else
					{
						// When dt1 is the earlier year, the length of currentYear is subtracted
						// before stepping up: day 364 of a 365-day year against day 2 of the next
						// year gives 364 - 2 - 365 = -3.
						timeValue-=System.DateTime.IsLeapYear(currentYear)? 366:365;
						currentYear++;
					}
				}
				return timeValue;
			}
		}

		private void DateStylesChanged(object sender, UiStyleChangedEventArgs e)
		{
			Invalidate();
		}
		
		private void ClearNormalBackgroundImage()
		{
			//Clear style background image if custom background defined
			DataDynamics.Shared.UiStyle mainStyle=ButtonPainter.GetControlStyle(styles.BackgroundStyle,DrawState.Normal,this,false);
			if(mainStyle.BackOptions.Image!=null)
			{
				dateStyles["Normal"].BackOptions.Image=null;
			}
			if(mainStyle.BackOptions.AlphaLevel!=255)
			{
				UseTransparency=true;
			}
			((DisposableObject)mainStyle).Dispose();
		}
		
		private void RaiseValueChanged()
		{
			// ValueChanged always precedes DateSelected.
			OnValueChanged(EventArgs.Empty);
			RaiseDateSelected();
		}
		
		private void RaiseDateSelected()
		{
			// Reporting waits until the gesture ends.
			if(selecting)
				return;
			DateTime currentSelectionStart=SelectionStart;
			DateTime currentSelectionEnd=SelectionEnd;

			// The same start and end as the last report raise nothing.
			if(lastSelectionStart==currentSelectionStart && lastSelectionEnd==currentSelectionEnd)
				return;

			lastSelectionStart=currentSelectionStart;
			lastSelectionEnd=currentSelectionEnd;
			OnDateSelected(new DateRangeEventArgs(
				currentSelectionStart,currentSelectionEnd));
		}
		
		private bool ScrollMonths(int monthCount)
		{
			int numMonths = Math.Abs(monthCount);
			// Tries the same ChangeMonth target up to |monthCount| times and stops at the first
			// success. It returns true on success and false when every try fails; for example, a
			// step of 3 that succeeds at once leaves numMonths at 3.
			for(;numMonths>0 && !ChangeMonth(months[0].Month+monthCount);numMonths--);
			return (numMonths!=0);
		}
		#endregion
		#region Properties
		private Rectangle LeftButtonBounds
		{
			get
			{
				Size leftButtonSize=CalendarCellPainter.GetArrowSize(layout.HeaderHeight);
				// Each arrow button is at least 17 pixels wide, or the arrow height plus 8, and as
				// tall as the header.
				int width=Math.Max(17,leftButtonSize.Height+8);
				return new Rectangle(borderLeft,borderTop,width,layout.HeaderHeight);
			}
		}

		private Rectangle RightButtonBounds
		{
			get
			{
				Size rightButtonSize=CalendarCellPainter.GetArrowSize(layout.HeaderHeight);
				int width=Math.Max(17,rightButtonSize.Height+8);
				// The right button is placed against the right edge of the area inside the
				// borders.
				return new Rectangle(ClientRectangle.Right-width,borderTop,width,layout.HeaderHeight);
			}
		}

		private CalendarDay SelectedCell
		{
			get{return selectedCell;}
			set
			{
				if(!IsInRange(value.Date)) return;
				if(value==null)
				{
					ClearSelection();
					RaiseValueChanged();
				}
				else if(value.Kind==ButtonPart.Selected)
				{
					return;
				}
				else if(value.Kind==ButtonPart.PreviousMonth)
				{
					// A day of the previous month shown as filler pages back one month, then
					// selects that date among the normal cells.
					SetVisibleMonth(months[0].Month-1);
					SetSelection(value.Date);
				}
				else if(value.Kind==ButtonPart.NextMonth)
				{
					SetVisibleMonth(months[0].Month+1);
					SetSelection(value.Date);
				}
				else
				{
					ClearSelection();
					ClearSelection();

					// The old selection and offset are cleared before the new anchor is marked, so
					// the range starts as one day.
					selectedCell=value;
					selectedCell.Kind=ButtonPart.Selected;

					// ValueChanged is raised first, then DateSelected unless a mouse or key
					// gesture is still in progress.
					RaiseValueChanged();
					Invalidate(months[0].GetCellBounds(selectedCell));
				}
			}
		}

		private void SetHeaderState(int x, int y, DrawState drawState)
		{
			DateCellCollection.DateCellEnumerator enumerator=this.months.GetCellEnumerator();
			while (enumerator.MoveNextCell())
			{
				CalendarDayCollection monthUnit = enumerator.CurrentCell;
				if (monthUnit.Bounds.Contains(x, y))
				{
					// Only the unit under the point changes state and is repainted.
					monthUnit.State = drawState;
					this.Invalidate(monthUnit.Bounds);
				}
			}
		}
		
		internal CalendarLayout CalendarBounds
		{
			get
			{
				return layout;
			}
		}

		/// <summary>
		/// Total number of cells after arrow key is pressed for multiple day selection.
		/// For example, pressing the SHIFT+RIGHT ARROW five times results in a value of 4.
		/// </summary>
		private int SelectedCellsCount
		{
			get{return selectedCellsCount;}
			set
			{
				// The offset's absolute value is capped at MaxSelectionCount - 1: with 7, offsets
				// run from -6 to 6, which is at most 7 days.
				int displayableMonthDayCount=maxSelectionCount-1;
				if(Math.Abs(value)>displayableMonthDayCount)
				{
					value=value>0? displayableMonthDayCount:-displayableMonthDayCount;
				}
				if(selectedCellsCount!=value)
				{
					// Every cell between the old and new offsets is repainted; going from 2 to 5
					// repaints anchor +2 to +5.
					int minSelCount=Math.Min(selectedCellsCount,value);
					int maxSelCount=Math.Max(selectedCellsCount,value);
					DateTime selDay=selectedCell.Date;
					for(int i=minSelCount;i<=maxSelCount;i++)
					{
						CalendarDay invalidDate=months.FindCellForDate(selDay.AddDays(i));
						if(invalidDate!=null)
							Invalidate(months[0].GetCellBounds(invalidDate));
					}
					selectedCellsCount=value;
				}
				// Raised even when the offset is unchanged; RaiseDateSelected drops ranges that
				// have already been reported.
				RaiseDateSelected();
			}
		}
		
		/// <summary>
		/// Sets the date-time value assigned to the control.
		/// </summary>
		[Description("Gets or sets the date-time value assigned to the control.")]
		[Category("Data")]
		[Bindable(true)]
		internal DateTime Value
		{
			// Reads the anchor date, so an anchor must exist.
			get{return selectedCell.Date;}
			set
			{
				if(selectedCell.Date==value) return;
				if(!IsInRange(value)) return;
				
				// Rebuilds the grid with value's month first, so NavigateToDate finds the day
				// visible and selects it.
				InitializeCalendarPainter(value.Year,value.Month);
				
				NavigateToDate(value);
				Invalidate();
			}
		}
		#endregion
	}
}
