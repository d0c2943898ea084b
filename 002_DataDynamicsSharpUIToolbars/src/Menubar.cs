/*
 * Implements a menu-style band on top of DockableBand that stretches across its dock area, has no
 * grab handle and wraps its tools by default. CalcSize remeasures the tools and works out the band
 * size and the sizes of the grab handle, more-tools, caption and four MDI window-button
 * rectangles. SetLocations then places those rectangles and every visible tool inside BandArea,
 * optionally hiding tools that overflow and widening a spring tool to fill the leftover space.
 * DrawTools paints the tools at the locations SetLocations gave them. Each step branches three
 * ways: floating, docked left or right (vertical), and docked top or bottom (horizontal), and the
 * steps share state through the needsCalcSize, needsLocationSet and needsInvalidate flags.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Drawing.Drawing2D;
	using System.Drawing.Design;
	using System.Drawing.Imaging;

	/// <summary>
	/// Menubar is a dockable band that is used like the Menu, window. 
	/// </summary>
    [DesignTimeVisible(false), ToolboxItem(false)]
    public sealed class Menubar
        : DockableBand
    {
        /// <summary>
        /// Bit flags tested against BandDockManager.MenuVisibility, one bit per MDI button area;
        /// for example a value of 9 (8 | 1) gives the icon and close areas a size and leaves
        /// minimize and restore empty.
        /// </summary>
        private const int MdiIconButton = 8;
        private const int MdiMinimizeButton = 4;
        private const int MdiRestoreButton = 2;
        private const int MdiCloseButton = 1;

        /// <summary>
        /// When false, CalcSize resets all four MDI button rectangles to empty and SetLocations
        /// skips placing them.
        /// </summary>
        internal bool ShowWindowButtons = false;
        internal bool ForceRedraw = false;

        /// <summary>
        /// Construct a new menu bar.
        /// </summary>
        public Menubar()
        {
            // These defaults are the same values the ShouldSerialize and Reset overrides below
            // treat as defaults, so the designer persists only values that differ from them;
            // clearing allowHideValue matches DefaultValue(false) on AllowHide.
            this.Stretch = true;
            this.GrabHandle = GrabHandleTypes.None;
            this.allowHideValue = false;
			this.ShowToolbarOptions = false;
            this.ToolsOverflow = ToolOverflowTypes.WrapTools;
        }

        /// <summary>
        /// Constructor that is used to copy the menubar
        /// </summary>
        /// <param name="menubar"></param>
        public Menubar (Menubar menubar)
            : base (menubar)
        {
            // default setting
            this.Stretch = true;
        }

        /// <summary>
        /// Use ToolbarLayoutTypeEditor Editor for this property
        /// </summary>
        [Editor(typeof(ToolbarLayoutTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public override ToolCollection Tools
        {
            // Returns the tools field directly; the override exists so that the
            // ToolbarLayoutTypeEditor attribute applies to this property in the designer.
            get { return this.tools; }
        }

        protected override void LoadInternal(System.IO.BinaryReader brIn)
        {
            // Menubar keeps no extra data of its own, so the binary stream it reads is exactly the
            // base band's format, symmetric with SaveInternal.
            base.LoadInternal(brIn);
        }

        protected override void SaveInternal(System.IO.BinaryWriter bwOut)
        {
            // Writes only the base band's data, so streams saved here load through LoadInternal
            // above without any extra fields.
            base.SaveInternal(bwOut);
        }

        /// <summary>
        /// Draw the border 
        /// </summary>
		protected override void DrawBorder(System.Drawing.Graphics g, Rectangle rectangle)
		{
            // No menubar-specific border; drawing is left entirely to the base band.
            base.DrawBorder(g, rectangle);
		}

        /// <summary>
        /// overridden to handle the toolbars button drawing
        /// </summary>
        /// <param name="g"></param>
        /// <param name="rcDrawLoc"></param>
        /// <param name="horizontal"></param>
		protected override void DrawTools(Graphics g,Rectangle rcDrawLoc, bool horizontal)
		{
            // since we are using Internalvisible property instead of visible then we use it to draw tool. however the first button is shared 
            // with the internal visible property so we check both of visible for draw tool
			Tool tool = null;
		    // intRown holds the wrap row of the last drawn tool, and intFirst stops a separator or
		    // row change from being handled before the first visible tool.
		    int intRown=0;
		    bool intFirst = true;
             
			// The floating branch walks rows by FloatWrapRow and does not filter on
			// InternalVisibleTool, so every visible tool is drawn; the docked branches use
			// DockedWrapRow and skip tools hidden by overflow.
			if (this.DockingArea == DockAreaTypes.Floating)
			{
				intRown=0;
                  
                intFirst = true;
                 
				int intCount = this.Tools.Count;
                   
                this.GetFloatRowHeight(0);

               
                for (int intIndex=0;intIndex<intCount;intIndex++)
				{
					tool = this.Tools[intIndex];
					// Null entries and tools whose Visible is false are skipped and leave intRown
					// and intFirst unchanged.
					if ( tool != null && tool.Visible )
					{
						// When a tool starts a new float row, a BeginGroup separator is drawn with
						// false as the last argument, whereas a group break inside a row passes
						// true; e.g. A(row 0), B(row 0, BeginGroup), C(row 1, BeginGroup) gives B
						// a separator drawn with true and C one drawn with false.
						if ( tool.FloatWrapRow != intRown && !intFirst )
						{
							intRown = tool.FloatWrapRow;
                            if (tool.BeginGroup)
                            {
                                ToolRenderer.DrawTool(g, tool, this.toolbarManager, false);
                            }
                            // Called with the new row index each time the row changes, as at the
                            // start of the loop with row 0.
                            this.GetFloatRowHeight(intRown);
                        }
                        else if (tool.BeginGroup && (!intFirst))
                        {
                            ToolRenderer.DrawTool(g, tool, this.toolbarManager, true);
                        }

						// Marks each drawn floating tool as internally visible, so a tool that
						// SetLocations hid for overflow while docked counts as visible again once
						// the band floats.
						tool.InternalVisibleTool = true;
						tool.Draw(g,tool.Location);
						intFirst = false;
					}
				}
			}
			else
			{
				// Docked: only tools still marked InternalVisibleTool are drawn, and a change of
				// DockedWrapRow draws no separator, only a group break inside a row does.
				if ( horizontal )
				{
					intRown=0;
					intFirst = true;
                    
					int intCount = this.Tools.Count;
                    for (int intIndex=0;intIndex<intCount;intIndex++)
					{
						tool = this.Tools[intIndex];
						if ( tool != null && tool.Visible && tool.InternalVisibleTool )
						{
							if ( tool.DockedWrapRow != intRown && !intFirst )
							{
								intRown = tool.DockedWrapRow;
							}
							else if (tool.BeginGroup && (!intFirst))
							{
								ToolRenderer.DrawTool(g, tool, this.toolbarManager, true);
							}
							tool.Draw(g,tool.Location);
							intFirst = false;
						}
					}

                    
				}
				else
				{
					// Same sequence as the horizontal branch; the stacking direction is already
					// encoded in each tool's Location by SetLocations, so drawing needs no
					// orientation logic.
					intRown=0;
					intFirst = true;

                    
					int intCount = this.Tools.Count;
					for ( int intIndex=0;intIndex<intCount;intIndex++ )
					{
						tool=this.Tools[intIndex];
						if ( tool != null && tool.Visible && tool.InternalVisibleTool )
						{
							if ( tool.DockedWrapRow != intRown && !intFirst )
							{
								intRown = tool.DockedWrapRow;
							}
							else if (tool.BeginGroup && (!intFirst))
							{
								ToolRenderer.DrawTool(g, tool, this.toolbarManager, true);
							}
							tool.Draw(g,tool.Location);
							intFirst = false;
						}
					}

				}
			}
		}

		protected override BandHitTestValues HitTest(Point pt, ref Tool toolReturn)
		{
            BandHitTestValues value;
			// Hit testing is left entirely to the base band.
			value = base.HitTest(pt,ref toolReturn);
			return value;
		}

		protected internal override Tool ConvertTool(Tool t)
		{
			// Returns the tool unchanged, so tools placed on a Menubar keep their own type.
			return t;
		}

        
		/// <summary>
		/// Gets or sets whether a Menubar can be hidden (closed).
		/// </summary>
        [Description("Gets or sets whether a Menubar can be hidden (closed)."),DefaultValue(false),Localizable(true)]
          
		public bool AllowHide
		{
			// Redeclared only to attach the designer attributes; the value is stored by the base
			// property.
			get {return base.AllowHide;}
			set {base.AllowHide = value;}
		}

		protected internal override void CalcSize  ( Graphics graphics )
		{
			// Without a manager or the Dock arrow images nothing is measured, and needsCalcSize
			// stays set so a later call can do the work.
			if ( this.UiToolbarManager == null || Dock.DownArrowImage == null)
				return;
			
			// Captured so the end of the method can tell whether the band's size actually changed.
			Size sizeOld = this.Size;
                

			Tool tool;

			int intCurTool;

			// force all tool to recalc their size

			for ( intCurTool=0;intCurTool<this.tools.Count;intCurTool++ )
			{
				// Tools flagged NeedsCalcSize and every spring tool are remeasured on each pass,
				// before their sizes are summed below.
				tool=this.tools[intCurTool];
				if ( tool.NeedsCalcSize 
					||  tool is ISpringSizable && ((ISpringSizable)tool).IsSpring )
					tool.InvokeCalcSize ( graphics );
			}

			// now figure the size of the band

			this.needsCalcSize = false;

			// The values from the style helpers are used under the local names given here: the
			// GetShadowWidth result as border width on each side, GetMinimumHeight plus
			// GetMinimumWidth as the more-tools button's thickness, GetSeparatorMargin as the gap
			// between floating rows that begin a group, and GetOverflowSize as the extra length
			// for each group break within a row.
			ToolbarStyles toolbarStyle = this.toolbarManager.ToolbarStyle;

			int intToolBorderWidth	= GetShadowWidth(toolbarStyle);

			int intToolBorderHeight	= GetMinimumHeight(toolbarStyle);
			int intVertToolGap		= GetMinimumWidth(toolbarStyle);

			int intHorizToolGap		= GetSeparatorMargin(toolbarStyle);

			int intGroupBarWidth	= GetOverflowSize(toolbarStyle);

			// When AutoSize is false no layout is computed here; the Size getter then returns
			// base.Size and only the change check at the end runs.
			if ( this.AutoSize )
			{
                // figure the width
				int intRowHeight = 0;
				int intRowWidth = 0;

				int intWidth = 0;
				int intHeight = 0;

				int intToolCount;

				Rectangle rect;
				Rectangle rectButton;

				// Vertical docking stacks tools, so intRowWidth adds up tool heights along the
				// band and intRowHeight keeps the widest tool; e.g. visible tools 22x20 and 40x22
				// with ToolsHSpacing 2 give intRowWidth 2+22+24 = 48 and intRowHeight 40.
				if ( this.DockingArea == DockAreaTypes.Left
					|| this.DockingArea == DockAreaTypes.Right )
				{
                    intRowHeight = 0;
                    bool intRowFirst = true;

					intToolCount = this.Tools.Count;

    				// One leading ToolsHSpacing is added only when the collection is not empty;
    				// each tool then adds its own trailing spacing.
    				if ( intToolCount > 0 )
					    intRowWidth = this.ToolsHSpacing;
                    else
                        intRowWidth = 0;

					for ( intCurTool =0 ; intCurTool < intToolCount ; intCurTool++ )
					{
						tool = this.Tools[intCurTool];
						if ( tool.Visible )
						{

							intRowWidth += tool.Size.Height + this.ToolsHSpacing;
							// A group break adds GetOverflowSize length except before the first
							// visible tool, which intRowFirst tracks.
							if ( tool.BeginGroup && !intRowFirst)
								intRowWidth += intGroupBarWidth;

							if ( tool.Size.Width > intRowHeight )
								intRowHeight = tool.Size.Width;
							intRowFirst = false;
						}
					}

					// Band thickness is the widest tool plus ToolsVSpacing and border width on
					// both sides; the band's length so far is the stacked tool length.
					intWidth = intRowHeight + 2 * this.ToolsVSpacing + 2 * intToolBorderWidth;
					intHeight = intRowWidth; 

					// figure out the size of the grab handle and the
					// toolbar options item along with the caption

					rect = this.grabHandleArea;
                    rect.Size = Size.Empty;

					// The grab handle lies across the vertical band: its height is
					// GetGrabHandleWidth and its width is the horizontal display height minus
					// borders, spacing and side margins; when GrabHandle is None it stays
					// zero-sized and adds nothing.
					if ( this.GrabHandle != GrabHandleTypes.None )
					{
						rect.Height = this.GetGrabHandleWidth();
						rect.Width = this.HeightHorizDisplay - 
							2 * intToolBorderWidth - 2 * this.ToolsVSpacing;
						rect.Width = rect.Width - (this.Margins.Left+this.Margins.Right);
					}

					this.grabHandleArea = rect;
					intHeight += rect.Height;

					rect = this.moreToolsArea;
					rect.Size = System.Drawing.Size.Empty;

					// The more-tools area is sized only when customisation is allowed and
					// ShowToolbarOptions is on; the constructor turns ShowToolbarOptions off, so
					// by default this adds nothing.
					if ( this.UiToolbarManager.AllowCustomize && this.ShowToolbarOptions )
					{
						rect.Height = intToolBorderHeight + intVertToolGap;

						if ( this.UiToolbarManager.LargeIcons )
							rect.Height += Dock.LeftArrowLargeImage.Height;
						else
							rect.Height += Dock.LeftArrowImage.Height;

						rect.Width = this.HeightHorizDisplay - 
							2 * intToolBorderWidth - 2 * this.ToolsVSpacing;
						rect.Width = rect.Width - (this.Margins.Left+this.Margins.Right);
					}
					intHeight += rect.Height;

					this.moreToolsArea = rect;

					intHeight += 2 * intToolBorderWidth;

					// caption
					rect = this.captionArea;
					rect.Size = Size.Empty;

					if ( this.CaptionStyle == CaptionStyles.Normal && this.Text != null && this.Text.Length > 0 )
					{
						// The caption is measured as horizontal text and its width and height are
						// swapped into the rectangle, because it runs along the vertical band.
						System.Drawing.Size captionSize = graphics.MeasureString(this.Text,this.UiToolbarManager.Font).ToSize();

						rect.Width = captionSize.Height;
						rect.Height = captionSize.Width;

						intHeight += this.ToolsVSpacing;
					}
					intHeight += rect.Height;

					this.captionArea = rect;

					if ( this.ShowWindowButtons )
					{
						rect = Rectangle.Empty;

						// Each enabled MDI button is a fixed 16x16 area; icon, restore and close
						// add 2 pixels of gap while minimize adds none, so MenuVisibility 15
						// lengthens the band by 18+16+18+18 = 70.
						int intDockStyles = this.UiToolbarManager.BandDockManager.MenuVisibility;

						if ( (intDockStyles & MdiIconButton) != 0)
						{
							rect = this.mdiIconArea;
							rect.Width = 16;
							rect.Height = 16;

							intHeight += rect.Height + 2;
						}

						// Assigned even when the bit is clear, so a rectangle left over from an
						// earlier layout is reset to empty.
						this.mdiIconArea = rect;

						rect = Rectangle.Empty;

						if ( ( intDockStyles & MdiMinimizeButton) != 0 )
						{
							rect = this.mdiMinArea;
							rect.Width = 16;
							rect.Height = 16;

							intHeight += rect.Height;
						}

						this.mdiMinArea = rect;

						rect = Rectangle.Empty;

						if ( ( intDockStyles & MdiRestoreButton) != 0 )
						{
							rect = this.mdiRestoreArea;
							rect.Width = 16;
							rect.Height = 16;

							intHeight += rect.Height + 2;
						}

						this.mdiRestoreArea = rect;

						rect = Rectangle.Empty;

						if ( (intDockStyles & MdiCloseButton) != 0 )
						{
							rect = this.mdiCloseArea;
							rect.Width = 16;
							rect.Height = 16;

							intHeight += rect.Height + 2;
						}

						this.mdiCloseArea = rect;
					}
					else
					{
						// With window buttons off, all four areas are emptied so SetLocations and
						// hit tests see no buttons.
						rectButton = Rectangle.Empty;

						this.mdiIconArea = rectButton;
						this.mdiMinArea = rectButton;
						this.mdiRestoreArea = rectButton;
						this.mdiCloseArea = rectButton;
					}

				}
				else if ( this.DockingArea == DockAreaTypes.Floating )
				{
					// floating size

 					intHeight = 0;

					// Floating layout honours FloatWrapRow: the band width is the widest row and
					// the height is the sum of row heights plus spacing.
					int intLastFloatWrap = 0;

					intRowWidth = 0;
					intRowHeight = 0;

					bool intRowFirst = true;

					// An empty floating menubar still gets a 22x22 row so it keeps a usable size.
					if ( this.Tools.Count <= 0 ) 
					{
						intRowWidth = 22;
						intRowHeight = 22;
					}

					intToolCount = this.Tools.Count;
                   
                    for ( intCurTool =0 ; intCurTool < intToolCount ; intCurTool++ )
					{
						tool = this.Tools[intCurTool];
						if ( tool.Visible )
						{
							// A row is closed only when the next visible tool carries a different
							// FloatWrapRow; the new row adds GetSeparatorMargin height if it
							// begins a group, while group breaks inside a row add GetOverflowSize
							// width instead.
							if ( intLastFloatWrap != tool.FloatWrapRow && !intRowFirst )
							{
								// go to a new row
								intHeight += intRowHeight + this.ToolsVSpacing;
								if ( tool.BeginGroup)
									intHeight += intHorizToolGap;
                                    
								if ( intRowWidth > intWidth )
									intWidth = intRowWidth;

								intRowHeight = 0;
								intRowWidth = 0;
								intLastFloatWrap = tool.FloatWrapRow;
							}
							else
							{
								// new group?
								if ( tool.BeginGroup && !intRowFirst )
									intRowWidth += intGroupBarWidth;
							}

							// Example: row tools 30 and 40 wide, 20 and 22 high, ToolsHSpacing 2,
							// no group: intRowWidth ends at 32+42 = 74 and intRowHeight at 22.
							intRowWidth += tool.Size.Width + this.ToolsHSpacing;
							if ( tool.Size.Height > intRowHeight )
								intRowHeight = tool.Size.Height;

							intRowFirst = false;
						}
					}

					// finish off the last row
					intHeight += intRowHeight + this.ToolsVSpacing;
					// One extra pixel and a border on top and bottom are added to the floating
					// height.
					intHeight += 1 + 2 * intToolBorderWidth;
					if ( intRowWidth > intWidth )
						intWidth = intRowWidth;

					// add the borders and an extra space for a bit of padding on the right
					intWidth += 2 * intToolBorderWidth;
					intWidth += this.ToolsHSpacing;
					intHeight += this.ToolsVSpacing;
                        
					// there are no other pieces of the band that need sized
					rectButton = this.captionArea;
					rectButton.Size = Size.Empty;
					this.captionArea = rectButton;

					rectButton = this.grabHandleArea;
					rectButton.Size = Size.Empty;
					this.grabHandleArea = rectButton;

					if ( this.ShowWindowButtons )
					{
						rectButton = Rectangle.Empty;

						// Floating MDI buttons add to the width, as in horizontal docking, with
						// the same 2-pixel gaps.
						int intDockStyles = this.UiToolbarManager.BandDockManager.MenuVisibility;

						if ( (intDockStyles & MdiIconButton) != 0)
						{
							rectButton = this.mdiIconArea;
							rectButton.Width = 16;
							rectButton.Height = 16;

							intWidth += rectButton.Width + 2;
						}

						this.mdiIconArea = rectButton;

						rectButton = Rectangle.Empty;

						if ( ( intDockStyles & MdiMinimizeButton) != 0 )
						{
							rectButton = this.mdiMinArea;
							rectButton.Width = 16;
							rectButton.Height = 16;

							intWidth += rectButton.Width;
						}

						this.mdiMinArea = rectButton;

						rectButton = Rectangle.Empty;

						if ( ( intDockStyles & MdiRestoreButton) != 0 )
						{
							rectButton = this.mdiRestoreArea;
							rectButton.Width = 16;
							rectButton.Height = 16;

							intWidth += rectButton.Width + 2;
						}

						this.mdiRestoreArea = rectButton;

						rectButton = Rectangle.Empty;

						if ( (intDockStyles & MdiCloseButton) != 0 )
						{
							rectButton = this.mdiCloseArea;
							rectButton.Width = 16;
							rectButton.Height = 16;

							intWidth += rectButton.Width + 2;
						}

						this.mdiCloseArea = rectButton;
					}
					else
					{
						rectButton = Rectangle.Empty;

						this.mdiIconArea = rectButton;
						this.mdiMinArea = rectButton;
						this.mdiRestoreArea = rectButton;
						this.mdiCloseArea = rectButton;
					}

				}
				else
				{
					// Horizontal docking lays all visible tools in a single measured row;
					// DockedWrapRow is not considered when measuring.
					intHeight = 0;

					intRowWidth = 0;
					intRowHeight = 0;

					intToolCount = this.Tools.Count;
					// With no tools the row height starts at 22 so the band keeps a minimum
					// thickness.
					if ( intToolCount > 0 )
						intRowWidth = this.ToolsHSpacing;
					else
						intRowHeight = 22;

					bool firstTool = true;

					for ( intCurTool =0 ; intCurTool < intToolCount ; intCurTool++ )
					{
						tool = this.Tools[intCurTool];
						if ( tool.Visible )
						{
							intRowWidth += tool.Size.Width + this.ToolsHSpacing;
							if ( tool.BeginGroup ) 
								if ( !firstTool )
									intRowWidth += intGroupBarWidth;

							if ( tool.Size.Height > intRowHeight )
								intRowHeight = tool.Size.Height;

							firstTool = false;
						}
					}

					intHeight = intRowHeight + 2 * this.ToolsVSpacing + 2 * intToolBorderWidth;
					intWidth = intRowWidth + 2 * intToolBorderWidth;
					// The docked band is never thinner than 22 pixels, whatever the tool heights.
					if ( intHeight < 22 ) 
                        intHeight = 22;

					rect = this.grabHandleArea;
					rect.Size = Size.Empty;

					if ( this.GrabHandle != GrabHandleTypes.None )
					{
						// Here the grab handle stands upright at the start of the row:
						// GetGrabHandleWidth wide and as tall as the band's inner thickness.
						rect.Width = this.GetGrabHandleWidth();
						rect.Height = this.HeightHorizDisplay - 
							2 * intToolBorderWidth - 2 * this.ToolsVSpacing;
						rect.Height = rect.Height - (this.Margins.Top+this.Margins.Bottom);
						
					}

					intWidth += rect.Width;

					this.grabHandleArea = rect;

					rect = this.moreToolsArea;
					rect.Size = Size.Empty;

					if ( this.UiToolbarManager.AllowCustomize && this.ShowToolbarOptions)
					{
						// The more-tools button is as wide as the down-arrow image (large or
						// normal) plus the two style metrics, and adds to the band length.
						rect.Width = intToolBorderHeight + intVertToolGap;

						if ( this.UiToolbarManager.LargeIcons )
							rect.Width += Dock.DownArrowLargeImage.Width;
						else
							rect.Width += Dock.DownArrowImage.Width;

						rect.Height = this.HeightHorizDisplay - 
							2 * intToolBorderWidth - 2 * this.ToolsVSpacing;
						rect.Height = rect.Height - (this.Margins.Top+this.Margins.Bottom);
					}

					intWidth += rect.Width;
					this.moreToolsArea = rect;

					// caption
					rect = this.captionArea;
					rect.Size = Size.Empty;

					if ( this.CaptionStyle == CaptionStyles.Normal && this.Text != null && this.Text.Length > 0 )
					{
						// In horizontal docking the caption is measured as is, plus one
						// ToolsHSpacing gap.
						rect.Size = graphics.MeasureString(this.Text,this.UiToolbarManager.Font).ToSize();
						intWidth += this.ToolsHSpacing;
					}

					intWidth += rect.Width;
					this.captionArea = rect;

					if ( this.ShowWindowButtons )
					{
						rectButton = Rectangle.Empty;

						int intDockStyles = this.UiToolbarManager.BandDockManager.MenuVisibility;

						if ( (intDockStyles & MdiIconButton) != 0)
						{
							rectButton = this.mdiIconArea;
							rectButton.Width = 16;
							rectButton.Height = 16;

							intWidth += rectButton.Width + 2;
						}

						this.mdiIconArea = rectButton;

						rectButton = Rectangle.Empty;

						if ( (intDockStyles & MdiMinimizeButton) != 0 )
						{
							rectButton = this.mdiMinArea;
							rectButton.Width = 16;
							rectButton.Height = 16;

							intWidth += rectButton.Width;
						}

						this.mdiMinArea = rectButton;

						rectButton = Rectangle.Empty;

						if ( (intDockStyles & MdiRestoreButton) != 0 )
						{
							rectButton = this.mdiRestoreArea;
							rectButton.Width = 16;
							rectButton.Height = 16;

							intWidth += rectButton.Width + 2;
						}

						this.mdiRestoreArea = rectButton;

						rectButton = Rectangle.Empty;

						if ( (intDockStyles & MdiCloseButton) != 0 )
						{
							rectButton = this.mdiCloseArea;
							rectButton.Width = 16;
							rectButton.Height = 16;

							intWidth += rectButton.Width + 2;
						}

						this.mdiCloseArea = rectButton;
					}
					else
					{
						rectButton = Rectangle.Empty;

						this.mdiIconArea = rectButton;
						this.mdiMinArea = rectButton;
						this.mdiRestoreArea = rectButton;
						this.mdiCloseArea = rectButton;
					}
				}

				Size size = Size.Empty;

				// Margins are added last; bandSize is what the Size getter returns while AutoSize
				// is on.
				size.Width = intWidth + Margins.Left + Margins.Right;
				size.Height = intHeight + Margins.Top + Margins.Bottom;
				this.bandSize = size;
			}

            // needsInvalidate is raised only when the measured size differs from the size captured
            // at the start.
            if (!sizeOld.Equals(this.Size))
                this.needsInvalidate = true;
		}

		protected override void SetLocations ( Graphics graphics )
		{
			// No layout without a manager or with an empty BandArea; needsLocationSet is cleared
			// only after these checks, so a skipped call is retried later.
			if ( this.UiToolbarManager == null )
				return;

			if( this.BandArea.IsEmpty )
				return;

			this.needsLocationSet = false;

			Rectangle r = this.BandArea;
			Tool tool;

			// Floating is tested first below, so intHoriz only distinguishes top or bottom docking
			// from left or right.
			bool intHoriz = this.DockingArea != DockAreaTypes.Left 
				&& this.DockingArea != DockAreaTypes.Right;

			ToolbarStyles toolbarStyle = this.toolbarManager.ToolbarStyle;

			GetSeparatorMargin(toolbarStyle);
			
			int intGroupBarWidth	= GetOverflowSize(toolbarStyle);

			int intToolBorderWidth	= GetShadowWidth(toolbarStyle);

			// The count is read once; every tool loop below runs over the whole Tools collection
			// and filters visibility itself.
			int intToolCount = this.Tools.Count;

			bool rtl = this.UiToolbarManager.RightToLeftInternal;

			if ( this.DockingArea == DockAreaTypes.Floating )
			{
				// assumption a band uses the entire bounding rect for it's point of reference
				int x = this.Margins.Left + intToolBorderWidth;
				int intRow = 0;
				int y = this.ToolsVSpacing + this.Margins.Top + intToolBorderWidth;

				// get total width to the right edge for the horizontal penetration
				int intTotalSize = this.Margins.Left + 
					this.ToolsHSpacing + this.GrabHandleArea.Width + 
					this.Margins.Right;

				if ( this.ShowWindowButtons )
				{
					// Right-side buttons are laid leftwards from the right edge, past the
					// more-tools width plus 2: close, then restore, then minimize. With r.Right
					// 300 and no more-tools area: close X = 282 (edge 20), restore X = 264 (edge
					// 36), minimize X = 248.
					int intRightEdge = this.MoreToolsArea.Width + 2;

					int intDockStyle = this.UiToolbarManager.BandDockManager.MenuVisibility;

					if ( (intDockStyle & MdiIconButton) != 0 )
					{
						Rectangle rect = this.mdiIconArea;
						rect.Location = Point.Empty;

						// The icon sits at the left before the tools, so x moves past it plus a
						// 2-pixel gap and the first tool starts after it.
						rect.X = r.Left + x + 1;
						// Centred vertically within the first docked row's height.
						rect.Y = r.Top + y + (this.GetDockedRowHeight(0) - rect.Height)/2;

						intTotalSize += rect.Width;
						x += rect.Width + 2;

						this.mdiIconArea = rect;
					}

					if ( (intDockStyle & MdiCloseButton) != 0 )
					{
						Rectangle rect = this.mdiCloseArea;
						rect.Location = Point.Empty;

						rect.X = r.Right - (intRightEdge +rect.Width);
						rect.Y = r.Bottom - rect.Height 
							- (this.GetDockedRowHeight(this.lengthHorizFloat) - rect.Height)/2;

						intTotalSize += rect.Width;
						intRightEdge += rect.Width + 2;

						this.mdiCloseArea = rect;
					}
                    
					if ( (intDockStyle & MdiRestoreButton) != 0 )
					{
						Rectangle rect = this.mdiRestoreArea;
						rect.Location = Point.Empty;

						rect.X = r.Right - (intRightEdge +rect.Width );
						rect.Y = r.Bottom - rect.Height 
							- (this.GetDockedRowHeight(this.lengthHorizFloat) - rect.Height)/2;

						intTotalSize += rect.Width;
						intRightEdge += rect.Width;

						this.mdiRestoreArea = rect;
					}

					if ( (intDockStyle & MdiMinimizeButton) != 0 )
					{
						Rectangle rect = this.mdiMinArea;
						rect.Location = Point.Empty;

						rect.X = r.Right - (intRightEdge +rect.Width );
						rect.Y = r.Bottom - rect.Height 
							- (this.GetDockedRowHeight(this.lengthHorizFloat) - rect.Height)/2;

						intTotalSize += rect.Width;
						intRightEdge += rect.Width;	

						this.mdiMinArea = rect;
					}
				}

				int intWidthForTools = r.Width - intTotalSize;

				bool intFirstTool = true;
                
				for ( int intIndex=0;intIndex<intToolCount;intIndex++ )
				{
					tool=this.Tools[intIndex];
					if ( tool != null && tool.Visible && tool.InternalVisibleTool )
					{
						// if this is a new row
						if ( tool.FloatWrapRow != intRow && !intFirstTool )
						{
							x = this.ToolsHSpacing + this.Margins.Left;
							y += Tools[intIndex-1].Size.Height + this.ToolsVSpacing;

							intRow = tool.FloatWrapRow;
						}
						else
						{
							if ( tool.BeginGroup && !intFirstTool )
								x += intGroupBarWidth;
						}

						Point pt = Point.Empty;
						
						// Right-to-left mirrors the offset within the tool span; e.g. r.Left 0,
						// intWidthForTools 200, x 10, tool width 30 gives pt.X = 160.
						if( this.UiToolbarManager.RightToLeftInternal) 
						{
							pt.X = r.Left + intWidthForTools
								- x - tool.Size.Width;
						}
						else
						{
							pt.X = r.Left + x;
						}

						pt.Y = r.Top + y;

						// set the location
						tool.InvokeSetLocation ( pt );
                        
						// The cursor advances by the tool's width and one spacing whatever the
						// reading direction, since mirroring happens only when pt.X is computed.
						x+= tool.Size.Width + this.ToolsHSpacing;
						intFirstTool = false;
					}
				}
			}
			else
			{
				if ( intHoriz )
				{
					// assumption a band uses the entire bounding rect for it's point of reference
					int intX = this.Margins.Left + intToolBorderWidth;
					int intRow = 0;
					int y = this.ToolsVSpacing + this.Margins.Top + intToolBorderWidth;

					bool intHasFlexItem = false;


					// With no grab handle only the location is cleared; otherwise it goes at the
					// far right in right-to-left and at the cursor otherwise, aligned with the top
					// of the tool row.
					Rectangle rect = this.grabHandleArea;
					if ( this.GrabHandle == GrabHandleTypes.None )
						rect.Location = Point.Empty;
					else
					{
						if ( this.toolbarManager.RightToLeftInternal == true )
						{
							rect.X = r.Right - (rect.Width + (this.Margins.Right-1) + intToolBorderWidth);
						}
						else
						{
							rect.X = r.Left + intX;
						}
						rect.Y = r.Top + this.Margins.Top + intToolBorderWidth + this.ToolsVSpacing;
					}
					this.grabHandleArea = rect;


					rect = this.moreToolsArea;

					// In right-to-left the more-tools area sits at the start of the span, so tools
					// begin after its width; otherwise they begin after the grab handle.
					if ( this.toolbarManager.RightToLeftInternal == true )
					{
						intX += rect.Width;
					}
					else
					{
						intX += this.grabHandleArea.Width; 
					}

					rect.Location = Point.Empty;

					// The more-tools area is placed at the opposite end from the grab handle: left
					// edge in right-to-left, right edge otherwise.
					if ( this.toolbarManager.RightToLeftInternal == true )
					{
						rect.X = r.Left + this.Margins.Left + intToolBorderWidth;
					}
					else
					{
						rect.X = r.Right - (rect.Width + this.Margins.Right + intToolBorderWidth);
					}
					
					rect.Y = r.Top + this.Margins.Top + intToolBorderWidth  + this.ToolsVSpacing;
					this.moreToolsArea = rect;

					// set the location of the caption
					rect = this.captionArea;
					rect.Location = Point.Empty;

					if ( this.Text != null && this.Text.Length > 0 
						&& this.CaptionStyle == CaptionStyles.Normal )
					{
						System.Drawing.Size size = graphics.MeasureString(
							this.Text,this.UiToolbarManager.Font).ToSize();

						// Near alignment in left-to-right, or any non-Near alignment in
						// right-to-left, keeps the caption in the tool flow and advances the
						// cursor past it; the other cases pin it just before the more-tools area
						// at the right.
						if ( this.CaptionAlignment != CaptionAlignments.Far && !rtl
							|| this.CaptionAlignment != CaptionAlignments.Near && rtl )
						{
							rect.X = r.Left + intX;
							intX += rect.Width;
						}
						else
						{
							rect.X = r.Right - (rect.Width + this.MoreToolsArea.Width);							
						}
						
						int intCaptionHeight = size.Height;

						// The caption is centred vertically within the band's inner height using
						// the measured text height.
						rect.Y = r.Top + this.Margins.Top + intToolBorderWidth  
							+ (r.Height - (this.Margins.Top+this.Margins.Bottom + 2*intToolBorderWidth) - intCaptionHeight)/2;
					}
					this.captionArea = rect;

					// get total width to the right edge for the penetration
					int intTotalSize = this.Margins.Left + 
						this.ToolsHSpacing + this.GrabHandleArea.Width + 
						this.MoreToolsArea.Width + this.Margins.Right + this.CaptionArea.Width;

                    // Same button placement as floating, except the right-side buttons are centred
                    // on the row from GetDockedRowHeight(lengthVertFloat).
                    if ( this.ShowWindowButtons )
					{
						int intRightEdge = this.MoreToolsArea.Width + 2;

						int intDockStyle = this.UiToolbarManager.BandDockManager.MenuVisibility;

						if ( (intDockStyle & MdiIconButton) != 0 )
						{
							rect = this.mdiIconArea;
							rect.Location = Point.Empty;

							rect.X = r.Left + intX + 1;
							rect.Y = r.Top + y + (this.GetDockedRowHeight(0) - rect.Height)/2;

							intTotalSize += rect.Width;
							intX += rect.Width + 2;

							this.mdiIconArea = rect;
						}

						if ( (intDockStyle & MdiCloseButton) != 0 )
						{
							rect = this.mdiCloseArea;
							rect.Location = Point.Empty;

							rect.X = r.Right - (intRightEdge +rect.Width);
							rect.Y = r.Bottom - rect.Height 
								- (this.GetDockedRowHeight(this.lengthVertFloat) - rect.Height)/2;

							intTotalSize += rect.Width;
							intRightEdge += rect.Width + 2;

							this.mdiCloseArea = rect;
						}
                        
						if ( (intDockStyle & MdiRestoreButton) != 0 )
						{
							rect = this.mdiRestoreArea;
							rect.Location = Point.Empty;

							rect.X = r.Right - (intRightEdge +rect.Width );
							rect.Y = r.Bottom - rect.Height 
								- (this.GetDockedRowHeight(this.lengthVertFloat) - rect.Height)/2;

							intTotalSize += rect.Width;
							intRightEdge += rect.Width;

							this.mdiRestoreArea = rect;
						}

						if ( (intDockStyle & MdiMinimizeButton) != 0 )
						{
							rect = this.mdiMinArea;
							rect.Location = Point.Empty;

							rect.X = r.Right - (intRightEdge +rect.Width );
							rect.Y = r.Bottom - rect.Height 
								- (this.GetDockedRowHeight(this.lengthVertFloat) - rect.Height)/2;

							intTotalSize += rect.Width;
							intRightEdge += rect.Width;

							this.mdiMinArea = rect;
						}
					}

					// Height of the row being placed, used to centre each tool vertically within
					// it.
					int intBandHeightLeft = this.GetDockedRowHeight(0);

					int intWidthForTools = r.Width - intTotalSize;

                    // Overflow hiding: every visible tool is first marked internally visible and
                    // its width added; then tools are dropped from the end, first those with no
                    // Command or Priority at least 5, then at least 4, down to 1, stopping once
                    // the total fits. Tools with Priority 0 or lower are never hidden. Under
                    // WrapTools the flags are left as they are.
                    if (this.ToolsOverflow != ToolOverflowTypes.WrapTools)
                    {
                        ToolCollection visibleTools = new ToolCollection(this.UiToolbarManager, null);
                        
                        for (int i = 0; i < intToolCount; i++)
                        {
                            tool = this.Tools[i];
                            if (tool != null && tool.Visible)
                            {
                                tool.InternalVisibleTool = true;
                                visibleTools.Add(tool);
                                intTotalSize += tool.Size.Width + this.ToolsHSpacing;
                            }
                        }

                        int priority = 5;
                        bool done = false;
                        while ((intTotalSize > r.Width) && (priority > 0) && (!done))
                        {
                            for (int i = visibleTools.Count - 1; i >= 0; i--)
                            {
                                tool = visibleTools[i];
                                // Example: r.Width 300, total 340, rightmost tool 30 wide with
                                // Priority 5 and spacing 2: it is hidden (308, still too wide) and
                                // the scan continues left to the next qualifying tool before
                                // lowering the threshold.
                                if (tool.Command == null || tool.Command.Priority >= priority)
                                {
                                    int index = this.Tools.IndexOf(tool);

                                    if (index != -1)
                                        this.Tools[index].InternalVisibleTool = false;

                                    intTotalSize -= tool.Size.Width + ToolsHSpacing;
                                    visibleTools.RemoveAt(i);

                                    if (intTotalSize <= r.Width)
                                    {
                                        done = true;
                                        break;
                                    }
                                }
                            }
                            priority--;
                        }
                    }

                    bool intFirstTool = true;

                    // set the locations on the tools

                    for (int intIndex = 0; intIndex < intToolCount; intIndex++)
                    {
                        tool = this.Tools[intIndex];

                        if (tool != null && tool.Visible && tool.InternalVisibleTool)
                        {
                            // Records that a spring tool is present so the leftover space can be
                            // given to it after placement.
                            if ((tool is ISpringSizable) && ((ISpringSizable)tool).IsSpring)
                            {
                                intHasFlexItem = true;
                            }

                            // A new docked row restarts the cursor after the grab handle and
                            // advances y by the finished row's height, then reads the new row's
                            // height.
                            if ( tool.DockedWrapRow != intRow && !intFirstTool )
                            {
                                intX = this.ToolsHSpacing + this.Margins.Left + this.GrabHandleArea.Width + intToolBorderWidth;
                                y += intBandHeightLeft + this.ToolsVSpacing;

                                intRow = tool.DockedWrapRow;
                                intBandHeightLeft = this.GetDockedRowHeight(intRow);
                            }
                            else
                            {
                                if (tool.BeginGroup && !intFirstTool)
                                {
                                    intX += intGroupBarWidth;
                                }
                            }

                            Point pt = Point.Empty;

                            if (this.UiToolbarManager.RightToLeftInternal)
                            {
                                pt.X = r.Left + intWidthForTools
                                    - intX - tool.Size.Width;
                            }
                            else
                            {
                                pt.X = r.Left + intX;
                            }

                            // Tools are centred within their row; a 20-pixel tool in a 24-pixel
                            // row sits 2 pixels down.
                            pt.Y = r.Top + y + (intBandHeightLeft - tool.Size.Height)/2;
                            tool.InvokeSetLocation(pt);

                            intX += tool.Size.Width + this.ToolsHSpacing;
                            intFirstTool = false;
                        }
                    }



					// The space between the end of the tools and the right boundary (more-tools
					// area, or r.Right if that rectangle is all zero, or the minimize button when
					// it has been placed) is handed to the last spring tool.
					if ( intHasFlexItem )
					{
						Rectangle rectRight = this.moreToolsArea;

						if ( rectRight.IsEmpty )
						{
							rectRight.X = r.Right;
							rectRight.Y = r.Top + 1;
							rectRight.Height = r.Height - 2;
						}

						if ( this.MdiMinArea.IsEmpty == false )
							rectRight = this.mdiMinArea;

						// Example: tools end at 250 from r.Left 0 and the boundary X is 300, so 50
						// pixels are to be filled; a negative value shrinks instead.
						int intWidthNeeded = rectRight.X - (r.Left + intX);
					

						if (intWidthNeeded != 0)	
						{
							// Walks from the end: each non-spring tool after the spring is shifted
							// by the gap (right in left-to-right, left in right-to-left) until the
							// last spring tool is reached.
							for (int i = intToolCount - 1; i >= 0; i--)
							{
								tool = this.Tools[i];

								if ( tool != null && tool.Visible && tool.InternalVisibleTool)

								{
									if ( tool is ISpringSizable && 
										((ISpringSizable)tool).IsSpring)
									{
										if (this.UiToolbarManager.RightToLeftInternal)
										{
											Point ptNewLocation = Point.Empty;
											ptNewLocation.X = tool.Location.X - intWidthNeeded;
											ptNewLocation.Y = tool.Location.Y;								
											tool.InvokeSetLocation(ptNewLocation);
										}

										Size sizeNewSize = Size.Empty;
										// The spring grows by the gap and takes the boundary
										// rectangle's height.
										sizeNewSize.Width = tool.Size.Width + intWidthNeeded;
										sizeNewSize.Height = rectRight.Height;
										((ISpringSizable)tool).SetSpringSize(sizeNewSize, graphics);

										// Returns at once, so only the last spring tool is resized
										// and nothing after this loop runs.
										return;
									}
									else
									{
										Point ptNewLocation = Point.Empty;
                                    
										if (this.UiToolbarManager.RightToLeftInternal)
										{
											ptNewLocation.X = tool.Location.X - intWidthNeeded;
										}
										else
										{
											ptNewLocation.X = tool.Location.X + intWidthNeeded;
										}
                                    
										ptNewLocation.Y = tool.Location.Y;
                                        
										tool.InvokeSetLocation(ptNewLocation);
									}
								}
							}
						}
					}

				}
				else
				{
					// assumption a band uses the entire bounding rect for it's point of reference
					int intY = this.Margins.Top + intToolBorderWidth;

				
					Rectangle rect = this.grabHandleArea;
					if ( this.GrabHandle == GrabHandleTypes.None )
						rect.Location = Point.Empty;
					else
					{
						// The grab handle goes at the top, offset across the band by margin,
						// border and ToolsVSpacing.
						rect.X = r.Left + this.Margins.Left + intToolBorderWidth + this.ToolsVSpacing;
						rect.Y = r.Top + this.Margins.Top + intY;
					}
					this.grabHandleArea = rect;

					intY += rect.Height;
					// set the location to the special item
					rect = this.moreToolsArea;
					rect.Location = Point.Empty;

					// The more-tools area is pinned to the bottom of the band.
					rect.X = r.Left + this.Margins.Left + intToolBorderWidth + this.ToolsVSpacing;
					rect.Y = r.Bottom - (this.MoreToolsArea.Height + this.Margins.Bottom + intToolBorderWidth);

					this.moreToolsArea = rect;

					// set the location of the caption
					rect = this.captionArea;
					rect.Location = Point.Empty;

                    if ( this.Text != null && this.Text.Length > 0 
						&& this.CaptionStyle == CaptionStyles.Normal )
					{
						Size size = graphics.MeasureString(
							this.Text,this.UiToolbarManager.Font).ToSize();

						// Same alignment rule as horizontal docking: in-flow captions go below the
						// grab handle and advance intY, the others sit just above the more-tools
						// area.
						if ( this.CaptionAlignment != CaptionAlignments.Far && !rtl
							|| this.CaptionAlignment != CaptionAlignments.Near && rtl )
						{
							rect.Y = r.Top + intY;
							intY += rect.Height;
						}
						else
						{
							rect.Y = r.Bottom - (this.MoreToolsArea.Height + rect.Height);
						}
						
						int intCaptionWidth = size.Height;

						// The caption is centred across the band, using the measured text height
						// as its width because it runs vertically.
						rect.X = r.Left + this.Margins.Left + intToolBorderWidth  
							+ (r.Width - (this.Margins.Left+this.Margins.Right + 2*intToolBorderWidth) - intCaptionWidth)/2;
					}
					this.captionArea = rect;

					bool intHasFlexItem = false;
					int intRow = 0;
					int intX = this.ToolsVSpacing + this.Margins.Left + intToolBorderWidth;

					// get total width to the right edge for the penetration
					int intTotalSize = this.Margins.Top + 
						this.ToolsHSpacing + this.GrabHandleArea.Height + 
						this.Margins.Bottom + this.CaptionArea.Height;

					if ( this.ShowWindowButtons )
					{
						// Icon at the top after the caption; close, restore and minimize are laid
						// upward from the bottom, past the more-tools height plus 2.
						int intRightEdge = this.MoreToolsArea.Height + 2;

						int intDockStyle = this.UiToolbarManager.BandDockManager.MenuVisibility;

						if ( (intDockStyle & MdiIconButton) != 0 )
						{
							rect = this.mdiIconArea;
							rect.Location = Point.Empty;

							rect.Y = r.Top + intY + 1;
							rect.X = r.Right - rect.Width -
								(this.GetDockedRowWidth(this.lengthVertFloat) - rect.Width)/2;

							intTotalSize += rect.Height;
							intY += rect.Height + 2;

							this.mdiIconArea = rect;
						}

						if ( (intDockStyle & MdiCloseButton) != 0 )
						{
							rect = this.mdiCloseArea;
							rect.Location = Point.Empty;

							rect.Y = r.Bottom - (intRightEdge +rect.Height );
							rect.X = r.Left + intX + 
								(this.GetDockedRowWidth(0) - rect.Width)/2;

							intTotalSize += rect.Height;
							intRightEdge += rect.Height + 2;

							this.mdiCloseArea = rect;
						}
                        
						if ( (intDockStyle & MdiRestoreButton) != 0 )
						{
							rect = this.mdiRestoreArea;
							rect.Location = Point.Empty;

							rect.Y = r.Bottom - (intRightEdge +rect.Height );
							rect.X = r.Left + intX + 
								(this.GetDockedRowWidth(0) - rect.Width)/2;

							intTotalSize += rect.Height;
							intRightEdge += rect.Height;

							this.mdiRestoreArea = rect;
						}

						if ( (intDockStyle & MdiMinimizeButton) != 0 )
						{
							rect = this.mdiMinArea;
							rect.Location = Point.Empty;

							rect.Y = r.Bottom - (intRightEdge +rect.Height );
							rect.X = r.Left + intX + 
								(this.GetDockedRowWidth(0) - rect.Width)/2;

							intTotalSize += rect.Height;
							intRightEdge += rect.Height;

							this.mdiMinArea = rect;
						}
					}


					// Same priority-based hiding as horizontal docking, measured with tool heights
					// against r.Height.
					if( this.ToolsOverflow != ToolOverflowTypes.WrapTools )
					{
						ToolCollection visibleTools = new ToolCollection( this.UiToolbarManager, null );
						for( int i = 0; i < this.Tools.Count; i++ )
						{
							tool = this.Tools[i];
							if( tool != null && tool.Visible )
							{
								tool.InternalVisibleTool = true; 
								visibleTools.Add( tool );
								intTotalSize += tool.Size.Height + this.ToolsHSpacing;
							}
						}

						int intPriority = 5;
						bool done = false;
						while( intTotalSize > r.Height && intPriority > 0 && !done )
						{
							for( int i = visibleTools.Count - 1; i >= 0; i-- )
							{
								tool = visibleTools[ i ];
								if( tool.Command == null || tool.Command.Priority >= intPriority )
								{
									int index = this.Tools.IndexOf( tool );

									if ( index != -1 )
									{
										this.Tools[index].InternalVisibleTool = false;
									}

									intTotalSize -= tool.Size.Height + this.ToolsHSpacing;
									visibleTools.RemoveAt( i );
									if( intTotalSize <= r.Height )
									{
										done = true;
										break;
									}
								}
							}
							intPriority--;
						}
					}

					bool intFirstTool = true;

					// set the locations on the tools
					for ( int intIndex=0;intIndex<intToolCount;intIndex++ )
					{
						tool=this.Tools[intIndex];
						if ( tool != null && tool.Visible && tool.InternalVisibleTool )
						{
							// has a flexible tool been placed in this band yet?
							if ( tool is ISpringSizable &&
								((ISpringSizable)tool).IsSpring)
							{
								intHasFlexItem = true;
							}

							// if this is a new row then start it at the first pos
							if ( tool.DockedWrapRow != intRow && !intFirstTool )
							{
								intY = this.ToolsHSpacing + this.Margins.Top;
								intX += this.Tools[intIndex-1].Size.Width + this.ToolsVSpacing;

								intRow = tool.DockedWrapRow;
							}
							else
							{
								// Group breaks within a column add GetOverflowSize length
								// downward.
								if ( tool.BeginGroup && !intFirstTool)
									intY += intGroupBarWidth;
							}

							Point pt = Point.Empty;
							pt.X = r.Left + intX;
							pt.Y = r.Top + intY;
							tool.InvokeSetLocation(pt);

							intY += tool.Size.Height + this.ToolsHSpacing;

							intFirstTool = false;
						}
					}

					// Leftover height down to the more-tools area, or to the minimize button when
					// present, goes to the last spring tool; non-spring tools below it are shifted
					// down by the same amount.
					if ( intHasFlexItem )
					{
						Rectangle rectBottom = this.moreToolsArea;
						
						if ( !this.MdiMinArea.IsEmpty )
							rectBottom = this.mdiMinArea;

						int intHeightNeeded = rectBottom.Y - (r.Top + intY);

						if (intHeightNeeded != 0)	
						{
							for (int i = intToolCount - 1; i >= 0; i--)
							{
								tool = this.Tools[i];
								if ( tool != null && tool.Visible && tool.InternalVisibleTool)
								{
									if (tool is ISpringSizable &&
										((ISpringSizable)tool).IsSpring)
									{
										Size sizeNewSize = Size.Empty;
										// The spring spans the boundary rectangle's width and
										// gains the leftover height.
										sizeNewSize.Width = rectBottom.Width;
										sizeNewSize.Height = tool.Size.Height + intHeightNeeded;
										((ISpringSizable)tool).SetSpringSize(sizeNewSize, graphics);

										// Only the last spring tool is resized; the method ends
										// here.
										return;
									}
									else
									{
										Point ptNewLocation = Point.Empty;
										ptNewLocation.X = tool.Location.X;
										ptNewLocation.Y = tool.Location.Y + intHeightNeeded;
										tool.InvokeSetLocation(ptNewLocation);
									}
								}
							}
						}
					}
				}
			}
		}
   
        /// <summary>
        /// called to obtain the size of the band
        /// </summary>
        public override System.Drawing.Size Size 
		{ 
			get
			{
				// While AutoSize is on the size is whatever CalcSize last stored in bandSize, so
				// setting Size has no effect.
				if ( this.AutoSize )
				{
					return this.bandSize; 
				}
				else
				{
					return base.Size;
				}
			} 
			set 
			{ 
				// Ignored while AutoSize is on or when unchanged; otherwise all three flags are
				// raised so the next pass re-measures, re-places and repaints, and Refresh is
				// called.
				if ( !this.AutoSize && base.Size != value )
				{
					base.Size = value; 
                        
					this.needsCalcSize = true;
					this.needsLocationSet = true;
					this.needsInvalidate = true;
                    
					this.IsDirty = true;
					this.Refresh();
				}
			} 
		}
        
		#region ShouldSerialize / Reset

        #region ShouldSerializeShowToolbarOptions

        /// <summary>
		/// This shadow property relies on the ShouldSerializeShowToolbarOptions to determine if it will serialize
		/// </summary>
		protected override bool ShouldSerializeShowToolbarOptions()
		{
			// Serialized only when true, since the constructor's default is false.
			return this.ShowToolbarOptions;
		}

		/// <summary>
		/// This shadow property relies on the ShouldSerializeShowToolbarOptions to determine if it will serialize
		/// </summary>
		protected override void ResetShowToolbarOptions()
		{
			this.ShowToolbarOptions = false;
		}

        #endregion

        #region ShouldSerializeStretch

        /// <summary>
        /// This shadow property relies on the ShouldSerializeStretch to determine if it will serialize
        /// </summary>
        protected override bool ShouldSerializeStretch()
        {
            bool defaultStretch = true;
            // Stretch defaults to true for a menubar, so only false is persisted.
            return this.Stretch != defaultStretch;
        }

        /// <summary>
        /// This shadow property relies on the ShouldSerializeStretch to determine if it will serialize
        /// </summary>
        protected override void ResetStretch()
        {
            this.Stretch = true;
        }

        #endregion

        #region ShouldSerializeGrabHandle

        /// <summary>
        /// This shadow property relies on the ShouldSerializeGrabHandle to determine if it will serialize
        /// </summary>
        protected override bool ShouldSerializeGrabHandle()
        {
            // GrabHandle defaults to None here, so any other value is persisted.
            return this.GrabHandle != GrabHandleTypes.None;
        }

        /// <summary>
        /// This shadow property relies on the ShouldSerializeGrabHandle to determine if it will serialize
        /// </summary>
        protected override void ResetGrabHandle()
        {
            this.GrabHandle = GrabHandleTypes.None;
        }

        #endregion

        #region ShouldSerializeToolsOverflow

        /// <summary>
        /// This shadow property relies on the ShouldSerializeToolsOverflow to determine if it will serialize
        /// </summary>
        protected override bool ShouldSerializeToolsOverflow()
        {
            // WrapTools is the menubar default; only a different overflow mode is persisted.
            return this.ToolsOverflow != ToolOverflowTypes.WrapTools;
        }

        /// <summary>
        /// This shadow property relies on the ShouldSerializeToolsOverflow to determine if it will serialize
        /// </summary>
        protected override void ResetToolsOverflow()
        {
            this.ToolsOverflow = ToolOverflowTypes.WrapTools;
        }

        #endregion

        #region ShouldSerializeSize

        /// <summary>
        /// This shadow property relies on the ShouldSerializeSize to determine if it will serialize
        /// </summary>
        protected override bool ShouldSerializeSize()
        {
            // An auto-sized band recomputes its size in CalcSize, so Size is persisted only when
            // AutoSize is off.
            return !this.AutoSize;
        }

        #endregion

        #endregion

        /// <summary>
        /// Disposes of the resources used by this instance
        /// </summary>
        /// <param name="disposing">True if explicitly called</param>
        protected override void Dispose(bool disposing)
        {
            // Menubar holds no resources of its own; disposal is entirely the base band's.
            base.Dispose (disposing);

        }
    }
}
