using System;

namespace DataDynamics.Shared
{
	#region StyleProperties

	/// <summary>
	/// One bit for each style property. StyleData tracks the low 32 bits in its Low flag sets and
	/// the high 32 bits, shifted down by 32, in its High flag sets, so every property sits in the
	/// half whose setter marks it.
	/// </summary>
	[Flags]
	public enum StyleProperties : long
	{
		None						= 0,

		// Low half: colours, fill, margins, border widths and colours, font, format type.
		ForeColor					= 0x0000000000000001,
		BackColor					= 0x0000000000000002,
		BackAlphaLevel				= 0x0000000000000004,
		BackFillStyle				= 0x0000000000000008,
		BackHatchStyle				= 0x0000000000000010,
		BackCustomBrush				= 0x0000000000000020,
		BackImage					= 0x0000000000000040,
		BackImageAlignment			= 0x0000000000000080,
		BackColorBlending			= 0x0000000000000100,
		MarginLeftWidth				= 0x0000000000000200,
		MarginTopWidth				= 0x0000000000000400,
		MarginRightWidth			= 0x0000000000000800,
		MarginBottomWidth			= 0x0000000000001000,
		BorderLeftWidth				= 0x0000000000002000,
		BorderTopWidth				= 0x0000000000004000,
		BorderRightWidth			= 0x0000000000008000,
		BorderBottomWidth			= 0x0000000000010000,
		BorderLeftColor				= 0x0000000000020000,
		BorderTopColor				= 0x0000000000040000,
		BorderRightColor			= 0x0000000000080000,
		BorderBottomColor			= 0x0000000000100000,
		FontName					= 0x0000000000200000,
		FontSize					= 0x0000000000400000,
		FontBold					= 0x0000000000800000,
		FontItalic					= 0x0000000001000000,
		FontUnderline				= 0x0000000002000000,
		FontStrikeout				= 0x0000000004000000,
		FontGdiCharSet				= 0x0000000008000000,
		FormatType					= 0x0000000010000000,
		FormatCustom				= 0x0000000020000000,
		FormatTextAlignment			= 0x0000000040000000,
		FormatTextTrimming			= 0x0000000080000000,

		// High half: gradient, foreground image, border styles, corners, the rest of the format.
		BackGradientStyle			= 0x0000000100000000,
		BackGradientStartColor		= 0x0000000200000000,
		BackGradientMiddleColor		= 0x0000000400000000,
		BackGradientEndColor		= 0x0000000800000000,
		ForeImage					= 0x0000001000000000,
		ForeImageAlignment			= 0x0000002000000000,
		BorderLeftStyle				= 0x0000004000000000,
		BorderTopStyle				= 0x0000008000000000,
		BorderRightStyle			= 0x0000010000000000,
		BorderBottomStyle			= 0x0000020000000000,
		RoundedCorners				= 0x0000040000000000,
		RadiusX						= 0x0000080000000000,
		RadiusY						= 0x0000100000000000,
		FormatAlignmentCustom		= 0x0000200000000000,
		FormatDbNull				= 0x0000400000000000,
		FormatTrueText				= 0x0000800000000000,
		FormatFalseText				= 0x0001000000000000,
		FormatTrimStart				= 0x0002000000000000,
		FormatTrimEnd				= 0x0004000000000000,
		FormatWordWrap				= 0x0008000000000000,

		/// <summary>Every bit of both halves.</summary>
		All							= -1,

