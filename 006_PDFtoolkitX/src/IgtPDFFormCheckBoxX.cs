using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFFormCheckBoxXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("19BB69BB-6983-4287-AC64-6BD365792231")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFFormCheckBoxX
	{
		[DispId(203)]
		void SetGoToAction([In][MarshalAs(UnmanagedType.Interface)] IgtPDFGoToActionX Action);

		[DispId(205)]
		void SetGoToRAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFGoToRActionX Action);

		[DispId(211)]
		void SetLaunchAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFLaunchActionX Action);

		[DispId(216)]
		void SetRect([In] double Left, [In] double Top, [In] double Right, [In] double Bottom);

		[DispId(217)]
		void GetRect(out double Left, out double Top, out double Right, out double Bottom);

		[DispId(218)]
		void SetJavaScriptAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFJavaScriptActionX Action);

		[DispId(219)]
		void SetURIAction([In][MarshalAs(UnmanagedType.Interface)] gtPDFURIActionX Action);
	}

	/// <summary>
	/// The coclass interface: it shares the Guid of IgtPDFFormCheckBoxX, and
	/// new gtPDFFormCheckBoxX() creates a gtPDFFormCheckBoxXClass.
	/// </summary>
	[ComImport]
	[Guid("19BB69BB-6983-4287-AC64-6BD365792231")]
	[CoClass(typeof(gtPDFFormCheckBoxXClass))]
	public interface gtPDFFormCheckBoxX : IgtPDFFormCheckBoxX
	{
	}
}
