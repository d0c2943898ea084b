using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFFormComboBoxXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("C368DA40-71A0-40A6-B7B4-03BE9987AC8A")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFFormComboBoxX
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

		[DispId(304)]
		int AddItem([In][MarshalAs(UnmanagedType.BStr)] string Item);
	}

	/// <summary>
	/// The coclass interface: it shares the Guid of IgtPDFFormComboBoxX, and
	/// new gtPDFFormComboBoxX() creates a gtPDFFormComboBoxXClass.
	/// </summary>
	[ComImport]
	[Guid("C368DA40-71A0-40A6-B7B4-03BE9987AC8A")]
	[CoClass(typeof(gtPDFFormComboBoxXClass))]
	public interface gtPDFFormComboBoxX : IgtPDFFormComboBoxX
	{
	}
}
