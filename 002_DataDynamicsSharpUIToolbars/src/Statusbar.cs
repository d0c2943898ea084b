/*
 * Provides a status bar band that docks at the bottom by default, lays out its tools in one row
 * (or a column, or wrapped rows when floating), hides tools that do not fit, stretches a spring
 * tool over leftover space and paints a resize grip at its far end. CalcSize measures the tools
 * and sets the sizes of the grab handle, options, caption and sizer rectangles. SetLocations reads
 * those sizes to position the rectangles and every tool, so CalcSize has to run before it.
 * SetLocations also sets each tool's InternalVisibleTool flag, and DrawTools reads it to paint
 * only the tools that fit. The sizer style is kept in both the XML and the tagged binary layout
 * formats.
 */
using System;
using System.IO;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml;
using System.ComponentModel;

namespace DataDynamics.SharpUI.Toolbars
{
    /// <summary>
    ///  The StatusBar is the area that you use for displaying information about the current state of the application.
    /// </summary>
    /// <remarks>
    /// <para>
    ///  There are significant differences in the properties of the <see cref="Statusbar"/> class and the properties of the <see cref="ToolbarsBand"/> class.
    /// </para>
    /// </remarks>
    [ToolboxItem(false)]
    [DesignTimeVisible(false)]
    public sealed class Statusbar : DockableBand
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the Statusbar class.
        /// </summary>
        public Statusbar()
            : base()
        {
            // These defaults differ from a plain toolbar band: stretched across the dock, docked
            // at the bottom, not hideable, overflowing tools hidden rather than wrapped, no
            // options button and no grab handle. The ShouldSerialize and Reset overrides further
            // down use the same values, so the designer persists only values that differ from
            // them.
            this.Stretch = true;
            this.DockingArea = DockAreaTypes.Bottom;
            this.AllowedDockAreas = 4;
            this.allowHideValue = false;
            this.ToolsOverflow = ToolOverflowTypes.Hide;

            // SizerStyle
            _sizer = SizerStyles.Office;
            this.ToolsHSpacing = 2;
            this.ShowToolbarOptions = false;
            this.GrabHandle = GrabHandleTypes.None;
        }

        /// <summary>
        /// Initializes a new instance of the Statusbar class from an existing instance of the Statusbar class.
        /// </summary>
        /// <param name="statusbar">The statusbar object from which to create the new Statusbar object.</param>
        public Statusbar( Statusbar statusbar ) : base( statusbar ) 
        {
        }

        #endregion

        #region DrawTools

        /// <summary>
        /// Used internally to handle the representation of the band on the screen
		/// </summary>
		/// <param name="g">The Graphics object to draw into</param>
		/// <param name="rcDrawLoc">The drawing area</param>
		/// <param name="horizontal">Whether or not the band is drawn horizontally or vertically</param>
        protected override void DrawTools( Graphics g, Rectangle rcDrawLoc, bool horizontal )
		{
            // A floating band can wrap its tools onto several rows keyed by FloatWrapRow, and this
            // branch draws every visible tool. The floating layout in SetLocations never runs the
            // priority hiding used by the docked branches, so no tool is left hidden here.
            if ( DockingArea == DockAreaTypes.Floating )
            {
				// prevWrapRow holds the wrap row of the last drawn tool. firstLoopThrough keeps a
				// group marker from being drawn before the very first visible tool.
				int prevWrapRow = 0;
                bool firstLoopThrough = true;

                int toolsCount = Tools.Count;

                this.GetFloatRowHeight( 0 );

                for ( int i = 0; i < toolsCount; i++ )
                {
					Tool tool = Tools[i];

					if ( null == tool )
						continue;

                    if ( !tool.Visible )
                        continue;

					// When a tool opens a new wrap row, its group marker is drawn with a false
					// flag, unlike the true flag used for a marker inside a row, and the height of
					// the new row is fetched.
					if ( tool.FloatWrapRow != prevWrapRow && !firstLoopThrough )
					{
						prevWrapRow = tool.FloatWrapRow;

						// draw the begining group marker
						if ( tool.BeginGroup )
							ToolRenderer.DrawTool( g, tool, this.toolbarManager, false );

						this.GetFloatRowHeight( prevWrapRow );
					}
					else if ( tool.BeginGroup && !firstLoopThrough )
					{
						// draw the begining group marker
						ToolRenderer.DrawTool( g, tool, this.toolbarManager, true );
					}

					// The flag is set again before drawing because the floating pass of
					// SetLocations skips tools that have it off; the tool is then drawn at the
					// Location that SetLocations gave it.
					tool.InternalVisibleTool = true;
					tool.Draw( g, tool.Location );

					firstLoopThrough = false;
                } // for ( int i = 0; i < this.Tools.Count; i++ )

                // Floating drawing ends here, and the two branches below apply only to docked
                // bands.
                return;
            }

			// The docked branches draw only the tools that SetLocations' overflow pass left
			// visible (InternalVisibleTool true). A change of DockedWrapRow only updates the
			// tracking value and draws no marker, so a group that begins a new row gets no
			// separator.
			if ( horizontal )
			{
				int prevWrapRow = 0;
				bool firstLoopThrough = true;

                int toolsCount = Tools.Count;

                for ( int i = 0; i < toolsCount; i++ )
				{
					Tool tool = Tools[i];

					if ( tool != null && tool.Visible && tool.InternalVisibleTool == true )
					{
						if ( tool.DockedWrapRow != prevWrapRow && !firstLoopThrough )
						{
							prevWrapRow = tool.DockedWrapRow;

						}
						else if ( tool.BeginGroup && !firstLoopThrough )
						{
							// draw the begining group marker
							ToolRenderer.DrawTool( g, tool, this.toolbarManager, true );
						}
							
						// Tools are drawn at the positions stored by SetLocations, and nothing is
						// measured here.
						tool.Draw( g, tool.Location );

						firstLoopThrough = false;
					}
				}
			}
			else // vertical
			{
				// The vertical branch matches the horizontal one because orientation is already
				// encoded in each tool's Location.
				int prevWrapRow = 0;
				bool firstLoopThrough = true;

                int toolsCount = Tools.Count;

                for ( int i = 0; i < toolsCount; i++ )
				{
					Tool tool = Tools[i];

					if ( tool != null && tool.Visible && tool.InternalVisibleTool == true )
					{
						if ( tool.DockedWrapRow != prevWrapRow && !firstLoopThrough )
						{
							prevWrapRow = tool.DockedWrapRow;
						
						}
						else if ( tool.BeginGroup && !firstLoopThrough )
						{
							// draw the begining group marker
							ToolRenderer.DrawTool( g, tool, this.toolbarManager, true );
						}

						tool.Draw( g, tool.Location );

						firstLoopThrough = false;
					}
				}
			}
        }

        #endregion DrawTools

        #region SaveXml

