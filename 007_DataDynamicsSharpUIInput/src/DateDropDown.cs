using System;
using System.Drawing;
using System.Windows.Forms;
//
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Drop-down window that shows a calendar for picking a date.
	/// </summary>
	class DateDropDown : DropDownWindowBase
	{
		#region fields and properties
		#region event delegates
		/// <summary>
		/// The <b>CloseWindow</b> event.
		/// </summary>
		public event EventHandler CloseWindow = null;
		/// <summary>
		/// The <b>Changed</b> event.
		/// </summary>
		public event EventHandler Changed = null;
		#endregion
		#region local fields
		private UiCalendar calendarControl = null;
		#endregion
		#region public members
		/// <summary>
		/// The <b>Calendar</b> control.
		/// </summary>
		public UiCalendar Calendar
		{
			get { return calendarControl; }
		}
		#endregion
		#endregion

		#region CTOR
		/// <summary>
		/// ctor
		/// </summary>
		public DateDropDown(UiComboBase hostControl)
			: base(hostControl)
		{
			InitializeComponent();
		}
		#endregion
		#region InitializeComponent
		/// <summary>
		/// ctor helper
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// frmDateDropDown
			// 
			this.FormBorderStyle = FormBorderStyle.None;

			this.Name = "frmDateDropDown";

			this.calendarControl= new UiCalendar(false);
			this.calendarControl.MaxSelectionCount = 1;
			//
			// calendarControl
			//
			this.calendarControl.MouseDown += new System.Windows.Forms.MouseEventHandler(this.calendarControl_MouseDown);
			this.calendarControl.MouseUp += new System.Windows.Forms.MouseEventHandler(this.calendarControl_MouseUp);
			this.calendarControl.MouseMove += new System.Windows.Forms.MouseEventHandler(this.calendarControl_MouseMove);
			this.calendarControl.MouseLeave += new System.EventHandler(this.calendarControl_MouseLeave);
			this.calendarControl.ValueChanged += new System.EventHandler(this.calendarControl_ValueChanged);
			this.calendarControl.Resize += new System.EventHandler(this.calendarControl_Resize);
			this.calendarControl.Disposed += new EventHandler(calendarControl_Disposed);

			this.Controls.Add(this.calendarControl);
			
			this.ResumeLayout(false);
		}

		#endregion
		#region Event Invokation / hooking
		/// <summary>
		/// Invokes the CloseWindow event.
		/// </summary>
		protected virtual void OnCloseWindow(EventArgs e)
		{
			// Capture is released before closing so the host gets mouse input again.
			calendarControl.Capture = false;
			SetSuspended(true);
			if( this.CloseWindow != null )
				this.CloseWindow(this, e);
		}
		
		/// <summary>
		/// Invokes the Changed event.
		/// </summary>		
		protected virtual void OnChanged(EventArgs e)
		{
			if( this.Changed != null )
				this.Changed(this, e);
		}		

		/// <summary>
		/// Keeps the window matched to the calendar when the calendar is resized.
		/// </summary>
		void calendarControl_Resize(object sender, EventArgs e)
		{
			Size = calendarControl.Size;
		}
		
		/// <summary>
		/// Handles MouseDown messages from the Calendar control.
		/// </summary>
		private void calendarControl_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		/// <summary>
		/// Handles MouseUp messages from the Calendar control.
		/// </summary>
		private void calendarControl_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			CalendarHitTestInfo mouseOn = this.calendarControl.HitTest(e.X, e.Y);
			// A mouse-up that ends a context menu clears the flag and keeps the window open.
			if( calendarControl.ContextMenuActive )
			{
				calendarControl.ContextMenuActive = false;
				return;
			}
			// Clicking a date or empty space closes the window; clicks on headers or arrows keep
			// it open.
			if(mouseOn == CalendarHitTestInfo.Date || mouseOn == CalendarHitTestInfo.Nowhere)
				OnCloseWindow(EventArgs.Empty);
		}

		/// <summary>
		/// Handles MouseMove messages from the Calendar control.
		/// </summary>
		private void calendarControl_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			CalendarHitTestInfo mouseOn = this.calendarControl.HitTest(e.X, e.Y);
			
			// Suspended while over a date or empty space, so only those areas allow a close.
			bool MouseLeftControl = mouseOn == CalendarHitTestInfo.Date || mouseOn == CalendarHitTestInfo.Nowhere;

			SetSuspended(MouseLeftControl); 
		}
	
		/// <summary>
		/// Handles MouseLeave messages from the Calendar control.
		/// </summary>
		private void calendarControl_MouseLeave(object sender, System.EventArgs e)
		{
			SetSuspended(true);
			// Mouse capture after leaving lets a click outside the calendar still reach the
			// MouseUp handler.
			calendarControl.Capture = true;
		}
		
		/// <summary>
		/// Handles ValueChanged messages from the Calendar control.
		/// </summary>
		private void calendarControl_ValueChanged(object sender, EventArgs e)
		{
			OnChanged(EventArgs.Empty);
		}

		void calendarControl_Disposed(object sender, EventArgs e)
		{
			// Clears the reference so later handlers and Dispose do not use a disposed calendar.
			if(calendarControl != null)
			{
				calendarControl.Capture = false;
				calendarControl= null;
			}
		}
		#endregion
		#region overrides of Form
		/// <summary>
		/// OnLoad overriden. Sizes the window to the calendarControl.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			Width = calendarControl.Width;
			Height = calendarControl.Height;
			base.OnLoad(e);
		}
		
		/// <summary>
		/// OnKeyDown overriden. Closes window when Enter is pressed.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			Keys keyCode = e.KeyCode;
			if(keyCode == Keys.Enter)
			{
				// Enter raises Changed before closing so the host takes the value first.
				OnChanged(EventArgs.Empty);
				OnCloseWindow(EventArgs.Empty);
				e.Handled = true;
				return;
			}
			base.OnKeyDown(e);
		}
		#endregion
		#region dispose
		/// <summary>
		/// Dispose
		/// </summary>
		protected override void Dispose( bool disposing )
		{
		   if( disposing )
		   {
		      if ( this.calendarControl != null )
		         this.calendarControl.Dispose();
		      this.calendarControl = null;
		   }
		   base.Dispose( disposing ); 
		}
		#endregion
		#region overrides specific to this type of dropdown form
		
		/// <summary>
		/// Hides the window
		/// </summary>
		protected override void CloseDropDown()
		{
			OnCloseWindow(EventArgs.Empty);
		}
		
		/// <summary>
		/// The parent calls this method to popup this <see cref="DropDownWindowBase"/>.
		/// </summary>
		public override void Open()
		{
			// Opens at the calendar's current size.
			base.Open(calendarControl.Width, calendarControl.Height);
		}

		#endregion
	}
}
