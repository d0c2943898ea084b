using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFFormListBoxXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("06CAD2F6-DABD-48B8-8EC7-A34C9AEBE248")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFFormListBoxX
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

		[DispId(303)]
		int AddItem([In][MarshalAs(UnmanagedType.BStr)] string Item);
	}

	/// <summary>
	/// The coclass interface: it shares the Guid of IgtPDFFormListBoxX, and
	/// new gtPDFFormListBoxX() creates a gtPDFFormListBoxXClass.
	/// </summary>
	[ComImport]
	[Guid("06CAD2F6-DABD-48B8-8EC7-A34C9AEBE248")]
	[CoClass(typeof(gtPDFFormListBoxXClass))]
	public interface gtPDFFormListBoxX : IgtPDFFormListBoxX
	{
	}
}