        /// <summary>
        /// Used internally to serialize the band states to an XmlDocument.
        /// </summary>
        /// <param name="elm">The xml element</param>
        /// <param name="layoutDoc">The Xml document to save to</param>
        protected override void SaveXml(XmlElement elm, XmlDocument layoutDoc)
        {
            // Base attributes are written first, then the sizer style is stored as its integer
            // enum value under the SizerStyle attribute, which LoadXml reads back.
            base.SaveXml(elm, layoutDoc);

            // save the toolbar style
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "SizerStyle", (int)_sizer );
        }

        /// <summary>
        /// Used internally to serialize the band states to an output writer in Binary format.
        /// </summary>
        /// <param name="bwOut"></param>
        protected override void SaveInternal(BinaryWriter bwOut)
        {
            // The base state is written first, so LoadInternal can read it back in the same order
            // before it reaches this class's tagged section.
            base.SaveInternal(bwOut);

            // Writes a 16-bit tag followed by the sizer style as a 32-bit int. LoadInternal
            // matches on the same tag value.
            bwOut.Write((short)548);
            bwOut.Write((int)_sizer);

            // This terminating tag ends the section; LoadInternal keeps reading tags until it sees
            // it.
            bwOut.Write((short)4095);
        }

        /// <summary>
        /// Used internally to deserialize the band states from an XmlDocument.
        /// </summary>
        /// <param name="elm">The XmlElement which represents this band</param>
        protected override void LoadXml(XmlElement elm)
        {
            // The base state must be restored first so the element is read in the same order it
            // was written.
            base.LoadXml(elm);

            // restore toolbar style
            int iSizerStyle = 0;
            // If the attribute is absent or not an integer, the current sizer style is kept, so a
            // layout without it keeps the constructor default of Office.
            if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "SizerStyle", ref iSizerStyle))
            {
                _sizer = (SizerStyles)iSizerStyle;
            }
        }

        /// <summary>
        /// Used internally to deserialize the band states from an input reader in Binary format.
        /// </summary>
        /// <param name="brIn">The BinaryReader with which to view state</param>
        protected override void LoadInternal(BinaryReader brIn)
        {
            base.LoadInternal(brIn);

            // Reads 16-bit tags in a loop until the terminator written by SaveInternal. Each tag
            // selects which value follows it.
            int tag = brIn.ReadInt16();

            while (4095 != tag)
            {
                switch (tag)
                {
                    case 548:
                        // The int is cast straight to SizerStyles, with no range check on the
                        // stored value.
                        this._sizer = (SizerStyles)brIn.ReadInt32();
                        break;
                }

                tag = brIn.ReadInt16();
            }
        }

        #endregion SaveXml

        #region DrawAdornments

        /// <summary>
        /// Draws the decorations for the toolbar
        /// </summary>
        /// <param name="theGraphics">The graphics surface to paint</param>
        /// <param name="rectangle">The area to paint</param>
        /// <param name="horizontal">Whetehr is to paint horizontally</param>
        protected override void DrawAdornments(Graphics theGraphics,
            Rectangle rectangle, bool horizontal)
        {
            // The grip is painted before the base adornments, so anything the base draws over the
            // same area lands on top of it.
            this.DrawSizer(theGraphics);

            base.DrawAdornments(theGraphics, rectangle, horizontal);
        }

        /// <summary>
        /// Used to draw the sizer
        /// </summary>
        /// <param name="theGraphics"></param>
        internal void DrawSizer(Graphics theGraphics)
        {
            // The grip is painted only when the band is docked at the bottom and the manager's
            // parent is a Form that is not maximized. With any other parent no grip is drawn, even
            // though CalcSize still reserves its area.
            if (this.DockingArea == DockAreaTypes.Bottom)
            {
                // DrawSizerGrip receives the SizerArea rectangle positioned by SetLocations and
                // the current style, so the grip follows the last layout pass.
                if (this.toolbarManager.Parent != null &&
                    this.toolbarManager.Parent is Form && ((Form)this.toolbarManager.Parent).WindowState != FormWindowState.Maximized)
                    ToolbarPainting.BorderPainter.DrawSizerGrip(theGraphics, this.SizerArea, this._sizer, this.toolbarManager);
            }
        }

        #endregion DrawAdornments

        #region ConvertTool

        /// <summary>
        /// Returns the given tool unchanged instead of converting it into another tool type.
        /// </summary>
        internal protected override Tool ConvertTool(Tool t)
        {
            return t;
        }

        #endregion ConvertTool

        #region Properties

        #region AllowHide

        /// <summary>
        /// Gets or sets whether a Statusbar can be hidden (closed).
        /// </summary>
        [DefaultValue(false)]
        [LocalizableAttribute(true)]
        [DescriptionAttribute("Gets or sets whether a Statusbar can be hidden (closed).")]
        public new bool AllowHide
        {
            // Storage stays in the base. With DefaultValue(false) matching the constructor
            // setting, the designer persists the property only when it is set to true.
            get { return base.AllowHide; }
            set { base.AllowHide = value; }
        }

        #endregion AllowHide

        #region Sizer

        /// <summary>
        /// Holds the grip style. GetSizerThickness turns it into the grip's thickness, DrawSizer
        /// paints it, and it is saved in both the XML and binary layouts.
        /// </summary>
        private SizerStyles _sizer;

        /// <summary>
        /// Gets or sets how the sizer should be drawn. 
        /// </summary>
        /// <value>
        /// A <see cref="SizerStyles"/> value that specifies how the Sizer should be drawn.
        /// </value>
        [DefaultValue(SizerStyles.Office)]
        [DescriptionAttribute("Gets or sets how the sizer should be drawn.")]
        [LocalizableAttribute(true)]
        public SizerStyles Sizer
        {
            get { return this._sizer; }
            // Setting the style does not flag the band for recalculation, so the new thickness
            // only takes effect on the next CalcSize.
            set { this._sizer = value; }
        }

        #endregion Sizer

        #region GetSizerThickness

        internal int GetSizerThickness()
        {
            // Gives the grip's thickness in pixels along the band's length. For example, Office
            // gives 13, so a horizontal docked band grows by 13 plus 6 in CalcSize. None and any
            // unlisted style give 0.
            switch (this._sizer)
            {
                case SizerStyles.Office:
                    return 13;
                case SizerStyles.Office2003:
                    return 16;
                case SizerStyles.VS:
                    return 12;
                default:
                    return 0;
            }
        }

        #endregion GetSizerThickness

        #region CalcSize

        /// <summary>
        /// Used to calculate the size for the band based on the contained tools.
        /// </summary>
        /// <param name="graphics">A Graphics object which can be used for determining size of a tool.</param>
        protected internal override void CalcSize(Graphics graphics)
        {
            // Without a manager or a loaded arrow image, sizing is skipped. The needsCalcSize flag
            // then stays set, so a later call tries again.
            if (null == UiToolbarManager || null == Dock.DownArrowImage)
                return;

            this.needsCalcSize = false;

            // The size is captured before measuring so the end of the method can compare it and
            // raise needsInvalidate only on a change. In AutoSize mode this value is the previous
            // bandSize.
            Size originalSize = Size;

            int numOfTools = tools.Count;

            // Each tool re-measures itself only when it is flagged, so the layout below reads
            // current tool sizes.
            for (int i = 0; i < numOfTools; i++)
            {
                Tool tool = tools[i];

                if (tool.NeedsCalcSize)
                    tool.InvokeCalcSize(graphics);
            }

            ToolbarStyles toolbarStyle = this.UiToolbarManager.ToolbarStyle;

            // The four spacings come from the manager's toolbar style. beginGroupHSpacing is added
            // when a group starts a new floating row, and beginGroupVSpacing before a group start
            // inside a row or column. The other two only size the options area.
            int beginGroupHSpacing = GetSeparatorMargin(toolbarStyle);
            int beginGroupVSpacing = GetOverflowSize(toolbarStyle);
            int toolSpacing = GetMinimumWidth(toolbarStyle);
            int toolVSpacing = GetMinimumHeight(toolbarStyle);

            int iCaptionHeight = 0;
            int iExtraSpacing = 0;
            int iPrevWrapRow = 0;
            int iRowHeight = 0;
            int iColWidth = 0;
            int iToolbarHeight = 0;
            int iToolbarWidth = 0;

            // On a left or right dock the tools stack in one column. The height is the sum of the
            // tool heights plus ToolsHSpacing each, and the width is the widest tool, at least 22.
            // For example, tools 20 and 24 tall with spacing 2 give 22 + 26 = 48.
            if (this.DockingArea == DockAreaTypes.Left || this.DockingArea == DockAreaTypes.Right)
            {
                bool visibleToolFound = false;

                iColWidth = 22;

                for (int i = 0; i < numOfTools; i++)
                {
                    Tool tool = Tools[i];

                    if (tool.Visible)
                    {
                        visibleToolFound = true;

                        iRowHeight +=  tool.Size.Height + ToolsHSpacing;

                        // The exemption uses the list index, so only the tool at index 0 is spared
                        // the group spacing, whether or not earlier tools are visible.
                        if (tool.BeginGroup && i != 0)
                            iRowHeight += beginGroupVSpacing;

                        if (tool.Size.Width > iColWidth)
                            iColWidth = tool.Size.Width;
                    }
                }

                // With no visible tools the column is 21 wide rather than the 22 starting value.
                if (!visibleToolFound)
                    iColWidth = 21;

                // The column width gets ToolsVSpacing on both sides, so a 22-wide column with
                // spacing 2 gives a band 26 wide.
                iToolbarWidth = iColWidth + (2 * this.ToolsVSpacing) + iCaptionHeight + iExtraSpacing;
                iToolbarHeight = iRowHeight;

                // grab handle
                Rectangle rcGrab = this.grabHandleArea;
                // Sizes are cleared first so a disabled part adds nothing. Only sizes are set
                // here, and SetLocations fills in the locations.
                rcGrab.Size = Size.Empty;
                if (GrabHandleTypes.None != this.GrabHandle)
                {
                    // On a vertical band the grab handle lies across the column. Its height is the
                    // handle thickness and its width is the horizontal display height minus
                    // spacing and margins.
                    rcGrab.Height = this.GetGrabHandleWidth();
                    rcGrab.Width = this.HeightHorizDisplay - (2 * this.ToolsVSpacing);
                    rcGrab.Width -= (this.Margins.Left + this.Margins.Right);
                }
                this.grabHandleArea = rcGrab;
                iToolbarHeight += rcGrab.Height;

                // sizer area
                Rectangle rcSizer = this.m_rcSizer;
                // The sizer is sized the same way as the grab handle: its thickness runs along the
                // column and adds to the band height, so the Office style adds 13.
                rcSizer.Size = Size.Empty;

                // case 2088: Adding caption breaks the sizer on docked statusbars.
                if (this.Sizer != SizerStyles.None)
                {
                    rcSizer.Height = this.GetSizerThickness();
                    rcSizer.Width = this.HeightHorizDisplay - (2 * this.ToolsVSpacing);
                    rcSizer.Width -= (this.Margins.Left + this.Margins.Right);
                }
                this.m_rcSizer = rcSizer;
                iToolbarHeight += rcSizer.Height;

                Rectangle rcOptionsArea = this.moreToolsArea;
                rcOptionsArea.Size = Size.Empty;
                // The options area gets a size only when the manager allows customizing and
                // ShowToolbarOptions is on, which the constructor turns off.
                if (this.UiToolbarManager.AllowCustomize &&
                    this.ShowToolbarOptions)
                {
                    // The height is the two style spacings plus the left-arrow image height, large
                    // or small according to the manager's LargeIcons setting.
                    rcOptionsArea.Height = toolVSpacing + toolSpacing;

                    if (this.UiToolbarManager.LargeIcons)
                        rcOptionsArea.Height += Dock.LeftArrowLargeImage.Height;
                    else
                        rcOptionsArea.Height += Dock.LeftArrowImage.Height;

                    // because on vertical toolbars ,the icon is stretched 
                    rcOptionsArea.Width = this.HeightHorizDisplay - (2 * this.ToolsVSpacing);
                    rcOptionsArea.Width -= (this.Margins.Left + this.Margins.Right);
                }

                iToolbarHeight += rcOptionsArea.Height;
                this.moreToolsArea = rcOptionsArea;

                // A vertical caption swaps the measured width and height. A text measured at 60 by
                // 14 gives an area 14 wide and 60 tall, plus ToolsVSpacing added to the band
                // height.
                Rectangle rcCaption = this.captionArea;
                rcCaption.Size = Size.Empty;
                if (this.CaptionStyle == CaptionStyles.Normal &&
                    this.Text != null &&
                    this.Text.Length > 0)
                {
                    Size sizeOfText = graphics.MeasureString(this.Text, this.UiToolbarManager.Font).ToSize();

                    rcCaption.Width = sizeOfText.Height;
                    rcCaption.Height = sizeOfText.Width;

                    iToolbarHeight += this.ToolsVSpacing;
                }

                iToolbarHeight += rcCaption.Height;
                this.captionArea = rcCaption;
            }
            else if (this.DockingArea == DockAreaTypes.Floating)
            {
                // Floating layout: tools flow left to right in rows grouped by FloatWrapRow. The
                // height sums each row's tallest tool plus ToolsVSpacing, and the width is the
                // widest row. For example, with both spacings 2 and tools A (30×20, row 0), B
                // (40×22, row 0) and C (50×20, row 1): row 0 is 2+32+42 = 76 wide and 22 tall. At
                // C the height becomes 2+24 = 26, row 1 is 54 wide, and at the end the height is
                // 26+22 = 48 and the width 76.
                iRowHeight = 0;
                iToolbarHeight = this.ToolsVSpacing;
                iColWidth = this.ToolsHSpacing;

                bool visibleToolFound = false;

                // This flag is cleared after the first visible tool overall, not after each row. A
                // group that starts a new row is handled by the row-change branch instead.
                bool isFirstNewRow = true;

                for (int i = 0; i < numOfTools; i++)
                {
                    Tool tool = Tools[i];

                    if (tool.Visible)
                    {
                        visibleToolFound = true;

                        // A change of wrap row closes the previous row: its height is added, its
                        // width is compared with the widest row so far, and the counters restart
                        // before this tool is added.
                        if (iPrevWrapRow != tool.FloatWrapRow)
                        {
                            iToolbarHeight += (iRowHeight + this.ToolsVSpacing);

                            if (tool.BeginGroup)
                                iToolbarHeight += beginGroupHSpacing;

                            if (iColWidth > iToolbarWidth)
                                iToolbarWidth = iColWidth;

                            iRowHeight = 0;
                            iColWidth = this.ToolsHSpacing;

                            iPrevWrapRow = tool.FloatWrapRow;
                        }
                        else if (tool.BeginGroup && !isFirstNewRow)
                            iColWidth += beginGroupVSpacing;

                        // Every tool adds its width plus ToolsHSpacing to the current row, and the
                        // tallest tool sets the row height.
                        iColWidth += tool.Size.Width + this.ToolsHSpacing;

                        if (tool.Size.Height > iRowHeight)
                            iRowHeight = tool.Size.Height;

                        isFirstNewRow = false;

                    } // if ( tool.Visible )

                } // for ( int i = 0; i < numOfTools; i++ )

                // With no visible tools the body is 22 by 22.
                if (!visibleToolFound)
                {
                    iRowHeight = 22;
                    iColWidth = 22;
                }

                // The last row is never closed inside the loop, so its height and width are added
                // here.
                iToolbarHeight += iRowHeight + this.ToolsVSpacing;

                if (iColWidth > iToolbarWidth)
                    iToolbarWidth = iColWidth;

                // A floating band shows no caption, grab handle or sizer, so these areas are
                // emptied, and the floating branch of SetLocations never positions them.
                Rectangle rcCaption = this.captionArea;
                rcCaption.Size = Size.Empty;
                this.captionArea = rcCaption;

                Rectangle rcGrab = this.grabHandleArea;
                rcGrab.Size = Size.Empty;
                this.grabHandleArea = rcGrab;

                Rectangle rcSizer = this.m_rcSizer;
                rcSizer.Size = Size.Empty;
                this.m_rcSizer = rcSizer;
            }
            else
            {
                // Horizontal dock (top, bottom or any other non-side area) uses a single row. The
                // width sums the tools and spacings, and the height is the tallest tool plus two
                // vertical spacings. For example, with spacing 2 and tools 100 and 60 wide, where
                // the second starts a group with spacing 6: 2+102+62+6 = 172.
                iRowHeight = 0;
                iColWidth = this.ToolsHSpacing;

                bool visibleToolFound = false;
                bool isFirstLoopThrough = true;

                for (int i = 0; i < numOfTools; i++)
                {
                    Tool tool = Tools[i];

                    if (tool.Visible)
                    {
                        visibleToolFound = true;

						iColWidth += tool.Size.Width + this.ToolsHSpacing;

						// The group spacing is added after the tool itself, and the first visible
						// tool never receives it.
						if (tool.BeginGroup && !isFirstLoopThrough)
							iColWidth += beginGroupVSpacing;

                        if (tool.Size.Height > iRowHeight)
                            iRowHeight = tool.Size.Height;

                        isFirstLoopThrough = false;
                    } // if ( tool.Visible )

                } // for ( int i = 0; i < numOfTools; i++ )

                // With no visible tools the row is 22 high.
                if (!visibleToolFound)
                    iRowHeight = 22;

                iToolbarHeight = iRowHeight + (2 * this.ToolsVSpacing) + iCaptionHeight + iExtraSpacing;
                iToolbarWidth = iColWidth;

                // grab handle
                Rectangle rcGrab = this.grabHandleArea;
                rcGrab.Size = Size.Empty;
                // On a horizontal band the grab handle runs across the row: its width is the
                // handle thickness and its height is the display height minus spacing and margins.
                if (GrabHandleTypes.None != this.GrabHandle)
                {
                    rcGrab.Width = this.GetGrabHandleWidth();
                    rcGrab.Height = this.HeightHorizDisplay - (2 * this.ToolsVSpacing);
                    rcGrab.Height -= (this.Margins.Top + this.Margins.Bottom);
                }
                iToolbarWidth += rcGrab.Width;
                this.grabHandleArea = rcGrab;

                // sizer area
                Rectangle rcSizer = this.m_rcSizer;
                rcSizer.Size = Size.Empty;
                // The sizer adds its thickness plus a fixed 6 pixels to the width. SetLocations
                // subtracts the same 6 when it works out the spare width for a spring tool. With
                // the Office style the width grows by 13 + 6 = 19.
                if (Sizer != SizerStyles.None)
                {
                    rcSizer.Width = this.GetSizerThickness();
                    rcSizer.Height = this.HeightHorizDisplay - (2 * this.ToolsVSpacing);
                    rcSizer.Height -= (this.Margins.Top + this.Margins.Bottom);

                    iToolbarWidth += 6;
                }
                iToolbarWidth += rcSizer.Width;
                this.m_rcSizer = rcSizer;

                Rectangle rcOptionsArea = this.moreToolsArea;
                rcOptionsArea.Size = Size.Empty;
                // Same condition as the vertical case, but here the down-arrow image width sets
                // the width, and the height fills the row.
                if (this.UiToolbarManager.AllowCustomize &&
                    this.ShowToolbarOptions)
                {
                    rcOptionsArea.Width = toolVSpacing + toolSpacing;

                    if (this.UiToolbarManager.LargeIcons)
                        rcOptionsArea.Width += Dock.DownArrowLargeImage.Width;
                    else
                        rcOptionsArea.Width += Dock.DownArrowImage.Width;

                    // because on horizontal toolbars ,the icon is stretched 
                    rcOptionsArea.Height = this.HeightHorizDisplay - (2 * this.ToolsVSpacing);
                    rcOptionsArea.Height -= (this.Margins.Top + this.Margins.Bottom);
                }
                iToolbarWidth += rcOptionsArea.Width;
                this.moreToolsArea = rcOptionsArea;

                Rectangle rcCaption = this.captionArea;
                rcCaption.Size = Size.Empty;
                // A horizontal caption keeps its measured size and adds ToolsHSpacing, so text
                // measured at 60 by 14 adds 62 to the width.
                if (this.CaptionStyle == CaptionStyles.Normal &&
                    this.Text != null &&
                    this.Text.Length > 0)
                {
                    rcCaption.Size = graphics.MeasureString(this.Text, this.UiToolbarManager.Font).ToSize();

                    iToolbarWidth += this.ToolsHSpacing;
                }

                iToolbarWidth += rcCaption.Width;
                this.captionArea = rcCaption;
            } // !this.IsFloating

            // if AutoSize property is set, then set the size
            if (this.AutoSize)
            {
                // Only in AutoSize mode does the computed size take effect. It is stored in
                // bandSize, which the Size getter returns, with the margins added on each side:
                // for example, 172 + 19 for the sizer with left and right margins of 2 gives 195.
                // Without AutoSize the stored base size stays, and the measurements only fill the
                // part rectangles. Afterwards needsInvalidate is raised only if the effective size
                // changed.
                Size size = Size.Empty;

                // set area width
                size.Width = iToolbarWidth + Margins.Left + Margins.Right;

                // set area height
                size.Height = iToolbarHeight + Margins.Top + Margins.Bottom;

                // save off size
                this.bandSize = size;
            }

            // dirty flag
            if (!originalSize.Equals(Size))
                this.needsInvalidate = true;

        } // CalcSize()

        #endregion CalcSize

        #region SetLocations

        /// <summary>
        /// Used to layout the band contents.
        /// </summary>
        /// <param name="graphics">A Graphics object which can be used for determining size of a tool.</param>
        protected override void SetLocations(Graphics graphics)
        {
            // Nothing is laid out without a manager or while BandArea is empty. Part positions are
            // computed from the sizes CalcSize stored in the area rectangles.
            if (null == UiToolbarManager)
                return;

            // check if part of the toolbar is visible
            if (this.BandArea.IsEmpty)
                return;

            ToolbarStyles toolbarStyle = this.UiToolbarManager.ToolbarStyle;
            
            int beginGroupHSpacing = GetSeparatorMargin(toolbarStyle);
            int beginGroupVSpacing = GetOverflowSize(toolbarStyle);

            GetMinimumWidth(toolbarStyle);

            GetMinimumHeight(toolbarStyle);

            // This is a fixed -1 pixel vertical offset used in the horizontal docked layout. It
            // lifts the grab handle, options area, sizer and caption one pixel; for tools, the +1
            // in the Y formula cancels it.
            int dockedToolbarRowIdentifier = -1;
            // The flag is cleared at the start, so the early returns in the spring step still
            // count as a finished layout.
            this.needsLocationSet = false;
            Rectangle rcToolbar = this.BandArea;

            bool toolbarIsHorizontal = 
                !(this.DockingArea == DockAreaTypes.Left || this.DockingArea == DockAreaTypes.Right);

            int toolsCount = Tools.Count;

            bool rightToLeft = this.UiToolbarManager.RightToLeftInternal;

            // The floating layout repeats CalcSize's floating pass, with the same row breaks and
            // spacings, and centres each tool vertically in its row. For example, a row 22 high
            // and a tool 16 high give a 3 pixel offset.
            if (this.DockingArea == DockAreaTypes.Floating)
            {
                int hInset = this.Margins.Left + this.ToolsHSpacing;
                int iPrevWrapRow = 0;
                int vInset = this.ToolsVSpacing + this.Margins.Top;
                int rowHeight = this.GetFloatRowHeight(0);
                bool firstToolOnLine = true;

                for (int i = 0; i < toolsCount; i++)
                {
                    Tool tool = Tools[i];

                    if ( null == tool )
                        continue;

                    // Tools turned off in DrawTools' docked branches stay skipped here until the
                    // floating DrawTools pass sets them visible again.
                    if (!tool.Visible || !tool.InternalVisibleTool)
                        continue;

                    if (tool.FloatWrapRow != iPrevWrapRow && !firstToolOnLine)
                    {
                        hInset = this.ToolsHSpacing + this.Margins.Left;
                        vInset += rowHeight + this.ToolsVSpacing;

                        if (tool.BeginGroup)
                            vInset += beginGroupHSpacing;

                        iPrevWrapRow = tool.FloatWrapRow;

                        rowHeight = this.GetFloatRowHeight(iPrevWrapRow);
                    }
                    else if (tool.BeginGroup && !firstToolOnLine)
                    {
                        hInset += beginGroupVSpacing;
                    }

                    Point p = Point.Empty;
                    p.X = rcToolbar.Left + hInset;
                    p.Y = rcToolbar.Top + vInset + ((rowHeight - tool.Size.Height) / 2);
                    tool.InvokeSetLocation(p);

                    hInset += tool.Size.Width + this.ToolsHSpacing;

                    firstToolOnLine = false;
                }

                return;
            }

            if (toolbarIsHorizontal)
            {
                // hInset is the running X offset from the band's left edge. The grab handle and a
                // near-side caption push it right before any tool is placed.
                int hInset = this.Margins.Left - 1;
                bool firstToolHorizontal = true;

                // grab handle area
                Rectangle rcGrab = this.grabHandleArea;
                if (GrabHandleTypes.None == this.GrabHandle)
                {
                    rcGrab.Location = Point.Empty;
                }
                else
                {
                    rcGrab.X = rcToolbar.Left + hInset;
                    rcGrab.Y = rcToolbar.Top + this.Margins.Top + dockedToolbarRowIdentifier + this.ToolsVSpacing;
                }
                this.grabHandleArea = rcGrab;
                hInset += rcGrab.Width;

                // options area
                Rectangle rcOptionsArea = this.moreToolsArea;
                rcOptionsArea.Location = Point.Empty;
                // The options area is right-aligned just before the sizer. With Right at 800, a
                // sizer 13 wide, a right margin of 2 and an empty options area, X is 800 − 15 =
                // 785.
                rcOptionsArea.X = rcToolbar.Right -
                    (rcOptionsArea.Width + this.SizerArea.Width + this.Margins.Right);
                rcOptionsArea.Y = rcToolbar.Top + this.Margins.Top + dockedToolbarRowIdentifier + this.ToolsVSpacing;
                this.moreToolsArea = rcOptionsArea;

                Rectangle rcSizer = this.m_rcSizer;
                rcSizer.Location = Point.Empty;
                if (Sizer != SizerStyles.None)
                {
                    // The sizer sits flush against the right margin: 800 − (13 + 2) = 785 in the
                    // same example.
                    rcSizer.X = rcToolbar.Right - (rcSizer.Width + this.Margins.Right);
                    rcSizer.Y = rcToolbar.Top + this.Margins.Top + dockedToolbarRowIdentifier + this.ToolsVSpacing;
                }
                this.m_rcSizer = rcSizer;

                Rectangle rcCaption = this.captionArea;
                rcCaption.Location = Point.Empty;

                // case 2088: Adding caption breaks the sizer on docked statusbars.
                if (this.Text != null && this.Text.Length > 0 && this.CaptionStyle == CaptionStyles.Normal)
                {
                    Size textSize = graphics.MeasureString(this.Text, this.UiToolbarManager.Font).ToSize();

                    // The caption sits at the start of the tools when its alignment is not Far in
                    // left-to-right, or not Near in right-to-left. Otherwise it is placed at the
                    // right, before the options and sizer.
                    if (this.CaptionAlignment != CaptionAlignments.Far && !rightToLeft ||
                        this.CaptionAlignment != CaptionAlignments.Near && rightToLeft != false)
                    {
                        rcCaption.X = rcToolbar.Left + hInset;

                        // Only a caption at the start pushes the tools right; one placed at the
                        // right takes no room from hInset.
                        hInset += rcCaption.Width;
                    }
                    else
                    {
                        rcCaption.X = rcToolbar.Right -
                            (rcCaption.Width + this.MoreToolsArea.Width + rcSizer.Width);
                    }

                    int captionHeightCenter = textSize.Height;

                    // This centres the text height in the row, less the margins and the -1 offset.
                    // With a height of 24, margins of 2 and 2, and text 14 high: (24 − 3 − 14) / 2
                    // = 3, so Y is Top + 2 − 1 + 3 = Top + 4.
                    rcCaption.Y = rcToolbar.Top + this.Margins.Top + dockedToolbarRowIdentifier +
                        ((rcToolbar.Height - (this.Margins.Top + this.Margins.Bottom + dockedToolbarRowIdentifier) - captionHeightCenter) / 2);
                }
                this.captionArea = rcCaption;

                // displayable tools area
                bool springToolFound = false;
                int iPrevWrapRow = 0;
                
                int vInset = this.ToolsVSpacing + this.Margins.Top + dockedToolbarRowIdentifier;
                // actualHeight is the height of the current docked row, used to centre tools
                // vertically. It is refreshed whenever DockedWrapRow changes.
                int actualHeight = this.GetDockedRowHeight(0);

                // get the usable width
                int availableWidthForDisplayableTools = (rcToolbar.Width -
                            (this.Margins.Left + this.ToolsHSpacing + this.GrabHandleArea.Width +
                            this.MoreToolsArea.Width + this.Margins.Right + this.CaptionArea.Width +
                            this.SizerArea.Width));

                // place them from left to right
                if (this.ToolsOverflow != ToolOverflowTypes.WrapTools)
                {
                    // Overflow hiding starts from the space the fixed parts use, then adds each
                    // visible tool. This running total is compared with the full band width, while
                    // the usable width computed above is only used to mirror X in right-to-left
                    // mode.
                    int totalUsedWidth = (this.Margins.Left + this.ToolsHSpacing + this.GrabHandleArea.Width +
                        this.MoreToolsArea.Width + this.Margins.Right + this.CaptionArea.Width + rcSizer.Width);

                    bool firstToolWidth = true;

                    // This working list holds the tools still shown. Hidden tools are removed from
                    // it so later priority passes do not count them twice.
                    ToolCollection toolCollection = new ToolCollection(this.UiToolbarManager, null);

                    for (int i = 0; i < toolsCount; i++)
                    {
                        Tool tool = Tools[i];

                        // Every visible tool is first marked shown again, so a band that grows
                        // brings back tools hidden earlier.
                        if (tool != null && tool.Visible)
                        {
                            tool.InternalVisibleTool = true;
                            toolCollection.Add(tool);

                            totalUsedWidth += tool.Size.Width + this.ToolsHSpacing;

                            if (tool.BeginGroup && !firstToolWidth)
                                totalUsedWidth += beginGroupVSpacing;

                            firstToolWidth = false;
                        }

                    } // for ( int i = 0; i < this.Tools.Count; i++ )

                    firstToolWidth = true;

                    // Hides tools from the end while the total exceeds the band width, in up to
                    // five passes with the priority threshold falling from 5 to 1. For example,
                    // with width 200 and a total of 230, a last tool 40 wide with priority 5 and
                    // spacing 2 is hidden in the first pass. The total drops to 188, so the passes
                    // stop.
                    for (int priority = 5;
                        totalUsedWidth > rcToolbar.Width && priority > 0;
                        priority--)
                    {
                        for (int i = (toolCollection.Count - 1); i >= 0; i--)
                        {
                            Tool tool = toolCollection[i];

                            // A tool with no Command is hidden in the first pass, ahead of any
                            // tool that has one. A tool with a Command priority below 1 is never
                            // hidden here.
                            if (tool.Command == null || tool.Command.Priority >= priority)
                            {
                                int index = this.Tools.IndexOf(tool);

                                if (index != -1)
                                    this.Tools[index].InternalVisibleTool = false;

                                totalUsedWidth -= tool.Size.Width + this.ToolsHSpacing;

                                if (tool.BeginGroup && !firstToolWidth)
                                    totalUsedWidth -= beginGroupVSpacing;

                                firstToolWidth = false;

                                toolCollection.RemoveAt(i);

                                if (totalUsedWidth <= rcToolbar.Width)
                                    break;

                            }
                        }
                    }

                }

                // Places every tool still shown left to right, moving to a new row when
                // DockedWrapRow changes.
                for (int i = 0; i < toolsCount; i++)
                {
                    Tool tool = Tools[i];

                    if (tool != null && tool.Visible && tool.InternalVisibleTool == true)
                    {
                        // Only a tool that implements ISpringSizable and reports IsSpring triggers
                        // the stretch step after placement.
                        if (tool is ISpringSizable && ((ISpringSizable)tool).IsSpring)
                            springToolFound = true;

                        // A new docked row restarts the inset after the margin, spacing and grab
                        // handle, and moves down by the previous row height.
                        if (tool.DockedWrapRow != iPrevWrapRow && !firstToolHorizontal)
                        {
                            hInset = this.ToolsHSpacing + this.Margins.Left + this.GrabHandleArea.Width;
                            vInset += actualHeight + this.ToolsVSpacing;

                            iPrevWrapRow = tool.DockedWrapRow;

                            actualHeight = this.GetDockedRowHeight(iPrevWrapRow);
                        }
                        else if (tool.BeginGroup && !firstToolHorizontal)
                        {
                            hInset += beginGroupVSpacing;
                        }

                        Point p = Point.Empty;

                        if (this.UiToolbarManager.RightToLeftInternal)
                        {
                            // In right-to-left mode the same inset is measured back from the end
                            // of the usable width. With a usable width of 600, an inset of 10 and
                            // a tool 50 wide, X is Left + 540.
                            p.X = rcToolbar.Left + availableWidthForDisplayableTools - hInset - tool.Size.Width;
                        }
                        else
                        {
                            p.X = rcToolbar.Left + hInset;
                        }

                        // The +1 cancels the -1 row offset included in vInset, and the tool is
                        // centred in the row height: a 22 row with a 16-high tool gives an offset
                        // of 3.
                        p.Y = rcToolbar.Top + vInset + ((actualHeight - tool.Size.Height) / 2) + 1;

                        tool.InvokeSetLocation(p);

                        // The tool's width plus spacing is added after placing it, so a group gap
                        // is applied before the next tool in the same row.
                        hInset += tool.Size.Width + this.ToolsHSpacing;

                        firstToolHorizontal = false;
                    }
                }

                if (springToolFound)
                {
                    // Spare width runs from the end of the last placed tool to the options area
                    // and sizer, less a fixed 6 and the right margin. With Width 800, Left 0,
                    // inset 500, no options, a sizer 13 wide and a right margin of 2: 300 − 13 − 6
                    // − 2 = 279.
                    int diff = ((rcToolbar.Width - (rcToolbar.Left + hInset)) -
                        this.MoreToolsArea.Width -
                        this.SizerArea.Width -
                        6 -
                        this.Margins.Right);

                    if ((this.CaptionStyle == CaptionStyles.Normal))
                    {
                        // The caption width is also taken off for alignments that are not Far in
                        // right-to-left or not Near in left-to-right, with CaptionStyle Normal.
                        if (this.CaptionAlignment != CaptionAlignments.Far && rightToLeft != false || 
                        this.CaptionAlignment != CaptionAlignments.Near && !rightToLeft)
                            diff -= this.captionArea.Width;
                    }

                    // A diff of zero leaves the tools as placed; a negative diff shrinks the
                    // spring tool and shifts later tools back.
                    if (diff != 0)
                    {
                        // Walks back from the last tool. Each shown tool after the spring is moved
                        // by diff toward the far edge. The last spring tool in the list then has
                        // its width grown by diff and the method returns, so tools before it stay
                        // put and only one spring grows.
                        for (int i = (toolsCount - 1); i >= 0; i--)
                        {
                            Tool springTool = Tools[i];

                            if (springTool != null &&
                                springTool.Visible &&
                                springTool.InternalVisibleTool)
                            {
                                if (springTool is ISpringSizable && ((ISpringSizable)springTool).IsSpring)
                                {
                                    // In right-to-left mode the spring tool is also moved left by
                                    // diff, so its extra width opens toward the left while its
                                    // right edge stays.
                                    if (this.UiToolbarManager.RightToLeftInternal)
                                    {
                                        Point location = Point.Empty;
                                        location.X = springTool.Location.X - diff;
                                        location.Y = springTool.Location.Y;
                                        springTool.InvokeSetLocation(location);
                                    }

                                    Size size = new Size();
                                    size.Width = (springTool.Size.Width + diff);
                                    // The spring tool takes the full band height rather than its
                                    // measured height.
                                    size.Height = rcToolbar.Height;

                                    ISpringSizable swt = (ISpringSizable)springTool;

                                    swt.SetSpringSize(size, graphics);

                                    return;
                                }

                                // adjust all other tools to the edge
                                Point p = Point.Empty;

                                if (this.UiToolbarManager.RightToLeftInternal)
                                {
                                    p.X = springTool.Location.X - diff;
                                    p.Y = springTool.Location.Y;
                                }
                                else
                                {
                                    // Tools after the spring move right in left-to-right mode and
                                    // left in right-to-left mode, by the same diff.
                                    p.X = springTool.Location.X + diff;
                                    p.Y = springTool.Location.Y;
                                }

                                springTool.InvokeSetLocation(p);
                            }
                        }
                    }
                }
            }
            else // vertical
            {
                // Vertical layout uses vInset as the running Y offset from the top. The grab
                // handle and a Near caption push it down before any tool is placed.
                int vInset = this.Margins.Top;
                bool firstJustification = true;

                // grab handle area
                Rectangle rcGrab = this.grabHandleArea;
                if (GrabHandleTypes.None == this.GrabHandle)
                {
                    rcGrab.Location = Point.Empty;
                }
                else
                {
                    rcGrab.X = rcToolbar.Left + this.Margins.Left + this.ToolsVSpacing;
                    rcGrab.Y = rcToolbar.Top + this.Margins.Top + vInset;
                }
                this.grabHandleArea = rcGrab;
                vInset += rcGrab.Height;

                // options area
                Rectangle rcOptionsArea = this.moreToolsArea;
                rcOptionsArea.Location = Point.Empty;

                // The options area is placed whenever customizing is allowed, at the left margin
                // and just above the sizer at the bottom. CalcSize gives it a size only when
                // ShowToolbarOptions is on as well.
                if (this.UiToolbarManager.AllowCustomize)
                {
                    rcOptionsArea.X = rcToolbar.Left + this.Margins.Left + this.ToolsVSpacing;
                    rcOptionsArea.Y = rcToolbar.Bottom - (this.SizerArea.Height + rcOptionsArea.Height + this.Margins.Bottom);
                }
                this.moreToolsArea = rcOptionsArea;

                Rectangle rcSizer = this.m_rcSizer;
                rcSizer.Location = Point.Empty;
                if (Sizer != SizerStyles.None)
                {
                    rcSizer.X = rcToolbar.Left + this.Margins.Left + this.ToolsVSpacing;
                    // The sizer sits flush against the bottom margin: with Bottom at 600, a sizer
                    // 13 high and a margin of 2, Y is 585.
                    rcSizer.Y = rcToolbar.Bottom - (rcSizer.Height + this.Margins.Bottom);
                }
                this.m_rcSizer = rcSizer;

                // caption area
                Rectangle rcCaption = this.captionArea;
                rcCaption.Location = Point.Empty;
                if (this.Text != null && this.Text.Length > 0 && this.CaptionStyle == CaptionStyles.Normal)
                {
                    Size textSize = graphics.MeasureString(this.Text, this.UiToolbarManager.Font).ToSize();

                    // A Near caption goes at the top and pushes the tools down. Any other
                    // alignment puts it at the bottom, above the options area.
                    if (this.CaptionAlignment == CaptionAlignments.Near)
                    {
                        rcCaption.Y = rcToolbar.Top + vInset;
                        vInset += rcCaption.Height;
                    }
                    else
                    {
                        rcCaption.Y = rcToolbar.Bottom - (this.MoreToolsArea.Height + rcCaption.Height);
                    }

                    // CalcSize stored the vertical caption rotated, so the measured text height is
                    // its width across the column, and it is centred horizontally between the
                    // margins.
                    int captionWidthCenter = textSize.Height;

                    rcCaption.X = rcToolbar.Left + this.Margins.Left + ((rcToolbar.Width - (this.Margins.Left + this.Margins.Right) - captionWidthCenter) / 2);
                }
                this.captionArea = rcCaption;

                // displayable tools area
                bool springToolFound = false;
                int prevToolRowNumber = 0;
                int inset = this.ToolsVSpacing + this.Margins.Left;
                // inset is the X of the current column, and rowWidth is that column's width, used
                // to centre tools horizontally.
                int rowWidth = this.GetDockedRowWidth(0);

                // place them from top to bottom
                if (this.ToolsOverflow != ToolOverflowTypes.WrapTools)
                {
                    // The fixed parts' heights are summed, then each visible tool's height plus
                    // ToolsHSpacing, the same spacing CalcSize uses between stacked tools.
                    int totalUsedHeight = (this.Margins.Top + this.ToolsHSpacing + 
                        this.MoreToolsArea.Height + this.GrabHandleArea.Height + this.Margins.Bottom + this.CaptionArea.Height + this.SizerArea.Height);

                    ToolCollection toolCollectionInLinkedList = new ToolCollection(this.UiToolbarManager, null);

                    bool firstToolHeight = true;

                    for (int i = 0; i < toolsCount; i++)
                    {
                        Tool tool = Tools[i];

                        if (tool != null && tool.Visible)
                        {
                            tool.InternalVisibleTool = true;
                            toolCollectionInLinkedList.Add(tool);

                            totalUsedHeight += tool.Size.Height + this.ToolsHSpacing;

                            if (tool.BeginGroup && !firstToolHeight)
                                totalUsedHeight += beginGroupVSpacing;

                            firstToolHeight = false;
                        }

                    } // for ( int i = 0; i < this.Tools.Count; i++ )

                    bool justified = false;
                    firstToolHeight = true;

                    // The same priority passes as the horizontal case, measured in heights. Once a
                    // removal brings the total within the band height, justified ends all further
                    // passes at once.
                    for (int priority = 5;
                        totalUsedHeight > rcToolbar.Height && priority > 0 && justified == false;
                        priority--)
                    {
                        for (int i = (toolCollectionInLinkedList.Count - 1); i >= 0; i--)
                        {
                            Tool tool = toolCollectionInLinkedList[i];

                            // Tools without a Command are hidden first, and a tool with a Command
                            // priority below 1 is never hidden.
                            if (tool.Command == null || tool.Command.Priority >= priority)
                            {
                                int index = this.Tools.IndexOf(tool);

                                if (index != -1)
                                    this.Tools[index].InternalVisibleTool = false;

                                totalUsedHeight -= tool.Size.Height + this.ToolsHSpacing;

                                if (tool.BeginGroup && !firstToolHeight)
                                    totalUsedHeight -= beginGroupVSpacing;

                                toolCollectionInLinkedList.RemoveAt(i);

                                if (totalUsedHeight > rcToolbar.Height)
                                    continue;

                                justified = true;
                                break;
                            }

                            firstToolHeight = false;
                        }
                    }
                }

                // Places each tool still shown from top to bottom, moving to a new column when
                // DockedWrapRow changes.
                for (int i = 0; i < toolsCount; i++)
                {
                    Tool tool = Tools[i];

                    if (tool != null && tool.Visible && tool.InternalVisibleTool == true)
                    {
                        if (tool is ISpringSizable && ((ISpringSizable)tool).IsSpring)
                            springToolFound = true;

                        // A new column restarts vInset below the spacing, margin and grab handle,
                        // and moves right by the previous column width plus ToolsVSpacing.
                        if (tool.DockedWrapRow != prevToolRowNumber && !firstJustification)
                        {
                            vInset = this.ToolsHSpacing + this.Margins.Top + this.GrabHandleArea.Height;
                            inset += rowWidth + this.ToolsVSpacing;

                            prevToolRowNumber = tool.DockedWrapRow;

                            rowWidth = this.GetDockedRowWidth(prevToolRowNumber);
                        }
                        else if (tool.BeginGroup && !firstJustification)
                        {
                            vInset += beginGroupVSpacing;
                        }

                        Point p = Point.Empty;
                        // Each tool is centred in its column: a column 24 wide and a tool 16 wide
                        // give a 4 pixel offset.
                        p.X = rcToolbar.Left + inset + ((rowWidth - tool.Size.Width) / 2);
                        p.Y = rcToolbar.Top + vInset;
                        tool.InvokeSetLocation(p);

                        vInset += tool.Size.Height + this.ToolsHSpacing;

                        firstJustification = false;
                    }
                }

                if (springToolFound)
                {
                    // The options area rectangle sets both the bottom limit of the spare height
                    // and the width given to the spring tool.
                    Rectangle rcParent = this.moreToolsArea;

                    // The spare height runs from the end of the last placed tool to where the
                    // options area sits above the grip, also when customizing is off and the area
                    // is left unplaced.
                    int diff = ((rcToolbar.Bottom - (this.SizerArea.Height + rcParent.Height + this.Margins.Bottom)) - (rcToolbar.Top + vInset));

                    if (diff != 0)
                    {
                        // Walks back from the last tool. Each shown tool after the spring moves
                        // down by diff, then the last spring tool gets the options area's width
                        // and grows in height by diff, and the method returns.
                        for (int i = (toolsCount - 1); i >= 0; i--)
                        {
                            Tool springTool = Tools[i];

                            if (springTool != null && springTool.Visible && springTool.InternalVisibleTool)
                            {
                                if (springTool is ISpringSizable && ((ISpringSizable)springTool).IsSpring)
                                {
                                    Size size = Size.Empty;

                                    size.Width = rcParent.Width;
                                    size.Height = (springTool.Size.Height + diff);

                                    ISpringSizable swt = (ISpringSizable)springTool;

                                    swt.SetSpringSize(size, graphics);

                                    return;
                                }

                                // adjust all other tools to the edge
                                Point p = Point.Empty;
                                // Tools below the spring keep their X and move only vertically.
                                p.X = springTool.Location.X;
                                p.Y = springTool.Location.Y + diff;
                                springTool.InvokeSetLocation(p);
                            }
                        }
                    }
                }
            }
        }

        #endregion SetLocations

        #region Size

        /// <summary>
        /// Returns or sets the size of the toolbar.
        /// </summary>
        public override Size Size
        {
            // In AutoSize mode the size is the bandSize computed by CalcSize; otherwise it is the
            // stored base size.
            get
            {
                // AutoSize not set
                if (!this.AutoSize)
                    return base.Size;
                else
                    return this.bandSize;
            }

            // The setter is ignored in AutoSize mode, where CalcSize sets the size. Otherwise a
            // real change flags recalculation, relayout and repaint and refreshes at once.
            // Assigning an equal value does nothing.
            set
            {
                if (!AutoSize)
                {
                    if (base.Size != value)
                    {
                        base.Size = value;

                        needsCalcSize = true; // something has been re-sized
                        this.needsLocationSet = true;
                        this.needsInvalidate = true;

                        IsDirty = true;
                        Refresh();
                    }
                }
            }
        }

        #endregion Size

        #region Serialization/Deserialization Overrides

        // serialization of this band for designer and LB purposes

        #region ShouldSerializeToolsOverflow

        /// <summary>
        /// Whether the ToolsOverflow property should be serialized.
        /// </summary>
        /// <returns></returns>
        protected override bool ShouldSerializeToolsOverflow()
        {
            // if the value is not the default
            return (this.ToolsOverflow != ToolOverflowTypes.Hide);
        }

        #endregion ShouldSerializeToolsOverflow 

        #region ResetToolsOverflow

        /// <summary>
        /// Sets the ToolsOverflow property to the default.
        /// </summary>
        protected override void ResetToolsOverflow()
        {
            // Hide matches both the constructor default and the value ShouldSerializeToolsOverflow
            // treats as default.
            this.ToolsOverflow = ToolOverflowTypes.Hide;
        }

        #endregion ResetToolsOverflow

        #region ShouldSerializeShowToolbarOptions

        /// <summary>
        /// Whether the ShowToolbarOptions property should be serialized.
        /// </summary>
        /// <returns></returns>
        protected override bool ShouldSerializeShowToolbarOptions()
        {
            // if the value is not the default
            return (this.ShowToolbarOptions == true);
        }

        #endregion ShouldSerializeShowToolbarOptions

        #region ResetShowToolbarOptions

        /// <summary>
        /// Sets ShowToolbarOptions to the default value.
        /// </summary>
        protected override void ResetShowToolbarOptions()
        {
            // False matches the constructor, so ShouldSerializeShowToolbarOptions persists the
            // property only when it is true.
            this.ShowToolbarOptions = false;
        }

        #endregion ResetShowToolbarOptions

        #region ShouldSerializeGrabHandle

        /// <summary>
        /// Whether the GrabHandle property should be serialized.
        /// </summary>
        /// <returns></returns>
        protected override bool ShouldSerializeGrabHandle()
        {
            // if the value is not the default
            return (this.GrabHandle != GrabHandleTypes.None);
        }

        #endregion ShouldSerializeGrabHandle
       
        #region ResetGrabHandle

        /// <summary>
        /// Sets GrabHandle to the default value.
        /// </summary>
        protected override void ResetGrabHandle()
        {
            // None matches the constructor, so the grab handle is persisted only when one is
            // shown.
            this.GrabHandle = GrabHandleTypes.None;
        }

        #endregion ResetGrabHandle

        #region ShouldSerializeStretch

        /// <summary>
        /// Whether the Stretch property should be serialized.
        /// </summary>
        /// <returns></returns>
        protected override bool ShouldSerializeStretch()
        {
            // True matches the constructor setting, so Stretch is persisted only when turned off.
            bool defaultStretch = true;

            // if the value is not the default
            return (this.Stretch != defaultStretch);
        }

        #endregion ShouldSerializeStretch

        #region ResetStretch

        /// <summary>
        /// Sets Stretch to the default value.
        /// </summary>
        protected override void ResetStretch()
        {
            // Restores the same value the constructor sets.
            this.Stretch = true;
        }

        #endregion ResetStretch

        #region ShouldSerializeSize

        /// <summary>
        /// Whether the Size property should be serialized.
        /// </summary>
        /// <returns></returns>
        protected override bool ShouldSerializeSize()
        {
            // if the value is not the default
            return !AutoSize;
        }

        #endregion ShouldSerializeSize

        #endregion Serialization/Deserialization Overrides

        #region SizerArea

        /// <summary>
        /// Grip rectangle. CalcSize sets its size and SetLocations its position by assigning this
        /// field directly, which avoids the flagging and refresh in the SizerArea setter. DrawSizer
        /// and the layout math read it through SizerArea.
        /// </summary>
        private Rectangle m_rcSizer;

        internal Rectangle SizerArea
        {
            get { return this.m_rcSizer; }

            set
            {
                // Only a different rectangle is stored. It marks the band for recalculation,
                // relayout and repaint and refreshes at once, so setting an equal value does
                // nothing.
                if (!m_rcSizer.Equals(value))
                {
                    m_rcSizer = value;

                    needsCalcSize = true; // something has been re-sized
                    this.needsLocationSet = true;
                    this.needsInvalidate = true;

                    IsDirty = true;
                    Refresh();
                }
            }
        }

        #endregion SizerArea

        #endregion Properties
    }
}
