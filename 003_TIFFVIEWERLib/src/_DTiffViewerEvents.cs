/*
 * Declares the dispatch-only event interface of a COM control, so that a managed sink implementing
 * it can receive click, mouse and thumbnail notifications. It also declares one delegate per
 * event, each with the same parameter list as its interface method. Calls arrive through
 * IDispatch::Invoke by dispatch ID, so the DispId values, not the method order, decide which
 * method runs.
 */
namespace TIFFVIEWERLib {

    /// <summary>
    /// ComImport marks the interface as defined by COM rather than .NET, and the GUID is its
    /// interface identifier, so changing it makes this type describe a different interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("504171BF-D9EA-4BBD-AEAF-6386A966C786")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DTiffViewerEvents {
        
        /// <summary>
        /// PreserveSig keeps the signature as declared instead of mapping HRESULTs to exceptions,
        /// and InternalCall means the runtime supplies the call, so there is no managed body. -600
        /// is the standard OLE stock DISPID for Click, and -601, -605, -606 and -607 below are the
        /// stock values for DblClick, MouseDown, MouseMove and MouseUp.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-600)]
        void Click();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-601)]
        void DblClick();
        
        /// <summary>
        /// Button and Shift arrive as 16-bit shorts. The ComAliasName attributes record that X and
        /// Y are OLE pixel positions rather than another unit.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-605)]
        void MouseDown(short Button, short Shift, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_XPOS_PIXELS")] int X, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_YPOS_PIXELS")] int Y);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-606)]
        void MouseMove(short Button, short Shift, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_XPOS_PIXELS")] int X, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_YPOS_PIXELS")] int Y);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-607)]
        void MouseUp(short Button, short Shift, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_XPOS_PIXELS")] int X, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_YPOS_PIXELS")] int Y);
        
        /// <summary>
        /// The custom events use the positive DISPIDs 1 and 2, outside the negative stock range, so
        /// they cannot collide with the stock click and mouse events.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void ThumbnailProcessing(double iCurValue, double iMax);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        void ThumbnailComplete();
    }

    /// <summary>
    /// ComVisible(false) keeps each delegate out of any type library exported from this assembly,
    /// so they are usable only from managed code.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DTiffViewerEvents_ClickEventHandler();

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DTiffViewerEvents_DblClickEventHandler();

    /// <summary>
    /// This signature must stay identical to MouseDown above, so that a handler of this type
    /// receives that event's four arguments unchanged.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DTiffViewerEvents_MouseDownEventHandler(short Button, short Shift, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_XPOS_PIXELS")] int X, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_YPOS_PIXELS")] int Y);

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DTiffViewerEvents_MouseMoveEventHandler(short Button, short Shift, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_XPOS_PIXELS")] int X, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_YPOS_PIXELS")] int Y);

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DTiffViewerEvents_MouseUpEventHandler(short Button, short Shift, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_XPOS_PIXELS")] int X, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_YPOS_PIXELS")] int Y);

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DTiffViewerEvents_ThumbnailProcessingEventHandler(double iCurValue, double iMax);

    /// <summary>
    /// Like ThumbnailComplete, this delegate takes no arguments, because that event carries no
    /// data.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DTiffViewerEvents_ThumbnailCompleteEventHandler();
}
