/*
 * Binds a COM coclass for use from managed code, and the runtime forwards every method to the
 * native object. It has the same rectangle and action members, with the same dispatch ids, as the
 * other form classes here, and adds AddItem for strings.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The Guid is this coclass's CLSID, so new creates the COM object instead of running managed
	/// code.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("B264B96D-CBF6-4408-B682-D8B38EE7E01B")]
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class gtPDFFormListBoxXClass : IgtPDFFormListBoxX, gtPDFFormListBoxX
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(216)]
		public virtual extern void SetRect([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(217)]
		public virtual extern void GetRect(out double Left, out double Top, out double Right, out double Bottom);

		/// <summary>
		/// Action arguments are passed as COM interface pointers. The go-to setter is typed on
		/// IgtPDFGoToActionX, and the rest use their gtPDF... types.
		/// </summary>
		[DispId(203)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetGoToAction([In][MarshalAs(UnmanagedType.Interface)] IgtPDFGoToActionX Action);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(205)]
		public virtual extern void SetGoToRAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFGoToRActionX Action);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(211)]
		public virtual extern void SetLaunchAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFLaunchActionX Action);

		[DispId(218)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetJavaScriptAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFJavaScriptActionX Action);

		[DispId(219)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetURIAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFURIActionX Action);

		/// <summary>
		/// AddItem uses dispatch id 303 here, while the combo box and radio button classes use 304,
		/// so late-bound callers cannot assume one id for AddItem across classes.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(303)]
		public virtual extern int AddItem([In][MarshalAs(UnmanagedType.BStr)] string Item);
	}
}
