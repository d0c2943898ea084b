/*
 * Implements a tab control that owns a collection of pages, lays their tabs out along one edge,
 * paints through a painter chosen from the resolved flat style, and handles selection, hover,
 * scrolling and closing with mouse and keyboard. Nearly every property setter ends in
 * UpdateLayout. UpdateLayout clamps the selected index, sizes every tab (CalcHorz, CalcVert or
 * CalcVertRot, each built on a CalcTabArea variant), then positions them (a CalcLayout method),
 * shows only the selected page and invalidates. OnPaint and HitTest only read the rectangles,
 * scroll offset and button draw states that layout leaves in fields. Style manager events come
 * back in through ApplyStyleManager and CreateStyle, and two flags, _bLayoutEnabled and
 * _fromStyleDesigner, make UpdateLayout a no-op while loading or while styles are being rewired.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Panels
{
	#region UiTabView

	/// <summary>
	/// The UiTabView control represents a standard Tab View.
	/// </summary>
	[DefaultEvent("SelectedIndexChanged")]
	[Designer(typeof(UiTabViewDesigner),typeof(IDesigner))]
	[ToolboxBitmap(typeof(UiTabView),"Res.UiTabView.ico")]
	[DefaultProperty("TabPages")]
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	public class UiTabView : System.Windows.Forms.Control, System.ComponentModel.ISupportInitialize, IStyleDesigner, IuiStyleManagerClient, IPanelControl
	{
		#region Fields

		private const int OBJ_BITMAP = 7;

		/// <summary>
		/// Bit flags for the buttons that get room in the tab strip (close, first, previous, next,
		/// last). The sizing methods give each requested button a 16x16 rectangle and every other
		/// button a zero size, and the rest of the code treats a zero size as "not shown".
		/// </summary>
		private TabButtons m_TabButtons;
		private TabStyle m_eTabStyle;
		private UiTabViewStyle m_Style;
		private UiStyleManager _styleManager;
		/// <summary>
		/// Decides how the spare space of each tab row, kept in m_iTabRows, is spent: Near and Far
		/// shift a row by its filler (depending on RightToLeft), Center by half of it, and Fit
		/// stretches or shrinks the tabs instead.
		/// </summary>
		private TabsAlignment m_iTabsAlign;
		private System.Windows.Forms.ImageList _LargeImageList;
		private System.Windows.Forms.ImageList _SmallImageList;
		private System.Windows.Forms.ToolTip m_ToolTip;
		private UiTabPageCollection _tabPages;
		/// <summary>
		/// The tab that OnMouseMove last put into the Hover draw state. It goes back to Normal when
		/// the pointer moves to another part of the strip or when mouseTimer_Tick sees the pointer
		/// outside its rectangle.
		/// </summary>
		private UiTabPage m_TabTmpHover;
		/// <summary>
		/// The painter built by CreateStyle. OnPaint and DrawTabPage draw nothing while it is null.
		/// </summary>
		private ITabPagePainter _renderer;
		/// <summary>
		/// One-second timer used only while dragging over the control with HoverSelect on; its tick
		/// selects m_MouseHoverTab if the pointer is still inside m_MouseHoverRect.
		/// </summary>
		private System.Windows.Forms.Timer m_hoverTimer;
		/// <summary>
		/// 100 ms poll started by OnMouseMove. Each tick checks whether the pointer has left
		/// m_mouseRect and, once it has, returns the watched tab or button to its Normal state.
		/// </summary>
		private System.Windows.Forms.Timer m_mouseTimer;
		/// <summary>
		/// The button that mouseTimer_Tick watches; TabButtons.None means it watches the tab in
		/// m_mouseTab instead.
		/// </summary>
		private TabButtons m_mouseButton;
		private UiTabPage m_mouseTab;
		/// <summary>
		/// Created on the first StartAutoScroll call and reused after that; it ticks every 50 ms
		/// while a previous or next button is held down.
		/// </summary>
		private System.Windows.Forms.Timer m_ScrollTimer;

		/// <summary>
		/// Backs the HoverSelect property; OnDragOver checks it before starting the hover timer.
		/// </summary>
		private bool m_bKeyboardSelect = false;
		private bool m_bAutoHideInctiveText = false;
		/// <summary>
		/// Backs MultiLine. When false, text measurement adds StringFormatFlags.NoWrap, so a tab's
		/// text stays on one line.
		/// </summary>
		private bool m_bUseMultiLines = true;
		private bool m_bVerticalTextRotation = true;
		/// <summary>
		/// Backs MultiLineLayout. When true, the sizing methods wrap tabs into several rows (or
		/// columns). When false, all tabs share one row, and the scroll buttons are sized only when
		/// that row overflows.
		/// </summary>
		private bool m_bMultiLinesLayout = false;
		private TextAlignType m_eTextAlign = TextAlignType.Far;
		private int m_iLeftAngle = 0;
		private int m_iRightAngle = 0;
		private ShowTabOptions m_ShowTabs = ShowTabOptions.Always;
		private TabPosition _tabPosition = TabPosition.Top;
		private bool m_bLargeIcons = false;
		private int m_iTabSpacing = 0;
		private UiFlatStyle m_FlatStyle = UiFlatStyle.System;
		/// <summary>
		/// May point past the last page between a page removal and the next UpdateLayout, which
		/// clamps it. For that reason SelectedTab and _ChangeTabPageStyle check the bounds before
		/// indexing.
		/// </summary>
		private int m_iSelectedIndex = 0;
		private bool m_bShowToolTips = true;
		/// <summary>
		/// False between ISupportInitialize.BeginInit and EndInit; UpdateLayout returns at once
		/// while it is false.
		/// </summary>
		private bool _bLayoutEnabled = true;
		private bool m_tabIsHotTracked = false;
		private UiTabPage m_EventTab = null;
		/// <summary>
		/// Draw state passed to the background painter: OnMouseDown sets it to Pressed and
		/// OnMouseUp to Hover.
		/// </summary>
		private DrawState m_BarDrawState = DrawState.Normal;
		private DrawState m_CloseDrawState = DrawState.Normal;
		private DrawState m_FirstDrawState = DrawState.Normal;
		private DrawState m_PreviousDrawState = DrawState.Normal;
		private DrawState m_NextDrawState = DrawState.Normal;
		private DrawState m_LastDrawState = DrawState.Normal;
		/// <summary>
		/// Rectangle of the tab strip. It is empty when no tabs are shown, and HitTest treats any
		/// point outside it as NoWhere.
		/// </summary>
		private Rectangle _rcTab = Rectangle.Empty;
		/// <summary>
		/// Bounds given to the selected page by UpdateTabPages: the client area less the background
		/// content offsets and the tab strip.
		/// </summary>
		private Rectangle _rcTabPage = Rectangle.Empty;
		/// <summary>
		/// Only two parts are used, depending on tab position. The X (horizontal) or Y (vertical)
		/// offset is zero or negative and tells how far the tabs are scrolled. The Width or Height
		/// is the strip length computed by the sizing step. ValidateScroll keeps the offset in
		/// range.
		/// </summary>
		private Rectangle m_rcScrollPages = Rectangle.Empty;
		private Rectangle m_rcClose = Rectangle.Empty;
		private Rectangle m_rcScrollFirst = Rectangle.Empty;
		private Rectangle m_rcScrollPrevious = Rectangle.Empty;
		private Rectangle m_rcScrollNext = Rectangle.Empty;
		private Rectangle m_rcScrollLast = Rectangle.Empty;
		/// <summary>
		/// Stacked between the close and last buttons in vertical layouts. The sizing methods only
		/// ever give it a zero size.
		/// </summary>
		private Rectangle m_rcMoreTabs = Rectangle.Empty;
		/// <summary>
		/// Area taken by the scroll and close buttons, computed by the positioning methods. It is
		/// emptied when it would be under 10 pixels in the stacking direction.
		/// </summary>
		private Rectangle _rcScrollButtons = Rectangle.Empty;
		/// <summary>
		/// True while the auto-scroll timer should keep moving the tabs. StopAutoScroll clears it,
		/// and so does scrollTimer_Tick once nothing more is hidden in the scroll direction.
		/// </summary>
		private bool m_ScrollStarted = false;
		/// <summary>
		/// Set by the positioning methods when tabs are scrolled out on the leading side (offset
		/// below zero). It enables the first and previous buttons.
		/// </summary>
		private bool m_bPreviousButtonTruncated = false;
		/// <summary>
		/// Set when the tab strip runs past the first scroll button. It enables the next and last
		/// buttons.
		/// </summary>
		private bool m_bNextButtonTruncated = false;
		/// <summary>
		/// One filler value in pixels per row, appended by the sizing methods when alignment is not
		/// Fit. The positioning methods read entry n to shift row n.
		/// </summary>
		private ArrayList m_iTabRows = new ArrayList();
		/// <summary>
		/// Screen rectangle of the tab under the pointer during a drag; hoverTimer_Tick compares it
		/// with Control.MousePosition, which is also in screen coordinates.
		/// </summary>
		private Rectangle m_MouseHoverRect = Rectangle.Empty;
		private UiTabPage m_MouseHoverTab = null;
		/// <summary>
		/// Screen rectangle watched by mouseTimer_Tick, clipped to the client area before
		/// conversion.
		/// </summary>
		private Rectangle m_mouseRect = Rectangle.Empty;
		/// <summary>
		/// Re-entrancy guard: while true, ApplyStyleManager and UpdateLayout return at once, so
		/// style notifications raised by this control's own style edits do not start a layout.
		/// </summary>
		private bool _fromStyleDesigner = false;
		/// <summary>
		/// Guard used by the Font setter so that a nested call of the setter does not copy the font
		/// into the tab style a second time.
		/// </summary>
		internal bool changingFont = false;
		/// <summary>
		/// Cached result of the XP theme check; it is passed to every ResolveFlatStyle call and
		/// refreshed in OnSystemColorsChanged.
		/// </summary>
		private bool mbSystemIsXp = false;
		/// <summary>
		/// Pixels moved per scroll timer tick; StartAutoScroll sets it to 10, so with the 50 ms
		/// interval the tabs move about 200 pixels per second.
		/// </summary>
		private int m_TimerInterval = 1;
		/// <summary>
		/// Direction of auto-scroll: true reveals earlier tabs (offset grows toward zero), false
		/// reveals later ones.
		/// </summary>
		private bool m_ScrollLeftUp = true;

		#endregion

		#region Events

		/// <summary>
		/// Occurs when the selected index has changed.
		/// </summary>
		public event EventHandler SelectedIndexChanged;

		/// <summary>
		/// Occurs after a tab page was closed.
		/// </summary>
		public event UiTabViewEventHandler TabPageClosed;

		/// <summary>
		/// Occurs before a tab page is closed.
		/// </summary>
		public event UiTabViewCancelEventHandler TabPageClosing;

		#endregion

		#region Constructors

		/// <summary>
		/// Creates a new Tab View Control.
		/// </summary>
		public UiTabView()
		{
			// The license is checked before Init builds the page collection, styles, painter and
			// timers, so a failed check leaves none of them created.
			LicenseChecker.ValidateLicense(GetType(),this);
			this.Init();
			
			// The control paints everything itself in OnPaint, double-buffered, and repaints fully
			// on resize.
			SetStyle(ControlStyles.DoubleBuffer |
				ControlStyles.AllPaintingInWmPaint |
				ControlStyles.SupportsTransparentBackColor |
				ControlStyles.Selectable |
				ControlStyles.ResizeRedraw |
				ControlStyles.UserPaint, true);
			// StandardClick lets Control raise OnClick and OnDoubleClick, which this class then
			// filters down to clicks on the tab that was pressed.
			SetStyle(ControlStyles.StandardClick,true);
		}

		#endregion

		#region DefaultSize Property

		/// <summary>
		/// Sets the Default Size of the User Control
		/// </summary>
		protected override System.Drawing.Size DefaultSize
		{
			// Used by the designer and by Control when no size has been set: 150 by 150 pixels.
			get
			{
				return new System.Drawing.Size(150, 150);
			}
		}

		#endregion

		/// <summary>
		/// Creates the accessibility object.
		/// </summary>
		/// <returns></returns>
		protected override System.Windows.Forms.AccessibleObject CreateAccessibilityInstance()
		{
			// Hands accessibility clients a UiTabViewAccessible bound to this control.
			return new UiTabViewAccessible(this);
		}

		#region Control

		/// <summary>
		/// Gets the control.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Windows.Forms.Control Control
		{
			// Returns the control itself, so callers that see only an IPanelControl can reach the
			// Control members.
			get { return this; }
		}
		#endregion

		#region Init

		/// <summary>
		/// Initializes and sets up the Tab View.
		/// </summary>
		private void Init()
		{
			// Read before CreateStyle, because resolving the flat style takes this flag.
			mbSystemIsXp = XPThemes.IsXPThemesSupported();
			ResizeRedraw = true;

			//Tab Pages Init
			_tabPages = new UiTabPageCollection(this);

			// Runs before m_Style exists; CreateStyle only reads StyleManager (still null here),
			// m_FlatStyle and mbSystemIsXp, so the order is allowed.
			CreateStyle();

			//TabView Style Init
			m_Style = new UiTabViewStyle("UiTabView");

			// The hover timer starts disabled; OnDragOver starts it and hoverTimer_Tick stops it
			// after one tick.
			m_hoverTimer = new System.Windows.Forms.Timer();
			m_hoverTimer.Tick+=new EventHandler(hoverTimer_Tick);
			m_hoverTimer.Enabled = false;
			m_hoverTimer.Interval = 1000;

			// The mouse timer starts disabled; _startMouseTimer and _stopMouseTimer switch it on
			// and off.
			m_mouseTimer = new System.Windows.Forms.Timer();
			m_mouseTimer.Enabled = false;
			m_mouseTimer.Interval = 100;
			m_mouseTimer.Tick += new EventHandler(mouseTimer_Tick);

			// Leads to OnLayout, which calls UpdateLayout to compute the first layout.
			PerformLayout();
		}

		#endregion

		#region Styles

		/// <summary>
		/// Gets or sets the style object associated with the TabView.
		/// </summary>
		[Category("Appearance"),
		DescriptionAttribute("Gets or sets the style object associated with the TabView."),
		TypeConverter(typeof(ExpandableObjectConverter)),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UiTabViewStyle Styles
		{
			get
			{
				return m_Style;
			}
			set
			{
				// A null value or the current object is ignored, so the property can never hold
				// null.
				if (value == null || m_Style==value)
					return;
				m_Style = value;

				// The handler runs once by hand to hook the Changed events of the new style's
				// parts. It is then subscribed to StylesCreated and StyleChanged, so the hooks are
				// made again whenever the style rebuilds its parts.
				_StylesCreated(this,EventArgs.Empty);
				m_Style.StylesCreated += new EventHandler(_StylesCreated);
				m_Style.StyleChanged += new EventHandler(_StylesCreated);
				// Hands the current style manager to the new style and lays the control out again.
				ApplyStyleManager();
			}
		}

		/// <summary>
		/// Gets the TabBackColor.
		/// </summary>
		internal Color TabBackColor
		{
			get
			{
				// Fallback chain for tab colors: the tab style's Normal back color, or the
				// control's BackColor when that is empty.
				UiPanelStyle s = m_Style.TabStyle;
				if (s==null || s.Normal.BackColor == Color.Empty)
					return this.BackColor;
				return s.Normal.BackColor;
			}
		}

		/// <summary>
		/// Gets the SelectTabBackColor.
		/// </summary>
		internal Color SelectedTabBackColor
		{
			get
			{
				// Falls back to TabBackColor, and through it to BackColor, when the selected-tab
				// style leaves the color empty.
				UiPanelStyle s = m_Style.SelectedTabStyle;
				if (s==null || s.Normal.BackColor == Color.Empty)
					return this.TabBackColor;
				return s.Normal.BackColor;
			}
		}

		/// <summary>
		/// Gets the back color of the given tab page.
		/// </summary>
		internal Color GetTabBackColor(UiTabPage tabPage)
		{
			// A null page yields the control's own back color; the selected page uses the
			// selected-tab chain and every other page the tab chain.
			if (tabPage == null)
				return this.BackColor;

			if (this.SelectedTab == tabPage)
				return this.SelectedTabBackColor;

			return this.TabBackColor;
		}

		/// <summary>
		/// Gets the backColor of the TabView Control object.
		/// </summary>
		[Localizable(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get 
			{
				// The color actually lives in the background style; base.BackColor is returned
				// only while the style's color is empty.
				UiPanelStyle s = m_Style.BackgroundStyle;
				if (s != null && s.Normal.BackColor == Color.Empty)
					return base.BackColor;
				return s.Normal.BackColor;
			}
			set
			{
				// An empty color is replaced by SystemColors.Control through a recursive call,
				// which then takes the else branch.
				if (value == Color.Empty)
				{
					this.BackColor = System.Drawing.SystemColors.Control;
				}
				else
				{
					base.BackColor = value;
					UiPanelStyle s = m_Style.BackgroundStyle;
					// The style is written and the control invalidated, children included, only
					// when the color really differs.
					if (s.Normal.BackColor != base.BackColor)
					{
						s.Normal.BackColor = base.BackColor;
						base.Invalidate(true);
					}
				}
				// Calls Control's handler directly, bypassing this class's empty override, so
				// BackColorChanged still reaches subscribers.
				base.OnBackColorChanged(EventArgs.Empty);
			}
		}

		#endregion

		#region Background Image

		/// <summary>
		/// Gets the TabBackImage.
		/// </summary>
		internal Image TabBackImage
		{
			get
			{
				// Same fallback as the colors: the tab style's image, else the control's
				// BackgroundImage (the background style's image).
				UiPanelStyle s = m_Style.TabStyle;
				if (s == null || s.Normal.BackOptions.Image == null)
					return this.BackgroundImage;
				return s.Normal.BackOptions.Image;
			}
		}

		/// <summary>
		/// Gets the SelectTabBackImage.
		/// </summary>
		internal Image SelectedTabBackImage
		{
			get
			{
				UiPanelStyle s = m_Style.SelectedTabStyle;
				if (s == null || s.Normal.BackOptions.Image == null)
					return this.TabBackImage;
				return s.Normal.BackOptions.Image;
			}
		}

		/// <summary>
		/// Gets the back image of the given tab page.
		/// </summary>
		internal Image GetTabBackImage(UiTabPage tabPage)
		{
			// A null page yields the control's background image, the selected page its own chain,
			// any other page the tab chain.
			if (tabPage == null)
				return this.BackgroundImage;

			if (this.SelectedTab == tabPage)
				return this.SelectedTabBackImage;

			return this.TabBackImage;
		}
		
		/// <summary>
		/// Gets or sets the background image.
		/// </summary>
		[Localizable(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Image BackgroundImage
		{
			get
			{
				// The image is kept in the background style, not in the base Control; a missing
				// style yields null.
				UiPanelStyle s = m_Style.BackgroundStyle;
				if (s == null)
					return null;
				return s.Normal.BackOptions.Image;
			}
			set
			{
				// Writing the style's image is the whole store; Invalidate repaints with it.
				UiPanelStyle s = m_Style.BackgroundStyle;
				s.Normal.BackOptions.Image = value;
				Invalidate();
			}
		}

		#endregion

		#region Font

		/// <summary>
		/// Gets or sets the font object.
		/// </summary>
		public override Font Font
		{
			get
			{
				return base.Font;
			}
			set
			{
				// A null font is replaced by Control.DefaultFont through a recursive call.
				if (value == null)
				{
					this.Font = System.Windows.Forms.Control.DefaultFont;
					return;
				}

				if (base.Font != value)       
				{
					// CopyChangedFont updates the tab style's font data from the old and new
					// fonts; the guard stays set for the duration of that call.
					if (!changingFont)
					{
						changingFont = true;
						TabPainter.CopyChangedFont(m_Style.TabStyle.Normal.FontData,value,base.Font);
						changingFont = false;
					}
					base.Font = value;
					// Tab sizes depend on measured text, so a font change needs a full layout.
					this.UpdateLayout(true);
				}
			}
		}
		#endregion

		#region ForeColor

		/// <summary>
		/// Gets the TabForeColor.
		/// </summary>
		internal Color TabForeColor
		{
			get
			{
				// Same fallback pattern as TabBackColor: the tab style's fore color, else the
				// ForeColor property.
				UiPanelStyle s = m_Style.TabStyle;
				if (s == null || s.Normal.ForeColor == Color.Empty)
					return this.ForeColor;
				return s.Normal.ForeColor;
			}
		}

		/// <summary>
		/// Gets the SelectedTabForeColor.
		/// </summary>
		internal Color SelectedTabForeColor
		{
			get
			{
				// Falls back to TabForeColor, and from there to ForeColor, when the selected-tab
				// style has no color.
				UiPanelStyle s = m_Style.SelectedTabStyle;
				if (s == null || s.Normal.ForeColor == Color.Empty)
					return this.TabForeColor;
				return s.Normal.ForeColor;
			}
		}

		/// <summary>
		/// Gets the fore color of the given tab page.
		/// </summary>
		internal Color GetTabForeColor(UiTabPage tabPage)
		{
			// A null page yields ForeColor, the selected page the selected chain, any other page
			// the tab chain.
			if (tabPage == null)
				return this.ForeColor;

			if (this.SelectedTab == tabPage)
				return this.SelectedTabForeColor;

			return this.TabForeColor;
		}

		/// <summary>
		/// Gets or sets the foreground color.
		/// </summary>
		[Localizable(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get
			{
				// Reads the tab style first, so the value drawn on tabs and the value the property
				// reports agree.
				UiPanelStyle s = m_Style.TabStyle;
				if (s != null && s.Normal.ForeColor != Color.Empty)
					return s.Normal.ForeColor;
				else
					return base.ForeColor;
			}
			set
			{
				// An empty color becomes SystemColors.ControlText through a recursive call.
				if (value == Color.Empty)
				{
					this.ForeColor = System.Drawing.SystemColors.ControlText;
					return;
				}

				// The style is written and repainted only when its color differs; base.ForeColor
				// is written in every case.
				UiPanelStyle s = m_Style.TabStyle;
				if (s.Normal.ForeColor != value)
				{
					s.Normal.ForeColor = value;
					base.Invalidate();
				}
				base.ForeColor = value;
			}
		}
		#endregion

		#region Styles

		/// <summary>
		/// Raised by the style manager when all styles were cleared
		/// </summary>
		private void _StylesCleared(object sender, EventArgs e)
		{
			// The guard stays set while styles are detached, so change notifications from
			// DetachStyle do not start ApplyStyleManager or UpdateLayout.
			_fromStyleDesigner = true;
			IStyleDesigner managed = (IStyleDesigner)this;
			UiPanelStylesBase stylesBase = managed.PanelStyles;
			// Walks every panel style and every style inside it, detaching each non-null one.
			for (int i=0;i<stylesBase.Count;i++)
			{
				foreach (UiStyle s in stylesBase[i])
				{
					if (s != null)
						stylesBase[i].DetachStyle(s);
				}
			}
			_fromStyleDesigner = false;
		}

		/// <summary>
		/// Raised by the style manager when a style is removed.
		/// </summary>
		private void _StyleDisposing(object sender, UiStyleEventArgs e)
		{
			// Guarded like _StylesCleared; it clears BaseStyle on the first style that was based
			// on the removed style and returns at once, so later matches are left as they are.
			_fromStyleDesigner = true;
			IStyleDesigner managed = (IStyleDesigner)this;
			UiPanelStylesBase stylesBase = managed.PanelStyles;
			for (int i=0;i<stylesBase.Count;i++)
			{
				foreach (UiStyle s in stylesBase[i])
				{
					if (s != null && s.BaseStyle == e.Style)
					{
						s.BaseStyle = null;
						_fromStyleDesigner = false;
						return;
					}
				}
			}
			_fromStyleDesigner = false;
		}

		/// <summary>
		/// Raised by the style manager when styles were loaded.
		/// </summary>
		private void _StylesLoaded(object sender, EventArgs e)
		{
			// A reload of the manager's styles is handled like a new manager: hand it to the panel
			// styles and lay out again.
			this.ApplyStyleManager();
		}

		/// <summary>
		/// Called by the style manager when the flat stye has changed.
		/// </summary>
		private void _FlatStyleChanged(object sender,EventArgs e)
		{
			// Only a control whose FlatStyle is System follows the manager, so the painter is
			// rebuilt only in that case.
			if (m_FlatStyle == UiFlatStyle.System)
			{
				CreateStyle();
				this.UpdateLayout(true);
			}
		}

		/// <summary>
		/// Passes the style manager to the panel styles and updates the appearance.
		/// </summary>
		internal void ApplyStyleManager()
		{
			// Returning while the guard is set stops the loop that would otherwise follow from
			// assigning StyleManager on the panel styles below.
			if (_fromStyleDesigner)
				return;

			_fromStyleDesigner = true;
			
			IStyleDesigner managed = (IStyleDesigner)this;
			UiPanelStylesBase stylesBase = managed.PanelStyles;
			// The guard is held while the manager is assigned and released before the layout calls
			// that follow, because UpdateLayout itself returns while the guard is set.
			if (stylesBase != null)
				stylesBase.StyleManager = _styleManager;
			_fromStyleDesigner = false;
			// OnLayout already runs UpdateLayout once; CreateStyle then replaces the painter, and
			// the last UpdateLayout runs after that change.
			this.OnLayout(new LayoutEventArgs(this,"Styles"));
			CreateStyle();
			this.UpdateLayout(true);
		}

		/// <summary>
		/// Called when style color table changes
		/// </summary>
		private void _StylesCreated(object sender,EventArgs e)
		{
			// Parts hooked to _ChangeStyle trigger a full relayout when changed; the tab page
			// style only repaints the selected page.
			m_Style.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(this._ChangeStyle);
			m_Style.TabStyle.Normal.Changed += new UiStyleChangedEventHandler(this._ChangeStyle);
			m_Style.TabButtonStyle.Normal.Changed += new UiStyleChangedEventHandler(this._ChangeStyle);
			m_Style.SelectedTabStyle.Normal.Changed += new UiStyleChangedEventHandler(this._ChangeStyle);
			m_Style.TabPageStyle.Normal.Changed += new UiStyleChangedEventHandler(this._ChangeTabPageStyle);
		}

		/// <summary>
		/// Called after the appearance of the selected TabPage changes.
		/// </summary>
		private void _ChangeTabPageStyle(object sender,UiStyleChangedEventArgs e)
		{
			// Bounds are checked because the index can be stale after a page was removed.
			if (m_iSelectedIndex>=0 && m_iSelectedIndex < _tabPages.Count)
				_tabPages[m_iSelectedIndex].Invalidate();
		}

		/// <summary>
		/// Called after the appearance of this control changes.
		/// </summary>
		private void _ChangeStyle(object sender,UiStyleChangedEventArgs e)
		{
			// Any change to background, tab, button or selected-tab appearance can change sizes,
			// so the whole layout is recomputed and redrawn.
			this.UpdateLayout(true);
		}

		/// <summary>
		/// Creates the painter that matches the resolved flat style.
		/// </summary>
		private void CreateStyle()
		{
			// The flat style actually used comes from ResolveFlatStyle, which is given the
			// manager, this control's own setting and the XP flag. Each resolved style maps to one
			// painter, and any other value gets the same painter as VisualStudio.
			switch (LicenseChecker.ResolveFlatStyle(StyleManager, m_FlatStyle, mbSystemIsXp))
			{
				case UiFlatStyle.WindowsXP:
					_renderer = new TabViewRenderer(this);
					return;
				case UiFlatStyle.VisualStudio:
					_renderer = new ThemedTabViewRenderer(this);
					return;
				case UiFlatStyle.Flat:
					_renderer = new TabViewPainter(this);
					return;
				case UiFlatStyle.Popup:
					_renderer = new TabPanelPainter(this);
					return;
				case UiFlatStyle.Office2003:
					_renderer = new Office2003TabViewPainter(this);
					return;
				case UiFlatStyle.Standard:
					_renderer = new TabViewPanel(this);
					return;
				default:
					_renderer = new ThemedTabViewRenderer(this);
					return;
			}
		}

		#endregion

		#region TabPages

		/// <summary>
		/// Gets the TabPages.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UiTabPageCollection TabPages
		{
			get
			{
				// The live collection, serialized by the designer as content.
				return _tabPages;
			}
		}

		/// <summary>
		/// Gets the amount of TabPages in the Tab View.
		/// </summary>
		[Browsable(false)]
		public int TabPageCount
		{
			get
			{
				// Reports 0 while the collection does not exist yet.
				if (_tabPages!=null)
					return this._tabPages.Count;
				return 0;
			}
		}

		#endregion

		#region EnsureVisible

		/// <summary>
		///  Makes the TabPage at the specified index
		///  visisble in the TabView.
		/// </summary>
		public void EnsureVisible(int index)
		{
			// An out-of-range index is ignored. For a horizontal strip the tab must lie between 0
			// and the left edge of the first scroll button, with 25 extra pixels of margin.
			// Example: a tab at Left -40 gives ScrollBy(65, true), raising the offset by 65. A tab
			// with Right 300 and the first button at 260 gives ScrollBy(65, false). TabArea values
			// come from the previous layout.
			if (index<0 || index>=this.TabPageCount)
				return;
			UiTabPage tabPage = this._tabPages[index];
			Rectangle rcFirst = m_rcScrollFirst;
			if(_tabPosition == TabPosition.Top || _tabPosition == TabPosition.Bottom)
			{
				int left = rcFirst.Left;
				int tabPageLeft = tabPage.TabArea.Left;
				int tabPageRight = tabPage.TabArea.Right;
				if(tabPageLeft < 0)
				{
					ScrollBy(-1 * tabPageLeft + 25,true);
				}				
				else if(tabPageRight > left)
				{
					ScrollBy(tabPageRight - left + 25,false);
				}
			}				 
			else
			{
				// The vertical case applies the same rule to Top and Bottom against the first
				// button's top edge.
				int top = rcFirst.Top;
				int tabPageTop = tabPage.TabArea.Top;
				int tabPageBottom = tabPage.TabArea.Bottom;
				if (tabPageTop < 0)
				{
					ScrollBy(-1 * tabPageTop + 25,true);
				}			
				else if(tabPageBottom > top)
				{
					ScrollBy(tabPageBottom - top + 25,false);
				}
			}
		}

		#endregion

		#region Style Manager

		/// <summary>
		/// Gets or sets the StyleManager associated with this TabView.
		/// </summary>
		[Category("Appearance")]
		public UiStyleManager StyleManager
		{
			get
			{
				return _styleManager;
			}
			set
			{
				// Removing a manager first restores this control's panel styles to their defaults,
				// before the old manager's handlers are detached.
				if (_styleManager != null && value == null)
				{
					ResetStyle();
				}
				if (_styleManager != value)
				{
					// Old handlers are detached only when the old manager still has a style
					// collection.
					if (_styleManager != null && _styleManager.Styles != null)
					{
						_styleManager.Styles.StylesCleared -= new EventHandler(this._StylesCleared);
						_styleManager.Styles.StyleDisposing -=	new UiStyleEventHandler(this._StyleDisposing);
						_styleManager.StylesLoaded -= new EventHandler(this._StylesLoaded);
						_styleManager.FlatStyleChanged -= new EventHandler(this._FlatStyleChanged);
						_styleManager.Disposed -= new EventHandler(this._StyleManagerDisposed);

						// The handler passed to Unsubscribe is a new delegate instance for
						// _ChangeStyle; the old manager decides whether it matches the one given
						// at Subscribe.
						UiStyleChangedEventHandler oldHandler = new UiStyleChangedEventHandler(_ChangeStyle);
						_styleManager.Unsubscribe(this.m_Style.BackgroundStyle.Normal.Name, oldHandler);
						_styleManager.Unsubscribe(this.m_Style.SelectedTabStyle.Normal.Name, oldHandler);
						_styleManager.Unsubscribe(this.m_Style.TabButtonStyle.Normal.Name, oldHandler);
						_styleManager.Unsubscribe(this.m_Style.TabPageStyle.Normal.Name, oldHandler);
						_styleManager.Unsubscribe(this.m_Style.TabStyle.Normal.Name, oldHandler);
					}
					_styleManager = value;
					if (_styleManager != null)
					{
						// Subscribes to clearing, disposal, load and flat-style events, and to
						// changes of the five named styles, all of which lead back to a relayout.
						_styleManager.Styles.StylesCleared += new EventHandler(this._StylesCleared);
						_styleManager.Styles.StyleDisposing +=	new UiStyleEventHandler(this._StyleDisposing);
						_styleManager.StylesLoaded +=	new EventHandler(this._StylesLoaded);
						_styleManager.FlatStyleChanged +=	new EventHandler(this._FlatStyleChanged);
						_styleManager.Disposed += new EventHandler(this._StyleManagerDisposed);
						UiStyleChangedEventHandler stylechange = new UiStyleChangedEventHandler(_ChangeStyle);
						_styleManager.Subscribe(this.m_Style.BackgroundStyle.Normal.Name,stylechange);
						_styleManager.Subscribe(this.m_Style.SelectedTabStyle.Normal.Name,stylechange);
						_styleManager.Subscribe(this.m_Style.TabButtonStyle.Normal.Name,stylechange);
						_styleManager.Subscribe(this.m_Style.TabPageStyle.Normal.Name,stylechange);
						_styleManager.Subscribe(this.m_Style.TabStyle.Normal.Name,stylechange);
						// Hands the manager to the panel styles and recomputes layout and painter.
						ApplyStyleManager();
					}
					else
					{
						// With no manager the painter is rebuilt from this control's own
						// FlatStyle.
						OnLayout(new LayoutEventArgs(this,"Styles"));

						CreateStyle();

						UpdateLayout(true);
					}
				}
			}
		}

		/// <summary>
		/// Resets the style manager.
		/// </summary>
		private void _StyleManagerDisposed(object sender, EventArgs e)
		{
			// Going through the property detaches all handlers from the disposed manager and
			// resets the styles.
			this.StyleManager = null;
		}
		#endregion

		#region HoverSelect

		/// <summary>
		/// Enables or disables the tabs hoverselect feature.
		/// </summary>
		[DefaultValue(false),
		Localizable(true)]
		public bool HoverSelect
		{
			get
			{
				// Stored in m_bKeyboardSelect; the only consumer is OnDragOver.
				return m_bKeyboardSelect;
			}
			set
			{
				m_bKeyboardSelect = value;
			}
		}
		#endregion

		#region HideInactiveText

		/// <summary>
		/// Should we hide the text of inactive tabs?
		/// </summary>
		[Localizable(true),
		DefaultValue(false)]
		public bool HideInactiveText
		{
			get
			{
				return m_bAutoHideInctiveText;
			}
			set
			{
				m_bAutoHideInctiveText = value;
				// The sizing methods skip measuring the text of unselected tabs when this is on,
				// so the layout is recomputed.
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region MultiLine

		/// <summary>
		/// Should we display multiline tabs?
		/// </summary>
		[DefaultValue(true),
		Localizable(true)]
		public bool MultiLine
		{
			get
			{
				return m_bUseMultiLines;
			}
			set
			{
				// No relayout here; the new wrapping rule takes effect at the next UpdateLayout.
				m_bUseMultiLines = value;
			}
		}
		#endregion

		#region MultiLineLayout

		/// <summary>
		/// Should we use MultiLineLayouts?
		/// </summary>
		[DefaultValue(false),
		Localizable(true)]
		public bool MultiLineLayout
		{
			get
			{
				return m_bMultiLinesLayout;
			}
			set
			{
				m_bMultiLinesLayout = value;
				UpdateLayout(true);
			}
		}
		#endregion

		#region RotateVertical

		/// <summary>
		/// Should the text of vertical tabs be rotated?
		/// </summary>
		[DefaultValue(true),
		Localizable(true)]
		public bool RotateVertical
		{
			get
			{
				return m_bVerticalTextRotation;
			}
			set
			{
				m_bVerticalTextRotation = value;
				UpdateLayout(true);
			}
		}
		#endregion

		#region LeftAngle

		/// <summary>
		/// How many degrees the left side of the tabs is slanted.
		/// </summary>
		[DefaultValue(0),
		Localizable(true)]
		public int LeftAngle
		{
			get
			{
				return m_iLeftAngle;
			}
			set
			{
				// Setting the current value returns before the range check, so no relayout runs
				// for it.
				if (value == m_iLeftAngle)
					return;
				// Only 0 to 60 degrees is accepted; the angle goes through SlopeCalculator to turn
				// a tab's height into a horizontal slant in pixels.
				if (value < 0 || value > 60)
					throw new ArgumentOutOfRangeException("LeftAngle","Angle must be between 0 and 60 degrees");
				m_iLeftAngle = value;
				UpdateLayout(true);
			}
		}
		#endregion

		#region RightAngle

		/// <summary>
		/// How many degrees the right side of the tabs is slanted.
		/// </summary>
		[DefaultValue(0),
		Localizable(true)]
		public int RightAngle
		{
			get
			{
				return m_iRightAngle;
			}
			set
			{
				// Same contract as LeftAngle, for the slant on the far side of each tab.
				if (value == m_iRightAngle)
					return;
				if (value < 0 || value > 60)
					throw new ArgumentOutOfRangeException("RightAngle","Angle must be between 0 and 60 degrees");
				m_iRightAngle = value;
				UpdateLayout(true);
			}
		}
		#endregion

		#region TextAlign

		/// <summary>
		/// How Text and the image are aligned.
		/// </summary>
		[DefaultValue(TextAlignType.Far),
		Localizable(true)]
		public TextAlignType TextAlign
		{
			get
			{
				return m_eTextAlign;
			}
			set
			{
				// Read by the positioning methods: Far in left-to-right, or Center in
				// right-to-left, puts the image before the text.
				m_eTextAlign= value;
				UpdateLayout(true);
			}
		}
		#endregion

		#region RoundedCorners

		/// <summary>
		/// Gets or sets the rounded corners of tabs (UiTabPage).
		/// </summary>
		[Localizable(true),
		Editor(typeof(UiFlagsTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public RoundedCornerFlags RoundedCorners
		{
			get
			{
				// The corners live on the tab page style; RoundedCornerFlags.None is reported
				// while that style is missing.
				UiPanelStyle panelStyle = m_Style.TabPageStyle;

				if (panelStyle != null)
					return panelStyle.Normal.Corners.RoundedCorners;

				return RoundedCornerFlags.None;
			}
			set
			{
				UiPanelStyle panelStyle = m_Style.TabPageStyle;
				panelStyle.Normal.Corners.RoundedCorners = value;
				UpdateLayout(true);
			}
		}

		#endregion

		#region TabButtons

		/// <summary>
		/// Gets or sets which tab buttons are shown.
		/// </summary>
		[Localizable(true),
		Editor(typeof(UiFlagsTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public TabButtons TabButtons
		{
			get
			{
				return m_TabButtons;
			}
			set
			{
				// A change of buttons changes the space reserved in the strip, hence the relayout.
				this.m_TabButtons = value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region ShowTabs

		/// <summary>
		/// Gets or sets what Tabs are visible, if any...
		/// </summary>
		[Localizable(true),
		DefaultValue(ShowTabOptions.Always),
		Editor(typeof(UiFlagsTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public ShowTabOptions ShowTabs
		{
			get
			{
				return this.m_ShowTabs;
			}
			set
			{
				// With Never, UpdateLayout gives the whole client area to the page and OnPaint
				// draws only the background.
				this.m_ShowTabs = value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region TabPosition

		/// <summary>
		/// Gets or sets the TabPosition to Left,Right,Top or Bottom.
		/// </summary>
		[Localizable(true),
			DefaultValue(TabPosition.Top)]
		public TabPosition TabPosition
		{
			get
			{
				return _tabPosition;
			}
			set
			{
				// Changing the edge switches which sizing and positioning methods UpdateLayout
				// runs.
				_tabPosition = value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region LargeImageList

		/// <summary>
		/// Gets or sets the LargeImageList.  These images are used when
		/// LargeIcons are used and an image index is specified.
		/// </summary>
		[Localizable(true),
		DefaultValue(null)]
		public System.Windows.Forms.ImageList LargeImageList
		{
			get
			{
				return _LargeImageList;
			}
			set
			{
				_LargeImageList=value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region TabSpacing

		/// <summary>
		/// Gets or sets the number of pixels to put between tabs.
		/// </summary>
		[Localizable(true),
		DefaultValue(0)]
		public int TabSpacing
		{
			get
			{
				return m_iTabSpacing;
			}
			set
			{
				// Spacing is added after every tab and subtracted again after the last one of each
				// row, so it only appears between tabs.
				m_iTabSpacing = value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region FlatStyle

		/// <summary>
		/// Returns true if the flat style is not taken from the style manager.
		/// </summary>
		protected bool IsFlatStyleApplied()
		{
			// True when this control has its own flat style instead of following the manager.
			return m_FlatStyle!=UiFlatStyle.System;
		}

		/// <summary>
		/// Resets the flat style to the style manager's.
		/// </summary>
		protected void ResetFlatStyle()
		{
			// Back to following the manager; the painter and layout are rebuilt.
			m_FlatStyle = UiFlatStyle.System;
			CreateStyle();
			this.UpdateLayout(true);
		}

		/// <summary>
		/// Gets or sets the flat style appearance of the control.
		/// </summary>
		[Category("Appearance"),
		Localizable(true)]
		public UiFlatStyle FlatStyle
		{
			get
			{
				return m_FlatStyle;
			}
			set
			{
				// Each assignment rebuilds the painter, even when the value is unchanged.
				m_FlatStyle = value;
				CreateStyle();
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region SmallImageList

		/// <summary>
		/// Gets or sets the SmallImageList.  These images are used when
		/// SmallIcons are used and an image index is specified.
		/// </summary>
		[Localizable(true),
		DefaultValue(null)]
		public System.Windows.Forms.ImageList SmallImageList
		{
			get
			{
				return _SmallImageList;
			}
			set
			{
				_SmallImageList=value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region SelectedIndex

		/// <summary>
		/// Gets or sets the selected index.
		/// </summary>
		[Localizable(true),
		DefaultValue(0)]
		public int SelectedIndex
		{
			get
			{
				return this.m_iSelectedIndex;
			}
			set
			{
				// There is no range check here. The old tab is set back to Normal first, then the
				// index is stored and scrolled into view, the event is raised, and UpdateLayout
				// clamps the index last. Example: assigning 7 with three pages raises
				// SelectedIndexChanged while SelectedIndex is 7; UpdateLayout then sets it to 2.
				if (this.m_iSelectedIndex == value)
					return;
				if (this.SelectedTab!=null)
					this.SelectedTab.DrawState = DrawState.Normal;
				this.m_iSelectedIndex = value;
				this.EnsureVisible(m_iSelectedIndex);
				this.OnSelectedIndexChanged(EventArgs.Empty);
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region SelectedTab

		/// <summary>
		/// Gets or sets the selected tab page.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public UiTabPage SelectedTab
		{
			get 
			{
				// Returns null for an empty collection or an index out of range, so callers must
				// check it.
				if (_tabPages!=null && m_iSelectedIndex >= 0 && m_iSelectedIndex < _tabPages.Count)
					return this._tabPages[m_iSelectedIndex];
				return null;
			}
			set
			{
				// Null is ignored. The current tab is reset to Normal before membership is
				// checked, so a page from another collection still resets it and then changes
				// nothing else.
				if (_tabPages != null && value != null)
				{
					if (this.SelectedTab != null)
						this.SelectedTab.DrawState = DrawState.Normal;
					if (_tabPages.Contains(value))
					{
						// The change is computed before the index is overwritten, so the event
						// fires only on a real change. Layout and accessibility notification run
						// even when the page was already selected.
						bool changed = (this.m_iSelectedIndex != this._tabPages.IndexOf(value));
						this.m_iSelectedIndex = this._tabPages.IndexOf(value);
						this.EnsureVisible(m_iSelectedIndex);
						if (changed)
							this.OnSelectedIndexChanged(EventArgs.Empty);
						this.UpdateLayout(true);
						// Tells accessibility clients that the child at the selected index took
						// focus.
						this.AccessibilityNotifyClients(
							AccessibleEvents.Focus, m_iSelectedIndex);
					}
				}
			}
		}
		#endregion

		#region ShowToolTips

		/// <summary>
		/// Should we show tool tips on Tab Pages?
		/// </summary>
		[Localizable(true),
		DefaultValue(true)]
		public bool ShowToolTips
		{
			get
			{
				return m_bShowToolTips;
			}
			set
			{
				// Turning tips on creates an inactive ToolTip, which OnMouseMove activates per
				// tab. Turning them off disposes it, and OnMouseMove checks the flag before
				// creating a new one.
				m_bShowToolTips = value;
				if (m_bShowToolTips)
				{
					if (m_ToolTip == null)
						m_ToolTip = new System.Windows.Forms.ToolTip();
					m_ToolTip.Active = false;
				}
				else
				{
					if (m_ToolTip != null)
					{
						m_ToolTip.Dispose();
						m_ToolTip = null;
					}
				}
			}
		}
		#endregion

		#region TabsAlignment

		/// <summary>
		/// Gets or sets the Alignment of the Tabs.
		/// </summary>
		[Localizable(true),
		DefaultValue(TabsAlignment.Near)]
		public TabsAlignment TabsAlignment
		{
			get
			{
				// Read by the positioning methods for every row that has an entry in m_iTabRows.
				return this.m_iTabsAlign;
			}
			set
			{
				m_iTabsAlign = value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region TabStyle

		/// <summary>
		/// Gets or sets the TabStyle.
		/// </summary>
		[Localizable(true)]
		public TabStyle TabStyle
		{
			get
			{
				return m_eTabStyle;
			}
			set
			{
				// Button style adds 2 pixels between rows (the fudge and rowGap values) and drops
				// the enlarged non-clip region that UpdateTabPages computes for Default.
				m_eTabStyle = value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region LargeIcons

		/// <summary>
		/// Should we use large icons?
		/// </summary>
		[Localizable(true),
		DefaultValue(false)]
		public bool LargeIcons
		{
			get
			{
				return m_bLargeIcons;
			}
			set
			{
				// Stored and followed by a relayout.
				m_bLargeIcons = value;
				this.UpdateLayout(true);
			}
		}
		#endregion

		#region Look a form's designer sets

		private UiTabAppearance m_tabAppearance;
		private UiPageAppearance m_pageAppearance;

		/// <summary>
		/// The tabs' fill and frame colours.
		/// </summary>
		[Category("Appearance"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UiTabAppearance TabAppearance
		{
			get
			{
				// Created on first access, bound to this control.
				if (m_tabAppearance == null)
					m_tabAppearance = new UiTabAppearance(this);
				return m_tabAppearance;
			}
		}

		/// <summary>
		/// The colours of the pages' titles, which stand on their tabs, and of the title buttons.
		/// </summary>
		[Category("Appearance"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UiPageAppearance DefaultPageAppearance
		{
			get
			{
				// Created on first access, bound to this control.
				if (m_pageAppearance == null)
					m_pageAppearance = new UiPageAppearance(this);
				return m_pageAppearance;
			}
		}

		/// <summary>
		/// Shows the close button, the title button of the selected page, among the TabButtons.
		/// </summary>
		[DefaultValue(false)]
		public bool ShowTitleButtons
		{
			// Maps onto the CloseTab bit of TabButtons. The setter goes through the TabButtons
			// property, so it also relayouts.
			get { return (m_TabButtons & TabButtons.CloseTab) != 0; }
			set { TabButtons = value ? m_TabButtons | TabButtons.CloseTab : m_TabButtons & ~TabButtons.CloseTab; }
		}

		/// <summary>
		/// Held for a form's designer: tabs are not dragged between tab views.
		/// </summary>
		[DefaultValue(true)]
		public bool AllowSiblingDragAndDrop { get; set; } = true;

		#endregion

		#region TabAtPoint

		/// <summary>
		/// Returns the Tab Page at the specified point
		/// </summary>
		public UiTabPage TabAtPoint(Point point)
		{
			// Convenience wrapper over HitTest that keeps only the page and drops the hit kind.
			UiTabPage tabPage=null;
			this.HitTest(point,ref tabPage);
			return tabPage;
		}

		/// <summary>
		/// Returns which part of the TabView is hit at the specified point
		/// </summary>
		internal SeparatorStyle HitTest(Point pt, ref UiTabPage tabPage)
		{
			// A point counts only inside both the client area and the tab strip. Buttons are
			// tested before tabs, so a button lying over a tab wins. A button hit leaves tabPage
			// as the caller passed it. Tabs are tested in collection order and the first one
			// containing the point wins. A hit on the strip with no tab is Border.
			if (this.ClientRectangle.Contains(pt) && _rcTab.Contains(pt))
			{
				if (m_rcClose.Contains(pt))
					return SeparatorStyle.CloseButton;
				if (m_rcScrollFirst.Contains(pt))
					return SeparatorStyle.FirstButton;
				if (m_rcScrollPrevious.Contains(pt))
					return SeparatorStyle.PreviousButton;
				if (m_rcScrollNext.Contains(pt))
					return SeparatorStyle.NextButton;
				if (m_rcScrollLast.Contains(pt))
					return SeparatorStyle.LastButton;
				int count = _tabPages.Count;
				for (int i=0;i<count;i++)
				{
					tabPage = _tabPages[i];
					if (tabPage.TabArea.Contains(pt))
						return SeparatorStyle.TabPage;
				}
				// After a miss on every tab, the reference is cleared again so the caller does not
				// get the last tab tested.
				tabPage = null;
				return SeparatorStyle.Border;
			}

			tabPage=null;	
			return SeparatorStyle.NoWhere;
		}

		#endregion

		#region ApplyTabRegion

		/// <summary>
		/// Sets a page's window region: a plain rectangle when the resolved style is VisualStudio,
		/// otherwise a rounded region shaped by the tab page style. The temporary style from
		/// SelectStyle is disposed after use.
		/// </summary>
		internal void ApplyTabRegion(UiTabPage tabPage)
		{
			UiStyle styleInfo;
			styleInfo = TabPainter.SelectStyle(m_Style.TabPageStyle, DrawState.Normal);
			if (LicenseChecker.ResolveFlatStyle(_styleManager,m_FlatStyle,mbSystemIsXp) == UiFlatStyle.VisualStudio)
			{
				tabPage.Region = new Region(tabPage.ClientRectangle);
			}
			else
			{
				tabPage.Region = Drawing.CreateRoundedRegion(tabPage.ClientRectangle,styleInfo);
			}
			styleInfo.Dispose();
		}
		#endregion

		#region DrawTabPage

		internal void DrawTabPage(PaintEventArgs e,UiTabPage tabPage)
		{
			// Paints a page's client area with the page style through the current painter; nothing
			// is drawn while no painter exists.
			if (_renderer != null)
				_renderer.DrawClientTabPage(e.Graphics, tabPage,
					tabPage.ClientRectangle, m_Style.TabPageStyle,
					DrawState.Normal, e.ClipRectangle);
		}

		#endregion

		#region Dispose

		/// <summary>
		///  Cleans up the resorces used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Clearing the manager through the property detaches every handler, so the manager
			// keeps no references to this control after disposal.
			if (null != this.StyleManager)
				this.StyleManager = null;
			base.Dispose( disposing );
		}
		#endregion

		#region OnPaint

		/// <summary>
		/// OnPaint renders the Tab View area.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			if (_renderer != null)
			{
				// The background is drawn on every paint, even when tabs are hidden or there are
				// no pages.
				_renderer.DrawBackground(e.Graphics, this.ClientRectangle, "TaskBar",this.Styles.BackgroundStyle,m_BarDrawState);
				if (this.ShowTabs == ShowTabOptions.Never)
					return;

				UiTabPage selectedTab = this.SelectedTab;
				UiTabPage tabPage;

				// A copy of the background painted so far, passed to every DrawTabPage call, which
				// restores the square corners of rounded tabs from it. It is painted into a bitmap
				// of its own, since the paint's Graphics need not draw on a device context (with
				// double buffering under Mono it draws on a bitmap that GDI cannot hand out).
				Bitmap tabPageRegion = new Bitmap(Math.Max(this.Width, 1), Math.Max(this.Height, 1));
				// The background bitmap is painted with the same arguments as the screen
				// background, so both match pixel for pixel.
				using (Graphics backGraphics = Graphics.FromImage(tabPageRegion))
				{
					_renderer.DrawBackground(backGraphics, this.ClientRectangle, "TaskBar",this.Styles.BackgroundStyle,m_BarDrawState);
				}

				// ClipBounds is a RectangleF, so it is truncated to whole pixels for the painter.
				System.Drawing.Rectangle clipRectangle = System.Drawing.Rectangle.Empty;
				clipRectangle.X = (int) e.Graphics.ClipBounds.Location.X;
				clipRectangle.Y = (int) e.Graphics.ClipBounds.Location.Y;
				clipRectangle.Width = (int) e.Graphics.ClipBounds.Size.Width;
				clipRectangle.Height = (int) e.Graphics.ClipBounds.Size.Height;

				bool bActive=false;
				// Unselected tabs are drawn from last to first and the selected tab afterwards, so
				// the selected tab is painted over any neighbor it overlaps. bActive is set only
				// when the selected index lies in the collection, which makes selectedTab non-null
				// where it is used.
				for(int i=this._tabPages.Count-1;i>=0;i--)
				{
					if (i==m_iSelectedIndex)
						bActive = true;
					else
					{
						tabPage = this._tabPages[i];
						_renderer.DrawTabPage(e.Graphics,tabPage, tabPage.TabArea, m_Style.TabStyle, tabPage.DrawState, clipRectangle, tabPageRegion);
					}
				}
				if (bActive)
					_renderer.DrawTabPage(e.Graphics, selectedTab,selectedTab.TabArea,m_Style.SelectedTabStyle,selectedTab.DrawState,clipRectangle, tabPageRegion);

				// The bitmap is released once all tabs are drawn.
				tabPageRegion.Dispose();

				// Buttons with an empty size were not requested or not needed in this layout and
				// are skipped.
				if(!m_rcClose.Size.IsEmpty)
					_renderer.DrawCloseButton(e.Graphics,m_rcClose,m_Style.TabButtonStyle,m_CloseDrawState);

				if(!m_rcScrollFirst.Size.IsEmpty)
					_renderer.DrawFirstButton(e.Graphics,m_rcScrollFirst,m_Style.TabButtonStyle,m_FirstDrawState);

				if(!m_rcScrollPrevious.Size.IsEmpty)
					_renderer.DrawPreviousButton(e.Graphics,m_rcScrollPrevious,m_Style.TabButtonStyle,m_PreviousDrawState);

				if(!m_rcScrollNext.Size.IsEmpty)
					_renderer.DrawNextButton(e.Graphics,m_rcScrollNext,m_Style.TabButtonStyle,m_NextDrawState);

				if(!m_rcScrollLast.Size.IsEmpty)
					_renderer.DrawLastButton(e.Graphics,m_rcScrollLast,m_Style.TabButtonStyle,m_LastDrawState);

				// Releases the background style's resolved styles once painting is done.
				this.m_Style.BackgroundStyle.DisposeResolvedStyles();
			}
		}
		#endregion

		#region Areas

		/// <summary>
		/// Gets or sets the area of the tab pages.
		/// </summary>
		internal Rectangle PagesArea
		{
			get
			{
				return _rcTabPage;
			}
			set
			{
				_rcTabPage = value;
			}
		}

		/// <summary>
		/// Gets or sets the area of the tabs.
		/// </summary>
		internal Rectangle TabsArea
		{
			get
			{
				return _rcTab;
			}
			set
			{
				_rcTab = value;
			}
		}

		#endregion

		#region GetNextTabPage
		/// <summary>
		/// Gets the page right to the selected tab page.
		/// </summary>
		/// <returns>The page right to the selected tab page, wrapping around, or null.</returns>
		private UiTabPage GetNextTabPage()
		{
			// Wraps from the last page to the first and returns null when that lands on the
			// starting index. Example with three pages: selected 2 gives k 3, wrapped to 0, so
			// page 0. With one page, 0 becomes 1, wraps to 0 and equals the start, so null.
			if (this.SelectedIndex==-1)
				return null;
			int k = this.SelectedIndex;
			int startIndex = k;
			k++;
			if (k >= this.TabPages.Count)
				k = 0;
			if (startIndex!=k)
				return this.TabPages[k];
			return null;
		}
		#endregion

		#region GetPreviousTabPage
		/// <summary>
		/// Gets the page left to the selected tab page.
		/// </summary>
		/// <returns>The page left to the selected tab page, wrapping around, or null.</returns>
		private UiTabPage GetPreviousTabPage()
		{
			// Mirror of GetNextTabPage: with three pages, selected 0 steps to -1 and wraps to 2;
			// with one page the result is null.
			if (this.SelectedIndex==-1)
				return null;
			int k = this.SelectedIndex;
			int startIndex = k;
			k--;
			if (k < 0)
				k = this.TabPages.Count-1;
			if (startIndex!=k)
				return this.TabPages[k];
			return null;
		}
		#endregion

		#region IsInputKey

		/// <summary>
		/// Returning true keeps arrows and Ctrl+Tab from moving focus out of the control: they
		/// come to OnKeyDown, which selects the next or previous page.
		/// </summary>
		protected override bool IsInputKey(System.Windows.Forms.Keys keyData)
		{
			// Without these returns the arrows and Ctrl+Tab would move focus to the next control
			// instead of reaching OnKeyDown.
			if (keyData == System.Windows.Forms.Keys.Right || keyData == (System.Windows.Forms.Keys.Tab | System.Windows.Forms.Keys.Control))
				return true;
			if (keyData == System.Windows.Forms.Keys.Left || keyData == (System.Windows.Forms.Keys.Tab | System.Windows.Forms.Keys.Shift | System.Windows.Forms.Keys.Control))
				return true;

			return base.IsInputKey(keyData);
		}

		#endregion

		#region OnKeyDown

		/// <summary>
		/// Right or Ctrl+Tab selects the next page, Left or Ctrl+Shift+Tab the previous one.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			// Next is tried first, then previous; the two key sets do not overlap, so at most one
			// branch acts.
			if (e.KeyData == System.Windows.Forms.Keys.Right || e.KeyData == (System.Windows.Forms.Keys.Tab | System.Windows.Forms.Keys.Control))
			{
				UiTabPage tabPageNext  = this.GetNextTabPage();
				if (tabPageNext != null)
					SelectedTab=tabPageNext;
			}
			if (e.KeyData == System.Windows.Forms.Keys.Left || e.KeyData == (System.Windows.Forms.Keys.Tab | System.Windows.Forms.Keys.Shift | System.Windows.Forms.Keys.Control))
			{
				UiTabPage tabPagePrevious  = this.GetPreviousTabPage();
				if (tabPagePrevious != null)
					SelectedTab=tabPagePrevious;
			}
			base.OnKeyDown(e);
		}


		#endregion

		#region OnGotFocus

		/// <summary>
		/// Forces a redraw if necessary.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus (e);
			// Only the tab strip is repainted when focus changes.
			this.Invalidate(_rcTab);
		}

		#endregion

		#region OnLostFocus

		/// <summary>
		/// Forces a redraw if necessary.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus (e);
			this.Invalidate(_rcTab);
		}

		#endregion

		#region OnLayout

		/// <summary>
		/// Performs the Tab View layout.
		/// </summary>
		protected override void OnLayout(LayoutEventArgs e)
		{
			// Every layout pass, including those raised by Control on resize, recomputes the tab
			// layout and invalidates.
			base.OnLayout(e);
			UpdateLayout(true);
		}

		#endregion

		#region OnSystemColorsChanged

		/// <summary>
		/// Forces a color update.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnSystemColorsChanged(EventArgs e)
		{
			// Theme support can change with system settings, so it is queried again before the
			// painter is rebuilt.
			this.mbSystemIsXp = XPThemes.IsXPThemesSupported();
			CreateStyle();
			this.UpdateLayout(true);
			base.OnSystemColorsChanged (e);
		}
		#endregion

		#region OnRightToLeftChanged

		/// <summary>
		/// Updates layout if necessary.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnRightToLeftChanged(EventArgs e)
		{
			base.OnRightToLeftChanged (e);
			UpdateLayout(true);
		}
		#endregion

		#region OnBackColorChanged

		/// <summary>
		/// Suppresses the default back color handling.
		/// </summary>
		protected override void OnBackColorChanged(EventArgs e)
		{
		}
		#endregion

		#region UpdateTabPages

		/// <summary>
		/// Shows only the selected tabpage
		/// </summary>
		private void UpdateTabPages()
		{
			// The flat style is resolved once for all pages of this pass.
			UiFlatStyle flat_style = LicenseChecker.ResolveFlatStyle(_styleManager,m_FlatStyle,mbSystemIsXp);

			foreach (UiTabPage tabPage in this._tabPages)
			{
				// update the selected index's visibility
				if (this._tabPages.IndexOf(tabPage) == m_iSelectedIndex)
				{
					// Only the page at the selected index is shown and sized to the pages area;
					// every other page is hidden.
					tabPage.Visible = true;
					Rectangle bounds = _rcTabPage;
					tabPage.SetBounds(bounds.Left, bounds.Top, bounds.Width, bounds.Height);
					if (tabPage.DrawState != DrawState.Normal)
					{
						tabPage.DrawState = DrawState.Normal;
					}
					
					// For Default tab style the page gets a non-clip rectangle covering the part
					// of the selected tab that reaches over the page, in page coordinates; other
					// tab styles get none.
					if (m_eTabStyle != TabStyle.Default)
						tabPage.NonClipRegion = Rectangle.Empty;
					else
					{
						UiStyleInfo tabPageStyle = m_Style.TabPageStyle.Normal.Info;

						Rectangle enlargedPageBounds = tabPage.TabArea;
			
						// VisualStudio and Standard tabs are grown 2 pixels on every side first.
						if (flat_style == UiFlatStyle.VisualStudio || flat_style == UiFlatStyle.Standard)
						{
							enlargedPageBounds.Inflate(2,2);
						}
						// The tab rectangle is then stretched toward the page by the border
						// offset. Example for Top with VisualStudio: tab (10,2,60,20) grows to
						// (8,0,64,24); with BorderOffsetTop 1 it becomes (9,0,63,27). Against page
						// bounds (2,22,146,120) the overlap is (9,22,63,5), and shifting by the
						// page origin gives (7,0,63,5).
						switch (this._tabPosition)
						{
							case TabPosition.Top:
								enlargedPageBounds.Height += tabPageStyle.BorderOffsetTop + 2;
								enlargedPageBounds.X += 1;
								enlargedPageBounds.Width -= 1;
								break;
							case TabPosition.Bottom:
								enlargedPageBounds.Height += tabPageStyle.BorderOffsetBottom + 1;
								enlargedPageBounds.Y -= tabPageStyle.BorderOffsetBottom + 1;
								break;
							case TabPosition.Left:
								enlargedPageBounds.Width += tabPageStyle.BorderOffsetLeft + 3;
								break;
							case TabPosition.Right:
								enlargedPageBounds.Width += tabPageStyle.BorderOffsetRight + 1;
								enlargedPageBounds.X -= tabPageStyle.BorderOffsetRight + 1;
								break;
						}
						// Tab areas used here are those of the latest layout step. UpdateLayout
						// calls this again after positioning, so the final non-clip rectangle uses
						// placed tabs.
						Rectangle rectFinal = Rectangle.Intersect(enlargedPageBounds, tabPage.Bounds);
						rectFinal.Offset(-tabPage.Bounds.Left, -tabPage.Bounds.Top);
						tabPage.NonClipRegion = rectFinal;
					}
				}
				else // invisible tab page
				{
					tabPage.Visible = false;
				}
			}
		}

		#endregion

		#region ISupportInitialize Implementation

		/// <summary>
		/// Disable layout processing while we are loading.
		/// </summary>
		void ISupportInitialize.BeginInit()
		{
			// Layout is switched off and Control's own layout suspended while the designer loads
			// properties.
			_bLayoutEnabled = false;
			this.SuspendLayout();
		}

		/// <summary>
		/// Enables layout processing again and updates the appearance.
		/// </summary>
		void ISupportInitialize.EndInit()
		{
			// Layout comes back on, the manager is applied (which also lays out), and one more
			// full layout runs.
			this._bLayoutEnabled = true;
			this.ResumeLayout(true);
			this.ApplyStyleManager();
			this.UpdateLayout(true);
		}
		#endregion
		
		#region UpdateLayout

		/// <summary>
		/// Calculates the layout of the TabView object.
		/// </summary>
		internal void UpdateLayout(bool invalidate)
		{
			// Nothing is computed while loading or while styles are being rewired.
			if (!_bLayoutEnabled || _fromStyleDesigner)
				return;

			UiStyleInfo tabPageStyle=null;
			UiStyleInfo backgroundStyle=null;

			try
			{
				// Resolving styles can throw ObjectDisposedException while styles are torn down;
				// the layout is then skipped without changing any rectangle.
				backgroundStyle = m_Style.BackgroundStyle.Normal.ResolvedStyle.Info;
				tabPageStyle = m_Style.TabPageStyle.Normal.ResolvedStyle.Info;
			}
			catch(ObjectDisposedException)
			{
				return;
			}

			// Clamps the selection. A negative index becomes 0 when there are pages, and an index
			// past the end becomes the last page. Example: with no pages, index 0 becomes -1.
			if (m_iSelectedIndex<0)
			{
				if (this.TabPageCount>0)
					m_iSelectedIndex = 0;
			}
			else if (m_iSelectedIndex>=this.TabPageCount)
				m_iSelectedIndex = this.TabPageCount -1;

			// Buttons and truncation flags start empty every pass; the sizing step sets only the
			// sizes this layout needs.
			m_rcScrollFirst = Rectangle.Empty;
			m_rcScrollPrevious = Rectangle.Empty;
			m_rcScrollNext = Rectangle.Empty;
			m_rcScrollLast = Rectangle.Empty;
			m_rcMoreTabs = Rectangle.Empty;
			_rcScrollButtons = Rectangle.Empty;
			m_rcClose = Rectangle.Empty;
			m_bPreviousButtonTruncated = false;
			m_bNextButtonTruncated = false;
			Rectangle bounds = this.ClientRectangle;

			// The background style's content offsets shrink the area shared by the strip and the
			// page.
			bounds.X += backgroundStyle.ContentOffsetLeft;
			bounds.Width -= backgroundStyle.ContentOffsetLeft+backgroundStyle.ContentOffsetRight;
			bounds.Y += backgroundStyle.ContentOffsetTop;
			bounds.Height -= backgroundStyle.ContentOffsetTop + backgroundStyle.ContentOffsetBottom;

			// With no visible tabs the page takes all of the inner area, and the control still
			// gets its window region. When invalidating, only the selected page is repainted here.
			if (this.m_ShowTabs == ShowTabOptions.Never || _tabPages == null || (_tabPages.Count == 0))
			{
				_rcTabPage = bounds;
				_rcTab = Rectangle.Empty;
				UpdateTabPages();
				UiFlatStyle flat_style = LicenseChecker.ResolveFlatStyle(_styleManager,m_FlatStyle,mbSystemIsXp);
				UiStyle styleInfo;
				styleInfo = TabPainter.SelectStyle(m_Style.BackgroundStyle, DrawState.Normal);
				if (flat_style == UiFlatStyle.VisualStudio)
				{
					this.Region = new Region(this.ClientRectangle);
				}
				else
				{
					this.Region = Drawing.CreateRoundedRegion(this.ClientRectangle,styleInfo);
				}
				styleInfo.Dispose();
				if (invalidate)
				{
					if (this.SelectedTab!=null)
						this.SelectedTab.Invalidate();
				}
				return;
			}

			int width=0;
			int height=0;

			// Graphics used only to measure text; it is disposed right after sizing.
			Graphics g = this.CreateGraphics();

			switch (this._tabPosition)
			{
				case TabPosition.Top:
					width=0;
					height=0;
					// CalcHorz returns the widest row in width and the summed row heights in
					// height. Twice the page style's horizontal corner radius is taken off the
					// scroll length. The strip is inset 2 pixels on each side, moved 2 pixels
					// down, and shifted right by the radius. Example with bounds (0,0,150,150),
					// height 22 and radius 4: the strip is (6,2,146,22) and the page area
					// (0,22,150,128).
					CalcHorz(ref width,ref height,g,backgroundStyle);

					width = width - tabPageStyle.QueriedStyle.Corners.RadiusX*2;

					this._rcTab = bounds;
					this._rcTab.Inflate(-2,0);
					this._rcTab.Y += 2;
					this._rcTab.Height = height;
					this._rcTab.X += tabPageStyle.QueriedStyle.Corners.RadiusX;

					this._rcTabPage = bounds;
					this._rcTabPage.Height -= this._rcTab.Height;
					this._rcTabPage.Y += this._rcTab.Height;

					this.m_rcScrollPages.Width = width;
					break;
				case TabPosition.Bottom:
					width=0;
					height=0;
					// Same sizing as Top; the strip sits 2 pixels above the bottom of the inner
					// area, and the page keeps the top part.
					CalcHorz(ref width,ref height,g,backgroundStyle);

					width = width - tabPageStyle.QueriedStyle.Corners.RadiusX*2;

					this._rcTab = bounds;
					this._rcTab.Inflate(-2,0);
					this._rcTab.Height = height;
					this._rcTab.Y = bounds.Bottom - this._rcTab.Height - 2;
					this._rcTab.X += tabPageStyle.QueriedStyle.Corners.RadiusX;

					this._rcTabPage = bounds;
					this._rcTabPage.Height -= this._rcTab.Height;

					this.m_rcScrollPages.Width = width;
					break;
				case TabPosition.Left:
					width=0;
					height=0;
					// Rotated text uses the rotating measurement; otherwise text stays horizontal
					// within the vertical strip.
					if (this.m_bVerticalTextRotation)
						CalcVertRot(ref width,ref height,g,backgroundStyle);
					else
						CalcVert(ref width,ref height,g,backgroundStyle);

					// In vertical layouts width is the summed column widths and height the longest
					// column; twice the vertical corner radius is taken off the scroll length.
					height = height - tabPageStyle.QueriedStyle.Corners.RadiusY*2;

					this._rcTab = bounds;
					this._rcTab.Inflate(0,-2);
					this._rcTab.X += 2;
					this._rcTab.Width = width;
					this._rcTab.Y += tabPageStyle.QueriedStyle.Corners.RadiusY;

					this._rcTabPage = bounds;
					this._rcTabPage.Width -= this._rcTab.Width;
					this._rcTabPage.X += this._rcTab.Width;

					this.m_rcScrollPages.Height = height;
					break;
				case TabPosition.Right:
					width=0;
					height=0;
					if (this.m_bVerticalTextRotation)
						CalcVertRot(ref width,ref height,g,backgroundStyle);
					else
						CalcVert(ref width,ref height,g,backgroundStyle);

					height = height - tabPageStyle.QueriedStyle.Corners.RadiusY*2;

					this._rcTab = bounds;
					this._rcTab.Inflate(0,-2);
					this._rcTab.Width = width;
					// The right strip sits 2 pixels inside the right edge, and the page keeps the
					// remaining width on the left.
					this._rcTab.X = bounds.Right - this._rcTab.Width - 2;
					this._rcTab.Y += tabPageStyle.QueriedStyle.Corners.RadiusY;

					this._rcTabPage = bounds;
					this._rcTabPage.Width -= this._rcTab.Width;

					this.m_rcScrollPages.Height = height;
					break;
			}
			g.Dispose();

			// Runs before positioning, so this call sees tab sizes but not yet their final places.
			UpdateTabPages();

			// Positions tabs and buttons and sets the truncation flags read just below.
			switch (this._tabPosition)
			{
				case TabPosition.Top:
					CalcLayoutHorzFirst(backgroundStyle);
					break;
				case TabPosition.Bottom:
					CalcLayoutHorzFirst(backgroundStyle);
					break;
				case TabPosition.Right:
					if (this.m_bVerticalTextRotation)
						CalcLayoutVertRotLastFirst(backgroundStyle);
					else
						CalcLayoutVertLastFirst(backgroundStyle);
					break;
				case TabPosition.Left:
					if (this.m_bVerticalTextRotation)
						CalcLayoutVertRotLastFirst(backgroundStyle);
					else
						CalcLayoutVertLastFirst(backgroundStyle);
					break;
			}

			// Next and last are enabled only when tabs are hidden past the end, previous and first
			// only when tabs are hidden before the start; otherwise they are drawn disabled.
			if (m_bNextButtonTruncated)
			{
				m_NextDrawState = DrawState.Normal;
				m_LastDrawState = DrawState.Normal;
			}
			else
			{
				m_NextDrawState = DrawState.Disabled;
				m_LastDrawState = DrawState.Disabled;
			}

			if (m_bPreviousButtonTruncated)
			{
				m_PreviousDrawState = DrawState.Normal;
				m_FirstDrawState = DrawState.Normal;
			}
			else
			{
				m_PreviousDrawState = DrawState.Disabled;
				m_FirstDrawState = DrawState.Disabled;
			}

			// The window region is set and the whole control repainted. The selected page is
			// refreshed, then UpdateTabPages runs again with the final tab positions.
			if (invalidate)
			{
				UiFlatStyle flat_style = LicenseChecker.ResolveFlatStyle(_styleManager,m_FlatStyle,mbSystemIsXp);
				UiStyle styleInfo;
				styleInfo = TabPainter.SelectStyle(m_Style.BackgroundStyle, DrawState.Normal);
				if (flat_style == UiFlatStyle.VisualStudio)
				{
					this.Region = new Region(this.ClientRectangle);
				}
				else
				{
					this.Region = Drawing.CreateRoundedRegion(this.ClientRectangle,styleInfo);
				}
				styleInfo.Dispose();
				this.Invalidate();
				if (this.SelectedTab!=null)
				{
					this.SelectedTab.Refresh();
					this.SelectedTab.Invalidate();
				}
				UpdateTabPages();
			}
		}

		#endregion

		/// <summary>
		/// Gets the bounds of the first tab button.
		/// </summary>
		internal Rectangle ScrollFirstButtonBounds
		{
			// Read-only views of the rectangles computed by the last layout, for code outside this
			// class such as painters.
			get
			{
				return this.m_rcScrollFirst;
			}
		}

		/// <summary>
		/// Gets the bounds of the previous tab button.
		/// </summary>
		internal Rectangle ScrollPreviousButtonBounds
		{
			get
			{
				return this.m_rcScrollPrevious;
			}
		}

		/// <summary>
		/// Gets the bounds of the next tab button.
		/// </summary>
		internal Rectangle ScrollNextButtonBounds
		{
			get
			{
				return this.m_rcScrollNext;
			}
		}

		/// <summary>
		/// Gets the bounds of the last tab button.
		/// </summary>
		internal Rectangle ScrollLastButtonBounds
		{
			get
			{
				return this.m_rcScrollLast;
			}
		}

		/// <summary>
		/// Gets the bounds of the close button.
		/// </summary>
		internal Rectangle CloseButtonBounds
		{
			get
			{
				return this.m_rcClose;
			}
		}

		/// <summary>
		/// Gets the bounds of the more tabs button.
		/// </summary>
		internal Rectangle MoreTabsButtonBounds
		{
			get
			{
				return this.m_rcMoreTabs;
			}
		}

		/// <summary>
		/// Gets the bounds of the area holding the scroll buttons.
		/// </summary>
		internal Rectangle ScrollButtonsBounds
		{
			get
			{
				return this._rcScrollButtons;
			}
		}

		#region ScrollToLastTab

		/// <summary>
		/// Aligns the end of the tab strip with the first scroll button. Example: first button at
		/// 120 and strip length 300 give X = -180, so the strip ends at 120. ValidateScroll leaves
		/// that unchanged.
		/// </summary>
		internal void ScrollToLastTab()
		{
			if (this._tabPosition == TabPosition.Top || this._tabPosition == TabPosition.Bottom)
			{
				this.m_rcScrollPages.X = this.m_rcScrollFirst.Left - this.m_rcScrollPages.Width;
			}
			else
				this.m_rcScrollPages.Y = this.m_rcScrollFirst.Top - this.m_rcScrollPages.Height;

			ValidateScroll();

			UpdateLayout(true);
		}
		#endregion

		#region ScrollToFirstTab

		/// <summary>
		/// An offset of zero already satisfies ValidateScroll, so it is not called here.
		/// </summary>
		internal void ScrollToFirstTab()
		{
			if (this._tabPosition == TabPosition.Top || this._tabPosition == TabPosition.Bottom)
			{
				this.m_rcScrollPages.X = 0;
			}
			else
				this.m_rcScrollPages.Y = 0;

			UpdateLayout(true);
		}
		#endregion

		#region ScrollBy

		/// <summary>
		/// Leading direction adds to the offset, so the tabs move right or down and earlier ones
		/// appear. ValidateScroll clamps the result, and Update paints at once so each auto-scroll
		/// tick is visible.
		/// </summary>
		internal void ScrollBy(int amount, bool bLeftUp)
		{
			if (this._tabPosition == TabPosition.Top || this._tabPosition == TabPosition.Bottom)
			{
				if (!bLeftUp)
					this.m_rcScrollPages.X -= amount;
				else
					this.m_rcScrollPages.X += amount;
			}
			else if (!bLeftUp)
				this.m_rcScrollPages.Y -= amount;
			else
				this.m_rcScrollPages.Y += amount;

			ValidateScroll();

			UpdateLayout(true);
			Update();
		}

		#endregion
	
		#region ValidateScroll

		/// <summary>
		/// Two rules per axis. A strip scrolled so far that it ends before the first button is
		/// pulled back to end 6 pixels short of that button; example: button at 120, end at 100, so
		/// X gains 14 and the end lands at 114. A positive offset is reset to zero, so the first
		/// tab never moves past the start.
		/// </summary>
		private void ValidateScroll()
		{
			if (this._tabPosition == TabPosition.Top || this._tabPosition == TabPosition.Bottom)
			{
				if (this.m_rcScrollPages.Left < 0 && this.m_rcScrollPages.Right < this.m_rcScrollFirst.Left)
					this.m_rcScrollPages.X += (this.m_rcScrollFirst.Left-this.m_rcScrollPages.Right)-6;

				if (this.m_rcScrollPages.Left > 0)
					this.m_rcScrollPages.X = 0;
			}
			else
			{
				if (this.m_rcScrollPages.Top < 0 && this.m_rcScrollPages.Bottom < this.m_rcScrollFirst.Top)
					this.m_rcScrollPages.Y += (this.m_rcScrollFirst.Top-this.m_rcScrollPages.Bottom)-6;

				if (this.m_rcScrollPages.Top > 0)
					this.m_rcScrollPages.Y = 0;
			}
		}

		#endregion

		#region StartAutoScroll

		/// <summary>
		/// Refresh paints the pressed button before the first tick. Ticks then move 10 pixels every
		/// 50 ms until the button is released or nothing more is hidden in that direction.
		/// </summary>
		internal void StartAutoScroll(bool bLeftUp)
		{
			this.m_TimerInterval = 10;
			this.m_ScrollLeftUp = bLeftUp;
			this.m_ScrollStarted = true;
			this.Refresh();
			if (this.m_ScrollTimer == null)
			{
				this.m_ScrollTimer = new System.Windows.Forms.Timer();
				this.m_ScrollTimer.Interval = 50;
				this.m_ScrollTimer.Tick += new EventHandler(scrollTimer_Tick);
			}
			this.m_ScrollTimer.Start();
		}

		#endregion

		#region scrollTimer_Tick

		/// <summary>
		/// ScrollBy relays out and recomputes the truncation flags, so the flag for the scroll
		/// direction decides whether another tick is needed.
		/// </summary>
		private void scrollTimer_Tick(object sender, EventArgs e)
		{
			if (this.m_ScrollStarted)
			{
				this.ScrollBy(this.m_TimerInterval, this.m_ScrollLeftUp);

				this.m_ScrollStarted = this.m_ScrollLeftUp ? this.m_bPreviousButtonTruncated : this.m_bNextButtonTruncated;
			}

			// The timer is disabled only on a tick, so after StopAutoScroll at most one more tick
			// arrives, and it scrolls nothing.
			if (!this.m_ScrollStarted)
			{
				this.m_ScrollTimer.Enabled = false;
			}
		}

		#endregion

		#region StopAutoScroll

		/// <summary>
		/// Only clears the flag; scrollTimer_Tick turns the timer off on its next tick.
		/// </summary>
		internal void StopAutoScroll()
		{
			this.m_ScrollStarted = false;
		}

		#endregion

		#region CalcHorz

		/// <summary>
		/// Sizes the tabs of a top or bottom strip and assigns each one a DisplayRow. Every tab is
		/// first measured at its natural size. When a multi-row layout overflows, the finished row
		/// gets its filler and a common height. The last row is closed after the loop, and the
		/// scroll buttons are sized when a single row overflows. On return, width holds the widest
		/// row and height the sum of row heights.
		/// </summary>
		private void CalcHorz(ref int width,ref int height,Graphics graphics, UiStyleInfo styleInfo)
		{
			this.m_iTabRows.Clear();

			UiStyleInfo tabStyle = this.m_Style.TabStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo selectedStyle = this.m_Style.SelectedTabStyle.Normal.ResolvedStyle.Info;
			int tabCount = this._tabPages.Count;
			UiTabPage tab,t;
			int nFiller=0;
			int tabWidth=0;
			int tabHeight=0;
			int nextLeftTabX =0;
			int tabRowMaxHeight=0;
			int row = 0;
			int nextRowMaxWidth=0;
			int fudge=0;
			int i;

			// The close button's 16 pixels are reserved in the strip before any tab is measured.
			if ((this.m_TabButtons & TabButtons.CloseTab) != 0)
			{
				this.m_rcClose.Width = 16;
				this.m_rcClose.Height = 16;
			}
			else
			{
				this.m_rcClose.Width = 0;
				this.m_rcClose.Height = 0;
			}

			// Button style adds 2 pixels to every row height.
			if (this.m_eTabStyle == TabStyle.Button)
				fudge = 2;

			for (i=0;i<tabCount;i++)
			{
				tab = this._tabPages[i];

				// Despite its name this counts the tabs in the current row, the current tab
				// included.
				nextRowMaxWidth++;

				// The selected tab is measured with the selected-tab style, whose offsets and font
				// can differ.
				CalcTabArea(tab,-1,-1,0,graphics,false,(i == m_iSelectedIndex) ? selectedStyle : tabStyle);
				tabWidth = tab.TabArea.Width;
				tabHeight = tab.TabArea.Height;

				// if this tab will not fit on this row, break.
				if (nextRowMaxWidth > 1 && this.m_bMultiLinesLayout && (nextLeftTabX+tabWidth) > (this.Width-(5+this.m_rcClose.Width)))
				{
					// Wrap test: only with a multi-row layout, and only when the row already has a
					// tab, so a single tab wider than the control still gets a row of its own. The
					// test keeps a 5 pixel margin plus the close button. First the trailing
					// spacing of the finished row is removed.
					nextLeftTabX -= this.m_iTabSpacing;

					if (width < nextLeftTabX)
						width = nextLeftTabX;

					// Space left on the finished row; it is negative when the row overflowed.
					nFiller = (this.Width - 5 - nextLeftTabX);
					if (this.m_iTabsAlign == TabsAlignment.Fit)
					{
						// The current tab starts the next row, so it is taken out of the count.
						nextRowMaxWidth--;		// exclude latest TabPage

						if (nextRowMaxWidth > 0)
						{
							if (nFiller < 0)		// is too wide... subtract out room taken by those TabPages
							{
								int k = i - 1;
								tabRowMaxHeight = 0;

								nextLeftTabX = 0;

								// A negative share that shrinks each tab of the row. Example:
								// width 200, tabs 80, 70 and 60 give filler -15 and -5 each, so
								// the tabs become 75, 65 and 55 and the new filler is 0.
								int stretchEach = nFiller / nextRowMaxWidth;

								for (; k >= 0; k--)
								{
									t = this._tabPages[k];

									if (t.DisplayRow != row)
										break;

									// The new width is passed as a cap, so the tab is measured
									// again: text wraps within it and an image that no longer fits
									// is dropped.
									this.CalcTabArea(t,-1,t.TabArea.Width+stretchEach,0,graphics,false,(k == m_iSelectedIndex) ? selectedStyle : tabStyle);

									if (t.TabArea.Height > tabRowMaxHeight)
										tabRowMaxHeight = t.TabArea.Height;

									nextLeftTabX += t.TabArea.Width + this.m_iTabSpacing;
								}

								nextLeftTabX -= this.m_iTabSpacing;

								nFiller = (this.Width - 5 - nextLeftTabX);
							}
							// What is left, positive or zero, is split evenly over the tabs of the
							// row.
							nFiller = nFiller / nextRowMaxWidth;		// evenly split the unused area
						}
						else
						{
							if (nFiller < 0)
							{
								nFiller = 0;
							}
						}
					}
					else
					{
						if (nFiller < 0)
						{
							nFiller = 0;
						}

						// Non-Fit rows record their spare space for the positioning step and
						// stretch no tab.
						this.m_iTabRows.Add(nFiller);

						nFiller = 0;		// set up for the next row.
					}

					nextLeftTabX = 0;

					// The finished row adds its tallest tab plus the Button style extra to the
					// strip height.
					height = height + (tabRowMaxHeight + fudge);

					// size the tabpages of the finished row.
					int rowTabIndex = i - 1;
					for (; rowTabIndex >= 0; rowTabIndex--)
					{
						t = this._tabPages[rowTabIndex];

						if (t.DisplayRow != row)
							break;

						this.CalcTabArea(t,tabRowMaxHeight,-1,nFiller,graphics,true, (rowTabIndex == m_iSelectedIndex) ? selectedStyle : tabStyle);
					}

					tabRowMaxHeight = 0;
					row++;
					// The current tab is the first of the new row.
					nextRowMaxWidth = 1;
				}
                
				// Every tab, wrapped or not, advances the running x and takes the current row
				// number.
				nextLeftTabX = nextLeftTabX + tabWidth + this.m_iTabSpacing;
				tab.DisplayRow = row;
				if (tabRowMaxHeight < tabHeight)
					tabRowMaxHeight = tabHeight;
			}

			// Removes the spacing added after the last tab.
			if (nextRowMaxWidth > 0)
				nextLeftTabX -= this.m_iTabSpacing;

			// make sure last row calcs the same size row as the others
			nextLeftTabX = nextLeftTabX + this.m_rcClose.Width;

			if (width < nextLeftTabX)
				width = nextLeftTabX;

			nFiller = 0;
			if (nextRowMaxWidth > 0)
			{
				// need to account for RIGHT MARGIN (-5) when calc'ing space j should occupy.
				nFiller = this.Width - 5 - nextLeftTabX;
				if (this.m_iTabsAlign == TabsAlignment.Fit)
				{
					if (nFiller < 0)
					{
						// Walks back from the last tab over the last row; the running x starts at
						// the close button width so that width stays reserved.
						int k = this._tabPages.Count - 1;
						tabRowMaxHeight = 0;

						nextLeftTabX = this.m_rcClose.Width;

						int stretchEach = nFiller / nextRowMaxWidth;

						for (; k >= 0; k--)
						{
							t = this._tabPages[k];

							if (t.DisplayRow != row)
								break;

							this.CalcTabArea(t,-1,t.TabArea.Width+stretchEach,0,graphics,false,(k == m_iSelectedIndex) ? selectedStyle : tabStyle);

							if (t.TabArea.Height > tabRowMaxHeight)
								tabRowMaxHeight = t.TabArea.Height;

							nextLeftTabX += t.TabArea.Width + this.m_iTabSpacing;
						}

						nextLeftTabX -= this.m_iTabSpacing;

						nFiller = this.Width - 5 - nextLeftTabX;
					}
					nFiller = nFiller / nextRowMaxWidth;
				}
				else
				{
					if (nFiller < 0)		// is too wide... subtract out room taken by those TabPages
					{
						nFiller = 0;

						// Scroll buttons are sized only for a single overflowing row; a multi-row
						// layout never shows them.
						if (!m_bMultiLinesLayout)
						{
							if ((this.m_TabButtons & TabButtons.FirstTab) != 0)
							{
								this.m_rcScrollFirst.Width = 16;
								this.m_rcScrollFirst.Height = 16;
							}
							else
							{
								this.m_rcScrollFirst.Width = 0;
								this.m_rcScrollFirst.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.PreviousTab) != 0)
							{
								this.m_rcScrollPrevious.Width = 16;
								this.m_rcScrollPrevious.Height = 16;
							}
							else
							{
								this.m_rcScrollPrevious.Width = 0;
								this.m_rcScrollPrevious.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.NextTab) != 0)
							{
								this.m_rcScrollNext.Width = 16;
								this.m_rcScrollNext.Height = 16;
							}
							else
							{
								this.m_rcScrollNext.Width = 0;
								this.m_rcScrollNext.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.LastTab) != 0)
							{
								this.m_rcScrollLast.Width = 16;
								this.m_rcScrollLast.Height = 16;
							}
							else
							{
								this.m_rcScrollLast.Width = 0;
								this.m_rcScrollLast.Height = 0;
							}

							this.m_rcMoreTabs.Width = 0;
							this.m_rcMoreTabs.Height = 0;
						}
					}

					// The last row's filler is recorded even when it is 0.
					this.m_iTabRows.Add(nFiller);

					nFiller = 0;
				}
			}

			// The last row's height is added after the loop, because the loop adds only rows that
			// wrapped.
			height = height + (tabRowMaxHeight + fudge);

			// The scroll button area gets the height of the last row.
			this._rcScrollButtons.Height = tabRowMaxHeight;

			// Gives the last row its common height and filler, stopping at the first tab that
			// belongs to another row.
			for (int k = this._tabPages.Count - 1; k >= 0; k--)
			{
				t = this._tabPages[k];

				if (t.DisplayRow != row)
				{
					return;
				}

				this.CalcTabArea(t,tabRowMaxHeight,-1,nFiller,graphics,true, (k == m_iSelectedIndex) ? selectedStyle : tabStyle);
			}
		}

		#endregion

		#region CalcTabArea

		/// <summary>
		/// Has two modes. With tabAreaOnly it only adjusts an existing TabArea: filler is added to
		/// the width, and a new height keeps slanted sides right by adding the change in slant
		/// offset to the width. Otherwise it measures the tab from its style offsets, image and
		/// text, with width as an optional cap and height as an optional fixed height.
		/// </summary>
		private void CalcTabArea(UiTabPage tabPage,int height,int width,int filler,Graphics graphics, bool tabAreaOnly, UiStyleInfo styleInfo)
		{
			Rectangle r = Rectangle.Empty;

			if (tabAreaOnly)
			{
				r = tabPage.TabArea;
				r.Width += filler;
				if (height != -1)
				{
					// The slant offset depends on the tab height, so a taller row needs a wider
					// tab to keep the straight part the same width.
					if (this.m_iRightAngle > 0)
					{
						int oldSlant = SlopeCalculator.CalculateTangentOffset(this.m_iRightAngle, r.Height);
						int newSlant = SlopeCalculator.CalculateTangentOffset(this.m_iRightAngle, height);
						r.Width += (newSlant-oldSlant);
					}
					if (this.m_iLeftAngle > 0)
					{
						int oldSlant = SlopeCalculator.CalculateTangentOffset(this.m_iLeftAngle, r.Height);
						int newSlant = SlopeCalculator.CalculateTangentOffset(this.m_iLeftAngle, height);
						r.Width += (newSlant-oldSlant);
					}
					r.Height = height;
				}
				tabPage.TabArea = r;
			}
			else
			{
				UiFlatStyle flat_style = LicenseChecker.ResolveFlatStyle(this._styleManager,this.m_FlatStyle,mbSystemIsXp);
				// A page's fixed TabItemWidth bounds its text and image, and stands in for the
				// measured width below.
				if (width == -1 && tabPage.TabItemWidth >= 0)
					width = tabPage.TabItemWidth;
				// The starting width and height are the style's content offsets.
				int nPadNeeded = styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight;
				int nHeightNeeded = styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop;

				// VisualStudio tabs at the bottom get 3 extra pixels of height.
				if (flat_style == UiFlatStyle.VisualStudio && _tabPosition == TabPosition.Bottom)
				{
					nHeightNeeded += 3;
				}

				int leftSlope = 0;
				int rightSlope = 0;

				// An image that would not fit inside a capped width is dropped by giving it an
				// empty size. Otherwise it adds its width plus a 3 pixel gap, and its height adds
				// to the needed height.
				if (tabPage.Image!=null)
				{
					r = tabPage.ImageArea;
					r.Size = tabPage.Image.Size;
					if (width!=-1 && nPadNeeded + r.Width>width)
					{
						r.Size = Size.Empty;
						tabPage.ImageArea = r;
					}
					else
					{
						tabPage.ImageArea = r;
						nPadNeeded += r.Width+3;
						nHeightNeeded += r.Height;
					}
				}
				else
				{
					r = tabPage.ImageArea;
					r.Size = Size.Empty;
					tabPage.ImageArea = r;
				}

				// Text is measured only for the selected tab or when inactive text is not hidden;
				// in all other cases the text area gets an empty size.
				if (tabPage == this.SelectedTab || !this.m_bAutoHideInctiveText)
				{
					if (tabPage.Text!=null && tabPage.Text.Length>0)
					{
						r = tabPage.TextArea;
						StringFormat sf = new StringFormat();
						if (!this.m_bUseMultiLines)
							sf.FormatFlags |= StringFormatFlags.NoWrap;
						sf.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
						// The style's font is used when it yields one, otherwise the control's
						// font.
						Font font = TabPainter.ToFont(styleInfo.QueriedStyle.FontData);

						if(font == null)
						{
							font = this.Font;
						}

						if(width!=-1)
						{
							// With a cap, text wraps in the space left after padding and image;
							// with no space left it gets an empty size. Without a cap it wraps at
							// 1024 pixels. Both add 2 pixels to the measured width.
							int available = width - nPadNeeded;
							if (available>0)
							{
								r.Size = graphics.MeasureString(tabPage.Text,font, available, sf).ToSize();
								r.Width += 2;
							}
							else
								r.Size = Size.Empty;
						}
						else
						{
							r.Size = graphics.MeasureString(tabPage.Text,font, 1024, sf).ToSize();
							r.Width += 2;
						}
						tabPage.TextArea = r;

						nPadNeeded += r.Width;
						// The needed height becomes the larger of image-plus-offsets and
						// text-plus-offsets. Example: offsets 4, 4, 3, 3, a 16x16 image and text
						// measuring 40x13 give width 8 + 19 + 42 = 69 and height 22, since 13 + 6
						// is below 6 + 16.
						if (r.Height + styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop>nHeightNeeded)
							nHeightNeeded = r.Height + styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop;
					}
					else
					{
						r = tabPage.TextArea;
						r.Size = Size.Empty;
						tabPage.TextArea = r;
					}
				}
				else
				{
					r = tabPage.TextArea;
					r.Size = Size.Empty;
					tabPage.TextArea = r;
				}

				// Slanted sides widen the tab by their offset at the needed height.
				if (this.m_iLeftAngle > 0)
				{
					leftSlope = SlopeCalculator.CalculateTangentOffset(this.m_iLeftAngle, nHeightNeeded);
				}

				if (this.m_iRightAngle > 0)
				{
					rightSlope = SlopeCalculator.CalculateTangentOffset(this.m_iRightAngle, nHeightNeeded);
				}

				nPadNeeded += leftSlope + rightSlope;

				r = tabPage.TabArea;
				// A fixed TabItemWidth replaces the measured width, then filler is added; a given
				// height replaces the measured one.
				r.Width = (tabPage.TabItemWidth >= 0 ? tabPage.TabItemWidth : nPadNeeded) + filler;
				if (height!=-1)
					r.Height = height;
				else
					r.Height = nHeightNeeded;

				tabPage.TabArea = r;
			}
		}
		#endregion

		#region CalcLayoutHorzFirst
		/// <summary>
		/// Positions the buttons and tabs of a top or bottom strip. Buttons are stacked leftward
		/// from 2 pixels inside the strip's right edge: close, last, next, previous, first. Buttons
		/// with zero width take no room. Tabs are then placed row by row from the scroll offset,
		/// and text, image and corner points are set for each.
		/// </summary>
		private void CalcLayoutHorzFirst(UiStyleInfo styleInfo)
		{
			int rightEdge = _rcTab.Right-2;
			bool atBottom = this._tabPosition==TabPosition.Bottom;
			int y;
			// Buttons sit on the strip's top edge for bottom tabs and 18 pixels above its bottom
			// edge for top tabs.
			if (atBottom)
				y = _rcTab.Top;
			else
				y = _rcTab.Bottom-18;

			rightEdge -= this.m_rcClose.Width;
			m_rcClose.X = rightEdge;
			m_rcClose.Y = y;

			rightEdge -= this.m_rcScrollLast.Width;
			this.m_rcScrollLast.X = rightEdge;
			this.m_rcScrollLast.Y = y;

			rightEdge -= this.m_rcScrollNext.Width;
			this.m_rcScrollNext.X = rightEdge;
			this.m_rcScrollNext.Y = y;

			rightEdge -= this.m_rcScrollPrevious.Width;
			this.m_rcScrollPrevious.X = rightEdge;
			this.m_rcScrollPrevious.Y = y;

			rightEdge -= this.m_rcScrollFirst.Width;
			this.m_rcScrollFirst.X = rightEdge;
			this.m_rcScrollFirst.Y = y;

			// The offset is clamped before the truncation flags are set, so the flags describe the
			// clamped position.
			ValidateScroll();

			if (this.m_rcScrollPages.Left < 0)
				this.m_bPreviousButtonTruncated = true;
			if (this.m_rcScrollPages.Right > this.m_rcScrollFirst.Left)
				this.m_bNextButtonTruncated = true;

			// The button area runs from the first button to the control's Right.
			this._rcScrollButtons = Rectangle.FromLTRB(m_rcScrollFirst.Left,this._rcTab.Top,this.Right,this._rcTab.Bottom);
			if (_rcScrollButtons.Width<10)
				_rcScrollButtons=Rectangle.Empty;

			int x;
			int yStart;

			// The first row starts at the strip's left plus the scroll offset (zero or negative).
			x = this._rcTab.X+this.m_rcScrollPages.Left;
			yStart = _rcTab.Y;
			int rowGap = 0;		// size of rightmost portion of most recent row
			if (this.m_eTabStyle == TabStyle.Button)
				rowGap = 2;

			// Rows of a bottom strip start rowGap lower.
			if (this._tabPosition!=TabPosition.Top)
				yStart = yStart+rowGap;

			if (m_iTabRows.Count > 0)
			{
				// Near shifts by the filler only in right-to-left, Far only in left-to-right, and
				// Center shifts by half.
				switch (this.m_iTabsAlign)
				{
					case TabsAlignment.Near:
						if (this.RightToLeft == RightToLeft.Yes)
						{
							// account for filler
							x = x + (int) m_iTabRows[0];
						}
						break;
					case TabsAlignment.Far:
						if (this.RightToLeft == RightToLeft.No)
						{
							// account for filler
							x = x + (int) m_iTabRows[0];
						}
						break;
					case TabsAlignment.Center:
						x = x + (int)m_iTabRows[0]/2;
						break;
				}
			}

			Rectangle tr;
			UiTabPage tab;
			int lastTabHeight=0;
			int row=0;
			int tabCount = this._tabPages.Count;
			int currentRow=-1;
			if (this.SelectedTab!=null)
				currentRow = this.SelectedTab.DisplayRow;

			UiStyleInfo nonSelectedStyle = m_Style.TabStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo selectedStyle = m_Style.SelectedTabStyle.Normal.ResolvedStyle.Info;

			// Two passes: pass 1 places the rows other than the selected tab's row, pass 2 places
			// that row alone. Top runs 1 then 2, so the selected row is placed last, nearest the
			// page below. Bottom runs 2 then 1, so it is placed first, nearest the page above.
			int drawLoop = 1;
			if (atBottom)
				drawLoop = 2;
			bool isSelected = false;
			while (drawLoop <= 2 && drawLoop >=1)
			{
				for (int i=0;i<tabCount;i++)
				{
					tab = this._tabPages[i];
					isSelected = (tab.DisplayRow == currentRow);

					if (drawLoop == 1 && isSelected)
						continue;

					if (drawLoop == 2 && !isSelected)
						continue;

					UiStyleInfo tabStyle = (i==m_iSelectedIndex) ? selectedStyle : nonSelectedStyle;

					tr = tab.TabArea;

					// Each row change moves down by the height of the last tab placed plus rowGap,
					// and starts again at the strip's left without the scroll offset, shifted by
					// that row's filler.
					if (row != tab.DisplayRow)
					{
						x = this._rcTab.X;
						yStart = yStart+lastTabHeight;
						yStart = yStart+rowGap;
						row = tab.DisplayRow;
						if (m_iTabRows.Count > row)
						{
							switch (this.m_iTabsAlign)
							{
								case TabsAlignment.Near:
									if (RightToLeft == RightToLeft.Yes)
									{
										// account for filler
										x = x + (int) m_iTabRows[row];
									}
									break;
								case TabsAlignment.Far:
									if (RightToLeft == RightToLeft.No)
									{
										// account for filler
										x = x + (int) m_iTabRows[row];
									}
									break;
								case TabsAlignment.Center:
									x = x + (int) m_iTabRows[row]/2;
									break;
							}
						}
					}

					tr.X = x;
					tr.Y = yStart;

					// Text is positioned only when it is shown and not empty. It is centered
					// vertically within the content offsets, 1 pixel higher, and starts 1 pixel
					// past the left offset.
					bool drawImage = m_bAutoHideInctiveText ? ((i == m_iSelectedIndex) ? true : false) : true;
					drawImage = drawImage && tab.Text != null && tab.Text.Length > 0;

					if (drawImage)
					{
						Rectangle textRect = Rectangle.Empty;
						textRect.Size = tab.TextArea.Size;
						textRect.Y = yStart + tabStyle.ContentOffsetTop + (tr.Height - (tabStyle.ContentOffsetTop+tabStyle.ContentOffsetBottom) - textRect.Size.Height)/2-1;
						textRect.X = x + tabStyle.ContentOffsetLeft + 1;

						tab.TextArea = textRect;
					}
					else
					{
						// Hidden or empty text keeps its size and is only moved to the content
						// corner.
						Rectangle textRect = tab.TextArea;
						textRect.X = x + tabStyle.ContentOffsetLeft;
						textRect.Y = yStart + tabStyle.ContentOffsetTop;
						tab.TextArea = textRect;
					}

					Image tabImage = tab.Image;
					bool hasImage = tabImage != null;

					// By default the image follows the text with a 3 pixel gap and is centered
					// vertically the same way.
					if (hasImage)
					{
						Rectangle imageRect = tab.ImageArea;
						imageRect.Y = yStart + tabStyle.ContentOffsetTop + (tr.Height - (tabStyle.ContentOffsetTop+tabStyle.ContentOffsetBottom) - imageRect.Height) / 2;
						imageRect.X = tab.TextArea.Right + 3;
						tab.ImageArea = imageRect;
					}
					if (hasImage)
					{
						if (drawImage)
						{
							// Far in left-to-right, or Center in right-to-left, reverses the order
							// so the image comes first and the text follows 3 pixels after it.
							if (RightToLeft == RightToLeft.Yes && (this.m_eTextAlign == TextAlignType.Center) ||
								RightToLeft != RightToLeft.Yes && (this.m_eTextAlign == TextAlignType.Far))
							{
								Rectangle imageRect = tab.ImageArea;
								imageRect.X = x + tabStyle.ContentOffsetLeft + 1;
								tab.ImageArea = imageRect;
								Rectangle textRect = tab.TextArea;
								textRect.X = tab.ImageArea.Right + 3;
								tab.TextArea = textRect;
							}
						}
					}

					Point[] pts = new Point[] { Point.Empty, Point.Empty, Point.Empty, Point.Empty };

					// The four points run clockwise from the top-left. A left slant moves text and
					// image right by its offset and pulls in the top-left corner (top strip) or
					// bottom-left corner (bottom strip). A right slant pulls in the top-right or
					// bottom-right corner.
					if (m_iLeftAngle > 0 || m_iRightAngle > 0)
					{
						pts[0] = tr.Location;
						pts[1].X = tr.Right;
						pts[1].Y = tr.Top;
						pts[2].X = pts[1].X;
						pts[2].Y = tr.Bottom;
						pts[3].X = pts[0].X;
						pts[3].Y = pts[2].Y;

						if (m_iLeftAngle > 0)
						{
							int slant = SlopeCalculator.CalculateTangentOffset(m_iLeftAngle, tr.Height);
							Rectangle textRect = tab.TextArea;
							textRect.X += slant;
							tab.TextArea = textRect;

							Rectangle imageRect = tab.ImageArea;
							imageRect.X += slant;
							tab.ImageArea = imageRect;

							if (_tabPosition == TabPosition.Top)
								pts[0].X += slant;
							else
								pts[3].X += slant;
						}

						if (m_iRightAngle > 0)
						{
							int slant = SlopeCalculator.CalculateTangentOffset(m_iRightAngle, tr.Height);
							if (_tabPosition == TabPosition.Top)
								pts[1].X -= slant;
							else
								pts[2].X -= slant;
						}
						tab.SetPoints(pts,this.m_Style.TabStyle.Normal.ResolvedStyle.Corners.RoundedCorners);
					}
					else
					{
						// Without slants the four points are the plain rectangle corners.
						pts[0] = tr.Location;
						pts[1] = tr.Location;
						pts[1].X = tr.Right;
						pts[2].Y = tr.Bottom;
						pts[2].X = tr.Right;
						pts[3].X = tr.Left;
						pts[3].Y = tr.Bottom;
						tab.SetPoints(pts,this.m_Style.TabStyle.Normal.ResolvedStyle.Corners.RoundedCorners);
					}
					tab.TabArea = tr;
					// Only the last tab's height is kept, and it is used as the row step.
					lastTabHeight = tr.Height;
					x += tr.Width + this.m_iTabSpacing;
				}
				if (atBottom)
					drawLoop--;
				else
					drawLoop++;
			}
		}

		#endregion

		#region CalcVert
		/// <summary>
		/// Vertical counterpart of CalcHorz for left or right tabs with horizontal text. Rows
		/// become columns stacked along the height; Fit stretches tab heights, height holds the
		/// longest column and width the summed column widths.
		/// </summary>
		private void CalcVert(ref int width,ref int height,Graphics graphics, UiStyleInfo styleInfo)
		{
			this.m_iTabRows.Clear();

			int tabCount = this._tabPages.Count;
			UiTabPage tab,t;
			UiStyleInfo tabStyle = this.m_Style.TabStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo selectedStyle = this.m_Style.SelectedTabStyle.Normal.ResolvedStyle.Info;
			int nFiller=0;
			int tabWidth=0;
			int tabHeight=0;
			int tabRowMaxWidth=0;
			int nextLeftTabX =0;
			int row = 0;
			int nextRowMaxHeight=0;
			int fudge=0;
			int i;

			if ((this.m_TabButtons & TabButtons.CloseTab) != 0)
			{
				this.m_rcClose.Width = 16;
				this.m_rcClose.Height = 16;
			}
			else
			{
				this.m_rcClose.Width = 0;
				this.m_rcClose.Height = 0;
			}

			if (this.m_eTabStyle == TabStyle.Button)
				fudge = 2;

			for (i=0;i<tabCount;i++)
			{
				tab = this._tabPages[i];

				nextRowMaxHeight++;

				// Each tab is measured at its natural size before the wrap test.
				CalcTabAreaVert(tab,-1,-1,0,graphics,false, (i == m_iSelectedIndex) ? selectedStyle : tabStyle);
				tabWidth = tab.TabArea.Width;
				tabHeight = tab.TabArea.Height;

				// if this tab will not fit on this row, break.
				if (nextRowMaxHeight > 1 && this.m_bMultiLinesLayout && (nextLeftTabX+tabHeight) > (this.Height-(5+this.m_rcClose.Height)))
				{
					nextLeftTabX -= this.m_iTabSpacing;

					if (height < nextLeftTabX)
						height = nextLeftTabX;

					nFiller = (this.Height - 5 - nextLeftTabX);
					if (this.m_iTabsAlign == TabsAlignment.Fit)
					{
						nextRowMaxHeight--;		// exclude latest TabPage

						if (nextRowMaxHeight > 0)
						{
							if (nFiller < 0)		// is too high... subtract out room taken by those TabPages
							{
								int k = i - 1;
								nextLeftTabX = 0;

								tabRowMaxWidth = 0;

								int stretchEach = nFiller / nextRowMaxHeight;

								for (; k >= 0; k--)
								{
									t = this._tabPages[k];

									if (t.DisplayRow != row)
										break;

									// Under Fit the new height is passed as a fixed height; width
									// stays uncapped, so the text is not wrapped again.
									this.CalcTabAreaVert(t,t.TabArea.Height+stretchEach,-1,0,graphics,false,(k == m_iSelectedIndex) ? selectedStyle : tabStyle);

									if (t.TabArea.Width > tabRowMaxWidth)
										tabRowMaxWidth = t.TabArea.Width;

									nextLeftTabX += t.TabArea.Height + this.m_iTabSpacing;
								}

								nextLeftTabX -= this.m_iTabSpacing;

								nFiller = (this.Height - 5 - nextLeftTabX);
							}
							nFiller = nFiller / nextRowMaxHeight;		// evenly split the unused area
						}
						else
						{
							if (nFiller < 0)
							{
								nFiller = 0;
							}
						}
					}
					else
					{
						if (nFiller < 0)
						{
							nFiller = 0;
						}

						this.m_iTabRows.Add(nFiller);

						nFiller = 0;		// set up for the next row.
					}

					nextLeftTabX = 0;

					// The finished column adds its widest tab plus the Button style extra to the
					// strip width.
					width = width + (tabRowMaxWidth + fudge);

					// size the tabpages of the finished row.
					int rowTabIndex = i - 1;
					for (; rowTabIndex >= 0; rowTabIndex--)
					{
						t = this._tabPages[rowTabIndex];

						if (t.DisplayRow != row)
							break;

						// All tabs of the finished column get the column's width, and under Fit
						// the filler is added to their height.
						this.CalcTabAreaVert(t,-1,tabRowMaxWidth,nFiller,graphics,true,(rowTabIndex == m_iSelectedIndex) ? selectedStyle : tabStyle);
					}

					tabRowMaxWidth = 0;
					row++;
					nextRowMaxHeight = 1;
				}          
      
				nextLeftTabX = nextLeftTabX + tabHeight + this.m_iTabSpacing;
				tab.DisplayRow = row;
				if (tabRowMaxWidth < tabWidth)
					tabRowMaxWidth = tabWidth;
			}

			if (nextRowMaxHeight > 0)
				nextLeftTabX -= this.m_iTabSpacing;

			// make sure last row calcs the same size row as the others
			nextLeftTabX = nextLeftTabX + this.m_rcClose.Height;

			if (height < nextLeftTabX)
				height = nextLeftTabX;

			nFiller = 0;
			if (nextRowMaxHeight > 0)
			{
				// need to account for BOTTOM MARGIN (-5) when calc'ing space j should occupy.
				nFiller = this.Height - 5 - nextLeftTabX;
				if (this.m_iTabsAlign == TabsAlignment.Fit)
				{
					if (nFiller < 0)
					{
						int k = this._tabPages.Count - 1;
						// The close button height stays reserved while the last column is
						// stretched.
						nextLeftTabX = this.m_rcClose.Height;

						tabRowMaxWidth = 0;

						int stretchEach = nFiller / nextRowMaxHeight;

						for (; k >= 0; k--)
						{
							t = this._tabPages[k];

							if (t.DisplayRow != row)
								break;

							this.CalcTabAreaVert(t,t.TabArea.Height+stretchEach,-1,0,graphics,false,(k == m_iSelectedIndex) ? selectedStyle : tabStyle);

							if (t.TabArea.Width > tabRowMaxWidth)
								tabRowMaxWidth = t.TabArea.Width;

							nextLeftTabX += t.TabArea.Height + this.m_iTabSpacing;
						}

						nextLeftTabX -= this.m_iTabSpacing;

						nFiller = this.Height - 5 - nextLeftTabX;
					}
					nFiller = nFiller / nextRowMaxHeight;
				}
				else
				{
					if (nFiller < 0)		// is too high... subtract out room taken by those TabPages
					{
						nFiller = 0;

						// Scroll buttons are sized only for a single overflowing column.
						if (!m_bMultiLinesLayout)
						{
							if ((this.m_TabButtons & TabButtons.FirstTab) != 0)
							{
								this.m_rcScrollFirst.Width = 16;
								this.m_rcScrollFirst.Height = 16;
							}
							else
							{
								this.m_rcScrollFirst.Width = 0;
								this.m_rcScrollFirst.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.PreviousTab) != 0)
							{
								this.m_rcScrollPrevious.Width = 16;
								this.m_rcScrollPrevious.Height = 16;
							}
							else
							{
								this.m_rcScrollPrevious.Width = 0;
								this.m_rcScrollPrevious.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.NextTab) != 0)
							{
								this.m_rcScrollNext.Width = 16;
								this.m_rcScrollNext.Height = 16;
							}
							else
							{
								this.m_rcScrollNext.Width = 0;
								this.m_rcScrollNext.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.LastTab) != 0)
							{
								this.m_rcScrollLast.Width = 16;
								this.m_rcScrollLast.Height = 16;
							}
							else
							{
								this.m_rcScrollLast.Width = 0;
								this.m_rcScrollLast.Height = 0;
							}

							this.m_rcMoreTabs.Width = 0;
							this.m_rcMoreTabs.Height = 0;
						}
					}

					this.m_iTabRows.Add(nFiller);

					nFiller = 0;
				}
			}

			// Set to the last column's width before that width is added to the strip width.
			this._rcScrollButtons.Width = tabRowMaxWidth;

			width = width + (tabRowMaxWidth + fudge);

			// Gives the last column its common width and filler.
			for (int k = this._tabPages.Count - 1; k >= 0; k--)
			{
				t = this._tabPages[k];

				if (t.DisplayRow != row)
				{
					return;
				}

				this.CalcTabAreaVert(t,-1,tabRowMaxWidth,nFiller,graphics,true,(k == m_iSelectedIndex) ? selectedStyle : tabStyle);
			}
		}
		#endregion

		#region CalcTabAreaVert

		/// <summary>
		/// Counterpart of CalcTabArea for horizontal text in a vertical strip. With tabAreaOnly it
		/// adds filler to the height and sets a given column width. Otherwise the tab is as wide as
		/// offsets, image and text need, and a given height replaces the measured one.
		/// </summary>
		private void CalcTabAreaVert(UiTabPage tabPage,int height,int width,int filler,Graphics graphics, bool tabAreaOnly, UiStyleInfo styleInfo)
		{
			Rectangle r = Rectangle.Empty;

			if (tabAreaOnly)
			{
				r = tabPage.TabArea;
				r.Height += filler;
				if (width != -1)
					r.Width = width;
				tabPage.TabArea = r;
			}
			else
			{
				int nPadNeeded = styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight;
				int nHeightNeeded = styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop;

				if (tabPage.Image!=null)
				{
					r = tabPage.ImageArea;
					r.Size = tabPage.Image.Size;
					// The image is dropped when it would not fit a capped width; otherwise it adds
					// width plus a 3 pixel gap, and its height adds to the needed height.
					if (width!=-1 && nPadNeeded + r.Width>width)
					{
						r.Size = Size.Empty;
						tabPage.ImageArea = r;
					}
					else
					{
						tabPage.ImageArea = r;
						nPadNeeded += r.Width+3;
						nHeightNeeded += r.Height;
					}
				}
				else
				{
					r = tabPage.ImageArea;
					r.Size = Size.Empty;
					tabPage.ImageArea = r;
				}

				if (tabPage == this.SelectedTab || !this.m_bAutoHideInctiveText)
				{
					if (tabPage.Text!=null && tabPage.Text.Length>0)
					{
						r = tabPage.TextArea;
						StringFormat sf = new StringFormat();
						if (!this.m_bUseMultiLines)
							sf.FormatFlags |= StringFormatFlags.NoWrap;
						sf.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
						Font font = TabPainter.ToFont(styleInfo.QueriedStyle.FontData);

						if(font == null)
						{
							font = this.Font;
						}

						// Text wraps at the capped width less padding, or at 1024 pixels, and 1
						// pixel is added to its width.
						if(width!=-1)
						{
							if (width-nPadNeeded>0)
							{
								r.Size = graphics.MeasureString(tabPage.Text,font, width-nPadNeeded, sf).ToSize();
								r.Width += 1;
							}
							else
								r.Size = Size.Empty;
						}
						else
						{
							r.Size = graphics.MeasureString(tabPage.Text,font, 1024, sf).ToSize();
							r.Width += 1;
						}
						tabPage.TextArea = r;

						nPadNeeded += r.Width;
						if (r.Height + styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop>nHeightNeeded)
							nHeightNeeded = r.Height + styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop;
					}
					else
					{
						r = tabPage.TextArea;
						r.Size = Size.Empty;
						tabPage.TextArea = r;
					}
				}
				else
				{
					r = tabPage.TextArea;
					r.Size = Size.Empty;
					tabPage.TextArea = r;
				}

				// A slant counts only on the side facing away from the page (left slant for left
				// tabs, right for right), or on both sides for Button style.
				if (this.m_iLeftAngle > 0 && (this._tabPosition == TabPosition.Left || this.m_eTabStyle == TabStyle.Button))
				{
					nPadNeeded += SlopeCalculator.CalculateTangentOffset(this.m_iLeftAngle, nHeightNeeded);
				}

				if (this.m_iRightAngle > 0 && (this._tabPosition == TabPosition.Right || this.m_eTabStyle == TabStyle.Button))
				{
					nPadNeeded += SlopeCalculator.CalculateTangentOffset(this.m_iRightAngle, nHeightNeeded);
				}

				r = tabPage.TabArea;
				// Filler goes to the width here, but the layout code calls this mode with filler 0
				// and puts filler into the height in the tabAreaOnly mode.
				r.Width = nPadNeeded + filler;
				if (height!=-1)
					r.Height = height;
				else
					r.Height = nHeightNeeded;

				tabPage.TabArea = r;
			}
		}
		#endregion

		#region CalcLayoutVertLastFirst
		/// <summary>
		/// Positions buttons and tabs of a vertical strip with horizontal text. Buttons stack
		/// upward from 2 pixels above the strip's bottom: close, more tabs, last, next, previous,
		/// first. Their column is the strip's left for right tabs and 18 pixels in from its right
		/// for left tabs. Tabs then go column by column from the scroll offset.
		/// </summary>
		private void CalcLayoutVertLastFirst(UiStyleInfo styleInfo)
		{
			int x=0;
			int y=0;
			y = _rcTab.Bottom-2;
			bool atRight = this._tabPosition==TabPosition.Right;

			if (atRight)
				x = _rcTab.Left;
			else
				x = _rcTab.Right-18;

			y = y - this.m_rcClose.Height;
			m_rcClose.X = x;
			m_rcClose.Y = y;

			y -= this.m_rcMoreTabs.Height;
			m_rcMoreTabs.X = x;
			m_rcMoreTabs.Y = y;
	
			y -= this.m_rcScrollLast.Height;
			this.m_rcScrollLast.X = x;
			this.m_rcScrollLast.Y = y;

			y -= this.m_rcScrollNext.Height;
			this.m_rcScrollNext.X = x;
			this.m_rcScrollNext.Y = y;

			y -= this.m_rcScrollPrevious.Height;
			this.m_rcScrollPrevious.X = x;
			this.m_rcScrollPrevious.Y = y;

			y -= this.m_rcScrollFirst.Height;
			this.m_rcScrollFirst.X = x;
			this.m_rcScrollFirst.Y = y;

			// The button area runs from the first button's top to the control's Bottom; under 10
			// pixels high it is emptied.
			this._rcScrollButtons = Rectangle.FromLTRB(_rcTab.Left,m_rcScrollFirst.Top,_rcTab.Right,this.Bottom);
			if (_rcScrollButtons.Height<10)
				_rcScrollButtons=Rectangle.Empty;

			// Clamped before the truncation flags are set.
			ValidateScroll();

			if (this.m_rcScrollPages.Top < 0)
				this.m_bPreviousButtonTruncated = true;
			if (this.m_rcScrollPages.Bottom > this.m_rcScrollFirst.Top)
				this.m_bNextButtonTruncated = true;

			x = this._rcTab.X;
			int tabTop = this._rcTab.Y+this.m_rcScrollPages.Top;
			int fudge = 0;
			if (this.m_eTabStyle == TabStyle.Button)
				fudge = 2;

			// Right tabs start fudge pixels further right.
			if (atRight)
				x=x+fudge;

			if (m_iTabRows.Count > 0)
			{
				// Only Far and Center shift the first column down; Near has no right-to-left case
				// here.
				switch (this.m_iTabsAlign)
				{
					case TabsAlignment.Near:
						break;
					case TabsAlignment.Far:
						tabTop = tabTop + (int) m_iTabRows[0];
						break;
					case TabsAlignment.Center:
						tabTop = tabTop + (int)m_iTabRows[0]/2;
						break;
				}
			}

			bool showText;
			int tabCount = this._tabPages.Count;
			Rectangle tabRect;
			UiTabPage t;

			int row=0;
			int rowMaxWidth=0;

			int currentRow=-1;
			if (this.SelectedTab!=null)
				currentRow = this.SelectedTab.DisplayRow;

			UiStyleInfo tabStyle = m_Style.TabStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo selectedStyle = m_Style.SelectedTabStyle.Normal.ResolvedStyle.Info;

			// Left runs pass 1 then pass 2, so the selected tab's column is placed last, on the
			// right next to the page. Right runs pass 2 first, placing that column on the left
			// next to the page.
			int drawLoop = 1;
			if (atRight)
				drawLoop = 2;
			while (drawLoop <= 2 && drawLoop >=1)
			{
				for (int i=0;i<tabCount;i++)
				{
					t = this._tabPages[i];

					if(drawLoop==1)
					{
						if (t.DisplayRow == currentRow)
							continue;
					}
					else
					{
						if (t.DisplayRow != currentRow)
							continue;
					}

					tabRect = t.TabArea;

					// Each new column starts at the strip's top without the scroll offset. It
					// moves right by the width of the last tab placed plus fudge and is shifted
					// down by its filler.
					if (row!=t.DisplayRow)
					{
						tabTop = this._rcTab.Y;
						x = x + rowMaxWidth + fudge;
						row = t.DisplayRow;
						if (m_iTabRows.Count>row)
						{
							switch (this.m_iTabsAlign)
							{
								case TabsAlignment.Near:
									break;
								case TabsAlignment.Far:
									tabTop = tabTop + (int) m_iTabRows[row];
									break;
								case TabsAlignment.Center:
									tabTop = tabTop + (int) m_iTabRows[row]/2;
									break;
							}
						}
					}

					tabRect.X = x;
					tabRect.Y = tabTop;

					// Shown text is centered vertically in the content area and starts at the left
					// content offset.
					showText = this.m_bAutoHideInctiveText ? ((i == m_iSelectedIndex) ? true : false) : true;
					showText = showText && t.Text != null && t.Text.Length > 0;

					UiStyleInfo pageTabStyle = (i==m_iSelectedIndex) ? selectedStyle : tabStyle;

					if (showText)
					{
						Rectangle textRect = Rectangle.Empty;
						textRect.Size = t.TextArea.Size;
						textRect.Y = tabTop + pageTabStyle.ContentOffsetTop + (tabRect.Height - (pageTabStyle.ContentOffsetTop+pageTabStyle.ContentOffsetBottom) - textRect.Height)/2;
						textRect.X = x + pageTabStyle.ContentOffsetLeft;

						t.TextArea = textRect;
					}
					else
					{
						Rectangle textRect = t.TextArea;
						textRect.X = x + pageTabStyle.ContentOffsetLeft;
						textRect.Y = tabTop + pageTabStyle.ContentOffsetTop;
						t.TextArea = textRect;
					}

					Image tabImage = t.Image;
					bool hasImage = tabImage!=null;

					if (hasImage)
					{
						Rectangle imageRect = t.ImageArea;
						imageRect.Y = tabTop + pageTabStyle.ContentOffsetTop + (tabRect.Height - (pageTabStyle.ContentOffsetTop+pageTabStyle.ContentOffsetBottom) - imageRect.Height)/2;
						imageRect.X = t.TextArea.Right + 3;
						t.ImageArea = imageRect;
					}
					if (hasImage)
					{
						if (showText)
						{
							// Far in left-to-right, or Center in right-to-left, puts the image
							// first and the text 3 pixels after it.
							if (RightToLeft == RightToLeft.Yes && (this.m_eTextAlign == TextAlignType.Center) ||
								RightToLeft != RightToLeft.Yes && (this.m_eTextAlign == TextAlignType.Far))
							{
								Rectangle imageRect = t.ImageArea;
								imageRect.X = x + pageTabStyle.ContentOffsetLeft + 1;
								t.ImageArea = imageRect;
								Rectangle textRect = t.TextArea;
								textRect.X = t.ImageArea.Right + 3;
								t.TextArea = textRect;
							}
						}
					}

					Point[] pts = new Point[] { Point.Empty, Point.Empty, Point.Empty, Point.Empty };

					// Slanted corners use the same side rule as CalcTabAreaVert. A left slant
					// moves text and image right and pulls in the top-left point; a right slant
					// pulls in the top-right point.
					if ((m_iLeftAngle > 0 && (this._tabPosition == TabPosition.Left || 
						this.m_eTabStyle==TabStyle.Button)) ||
						(m_iRightAngle > 0 && (this._tabPosition == TabPosition.Right || 
						this.m_eTabStyle==TabStyle.Button)))
					{
						pts[0] = tabRect.Location;
						pts[1].X = tabRect.Right;
						pts[1].Y = tabRect.Top;
						pts[2].X = pts[1].X;
						pts[2].Y = tabRect.Bottom;
						pts[3].X = pts[0].X;
						pts[3].Y = pts[2].Y;

						if (m_iLeftAngle > 0 && (this._tabPosition == TabPosition.Left || 
							this.m_eTabStyle==TabStyle.Button))
						{
							int slant = SlopeCalculator.CalculateTangentOffset(m_iLeftAngle, tabRect.Height);
							Rectangle textRect = t.TextArea;
							textRect.X += slant;
							t.TextArea = textRect;

							Rectangle imageRect = t.ImageArea;
							imageRect.X += slant;
							t.ImageArea = imageRect;

							pts[0].X += slant;
						}

						if (m_iRightAngle > 0 && (this._tabPosition == TabPosition.Right || 
							this.m_eTabStyle==TabStyle.Button))
						{
							int slant = SlopeCalculator.CalculateTangentOffset(m_iRightAngle, tabRect.Height);
							pts[1].X -= slant;
						}
						t.SetPoints(pts,m_Style.TabStyle.Normal.ResolvedStyle.Corners.RoundedCorners);
					}
					else
					{
						pts[0] = tabRect.Location;
						pts[1] = tabRect.Location;
						pts[1].X = tabRect.Right;
						pts[2].Y = tabRect.Bottom;
						pts[2].X = tabRect.Right;
						pts[3].X = tabRect.Left;
						pts[3].Y = tabRect.Bottom;
						t.SetPoints(pts,m_Style.TabStyle.Normal.ResolvedStyle.Corners.RoundedCorners);
					}
					t.TabArea = tabRect;
					// The last tab's width is kept as the column step.
					rowMaxWidth = tabRect.Width;
					tabTop += tabRect.Height + this.m_iTabSpacing;
				}
				if (atRight)
					drawLoop--;
				else
					drawLoop++;
			}
		}

		#endregion

		#region CalcVertRot

		/// <summary>
		/// Counterpart of CalcVert for rotated text; the only difference is that tabs are measured
		/// with CalcTabAreaVertRot, so text length runs along the height.
		/// </summary>
		private void CalcVertRot(ref int width,ref int height,Graphics graphics, UiStyleInfo styleInfo)
		{
			this.m_iTabRows.Clear();

			int tabCount = this._tabPages.Count;
			UiTabPage tab,t;

			UiStyleInfo tabStyle = this.m_Style.TabStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo selectedStyle = this.m_Style.SelectedTabStyle.Normal.ResolvedStyle.Info;
			int nFiller=0;
			int tabWidth=0;
			int tabHeight=0;
			int tabRowMaxWidth=0;
			int nextLeftTabX =0;
			int row = 0;
			int nextRowMaxHeight=0;
			int fudge=0;
			int i;

			if ((this.m_TabButtons & TabButtons.CloseTab) != 0)
			{
				this.m_rcClose.Width = 16;
				this.m_rcClose.Height = 16;
			}
			else
			{
				this.m_rcClose.Width = 0;
				this.m_rcClose.Height = 0;
			}
			
			if (this.m_eTabStyle == TabStyle.Button)
				fudge = 2;

			for (i=0;i<tabCount;i++)
			{
				tab = this._tabPages[i];

				nextRowMaxHeight++;

				// Natural size with rotated text: the text's measured width becomes the tab's
				// height.
				CalcTabAreaVertRot(tab,-1,-1,0,graphics,false,(i == m_iSelectedIndex) ? selectedStyle : tabStyle);
				tabWidth = tab.TabArea.Width;
				tabHeight = tab.TabArea.Height;

				// if this tab will not fit on this row, break.
				if (nextRowMaxHeight > 1 && this.m_bMultiLinesLayout && (nextLeftTabX+tabHeight) > (this.Height-(5+this.m_rcClose.Height)))
				{
					nextLeftTabX -= this.m_iTabSpacing;

					if (height < nextLeftTabX)
						height = nextLeftTabX;

					nFiller = (this.Height - 5 - nextLeftTabX);
					if (this.m_iTabsAlign == TabsAlignment.Fit)
					{
						nextRowMaxHeight--;		// exclude latest TabPage

						if (nextRowMaxHeight > 0)
						{
							if (nFiller < 0)		// is too high... subtract out room taken by those TabPages
							{
								int k = i - 1;
								nextLeftTabX = 0;

								tabRowMaxWidth = 0;

								int stretchEach = nFiller / nextRowMaxHeight;

								for (; k >= 0; k--)
								{
									t = this._tabPages[k];

									if (t.DisplayRow != row)
										break;

									// Under Fit the stretched height is passed as a cap, so text
									// is measured again within it and an image that does not fit
									// is dropped.
									this.CalcTabAreaVertRot(t,t.TabArea.Height+stretchEach,-1,0,graphics,false,(k == m_iSelectedIndex) ? selectedStyle : tabStyle);

									if (t.TabArea.Width > tabRowMaxWidth)
										tabRowMaxWidth = t.TabArea.Width;

									nextLeftTabX += t.TabArea.Height + this.m_iTabSpacing;
								}

								nextLeftTabX -= this.m_iTabSpacing;

								nFiller = (this.Height - 5 - nextLeftTabX);
							}
							nFiller = nFiller / nextRowMaxHeight;		// evenly split the unused area
						}
						else
						{
							if (nFiller < 0)
							{
								nFiller = 0;
							}
						}
					}
					else
					{
						if (nFiller < 0)
						{
							nFiller = 0;
						}

						this.m_iTabRows.Add(nFiller);

						nFiller = 0;		// set up for the next row.
					}

					nextLeftTabX = 0;

					width = width + (tabRowMaxWidth + fudge);

					// size the tabpages of the finished row.
					int rowTabIndex = i - 1;
					for (; rowTabIndex >= 0; rowTabIndex--)
					{
						t = this._tabPages[rowTabIndex];

						if (t.DisplayRow != row)
							break;

						// All tabs of the finished column get the column width; the slant
						// correction in tabAreaOnly mode grows their height to match.
						this.CalcTabAreaVertRot(t,-1,tabRowMaxWidth,nFiller,graphics,true, (rowTabIndex == m_iSelectedIndex) ? selectedStyle : tabStyle);
					}

					tabRowMaxWidth = 0;
					row++;
					nextRowMaxHeight = 1;
				}
                
				nextLeftTabX = nextLeftTabX + tabHeight + this.m_iTabSpacing;
				tab.DisplayRow = row;
				if (tabRowMaxWidth < tabWidth)
					tabRowMaxWidth = tabWidth;
			}

			if (nextRowMaxHeight > 0)
				nextLeftTabX -= this.m_iTabSpacing;

			// make sure last row calcs the same size row as the others
			nextLeftTabX = nextLeftTabX + this.m_rcClose.Height;

			if (height < nextLeftTabX)
				height = nextLeftTabX;

			nFiller = 0;
			if (nextRowMaxHeight > 0)
			{
				// need to account for BOTTOM MARGIN (-5) when calc'ing space j should occupy.
				nFiller = this.Height - 5 - nextLeftTabX;
				if (this.m_iTabsAlign == TabsAlignment.Fit)
				{
					if (nFiller < 0)
					{
						int k = this._tabPages.Count - 1;
						nextLeftTabX = this.m_rcClose.Height;

						tabRowMaxWidth = 0;

						int stretchEach = nFiller / nextRowMaxHeight;

						for (; k >= 0; k--)
						{
							t = this._tabPages[k];

							if (t.DisplayRow != row)
								break;

							this.CalcTabAreaVertRot(t,t.TabArea.Height+stretchEach,-1,0,graphics,false,(k == m_iSelectedIndex) ? selectedStyle : tabStyle);

							if (t.TabArea.Width > tabRowMaxWidth)
								tabRowMaxWidth = t.TabArea.Width;

							nextLeftTabX += t.TabArea.Height + this.m_iTabSpacing;
						}

						nextLeftTabX -= this.m_iTabSpacing;

						nFiller = this.Height - 5 - nextLeftTabX;
					}
					nFiller = nFiller / nextRowMaxHeight;
				}
				else
				{
					if (nFiller < 0)		// is too high... subtract out room taken by those TabPages
					{
						nFiller = 0;

						// Scroll buttons are sized only for a single overflowing column.
						if (!m_bMultiLinesLayout)
						{
							if ((this.m_TabButtons & TabButtons.FirstTab) != 0)
							{
								this.m_rcScrollFirst.Width = 16;
								this.m_rcScrollFirst.Height = 16;
							}
							else
							{
								this.m_rcScrollFirst.Width = 0;
								this.m_rcScrollFirst.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.PreviousTab) != 0)
							{
								this.m_rcScrollPrevious.Width = 16;
								this.m_rcScrollPrevious.Height = 16;
							}
							else
							{
								this.m_rcScrollPrevious.Width = 0;
								this.m_rcScrollPrevious.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.NextTab) != 0)
							{
								this.m_rcScrollNext.Width = 16;
								this.m_rcScrollNext.Height = 16;
							}
							else
							{
								this.m_rcScrollNext.Width = 0;
								this.m_rcScrollNext.Height = 0;
							}

							if ((this.m_TabButtons & TabButtons.LastTab) != 0)
							{
								this.m_rcScrollLast.Width = 16;
								this.m_rcScrollLast.Height = 16;
							}
							else
							{
								this.m_rcScrollLast.Width = 0;
								this.m_rcScrollLast.Height = 0;
							}

							this.m_rcMoreTabs.Width = 0;
							this.m_rcMoreTabs.Height = 0;
						}
					}

					this.m_iTabRows.Add(nFiller);

					nFiller = 0;
				}
			}

			this._rcScrollButtons.Width = tabRowMaxWidth;

			width = width + (tabRowMaxWidth + fudge);

			// Gives the last column its common width and filler.
			for (int k = this._tabPages.Count - 1; k >= 0; k--)
			{
				t = this._tabPages[k];

				if (t.DisplayRow != row)
				{
					return;
				}

				this.CalcTabAreaVertRot(t,-1,tabRowMaxWidth,nFiller,graphics,true, (k == m_iSelectedIndex) ? selectedStyle : tabStyle);
			}
		}
		#endregion

		#region CalcTabAreaVertRot

		/// <summary>
		/// Measures a tab whose text is drawn rotated. The text is measured horizontally and then
		/// swapped: measured height plus 1 becomes width, measured width plus 1 becomes height.
		/// Example: text measuring 50x13 gets a 14x51 text area. With tabAreaOnly, filler goes to
		/// the height, and a new width adds the change in slant offset, computed from the width, to
		/// the height.
		/// </summary>
		private void CalcTabAreaVertRot(UiTabPage tabPage,int height,int width,int filler,Graphics graphics, bool tabAreaOnly, UiStyleInfo styleInfo)
		{
			Rectangle r = Rectangle.Empty;

			if (tabAreaOnly)
			{
				r = tabPage.TabArea;
				r.Height += filler;
				if (width != -1)
				{
					if (this.m_iRightAngle > 0)
					{
						int oldSlant = SlopeCalculator.CalculateTangentOffset(this.m_iRightAngle, r.Width);
						int newSlant = SlopeCalculator.CalculateTangentOffset(this.m_iRightAngle, width);
						r.Height += (newSlant-oldSlant);
					}
					if (this.m_iLeftAngle > 0)
					{
						int oldSlant = SlopeCalculator.CalculateTangentOffset(this.m_iLeftAngle, r.Width);
						int newSlant = SlopeCalculator.CalculateTangentOffset(this.m_iLeftAngle, width);
						r.Height += (newSlant-oldSlant);
					}
					r.Width = width;
				}
				tabPage.TabArea = r;
			}
			else
			{
				int nPadNeeded = styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight;
				int nHeightNeeded = styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop;

				UiFlatStyle flat_style = LicenseChecker.ResolveFlatStyle(this._styleManager,this.m_FlatStyle,mbSystemIsXp);

				if (flat_style == UiFlatStyle.VisualStudio && _tabPosition == TabPosition.Bottom)
				{
					nHeightNeeded += 3;
				}

				if (tabPage.Image!=null)
				{
					r = tabPage.ImageArea;
					r.Size = tabPage.Image.Size;
					// Here a given height is the cap. The image is dropped when it does not fit;
					// otherwise its height plus a 3 pixel gap adds to the needed height and its
					// width to the needed width.
					if (height!=-1 && nHeightNeeded + r.Height>height)
					{
						r.Size = Size.Empty;
						tabPage.ImageArea = r;
					}
					else
					{
						tabPage.ImageArea = r;
						nPadNeeded += r.Width;
						nHeightNeeded += r.Height +3;
					}
				}
				else
				{
					r = tabPage.ImageArea;
					r.Size = Size.Empty;
					tabPage.ImageArea = r;
				}

				if (tabPage == this.SelectedTab || !this.m_bAutoHideInctiveText)
				{
					if (tabPage.Text!=null && tabPage.Text.Length>0)
					{
						r = tabPage.TextArea;
						StringFormat sf = new StringFormat();
						if (!this.m_bUseMultiLines)
							sf.FormatFlags |= StringFormatFlags.NoWrap;
						sf.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
						Font font = TabPainter.ToFont(styleInfo.QueriedStyle.FontData);
						System.Drawing.Size fontSize;

						if(font == null)
						{
							font = this.Font;
						}
						// Text wraps at the capped height less what is already needed, or at 1024
						// pixels.
						if(height!=-1)
						{
							if (height-nHeightNeeded>0)
							{
								fontSize = graphics.MeasureString(tabPage.Text,font, height-nHeightNeeded, sf).ToSize();
								r.Width=fontSize.Height+1;
								r.Height = fontSize.Width+1;
							}
							else
								r.Size = Size.Empty;
						}
						else
						{
							fontSize = graphics.MeasureString(tabPage.Text,font, 1024, sf).ToSize();
							r.Width=fontSize.Height+1;
							r.Height = fontSize.Width+1;
						}
						tabPage.TextArea = r;

						// Text length adds to the height; the width becomes the wider of
						// padding-plus-text and what was already needed.
						nHeightNeeded += r.Height;
						if (r.Width + styleInfo.ContentOffsetLeft+styleInfo.ContentOffsetRight>nPadNeeded)
							nPadNeeded = r.Width + styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight;
					}
					else
					{
						r = tabPage.TextArea;
						r.Size = Size.Empty;
						tabPage.TextArea = r;
					}
				}
				else
				{
					r = tabPage.TextArea;
					r.Size = Size.Empty;
					tabPage.TextArea = r;
				}

				// Slant offsets are computed from the tab width and lengthen the tab.
				nHeightNeeded += (this.m_iLeftAngle > 0) ? SlopeCalculator.CalculateTangentOffset(this.m_iLeftAngle, nPadNeeded) : 0;
				nHeightNeeded += (this.m_iRightAngle > 0) ? SlopeCalculator.CalculateTangentOffset(this.m_iRightAngle, nPadNeeded) : 0;

				r = tabPage.TabArea;

				// A given width replaces the measured width, but the height is always the measured
				// one; a height argument only limits the image and the text wrapping.
				if (width!=-1)
					r.Width = width;
				else
					r.Width = nPadNeeded;

				r.Height = nHeightNeeded;

				tabPage.TabArea = r;
			}
		}
		#endregion

		#region CalcLayoutVertRotLastFirst
		/// <summary>
		/// Positions buttons and tabs of a vertical strip with rotated text. Buttons and columns
		/// are placed as in CalcLayoutVertLastFirst, but text and image are stacked top to bottom
		/// and centered across the column width. Slants move corners vertically.
		/// </summary>
		private void CalcLayoutVertRotLastFirst(UiStyleInfo styleInfo)
		{
			int x=0;
			int y=0;
			y = _rcTab.Bottom-2;
			bool atRight = this._tabPosition==TabPosition.Right;
			if (atRight)
				x = _rcTab.Left;
			else
				x = _rcTab.Right-18;
			y = y - this.m_rcClose.Height;
			m_rcClose.X = x;
			m_rcClose.Y = y;

			y -= this.m_rcMoreTabs.Height;
			m_rcMoreTabs.X = x;
			m_rcMoreTabs.Y = y;

			y -= this.m_rcScrollLast.Height;
			this.m_rcScrollLast.X = x;
			this.m_rcScrollLast.Y = y;

			y -= this.m_rcScrollNext.Height;
			this.m_rcScrollNext.X = x;
			this.m_rcScrollNext.Y = y;

			y -= this.m_rcScrollPrevious.Height;
			this.m_rcScrollPrevious.X = x;
			this.m_rcScrollPrevious.Y = y;

			y -= this.m_rcScrollFirst.Height;
			this.m_rcScrollFirst.X = x;
			this.m_rcScrollFirst.Y = y;

			this._rcScrollButtons = Rectangle.FromLTRB(_rcTab.Left,this.m_rcScrollFirst.Top,this._rcTab.Right,base.Bottom);
			if (_rcScrollButtons.Height<10)
				_rcScrollButtons=Rectangle.Empty;
			// The button area is moved 5 pixels left for left tabs and 1 pixel for right tabs.
			if (!atRight)
				_rcScrollButtons.X-=5;
			else
				_rcScrollButtons.X-=1;

			ValidateScroll();

			if (this.m_rcScrollPages.Top < 0)
				this.m_bPreviousButtonTruncated = true;
			if (this.m_rcScrollPages.Bottom > this.m_rcScrollFirst.Top)
				this.m_bNextButtonTruncated = true;

			x = this._rcTab.X;
			int tabTop = this._rcTab.Y+this.m_rcScrollPages.Top;
			int fudge = 0;
			if (this.m_eTabStyle == TabStyle.Button)
				fudge = 2;

			if (atRight)
				x=x+fudge;

			if (m_iTabRows.Count > 0)
			{
				switch (this.m_iTabsAlign)
				{
					case TabsAlignment.Near:
						break;
					case TabsAlignment.Far:
						tabTop = tabTop + (int) m_iTabRows[0];
						break;
					case TabsAlignment.Center:
						tabTop = tabTop + (int) m_iTabRows[0]/2;
						break;
				}
			}

			bool showText;
			int tabCount = this._tabPages.Count;
			Rectangle tabRect;
			UiTabPage t;

			int row=0;
			int rowMaxWidth=0;
      
			int currentRow=-1;
			if (this.SelectedTab!=null)
				currentRow = this.SelectedTab.DisplayRow;

			UiStyleInfo tabStyle = m_Style.TabStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo selectedStyle = m_Style.SelectedTabStyle.Normal.ResolvedStyle.Info;

			// Same pass order as CalcLayoutVertLastFirst: the selected tab's column ends up next
			// to the page.
			int drawLoop = 1;
			if (atRight)
				drawLoop = 2;
			while (drawLoop <= 2 && drawLoop >=1)
			{
				for (int i=0;i<tabCount;i++)
				{
					t = this._tabPages[i];

					if(drawLoop==1)
					{
						if (t.DisplayRow == currentRow)
							continue;
					}
					else
					{
						if (t.DisplayRow != currentRow)
							continue;
					}

					tabRect = t.TabArea;

					if (row!=t.DisplayRow)
					{
						tabTop = this._rcTab.Y;
						x = x + rowMaxWidth + fudge;
						row = t.DisplayRow;
						if (m_iTabRows.Count>row)
						{
							switch (this.m_iTabsAlign)
							{
								case TabsAlignment.Near:
									break;
								case TabsAlignment.Far:
									tabTop = tabTop + (int) m_iTabRows[row];
									break;
								case TabsAlignment.Center:
									tabTop = tabTop + (int) m_iTabRows[row]/2;
									break;
							}
						}
					}

					tabRect.X = x;
					tabRect.Y = tabTop;

					showText = this.m_bAutoHideInctiveText ? ((i == m_iSelectedIndex) ? true : false) : true;
					showText = showText && t.Text != null && t.Text.Length > 0;

					UiStyleInfo pageTabStyle = (i==m_iSelectedIndex) ? selectedStyle : tabStyle;

					if (showText)
					{
						Rectangle textRect = Rectangle.Empty;
						textRect.Size = t.TextArea.Size;
						// Rotated text is centered across the column, 2 pixels left of center, and
						// starts 1 pixel below the top content offset.
						textRect.X = x + pageTabStyle.ContentOffsetLeft + (tabRect.Width-(pageTabStyle.ContentOffsetLeft+pageTabStyle.ContentOffsetRight) - textRect.Width)/2-2;
						textRect.Y = tabTop + pageTabStyle.ContentOffsetTop + 1;

						t.TextArea = textRect;
					}
					else
					{
						Rectangle textRect = t.TextArea;
						textRect.X = x + pageTabStyle.ContentOffsetLeft;
						textRect.Y = tabTop + pageTabStyle.ContentOffsetTop;
						t.TextArea = textRect;
					}

					Image tabImage = t.Image;
					bool hasImage = tabImage != null;

					if (hasImage)
					{
						// By default the image is centered across the column and sits 3 pixels
						// below the text.
						Rectangle imageRect = t.ImageArea;
						imageRect.X = x + pageTabStyle.ContentOffsetLeft + (tabRect.Width - (pageTabStyle.ContentOffsetLeft+pageTabStyle.ContentOffsetRight) - imageRect.Width)/2;
						imageRect.Y = t.TextArea.Bottom + 3;
						t.ImageArea = imageRect;
					}
					if (hasImage)
					{
						if (showText)
						{
							// Far in left-to-right, or Center in right-to-left, puts the image on
							// top and the text 3 pixels below it.
							if (RightToLeft == RightToLeft.Yes && (this.m_eTextAlign == TextAlignType.Center) ||
								RightToLeft != RightToLeft.Yes && (this.m_eTextAlign == TextAlignType.Far))
							{
								Rectangle imageRect = t.ImageArea;
								imageRect.Y = tabTop + pageTabStyle.ContentOffsetTop + 1;
								t.ImageArea = imageRect;
								Rectangle textRect = t.TextArea;
								textRect.Y = t.ImageArea.Bottom + 3;
								t.TextArea = textRect;
							}
						}
					}

					Point[] pts = new Point[] { Point.Empty, Point.Empty, Point.Empty, Point.Empty };

					// Slant offsets come from the tab width. A left slant moves text and image
					// down and lowers the top-left point (left tabs) or top-right point (right
					// tabs). A right slant raises the bottom-left or bottom-right point.
					if (m_iLeftAngle > 0 || m_iRightAngle > 0)
					{
						pts[0] = tabRect.Location;
						pts[1].X = tabRect.Right;
						pts[1].Y = tabRect.Top;
						pts[2].X = pts[1].X;
						pts[2].Y = tabRect.Bottom;
						pts[3].X = pts[0].X;
						pts[3].Y = pts[2].Y;

						if (m_iLeftAngle > 0)
						{
							int slant = SlopeCalculator.CalculateTangentOffset(m_iLeftAngle, tabRect.Width);
							Rectangle textRect = t.TextArea;
							textRect.Y += slant;
							t.TextArea = textRect;

							Rectangle imageRect = t.ImageArea;
							imageRect.Y += slant;
							t.ImageArea = imageRect;

							if (this._tabPosition == TabPosition.Left)
								pts[0].Y += slant;
							else
								pts[1].Y += slant;
						}

						if (m_iRightAngle > 0)
						{
							int slant = SlopeCalculator.CalculateTangentOffset(m_iRightAngle, tabRect.Width);
							if (this._tabPosition == TabPosition.Left)
								pts[3].Y -= slant;
							else
								pts[2].Y -= slant;
						}
						t.SetPoints(pts,m_Style.TabStyle.Normal.ResolvedStyle.Corners.RoundedCorners);
					}
					else
					{
						pts[0] = tabRect.Location;
						pts[1] = tabRect.Location;
						pts[1].X = tabRect.Right;
						pts[2].Y = tabRect.Bottom;
						pts[2].X = tabRect.Right;
						pts[3].X = tabRect.Left;
						pts[3].Y = tabRect.Bottom;

						t.SetPoints(pts,m_Style.TabStyle.Normal.ResolvedStyle.Corners.RoundedCorners);
					}
					t.TabArea = tabRect;
					// The last tab's width is the step to the next column.
					rowMaxWidth = tabRect.Width;
					tabTop += tabRect.Height + this.m_iTabSpacing;
				}
				if (atRight)
					drawLoop--;
				else
					drawLoop++;
			}
		}

		#endregion

		#region OnMouseMove

		/// <summary>
		/// Overrides the <see cref="System.Windows.Forms.Control.OnMouseMove">Control.OnMouseMove</see> event handler to monitor internal state variables, since the 
		/// underlaying controls don't get mouse move events.
		/// </summary>
		protected override void OnMouseMove(System.Windows.Forms.MouseEventArgs e)
		{
			// Coordinates are client-relative, which matches the rectangles HitTest uses.
			base.OnMouseMove(e);
			UiTabPage tabPage = null;
			System.Drawing.Point pt = System.Drawing.Point.Empty;
			pt.X = e.X;
			pt.Y = e.Y;
			SeparatorStyle hit = this.HitTest(pt,ref tabPage);
			// Over a tab: an enabled tab other than the current hover tab becomes the hover tab,
			// and the previous one returns to Normal. A disabled tab changes no draw state but
			// still gets its tooltip and a watch by the mouse timer.
			if (tabPage!=null)
			{
				if (tabPage.Enabled && this.m_TabTmpHover!=tabPage)
				{
					if (m_TabTmpHover!=null)
						m_TabTmpHover.DrawState = DrawState.Normal;
					m_TabTmpHover = tabPage;
					m_TabTmpHover.DrawState = DrawState.Hover;
					Invalidate(_rcTab);
				}
				// The tooltip is switched off for a tab with no text. When it is already active,
				// its text is replaced only when it differs from the tab's.
				if (this.m_bShowToolTips)
				{
					if (m_ToolTip==null)
						m_ToolTip = new System.Windows.Forms.ToolTip();
					if (tabPage.ToolTipText == null || tabPage.ToolTipText.Length==0)
						m_ToolTip.Active = false;
					else if (m_ToolTip.Active)
					{
						if (!m_ToolTip.GetToolTip(this).Equals(tabPage.ToolTipText))
							m_ToolTip.SetToolTip(this,tabPage.ToolTipText);
					}
					else
					{
						m_ToolTip.Active = true;
						m_ToolTip.SetToolTip(this,tabPage.ToolTipText);
					}
				}

				// The tab's rectangle, clipped to the client area and converted to screen
				// coordinates, is handed to the mouse timer.
				Rectangle rc = tabPage.TabArea;
				rc.Intersect(this.ClientRectangle);
				_startMouseTimer(RectangleToScreen(rc),tabPage,TabButtons.None);
			}
			else
			{
				if (this.m_TabTmpHover!=null)
				{
					m_TabTmpHover.DrawState = DrawState.Normal;
					m_TabTmpHover = null;
					Invalidate(_rcTab);
				}
				// Away from tabs, every enabled button goes back to Normal first, so only the
				// button under the pointer ends up in Hover.
				if (this.m_CloseDrawState != DrawState.Disabled)
					this.m_CloseDrawState = DrawState.Normal;
				if (this.m_FirstDrawState != DrawState.Disabled)
					this.m_FirstDrawState = DrawState.Normal;
				if (this.m_PreviousDrawState != DrawState.Disabled)
					this.m_PreviousDrawState = DrawState.Normal;
				if (this.m_NextDrawState != DrawState.Disabled)
					this.m_NextDrawState = DrawState.Normal;
				if (this.m_LastDrawState != DrawState.Disabled)
					this.m_LastDrawState = DrawState.Normal;

				string sToolTip = string.Empty;
				// An enabled button under the pointer turns to Hover and is watched by the mouse
				// timer. Its fixed tooltip text is used even when the button is disabled.
				if (hit==SeparatorStyle.CloseButton)
				{
					if (this.m_CloseDrawState!=DrawState.Disabled)
					{
						this.m_CloseDrawState = DrawState.Hover;
						Rectangle rc = this.m_rcClose;
						rc.Intersect(this.ClientRectangle);
						this._startMouseTimer(this.RectangleToScreen(rc),null,TabButtons.CloseTab);
					}
					sToolTip = "Close Tab";
				}
				else if (hit == SeparatorStyle.FirstButton)
				{
					if (this.m_FirstDrawState != DrawState.Disabled)
					{
						this.m_FirstDrawState = DrawState.Hover;
						Rectangle rc = this.m_rcScrollFirst;
						rc.Intersect(this.ClientRectangle);
						this._startMouseTimer(this.RectangleToScreen(rc),null,TabButtons.FirstTab);
					}
					sToolTip = "First Tab";
				}
				else if (hit == SeparatorStyle.PreviousButton)
				{
					if (this.m_PreviousDrawState != DrawState.Disabled)
					{
						this.m_PreviousDrawState = DrawState.Hover;
						Rectangle rc = this.m_rcScrollPrevious;
						rc.Intersect(this.ClientRectangle);
						this._startMouseTimer(this.RectangleToScreen(rc),null,TabButtons.PreviousTab);
					}
					sToolTip = "Previous Tab";
				}
				else if (hit == SeparatorStyle.NextButton)
				{
					if (this.m_NextDrawState!=DrawState.Disabled)
					{
						this.m_NextDrawState = DrawState.Hover;
						Rectangle rc = this.m_rcScrollNext;
						rc.Intersect(this.ClientRectangle);
						this._startMouseTimer(this.RectangleToScreen(rc),null,TabButtons.NextTab);
					}
					sToolTip = "Next Tab";
				}
				else if (hit == SeparatorStyle.LastButton)
				{
					if (this.m_LastDrawState!=DrawState.Disabled)
					{
						this.m_LastDrawState = DrawState.Hover;
						Rectangle rc = this.m_rcScrollLast;
						rc.Intersect(this.ClientRectangle);
						this._startMouseTimer(this.RectangleToScreen(rc),null,TabButtons.LastTab);
					}
					sToolTip = "Last Tab";
				}
				else if (m_mouseTimer.Enabled)
				{
					_stopMouseTimer();
				}

				if (this.m_bShowToolTips)
				{
					if (m_ToolTip==null)
						m_ToolTip = new System.Windows.Forms.ToolTip();
					if (sToolTip == null || sToolTip.Length==0)
						m_ToolTip.Active = false;
					else if (m_ToolTip.Active)
					{
						if (!m_ToolTip.GetToolTip(this).Equals(sToolTip))
							m_ToolTip.SetToolTip(this,sToolTip);
					}
					else
					{
						m_ToolTip.Active = true;
						m_ToolTip.SetToolTip(this,sToolTip);
					}
				}
				// The strip is repainted on every move that is not over a tab.
				Invalidate(this._rcTab);
			}
		}

		#endregion

		#region OnMouseUp

		/// <summary>
		/// Overrides the <see cref="System.Windows.Forms.Control.OnMouseUp">Control.OnMouseUp</see> event handler to monitor internal state variables, since the 
		/// underlaying controls don't get mouse up events.
		/// </summary>
		protected override void OnMouseUp(System.Windows.Forms.MouseEventArgs e)
		{
			base.OnMouseUp(e);
			// The background is drawn in Hover after a release.
			m_BarDrawState = DrawState.Hover;
			UiTabPage tabPage=null;
			System.Drawing.Point pt = System.Drawing.Point.Empty;
			pt.X = e.X;
			pt.Y = e.Y;
			SeparatorStyle hit = this.HitTest(pt,ref tabPage);

			if(hit == SeparatorStyle.TabPage)
			{
				// Releasing over a disabled tab returns before m_EventTab is cleared.
				if(!tabPage.Enabled)
				{
					return;
				}
				UiTabPage tab = this.SelectedTab;

				// The previously selected tab returns to Normal when another tab was released on.
				if (tab!=null && tab!=tabPage)
				{
					tab.DrawState = DrawState.Normal;
					Invalidate(this._rcTab);
				}

				// Selection happens only when the press in OnMouseDown was on this same tab, or
				// always in design mode. In design mode the change service is told that
				// SelectedIndex changed, so the designer records the new value.
				if (m_EventTab==tabPage || base.Site!=null && base.Site.DesignMode)
				{
					this.SelectedTab = tabPage;
					this.SelectedTab.Select();
					if (base.Site!=null && base.Site.DesignMode)
					{
						IComponentChangeService changeService = (IComponentChangeService)base.GetService(typeof(IComponentChangeService));
						MemberDescriptor member = TypeDescriptor.GetProperties(this)["SelectedIndex"];
						changeService.OnComponentChanging(this, member);
						changeService.OnComponentChanged(this, member, null, null);
					}
				}
				// The released tab stays highlighted, because the pointer is still over it.
				if (m_TabTmpHover != null && m_TabTmpHover.DrawState != DrawState.Hover)
				{
					m_TabTmpHover.DrawState = DrawState.Hover;
				}
			}
			else if (hit == SeparatorStyle.CloseButton)
			{
				// Close always acts on the selected tab, not the tab under the pointer, and
				// leaves a pinned one. A TabPageClosing handler can cancel. The page is removed
				// before TabPageClosed fires.
				if (this.SelectedTab!=null && !this.SelectedTab.Pinned)
				{
					UiTabPage tab = this.SelectedTab;
					UiTabViewCancelEventArgs closingArgs = new UiTabViewCancelEventArgs(tab);
					this.OnTabPageClosing(closingArgs);
					if (!closingArgs.Cancel)
					{
						// The selected index is not adjusted here; the next UpdateLayout clamps it
						// if the removed page was the last one.
						this._tabPages.RemoveAt(this.SelectedIndex);
						this.OnTabPageClosed(new UiTabViewEventArgs(tab));
					}
				}
			}
			else if (hit == SeparatorStyle.NextButton)
			{
				// Releasing next or previous stops the auto-scroll started on press.
				this.StopAutoScroll();
			}
			else if (hit == SeparatorStyle.PreviousButton)
			{
				this.StopAutoScroll();
			}
			else if (hit == SeparatorStyle.FirstButton)
			{
				// First and last act on release, not on press.
				this.ScrollToFirstTab();
			}
			else if (hit == SeparatorStyle.LastButton)
			{
				if (m_LastDrawState!=DrawState.Disabled)
				{
					this.m_LastDrawState = DrawState.Hover;
					this.ScrollToLastTab();
				}
			}

			// Ends the press so a later release on some other tab does not select it.
			m_EventTab = null;
		}

		#endregion

		/// <summary>
		/// Selects the control and remembers that it was selected by the keyboard.
		/// </summary>
		protected override void Select(bool directed, bool forward)
		{
			// Marks the control as entered by focus navigation; OnMouseDown clears the mark again,
			// so HasKeyboardFocus is true only while focus did not come from a click.
			base.Select (directed, forward);
			m_tabIsHotTracked=true;
		}

		/// <summary>
		/// Determines if the current tabview has a tab page that has keyboard focus.
		/// </summary>
		internal bool HasKeyboardFocus
		{
			get
			{
				// True only while focused and since a focus navigation with no click after it.
				return Focused && m_tabIsHotTracked;
			}
		}

		#region OnMouseDown

		/// <summary>
		/// Overrides the <see cref="System.Windows.Forms.Control.OnMouseDown">Control.OnMouseDown</see> event handler to monitor internal state variables, since the 
		/// underlaying controls don't get mouse down events.
		/// </summary>
		protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
		{
			base.OnMouseDown(e);
			// A click ends keyboard focus marking and any earlier press.
			m_tabIsHotTracked = false;
			m_EventTab=null;
			
			m_BarDrawState=DrawState.Pressed;
			UiTabPage tabPage=null;
			System.Drawing.Point pt = System.Drawing.Point.Empty;
			pt.X = e.X;
			pt.Y = e.Y;
			SeparatorStyle hit = this.HitTest(pt,ref tabPage);

			// A tab press needs a current hover tab that is enabled and not already pressed. The
			// hover tab, not the hit result, is stored as the pressed tab; OnMouseMove normally
			// made them the same tab.
			if (hit == SeparatorStyle.TabPage && m_TabTmpHover != null && tabPage.Enabled && m_TabTmpHover.DrawState != DrawState.Pressed)
			{
				m_TabTmpHover.DrawState = DrawState.Pressed;
				// Focus is taken only when neither the control nor a child already has it.
				if (!this.ContainsFocus)
					this.Focus();
				m_EventTab = m_TabTmpHover;
				Invalidate(this._rcTab);
			}
			else if (hit == SeparatorStyle.CloseButton)
			{
				if (m_CloseDrawState!=DrawState.Disabled)
				{
					this.m_CloseDrawState = DrawState.Pressed;
					Invalidate(this._rcTab);
				}
			}
			else if (hit == SeparatorStyle.FirstButton)
			{
				if (m_FirstDrawState != DrawState.Disabled)
				{
					this.m_FirstDrawState = DrawState.Pressed;
					Invalidate(this._rcTab);
				}
			}
			else if (hit == SeparatorStyle.NextButton)
			{
				// Pressing next or previous starts auto-scroll at once, toward the later or the
				// earlier tabs.
				if (m_NextDrawState != DrawState.Disabled)
				{
					this.m_NextDrawState = DrawState.Pressed;
					Invalidate(this._rcTab);
					this.StartAutoScroll(false);
				}
			}
			else if (hit == SeparatorStyle.PreviousButton)
			{
				if (m_PreviousDrawState != DrawState.Disabled)
				{
					this.m_PreviousDrawState = DrawState.Pressed;
					Invalidate(this._rcTab);
					this.StartAutoScroll(true);
				}
			}
			else if (hit== SeparatorStyle.LastButton)
			{
				// The last button only shows its pressed state here; the scroll happens on
				// release.
				if (m_LastDrawState != DrawState.Disabled)
				{
					this.m_LastDrawState = DrawState.Pressed;
					Invalidate(this._rcTab);
				}
			}
		}

		/// <summary>
		/// Selects the tab page under the cursor after a delay while dragging, if hover selection is enabled.
		/// </summary>
		protected override void OnDragOver(DragEventArgs e)
		{
			base.OnDragOver (e);
			// Only with HoverSelect on. Drag coordinates are in screen space, so they are
			// converted before the hit test.
			if (this.m_bKeyboardSelect)
			{			
				UiTabPage tabPage=null;
				System.Drawing.Point pt = System.Drawing.Point.Empty;
				pt.X = e.X;
				pt.Y = e.Y;
				HitTest(PointToClient(pt),ref tabPage);
				if (tabPage != null)
				{
					// The timer restarts only when it is stopped or the tab under the pointer
					// changed, so holding over one tab lets the one-second tick arrive.
					if (!this.m_hoverTimer.Enabled || tabPage != this.m_MouseHoverTab)
					{
						this.m_hoverTimer.Stop();
						this.m_MouseHoverRect = this.RectangleToScreen(tabPage.TabArea);
						this.m_MouseHoverTab = tabPage;
						m_hoverTimer.Start();
					}
				}
			}
		}
		#endregion

		#region OnClick

		/// <summary>
		/// Click is passed on only when the pointer is over a tab and that tab is the one pressed
		/// in OnMouseDown; clicks on buttons, the border or a different tab raise nothing.
		/// </summary>
		protected override void OnClick(EventArgs e)
		{
			UiTabPage tabPage = null;
			Point pt = PointToClient(System.Windows.Forms.Control.MousePosition);
			SeparatorStyle hit = this.HitTest(pt,ref tabPage);
			if (hit == SeparatorStyle.TabPage && tabPage == m_EventTab)
				base.OnClick(e);
		}
		#endregion

		#region OnDoubleClick

		/// <summary>
		/// Same filter as OnClick, applied to double clicks.
		/// </summary>
		protected override void OnDoubleClick(EventArgs e)
		{
			UiTabPage tabPage = null;
			Point pt = PointToClient(System.Windows.Forms.Control.MousePosition);
			SeparatorStyle hit = this.HitTest(pt,ref tabPage);
			if (hit == SeparatorStyle.TabPage && tabPage == m_EventTab)
				base.OnDoubleClick(e);
		}
		#endregion

		#region hoverTimer_Tick
		/// <summary>
		/// One-shot: the timer stops first. The tab is selected only if the pointer is still inside
		/// the stored screen rectangle, and the hover target is cleared either way.
		/// </summary>
		private void hoverTimer_Tick(object sender, EventArgs e)
		{
			this.m_hoverTimer.Stop();
			if (this.m_MouseHoverRect.Contains(System.Windows.Forms.Control.MousePosition) && this.m_MouseHoverTab!=null)
			{
				this.SelectedTab = this.m_MouseHoverTab;
			}
			this.m_MouseHoverRect = Rectangle.Empty;
			this.m_MouseHoverTab = null;
		}
		#endregion

		#region _startMouseTimer

		/// <summary>
		/// Records the screen rectangle and the tab or button to watch; a later call replaces the
		/// previous watch.
		/// </summary>
		private void _startMouseTimer(Rectangle rc,UiTabPage tabPage,TabButtons tabButton)
		{
			this.m_mouseTimer.Start();
			m_mouseRect = rc;
			m_mouseTab = tabPage;
			m_mouseButton = tabButton;
		}
		#endregion

		#region _stopMouseTimer

		/// <summary>
		/// Stops the poll and forgets the watched button and tab; m_mouseRect keeps its old value.
		/// </summary>
		private void _stopMouseTimer()
		{
			this.m_mouseTimer.Stop();
			m_mouseButton = TabButtons.None;
			m_mouseTab = null;
		}
		#endregion

		#region mouseTimer_Tick
		/// <summary>
		/// Does nothing while the pointer is inside the watched rectangle. Once it leaves, the
		/// timer stops. A watched tab goes back to Normal only if it is still in Hover, so a
		/// pressed tab keeps its state, and the hover field is cleared when it was that tab. A
		/// watched button goes back to Normal unless disabled.
		/// </summary>
		private void mouseTimer_Tick(object sender, EventArgs e)
		{
			if (!this.m_mouseRect.Contains(System.Windows.Forms.Control.MousePosition))
			{
				m_mouseTimer.Stop();
				if (m_mouseButton == TabButtons.None)
				{
					if (m_mouseTab!=null && m_mouseTab.DrawState==DrawState.Hover)
					{
						m_mouseTab.DrawState = DrawState.Normal;
						if (m_mouseTab == m_TabTmpHover)
							m_TabTmpHover = null;
					}
				}
				else
				{
					switch (m_mouseButton)
					{
						case TabButtons.CloseTab:
							if (m_CloseDrawState!=DrawState.Disabled)
								m_CloseDrawState = DrawState.Normal;
							break;
						case TabButtons.FirstTab:
							if (m_FirstDrawState!=DrawState.Disabled)
								m_FirstDrawState = DrawState.Normal;
							break;
						case TabButtons.PreviousTab:
							if (m_PreviousDrawState!=DrawState.Disabled)
								m_PreviousDrawState = DrawState.Normal;
							break;
						case TabButtons.NextTab:
							if (m_NextDrawState!=DrawState.Disabled)
								m_NextDrawState = DrawState.Normal;
							break;
						case TabButtons.LastTab:
							if (m_LastDrawState!=DrawState.Disabled)
								m_LastDrawState = DrawState.Normal;
							break;
					}
				}
				m_mouseButton = TabButtons.None;
				m_mouseTab = null;
				Invalidate(this._rcTab);
			}
		}
		#endregion

		/// <summary> 
		/// Fires the SelectedIndexChanged event.
		/// </summary>
		/// <param name="e">An EventArgs that contains the event data.</param>
		protected virtual void OnSelectedIndexChanged(EventArgs e)
		{
			// Handlers run synchronously inside the SelectedIndex or SelectedTab setter, before
			// the layout that follows.
			if(SelectedIndexChanged!=null)
				SelectedIndexChanged(this,e);
		}
		
		/// <summary> 
		/// Fires the TabPageClosed event.
		/// </summary>
		/// <param name="e">An EventArgs that contains the event data.</param>
		protected virtual void OnTabPageClosed(UiTabViewEventArgs e)
		{
			// Raised after the page is already removed from the collection.
			if(TabPageClosed!=null)
				TabPageClosed(this,e);
		}
		
		/// <summary> 
		/// Fires the TabPageClosing event.
		/// </summary>
		/// <param name="e">An UiTabViewCancelEventArgs that contains the event data.</param>
		protected virtual void OnTabPageClosing(UiTabViewCancelEventArgs e)
		{
			// Handlers may set Cancel, which OnMouseUp checks before removing the page.
			if(TabPageClosing!= null)
				TabPageClosing(this,e);
		}

		#region IStyleDesigner Implementation

		/// <summary>
		/// Gets the panel styles object for the control.
		/// </summary>
		/// <remarks>
		/// It's fine for them to return a reference to its internal object, so the designer host
		/// can impose changes on it directly. 
		/// The calling code should try to update managed style managers thereafter.
		/// </remarks>
		internal UiPanelStylesBase GetPanelStyles()
		{
			// Returns the style object itself, not a copy, so edits through it change this
			// control's appearance directly.
			return this.m_Style;
		}

		/// <summary>
		/// Only resets the panel styles of this tab view.
		/// </summary>
		private void ResetStyle()
		{
			// Restores the panel styles to their defaults and repaints; the StyleManager setter
			// calls this when a manager is removed.
			IStyleDesigner managed = (IStyleDesigner)this;
			UiPanelStylesBase styles = managed.PanelStyles;
			styles.Reset();
			base.Invalidate();
		}

		UiPanelStylesBase IStyleDesigner.PanelStyles
		{
			get
			{
				// Explicit interface member; the style handlers in this class cast to
				// IStyleDesigner to reach it.
				return this.GetPanelStyles();
			}
		}
		#endregion
	}
	#endregion
}
