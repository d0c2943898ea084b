using System;
using IConnectionPoint = System.Runtime.InteropServices.ComTypes.IConnectionPoint;
using CONNECTDATA = System.Runtime.InteropServices.ComTypes.CONNECTDATA;
using System.Runtime.InteropServices;
namespace TIFFVIEWERLib
{
	/// <summary>
	/// The .NET face of the _DTiffViewerEvents source interface. The runtime hands each add and
	/// remove of these events to _DTiffViewerEvents_EventProvider, which advises one sink helper
	/// per handler on the control's connection point.
	/// </summary>
	[ComEventInterface(typeof(_DTiffViewerEvents), typeof(_DTiffViewerEvents_EventProvider))]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[ComVisible(false)]
	public interface _DTiffViewerEvents_Event
	{
		event _DTiffViewerEvents_ClickEventHandler Click;
		event _DTiffViewerEvents_DblClickEventHandler DblClick;
		event _DTiffViewerEvents_MouseDownEventHandler MouseDown;
		event _DTiffViewerEvents_MouseMoveEventHandler MouseMove;
		event _DTiffViewerEvents_MouseUpEventHandler MouseUp;
		event _DTiffViewerEvents_ThumbnailProcessingEventHandler ThumbnailProcessing;
		event _DTiffViewerEvents_ThumbnailCompleteEventHandler ThumbnailComplete;
	}
}
