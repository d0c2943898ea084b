#region using directives

using System;
using System.Collections;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Windows.Forms;

#endregion

namespace DataDynamics.SharpUI.Input
{
	internal class TimeMaskEdit : UiMaskEdit
	{
		#region Enums

		enum TimeGroupType
		{
			Hour,
			Minute,
			Second,
			MeridiemGroup
		}


		enum Meridiem
		{
			None,
			AM,
			PM
		}



		#endregion


		#region Internal Classes

		//**********************************************************************
		/// <summary>
		/// time group for padding purposes
		/// </summary>
		private class TimeGroup
		{
			public TimeGroup(TimeGroupType timeGroupType)
			{
				tgtType = timeGroupType;
				// The AM/PM group also gets 0 to 59; it only ever holds 1 for AM or 2 for PM.
				if (timeGroupType == TimeGroupType.Hour)
					m_nUpperBound = 23;
				else
					m_nUpperBound = 59;

			}
			public int Minimum
			{
				get
				{
					return m_nLowerBound;
				}
				set
				{
					m_nLowerBound = value;
				}
			}

			public int Maximum
			{
				get
				{
					return m_nUpperBound;
				}
				set
				{
					m_nUpperBound = value;
				}
			}

			public int Offset
			{
				get
				{
					return m_nOffset;
				}
				set
				{
					m_nOffset = value;
				}
			}
	
			public TimeGroupType GroupType
			{
				get
				{
					return tgtType;
				}
				set
				{
					tgtType = value;
				}
			}
	
			public int Value
			{
				get
				{
					return m_nValue;
				}
				// An out-of-range value is not stored; the old value stays and ValidateError is
				// raised instead.
				set
				{
					int nNewValue = value;
					if (InBounds(nNewValue))
					{
						m_nValue = nNewValue;
					}
					else
					{
						OnError();
					}
				}
			}

			private bool InBounds(int groupValue)
			{
				if (groupValue>=m_nLowerBound && groupValue <= m_nUpperBound)
					return true;
				return false;
			}
			public override string ToString()
			{
				if (tgtType == TimeGroupType.MeridiemGroup)
				{
					if (m_nValue == 1)
						return DateTimeFormatInfo.CurrentInfo.AMDesignator;
					else
						return DateTimeFormatInfo.CurrentInfo.PMDesignator;
				}
				else
					return m_nValue.ToString("00", CultureInfo.CurrentCulture);
			}
			public event EventHandler ValidateError;
			private void OnError()
			{
				if (ValidateError != null)
					ValidateError(this,EventArgs.Empty);
			}
			private int m_nLowerBound=0;
			private int m_nUpperBound=-1;
			private TimeGroupType tgtType;
			private int m_nOffset=0;
			private int m_nValue=0;
		}

		private class TimeGroupList
		{

			public TimeGroupList()
			{
				separator = DateTimeFormatInfo.CurrentInfo.TimeSeparator;
			}

			//The member holds the list of time groups as defined by hh,mm,ss,tt characters
			//in timeFormat string.
			public int AddGroup(TimeGroupType tgt)
			{
				//Check for dup
				for (int i=0; i<m_timeGroups.Count; i++)
				{
					if (this[i].GroupType == tgt)
					{
						//Do not add any more of the same type.
						return -1;
					}
				}
				int nIndex = m_timeGroups.Add(new TimeGroup(tgt));
				// Only numeric groups report range errors; the AM/PM value is always set from code
				// as 1 or 2.
				if (tgt != TimeGroupType.MeridiemGroup)
				{
					//When we put in a new group always subscribe to ValidateError event
					//If a field throws this event it means that the group was out of bounds.
					TimeGroup tgLast = this[Count-1];
					tgLast.ValidateError += new EventHandler(OnTimeGroupValidateError);
				}
				return nIndex;
			}

			public int Count
			{
				get
				{
					return m_timeGroups.Count;
				}
			}

