// Stand-in for the wrapper control of the TIFF viewer ActiveX control (AxTIFFVIEWERLib.AxTiffViewer).
// The viewer is outside code that can't be had, and Mono can't show an ActiveX control, so this is a
// plain Windows Forms control: it holds only what AxTiffViewerEventMulticaster calls, the RaiseOn...
// members, and the events they raise to the program's handlers.
namespace AxTIFFVIEWERLib
{
	/// <summary>
	/// The TIFF viewer control. Its events take the names of the control's events; where a name is
	/// already a member of Control, "Event" is added (Click becomes ClickEvent).
	/// </summary>
	public class AxTiffViewer : System.Windows.Forms.Control
	{
		public event System.EventHandler ClickEvent;

		public event System.EventHandler DblClick;

		public event _DTiffViewerEvents_MouseDownEventHandler MouseDownEvent;

		public event _DTiffViewerEvents_MouseMoveEventHandler MouseMoveEvent;

		public event _DTiffViewerEvents_MouseUpEventHandler MouseUpEvent;

		public event _DTiffViewerEvents_ThumbnailProcessingEventHandler ThumbnailProcessing;

		public event System.EventHandler ThumbnailComplete;

		internal void RaiseOnClickEvent(object sender, System.EventArgs e)
		{
			if (this.ClickEvent != null)
			{
				this.ClickEvent(sender, e);
			}
		}

		internal void RaiseOnDblClick(object sender, System.EventArgs e)
		{
			if (this.DblClick != null)
			{
				this.DblClick(sender, e);
			}
		}

		internal void RaiseOnMouseDownEvent(object sender, _DTiffViewerEvents_MouseDownEvent e)
		{
			if (this.MouseDownEvent != null)
			{
				this.MouseDownEvent(sender, e);
			}
		}

		internal void RaiseOnMouseMoveEvent(object sender, _DTiffViewerEvents_MouseMoveEvent e)
		{
			if (this.MouseMoveEvent != null)
			{
				this.MouseMoveEvent(sender, e);
			}
		}

		internal void RaiseOnMouseUpEvent(object sender, _DTiffViewerEvents_MouseUpEvent e)
		{
			if (this.MouseUpEvent != null)
			{
				this.MouseUpEvent(sender, e);
			}
		}

		internal void RaiseOnThumbnailProcessing(object sender, _DTiffViewerEvents_ThumbnailProcessingEvent e)
		{
			if (this.ThumbnailProcessing != null)
			{
				this.ThumbnailProcessing(sender, e);
			}
		}

		internal void RaiseOnThumbnailComplete(object sender, System.EventArgs e)
		{
			if (this.ThumbnailComplete != null)
			{
				this.ThumbnailComplete(sender, e);
			}
		}
	}
}
