namespace AxTIFFVIEWERLib
{
	#region ActiveX Event Delegate & Event Argument Class

	/// <summary>
	/// The _DTiffViewerEvents_MouseDownEvent class provides the event information.
	/// </summary>
	public class _DTiffViewerEvents_MouseDownEvent
	{
		
		/// <summary>
		/// The arguments of the control's MouseDown, unchanged: the button and shift masks, and
		/// x, y in pixels relative to the control.
		/// </summary>
		public short button;
		public short shift;
		public int x;
		public int y;
		/// <summary>
		/// The constructor. Initializes all the instance variables.
		/// </summary>
		public _DTiffViewerEvents_MouseDownEvent(
			short button,
			short shift,
			int x,
			int y)
		{
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}

	}

	/// <summary>
	/// The _DTiffViewerEvents_MouseDownEventHandler delegate handles the MouseDown event of the AxTiffViewer control.
	/// </summary>
	public delegate void _DTiffViewerEvents_MouseDownEventHandler(
		object sender, 
		AxTIFFVIEWERLib._DTiffViewerEvents_MouseDownEvent e);

	/// <summary>
	/// The _DTiffViewerEvents_MouseMoveEvent class provides the event information.
	/// </summary>
	public class _DTiffViewerEvents_MouseMoveEvent
	{
		
		/// <summary>
		/// The arguments of the control's MouseMove, unchanged: the button and shift masks, and
		/// x, y in pixels relative to the control.
		/// </summary>
		public short button;
		public short shift;
		public int x;
		public int y;
		/// <summary>
		/// The constructor. Initializes all the instance variables.
		/// </summary>
		public _DTiffViewerEvents_MouseMoveEvent(
			short button,
			short shift,
			int x,
			int y)
		{
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}

	}

	/// <summary>
	/// The _DTiffViewerEvents_MouseMoveEventHandler delegate handles the MouseMove event of the AxTiffViewer control.
	/// </summary>
	public delegate void _DTiffViewerEvents_MouseMoveEventHandler(
		object sender, 
		AxTIFFVIEWERLib._DTiffViewerEvents_MouseMoveEvent e);

	/// <summary>
	/// The _DTiffViewerEvents_MouseUpEvent class provides the event information.
	/// </summary>
	public class _DTiffViewerEvents_MouseUpEvent
	{
		
		/// <summary>
		/// The arguments of the control's MouseUp, unchanged: the button and shift masks, and
		/// x, y in pixels relative to the control.
		/// </summary>
		public short button;
		public short shift;
		public int x;
		public int y;
		/// <summary>
		/// The constructor. Initializes all the instance variables.
		/// </summary>
		public _DTiffViewerEvents_MouseUpEvent(
			short button,
			short shift,
			int x,
			int y)
		{
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}

	}

	/// <summary>
	/// The _DTiffViewerEvents_MouseUpEventHandler delegate handles the MouseUp event of the AxTiffViewer control.
	/// </summary>
	public delegate void _DTiffViewerEvents_MouseUpEventHandler(
		object sender, 
		AxTIFFVIEWERLib._DTiffViewerEvents_MouseUpEvent e);

	/// <summary>
	/// The _DTiffViewerEvents_ThumbnailProcessingEvent class provides the event information.
	/// </summary>
	public class _DTiffViewerEvents_ThumbnailProcessingEvent
	{
		
		/// <summary>
		/// Progress is iCurValue out of iMax, for example 5 of 20 is 25%; any division by iMax
		/// needs a guard for zero.
		/// </summary>
		public double iCurValue;
		public double iMax;
		/// <summary>
		/// The constructor. Initializes all the instance variables.
		/// </summary>
		/// <param name="iCurValue">The current value.</param>
		/// <param name="iMax">The max value.</param> 
		public _DTiffViewerEvents_ThumbnailProcessingEvent(
			double iCurValue,
			double iMax)
		{
			this.iCurValue = iCurValue;
			this.iMax = iMax;
		}

	}

	/// <summary>
	/// The _DTiffViewerEvents_ThumbnailProcessingEventHandler delegate handles the ThumbnailProcessing event of the AxTiffViewer control.
	/// </summary>
	public delegate void _DTiffViewerEvents_ThumbnailProcessingEventHandler(
		object sender, 
		AxTIFFVIEWERLib._DTiffViewerEvents_ThumbnailProcessingEvent e);

	/// <summary>
	/// Event multicaster for the ActiveX event interface.
	/// </summary>
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class AxTiffViewerEventMulticaster : TIFFVIEWERLib._DTiffViewerEvents
	{
		
		private AxTiffViewer parent;
		public AxTiffViewerEventMulticaster(AxTiffViewer parent)
		{
			// Every callback dereferences parent, so it must be non-null before the sink receives
			// any events.
			this.parent = parent;
		}		
		public virtual void Click()
		{
			System.EventArgs e = new System.EventArgs();
			// The owning control, not this sink, is passed as sender, so handlers see the viewer
			// itself.
			parent.RaiseOnClickEvent(parent, e);
		}		
		public virtual void DblClick()
		{
			System.EventArgs e = new System.EventArgs();
			parent.RaiseOnDblClick(parent, e);
		}		
		public virtual void MouseDown(short button, short shift, int x, int y)
		{
			// Arguments from COM are passed on unchanged; no conversion of button, shift or
			// coordinates happens here.
			AxTIFFVIEWERLib._DTiffViewerEvents_MouseDownEvent e 
				= new AxTIFFVIEWERLib._DTiffViewerEvents_MouseDownEvent(button, shift, x, y);
			parent.RaiseOnMouseDownEvent(parent, e);
		}
		public virtual void MouseMove(short button, short shift, int x, int y)
		{
			AxTIFFVIEWERLib._DTiffViewerEvents_MouseMoveEvent e 
				= new AxTIFFVIEWERLib._DTiffViewerEvents_MouseMoveEvent(button, shift, x, y);
			parent.RaiseOnMouseMoveEvent(parent, e);
		}
		public virtual void MouseUp(short button, short shift, int x, int y)
		{
			AxTIFFVIEWERLib._DTiffViewerEvents_MouseUpEvent e 
				= new AxTIFFVIEWERLib._DTiffViewerEvents_MouseUpEvent(button, shift, x, y);
			parent.RaiseOnMouseUpEvent(parent, e);
		}		
		public virtual void ThumbnailProcessing(double iCurValue, double iMax)
		{
			// A new argument object is created for every progress callback, so handlers can keep
			// one without it changing later.
			AxTIFFVIEWERLib._DTiffViewerEvents_ThumbnailProcessingEvent e 
				= new AxTIFFVIEWERLib._DTiffViewerEvents_ThumbnailProcessingEvent(iCurValue, iMax);
			parent.RaiseOnThumbnailProcessing(parent, e);
		}		
		public virtual void ThumbnailComplete()
		{
			System.EventArgs e = new System.EventArgs();
			parent.RaiseOnThumbnailComplete(parent, e);
		}

		
	}
	#endregion

}
