namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Drawing;
	using DataDynamics.Shared;
	using Forms = System.Windows.Forms;

	#region internal enum ItemState

	internal enum ItemState
	{
		Option0 = 0,
		Option1 = 1,
		Option2 = 2,
		Option3 = 3,

		// The parts of a slider a point can hit.
		None = Option0, Thumb = Option1, UpperBody = Option2, LowerBody = Option3
	}

	#endregion

	#region internal delegate void ItemEventHandler

	internal delegate void ItemEventHandler(object sender, ColorChangedEventArgs e);

	#endregion

	#region internal interface IScrollBarRenderer

	/// <summary>
	/// Exposes methods to draw the elements of a scroll bar.
	/// </summary>
	internal interface IScrollBarRenderer
	{
		/// <summary>
		/// Draws the track area of the scrollbar.
		/// </summary>
		/// <param name="g">A <see cref="Graphics"/> instance on which the entry should be drawn.</param>
		/// <param name="rc">The size and coordinates of the scrollbar and its elements.</param>
		/// <param name="style">The visual style of the track.</param>
		/// <param name="orientation">The orientation of the scrollbar.</param>
		/// <param name="drawState">The draw state of the track.</param>
		void DrawBackground(Graphics g, Rectangle rc, UiStyle style, Forms.Orientation orientation, DrawState drawState);
		/// <summary>
		/// Draws the scrollbar corner button.
		/// </summary>
		/// <param name="g">A <see cref="Graphics"/> instance on which the entry should be drawn.</param>
		/// <param name="rc">The size and coordinates of the scrollbar corner button.</param>
		/// <param name="style">The visual style of a button.</param>
		/// <param name="arrowGlyph">The orientation the arrow glyph points to.</param>
		/// <param name="drawState">The draw state of the first button.</param>
		void DrawButton(Graphics g, Rectangle rc, UiStyle style, ArrowGlyph arrowGlyph, DrawState drawState);
		/// <summary>
		/// Draws the scroll box area between arrows.
		/// </summary>
		/// <param name="g">A <see cref="Graphics"/> instance on which the entry should be drawn.</param>
		/// <param name="rc">The size and coordinates of the scrollbar scroller.</param>
		/// <param name="style">The visual style of the thumb.</param>
		/// <param name="orientation">The orientation of the scrollbar.</param>
		/// <param name="drawState">The draw state of the thumb.</param>
		void DrawThumb(Graphics g, Rectangle rc, UiStyle style, Forms.Orientation orientation, DrawState drawState);
		/// <summary>
		/// Draws the scroll page area between arrows.
		/// </summary>
		/// <param name="g">A <see cref="Graphics"/> instance on which the entry should be drawn.</param>
		/// <param name="rc">The size and coordinates of the scrollbar page.</param>
		/// <param name="style">The visual style of the page.</param>
		/// <param name="orientation">The orientation of the scrollbar.</param>
		/// <param name="drawState">The draw state of the page.</param>
		void DrawPage(Graphics g, Rectangle rc, UiStyle style, Forms.Orientation orientation, DrawState drawState);
	}

	#endregion

	#region internal enum PartFlags

	[Flags]
	internal enum PartFlags
	{
		None	= 0x00000000,  
		Flag1	= 0x00000001,  
		Flag2	= 0x00000002,  
		Flag4	= 0x00000004,  
		Flag8	= 0x00000008,  
		/// <summary>
		/// Flag12 is the combination Flag4 | Flag8.
		/// </summary>
		Flag12	= 0x0000000C,  
		Flag16	= 0x00000010,  
		Flag32	= 0x00000020,
		/// <summary>
		/// Flag47 covers every bit in All except Flag16.
		/// </summary>
		Flag47	= 0x0000002F,  
		/// <summary>
		/// All is the union of the six single-bit flags, 0x3F.
		/// </summary>
		All		= 0x0000003F,

		Hot = Flag2, Focused = Flag4, Disabled = Flag8
	}

	#endregion

	#region internal enum DisplayMode

	internal enum DisplayMode
	{
		Mode1 = 0x00000001,

		Overflow = Mode1
	}

	#endregion

	#region internal enum ScrollPart

	internal enum ScrollPart
	{
		Value0 = 0,
		Value1 = 1,
		Value2 = 2,
		Value3 = 3
	}

	#endregion

	#region internal interface ICheckBoxRenderer

	/// <summary>
	/// Exposes methods to draw a check box.
	/// </summary>
	internal interface ICheckBoxRenderer
	{
		/// <summary>
		/// Draws the background area of the check box.
		/// </summary>
		/// <param name="g">A <see cref="Graphics"/> instance on which the entry should be drawn.</param>
		/// <param name="rc">The size and coordinates of the control.</param>
		/// <param name="s">The text to be drawn.</param>
		/// <param name="style">The visual style of the check box.</param>
		/// <param name="drawState">The draw state of the check box.</param>
		void	DrawBackground(Graphics g, Rectangle rc, string s, UiStyle style, DrawState drawState);
		/// <summary>
		/// Draws a check box itself.
		/// </summary>
		/// <param name="g">A <see cref="Graphics"/> instance on which the entry should be drawn.</param>
		/// <param name="rc">The size and coordinates of the control.</param>
		/// <param name="style">The visual style of the control.</param>
		/// <param name="backColor">The background color of the control.</param>
		/// <param name="checkState">The exact check state of the check box.</param>
		/// <param name="drawState">The draw state of the check box.</param>
		void	DrawCheckBox(Graphics g, Rectangle rc, UiStyle style, Color backColor, Forms.CheckState checkState, DrawState drawState);
	}

	#endregion

	#region internal interface IProgressBarRenderer

	/// <summary>
	/// Exposes methods to draw a progress bar.
	/// </summary>
	internal interface IProgressBarRenderer
	{
		/// <summary>
		/// Draws the progress bar border.
		/// </summary>
		/// <param name="g">A <see cref="Graphics"/> instance on which the entry should be drawn.</param>
		/// <param name="backStyle">The visual style of the progress bar border area.</param>
		/// <param name="progressStyle">The visual style of the progress area.</param>
		/// <param name="rc">The size and coordinates of the control.</param>
		/// <param name="orientation">An orientation of the progress bar.</param>
		/// <param name="percent">The percent value of the progress.</param>
		void DrawProgressBar(Graphics g, UiStyle backStyle, UiStyle progressStyle, Rectangle rc, Forms.Orientation orientation, int percent);
		/// <summary>
		/// Draws the progress percent text.
		/// </summary>
		/// <param name="g">A <see cref="Graphics"/> instance on which the entry should be drawn.</param>
		/// <param name="rc">The size and coordinates of the control.</param>
		/// <param name="progressStyle">The visual style of the progress area text.</param>
		/// <param name="backStyle">The visual style of the non-progress area text.</param>
		/// <param name="orientation">An orientation of the progress bar.</param>
		/// <param name="percent">The percent value of the progress.</param>
		void DrawText(Graphics g, Rectangle rc, UiStyle progressStyle, UiStyle backStyle, Forms.Orientation orientation, int percent);
	}
		
	#endregion

	#region internal enum HeaderPart

	internal enum HeaderPart
	{
		Part0 = 0,
		Part1 = 1,
		Part2 = 2,
		Part3 = 3,
		Part4 = 4,
		Part5 = 5,

		// The parts of a scroll bar a point can hit.
		None = Part0, LowerRightArrow = Part1, UpperLeftArrow = Part2, LowerRightTrack = Part3, UpperLeftTrack = Part4, Thumb = Part5
	}

	#endregion HeaderPart

	#region internal enum HeaderPosition

	/// <summary>
	/// These are flags, so positions can be combined. Position0 means none is set.
	/// </summary>
	[Flags]
	internal enum HeaderPosition
	{
		Position0 = 0,
		Position1 = 1,
		Position2 = 2,
		Position4 = 4,

		// Which arrows a month's header shows: the left one, the right one, any at all.
		Left = Position1, Right = Position2, Visible = Position4,
		SingleCalendar = Left | Right | Visible, FirstInRow = Left | Visible, LastInRow = Right | Visible,
		MiddleInRow = Visible, NotFirstInRow = Position0
	}

	#endregion

	#region internal interface IColorDropDown

	/// <summary>
	/// Represents a color drop-down panel.
	/// </summary>
	internal interface IColorDropDown
	{
		/// <summary>
		/// Gets or sets the current color of the panel.
		/// </summary>
		Color	PanelColor{get; set;}

		/// <summary>
		/// Shows the panel.
		/// </summary>
		void	Show();
		/// <summary>
		/// Hides the panel.
		/// </summary>
		void	Hide();
		/// <summary>
		/// Loads the panel components into the parent control.
		/// </summary>
		void	Load(Forms.Control parent);

		/// <summary>
		/// Gets or sets the title of the panel.
		/// </summary>
		string	PanelTitle{get; set;}

		/// <summary>
		/// Sets the current color.
		/// </summary>
		bool	SetCurrentColor(Color color);

		/// <summary>
		/// Performs the special operations on user input.
		/// </summary>
		/// <param name="keyData">One of the System.Windows.Forms.Keys values that represents the key to process.</param>
		/// <returns>Returns <b>true</b> if the keyboard message is processed; otherwise <b>false</b>.</returns>
		/// <seealso cref="Forms.Control.ProcessKeyPreview"/>
		bool ProcessKey(Forms.Keys keyData);
		
		/// <summary>
		/// Gets or sets the bounds of the panel.
		/// </summary>
		Rectangle PanelBounds{get; set;}

		/// <summary>
		/// Gets or sets the visual style of the panel.
		/// </summary>
		UiFlatStyle FlatStyle{get; set;}
			
		/// <summary>
		/// Gets or sets user data associated with the panel.
		/// </summary>
		object Tag{get; set;}

		/// <summary>
		/// Sets the host that is notified of events such as color changing. 
		/// </summary>
		IColorPickerHost Host{set;}
	}

	#endregion

	#region internal interface ICalendarRenderer

	internal interface ICalendarRenderer
	{
		void Dispose();
		void DrawCalendarCell(Graphics g, CalendarDay cc, string text);
		void DrawCalendarCell(Graphics g, CalendarDay cc);
	}

	#endregion

	#region internal interface ITextBackgroundRenderer

	internal interface ITextBackgroundRenderer
	{
		void DrawBackground(Graphics g, Rectangle rc, string s, UiStyle style, DrawState drawState);
	}

	#endregion

	#region internal interface IHeaderRenderer

	internal interface IHeaderRenderer
	{
		void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState);
		void DrawHeader(Graphics g, Rectangle rc, string s, UiStyle style, HeaderPosition position, DrawState drawState);
	}

	#endregion

	#region internal interface ISliderRenderer

	internal interface ISliderRenderer
	{
		void DrawSlider(Graphics g, DrawState thumbDrawState);
		void UpdatePosition(Forms.MouseEventArgs mouseEvent);
		Rectangle TrackBounds{get;}
		Rectangle ThumbBounds{get;}
		int ThumbLength{get;}
		Rectangle TrackRegion{get;}
		int ThumbOffset{get;}
		UiFlatStyle FlatStyle{get; set;}
	}

	#endregion

	#region internal interface IScrollBarLayout

	internal interface IScrollBarLayout
	{
		void DrawScrollBar(Graphics g, DrawState firstArrowDrawState, DrawState secondArrowDrawState, DrawState thumbDrawState);
		void UpdatePosition(Forms.MouseEventArgs mouseEvent);
		Rectangle FirstArrowBounds{get;}
		Rectangle SecondArrowBounds{get;}
		Rectangle ThumbBounds{get;}
		Rectangle TrackBounds{get;}
		int ThumbLength{get;}
		Rectangle PageBounds{get;}
		int PageLength{get;}
		UiFlatStyle FlatStyle{get; set;}
		ScrollBarMode Mode{get; set;}
	}

	#endregion

	#region internal enum ButtonPart

	internal enum ButtonPart
	{
		Step0 = 0,
		Step1 = 1,
		Step2 = 2,
		Step3 = 3,
		Step4 = 4,
		Step5 = 5,

		// The kinds of calendar cells.
		Normal = Step0, CurrentMonth = Step0, Selected = Step1, InFocus = Step1, PreviousMonth = Step2, NextMonth = Step3,
		WeakDay = Step4, DayCaption = Step4, Week = Step5, WeekCaption = Step5
	}

	#endregion

	#region internal interface ITrackBarRenderer

	internal interface ITrackBarRenderer
	{
		void DrawBackground(Graphics g, Rectangle rc, UiStyle style, Forms.Orientation orientation, DrawState drawState);
		void DrawTrack(Graphics g, Rectangle rc, UiStyle style, Forms.Orientation orientation, DrawState drawState);
		void DrawThumb(Graphics g, Rectangle rc, UiStyle style, Forms.Orientation orientation, DrawState drawState);
	}

	#endregion

	#region internal enum ControlPart

	internal enum ControlPart
	{
		Part0 = 0,
		Part1 = 1,
		Part2 = 2,
		Part3 = 3,
		Part4 = 4,
		Part5 = 5,
		Part6 = 6,
		Part7 = 7,
		Part8 = 8,
		Part9 = 9
	}

	#endregion

	#region internal enum ScrollBarMode

	internal enum ScrollBarMode
	{
		Mode0 = 0,
		Mode1 = 1,
		Mode2 = 2,

		// The page of a scroll bar's track being paged.
		None = Mode0, First = Mode1, LowerRightTrack = Mode1, Second = Mode2, UpperLeftTrack = Mode2
	}

	#endregion

	#region internal interface ISpinButtonRenderer

	internal interface ISpinButtonRenderer
	{
		void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState);
		void DrawButton(Graphics g, Rectangle rc, UiStyle style, SpinButton spinButton, DrawState drawState);
	}

	#endregion

	#region internal interface IColorPickerHost

	internal interface IColorPickerHost
	{
		void OnColorChanged(Color newColor);
		void OnClose();
		void OnOpenColorDialog(Color currentColor);
	}

	#endregion

	#region internal interface ITabViewRenderer

	internal interface ITabViewRenderer
	{
		void DrawTabView(Graphics g, Rectangle rc, TabPageCollection tpc, UiControlStyle styleSheet);
	}

	#endregion

	#region internal enum MessageCode

	internal enum MessageCode
	{
		Code256 = 256,

		/// <summary>
		/// This shares the value 256 with Code256, so either name may appear when the value is
		/// turned back into text.
		/// </summary>
		Code256B = 256,

		Code257 = 257,

		Code258 = 258,

		Code259 = 259,

		Code260 = 260,

		Code261 = 261,

		Code262 = 262,

		Code263 = 263,

		Code265 = 265,

		/// <summary>
		/// This is an alias of Code265 with the same value.
		/// </summary>
		Code265B = 265
	}

	#endregion MessageCode

	#region internal enum BorderEdges

	[Flags]
	internal enum BorderEdges
	{
		Edge1 = 0x00000001,  
		
		Edge2 = 0x00000002,

		Edge4 = 0x00000004,
		
		Edge8 = 0x00000008,
		
		/// <summary>
		/// This is the union of the four edge bits, so masking with it keeps only defined edges.
		/// </summary>
		AllEdges = 0x0000000F,

		Left = Edge1, Top = Edge2, Right = Edge4, Bottom = Edge8, All = AllEdges
	}

	#endregion
}

namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.ComponentModel;
	using Forms = System.Windows.Forms;

	/// <summary>
	/// Specifies the direction in which the combo arrow is displayed.
	/// </summary>
	[Description("Specifies the direction in which the combo arrow is displayed.")]
	public enum ArrowGlyph
	{
		/// <summary>
		/// The arrow is directed up.
		/// </summary>
		Up,
		/// <summary>
		/// The arrow is directed down.
		/// </summary>
		Down,
		/// <summary>
		/// The arrow is directed left.
		/// </summary>
		Left,
		/// <summary>
		/// The arrow is directed right.
		/// </summary>
		Right,
		/// <summary>
		/// No arrow is shown.
		/// </summary>
		None
	}

	/// <summary>
	/// Specifies the alignment for a combo button.
	/// </summary>
	[Description("Specifies the alignment for a combo button.")]
	public enum ButtonAlignment
	{
		/// <summary>
		/// The button is shown on the left.
		/// </summary>
		Left,
		/// <summary>
		/// The button is shown on the right.
		/// </summary>
		Right
	}

	/// <summary>
	/// Specifies the part of the UiCalendar control the user has clicked.
	/// </summary>
	[Description("Specifies the part of the UiCalendar control the user has clicked.")]
	public enum CalendarHitTestInfo
	{
		/// <summary>
		/// Mouse position has been outside a calendar area.
		/// </summary>
		Nowhere,
		/// <summary>
		/// A day cell has been pressed.
		/// </summary>
		Date,
		/// <summary>
		/// A header button has been pressed.
		/// </summary>
		Button,
		/// <summary>
		/// The calendar header has been pressed.
		/// </summary>
		Header
	}

	/// <summary>
	/// Specifies visible control panels for the UiColorCombo control.
	/// </summary>
	[Description("Specifies visible control panels for the UiColorCombo control.")]
	[Flags]
	public enum ColorPanels
	{
		/// <summary>
		/// Custom panel is visible.
		/// </summary>
		Custom		= 0x00000001,
		/// <summary>
		/// Websafe panel is visible.
		/// </summary>
		Web			= 0x00000002,
		/// <summary>
		/// System panel is visible.
		/// </summary>
		System		= 0x00000004,
		/// <summary>
		/// HoneyComb panel is visible.
		/// </summary>
		HoneyComb	= 0x00000008,

		None = 0, Default = Custom | Web | System
	}

	/// <summary>
	/// Specifies the border style for a control.
	/// </summary>
	[Description("Specifies the border style for a control.")]
	public enum ControlBorderStyle
	{
		/// <summary>
		/// No border.
		/// </summary>
		None,
		/// <summary>
		/// A single-line border.
		/// </summary>
		FixedSingle
	}

	/// <summary>
	/// Specifies a type of a button for a UiTextBox control.
	/// </summary>
	[Description("Specifies a type of a button for a UiTextBox control.")]
	public enum ControlButtonType
	{
		/// <summary>
		/// A down-button combo type.
		/// </summary>
		ComboDown,
		/// <summary>
		/// A up-button combo type.
		/// </summary>
		ComboUp,
		/// <summary>
		/// A left-button combo type.
		/// </summary>
		ComboLeft,
		/// <summary>
		/// A right-button combo type.
		/// </summary>
		ComboRight,
		/// <summary>
		/// A standard button.
		/// </summary>
		Button,
		/// <summary>
		/// A spin button.
		/// </summary>
		SpinButtons,
		/// <summary>
		/// An ellipsis button.
		/// </summary>
		Ellipse,
		/// <summary>
		/// A delete button.
		/// </summary>
		Delete,
		/// <summary>
		/// An OK button.
		/// </summary>
		OK,
		/// <summary>
		/// A plus button.
		/// </summary>
		Plus,
		/// <summary>
		/// A minus button.
		/// </summary>
		Minus,
		/// <summary>
		/// A default check-box button.
		/// </summary>
		CheckBox,
		/// <summary>
		/// A default radio button.
		/// </summary>
		RadioButton
	}

	/// <summary>
	/// Specifies the draw state for a control.
	/// </summary>
	[Description("Specifies the draw state for a control.")]
	public enum DrawState
	{
		/// <summary>
		/// The control is in the normal state.
		/// </summary>
		Normal,
		/// <summary>
		/// The control is in the focused state.
		/// </summary>
		Focused,
		/// <summary>
		/// The control is in the hot state.
		/// </summary>
		Hot,
		/// <summary>
		/// The control is in the disabled state.
		/// </summary>
		Disabled
	}

	/// <summary>
	/// Specifies whether the current list item has the focus rectangle.
	/// </summary>
	[Description("Specifies whether the current list item has the focus rectangle.")]
	public enum FocusRectangle
	{
		/// <summary>
		/// Hides the indicator.
		/// </summary>
		None,
		/// <summary>
		/// Shows the indicator.
		/// </summary>
		Dotted
	}

	/// <summary>
	/// Specifies how list items are displayed in a UiListBox control.
	/// </summary>
	[Description("Specifies how list items are displayed in a UiListBox control.")]
	public enum ListBoxView
	{
		/// <summary>
		/// Items are displayed as string.
		/// </summary>
		ListBox,
		/// <summary>
		/// Items are displayed like check boxes.
		/// </summary>
		CheckBoxList,
		/// <summary>
		/// Items are displayed like radio buttons.
		/// </summary>
		RadioButtonList
	}

	/// <summary>
	/// Specifies whether or not literal characters are included when doing a cut or copy command.
	/// </summary>
	[Description("Specifies whether or not literal characters are included when doing a cut or copy command.")]
	public enum MaskEditClipMode
	{
		/// <summary>
		/// Operations are performed with literals.
		/// </summary>
		IncludeLiterals,
		/// <summary>
		/// Operations are performed without literals.
		/// </summary>
		ExcludeLiterals
	}

	/// <summary>
	/// Specifies how a prompt is displayed for UiTextBox control.
	/// </summary>
	[Description("Specifies how a prompt is displayed for UiTextBox control.")]
	public enum MaskEditShowPrompt
	{
		/// <summary>
		/// Shows the prompt character when the control is focused.
		/// </summary>
		ShowPromptFocused,
		/// <summary>
		/// Shows the prompt character always.
		/// </summary>
		ShowPromptAlways,
		/// <summary>
		/// Always hides the prompt.
		/// </summary>
		HidePrompt
	}

	/// <summary>
	/// Specifies how the elements of a control are drawn.
	/// </summary>
	[Description("Specifies how the elements of a control are drawn.")]
	public enum OwnerDrawMode
	{
		/// <summary>
		/// The elements are drawn by the operating system.
		/// </summary>
		Normal,
		/// <summary>
		/// The elements are drawn by the user.
		/// </summary>
		OwnerDraw
	}

	/// <summary>
	/// Indicates how a combo button will be shown.
	/// </summary>
	[Description("Indicates how a combo button will be shown.")]
	public enum ShowButton
	{
		/// <summary>
		/// Hides the button always.
		/// </summary>
		HideButton,
		/// <summary>
		/// Shows the button when the control is focused.
		/// </summary>
		ShowButtonFocused,
		/// <summary>
		/// Shows the button always.
		/// </summary>
		ShowButtonAlways,

		ShowButtonNever = HideButton, None = HideButton, Default = ShowButtonAlways
	}

	/// <summary>
	/// Specifies when a special date will appear for a UiCalendar control.
	/// </summary>
	[Description("Specifies when a special date will appear for a UiCalendar control.")]
	public enum SpecialDateFrequency
	{
		/// <summary>
		/// Once.
		/// </summary>
		Once,
		/// <summary>
		/// Monthly.
		/// </summary>
		Monthly,
		/// <summary>
		/// Annually.
		/// </summary>
		Annually
	}

	/// <summary>
	/// Specifies whether or not a control button is a spin button.
	/// </summary>
	[Description("Specifies whether or not a control button is a spin button.")]
	public
	enum SpinButton
	{
		/// <summary>
		/// No spin buttons.
		/// </summary>
		None,
		/// <summary>
		/// The button is up spin button.
		/// </summary>
		UpperButton,
		/// <summary>
		/// The button is low spin button.
		/// </summary>
		LowerButton
	}

	/// <summary>
	/// Provides access to proceeding user input for input controls.
	/// </summary>
	public interface IProcessKey
	{
		/// <summary>
		/// Determines whether the specified key is a regular input key or a special key that requires preprocessing.
		/// </summary>
		/// <param name="keyData">One of the System.Windows.Forms.Keys values.</param>
		/// <returns>Returns <b>true</b> if the specified key is a regular input key; otherwise, <b>false</b>.</returns>
		bool IsInputKey(Forms.Keys keyData);
		/// <summary>
		/// Processes a dialog key.
		/// </summary>
		/// <param name="keyData">One of the System.Windows.Forms.Keys values that represents the key to process.</param>
		/// <returns>Returns <b>true</b> if the key was processed by the control; otherwise, <b>false</b>.</returns>
		bool ProcessDialogKey(Forms.Keys keyData);
	}

	/// <summary>
	/// Provides access to the visual style collection for a control at design time.
	/// </summary>
	public interface IStyleDesigner
	{
		/// <summary>
		/// Gets a visual style collection for a control at the time of design.
		/// </summary>
		[Description("The collection of control's visual styles.")]
		UiControlStylesBase ControlStyles{get;}
	}

	/// <summary>
	/// Represents the method that handles a cancelable event of a UiPictureCombo control.
	/// </summary>
	public delegate void PictureComboCancelEventHandler(object sender, PictureComboCancelEventArgs e);

	/// <summary>
	/// Specifies draw direction for a UiBarCode control.
	/// </summary>
	[Description("Specifies draw direction for a UiBarCode control.")]
	public enum BarCodeDirection
	{
		/// <summary>
		/// The bar code paints from left to right. This is the default.
		/// </summary>
		[Description("The bar code paints from left to right. This is the default.")]
		LeftToRight = 0,
		/// <summary>
		/// The bar code paints from right to left.
		/// </summary>
		[Description("The bar code paints from right to left.")]
		RightToLeft = 1,
		/// <summary>
		/// The bar code paints from top to bottom.
		/// </summary>
		[Description("The bar code paints from top to bottom.")]
		TopToBottom = 2,
		/// <summary>
		/// The bar code paints from bottom to top.
		/// </summary>
		[Description("The bar code paints from bottom to top.")]
		BottomToTop = 3
	}

	/// <summary>
	/// Specifies a style of a bar code for a UiBarCode control.
	/// </summary>
	[Description("Specifies a style of a bar code for a UiBarCode control.")]
	public enum BarCodeType
	{
		/// <summary>
		/// Displays empty control.
		/// </summary>
		[Description("Displays empty control.")]
		None = 0,

		/// <summary>
		/// These numbers are stored values; changing them breaks saved bar-code settings.
		/// </summary>
		Ansi39 = 1,

		Ansi39x = 2,

		/// <summary>
		/// 2 of 5 is a a numbers-only bar code. 
		/// </summary>
		[Description("2 of 5 is a a numbers-only bar code.")]
		Code2of5 = 3,
	       
		/// <summary>
		/// Interleaved 2 of 5 is a a numbers-only bar code. 
		/// The symbol can be as long as necessary to store the encoded data. 
		/// The code is a high density code that can hold up to 18 digits per inch when printed using a 7.5 mil X dimension. 
		/// A check digit is optional.
		/// </summary>
		[Description("Interleaved 2 of 5 is a a numbers-only bar code. The symbol can be as long as necessary to store the encoded data. The code is a high density code that can hold up to 18 digits per inch when printed using a 7.5 mil X dimension. A check digit is optional.")]
		Code2of5intlv = 4,

		/// <summary>
		/// Matrix 2 of 5 is a a numbers-only bar code. 
		/// </summary>
		[Description("Matrix 2 of 5 is a a numbers-only bar code.")]
		Code2of5mat = 5,

		/// <summary>
		/// Code 39 is an alphanumeric bar code. 
		/// The symbol can be as long as necessary to store the encoded data. 
		/// It is designed to encode 26 uppercase letters, 10 digits and 7 special characters. 
		/// It can be extended to code all 128 ASCII characters by using 
		/// a two character coding scheme.
		/// </summary>
        [Description("Code 39 is an alphanumeric bar code. The symbol can be as long as necessary to store the encoded data. It is designed to encode 26 uppercase letters, 10 digits and 7 special characters. It can be extended to code all 128 ASCII characters by using a two character coding scheme.")]
		Code39 = 6,

		/// <summary>
		/// Extended Code 39 obtains the additional characters by combining two regular 
		/// Code 39 characters, the barcode decoder interprets the character pair as a
		/// single ASCII character.
		/// </summary>
		[Description("Extended Code 39 obtains the additional characters by combining two regular Code 39 characters, the barcode decoder interprets the character pair as a single ASCII character.")]
		Code39x = 7,

		/// <summary>
		/// Code 128 is a very high density alphanumeric bar code. 
		/// The symbol can be as long as necessary to store the encoded data. 
		/// It is designed to encode all 128 ASCII characters, and 
		/// will use the least amount of space for data of 6 characters or
		/// more of any 1-D symbology. 
		/// </summary>
        [Description("Code 128 is a very high density alphanumeric bar code. The symbol can be as long as necessary to store the encoded data. It is designed to encode all 128 ASCII characters, and will use the least amount of space for data of 6 characters or more of any 1-D symbology.")]
		Code128A = 8,

		Code128B = 9,

		Code128C = 10,

		Code128auto = 11,

		Code93 = 12,

		Code93x = 13,

		MSI = 14,

		PostNet = 15,

		Codabar = 16,

		EAN8 = 17,

		EAN13 = 18,

		/// <summary>
		/// UPC version A symbols have 10 digits plus two overhead digits
		/// </summary>
		[Description("UPC version A symbols have 10 digits plus two overhead digits")]
		UpcA = 19,

		UpcE0 = 20,

		/// <summary>
		/// The length of the input string for UPC E1 is 6 numeric characters
		/// </summary>
		[Description("The length of the input string for UPC E1 is 6 numeric characters")]
		UpcE1 = 21,

		RM4SCC = 22,

		/// <summary>
		/// There are two main components of UCC/EAN-128: the data with its
		/// Application Identifier and the bar code symbology used to code the data. The bar 
		/// code symbology is code 128. The diference is the use of defined Application
		/// Identifiers with data encoded into the code 128 symbol.
		/// </summary>
		[Description("There are two main components of UCC/EAN-128: the data with its Application Identifier and the bar code symbology used to code the data. The bar code symbology is code 128. The diference is the use of defined Application Identifiers with data encoded into the code 128 symbol.")]
		UCCEAN128 = 23
	}
}
