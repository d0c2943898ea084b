/*
 * Enumerations for the panels' internal drawing, hit-test and layout states and for public
 * appearance, layout and behaviour options. Several enums give extra names to existing values, and
 * such aliases compare equal to their targets, so a switch over one of these enums can have only
 * one case label per value.
 */
using System;

namespace DataDynamics.SharpUI.Panels
{
	internal enum ButtonPart
	{
		None = 0,
		Text = 1,
		Image = 2,
		Frame = 4,
		All = 15,
		Normal = None,
		Hot = 1,
		Disabled = 2,
		Focused = 4,
		/// <summary>
		/// NormalOrHot is 0 | 1 = 1, so it equals both Hot and Text, and Hot, Disabled and Focused
		/// reuse the values of Text, Image and Frame.
		/// </summary>
		NormalOrHot = Normal | Hot
	}

	internal enum ScrollDirection
	{
		Forward = 0,
		Backward = 1,
		Both = 2,
		None = 3,
		Empty = 4,
		GroupHeader = 5,
		/// <summary>
		/// Group is an alias of GroupHeader (5), not a separate value.
		/// </summary>
		Group = GroupHeader
	}

	internal enum SizeMode
	{
		Auto = 0,
		Fixed = 1,
		Stretch = 2,
		OutsideClient = 3,
		Client = 4,
		InsideClient = 5,
		ClientArea = Client
	}

	internal enum ItemState
	{
		Normal = 0,
		Hot = 1,
		Pressed = 2,
		Disabled = 3,
		Selected = 4,
		NoWhere = 5,
		ItemSpace = 6,
		ButtonSpace = 7,
		UpButtonSpace = 8,
		DownButtonSpace = 9
	}

	internal enum SeparatorStyle
	{
		None = 0,
		Line = 1,
		Double = 2,
		Dotted = 3,
		Dashed = 4,
		Gradient = 5,
		Raised = 6,
		Sunken = 7,
		/// <summary>
		/// NoWhere is an alias of None (0).
		/// </summary>
		NoWhere = None,
		TabPage = 8,
		Border = 9,
		CloseButton = 10,
		FirstButton = 11,
		PreviousButton = 12,
		NextButton = 13,
		LastButton = 14
	}

	internal enum GroupKind
	{
		Header = 0,
		Content = 1,
		Footer = 2,
		Separator = 3,
		Trailer = 4,
		None = 5,
		ClientArea = Content,
		ClientRect = Content,
		CloseButton = 6,
		ExpandCollapseButton = 7,
		GroupImage = ExpandCollapseButton
	}

	internal enum PanelButtonState
	{
		Normal = 0,
		Disabled = 1,
		Hover = 2,
		Checked = 3,
		Pressed = 4
	}

	/// <summary>
	/// Its Center is 1, while TextAlignType's Center is 2, so casting one of these enums to the
	/// other does not keep the meaning.
	/// </summary>
	public enum AlignType
	{
		Near = 0,
		Center = 1,
		Far = 2
	}

	public enum AnimationType
	{
		None = 0,
		Slide = 1,
		Unfold = 2,
		Fade = 3
	}

	public enum PanelBorderStyle
	{
		/// <summary>
		/// Custom is -1, the one negative value here.
		/// </summary>
		Custom = -1,
		None = 0,
		Flat = 1,
		Shadow = 2,
		Embos = 3,
		Bevel = 4,
		SolidFrame = 5,
		Bubble = 6,
		BrushedMetal = 7,
		Film = 8,
		Liquid = 9
	}

	public enum ButtonBarOrientation
	{
		Vertical = 0,
		Horizontal = 1
	}

	public enum ButtonPosition
	{
		Near = 0,
		Far = 1
	}

	public enum CaptionAlignment
	{
		TopLeft = 0,
		TopCenter = 1,
		TopRight = 2,
		BottomLeft = 3,
		BottomCenter = 4,
		BottomRight = 5
	}

	public enum DisplayStyle
	{
		TextOnly = 0,
		ImageOnly = 1,
		TextAndImage = 2
	}

	public enum DragOption
	{
		None = 0,
		GroupDragging = 1,
		ContainerDragging = 2,
		ApplicationDragging = 3,
		/// <summary>
		/// SameGroupDragging equals GroupDragging (1), so the two select the same behaviour.
		/// </summary>
		SameGroupDragging = GroupDragging
	}

	public enum GroupLayoutType
	{
		Horizontal = 0,
		Vertical = 1
	}

	public enum ImagePosition
	{
		Near = 0,
		Far = 1,
		Above = 2,
		Below = 3
	}

	public enum ItemHighlightStyle
	{
		TextOnly = 0,
		ImageOnly = 1,
		TextAndImage = 2,
		Full = 3,
		None = 4
	}

	public enum LayoutType
	{
		List = 0,
		Horizontal = 1,
		Vertical = 2
	}

	public enum ScrollbarStyle
	{
		ScrollButtons = 0,
		Scrollbar = 1,
		ParentScrollButtons = 2
	}

	public enum SelectionType
	{
		None = 0,
		Single = 1,
		Multiple = 2
	}

	/// <summary>
	/// With Never at 0, testing (value &amp; ShowTabOptions.Never) is always 0, so Never can only
	/// be checked by comparing for equality.
	/// </summary>
	[Flags]
	public enum ShowTabOptions
	{
		Never = 0,
		Always = 1
	}

	/// <summary>
	/// Each button has its own bit, so several can be combined: CloseTab | NextTab = 1 | 8 = 9.
	/// </summary>
	[Flags]
	public enum TabButtons
	{
		None = 0,
		CloseTab = 1,
		FirstTab = 2,
		PreviousTab = 4,
		NextTab = 8,
		LastTab = 16
	}

	public enum TabPosition
	{
		Top = 0,
		Left = 1,
		Bottom = 2,
		Right = 3
	}

	public enum TabStyle
	{
		Tab = 0,
		Button = 1,
		/// <summary>
		/// Every name after Button is an alias of Tab (0), so choosing any of them gives the Tab
		/// style.
		/// </summary>
		Default = Tab,
		Standard = Tab,
		None = Tab,
		Ribbon = Tab,
		VsNetTabStyle = Tab,
		Office2003 = Tab
	}

	public enum TabsAlignment
	{
		Near = 0,
		Center = 1,
		Far = 2,
		Fit = 3
	}

	public enum TextAlignType
	{
		Near = 0,
		Far = 1,
		Center = 2
	}

	public enum VisualDragOption
	{
		LineDragTarget = 0,
		RectangleDragTarget = 1
	}
}
