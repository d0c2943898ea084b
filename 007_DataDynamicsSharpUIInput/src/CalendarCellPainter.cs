/*
 * Chooses the brush, font and frame style for each day cell of a UiCalendar and draws it. The
 * constructor takes brushes and fonts from the shared GDI cache for the fixed DateStyles entries.
 * It also scans DateStyles for styles named after weekdays or months. GetAppearance ranks a cell
 * by its kind, then special dates, then today, then the normal style with month and weekday
 * overrides. Special-date entries are built on first use and kept in cellStyleEntries. Dispose
 * returns cached objects and frees those the class made itself, and static helpers draw header
 * captions and arrows.
 */
using System;
using System.Drawing;
using System.Collections;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Draws calendar cells using the date styles of a <see cref="UiCalendar"/>.
	/// </summary>
	class CalendarCellPainter : ICalendarRenderer
	{
		#region private
		/// <summary>
		/// These brushes and font references come from the GDI cache in Init and go back in
		/// Dispose; when one is null, the matching property falls back to a system brush or the
		/// control font.
		/// </summary>
		private SolidBrush normalBrush = null;
		private SolidBrush focusedBrush = null;
		private SolidBrush trailingBrush = null;
		private SolidBrush specialBrush = null;
		private SolidBrush todayBrush = null;
		private SolidBrush weekdayCaptionBrush = null;
		private SolidBrush weekNumberBrush = null;
		private FontRef normalFontRef = null;
		private FontRef focusedFontRef = null;
		private FontRef trailingFontRef = null;
		private FontRef specialFontRef = null;
		/// <summary>
		/// Built lazily by SpecialFont when there is no Special font; this instance owns it, so
		/// Dispose disposes it instead of returning it to the cache.
		/// </summary>
		private Font boldSpecialFont = null;
		private FontRef todayFontRef = null;
		private FontRef weekdayCaptionFontRef = null;
		private FontRef weekNumberFontRef = null;
		private UiCalendar calendarControl = null;
		private GDIObjectCache objectCache = null;
		/// <summary>
		/// One format serves every cell: no wrapping, and the constructor then centres it both ways
		/// and turns trimming off.
		/// </summary>
		private StringFormat format= new StringFormat(StringFormatFlags.NoWrap);
		private CalendarLayout calendarBounds;
		/// <summary>
		/// Holds Weekday, Month and SpecialDate entries; the constructor adds Weekday and Month
		/// entries, and SetRenderingIndex adds SpecialDate entries on demand.
		/// </summary>
		private ArrayList cellStyleEntries = new ArrayList();

		/// <summary>
		/// Each field takes the cache entry for the DateStyles entry it is named after.
		/// </summary>
		private void Init()
		{
			this.normalBrush = objectCache.GetSolidBrush(calendarControl.DateStyles.Normal.ResolvedStyle.ForeColor);
			this.focusedBrush = objectCache.GetSolidBrush(calendarControl.DateStyles.Focused.ResolvedStyle.ForeColor);
			this.specialBrush = objectCache.GetSolidBrush(calendarControl.DateStyles.Special.ResolvedStyle.ForeColor);
			this.trailingBrush = objectCache.GetSolidBrush(calendarControl.DateStyles.Trailing.ResolvedStyle.ForeColor);
			this.todayBrush = objectCache.GetSolidBrush(calendarControl.DateStyles.Today.ResolvedStyle.ForeColor);
			this.weekNumberBrush = objectCache.GetSolidBrush(calendarControl.DateStyles.WeekNumber.ResolvedStyle.ForeColor);
			this.weekdayCaptionBrush = objectCache.GetSolidBrush(calendarControl.DateStyles.WeekdayCaption.ResolvedStyle.ForeColor);

			try
			{
				// Missing font data is filled from NormalFont, which is the control font here
				// because normalFontRef is still null at this point.
				this.normalFontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(calendarControl.DateStyles.Normal.ResolvedStyle.FontData, NormalFont));
				// normalFontRef is set by now, so this font and the ones after it take missing
				// data from the Normal style's font, not from the control font.
				this.specialFontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(calendarControl.DateStyles.Special.ResolvedStyle.FontData, NormalFont));
				this.focusedFontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(calendarControl.DateStyles.Focused.ResolvedStyle.FontData, NormalFont));
				this.trailingFontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(calendarControl.DateStyles.Trailing.ResolvedStyle.FontData, NormalFont));
				this.todayFontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(calendarControl.DateStyles.Today.ResolvedStyle.FontData, NormalFont));
				this.weekNumberFontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(calendarControl.DateStyles.WeekNumber.ResolvedStyle.FontData, NormalFont));
				this.weekdayCaptionFontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(calendarControl.DateStyles.WeekdayCaption.ResolvedStyle.FontData, NormalFont));
			}
			catch( Exception ex )
			{
				throw ex;
			}
		}

		#endregion
		
		#region ICalendarRenderer Members

		public CalendarCellPainter(UiCalendar calendar)
		{
			this.calendarBounds = calendar.CalendarBounds;
			this.calendarControl= calendar;
			this.objectCache= ButtonPainter.DefaultGdiCache;

			// Init reads calendarControl and objectCache, so it has to run after both are
			// assigned.
			Init();

			this.format.Alignment = StringAlignment.Center;
			this.format.LineAlignment = StringAlignment.Center;
			this.format.Trimming = StringTrimming.None;
	
			#region evaluating special stylenames, if any
			// A style named after a weekday, in English or in the current culture's day names,
			// becomes a Weekday entry with index 0 (Sunday) to 6 (Saturday), matching DayOfWeek.
			// Otherwise a month name gives a Month entry with index 1 to 12. For example,
			// "Saturday" becomes Weekday entry 6, "March" becomes Month entry 3, and any other
			// name adds nothing.
			foreach( UiStyle style in calendar.DateStyles )
			{
				int intIndex = WeekdayStringToNumber(style.Name);

				if( intIndex > -1 )
				{
					CellStyleEntry specialStyle = new CellStyleEntry(CellStyleEntry.CellStyleKind.Weekday, intIndex, style);

					UiStyle uistyle= style.ResolvedStyle;

					specialStyle.fontRef = this.objectCache.GetFont(ButtonPainter.FillFontDataDefaults(uistyle.FontData, NormalFont));
					// Only the font is taken from the resolved style, which is disposed at once;
					// the entry keeps the unresolved style and the brush that the CellStyleEntry
					// constructor made.
					uistyle.Dispose();

					cellStyleEntries.Add(specialStyle);
				}
				else
				{
					intIndex = MonthStringToNumber(style.Name);
					
					// Month numbers start at 1, so any match is above zero and -1 means no month.
					if( intIndex > 0 )
					{
						CellStyleEntry specialStyle = new CellStyleEntry(CellStyleEntry.CellStyleKind.Month, intIndex, style);

						UiStyle uistyle= style.ResolvedStyle;																		

						specialStyle.fontRef = this.objectCache.GetFont(ButtonPainter.FillFontDataDefaults(uistyle.FontData, NormalFont));
						uistyle.Dispose();

						cellStyleEntries.Add(specialStyle);
					}
				}
			}
			#endregion
		}


		/// <summary>
		/// This method frees all resources used by the instance.
		/// </summary>
		void ICalendarRenderer.Dispose()
		{
			try
			{
				// Brushes and fonts from Init go back to the cache, while the brushes that
				// CellStyleEntry made with new SolidBrush are disposed directly.
				if (this.normalBrush != null) this.objectCache.ReleaseSolidBrush(this.normalBrush);
				if (this.focusedBrush != null) this.objectCache.ReleaseSolidBrush(this.focusedBrush);
				if (this.trailingBrush != null) this.objectCache.ReleaseSolidBrush(this.trailingBrush);
				if (this.specialBrush != null) this.objectCache.ReleaseSolidBrush(this.specialBrush);
				if (this.todayBrush != null) this.objectCache.ReleaseSolidBrush(this.todayBrush);
				if (this.weekNumberBrush != null) this.objectCache.ReleaseSolidBrush(this.weekNumberBrush);
				if (this.weekdayCaptionBrush != null) this.objectCache.ReleaseSolidBrush(this.weekdayCaptionBrush);
				if (this.boldSpecialFont != null) this.boldSpecialFont.Dispose();

				this.objectCache.ReleaseFont(this.normalFontRef);
				this.objectCache.ReleaseFont(this.specialFontRef);
				this.objectCache.ReleaseFont(this.focusedFontRef);
				this.objectCache.ReleaseFont(this.trailingFontRef);
				this.objectCache.ReleaseFont(this.todayFontRef);
				this.objectCache.ReleaseFont(this.weekNumberFontRef);
				this.objectCache.ReleaseFont(this.weekdayCaptionFontRef);

				foreach( CellStyleEntry specialStyle in cellStyleEntries )
				{
					if( specialStyle.brush != null ) specialStyle.brush.Dispose();
					this.objectCache.ReleaseFont(specialStyle.fontRef);
				}
			}
			catch( Exception ex )
			{
				throw ex;
			}
		}

		void ICalendarRenderer.DrawCalendarCell(Graphics g, CalendarDay cc, string text)
		{
			
			try
			{
				CellDrawInfo dca= GetAppearance(cc);

				// The cell is placed at the day's Left and Top and sized by the layout's single
				// day size.
				Rectangle rc = new Rectangle(cc.Left, cc.Top, calendarBounds.day.Width, calendarBounds.day.Height);

				ButtonPainter.DrawFrameWithDefaultCache(g, rc, dca.style);

				g.DrawString(text, dca.font, dca.brush, rc, format);

				// The style from GetAppearance is disposed after drawing; the brush and font are
				// not, because they belong to the cache or to this instance.
				dca.style.Dispose();

			}
			catch( Exception ex )
			{
				throw ex;
			}
		}

		void ICalendarRenderer.DrawCalendarCell(Graphics g, CalendarDay cc)
		{
			try
			{
				CellDrawInfo dca= GetAppearance(cc);

				Rectangle rc = new Rectangle(cc.Left, cc.Top, calendarBounds.day.Width, calendarBounds.day.Height);

				ButtonPainter.DrawFrameWithDefaultCache(g, rc, dca.style);

				// When no text is given, the cell shows the day's own string form.
				g.DrawString(cc.ToString(), dca.font, dca.brush, rc, format);

				dca.style.Dispose();
				
			}
			catch( Exception ex )
			{
				throw ex;
			}
		}

		#endregion
		#region Get styles for a cell
		/// <summary>
		/// Returns the cached entry for this special date index or builds one and adds it to cellStyleEntries.
		/// </summary>
		private CellStyleEntry SetRenderingIndex(UiSpecialDate sp, int index)
		{
			// Entries are keyed by the special date's 1-based position in SpecialDates, so a date
			// seen before reuses its entry instead of building another brush and font.
			foreach( CellStyleEntry specialStyle in cellStyleEntries )
			{
				if( specialStyle.kind == CellStyleEntry.CellStyleKind.SpecialDate && specialStyle.index == index)
					return specialStyle;
			}
			
			CellStyleEntry entry = new CellStyleEntry(CellStyleEntry.CellStyleKind.SpecialDate, index);

			try
			{
				// A special date with a style name gets that style's font, plus its own brush when
				// the resolved ForeColor is set; one without a name uses the "Special" style with
				// the shared special brush and font.
				if( sp.StyleName.Length > 0 )
				{
					UiStyle resolved = this.calendarControl.DateStyles[sp.StyleName].ResolvedStyle;
					entry.style = this.calendarControl.DateStyles[sp.StyleName];
					entry.fontRef = objectCache.GetFont(ButtonPainter.FillFontDataDefaults(resolved.FontData, NormalFont));
					if( resolved.ForeColor != Color.Empty )
						entry.brush = new SolidBrush(resolved.ForeColor);
					resolved.Dispose();
				}
				else
				{
					entry.style= this.calendarControl.DateStyles["Special"];
				}
			}
			catch( NullReferenceException )
			{
				// If resolving the named style throws NullReferenceException, the entry falls back
				// to the "Normal" style.
				entry.style= this.calendarControl.DateStyles["Normal"];
			}
			cellStyleEntries.Add(entry);
			return entry;
		}

		/// <summary>
		/// Gets / Creates a CellDrawInfo for a CalendarDay
		/// </summary>
		private CellDrawInfo GetAppearance(CalendarDay cell)
		{
			CellDrawInfo dca= new CellDrawInfo();

			#region special cells
			// Caption, week-number, trailing and focused cells take their fixed style and return
			// at once, so no special-date, today, month or weekday rule applies to them.
			switch(cell.Kind)
			{
				case ButtonPart.DayCaption:
				{
					dca.brush= this.WeekdayCaptionBrush;
					dca.font= this.WeekdayCaptionFont;
					dca.style= this.calendarControl.DateStyles["WeekdayCaption"].ResolvedStyle;
					return dca;
				}
				case ButtonPart.WeekCaption:
				{
					dca.brush= this.WeekNumberBrush;
					dca.font= this.WeekNumberFont;
					dca.style= this.calendarControl.DateStyles["WeekNumber"].ResolvedStyle;
					return dca;			
				}
				case ButtonPart.PreviousMonth:
				case ButtonPart.NextMonth:
				{
					dca.brush= this.TrailingBrush;
					dca.font= this.TrailingFont;
					dca.style= this.calendarControl.DateStyles["Trailing"].ResolvedStyle;
					return dca;
				}
				case ButtonPart.InFocus:
				{
					dca.brush= this.focusedBrush;
					dca.font= this.FocusedFont;
					dca.style= this.calendarControl.DateStyles["Focused"].ResolvedStyle;
					return dca;
				}
				default:
				{
					int index= 0;

					#region SpecialDates

					if(this.calendarControl.SpecialDates!= null)
					{					
						// index counts from 1 in SpecialDates order and is the key
						// SetRenderingIndex caches by; the first special date that matches wins.
						index= 0;
						foreach(UiSpecialDate sp in this.calendarControl.SpecialDates)
						{
							index++;
							switch(sp.SpecialDateFrequency)
							{
								// Annually compares day and month only, so 15 March 1990 marks 15
								// March of every year. Monthly compares the day only. Every other
								// frequency needs the whole DateTime to be equal.
								case SpecialDateFrequency.Annually:
									if(sp.Value.Day== cell.Date.Day && sp.Value.Month== cell.Date.Month)
									{
										CellStyleEntry ssu= SetRenderingIndex(sp, index);

										// If the entry has no brush or font of its own, the shared
										// Special brush and font are used.
										dca.brush= (ssu.brush== null)? this.SpecialBrush: ssu.brush;
										dca.font= (ssu.fontRef== null)? this.SpecialFont: ssu.fontRef.Font;
										dca.style= ssu.style.ResolvedStyle;
										return dca;
									}
									break;

								case SpecialDateFrequency.Monthly:
									if(sp.Value.Day== cell.Date.Day)
									{
										CellStyleEntry ssu= SetRenderingIndex(sp, index);

										dca.brush= (ssu.brush== null)? this.SpecialBrush: ssu.brush;
										dca.font= (ssu.fontRef== null)? this.SpecialFont: ssu.fontRef.Font;
										dca.style= ssu.style.ResolvedStyle;
										return dca;
									}
									break;

								default:
									if(sp.Value== cell.Date)
									{
										CellStyleEntry ssu= SetRenderingIndex(sp, index);

										dca.brush= (ssu.brush== null)? this.SpecialBrush: ssu.brush;
										dca.font= (ssu.fontRef== null)? this.SpecialFont: ssu.fontRef.Font;
										dca.style= ssu.style.ResolvedStyle;
										return dca;
									}
									break;
							}
						}
					}

					#endregion

					// Today is tested after special dates, so a special date that falls on today
					// keeps its special look.
					if(cell.Date.Day== DateTime.Today.Day)
					{
						if(cell.Date.Month== DateTime.Today.Month)
						{
							if(cell.Date.Year== DateTime.Today.Year)
							{
								dca.brush= this.TodayBrush;
								dca.font= this.TodayFont;

								if(dca.style!= null)
									dca.style.Dispose();

								dca.style= this.calendarControl.DateStyles["Today"].ResolvedStyle;
								return dca;
							}
						}
					}

					dca.style= this.calendarControl.DateStyles["Normal"].ResolvedStyle;
					dca.brush= this.NormalBrush;
					dca.font= this.NormalFont;

					// Month is applied before weekday, so when both match, the weekday entry
					// replaces the month entry: a Monday in June, with styles named "June" and
					// "Monday", draws in the Monday style.
					CheckIndex(cell.Date.Month, CellStyleEntry.CellStyleKind.Month, dca);
					CheckIndex((int)cell.Date.DayOfWeek, CellStyleEntry.CellStyleKind.Weekday, dca);

					return dca;
				}
			}
			#endregion
		}

		/// <summary>
		/// Puts the style, brush and font of the first entry with this kind and index into dca,
		/// disposing the style dca held. An entry without its own brush or font falls back to the
		/// Normal ones. Returns whether an entry was found.
		/// </summary>
		private bool CheckIndex(int index, CellStyleEntry.CellStyleKind sst, CellDrawInfo dca)
		{
			foreach( CellStyleEntry specialStyle in cellStyleEntries )
			{					
				if( specialStyle.kind == sst && specialStyle.index == index)
				{
					if(dca.style!= null)
						dca.style.Dispose();

					dca.style= specialStyle.style.ResolvedStyle;

					dca.brush= (specialStyle.brush== null)? this.NormalBrush: specialStyle.brush;
					dca.font= (specialStyle.fontRef== null)? this.NormalFont: specialStyle.fontRef.Font;

					return true;
				}
			}
			
			return false;
		}
		#endregion
		#region String to Number (-1 if wrong)
		private int MonthStringToNumber(string s)
		{
			// English names are matched case-insensitively first, then the current culture's month
			// names, so "march" and the local name for March both give 3.
			string[] months= new string[] {"january", "february", "march", "april", "may", "june", "july", "august", "september", "october", "november", "december"};

			short sIndex;
			for(sIndex = 0; sIndex <= months.GetUpperBound(0); sIndex++)
				if(s.ToLower(System.Globalization.CultureInfo.InvariantCulture)== months[sIndex])
					return sIndex+1;

			string[] monthnames= System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.MonthNames;

			for(int index= monthnames.GetLowerBound(0); index < monthnames.GetUpperBound(0); index++)
				if(s.ToLower(System.Globalization.CultureInfo.CurrentCulture)== monthnames[index].ToLower(System.Globalization.CultureInfo.CurrentCulture))
					return index+1;
			
			return -1;
		}

		private int WeekdayStringToNumber(string s)
		{
			// Indexes follow DayOfWeek, starting at 0 for Sunday, as the culture's DayNames do, so
			// either list yields the value GetAppearance compares with.
			string[] days= new string[] {"sunday", "monday", "tuesday", "wednesday", "thursday", "friday", "saturday"};

			short sIndex;
			for(sIndex = 0; sIndex <= days.GetUpperBound(0); sIndex++)
				if(s.ToLower(System.Globalization.CultureInfo.InvariantCulture)== days[sIndex])
					return (int)sIndex;

			string[] daynames= System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames;

			for(int index = daynames.GetLowerBound(0); index <= daynames.GetUpperBound(0); index++)
				if(s.ToLower(System.Globalization.CultureInfo.CurrentCulture)== daynames[index].ToLower(System.Globalization.CultureInfo.CurrentCulture))
					return index;
			
			return -1;
		}
		#endregion
		#region Brushes and fonts (with system fallbacks)
		/// <summary>
		/// Each brush property returns the cached brush when Init got one, and otherwise a system
		/// brush: ControlDark for TrailingBrush, WindowText for the others.
		/// </summary>
		private Brush NormalBrush
		{
			get
			{
				if( this.normalBrush == null )
					return SystemBrushes.WindowText;
				return this.normalBrush;
			}
		}

		private Brush SpecialBrush
		{
			get
			{
				if( this.specialBrush == null )
					return SystemBrushes.WindowText;
				return this.specialBrush;
			}
		}

		private Brush TrailingBrush
		{
			get
			{
				if( this.trailingBrush == null )
					return SystemBrushes.ControlDark;
				return this.trailingBrush;
			}
		}

		private Brush TodayBrush
		{
			get
			{
				if( this.todayBrush == null )
					return SystemBrushes.WindowText;
				return this.todayBrush;
			}
		}

		private Brush WeekNumberBrush
		{
			get
			{
				if( this.weekNumberBrush == null )
					return SystemBrushes.WindowText;
				return this.weekNumberBrush;
			}
		}

		private Brush WeekdayCaptionBrush
		{
			get
			{
				if( this.weekdayCaptionBrush == null )
					return SystemBrushes.WindowText;
				return this.weekdayCaptionBrush;
			}
		}

		/// <summary>
		/// Font properties fall back to the calendar control's font when no cached font exists.
		/// </summary>
		private Font NormalFont
		{
			get
			{
				if( this.normalFontRef == null )
					return this.calendarControl.Font;
				return this.normalFontRef.Font;
			}
		}

		private Font FocusedFont
		{
			get
			{
				if( this.focusedFontRef == null )
					return this.calendarControl.Font;
				return this.focusedFontRef.Font;
			}
		}

		private Font TrailingFont
		{
			get
			{
				if( this.trailingFontRef == null )
					return this.calendarControl.Font;
				return this.trailingFontRef.Font;
			}
		}

		/// <summary>
		/// With no Special font, the fallback is a bold copy of NormalFont at its point size, built
		/// once and reused until Dispose.
		/// </summary>
		private Font SpecialFont
		{
			get
			{
				if( this.specialFontRef == null )
				{
					if( this.boldSpecialFont == null )
						this.boldSpecialFont = new Font(NormalFont.FontFamily, NormalFont.SizeInPoints, FontStyle.Bold);
					return this.boldSpecialFont;
				}
				return this.specialFontRef.Font;
			}
		}

		private Font TodayFont
		{
			get
			{
				if( this.todayFontRef == null )
					return this.calendarControl.Font;
				return this.todayFontRef.Font;
			}
		}

		private Font WeekNumberFont
		{
			get
			{
				if( this.weekNumberFontRef == null )
					return this.calendarControl.Font;
				return this.weekNumberFontRef.Font;
			}
		}

		private Font WeekdayCaptionFont
		{
			get
			{
				if( this.weekdayCaptionFontRef == null )
					return this.calendarControl.Font;
				return this.weekdayCaptionFontRef.Font;
			}
		}
		#endregion
		#region Internal methods
		/// <summary>
		/// Draws the caption text of the calendar header.
		/// </summary>
		internal static void DrawCaption(Graphics g, Rectangle rc, string caption, UiStyle style, GDIObjectCache cashe)
		{			
			// Takes a font and brush from the cache for this call only and returns both after
			// drawing; a null font reference falls back to Control.DefaultFont, which also fills
			// missing font data.
			try
			{
				StringFormat format= new StringFormat(StringFormatFlags.NoWrap);
				format.Alignment = StringAlignment.Center;
				format.LineAlignment = StringAlignment.Center;
				FontRef fr = cashe.GetFont(ButtonPainter.FillFontDataDefaults(style.FontData, System.Windows.Forms.Control.DefaultFont));
				Font font= (fr== null) ? System.Windows.Forms.Control.DefaultFont: fr.Font;
				SolidBrush fore = cashe.GetSolidBrush(style.ForeColor);
				g.DrawString(caption, font, fore, rc, format);
				cashe.ReleaseFont(fr);
				cashe.ReleaseSolidBrush(fore);
			}
			catch( Exception ex )
			{
				throw ex;
			}
		}

		/// <summary>
		/// Draws the calendar arrows
		/// </summary>
		internal static void DrawHeaderArrows(Graphics g, Rectangle rc, HeaderPosition position, Color color)
		{
			Size arrowSize = GetArrowSize(rc.Height);

			// Each arrow sits in a strip at the header's edge that is at least 17 pixels wide; a
			// 40-pixel header gives an 18 by 10 arrow and a strip of max(17, 10 + 8) = 18.
			int width = Math.Max(17, arrowSize.Height + 8);

			// An arrow is drawn only when its side flag and Visible are both set in position.
			if ((position & HeaderPosition.Left) != 0 && (position & HeaderPosition.Visible) != 0)
			{
				ButtonPainter.DrawArrowGlyph(g, new Rectangle(rc.Left, rc.Top, width, rc.Height), arrowSize.Width, arrowSize.Height, ArrowGlyph.Left, color);
			}

			if ((position & HeaderPosition.Right) != 0 && (position & HeaderPosition.Visible) != 0)
			{
				ButtonPainter.DrawArrowGlyph(g, new Rectangle(rc.Right - width, rc.Top, width, rc.Height), arrowSize.Width, arrowSize.Height, ArrowGlyph.Right, color);
			}
		}

		/// <summary>
		/// Brings month into 1 to 12 and carries whole years into year; C# division truncates
		/// toward zero, so the loop fixes months of 0 or below. For example, 2000/15 gives 2001/3;
		/// 2000/12 gives 2001/0 and then 2000/12; 2000/-1 stays 2000/-1 and then becomes 1999/11.
		/// </summary>
		internal static void NormalizeMonth(ref int year, ref int month)
		{
			//15 / 12 == 1
			year = year + month / 12; 
			month = month % 12;
			while (month <= 0)
			{
				//-1 + 12 == 11
				month = month + 12; 
				//1903 - 1 == 1902
				year = year - 1;
			}
		}

		/// <summary>
		/// Half the height, cut down to a multiple of 9, is the arrow width, and five ninths of
		/// that is its height. A height of 40 gives 20, then 18, so 18 by 10. Any height under 18
		/// gives 0 by 0.
		/// </summary>
		internal static Size GetArrowSize(int height)
		{
			int width = height / 2;
			width -= width % 9;
			int heigth = ( width / 9 ) * 5;
			return new Size(width, heigth);
		}
		#endregion
		#region CellDrawInfo
		/// <summary>
		/// Result of GetAppearance for one cell: the brush and font are borrowed, and the caller
		/// owns the style and disposes it.
		/// </summary>
		private class CellDrawInfo
		{
			public Brush brush= null;
			public Font font= null;
			public UiStyle style= null;
		}
		#endregion
		#region CellStyleEntry
		/// <summary>
		/// Overrides for a named weekday, named month or special date; a null brush or fontRef
		/// tells the reader of the entry to use its default.
		/// </summary>
		private class CellStyleEntry
		{
			public CellStyleKind kind = CellStyleKind.None;

			public Brush brush = null;
			public FontRef fontRef = null;
			public UiStyle style = null;
			public int index = 0;

			public CellStyleEntry(CellStyleKind specialStyleType, int index)
			{
				this.kind= specialStyleType;
				this.index= index;
			}

			public CellStyleEntry(CellStyleKind specialStyleType, int index, UiStyle style)
			{
				this.kind= specialStyleType;
				this.index= index;
				this.style = style;
				// The brush is made only for a style with a ForeColor, and this entry owns it;
				// Dispose disposes it directly rather than releasing it to the cache.
				if(style.ForeColor != Color.Empty)
					this.brush = new SolidBrush(style.ForeColor);
			}

			public enum CellStyleKind
			{
				None = 0,
				Month = 1,
				Weekday = 2,
				SpecialDate = 3,
			}
		}
		#endregion
	}
}
