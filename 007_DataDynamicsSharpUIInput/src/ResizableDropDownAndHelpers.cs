namespace DataDynamics.SharpUI.Input
{
	using System;
	using Drawing = System.Drawing;
	using Forms   = System.Windows.Forms;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

#region internal sealed class ColorHelper

/// <summary>
/// Provides colors derived from the system colors.
/// </summary>
internal sealed class ColorHelper
{
	/// <summary>
	/// Gets the <see cref="SystemColors.Highlight"/> color.
	/// </summary>
	internal static Drawing.Color HighlightColor
	{
		// Returns the live system color on each get, so it follows theme changes without caching.
		get{ return Drawing.SystemColors.Highlight; }
	}

	/// <summary>
	/// Gets the lightest color of the current highlight color.
	/// </summary>
	internal static Drawing.Color LighterHighlightColor
	{
		// Lightens the highlight color twice with LightLight, so the result is paler than
		// LightHighlightColor.
		get
		{
			Drawing.Color lightHighlightColor = Forms.ControlPaint.LightLight(Drawing.SystemColors.Highlight);
			return Forms.ControlPaint.LightLight(lightHighlightColor);
		}
	}
		
	/// <summary>
	/// Gets the light highlight color.
	/// </summary>
	internal static Drawing.Color LightHighlightColor
	{
		get
		{
			// One LightLight step on the system highlight color; this sits between HighlightColor
			// and LighterHighlightColor.
			return Forms.ControlPaint.LightLight(Drawing.SystemColors.Highlight);
		}
	}

	/// <summary>
	/// Calculates a dark color.
	/// </summary>
	/// <param name="baseColor">Base color.</param>
	internal static Drawing.Color GetBorderColor(Drawing.Color baseColor)
	{
		// Plain Dark on the standard control color is too heavy, so for that color alone the
		// darkened result is lightened back one step.
		if (baseColor == Drawing.SystemColors.Control)
			return Forms.ControlPaint.Light(Forms.ControlPaint.Dark(baseColor));
		return Forms.ControlPaint.Dark(baseColor);
	}
	
	/// <summary>
	/// Calculates a light border color; falls back to <see cref="GetBorderColor"/> when lightening has no effect.
	/// </summary>
	/// <param name="baseColor">Base color.</param>
	internal static Drawing.Color GetAdjustedBorderColor(Drawing.Color baseColor)
	{
		// The comparison checks only the red, green and blue channels; alpha is ignored. If
		// lightening leaves them unchanged (for example, a base that is already white), the
		// lightened color would match its background, so the darker border is used instead.
		Drawing.Color edgeColor = Forms.ControlPaint.LightLight(baseColor);
		if (edgeColor.B == baseColor.B && edgeColor.G == baseColor.G && edgeColor.R == baseColor.R)
			return GetBorderColor(baseColor);
		return edgeColor;
	}
}

#endregion

#region internal sealed class FormHelper

/// <summary>
/// Provides helper methods for controls hosted on forms.
/// </summary>
internal sealed class FormHelper
{
	/// <summary>
	/// Retrieves the topmost parent of the specified control if it is a form.
	/// </summary>
	/// <param name="hostControl"></param>
	/// <returns></returns>
	internal static Forms.Form GetParentForm(Forms.Control hostControl)
	{
		// Throws if hostControl is null. A control with no parent returns null, because the loop
		// moves up one level before its first check.
		Forms.Control parent  = hostControl;
		
		do
		{
			parent = parent.Parent;
			if (parent == null)
				return null;
		}
		while (parent.Parent != null);

		if (!(parent is Forms.Form)) 
			return null;

		return parent as Forms.Form;
	}

	/// <summary>
	/// Selects the next component after the specified control.
	/// </summary>
	/// <param name="c"></param>
	/// <returns></returns>
	internal static bool SelectNextInForm(Forms.Control c)
	{
		// A control with no parent has no form to move focus within.
		if (c == null || c.Parent == null)
			return false;
			
		Forms.Control parentForm = GetParentForm(c);

		if (parentForm == null) 
			return false;

		// The arguments are forward, tab stops only, nested children included and wrap at the end.
		// Returns false when no control can take the focus.
		return parentForm.SelectNextControl(c, true, true, true, true);
	}

	internal static bool EvaluationShown = false;

	private static void ParentChanged(object sender, EventArgs e)
	{
		ShowEvaluationWhenReady(sender as Forms.Control);
	}

	internal static void ShowEvaluationWhenReady(Forms.Control instance)
	{
		// The form is needed to show the window, so a control that is not yet on a form waits for
		// its parent to change and tries again then.
		if (instance.FindForm() != null)
		{
			InternalClasses.ApplicationLicense.ShowEvaluationForm(DataDynamics.InternalClasses.ProductType.RTClass, instance.FindForm());
		}
		else
		{
			instance.ParentChanged+=new EventHandler(ParentChanged);
		}
	}
}

#endregion

#region internal class ResizableDropDown

/// <summary>
/// Represents a resizable drop-down window with a sizing grip.
/// </summary>
internal class ResizableDropDown : DropDownWindowBase
{
	/// <summary>
	/// The size of the sizing edge.
	/// </summary>
	private const int EDGELENGTH = 5;
	/// <summary>
	/// The size of the sizing grip.
	/// </summary>
	private const int OUTSIDEGRIPLENGTH = 16;

	/// <summary>
	/// Handlers of the CloseWindow event.
	/// </summary>
	private System.EventHandler m_CloseWindow;

	/// <summary>
	/// Defines sizing state in the drop-down window.
	/// </summary>
	private enum ResizeDirection
	{
		/// <summary>
		/// No resizing.
		/// </summary>
		None,
		/// <summary>
		/// Resizing width.
		/// </summary>
		Horizontal,
		/// <summary>
		/// Resizing height.
		/// </summary>
		Vertical,
		/// <summary>
		/// Resizing height and width.
		/// </summary>
		Both,
	}
		
	/// <summary>
	/// Timer that captures the mouse again shortly after a mouse up.
	/// </summary>
	private Forms.Timer ResizeTimer = null;
	/// <summary>
	/// Sizing state in the window.
	/// </summary>
	private ResizeDirection CurrentResize = ResizeDirection.None;
	/// <summary>
	/// Whether the mouse is captured again shortly after a mouse up.
	/// </summary>
	private bool m_ResizeOnClick = false;

	/// <summary>
	/// Constructs an instance of the class.
	/// </summary>
	/// <param name="hostControl">An instance of the parent control.</param>
	public ResizableDropDown(UiComboBase hostControl) : base(hostControl)
	{
		// The base class is assumed to read this flag when it places the window, keeping the
		// drop-down on screen.
		constrainToScreen = true;

		// Double buffering together with all-paint-in-WM_PAINT removes flicker while the grip is
		// redrawn during a drag.
		this.SetStyle(Forms.ControlStyles.UserPaint|Forms.ControlStyles.AllPaintingInWmPaint|Forms.ControlStyles.DoubleBuffer, true);
		// ResizeRedraw is turned off, so a resize does not repaint the whole window on its own.
		this.SetStyle(Forms.ControlStyles.ResizeRedraw, false);
		this.FormBorderStyle = Forms.FormBorderStyle.FixedSingle;
		this.Disposed+=new EventHandler(FlyoutWindow_Disposed);
	}

	public event EventHandler CloseWindow
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		add
		{
			m_CloseWindow+=value ;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove
		{
			m_CloseWindow-=value ;
		}
	}

	/// <summary>
	/// Raises the CloseWindow event.
	/// </summary>
	protected virtual void OnCloseWindow(EventArgs e)
	{
		// Releases any mouse capture before listeners run, so a handler that closes or disposes
		// the window does not leave capture held.
		Capture = false;
		if (m_CloseWindow != null)
			m_CloseWindow(this, e);
	}

	/// <summary>
	/// Handles mouse down messages in the drop-down window.
	/// </summary>
	protected override void OnMouseDown(Forms.MouseEventArgs e)
	{
		if (e.Button == Forms.MouseButtons.Left)
		{
			// The cursor set in OnMouseMove serves as the hit-test result here. A press starts
			// resizing only when the pointer was last over an edge or the grip.
			if (this.Cursor == Forms.Cursors.SizeNWSE)
			{
				// Capture keeps mouse moves arriving even when the drag leaves the window.
				Capture = true;
				CurrentResize = ResizeDirection.Both;
			}
			else if(this.Cursor == Forms.Cursors.SizeNS)
			{
				Capture = true;
				CurrentResize = ResizeDirection.Vertical;
			}
			else if (this.Cursor == Forms.Cursors.SizeWE)
			{
				Capture = true;
				CurrentResize = ResizeDirection.Horizontal;
			}
		}

		base.OnMouseDown(e); // base method always called
	}

	/// <summary>
	/// Handles mouse move  messages in the drop-down window.
	/// </summary>
	protected override void OnMouseMove(Forms.MouseEventArgs e)
	{
		switch (this.CurrentResize)
		{
			case ResizeDirection.Both:
				// Client coordinates start at 0,0 at the top-left corner, so the pointer position
				// becomes the new size directly. For example, dragging to X=240 gives Width 240.
				Width = e.X;
				Height = e.Y;
				break;

			case ResizeDirection.Vertical:
				Height = e.Y;
				break;

			case ResizeDirection.Horizontal:
				Width = e.X;
				break;

			case ResizeDirection.None:
				Drawing.Rectangle rc = this.ClientRectangle;
				// The hit area reaches EDGELENGTH (5 px) past the right and bottom client edges,
				// so the border is included in the test.
				Drawing.Rectangle sizeRect = new Drawing.Rectangle(rc.Left, rc.Top, rc.Width + EDGELENGTH, rc.Height + EDGELENGTH);

				if (sizeRect.Contains(e.X, e.Y))
				{
					// The corner grip wins when the pointer is within 16 px of both the right and
					// bottom edges. Otherwise 5 px bands select vertical or horizontal sizing.
					if ((e.X + OUTSIDEGRIPLENGTH > rc.Width) && (e.Y + OUTSIDEGRIPLENGTH > rc.Height))
						this.Cursor = Forms.Cursors.SizeNWSE;
					else if (e.Y + EDGELENGTH > rc.Bottom)
						this.Cursor = Forms.Cursors.SizeNS;
					else if (e.X + EDGELENGTH > rc.Width)
						this.Cursor = Forms.Cursors.SizeWE;
					else
						this.Cursor = Forms.Cursors.Default;
				}
				else
				{
					this.Cursor = Forms.Cursors.Default;
				}
				break;
		}

		base.OnMouseMove(e);
	}

	/// <summary>
	/// Handles mouse up messages in the drop-down window.
	/// </summary>
	protected override void OnMouseUp(Forms.MouseEventArgs e)
	{
		// A release outside the window with no resize in progress counts as a click away, and it
		// closes the drop-down.
		if (this.CurrentResize == ResizeDirection.None && !IsMouseInControl())
		{
			this.CurrentResize = ResizeDirection.None;
			base.Capture        = false;
			// A timer still pending from an earlier inside click would take the capture for the
			// closed window.
			if (this.ResizeTimer != null)
				this.ResizeTimer.Dispose();
			this.ResizeTimer    = null;

			OnCloseWindow(EventArgs.Empty);
			base.OnMouseUp(e);
			return;
		}

		this.CurrentResize = ResizeDirection.None;
		// After a resize or an inside click, the timer may take the capture again so a later
		// outside click can still close the window.
		StartResizeTimer(); // start a resize timer

		base.OnMouseUp(e);
	}
		
	/// <summary>
	/// Performs painting in the drop-down window.
	/// </summary>
	protected override void OnPaint(Forms.PaintEventArgs e)
	{
		e.Graphics.Clear(this.BackColor);

		// The two points start 16 px from the bottom-right corner, one on each edge. Each loop
		// step moves them 1 px toward the corner, giving 16 parallel diagonals.
		Drawing.Point topPoint     = new System.Drawing.Point(ClientSize.Width - OUTSIDEGRIPLENGTH, ClientSize.Height); // up point
		Drawing.Point bottomPoint  = new System.Drawing.Point(ClientSize.Width, ClientSize.Height - OUTSIDEGRIPLENGTH); // down point

		Drawing.Color stdColor   = this.BackColor;
		Drawing.Color lightColor = Forms.ControlPaint.LightLight(stdColor); // lightest color of the base
		Drawing.Color darkColor  = Forms.ControlPaint.Light(Forms.ControlPaint.Dark(stdColor)); // dark color of the base

		Drawing.Pen[] pens = new Drawing.Pen[] { 
					new Drawing.Pen(darkColor),
					new Drawing.Pen(stdColor),
					new Drawing.Pen(lightColor)
		};
		
		for (int i = 0; i < OUTSIDEGRIPLENGTH; i++) // Draws the lines emanating from the point in the bottom corner.
		{
			Drawing.Pen p;

			// The repeating pattern is dark, dark, base, light. With 16 lines this gives four
			// raised grip ridges.
			switch (i%4)
			{
				case 2: p = pens[1]; break;
				case 3: p = pens[2]; break;
				default: p = pens[0]; break;
			}

			e.Graphics.DrawLine(p, topPoint, bottomPoint);
			topPoint.Offset(1, 0);
			bottomPoint.Offset(0, 1);
		}

		// The pens are GDI+ resources created on every paint, so they are released here.
		foreach (Drawing.Pen p in pens)
			p.Dispose();

		base.OnPaint(e);
	}

	/// <summary>
	/// Closes the drop-down window.
	/// </summary>
	protected override void CloseDropDown()
	{
		OnCloseWindow(EventArgs.Empty);
	}

	/// <summary>
	/// Retrieves a coordinates of a drop-down window client rectangle without a sizing edge.
	/// </summary>
	public Drawing.Rectangle ContentBounds
	{
		get
		{
			Drawing.Rectangle clientRect = this.ClientRectangle;
			// With Position 0 the grip strip is at the bottom. Otherwise it is at the top and the
			// content starts 16 px lower. In both cases the height loses 16 px, so for example a
			// client height of 200 gives content height 184.
			if (Position == 0)
				return new System.Drawing.Rectangle(clientRect.Location, new Drawing.Size(clientRect.Width, clientRect.Height - OUTSIDEGRIPLENGTH));
			else
				return new System.Drawing.Rectangle(new System.Drawing.Point(clientRect.Location.X, clientRect.Y + OUTSIDEGRIPLENGTH),
					new Drawing.Size(clientRect.Width, clientRect.Height - OUTSIDEGRIPLENGTH));
		}
	}

	/// <summary>
	/// When true, each mouse up schedules a capture again through the timer, so the window stays
	/// open and responsive.
	/// </summary>
	internal bool KeepDropDownOpen
	{
		set {m_ResizeOnClick = value;}
		get {return m_ResizeOnClick;}
	}

	private bool IsMouseInControl()
	{
		// The test uses screen coordinates and the full window Size, so the border counts as
		// inside.
		System.Drawing.Point pos = System.Windows.Forms.Cursor.Position;
		System.Drawing.Rectangle rc = new System.Drawing.Rectangle(this.PointToScreen(new System.Drawing.Point(0, 0)), this.Size);
		return rc.Contains(pos);
	}

	private void FlyoutWindow_Disposed(object sender, System.EventArgs e)
	{
		if (this.ResizeTimer != null)
		{
			// Disposing the timer stops a pending tick from capturing the mouse for a disposed
			// window.
			this.ResizeTimer.Dispose();
			this.ResizeTimer = null;
		}
		base.Capture = false;
	}

	private void StartResizeTimer()
	{
		// Without KeepDropDownOpen, no timer is created and the window keeps capture only as
		// WinForms leaves it.
		if (!this.m_ResizeOnClick)
			return;

		this.ResizeTimer = new Forms.Timer();
		this.ResizeTimer.Tick+=new EventHandler(ResizeTimer_Tick);
		// A 250 ms delay lets the current click finish before capture is taken again.
		this.ResizeTimer.Interval = 250;
		this.ResizeTimer.Enabled = true;
	}

	private void ResizeTimer_Tick(object timeObject, System.EventArgs eventArgs)
	{
		try
		{
			// Disposing the timer on the first tick makes it fire only once. It is the ticking
			// timer itself: a second click may have started another in its place, and closing
			// the window clears the field.
			((Forms.Timer)timeObject).Dispose();
			// Taking capture during teardown would act on a window that is going away.
			if (this.Disposing)
				return;

			Capture = true;
		}
		catch (System.ObjectDisposedException) {} // catch and cancel an exception when the window will be disposed after tick call was done
		catch (Exception exc) {throw exc;}
	}
}

#endregion

#region internal sealed class WindowNativeMethods

/// <summary>
/// Provides access to native window functions.
/// </summary>
internal sealed class WindowNativeMethods
{
	/// <summary>
	/// The message that enables or disables redrawing of a window.
	/// </summary>
	private const int WM_SETREDRAW = 11;

	/// <summary>
	/// System metric indices for the <see cref="GetSystemMetrics"/> function.
	/// </summary>
	internal enum SystemMetric
	{
		Metric0 = 0,
		Metric1 = 1,
		Metric2 = 2,
		Metric3 = 3,
		Metric4 = 4,
		Metric5 = 5,
		Metric6 = 6,
		Metric7 = 7,
		Metric8 = 8,
		Metric9 = 9,
		Metric10 = 10,
		Metric11 = 11,
		Metric12 = 12,
		Metric13 = 13,
		Metric14 = 14,
		Metric15 = 15,
		Metric16 = 16,
		Metric17 = 17,
		Metric18 = 18,
		Metric19 = 19,
		Metric20 = 20,
		Metric21 = 21,
		Metric22 = 22,
		Metric23 = 23,
		Metric24 = 24,
		Metric25 = 25,
		Metric26 = 26,
		Metric27 = 27,
		Metric28 = 28,
		Metric29 = 29,
		Metric30 = 30,
		Metric31 = 31,
		Metric32 = 32,
		Metric33 = 33,
		Metric34 = 34,
		Metric35 = 35,
		Metric36 = 36,
		Metric37 = 37,
		Metric38 = 38,
		Metric39 = 39,
		Metric40 = 40,
		Metric41 = 41,
		Metric42 = 42,
		Metric43 = 43,
		/// <summary>
		/// These names repeat earlier values. Enum.ToString and the debugger may show either name
		/// for those values.
		/// </summary>
		Metric7B = 7,
		Metric8B = 8,
		Metric32B = 32,
		Metric33B = 33,
		Metric44 = 44,
		Metric45 = 45,
		Metric46 = 46,
		Metric47 = 47,
		Metric48 = 48,
		Metric49 = 49,
		Metric50 = 50,
		Metric51 = 51,
		Metric52 = 52,
		Metric53 = 53,
		Metric54 = 54,
		Metric55 = 55,
		Metric56 = 56,
		Metric57 = 57,
		Metric58 = 58,
		Metric59 = 59,
		Metric60 = 60,
		Metric61 = 61,
		Metric62 = 62,
		Metric63 = 63,
		Metric67 = 67,
		Metric68 = 68,
		Metric69 = 69,
		Metric70 = 70,
		Metric71 = 71,
		Metric72 = 72,
		Metric73 = 73,
		Metric74 = 74,
		Metric75 = 75,
		Metric76 = 76,
		Metric77 = 77,
		Metric78 = 78,
		Metric79 = 79,
		Metric80 = 80,
		Metric81 = 81,
		Metric83 = 83,

		HSCROLL = Metric3, SM_CXHTHUMB = Metric10
	}
	
	/// <summary>
	/// Hellper method. Sends a specified message.
	/// </summary>
	[DllImport("user32.dll", CharSet = CharSet.Auto, EntryPoint = "SendMessage")]
	internal static extern IntPtr SendMessage(IntPtr hWnd, int msg, int wParam, int lParam);

	/// <summary>
	/// Helper method. Collects information about a system metric: the height of a horizontal
	/// scroll bar or the width of its thumb, as the system reports them to Windows Forms (user32
	/// itself is not there on every platform the controls run on); other metrics give 0.
	/// </summary>
	internal static int GetSystemMetrics(WindowNativeMethods.SystemMetric code)
	{
		switch (code)
		{
			case SystemMetric.HSCROLL:
				return Forms.SystemInformation.HorizontalScrollBarHeight;
			case SystemMetric.SM_CXHTHUMB:
				return Forms.SystemInformation.HorizontalScrollBarThumbWidth;
			default:
				return 0;
		}
	}

	/// <summary>
	/// Sets the specified window's show state: 0 hides the window, any other command shows it.
	/// The window is found among the Windows Forms controls by its handle.
	/// </summary>
	/// <param name="hWnd">A handle to the window.</param>
	/// <param name="uCmdShow">Controls how the window is to be shown.</param>
	/// <returns>true if the window was previously visible; false if the window was previously hidden.</returns>
	internal static bool ShowWindow(IntPtr hWnd, uint uCmdShow)
	{
		Forms.Control control = Forms.Control.FromHandle(hWnd);
		if (control == null)
			return false;
		bool wasVisible = control.Visible;
		control.Visible = (uCmdShow != 0);
		return wasVisible;
	}

	private WindowNativeMethods(){}

	public static void SetRedraw(Forms.Form form, bool enable)
	{
		try
		{
			System.Security.Permissions.SecurityPermission p = new System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode);
			p.Demand();

			p.Assert();
			System.Security.CodeAccessPermission.RevertAssert();

			// WM_SETREDRAW treats any nonzero wParam as enabling redraw and zero as disabling it.
			int enableSync = enable ? -1 : 0;
			// A null form sends nothing. Reading Handle forces the window handle to be created if
			// it does not exist yet.
			if (form != null)
				SendMessage(form.Handle, WM_SETREDRAW, enableSync, 0);
		}
		catch (Exception exc)
		{
			throw exc;
		}
	}
}