		// Names the input controls use.
		Underline = FontUnderline, Bold = FontBold, Italic = FontItalic, Strikeout = FontStrikeout,
		Name = FontName, FontFamily = FontName, GdiCharSet = FontGdiCharSet, NameOrCharSet = FontName | FontGdiCharSet,
		Size = FontSize, SizeInPoints = FontSize, FontWidth = FontSize, FontWeight = FontBold,
		FontStyle = FontBold | FontItalic | FontUnderline | FontStrikeout,
		FontData = FontName | FontSize | FontStyle | FontGdiCharSet,
		AlphaLevel = BackAlphaLevel, BackgroundAlignment = BackImageAlignment,
		BackOptions = BackAlphaLevel | BackFillStyle | BackHatchStyle | BackCustomBrush | BackImage | BackImageAlignment | BackColorBlending | BackGradientStyle | BackGradientStartColor | BackGradientMiddleColor | BackGradientEndColor,
		Color2 = BackGradientEndColor, Image = ForeImage, ImageAlignment = ForeImageAlignment,
		BorderWidth = BorderLeftWidth | BorderTopWidth | BorderRightWidth | BorderBottomWidth,
		BorderColor = BorderLeftColor | BorderTopColor | BorderRightColor | BorderBottomColor,
		Border = BorderWidth | BorderColor | BorderLeftStyle | BorderTopStyle | BorderRightStyle | BorderBottomStyle,
		TextAlignment = FormatTextAlignment, Alignment = FormatTextAlignment, TextTrimming = FormatTextTrimming, WordWrap = FormatWordWrap,
		CustomFormat = FormatCustom, Format = FormatType | FormatCustom,
		FormatInfo = FormatType | FormatCustom | FormatTextAlignment | FormatTextTrimming | FormatAlignmentCustom | FormatDbNull | FormatTrueText | FormatFalseText | FormatTrimStart | FormatTrimEnd | FormatWordWrap,
		// Values the styles here do not hold: no property is meant.
		ForeColorEmpty = None, BackColorEmpty = None, BackgroundTransparentColor = None, Tag = None, Shadow = None, ShadowColor = None,
		TextEffect = None, TypeAndEffect = None, UseTransparency = None, CustomCaption = None, StyleManagerProperties = None,
		Alpha = BackAlphaLevel, TransparencyModifier = BackAlphaLevel, Font = FontData, FontOptions = FontStyle, FontStrike = FontStrikeout,
		FontScale = FontSize, FontHeight = FontSize, FontUnit = FontSize, FontColor = ForeColor, FontAngles = None,
		BackgroundOptions = BackOptions, BackImageOptions = BackImage | BackImageAlignment,
		Margin = MarginLeftWidth | MarginTopWidth | MarginRightWidth | MarginBottomWidth, Margins = Margin, Padding = Margin, Space = Margin, Edges = Border,
		ContentAlignment = FormatTextAlignment, HorizontalAlignment = FormatTextAlignment, VerticalAlignment = FormatTextAlignment,
		LineAlignment = FormatTextAlignment, Trimming = FormatTextTrimming, FormatFlags = FormatWordWrap,
		ImageAlign = ForeImageAlignment, ImageAlpha = None, ImagePadding = None, ImageSpacing = None

	}

	#endregion

	#region Style value enums

	/// <summary>
	/// How one border side is drawn.
	/// </summary>
	public enum BorderStyle
	{
		None				= 0,
		Solid				= 1,
		Dashed				= 2,
		Dotted				= 3,
		Double				= 4,
		ThreeDOutset		= 5,
		ThreeDLightOutset	= 6,
		Inset				= 7,	// sunken: the left and top sides shaded, the right and bottom lit
		Etched				= 8,	// a groove: a shaded line, then a lit one
		Separator			= 9,	// a line on the bottom side only
		// The same styles under the names the control libraries use.
		Single = Solid, Custom = Solid, HasinBorders = Solid,
		Outset = ThreeDOutset, Raised = ThreeDOutset, ThreeDSimple = ThreeDLightOutset, InsetDouble = Inset,
		Flat = Solid, All = Solid, OutsetPen = Solid, InlineFilleted = Solid, Gradient = Solid, Gradient2 = Solid, Dash = Dashed
	}

	/// <summary>
	/// Sides of a rectangle; All combines the four.
	/// </summary>
	[Flags]
	public enum Borders
	{
		Left	= 1,
		Top		= 2,
		Right	= 4,
		Bottom	= 8,
		All		= Left | Top | Right | Bottom
	}

	/// <summary>
	/// Corners that are drawn rounded.
	/// </summary>
	[Flags]
	public enum RoundedCornerFlags
	{
		None		= 0,
		TopLeft		= 1,
		TopRight	= 2,
		BottomLeft	= 4,
		BottomRight	= 8
	}

	/// <summary>
	/// How the background of an element is filled.
	/// </summary>
	public enum FillStyle
	{
		None		= 0,
		Solid		= 1,
		Hatched		= 2,
		Gradient	= 3,
		Custom		= 4,
		GradientVertical	= 5,	// a top-to-bottom gradient
		// The same fills under the names the control libraries use.
		Default = Solid, False = Solid, HorizontalGradient = Gradient, Image = None,
		Single = Solid, Linear = Gradient, TwoColorHorzLinear = Gradient
	}

	/// <summary>
	/// Shape of a gradient fill. None gives a plain left-to-right gradient.
	/// </summary>
	public enum GradientStyle
	{
		None		= 0,
		Rectangular	= 1,
		Elliptical	= 2,
		Circular	= 3,

		// Names the input controls use.
		Linear = None, Reverse = 4

	}

	/// <summary>
	/// Whether a style's back color is blended with the color it is applied over. The value is
	/// kept in a 2-bit section, so it stays within 0..3.
	/// </summary>
	public enum ColorBlending
	{
		None	= 0,
		Blend	= 1
	}

	/// <summary>
	/// Placement of text in its layout rectangle: horizontal Near, Center or Far, then vertical
	/// Top, Center or Bottom.
	/// </summary>
	public enum Alignment
	{
		Default			= 0,
		NearTop			= 1,
		CenterTop		= 2,
		FarTop			= 3,
		NearCenter		= 4,
		CenterCenter	= 5,
		FarCenter		= 6,
		NearBottom		= 7,
		CenterBottom	= 8,
		FarBottom		= 9,

