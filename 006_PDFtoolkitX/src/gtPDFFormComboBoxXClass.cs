/*
 * Lets managed code create a COM coclass by CLSID and drive it through calls the runtime forwards
 * to the native object. It offers a rectangle setter and getter, five setters that take COM action
 * objects, and AddItem for strings, each matched on the COM side by its DispId.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// These attributes mark an imported, creatable coclass, so new starts COM creation under this
	/// Guid rather than a managed constructor.
	/// </summary>
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("D922DBC0-2CC6-400B-A613-1A394F8B3C3A")]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class gtPDFFormComboBoxXClass : IgtPDFFormComboBoxX, gtPDFFormComboBoxX
	{
		[DispId(216)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetRect([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(217)]
		public virtual extern void GetRect(out double Left, out double Top, out double Right, out double Bottom);

		/// <summary>
		/// SetGoToAction is typed on the IgtPDFGoToActionX interface while the other action setters
		/// take gtPDF... types; each argument is marshalled as an interface pointer.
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

		/// <summary>
		/// Item crosses as a BSTR, and the int returned is produced by the native object.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(304)]
		public virtual extern int AddItem([In][MarshalAs(UnmanagedType.BStr)] string Item);
	}
}