			public int CurrentIndex
			{
				get
				{
					return m_nFocusedGroupIndex;
				}
				set
				{
					m_nFocusedGroupIndex = value;
					// Moving past the last group wraps back to the first, which lets the decimal
					// key cycle through the groups.
					if (m_nFocusedGroupIndex>=Count)
						m_nFocusedGroupIndex = 0;

				}
			}

			public static string AmDesignator
			{
				get
				{
					return DateTimeFormatInfo.CurrentInfo.AMDesignator;
				}
			}

			public static string PmDesignator
			{
				get
				{
					return DateTimeFormatInfo.CurrentInfo.PMDesignator;
				}
			}
	
			public TimeGroup this[int index]
			{
				get
				{
					if (index < 0 || index >= m_timeGroups.Count)
						throw new IndexOutOfRangeException();
					return (TimeGroup)m_timeGroups[index];
				}
				set
				{
					m_timeGroups[index] = value;
				}
			}

			public TimeGroup CurrentGroup
			{
				get
				{
					return this[CurrentIndex];
				}
			}

			public Meridiem Meridiem
			{
				get
				{
					for (int i = 0; i < m_timeGroups.Count; i++)
					{
						if (this[i].GroupType == TimeGroupType.MeridiemGroup)
						{
							// Reading this property has a side effect: it sets the AM/PM group to
							// 1 for hours 0 to 11 and to 2 otherwise, so the stored marker always
							// follows the hour.
							if (Hours >= 0 && Hours < 12)
							{
								this[i].Value = 1;
								return Meridiem.AM;
							}
							this[i].Value = 2;
							return Meridiem.PM;
						}
					}
					return Meridiem.None;
				}
			}

			public int Hours
			{
				get
				{
					for (int i = 0; i < m_timeGroups.Count; i++)
					{
						if (this[i].GroupType == TimeGroupType.Hour)
							return this[i].Value;
					}
					return 0;
				}
				set
				{
					TimeGroup tg = FindGroup(TimeGroupType.Hour);
					if (tg != null)
					{
						// Hours wrap without carrying, e.g. 24 becomes 0 and -1 becomes 23; there
						// is no day group to absorb it.
						if (value < tg.Minimum)
						{
							tg.Value = tg.Maximum;
							return;
						}
						if (value > tg.Maximum)
						{
							tg.Value = tg.Minimum;
							return;
						}
						tg.Value = value;
					}
				}
			}
	
			public int Minutes
			{
				get
				{
					for (int i = 0; i < m_timeGroups.Count; i++)
					{
						if (this[i].GroupType == TimeGroupType.Minute)
							return this[i].Value;
					}
					return 0;
				}
				set
				{
					TimeGroup tg = FindGroup(TimeGroupType.Minute);
					if (tg != null)
					{
						// Minutes roll into the hour, e.g. 60 becomes 0 with one hour added, and
						// -1 becomes 59 with one hour taken off.
						if (value < tg.Minimum)
						{
							tg.Value = tg.Maximum;
							Hours = Hours - 1;
							return;
						}
						if (value > tg.Maximum)
						{
							tg.Value = tg.Minimum;
							Hours = Hours + 1;
							return;
						}
						tg.Value = value;
					}
				}
			}
			public int Seconds
			{
				get
				{
					for (int i = 0; i < m_timeGroups.Count; i++)
					{
						if (this[i].GroupType == TimeGroupType.Second)
							return this[i].Value;
					}
					return 0;
				}

				set
				{
					TimeGroup tg = FindGroup(TimeGroupType.Second);
					if (tg != null)
					{
						// Seconds roll into the minute the same way, which can in turn roll the
						// hour.
						if (value < tg.Minimum)
						{
							tg.Value = tg.Maximum;
							Minutes = Minutes - 1;
							return;
						}
						if (value > tg.Maximum)
						{
							tg.Value = tg.Minimum;
							Minutes = Minutes + 1;
							return;
						}
						tg.Value = value;
					}
				}
			}

