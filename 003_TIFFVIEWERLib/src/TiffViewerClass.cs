/*
 * Gives managed code a class it can create and call as if it were ordinary, while all work is done
 * by a native COM control. Every method is an extern stub with no managed body. A call is handed
 * by the interop layer to the native object, and the MarshalAs and ComAliasName attributes on each
 * parameter decide how strings, objects and colors are converted on the way. Dispatch ids rise by
 * one per method in declaration order, from 21 to 232, and AboutBox is the single exception. The
 * class declares no fields, so whatever state the calls share lives in the native object behind
 * the instance, and every call on that instance sees the same state.
 */
namespace TIFFVIEWERLib {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// With ComImport, `new TiffViewerClass()` does not run managed code. It asks COM to create the
    /// object registered under the Guid below, so that Guid must match the registered control or
    /// creation throws a COMException. The TypeLibType flags mark a control, a licensed type and a
    /// creatable type. ClassInterfaceType.None means no class interface is generated, and callers
    /// reach members through the interfaces in the base list.
    /// The ComSourceInterfaces string lists source interface names, each ended by a null, with one
    /// more null closing the list. Removing the trailing nulls or renaming _DTiffViewerEvents stops
    /// events from reaching handlers added through _DTiffViewerEvents_Event.
    /// </summary>
    [ComImport()]
    [GuidAttribute("033091C2-C444-4B55-8AAB-E1013CF6427E")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FControl | TypeLibTypeFlags.FLicensed | TypeLibTypeFlags.FCanCreate)]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [ComSourceInterfaces("TIFFVIEWERLib._DTiffViewerEvents\0\0")]
    public class TiffViewerClass : _DTiffViewer, TiffViewer, _DTiffViewerEvents_Event {
        /// <summary>
        /// No method here has a managed body. extern together with InternalCall tells the runtime
        /// to forward the call to the COM object behind this instance. PreserveSig keeps the
        /// declared return type as the method's own result, instead of an HRESULT with the value
        /// moved to an out parameter. DispId(21) is the member id used when the call goes through
        /// IDispatch. Changing it would make a late-bound call reach a different member or none, so
        /// the ids must stay in step with the native control.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        public virtual extern int GetWidth();

        /// <summary>
        /// With no arguments, the result depends only on the native object's state at the moment of
        /// the call. Reading it before anything has been loaded or changed gives whatever the
        /// native side reports for that state.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(22)]
        public virtual extern int GetHeight();

        /// <summary>
        /// The int crosses as a 32-bit signed value, and nothing on the managed side checks its
        /// range before the call. Negative numbers and int.MaxValue reach the control unchanged.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        public virtual extern void MoveXTo(int X);

        /// <summary>
        /// Arguments are marshaled in parameter order, X first and then Y. Both are int, so
        /// swapping them at a call site still compiles. Named arguments such as MoveTo(X: 10, Y:
        /// 20) rule that mix-up out.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern void MoveTo(int X, int Y);

        /// <summary>
        /// This member has the same signature as MoveXTo but a different dispatch id (25 against
        /// 23). If the ids of the two were ever exchanged, calls would still compile but would act
        /// on the other axis.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(25)]
        public virtual extern void MoveYTo(int Y);

        /// <summary>
        /// Takes nothing and returns nothing, so the caller gets no result to check. Any effect has
        /// to be observed through later calls that read the object's state.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(26)]
        public virtual extern void Zoom();

        /// <summary>
        /// This is another parameterless void member. Its id of 27 sits between Zoom (26) and
        /// ZoomToFit (28), matching the declaration order.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(27)]
        public virtual extern void ZoomByOriginal();

        /// <summary>
        /// Like Zoom and ZoomByOriginal, this gives no feedback. ZoomToFitByWidth and
        /// ZoomToFitByHeight at ids 72 and 73 are separate members with the same empty signature.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(28)]
        public virtual extern void ZoomToFit();

        /// <summary>
        /// Width comes before height. VFPResize at id 154 has exactly the same (int, int)
        /// signature, so calling one instead of the other compiles without any warning.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(29)]
        public virtual extern void Resize(int NewWidth, int NewHeight);

        /// <summary>
        /// Rotate90, Rotate180 and Rotate270 take no angle at all. RotateByAngle at id 158 takes
        /// the angle as an int argument instead.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(30)]
        public virtual extern void Rotate90();

        /// <summary>
        /// Has the same empty signature as Rotate90 and Rotate270. Only the dispatch id, 31, tells
        /// the three apart on the native side.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(31)]
        public virtual extern void Rotate180();

        /// <summary>
        /// Id 32 ends the run of fixed-angle rotations; Flip follows at 33.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(32)]
        public virtual extern void Rotate270();

        /// <summary>
        /// The bool has no MarshalAs, so it uses the interop default for the interface member it
        /// forwards to. Only true or false can be passed from C#.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(33)]
        public virtual extern void Flip(bool Vertically);

        /// <summary>
        /// Returns a bool rather than void, so the native side hands back a yes/no result here.
        /// Discarding it, as a bare statement call does, loses that information.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(34)]
        public virtual extern bool PrintImage();

        /// <summary>
        /// This is the sized variant of PrintImage. It takes int Width and Height, while
        /// PrintImageByInch at id 230 takes doubles, so an integer argument such as 4 binds here
        /// and never to the inch overload.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(35)]
        public virtual extern bool PrintImageBySize(int Width, int Height);

        /// <summary>
        /// For the call, the managed string is copied into a BSTR, and that BSTR is freed when the
        /// call returns. The native side therefore cannot keep the pointer. A null string arrives
        /// as a null BSTR, which is distinct from an empty one.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(36)]
        public virtual extern bool SaveAsBmp([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Same signature as SaveAsBmp and SaveAsPng: one BSTR path in and a bool out. Only the
        /// dispatch id, 37, separates it from them.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(37)]
        public virtual extern bool SaveAsGif([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Every SaveAs member in this class takes exactly one BSTR path and returns bool. The
        /// other SaveAs members are at ids 36, 37, 54, 55, 88 and 89.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(38)]
        public virtual extern bool SaveAsPng([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Parameterless and void like ConvertImageToBlackWhite. The bit-depth conversions at ids
        /// 225 to 228 follow the same empty pattern.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(39)]
        public virtual extern void ConvertImageToGrayScaled();

        /// <summary>
        /// Gives no result; any change can only be seen through later reads such as GetBpp or the
        /// pixel getters.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(40)]
        public virtual extern void ConvertImageToBlackWhite();

        /// <summary>
        /// ShiftX and ShiftY each take a single int. Shift at id 184 is a different member whose
        /// argument is a short.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(41)]
        public virtual extern void ShiftX(int X);

        /// <summary>
        /// Id 42 is the last member before the file-to-file conversions start at 43.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(42)]
        public virtual extern void ShiftY(int Y);

        /// <summary>
        /// Both paths are marshaled as independent BSTRs, source first and then destination.
        /// Passing them in the wrong order compiles, because both are plain strings.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(43)]
        public virtual extern bool ConvertToBmp([MarshalAs(UnmanagedType.BStr)] string SourcePath, [MarshalAs(UnmanagedType.BStr)] string DestinationPath);

        /// <summary>
        /// Same (source, destination) string pair and bool result as ConvertToBmp. The other
        /// members of this family are at ids 45, 51, 52, 86 and 87.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(44)]
        public virtual extern bool ConvertToGif([MarshalAs(UnmanagedType.BStr)] string SourcePath, [MarshalAs(UnmanagedType.BStr)] string DestinationPath);

        /// <summary>
        /// Like the other ConvertTo members, this takes both paths as arguments, so it does not
        /// need a path from LoadImage to act on.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(45)]
        public virtual extern bool ConvertToPng([MarshalAs(UnmanagedType.BStr)] string SourcePath, [MarshalAs(UnmanagedType.BStr)] string DestinationPath);

        /// <summary>
        /// Returns a 32-bit int for the (X, Y) position. GetPixelRed, GetPixelGreen and
        /// GetPixelBlue take the same argument order.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(46)]
        public virtual extern int GetPixelColor(int X, int Y);

        /// <summary>
        /// X comes before Y here as well, and both are int, so the coordinates use the same type as
        /// MoveTo and not the short type of DrawText.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(47)]
        public virtual extern int GetPixelRed(int X, int Y);

        /// <summary>
        /// Id 48 sits between GetPixelRed (47) and GetPixelBlue (49), in declaration order.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(48)]
        public virtual extern int GetPixelGreen(int X, int Y);

        /// <summary>
        /// Id 49 closes the pixel group. DrawText starts the text members at 50.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(49)]
        public virtual extern int GetPixelBlue(int X, int Y);

        /// <summary>
        /// The coordinates are short, not int. An int variable therefore needs a cast, and the cast
        /// wraps out-of-range values. For example, (short)40000 is 40000 − 65536 = −25536, so the
        /// control receives −25536.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(50)]
        public virtual extern void DrawText(short X, short Y, [MarshalAs(UnmanagedType.BStr)] string Text);

        /// <summary>
        /// Has the same (source, destination) BSTR pair and bool result as the other ConvertTo
        /// members.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(51)]
        public virtual extern bool ConvertToEmf([MarshalAs(UnmanagedType.BStr)] string SourcePath, [MarshalAs(UnmanagedType.BStr)] string DestinationPath);

        /// <summary>
        /// Id 52 follows ConvertToEmf (51). Crop at 53 breaks the run of conversions.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(52)]
        public virtual extern bool ConvertToWmf([MarshalAs(UnmanagedType.BStr)] string SourcePath, [MarshalAs(UnmanagedType.BStr)] string DestinationPath);

        /// <summary>
        /// The four ints are positional: Left, Top, Width, Height. Using named arguments keeps a
        /// call correct even if it is written in another order.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(53)]
        public virtual extern void Crop(int Left, int Top, int Width, int Height);

        /// <summary>
        /// Like SaveAsWmf at id 55, this takes one BSTR path and returns bool.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(54)]
        public virtual extern bool SaveAsEmf([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Id 55 is the last SaveAs member before the position getters start at 56.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(55)]
        public virtual extern bool SaveAsWmf([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Returns a double, while GetTiffXPos at id 130 returns an int. The two are not
        /// interchangeable without a conversion.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(56)]
        public virtual extern double GetImageXpos();

        /// <summary>
        /// This is the double-typed partner of GetImageXpos. Storing its result in an int needs an
        /// explicit cast, which drops the fraction.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(57)]
        public virtual extern double GetImageYpos();

        /// <summary>
        /// GetMouseXpos has id 58, but GetMouseYpos has id 61. GetTextFontCount and GetTextFont are
        /// declared between them, so the ids of the pair are not adjacent.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(58)]
        public virtual extern double GetMouseXpos();

        /// <summary>
        /// The count comes back as an int, but GetTextFont takes a short index. A loop such as for
        /// (int i = 0; i &lt; count; i++) has to pass (short)i, and any index above 32767 wraps to
        /// a negative number.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(59)]
        public virtual extern int GetTextFontCount();

        /// <summary>
        /// The returned BSTR is copied into a managed string and then freed by the marshaler. A
        /// null BSTR comes back as null, so callers that use string methods on the result must
        /// allow for null.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(60)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTextFont(short Index);

        /// <summary>
        /// Returns a double, like GetMouseXpos, despite being declared three ids after it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(61)]
        public virtual extern double GetMouseYpos();

        /// <summary>
        /// Unlike DrawText, this takes int coordinates, so an int variable can be passed without a
        /// cast.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(62)]
        public virtual extern void DrawWaterMarkText(int X, int Y, [MarshalAs(UnmanagedType.BStr)] string Text);

        /// <summary>
        /// Same (int, int, string) shape as DrawWaterMarkText; only id 63 tells them apart.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(63)]
        public virtual extern void DrawOutlineText(int X, int Y, [MarshalAs(UnmanagedType.BStr)] string Text);

        /// <summary>
        /// FillColor is a plain int with no ComAliasName, so the declaration records no color
        /// format for it. This differs from Blind and ColorTone, whose colors are uint values
        /// aliased to stdole.OLE_COLOR.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(64)]
        public virtual extern void DrawFillOutlineText(int X, int Y, [MarshalAs(UnmanagedType.BStr)] string Text, int FillColor);

        /// <summary>
        /// ShadowColor is likewise a bare int, and it comes after the text, matching the parameter
        /// order of DrawFillOutlineText.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(65)]
        public virtual extern void DrawShadowText(int X, int Y, [MarshalAs(UnmanagedType.BStr)] string Text, int ShadowColor);

        /// <summary>
        /// Void with no arguments. GetUndo at id 67 is the member that returns an int next to it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(66)]
        public virtual extern void Undo();

        /// <summary>
        /// The result is an int. The declaration does not say what range it takes.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(67)]
        public virtual extern int GetUndo();

        /// <summary>
        /// The selection is read through four separate int getters, at ids 68 to 71. Each call
        /// crosses into the native object on its own, so a selection that changes between calls can
        /// give values that do not belong together.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(68)]
        public virtual extern int GetSelectionLeft();

        /// <summary>
        /// The order runs Left, Top, Width, Height, the same order Crop takes its arguments. Values
        /// read here can therefore be passed straight to Crop(left, top, width, height).
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(69)]
        public virtual extern int GetSelectionTop();

        /// <summary>
        /// Another independent int getter; it returns the width of the selection as the native side
        /// reports it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(70)]
        public virtual extern int GetSelectionWidth();

        /// <summary>
        /// Id 71 ends the selection group.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(71)]
        public virtual extern int GetSelectionHeight();

        /// <summary>
        /// Parameterless and void. ZoomToFitByHeight at id 73 is its counterpart with the same
        /// signature.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(72)]
        public virtual extern void ZoomToFitByWidth();

        /// <summary>
        /// Id 73 follows ZoomToFitByWidth; the clipboard members start at 74.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(73)]
        public virtual extern void ZoomToFitByHeight();

        /// <summary>
        /// Returns nothing, so whether any data reached the clipboard is not reported through this
        /// call.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(74)]
        public virtual extern void CopyToClipboard();

        /// <summary>
        /// The same empty signature as CopyToClipboard. The HBITMAP variants at ids 173 and 174
        /// return an int instead.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(75)]
        public virtual extern void CopySelectionToClipboard();

        /// <summary>
        /// Returns an int position. GetHorzScrollBarPos is its horizontal counterpart at id 77.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(76)]
        public virtual extern int GetVertScrollBarPos();

        /// <summary>
        /// Read together with GetVertScrollBarPos, this gives the pair of values that
        /// SetScrollBarPos accepts as X and Y.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(77)]
        public virtual extern int GetHorzScrollBarPos();

        /// <summary>
        /// Takes and returns nothing, so whatever it saves stays inside the native object and is
        /// never handed to the caller.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(78)]
        public virtual extern void SaveScrollBarPos();

        /// <summary>
        /// Also parameterless, so it can only work on what the native object kept. The managed side
        /// passes nothing that could be restored.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(79)]
        public virtual extern void RestoreScrollBarPos();

        /// <summary>
        /// X comes first here, while the getters above are declared vertical first. Keep the
        /// argument order in mind when passing values read from them.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(80)]
        public virtual extern void SetScrollBarPos(int X, int Y);

        /// <summary>
        /// Takes four arguments: two BSTR paths, a BSTR Type and an int Page. The Type string is
        /// passed through unchanged, and nothing on the managed side checks which values are
        /// allowed.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(81)]
        public virtual extern bool ExportTiffPage([MarshalAs(UnmanagedType.BStr)] string SourcePath, [MarshalAs(UnmanagedType.BStr)] string DestinationPath, [MarshalAs(UnmanagedType.BStr)] string Type, int Page);

        /// <summary>
        /// The page is an int, and the name comes back as a BSTR-marshaled string that may be null.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(82)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffThumbnailName(int Page);

        /// <summary>
        /// Returns an int count and takes no input, so it reports on state already held by the
        /// native object.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(83)]
        public virtual extern int GetTiffThumbnailCount();

        /// <summary>
        /// Takes the path as its only input. GetTiffPageCountFromUrl at id 168 has the same shape
        /// but takes a URL string instead.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(84)]
        public virtual extern int GetTiffPageCount([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Takes the path plus an int width and height, and returns bool.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(85)]
        public virtual extern bool CreateTiffThumbnail([MarshalAs(UnmanagedType.BStr)] string FilePath, int Width, int Height);

        /// <summary>
        /// Follows the same source-then-destination pattern as the earlier conversions, at id 86.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(86)]
        public virtual extern bool ConvertToJpeg([MarshalAs(UnmanagedType.BStr)] string SourcePath, [MarshalAs(UnmanagedType.BStr)] string DestinationPath);

        /// <summary>
        /// Id 87, with the same BSTR pair and bool result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(87)]
        public virtual extern bool ConvertToTiff([MarshalAs(UnmanagedType.BStr)] string SourcePath, [MarshalAs(UnmanagedType.BStr)] string DestinationPath);

        /// <summary>
        /// Single BSTR path, bool result, like the other SaveAs members.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(88)]
        public virtual extern bool SaveAsJpeg([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Id 89 closes this save group; ClearImage follows.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(89)]
        public virtual extern bool SaveAsTiff([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Void and parameterless. HaveImage at id 232 is the bool member a caller can query
        /// afterwards.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(90)]
        public virtual extern void ClearImage();

        /// <summary>
        /// This is a third width getter. GetWidth (21), GetCurrentImageWidth (91) and
        /// GetTiffImageWidth (121) are distinct native members, each returning an int.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(91)]
        public virtual extern int GetCurrentImageWidth();

        /// <summary>
        /// The height counterpart at id 92; the Exif string getters start at 93.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(92)]
        public virtual extern int GetCurrentImageHeight();

        /// <summary>
        /// Like every Exif getter except GetExifISOSpeed, this returns its value as a
        /// BSTR-marshaled string. The text is handed over as-is, and nothing here parses it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(93)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifDateTimeDigitized();

        /// <summary>
        /// Again a string result that may be null, read from the native object with no arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(94)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifDateTimeOrig();

        /// <summary>
        /// String result. Any numeric conversion is left to the caller.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(95)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifExposureBias();

        /// <summary>
        /// String result; the id is 96.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(96)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifExposureProg();

        /// <summary>
        /// String result; the id is 97.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(97)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifExposureTime();

        /// <summary>
        /// String result; the id is 98.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(98)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifFlash();

        /// <summary>
        /// String result; the id is 99, immediately before the one short-typed Exif getter.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(99)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifFocalLength();

        /// <summary>
        /// This is the only Exif getter that returns a short instead of a string. The value is
        /// signed, so reading it as unsigned needs (ushort); for example, −1 becomes 65535.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(100)]
        public virtual extern short GetExifISOSpeed();

        /// <summary>
        /// The string results resume at id 101.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(101)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifLightSource();

        /// <summary>
        /// String result; the id is 102.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(102)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifMaxAperture();

        /// <summary>
        /// String result; the id is 103.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(103)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifMeteringMode();

        /// <summary>
        /// String result; the id is 104.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(104)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifUserComment();

        /// <summary>
        /// String result; the id is 105.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(105)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifColorSpace();

        /// <summary>
        /// String result; the id is 106.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(106)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifFNumber();

        /// <summary>
        /// String result; the id is 107.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(107)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifFPXVer();

        /// <summary>
        /// String result; the id is 108, the last Exif getter before the Tiff string getters.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(108)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifSceneType();

        /// <summary>
        /// The Tiff text getters at ids 109 to 118 all return strings. The matching setters at 135
        /// to 143 take one BSTR each.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(109)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffArtist();

        /// <summary>
        /// Pairs with SetTiffCopyright at id 136.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(110)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffCopyright();

        /// <summary>
        /// Pairs with SetTiffDateTime at id 143, and both move the value as a string rather than as
        /// a DateTime.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(111)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffDateTime();

        /// <summary>
        /// Pairs with SetTiffDescription at id 137.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(112)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffDescription();

        /// <summary>
        /// Pairs with SetTiffDocumentName at id 138.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(113)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffDocumentName();

        /// <summary>
        /// Pairs with SetTiffEquipMake at id 139.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(114)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffEquipMake();

        /// <summary>
        /// Pairs with SetTiffEquipModel at id 140.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(115)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffEquipModel();

        /// <summary>
        /// Pairs with SetTiffHostComputer at id 141.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(116)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffHostComputer();

        /// <summary>
        /// Pairs with SetTiffSoftwareUsed at id 142.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(117)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffSoftwareUsed();

        /// <summary>
        /// Returns a string, while the neighbouring numeric Tiff getters return short or int.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(118)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffBitsPerSample();

        /// <summary>
        /// Returns a short. The Tiff getters in this block mix short and int results, so check each
        /// member's type before storing its value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(119)]
        public virtual extern short GetTiffFillOrder();

        /// <summary>
        /// Returns an int, unlike the short-typed getters on either side of it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(120)]
        public virtual extern int GetTiffImageHeight();

        /// <summary>
        /// An int result, distinct from GetWidth and GetCurrentImageWidth.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(121)]
        public virtual extern int GetTiffImageWidth();

        /// <summary>
        /// A short result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(122)]
        public virtual extern short GetTiffOrientation();

        /// <summary>
        /// A short result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(123)]
        public virtual extern short GetTiffPredictor();

        /// <summary>
        /// Returns a string and has no matching setter in this class.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(124)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffPageName();

        /// <summary>
        /// A short result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(125)]
        public virtual extern short GetTiffPlanarConfig();

        /// <summary>
        /// A short result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(126)]
        public virtual extern short GetTiffResolutionUnit();

        /// <summary>
        /// An int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(127)]
        public virtual extern int GetTiffRowsPerStrip();

        /// <summary>
        /// An int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(128)]
        public virtual extern int GetTiffSamplesPerPixel();

        /// <summary>
        /// An int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(129)]
        public virtual extern int GetTiffSubfileType();

        /// <summary>
        /// An int result, whereas GetImageXpos returns a double.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(130)]
        public virtual extern int GetTiffXPos();

        /// <summary>
        /// An int resolution. GetHResolution at id 165 is a separate member, paired with the setter
        /// SetResolution.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(131)]
        public virtual extern int GetTiffXResolution();

        /// <summary>
        /// An int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(132)]
        public virtual extern int GetTiffYPos();

        /// <summary>
        /// An int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(133)]
        public virtual extern int GetTiffYResolution();

        /// <summary>
        /// An Exif string getter declared among the Tiff members, at id 134.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(134)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifFileSource();

        /// <summary>
        /// Each setter takes one BSTR and returns nothing, so no result reports whether the value
        /// was accepted. Reading it back through the matching getter is the way to check.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(135)]
        public virtual extern void SetTiffArtist([MarshalAs(UnmanagedType.BStr)] string Artist);

        /// <summary>
        /// The same single-BSTR, void shape as SetTiffArtist.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(136)]
        public virtual extern void SetTiffCopyright([MarshalAs(UnmanagedType.BStr)] string Copyright);

        /// <summary>
        /// Single BSTR in, nothing out.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(137)]
        public virtual extern void SetTiffDescription([MarshalAs(UnmanagedType.BStr)] string Description);

        /// <summary>
        /// Single BSTR in, nothing out.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(138)]
        public virtual extern void SetTiffDocumentName([MarshalAs(UnmanagedType.BStr)] string DocumentName);

        /// <summary>
        /// Single BSTR in, nothing out.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(139)]
        public virtual extern void SetTiffEquipMake([MarshalAs(UnmanagedType.BStr)] string EquipMake);

        /// <summary>
        /// Single BSTR in, nothing out.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(140)]
        public virtual extern void SetTiffEquipModel([MarshalAs(UnmanagedType.BStr)] string EquipModel);

        /// <summary>
        /// Single BSTR in, nothing out.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(141)]
        public virtual extern void SetTiffHostComputer([MarshalAs(UnmanagedType.BStr)] string HostComputer);

        /// <summary>
        /// Single BSTR in, nothing out.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(142)]
        public virtual extern void SetTiffSoftwareUsed([MarshalAs(UnmanagedType.BStr)] string SoftwareUsed);

        /// <summary>
        /// The parameter is a string named DateTime, which shadows nothing because the method has
        /// no body. The value is passed as text, not as a System.DateTime.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(143)]
        public virtual extern void SetTiffDateTime([MarshalAs(UnmanagedType.BStr)] string DateTime);

        /// <summary>
        /// Returns a string and sits among the Tiff members at id 144.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(144)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExifVer();

        /// <summary>
        /// GetTiffPageNumber (145) and GetCurrentPageNumber (169) are separate members, and both
        /// return an int.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(145)]
        public virtual extern int GetTiffPageNumber();

        /// <summary>
        /// An int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(146)]
        public virtual extern int GetTiffCompression();

        /// <summary>
        /// A short result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(147)]
        public virtual extern short GetTiffPhotoMetric();

        /// <summary>
        /// Returns void, so nothing in the result shows whether the load took effect. A caller has
        /// to query the object afterwards, for example through HaveImage or the size getters.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(148)]
        public virtual extern void LoadImage([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Void and parameterless, like the other fit and zoom members.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(149)]
        public virtual extern void FitToWindow();

        /// <summary>
        /// Takes no printer arguments, unlike PrintToPrintServer, and returns bool.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(150)]
        public virtual extern bool PrintToDefaultPrinter();

        /// <summary>
        /// The Ratio is a short, so an int ratio must be cast and wraps outside −32768 to 32767.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(151)]
        public virtual extern void LoadImageWithRatio([MarshalAs(UnmanagedType.BStr)] string FilePath, short Ratio);

        /// <summary>
        /// This is the int-sized variant. PrintToDefaultPrinterByInch at id 231 takes doubles.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(152)]
        public virtual extern bool PrintToDefaultPrinterBySize(int Width, int Height);

        /// <summary>
        /// Another void loader taking a single BSTR path.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(153)]
        public virtual extern void LoadTIF([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// Has the same (int, int) signature as Resize at id 29. Only the dispatch id separates
        /// them.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(154)]
        public virtual extern void VFPResize(int NewWidth, int NewHeight);

        /// <summary>
        /// Takes a path and returns bool.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(155)]
        public virtual extern bool CheckValidFormat([MarshalAs(UnmanagedType.BStr)] string FilePath);

        /// <summary>
        /// The page is an int, while LoadTiffPageWithRatio adds a short Ratio after it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(156)]
        public virtual extern void LoadTiffPage([MarshalAs(UnmanagedType.BStr)] string FilePath, int Page);

        /// <summary>
        /// The argument order is path, page, ratio. The page is an int and the ratio a short, so
        /// swapping them fails to compile unless a cast is added.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(157)]
        public virtual extern void LoadTiffPageWithRatio([MarshalAs(UnmanagedType.BStr)] string FilePath, int Page, short Ratio);

        /// <summary>
        /// The angle is an int, with no range enforced on the managed side.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(158)]
        public virtual extern void RotateByAngle(int Angle);

        /// <summary>
        /// The URL is passed as a plain BSTR, and no URI validation happens here.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(159)]
        public virtual extern void LoadImageFromUrl([MarshalAs(UnmanagedType.BStr)] string Url);

        /// <summary>
        /// URL first, then the int page, mirroring LoadTiffPage.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(160)]
        public virtual extern void LoadTiffPageFromUrl([MarshalAs(UnmanagedType.BStr)] string Url, int Page);

        /// <summary>
        /// All three strings are marshaled as separate BSTRs in the order server, user, password,
        /// and the result is a short.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(161)]
        public virtual extern short FtpLogin([MarshalAs(UnmanagedType.BStr)] string ServerName, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);

        /// <summary>
        /// Parameterless, returning a short like FtpLogin.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(162)]
        public virtual extern short FtpLogoff();

        /// <summary>
        /// Takes only the remote path. The server and credentials are not parameters here, so they
        /// come from state already held by the native object.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(163)]
        public virtual extern void LoadImageFromFtp([MarshalAs(UnmanagedType.BStr)] string RemoteFilePath);

        /// <summary>
        /// The horizontal value comes first; GetHResolution and GetVResolution read the two values
        /// back separately.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(164)]
        public virtual extern void SetResolution(int HResolution, int VResolution);

        /// <summary>
        /// An int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(165)]
        public virtual extern int GetHResolution();

        /// <summary>
        /// An int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(166)]
        public virtual extern int GetVResolution();

        /// <summary>
        /// X, Y and Degree are all short. IsClockwise is the last argument, so a call passes the
        /// text before the angle, for example DrawRotateText(10, 20, "A", 45, true).
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(167)]
        public virtual extern void DrawRotateText(short X, short Y, [MarshalAs(UnmanagedType.BStr)] string Text, short Degree, bool IsClockwise);

        /// <summary>
        /// The URL counterpart of GetTiffPageCount, with an int result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(168)]
        public virtual extern int GetTiffPageCountFromUrl([MarshalAs(UnmanagedType.BStr)] string Url);

        /// <summary>
        /// An int result read from the native object's state.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(169)]
        public virtual extern int GetCurrentPageNumber();

        /// <summary>
        /// Two BSTR names, server first and then printer, and a bool result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(170)]
        public virtual extern bool PrintToPrintServer([MarshalAs(UnmanagedType.BStr)] string PrintServerName, [MarshalAs(UnmanagedType.BStr)] string PrinterName);

        /// <summary>
        /// Adds an int Width and Height after the two names.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(171)]
        public virtual extern bool PrintToPrintServerBySize([MarshalAs(UnmanagedType.BStr)] string PrintServerName, [MarshalAs(UnmanagedType.BStr)] string PrinterName, int Width, int Height);

        /// <summary>
        /// Void and parameterless.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(172)]
        public virtual extern void PasteFromClipboard();

        /// <summary>
        /// The result is a 32-bit int, and that is the exact value the caller receives.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(173)]
        public virtual extern int CopyToHBITMAP();

        /// <summary>
        /// Same int result type as CopyToHBITMAP.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(174)]
        public virtual extern int CopySelectionToHBITMAP();

        /// <summary>
        /// Title setter at id 175, declared apart from the other Tiff setters at 135 to 143.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(175)]
        public virtual extern void SetTiffTitle([MarshalAs(UnmanagedType.BStr)] string Title);

        /// <summary>
        /// The matching getter at id 176 returns a string that may be null.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(176)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTiffTitle();

        /// <summary>
        /// The object is passed as an IUnknown pointer. A COM object passes its own interface, a
        /// managed object is exposed through a COM callable wrapper, and null becomes a null
        /// pointer.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(177)]
        public virtual extern void LoadImageFromDb([MarshalAs(UnmanagedType.IUnknown)] object Field);

        /// <summary>
        /// The path comes first, then the object, with the same IUnknown marshaling as
        /// LoadImageFromDb.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(178)]
        public virtual extern bool SaveImageToDb([MarshalAs(UnmanagedType.BStr)] string FilePath, [MarshalAs(UnmanagedType.IUnknown)] object Field);

        /// <summary>
        /// The filters from here to SoftGlow mostly take short settings. Each call is void, so no
        /// result reports how the value was used.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(179)]
        public virtual extern void Noisy(short Value);

        /// <summary>
        /// One short value, void.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(180)]
        public virtual extern void OilPaint(short Value);

        /// <summary>
        /// One short value, void.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(181)]
        public virtual extern void Splash(short Value);

        /// <summary>
        /// One short value, void.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(182)]
        public virtual extern void Posterize(short Value);

        /// <summary>
        /// Size comes before Depth, and both are short.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(183)]
        public virtual extern void Grid3D(short Size, short Depth);

        /// <summary>
        /// One short, which differs from ShiftX and ShiftY, whose argument is an int.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(184)]
        public virtual extern void Shift(short Value);

        /// <summary>
        /// Takes a double and then a bool. A literal such as 1 converts implicitly to double here.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(185)]
        public virtual extern void Lens(double Value, bool KeepBack);

        /// <summary>
        /// No arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(186)]
        public virtual extern void Cylinder();

        /// <summary>
        /// Two doubles, Whirl first and then Pinch.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(187)]
        public virtual extern void WhirlPinch(double Whirl, double Pinch);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(188)]
        public virtual extern void FractalTrace(short Value);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(189)]
        public virtual extern void Illusion(short Value);

        /// <summary>
        /// WaveLength comes before Amplitude, then the bool. Wave at id 191 has the same two shorts
        /// without the bool.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(190)]
        public virtual extern void Ripple(short WaveLength, short Amplitude, bool IsSine);

        /// <summary>
        /// Two shorts, in the same order as Ripple.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(191)]
        public virtual extern void Wave(short WaveLength, short Amplitude);

        /// <summary>
        /// Int coordinates, not short.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(192)]
        public virtual extern void LensFlare(int X, int Y);

        /// <summary>
        /// Three shorts in the order Angle, SquareSize, Curvature.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(193)]
        public virtual extern void TileReflection(short Angle, short SquareSize, short Curvature);

        /// <summary>
        /// No arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(194)]
        public virtual extern void Halftone();

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(195)]
        public virtual extern void EdgeDetect(short Value);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(196)]
        public virtual extern void Solarize(short Value);

        /// <summary>
        /// A single short named Type.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(197)]
        public virtual extern void Video(short Type);

        /// <summary>
        /// Width comes before Smooth, and both are short.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(198)]
        public virtual extern void InnerBevel(short Width, short Smooth);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(199)]
        public virtual extern void BlurZoom(short Value);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(200)]
        public virtual extern void BlurRadial(short Value);

        /// <summary>
        /// Horizontal comes before Vertical, and both are short.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(201)]
        public virtual extern void BlurGauss(short Horizontal, short Vertical);

        /// <summary>
        /// A short followed by a bool.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(202)]
        public virtual extern void BlurBox(short Value, bool CopyEdge);

        /// <summary>
        /// A short followed by a bool.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(203)]
        public virtual extern void BlurMotion(short Value, bool DirectionLeft);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(204)]
        public virtual extern void Sharp(short Value);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(205)]
        public virtual extern void Mosaic(short Value);

        /// <summary>
        /// No arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(206)]
        public virtual extern void AutoContrast();

        /// <summary>
        /// No arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(207)]
        public virtual extern void AutoColorEnhance();

        /// <summary>
        /// ComAliasName records that the type-library type is stdole.OLE_COLOR, while C# sees a
        /// uint. For an RGB OLE_COLOR the layout is 0x00BBGGRR, so pure red is 0x000000FF, or 255.
        /// (uint)ColorTranslator.ToOle(Color.Red) produces that value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(208)]
        public virtual extern void Blind(bool Vertical, short Width, short Opacity, [System.Runtime.InteropServices.ComAliasName("stdole.OLE_COLOR")] uint BlindColor);

        /// <summary>
        /// The value is a double and the Type a short. Contrast and Brightness take a short value
        /// instead.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(209)]
        public virtual extern void Gamma(double Value, short Type);

        /// <summary>
        /// Value comes before Type, and both are short.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(210)]
        public virtual extern void Contrast(short Value, short Type);

        /// <summary>
        /// Value comes before Type, and both are short.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(211)]
        public virtual extern void Brightness(short Value, short Type);

        /// <summary>
        /// Hue comes before Saturation.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(212)]
        public virtual extern void HueSaturation(short Hue, short Saturation);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(213)]
        public virtual extern void Emboss(short Value);

        /// <summary>
        /// One short value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(214)]
        public virtual extern void MedianFilter(short Value);

        /// <summary>
        /// The bool comes first, then Low, High and Type as shorts.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(215)]
        public virtual extern void ColorLevel(bool Auto, short Low, short High, short Type);

        /// <summary>
        /// The parameter shares the method's name, which C# allows. It uses the same OLE_COLOR
        /// layout as Blind.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(216)]
        public virtual extern void ColorTone([System.Runtime.InteropServices.ComAliasName("stdole.OLE_COLOR")] uint ColorTone);

        /// <summary>
        /// The bool comes first, then four shorts in the order Type, Red, Green, Blue.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(217)]
        public virtual extern void ColorBalance(bool PreLum, short Type, short Red, short Green, short Blue);

        /// <summary>
        /// Swing comes before Frequency.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(218)]
        public virtual extern void Ribbon(short Swing, short Frequency);

        /// <summary>
        /// Radius, Brightness and Contrast come in that order. The last two are shorts that share
        /// their names with methods, which does not conflict.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(219)]
        public virtual extern void SoftGlow(short Radius, short Brightness, short Contrast);

        /// <summary>
        /// SetBlue is declared before SetRed and SetGreen, so ids 220, 221 and 222 run blue, red,
        /// green, not red, green, blue.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(220)]
        public virtual extern void SetBlue(short Blue);

        /// <summary>
        /// One short value at id 221.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(221)]
        public virtual extern void SetRed(short Red);

        /// <summary>
        /// One short value at id 222.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(222)]
        public virtual extern void SetGreen(short Green);

        /// <summary>
        /// Takes a double.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(223)]
        public virtual extern void SetThreshold(double Threshold);

        /// <summary>
        /// No arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(224)]
        public virtual extern void Invert();

        /// <summary>
        /// The bit-depth conversions at ids 225 to 228 are parameterless. GetBpp at 229 returns a
        /// short that can be read afterwards.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(225)]
        public virtual extern void ConvertImageTo8BitGray();

        /// <summary>
        /// No arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(226)]
        public virtual extern void ConvertImageTo16Bit();

        /// <summary>
        /// No arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(227)]
        public virtual extern void ConvertImageTo24Bit();

        /// <summary>
        /// No arguments.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(228)]
        public virtual extern void ConvertImageTo32Bit();

        /// <summary>
        /// A short result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(229)]
        public virtual extern short GetBpp();

        /// <summary>
        /// The size is given as doubles, so fractional values such as 3.5 pass through unchanged.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(230)]
        public virtual extern bool PrintImageByInch(double Width, double Height);

        /// <summary>
        /// Same double pair as PrintImageByInch, with a bool result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(231)]
        public virtual extern bool PrintToDefaultPrinterByInch(double Width, double Height);

        /// <summary>
        /// Parameterless bool at id 232, the highest id in this class.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(232)]
        public virtual extern bool HaveImage();

        /// <summary>
        /// −552 is the standard OLE dispatch id DISPID_ABOUTBOX, which hosts use for an About
        /// command. That is why it stands outside the 21 to 232 run.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-552)]
        public virtual extern void AboutBox();

        // The events of _DTiffViewerEvents_Event, served by _DTiffViewerEvents_EventProvider.
        public virtual extern event _DTiffViewerEvents_ClickEventHandler Click;
        /// <summary>
        /// Like every event of this class, subscribing goes through the event provider. A handler
        /// runs only when the native object raises the matching member of _DTiffViewerEvents.
        /// </summary>
        public virtual extern event _DTiffViewerEvents_DblClickEventHandler DblClick;
        /// <summary>
        /// Extern like Click: the add and remove accessors have no managed body.
        /// </summary>
        public virtual extern event _DTiffViewerEvents_MouseDownEventHandler MouseDown;
        /// <summary>
        /// Extern event forwarded to the native source interface.
        /// </summary>
        public virtual extern event _DTiffViewerEvents_MouseMoveEventHandler MouseMove;
        /// <summary>
        /// Extern event forwarded to the native source interface.
        /// </summary>
        public virtual extern event _DTiffViewerEvents_MouseUpEventHandler MouseUp;
        /// <summary>
        /// Extern event forwarded to the native source interface.
        /// </summary>
        public virtual extern event _DTiffViewerEvents_ThumbnailProcessingEventHandler ThumbnailProcessing;
        /// <summary>
        /// This is the last event. Removing a handler that was never added goes through the same
        /// provider accessor.
        /// </summary>
        public virtual extern event _DTiffViewerEvents_ThumbnailCompleteEventHandler ThumbnailComplete;
    }
}
