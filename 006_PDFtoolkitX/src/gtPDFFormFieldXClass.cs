/*
 * Gives managed code a creatable COM object whose methods run on the native side. Rectangle edges
 * go in and out as four doubles, and action objects are attached through five setters with fixed
 * dispatch ids.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// ComImport with ClassInterface None means instances come from COM creation of this CLSID and
	/// are used through the two implemented interfaces.
	/// </summary>
	[Guid("1362E46D-2C37-492F-A65A-BAFF4B6E1F32")]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	public class gtPDFFormFieldXClass : IgtPDFFormFieldX, gtPDFFormFieldX
	{
		[DispId(216)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetRect([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);

		/// <summary>
		/// Out parameters are filled by the callee; for example, after double l, t, r, b;
		/// GetRect(out l, out t, out r, out b) the four locals hold the edges the native object
		/// reports.
		/// </summary>
		[DispId(217)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void GetRect(out double Left, out double Top, out double Right, out double Bottom);

		[DispId(203)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetGoToAction([In][MarshalAs(UnmanagedType.Interface)] IgtPDFGoToActionX Action);

		[DispId(205)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetGoToRAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFGoToRActionX Action);

		[DispId(211)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetLaunchAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFLaunchActionX Action);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(218)]
		public virtual extern void SetJavaScriptAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFJavaScriptActionX Action);

		[DispId(219)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetURIAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFURIActionX Action);
	}
}