			public bool Parse(string time)
			{
				string t = time.Trim();
				for (int i = 0; i < m_timeGroups.Count; i ++ )
				{

					TimeGroup tg = (TimeGroup)m_timeGroups[i];
					if (tg.GroupType == TimeGroupType.MeridiemGroup)
					{
						// PM is tested before AM, so if one designator is a prefix of the other,
						// AM wins.
						if (t.Length >= PmDesignator.Length)
						{
							string strMarker = t.Substring(0,PmDesignator.Length);
							if (strMarker == PmDesignator)
							{
								tg.Value = 2;
							}
						}
						if (t.Length >= AmDesignator.Length)
						{
							string strMarker = t.Substring(0,AmDesignator.Length);
							if (strMarker == AmDesignator)
							{
								tg.Value = 1;
							}
						}
					}
					else
					{
						string strVal = "";
						int count = 0;
						// Takes the first run of digits, skipping any leading non-digits; count
						// includes those skipped characters, so "  07:30" consumes " 07" for the
						// hour and leaves ":30". An empty run reads as 0.
						foreach (char c in t)
						{
							if (char.IsNumber(c))
								strVal += c.ToString(CultureInfo.InvariantCulture);
							else if (strVal.Length > 0)
								break;
							count ++;
						}
						t = t.Substring(count).Trim();
						// With an AM/PM group the hour is typed in 12-hour form; the designator
						// held in that group shifts it to 24-hour form below.
						if (FindGroup(TimeGroupType.MeridiemGroup) != null)
						{
							if (tg.GroupType == TimeGroupType.Hour)
							{
								//Load it in 12 Hour mode to gen validation.
								tg.Minimum = 1;
								tg.Maximum = 12;
								tg.Value = Convert.ToInt32((strVal.Length == 0)?"0":strVal, CultureInfo.InvariantCulture);
								tg.Minimum = 0;
								// The hour is checked against 1 to 12 while the text is in 12-hour
								// form, so typed 0 or 13 are rejected and the old hour kept; the 0
								// to 23 range is then restored so the PM shift below can store 13
								// to 23.
								tg.Maximum = 23;
								//set to the appropriate 24 hour mode later.
							}
							else
								tg.Value = Convert.ToInt32((strVal.Length == 0)?"0":strVal, CultureInfo.InvariantCulture);
						}
						else
						{
							tg.Value = Convert.ToInt32((strVal.Length == 0)?"0":strVal, CultureInfo.InvariantCulture);
						}
					}

				}
				//In the afternoon we should add 12 to the value.
				TimeGroup tgMarker = FindGroup(TimeGroupType.MeridiemGroup);
				if (tgMarker != null)
				{
					if (tgMarker.Value == 2 && Hours < 12)
						Hours = Hours + 12;
					else if (tgMarker.Value != 2 && Hours == 12)
						Hours = 0;
				}
				return true;
			}


			public int SelectGroupAt(int position)
			{
				//returns previously focused group
				int nLastFocusedGroup = CurrentIndex;
				int nSeparatorCount = this.separator.Length;
				int nTotalSeparatorCount = 0;
				for (int i = 0; i < Count; i++)
				{
					// Each group is taken to cover its own width plus one separator, so for
					// "hh:mm:ss" positions 0 to 2 select hours and 3 to 5 minutes. A position past
					// every group leaves the current group unchanged.
					nTotalSeparatorCount += GetGroupLength(i) + nSeparatorCount;
					if (position < nTotalSeparatorCount)
					{
						CurrentIndex = i;
						break;
					}
				}
				return nLastFocusedGroup;
			}

			public int GetGroupLength(int index)
			{
				if (this[index].GroupType == TimeGroupType.MeridiemGroup)
				{
					if (Meridiem == Meridiem.AM)
					{
						return AmDesignator.Length;
					}
					if (Meridiem == Meridiem.PM)
					{
						return PmDesignator.Length;
					}
					return 0;
				}
				return 2;
			}
	
