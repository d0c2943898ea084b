/*
 * Exposes a creatable COM coclass to managed code and forwards each call to the native object.
 * Position is set or read as four edge doubles, and each of five setters attaches a COM action
 * object of its declared type.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// ComImport ties new to COM creation under this CLSID, and ClassInterface None adds no
	/// generated class interface.
	/// </summary>
	[Guid("489F46D8-4CE4-4A9A-8E65-B46364E6491F")]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	public class gtPDFFormPushButtonXClass : IgtPDFFormPushButtonX, gtPDFFormPushButtonX
	{
		/// <summary>
		/// Edges are passed by value in Left, Top, Right, Bottom order, the same order in which
		/// GetRect writes them back.
		/// </summary>
		[DispId(216)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetRect([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(217)]
		public virtual extern void GetRect(out double Left, out double Top, out double Right, out double Bottom);

		/// <summary>
		/// The action object is handed to the native side as a COM interface pointer under dispatch
		/// id 203.
		/// </summary>
		[DispId(203)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetGoToAction([In][MarshalAs(UnmanagedType.Interface)] IgtPDFGoToActionX Action);

		[DispId(205)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetGoToRAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFGoToRActionX Action);

		[DispId(211)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetLaunchAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFLaunchActionX Action);

		[DispId(218)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetJavaScriptAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFJavaScriptActionX Action);

		[DispId(219)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetURIAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFURIActionX Action);
	}
}
