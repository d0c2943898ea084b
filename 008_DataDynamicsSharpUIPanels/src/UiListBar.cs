/*
 * Implements a Windows Forms list bar that stacks a collection of groups as headers along one axis
 * and gives the remaining space to the expanded group. Relayout is the central step. Nearly every
 * property setter, style event and layout pass calls it. It places each visible header first, then
 * lays out the expanded group, plus any group still collapsing during an animation, in the space
 * left over. Painting goes through a renderer object that CreateFlatStyle rebuilds whenever the
 * flat style, theme support or style manager changes. The renderer draws the background and then
 * each visible group. Mouse, keyboard, drag-hover and double-click handlers all lead into
 * ExpandGroup, FocusedGroup or inline label editing. Label editing overlays a TextBox and installs
 * an application message filter that commits the edit on any left-button press.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.Windows.Forms;

using DataDynamics.SharpUI;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Owns the group collection, the style object, the active renderer, two timers and the
	/// inline-edit state; the collection is constructed with a reference to this control.
	/// </summary>
	[Designer(typeof(UiListBarDesigner))]
	[DefaultProperty("Groups")]
	[Description("Displays a collection Groups where one and only one is Visible.")]
    [ToolboxBitmap(typeof(UiListBar), "Res.UiListBar.ico")]
    [LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	public class UiListBar : UiGroupContainer, IStyleDesigner, IuiStyleManagerClient, IPanelControl
	{
		#region Fields
		/// <summary>
		/// Raw Win32 message ids: WndProc intercepts the focus message, and the label-edit message
		/// filter watches for left-button presses.
		/// </summary>
		private const int WM_SETFOCUS = 0x0007;
		private const int WM_LBUTTONDOWN = 0x0201;

		/// <summary>
		/// Background, group and selected-group styles read by painting and Relayout; only the
		/// Styles setter replaces it, and that setter ignores null.
		/// </summary>
		private UiListBarStyle m_styles;
		private UiListBarGroupCollection m_groups;
		/// <summary>
		/// Setting either image list triggers a full relayout.
		/// </summary>
		private ImageList m_largeImagelist;
		private ImageList m_smallImageList;
		/// <summary>
		/// Exists only while ShowToolTips is true; OnMouseMove dereferences it whenever
		/// m_showTooltips is set, so the two must stay in step through the ShowToolTips setter.
		/// </summary>
		private ToolTip m_toolTip;
		/// <summary>
		/// Renderer chosen by CreateFlatStyle; OnPaint draws nothing of its own while this is null.
		/// </summary>
		private IListBarPainter m_flatStyle;
		/// <summary>
		/// Group under the mouse from the last move or press; OnMouseUp expands it, and the group
		/// timer clears it once the cursor leaves its header.
		/// </summary>
		private UiListBarGroup m_groupAtPoint;
		/// <summary>
		/// Cached expanded group, kept in step with m_selectedIndex by the SelectedIndex setter;
		/// Relayout fills it from the index when it is null.
		/// </summary>
		private UiListBarGroup m_selectedUiListBarGroup;
		/// <summary>
		/// One-shot drag-hover timer: a drag must stay over the same group for its interval before
		/// that group is selected.
		/// </summary>
		private Timer m_hoverTimer;
		/// <summary>
		/// Inline editor; it exists only between BeginLabelEdit and EndLabelEdit.
		/// </summary>
		private TextBox m_textBox;
		/// <summary>
		/// Polls whether the cursor has left m_rc so a header highlight is cleared even without a
		/// further mouse-move message.
		/// </summary>
		private Timer m_groupTimer;
		/// <summary>
		/// Starts at 0; the setter silently ignores values outside the group range.
		/// </summary>
		private int m_selectedIndex;
		/// <summary>
		/// Created lazily on the first edit and reused; it is added to the application on each
		/// BeginLabelEdit and removed on each EndLabelEdit.
		/// </summary>
		private IMessageFilter m_preFilter;

		private bool m_largeIconBoolean = false;
		private bool m_wrapText = false;
		private bool m_showTooltips = false;
		/// <summary>
		/// Background draw state: Highlight on enter and button release, Pressed on button press,
		/// Normal on leave; it is passed to DrawBackground.
		/// </summary>
		private DrawState m_drawState = DrawState.Normal;
		/// <summary>
		/// Group that carries the keyboard focus cue; it is null after the control loses focus and
		/// is set again by Select or the key handlers.
		/// </summary>
		private UiListBarGroup m_focusedGroup = null;
		/// <summary>
		/// Y spaces headers in vertical orientation and X spaces them in horizontal orientation;
		/// both feed the offsets in Relayout.
		/// </summary>
		private Point m_spacing = Point.Empty;
		private AlignType m_textAlignment = AlignType.Near;
		private TextAlignType m_imageAlignment = TextAlignType.Near;
		/// <summary>
		/// Screen-coordinate bounds of the group under a drag, checked when the hover timer fires.
		/// </summary>
		private Rectangle m_checkBounds = Rectangle.Empty;
		private UiListBarGroup m_hoverGroup = null;
		/// <summary>
		/// Group whose label the text box edits; the end-edit handlers pass it to EndLabelEdit.
		/// </summary>
		private UiListBarGroup m_editGroup = null;
		private ButtonBarOrientation m_buttonBarOrientation = ButtonBarOrientation.Vertical;
		/// <summary>
		/// Screen-coordinate header rectangle, clipped to the client area, that the group timer
		/// compares against the cursor position.
		/// </summary>
		private Rectangle m_rc = Rectangle.Empty;
		/// <summary>
		/// Reentrancy guard for the Font setter while it copies font changes into the background
		/// style; internal so other types in the assembly can see it.
		/// </summary>
		internal bool fontUpdating = false;
		/// <summary>
		/// Reentrancy guard: while it is set, ConnectToStyleManager returns at once.
		/// </summary>
		private bool m_bUpdatingColors = false;
		/// <summary>
		/// Cached theme support, refreshed on system colour changes and passed to ResolveFlatStyle.
		/// </summary>
		private bool m_xp = false;
		/// <summary>
		/// Group being collapsed during a Slide or Unfold animation; it is non-null only inside the
		/// animation loop in ExpandGroup.
		/// </summary>
		private UiListBarGroup m_animGroup = null;
		/// <summary>
		/// Remaining body extent of the collapsing group: height in vertical orientation, width in
		/// horizontal orientation. ExpandGroup reduces it step by step, and Relayout reads it.
		/// </summary>
		private int m_iOrignalHeight = 0;
		#endregion Fields

		#region Constructors
		/// <summary>
		/// Validates the license before any state is built, then creates internals and sets control
		/// styles: Selectable so the control can receive keyboard focus, and double buffering with
		/// all painting in WM_PAINT so the full redraw in OnPaint does not flicker.
		/// </summary>
		[Description("Creates a new instance of UiListBar.")]
		public UiListBar()
			: base()
		{
			LicenseChecker.ValidateLicense(GetType(), this);
			InitializeInternals();
			SetStyle(	ControlStyles.Selectable |
					ControlStyles.UserMouse | 
                    ControlStyles.SupportsTransparentBackColor |
					ControlStyles.AllPaintingInWmPaint | 
					ControlStyles.DoubleBuffer, true);
		}
	
		/// <summary>
		/// ResizeRedraw makes every resize repaint the whole control; both timers start disabled
		/// and are started only by StartRim and OnDragOver.
		/// </summary>
		private void InitializeInternals()
		{
			m_xp = XPThemes.IsXPThemesSupported();
		
			base.ResizeRedraw = true;
			m_groups = new UiListBarGroupCollection(this);
			CreateFlatStyle();
			m_styles = new UiListBarStyle("UiListBar");
			m_hoverTimer = new Timer();
			m_hoverTimer.Tick += new EventHandler(OnHoverTimerTick);
			m_hoverTimer.Enabled = false;	
			// With a 1000 ms interval, a dragged item must rest over one group for a second before
			// OnHoverTimerTick selects it.
			m_hoverTimer.Interval = 1000;

			m_groupTimer = new Timer();
			m_groupTimer.Enabled = false;
			// Checks the cursor ten times a second while a header is highlighted.
			m_groupTimer.Interval = 100;
			m_groupTimer.Tick += new EventHandler(OnGroupTimerTick);
		}
		#endregion Constructors
		#region Public Properties
		/// <summary>
		/// Returns this same instance typed as Control, for callers that hold the control through
		/// its panel interface; it is hidden from the property grid and from serialization.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("This cast as a Control.")]
		public Control Control { get { return this; } }
		#region Styles

		/// <summary>
		/// The setter ignores null and the current instance. It attaches change handlers to the new
		/// style, subscribes so later creation or change events attach them again, and then
		/// reconnects to the style manager, which relays out.
		/// </summary>
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Description("Gets or sets the style object associated with the ListBar.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiListBarStyle Styles
		{
            get { return m_styles; }            
            set
			{
				if (value == null || m_styles == value)
					return ;
				
				m_styles = value;
                // initialize the created panel styles
                OnPanelStylesCreated(this, EventArgs.Empty);

                // subscribe to the created event                
                m_styles.StylesCreated += new EventHandler(OnPanelStylesCreated);
                // StyleChanged is routed to the same handler as StylesCreated, so the Changed
                // handlers on the three normal states are attached again.
                m_styles.StyleChanged += new EventHandler(OnPanelStylesCreated);

				ConnectToStyleManager();
			}
		}
		#endregion Styles
		#region Styles
		/// <summary>
		/// Supplies the accessibility object used by the AccessibilityNotifyClients calls in this
		/// class.
		/// </summary>
		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new UiListBarAccessible(this);
		}
		#endregion Styles
        #region Theme sensitive properties
        /// <summary>
        /// Runs when the manager's style collection is cleared: it detaches every non-null style
        /// from each panel style, with the update flag set so any reconnect triggered meanwhile is
        /// skipped.
        /// </summary>
        private void OnPanelStylesCleared(object sender, EventArgs e)
        {
            m_bUpdatingColors = true;            
            IStyleDesigner client = (IStyleDesigner)this;
            UiPanelStylesBase styles = client.PanelStyles;
            int count = styles.Count;
            for (int i = 0; i < count; ++i)
            {
                UiPanelStyle panelStyle = styles[i];
                foreach (UiStyle stle in panelStyle)
                {
                    if (stle != null)
                        styles[i].DetachStyle(stle);
                }
            }
            m_bUpdatingColors = false;
        }

        /// <summary>
        /// When a manager style is being disposed, clears the base-style link of the first local
        /// style that points to it and returns. A second local style with the same base keeps its
        /// link. The flag is reset on both exit paths.
        /// </summary>
        private void OnPanelStylesDisposed(object sender, UiStyleEventArgs e)
        {
            m_bUpdatingColors = true;
            IStyleDesigner client = (IStyleDesigner)this;
            UiPanelStylesBase styles = client.PanelStyles;
            int count = styles.Count;
            for (int i = 0; i < count; ++i)
            {
                UiPanelStyle panelStyle = styles[i];
                foreach (UiStyle stle in panelStyle)
                {
                    if (stle != null)
                    {                       
                        if (stle.BaseStyle == e.Style)
                        {
                            stle.BaseStyle = null;
                            m_bUpdatingColors = false;
                            return;
                        }
                    }
                }
            }
            m_bUpdatingColors = false;
        }

        /// <summary>
        /// Reconnects after the manager finishes loading styles so layout and renderer reflect the
        /// loaded set.
        /// </summary>
        private void OnStylesLoaded(object sender, EventArgs e)
        {
            ConnectToStyleManager();
        }

        /// <summary>
        /// Rebuilds the renderer and layout only when this control's FlatStyle is System; other
        /// values keep the current renderer.
        /// </summary>
        private void OnFlatStyleChanged(object sender, EventArgs e)
        {
            if (FlatStyle == UiFlatStyle.System)
            {
                CreateFlatStyle();
                Relayout(true);
            }
        }

        
        /// <summary>
        /// Connects this UiListBar to the UiStyleManager assigned.
        /// </summary>
        [Description("Connects this UiListBar to the UiStyleManager assigned.")]
        protected override void ConnectToStyleManager()
        {
            // Prevents nested reconnects while panel styles are being updated.
            if (m_bUpdatingColors)
                return;

            m_bUpdatingColors = true;            
            IStyleDesigner client = (IStyleDesigner)this;
            UiPanelStylesBase panelStyles = client.PanelStyles;
            if (panelStyles != null)
            {
                // Passes the current manager to the panel styles; the manager may be null.
                panelStyles.StyleManager = StyleManager;
            }
            
            m_bUpdatingColors = false;

            // OnLayout already calls Relayout, but the renderer is recreated afterwards, so
            // Relayout runs again to finish with the new renderer.
            OnLayout(new LayoutEventArgs(this, "Styles"));
            Invalidate();
            CreateFlatStyle();
            Relayout(true);                
        }

        /// <summary>
        /// Backs the explicit IStyleDesigner.PanelStyles implementation, exposing m_styles as the
        /// base style type.
        /// </summary>
        internal UiPanelStylesBase GetPanelStyles()
        {
            return m_styles;
        }

        #endregion Theme sensitive properties

        /// <summary>
        /// Resets the current <see cref="UiListBarStyle"/> used by this <see cref="UiListBar"/> instance.
        /// </summary>
        [Description("Resets the current style settings.")]
        private void DesignerReset()
        {
            // Resets every panel style setting and repaints; the StyleManager setter calls it when
            // a manager is removed.
            IStyleDesigner client = (IStyleDesigner)this;
            UiPanelStylesBase panelStyles = client.PanelStyles;
            panelStyles.Reset();
            Invalidate();
        }

        UiPanelStylesBase IStyleDesigner.PanelStyles
        {
            get { return GetPanelStyles(); }
        }

        #region IuiStyleManagerClient

        /// <summary>
        /// The setter unhooks every event from the old manager, stores the new one, hooks the same
        /// events on it, and then relayouts through ConnectToStyleManager or directly.
        /// </summary>
        [Description("Gets or sets the UiStyleManager associated with this UiListBar.")]
        public override UiStyleManager StyleManager
        {
            get 
            {
                return base.StyleManager;
            }

            set 
			{
                // Removing a manager first resets the local style settings while the old manager
                // is still attached.
                if (base.StyleManager != null && value == null)
                {
                    DesignerReset();
                }

				if (base.StyleManager != value)
				{
					// Named subscriptions are keyed by the three normal-state style names, so they
					// are removed with the same names used when subscribing.
					if (base.StyleManager != null)
					{
                        if (base.StyleManager.Styles != null)
                        {
                            base.StyleManager.Styles.StylesCleared -= new EventHandler(OnPanelStylesCleared);
                            base.StyleManager.Styles.StyleDisposing -= new UiStyleEventHandler(this.OnPanelStylesDisposed);
                            base.StyleManager.StylesLoaded -= new EventHandler(this.OnStylesLoaded);
                            base.StyleManager.FlatStyleChanged -= new EventHandler(this.OnFlatStyleChanged);

                            UiStyleChangedEventHandler oldHandler = new UiStyleChangedEventHandler(this.OnStyleChanged);
                            base.StyleManager.Unsubscribe(m_styles.BackgroundStyle.Normal.Name, oldHandler);
                            base.StyleManager.Unsubscribe(m_styles.GroupStyle.Normal.Name, oldHandler);
                            base.StyleManager.Unsubscribe(m_styles.SelectedGroupStyle.Normal.Name, oldHandler);
                        }
                    }

					base.StyleManager = value; 

					// Hooks clear, dispose, load and flat-style events plus named change
					// subscriptions for the background, group and selected-group styles.
					if (base.StyleManager != null)
                    {
                        base.StyleManager.Styles.StylesCleared += new EventHandler(OnPanelStylesCleared);
                        base.StyleManager.Styles.StyleDisposing += new UiStyleEventHandler(this.OnPanelStylesDisposed);
                        base.StyleManager.StylesLoaded += new EventHandler(this.OnStylesLoaded);
                        base.StyleManager.FlatStyleChanged += new EventHandler(this.OnFlatStyleChanged);

                        UiStyleChangedEventHandler h = new UiStyleChangedEventHandler(this.OnStyleChanged);
                        base.StyleManager.Subscribe(m_styles.BackgroundStyle.Normal.Name, h);
                        base.StyleManager.Subscribe(m_styles.GroupStyle.Normal.Name, h);
                        base.StyleManager.Subscribe(m_styles.SelectedGroupStyle.Normal.Name, h);

                        ConnectToStyleManager();
					}
					else
					{
						// Without a manager, runs the same layout, invalidate, renderer and
						// relayout sequence that ConnectToStyleManager would.
						OnLayout(new LayoutEventArgs(this, "Styles"));
						Invalidate();
						CreateFlatStyle();
						Relayout(true);
					}
				}
			}
		}
        #endregion IuiStyleManagerClient
        #region Shared properties

        /// <summary>
        /// Routes changes on the normal state of all three styles to OnStyleChanged, so any edit to
        /// them relays out and repaints.
        /// </summary>
        private void OnPanelStylesCreated(object sender, EventArgs e)
        {
            m_styles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(this.OnStyleChanged);
            m_styles.GroupStyle.Normal.Changed += new UiStyleChangedEventHandler(this.OnStyleChanged);
            m_styles.SelectedGroupStyle.Normal.Changed += new UiStyleChangedEventHandler(this.OnStyleChanged);
        }

        private void OnStyleChanged(object sender, UiStyleChangedEventArgs e)
        {
            Relayout(true);
        }

        /// <summary>
        /// The getter prefers the background style's normal BackColor and falls back to the base
        /// value when that colour is Empty.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("Gets or sets the background color for the control.")]
        [Localizable(true)]
        public override Color BackColor
        {
            get 
            {
                UiPanelStyle bkStyle = m_styles.BackgroundStyle;
                if (bkStyle != null)
                {
                    if (bkStyle.Normal.BackColor == Color.Empty)
                        return base.BackColor;
                    else
                        return bkStyle.Normal.BackColor;
                } 
                return base.BackColor;
            }
            set 
            {
                // Empty is mapped to SystemColors.Control by re-entering the setter once.
                if (value == Color.Empty)
                {
                    BackColor = SystemColors.Control;
                }
                else
                {
                    base.BackColor = value;  
                    UiPanelStyle bkStyle = m_styles.BackgroundStyle;
                    // The style is changed, and children repainted, only when the new colour
                    // differs from the one the style holds.
                    if (bkStyle.Normal.BackColor != base.BackColor)
                    {
                        bkStyle.Normal.BackColor = base.BackColor;
                        Invalidate(true);
                    }
                }

                // Calls the base method directly because this class overrides OnBackColorChanged
                // with an empty body.
                base.OnBackColorChanged(EventArgs.Empty);
            }
        }

        /// <summary>
        /// The setter replaces null with DefaultFont by re-entering itself. For a different font,
        /// it copies the changed font settings into the background style's font data, guarded by
        /// fontUpdating, and then stores the font and relays out.
        /// </summary>
        [Localizable(true)]
        [Description("Gets or sets the font of the text displayed by the control.")]
        public override Font Font
        {
            get
            {
                return base.Font;
            }
            set
            {
                if (value == null)
                {
                    Font = Control.DefaultFont;
                    return;
                }

                if (base.Font != value)
                {
                    if (fontUpdating == false)
                    {
                        fontUpdating = true;
                        TabPainter.CopyChangedFont(m_styles.BackgroundStyle.Normal.FontData, value, base.Font);
                        fontUpdating = false;
                    }
                    
                    base.Font = value;
                    Relayout(true);
                }
            }
        }

        /// <summary>
        /// The getter prefers the background style's non-Empty ForeColor; the setter maps Empty to
        /// ControlText and mirrors the colour into the style before storing it in the base.
        /// </summary>
        [Description("Gets or sets the foreground color of the control.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Localizable(true)]
        public override Color ForeColor
        {
            get 
            { 
                UiPanelStyle bkStyle = m_styles.BackgroundStyle;
                if (bkStyle != null)
                {
                    if (bkStyle.Normal.ForeColor != Color.Empty)
                        return bkStyle.Normal.ForeColor;
                }
                return base.ForeColor;                
            }
            set 
            {
                if (value == Color.Empty)
                {
                    ForeColor = SystemColors.ControlText;
                    return;
                }
                UiPanelStyle bkStyle = m_styles.BackgroundStyle;
                if (bkStyle.Normal.ForeColor != value)
                {
                    bkStyle.Normal.ForeColor = value;
                    Invalidate();
                }

                base.ForeColor = value;                  
            }
        }

        /// <summary>
        /// The image is stored in the background style's back options rather than in the base
        /// property; the getter returns null when there is no background style.
        /// </summary>
        [Description("Gets or sets the background image displayed in the control.")]
        [Localizable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override Image BackgroundImage
        {
            get
            {
                UiPanelStyle bkStyle = m_styles.BackgroundStyle;
                if (bkStyle == null)
                    return null;

                return bkStyle.Normal.BackOptions.Image;
            }
            set
            {
                UiPanelStyle bkStyle = m_styles.BackgroundStyle;
                bkStyle.Normal.BackOptions.Image = value;
                Invalidate();             
            }
        }

        #endregion
        #endregion Public Properties
        /// <summary>
        /// Does nothing if the group is already expanded. With Slide or Unfold animation, the old
        /// expanded group is kept as m_animGroup and its body extent recorded. Selection then
        /// switches at once, and the loop shrinks that extent 20 pixels per pass, relaying out and
        /// painting synchronously each time. Example: a body of 95 goes to 75, 55, 35 and then 15,
        /// where the loop stops. Animation state is then cleared for a final layout and refresh.
        /// </summary>
        private void ExpandGroup(UiListBarGroup groupToExpand)
        {
            if (groupToExpand == ExpandedGroup) return;
            if ((Animation == AnimationType.Slide) || (Animation == AnimationType.Unfold))
            {
                m_animGroup = ExpandedGroup;

            }
            else
            {
                m_animGroup = null;
            }

            // In design mode, the SelectedIndex change is bracketed by component-change
            // notifications so the designer host records it.
            IComponentChangeService changeService = null;
            MemberDescriptor member = null;
            if ((Site != null) && Site.DesignMode)
            {
                changeService = GetService(typeof(IComponentChangeService)) as IComponentChangeService;
                member = TypeDescriptor.GetProperties(this)["SelectedIndex"];
            }

            if (m_animGroup != null)
            {
                // Returns the hovered group to Normal so it is not drawn highlighted while the
                // animation runs.
                if (m_groupAtPoint != null)
                    m_groupAtPoint.DrawState = DrawState.Normal;
                if (m_buttonBarOrientation == ButtonBarOrientation.Vertical)
                {
                    m_iOrignalHeight = m_animGroup.Bounds.Height - m_animGroup.HeaderBounds.Height;
                }
                else
                {
                    m_iOrignalHeight = m_animGroup.Bounds.Width - m_animGroup.HeaderBounds.Width;
                }

                if (changeService != null)
                {
                    changeService.OnComponentChanging(this, member);
                }   

                // If the group is not in the collection, IndexOf yields an out-of-range index,
                // which the SelectedIndex setter ignores.
                SelectedIndex = m_groups.IndexOf(groupToExpand);

                if (changeService != null)
                {
                    changeService.OnComponentChanged(this, member, null, null);
                }   

                // Update forces each intermediate layout to paint before the next step, which is
                // what makes the collapse visible.
                while (m_iOrignalHeight > 20)
                {
                    m_iOrignalHeight -= 20;
                    Relayout(true);
                    Update();
                }

                // With m_animGroup cleared, Relayout gives the newly expanded group all of the
                // remaining space.
                m_animGroup = null;
                Relayout(true);
                this.Refresh();

            }
            else
            {
                if (changeService != null)
                {
                    changeService.OnComponentChanging(this, member);
                }                 
                
                SelectedIndex = m_groups.IndexOf(groupToExpand);

                if (changeService != null)
                {
                    changeService.OnComponentChanged(this, member, null, null);
                }                
            }
        }
        #region UiStyle functions

        /// <summary>
        ///  Reset the current flatstyle and create a new one
        /// </summary>
        private  void CreateFlatStyle()
		{
            // ResolveFlatStyle combines the manager, this control's FlatStyle and theme support
            // into one value, and each value maps to a renderer. Office2007 and any unlisted value
            // share the GDI renderer.
            UiFlatStyle flatStyle = LicenseChecker.ResolveFlatStyle(StyleManager, FlatStyle, m_xp);

            switch (flatStyle)
            {
                case UiFlatStyle.Office2003: 
                    m_flatStyle = new ListBarBasicRenderer(this); 
                    break;
                case UiFlatStyle.WindowsXP: 
                    m_flatStyle = new ThemedListBarRenderer(this); 
                    break;
                case UiFlatStyle.Standard: 
                    m_flatStyle = new ListBarFlatRenderer(this); 
                    break;
                case UiFlatStyle.System: 
                    m_flatStyle = new ListBarOutlineRenderer(this); 
                    break;
                case UiFlatStyle.Stanza: 
                    m_flatStyle = new ListBarShadedRenderer(this); 
                    break;
                case UiFlatStyle.Office2007: 
                    m_flatStyle = new GdiListBarRenderer(this); 
                    break;
                default: 
                    m_flatStyle = new GdiListBarRenderer(this); 
                    break;
            }
		}
		#endregion UiStyle functions

		#region UiListBar_ListItems Members

		/// <summary>
		/// Read-only: callers change the content of the collection, and the designer serializes
		/// that content.
		/// </summary>
		[Description("Gets the Collection of UiListBarGroups associated with this listbar.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(UiListBarCollectionEditor), typeof(UITypeEditor))]
		public UiListBarGroupCollection Groups
		{
			get { return m_groups; }
		}

		/// <summary>
		/// Walks the children from the end so that removing one does not shift children not yet
		/// visited. bKeep ends true only when no group hosts the child, and those are the children
		/// removed. In design mode, a removed child is also destroyed through the designer host so
		/// it leaves the designed document.
		/// </summary>
		internal void RemoveStaleControls()
		{
			Control childControl;
			int iGroupCount = m_groups.Count;

			bool bKeep = true;
			UiListBarGroup group;

			for (int i = Controls.Count - 1; i >= 0; i--)
			{
				childControl = Controls[i];
				bKeep = true;
				for (int j = 0; j < iGroupCount; j++)
				{
					group = m_groups[j];
					if (group.HostedControl != null)
					{
						if (group.HostedControl.Equals(childControl))
						{
							bKeep = false;
							break;
						}
					}
				}
				if (bKeep)
				{					
					Controls.Remove(childControl);					
					if (Site != null && Site.DesignMode)
					{
						IDesignerHost DesignerHost = (IDesignerHost)GetService(typeof(IDesignerHost));
						if (DesignerHost != null)
						{
							try
							{
								DesignerHost.DestroyComponent(childControl);
							}
							catch (Exception x)
							{
								throw x;
							}
							finally
							{
								DesignerHost = null;
							}
						}
					}
				}
			}
			Relayout(true);
		}

		/// <summary>
		/// Like the other appearance setters below, this has no equality check, so assigning the
		/// same value still triggers a full relayout.
		/// </summary>
		[Description("Gets or sets whether to display images for the LargeImageList or not.")]
		[Localizable(true)]
		[DefaultValue(false)]
		public bool LargeIcons
		{
			get { return m_largeIconBoolean; }
			set
			{
				m_largeIconBoolean = value;
				Relayout(true);
			}
		}

		[Description("Gets or sets where the Text/Image is aligned on the GroupHeader."), Localizable(true), DefaultValue(AlignType.Near)]
		public AlignType TextAlignment
		{
			get { return m_textAlignment; }
			set
			{
				m_textAlignment = value;
				Relayout(true);
			}
		}

		[Description("Gets or sets where the Image is displayed relative to the textAlignment."), Localizable(true),DefaultValue(TextAlignType.Near)]
		public TextAlignType ImageAlignment
		{
			get { return m_imageAlignment; }
			set
			{
				m_imageAlignment = value;
				Relayout(true);
			}
		}

		/// <summary>
		/// Enabling creates the tooltip but leaves it inactive until the mouse is over a header
		/// that has tooltip text. ShowAlways lets the tip appear even when the form is not active.
		/// Disabling disposes the tooltip.
		/// </summary>
		[Description("Gets or sets whether the Tooltips of the Groups are displayed."), Localizable(true)]
		[DefaultValue(false)]
		public bool ShowToolTips
		{
			get { return m_showTooltips; }
			set
			{
				m_showTooltips = value;
				if (m_showTooltips)
				{
					if (m_toolTip == null)
					{
						m_toolTip = new ToolTip();
					}
					m_toolTip.Active = false;
					m_toolTip.ShowAlways = true;
				}
				else
				{
					if (m_toolTip != null)
					{
						m_toolTip.Dispose();
						m_toolTip = null;
					}
				}
			}
		}

		[Description("Gets or sets if the text in the header wraps if there is not enough room to display."), Localizable(true)]
		[DefaultValue(false)]
		public bool WrapText
		{
			get
			{
				return m_wrapText;
			}
			set
			{
				m_wrapText = value;
				Relayout(true);
			}
		}

		[Description("Gets or sets the LargeImageList to associate with this control."), Localizable(true),DefaultValue(null)]
		public ImageList LargeImageList
		{
			get { return m_largeImagelist; }
			set
			{
				m_largeImagelist = value;
				Relayout(true);
			}
		}
        
		[Description("Gets or sets the SmallImageList to associate with this control."), Localizable(true), DefaultValue(null)]
		public ImageList SmallImageList
		{
			get { return m_smallImageList; }
			set
			{
				m_smallImageList = value;
				Relayout(true);
			}
		}
		#endregion UiListBar_ListItems Members 

		#region UiListBar Members
		/// <summary>
		/// Switching orientation changes which axis Relayout stacks headers along and which spacing
		/// component it uses.
		/// </summary>
		[Description("Gets or sets if the groups are displayed in a Vertical or Horizontal fashion."), Localizable(true)]
		[DefaultValue(ButtonBarOrientation.Vertical)]
		public ButtonBarOrientation Orientation
		{
			get { return m_buttonBarOrientation; }
			set
			{
				m_buttonBarOrientation = value;
				Relayout(true);
			}
		}

		/// <summary>
		/// Relayout(false) recomputes bounds but neither resets the region nor invalidates, so the
		/// new spacing appears at the next repaint.
		/// </summary>
		[Description("Gets or sets the spacing below and between each Group."), Localizable(true)]
        [DefaultValue(typeof(Point), "0,0")]
		public Point Spacing
		{
			get { return m_spacing; }
			set
			{
				m_spacing = value;
				Relayout(false);
			}
		}

		/// <summary>
		/// True for every flat style except System.
		/// </summary>
		protected bool IsStandardFlatStyle()
		{
			return (FlatStyle != UiFlatStyle.System);
		}

		/// <summary>
		/// Forces the System flat style and rebuilds the renderer and layout.
		/// </summary>
		protected void ApplyOwnerDrawnStyle()
		{
            base.FlatStyle = UiFlatStyle.System;
			CreateFlatStyle();
			Relayout(true);
		}
		#endregion UiListBar Members

		#region Properties
		/// <summary>
		/// The setter rebuilds the renderer and repaints only while AllowUpdate is set; it does not
		/// relayout.
		/// </summary>
		[Description("Gets or sets the how the ListBar and the ListBar groups are to be painted."), Localizable(true)]
		public override UiFlatStyle FlatStyle
		{
			get
			{
				return base.FlatStyle;
			}
			set
			{
				base.FlatStyle = value;
                CreateFlatStyle();
				if (AllowUpdate)
                    Invalidate();
			}
		}

		/// <summary>
		/// Values outside 0 to Count-1, including any value when there are no groups, are ignored
		/// silently. A valid value, even the current one, updates the cached group, relays out and
		/// raises SelectedIndexChanged.
		/// </summary>
		[Description("Gets or sets the index of the ListBar group that is to be displayed."), Localizable(true)]
		public int SelectedIndex
		{
			get { return m_selectedIndex; }
			set
			{
				if (m_groups != null)
				{
					if (value >= 0 && value < m_groups.Count)
					{
						m_selectedIndex = value;
						m_selectedUiListBarGroup = m_groups[m_selectedIndex];
                        Relayout(true);
                        OnSelectedIndexChanged(new EventArgs());
					}
				}
			}
		}
        
		/// <summary>
		/// The setter ignores null and groups outside the collection; other groups go through
		/// ExpandGroup, so animation and designer notifications apply.
		/// </summary>
		[Localizable(true)]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Gets or sets the Group that is selected.")]
		public UiListBarGroup ExpandedGroup
		{
			get { return m_selectedUiListBarGroup; }
			set
			{
				if (value != null)
				{
					if (m_groups != null)
					{
						if (m_groups.Contains(value) == true)
						{
							ExpandGroup(value);
						}
					}
				}
			}
		}

		/// <summary>
		/// Non-null only while ExpandGroup is animating a collapse.
		/// </summary>
		internal UiListBarGroup AnimatedGroup
		{
			get { return m_animGroup; }
		}
		#endregion Properties

		#region Overriden Methods

		/// <summary>
		/// Setting StyleManager to null first unhooks this control's handlers from the manager and
		/// resets its styles before base disposal.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (StyleManager != null)
			{
				StyleManager = null;
			}

			base.Dispose(disposing);
		}

		#region UiListBar Overriden Methods
		/// <summary>
		/// Draws the background over the whole client area, then each visible group in collection
		/// order with the selected style if it is selected and the normal group style otherwise.
		/// base.OnPaint still raises Paint when no renderer exists.
		/// </summary>
		[Description("Raises the Paint event.")]
		protected override void OnPaint(PaintEventArgs e)
		{
			if (m_flatStyle != null)
			{
				m_flatStyle.DrawBackground(e.Graphics, ClientRectangle,"ListBar", m_styles.BackgroundStyle, m_drawState);
                int iGroupCount = m_groups.Count;
				UiListBarGroup group;

				for (int i = 0; i < iGroupCount; ++i)
				{
 					group = m_groups[i];
					if (group.Visible)
					{
						if (group.Selected)
						{
							m_flatStyle.DrawGroup(e.Graphics, group, group.Bounds, m_styles.SelectedGroupStyle, group.DrawState, e.ClipRectangle);
						}
						else
						{
							m_flatStyle.DrawGroup(e.Graphics, group, group.Bounds, m_styles.GroupStyle, group.DrawState, e.ClipRectangle);
						}
					}
				}
			}
			base.OnPaint(e);
		}

		/// <summary>
		/// Tracks the background draw state; it is only stored here and is used at the next paint.
		/// </summary>
		[Description("Raises the MouseEnter event.")]
		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter(e);
			m_drawState = DrawState.Highlight;
		}

		[Description("Raises the MouseLeave event.")]
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			m_drawState = DrawState.Normal;
		}

		/// <summary>
		/// Hit-tests the cursor, highlights the header under it when no button is held, and updates
		/// a single control-wide tooltip to that group's text. It resets the previously hovered
		/// group and, on entering a new group, starts polling so the highlight is removed once the
		/// cursor leaves the header.
		/// </summary>
		[Description("Raises the MouseMove event.")]
		protected override void OnMouseMove(MouseEventArgs e)
		{
			UiListBarGroup groupAtPoint = null;
			Point point = Point.Empty;
			point.X = e.X;
			point.Y = e.Y;

			// HitTest reports GroupHeader for any point in a group's full bounds, including an
			// expanded body, so GetHitArea separates the header from the body.
			ScrollDirection hitTest = HitTest(point, ref groupAtPoint);

			if (hitTest == ScrollDirection.GroupHeader)
			{
				if (e.Button == MouseButtons.None && groupAtPoint.GetHitArea(point) == GroupKind.Header)
				{
					if (groupAtPoint.DrawState != DrawState.Highlight)
					{
						groupAtPoint.DrawState = DrawState.Highlight;
						Invalidate(groupAtPoint.HeaderBounds, false);
					}
				}
				if (m_showTooltips == true)
				{
					if (groupAtPoint.TooltipText == null || groupAtPoint.TooltipText.Length == 0)
					{
						// Groups with no tooltip text deactivate the shared tooltip rather than
						// showing stale text.
						m_toolTip.Active = false;
					}
					else
					{
						if (m_toolTip.Active)
						{
							// Resets the text only when it differs, so the visible tip is not
							// restarted on every move.
							if (!m_toolTip.GetToolTip(this).Equals(groupAtPoint.TooltipText))
							{
								m_toolTip.SetToolTip(this, groupAtPoint.TooltipText);
							}
						}
						else
						{
							m_toolTip.Active = true;
							m_toolTip.SetToolTip(this, groupAtPoint.TooltipText);
						}
					}
				}
			}
			else if (m_showTooltips == true)
			{
				m_toolTip.Active = false;
			}
			if (m_groupAtPoint != null && groupAtPoint != m_groupAtPoint && m_groupAtPoint.DrawState != DrawState.Normal)
			{
				m_groupAtPoint.DrawState = DrawState.Normal;
				Invalidate(m_groupAtPoint.HeaderBounds, false);
			}
			// The rectangle is clipped to the client area and converted to screen coordinates
			// because the timer compares it with Control.MousePosition.
			if (groupAtPoint != null && groupAtPoint != m_groupAtPoint)
			{
				if (m_groupTimer.Enabled)
				{
					StopRim();
				}
				Rectangle rc = groupAtPoint.HeaderBounds;
				rc.Intersect(ClientRectangle);
				StartRim(RectangleToScreen(rc));
			}
			// Paints the invalidated header areas immediately instead of waiting for the next
			// paint message.
			Update();
			m_groupAtPoint = groupAtPoint;

			base.OnMouseMove(e);
		}


        /// <summary>
        /// Adds nothing to the base wheel handling.
        /// </summary>
        protected override void OnMouseWheel(MouseEventArgs e)
        {
          
            base.OnMouseWheel(e);
        }
        
		/// <summary>
		/// Expands the group recorded by the last press or move unless it is in the Highlight
		/// state. A press sets Pressed, so an ordinary click expands. The accessibility Selection
		/// event is raised with the group's index, which is -1 when no group is recorded.
		/// </summary>
		[Description("Raises the MouseUp event.")]
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			m_drawState = DrawState.Highlight;

			if ((m_groupAtPoint != null) && (m_groupAtPoint.DrawState != DrawState.Highlight))
			{
				ExpandGroup(m_groupAtPoint);
			}	
		
			//Raise the AccessibleEvents.Selection event
			AccessibilityNotifyClients(AccessibleEvents.Selection, m_groups.IndexOf(m_groupAtPoint));
		}

		/// <summary>
		/// Takes focus, records the pressed group and marks the background Pressed. Outside design
		/// mode, it also marks the group Pressed and repaints its bounds. The focus cue moves to
		/// the clicked group only when another group already had it.
		/// </summary>
		[Description("Raises the MouseDown event.")]
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			Focus();
			UiListBarGroup groupAtPoint = null;
			Point point = Point.Empty;
			point.X = e.X;
			point.Y = e.Y;
			HitTest(point, ref groupAtPoint);

			m_groupAtPoint = groupAtPoint;
			m_drawState = DrawState.Pressed;
			if (m_groupAtPoint != null && m_groupAtPoint.DrawState != DrawState.Pressed)
			{
				if (Site == null || !Site.DesignMode)
				{
					if (m_focusedGroup != null && m_focusedGroup != m_groupAtPoint)
					{
						m_focusedGroup = m_groupAtPoint;
					}
					m_groupAtPoint.DrawState = DrawState.Pressed;
					Invalidate(m_groupAtPoint.Bounds, false);
				}
			}
		}

		/// <summary>
		/// Every layout pass recomputes group bounds and invalidates.
		/// </summary>
		[Description("Raises the Layout event.")]
		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout(e);
			Relayout(true);
		}

		/// <summary>
		/// Theme support can change with system colours, so it is re-queried and the renderer and
		/// layout are rebuilt.
		/// </summary>
		[Description("Raises the SystemColorsChanged.")]
		protected override void OnSystemColorsChanged(EventArgs e)
		{
            m_xp = XPThemes.IsXPThemesSupported();
            CreateFlatStyle();

            Relayout(true);
			base.OnSystemColorsChanged(e);
		}
		/// <summary>
		/// Relays out so group positions follow the new reading direction.
		/// </summary>
		protected override void OnRightToLeftChanged(EventArgs e)
		{
			base.OnRightToLeftChanged(e);
			Relayout(true);
		}

		/// <summary>
		/// The focus message is consumed here and never reaches the base handler; clearing
		/// ActiveControl leaves no child marked active.
		/// </summary>
		protected override void WndProc(ref Message msg)
		{
			// don't let the control itself take the focus
			if (msg.Msg == WM_SETFOCUS)
			{
				ActiveControl = null;
			}
			else
				base.WndProc(ref msg);

		}
        /// <summary>
        /// Empty on purpose relative to the BackColor setter, which calls the base method directly;
        /// other paths that change the colour raise no BackColorChanged event.
        /// </summary>
        protected override void OnBackColorChanged(EventArgs e)
        {
        }
        #endregion
        
		#region Keyboard Logic
		/// <summary>
		/// Returns the index of the first group whose hosted control has or contains focus, or -1
		/// when none does.
		/// </summary>
		private int HasFocus()
		{
			int iCount = m_groups.Count;
			UiListBarGroup childGroup =null;

			for (int i = 0; i < iCount; i++)
			{
				childGroup = m_groups[i];
				if (childGroup.HostedControl != null)
				{
					if (childGroup.HostedControl.Focused || childGroup.HostedControl.ContainsFocus)
					{
						return i;
					}
				}
			}
			return -1;
		}
		/// <summary>
		/// Tab from inside the hosted control of group i moves the focus cue to the header of group
		/// i+1. Shift+Tab moves it to group i's own header. Example: with focus in group 1's
		/// control, Tab goes to header 2 and Shift+Tab goes to header 1. Returning false on the
		/// last group or with no focused group lets normal tab order continue.
		/// </summary>
		protected override bool ProcessTabKey(bool forward)
	{
		if( Focused ) return false; // So we don't process the key twice
		int index = HasFocus();
		if (forward)
		{
			if ((index == -1) || ((index + 1) >= m_groups.Count))
			{
				return false;				
			}
			else
			{
				Focus();
				FocusedGroup = m_groups[index + 1];
				return true;
			}
		}
		else
		{
			if (index < 0)
			{
				return false;
			}
			else
			{
				Focus();
				FocusedGroup = m_groups[index];
				return true;
			}
		}
	}

	/// <summary>
	/// Arrow keys are handled here only while focus is inside a hosted control; other keys go to
	/// the base. Down from the last group is consumed without moving.
	/// </summary>
	protected override bool ProcessDialogKey(Keys key)
	{
		int index = HasFocus();

		switch (key)
		{
			case Keys.Down:
				{
					if (index == -1)
					{
						return false;
					}
					if ((index + 1) >= m_groups.Count)
					{						
						return true;
					}
		
					Focus();
					FocusedGroup = m_groups[index + 1];		
					return true;	
				}
			case Keys.Up:
				{
					if (index == -1)
					{ 
						return false;
					}
					if (index < 0)
					{						
						return true;
					}
					else
					{
						Focus();
						// Up moves to the header of the group that owns the focused control, which
						// sits above that control.
						FocusedGroup = m_groups[index];
						return true;
					}
				}
			default:
				return base.ProcessDialogKey(key);
		}
	}

		/// <summary>
		/// Marks Down, Tab and Ctrl+Tab as input keys when a next group exists or the focused
		/// group's hosted control is selectable, and Down always. Up, Shift+Tab and Ctrl+Shift+Tab
		/// are input keys when a previous group exists, and Up always. Enter and Space are always
		/// input keys, so OnKeyDown and OnKeyUp receive them.
		/// </summary>
		protected override bool IsInputKey(Keys keyData)
		{
			switch(keyData)
			{
				case Keys.Down:
				case Keys.Tab | Keys.Control:
				case Keys.Tab:
				{
					if (GetNextGroup() != null)
					{
						return true;
					}
					else
					{
						if (m_focusedGroup != null && m_focusedGroup.HostedControl != null && m_focusedGroup.HostedControl.CanSelect == true)
						{
							return true;
						}
					}
					return (keyData == Keys.Down);
				}

				case Keys.Up:
				case Keys.Tab | Keys.Shift | Keys.Control:
				case Keys.Tab | Keys.Shift:
				{
					if (GetPreviousGroup() != null)
					{
						return true;
					}
					else
					{
						return (keyData == Keys.Up);
					}				
				}

				case Keys.Enter:
				case Keys.Space:
				{
					return true;
				}
			}
			return base.IsInputKey(keyData);
		}

		/// <summary>
		/// Enter or Space expands the focused group when it is collapsed; that path returns before
		/// base.OnKeyUp, so no KeyUp event is raised.
		/// </summary>
		protected override void OnKeyUp(KeyEventArgs e)
		{
			if (e.KeyData == Keys.Space || e.KeyData == Keys.Enter)
			{
				if (m_focusedGroup != null && m_focusedGroup.Expanded == false)
				{
					ExpandGroup(m_focusedGroup);
					return;
				}
			}
			base.OnKeyUp(e);
		}

		/// <summary>
		/// Down and Tab go into the focused group's hosted control when it is selectable, and
		/// otherwise move the cue to the next group. Up and Shift+Tab go to the previous group's
		/// hosted control, or to its header. Paths that select a hosted control return early and
		/// skip base.OnKeyDown.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			switch (e.KeyCode)
			{

				case Keys.Down:
					if (m_focusedGroup != null)
					{
						if (m_focusedGroup.HostedControl != null)
						{
							if (m_focusedGroup.HostedControl.CanSelect == true)
							{
								m_focusedGroup.HostedControl.Select();
								e.Handled = true;
								return;
							}
						}
					}
					UiListBarGroup group = this.GetNextGroup();
					if (group != null)
					{
						this.FocusedGroup = group;
					}
					e.Handled = true;
					break;

				case Keys.Tab:
					if (e.Shift)
					{
						UiListBarGroup previousGroup = this.GetPreviousGroup();
						if (previousGroup != null)
						{
							if (previousGroup.HostedControl != null)
							{
								if (previousGroup.HostedControl.CanSelect == true)
								{
									previousGroup.HostedControl.Select();
									e.Handled = true;
									return;
								}
							}
							this.FocusedGroup = previousGroup;
						}
					}
					else
					{
						if (m_focusedGroup != null)
						{
							if (m_focusedGroup.HostedControl != null)
							{
								if (m_focusedGroup.HostedControl.CanSelect == true)
								{
									m_focusedGroup.HostedControl.Select();
									e.Handled = true;
									return;
								}
							}
						}
						UiListBarGroup nextGroup = this.GetNextGroup();
						if (nextGroup != null)
						{
							this.FocusedGroup = nextGroup;
						}
					}
					e.Handled = true;
					break;

				case Keys.Up:
					{
						UiListBarGroup previousGroup = this.GetPreviousGroup();
						if (previousGroup != null)
						{
							if (previousGroup.HostedControl != null)
							{
								if (previousGroup.HostedControl.CanSelect == true)
								{
									previousGroup.HostedControl.Select();
									e.Handled = true;
									return;
								}
							}
							this.FocusedGroup = previousGroup;
						}

						e.Handled = true;
						break;
					}
				case Keys.Right:
					break;
			}
			base.OnKeyDown(e);
		}
		/// <summary>
		/// Invalidates before the change so both the old and the new cue repaint. A non-null value
		/// raises an accessibility Focus event with its index.
		/// </summary>
		internal UiListBarGroup FocusedGroup
		{
			get
			{
				return this.m_focusedGroup;
			}
			set
			{
				this.Invalidate();
				m_focusedGroup = value;
				if (m_focusedGroup != null)
				{
					AccessibilityNotifyClients(AccessibleEvents.Focus, this.Groups.IndexOf(m_focusedGroup));
				}
			}
		}
		/// <summary>
		/// Returns the group after the focused one, or null when no group is focused, the focused
		/// group is not in the collection, or it is the last group.
		/// </summary>
		private UiListBarGroup GetNextGroup()
		{
			int iPosition = -1;
			if (m_focusedGroup != null)
			{
				iPosition = m_groups.IndexOf(m_focusedGroup);
			}
			if (iPosition == -1)
			{
				return null;
			}
			int iOldPosition = iPosition;
			int iNewPosition = iPosition;
			iNewPosition++;
			if (iNewPosition >= m_groups.Count)
			{
				return null;
			}
			if (iOldPosition != iNewPosition)
			{
				return m_groups[iNewPosition];
			}
			return null;
		}
		/// <summary>
		/// Mirror of GetNextGroup: null when nothing is focused or the focused group is the first.
		/// </summary>
		private UiListBarGroup GetPreviousGroup()
		{
			int iPosition = -1;
			if (m_focusedGroup != null)
			{
				iPosition = m_groups.IndexOf(m_focusedGroup);
			}
			if (iPosition == -1)
			{
				return null;
			}
			int iOldPosition = iPosition;
			int iNewPosition = iPosition;
			iNewPosition--;
			if (iNewPosition < 0)
			{
				return null;
			}
			if (iOldPosition != iNewPosition)
			{
				return m_groups[iNewPosition];
			}
			return null;
		}
		#endregion Keyboard Logic

		/// <summary>
		/// Drops the focus cue so it is not drawn while another control has focus; Select chooses a
		/// new one on the next entry.
		/// </summary>
		protected override void OnLostFocus(EventArgs e)
		{
            base.OnLostFocus(e);
			if (m_focusedGroup != null)
			{
				m_focusedGroup = null;
                Invalidate();
			}
		}

		/// <summary>
		/// Sets the cue only if none exists and groups are present. Reverse tab entry selects the
		/// last group's hosted control, or that group's header if the control cannot be selected.
		/// Every other entry cues the first group's header.
		/// </summary>
		protected override void Select(bool directed, bool forward)
		{
            base.Select(directed, forward);
			if( m_focusedGroup == null && m_groups.Count > 0)
			{
				if (directed && !forward)
				{
					UiListBarGroup group = m_groups[m_groups.Count - 1];
					if (group.HostedControl != null && group.HostedControl.CanSelect == true)
					{
						group.HostedControl.Select();
					}
					else
					{
						FocusedGroup = group;
					}
				}
				else
				{
					FocusedGroup = m_groups[0];
				}
			}
		}

        /// <summary>
        /// Takes client coordinates and returns null when the point is not on a visible group.
        /// </summary>
        [Description("Returns the UiListBarGroup at the given point.")]
        public UiListBarGroup GroupAtPoint(Point point)
        {
            UiListBarGroup group = null;
            HitTest(point, ref group);
            return group;
        }
		/// <summary>
		/// Returns None with a null group for points outside the client area and Empty for points
		/// on no visible group. Otherwise it returns GroupHeader with the first visible group, in
		/// collection order, whose full bounds contain the point.
		/// </summary>
		internal ScrollDirection HitTest(Point point, ref UiListBarGroup group)
		{
			group = null;
			if (ClientRectangle.Contains(point))
			{
				int iGroupCount = m_groups.Count;
				UiListBarGroup currentGroup;
				for (int i = 0; i < iGroupCount; i++)
				{
					currentGroup = m_groups[i];
					if (currentGroup.Visible)
					{
						if (currentGroup.Bounds.Contains(point))
						{
							group = currentGroup;
							return ScrollDirection.GroupHeader;
						}
					}
				}
				return ScrollDirection.Empty;
			}
			return ScrollDirection.None;
		}
		/// <summary>
		/// Stores the header rectangle that OnGroupTimerTick compares with the cursor.
		/// </summary>
		private void StartRim(Rectangle rc)
		{
			m_groupTimer.Start();
			m_rc = rc;
		}

		private void StopRim()
		{
			m_groupTimer.Stop();
		}

		/// <summary>
		/// Does nothing while the cursor stays inside m_rc. Once it leaves, the timer stops and the
		/// hovered group is reset and forgotten, so a later button release does not expand it.
		/// </summary>
		private void OnGroupTimerTick(object sender, EventArgs e)
		{
			if (m_rc.Contains(Control.MousePosition) == false)
			{
				m_groupTimer.Stop();
				if (m_groupAtPoint != null)
				{
					if (m_groupAtPoint.DrawState != DrawState.Normal)
					{
						m_groupAtPoint.DrawState = DrawState.Normal;
						Invalidate(m_groupAtPoint.Bounds, false);
					}
					m_groupAtPoint = null;
				}
				return;
			}
		}

		/// <summary>
		/// Returns at once while AllowUpdate is false. The content area is the control size minus
		/// DockPadding and the background style's content offsets. One Graphics object is created
		/// for all group measurements and disposed afterwards.
		/// </summary>
		internal void Relayout(bool invalidate)
		{
            if (AllowUpdate == false)
                return;

            UiStyleInfo bkStyle = m_styles.BackgroundStyle.Normal.ResolvedStyle.Info;
            UiStyleInfo groupStyle = m_styles.GroupStyle.Normal.ResolvedStyle.Info;
            UiStyleInfo selectedGroupStyle = m_styles.SelectedGroupStyle.Normal.ResolvedStyle.Info;

            int groupCount = m_groups.Count;
			UiListBarGroup group;

			int xCoordinatePosition = DockPadding.Left + bkStyle.ContentOffsetLeft;
            int yCoordinatePosition = DockPadding.Top + bkStyle.ContentOffsetTop;

			int availableWidth = Width - (DockPadding.Left + DockPadding.Right + (bkStyle.ContentOffsetLeft + bkStyle.ContentOffsetRight));
			int availableHeight = Height - (DockPadding.Top + DockPadding.Bottom + (bkStyle.ContentOffsetTop + bkStyle.ContentOffsetBottom));

			Graphics g = CreateGraphics();
            bool bForceRegionUpdate = false;
			
            // Restores the cached expanded group from the index when it is missing and the index
            // is in range.
            if (m_selectedUiListBarGroup == null)
			{
				if (m_selectedIndex >= 0 && m_selectedIndex < groupCount)
				{
					m_selectedUiListBarGroup = m_groups[m_selectedIndex];
				}
			}

			// Update the layout of all the headers.
			Point pt = Point.Empty;
		
			Size size = Size.Empty;
            int i=0;
			// First pass: each visible header gets the full content width and zero height, and the
			// space it uses plus Spacing.Y is subtracted from availableHeight. Example: a content
			// height of 300 with three 25-pixel headers and no spacing leaves 225.
			if (m_buttonBarOrientation == ButtonBarOrientation.Vertical)
			{
                for (i = 0; i < groupCount; ++i)
                {
					group = m_groups[i];
					if (group.Visible)
					{
						size.Width = availableWidth;
						size.Height = 0;
						
						pt.X = xCoordinatePosition;
						pt.Y = yCoordinatePosition;

						bForceRegionUpdate |= group.UpdateLayout(pt, size, g, false, group.Expanded == true ? selectedGroupStyle : groupStyle);

						yCoordinatePosition += group.Bounds.Height + m_spacing.Y;
						availableHeight -= group.Bounds.Height + m_spacing.Y;
					}
				}
			}
			else
			{
                // Horizontal first pass: headers are laid side by side and their widths plus
                // Spacing.X are subtracted from availableWidth.
                for (i = 0; i < groupCount; ++i)
                {
					group = m_groups[i];
					if (group.Visible)
					{
						size.Width = 0;
						size.Height = Height;
						
						pt.X = xCoordinatePosition;
						pt.Y = yCoordinatePosition;

						bForceRegionUpdate |= group.UpdateLayout(pt, size, g, true, group.Expanded == true ? selectedGroupStyle : groupStyle);

						xCoordinatePosition += group.Bounds.Width + m_spacing.X;
						availableWidth -= group.Bounds.Width + m_spacing.X;
					}
				}
			}
			
            //Lay out the selected group now.

			// this is for the animation
			if (m_buttonBarOrientation == ButtonBarOrientation.Vertical)
			{
				bool animating = false;
				yCoordinatePosition = DockPadding.Top + bkStyle.ContentOffsetTop;

				if (m_animGroup != null)
				{
					// During animation, the collapsing body and two spacings are taken from the
					// leftover first. Example: 225 leftover with a remaining body of 75 and no
					// spacing gives the collapsing group 75 and the new expanded group 150.
					availableHeight -= m_iOrignalHeight;
					availableHeight -= 2 * m_spacing.Y;

                    for (i = 0; i < groupCount; ++i)
					{
                        group = m_groups[i];
						if (group.Visible)
						{
							// The collapsing group is sized to its header plus the remaining body
							// extent, and everything after it counts as past the expanded point.
							if (group == m_animGroup)
							{
								pt.X = xCoordinatePosition;
								pt.Y = yCoordinatePosition;
								size.Width = availableWidth;
								size.Height = m_iOrignalHeight + group.HeaderBounds.Height;

								bForceRegionUpdate |= group.UpdateLayout(pt, size, g, false, group.Expanded == true ? selectedGroupStyle : groupStyle);

								yCoordinatePosition += group.Bounds.Height + m_spacing.Y;
								animating = true;
							}
							else
							{
								if (!animating && group.Expanded == false)
								{
									yCoordinatePosition += group.Bounds.Height + m_spacing.Y;
								}
								else
								{
									animating = true;
									pt.X = xCoordinatePosition;
									pt.Y = yCoordinatePosition;
									size.Width = availableWidth;
									size.Height = availableHeight + group.HeaderBounds.Height;

									bForceRegionUpdate |= group.UpdateLayout(pt, size, g, false, group.Expanded == true ? selectedGroupStyle : groupStyle);

									yCoordinatePosition += group.Bounds.Height + m_spacing.Y;
								}
							}
						}
					}
				}
				else
				{
                    for (i = 0; i < groupCount; ++i)
					{
                        group = m_groups[i];
						if (group.Visible)
						{
							if (!animating && group.Expanded == false)
							{
								yCoordinatePosition += group.Bounds.Height + m_spacing.Y;
							}
							else
							{
								animating = true;
								pt.X = xCoordinatePosition;
								pt.Y = yCoordinatePosition;
								size.Width = availableWidth;
								size.Height = availableHeight + group.HeaderBounds.Height;
								
								bForceRegionUpdate |= group.UpdateLayout(pt, size, g, false, group.Expanded == true ? selectedGroupStyle : groupStyle);

								yCoordinatePosition += group.Bounds.Height + m_spacing.Y;
							}
						}
					}
				}
			}
			else 
			{
				// Horizontal second pass mirrors the vertical one, using widths, X offsets and
				// Spacing.X.
				bool animating = false;
				xCoordinatePosition = DockPadding.Left + bkStyle.ContentOffsetLeft;

				if (m_animGroup != null)
				{
					availableWidth -= m_iOrignalHeight;
					availableWidth -= 2 * m_spacing.X;

                    for (i = 0; i < groupCount; ++i)
					{
                        group = m_groups[i];
						if (group.Visible)
						{
							if (group == m_animGroup)
							{
								pt.X = xCoordinatePosition;
								pt.Y = yCoordinatePosition;
								size.Width = m_iOrignalHeight + group.HeaderBounds.Width;
								size.Height = availableHeight;

								bForceRegionUpdate |= group.UpdateLayout(pt, size, g, true, group.Expanded == true ? selectedGroupStyle : groupStyle);

								xCoordinatePosition += group.Bounds.Width +	m_spacing.X;
								animating = true;
							}
							else
							{
								if (!animating && group.Expanded == false)
								{
									xCoordinatePosition += group.Bounds.Width + m_spacing.X;
								}
								else
								{
									animating = true;
									pt.X = xCoordinatePosition;
									pt.Y = yCoordinatePosition;
									size.Width = availableWidth + group.HeaderBounds.Width;
									size.Height = availableHeight;

									bForceRegionUpdate |= group.UpdateLayout(pt, size, g, true, group.Expanded == true ? selectedGroupStyle : groupStyle);

									xCoordinatePosition += group.Bounds.Width + m_spacing.X;
								}
							}
						}
					}
				}
				else
				{
                    for (i = 0; i < groupCount; ++i)
					{
                        group = m_groups[i];
						if (group.Visible)
						{
							if (!animating && group.Expanded == false)
							{
								xCoordinatePosition += group.Bounds.Width + m_spacing.X;
							}
							else
							{
								animating = true;
								pt.X = xCoordinatePosition;
								pt.Y = yCoordinatePosition;
								size.Width = availableWidth + group.HeaderBounds.Width;
								size.Height = availableHeight;
								
								bForceRegionUpdate |= group.UpdateLayout(pt, size, g, true, group.Expanded == true ? selectedGroupStyle : groupStyle);

								xCoordinatePosition += group.Bounds.Width + m_spacing.X;
							}
						}
					}
				}
			}		
			g.Dispose();
            
			// The clip region is a plain client rectangle when the resolved flat style is
			// WindowsXP and a rounded region from the background style otherwise. The temporary
			// style from SelectStyle is disposed once the region is built.
			if (invalidate)
			{
				UiStyle backStyle = TabPainter.SelectStyle(m_styles.BackgroundStyle, DrawState.Normal);
				if (LicenseChecker.ResolveFlatStyle(StyleManager, FlatStyle, m_xp) == UiFlatStyle.WindowsXP)
				{
					Region = new Region(ClientRectangle);
				}
				else
				{
					Region = Drawing.CreateRoundedRegion(ClientRectangle, backStyle);
				}
                backStyle.Dispose();

				Invalidate();
			}
		}
		#endregion Methods

		#region Events

		#region SelectedIndexChanged Event
		/// <summary>
		/// Declared with new, so this event hides any same-named event of the base class;
		/// OnSelectedIndexChanged raises it.
		/// </summary>
		[Description("Occurs when the SelectedIndex of the UiListBar has changed.")]
		public new event EventHandler SelectedIndexChanged;
		#endregion SelectedIndexChanged Event

		#region LabelEdit Events

		/// <summary>
		/// Raised before the edit box appears; a handler that sets CancelEdit stops the edit.
		/// </summary>
		[Description("Occurs before the UiGroup text is edited.")]
		public event UiListBarEditEventHandler LabelEditing;

		/// <summary>
		/// Raised when the edit ends. Setting CancelEdit discards the text, and otherwise the
		/// event's Label becomes the group's text.
		/// </summary>
		[Description("Occurs after the UiGroup text is edited.")]
		public event UiListBarEditEventHandler LabelEdited;

		#endregion LabelEdit Events

		#endregion Events

		#region Overriden Tick Functions

		#region OnLabelHover

		/// <summary>
		/// With ExpandOnHover, the drag's screen point is converted to client coordinates. The same
		/// group with a running timer is left alone, while a new group restarts the one-second
		/// timer with its bounds in screen coordinates. Leaving every group does not stop the
		/// timer; the tick checks the position.
		/// </summary>
		[Description("Raises the DragOver event.")]
		protected override void OnDragOver(DragEventArgs e)
		{
			base.OnDragOver(e);
			if (ExpandOnHover)
			{
				UiListBarGroup group = null;
				Point point = Point.Empty;
				point.X = e.X;
				point.Y = e.Y;

				this.HitTest(this.PointToClient(point), ref group);

				if (group != null)
				{
					if (m_hoverTimer.Enabled && group == m_hoverGroup)
					{
						return;
					}
					m_hoverTimer.Stop();
					m_checkBounds = this.RectangleToScreen(group.Bounds);
					m_hoverGroup = group;
					m_hoverTimer.Start();
				}
			}
		}
		#endregion OnLabelHover

		/// <summary>
		/// Always passes false, so the base never displays form scrollbars for this control.
		/// </summary>
		protected override void AdjustFormScrollbars(bool displayScrollbars)
		{
            base.AdjustFormScrollbars(false);
		}
		#region OnDblClick
		/// <summary>
		/// Uses the current cursor position because EventArgs carries no location; with
		/// AllowLabelEdit, the group under the cursor begins editing.
		/// </summary>
		[Description("Raises the DoubleClick event.")]
		protected override void OnDoubleClick(EventArgs e)
		{
			base.OnDoubleClick(e);
			if (AllowLabelEdit)
			{
				Point pt = PointToClient(Control.MousePosition);
				UiListBarGroup group = null;
				HitTest(pt, ref group);
				if (group != null)
				{
					group.BeginEdit();
				}
			}
		}
		#endregion OnDblClick

		/// <summary>
		/// One-shot: selects the hovered group only if the cursor is still within its recorded
		/// bounds, then clears the hover state either way.
		/// </summary>
		private void OnHoverTimerTick(object sender, EventArgs e)
		{
			m_hoverTimer.Stop();
			if(m_checkBounds.Contains(Control.MousePosition) && m_hoverGroup != null)
			 {
				m_hoverGroup.Selected = true;
			}
			m_checkBounds = Rectangle.Empty;
			m_hoverGroup = null;
		}
		#endregion Overriden Tick Functions

		#region Overriden Event Functions
		[Description("Raises the SelectedIndexChanged event.")]
		protected virtual void OnSelectedIndexChanged(EventArgs e)
		{
			// Raises the event only when at least one handler is attached.
			if (SelectedIndexChanged != null)
			{
				SelectedIndexChanged(this, e);
			}
		}

		
		/// <summary>
		/// Records the edit group before raising LabelEditing. If not cancelled, a borderless text
		/// box is placed over the group's text bounds, 20 pixels wider, with its text selected.
		/// Enter, Escape, Leave or LostFocus end the edit, and the message filter commits it on any
		/// left-button press.
		/// </summary>
		internal void BeginLabelEdit(UiListBarGroup group)
		{
			if (group == null)
			{
				return;
			}
			m_editGroup = group;
			UiListBarEditEventArgs e = new UiListBarEditEventArgs(group, group.Text);
			OnLabelEditing(e);
			if (e.CancelEdit)
			{
				return;
			}
			m_textBox = new TextBox();
			m_textBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
			m_textBox.KeyDown += new KeyEventHandler(EndGroupLabelEdit);
			m_textBox.Leave += new EventHandler(EndGroupLabelEdit);
			m_textBox.LostFocus += new EventHandler(EndGroupLabelEdit);
			m_textBox.Parent = this;
			m_textBox.SetBounds(group.TextBounds.X, group.TextBounds.Y, group.TextBounds.Width + 20, group.TextBounds.Height);
			m_textBox.Text = group.Text;
			m_textBox.Focus();
			m_textBox.SelectAll();
			if (m_preFilter == null)
			{
				m_preFilter = new LabelEditMessageFilter(this);
			}
			Application.AddMessageFilter(m_preFilter);
		}

		/// <summary>
		/// Ends whatever edit is active, using the group recorded by BeginLabelEdit.
		/// </summary>
		internal void EndActiveLabelEdit(bool cancel)
		{
			EndLabelEdit(m_editGroup, cancel);
		}

		/// <summary>
		/// Raises LabelEdited with the box text and commits e.Label unless the caller or a handler
		/// cancels. It then unhooks the box's handlers, disposes it and removes the message filter.
		/// </summary>
		internal void EndLabelEdit(UiListBarGroup group, bool cancel)
		{
			if (group == null)
			{
				return;
			}
			UiListBarEditEventArgs e = new UiListBarEditEventArgs(group, m_textBox.Text);
			OnLabelEdited(e);
			if (e.CancelEdit)
			{
				cancel = true;
			}
			if (!(cancel))
			{
				group.Text = e.Label;
			}
			m_textBox.KeyDown -= new KeyEventHandler(EndGroupLabelEdit);
			m_textBox.Leave -= new EventHandler(EndGroupLabelEdit);
			m_textBox.LostFocus -= new EventHandler(EndGroupLabelEdit);
			m_textBox.Dispose();
			m_textBox = null;
			Application.RemoveMessageFilter(m_preFilter);
		}

		[Description("Raises the LabelEdited event.")]
		protected virtual void OnLabelEdited(UiListBarEditEventArgs e)
		{
			if (LabelEdited != null)
			{
				LabelEdited(this, e);
			}
		}

		[Description("Raises the LabelEditing event.")]
		protected virtual void OnLabelEditing(UiListBarEditEventArgs e)
		{
			if (LabelEditing != null)
			{
				LabelEditing(this, e);
			}
		}

		/// <summary>
		/// Leave and LostFocus both commit the edit.
		/// </summary>
		private void EndGroupLabelEdit(object sender, EventArgs e)
		{
			EndLabelEdit(m_editGroup, false);
		}

		/// <summary>
		/// Escape cancels and Return commits, each marked handled; other keys reach the text box as
		/// usual.
		/// </summary>
		private void EndGroupLabelEdit(object sender, KeyEventArgs e)
		{
			switch (e.KeyCode)
			{
				case Keys.Escape:
					e.Handled = true;
					EndLabelEdit(m_editGroup, true);
					return;
				case Keys.Return:
					e.Handled = true;
					EndLabelEdit(m_editGroup, false);
					return;
			}
		}
		#endregion Overriden Event Functions

		#region Internal classes
		/// <summary>
		/// Application-wide message filter active during label editing. Any left-button press in
		/// the application, including one inside the edit box, commits the active edit. Returning
		/// false still delivers the click to its target.
		/// </summary>
		private class LabelEditMessageFilter : IMessageFilter
		{
			private UiListBar m_theParent;

			public LabelEditMessageFilter(UiListBar listBar)
			{
				m_theParent = listBar;
			}

			public bool PreFilterMessage(ref Message m)
			{
				if( m.Msg == WM_LBUTTONDOWN )
				{
					m_theParent.EndActiveLabelEdit(false);
				}
				return false;
			}			
		}	
		#endregion Internal classes
	}
}