			public int GetGroupStart(int index)
			{
				int nPos = 0;

				for (int i = 0; i < index; i ++)
				{
					nPos += GetGroupLength(i);
					// The branch depends on the target group, not on group i: for the AM/PM group
					// every earlier group counts one extra character for the space, so in
					// "hh:mm:ss tt" it starts at 9.
					if (this[index].GroupType != TimeGroupType.MeridiemGroup)
						nPos += separator.Length;
					else
						nPos ++; //For AMPM +1 for the space.
				}
				return nPos;
			}

			public override string ToString()
			{
				string timeData = "";
				for (int i = 0; i < m_timeGroups.Count; i ++)
				{
					if (this[i].GroupType == TimeGroupType.Hour)
					{
						if (Meridiem != Meridiem.None)
						{
							// In 12-hour display 0 shows as 12 and 13 to 23 drop by 12; the
							// designator is not written here because it is a literal in the mask.
							int nVal = (this[i].Value == 0)?12:this[i].Value;
							nVal = (nVal<13)?nVal:nVal-12;
							timeData += nVal.ToString("00", CultureInfo.CurrentCulture);
						}
						else
							timeData += this[i].ToString();
					}
					else if (this[i].GroupType != TimeGroupType.MeridiemGroup)
					{
						timeData += this[i].ToString();
					}
				}
				return timeData;
			}
			public event EventHandler ValidateError;
			private void OnTimeGroupValidateError(object sender, EventArgs e)
			{
				if (ValidateError != null)
					ValidateError(this,EventArgs.Empty);
			}
			private TimeGroup FindGroup(TimeGroupType tgt)
			{
				for (int i = 0; i < m_timeGroups.Count; i ++)
				{
					if (this[i].GroupType == tgt)
					{	
						return this[i];
					}
				}
				return null;
			}

			public string separator=":";
			ArrayList m_timeGroups = new ArrayList();
			private int m_nFocusedGroupIndex=0;
		}
		#endregion


		#region Constants
		const int	MAX_TIME_LENGTH				= 256; //arbitrary
		#endregion
		
		#region Private Data Members

		//Meat of the MaskedTime Edit. Here all time formats/values are kept.
		private TimeGroupList m_TimeData = new TimeGroupList();
		//Indicates whether the default format is the locale's long time pattern
		//(with seconds) rather than the short one
		private bool	m_bShowSeconds = true;
		
		//Time format to be passed to the control
		private string	m_strFormat	= string.Empty;
		
		//internal flag 
		private bool	m_bSetInternally = false; 

		//Used internally to format
		private char	formatTimeSeparator=':';
		#endregion

		public TimeMaskEdit()
		{
			InitEditControl();
		}
		
		public TimeMaskEdit(DateTime timeValue)
		{
			InitEditControl();
			Time = timeValue;
		}
		private void InitEditControl()
		{
			formatTimeSeparator = DateTimeFormatInfo.CurrentInfo.TimeSeparator.ToCharArray()[0];
			PromptChar = '0';
			PaddingChar = '0';
			ShowPrompt = MaskEditShowPrompt.ShowPromptAlways;
			PromptAllowsInput = true;
			ShowSeconds = true;
		}
		public void IncrementCurrent()
		{
			switch (m_TimeData.CurrentGroup.GroupType)
			{
				case TimeGroupType.Hour:
					// Incrementing goes through DateTime, so carries are done by its arithmetic
					// and the result is written back through Time; decrementing uses the group
					// setters and their own carries.
					Time = Time.AddHours(1);
					break;
				case TimeGroupType.Minute:
					Time = Time.AddMinutes(1);
					break;
				case TimeGroupType.Second:
					Time = Time.AddSeconds(1);
					break;
				case TimeGroupType.MeridiemGroup:
					ToggleTimeMarker();
					break;
				default:
					break;
			}
		}

