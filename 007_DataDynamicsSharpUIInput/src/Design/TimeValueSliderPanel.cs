/*
 * Edits the time of day of a DateTime through three stacked sliders for hour, minute and second,
 * under a label that shows the result as a long time string. Setting Time pushes its parts into
 * the sliders. Any slider change rebuilds the stored time from all three sliders, refreshes the
 * label and raises ValueChanged.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;

namespace DataDynamics.SharpUI.Input.Design
{
	/// <summary>
	/// Panel with hour, minute and second sliders used to edit a time value.
	/// </summary>
	internal partial class TimeValueSliderPanel : UserControl
	{
		private UiLabel m_timeLabel = new UiLabel();
		private UiSlider m_hourSlider = new UiSlider();
		private UiSlider m_minuteSlider = new UiSlider();
		private UiSlider m_secondSlider = new UiSlider();
		/// <summary>
		/// Starts as the current moment, so until Time is set, the date part and milliseconds kept
		/// by slider_ValueChanged come from here.
		/// </summary>
		private DateTime m_time = DateTime.Now;

		public TimeValueSliderPanel()
		{
			// Read before any child is sized, so it is the default client width; OnResize later
			// gives every child the real width.
			int width = ClientSize.Width;
			SuspendLayout();
			Height = 135;

			m_timeLabel.Size = new Size(width - 6, 16);
			m_timeLabel.Location = new Point(0, 0);
			m_timeLabel.Styles.BackgroundStyle.Normal.TextFormat.TextAlignment = DataDynamics.Shared.Alignment.MiddleCenter;
			m_timeLabel.Styles.BackgroundStyle.Normal.MarginLeft.Width = 5;

			m_hourSlider.Size = new Size(width, 35);
			// Rows stack without gaps: label 0 to 16, hour 16 to 51, minute 51 to 86 and second 86
			// to 121, which leaves 14 pixels of the 135-pixel height free.
			m_hourSlider.Location = new Point(0, 16);
			// Maxima of 23 and 59 match the hour, minute and second ranges that the DateTime
			// constructor in slider_ValueChanged accepts.
			m_hourSlider.Maximum = 23;
			m_hourSlider.ValueChanged += new EventHandler(slider_ValueChanged);
			m_hourSlider.Styles.BackgroundStyle.Normal.Border.Style = DataDynamics.Shared.BorderStyle.None;

			m_minuteSlider.Size = new Size(width, 35);
			m_minuteSlider.Location = new Point(0, 51);
			m_minuteSlider.Styles.BackgroundStyle.Normal.Border.Style = DataDynamics.Shared.BorderStyle.None;
			m_minuteSlider.Maximum = 59;
			m_minuteSlider.ValueChanged += new EventHandler(slider_ValueChanged);

			m_secondSlider.Size = new Size(width, 35);
			m_secondSlider.Location = new Point(0, 86);
			m_secondSlider.Styles.BackgroundStyle.Normal.Border.Style = DataDynamics.Shared.BorderStyle.None;
			m_secondSlider.Maximum = 59;
			m_secondSlider.ValueChanged += new EventHandler(slider_ValueChanged);

			m_timeLabel.Text = m_time.ToLongTimeString();

			Controls.AddRange(new Control[] { m_timeLabel, m_hourSlider, m_minuteSlider, m_secondSlider });
			ResumeLayout(false);
		}

		/// <summary>
		/// Gets or sets the edited time.
		/// </summary>
		public DateTime Time
		{
			get
			{
				return m_time;
			}
			set
			{
				// m_time is stored before the sliders move, so any ValueChanged they raise
				// rebuilds from the new date part.
				m_time = value;
				m_hourSlider.Value = value.Hour;
				m_minuteSlider.Value = value.Minute;
				m_secondSlider.Value = value.Second;
			}
		}

		/// <summary>
		/// A moved slider sets its part of the time; the label shows the new time.
		/// </summary>
		private void slider_ValueChanged(object sender, EventArgs e)
		{
			// Keeps year, month, day and milliseconds and takes the rest from the sliders;
			// 14:05:30.250 with the hour slider moved to 9 becomes 09:05:30.250 on the same day.
			m_time = new DateTime(m_time.Year, m_time.Month, m_time.Day,
				m_hourSlider.Value, m_minuteSlider.Value, m_secondSlider.Value, m_time.Millisecond);
			m_timeLabel.Text = m_time.ToLongTimeString();
			OnValueChanged(EventArgs.Empty);
		}

		protected virtual void OnValueChanged(EventArgs e)
		{
			if (ValueChanged != null)
				ValueChanged(this, e);
		}

		public event EventHandler ValueChanged;

		protected override void OnResize(EventArgs e)
		{
			foreach (Control control in Controls)
			{
				// Every child gets the full client width, including the label that the constructor
				// made 6 pixels narrower.
				control.Width = ClientSize.Width;
			}
			base.OnResize(e);
		}
	}
}
