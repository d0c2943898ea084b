/*
 * A Windows Forms container that lays out a collection of collapsible groups, paints them through
 * a painter picked from the resolved flat style, and handles mouse, keyboard, drag-hover and
 * in-place label editing for them. Style changes, whether made on the taskbar's own UiTaskBarStyle
 * or reported by an attached UiStyleManager, end in UpdateLayout. UpdateLayout recomputes every
 * visible group's bounds and the control's window region, and OnPaint then draws the background
 * and each visible group with the style that matches whether the group is special and expanded.
 * Mouse handling is split across events: OnMouseMove records the group under the cursor in
 * m_pHotGroup, and OnMouseDown and OnMouseUp act on that group. Keyboard focus among groups lives
 * in m_pPrevFocusedGroup, read and written through FocusedGroup. Label editing runs from
 * BeginLabelEdit, which creates a text box and installs an application message filter, to
 * CommitLabelEdit, which tears both down.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Threading;
using Dt=DataDynamics;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Members such as AllowUpdate, Animation, ExpandOnHover, AllowLabelEdit, AutoScroll and the
	/// base FlatStyle and StyleManager are read here but not declared in this class, so they come
	/// from the UiGroupContainer base.
	/// </summary>
	[
	ToolboxBitmap(typeof(UiTaskBar),"Res.UiTaskBar.ico"),
	DefaultProperty("Groups"),
	Designer(typeof(UiTaskBarDesigner)),
	LicenseProvider(typeof(DataDynamicsLicenseProvider))
	]
	public class UiTaskBar : UiGroupContainer, IStyleDesigner, IuiStyleManagerClient, IPanelControl
	{
		#region Members
		/// <summary>
		/// Holds the panel styles for the background, plain, selected and special groups and the
		/// buttons. Setup creates it, the Styles setter can replace it, and it is also handed out
		/// as IStyleDesigner.PanelStyles through GetPanelStyles.
		/// </summary>
		private UiTaskBarStyle m_tkStyle;
		/// <summary>
		/// Created in Setup with this control as owner; layout, painting, hit testing and keyboard
		/// navigation all walk it in index order.
		/// </summary>
		private UiTaskBarGroupCollection m_aTaskBarGroups;
		private ImageList m_ImageList;
		/// <summary>
		/// These four custom images stay null until set; GetExpandImage and GetCollapseImage fall
		/// back from the hover image to the plain one when the hover image is null.
		/// </summary>
		private Image m_imgCollapse = null;
		private Image m_imgExpand = null;
		private Image m_imgCollapseHover = null;
		private Image m_imgExpandHover = null;
		/// <summary>
		/// Created on demand only while ShowToolTips is true, and disposed and nulled when it is
		/// turned off. A single instance serves the whole control, and its text is swapped per
		/// group in OnMouseMove.
		/// </summary>
		private System.Windows.Forms.ToolTip m_ToolTip;
		private GroupLayoutType m_GroupLayout = GroupLayoutType.Vertical;
		/// <summary>
		/// Divisor in both layout routines, so it must be at least 1; a value of 0 makes
		/// LayoutVerticalGroups and UpdateLayout divide by zero.
		/// </summary>
		private int m_nColumns = 1;
		/// <summary>
		/// X is always the horizontal gap and Y the vertical gap between group cells, in both the
		/// vertical and the horizontal layout.
		/// </summary>
		private Point m_Spacing = Point.Empty;
		/// <summary>
		/// Control-level state passed to DrawBackground. The mouse enter, leave, down and up
		/// handlers set it without invalidating, so it shows on the next paint.
		/// </summary>
		private DrawState m_DrawState = DrawState.Normal;
		/// <summary>
		/// Set while the Font setter copies font changes into the group styles, so a nested Font
		/// assignment does not copy them again.
		/// </summary>
		internal bool fontSyncing = false;
		private bool m_bNeedToolTips = false;
		/// <summary>
		/// Chosen by the parameterless OnFlatStyleChanged. OnPaint draws nothing of its own while
		/// it is null.
		/// </summary>
		private ITaskBarPainter m_painter;
		/// <summary>
		/// The group a drag is hovering over, and its bounds in screen coordinates. OnDragOver sets
		/// both and OnSlideTimerTick consumes and clears them.
		/// </summary>
		private UiTaskBarGroup m_DragPreviewGroup = null;
		private Rectangle m_DragGroupScreenRect = Rectangle.Empty;
		/// <summary>
		/// One-shot delay timer for drag-hover expansion; it is stopped on every tick and restarted
		/// only by OnDragOver.
		/// </summary>
		private System.Windows.Forms.Timer m_SlideTimer;
		/// <summary>
		/// The group under the cursor at the last mouse move, or null. OnMouseDown and OnMouseUp
		/// act on it, and OnMouseTimerTick clears it once the cursor leaves its header.
		/// </summary>
		private UiTaskBarGroup m_pHotGroup;
		/// <summary>
		/// The group that has keyboard focus. It is cleared on lost focus and drives arrow, Tab,
		/// Enter and Space handling.
		/// </summary>
		private UiTaskBarGroup m_pPrevFocusedGroup= null;
		private bool m_bThemesSupported = false;
		/// <summary>
		/// Re-entrancy guard: while true, ConnectToStyleManager returns at once.
		/// </summary>
		private bool m_bUpdatingStyles = false;
		/// <summary>
		/// Re-entrancy guard for UpdateLayout. Setting Region or AutoScrollMinSize can call back
		/// into layout, and this flag turns such nested calls into no-ops.
		/// </summary>
		private bool m_bUpdatingLayout = false;
		/// <summary>
		/// Polls every 100 ms whether the cursor is still inside m_rcMouseTimer, the hot group's
		/// header in screen coordinates.
		/// </summary>
		private System.Windows.Forms.Timer m_MouseTimer;
		private System.Drawing.Rectangle m_rcMouseTimer = Rectangle.Empty;
		/// <summary>
		/// The group whose label is being edited; BeginLabelEdit sets it and the commit paths read
		/// it.
		/// </summary>
		private UiTaskBarGroup m_pEditGroup = null;
		/// <summary>
		/// Size of the expand/collapse button for the painters. The parameterless
		/// OnFlatStyleChanged resets it to 17x16, and only the themed WindowsXP painter enlarges it
		/// to 19x18.
		/// </summary>
		internal Size buttonSize = Size.Empty;
		/// <summary>
		/// Exists only while a label edit is active. BeginLabelEdit creates it and CommitLabelEdit
		/// disposes and nulls it.
		/// </summary>
		private System.Windows.Forms.TextBox m_txtbox;
		/// <summary>
		/// Created once and reused. It is added to the application's filters for each edit and
		/// removed again on commit.
		/// </summary>
		private System.Windows.Forms.IMessageFilter m_EditMessageFilter = null;
		/// <summary>
		/// AutoScrollPosition.Y captured at the start of a horizontal layout, or 0 when AutoScroll
		/// is off. Because WinForms reports scroll positions as zero or negative, it shifts content
		/// up by the scrolled distance.
		/// </summary>
		private int m_PrevScrollPos = 0;
		#endregion
		#region Events
		/// <summary>
		/// Raised from BeginLabelEdit before the text box exists; a handler that sets CancelEdit
		/// stops the edit from starting.
		/// </summary>
		public event UiTaskBarEditEventHandler LabelEditing;
		/// <summary>
		/// Raised from CommitLabelEdit with the typed text. A handler can set CancelEdit to keep
		/// the old text, or change Label to store a different one.
		/// </summary>
		public event UiTaskBarEditEventHandler LabelEdited;
		/// <summary>
		/// Raised only through RaiseGroupExpandCollapse.
		/// </summary>
		public event UiTaskBarEventHandler GroupExpandCollapse;
		#endregion
		#region Constructor
		public UiTaskBar()
		{
			// License validation runs before any field is initialised.
			LicenseChecker.ValidateLicense(GetType(),this);
			Setup();

			// AllPaintingInWmPaint with DoubleBuffer puts the background and the groups, both
			// drawn in OnPaint, into one off-screen buffer. Selectable lets the control take
			// focus, which the keyboard navigation below depends on.
			SetStyle
			(
				ControlStyles.Selectable |
				ControlStyles.AllPaintingInWmPaint  |
				ControlStyles.DoubleBuffer,
				true
			);
		}

		/// <summary>
		/// Common setup code for all constructors
		/// </summary>
		private void Setup()
		{
			// Cached here and refreshed in OnSystemColorsChanged; the painter choice and the
			// region shape both depend on it.
			m_bThemesSupported = XPThemes.IsXPThemesSupported();

			m_aTaskBarGroups = new UiTaskBarGroupCollection(this);

			// Runs before m_tkStyle is created. The painter selection it performs reads only
			// FlatStyle, StyleManager and the cached theme flag.
			OnFlatStyleChanged();

			// This default style object is not hooked to OnStylesCreated here; only the Styles
			// setter and the StyleManager setter wire change handlers.
			m_tkStyle = new UiTaskBarStyle("UiTaskBar");

			//initialize the slide timer
			this.m_SlideTimer = new System.Windows.Forms.Timer();
			// With the 1000 ms interval below, a drag must hover over the same group for about one
			// second before OnSlideTimerTick expands it.
			this.m_SlideTimer.Tick += new EventHandler(this.OnSlideTimerTick);
			this.m_SlideTimer.Enabled = false;
			this.m_SlideTimer.Interval = 1000;

			//initialize the mouse leave timer
			m_MouseTimer = new System.Windows.Forms.Timer();
			// Started by OnMouseMove whenever the cursor reaches a new group.
			m_MouseTimer.Enabled = false;
			m_MouseTimer.Interval=100;
			m_MouseTimer.Tick +=new EventHandler(OnMouseTimerTick);
		}

		#endregion

		#region IStyleManager

		/// <summary>
		/// Returns the control itself for the implemented interfaces; it is hidden from the
		/// property grid and never serialized.
		/// </summary>
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Control Control
		{
			get 
			{
				return this;
			}
		}
		#endregion
		#region Properties

		/// <summary>
		/// Gets or sets the style object associated with the TaskBar.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
		TypeConverter(typeof(ExpandableObjectConverter)),
		Description("Gets or sets the style object associated with the TaskBar."),
		Category("Appearance"),
		Localizable(true)
		]
		public UiTaskBarStyle Styles
		{
			get 
			{
				return m_tkStyle;
			}
			set
			{
				// Null and the current instance are ignored, so reassigning the same style object
				// does not hook its events a second time.
				if (value != null && m_tkStyle != value)
				{
					m_tkStyle = value;
					// Called directly so the new style's Normal.Changed events are hooked at once;
					// the subscriptions below rerun it when the style is recreated or changed.
					OnStylesCreated(this,EventArgs.Empty);

					m_tkStyle.StylesCreated += new EventHandler(OnStylesCreated);
					m_tkStyle.StyleChanged +=new EventHandler(OnStylesCreated);

					// Pushes the current StyleManager into the new panel styles and relayouts with
					// them.
					ConnectToStyleManager();
				}
			}
		}
		/// <summary>
		/// Handles the manager's StylesCleared event by detaching every non-null style of every
		/// panel style, so none keeps a link into the cleared collection. The guard flag makes any
		/// ConnectToStyleManager reached during the loop return at once.
		/// </summary>
		private void OnStyleManagerStyleClear(object sender,EventArgs e)
		{
			m_bUpdatingStyles = true;
			IStyleDesigner styleDesigner = (IStyleDesigner)this;
			UiPanelStylesBase panelStyles = styleDesigner.PanelStyles;
		
			for (int i=0;i< panelStyles.Count;i++)
			{
				foreach (UiStyle style in panelStyles[i])
				{
					if (style != null)
						panelStyles[i].DetachStyle(style);
				}
			}
			m_bUpdatingStyles = false;
		}
		/// <summary>
		/// Handles a disposing manager style by clearing BaseStyle on the first panel style that
		/// derives from it. The method returns after that first match, so a second style based on
		/// the same one keeps its link. The guard flag is reset on both exits.
		/// </summary>
		private void OnStyleManagerStyleDisposing(object sender,UiStyleEventArgs e)
		{
			m_bUpdatingStyles = true;
			IStyleDesigner styleDesigner = (IStyleDesigner)this;
			UiPanelStylesBase panelStyles = styleDesigner.PanelStyles;
		
			for (int i=0;i< panelStyles.Count;i++)
			{
				foreach (UiStyle style in panelStyles[i])
				{
					if (style != null && style.BaseStyle == e.Style)
					{
						style.BaseStyle = null;

						m_bUpdatingStyles = false;
						return;
					}
				}
			}
			m_bUpdatingStyles = false;
		}
		private void OnStyleLoaded(object sender,EventArgs e)
		{
			ConnectToStyleManager();
		}
		/// <summary>
		/// Reached through the manager subscription to "TaskBar.Group.Normal"; any change there
		/// triggers a full relayout and repaint.
		/// </summary>
		private void OnStyleChanged(object sender,UiStyleChangedEventArgs e)
		{
			UpdateLayout(true);
		}
		/// <summary>
		/// Only a System flat style is resolved through the manager in the parameterless
		/// OnFlatStyleChanged, so with any other style the manager's flat-style change cannot alter
		/// the painter and is ignored.
		/// </summary>
		private void OnFlatStyleChanged(object sender,EventArgs e)
		{
			if(this.FlatStyle == UiFlatStyle.System)
			{
				OnFlatStyleChanged();
				UpdateLayout(true);
			}
		}
		/// <summary>
		/// Copies the StyleManager into the panel styles, then relayouts and repaints. The flag is
		/// cleared before the layout steps, so only the StyleManager assignment is protected
		/// against re-entry, and a nested call made during that assignment is dropped.
		/// </summary>
		protected override void ConnectToStyleManager()
		{
			if (m_bUpdatingStyles)
				return;

			m_bUpdatingStyles = true;

			IStyleDesigner styleDesigner = (IStyleDesigner)this;
			UiPanelStylesBase panelStyles = styleDesigner.PanelStyles;
			
			if (panelStyles != null)
			{
				// With no panel styles object, the assignment is skipped but the relayout below
				// still runs.
				panelStyles.StyleManager = StyleManager;
			}

			m_bUpdatingStyles = false;
			this.OnLayout(new LayoutEventArgs(this,"Styles"));
			Invalidate();

			OnFlatStyleChanged();
			UpdateLayout(true);
		}

		internal UiPanelStylesBase GetPanelStyles()
		{
			return m_tkStyle;
		}


		/// <summary>
		/// Resets every panel style to its defaults and repaints. The StyleManager setter calls it
		/// when a manager is removed.
		/// </summary>
		private void ClearPanelStyles()
		{
			IStyleDesigner styleDesigner = (IStyleDesigner)this;
			UiPanelStylesBase panelStyles = styleDesigner.PanelStyles;
			panelStyles.Reset();
			Invalidate();
		}
		UiPanelStylesBase IStyleDesigner.PanelStyles
		{
			get { return GetPanelStyles(); }
		}
		/// <summary>
		/// Gets or sets the UiStyleManager associated with this UiTaskBar.
		/// </summary>
		[Description("Gets or sets the UiStyleManager associated with this UiTaskBar.")]
		public override UiStyleManager StyleManager
		{
			get 
			{
				return base.StyleManager;
			}
			set
			{
				// Styles are reset before the old manager is unhooked, so values that came from
				// that manager do not stay in the panel styles.
				if(this.StyleManager != null && value == null)
				{	
					ClearPanelStyles();
				}
				if (base.StyleManager != value)
				{
					// Unhooks everything the previous manager had. The -= operations work with
					// newly created delegates because delegates with the same target and method
					// compare equal.
					if (base.StyleManager != null && base.StyleManager.Styles != null)
					{
						base.StyleManager.Styles.StylesCleared -= new EventHandler(OnStyleManagerStyleClear);
						base.StyleManager.Styles.StyleDisposing -= new UiStyleEventHandler(OnStyleManagerStyleDisposing);
						base.StyleManager.StylesLoaded -= new EventHandler(OnStyleLoaded);
						base.StyleManager.FlatStyleChanged -= new EventHandler(OnFlatStyleChanged);
					
						base.StyleManager.Unsubscribe("TaskBar.Group.Normal", new UiStyleChangedEventHandler(OnStyleChanged));
						UiStyleChangedEventHandler oldHandler = new UiStyleChangedEventHandler(OnBoundStyleChanged);
						base.StyleManager.Unsubscribe(m_tkStyle.BackgroundStyle.Normal.Name, oldHandler);
						base.StyleManager.Unsubscribe(m_tkStyle.GroupStyle.Normal.Name, oldHandler);
						base.StyleManager.Unsubscribe(m_tkStyle.SelectedGroupStyle.Normal.Name, oldHandler);
						base.StyleManager.Unsubscribe(m_tkStyle.SelectedSpecialGroupStyle.Normal.Name, oldHandler);
						base.StyleManager.Unsubscribe(m_tkStyle.SpecialGroupStyle.Normal.Name, oldHandler);
						base.StyleManager.Unsubscribe(m_tkStyle.TaskBarButtonStyle.Normal.Name, oldHandler);
					}
					// The new manager is stored before it is hooked, because ConnectToStyleManager
					// at the end reads StyleManager.
					base.StyleManager = value;
					
					// Hooks the new manager's clear, dispose, load and flat-style events, and
					// subscribes OnStyleChanged to "TaskBar.Group.Normal" and OnBoundStyleChanged
					// to the Normal style name of six of the taskbar's style parts.
					if (base.StyleManager != null)
					{
						base.StyleManager.Styles.StylesCleared += new EventHandler(OnStyleManagerStyleClear);
						base.StyleManager.Styles.StyleDisposing += new UiStyleEventHandler(OnStyleManagerStyleDisposing);
						base.StyleManager.StylesLoaded += new EventHandler(OnStyleLoaded);
						base.StyleManager.Subscribe("TaskBar.Group.Normal", new UiStyleChangedEventHandler(OnStyleChanged));
						base.StyleManager.FlatStyleChanged +=new EventHandler(OnFlatStyleChanged);
						UiStyleChangedEventHandler changeHandler = new UiStyleChangedEventHandler(OnBoundStyleChanged);

						base.StyleManager.Subscribe(m_tkStyle.BackgroundStyle.Normal.Name,
							changeHandler);
						base.StyleManager.Subscribe(m_tkStyle.GroupStyle.Normal.Name,
							changeHandler);

						base.StyleManager.Subscribe(m_tkStyle.SelectedGroupStyle.Normal.Name, 
							changeHandler);

						base.StyleManager.Subscribe(m_tkStyle.SelectedSpecialGroupStyle.Normal.Name, 
							changeHandler);
						base.StyleManager.Subscribe(m_tkStyle.SpecialGroupStyle.Normal.Name, 
							changeHandler);
						base.StyleManager.Subscribe(m_tkStyle.TaskBarButtonStyle.Normal.Name, 
							changeHandler);

						ConnectToStyleManager();
					}
					else
					{
						// With no manager left, the control relayouts and repaints from its own
						// styles alone.
						this.OnLayout(new LayoutEventArgs(this,"Styles"));
						Invalidate();

						OnFlatStyleChanged();
						UpdateLayout(true);
					}
				}
			}
		}


		/// <summary>
		/// Hooks the Normal.Changed event of the seven style parts this control paints, so editing
		/// any of them relayouts the control. Each call adds handlers without removing earlier
		/// ones.
		/// </summary>
		private void OnStylesCreated(object sender, EventArgs e)
		{
			m_tkStyle.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBoundStyleChanged);
			m_tkStyle.GroupStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBoundStyleChanged);
			m_tkStyle.SelectedGroupStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBoundStyleChanged);
			m_tkStyle.SpecialGroupStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBoundStyleChanged);
			m_tkStyle.SelectedSpecialGroupStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBoundStyleChanged);
			m_tkStyle.TaskBarButtonStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBoundStyleChanged);
			m_tkStyle.SpecialTaskBarButtonStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBoundStyleChanged);
		}

		private void OnBoundStyleChanged(object sender, UiStyleChangedEventArgs e)
		{
			UpdateLayout(true);
		}

		/// <summary>
		/// Follows the designer's ShouldSerialize naming convention: Styles is written to designer
		/// code only when the style object reports itself dirty.
		/// </summary>
		private bool ShouldSerializeStyles()
		{
			return m_tkStyle.IsDirty();
		}
		/// <summary>
		/// Expands out the hosted control
		/// </summary>
		/// <param name="group">Group containing the hosted control.</param>
		private void Expand(UiTaskBarGroup group,bool bExpanding)
		{
			// A null group is ignored.
			if(group == null) return;

			Control control = group.HostedControl;

			if (control != null)
			{
				#region if (control != null)
				// The animation runs only for a group with a hosted control under Slide or Unfold
				// animation. In every other case Expanded is set in one step.
				if (this.Animation == AnimationType.Slide || this.Animation == AnimationType.Unfold)
				{	
					// Layout of the hosted control is held off during the animation, through
					// ISupportInitialize or SuspendLayout, and the matching EndInit or
					// ResumeLayout call after the loop releases it.
					if (control is ISupportInitialize)
						((ISupportInitialize)control).BeginInit();
					else
						control.SuspendLayout();

					// The original size is saved so it can be restored at the end of either
					// animation.
					Size size = control.Size;
					if(!bExpanding)
					{
						// Collapsing shrinks the control by 10 px per step. Each step relayouts,
						// repaints synchronously with Refresh and sleeps 5 ms, all on the calling
						// thread. A height of 95 goes 85, 75 … 5 in 9 steps, and only then is the
						// group marked collapsed.
						while(control.Height > 10)
						{
							control.Height -= 10;
							this.UpdateLayout(true);
							this.Refresh();
							Thread.Sleep(5);
						}
						group.Expanded = bExpanding;
						// The full height is restored after collapsing, so a later expand knows
						// how far to grow.
						control.Size = size;
					}
					else
					{
						// Expanded is set before growing so that every step's layout already
						// treats the group as expanded. For a target of 95 the loop goes 0, 10 …
						// 90 (9 steps), stops because 90 is not below 85, and the size is then
						// restored to exactly 95.
						control.Height = 0;
						group.Expanded = bExpanding;
						
						while(control.Height < size.Height - 10)
						{
							control.Height += 10;
							this.UpdateLayout(true);
							this.Refresh();
							Thread.Sleep(5);
						}
						control.Size = size;
						this.UpdateLayout(true);
						this.Refresh();
					}
					if (control is ISupportInitialize)
						((ISupportInitialize)control).EndInit();
					else
						control.ResumeLayout(true);
				}
				else
				{
					group.Expanded = bExpanding;
				}
				#endregion
			}
			else
			{
				group.Expanded = bExpanding;
			}
		}

		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new UiTaskBarAccessible(this);
		}

		/// <summary>
		/// Create the Button Drawing Object for the current flat style
		/// </summary>
		private void OnFlatStyleChanged()
		{
			// Defaults used by every painter except the themed WindowsXP one.
			buttonSize.Width = 17;
			buttonSize.Height = 16;
			
			UiFlatStyle actualStyle = this.FlatStyle;
			// Only the System style is resolved into a concrete style, through the manager and
			// theme support; any other value is used as set.
			if (actualStyle == UiFlatStyle.System)
				actualStyle = LicenseChecker.ResolveFlatStyle(StyleManager, this.FlatStyle, m_bThemesSupported);


			// The switch has no default branch, so a resolved style matching no case leaves the
			// previous painter in place, or null before any has been set.
			switch (actualStyle)
			{
				case UiFlatStyle.Outlook :

					m_painter = new TaskBarClassicRenderer(this);
					break; 

				case UiFlatStyle.WindowsXP:

					// WindowsXP without visual styles falls back to the same classic drawer that
					// Flat2000 uses, with the smaller button.
					if (m_bThemesSupported)
					{
						m_painter = new ExplorerPanelDrawer(this);
						buttonSize.Width = 19;
						buttonSize.Height = 18;
					}
					else
					{
						m_painter = new ClassicPanelDrawer(this);
					}
					break;

				case UiFlatStyle.Standard:
					m_painter = new TaskBarFlatRenderer(this);
					break; 

				case UiFlatStyle.Flat:
					m_painter = new TaskBarSpecialRenderer(this);
					break; 

				case UiFlatStyle.Popup:
					m_painter = new TaskBarBorderedRenderer(this);
					break; 

				case UiFlatStyle.Flat2000:
					m_painter = new ClassicPanelDrawer(this);
					break;
			}
		}

		/// <summary>
		/// It this UiTaskBar will show a tooltip when the mouse hovers over a 
		/// UiTaskBarGroup if the UiTaskBarGroup has a Tooltip text.
		/// </summary>
		[DefaultValue(false),Description("Gets or sets whether the Tooltips of the Groups are displayed."),Localizable(true)]
		public bool ShowToolTips
		{
			get
			{
				return m_bNeedToolTips;
			}
			set
			{
				m_bNeedToolTips = value;
				// Enabling creates the tooltip in an inactive state; OnMouseMove activates it only
				// over a group that has tooltip text.
				if(m_bNeedToolTips)
				{
					if(m_ToolTip == null)
						m_ToolTip = new System.Windows.Forms.ToolTip();

					m_ToolTip.Active = false;
					m_ToolTip.ShowAlways = true;
				}
				else
				{
					// Disabling disposes the tooltip. OnMouseMove creates a fresh one only when
					// tooltips are enabled again.
					if(m_ToolTip != null)
					{
						m_ToolTip.Dispose();
						m_ToolTip = null;
					}
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Gets or sets the Back Color of this UiTaskBar."),Localizable(true)]
		public override Color BackColor
		{
			get
			{
				// The background style's Normal BackColor wins; when it is Color.Empty, the base
				// BackColor is returned.
				UiPanelStyle style = m_tkStyle.BackgroundStyle;
				if (style != null && style.Normal.BackColor == Color.Empty)
					return base.BackColor;
				return style.Normal.BackColor;
			}
			set
			{
				// Color.Empty is replaced with SystemColors.Control through a recursive set.
				// Execution then falls through to the event call, so this path raises
				// BackColorChanged twice.
				if(value == Color.Empty)
				{
					this.BackColor = System.Drawing.SystemColors.Control;
				}
				else
				{
					// The colour is mirrored into the background style, which is what the getter
					// and the painters read, and the control and its children are invalidated only
					// when the style's colour actually changed.
					base.BackColor = value;
					UiPanelStyle style = m_tkStyle.BackgroundStyle;
					if (style.Normal.BackColor != base.BackColor)
					{
						style.Normal.BackColor = base.BackColor;
						Invalidate(true);
					}
				}
				// Calls the base raiser directly because this class's OnBackColorChanged override
				// is empty.
				base.OnBackColorChanged(EventArgs.Empty);
			}
		}
    
		/// <summary>
		/// Gets or sets the Font associated with this UiTaskbar.
		/// </summary>
		[Description("Gets or sets the Font associated with this UiTaskBar."),Localizable(true)]
		public override Font Font
		{
			get
			{
				// For the WindowsXP and Flat2000 styles, a non-bold font is reported as a new bold
				// font built on Control.DefaultFont, not on the assigned font. Each get creates a
				// new Font object.
				UiFlatStyle xpStyle = LicenseChecker.ResolveFlatStyle(StyleManager, this.FlatStyle, m_bThemesSupported);
				if (xpStyle == UiFlatStyle.WindowsXP || xpStyle == UiFlatStyle.Flat2000)
					if (!base.Font.Bold)
					{
						Font boldFont = new Font(Control.DefaultFont, FontStyle.Bold);
						return boldFont;
					}
				return base.Font;
			}
			set
			{
				// Null is replaced with Control.DefaultFont through a recursive set.
				if (value == null)
				{
					this.Font = Control.DefaultFont;
					return;
				}

				if (base.Font != value)
				{
					// The font change is copied into the group and selected-group style fonts
					// before base.Font is replaced, so CopyChangedFont can still compare the new
					// font against the old base.Font. The flag keeps a nested Font assignment from
					// copying again.
					if (!fontSyncing)
					{
						fontSyncing = true;
						TabPainter.CopyChangedFont(m_tkStyle.GroupStyle.Normal.FontData, value, base.Font);
						TabPainter.CopyChangedFont(m_tkStyle.SelectedGroupStyle.Normal.FontData, value, base.Font);
						fontSyncing = false;
					}
					base.Font = value;
					Invalidate();
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the ForeColor associated with this UiTaskBar.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Gets or sets the ForeColor associated with this UiTaskBar."),Localizable(true)]
		public override Color ForeColor
		{
			get
			{
				// The group style's Normal ForeColor wins whenever it is set; otherwise the base
				// colour is returned.
				UiPanelStyle style = m_tkStyle.GroupStyle;
				if (style != null && style.Normal.ForeColor != Color.Empty)
					return style.Normal.ForeColor;
				return base.ForeColor;
			}
			set
			{
				// Color.Empty becomes SystemColors.ControlText through a recursive set. The return
				// here skips the trailing OnForeColorChanged, which the recursive call already
				// raised.
				if(value == Color.Empty)
				{
					this.ForeColor = SystemColors.ControlText;
					return;
				}
				else
				{
					UiPanelStyle style = m_tkStyle.GroupStyle;
					if (style.Normal.ForeColor != value)
					{
						style.Normal.ForeColor = value;
						Invalidate();
					}
					base.ForeColor = value;
				}
				OnForeColorChanged(EventArgs.Empty);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), 
		 Description("Gets or sets background image of this UiTaskBar."),
		 Localizable(true)]
		public override Image BackgroundImage
		{
			get
			{
				// The image is stored in the background style's BackOptions, not in the base
				// control, so style resets and style managers also affect it.
				UiPanelStyle style = m_tkStyle.BackgroundStyle;
				if (style == null)
					return null;
				return style.Normal.BackOptions.Image;
			}
			set
			{
				UiPanelStyle style = m_tkStyle.BackgroundStyle;
				style.Normal.BackOptions.Image = value;
				
				OnBackgroundImageChanged(EventArgs.Empty);
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets a custom image that is diplayed in place of the CollapseImage.
		/// </summary>
		[DefaultValue(null),Description("Gets or sets a custom image that is diplayed in place of the CollapseImage."),Localizable(true)]
		public Image CollapseImage
		{
			get
			{
				return m_imgCollapse;
			}
			// Setting either non-hover image triggers a full relayout and repaint.
			set
			{
				m_imgCollapse = value;
				UpdateLayout(true);
			}
		}

		/// <summary>
		/// Gets or sets a custom image that is displayed in place of the ExpandImage.
		/// </summary>
		[DefaultValue(null),Description("Gets or sets a custom image that is displayed in place of the ExpandImage."),Localizable(true)]
		public Image ExpandImage
		{
			get
			{
				return m_imgExpand;
			}
			set
			{
				m_imgExpand = value;
				UpdateLayout(true);
			}
		}

		/// <summary>
		/// Gets or sets a custom image that is diplayed in place of the CollapseImage.
		/// </summary>
		[DefaultValue(null),Description("Gets or sets a custom image that is diplayed in place of the CollapseImage."),Localizable(true)]
		public Image CollapseHoverImage
		{
			get
			{
				return m_imgCollapseHover;
			}
			// The hover image setters neither relayout nor invalidate, so a new hover image
			// appears on the next repaint.
			set
			{
				m_imgCollapseHover = value;
			}
		}

		/// <summary>
		/// Gets or sets a custom image that is displayed in place of the ExpandImage.
		/// </summary>
		[DefaultValue(null),Description("Gets or sets a custom image that is displayed in place of the ExpandImage."),Localizable(true)]
		public Image ExpandHoverImage
		{
			get
			{
				return m_imgExpandHover;
			}
			set
			{
				m_imgExpandHover = value;
			}
		}

		/// <summary>
		/// Returns the hover image for the Pressed and Hovered states when one is set, and the
		/// plain expand image otherwise; the result is null when neither is set.
		/// </summary>
		internal Image GetExpandImage(DrawState drawState)
		{
			if(drawState == DrawState.Pressed || drawState == DrawState.Hovered)
			{
				if(m_imgExpandHover != null)
					return m_imgExpandHover;
			}
			return m_imgExpand;
		}
		internal Image GetCollapseImage(DrawState drawState)
		{
			if(drawState == DrawState.Pressed || drawState == DrawState.Hovered)
			{
				if(m_imgCollapseHover != null)
					return m_imgCollapseHover;
			}
			return m_imgCollapse;
		}
		/// <summary>
		/// Gets or sets how the UiTaskBarGroups are layed out within this container.
		/// </summary>
		[DefaultValue(GroupLayoutType.Vertical),Description("Gets or sets how the UiTaskBarGroups are layed out within this container."),Localizable(true)]
		public GroupLayoutType GroupLayoutType
		{
			get
			{
				return m_GroupLayout;
			}
			// Vertical is laid out by LayoutVerticalGroups. Every other value takes the horizontal
			// path in UpdateLayout.
			set 
			{
				m_GroupLayout = value;
				UpdateLayout(true);
			}
		}

		/// <summary>
		/// Gets the collection of UiTaskBarGroups associated with this container.
		/// </summary>
		[
		Description("Gets the collection of UiTaskBarGroups associated with this container."),
		Editor(typeof(UiTaskBarCollectionEditor), typeof(System.Drawing.Design.UITypeEditor)),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
		]
		public UiTaskBarGroupCollection Groups
		{
			// Get-only; the designer serializes the collection's contents, not a new collection.
			get
			{
				return m_aTaskBarGroups;
			}
		}

		/// <summary>
		/// Gets or sets the imagelist associated with this control.
		/// </summary>
		[
		DefaultValue(null),
		Localizable(true),
		Description("Gets or sets the imagelist associated with this control."),
		]
		public ImageList ImageList
		{
			get
			{
				return m_ImageList;
			}
			set
			{
				m_ImageList = value;
				UpdateLayout(true);
			}
		}

		/// <summary>
		/// Gets or sets the number of columns to layout the groups in.  If layout is Horizontal this refers to number of rows.
		/// </summary>
		[DefaultValue(1),Description("Gets or sets the number of columns to layout the groups in.  If layout is Horizontal this refers to number of rows."),Localizable(true)]
		public int Columns
		{
			get
			{
				return this.m_nColumns;
			}
			// No validation: 0 makes both layout routines divide by zero, and the value is applied
			// immediately through UpdateLayout.
			set 
			{
				m_nColumns = value;

				UpdateLayout(true);
			}
		}

		/// <summary>
		/// Gets or sets the space below and right of a group.
		/// </summary>
		[DefaultValue(typeof(Point), "0,0"),Description("Gets or sets the space below and right of a group."),Localizable(true)]
		public Point Spacing
		{
			get
			{
				return m_Spacing;
			}
			set
			{
				m_Spacing = value;
				UpdateLayout(true);
			}
		}

		/// <summary>
		/// True unless the base FlatStyle is already System.
		/// </summary>
		protected bool CanChangeFlatStyle() 
		{
			return (base.FlatStyle != UiFlatStyle.System);
		}

		/// <summary>
		/// Forces the System style and rebuilds the painter and the layout, unlike the FlatStyle
		/// setter, which only repaints.
		/// </summary>
		protected void ApplyCustomFlatStyle() 
		{
			base.FlatStyle = UiFlatStyle.System;

			OnFlatStyleChanged();
			UpdateLayout(true);
		}

		/// <summary>
		/// Gets or sets how to paint the UiTaskBar and the Groups contained within.
		/// </summary>
		[Description("Gets or sets how to paint the UiTaskBar and the Groups contained within."),Localizable(true)]
		public override UiFlatStyle FlatStyle
		{
			set 
			{
				// The painter is rebuilt and the control repainted, but no relayout is done, so
				// bounds that depend on the style update only on the next layout.
				base.FlatStyle = value;
				OnFlatStyleChanged();
				Invalidate();
			}
			get
			{
				return base.FlatStyle;
			}
		}

		#endregion

		#region methods

		protected override void Dispose(bool disposing)
		{
			
			// Setting StyleManager to null runs the setter's cleanup: styles are reset and every
			// manager event and subscription is unhooked before the base disposal. This happens
			// for both values of disposing.
			if (this.StyleManager != null)
			{
				this.StyleManager = null;
			}
			base.Dispose(disposing);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (m_painter != null)
			{
				// The background uses the control-level draw state. Groups are then drawn in
				// collection order, so a later group paints over an earlier one where they
				// overlap.
				m_painter.DrawBackground(e.Graphics,ClientRectangle,"TaskBar",this.Styles.BackgroundStyle,m_DrawState);
				
				foreach(UiTaskBarGroup group in m_aTaskBarGroups)
				{
					if(group.Visible)
					{
						UiPanelStyle ss, bs;

						// Special groups use the special styles and special button style, the
						// others the regular ones. In both cases the Selected variant applies
						// while the group is expanded; for example, an expanded special group uses
						// SelectedSpecialGroupStyle with SpecialTaskBarButtonStyle.
						if(group.Special)
						{
							ss = m_tkStyle.SpecialGroupStyle;
							if(group.Expanded)
								ss = m_tkStyle.SelectedSpecialGroupStyle;
							bs = m_tkStyle.SpecialTaskBarButtonStyle;
						}
						else
						{
							ss = m_tkStyle.GroupStyle;
							if(group.Expanded)
								ss = m_tkStyle.SelectedGroupStyle;
							bs = m_tkStyle.TaskBarButtonStyle;
						}
						m_painter.DrawGroup(e.Graphics,group, group.Bounds,
							ss, bs, group.DrawState, e.ClipRectangle);
					}
				}
			}
			base.OnPaint(e);
		}
		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter (e);
			// The draw state changes without an invalidate, so it shows on the next repaint.
			m_DrawState = DrawState.Hovered;
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave (e);
			m_DrawState = DrawState.Normal;
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			UiTaskBarGroup group=null;
			Point point = Point.Empty;

			point.X = e.X;
			point.Y = e.Y;

			// The hit test uses client coordinates and returns the group under the point only when
			// the result is Client.
			SizeMode hitnum = HitTest(point, ref group);

			if (hitnum == SizeMode.Client)
			{
				// The group's own hit test tells its header or image apart from its close button.
				GroupKind hittype = group.HitTest(point);

			//
			// MouseHover region
			//
			if(hittype == GroupKind.Header || hittype == GroupKind.GroupImage)
			{
				// Over the header or image, the header shows hovered and the close button normal.
				// Only a change to the header state forces a repaint.
				if(group.CloseButtonDrawState != DrawState.Normal)
					group.CloseButtonDrawState = DrawState.Normal;
				if(group.DrawState != DrawState.Hovered)
				{
					group.DrawState = DrawState.Hovered;
					Invalidate();
				}
			}
			else if(hittype == GroupKind.CloseButton)
			{
				// Over the close button the states are swapped, and again only a change to the
				// header state invalidates.
				if(group.CloseButtonDrawState != DrawState.Hovered)
					group.CloseButtonDrawState = DrawState.Hovered;
				if(group.DrawState != DrawState.Normal)
				{
					group.DrawState = DrawState.Normal;
					Invalidate();
				}
			}

			//
			// Show Tooltips
			//
			if (this.m_bNeedToolTips)
			{
				// One ToolTip is attached to the whole control, and its text is swapped as the
				// cursor moves between groups. A group without tooltip text deactivates it, and
				// SetToolTip runs only when the text actually differs.
				if(m_ToolTip == null) m_ToolTip = new System.Windows.Forms.ToolTip();
				if (group.ToolTipText == null || group.ToolTipText.Length == 0)
				{
					m_ToolTip.Active = false;
				}
				else if (m_ToolTip.Active)
				{
					if(!m_ToolTip.GetToolTip(this).Equals(group.ToolTipText))
						m_ToolTip.SetToolTip(this, group.ToolTipText);
				}
				else
				{
					m_ToolTip.Active = true;
					m_ToolTip.SetToolTip(this, group.ToolTipText);
				}

			}
			   
			}
			else
			{
				// Outside any group, an existing tooltip is deactivated.
				if (this.m_bNeedToolTips)
				{
					if(m_ToolTip == null) m_ToolTip = new System.Windows.Forms.ToolTip();
					m_ToolTip.Active = false;
				}
			}
    
			// When the cursor has moved off the previous hot group, including into empty space,
			// that group's header and close-button states return to normal.
			if (m_pHotGroup != null && group != m_pHotGroup)
			{
				if(m_pHotGroup.CloseButtonDrawState != DrawState.Normal)
					m_pHotGroup.CloseButtonDrawState = DrawState.Normal;
				if(m_pHotGroup.DrawState != DrawState.Normal)
				{
					m_pHotGroup.DrawState = DrawState.Normal;
					Invalidate();
				}
			}
			// Entering a new group restarts the mouse timer with that group's header, clipped to
			// the client area and converted to screen coordinates, so OnMouseTimerTick can clear
			// the hover once the cursor leaves it.
			if (group != null && group != m_pHotGroup)
			{
				#region Show Delayed Animated Text
				if(m_MouseTimer.Enabled)
					StopMouseTimer();

				Rectangle r = group.HeaderBounds;
				r.Intersect(this.ClientRectangle);
				StartMouseTimer(RectangleToScreen(r));
				#endregion
			}
			// Update paints any pending invalidation now, before m_pHotGroup moves to the new
			// group, which is null when the cursor is over no group.
			Update();
			m_pHotGroup = group;
			base.OnMouseMove(e);

		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			// A release returns the control-level state to Hovered, since the cursor is still over
			// the control.
			m_DrawState = DrawState.Hovered;

			if (m_pHotGroup!= null)
			{
				Point point = Point.Empty;

				point.X = e.X;
				point.Y = e.Y;

				// The release is tested against the group recorded by the last mouse move, not
				// against a fresh lookup.
				GroupKind hittype = m_pHotGroup.HitTest(point);

				//
				// Mouse Up hit tests.
				//
				if(hittype == GroupKind.Header || hittype == GroupKind.GroupImage)
				{
					// The group toggles only when its state is not already Hovered, which is the
					// case after OnMouseDown set it to Pressed. Move, down, up on a header
					// therefore goes Hovered, Pressed, then Hovered plus toggle. With
					// AllowExpandCollapse off, the press is never recorded and the release does
					// nothing.
					if(m_pHotGroup.DrawState != DrawState.Hovered)
					{
						m_pHotGroup.DrawState = DrawState.Hovered;
						if(m_pHotGroup.AllowExpandCollapse)
						{
							Expand(m_pHotGroup,(!m_pHotGroup.Expanded));
						}
					}
				}
				else if(hittype == GroupKind.CloseButton)
				{
					// The group hides only when the press also started on its close button.
					if(m_pHotGroup.CloseButtonDrawState == DrawState.Pressed)
					{
						m_pHotGroup.CloseButtonDrawState = DrawState.Hovered;
						m_pHotGroup.Visible = false;
					}
				}
				Invalidate();
			}
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);
			// The control takes focus on every press so that keyboard navigation between groups
			// can follow.
			m_DrawState = DrawState.Pressed;

			Focus();

			if (m_pHotGroup!= null)
			{
				Point point = Point.Empty;

				point.X = e.X;
				point.Y = e.Y;
				GroupKind hittype = m_pHotGroup.HitTest(point);

				//
				// Mouse Down hit tests.
				//
				if(hittype == GroupKind.Header || hittype == GroupKind.GroupImage)
				{
					if(m_pHotGroup.AllowExpandCollapse)
					{
						if(m_pHotGroup.DrawState != DrawState.Pressed)
						{
							// The focused group moves to the pressed group only if some group was
							// already focused; a click while none is focused does not set one.
							if(m_pPrevFocusedGroup != null && m_pHotGroup != m_pPrevFocusedGroup)
							{
								m_pPrevFocusedGroup = m_pHotGroup;
							}
							m_pHotGroup.DrawState = DrawState.Pressed;
						}
					}
				}
				else if(hittype == GroupKind.CloseButton)
				{
					if(m_pHotGroup.CloseButtonDrawState != DrawState.Pressed)
					{
						m_pHotGroup.CloseButtonDrawState = DrawState.Pressed;
					}
				}
				Invalidate();
				// Accessibility clients are notified with the pressed group's index in the
				// collection.
				this.AccessibilityNotifyClients(AccessibleEvents.Focus, this.m_aTaskBarGroups.IndexOf(m_pHotGroup));
			}
			
		}
		
		protected override void OnDoubleClick(EventArgs e)
		{
			base.OnDoubleClick(e);

			if(this.AllowLabelEdit)
			{
				// EventArgs carries no coordinates, so the current cursor position is converted to
				// client coordinates instead.
				Point localCursorPos = this.PointToClient(Control.MousePosition);
				UiTaskBarGroup group = null;
				SizeMode area = HitTest(localCursorPos, ref group);

				if(area == SizeMode.Client && group != null)
				{
					GroupKind hittype = group.HitTest(localCursorPos);
					// Only a header hit starts an edit; a double-click on the group image does
					// not.
					if(hittype == GroupKind.Header)
						group.BeginEdit();
				}
			}
		}

		//
		// Change in X,Y,Width of group container
		//
		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout (e);
			// Every layout pass recomputes group bounds and the region.
			this.UpdateLayout(true);
		}

		//
		// Change in Back Color of OS
		//
		protected override void OnSystemColorsChanged(EventArgs e)
		{
			// Theme support can change at runtime, so it is read again before the painter is
			// rebuilt.
			this.m_bThemesSupported = XPThemes.IsXPThemesSupported();
			this.OnFlatStyleChanged();
			UpdateLayout(true);
			base.OnSystemColorsChanged (e);
		}

		//
		// Change in TextDirection of OS
		//
		protected override void OnRightToLeftChanged(EventArgs e)
		{
			base.OnRightToLeftChanged (e);
			UpdateLayout(true);
		}
		/// <summary>
		/// Left empty so the base event is not raised here; the BackColor setter raises it itself
		/// through base.OnBackColorChanged.
		/// </summary>
		protected override void OnBackColorChanged(EventArgs e)
		{
			//do not base call
		}
		protected override void OnDragOver(DragEventArgs e)
		{
			base.OnDragOver(e);
			if (ExpandOnHover)
			{
				UiTaskBarGroup group= null;
				Point point = Point.Empty;

				// DragEventArgs coordinates are screen-based, hence the PointToClient conversion.
				point.X = e.X;
				point.Y = e.Y;

				this.HitTest(PointToClient(point),ref group);

				if (group != null)
				{	
					// The timer restarts only when it is idle or the drag has moved to another
					// group. Hovering over the same group leaves it running, so it fires one
					// second after the drag first reached that group.
					if(m_SlideTimer.Enabled == false || group != m_DragPreviewGroup)
					{
						m_SlideTimer.Stop();
						m_DragGroupScreenRect = RectangleToScreen(group.Bounds);
						m_DragPreviewGroup = group;
						m_SlideTimer.Start();
					}
				}
			}
		}
		protected override bool IsInputKey(Keys keyData)
		{
			// Down, Tab and Ctrl+Tab are claimed as input keys while there is a next group or the
			// focused group's hosted control can take focus. Down is claimed in every case; at the
			// end, the Tab keys go back to normal dialog handling.
			if (keyData == Keys.Down || keyData == (Keys.Control | Keys.Tab) || keyData == Keys.Tab)
			{
				UiTaskBarGroup tbgroup = FindNextGroup();
				if (tbgroup != null)
					return true;
				if ((m_pPrevFocusedGroup != null)&&(m_pPrevFocusedGroup.HostedControl != null)&&(m_pPrevFocusedGroup.HostedControl.CanSelect))
					return true;
				return keyData == Keys.Down;
			}
			// The backward keys mirror the forward ones: they are claimed while a previous group
			// exists, and Up is claimed in every case.
			if (keyData == Keys.Up || keyData == (Keys.Control | Keys.Shift | Keys.Tab) || keyData == (Keys.Shift | Keys.Tab))
			{
				UiTaskBarGroup tbgroup = FindPreviousGroup();
				if (tbgroup != null)
					return true;
				return keyData == Keys.Up;
			}
			// Enter and Space are always claimed so OnKeyUp can toggle the focused group.
			if (keyData == Keys.Enter || keyData == Keys.Space)
				return true;
			return base.IsInputKey(keyData);
		
		}
		protected override void OnKeyDown(KeyEventArgs e)
		{
			switch(e.KeyCode)
			{
				case Keys.Down:
					// Down first enters the focused group's hosted control when it can take focus,
					// and only otherwise moves to the next group.
					if((m_pPrevFocusedGroup != null)&&(m_pPrevFocusedGroup.HostedControl != null)&&(m_pPrevFocusedGroup.HostedControl.CanSelect))
					{
						m_pPrevFocusedGroup.HostedControl.Select();
						e.Handled = true;
						return;
					}
					UiTaskBarGroup tbgroup = FindNextGroup();
					if(tbgroup != null)
					{
						FocusedGroup = tbgroup;
					}

					e.Handled = true;
					break;
				case Keys.Tab:
				// The Tab case also receives Shift+Tab, whose key code is Tab. Backward, it
				// prefers the previous group's hosted control over that group's header; forward,
				// it prefers the focused group's own hosted control over the next header.
				if (e.Shift)
				{
					UiTaskBarGroup pTb = FindPreviousGroup();
					if(pTb != null)
					{
						if(pTb.HostedControl != null && pTb.HostedControl.CanSelect)
						{
							pTb.HostedControl.Select();
							e.Handled = true;
							return;
						}
						this.FocusedGroup = pTb;
					}
				}
				//if next TaskBar.HostItem is valid select it
				else if ((m_pPrevFocusedGroup != null)&&(m_pPrevFocusedGroup.HostedControl != null)&&(m_pPrevFocusedGroup.HostedControl.CanSelect))
				{
					m_pPrevFocusedGroup.HostedControl.Select();
					e.Handled = true;
					return;
				}
				else
				{	//check if the next area is a TaskBar
					UiTaskBarGroup pTb = FindNextGroup();
					if(pTb != null)
					{
						this.FocusedGroup = pTb;
					}
				}
				e.Handled = true;
				break;
				case Keys.Up:
				{
					// Up enters the previous group's hosted control when it can take focus, and
					// otherwise focuses that group's header.
					UiTaskBarGroup pTb = FindPreviousGroup();
					if(pTb != null)
					{
						if(pTb.HostedControl != null && pTb.HostedControl.CanSelect)
						{
							pTb.HostedControl.Select();
							e.Handled = true;
							return;
						}
						this.FocusedGroup = pTb;
					}
					e.Handled = true;
					break;
				}


			}


			// The base handler runs only when no early return selected a hosted control.
			base.OnKeyDown (e);
		}
		protected override void OnKeyUp(KeyEventArgs e)
		{
			// Enter or Space on a focused group toggles it, with animation, and the base handler
			// is skipped.
			if (e.KeyData == Keys.Space || e.KeyData == Keys.Enter)
			{
				if (m_pPrevFocusedGroup != null)
				{
					this.Expand(m_pPrevFocusedGroup,!(m_pPrevFocusedGroup.Expanded));
					return;
				}
			}

			base.OnKeyUp(e);
		}
		/// <summary>
		/// Returns the index of the first group whose hosted control has or contains focus, or -1
		/// when focus is in no hosted control.
		/// </summary>
		private int FindFocusControl()
		{
			int count = m_aTaskBarGroups.Count;
			UiTaskBarGroup group = null;
			for (int i = 0; i < count; i++)
			{
				group = m_aTaskBarGroups[i];
				if (group.HostedControl != null)
				{
					if (group.HostedControl.Focused || group.HostedControl.ContainsFocus)
						return i;
				}
			}
			return -1;
		}
		protected override bool ProcessTabKey(bool forward)
		{
			// When the taskbar itself has focus, returning false leaves Tab to IsInputKey and
			// OnKeyDown.
			if(this.Focused == true)return false;

			int groupFocused = FindFocusControl();

			if (groupFocused >= 0 && m_aTaskBarGroups[groupFocused] != null && m_aTaskBarGroups[groupFocused].HostedControl != null)
			{
				// While the next control in tab order is still inside the same hosted control,
				// default tab handling moves within it.
				Control c = m_aTaskBarGroups[groupFocused].HostedControl.GetNextControl(this,forward);
				if (m_aTaskBarGroups[groupFocused].HostedControl.Contains(c))
				{
					return base.ProcessTabKey (forward);
				}
			}

			// Leaving a hosted control forward focuses the next group's header; from the last
			// group, or from no group, false passes Tab on to the container. Backward focuses the
			// header of the group that owns the control: Shift+Tab out of group 2's control lands
			// on group 2.
			if (forward)
			{
				if (groupFocused == -1 || (groupFocused + 1) >= m_aTaskBarGroups.Count)
					return false;
				this.Focus();
				FocusedGroup = this.m_aTaskBarGroups[groupFocused+1];
			}
			else
			{
				if (groupFocused < 0)
					return false;
				this.Focus();
				FocusedGroup = this.m_aTaskBarGroups[groupFocused];
				return true;
			}
			return true;
		}

		protected override bool ProcessDialogKey(Keys k)
		{
			// Down and Up pressed inside a hosted control move to a group header, following the
			// same rule as leaving with Tab and Shift+Tab.
			int groupFocused = FindFocusControl();

			switch (k)
			{
				case Keys.Down:
					if (groupFocused == -1)
						return false;
					// At the last group, Down is consumed without any change.
					if ((groupFocused + 1) >= this.m_aTaskBarGroups.Count)
						return true;
					this.Focus();
					FocusedGroup = this.m_aTaskBarGroups[groupFocused+1];
					return true;
				case Keys.Up:
					if (groupFocused == -1)
						return false;
					if ((groupFocused) < 0)
						return true;
					this.Focus();
					FocusedGroup = this.m_aTaskBarGroups[groupFocused];
					return true;
			}
			return base.ProcessDialogKey (k);
		}

		protected override void Select(bool directed, bool forward)
		{
			base.Select (directed, forward);

			// When the control gains focus with no group focused, a backward directed selection
			// such as Shift+Tab enters at the last group, preferring its hosted control. Every
			// other selection focuses the first group. Visibility is not checked.
			if (m_pPrevFocusedGroup == null && m_aTaskBarGroups.Count > 0)
			{
				if(directed && !forward)
				{
					UiTaskBarGroup lastGroup = m_aTaskBarGroups[m_aTaskBarGroups.Count-1];
					if(lastGroup.HostedControl != null && lastGroup.HostedControl.CanSelect)
						lastGroup.HostedControl.Select();
					else
						FocusedGroup = lastGroup;
				}
				else
					FocusedGroup = m_aTaskBarGroups[0];
			}

		}
		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus (e);
			// Losing focus clears the focused group and repaints.
			if (m_pPrevFocusedGroup != null)
			{
				m_pPrevFocusedGroup = null;
				Invalidate();
			}
		}

		protected override void WndProc(ref System.Windows.Forms.Message msg)
		{
			// For the first of these messages, only ActiveControl is cleared; the base handler is
			// not called.
			if (msg.Msg == 0x7)
			{
				this.ActiveControl = null;
			}
			else if (msg.Msg == 0x114)
			{
				// The next two messages are dropped when AutoScroll is off; otherwise the layout
				// runs before the base handler processes them.
				if (!AutoScroll)
					return;
				UpdateLayout(true);
				base.WndProc(ref msg);
			}
			else if (msg.Msg == 0x115)
			{
				if (!AutoScroll)
					return;
				UpdateLayout(true);
				base.WndProc(ref msg);
			}
			else if (msg.Msg == 0x020A)
			{
				// For this message, the base handler runs first and the layout follows, so the
				// layout sees the updated scroll position.
				base.WndProc(ref msg);
				UpdateLayout(true);
			}
			else
				base.WndProc (ref msg);
		}
		#endregion
		#region SlideTimer
		private void OnSlideTimerTick(object sender, EventArgs e)
		{
			// One-shot: the timer stops on every tick. The group expands, without animation, only
			// if the cursor is still over the bounds recorded when the timer started, and the drag
			// state is cleared either way.
			m_SlideTimer.Stop();
			if(m_DragGroupScreenRect.Contains(System.Windows.Forms.Control.MousePosition) &&
				m_DragPreviewGroup != null)
			{
				m_DragPreviewGroup.Expanded = true;
			}
			m_DragGroupScreenRect = Rectangle.Empty;
			m_DragPreviewGroup = null;
		}
		#endregion
		#region Public Methods
		/// <summary>
		/// Takes client coordinates and returns null outside the client area or in the gaps between
		/// visible groups.
		/// </summary>
		public UiTaskBarGroup GroupAtPoint(Point point)
		{
			UiTaskBarGroup grp = null;

			HitTest(point, ref grp);

			return grp;
		}
		#endregion
		#region TaskBar Group hit testing, layout and drawing.
        internal UiTaskBarGroup FocusedGroup
		{
			get
			{
				return m_pPrevFocusedGroup;
			}
			set
			{
				// The repaint is requested before the assignment so the old and the new focused
				// group both redraw. Assigning null sends no accessibility notification.
				Invalidate();
				m_pPrevFocusedGroup = value;
				if (m_pPrevFocusedGroup != null)
				{
					this.AccessibilityNotifyClients(AccessibleEvents.Focus, this.m_aTaskBarGroups.IndexOf(m_pPrevFocusedGroup));
				}
			}
		}
		/// <summary>
		/// Returns the group after the focused one by index, or null when no group is focused, the
		/// group is not in the collection, or it is the last one. Hidden groups are not skipped.
		/// </summary>
		private UiTaskBarGroup FindNextGroup()
		{
			int ind = -1;
			if (m_pPrevFocusedGroup != null)
				ind = m_aTaskBarGroups.IndexOf(m_pPrevFocusedGroup);
			if (ind == -1)
				return null;
			int startIndex = ind;
			ind++;
			if (ind >= m_aTaskBarGroups.Count)
				return null;
			if (startIndex != ind)
				return m_aTaskBarGroups[ind];		
			return null;
		}
		/// <summary>
		/// Same rules as FindNextGroup, going backward: null at index 0.
		/// </summary>
		private UiTaskBarGroup FindPreviousGroup()
		{
			int ind = -1;
			if (m_pPrevFocusedGroup != null)
				ind = m_aTaskBarGroups.IndexOf(m_pPrevFocusedGroup);
			if (ind == -1)
				return null;
			int startIndex = ind;
			ind--;
			if (ind < 0)
				return null;
			if (startIndex != ind)
				return m_aTaskBarGroups[ind];		
			return null;
		}

		/// <summary>
		/// OutsideClient means the point is outside the client rectangle; Client means it hit a
		/// visible group, returned in group; InsideClient means empty client space. Where visible
		/// groups overlap, the first in collection order wins.
		/// </summary>
		internal SizeMode HitTest(Point point, ref UiTaskBarGroup group)
		{
			group = null;
			if (!ClientRectangle.Contains(point))
				return SizeMode.OutsideClient;

			int count = m_aTaskBarGroups.Count;
			for (int i = 0; i < count; i++)
			{
				UiTaskBarGroup _group = m_aTaskBarGroups[i];
				if (_group.Visible && _group.Bounds.Contains(point))
				{
					group = _group;
					return SizeMode.Client;
				}
			}
			return SizeMode.InsideClient;
		}

		/// <summary>
		/// This method will manage the layout of the groups withing this container.
		/// 
		/// Group size, Group Position, Groups within a column/row
		/// </summary>
		/// <param name="invalidate">True to invalidate this region</param>
		internal void LayoutVerticalGroups(bool invalidate)
		{
			int count = m_aTaskBarGroups.Count;
			UiTaskBarGroup group=null;
			UiStyle style = m_tkStyle.BackgroundStyle.Normal;
			UiStyleInfo backStyleInfo=style.Info;

			UiStyleInfo selectedstyleInfo = m_tkStyle.SelectedGroupStyle.Normal.Info;
			UiStyleInfo restyleInfo = m_tkStyle.GroupStyle.Normal.Info;
			UiStyleInfo specialstyleInfo = m_tkStyle.SpecialGroupStyle.Normal.Info;
			UiStyleInfo selectedSpecialstyleInfo = m_tkStyle.SelectedSpecialGroupStyle.Normal.Info;

			//set starting bounds
			int x = this.DockPadding.Left + backStyleInfo.ContentOffsetLeft;
			int y = this.DockPadding.Top + backStyleInfo.ContentOffsetTop;
			// In vertical layout a column is a vertical strip and this value is one cell's height:
			// the client height minus padding, content offsets and the gaps between cells, divided
			// by Columns. For Height 400, no padding or offsets, 2 cells and Spacing.Y 10: (400 -
			// 10) / 2 = 195, using integer division.
			int columnWidth = ((Height - (this.DockPadding.Top + this.DockPadding.Bottom) - (backStyleInfo.ContentOffsetTop+backStyleInfo.ContentOffsetBottom)) - ((m_nColumns-1)*this.m_Spacing.Y))/m_nColumns;
			// Passed as the proposed width. The strip advance uses the Bounds the group reports
			// back, not this value.
			int rowHeight = 100;
			
			// Shared by every group's layout call and disposed after the loop.
			Graphics gc = this.CreateGraphics();
			// One-based index of the next free cell in the current strip.
			int ccount = 1;
			bool bGrouplayoutChange = false;

			int maxWidth = 0;
			UiStyleInfo localstyleInfo;


			for (int i = 0; i < count; i++)
			{
				group = m_aTaskBarGroups[i];
				
				if (group.Visible == false)
					continue;

				if(group.Special)
				{
					if(group.Expanded)
						localstyleInfo = selectedSpecialstyleInfo;
					else
						localstyleInfo = specialstyleInfo;
				}
				else if(group.Expanded)
				{
					localstyleInfo = selectedstyleInfo;
				}
				else
				{
					localstyleInfo = restyleInfo;
				}
			
				//check if we need to start drawing a new row
				//and not on the first column
				if (ccount > 1 && ccount+group.ColumnSpan-1 > m_nColumns)
				{
					ccount = 1;
					// The next strip starts back at the top, shifted right by the widest group of
					// the previous strip plus Spacing.X.
					y = this.DockPadding.Top + backStyleInfo.ContentOffsetTop;
					x = x + maxWidth;
					maxWidth = 0;
					x += m_Spacing.X;

				}
				else
				{
					y = this.DockPadding.Top + backStyleInfo.ContentOffsetTop + ((columnWidth+m_Spacing.Y)*(ccount-1));
				}
				
				Point point = Point.Empty;
				Size size = Size.Empty;
				point.X = x;
				point.Y = y;

				int span = Math.Min(group.ColumnSpan,m_nColumns);

				// A spanning group covers its cells and the gaps between them: span 2 with 195 and
				// 10 gives 195 * 2 + 10 = 400.
				size.Height = columnWidth*span + m_Spacing.Y * (span -1);
				size.Width = rowHeight;

				bGrouplayoutChange |= group.UpdateLayout(point,size, 
					gc,true,localstyleInfo);

				// Tracks the widest group in the current strip; the first group of a strip resets
				// it.
				if (ccount == 1)
					maxWidth = group.Bounds.Width;

				// Advanced by the unclamped ColumnSpan, so a clamped group still fills the rest of
				// the strip.
				ccount += group.ColumnSpan;
				if (maxWidth < group.Bounds.Width)
					maxWidth = group.Bounds.Width;
			}
			gc.Dispose();

			if (invalidate)
			{		
				// The region is a plain rectangle for the resolved WindowsXP style and a rounded
				// shape built from the background's Normal style otherwise. The style obtained
				// from SelectStyle is disposed once the region is built.
				UiStyle rgStyle = TabPainter.SelectStyle(m_tkStyle.BackgroundStyle, DrawState.Normal);
				if (LicenseChecker.ResolveFlatStyle(StyleManager, FlatStyle, m_bThemesSupported) == UiFlatStyle.WindowsXP)
					this.Region = new System.Drawing.Region(this.ClientRectangle);
				else
					this.Region = DataDynamics.Shared.Drawing.CreateRoundedRegion(this.ClientRectangle, rgStyle);

				rgStyle.Dispose();
				Invalidate();
			}
		}

		internal void UpdateLayout(bool invalidate)
		{
			// AllowUpdate turns every layout request into a no-op.
			if (!AllowUpdate)
				return;
			if(m_bUpdatingLayout)
				return;

			m_bUpdatingLayout = true;
			// Vertical layout is delegated, and the re-entrancy flag is lowered again before
			// returning.
			if (m_GroupLayout == GroupLayoutType.Vertical)
			{
				this.LayoutVerticalGroups(invalidate);
				m_bUpdatingLayout = false;
				return;
			}

			// Horizontal layout only scrolls vertically, so the horizontal scroll bar is turned
			// off.
			if (this.HScroll)
				this.HScroll = false;

			UiStyleInfo styleInfo = m_tkStyle.BackgroundStyle.Normal.ResolvedStyle.Info;

			UiStyleInfo selectedstyleInfo = m_tkStyle.SelectedGroupStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo restyleInfo = m_tkStyle.GroupStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo specialstyleInfo = m_tkStyle.SpecialGroupStyle.Normal.ResolvedStyle.Info;
			UiStyleInfo selectedSpecialstyleInfo = m_tkStyle.SelectedSpecialGroupStyle.Normal.ResolvedStyle.Info;


			int count = m_aTaskBarGroups.Count;

			UiTaskBarGroup group = null;

			if(AutoScroll)
				m_PrevScrollPos = this.AutoScrollPosition.Y;
			else
				m_PrevScrollPos = 0;


			//set starting bounds
			int x = this.DockPadding.Left + styleInfo.ContentOffsetLeft;
			// Starting y includes the scroll position, which is zero or negative, so scrolled
			// content is laid out above the visible top.
			int y = this.DockPadding.Top + m_PrevScrollPos + styleInfo.ContentOffsetTop;
			// Cell width is the display width minus content offsets and the gaps between cells,
			// divided by Columns. For 300 px, no offsets, 2 columns and Spacing.X 10: (300 - 10) /
			// 2 = 145.
			int columnWidth = ((DisplayRectangle.Width - (styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight)) - ((m_nColumns-1)*this.m_Spacing.X))/m_nColumns;
			int rowHeight = 100;
			
			Graphics gc = this.CreateGraphics();
			int ccount = 1;
			bool bGrouplayoutChange = false;

			int maxHeight = 0;
			// Tracks the bottom of the content in scrolled coordinates, for AutoScrollMinSize.
			int maxBounds = y;
			UiStyleInfo localstyleInfo;


			for (int i = 0; i < count; i++)
			{
				group = m_aTaskBarGroups[i];
				
				if (group.Visible == false)
					continue;

				if(group.Special)
				{
					if(group.Expanded)
						localstyleInfo = selectedSpecialstyleInfo;
					else
						localstyleInfo = specialstyleInfo;
				}
				else if(group.Expanded)
				{
					localstyleInfo = selectedstyleInfo;
				}
				else
				{
					localstyleInfo = restyleInfo;
				}
			
				//check if we need to start drawing a new row
				//and not on the first column
				if (ccount > 1 && ccount+group.ColumnSpan-1 > m_nColumns)
				{
					ccount = 1;
					x = this.DockPadding.Left + styleInfo.ContentOffsetLeft;
					// The next row starts below the tallest group of the current row plus
					// Spacing.Y.
					y = y + maxHeight;
					maxBounds = maxBounds + maxHeight + m_Spacing.Y;
					maxHeight = 0;
					y += m_Spacing.Y;

				}
				else
				{
					// A group placed in the current row starts at column ccount: with 145 and 10,
					// column 2 starts at 155 past the left edge.
					x = this.DockPadding.Left + styleInfo.ContentOffsetLeft + ((columnWidth+m_Spacing.X)*(ccount-1));
				}
				
				Point point = Point.Empty;
				Size size = Size.Empty;
				point.X = x;
				point.Y = y;

				int span = Math.Min(group.ColumnSpan,m_nColumns);

				// A spanning group covers its columns and the gaps between them.
				size.Width = columnWidth*span + m_Spacing.X * (span -1);
				size.Height = rowHeight;

				bGrouplayoutChange |= group.UpdateLayout(point,size, 
					gc,false,localstyleInfo);

				if (ccount == 1)
					maxHeight = group.Bounds.Height;

				ccount += group.ColumnSpan;
				if (maxHeight < group.Bounds.Height)
					maxHeight = group.Bounds.Height;
			}
			maxBounds = maxBounds + maxHeight + this.DockPadding.Bottom;

			if(AutoScroll)
			{
				// Subtracting the (negative) scroll position gives the unscrolled content height.
				// With the view scrolled by 50, maxBounds 550 and no top offset, the height is 550
				// - (-50) = 600.
				Size clientSize = new Size(columnWidth, maxBounds - m_PrevScrollPos);
				if(!AutoScrollMinSize.Equals(clientSize))
				{
					// The guard is lowered during the assignment so a layout it raises is not
					// swallowed. That nested pass computes the same size and does not assign
					// again.
					m_bUpdatingLayout = false;
					AutoScrollMinSize = clientSize;
					m_bUpdatingLayout = true;
				}
			}
			gc.Dispose();

			if (invalidate)
			{	
				Invalidate();
				UiStyle rgStyle = TabPainter.SelectStyle(m_tkStyle.BackgroundStyle, DrawState.Normal);
				// The region covers the full control size at the client origin. It is a plain
				// rectangle for WindowsXP or while the vertical scroll bar shows, and rounded
				// otherwise.
				Rectangle rc = this.Bounds;
				rc.Location = this.ClientRectangle.Location;
				if (LicenseChecker.ResolveFlatStyle(StyleManager, FlatStyle, m_bThemesSupported) == UiFlatStyle.WindowsXP || 
					(AutoScroll && this.VScroll))
					this.Region = new System.Drawing.Region(rc);
				else
					this.Region = DataDynamics.Shared.Drawing.CreateRoundedRegion(rc, rgStyle);

				rgStyle.Dispose();
			}

			m_bUpdatingLayout = false;
		}

		/// <summary>
		/// Removes every child control that is not the hosted control of some group, then
		/// relayouts. The loop runs backward so that removing a control does not shift the indices
		/// still to be visited. A child that several groups host is kept.
		/// </summary>
		internal void RemoveUnusedControls()
		{
			Control c = null;
			int count = m_aTaskBarGroups.Count;
			bool bRemove = true;
			
			{
				for (int i = this.Controls.Count - 1; i >= 0; i--)
				{
					c = this.Controls[i];
					bRemove = true;
					for (int j = 0; j < count; j++)
					{
						UiTaskBarGroup g = m_aTaskBarGroups[j];

						if (g.HostedControl != null && g.HostedControl.Equals(c))
						{
							bRemove = false;
							break;
						}

					}
					if (bRemove)
					{
						Controls.Remove(c);
						
						// In design mode the removed control is also destroyed through the
						// designer host, so it leaves the design surface and its serialized code.
						// The host reference is dropped in every case.
						if (this.Site != null && this.Site.DesignMode)
						{
							IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
							if (host != null)
							{
								try
								{
									host.DestroyComponent(c);
								}
								catch(Exception e)
								{
									throw e;
								}
								finally
								{
									host=null;
								}
							}
						}
					}
				}
			}
			UpdateLayout(true);
		}

		private void StartMouseTimer(Rectangle rc)
		{
			//
			//  Start the timer 
			//
			m_MouseTimer.Start();
			// Both lines run on the UI thread, and a Windows Forms timer ticks through the message
			// loop, so no tick can see the old rectangle after Start.
			m_rcMouseTimer = rc;
		}
		private void StopMouseTimer()
		{
			//
			// Stop it from calling tick()
			//
			m_MouseTimer.Stop();
		}

		/// <summary>
		/// While the cursor is inside the header rectangle a tick does nothing. Once the cursor
		/// leaves it, the timer stops and the hot group is reset and forgotten. This also catches
		/// the cursor leaving the control, which brings no further mouse move over a group.
		/// </summary>
		private void OnMouseTimerTick(object sender, EventArgs e)
		{
			//
			// if we aren't currently within the given rectangle.
			//
			if (!m_rcMouseTimer.Contains(Control.MousePosition))
			{
				m_MouseTimer.Stop();
				//
				//	Turn off animated text diplay and repaint.
				//
				if(m_pHotGroup != null)
				{
					if(m_pHotGroup.DrawState != DrawState.Normal)
					{
						m_pHotGroup.DrawState = DrawState.Normal;
						Invalidate(); 
					}
					m_pHotGroup = null;
				}
				return;
			}
		}

		internal void BeginLabelEdit(UiTaskBarGroup group)
		{
			if (group == null)
				return;

			// The edit group is recorded before LabelEditing is raised, and stays recorded when
			// the edit is cancelled.
			this.m_pEditGroup = group;
            
			UiTaskBarEditEventArgs e = new UiTaskBarEditEventArgs(group, group.Text);
			OnLabelEditing(e);

			if (e.CancelEdit)
				return;

			this.m_txtbox = new TextBox();
			m_txtbox.BorderStyle = System.Windows.Forms.BorderStyle.None;
			m_txtbox.KeyDown +=new KeyEventHandler(OnTextBoxKeyDown);
			m_txtbox.Leave +=new EventHandler(OnTextBoxLeave);
			m_txtbox.LostFocus +=new EventHandler(OnTextBoxLeave);
			m_txtbox.Parent = this;
			// The borderless text box covers the group's text bounds with a minimum of 20 x 20:
			// text bounds of 12 x 14 give a 20 x 20 box.
			m_txtbox.SetBounds(group.TextBounds.X, group.TextBounds.Y, Math.Max(20,group.TextBounds.Width), Math.Max(20,group.TextBounds.Height));
			m_txtbox.Text = group.Text;
			m_txtbox.Focus();
			m_txtbox.SelectAll();

			if(m_EditMessageFilter == null)
				m_EditMessageFilter = new EditMessageFilter(this);
			// The filter is added again for every edit and removed in CommitLabelEdit, so clicks
			// anywhere in the application end the edit.
			System.Windows.Forms.Application.AddMessageFilter(m_EditMessageFilter);
		}
		internal void EndLabelEdit(bool cancel)
		{
			CommitLabelEdit(this.m_pEditGroup, cancel);
		}

		internal void CommitLabelEdit(UiTaskBarGroup group, bool cancel)
		{
			if (group == null)
				return;

			// LabelEdited receives the typed text. Either the handler or the caller can cancel,
			// and on success the stored text is e.Label, which a handler may have replaced.
			UiTaskBarEditEventArgs e = new UiTaskBarEditEventArgs(group, this.m_txtbox.Text);
			OnLabelEdited(e);

			if (e.CancelEdit)
				cancel = true;

			if(!cancel)
				group.Text = e.Label;

			// The handlers are removed before Dispose, so focus events raised while the text box
			// is being destroyed do not call back into this method with m_txtbox already null.
			this.m_txtbox.KeyDown -= new KeyEventHandler(OnTextBoxKeyDown);
			this.m_txtbox.Leave -= new EventHandler(OnTextBoxLeave);
			this.m_txtbox.LostFocus -= new EventHandler(OnTextBoxLeave);

            this.m_txtbox.Dispose();
			this.m_txtbox = null;

			System.Windows.Forms.Application.RemoveMessageFilter(m_EditMessageFilter);
		}
		/// <summary>
		/// The raisers are protected virtual so derived controls can intercept the events; each
		/// checks for null first because an event with no subscribers has no delegate to call.
		/// </summary>
		protected virtual void OnLabelEdited(UiTaskBarEditEventArgs e)
		{
			if (this.LabelEdited != null)
			{
				LabelEdited(this, e);
			}
		}
		protected virtual void OnLabelEditing(UiTaskBarEditEventArgs e)
		{
			if (this.LabelEditing != null)
			{
				LabelEditing(this, e);
			}
		}
		protected virtual void OnGroupExpandCollapse(UiTaskBarEventArgs e)
		{
			if (this.GroupExpandCollapse != null)
			{
				GroupExpandCollapse(this, e);
			}
		}

		/// <summary>
		/// Internal entry point that wraps the group in UiTaskBarEventArgs and raises
		/// GroupExpandCollapse.
		/// </summary>
		internal void RaiseGroupExpandCollapse(UiTaskBarGroup group)
		{
			this.OnGroupExpandCollapse(new UiTaskBarEventArgs(group));
		}

		/// <summary>
		/// Leaving the box or losing focus commits the edit, with no cancel.
		/// </summary>
		private void OnTextBoxLeave(object sender, EventArgs e)
		{
			this.CommitLabelEdit(this.m_pEditGroup, false);
		}

		private void OnTextBoxKeyDown(object sender, KeyEventArgs e)
		{
			// Escape cancels and Enter commits; both mark the key handled. Other keys go to the
			// text box.
			switch(e.KeyCode)
			{
				case Keys.Escape:
					e.Handled = true;
					CommitLabelEdit(this.m_pEditGroup, true);
					break;
				case Keys.Enter:
					e.Handled = true;
					CommitLabelEdit(this.m_pEditGroup, false);
					break;
			}
		}

		/// <summary>
		/// Message filter active only during a label edit. It holds the taskbar so it can reach the
		/// private text box and end the edit.
		/// </summary>
		private class EditMessageFilter : IMessageFilter
		{
			UiTaskBar taskBar;

			public EditMessageFilter (UiTaskBar taskBar)
			{
				this.taskBar = taskBar;
			}

			public bool PreFilterMessage(ref System.Windows.Forms.Message m) 
			{
				// 513 is WM_LBUTTONDOWN. Any left click outside the edit text box commits the edit
				// that is in progress, and the message is still passed on.
				if (m.Msg == 513 && (this.taskBar.m_txtbox == null || m.HWnd != this.taskBar.m_txtbox.Handle))
				{
					this.taskBar.EndLabelEdit(false);
				}
				return false;
			}
		}

		#endregion
	}
}