		public void DecrementCurrent()
		{
			switch (m_TimeData.CurrentGroup.GroupType)
			{
				case TimeGroupType.Hour:
					m_TimeData.Hours = m_TimeData.Hours - 1;
					break;
				case TimeGroupType.Minute:
					m_TimeData.Minutes = m_TimeData.Minutes - 1;
					break;
				case TimeGroupType.Second:
					m_TimeData.Seconds = m_TimeData.Seconds - 1;
					break;
				case TimeGroupType.MeridiemGroup:
					ToggleTimeMarker();
					// ToggleTimeMarker refreshes the text itself, so this returns before a second
					// refresh.
					return;
				default:
					break;
			}
			UpdateFormattedText();


		}

		//****************************************************************
		//Public Properties
		//****************************************************************

		//**********************************************************************
		/// <summary>
		///  Specifies whether the default clock format is the locale's long
		///  time pattern (with seconds) or its short time pattern. Used only
		///  when CustomFormat is empty. (Default=true)
		/// </summary>
		public bool ShowSeconds
		{
			get
			{
				return m_bShowSeconds;
			}
			set
			{
				m_bShowSeconds = value;
				SetFormat();
			}
		}
		//**********************************************************************
		/// <summary>
		/// Specifies the format to be used by the clock. When empty, the format
		/// is read from the locale. To develop a proper format string use hh to
		/// define hours, mm for minutes, ss for seconds and tt to display AM/PM.
		/// </summary>
		public string CustomFormat
		{
			get
			{
				return m_strFormat;
			}
			set
			{
				if (m_strFormat == value)
					return;
				 m_strFormat = value;
				SetFormat();
			}
		}

		public DateTime Time
		{
			get
			{
				// The date part is always today; only the time fields come from the control.
				DateTime dateValue = new DateTime(	DateTime.Today.Year,
					DateTime.Today.Month,
					DateTime.Today.Day,
					m_TimeData.Hours,
					m_TimeData.Minutes,
					m_TimeData.Seconds);
				
				return dateValue;
			}
			set
			{
				DateTime dateValue = value;
				m_TimeData.Hours = dateValue.Hour;
				m_TimeData.Minutes = dateValue.Minute;
				m_TimeData.Seconds = dateValue.Second;
				UpdateFormattedText();
			}
		}
		#region Override Methods

		protected override void OnGotFocus(EventArgs e)
		{
			// Do not reselect text from this method since it will wipe out the
			// edit changes.
			base.OnGotFocus(e);
		}

