/*
 * Wraps a creatable COM coclass so managed code can make it with new and call its methods, which
 * the runtime forwards to the native object. SetRect and GetRect carry the same four edges in
 * Left, Top, Right, Bottom order, and the five action setters each hand over a COM action object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The Guid is the CLSID the runtime creates on new, and ClassInterface None keeps it from
	/// generating a class interface of its own.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("CF4B97D6-1AE7-4327-8CB7-8D282464B83F")]
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class gtPDFFormCheckBoxXClass : IgtPDFFormCheckBoxX, gtPDFFormCheckBoxX
	{
		[DispId(216)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetRect([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);

		/// <summary>
		/// All four out doubles are written by the native side, so callers need not set them first.
		/// </summary>
		[DispId(217)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void GetRect(out double Left, out double Top, out double Right, out double Bottom);

		[DispId(203)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetGoToAction([In][MarshalAs(UnmanagedType.Interface)] IgtPDFGoToActionX Action);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(205)]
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
