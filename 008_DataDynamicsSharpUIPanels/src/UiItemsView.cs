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
	/// <summary>
	/// Container of UiItems.
	/// </summary>
	[DefaultProperty("Items")]
	[DefaultEvent("ItemClick")]
	[ToolboxBitmap(typeof(Panels.UiItemsView),"Res.UiItemsView.ico")]
	[Description("Container of UiItems.")]
	[Designer(typeof(UiItemsViewDesigner), typeof(IDesigner))]
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	public sealed class UiItemsView : UserControl, ISupportInitialize, IStyleDesigner, IuiStyleManagerClient, IPanelControl
	{
		#region Events

		/// <summary>
		/// Event handler fired before the a UiItem's text is edited.
		/// </summary>
		[Description("Occurs before the UiItem text is edited.")]
		public event UiItemEditEventHandler LabelEditing;

		/// <summary>
		/// Event handler fired after the a UiItem's text is edited.
		/// </summary>
		[Description("Occurs after the UiItem text is edited.")]
		public event UiItemEditEventHandler LabelEdited;

		/// <summary>
		/// Event handler fired when a UiItem is clicked.
		/// </summary>
		[Description("Occurs when a UiItem is clicked within this UiItemsView.")]
		public event UiItemEventHandler ItemClick;

		#endregion //Events


		#region Members

		bool				fAllowEdit			= false;		// Can the label text of the contained UiItems be edited?
		bool				fShowToolTips		= false;
		bool				fSunkenImageText	= false;
		bool				fWrapText			= false;

		UiStyleManager		fStyleManager		= null;

		ItemHighlightStyle	fItemHighlight		= ItemHighlightStyle.Full;
		DisplayStyle		fDisplayStyle		= DisplayStyle.TextAndImage;
		LayoutType			fLayoutFlow			= LayoutType.List;
		AlignType			fAlignStyle			= AlignType.Near;
		SelectionType		fSelectMode			= SelectionType.None;

		ScrollbarStyle		fScrollbarStyle		= ScrollbarStyle.ScrollButtons;

		bool				fLargeIcons			= false;

		UiItemsViewStyle	fStyle				= null;

		ImageList			fLargeImageList		= null;
		ImageList			fSmallImageList		= null;

		Point				fSpacing			= Point.Empty;
		int					fOffsetImageText	= 3;

		UiItemCollection	fItems				= null;

		DragOption			fDragDropOptions	= DragOption.None;
		VisualDragOption	fDragDropTarget		= VisualDragOption.LineDragTarget;

		ImagePosition		fImagePosition		= ImagePosition.Near;
		
		UiFlatStyle			fFlatStyle			= UiFlatStyle.System;

		#region Draggin/Dropping Variables

		bool				fDragging			= false;
		Rectangle			fDrawDropTarget		= Rectangle.Empty;

		#endregion //Draggin/Dropping Variables

		UiGroup				fParentGroup		= null;

		private ToolTip		fTooltip		= null;

		private ScrollBar	fScrollbar		= null;

		private int			fCurrentOffset = 0;

		private IPanelPainter	fStyleControl	= null;

		private TextBox		fEditTextBox	= null;

		private Timer		fMouseTimer		= null;

		private Timer		fArrowTimer		= null;

		private UiItemCollection	fSelectedItems	= null;

		DrawState			fLeftArrowState = DrawState.Disabled;
		DrawState			fRightArrowState = DrawState.Disabled;
		
		Rectangle			fLeftArrow		= Rectangle.Empty;
		Rectangle			fRightArrow		= Rectangle.Empty;

		DrawState			fDrawState		= DrawState.Normal;

		UiItem				fEditItem		= null;

		UiItem				fKeyCurrent		= null;

		Point				fDragStart		= Point.Empty;

		int					fDragTimerCount		= 1;

		UiItem				fCurrentItem		= null;
		UiItem				fCurrentFocusedItem = null;

		bool				fReadyToPaint	= true;

		Rectangle			fMouseTimerRect	= Rectangle.Empty;

		internal bool		syncingFont	= false;

		private bool			bXPThemeSupported = false;

		private bool			fDragDirection	= true;
		private bool			bDragTimerActive= false;
		private bool			bInitAdjust		= false;

		#endregion //Members


		#region Construction

		/// <summary>
		/// Creates a new instance of UiItemsView.
		/// </summary>
		[Description("Creates a new instance of UiItemsView.")]
		public UiItemsView()
		{
			// The license is checked before any state is created, so an unlicensed use fails
			// before doing any work.
			LicenseChecker.ValidateLicense(GetType(),this);
			// Double buffering with all painting in WM_PAINT avoids flicker, because OnPaint fills
			// the whole background itself.
			SetStyle(ControlStyles.DoubleBuffer | ControlStyles.AllPaintingInWmPaint,true);
			InitInstance();
		}

		private void InitInstance()
		{
			bXPThemeSupported = XPThemes.IsXPThemesSupported();

			fItems = new UiItemCollection(this);
			fSelectedItems = new UiItemCollection(this);

			//use this optimization
			ResizeRedraw = true;

			fStyle = new UiItemsViewStyle();
			CreateStyleControls();

			fMouseTimer = new Timer();
			fMouseTimer.Enabled = false;
			fMouseTimer.Interval= 100;
			fMouseTimer.Tick	+= new EventHandler(MouseTimerTick);

			//set this object's font to the U.I. class's font
			Font = base.Font;
		}
		#endregion //Construction

		#region Design Time / Accessibility

		#region CreateAccessibilityInstance
		/// <summary>
		/// Creates the accessibility instance.
		/// </summary>
		/// <returns></returns>
		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new UiItemsViewAccessible(this);
		}
		#endregion //CreateAccessibilityInstance

		#endregion //Design Time / Accessibility


		#region InheritedProps


		#region Property: BackColor

		/// <summary>
		/// Gets or sets the background color for the control.
		/// </summary>
		[Description("Gets or sets the background color for the control.")]
		[Localizable(true)]
		public override Color BackColor
		{
			get
			{
				UiPanelStyle style = fStyle.BackgroundStyle;

				if ( (style != null) && (Color.Empty == style.Normal.BackColor) )
					return base.BackColor;

				return style.Normal.BackColor;
			}
			set
			{
				//set the default control color
				if (Color.Empty == value)
					base.BackColor = SystemColors.Control;
				else
					base.BackColor = value;

				UiPanelStyle style = fStyle.BackgroundStyle;

				//set the control style's color
				if (style.Normal.BackColor != base.BackColor)
				{
					style.Normal.BackColor = base.BackColor;
					Invalidate( true );
				}


				//fire the event
				base.OnBackColorChanged( EventArgs.Empty );
			}
		}

		#endregion //Property: BackColor


		#region Property: Font

		/// <summary>
		/// Gets or sets the font of the text displayed by the control.
		/// </summary>
		[Description("Gets or sets the font of the text displayed by the control.")]
		[Localizable(true)]
		public override Font Font
		{
			get
			{
				// WindowsXP and Standard flat styles always report Control.DefaultFont, whatever font
				// was set.
				UiFlatStyle style = LicenseChecker.ResolveFlatStyle(fStyleManager,fFlatStyle,bXPThemeSupported);
				if ( (UiFlatStyle.WindowsXP == style) || (UiFlatStyle.Standard == style) )
				{
					// When the FlatStyle is WindowsXP or Standard, the
					// Control.DefaultFont is used.
					if(!base.Font.Equals(Control.DefaultFont))
						return Control.DefaultFont;
				}
				return base.Font;
			}
			set
			{
				if(value==null)
				{
					// Setting null recurses with the default font.
					Font=Control.DefaultFont;
				}
				else
				{
					if(base.Font!=value)
					{
						// syncingFont stops re-entry while the item and selected-item style fonts
						// take over the fields that changed from the old font.
						if(!syncingFont)
						{
							syncingFont=true;

							TabPainter.CopyChangedFont(fStyle.ItemStyle.Normal.FontData,value,base.Font);

							TabPainter.CopyChangedFont(fStyle.SelectedItemStyle.Normal.FontData,value,base.Font);

							syncingFont=false;
						}

						//set the font property
						base.Font = value;

						RefreshLayout(true);
					}
				}
			}
		}

		#endregion //Font

		#region Property: ForeColor

		/// <summary>
		/// Gets or sets the foreground color of the control.
		/// </summary>
		/// <remarks>
		/// If the foreground color is set within the item style, that color
		/// overrides the color of the control.
		/// </remarks>
		[Description("Gets or sets the foreground color of the control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Localizable(true)]
		public override Color ForeColor
		{
			get
			{
				UiPanelStyle style = fStyle.ItemStyle;

				if ( (style != null) && (style.Normal.ForeColor != Color.Empty) )
					return style.Normal.ForeColor;

				return base.ForeColor;
			}
			set
			{
				// Setting Empty recurses with the system text color.
				if (Color.Empty == value)
				{
					ForeColor = SystemColors.ControlText;
					return;
				}

				UiPanelStyle style = this.fStyle.ItemStyle;
				UiPanelStyle bkgStyle = this.fStyle.BackgroundStyle;
				UiPanelStyle selectedStyle = this.fStyle.SelectedItemStyle;

				if (style.Normal.ForeColor != value)
				{
					style.Normal.ForeColor = value;
					Invalidate();
				}

				//also set the backgrounds color if it doesn't have one...
				if (bkgStyle.Normal.ForeColor.IsEmpty)
					bkgStyle.Normal.ForeColor = value;

				//also set the selecteds color if it doesn't have one...
				if (selectedStyle.Normal.ForeColor.IsEmpty)
					selectedStyle.Normal.ForeColor = value;


				//set the default foreground property of this control..
				base.ForeColor = value;

				//fire the event
				this.OnForeColorChanged(EventArgs.Empty);
			}
		}

		#endregion //ForeColor

		#region Property: BackgroundImage

		/// <summary>
		/// Gets or sets the background image displayed in the control.
		/// </summary>
		[Description("Gets or sets the background image displayed in the control.")]
		[Localizable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Image BackgroundImage
		{
			get
			{
				UiPanelStyle style = fStyle.BackgroundStyle;

				if (style == null)
					return null;

				return style.Normal.BackOptions.Image;
			}
			set
			{
				UiPanelStyle style = fStyle.BackgroundStyle;

				style.Normal.BackOptions.Image = value;

				//repaint the styles object
				Invalidate();

				//fire the event
				OnBackgroundImageChanged(EventArgs.Empty);
			}
		}

		#endregion //BackgroundImage

		#endregion //InheritedProps


		#region Non-Browsable Props

		#region Control (get)

		/// <summary>
		/// Gets this UiItemsView casted as a Control.  For internal use only.
		/// </summary>
		[Description("Gets this UiItemsView casted as a Control.  For internal use only.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Control Control
		{
			get{return this;}
		}

		#endregion //Control (get)

		#region StyleManager

		/// <summary>
		/// Gets or sets the UiStyleManager associated with this UiItemsView.
		/// </summary>
		[Description("Gets or sets the UiStyleManager associated with this UiItemsView.")]
		[Category("Appearance")]
		[DefaultValue(null)]
		public UiStyleManager StyleManager
		{
			get{return fStyleManager;}
			set
			{
				// Detaching the manager first resets the styles, so values inherited from the old
				// manager do not remain.
				if(fStyleManager!=null && value==null)
				{
					ResetStyles();
				}

				if (fStyleManager != value)
				{
					// Handlers are removed from the old manager before switching, so a disposed or
					// replaced manager no longer drives this view.
					if (fStyleManager != null && fStyleManager.Styles != null)
					{
						//Remove the event handlers from the style manager...
						fStyleManager.Styles.StylesCleared -= new EventHandler(OnStylesCleared);
						fStyleManager.Styles.StyleDisposing -= new UiStyleEventHandler(OnStylesDisposing);
						fStyleManager.StylesLoaded -= new EventHandler( OnStylesLoaded );
						fStyleManager.FlatStyleChanged -=new EventHandler( OnFlatStyleChanged);
						fStyleManager.Disposed -=new EventHandler( OnStyleManagerDisposed);

						UiStyleChangedEventHandler oldHandler = new UiStyleChangedEventHandler(OnStyleChanged);
						fStyleManager.Unsubscribe(fStyle.BackgroundStyle.Normal.Name, oldHandler);
						fStyleManager.Unsubscribe(fStyle.ItemStyle.Normal.Name, oldHandler);
						fStyleManager.Unsubscribe(fStyle.SelectedItemStyle.Normal.Name, oldHandler);
						fStyleManager.Unsubscribe(fStyle.ScrollButtonStyle.Normal.Name, oldHandler);
					}

					fStyleManager = value;

					if (fStyleManager != null)
					{
						fStyleManager.Styles.StylesCleared += new EventHandler(OnStylesCleared);
						fStyleManager.Styles.StyleDisposing += new UiStyleEventHandler(OnStylesDisposing);
						fStyleManager.StylesLoaded += new EventHandler( OnStylesLoaded );
						fStyleManager.FlatStyleChanged +=new EventHandler( OnFlatStyleChanged);
						fStyleManager.Disposed +=new EventHandler( OnStyleManagerDisposed);

						//set up the event handlers for all user styles
						UiStyleChangedEventHandler handler = new UiStyleChangedEventHandler(OnStyleChanged);
						// Each of the four style slots is subscribed by name, so a change to a
						// matching manager style lays out this view again.
						fStyleManager.Subscribe(fStyle.BackgroundStyle.Normal.Name,handler);
						fStyleManager.Subscribe(fStyle.ItemStyle.Normal.Name,handler);
						fStyleManager.Subscribe(fStyle.SelectedItemStyle.Normal.Name,handler);
						fStyleManager.Subscribe(fStyle.ScrollButtonStyle.Normal.Name,handler);

						ApplyStyles();
					}
					else
					{
						//update the control's range
						OnLayout( new LayoutEventArgs( this, "Styles" ) );

						//update the control
						this.Invalidate();

						CreateStyleControls();
						RefreshLayout(true);
					}
				}
			}
		}

		/// <summary>
		/// Detaches itself when the manager is disposed, which also resets the styles.
		/// </summary>
		private void OnStyleManagerDisposed(object sender, EventArgs e)
		{
			StyleManager = null;
		}

		#endregion //StyleManager

		#endregion //Non-Browsable


		void OnStylesCreated(object sender, EventArgs e)
		{
			fStyle.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(OnStyleChanged);
			fStyle.SelectedItemStyle.Normal.Changed += new UiStyleChangedEventHandler(OnStyleChanged);
			fStyle.ItemStyle.Normal.Changed += new UiStyleChangedEventHandler(OnStyleChanged);
			fStyle.ScrollButtonStyle.Normal.Changed += new UiStyleChangedEventHandler(OnStyleChanged);
		}

		void OnStyleChanged(object sender, UiStyleChangedEventArgs e)
		{
			RefreshLayout(true);
		}

		#region Style Manager Interaction

		//called by the UiStyleManager to clear the user styles
		void OnStylesCleared(object sender, EventArgs e)
		{
			// bInitAdjust is held while styles detach, so ApplyStyles triggered by those changes
			// returns early.
			bInitAdjust=true;

			IStyleDesigner designer = this;

			UiPanelStylesBase styles = designer.PanelStyles;

			for(int i=0;i<styles.Count;i++)
			{
				foreach (UiStyle style in (IEnumerable)styles[i])
				{
					if(null!=style)
					{
						styles[i].DetachStyle(style);
					}
				}
			}
			bInitAdjust=false;
		}

		//called by the UiStyleManager to replace a style from the user styles
		void OnStylesDisposing(object sender, UiStyleEventArgs e)
		{
			bInitAdjust=true;
			//need to find styles with a base of style and release that base
			IStyleDesigner designer = this;
			UiPanelStylesBase panelStyles= designer.PanelStyles;

			for(int i = 0; i < panelStyles.Count; i++)
			{
				foreach (UiStyle style in (IEnumerable)panelStyles[i])
				{ 
					// Only the first style whose base is being disposed is released before
					// returning.
					if( (null != style) && (style.BaseStyle == e.Style) )
					{
						//if the style is getting disposed, so is the base style
						style.BaseStyle=null;
						bInitAdjust=false;
						return;
					}
				}
			}
			
			bInitAdjust=false;
		}

		/// <summary>
		/// Event handler fires when loading of Styles is complete.
		/// </summary>
		private void OnStylesLoaded( object sender, EventArgs e )
		{
			ApplyStyles();
		}
		
		#endregion //Style Manager Interaction


		#region Flat Sytle Stuff

		private void OnFlatStyleChanged(object sender ,EventArgs e)
		{
			// A control with an explicit FlatStyle ignores the manager's flat style; only Disable
			// follows it.
			if(fFlatStyle==UiFlatStyle.System)
			{
				CreateStyleControls();
				RefreshLayout(true);
			}
		}

		/// <summary>
		/// bInitAdjust guards against re-entry: handing the styles to the manager can raise style
		/// events that call back into ApplyStyles.
		/// </summary>
		internal void ApplyStyles()
		{
			if(bInitAdjust)
				return;

			bInitAdjust=true;

			IStyleDesigner styleDesigner=this;
			UiPanelStylesBase panelStyles=styleDesigner.PanelStyles;

			if(panelStyles!=null)
			{
				panelStyles.StyleManager=StyleManager;
			}

			bInitAdjust=false;

			//update the control's range
			OnLayout( new LayoutEventArgs( this, "Styles" ) );

			//update the control
			this.Invalidate();

			CreateStyleControls();
			RefreshLayout(true);
		}

		/// <summary>
		/// Picks the painter for the resolved flat style. Disable defers to the style manager and
		/// XP theme support. No painter is made before EndInit.
		/// </summary>
		void CreateStyleControls()
		{
			// create the UiItemsView painting accessor object..
			if(!fReadyToPaint)
			{
				fStyleControl=null;

				// nothing to do...
				return;
			}

			// selecting control type..
			bool bApplyHighlight=false;

			UiFlatStyle style = fFlatStyle;

			if(style==UiFlatStyle.System)
				style = LicenseChecker.ResolveFlatStyle(fStyleManager,fFlatStyle,bXPThemeSupported);

			switch(style)
			{
			case UiFlatStyle.Custom:
				fStyleControl = new PlainItemsPanel( this );
				break;

			// Without XP themes, WindowsXP falls back to the Modern painter, which, like Standard,
			// forces ItemHighlight to None.
			case UiFlatStyle.WindowsXP:
				if(bXPThemeSupported)
					fStyleControl = new ExplorerBarItemsPanel(this);
				else
				{
					fStyleControl = new ModernItemsPanel(this);
					bApplyHighlight=true;
				}

				break;
			case UiFlatStyle.Flat:
				fStyleControl = new HighlightItemsPanel( this );
				break;

			case UiFlatStyle.Popup:
				fStyleControl = new ClassicItemsPanel( this );
				break;

			case UiFlatStyle.Standard:
				fStyleControl = new ModernItemsPanel( this );
				bApplyHighlight=true;
				break;
			
			case UiFlatStyle.Office2003:
				fStyleControl = new BorderedItemsPanel(this);
				break;
			}

			// forcing back color..
			if(BackColor.IsEmpty)
			{
				BackColor=Control.DefaultBackColor;
				fStyle.BackgroundStyle.Normal.BackColor=Color.Empty;
			}

			// The Modern painter draws no item highlight; the other painters restore Full when the
			// highlight was left at None.
			if(bApplyHighlight)
			{
				ItemHighlight=ItemHighlightStyle.None;
			}
			else if(fItemHighlight==ItemHighlightStyle.None)
			{
				ItemHighlight=ItemHighlightStyle.Full;
			}
		}
		#endregion //Flat Style Stuff


		#region FlatStyle

		/// <summary>
		/// Gets whether the flat style has been changed from its default.
		/// </summary>
		protected bool IsFlatStyleOverridden()
		{
			return !(fFlatStyle==UiFlatStyle.System);
		}

		/// <summary>
		/// Resets the flat style to its default.
		/// </summary>
		protected void ResetFlatStyle()
		{
			fFlatStyle=UiFlatStyle.System;
			CreateStyleControls();
			RefreshLayout(true);
		}

		/// <summary>
		/// Gets or sets how the control paints itself and it's Items.
		/// </summary>
		[Description("Gets or sets how the control paints itself and it's Items.")]
		[Localizable(true)]
		[Category("Appearance")]
		public UiFlatStyle FlatStyle
		{
			get{return fFlatStyle;}
			set
			{
				fFlatStyle=value;
				CreateStyleControls();
				this.Invalidate();
			}
		}

		#endregion //FlatStyle

		#region SunkenImageText

		/// <summary>
		/// Gets or sets if the Item text and image shift down and right when pressed.
		/// </summary>
		[Description("Gets or sets if the Item text and image shift down and right when pressed")]
		[Localizable(true)]
		[DefaultValue(false)]
		public bool SunkenImageText
		{
			get{return fSunkenImageText;}
			set
			{
				fSunkenImageText=value;
				RefreshLayout(true);
			}
		}
		#endregion //SunkenImageText

		#region AllowLabelEdit

		/// <summary>
		/// Gets or sets whether the UiItems contained can have there label (Text) edited by the user.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(false)]
		[Description("Gets or sets whether the UiItems contained can have there label (Text) edited by the user.")]
		public bool AllowLabelEdit
		{
			get{return fAllowEdit;}
			set{fAllowEdit=value;}
		}
		#endregion //AllowLabelEdit

		#region ShowToolTips

		/// <summary>
		/// Gets or sets whether the Tooltips of the Items are displayed.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(false)]
		[Description("Gets or sets whether the Tooltips of the Items are displayed.")]
		public bool ShowToolTips
		{
			get{return fShowToolTips;}
			set
			{
				fShowToolTips = value;

				if (fShowToolTips)
				{
					if (fTooltip == null)
					{
						fTooltip = new ToolTip();
					}

					// The tooltip starts inactive; OnMouseMove activates it over items that have
					// tooltip text. ShowAlways lets it appear even when the form is not active.
					fTooltip.Active = false;
					fTooltip.ShowAlways = true;
				}
				else
				{
					if (fTooltip != null)
					{
						fTooltip.Dispose();
						fTooltip = null;
					}
				}
			}
		}
		#endregion //ShowToolTips

		#region Styles

		/// <summary>
		/// Gets or sets the style object associated with the Items View.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets the style object associated with the Items View.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
		public UiItemsViewStyle Styles
		{
			get
			{
				return fStyle;
			}
			set
			{
				if (value == null || fStyle == value)
					return;

				fStyle = value;

				//tell the new panel items whom to report to..
				OnStylesCreated(this, EventArgs.Empty);

				//Subscribe to the style changed event of the UiPanelStyle
				fStyle.StylesCreated += new EventHandler(OnStylesCreated);
				// StyleChanged also rewires the four Changed handlers, so replaced style objects
				// keep reporting to this view.
				fStyle.StyleChanged += new EventHandler(OnStylesCreated);
				ApplyStyles();
			}
		}
		#endregion //Styles


		#region Appearance

		#region LargeIcons

		/// <summary>
		/// Gets or sets if the Items are painted with large images or not.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(false)]
		[Description("Gets or sets if the Items are painted with large images or not.")]
		public bool LargeIcons
		{
			get{return fLargeIcons;}
			set
			{
				fLargeIcons=value;
				RefreshLayout(true);
			}
		}
		#endregion //LargeIcons

		#region WrapText

		/// <summary>
		/// Gets or sets if the text is wrapped when there is not
		/// enough room to display the entire text.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(false)]
		[Description("Gets or sets if the text is wrapped when there is not enough room to display the entire text.")]
		public bool WrapText
		{
			get{return fWrapText;}
			set
			{
				fWrapText=value;
				RefreshLayout(true);
			}
		}
		#endregion //WrapText


		#region Items
		///<summary>
		///Gets the Collection of UiItems associated with this UiItemsView.
		///</summary>
		[Description("Gets the Collection of UiItems associated with this UiItemsView.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UiItemCollection Items
		{
			get
			{
				return fItems;
			}
		}

		#endregion //Items

		#region LargeImageList
		///<summary>
		///Gets or sets the image list for the large images.
		///</summary>
		[DefaultValue(null)]
		[Description("Gets or sets the image list for the large images.")]
		public ImageList LargeImageList
		{
			get{return fLargeImageList;}
			set
			{
				fLargeImageList = value;
			}
		}


		#endregion //LargeImageList
		
		#region SmallImageList

		/// <summary>
		/// Gets or sets the imagelist for the small images.
		/// </summary>
		[DefaultValue(null)]
		[Description("Gets or sets the imagelist for the small images.")]
		public ImageList SmallImageList
		{
			get{return fSmallImageList;}
			set
			{
				fSmallImageList = value;
			}
		}

		#endregion //SmallImageList

		#region Spacing

		/// <summary>
		/// Gets or sets the amount of space between each item.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(typeof(Point),"0,0")]
		[Description("Gets or sets the amount of space between each item.")]
		public Point Spacing
		{
			get{return fSpacing;}
			set
			{
				fSpacing = value;
				RefreshLayout(true);
			}
		}
		#endregion //Spacing

		#region ImageTextSpacing

		/// <summary>
		/// Gets or sets the space between the Image and Text if applicable.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(3)]
		[Description("Gets or sets the space between the Image and Text if applicable.")]
		public int ImageTextSpacing
		{
			get{return fOffsetImageText;}
			set
			{
				fOffsetImageText = value;
				RefreshLayout(true);
			}
		}
		#endregion //ImageTextSpacing

		#region DragDropOptions

		/// <summary>
		/// Gets or sets how (or if) DragDrop is handled.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(DragOption.None)]
		[Description("Gets or sets how (or if) DragDrop is handled.")]
		public DragOption DragDropOptions
		{
			get{return fDragDropOptions;}
			set
			{
				fDragDropOptions = value;

				// Enabling any drag option turns on AllowDrop. Setting None leaves AllowDrop
				// unchanged.
				if (DragOption.None != fDragDropOptions)
					AllowDrop = true;
			}
		}
		#endregion //DragDropOptions

		#region DragDropTarget

		/// <summary>
		/// Gets or sets how the DragDrop target is represented.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(VisualDragOption.LineDragTarget)]
		[Description("Gets or sets how the DragDrop target is represented.")]
		public VisualDragOption DragDropTarget
		{
			get{return fDragDropTarget;}
			set{fDragDropTarget = value;}
		}
		#endregion //DragDropTarget

		#region ImagePosition

		/// <summary>
		/// Gets or sets where the image is located relative to the text.
		/// </summary>
		[Description("Gets or sets where the image is located relative to the text.")]
		[DefaultValue(ImagePosition.Near)]
		[Localizable(true)]
		public ImagePosition ImagePosition
		{
			get{return fImagePosition;}
			set
			{
				fImagePosition = value;
				RefreshLayout(true);
			}
		}

		#endregion //ImagePosition


		#region ItemAtPosition

		/// <summary>
		/// Locates the UiItem at the given point.
		/// </summary>
		[Description("Locates the UiItem at the given point.")]
		public UiItem ItemAtPoint(Point point)
		{
			UiItem uiReturn = null;
			HitTest(point, ref uiReturn);
			return uiReturn;
		}

		#endregion //ItemAtPosition

		#region ItemDisplay

		/// <summary>
		/// Gets or sets how the Items are painted.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets how the Items are painted.")]
		[DefaultValue(DisplayStyle.TextAndImage)]
		public DisplayStyle ItemDisplay
		{
			get{return fDisplayStyle;}
			set
			{
				fDisplayStyle=value;
				RefreshLayout(true);
			}
		}
		#endregion //ItemDisplay

		#region ItemHighlight

		/// <summary>
		/// Gets or sets how the Items are painted when they are selected.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets how the Items are painted when they are selected.")]
		[DefaultValue(ItemHighlightStyle.Full)]
		public ItemHighlightStyle ItemHighlight
		{
			get{return fItemHighlight;}
			set
			{
				fItemHighlight=value;
				RefreshLayout(true);
			}
		}
		#endregion //ItemHighlight

		#region LayoutFlow

		/// <summary>
		/// Gets or sets how the Items layout.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets how the Items layout.")]
		[DefaultValue(LayoutType.List)]
		public LayoutType LayoutFlow
		{
			get{return fLayoutFlow;}
			set
			{
				fLayoutFlow=value;
				RefreshLayout(true);
			}
		}
		#endregion //LayoutFlow

		#region ItemAlignment

		/// <summary>
		/// Gets or sets how the Items are aligned in the UiItemsView.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets how the Items are aligned in the UiItemsView.")]
		public AlignType ItemAlignment
		{
			get{return fAlignStyle;}
			set
			{
				fAlignStyle=value;
				RefreshLayout(true);
			}
		}
		#endregion //ItemAlignment

		#region SelectionType

		/// <summary>
		/// Gets or sets how selection of the items occurs.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets how selection of the items occurs.")]
		[DefaultValue(SelectionType.None)]
		public SelectionType SelectionType
		{
			get{return fSelectMode;}
			set
			{
				fSelectMode=value;
				RefreshLayout(true);
			}
		}
		#endregion //SelectionMode

		#region SelectedItems

		/// <summary>
		/// Gets the currently selected items.
		/// </summary>
		[Description("Gets the currently selected items.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public UiItemCollection SelectedItems
		{
			get
			{
				if (fSelectedItems==null)
					fSelectedItems = new UiItemCollection(this);

				return fSelectedItems;
			}
		}
		#endregion //SelectedItems

		#region SelectedItem

		/// <summary>
		/// Gets or sets the currently selected item.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets the currently selected item.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UiItem SelectedItem
		{
			get
			{
				return fKeyCurrent;
			}
			set
			{
				// you should only be doing this if selection is on...
				if( fSelectMode != SelectionType.None )
				{
					// The old item is reset to Normal before switching. Assignments are ignored
					// while selection is None.
					if(fKeyCurrent != null)
						fKeyCurrent.DrawState = DrawState.Normal;

					fKeyCurrent = value;

					if(fKeyCurrent != null)
					{
						fKeyCurrent.DrawState = DrawState.Normal;
						AccessibilityNotifyClients(AccessibleEvents.Focus,Items.IndexOf(fKeyCurrent));
					}

					Invalidate();
				}
			}
		}
		#endregion //SelectedItem

		#region CurrentItem
		internal UiItem CurrentItem
		{
			get{return fCurrentItem;}
		}
		#endregion //CurrentItem

		#region FocusedItem
		internal UiItem FocusedItem
		{
			get{return fCurrentFocusedItem;}
			set
			{
				fCurrentFocusedItem = value;
				Invalidate();

				if(fCurrentFocusedItem != null)
					AccessibilityNotifyClients(AccessibleEvents.Focus,fItems.IndexOf(fCurrentFocusedItem));
			}
		}
		#endregion //FocusedItem


		#endregion //Appearance

		#region Behaviour

		#region ScrollbarAppearance

		/// <summary>
		/// Gets or sets how the scrolling is handled.
		/// </summary>
		[Description("Gets or sets how the scrolling is handled.")]
		[DefaultValue(ScrollbarStyle.ScrollButtons)]
		[Localizable(true)]
		public ScrollbarStyle ScrollbarAppearance
		{
			get{return fScrollbarStyle;}
			set
			{
				fScrollbarStyle=value;
				RefreshLayout(true);
			}
		}
		#endregion //ScrollbarAppearance

		#endregion //Behaviour


		#region Group Interaction

		#region Group
		internal UiGroup Group
		{
			get{return fParentGroup;}
			set{fParentGroup = value;}
		}
		#endregion //Group

		#region TopScrollArea
		internal Rectangle TopScrollArea
		{
			get{return fLeftArrow;}
			set{fLeftArrow=value;}
		}
		#endregion //TopScrollArea

		#region BottomScrollArea
		internal Rectangle BottomScrollArea
		{
			get{return fRightArrow;}
			set{fRightArrow=value;}
		}
		#endregion //BottomScrollArea

		#endregion //Group Interaction


		#region Layout & Style

		#region OnLayout

		/// <summary>
		/// Raises the <see cref="System.Windows.Forms.Control.Layout"/> event.
		/// </summary>
		/// <param name="e">A <see cref="System.Windows.Forms.LayoutEventArgs"/> containing the event data.</param>
		[Description("Raises the Layout event.")]
		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout (e);
			RefreshLayout(true);
		}

		#endregion //OnLayout

		#region OnSystemColorsChanged

		/// <summary>
		/// Raises the SystemColorsChanged event.
		/// </summary>
		[Description("Raises the SystemColorsChanged event.")]
		protected override void OnSystemColorsChanged(EventArgs e)
		{
			bXPThemeSupported = XPThemes.IsXPThemesSupported();
			CreateStyleControls();
			RefreshLayout(true);
			base.OnSystemColorsChanged(e);
		}
		#endregion //OnSystemColorsChanged

		#region OnRightToLeftChanged

		/// <summary>
		/// Raises the <see cref="Control.RightToLeftChanged"/> event.
		/// </summary>
		/// <remarks>
		/// This is raised when the value of the <see cref="Control.RightToLeft"/> property is changed.
		/// </remarks>
		/// <param name="e">An <see cref="EventArgs"/> containing the event data.</param>
		protected override void OnRightToLeftChanged(EventArgs e)
		{
			base.OnRightToLeftChanged(e);
			RefreshLayout( true );
		}
		#endregion //OnRightToLeftChanged


		#region OnBackColorChanged
		/// <summary>
		///     Used to raise the BackColorChanged event.  This ensures the event
		///     is only raised once when the background color property changes.
		/// </summary>
		/// <remarks>
		///     The base class is overridden to suppress the
		///     backcolor change event since the BackColor
		///     property raises it itself.
		/// </remarks>
		protected override void OnBackColorChanged(EventArgs e)
		{
		}
		#endregion OnBackColorChanged

		#endregion //Layout & Style


		#region ISupportInitialize Implementation

		/// <summary>
		/// See <see cref="System.ComponentModel.ISupportInitialize.BeginInit"/> for more information.
		/// </summary>
		void ISupportInitialize.BeginInit()
		{
			// Painting and layout are suspended while the designer sets properties. EndInit
			// applies the styles, builds the painter and lays out once.
			this.fReadyToPaint = false;
			this.SuspendLayout();
		}

		/// <summary>
		/// See <see cref="System.ComponentModel.ISupportInitialize.EndInit"/> for more information.
		/// </summary>
		void ISupportInitialize.EndInit()
		{
			this.fReadyToPaint = true;
			this.ResumeLayout( true );

			this.ApplyStyles();
			if( fStyleControl == null )
				CreateStyleControls();

			// Runs after ApplyStyles and after the painter exists, because layout needs the
			// resolved styles.
			this.LayoutItems( fCurrentOffset, true );
		}
		#endregion //ISupportInitialize Implementation

		#region RefreshLayout
		internal void RefreshLayout(bool invalidate)
		{
			LayoutItems( fCurrentOffset, invalidate );
		}


		#region LayoutItems
		/// <summary>
		/// Lays out every visible item starting at the scroll offset, then decides between
		/// scrollbar and scroll buttons. Does nothing between BeginInit and EndInit.
		/// </summary>
		internal void LayoutItems( int offset, bool invalidate )
		{
			// skip if we are not ready...
			if(!fReadyToPaint)
				return;

			// resolve the style information for the items
			UiStyleInfo bkgInfo = null;

			// A style manager style may already be disposed. In that case the local style info is
			// used, and item styles fall back to the background info, then selected styles to the
			// item info.
			try
			{
				bkgInfo = Styles.BackgroundStyle.Normal.ResolvedStyle.Info;

			}
			catch(ObjectDisposedException)
			{
				bkgInfo=Styles.BackgroundStyle.Normal.Info;
			}

			UiStyleInfo itemInfo=null;

			try
			{
				itemInfo = Styles.ItemStyle.Normal.ResolvedStyle.Info;

			}
			catch(ObjectDisposedException)
			{
				itemInfo=bkgInfo;
			}

			UiStyleInfo selectedInfo=null;

			try
			{
				selectedInfo = Styles.SelectedItemStyle.Normal.ResolvedStyle.Info;

			}
			catch(ObjectDisposedException)
			{
				selectedInfo=itemInfo;
			}
			
			fCurrentOffset = offset;

			int iLoopCount	= fItems.Count;
			
			UiItem uiLocal	= null;	// the current item to display

			int iCurrentX	= this.DockPadding.Left+bkgInfo.ContentOffsetLeft;
			// The offset is subtracted so that scrolled items get negative Y values and are placed
			// above the client area.
			int iCurrentY	= this.DockPadding.Top - offset + bkgInfo.ContentOffsetTop;

			// The usable width and height are the control size minus dock padding and the style's
			// content margins on both sides.
			int iWidth		= this.Width  - ( this.DockPadding.Left + this.DockPadding.Right + ( bkgInfo.ContentOffsetLeft + bkgInfo.ContentOffsetRight ) );
			int iHeight		= this.Height - ( this.DockPadding.Top + this.DockPadding.Bottom + ( bkgInfo.ContentOffsetTop + bkgInfo.ContentOffsetBottom ) );
			
			// The total height starts with the fixed margins, so it can be compared directly with
			// the control's inner height.
			int iTotalHeight= this.DockPadding.Top + this.DockPadding.Bottom + ( bkgInfo.ContentOffsetTop + bkgInfo.ContentOffsetBottom );

			using( Graphics g = this.CreateGraphics() )
			{
				bool bInvalidateItem = false;

				Point cutInMe=Point.Empty;
				Size  reSizeMe=Size.Empty;

				// dynamicly adjust to the layout flow the user wants...
				switch ( LayoutFlow )
				{
					case LayoutType.Horizontal:
					{
						int iLargestHeight = 0;

						for( int i = 0; i < iLoopCount; i++ )
						{
							uiLocal = fItems[i];

							if ( uiLocal.Visible )
							{
								// see if we need to move to the next line down
								cutInMe.X = iCurrentX;
								cutInMe.Y = iCurrentY;

								reSizeMe.Width=iWidth;
								reSizeMe.Height=iHeight;

								// Each item is first measured at the current cursor. If it
								// overflows the row, it is measured again at the start of the next
								// row, so its bounds match where it is drawn.
								bInvalidateItem |= uiLocal.ComputeLayout( cutInMe, reSizeMe, 
									g, (uiLocal.Selected?(selectedInfo):(itemInfo)) );

								// Wrapping compares against iWidth, which excludes the left
								// margin, while iCurrentX includes it.
								if ( (iCurrentX + uiLocal.Bounds.Width ) > iWidth )
								{
									iCurrentX = this.DockPadding.Left + bkgInfo.ContentOffsetLeft;
									iCurrentY += iLargestHeight;

									iTotalHeight += iLargestHeight;

									iLargestHeight=0;

									// move down a line...
									iCurrentY += Spacing.Y;

									cutInMe.X = iCurrentX;
									cutInMe.Y = iCurrentY;

									reSizeMe.Width=iWidth;
									reSizeMe.Height=iHeight;

									// get the new dimensions
									bInvalidateItem |= uiLocal.ComputeLayout( cutInMe, reSizeMe, 
										g, (uiLocal.Selected?(selectedInfo):(itemInfo)) );
								}

								// check for the largest height of the row
								if( iLargestHeight < uiLocal.Bounds.Height  )
									iLargestHeight = uiLocal.Bounds.Height;

								// move over by the width of the item
								iCurrentX += uiLocal.Bounds.Width + Spacing.X;
							}
						}

						// adjust height by unused portion..
						iTotalHeight += iLargestHeight;
						break;
					}
					case LayoutType.Vertical:
					{
						int iLargestWidth = 0;

						for( int i = 0; i < iLoopCount; i++ )
						{
							uiLocal = fItems[i];

							if ( uiLocal.Visible )
							{
								// check to see if we need to move to the next column over
								cutInMe.X = iCurrentX;
								cutInMe.Y = iCurrentY;

								reSizeMe.Width=iWidth;
								reSizeMe.Height=iHeight;

								bInvalidateItem |= uiLocal.ComputeLayout( cutInMe, reSizeMe,
									g, (uiLocal.Selected?(selectedInfo):(itemInfo)) );

								// Vertical flow starts a new column when the item would pass the
								// bottom. Columns are placed side by side, spaced by the widest
								// item of the previous column.
								if ( (iCurrentY + uiLocal.Bounds.Height ) > iHeight )
								{
									iCurrentY = this.DockPadding.Top + bkgInfo.ContentOffsetTop;
									iCurrentX += iLargestWidth;

									// reset the maximum width...
									iLargestWidth=0;

									iCurrentX += Spacing.X;

									cutInMe.X = iCurrentX;
									cutInMe.Y = iCurrentY;

									reSizeMe.Width=iWidth;
									reSizeMe.Height=iHeight;

									// calc new offsets...
									bInvalidateItem |= uiLocal.ComputeLayout( cutInMe, reSizeMe, 
										g, (uiLocal.Selected?(selectedInfo):(itemInfo)) );
								}

								// track the widest item of the column
								if( iLargestWidth < uiLocal.Bounds.Width )
									iLargestWidth = uiLocal.Bounds.Width;

								// move down a line...
								iCurrentY += uiLocal.Bounds.Height + Spacing.Y;

								// try to determin the height that this view is wanting to be...
								iTotalHeight += uiLocal.Bounds.Height + Spacing.Y;
							}
						}

						break;
					}
					default:
					{
						for( int i = 0; i < iLoopCount; i++ )
						{
							uiLocal = fItems[i];

							if ( uiLocal.Visible )
							{
								cutInMe.X = iCurrentX;
								cutInMe.Y = iCurrentY;

								reSizeMe.Width=iWidth;
								reSizeMe.Height=iHeight;

								// calc new offsets...
								bInvalidateItem |= uiLocal.ComputeLayout( cutInMe, reSizeMe, 
									g, (uiLocal.Selected?(selectedInfo):(itemInfo)) );

								// move down by the size of one item
								iCurrentY += uiLocal.Bounds.Height + Spacing.Y;

								iTotalHeight += uiLocal.Bounds.Height + Spacing.Y;
							}
						}
					
						break;
					}
				}

				// determine if we need Scrollbars...
				if( this.LayoutFlow == LayoutType.List && iTotalHeight > iHeight )
				{
					if( fCurrentOffset > 0 )
						fLeftArrowState = DrawState.Normal;
					else
						fLeftArrowState = DrawState.Disabled;

					// The down direction stays enabled while content remains below the visible
					// part. For example, with a total of 300, offset 100 and height 180, 300 - 100
					// > 180 holds.
					if( ( iTotalHeight - fCurrentOffset ) > iHeight )
						fRightArrowState = DrawState.Normal;
					else
						fRightArrowState = DrawState.Disabled;

					// based on style, setup the scrolling arrows / bars...  etc..
					switch( ScrollbarAppearance )
					{
						case ScrollbarStyle.Scrollbar:
						{
							if( null == fScrollbar )
							{
								fScrollbar = new VScrollBar( );
								// The scrollbar is created once, docked to the side that matches
								// RightToLeft, and reused afterwards.
								fScrollbar.Parent = this;
								fScrollbar.Visible = false;
								if( RightToLeft == RightToLeft.Yes )
									fScrollbar.Dock = DockStyle.Left;
								else
									fScrollbar.Dock = DockStyle.Right;

								fScrollbar.Scroll += new ScrollEventHandler(OnScroll);
								fScrollbar.SmallChange = 5;
							}

							fScrollbar.Visible = true;
							fScrollbar.Minimum = 0;
							// Maximum is the whole content height. A scroll reports its value as
							// the new pixel offset (OnScroll).
							fScrollbar.Maximum = iTotalHeight;

							BottomScrollArea = Rectangle.Empty;
							TopScrollArea = Rectangle.Empty;
							break;
						}
						
						case ScrollbarStyle.ScrollButtons:
						{
							// hide the scroll bar if it's around anywhere...
							if( null != fScrollbar )
								fScrollbar.Visible = false;

							// up / down arrows
							Rectangle rect = Rectangle.Empty;

							int iX=0;

							if( RightToLeft==RightToLeft.Yes )
								iX=DockPadding.Left+bkgInfo.ContentOffsetRight;
							else
								iX=ClientRectangle.Right - ( DockPadding.Right + bkgInfo.ContentOffsetRight + 16 + 5 );


							if( fCurrentOffset > 0 )
							{
								rect.Height = 16;
								rect.Width = 16;
								rect.Y = this.DockPadding.Top+bkgInfo.ContentOffsetTop+5;
								rect.X = iX;
								TopScrollArea = rect;
								fLeftArrowState = DrawState.Normal;
							}
							else
							{
								TopScrollArea = Rectangle.Empty;
							}
							if( ( iTotalHeight - fCurrentOffset ) > iHeight )
							{
								rect.Height = 16;
								rect.Width = 16;
								rect.Y = this.ClientRectangle.Bottom - ( this.DockPadding.Bottom + bkgInfo.ContentOffsetBottom + 16 + 5 );
								rect.X = iX;
								BottomScrollArea = rect;
								fRightArrowState = DrawState.Normal;
							}
							else
							{
								BottomScrollArea = Rectangle.Empty;
							}
							break;
						}
						case ScrollbarStyle.ParentScrollButtons:
						{
							// With ParentScrollButtons the view draws no arrows of its own; the
							// areas are cleared so that hit tests and painting ignore them.
							BottomScrollArea = Rectangle.Empty;
							TopScrollArea = Rectangle.Empty;
							break;
						}
						default:
							break;
					}
				}
				else
				{ 
					// no scrolling
					fCurrentOffset = 0;

					// hide the scroll bar if it's around anywhere...
					if( null != fScrollbar )
						fScrollbar.Visible = false;

					Rectangle emptyRect = Rectangle.Empty;
					this.TopScrollArea=emptyRect;

					this.BottomScrollArea=emptyRect;

					fLeftArrowState = DrawState.Disabled;
					fRightArrowState = DrawState.Disabled;
				}
			}

			// now that the scrollbars are set and the controls are initiailzed we can repaint the form if desired...
			if( invalidate )
			{
				UiStyle bkgStyle = TabPainter.SelectStyle(fStyle.BackgroundStyle,DrawState.Normal);

				UiFlatStyle style=LicenseChecker.ResolveFlatStyle(fStyleManager,fFlatStyle,bXPThemeSupported);

				// WindowsXP flat style uses a plain rectangular region. Other styles clip the control
				// to a rounded region built from the background style.
				if(UiFlatStyle.WindowsXP==style)
				{
					Region = new Region (ClientRectangle);
				}
				else
				{
					Region = DataDynamics.Shared.Drawing.CreateRoundedRegion( ClientRectangle, bkgStyle );
				}

				// SelectStyle returns a style that is disposed here once the region has been
				// built.
				bkgStyle.Dispose();

				this.Invalidate();
			}
		}

		void OnScroll(object sender, ScrollEventArgs e)
		{
			// The scrollbar value is used directly as the pixel offset.
			LayoutItems( e.NewValue, true );
		}
		#endregion //LayoutItems

		#region EnsureItemVisible
		/// <summary>
		/// Makes the item reachable: it expands or selects the hosting group when this view is
		/// hidden, then scrolls so the item's top comes to offset 0 when it lies outside the client
		/// area.
		/// </summary>
		internal void EnsureItemVisible(UiItem item)
		{
			if( item == null )
				return;

			if( !fItems.Contains( item ) )
				return;

			// open the hosting group if this view is hidden
			if( !Visible && Group != null && Group.Parent != null )
			{
				if( Group.Parent is UiTaskBar )
				{
					UiTaskBarGroup taskBarGroup = (UiTaskBarGroup)Group;

					if( !taskBarGroup.Expanded )
						taskBarGroup.Expanded = true;
				}
				else if( Group.Parent is UiListBar && !((UiListBarGroup)Group).Expanded )
				{
					((UiListBarGroup)Group).Selected = true;
				}
			}

			// item.Bounds already includes the current offset, so that offset is added to its Top
			// to get the new offset.
			if( !ClientRectangle.Contains( item.Bounds ) )
				LayoutItems( fCurrentOffset + item.Bounds.Top, true );
		}
		#endregion //EnsureItemVisible

		#region HitTest
		/// <summary>
		/// The scroll arrows are tested before items, so an arrow drawn over an item takes the
		/// click. A point inside the control but on no item returns ButtonSpace.
		/// </summary>
		internal ItemState HitTest( Point point, ref UiItem uiReturn )
		{
			// default no hit...
			uiReturn = null;

			if( this.ClientRectangle.Contains( point ) )
			{
				if( TopScrollArea.Contains( point ) )
					return ItemState.UpButtonSpace;
				if( BottomScrollArea.Contains( point ) )
					return ItemState.DownButtonSpace;

				int val = fItems.Count;

				UiItem item;

				for( int i = 0; i < val; i++ )
				{
					item = fItems[i];

					if( item.Visible )
					{
						if( item.Bounds.Contains(point) )
						{
							uiReturn = item;
							return ItemState.ItemSpace;
						}
					}
				}

				return ItemState.ButtonSpace;
			}
			return ItemState.NoWhere;
		}
		#endregion //HitTest

		#region IsItemInSiblingGroup
		/// <summary>
		/// True when the item belongs to another group's view under the same task bar or list bar.
		/// Views without a group count as siblings when they share a parent control.
		/// </summary>
		internal bool IsItemInSiblingGroup(UiItem item)
		{
			// first see if this is part of a UiTaskBar or UiListBar.
			if (Group != null && Group.Parent != null)
			{
				// look for item in our neighbors to see if we can move this..
				if (Group.Parent is UiTaskBar)
				{
					// look at all the groups in the parent
					int localItem = ((UiTaskBar)Group.Parent).Groups.Count;

					UiGroup curGroup;

					for(int i=0;i<localItem;i++)
					{
						curGroup = ((UiTaskBar)Group.Parent).Groups[i];
						
						if( curGroup != this.Group )
						{
							if( ( curGroup.HostedControl != null ) &&
								( curGroup.HostedControl is UiItemsView ) )
							{
								if( ( (UiItemsView) ( curGroup.HostedControl ) ).Items.Contains( item ) )
									return true;
							}
						}
					}
				}
				else if (Group.Parent is UiListBar)
				{
					// look at all the groups in the parent
					int localItem = ((UiListBar)Group.Parent).Groups.Count;
					UiGroup curGroup;

					for(int i=0;i<localItem;i++)
					{
						curGroup = ((UiListBar)Group.Parent).Groups[i];
						
						if( curGroup != this.Group )
						{
							if( ( curGroup.HostedControl != null ) &&
								( curGroup.HostedControl is UiItemsView ) )
							{
								if( ( (UiItemsView) ( curGroup.HostedControl ) ).Items.Contains( item ) )
									return true;
							}
						}
					}
				}
			}
			else if (this.Parent == item.ItemsView.Parent)
			{
				// both views share the same parent
				return true;
			}
			return false;
		}
		#endregion //IsItemInSiblingGroup
		#endregion //RefreshLayout


		#region Event Handling

		#region Drag & Drop

		#region OnDragDrop

		/// <summary>
		/// Raises the <see cref="Control.DragDrop"/> event.
		/// </summary>
		/// <param name="e">A <see cref="DragEventArgs"/> containing the event data.</param>
		[Description("Raises the DragDrop event.")]
		protected override void OnDragDrop(DragEventArgs e)
		{
			this.fDragging = false;

			// it is us...
			if( e.Data.GetDataPresent( typeof(UiItem).FullName ) )
			{
				// need to remove ourselves from our old group and put ourselves in the new one...
				// also, we need to determin which element we want to be in front of...
				// finally, we need to know if this is a move or copy operation
				DragDropEffects dde = ( e.KeyState & 8 ) > 0 ? DragDropEffects.Copy : DragDropEffects.Move;

				UiItem uiItem = ( e.Data.GetData( typeof(UiItem).FullName ) ) as UiItem;

				// An item that belongs to no view gives no source options to check, so the drop is
				// refused.
				if( uiItem.ItemsView == null )
				{
					e.Effect = DragDropEffects.None;
					return;
				}

				// Get the other logical interaction options
				DragOption sourceOption = uiItem.ItemsView.DragDropOptions;

				// Get the scenario that we're dropping on within our current parent objec
				bool isLocalDrag = this.fItems.Contains( uiItem );

				// Get the scenario that we're dropping on within some related item view
				bool isSiblingDrag = ( isLocalDrag || this.IsItemInSiblingGroup( uiItem ) );
				
				// do the drag & drop
				if( ( this.fDragDropOptions == DragOption.None ) || ( sourceOption == DragOption.None ) )
				{
					e.Effect = DragDropEffects.None;
					return;
				}

				// dragging within this view
				if( isLocalDrag )
				{
					e.Effect = dde;
				}
				// see if we're dragging within the same group/parent
				else if( isSiblingDrag && ( this.fDragDropOptions >= DragOption.SameGroupDragging ) && ( sourceOption >= DragOption.SameGroupDragging ) )
				{
					e.Effect = dde;
				}
				// global drag & drop scenario
				else if( this.fDragDropOptions == DragOption.ApplicationDragging && ( sourceOption == DragOption.ApplicationDragging ) )
				{
					e.Effect = dde;
				}
				else
				{
					e.Effect = DragDropEffects.None;
					return;
				}

				// get the location to drop the item...
				int dropIndex = this.fItems.Count;

				Point thePoint = Point.Empty;
				thePoint.X = e.X;
				thePoint.Y = e.Y;

				UiItem uiTemp = null;

				// e.X and e.Y are screen coordinates, so they are converted to client coordinates
				// before the hit test.
				HitTest( this.PointToClient( thePoint ), ref uiTemp );

				if( uiTemp != null )
				{
					dropIndex = this.fItems.IndexOf( uiTemp );
				}

				// BeginInit clears fReadyToPaint so that each collection change skips its layout
				// pass; EndInit then lays out once after the insert or move.
				ISupportInitialize self = this;

				self.BeginInit();
				
				if( dde == DragDropEffects.Copy )
				{
					// A copy inserts a clone, so the source view keeps its own instance.
					fItems.Insert( dropIndex, uiItem.Clone() );
				}
				else if( isLocalDrag == false )
				{
					fItems.Insert( dropIndex, uiItem );
				}
				else
				{
					// moving past the last item is moving to the last index
					if( dropIndex == this.fItems.Count )
						dropIndex--;
					this.fItems.Move( dropIndex, uiItem );
				}

				self.EndInit();
			}


			// sure fire the event
			base.OnDragDrop (e);
		}
		#endregion //OnDragDrop

		#region OnDragOver

		/// <summary>
		/// Raises the <see cref="Control.DragOver"/> event.
		/// </summary>
		/// <param name="e">A <see cref="DragEventArgs"/> containing the event data.</param>
		[Description("Raises the DragOver event.")]
		protected override void OnDragOver(DragEventArgs e)
		{
			base.OnDragOver (e);

			// adjust the logic to draw the shaded area
			if( this.fDragging )
			{
				Rectangle oldDrawTarget = this.fDrawDropTarget;

				// find out what we're hovering over in our client area so we can draw it..
				Point thePoint = Point.Empty;
				thePoint.X = e.X;
				thePoint.Y = e.Y;

				UiItem uiDropped = null;

				HitTest( this.PointToClient( thePoint ), ref uiDropped );

				if ( uiDropped == null )
				{
					// When the pointer is over empty space, the target is shown after the last
					// item, or at the top of the view when the list is empty.
					if( fItems.Count > 0) 
					{
						// this means the implied target is after the last item
						// paint the bottom line of the last item...
						uiDropped = this.fItems[this.fItems.Count -1];
					}
					if ( uiDropped == null )
					{
						//we are still null which means nothing in the list...
						// paint the top of the entire client rect
						fDrawDropTarget = this.ClientRectangle;
						fDrawDropTarget.Height = 10;
					}
					else
					{
						fDrawDropTarget = uiDropped.Bounds;
					}

					if( this.DragDropTarget == VisualDragOption.LineDragTarget )
					{
						// A line target for the append position is drawn as a 1-pixel line near
						// the bottom edge of the last item, or near the bottom of the 10-pixel
						// strip when the list is empty.
						fDrawDropTarget.Y += fDrawDropTarget.Height - 2;
						fDrawDropTarget.Height = 1;
					}
				}
				else
				{
					fDrawDropTarget = uiDropped.Bounds;

					if( this.DragDropTarget == VisualDragOption.LineDragTarget )
					{
						// Over an item, the line sits on that item's top edge, which is where the
						// dropped item is inserted (in front of it).
						this.fDrawDropTarget.Height = 1;
					}
				}

				// see if we need to update...
				if( oldDrawTarget.Equals( this.fDrawDropTarget) == false )
				{
					Invalidate();
				}
			}
		}
		#endregion //OnDragOver

		#region OnDragLeave

		/// <summary>
		/// Raises the <see cref="Control.DragLeave"/> event.
		/// </summary>
		/// <param name="e">A <see cref="EventArgs"/> containing the event data.</param>
		[Description("Raises the DragLeave event.")]
		protected override void OnDragLeave(EventArgs e)
		{
			base.OnDragLeave (e);
			if (this.fDragging)
			{
				this.fDragging = false;
				this.Invalidate();
			}
		}
		#endregion //OnDragLeave

		#region OnDragEnter

		/// <summary>
		/// Raises the <see cref="Control.DragEnter"/> event.
		/// </summary>
		/// <param name="e">A <see cref="DragEventArgs"/> containing the event data.</param>
		[Description("Raises the DragEnter event.")]
		protected override void OnDragEnter(DragEventArgs e)
		{
			// we do a couple of enhanced checks in a drag enter to keep the cursor in order
			if( e.Data.GetDataPresent( typeof(UiItem).FullName ) )
			{
				// The effect is decided the same way as in OnDragDrop, so the cursor shown during
				// the drag matches what a drop would do.
				DragDropEffects dde = ( e.KeyState & 8 ) > 0 ? DragDropEffects.Copy : DragDropEffects.Move;

				UiItem uiItem = ( e.Data.GetData( typeof(UiItem).FullName ) ) as UiItem;

				if( uiItem.ItemsView == null )
				{
					e.Effect = DragDropEffects.None;
					fDragging = false;
					base.OnDragEnter( e );
					return;
				}

				// Get the other logical interaction options
				DragOption sourceOption = uiItem.ItemsView.DragDropOptions;

				// Get the scenario that we're dropping on within our current parent objec
				bool isLocalDrag = this.fItems.Contains( uiItem );

				// Get the scenario that we're dropping on within some related item view
				bool isSiblingDrag = ( isLocalDrag || this.IsItemInSiblingGroup( uiItem ) );

				// do the drag & drop
				if( ( this.fDragDropOptions == DragOption.None ) || ( sourceOption == DragOption.None ) )
				{
					e.Effect = DragDropEffects.None;
					base.OnDragEnter( e );
					fDragging = false;
					return;
				}

				// set the drag / drop flags
				if( isLocalDrag )
				{
					e.Effect = dde;
					this.fDragging = true;
					this.fDrawDropTarget = Rectangle.Empty;
					// Each accepted case returns without calling base.OnDragEnter, so user
					// DragEnter handlers run only when the drop is refused or the data is not a
					// UiItem.
					return;
				}
				else if( isSiblingDrag && ( this.fDragDropOptions >= DragOption.SameGroupDragging ) && ( sourceOption >= DragOption.SameGroupDragging ) )
				{
					e.Effect = dde;
					this.fDragging = true;
					this.fDrawDropTarget = Rectangle.Empty;
					return;
				}
				else if( this.fDragDropOptions == DragOption.ApplicationDragging && ( sourceOption == DragOption.ApplicationDragging ) )
				{
					e.Effect = dde;
					this.fDragging = true;
					this.fDrawDropTarget = Rectangle.Empty;
					return;
				}
				else
				{
					this.fDragging = false;
					e.Effect = DragDropEffects.None;
				}
			}

			// sure fire the event
			fDragging = false;

			base.OnDragEnter (e);
		}
		#endregion //OnDragEnter

		#endregion //Drag & Drop

		#region Mouse Interaction

		#region OnMouseMove

		/// <summary>
		/// Raises the <see cref="Control.MouseMove"/> event.
		/// </summary>
		/// <param name="e">A <see cref="MouseEventArgs"/> containing the event data.</param>
		[Description("Raises the MouseMove event.")]
		protected override void OnMouseMove(MouseEventArgs e)
		{
			// find items that need painting...
			UiItem uiHit = null;
			
			Point localPoint=Point.Empty;

			localPoint.X=e.X;
			localPoint.Y=e.Y;

			HitTest( localPoint, ref uiHit );

			// check if we're dragging an element
			if( ( MouseButtons.Left == ( e.Button & MouseButtons.Left ) ) )
			{
				if( ( uiHit != null ) && ( DragOption.None != fDragDropOptions ) )
				{
					// A drag starts only after the pointer moves past the system drag threshold
					// from the point recorded in OnMouseDown, so ordinary clicks do not start one.
					if( ( Math.Abs( fDragStart.X - localPoint.X ) > SystemInformation.DragSize.Width ) ||
						( Math.Abs( fDragStart.Y - localPoint.Y) > SystemInformation.DragSize.Height ) )
					{
						// DoDragDrop blocks until the drop ends; the result tells whether the
						// target took the item as a move.
						DragDropEffects drag = DoDragDrop( new DataObject( typeof(UiItem).FullName, uiHit ), DragDropEffects.Move | DragDropEffects.Copy );

						// do move if copy is not specified...
						if( drag == DragDropEffects.Move )
						{
							// A move within the same view has already been reordered by
							// OnDragDrop. Only an item that another view inserted is removed here.
							if( uiHit.ItemsView != this )
							{
								// take me out of the inital list because someone else took care of my moving...
								Items.Remove(uiHit);
								RefreshLayout(true);
							}
						}
					}
				}
			}

			if( uiHit != null )
			{
				if( uiHit.DrawState != DrawState.Hot )
				{
					uiHit.DrawState = DrawState.Hot;
					Invalidate(uiHit.Bounds, false);
				}

				// only if we support tool tips...
				if (fShowToolTips)
				{
					// An empty tooltip turns the shared ToolTip off rather than showing a blank
					// tip.
					if (uiHit.TooltipText == null || uiHit.TooltipText.Length == 0)
					{
						fTooltip.Active = false;
					}
					else if (fTooltip.Active)
					{
						// Don't reset the tool tip text unless it has changed.
						if (!fTooltip.GetToolTip(this).Equals(uiHit.TooltipText))
						{
							fTooltip.SetToolTip(this,uiHit.TooltipText);
						}
					}
					else
					{
						fTooltip.Active = true;
						fTooltip.SetToolTip(this,uiHit.TooltipText);
					}
				}
			}
			else if (fShowToolTips)
			{
				fTooltip.Active = false;
			}

			// Leaving the previous hot item puts it back to Normal and stops its hover timer.
			if (fCurrentItem != null && uiHit != fCurrentItem)
			{
				if (fMouseTimer.Enabled)
					StopTimer();

				if (fCurrentItem.DrawState != DrawState.Normal)
				{
					fCurrentItem.DrawState = DrawState.Normal;
					Invalidate(fCurrentItem.Bounds, false);
				}
			}

			if ((fCurrentItem != uiHit) && (uiHit != null))
			{
				Rectangle rectToBound = uiHit.Bounds;

				rectToBound.Intersect(ClientRectangle);

				// The hover timer watches the visible part of the item in screen coordinates,
				// because MouseTimerTick compares it with Control.MousePosition.
				StartTimer(RectangleToScreen(rectToBound));
			}

			// Update paints the invalidated item areas right away, before fCurrentItem moves to
			// the new hit.
			Update();
			fCurrentItem = uiHit;
			
			base.OnMouseMove(e);
		}
		#endregion //OnMouseMove

		#region OnMouseUp

		/// <summary>
		/// Raises the MouseUp event.
		/// </summary>
		/// <param name="e">A <see cref="MouseEventArgs"/> containing the event data.</param>
		[Description("Raises the MouseUp event.")]
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);

			// fCurrentItem comes from the last MouseMove, so the click goes to the item under the
			// pointer. Releasing over no item, or over a disabled one, stops any arrow
			// auto-scroll.
			fDrawState = DrawState.Hot;

			if( fCurrentItem != null && fCurrentItem.Enabled)
			{
				if (fCurrentItem.DrawState != DrawState.Hot)
				{
					fCurrentItem.DrawState = DrawState.Hot;
					Invalidate(fCurrentItem.Bounds, false);
				}

				UiItemEventArgs uiAction = new UiItemEventArgs(this.fCurrentItem);

				RaiseItemClick( uiAction );
			}
			else
			{
				// stop the timer...
				StopAutoScroll();
			}
			
		}
		#endregion //OnMouseUp

		#region OnMouseWheel

		/// <summary>
		/// Raises the MouseWheel event.
		/// </summary>
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel(e);

			// A negative wheel delta scrolls the content down. Each notch moves it 10 pixels, and
			// only while the matching arrow is enabled.
			if( e.Delta < 0 )
			{
				if( fRightArrowState != DrawState.Disabled )
				{
					LayoutItems( fCurrentOffset + 10, true );
				}
			}
			else
			{
				if( fLeftArrowState != DrawState.Disabled ) 
				{
					// The offset is clamped at 0, so scrolling up cannot move content below its
					// resting position.
					int theMove = Math.Max(0, fCurrentOffset - 10);
					LayoutItems( theMove, true );
				}
			}
		}
		#endregion //OnMouseWheel


		#region OnMouseDown

		/// <summary>
		/// Raises the MouseDown event.
		/// </summary>
		/// <param name="e">A <see cref="MouseEventArgs"/> containing the event data.</param>
		[Description("Raises the MouseDown event.")]
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);

			// Taking focus here lets the arrow, Enter and F2 keys work after a click.
			this.Focus();

			fDrawState = DrawState.Pressed;

			if( fCurrentItem != null && fCurrentItem.DrawState != DrawState.Pressed && fCurrentItem.Enabled)
			{
				// set the item states
				fCurrentItem.DrawState = DrawState.Pressed;

				switch(SelectionType)
				{

					case SelectionType.Single :

						this.SelectedItem=fCurrentItem;

						// The focused item follows the click only while some item is already
						// focused. Once focus is lost (fCurrentFocusedItem is null), a click does
						// not create a keyboard focus.
						if(null!=fCurrentFocusedItem)
							fCurrentFocusedItem=fCurrentItem;

						break;

					case SelectionType.Multiple :
						{
							bool shiftKey=((Control.ModifierKeys & Keys.Shift)!=0);
							bool ctrlKey=((Control.ModifierKeys & Keys.Control)!=0);


							// Shift-click selects the range from the first selected item (the
							// anchor) to the clicked item, in either direction. Without Ctrl, the
							// old selection is dropped first. For example, anchor 2 and click 5
							// give 2, 3, 4 and 5.
							if(shiftKey && fSelectedItems.Count>0)
							{
								int initialIndex=Items.IndexOf(fSelectedItems[0]);
								int currentIndex=Items.IndexOf(fCurrentItem);

								if(false==ctrlKey)
								{
									fSelectedItems.Clear();
								}

								bool direction=(initialIndex<currentIndex);

								while(initialIndex!=currentIndex)
								{
									fSelectedItems.Add(Items[initialIndex]);

									if(direction)
									{
										initialIndex++;
									}
									else
									{
										initialIndex--;
									}
								}

								fSelectedItems.Add(fCurrentItem);
							}
							else if(ctrlKey)
							{
								if(fSelectedItems.Contains(fCurrentItem))
								{
									fSelectedItems.Remove(fCurrentItem);
								}
								else
								{
									fSelectedItems.Add(fCurrentItem);
								}
							}
							else if(false==ctrlKey)
							{
								fSelectedItems.Clear();
								fSelectedItems.Add(fCurrentItem);
							}

							if(null!=fCurrentFocusedItem)
								fCurrentFocusedItem=fCurrentItem;

							break;
						}
					case SelectionType.None:
							
						if(null!=fCurrentFocusedItem)
							fCurrentFocusedItem=fCurrentItem;

						break;
				}

				AccessibilityNotifyClients(AccessibleEvents.Focus,Items.IndexOf(fCurrentItem));

				RefreshLayout(true);
			}
			else if( ScrollbarAppearance == ScrollbarStyle.ScrollButtons )
			{
				Point hitPoint = Point.Empty;
				hitPoint.X = e.X;
				hitPoint.Y = e.Y;

				UiItem uiHit = null;
				ItemState hitArea = HitTest( hitPoint, ref uiHit );

				if( hitArea == ItemState.DownButtonSpace )
				{
					if( fRightArrowState != DrawState.Hot )
						fRightArrowState = DrawState.Hot;

					StartAutoScroll( true );
				}
				else if( hitArea == ItemState.UpButtonSpace )
				{
					if( fLeftArrowState != DrawState.Hot )
						fLeftArrowState = DrawState.Hot;

					StartAutoScroll( false );
				}
			}
			
			// Recorded on every press as the reference point for the drag threshold in
			// OnMouseMove.
			fDragStart.X = e.X;
			fDragStart.Y = e.Y;
		}
		#endregion //OnMouseDown

		#endregion //Mouse Interaction

		#endregion


		#region Miscellaneous

		/// <summary>
		/// Always passes false, so the form's scrollbars are never shown for this control. It
		/// scrolls with its own buttons or VScrollBar.
		/// </summary>
		protected override void AdjustFormScrollbars(bool displayScrollbars)
		{
			// Do not allow the control to use the Parent's Form scrollbar functionality
			base.AdjustFormScrollbars(false);
		}

		#region Dispose

		protected override void Dispose(bool disposing)
		{
			// clean out the style manager object..
			if(null!=StyleManager)
			{
				StyleManager=null;
			}
			
			base.Dispose (disposing);
		}
		#endregion //Dispose


		#region OnPaint

		/// <summary>
		/// Raises the <see cref="Control.Paint"/> event.
		/// </summary>
		/// <param name="e">A <see cref="PaintEventArgs"/> containing the event data.</param>
		[Description("Raises the Paint event.")]
		protected override void OnPaint(PaintEventArgs e)
		{
			// Check if the painter is set
			if (fStyleControl != null)
			{
				// paint background
				fStyleControl.DrawBackground( e.Graphics, this.ClientRectangle,
					"ItemsView",
					Styles.BackgroundStyle, fDrawState );


				// paint all of the items...
				int objCount = fItems.Count;
				UiItem item =null;

				for( int i = 0; i < objCount; i++ )
				{
					item = fItems[i];

					if( item.Visible )
					{
						// Only items fully inside the client area are painted. Partly scrolled-out
						// items are hidden rather than clipped.
						if( this.ClientRectangle.Contains(item.Bounds) )
						{
							if( item.Selected )
								fStyleControl.DrawItems( e.Graphics, item.Bounds, item, Styles.SelectedItemStyle, item.DrawState );
							else
								fStyleControl.DrawItems( e.Graphics, item.Bounds, item, Styles.ItemStyle, item.DrawState );
						}
					}
				}

				if( fDragging && !fDrawDropTarget.IsEmpty )
				{
					e.Graphics.DrawRectangle( new Pen( Color.Black, 2 ), fDrawDropTarget );
				}


				//Item scrolling
				if( this.ScrollbarAppearance == ScrollbarStyle.ScrollButtons )
				{
					if( !TopScrollArea.IsEmpty )
					{
						// paint the top arrows
						fStyleControl.DrawUpScrollButton( e.Graphics, this.TopScrollArea, Styles.ScrollButtonStyle, fLeftArrowState );
					}

					if( !BottomScrollArea.IsEmpty )
					{
						// paint the bottom arrows
						fStyleControl.DrawDownScrollButton( e.Graphics, this.BottomScrollArea, Styles.ScrollButtonStyle, fRightArrowState );
					}
				}
			}
			base.OnPaint (e);
		}
		#endregion //OnPaint

		#region ToolTipTimer

		void StartTimer(Rectangle rect){ fMouseTimer.Start(); fMouseTimerRect=rect;}

		void StopTimer(){ fMouseTimer.Stop();}

		void MouseTimerTick(object sender, EventArgs e)
		{
			// The timer clears the hot state when the pointer has left the item without a
			// MouseMove to this control, for example when it moves quickly onto another window.
			if(!fMouseTimerRect.Contains(Control.MousePosition))
			{
				fMouseTimer.Stop();
				if (fCurrentItem!=null)
				{
					if (fCurrentItem.DrawState != DrawState.Normal)
					{
						fCurrentItem.DrawState = DrawState.Normal;
						Invalidate(fCurrentItem.Bounds,false);
					}

					fCurrentItem = null;
				}
				return;
			}
		}
		#endregion //ToolTipTimer

		#region KeyBoard Interaction

		UiItem GetNext()
		{
			if(fCurrentFocusedItem==null)
				return null;

			int pos	= fItems.IndexOf(fCurrentFocusedItem);
			int i	= pos;		

			// Walks forward from the focused item, skipping disabled items. Returns null at the
			// end or when nothing is focused; visibility is not checked.
			while (pos < fItems.Count)
			{
				pos++;

				if (pos >= fItems.Count)
					return null;

				if (i!=pos)
				{
					UiItem currItem = fItems[pos];

					// Skip disabled items
					if (currItem.Enabled)
						return currItem;
				}
			} 
			return null;
		}

		UiItem GetPrevious()
		{
			if(fCurrentFocusedItem==null)
				return null;

			int pos	= fItems.IndexOf(fCurrentFocusedItem);
			int i	= pos;	

			// The mirror of GetNext, walking backward toward index 0.
			while (pos >= 0)
			{
				pos--;

				if (pos < 0)
					return null;

				if (i!=pos)
				{
					UiItem currItem = fItems[pos];

					// Skip disabled items
					if (currItem.Enabled)
						return currItem;
				}
			} 
			return null;
		}

		#endregion //KeyBoard Interaction

		#region OnGotFocus
		/// <summary>
		/// Raises the GotFocus event.
		/// </summary>
		[Description("Raises the GotFocus event.")]
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus (e);
			Invalidate();
		}
		#endregion //OnGotFocus

		#region Select

		/// <summary>
		/// Activates this control and focuses the first or last item.
		/// </summary>
		protected override void Select(bool directed, bool forward)
		{
			base.Select(directed, forward);

			if(fItems.Count > 0)
			{
				if(fCurrentFocusedItem == null)
				{
					if(forward || !directed)
					{
						if(fItems[0].Enabled)
						{
							FocusedItem = fItems[0];
						}
						else
						{
							// When the first item is disabled, it is focused for a moment so that
							// GetNext can find the first enabled one after it. SelectedItem is
							// ignored when selection is None.
							fCurrentFocusedItem = fItems[0];
							fCurrentFocusedItem = GetNext();
							SelectedItem = fCurrentFocusedItem;
						}
					}
					else
					{
						if(fItems[fItems.Count - 1].Enabled)
						{
							FocusedItem = fItems[fItems.Count - 1];
						}
						else
						{
							fCurrentFocusedItem = fItems[fItems.Count - 1];
							fCurrentFocusedItem = GetPrevious();
							SelectedItem = fCurrentFocusedItem;
						}
					}
				}
				else
				{
					AccessibilityNotifyClients(AccessibleEvents.Focus,fItems.IndexOf(FocusedItem));
				}
			}
		}

		#endregion //Select

		#region OnLostFocus

		/// <summary>
		/// Raises the LostFocus event.
		/// </summary>
		[Description("Raises the LostFocus event.")]
		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus (e);
			// Clearing focus also switches off the focus-following in OnMouseDown and in the key
			// handlers, which only update a non-null focused item.
			fCurrentFocusedItem = null;
			Invalidate();
		}
		#endregion //OnLostFocus


		#region OnKeyDown

		/// <summary>
		/// Raises the KeyDown event.
		/// </summary>
		[Description("Raises the KeyDown event.")]
		protected override void OnKeyDown(KeyEventArgs e)
		{
			switch( e.KeyCode )
			{
				case Keys.Up:
				{
					UiItem prevItem=GetPrevious();
					switch( fSelectMode )
					{
						case SelectionType.None:
						{
							if( null != prevItem )
							{
								FocusedItem = prevItem;
								e.Handled = true;
							}
							break;
						}
						case SelectionType.Multiple:
						{
							if( e.Shift && ( this.fSelectedItems.Count > 0 ) )
							{
								// shrink the shift selection by one row
								int initialIndex = this.fItems.IndexOf( fSelectedItems[0] );
								// The first selected item is the anchor and the last one is the
								// moving end. Shift+Up rebuilds the range with the end one row
								// higher; for example, anchor 3 and end 5 give 3 and 4.
								int selectionRow = this.fItems.IndexOf( fSelectedItems[this.fSelectedItems.Count-1] ) - 1;

								if( selectionRow < 0 )
								{
									// nothing to select
									break;
								}

								fSelectedItems.Clear();

								bool direction = (initialIndex < selectionRow);

								while(initialIndex!=selectionRow)
								{
									fSelectedItems.Add(fItems[initialIndex]);

									if(direction)
									{
										initialIndex++;
									}
									else
									{
										initialIndex--;
									}
								}

								if(null!=fCurrentFocusedItem)
									fCurrentFocusedItem=fItems[selectionRow];

								fSelectedItems.Add(fItems[selectionRow]);
								AccessibilityNotifyClients(AccessibleEvents.Focus,selectionRow);
							}
							else if( this.fSelectedItems.Count == 0)
							{
								if( fItems.Count == 0 )
									break;

								// set the selection to us...
								if (null!=fCurrentFocusedItem)
									fSelectedItems.Add(fCurrentFocusedItem);
								else
									fSelectedItems.Add(fItems[fItems.Count -1]);

								// The notification always reports the last index, even when the
								// focused item was the one selected.
								AccessibilityNotifyClients(AccessibleEvents.Focus,fItems.Count -1);
								RefreshLayout(true);

								e.Handled = true;
								return;
							}
							else
							{
								// erase all the selected items and add a new 
								// "up" record...
								int selectionRow = fItems.IndexOf( fSelectedItems[0] );
								UiItem newSelection = null;

								selectionRow--;

								if( selectionRow >= 0 )
								{
									newSelection = fItems[selectionRow];
								}

								if( null != newSelection )
								{
									fSelectedItems.Clear();
									fSelectedItems.Add( newSelection );

									if(null!=fCurrentFocusedItem)
										fCurrentFocusedItem= newSelection;

									// update change
									RefreshLayout(true);
									AccessibilityNotifyClients(AccessibleEvents.Focus,selectionRow);
									e.Handled = true;
									return;
								}
							}
							break;
						}
						case SelectionType.Single:
						{
							if( fKeyCurrent == null )
							{
								if ( fItems.Count > 0 )
								{
									if(null!=fCurrentFocusedItem)
										SelectedItem= fCurrentFocusedItem;
									else
									{
										fCurrentFocusedItem=fItems[0];
										fCurrentFocusedItem=GetNext();
										SelectedItem = fCurrentFocusedItem;
									}
									e.Handled = true;
								}
								break;
							}
							UiItem currItem = null;

							// Single mode searches upward for the nearest visible, enabled item,
							// ignoring the GetPrevious result, which skips disabled items only.
							for ( int i = fItems.IndexOf(SelectedItem)-1; i>=0; i-- )
							{
								currItem = fItems[i];

								if ( currItem.Visible && currItem.Enabled )
								{
									prevItem = fItems[i];
									break;
								}
							}

							if ( prevItem == null )
								break;

							if( null!=fCurrentFocusedItem)
								fCurrentFocusedItem= prevItem;

							SelectedItem = prevItem;
							e.Handled = true;
							return;
						}
						default:
							break;
					}
					break;
				}

				case Keys.Down:
				{
					UiItem nextItem=GetNext();
					switch( fSelectMode )
					{
						case SelectionType.None:
						{
							if( nextItem != null )
							{
								FocusedItem = nextItem;
								e.Handled = true;
							}
							break;
						}
						case SelectionType.Multiple:
						{
							if( e.Shift && ( this.fSelectedItems.Count > 0 ) )
							{
								// grow the shift selection by one row
								int initialIndex = this.fItems.IndexOf( fSelectedItems[0] );
								// Shift+Down moves the end one row lower. It stops when the end is
								// already the last item.
								int selectionRow = this.fItems.IndexOf( fSelectedItems[this.fSelectedItems.Count-1] ) + 1;

								if( selectionRow >= this.fItems.Count )
								{
									// nothing to select
									break;
								}

								fSelectedItems.Clear();

								bool direction = (initialIndex < selectionRow);

								while(initialIndex!=selectionRow)
								{
									fSelectedItems.Add(fItems[initialIndex]);

									if(direction)
									{
										initialIndex++;
									}
									else
									{
										initialIndex--;
									}
								}

								if(null!=fCurrentFocusedItem)
									fCurrentFocusedItem=fItems[selectionRow];

								fSelectedItems.Add(fItems[selectionRow]);
								AccessibilityNotifyClients(AccessibleEvents.Focus,selectionRow);
							}
							else if( this.fSelectedItems.Count == 0)
							{
								if( fItems.Count == 0 )
									break;

								fSelectedItems.Add(fItems[0]);
								AccessibilityNotifyClients(AccessibleEvents.Focus,0);
								if(null!=fCurrentFocusedItem)
									fCurrentFocusedItem=fItems[0];

								RefreshLayout(true);

								e.Handled = true;
								return;
							}
							else
							{
								// erase all the selected items and add a new 
								// "down" record...
								int selectionRow = fItems.IndexOf( fSelectedItems[0] );
								UiItem newSelection = null;

								selectionRow++;

								if( selectionRow < fItems.Count )
								{
									newSelection = fItems[selectionRow];
								}

								if( null != newSelection )
								{
									fSelectedItems.Clear();
									fSelectedItems.Add( newSelection );
									AccessibilityNotifyClients(AccessibleEvents.Focus,selectionRow);
									if(null!=fCurrentFocusedItem)
										fCurrentFocusedItem=newSelection;
									
									// update change
									RefreshLayout(true);
									e.Handled = true;
									return;
								}
							}
							break;
						}
						case SelectionType.Single:
						{
							if( fKeyCurrent == null )
							{
								if( this.fItems.Count > 0 )
								{
									if(null!=fCurrentFocusedItem)
										SelectedItem = fCurrentFocusedItem;
									else if( fItems[0].Enabled )
										SelectedItem = fItems[0];
									else
									{
										fCurrentFocusedItem=fItems[0];
										fCurrentFocusedItem=GetNext();
										SelectedItem = fCurrentFocusedItem;
									}
									e.Handled = true;
								}
								break;
							}

							int iLoop = fItems.Count;
							UiItem currItem = null;

							for ( int i = fItems.IndexOf(SelectedItem)+1; i < iLoop; i++ )
							{
								currItem = fItems[i];
								if ( currItem.Visible && currItem.Enabled )
								{
									nextItem = fItems[i];
									break;
								}
							}

							if ( nextItem == null )
								break;

							if(null!=fCurrentFocusedItem)
								fCurrentFocusedItem=nextItem;

							SelectedItem = nextItem;
							e.Handled = true;
							return;
						}
						default:
							break;
					}
			
				break;
				}
				case Keys.Enter:
				case Keys.Space:
				{
					// Enter or Space on the focused item selects it if nothing is selected yet,
					// then raises ItemClick. Without a focused item, the click goes to the
					// selected item, or to the last entry of the multi-selection.
					if( null != this.fCurrentFocusedItem && fCurrentFocusedItem.Enabled )
					{
						switch( fSelectMode )
						{
							case SelectionType.Single:
							{
								if(null==fKeyCurrent)
								{
									this.SelectedItem=fCurrentFocusedItem;
								}
								break;
							}
							case SelectionType.Multiple:
							{
								if(0==fSelectedItems.Count)
								{
									fSelectedItems.Add(fCurrentFocusedItem);
								}
								break;
							}
						}

						UiItemEventArgs uiAction = new UiItemEventArgs(this.fCurrentFocusedItem);

						RaiseItemClick( uiAction );

						e.Handled = true;
						return;
					}
					else if( SelectedItem != null )
					{
						UiItemEventArgs uiAction = new UiItemEventArgs(SelectedItem);

						RaiseItemClick( uiAction );

						e.Handled = true;
						return;
					}
					else if( fSelectedItems.Count > 0 )
					{
						UiItemEventArgs uiAction = new UiItemEventArgs(fSelectedItems[fSelectedItems.Count - 1]);

						RaiseItemClick( uiAction );
					}
					break;
				}

				case Keys.F2:
				{
					// F2 edits the single selected item, or the first multi-selected item. Nothing
					// is edited when selection is None.
					if(fAllowEdit)
					{
						switch (fSelectMode)
						{
							case SelectionType.None:
								break;
							case SelectionType.Single:
							{
								//begin to edit the key item..
								if(null!=fKeyCurrent)
								{
									fKeyCurrent.BeginEdit();
									e.Handled=true;
									return;
								}
								break;
							}
							case SelectionType.Multiple:
							{
								if(fSelectedItems.Count>0)
								{
									fSelectedItems[0].BeginEdit();
									e.Handled=true;
									return;
								}
								break;
							}
						}
					}
					break;
				}
			}
			base.OnKeyDown (e);
		}
		#endregion //OnKeyDown 

		#region IsInputKey
		/// <summary>
		/// Determines whether the specified key is a regular input key or a special key that requires preprocessing.
		/// </summary>
		[Description("Determines whether the specified key is a regular input key or a special key that requires preprocessing.")]
		protected override bool IsInputKey(Keys keyData)
		{
			// allow the arrow keys to be handled by this control
			if (keyData == Keys.Down)
			{
				// Check for last item 
				if (null!=fCurrentFocusedItem && fItems.IndexOf(fCurrentFocusedItem) >= (fItems.Count -1))
					return false;
				else
					return true;
			}
			// Up and Down are input keys except at the ends of the list. There they fall through
			// to the base handling, so focus can leave the control by arrow. The Shift variants
			// always stay input keys.
			if (keyData == (Keys.Shift | Keys.Down))
			{
				return true;
			}
			if (keyData == Keys.Up)
			{
				// Check for First item 
				if (null!=fCurrentFocusedItem && fItems.IndexOf(fCurrentFocusedItem) <= 0)
					return false;
				else
					return true;
			}
			if (keyData == (Keys.Shift | Keys.Up))
			{
				return true;
			}
			if (keyData == Keys.Enter || keyData == Keys.Space)
			{
				return true;
			}

			return base.IsInputKey(keyData);
		}
		#endregion //IsInputKey


		#region RaiseItemClick
		/// <summary>
		/// Raises the ItemClick event.
		/// </summary>
		[Description("Raises the ItemClick event.")]
		protected void RaiseItemClick( UiItemEventArgs e )
		{
			if ( ItemClick!=null )
				ItemClick(this,e);
		}
		#endregion //RaiseItemClick

		#endregion //Miscellaneous

		#region Label Editing Functions

		#region BeginLabelEdit
		internal void BeginLabelEdit(UiItem item)
		{
			if(null==item)
				return;

			fEditItem=item;

			// The LabelEditing handlers see the current text and may cancel before the text box is
			// created.
			UiItemEditEventArgs e= new UiItemEditEventArgs(item,item.Text);

			OnLabelEditing(e);

			if(e.CancelEdit)
				return;

			fEditTextBox = new TextBox();

			fEditTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;

			fEditTextBox.KeyDown +=new KeyEventHandler(OnEditKeyDown);
			fEditTextBox.Leave +=new EventHandler(OnEditLeave);

			fEditTextBox.Parent=this;

			// The box is 20 pixels wider than the text, leaving room to type.
			fEditTextBox.SetBounds(item.TextBounds.X,item.TextBounds.Y,item.TextBounds.Width+20,item.TextBounds.Height);

			fEditTextBox.Text=item.Text;

			fEditTextBox.Focus();

			fEditTextBox.SelectAll();
		}
		#endregion //BeginLabelEdit

		internal void EndLabelEdit(UiItem item,bool cancel)
		{
			if(null==item)
				return;

			// LabelEdited handlers receive the typed text and may cancel or change e.Label. Escape
			// cancels no matter what the handlers decide.
			UiItemEditEventArgs e = new UiItemEditEventArgs(item,fEditTextBox.Text);

			OnLabelEdited(e);

			if(e.CancelEdit)
				cancel=true;

			if(false==cancel)
				item.Text=e.Label;

			// Handlers are removed before Dispose, so the Leave raised when the box loses focus
			// cannot end the edit a second time.
			fEditTextBox.KeyDown -= new KeyEventHandler(OnEditKeyDown);

			fEditTextBox.Leave -= new EventHandler(OnEditLeave);

			fEditTextBox.Dispose();

			fEditTextBox=null;
		}

		/// <summary>
		/// Raises the LabelEdited event.
		/// </summary>
		[Description("Raises the LabelEdited event.")]
		protected void OnLabelEdited( UiItemEditEventArgs e )
		{
			if ( LabelEdited!=null )
				LabelEdited(this,e);
		}
		#region OnLabelEditing
		/// <summary>
		/// Raises the LabelEditing event.
		/// </summary>
		[Description("Raises the LabelEditing event.")]
		protected void OnLabelEditing( UiItemEditEventArgs e )
		{
			if ( LabelEditing!=null )
				LabelEditing(this,e);
		}
		#endregion //OnLabelEditing


		#region OnEditLeave
		private void OnEditLeave(object sender,EventArgs e)
		{
			EndLabelEdit( fEditItem, false );
		}
		#endregion //OnEditLeave

		#region OnEditKeyDown
		private void OnEditKeyDown(object sender, KeyEventArgs e)
		{
			switch(e.KeyCode)
			{
				case Keys.Escape:

					e.Handled=true;

					// End the edit, don't accept changes.
					EndLabelEdit( fEditItem, true );

					break;

				case Keys.Enter:
					
					e.Handled=true;

					EndLabelEdit( fEditItem, false );

					break;
				
			}
		}
		#endregion //OnEditKeyDown

		#endregion //Label Editing Functions

		#region Arrow scrolling functions

		/// <summary>
		/// The flag and fDragTimerCount are set before Refresh and before the timer starts, so the
		/// first tick already scrolls 10 pixels. Passing true scrolls toward the end of the list.
		/// </summary>
		internal void StartAutoScroll( bool leftArrow )
		{
			fDragTimerCount = 10;
			fDragDirection = leftArrow;
			bDragTimerActive = true;
			Refresh();
			if( null == fArrowTimer )
			{
				fArrowTimer = new Timer();
				fArrowTimer.Interval = 50;
				fArrowTimer.Tick +=new EventHandler (OnDragTimer);
			}
			fArrowTimer.Start();
		}

		private void OnDragTimer( Object sender, EventArgs e )
		{
			// keep scrolling while the button is pressed...
			if( bDragTimerActive )
			{
				if( fDragDirection )
					LayoutItems( ( fCurrentOffset + fDragTimerCount ), true );
				else
					LayoutItems( ( fCurrentOffset - fDragTimerCount ), true );

				// Scrolling stops by itself once the arrow in that direction disappears, which
				// LayoutItems does when no more content lies that way.
				bDragTimerActive = fDragDirection ? !fRightArrow.IsEmpty : !fLeftArrow.IsEmpty;
			}
			
			if( false == bDragTimerActive )
			{
				// StopAutoScroll only clears the flag. The timer is disabled on its next tick.
				fArrowTimer.Enabled = false;
			}
		}

		internal void StopAutoScroll( )
		{
			bDragTimerActive = false;
		}
		#endregion Arrow scrolling functions

		internal UiPanelStylesBase GetPanelStyles()
		{
			return fStyle;
		}

		[Description("Resets the styles of this UitemsView.")]
		private void ResetStyles()
		{
			IStyleDesigner designer = this;
			UiPanelStylesBase panelStyles = designer.PanelStyles;
			panelStyles.Reset();
			Invalidate();
		}

		UiPanelStylesBase IStyleDesigner.PanelStyles
		{
			get
			{
				return GetPanelStyles();
			}
			
		}

	}
}