		protected override void OnTextChanged(EventArgs e)
		{
			// Text set by UpdateFormattedText is not parsed back, so a refresh cannot feed its own
			// output into the groups.
			if (!m_bSetInternally)
				m_TimeData.Parse(((Control)this).Text);
			base.OnTextChanged (e);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			//.NET framework bug. Because the mask is composed of '0's the decimal seperator
			//("." will not be accepted. And cause the first character to be deleted with anything
			//is typed next. We need to check for the decimal and see if we have anything selected
			//if so we skip it if not we correct.
			if (e.KeyCode == Keys.Decimal)
			{
				// Decimal jumps to the next group, and skips one more if that group renders empty,
				// such as an AM/PM group with no designator.
				m_TimeData.CurrentIndex = m_TimeData.CurrentIndex + 1;
				if (m_TimeData.CurrentGroup.ToString().Length == 0)
					m_TimeData.CurrentIndex = m_TimeData.CurrentIndex + 1;
				
				SelectionStart = m_TimeData.GetGroupStart(m_TimeData.CurrentIndex);
				SelectionLength = m_TimeData.GetGroupLength(m_TimeData.CurrentIndex);
				OnUpdateTimeGroups();
			}
			base.OnKeyDown(e);
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			OnUpdateTimeGroups();
			base.OnKeyUp (e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			OnUpdateTimeGroups();
			base.OnMouseUp (e);
		}

		#endregion

		//****************************************************************
		//Private Methods
		//****************************************************************

		private bool SetFormat()
		{
			string format = GetFormat();
			// A new list replaces the old one, so the old values are dropped and the error handler
			// has to be attached again.
			m_TimeData = new TimeGroupList();
			m_TimeData.ValidateError += new EventHandler(OnTimeGroupsError);
			// Separators are replaced by '$' first so that separator characters are never read as
			// group letters.
			format = format.Replace(m_TimeData.separator,"$");
			foreach(char c in format)
			{
				switch (c)
				{
					case 'h':
						//Start of a new time group hours
						m_TimeData.AddGroup(TimeGroupType.Hour);
						break;
					case 'm':
						//Start of a new time group minutes
						m_TimeData.AddGroup(TimeGroupType.Minute);
						break;
					case 's':
						//Start of a new time group seconds
						m_TimeData.AddGroup(TimeGroupType.Second);
						break;
					case 't':
						//Start of a new time group AMPM
						m_TimeData.AddGroup(TimeGroupType.MeridiemGroup);
						break;
					default:
						break;
				}
			}
			UpdateStructures();
			return true;
		}

		private void UpdateStructures()
		{
			//Update Mask
			string format = GetFormat();
			string formattedText = "";
			char lastChar=' ';
			format = format.Replace(m_TimeData.separator,"$");
			foreach(char c in format)
			{
				// Separators are escaped so the mask shows them literally.
				if (c=='$')
					formattedText += "\\" + m_TimeData.separator;
				else if (lastChar != c)
				{
					switch (c)
					{
						case 'h':
						case 'm':
						case 's':
							// Each numeric group is always two digits, matching the "00" text and
							// GetGroupLength.
							formattedText += "##";
							break;
						case 't':
							// The current designator is put in the mask as literal text, so the
							// mask has to be rebuilt whenever AM and PM change.
							if (m_TimeData.Meridiem == Meridiem.AM)
							{
								if (TimeGroupList.AmDesignator.Length>0)
									formattedText += "\\" + TimeGroupList.AmDesignator;
							}
							else if (m_TimeData.Meridiem == Meridiem.PM)
							{
								//Only insert the designator if one is defined.
								if (TimeGroupList.PmDesignator.Length > 0)
									formattedText += "\\" + TimeGroupList.PmDesignator;
							}
							break;
						default:
							// Other characters in the format, such as the space before tt, pass
							// into the mask unchanged.
							formattedText += c.ToString(CultureInfo.CurrentCulture);
							break;
					}

				}
				lastChar = c;
			}
			Mask = formattedText.Trim();
		}

		private string GetFormat()
		{
			if (m_strFormat.Length > 0)
				return m_strFormat;
			if (!m_bShowSeconds)
				return CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern.ToLower(CultureInfo.CurrentCulture);
			return CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern.ToLower(CultureInfo.CurrentCulture);
		}

		private void OnUpdateTimeGroups()
		{
			int nLastGroupIndex = m_TimeData.SelectGroupAt(SelectionStart);
			if (nLastGroupIndex != m_TimeData.CurrentIndex)
				OnFocusedTimeGroupChanged(nLastGroupIndex);
		}
		private void OnFocusedTimeGroupChanged(int oldPosition)
		{
		}
		private void OnTimeGroupsError(object sender, EventArgs e)
		{
			// The text is redrawn from the values still held, which puts back the last valid
			// entry.
			UpdateFormattedText();
			if (SelectionStart > 0)
				SelectionStart = 0;
		}
		private void UpdateFormattedText()
		{
			string strCurrentValue = m_TimeData.ToString();
			m_bSetInternally=true;
			// With AM/PM shown the designator lives in the mask, so the mask is rebuilt before the
			// text is set.
			if (m_TimeData.Meridiem != Meridiem.None)
			{
				UpdateStructures();
			}
			ClippedText = strCurrentValue;
			m_bSetInternally=false;
		}

		private void ToggleTimeMarker()
		{
			switch (m_TimeData.Meridiem)
			{
				case Meridiem.AM:
					// Switching marker moves the time by 12 hours, keeping the same digits on the
					// clock face.
					m_TimeData.Hours += 12;
					break;
				case Meridiem.PM:
					if (m_TimeData.Hours == 0)
						m_TimeData.Hours = 12;
					else
						m_TimeData.Hours -= 12;
					break;
				default:
					return;
			}
			UpdateFormattedText();
		}
	}
}
