using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFFormRadioButtonXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("499B41A0-62C2-4467-8855-7CBE85F4F667")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFFormRadioButtonX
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
		int AddItem([In][MarshalAs(UnmanagedType.BStr)] string ItemValue, [In][ComAliasName("stdole.OLE_COLOR")] uint BorderColor, [In][ComAliasName("stdole.OLE_COLOR")] uint BackgroundColor, [In] double Left, [In] double Top, [In] double Right, [In] double Bottom);
	}

	/// <summary>
	/// The coclass interface: it shares the Guid of IgtPDFFormRadioButtonX, and
	/// new gtPDFFormRadioButtonX() creates a gtPDFFormRadioButtonXClass.
	/// </summary>
	[ComImport]
	[Guid("499B41A0-62C2-4467-8855-7CBE85F4F667")]
	[CoClass(typeof(gtPDFFormRadioButtonXClass))]
	public interface gtPDFFormRadioButtonX : IgtPDFFormRadioButtonX
	{
	}
}