#endregion

#region internal sealed class Win32Constants

/// <summary>
/// Holds Win32 constants.
/// </summary>
internal sealed class Win32Constants
{
	internal const int Value7 = 7;
	internal const int Value8 = 8;
	internal const int Value15 = 15;
	internal const int Value20 = 20;
	internal const int Value28 = 28;
	internal const int Value31 = 31;
	internal const int Value32 = 32;
	internal const int Value33 = 33;
	internal const int Value70 = 70;
	internal const int Value71 = 71;
	internal const int Value123 = 123;
	internal const int Value132 = 132;
	internal const int Value133 = 133;
	internal const int Value134 = 134;
	internal const int Value160 = 160;
	internal const int Value161 = 161;
	internal const int Value162 = 162;
	internal const int Value163 = 163;
	internal const int Value164 = 164;
	internal const int Value165 = 165;
	internal const int Value256 = 256;
	internal const int Value257 = 257;
	internal const int Value258 = 258;
	internal const int Value260 = 260;
	internal const int Value261 = 261;
	internal const int Value273 = 273;
	internal const int Value512 = 512;
	internal const int Value513 = 513;
	internal const int Value514 = 514;
	internal const int Value515 = 515;
	internal const int Value516 = 516;
	internal const int Value517 = 517;
	internal const int Value519 = 519;
	internal const int Value528 = 528;
	internal const int Value533 = 533;
	internal const int Value534 = 534;
	internal const int Value544 = 544;
	internal const int Value546 = 546;
	internal const int Value560 = 560;
	internal const int Value564 = 564;
	internal const int Value0 = 0;
	internal const int Value262144 = 262144;
	internal const int Value524288 = 524288;
	internal const int Value4194304 = 4194304;
	internal const int Value8388608 = 8388608;
	internal const int Value12582912 = 12582912;
	internal const int Value33554432 = 33554432;
	internal const int Value67108864 = 67108864;
	internal const int Value268435456 = 268435456;
	internal const int Value1073741824 = 1073741824;
	internal const long Value2147483648 = 2147483648L;
	internal const int Value8B = 8;
	internal const int Value128 = 128;
	internal const int Value256B = 256;
	internal const int Value262144B = 262144;
	internal const int Value524288B = 524288;
	internal const int Value8C = 8;
	internal const int Value2 = 2;
	internal const int Value2048 = 2048;
	internal const int Value1 = 1;
	internal const int Value1B = 1;
	internal const int Value2B = 2;
	internal const int Value10 = 10;
	internal const int Value11 = 11;
	internal const int Value12 = 12;
	internal const int Value13 = 13;
	internal const int Value14 = 14;
	internal const int Value15B = 15;
	internal const int Value16 = 16;
	internal const int Value17 = 17;
	internal const int Value18 = 18;
	internal const int Value20B = 20;
	internal const int Value1C = 1;
	internal const int Value2C = 2;
	internal const int Value16B = 16;
	internal const int Value32B = 32;
	internal const int Value64 = 64;
	internal const int Value128B = 128;
	internal const int Value0B = 0;
	internal const int Value1D = 1;
	internal const int ValueMinus1 = -1;
	internal const int ValueMinus2 = -2;
	internal const int Value8D = 8;
	internal const int Value3 = 3;
	internal const byte Value144 = 144;
	internal const byte Value145 = 145;
	internal const byte Value20C = 20;
	internal const byte Value45 = 45;
	internal const int Value256C = 256;
	internal const int Value512B = 512;
}

#endregion
}
