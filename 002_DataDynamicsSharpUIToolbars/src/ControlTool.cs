/*
 * Hosts a Windows Forms control inside a toolbar tool and keeps the real control's size, position,
 * parent and visibility in step with the tool's layout. CalcSize derives the tool's DockSize from
 * the control (or the control's width from DockSize), SetLocation, SetPopupWidth and SetSpringSize
 * compute ControlBounds, and Draw finally pushes ControlBounds onto the control with SetBounds.
 * UpdateControlState reparents the control to a floating form, popup form or dock, depending on
 * where the band lives. On left or right docks, unless VerticalDisplay is Stretch, the control is
 * hidden and a lazily created ButtonTool answers for size, location, drawing, hit testing and
 * state. Layout is persisted as key-tagged binary records ending in 4095, or as XML attributes.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	//------------------------------------------------------------------------------
	// DataDynamics.SharpUI.Toolbars.ControlTool
	//
	/// <summary>
	/// A concrete Tool for hosting a control on a toolbar
	/// </summary>
	//------------------------------------------------------------------------------
	/// <seealso cref="Tool"/>
	[System.ComponentModel.DefaultProperty("Control")]
	public class ControlTool : Tool, ISpringSizable
	{
		/// <summary>
		/// The hosted control. Null means the tool only reserves placeholder space and skips all
		/// control positioning.
		/// </summary>
		protected System.Windows.Forms.Control HostedControl = null;
		/// <summary>
		/// Tool size when not springing. CalcSize computes it from the control plus margins and
		/// text, the Size setter writes it in Content mode, and it is saved and loaded with the
		/// layout.
		/// </summary>
		protected System.Drawing.Size DockSize = System.Drawing.Size.Empty;
		protected AutoSizeTypes AutoSizeValue = AutoSizeTypes.Content;
		/// <summary>
		/// Size reported while IsSpring is true. CalcSize resets it to DockSize, SetSpringSize
		/// replaces its width with the band's spring width, and MinimumSize overwrites its height.
		/// </summary>
		protected System.Drawing.Size SpringSize2 = System.Drawing.Size.Empty;
		/// <summary>
		/// Bounds applied to the hosted control in Draw, in the coordinates of the control's
		/// parent. Because it is a field, its members are assigned in place throughout the layout
		/// code.
		/// </summary>
		protected System.Drawing.Rectangle ControlBounds = System.Drawing.Rectangle.Empty;
		/// <summary>
		/// Natural control size kept apart from spring stretching. It is not updated while
		/// springing, so it can restore the control when AutoSize leaves Spring and it sizes the
		/// tool in CalcSize.
		/// </summary>
		protected System.Drawing.Size ControlSize = System.Drawing.Size.Empty;
		protected VerticalDisplayTypes VerticalDisplayMode = VerticalDisplayTypes.Hide;
		protected ButtonTool VerticalButton = null;
		private System.Drawing.Image image = null;
		/// <summary>
		/// When true, every visibility calculation in this class hides the control regardless of
		/// the tool's and band's own visibility.
		/// </summary>
		protected bool HideControl = false;

		/// <summary> 
		/// Creates a new instance of a ControlTool 
		/// </summary>
		public ControlTool()
		{
			DockSize = System.Drawing.Size.Empty;
			ControlBounds = System.Drawing.Rectangle.Empty;
			ControlSize = System.Drawing.Size.Empty;
		}

		/// <summary> 
		/// Creates a copy of the specified ControlTool for the given band and name
		/// </summary>
		internal ControlTool(ControlTool tool, Band band, string name) : base(tool, band, name)
		{
			// The copy refers to the same control instance as the source. ControlBounds is read
			// from that control's current bounds rather than copied from the source tool.
			DockSize = tool.DockSize;
			HostedControl = tool.HostedControl;

			if (HostedControl != null)
				ControlBounds = HostedControl.Bounds;
			else
				ControlBounds = System.Drawing.Rectangle.Empty;

			ControlSize = ControlBounds.Size;
		}

		/// <summary>  
		///  Implements ICloneable.Clone().  Provides the ability to copy a Tool,  
		///  including the Tools property values and its children for use with  
		///  adding new tool instances to a toolbar 
		/// </summary> 
		public override Tool Clone()
		{
			// The clone stays on the same band, gets an empty name and shares the hosted control,
			// as the copy constructor does.
			return new ControlTool(this, ParentBand, string.Empty);
		}

		/// <summary>
		/// Gets or sets the Control that is hosted on this Tool.
		/// </summary>
		/// <remarks>
		/// If the specified control is already in use on another ControlTool, the control will first
		/// be removed from the other ControlTool, then added to this ControlTool.
		/// </remarks>
		/// <seealso cref="AutoSize"/>
		[System.ComponentModel.TypeConverter("DataDynamics.SharpUI.Toolbars.Design.ControlToolControlConverter, SharpUI.Toolbars.Design")]
		[System.ComponentModel.DefaultValue(null)]
		[System.ComponentModel.Description("Gets or sets the Control that is hosted on this Tool.")]
		[System.ComponentModel.Localizable(true)]
		public virtual System.Windows.Forms.Control Control
		{
			get
			{
				return HostedControl;
			}
			set
			{
				// The block runs only when a different control (or null) is assigned. Lines after
				// it run on every assignment, so setting the same control again still re-runs
				// UpdateControlState.
				if (this.HostedControl != value)
				{
					if (HostedControl != null)
					{
						// Removing freshly created delegates works because delegate equality
						// compares target and method, so these undo the subscriptions made when
						// the control was attached.
						HostedControl.Resize -= new System.EventHandler(OnControlResize);
						HostedControl.MouseMove -= new System.Windows.Forms.MouseEventHandler(OnControlMouseMove);
						HostedControl.GotFocus -= new System.EventHandler(OnControlGotFocus);
						HostedControl.LostFocus -= new System.EventHandler(OnControlLostFocus);
						HostedControl.Disposed -= new System.EventHandler(OnControlDisposed);
						// The old control is reparented to the toolbar manager's parent so it
						// leaves the dock, floating form or popup this tool had put it in.
						if (ParentBand != null && ParentBand.UiToolbarManager != null && ParentBand.UiToolbarManager.Parent != null)
							HostedControl.Parent = ParentBand.UiToolbarManager.Parent;
					}

					this.HostedControl = value;

					if (this.HostedControl != null)
					{
						// The tool takes its initial layout size from wherever the new control
						// currently sits.
						ControlBounds = HostedControl.Bounds;
						HostedControl.Resize += new System.EventHandler(OnControlResize);
						HostedControl.MouseMove += new System.Windows.Forms.MouseEventHandler(OnControlMouseMove);
						HostedControl.GotFocus += new System.EventHandler(OnControlGotFocus);
						HostedControl.LostFocus += new System.EventHandler(OnControlLostFocus);
						HostedControl.Disposed += new System.EventHandler(OnControlDisposed);
					}
					else
						ControlBounds = System.Drawing.Rectangle.Empty;

					ControlSize = ControlBounds.Size;

					this.NeedsCalcSize = true;
					this.NeedsInvalidate = true;
					this.dirtyFlag = true;
					this.Refresh();
				} 
				// Re-hosts the control under the band's current container and recomputes its
				// visibility.
				UpdateControlState();
				this.NeedsCalcSize = true;
			}
		}

		/// <summary>
		/// Gets or sets if this Tool will size itself to hold it's Control, spring (fit in the remaining area of it's band) or none (neither)
		/// </summary>
		/// <remarks>
		/// The ControlTool will size itself to hold it's Control, spring (fit in the remaining area of it's band)
		/// or none (not at all). When AutoSize is Spring on a docked and/or horizontal row, the Tool will
		/// be the last Tool stretched to fit in remaining space on the docked horizontal row with all other
		/// Tools in respect to this last Tool in this order:  ControlTool, ComboBoxTool, DropDownEditTool. If multiple
		/// Tools are specified as Spring, only the last Tool will be stretch to fill the remaining empty space.
		/// </remarks>
		[System.ComponentModel.Localizable(true)]
		[System.ComponentModel.Description("Gets or sets if this Tool will size itself to hold it's Control, spring (fit in the remaining area of it's band) or none (neither)")]
		[System.ComponentModel.DefaultValue(AutoSizeTypes.Content)]
		public AutoSizeTypes AutoSize
		{
			get
			{
				return AutoSizeValue;
			}
			set
			{
				if (this.AutoSizeValue != value)
				{
					this.AutoSizeValue = value;
					// Switching to Content or None puts the control back to its remembered natural
					// size, undoing any width that spring layout had given it.
					if (HostedControl != null && AutoSizeValue != AutoSizeTypes.Spring)
						HostedControl.Size = ControlSize;
					this.NeedsCalcSize = true;
					this.NeedsInvalidate = true;
					this.dirtyFlag = true;
					this.Refresh();
				}
			}
		}


		/// <summary>
		/// Gets or sets how a ControlTool will display when on a vertical dock area.
		/// </summary>
		/// <remarks>
		/// For usability reasons, it is not desirable in SharpUI to host a control on a
		/// vertically-docked toolbar.
		/// <p>
		/// VerticalDisplayTypes.Hide will hide the control when it is placed on a vertically-docked toolbar.
		/// </p>
		/// <p>
		/// VerticalDisplayTypes.Button will show a button for the tool when placed on a vertically toolbar.
		/// </p>
		/// <p>
		/// VerticalDisplayTypes.Stretch will shown the tool when placed on a vertically-docked toolbar without resizing its' control.
		/// </p>
		/// </remarks>
		/// <seealso cref="DataDynamics.SharpUI.Toolbars.VerticalDisplayTypes"/>
		[System.ComponentModel.Description("Gets or sets how a ControlTool will display when on a vertical dock area.")]
		[System.ComponentModel.DefaultValue(VerticalDisplayTypes.Hide)]
		[System.ComponentModel.Localizable(true)]
		public VerticalDisplayTypes VerticalDisplay
		{
			get
			{
				return VerticalDisplayMode;
			}
			set
			{
				// There is no equality check, so even assigning the current mode forces a full
				// recalculation and refresh.
				VerticalDisplayMode = value;

				NeedsCalcSize = true;
				NeedsInvalidate = true;
				dirtyFlag = true;
				Refresh();
			}
		}

		/// <summary>
		/// Handles Control.Resize events for the Control property of the ControlTool
		/// </summary>
		protected void OnControlResize(object sender, System.EventArgs e)
		{
			if (Control == null) return;
			// Comparing whole bounds means a move also counts. Once Draw has applied ControlBounds
			// with SetBounds, the bounds match and no further refresh is queued.
			if (!Control.Bounds.Equals(ControlBounds))
			{
				ControlBounds = Control.Bounds;
				// While springing, the width comes from the band, so ControlSize is left alone to
				// keep the natural size.
				if (!((ISpringSizable)this).IsSpring)
					ControlSize = Control.Size;
				NeedsCalcSize = true;
				NeedsInvalidate = true;
				Refresh();
			}
		}

		/// <summary>
		/// Handles Control.GotFocus events for the Control property of the ControlTool
		/// </summary>
		internal void OnControlGotFocus(object sender, System.EventArgs e)
		{
			// Focus raises the tool only from Normal. Any other state is left as it is.
			if (this.State == ToolState.Normal)
				this.State = ToolState.Raised;
		}

		/// <summary>
		/// Handles Control.LostFocus events for the Control property of the ControlTool
		/// </summary>
		internal void OnControlLostFocus(object sender, System.EventArgs e)
		{
			if (this.State != ToolState.Normal)
				this.State = ToolState.Normal;
		}

		/// <summary>
		/// Handles Control.Disposed events for the Control property of the ControlTool
		/// </summary>
		private void OnControlDisposed(object sender, System.EventArgs e)
		{    
			// Only the reference is dropped, so later layout and drawing treat the tool as having
			// no control.
			this.HostedControl = null;
		}      

		/// <summary>
		/// BandDockManager sets/resets mouse events for the Control property of the ControlTool using this event handler
		/// </summary>
		internal void OnControlMouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Popup bands skip this forwarding; only bands that are not popups pass mouse moves to
			// the dock manager.
			if (ParentBand == null)
				return;
			if (ParentBand is PopupBand)
				return;
            
			System.Drawing.Point pt  = System.Drawing.Point.Empty;
			System.Drawing.Point pt1 = System.Drawing.Point.Empty;

			pt.X = e.X;
			pt.Y = e.Y;

			// The event position is relative to the hosted control. It goes to screen coordinates,
			// then to client coordinates of both the toolbar manager's parent and the control's
			// own parent, so hit testing can be done in either frame. For example, a control whose
			// origin is at screen (100,50) with e at (5,3) yields screen point (105,53).
			pt1 = HostedControl.PointToScreen(pt);
			pt  = ParentBand.UiToolbarManager.Parent.PointToClient(pt1);
			ParentBand.UiToolbarManager.BandDockManager.ProcessHitTest(ParentBand, pt, HostedControl.Parent, HostedControl.Parent.PointToClient(pt1));
		}

		/// <summary>
		/// Gets whether the control has the input focus
		/// </summary>
		protected override bool HasInputFocus
		{
			get
			{
				if (HostedControl == null)
					return false;
				return HostedControl.Focused;
			}
		}

		/// <summary>
		/// Gets whether this tool supports setting input focus on the control
		/// </summary>
		protected override bool CanFocus
		{
			get
			{
				if (HostedControl == null)
					return false;
				return HostedControl.CanFocus;
			}
		}

		/// <summary>
		/// Sets the input focus on the control hosted in this ControlTool
		/// </summary>
		protected override void SetInputFocus()
		{
			if (HostedControl != null)
			{
				// Requires ParentBand and its manager to be set whenever a control is hosted. The
				// current focus is recorded with the dock manager before it is moved. Controls
				// that cannot take focus but can be selected fall back to Select.
				ParentBand.UiToolbarManager.BandDockManager.SaveFocus();
				if (HostedControl.CanFocus)
					HostedControl.Focus();
				else if (HostedControl.CanSelect)
					HostedControl.Select();
			}
		}

		/// <summary>
		/// Generates a Click event for this ControlTool and its' Command when selecting the Tool and clicking the left mouse button.
		/// </summary>
		protected override void GenerateClick()
		{
			// The manager's click event can cancel OnClick. Even so, the adaptive counters are
			// updated and focus still moves to the control.
			bool cancel = false;
			if (ParentBand != null && ParentBand.UiToolbarManager != null)
				cancel = ParentBand.UiToolbarManager.RaiseToolClickForTool(this, GeneratedByTypes.ToolPress);

			if (!cancel)
				OnClick();

			UpdateAdaptiveCounters();
			SetInputFocus();
		}

		/// <summary>
		/// Obtains the width of the text on the Tool, in pixels, as calculated by this Tool.
		/// </summary>
		/// <param name="graphics">Graphics owner object</param>
		/// <returns>Width of text plus any other elements of the Tools internal layout being used for calculations</returns>
		protected override int GetTextWidth(System.Drawing.Graphics graphics)
		{
			// In Content mode the width is the dock width minus the style's leading and trailing
			// margins. For example, with DockSize.Width 120 and margins summing to 30 the result
			// is 90. Other modes add the text width, the control width and 4.
			if (AutoSizeValue == AutoSizeTypes.Content)
			{
				ToolbarStyles style = ParentBand.UiToolbarManager.ToolbarStyle;
				int vMargin = GetLeadingMargin(style);
				vMargin += GetTrailingMargin(style);
				return this.DockSize.Width - vMargin;
			}
			else
				return (TextArea.Width + ControlBounds.Width + 4);
		}


		/// <summary>
		/// Sets the Tool to draw using a specific width during the next calcsize, if required to calculate CaptionSize
		/// </summary>
		/// <param name="graphics">graphics device context</param>
		/// <param name="iWidth">width to use</param>
		protected override void SetPopupWidth(System.Drawing.Graphics graphics, int iWidth)
		{			
			// The width change goes into copies that are written back, while ControlBounds and
			// DockSize, being fields, are changed in place.
			System.Drawing.Rectangle rect = extraArea;
			rect.Width = iWidth;
			extraArea = rect;

			rect = borderAreaRect;
			rect.Width = iWidth;
			borderAreaRect = rect;

			ToolbarStyles style = ParentBand.UiToolbarManager.ToolbarStyle;
			int vMargin = GetVerticalMargin(style);
			int vGroupMargin = GetTrailingMargin(style);

			// In Content mode the control fills the space beside the text. In left-to-right
			// layout, with rect.Left 0, width 200, vMargin 2, TextArea.Right 60 and vGroupMargin
			// 10, the width is 200-4-70=126 and X is 200-(126+2)=72. Right-to-left puts the
			// control before the text instead.
			if (AutoSizeValue == AutoSizeTypes.Content)
			{
				//	Inverted order of MenuText and MenuControl
				if (ParentBand.UiToolbarManager.RightToLeftInternal)
					ControlBounds.Width = TextArea.Left - rect.Left - vGroupMargin;
				else
					ControlBounds.Width = rect.Right - (2 * vMargin) - (TextArea.Right + vGroupMargin);

				// The height is taken from DockSize before its width is replaced, leaving vMargin
				// above and below.
				ControlBounds.Height = DockSize.Height - (2 * vMargin);
			}
			this.DockSize.Width  = iWidth;

			//	Inverted order of MenuText and MenuControl
			if (ParentBand.UiToolbarManager.RightToLeftInternal)
				ControlBounds.X = rect.Left + vMargin;
			else
				ControlBounds.X = rect.Right - (ControlBounds.Width + vMargin);
			ControlBounds.Y = rect.Y + vMargin;
		}

		/// <summary>
		/// Positions the control in the toolbar.
		/// </summary>
		protected override void SetLocation(System.Drawing.Point pt)
		{
			if (ParentBand == null)
				return;
            
			// The stored location is always updated on change. The control is only positioned when
			// the tool is laid out horizontally.
			if (Location != pt)
			{
				locationPoint = pt;
				NeedsInvalidate = true;
			}

			// Popup bands count as horizontal. Any other band must be a DockableBand or the cast
			// throws. Left and right docks are vertical.
			bool horizontal = ParentBand is PopupBand || (((DockableBand)ParentBand).DockingArea != DockAreaTypes.Left && ((DockableBand)ParentBand).DockingArea != DockAreaTypes.Right);
			if (!horizontal && VerticalDisplayMode != VerticalDisplayTypes.Stretch)
			{
				if ((HostedControl != null) && HostedControl.Visible)
					HostedControl.Visible = false;
				if (VerticalDisplayMode == VerticalDisplayTypes.Button)
				{
					if ((VerticalButton == null))
						CreateVerticalButton();
					VerticalButton.InvokeSetLocation(pt);
				}
				return;
			}

			if (HostedControl != null)
			{
				System.Drawing.Rectangle rect = new System.Drawing.Rectangle();
				// Decides which side the caption sits on. In right-to-left layout a Far alignment
				// puts the text on the left; in left-to-right any alignment except Far does.
				bool textLeft = true;
				if (ParentBand.UiToolbarManager.RightToLeftInternal)
					textLeft = (TextAlign == ToolAlignTypes.Far);
				else
					textLeft = (TextAlign != ToolAlignTypes.Far);
				if (HostedControl != null && ParentBand != null)
				{
					bool visible = isVisible && ParentBand.Visible && InternalVisible && !HideControl;
					if (visible != HostedControl.Visible)
						HostedControl.Visible = visible;
				}
				// Path for every band except popup menus.
				if (!(ParentBand is PopupMenu))
				{    
					if (!textLeft)
						ControlBounds.X = pt.X + 2;
					else
					{
						// With the text on the left, the control is right-aligned inside the tool
						// less the style's control margin. For example, pt.X 10, width 150, margin
						// 3 and control width 100 give X 57.
						int ivMargin = GetControlMargin(ParentBand.UiToolbarManager.ToolbarStyle);
						if (((ISpringSizable)this).IsSpring)
							ControlBounds.X = pt.X + ((Size.Width - ivMargin) - ControlSize.Width);
						else
							ControlBounds.X = pt.X + ((Size.Width - ivMargin) - HostedControl.Width);
					}
					// Centres the control vertically. A tool 24 high with a 20-high control puts
					// it at pt.Y+2.
					ControlBounds.Y = pt.Y + (Size.Height - ControlSize.Height) / 2;
					
					// The X set above is final only when the text is on the right. With left text
					// the control starts 3 pixels after the text, and with no caption or icon-only
					// style it starts 1 pixel in.
					if ((Text != null) && (CaptionStyle != ToolCaptionStyles.IconOnly))
					{
						rect = textAreaRect;
						if (!textLeft)
							rect.X = ((pt.X + Size.Width) - rect.Width) - 2;
						else
						{
							rect.X = pt.X + 2;
							ControlBounds.X = rect.Right + 3;
						}
						rect.Y = pt.Y + ((Size.Height - rect.Height) / 2);
						textAreaRect = rect;
						// separatorWidth and extraSpacing come from CalcSize's accelerator
						// measurement. The segment starts extraSpacing pixels into the text and
						// lies one pixel above its bottom edge.
						if (separatorWidth > 0)
						{
							System.Drawing.Point ptStart = System.Drawing.Point.Empty;
							System.Drawing.Point ptEnd = System.Drawing.Point.Empty;
							ptStart.X = extraSpacing + rect.X;
							ptEnd.X = ptStart.X + separatorWidth;
							ptStart.Y = rect.Bottom - 1;
							ptEnd.Y = ptStart.Y;
							separatorStart = ptStart;
							separatorEnd = ptEnd;
						}
						else
						{
							separatorStart = System.Drawing.Point.Empty;
							separatorEnd = System.Drawing.Point.Empty;
						}
					}
					else
						ControlBounds.X = pt.X + 1;

					// The extra and border areas follow the tool's new top-left corner; their
					// sizes come from CalcSize.
					System.Drawing.Rectangle extraRect = this.extraArea;
					extraRect.Location = pt;
					this.extraArea = extraRect;

					System.Drawing.Rectangle borderRect = this.borderAreaRect;
					borderRect.Location = pt; 
					this.borderAreaRect = borderRect;
					
					return;
				}
				else
				{
					// Popup menu path: the highlight and border areas move with the tool first,
					// then the control and text are placed inside.
					System.Drawing.Rectangle area = this.extraArea;
					area.Location = pt;
					this.extraArea = area;
                    
					area = this.borderAreaRect;
					area.Location = pt;
					this.borderAreaRect = area;

					if (((ISpringSizable)this).IsSpring)
					{
						// A springing control is anchored to the bottom-right of the tool. With pt
						// (10,5), size 150x24 and ControlSize 100x20, X is 10+149-100=59 and Y is
						// 5+22-20+1=8.
						ControlBounds.X = (pt.X + (Size.Width - 1)) - ControlSize.Width;
						ControlBounds.Y = (pt.Y + (Size.Height - 2)) - ControlSize.Height + 1;
					}
					else if (ParentBand is PopupToolbar)
					{
						ControlBounds.X = pt.X + 1;
						ControlBounds.Y = pt.Y + 1;
					}
					
					int hMargin = 2;
					
					// Popup menus indent the text by the style's leading margin instead of the
					// default 2 pixels.
					if (ParentBand is PopupMenu)
						hMargin = GetLeadingMargin(ParentBand.UiToolbarManager.ToolbarStyle);
			
					System.Drawing.Rectangle rectText = textAreaRect;
					if ((ParentBand is PopupMenu) || textLeft)
					{
						// Right-to-left places the text against the right edge less the margin;
						// otherwise it starts at the margin.
						if (ParentBand.UiToolbarManager.RightToLeftInternal)
							rectText.X = Size.Width - hMargin - rectText.Width + pt.X;
						else
							rectText.X = pt.X + hMargin;
						rectText.Y = pt.Y + (Size.Height - rectText.Height) / 2;
						
						if (ParentBand is PopupToolbar)
						{
							// In a popup toolbar the control, extra area and border area shift
							// right past the text. A springing control keeps the X computed above.
							if (!((ISpringSizable)this).IsSpring)
								ControlBounds.X += rectText.Width + hMargin;
							
							System.Drawing.Rectangle extraRect = this.extraArea;
							extraRect.X += rectText.Width + hMargin;
							extraArea = extraRect;

							System.Drawing.Rectangle borderRect = this.borderAreaRect;
							borderRect.X += rectText.Width + hMargin;
							borderAreaRect = borderRect;
						}
					}
					else
					{
						rectText.X = pt.X + hMargin + ControlBounds.Width;
						rectText.Y = pt.Y + (Size.Height - rectText.Height) / 2;
					}
					
					textAreaRect = rectText;
					// Same accelerator segment as the toolbar path, measured against the popup
					// text rectangle.
					if (separatorWidth > 0)
					{
						System.Drawing.Point ptStart = System.Drawing.Point.Empty;
						System.Drawing.Point ptEnd = System.Drawing.Point.Empty;
						ptStart.X = extraSpacing + rectText.X;
						ptEnd.X = ptStart.X + separatorWidth;
						ptStart.Y = rectText.Bottom-1;
						ptEnd.Y = ptStart.Y;
						separatorStart = ptStart;
						separatorEnd = ptEnd;
					}
					else
					{
						separatorStart = System.Drawing.Point.Empty;
						separatorEnd = System.Drawing.Point.Empty;
					}
				}
			}
		}

		/// <summary>
		/// Returns the style's painter metric for the trailing margin, or 0 for styles not listed.
		/// GetTextWidth and SetPopupWidth use it.
		/// </summary>
		internal int GetTrailingMargin(ToolbarStyles style)
		{
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric23;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ScrollbarWidth;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.OptionsIconSpan;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric23;
				default:
					return 0;
			}
		}
        
		/// <summary>
		/// Returns the style's leading margin, or 0 for unlisted styles. It is used for text width
		/// and the popup text indent.
		/// </summary>
		protected int GetLeadingMargin(ToolbarStyles style)
		{
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric15;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ButtonMaxWidth;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.ComboHeight;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric18;
				default:
					return 0;
			}
		}
        
		/// <summary>
		/// Returns the style's vertical margin, or 0 for unlisted styles. It pads the control
		/// inside popup menus and popup-width layouts.
		/// </summary>
		protected int GetVerticalMargin(ToolbarStyles style)
		{
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric16;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.LabelPadding;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.ToolBorderWidth;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric19;
				default:
					return 0;
			}
		}

		/// <summary>
		/// Returns the style's margin around a hosted control on toolbars, or 0 for unlisted
		/// styles.
		/// </summary>
		protected int GetControlMargin(ToolbarStyles style)
		{
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric07;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.BorderWidth;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.BorderInset;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric07;
				default:
					return 0;
			}
		}
        
		internal override Band InternalBand
		{
			set
			{
				// Moving the tool to another band rehosts the control in that band's container
				// before the next size calculation.
				base.InternalBand = value;
				UpdateControlState();
				NeedsCalcSize = true;
			}
		}
        
		internal void UpdateControlState()
		{
			// Disposed or disposing controls are left untouched. Each missing piece of
			// infrastructure below hides the control instead of parenting it.
			if (HostedControl == null || HostedControl.IsDisposed || HostedControl.Disposing)
				return;
			if (ParentBand == null || ParentBand.UiToolbarManager == null)
			{
				if(HostedControl.Visible)
					HostedControl.Visible = false;
				return;
			}

			if (Tools == null)
			{
				if(HostedControl.Visible)
					HostedControl.Visible = false;
				return;
			}
			BandLayoutManager bm = ParentBand.UiToolbarManager.BandDockManager;
			if (bm == null)
			{
				if(HostedControl.Visible)
					HostedControl.Visible = false;
				return;
			}

			// Floating bands host the control on the floating window found for the band. If none
			// is found the control is hidden.
			if(ParentBand is DockableBand && (ParentBand as DockableBand).DockingArea == DockAreaTypes.Floating)
			{
				FloatingWindow parent = bm.FindFloatingForm(ParentBand);
				if (parent != null)
				{
					HostedControl.Parent = parent;
					bool visible = isVisible && ParentBand.Visible && InternalVisible && !HideControl;
					if(visible != HostedControl.Visible)
						HostedControl.Visible = visible;
				}
				else
				{
					if(HostedControl.Visible)
						HostedControl.Visible = false;
				}
			}
			else if(ParentBand is PopupBand)
			{
				// Popup bands host the control on their popup form.
				PopupForm parent = bm.FindPopupForm(ParentBand);
				if(parent !=null)
				{
					HostedControl.Parent = parent;
					HostedControl.Visible = isVisible && ParentBand.Visible && InternalVisible && !HideControl;
				}
				else
				{
					if(HostedControl.Visible)
						HostedControl.Visible = false;
				}
			}
			else
			{
				// Docked bands host the control on the dock for their area, so this branch
				// requires a DockableBand.
				Dock parent = bm.GetDock(((DockableBand)ParentBand).DockingArea);
				if(parent != null)
				{
					HostedControl.Parent = parent;
					HostedControl.Visible = isVisible && ParentBand.Visible && InternalVisible && !HideControl;
				}
				else
				{
					if(HostedControl.Visible)
						HostedControl.Visible = false;
				}
				// Left and right docks hide the control again unless VerticalDisplay is Stretch,
				// overriding the visibility just set.
				if(((DockableBand)ParentBand).DockingArea == DockAreaTypes.Left || ((DockableBand)ParentBand).DockingArea == DockAreaTypes.Right)
				{
					if(VerticalDisplayMode != VerticalDisplayTypes.Stretch && Control != null && Control.Visible)
					{
						Control.Visible = false;
					}
				}
			}
		}
        
		/// <summary> 
		/// Saves the ControlTool to a stream.  Needs to override if new elements are 
		/// defined on the ControlTool and need to be saved to a layout file. 
		/// </summary>
		protected override void Save(System.IO.BinaryWriter bwOut)
		{
			// After the base record, each value is preceded by a short key. The control name and
			// its live bounds and AutoSize are written only when a control is hosted. The dock
			// size is always written, and 4095 ends the tool's records for Load.
			base.Save(bwOut);
			
			// Write out the Control associated with this tool
			if (HostedControl != null)
			{
				bwOut.Write((short)1282);
				bwOut.Write(HostedControl.Name);
				bwOut.Write((short)1557);
				bwOut.Write(HostedControl.Left);
				bwOut.Write((short)1558);
				bwOut.Write(HostedControl.Top);
				bwOut.Write((short)1559);
				bwOut.Write(HostedControl.Width);
				bwOut.Write((short)1560);
				bwOut.Write(HostedControl.Height);
				bwOut.Write((short)1549);
				bwOut.Write((int)AutoSizeValue);
			}
			
			bwOut.Write((short)537);
			bwOut.Write(this.DockSize.Width);
			bwOut.Write((short)538);
			bwOut.Write(this.DockSize.Height);
			
			// Always ensure that this is written last
			bwOut.Write((short)4095);
		}
        
        
		/// <summary>
		/// Loads the ControlTool from a stream.
		/// </summary>
		protected override void Load(System.IO.BinaryReader brIn) 
		{
			base.Load(brIn);

			// Reads key-value pairs until the 4095 end key. A key not listed consumes no payload,
			// so every key Save writes must appear in this switch or the stream falls out of step.
			short key = brIn.ReadInt16();

			// The field is assigned directly, bypassing the Control setter's event wiring.
			// AutoSizeValue is not reset, so it keeps its current value when the stream has no
			// AutoSize record.
			HostedControl = null;
			DockSize = System.Drawing.Size.Empty;
			while(key != 4095)
			{
				switch(key)
				{
					case 537: //PID_CX
						DockSize.Width = brIn.ReadInt32();
						break;
					case 538: //PID_CY
						DockSize.Height = brIn.ReadInt32();
						break;
					case 1282: //PID_CONTROL
						string name = brIn.ReadString();
						if (name != null && name.Length > 0)
							HostedControl = ParentBand.UiToolbarManager.FindControlByName(name);
						break;
					case 1549: //PID_AUTOSIZE
						AutoSizeValue = (AutoSizeTypes)brIn.ReadInt32();
						break;
					case 1557: //PID_X
						ControlBounds.X = brIn.ReadInt32();
						break;
					case 1558: //PID_Y
						ControlBounds.Y = brIn.ReadInt32();
						break;
					case 1559: //PID_WIDTH
						ControlBounds.Width = brIn.ReadInt32();
						break;
					case 1560: //PID_HEIGHT
						ControlBounds.Height = brIn.ReadInt32();
						break;
					default: 
						break;
				}
				key = brIn.ReadInt16();
			}
		}
        
		/// <summary>
		/// Loads properties from the &lt;ControlTool&gt; element specified 
		/// </summary>
		protected override void LoadXml(System.Xml.XmlElement elm)
		{
			base.LoadXml(elm);

			string control = string.Empty;
			// Everything below applies only when a Control attribute exists. An empty value clears
			// the control, and without the attribute the AutoSize and dock size are left
			// untouched.
			if (ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Control", ref control))
			{
				if (control != null && control != string.Empty)
				{
					this.HostedControl = ParentBand.UiToolbarManager.FindControlByName(control);
					// Each bound is replaced only when its attribute parses, so missing ones keep
					// the previous ControlBounds values.
					int val = 0;

					if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "X", ref val))
						ControlBounds.X = val;

					if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "Y", ref val))
						ControlBounds.Y = val;

					if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "Width", ref val))
						ControlBounds.Width = val;

					if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "Height", ref val))
						ControlBounds.Height = val;
				}
				else
					this.HostedControl = null;

				int iVal = 0;
				if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "AutoSizeType", ref iVal))
					this.AutoSizeValue = (AutoSizeTypes)iVal;

				// Dock size is reset first, so a missing DockWidth or DockHeight loads as 0.
				this.DockSize = System.Drawing.Size.Empty;
				if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockWidth", ref iVal))
					this.DockSize.Width = iVal;
				
				if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockHeight", ref iVal))
					this.DockSize.Height = iVal;
			}
		}
        
		/// <summary>
		/// Saves this ControlTool and its properties in the &lt;ControlTool&gt; element of specified document
		/// </summary>
		protected override void SaveXml(System.Xml.XmlElement elm, System.Xml.XmlDocument layoutDoc)
		{
			base.SaveXml(elm, layoutDoc);

			// Saves the control's live bounds, not ControlBounds. AutoSize and dock size are
			// written even when no control is hosted.
			if (HostedControl != null)
			{
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Control", HostedControl.Name);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "X", HostedControl.Left);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Y", HostedControl.Top);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Width", HostedControl.Width);
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Height", HostedControl.Height);
			}

			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "AutoSizeType", (int)AutoSizeValue);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockWidth", DockSize.Width);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockHeight", DockSize.Height);
		}

		/// <summary>
		/// Gets whether the control hosted by this ControlTool is enabled
		/// </summary>
		internal override bool Enabled
		{
			get
			{
				// Enabled state comes from the hosted control first, then the command, and is true
				// when neither exists.
				if(HostedControl != null)
					return HostedControl.Enabled;
				if(Command != null)
					return Command.Enabled;
				return true;
			}
		}

		/// <summary>
		/// Performs the actual drawing of the Tool. Users of SharpUI will never call this, so the method is
		/// left internal, however, it may be useful to Custom Tools which require drawing for their
		/// visual display needs
		/// </summary>
		/// <param name="theGraphics">Graphics device to draw upon</param>
		/// <param name="point">Point of the top left corner of the tool to draw.  Note that this value
		/// may change from what was computed during CalcSize, due to positioning of the Tool in its' band.
		/// This should be used for drawing of the Tool instead of the Tools Location.
		/// </param>
		internal override void Draw(System.Drawing.Graphics theGraphics, System.Drawing.Point point)
		{
			if(ParentBand == null)
				return;
			bool horizontal = ParentBand is PopupBand || (((DockableBand)ParentBand).DockingArea != DockAreaTypes.Left && ((DockableBand)ParentBand).DockingArea != DockAreaTypes.Right);
			if(!horizontal && VerticalDisplayMode != VerticalDisplayTypes.Stretch)
			{
				if((HostedControl != null) && HostedControl.Visible)
					HostedControl.Visible = false;
				if(VerticalDisplayMode == VerticalDisplayTypes.Button)
				{
					if(VerticalButton == null)
						CreateVerticalButton();
					VerticalButton.Draw(theGraphics, point);
				}
				return;
			}
			needsRepaint = false;

			if(HostedControl != null && ParentBand != null)
			{
				bool visible = isVisible && ParentBand.Visible && InternalVisible && !HideControl;
				if (visible != HostedControl.Visible)
					HostedControl.Visible = visible;
			}
			if (HostedControl != null)
			{
				// A control still without a parent is attached to the band's container before its
				// bounds are applied.
				if (HostedControl.Parent == null)
					UpdateControlState();
				// This is where the layout computed by CalcSize and SetLocation reaches the real
				// control.
				HostedControl.SetBounds(ControlBounds.X, ControlBounds.Y, ControlBounds.Width, ControlBounds.Height);
				if (this.Command != null)
					HostedControl.Enabled = this.Command.Enabled;
				ToolbarStyles style = ParentBand.UiToolbarManager.ToolbarStyle;
				if(ParentBand is PopupMenu)
				{
					// The frame is drawn one pixel outside the control on each side. In Customize
					// state the highlight and hover backgrounds are skipped, while the text and
					// frame are still drawn.
					HostedControl.BringToFront();
					System.Drawing.Rectangle frame = System.Drawing.Rectangle.Empty;
					frame.Location = HostedControl.Location;
					frame.Size = HostedControl.Size;
					frame.Inflate(1,1);

					if (State != ToolState.Customize)
					{
						DrawSeparator(theGraphics, extraArea, style);
						DrawHighlight(theGraphics, borderAreaRect, style);
					}
					DrawBackground(theGraphics, textAreaRect, style, true);
					DrawFrame(theGraphics, frame, style);
				}
				else
				{
					// On toolbars the caption is drawn unless the style is icon-only, then a frame
					// is drawn around the control.
					if (captionStyleValue != ToolCaptionStyles.IconOnly)
						DrawGrip(theGraphics, textAreaRect, style, true);
					
					HostedControl.BringToFront();
					System.Drawing.Rectangle rect = System.Drawing.Rectangle.Empty;
					rect.Location = HostedControl.Location;
					rect.Size = HostedControl.Size;
					rect.Inflate(1,1);
					DrawFrame(theGraphics, rect, style);
				}
			}
		}

		/// <summary>
		/// Dispatches the frame around the control to the painter for the style. Unlisted styles
		/// draw nothing.
		/// </summary>
		protected void DrawFrame(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ToolbarStyles style)
		{	
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawToolFrame(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawToolFrame(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.DrawToolFrame(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawToolBorder(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				default:
					return;
			}
		}

		/// <summary>
		/// For Office2000 and IE the rectangle is narrowed to the caption side of the control, less
		/// 5 pixels. In left-to-right layout with Control.Left 80 and Location.X 10 the width is
		/// 65. Right-to-left uses the gap after Control.Right and moves X so the right edge stays
		/// put. It relies on a hosted control, which Draw guarantees.
		/// </summary>
		protected void DrawSeparator(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ToolbarStyles style)
		{
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawToolPopupBackground(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					if (ParentBand.UiToolbarManager.RightToLeftInternal)
					{
						int width = rectangle.Width;
						rectangle.Width = Location.X + Size.Width - Control.Right;
						rectangle.Width -= 5;
						rectangle.X += width - rectangle.Width;
					}
					else
					{
						rectangle.Width = Control.Left - Location.X;
						rectangle.Width -= 5;
					}
					ToolbarPainting.Office2000Painter.FillMenuItemHighlight(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintMenuItemHover(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					if (ParentBand.UiToolbarManager.RightToLeftInternal)
					{
						int width = rectangle.Width;
						rectangle.Width = Location.X + Size.Width - Control.Right;
						rectangle.Width -= 5;
						rectangle.X += width - rectangle.Width;
					}
					else
					{
						rectangle.Width = Control.Left - Location.X;
						rectangle.Width -= 5;
					}
					ToolbarPainting.IEPainter.DrawToolHighlight(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				default:
					return;
			}
		}
        
		/// <summary>
		/// Dispatches the menu item border to the style's painter. Unlisted styles draw nothing.
		/// </summary>
		protected void DrawHighlight(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ToolbarStyles style)
		{
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawMenuItemBorder(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawMenuItemBorder(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintToolBorder(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawCustomizeFrame(theGraphics, rectangle, this, ParentBand.UiToolbarManager);
					return;
				default:
					return;
			}
		}

		/// <summary>
		/// Draws the caption text in popup menus through the style's painter.
		/// </summary>
		protected void DrawBackground(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ToolbarStyles style, bool horizontal)
		{
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawMenuItemText(theGraphics, rectangle, this, ParentBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawMenuItemText(theGraphics, rectangle, this, ParentBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintToolText(theGraphics, rectangle, this, ParentBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawToolText(theGraphics, rectangle, this, ParentBand.UiToolbarManager, horizontal);
					return;
				default:
					return;
			}
		}

		/// <summary>
		/// Draws the caption on toolbars. It uses different painter calls than DrawBackground for
		/// Office2000 and IE.
		/// </summary>
		protected void DrawGrip(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rectangle, ToolbarStyles style, bool horizontal)
		{
			switch(style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawMenuItemText(theGraphics, rectangle, this, ParentBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawBandToolText(theGraphics, rectangle, this, ParentBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintToolText(theGraphics, rectangle, this, ParentBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawToolCaption(theGraphics, rectangle, this, ParentBand.UiToolbarManager, horizontal);
					return;
				default:
					return;
			}
		}
        
		/// <summary>
		/// Properties are copied once when the button is built, so later changes to this tool's
		/// text, image or alignment do not reach an existing button. The shared Command and band
		/// let the button act and lay out like the tool.
		/// </summary>
		protected void CreateVerticalButton()
		{
			VerticalButton = new ButtonTool();
			VerticalButton.Command = this.Command;
			VerticalButton.AdaptiveUICounter = AdaptiveUICounter;
			VerticalButton.BeginGroup = BeginGroup;
			VerticalButton.Text = Text;
			VerticalButton.CaptionStyle = CaptionStyle;
			VerticalButton.InternalBand = ParentBand;
			VerticalButton.Tag = Tag;
			VerticalButton.TextAlign = TextAlign;
			if (Image != null)
				VerticalButton.Image = Image;
		}
        
		/// <summary> 
		/// Controls whether designers and serialization engines should serialize
		/// this Tool's Size property.  Returns false when AutoSize is Content, because
		/// the Size property will then be updated during a call to CalcSize; otherwise
		/// it needs to be serialized to keep its' value. 
		/// </summary>
		protected override bool ShouldSerializeSize()
		{
			return AutoSize != AutoSizeTypes.Content;
		}

		/// <summary>
		/// The image is held locally in this class, so it is serialized only when one is set.
		/// </summary>
		protected override bool ShouldSerializeImage()
		{
			return image != null;
		}

		public override System.Drawing.Image Image
		{
			get
			{
				return image;
			}
			set
			{
				if (image != value)
				{
					image = value;
					NeedsCalcSize = true;
					NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();
					// Property changes are reported to the toolbar manager only when the tool
					// belongs to a Tools collection with a manager.
					if (this.Tools != null && this.Tools.UiToolbarManager != null)
						this.Tools.UiToolbarManager.RecordToolPropertyChange(this, "Image", value, ToolbarFeature.Image);
				}
			}
		}

		/// <summary>
		/// Needs recalc sizes
		/// </summary>
		/// <param name="graphics"></param>
		protected override void CalcSize(System.Drawing.Graphics graphics)
		{
			if(ParentBand == null)
				return;
			bool horizontal = ParentBand is PopupBand || (((DockableBand)ParentBand).DockingArea != DockAreaTypes.Left && ((DockableBand)ParentBand).DockingArea != DockAreaTypes.Right);
			if(!horizontal && VerticalDisplayMode != VerticalDisplayTypes.Stretch)
			{
				if(HostedControl != null && HostedControl.Visible)
					HostedControl.Visible = false;
				if(VerticalDisplayMode == VerticalDisplayTypes.Button)
				{
					if(VerticalButton == null)
						CreateVerticalButton();
					VerticalButton.InvokeCalcSize(graphics);
				}
				return;
			}
			bool springControl = false;
			// When springControl is true, DockSize is built from the control. Content always does
			// this. Spring does too wherever stretching cannot apply: bands that are not dockable,
			// floating bands, vertical layout, or docks where neither the band stretches nor the
			// manager fills the docking row.
			springControl = (AutoSizeValue == AutoSizeTypes.Content);
			if (!springControl && (AutoSizeValue == AutoSizeTypes.Spring))
			{
				if(!(ParentBand is DockableBand))
				{                    
					springControl = true;
				}
				else if(((DockableBand) ParentBand).DockingArea == DockAreaTypes.Floating
					|| !horizontal)
				{
					springControl = true;
				}
				else if(!((DockableBand)ParentBand).Stretch
					&& !ParentBand.UiToolbarManager.FillDockingRow)
				{
					springControl = true;
				}
			}
			
			if(HostedControl != null && ParentBand != null)
			{
				bool visible = isVisible && ParentBand.Visible && InternalVisible && !HideControl;
				if(visible != HostedControl.Visible)
					HostedControl.Visible = visible;
			}
			// toolSize is captured before any changes so the band can be told at the end if the
			// size moved.
			needsSizeCalc = false;

			System.Drawing.Size toolSize = this.Size;
			System.Drawing.Rectangle rectText = textAreaRect;
			// The text rectangle keeps its location but restarts at zero size; it is refilled only
			// when there is text.
			rectText.Size = System.Drawing.Size.Empty;
			if (springControl)
			{
				if (HostedControl != null)
				{
					if(ParentBand is PopupMenu)
					{
						int val = GetVerticalMargin(ParentBand.UiToolbarManager.ToolbarStyle);
						// Popup menus pad the control by the vertical margin on every side. A
						// 100x21 control with margin 2 gives a 104x25 dock size.
						DockSize.Width = HostedControl.Width + 2 * val;
						DockSize.Height = HostedControl.Height + 2 * val;
					}
					else
					{
						int val = GetControlMargin(ParentBand.UiToolbarManager.ToolbarStyle);
						// A springing tool sizes itself from ControlSize, since the live control
						// may already be stretched.
						if (((ISpringSizable)this).IsSpring)
						{
							ControlBounds.Size = ControlSize;
							DockSize.Width  = ControlSize.Width + 2 * val;
							DockSize.Height = ControlSize.Height + 2 * val;
						}
						else
						{
							ControlBounds.Size = HostedControl.Size;
							DockSize.Width  = HostedControl.Width  + 2 * val;
							DockSize.Height = HostedControl.Height + 2 * val;
						}
					}
				}
				else
				{
					// Without a control, a 20x20 placeholder is reserved.
					DockSize.Width = 20;
					DockSize.Height = 20;
				}
			}
			else
			{
				if ((AutoSizeValue == AutoSizeTypes.Content) &&
					(HostedControl != null) &&
					(ParentBand != null))
				{
					if (ParentBand is PopupMenu)
					{
						int val = GetVerticalMargin(ParentBand.UiToolbarManager.ToolbarStyle);
						ControlBounds.Width = DockSize.Width - 2 * val;
						ControlBounds.Height = DockSize.Height - 2 * val;
					}
					else
					{
						int val = GetControlMargin(ParentBand.UiToolbarManager.ToolbarStyle);
						ControlBounds.Width = DockSize.Width - 2 * val;
						ControlBounds.Height = DockSize.Height - 2 * val;
					}
				}
			}

			System.Drawing.Rectangle rect;
			if (textWithoutAccelerator != null && textWithoutAccelerator.Length > 0)
			{
				System.Drawing.SizeF szfMenuString = System.Drawing.SizeF.Empty;
				try
				{
					// Typographic format with trailing spaces counted, and a 2000-pixel layout
					// width, so the measured width stays close to the glyph run.
					System.Drawing.StringFormat strFormat = new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic);
					strFormat.FormatFlags = System.Drawing.StringFormatFlags.MeasureTrailingSpaces;  
					
					szfMenuString = graphics.MeasureString(textWithoutAccelerator, ParentBand.UiToolbarManager.MenuFont, 2000, strFormat);

					if (acceleratorIndex != -1)
					{
						// With the accelerator at index 0, its width is taken as the first two
						// characters minus the second character. One-character text uses the
						// measured Accelerator width instead, and extraSpacing is 0.
						if(acceleratorIndex == 0)
						{
							extraSpacing = 0;

							float ampWidth = graphics.MeasureString(Accelerator, ParentBand.UiToolbarManager.MenuFont, 2000, strFormat).Width;
							float secondWidth = 0;
							float pairWidth = ampWidth;
							if (textWithoutAccelerator.Length > 1)
							{
								secondWidth = graphics.MeasureString(textWithoutAccelerator.Substring(1,1), ParentBand.UiToolbarManager.MenuFont, 2000, strFormat).Width;
								pairWidth = graphics.MeasureString(textWithoutAccelerator.Substring(0,2), ParentBand.UiToolbarManager.MenuFont, 2000, strFormat).Width;
							}
							separatorWidth = System.Convert.ToInt32(System.Math.Round((double)(pairWidth - secondWidth), 0));
						}
						else
						{
							// Otherwise the segment width is the prefix through the accelerator
							// minus the prefix before it. For example, with widths 14.0 and 10.5,
							// round(3.31) gives 3 and extraSpacing becomes
							// Convert.ToInt32(10.31)=10.
							float finalWidth = graphics.MeasureString(textWithoutAccelerator.Substring(0, acceleratorIndex + 1), ParentBand.UiToolbarManager.MenuFont, 2000, strFormat).Width;
							float underlineWidth = graphics.MeasureString(textWithoutAccelerator.Substring(0, acceleratorIndex), ParentBand.UiToolbarManager.MenuFont, 2000, strFormat).Width;
							separatorWidth = System.Convert.ToInt32(System.Math.Round(finalWidth - underlineWidth - 0.19, 0));
							extraSpacing = System.Convert.ToInt32(underlineWidth - 0.19);
						}

						// Both branches shorten the segment by one pixel, so the example above
						// ends at 2.
						separatorWidth--;
					}
					else
					{
						extraSpacing = 0;
						separatorWidth = 0;
					}
				}
				catch (System.ArithmeticException)
				{
					
				}
				// ToSize truncates, so fractional widths round down.
				rectText.Size = szfMenuString.ToSize();
			}
			if (Text != null && CaptionStyle != ToolCaptionStyles.IconOnly)
			{
				// A visible caption widens the dock by its width plus 4. A 104-wide dock with
				// 40-pixel text becomes 148.
				if (springControl)
					DockSize.Width += rectText.Width + 4;
				else if (AutoSizeValue == AutoSizeTypes.Content)
					ControlBounds.Width -= rectText.Width + 4;
			}
			// The spring size starts at the natural size until the band calls SetSpringSize.
			this.SpringSize2 = DockSize;
			textAreaRect = rectText;
			rect = extraArea;
			rect.Size = DockSize;
			extraArea = rect;
			rect = borderAreaRect;
			rect.Size = DockSize;
			borderAreaRect = rect;

			// Reading Size here can also update the control's visibility. A change tells the band
			// to lay out again.
			if (Size != toolSize)
				ParentBand.NeedsCalcSize = true;
		}

		protected virtual void SetSpringSize(System.Drawing.Size szSpring, System.Drawing.Graphics graphics)
		{
			// Requires ParentBand to be set, with no null check. Vertical tools without Stretch
			// only hide the control.
			bool horizontal = ParentBand is PopupBand || (((DockableBand)ParentBand).DockingArea != DockAreaTypes.Left && ((DockableBand)ParentBand).DockingArea != DockAreaTypes.Right);
			if (!horizontal && VerticalDisplayMode != VerticalDisplayTypes.Stretch)
			{
				if ((HostedControl != null) && HostedControl.Visible)
					HostedControl.Visible = false;
			}
			else
			{
				if (HostedControl != null && ParentBand != null)
				{
					bool visible = isVisible && ParentBand.Visible && InternalVisible && !HideControl;

					if (visible != HostedControl.Visible)
						HostedControl.Visible = visible;
				}
				SpringSize2 = szSpring;
				// Only the width comes from the band; the height stays at the calculated dock
				// height.
				SpringSize2.Height = DockSize.Height;
				if (HostedControl != null)
				{
					// The control gets the spring width minus 2, and minus the text width, twice
					// ToolsVPadding and 4 when a caption shows. For example, 300 wide with
					// 40-pixel text and padding 2 gives 300-2-44-4=250.
					int nSpringWidth = szSpring.Width;
					nSpringWidth -= 2;
					if ((Text != null) && (CaptionStyle != ToolCaptionStyles.IconOnly))
					{
						System.Drawing.Size size = TextArea.Size;
						nSpringWidth -= (size.Width + ParentBand.ToolsVPadding*2);
						nSpringWidth -= 4;
					}
					ControlBounds.Width = nSpringWidth;
					// Re-places the control and text at the current location using the new width.
					this.SetLocation(locationPoint);
				}
			}
		}

		/// <summary>
		/// Performs the actual calculation of the SpringSize of this Tool
		/// Stretches in respect to this last Tool in this order: ControlTool, ComboBoxTool, DropDownEditTool.
		/// </summary>
		void ISpringSizable.SetSpringSize(System.Drawing.Size szSpring, System.Drawing.Graphics graphics)
		{
			SetSpringSize(szSpring, graphics);
		}

		bool ISpringSizable.IsSpring
		{
			get
			{
				// Springing needs Spring mode on a dockable band that is not on a left or right
				// dock. Floating bands also qualify here, though CalcSize sizes them from the
				// control.
				return (AutoSizeValue == AutoSizeTypes.Spring 
					&& ((ParentBand != null && ParentBand is DockableBand)
					&& ((ParentBand as DockableBand).DockingArea != DockAreaTypes.Left && (ParentBand as DockableBand).DockingArea != DockAreaTypes.Right)));
			}
		}

		System.Drawing.Size ISpringSizable.SpringSize
		{
			get
			{
				// The band receives the natural size as the spring size; SpringSize2 holds the
				// stretched one.
				return DockSize;
			}
		}

		System.Drawing.Size ISpringSizable.MinimumSize
		{
			get
			{
				// Reading this property rewrites SpringSize2's height with the natural control
				// height.
				SpringSize2.Height = ControlSize.Height;
				return SpringSize2;
			}
		}

		/// <summary>
		///  Gets the Size of the ControlTool.
		/// </summary>
		/// <remarks>
		/// <p>
		/// The Size of a control will depend upon various factors.  These factors include things such as
		/// the AutoSize property of the ControlTool, the size of the control being hosted, the
		/// TextAlign, etc.
		/// </p>
		/// </remarks>
		/// <seealso cref="Tool.Size"/>
		[System.ComponentModel.Description("Gets the Size of the ControlTool.")]
		public override System.Drawing.Size Size
		{
			get
			{
				if (ParentBand != null && ParentBand is DockableBand)
				{
					if((ParentBand as DockableBand).DockingArea == DockAreaTypes.Left || (ParentBand as DockableBand).DockingArea == DockAreaTypes.Right)
					{
						if(VerticalDisplayMode != VerticalDisplayTypes.Stretch)
						{
							if((HostedControl != null) && HostedControl.Visible)
								HostedControl.Visible = false;
							if(VerticalDisplayMode == VerticalDisplayTypes.Button)
							{
								if (VerticalButton == null)
									CreateVerticalButton();
								return VerticalButton.Size;
							}
							else
								return System.Drawing.Size.Empty;
						}
					}
				}
				if (HostedControl != null && ParentBand != null)
				{
					bool visible = isVisible && ParentBand.Visible && InternalVisible && !HideControl;
					if (visible != HostedControl.Visible)
						HostedControl.Visible = visible;
				}
				if (((ISpringSizable)this).IsSpring)
				{
					return SpringSize2;
				}
				else
				{
					return DockSize;
				}
			}
			set
			{
				// Assignments are ignored unless AutoSize is Content; other modes derive their
				// size from layout.
				if (AutoSizeValue == AutoSizeTypes.Content)
				{
					DockSize = value;
					NeedsCalcSize = true;
					Refresh();
				}
			}
		}

		public override bool Visible
		{
			set
			{
				base.Visible = value;
				// The control's visibility is set directly first, then UpdateControlState may hide
				// it again for band or dock reasons.
				if (HostedControl != null)
					HostedControl.Visible = value;
				UpdateControlState();
				NeedsCalcSize = true;
			}
		}

		protected override bool InternalVisible
		{
			get
			{
				return base.InternalVisible;
			}
			set
			{
				base.InternalVisible = value;
				if (HostedControl != null)
					HostedControl.Visible = isVisible && ParentBand.Visible && value && !HideControl;
				if (value)
					UpdateControlState();
			}
		}

		/// <summary>
		/// Performs a hit test to see what part of this ControlTool is at the x,y position.
		/// </summary>
		protected override ToolHitTestValues HitTest(System.Drawing.Point pt)
		{
			if(ParentBand != null && ParentBand is DockableBand)
			{
				if((ParentBand as DockableBand).DockingArea == DockAreaTypes.Left || (ParentBand as DockableBand).DockingArea == DockAreaTypes.Right)
				{
					if(VerticalDisplayMode != VerticalDisplayTypes.Stretch)
					{
						if((HostedControl != null) && HostedControl.Visible)
							HostedControl.Visible = false;
						if(VerticalDisplayMode == VerticalDisplayTypes.Button)
						{
							// Relies on VerticalButton having been created earlier by Size,
							// CalcSize, SetLocation or Draw.
							return VerticalButton.InvokeHitTest(pt);
						}
						else
							return ToolHitTestValues.None;
					}
				}
			}
			return base.HitTest(pt);
		}

		protected override ToolState StateInternal
		{
			get
			{
				if (ParentBand != null && ParentBand is DockableBand)
				{
					if((ParentBand as DockableBand).DockingArea == DockAreaTypes.Left || (ParentBand as DockableBand).DockingArea == DockAreaTypes.Right)
					{
						if(VerticalDisplayMode != VerticalDisplayTypes.Stretch)
						{
							if((HostedControl != null) && HostedControl.Visible)
								HostedControl.Visible = false;
							if(VerticalDisplayMode == VerticalDisplayTypes.Button)
								return VerticalButton.State;
							return ToolState.Normal;
						}
					}
				}
				return base.StateInternal;
			}
			set
			{
				if (ParentBand != null && ParentBand is DockableBand)
				{
					if((ParentBand as DockableBand).DockingArea == DockAreaTypes.Left || (ParentBand as DockableBand).DockingArea == DockAreaTypes.Right)
					{
						if(VerticalDisplayMode != VerticalDisplayTypes.Stretch)
						{
							if((HostedControl != null) && HostedControl.Visible)
								HostedControl.Visible = false;
							if(VerticalDisplayMode == VerticalDisplayTypes.Button)
								VerticalButton.State = value;
							return;
						}
					}
				}
				base.StateInternal = value;
			}
		}

		protected override void OnLostFocus()
		{
			// If the hosted control holds focus, focus moves to an entry of BandDockManager: index
			// 1 for top-docked bands, otherwise index 0.
			if (HostedControl != null && HostedControl.Focused)
			{
				if (ParentBand is DockableBand && ((DockableBand)ParentBand).DockingAreaInternal == DockAreaTypes.Top)
					ParentBand.UiToolbarManager.BandDockManager[1].Focus();
				else
					ParentBand.UiToolbarManager.BandDockManager[0].Focus();
			}
			base.OnLostFocus();
		}

		protected override void OnGotFocus()
		{
			// The flag is true only for the duration of the Focus call on the hosted control.
			ParentBand.UiToolbarManager.BandDockManager.IsFocusingHostedControl = true;
			if (HostedControl != null && !HostedControl.Focused)
				HostedControl.Focus();
			ParentBand.UiToolbarManager.BandDockManager.IsFocusingHostedControl = false;
			base.OnGotFocus();
		}

		protected override void CleanUp()
		{
			// The tool disposes its hosted control. That raises Disposed, and OnControlDisposed
			// clears the reference as well.
			if (HostedControl != null && !HostedControl.IsDisposed && !HostedControl.Disposing)
			{
				HostedControl.Dispose();
				HostedControl = null;
			}
		}

		protected override void Dispose(bool disposing)
		{
			// Managed cleanup runs only on explicit disposal, then the base class finishes.
			if(disposing)
			{
				// dispose managed resources
				CleanUp();
			}
			//dispose unmanaged resources
			base.Dispose(disposing);
		}
	}
}
