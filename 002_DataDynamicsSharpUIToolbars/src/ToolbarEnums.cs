namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The look of the bars, menus and panes. Each of the four styles has its own painter and
	/// colour set; the other names stand for one of them.
	/// </summary>
	public enum ToolbarStyles
	{
		OfficeXP,
		Office2000,
		Office2003,
		IE,
		Default = OfficeXP,
		Windows = Office2000,
		WindowsXP = IE
	}

	/// <summary>
	/// How a layout is written by SaveLayout and read by LoadLayout.
	/// </summary>
	public enum FileFormat
	{
		Xml,
		Binary
	}

	/// <summary>
	/// What SaveLayout and LoadLayout take: the bands with their tools (and the tool windows),
	/// the commands, and the recorded user changes.
	/// </summary>
	[System.Flags]
	public enum LayoutOptions
	{
		Tools = 1,
		Commands = 2,
		Differential = 4,
		Bands = Tools,
		ToolWindows = Tools
	}

	/// <summary>
	/// What raised a tool click.
	/// </summary>
	public enum GeneratedByTypes
	{
		None,
		ToolPress
	}

	public enum ToolHitTestValues
	{
		None,
		Normal,
		SubBandArea
	}

	public enum BandHitTestValues
	{
		Nothing,
		Tool,
		Border,
		GrabHandle,
		MoreTools,
		ExpandMenu,
		ScrollUp,
		ScrollDown,
		MdiIcon,
		MdiMinimize,
		MdiMaxRestore,
		MdiClose
	}

	public enum ToolState
	{
		Normal,
		Raised,
		Sunken,
		SunkenAway,
		SubBandDisplayed,
		Customize
	}

	public enum ToolOverflowTypes
	{
		DisplayMoreTools,
		WrapTools,
		Hide
	}

	public enum GrabHandleTypes
	{
		Default,
		None,
		Normal,
		Dot,
		Flat,
		IE,
		Slash,
		Stripe,
		XP,
		Office2003
	}

	public enum ToolCaptionStyles
	{
		Default,
		TextOnly,
		TextOnlyInMenus,
		IconAndText,
		IconOnly
	}

	public enum ToolAlignTypes
	{
		Near,
		Far,
		Above,
		Below
	}

	public enum AutoSizeTypes
	{
		None,
		Content,
		Spring
	}

	public enum VerticalDisplayTypes
	{
		Hide,
		Button,
		Stretch
	}

	public enum StaticToolTypes
	{
		Label,
		InsOvr,
		CAPS,
		NUM
	}

	public enum StaticBorderTypes
	{
		None,
		Solid,
		FaintSolid,
		Raised,
		Sunken
	}

	public enum ListToolDisplayTypes
	{
		Inline,
		PopupMenu,
		PopupToolbar
	}

	public enum PopupTypes
	{
		Menu,
		Toolbar
	}

	public enum PopupToolTypes
	{
		DropDown,
		SplitDropDown,
		MruSplitDropDown
	}

	/// <summary>
	/// How a tool of an MDI child's bar joins the parent's bar when the bars are merged.
	/// </summary>
	public enum MergeTypes
	{
		Add,
		Replace,
		MergeItems,
		Remove
	}

	/// <summary>
	/// The order is that of the animation names in the customize dialog's list.
	/// </summary>
	public enum MenuAnimationTypes
	{
		Default,
		Unfold,
		Slide,
		Fade,
		Random
	}

	public enum CurrentModeTypes
	{
		Normal,
		Customize,
		WhatsThisHelp
	}

	public enum EditTypes
	{
		ComboBox
	}

	public enum Edges
	{
		Top,
		Bottom,
		Left,
		Right
	}

	public enum DockDirections
	{
		Left,
		Right,
		Top,
		Bottom
	}

	/// <summary>
	/// Stands in the default-value attribute of a band's State.
	/// </summary>
	public enum BandState
	{
		Normal
	}

	/// <summary>
	/// The kind of value a recorded layout change holds; the other names are those its
	/// recorders pass for the same kinds.
	/// </summary>
	internal enum ToolbarFeature
	{
		generic,
		text,
		key,
		logical,
		dot_net_object,
		font,
		image,
		size,
		point,
		numerical,
		toolwindow,
		enum1,
		ToolWindowCollection,
		StringCollection,
		String = generic,
		Text = text,
		ChangeInfoString = text,
		Both = key,
		Boolean = logical,
		ChangeInfoBool = logical,
		Layout = logical,
		ContainerPane = logical,
		SkipUndo = logical,
		NeedRefresh1 = logical,
		Color = dot_net_object,
		Font = font,
		Image = image,
		ImageProperty = image,
		Standard = image,
		ChangeInfoBackgroundPicture = image,
		Size = size,
		DockedSize = size,
		Int = numerical,
		Move = numerical,
		SubBand = numerical,
		AdaptiveUI = numerical,
		NeedRefresh7 = numerical,
		Object = toolwindow,
		Enumeration = enum1,
		Appearance = enum1,
		ChangeInfoBackground = enum1,
		NeedRefresh2 = enum1
	}

	/// <summary>
	/// What a recorded layout change is about; the other names are those its recorders pass.
	/// </summary>
	internal enum ToolbarSizeMode
	{
		OwnerBarProperty,
		BandProperty,
		ToolProperty,
		ToolWindowProperty,
		StringCollection,
		ToolWindowItem,
		ToolCollection,
		BandCollection,
		ToolWindowCollection,
		UiToolbarManager = OwnerBarProperty,
		Band = BandProperty,
		Tool = ToolProperty,
		ToolWindow = ToolWindowProperty,
		BandCreation = StringCollection,
		ToolCreation = ToolWindowItem,
		ToolBandPlacement = ToolCollection,
		ToolWindowCreation = ToolWindowCollection
	}

	/// <summary>
	/// The navigation state of the bars: a tool's menu (Edit), a context menu (Menubar), a
	/// band's options (Button), an edit tool's list (ComboBox); the other names are those the
	/// navigation code uses for them.
	/// </summary>
	internal enum ToolbarDisplayMode
	{
		None,
		Edit,
		Menubar,
		Button,
		ComboBox,
		Keyboard,
		Undocking,
		Menu = Edit,
		MenuOpen = Edit,
		MenuActive = Edit,
		Dropdown = Edit,
		Expanded = Edit,
		ContextMenu = Menubar,
		Docked = Button,
		FullMenu = Button,
		FloatingMenu = Button,
		ForToolbar = ComboBox
	}

	/// <summary>
	/// The side a tool shares with its open drop-down.
	/// </summary>
	internal enum ToolbarLayoutMode
	{
		None,
		Top,
		Bottom,
		Left,
		Right,
		Down = Bottom
	}

	/// <summary>
	/// The state of a pane's caption buttons.
	/// </summary>
	internal enum ToolbarMessageKind
	{
		Visible,
		Down,
		Select,
		UpInDown,
		UpInSelect,
		Pressed,
		UpInUp,
		UpInMixed,
		CloseHot,
		PinHot,
		CollapseHot,
		ExpandHot,
		ClosePressed = Down,
		CloseEnabled = Down,
		PinPressed = Select,
		PinEnabled = Select,
		ExpandPressed = UpInDown,
		ExpandDown = UpInDown,
		ExpandEnabled = UpInDown,
		CollapsePressed = UpInSelect,
		CollapseDown = UpInSelect,
		CollapseEnabled = UpInSelect,
		CloseRaised = CloseHot,
		CloseHover = CloseHot,
		PinRaised = PinHot,
		PinHover = PinHot,
		CollapseRaised = CollapseHot,
		CollapseHover = CollapseHot,
		ExpandRaised = ExpandHot,
		ExpandHover = ExpandHot
	}

	/// <summary>
	/// The parts of the dock compass and the edge stickers.
	/// </summary>
	internal enum ToolItemKind
	{
		ClientCompass,
		ClientCompassMini,
		ClientCompassCenter,
		ClientCompassTop,
		ClientCompassBottom,
		ClientCompassLeft,
		ClientCompassRight,
		TitleSticker = ClientCompassCenter,
		TopSticker = ClientCompassTop,
		BottomSticker = ClientCompassBottom,
		LeftSticker = ClientCompassLeft,
		RightSticker = ClientCompassRight
	}

	internal enum ToolRowMode
	{
		Horizontal,
		Vertical,
		SplitHorizontal = Horizontal,
		SplitVertical = Vertical
	}

	/// <summary>
	/// Where a pane goes relative to another: beside it, or (the Add values) against the whole
	/// dock area. Fill, None, Yes and No are the names the tool windows store for the Add values.
	/// </summary>
	internal enum ToolbarGripStyle
	{
		Top,
		Bottom,
		Left,
		Right,
		AddTop,
		AddBottom,
		AddLeft,
		AddRight,
		None = AddTop,
		Fill = AddBottom,
		No = AddLeft,
		Yes = AddRight
	}

	/// <summary>
	/// How a pane is split off: beside a pane, or from AddTop on against the whole dock area.
	/// </summary>
	internal enum ToolDragState
	{
		Top,
		Bottom,
		Left,
		Right,
		AddTop,
		AddBottom,
		AddLeft,
		AddRight,
		DockTop = AddTop,
		DockBottom = AddBottom,
		DockLeft = AddLeft,
		DockRight = AddRight,
		None = AddTop,
		Fill = AddBottom,
		No = AddLeft,
		Yes = AddRight
	}

	/// <summary>
	/// The colour scheme of the Windows theme; the other names are those the painters test.
	/// </summary>
	internal enum DragSource
	{
		unknown,
		normal_color,
		homestead,
		metallic,
		Blue = normal_color,
		Olive = homestead,
		Silver = metallic,
		Classic = unknown,
		None = unknown,
		Office2003Blue = unknown,
		Office2007 = unknown,
		BlueOlive = unknown
	}

	/// <summary>
	/// The slack of a band in its row: Row to the left, Column to the right; Index is the band's row index.
	/// </summary>
	internal struct ToolbarPosition
	{
		internal int Row;
		internal int Column;
		internal int Index;
	}

	/// <summary>
	/// The state of a floating window's caption buttons, and of the window (Normal, Active).
	/// </summary>
	internal enum ToolWindowState
	{
		Normal,
		CloseHover,
		ClosePressed,
		OptionsHover,
		OptionsPressed,
		Active,
		Pressed = ClosePressed,
		Away = ClosePressed
	}

	/// <summary>
	/// Whether a floating window is where its band put it, or is being dragged.
	/// </summary>
	internal enum ToolbarAlignMode
	{
		Normal,
		Dragged
	}

	/// <summary>
	/// The edge of a floating window that is being dragged to resize it.
	/// </summary>
	internal enum ChannelSide
	{
		None,
		Top,
		Bottom,
		Left,
		Right
	}
}