		// Names the input controls use.
		TopLeft = NearTop, Top = CenterTop, TopRight = FarTop, MiddleLeft = NearCenter, Middle = CenterCenter, MiddleCenter = CenterCenter,
		MiddleRight = FarCenter, BottomLeft = NearBottom, Bottom = CenterBottom, BottomRight = FarBottom,
		None = Default, NoAlignment = Default, Unknown = Default, Left = Default

	}

	/// <summary>
	/// Placement of an image: the nine Alignment positions, stretched to the area, or tiled.
	/// </summary>
	public enum ImageAlignment
	{
		Default			= 0,
		NearTop			= 1,
		CenterTop		= 2,
		FarTop			= 3,
		NearCenter		= 4,
		CenterCenter	= 5,
		FarCenter		= 6,
		NearBottom		= 7,
		CenterBottom	= 8,
		FarBottom		= 9,
		Stretch			= 10,
		Tile			= 11,

		// Names the input controls use.
		TopLeft = NearTop, TopCenter = CenterTop, TopRight = FarTop, MiddleLeft = NearCenter, MiddleCenter = CenterCenter,
		MiddleRight = FarCenter, BottomLeft = NearBottom, BottomCenter = CenterBottom, BottomRight = FarBottom,
		None = Default, OffSet = Default, StretchAll = Stretch, Fit = Stretch, TileFrame = Tile, TileCenter = Tile

	}

	/// <summary>
	/// Trims white space at the start or end of the formatted text. Kept in a 2-bit section.
	/// </summary>
	public enum TextTrimming
	{
		Disabled	= 0,
		Enabled		= 1
	}

	/// <summary>
	/// Whether the text wraps. Kept in a 2-bit section.
	/// </summary>
	public enum WordWrapping
	{
		Disabled	= 0,
		Enabled		= 1,
		// The same settings under the names the control libraries use.
		None = Disabled, Default = Disabled, False = Disabled, NoWrap = Disabled, Truncate = Disabled, Clip = Disabled,
		True = Enabled, Wrap = Enabled, WordBreak = Enabled, EmergencyBreak = Enabled
	}

	/// <summary>
	/// The formatter applied to a value before it is shown.
	/// </summary>
	public enum FormatType
	{
		Default	= 0,

		// Names the input controls use.
		General = Default, Normal = Default,
		Custom, CustomFormat = Custom, CustomWithMultiColumnCompatibility = Custom

	}

	/// <summary>
	/// The look of the controls a style manager serves.
	/// </summary>
	public enum UiFlatStyle
	{
		System	= 0,	// the look of the style manager, else the themed look where themes are supported
		Flat		= 1,
		Popup		= 2,
		Standard	= 3,
		Office2003	= 4,
		WindowsXP	= 5,	// the system's visual styles (XP themes)
		VisualStudio	= 6,
		Office2007	= 7,
		Outlook		= 8,
		Flat2000	= 9,
		Stanza		= 10,
		Custom		= 11,
		Default		= 12	// a control's own: the style manager's look, else the themed or the flat one
	}

	/// <summary>
	/// The events a style manager or style collection raises; an event fires only while all its
	/// bits are enabled.
	/// </summary>
	[Flags]
	public enum UiStyleEvents
	{
		None				= 0,
		StyleAdded			= 0x0001,
		StyleRemoved		= 0x0002,
		StylesCleared		= 0x0004,
		StyleDisposing		= 0x0008,
		StylesLoaded		= 0x0010,
		StyleChanged		= 0x0020,
		StyleNameChanging	= 0x0040,
		StyleNameChanged	= 0x0080,
		All					= 0x00FF
	}

	#endregion

	#region Delegates

	public delegate void UiStyleEventHandler(object sender, UiStyleEventArgs e);

	public delegate void UiStyleChangedEventHandler(object sender, UiStyleChangedEventArgs e);

	public delegate void UiStyleNameChangeEventHandler(object sender, UiStyleNameEventArgs e);

	#endregion
}

namespace DataDynamics.Shared.Design
{
	public delegate void ButtonDropDownEventHandler(object sender, ButtonDropDownEventArgs e);
}

namespace DataDynamics.InternalClasses
{
	/// <summary>
	/// What may be done with a node of the style tree.
	/// </summary>
	[System.Flags]
	public enum NodeBehaviors
	{
		None		= 0,
		CanDelete	= 1,
		CanCopy		= 2,
		CanCut		= 4,
		CanAddChild	= 8
	}

	/// <summary>
	/// The product whose evaluation banner ApplicationLicense shows.
	/// </summary>
	public enum ProductType
	{
		SharpUI	= 0,
		DataDynamics_ActiveReports	= 1,

		// The names the toolbars and the input controls use.
		SharpUIToolbars = SharpUI, RTClass = SharpUI
	}
}
