using System.Runtime.InteropServices;

namespace PDFtoolkitX
{
	/// <summary>
	/// The dual interface that gtPDFFormTextFieldXClass implements, with that class's members and
	/// DispIds. No type library is at hand, so the Guid is this assembly's own.
	/// </summary>
	[ComImport]
	[Guid("4DE031C1-6222-458C-B153-5A90BE09A247")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IgtPDFFormTextFieldX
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
	/// The coclass interface: it shares the Guid of IgtPDFFormTextFieldX, and
	/// new gtPDFFormTextFieldX() creates a gtPDFFormTextFieldXClass.
	/// </summary>
	[ComImport]
	[Guid("4DE031C1-6222-458C-B153-5A90BE09A247")]
	[CoClass(typeof(gtPDFFormTextFieldXClass))]
	public interface gtPDFFormTextFieldX : IgtPDFFormTextFieldX
	{
	}
}
