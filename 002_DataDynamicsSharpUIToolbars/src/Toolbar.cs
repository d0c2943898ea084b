/*
 * Sizes, positions and draws the tools of a dockable toolbar band. Each layout pass runs in a
 * fixed order: CalcSize first measures the tools, then the band's grab handle, options (chevron)
 * button and caption, in one of three shapes (vertical, floating or horizontal). SetLocations then
 * uses those stored sizes to place each area and each tool, and when tools do not wrap it hides
 * low-priority tools through InternalVisibleTool until the rest fit. It also stretches a spring
 * tool over the leftover space. DrawTools then paints only the tools that are still marked
 * visible. The needsCalcSize, needsLocationSet and needsInvalidate flags carry the state between
 * these steps.
 */
using System;
using System.Collections;
using System.IO;
using System.Drawing;


using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// -----------------------------------------------------------------------------
	/// <summary>
	/// Stores the tools and appearance of a Toolbar.
	/// </summary>
	/// -----------------------------------------------------------------------------
	[ToolboxItem(false),
	DesignTimeVisible(false)]
	public sealed class Toolbar : DockableBand
	{
		internal const int GripMargin = 7;
		internal const int SpacingUnit = 2;
		internal const int MinimumSpacing = 1;
		internal const int IconAreaSize = 32;
		
		#region Construction

		/// <summary>
		/// New toolbars can be hidden by default and show overflowing tools through the more-tools
		/// button rather than wrapping them.
		/// </summary>
		public Toolbar()
		{
			allowHideValue = true;
			this.ToolsOverflow =	ToolOverflowTypes.DisplayMoreTools;
		}
		
		/// <summary>
		/// Copy constructor; all copying is done by the DockableBand base.
		/// </summary>
		internal Toolbar( Toolbar toolbar ) : base ( toolbar )
		{
		}

		#endregion //Construction


		#region Overrides

		#region Load, Save, Reset

		/// <summary>
		/// Toolbar adds no persisted state of its own, so loading and saving defer entirely to the
		/// base band.
		/// </summary>
		protected override void LoadInternal( BinaryReader brIn )
		{
			base.LoadInternal (brIn);
		}

		protected override void SaveInternal( BinaryWriter bwOut )
		{
			base.SaveInternal (bwOut);
		}

		#endregion //Load, Save, Reset

		#region DrawBorder

		protected override void DrawBorder( Graphics g, Rectangle rcDrawLoc )
		{
			base.DrawBorder (g, rcDrawLoc);
		}

		#endregion  //DrawBorder

		#region DrawTools

		/// <summary>
		/// Draws each visible tool at the location SetLocations gave it, plus a group separator
		/// before any tool with BeginGroup set, except the first drawn tool. The floating branch
		/// ignores InternalVisibleTool and sets it back to true, so every visible tool appears. The
		/// docked branches skip tools that SetLocations hid for lack of room.
		/// </summary>
		protected override void DrawTools( Graphics g, Rectangle rcDrawLoc, bool horizontal )
		{
			if ( this.DockingArea == DockAreaTypes.Floating )
			{
				int iCurrentRow = 0;
				bool bFirstTool = true;
				int iToolCount = this.Tools.Count;
				this.GetFloatRowHeight( 0 );
				for ( int i=0 ; i<iToolCount ; i++ )
				{
					Tool t = this.Tools[i];
					if ( ( null != t ) && t.Visible )
					{
						// if it's time to go to the next row, let's do that
						if ( t.FloatWrapRow != iCurrentRow && !bFirstTool )
						{
							iCurrentRow = t.FloatWrapRow;
							if ( t.BeginGroup )
								ToolRenderer.DrawTool( g, t, this.toolbarManager, false );
							this.GetFloatRowHeight( iCurrentRow );
						}
						else if ( t.BeginGroup && !bFirstTool )
						{
							ToolRenderer.DrawTool( g, t, this.toolbarManager, true );
						}
						t.InternalVisibleTool = true;
						t.Draw(g, t.Location);
						bFirstTool = false;
					}
				}
			}
			else
			{
				if ( horizontal )
				{
					int iCurrentRow = 0;
					bool bFirstTool = true;
					int iToolCount = this.Tools.Count;
					for ( int i=0 ; i<iToolCount ; i++ )
					{
						Tool t = this.Tools[i];
						if ( ( null != t ) && t.Visible && t.InternalVisibleTool )
						{
							// if it's time to go to the next row, let's do that
							if ( t.DockedWrapRow != iCurrentRow && !bFirstTool )
								iCurrentRow = t.DockedWrapRow;
							else if ( t.BeginGroup && !bFirstTool )
								ToolRenderer.DrawTool( g, t, this.toolbarManager, true );

							t.Draw(g, t.Location);
							bFirstTool = false;
						}
					}
				}
				else
				{
					int iCurrentRow = 0;
					bool bFirstTool = true;
					int iToolCount = this.Tools.Count;
					for ( int i=0 ; i<iToolCount ; i++ )
					{
						Tool t = this.Tools[i];
						if ( ( null != t ) && t.Visible && t.InternalVisibleTool )
						{
							// if it's time to go to the next row, let's do that
							if ( t.DockedWrapRow != iCurrentRow && !bFirstTool )
								iCurrentRow = t.DockedWrapRow;
							else if ( t.BeginGroup && !bFirstTool )
							{
								ToolRenderer.DrawTool( g, t, this.toolbarManager, true );
							}
							t.Draw(g, t.Location);
							bFirstTool = false;
						}
					}
				}
			}
		}

		#endregion //DrawTools

		/// <summary>
		/// A Toolbar keeps tools exactly as given, with no conversion.
		/// </summary>
		protected internal override Tool ConvertTool(Tool t)
		{
			return t;
		}

		#endregion //Overrides


		#region Properties

		#region Public


		#region AllowHide

		/// <summary>
		/// Gets or sets whether a Toolbar can be hidden (closed).
		/// </summary>
		[LocalizableAttribute(true),
		DefaultValue(true),
		Description("Gets or sets whether a Toolbar can be hidden (closed).")]
		public new bool AllowHide
		{
			// Shadows the base member only to attach designer and localization attributes;
			// behaviour is the base's.
			get { return base.AllowHide; }
			set { base.AllowHide = value; }
		}

		#endregion  // AllowHide


		#endregion //Public

		#region Internal


		#region Overrides

		/// <summary>
		/// Measures the band for the current docking area and style, and stores the sizes (not
		/// positions) of grabHandleArea, moreToolsArea and captionArea for SetLocations to use. It
		/// returns early when there is no manager or Dock.DownArrowImage is null, leaving
		/// needsCalcSize set. With AutoSize the measured size becomes bandSize. With WrapTools the
		/// current width drives the wrap rows instead.
		/// </summary>
		protected internal override void CalcSize(Graphics graphics)
		{
			// Bail if there is no manager or the dock images are not available
			if ( this.UiToolbarManager == null || Dock.DownArrowImage == null )
				return;

			int toolCount = this.tools.Count;
			Tool tt;
			Size oldSize = this.Size;
			for ( int i = 0; i < toolCount; i++ )
			{
				tt = this.tools[i];
				// Tools are measured before the band because the band's size is summed from their
				// sizes; spring tools are always re-measured since their size depends on free
				// space.
				if ( tt.NeedsCalcSize 
					|| tt is ISpringSizable && ((ISpringSizable)tt).IsSpring )
					tt.InvokeCalcSize( graphics );
			}

			this.needsCalcSize = false;
			ToolbarStyles eStyle = this.UiToolbarManager.ToolbarStyle;
			int separatorMargin = this.GetSeparatorMargin( eStyle );
			int overflowSize = this.GetOverflowSize( eStyle );
			int shadowWidth = this.GetShadowWidth( eStyle );
			this.GetCaptionHeight( eStyle );
			int minimumWidth = this.GetMinimumWidth( eStyle );
			int minimumHeight = this.GetMinimumHeight( eStyle );

			int prevWrapRow = 0;
			int iToolsHeight = 0;
			int iToolsWidth = 0;
			int iOutputHeight = 0;
			int iOutputWidth = 0;

			// determine orientation
			if  ( this.DockingArea == DockAreaTypes.Left || this.DockingArea == DockAreaTypes.Right )
			{
				// We're outputting a vertical toolbar
				bool bAnyToolsVisible = false;
				// Vertical bars stack tools top to bottom. The column is at least 22 wide, and 21
				// when no tool is visible. Each visible tool adds its height plus ToolsHSpacing,
				// and each group after the first also adds overflowSize.
				iToolsWidth = 22;
				bool bFirstTool = true;
				for ( int i = 0 ; i < toolCount ; i++ )
				{
					Tool t = this.Tools[i];
					if ( t.Visible )
					{
						bAnyToolsVisible = true;
						iToolsHeight += t.Size.Height + this.ToolsHSpacing;
						// add extra spacing for a group
						if ( t.BeginGroup && !bFirstTool )
							iToolsHeight += overflowSize;
						if ( t.Size.Width > iToolsWidth )
							iToolsWidth = t.Size.Width;
						bFirstTool = false;
					}
				}
				if ( !bAnyToolsVisible )
					iToolsWidth = 21;

				iOutputWidth = iToolsWidth + 2 * this.ToolsVSpacing + 2 * shadowWidth;
				iOutputHeight = iToolsHeight;

				// make room for the handle if necessary
				Rectangle grabHandleRect = this.grabHandleArea;
				grabHandleRect.Size = Size.Empty;
				if  ( GrabHandleTypes.None != GrabHandle )
				{
					grabHandleRect.Height = this.GetGrabHandleWidth();
					// The handle spans the bar's width, taken from HeightHorizDisplay (the
					// thickness the bar has when horizontal), minus shadow, spacing and side
					// margins.
					grabHandleRect.Width = this.HeightHorizDisplay - 2 * shadowWidth - 2 * this.ToolsVSpacing;
					grabHandleRect.Width -= this.Margins.Left + this.Margins.Right;
				}
				this.grabHandleArea = grabHandleRect;
				iOutputHeight += grabHandleRect.Height;

				// make room for the toolbar options 
				Rectangle btnLoc = this.moreToolsArea;
				btnLoc.Size = Size.Empty;
				if  ( ( this.UiToolbarManager.AllowCustomize ) && 
					      ( this.ShowToolbarOptions ) )
				{
					// Length of the options button: the style's minimum height plus minimum width
					// plus the height of the left-arrow image, the large one when LargeIcons is
					// on.
					btnLoc.Height = minimumHeight + minimumWidth;
					if ( this.UiToolbarManager.LargeIcons )
					{
						btnLoc.Height += Dock.LeftArrowLargeImage.Height;
					}
					else
					{
						btnLoc.Height += Dock.LeftArrowImage.Height;
					}
					btnLoc.Width = this.HeightHorizDisplay - 2 * shadowWidth - 2 * this.ToolsVSpacing;
					btnLoc.Width -= this.Margins.Left + this.Margins.Right;
				}
				iOutputHeight += btnLoc.Height;
				this.moreToolsArea = btnLoc;

				iOutputHeight += 2 * shadowWidth;

				// determine the column to display the caption
				Rectangle rectCaption = this.captionArea;
				rectCaption.Size = Size.Empty;
				if ( ( CaptionStyles.Normal == CaptionStyle ) && ( null != Text ) && Text.Length > 0 )
				{
					Size szCaption = graphics.MeasureString( Text, this.UiToolbarManager.Font ).ToSize();
					// The caption is laid out rotated, so the measured text width becomes the
					// area's height and the text height its width.
					rectCaption.Width = szCaption.Height;
					rectCaption.Height = szCaption.Width;
					iOutputHeight += this.ToolsVSpacing;
				}
				iOutputHeight += rectCaption.Height;
				this.captionArea = rectCaption;
			}
			else if ( this.DockingArea == DockAreaTypes.Floating )
			{
				// Floating bars sum rows: a new FloatWrapRow closes the current row by adding its
				// tallest tool and a spacing, plus separatorMargin when the row opens with a
				// group. The band width is the widest row. For example, rows 60 and 80 wide give a
				// width of 80 plus two shadow widths.
				iToolsHeight = 0;
				iOutputHeight = this.ToolsVSpacing;
				iToolsWidth = this.ToolsHSpacing;
				bool bAnyToolsVisible = false;
				bool bFirstTool = true;
				for ( int i = 0; i < toolCount ; i++ )
				{
					Tool t = this.Tools[i];
					if ( t.Visible )
					{
						bAnyToolsVisible = true;
						if ( prevWrapRow != t.FloatWrapRow )
						{
							iOutputHeight += iToolsHeight + this.ToolsVSpacing;
							// add extra vertical spacing for a group
							if ( t.BeginGroup )
								iOutputHeight += separatorMargin;
							if ( iToolsWidth > iOutputWidth )
								iOutputWidth = iToolsWidth;
							iToolsHeight = 0;
							iToolsWidth = this.ToolsHSpacing;
							prevWrapRow = t.FloatWrapRow;
						}
						else if ( t.BeginGroup && !bFirstTool )
						{
							// Within a row, a group adds overflowSize of horizontal space, the
							// same gap SetLocations leaves.
							iToolsWidth += overflowSize;
						}
						iToolsWidth += t.Size.Width + this.ToolsHSpacing;
						if ( t.Size.Height > iToolsHeight )
							iToolsHeight = t.Size.Height;
						bFirstTool = false;
					}
				}
				if ( !bAnyToolsVisible )
				{
					iToolsHeight = 22;
					iToolsWidth = 22;
				}
				iOutputHeight += iToolsHeight + this.ToolsVSpacing;
				if ( iToolsWidth > iOutputWidth )
					iOutputWidth = iToolsWidth;

				iOutputWidth += 2 * shadowWidth;
				iOutputHeight += 2 * shadowWidth;

				// Floating bars show no caption or grab handle here, so both areas are given zero
				// size.
				Rectangle rcTemp = this.captionArea;
				rcTemp.Size = Size.Empty;
				this.captionArea = rcTemp;

				rcTemp = this.grabHandleArea;
				rcTemp.Size = Size.Empty;
				this.grabHandleArea = rcTemp;
			}
			else
			{
				// We're outputting a horizontal toolbar
				iToolsHeight = 0;
				iToolsWidth = this.ToolsHSpacing;
				bool bFirstTool = true;
				for ( int i = 0 ; i < toolCount ; i++ )
				{
					Tool t = this.Tools[i];
					if ( t.Visible )
					{
						int toolWidth = 0;
						if ( t is ISpringSizable && ((ISpringSizable)t).IsSpring )
							toolWidth = ((ISpringSizable)t).SpringSize.Width;
						else
							toolWidth = t.Size.Width;

						iToolsWidth += toolWidth + this.ToolsHSpacing;
						// add extra horizontal spacing for a group
						if ( t.BeginGroup && !bFirstTool )
							iToolsWidth += overflowSize;
						if ( t.Size.Height > iToolsHeight )
							iToolsHeight = t.Size.Height;
						bFirstTool = false;
					}
				}
				// The tool row is never thinner than 22, even when empty.
				if ( iToolsHeight < 22 )
					iToolsHeight = 22;

				iOutputHeight = iToolsHeight + 2 * this.ToolsVSpacing + 2 * shadowWidth;
				iOutputWidth = iToolsWidth + 2 * shadowWidth;

				// make room for the handle if necessary
				Rectangle grabHandleRect = this.grabHandleArea;
				grabHandleRect.Size = Size.Empty;
				if  ( GrabHandleTypes.None != GrabHandle )
				{
					grabHandleRect.Width = this.GetGrabHandleWidth();
					grabHandleRect.Height = this.HeightHorizDisplay - 2 * shadowWidth - 2 * this.ToolsVSpacing;
					grabHandleRect.Height -= this.Margins.Bottom + this.Margins.Top;
				}
				iOutputWidth += grabHandleRect.Width;
				this.grabHandleArea = grabHandleRect;

				// make room for the toolbar options
				Rectangle btnLoc = this.moreToolsArea;
				btnLoc.Size = Size.Empty;
				if ( (this.UiToolbarManager.AllowCustomize) 
				      && ( this.ShowToolbarOptions ) )
				{
					btnLoc.Width = minimumHeight + minimumWidth;
					if ( this.UiToolbarManager.LargeIcons )
					{
						btnLoc.Width += Dock.DownArrowLargeImage.Width;
					}
					else
					{
						btnLoc.Width += Dock.DownArrowImage.Width;
					}
					btnLoc.Height = this.HeightHorizDisplay - 2 * shadowWidth - 2 * this.ToolsVSpacing;
					btnLoc.Height -= this.Margins.Bottom + this.Margins.Top;
				}
				iOutputWidth += btnLoc.Width;
				this.moreToolsArea = btnLoc;

				// determine the area to display the caption
				Rectangle rectCaption = this.captionArea;
				rectCaption.Size = Size.Empty;
				if ( this.CaptionStyle == CaptionStyles.Normal && null != Text && Text.Length > 0 )
				{
					rectCaption.Size = graphics.MeasureString( Text, this.UiToolbarManager.Font ).ToSize();
					iOutputWidth += this.ToolsHSpacing;
				}
				iOutputWidth += rectCaption.Width;
				this.captionArea = rectCaption;
			}

			// With AutoSize the computed size plus margins becomes the band's size via bandSize,
			// which the Size getter returns.
			if ( this.AutoSize )
			{
				Size sizeTemp = Size.Empty;
				sizeTemp.Width = iOutputWidth + this.Margins.Left + this.Margins.Right;
				sizeTemp.Height = iOutputHeight + this.Margins.Top + this.Margins.Bottom;
				this.bandSize = sizeTemp;
			}
			else if ( ToolOverflowTypes.WrapTools == ToolsOverflow )
			{
				// Without AutoSize, wrapping keeps the current width and lets the rows be
				// recomputed to fit it, with the float or docked routine according to the docking
				// area.
				this.LengthHorizDisplay = this.Size.Width;
				if ( DockAreaTypes.Floating == this.DockingArea )
				{
					this.AdjustWrapRows( true );
				}
				else
				{
					this.LayoutToolsWrap( false );
				}
			}

			// Only a real change in size asks for a repaint.
			if ( !oldSize.Equals( this.Size ) )
				this.needsInvalidate = true;
		}

		/// <summary>
		/// Places the areas sized by CalcSize and every tool within BandArea, so CalcSize must have
		/// run first. It returns early when there is no manager or BandArea is empty, leaving
		/// needsLocationSet as it was. With RightToLeftInternal, X positions are mirrored so tools
		/// run from the right edge.
		/// </summary>
		protected override void SetLocations(Graphics graphics)
		{
			// Bail if UiToolbarManager is null
			if (this.UiToolbarManager == null)
				return;

			if ( this.BandArea.IsEmpty )
				return;

			Rectangle rcBand = this.BandArea;
			ToolbarStyles eStyle = this.toolbarManager.ToolbarStyle;

			bool bHoriz = !(DockAreaTypes.Left == this.DockingArea || 
                              DockAreaTypes.Right == this.DockingArea);

			int shadowWidth = this.GetShadowWidth( eStyle );
			this.GetCaptionHeight( eStyle );
			int separatorMargin = this.GetSeparatorMargin( eStyle );
			int overflowSize = this.GetOverflowSize( eStyle );

			int toolCount = this.tools.Count;
           
			if  (DockAreaTypes.Floating == this.DockingArea )
			{
				// A floating band is drawn from its own corner, not from the area it had docked.
				rcBand.Location = Point.Empty;
				// columnShift is the running X offset within a row and verticalShift the running Y
				// offset; each tool is centred vertically in its row height. For example, a row 24
				// high and a tool 16 high put the tool 4 below the row's top.
				int columnShift = this.Margins.Left + shadowWidth + this.ToolsHSpacing;
				int currentRow = 0;
				int verticalShift = this.ToolsVSpacing + this.Margins.Top + shadowWidth;
				int rowHeight = this.GetFloatRowHeight( 0 );
				int clientWidth = rcBand.Width - ( columnShift + this.Margins.Right + shadowWidth );

				bool bFirstTool = true;
				for ( int i=0 ; i<toolCount ; i++ )
				{
					Tool t = this.Tools[i];
					if ( null != t && t.Visible && t.InternalVisibleTool )
					{
						// if it's time to go to the next row, let's do that
						if ( t.FloatWrapRow != currentRow && !bFirstTool )
						{
							columnShift = this.ToolsHSpacing + shadowWidth + this.Margins.Left;
							verticalShift += rowHeight + this.ToolsVSpacing;
							if ( t.BeginGroup )
								verticalShift += separatorMargin;
							currentRow = t.FloatWrapRow;
							rowHeight = this.GetFloatRowHeight( currentRow );
						}
						else if ( t.BeginGroup && !bFirstTool )
						{
							columnShift += overflowSize;
						}
						Point newLoc = Point.Empty;
						if ( this.UiToolbarManager.RightToLeftInternal )
						{
							// Mirrored placement: the tool's right edge sits columnShift in from
							// the right of the client width.
							newLoc.X = rcBand.Left + clientWidth - columnShift - t.Size.Width;
						}
						else
						{
							newLoc.X = rcBand.Left + columnShift;
						}
						newLoc.Y = rcBand.Top + verticalShift + (rowHeight - t.Size.Height ) / 2;
						t.InvokeSetLocation( newLoc );
						columnShift += t.Size.Width + this.ToolsHSpacing;
						bFirstTool = false;
					}
				}
			}
			else if ( bHoriz )
			{
				int columnShift = this.Margins.Left + shadowWidth;
				bool bFirstTool = true;

				// position the grab handle
				Rectangle grabHandleRect = this.grabHandleArea;
				if  ( GrabHandleTypes.None == GrabHandle )
					grabHandleRect.Location = Point.Empty;
				else
				{
					if ( this.toolbarManager.RightToLeftInternal )
					{
						// In right-to-left layout the handle moves to the right edge and the
						// chevron to the left, and the opening gap skips past the chevron instead
						// of the handle.
						grabHandleRect.X = rcBand.Right - ( grabHandleRect.Width + ( this.Margins.Right - 1 ) + shadowWidth );
					}
					else
					{
						grabHandleRect.X = rcBand.Left + columnShift;
					}
					grabHandleRect.Y = rcBand.Top + this.Margins.Top + shadowWidth + this.ToolsVSpacing;
				}
				this.grabHandleArea = grabHandleRect;

				// specifies where the chevron gets drawn
				Rectangle chevronRect = this.moreToolsArea;
				if ( this.toolbarManager.RightToLeftInternal )
					columnShift += chevronRect.Width;
				else
					columnShift += grabHandleRect.Width;
				chevronRect.Location = Point.Empty;
				if ( this.toolbarManager.RightToLeftInternal )
				{
					chevronRect.X = rcBand.Left + this.Margins.Left + shadowWidth;
				}
				else
				{
					chevronRect.X = rcBand.Right - ( chevronRect.Width + this.Margins.Right + shadowWidth );
				}
				chevronRect.Y = rcBand.Top + this.Margins.Top + shadowWidth + this.ToolsVSpacing;
				this.moreToolsArea = chevronRect;

				// position the caption
				Rectangle captionRect = this.captionArea;
				captionRect.Location = Point.Empty;
				if ( (null != Text) && (Text.Length > 0) && (CaptionStyles.Normal == this.CaptionStyle) )
				{
					// determines whether the caption goes at the beginning of the toolbar
					bool bNearCaption;
					if ( this.toolbarManager.RightToLeftInternal )
					{
						bNearCaption = (CaptionAlignments.Far == this.CaptionAlignment);
					}
					else
					{
						bNearCaption = (CaptionAlignments.Near == this.CaptionAlignment);
					}

					Size szCaption = graphics.MeasureString( Text, this.UiToolbarManager.Font ).ToSize();
					// A near caption sits right after the handle and pushes the tools along; a far
					// caption sits just before the chevron and takes no tool space.
					if ( bNearCaption )
					{
						captionRect.X = rcBand.Left + columnShift;
						columnShift += captionRect.Width;
					}
					else
					{
						captionRect.X = rcBand.Right - ( captionRect.Width + this.MoreToolsArea.Width );
					}
					int captionTextHeight = szCaption.Height;
					// this aligns the text vertically down the center of the caption
					captionRect.Y = rcBand.Top + this.Margins.Top + shadowWidth +
						( rcBand.Height - ( this.Margins.Top + this.Margins.Bottom + 2 * shadowWidth ) - captionTextHeight ) / 2;
				}
				this.captionArea = captionRect;
				
				// Now begin laying out the tools
				bool bHasSpringTool = false;
				int iCurrentRow = 0;
				int verticalShift = this.ToolsVSpacing + this.Margins.Top + shadowWidth;
				int rightToLeftStart = columnShift + shadowWidth + this.MoreToolsArea.Width;
				int clientWidth = rcBand.Width - ( this.Margins.Left + this.ToolsHSpacing + this.GrabHandleArea.Width +
					this.MoreToolsArea.Width + this.Margins.Right + this.CaptionArea.Width + 2 * shadowWidth );

				if ( ToolOverflowTypes.WrapTools != ToolsOverflow )
				{
					// Starts from the fixed chrome (margins, handle, chevron, caption, shadows)
					// and adds every visible tool's width, resetting InternalVisibleTool to true
					// so earlier trimming is undone.
					int totalWidth = this.Margins.Left + this.ToolsHSpacing + this.GrabHandleArea.Width +
						this.MoreToolsArea.Width + this.Margins.Right + this.CaptionArea.Width + 2 * shadowWidth;
					bool bFirstInList = true;
					// The tools are kept in a temporary list because hiding a tool
					// changes the toolbar's tools collection.
					ArrayList tempTools = new ArrayList();
					for ( int i = 0 ; i < toolCount; i++ )
					{
						Tool t = this.Tools[i];
						if ( null != t && t.Visible )
						{
							t.InternalVisibleTool = true;
							tempTools.Add( t );
							int toolWidth = 0;
							if ( t is ISpringSizable && ((ISpringSizable)t).IsSpring )
								toolWidth = ((ISpringSizable)t).SpringSize.Width;
							else
								toolWidth = t.Size.Width;
							totalWidth += toolWidth + this.ToolsHSpacing;
							if ( t.BeginGroup && !bFirstInList )
								totalWidth += overflowSize;
							bFirstInList = false;
						}
					}

					bFirstInList = true;
					// Runs at most five passes, with iterations going 5, 4, 3, 2, 1, while the
					// tools are too wide. Each pass walks from the last tool back and hides every
					// tool with no command or with Command.Priority >= iterations, stopping as
					// soon as the total fits. Tools whose command priority is 0 or lower are never
					// hidden. For example, width 100 and total 130 first drop no-command or
					// priority-5+ tools from the right end.
					int iterations = 5;
					for ( bool bDone = false; totalWidth > rcBand.Width && iterations > 0 && !bDone; iterations-- )
					{
						// We want to get rid of tools that aren't as important first
						for ( int i = tempTools.Count - 1; i >= 0; --i )
						{
							Tool t = tempTools[i] as Tool;
							// if the tool has no command, or the tool's command's priority is
							// greater than our loop level, go ahead and pull the tools off
							if ( ( null == t.Command ) || ( t.Command.Priority >= iterations ) )
							{
								int j = this.Tools.IndexOf( t );
								if ( -1 != j )
								{
									// Hiding goes through InternalVisibleTool on the toolbar's own
									// tool, so DrawTools and the loop below skip it.
									this.Tools[j].InternalVisibleTool = false;
								}
								int toolWidth = 0;
								if ( t is ISpringSizable && ((ISpringSizable)t).IsSpring )
									toolWidth = ((ISpringSizable)t).SpringSize.Width;
								else
									toolWidth = t.Size.Width;
								totalWidth -= toolWidth + this.ToolsHSpacing;
								if ( t.BeginGroup && !bFirstInList )
									totalWidth -= overflowSize;
								bFirstInList = false;
								tempTools.RemoveAt( i );
								if ( totalWidth <= rcBand.Width )
								{
									bDone = true;
									break;
								}
							}
						}
					}
				}

				// Places the tools left in view. A change of DockedWrapRow restarts the row after
				// the handle and moves down one row height plus spacing; a group within a row adds
				// overflowSize.
				int iRowHeight = this.GetDockedRowHeight( 0 );
				for ( int i = 0; i< toolCount ; i++ )
				{
					Tool t = this.Tools[i];
					if ( null != t && t.Visible && t.InternalVisibleTool )
					{
						int toolWidth = 0;
						if ( t is ISpringSizable && ((ISpringSizable)t).IsSpring )
						{
							bHasSpringTool = true;
							toolWidth = ((ISpringSizable)t).SpringSize.Width;
						}
						else
						{
							toolWidth = t.Size.Width;
						}
					
						// calculate wrap and location for standard tools
						if ( t.DockedWrapRow != iCurrentRow && !bFirstTool )
						{
							columnShift = this.ToolsHSpacing + this.Margins.Left + this.GrabHandleArea.Width + shadowWidth;
							verticalShift += iRowHeight + this.ToolsVSpacing;
							iCurrentRow = t.DockedWrapRow;
							iRowHeight = this.GetDockedRowHeight( iCurrentRow );
						}
						else if ( t.BeginGroup && !bFirstTool )
						{
							columnShift += overflowSize;
						}
						Point newLoc = Point.Empty;
						if ( this.UiToolbarManager.RightToLeftInternal )
						{
							// rightToLeftStart and clientWidth mirror the running offset so the
							// first tool ends nearest the right side.
							newLoc.X = rcBand.Left + rightToLeftStart + clientWidth - columnShift - toolWidth;
						}
						else
						{
							newLoc.X = rcBand.Left + columnShift;
						}
						newLoc.Y = rcBand.Top + verticalShift + (iRowHeight - t.Size.Height ) / 2;
						t.InvokeSetLocation( newLoc );
						// Add ToolsHSpacing to columnShift so tools don't stick together
						columnShift += toolWidth + this.ToolsHSpacing;
						bFirstTool = false;
					}
				}

				// stretch the spring tool to fill the remaining space
				if ( bHasSpringTool )
				{
					Rectangle rcEdge = Rectangle.Empty;
					if ( this.UiToolbarManager.RightToLeftInternal )
						rcEdge = this.grabHandleArea;
					else
						rcEdge = this.moreToolsArea;

					// delta is the gap between the end of the last placed tool and the chevron (or
					// the grab handle when right-to-left). For example, a chevron at X 300 and
					// tools ending at 260 give delta 40.
					int delta = rcEdge.X - ( rcBand.Left + columnShift );
					if ( delta != 0 )
					{
						// Walks back from the last tool: each tool after the spring slides by
						// delta, then the spring grows by delta to the band's edge area height and
						// the walk stops. Only the last spring tool is stretched.
						for ( int i = toolCount - 1; i >= 0; --i )
						{
							Tool t = this.Tools[i];
							if (t == null ||
								!t.Visible ||
								!t.InternalVisibleTool )
								continue;
							if ( t is ISpringSizable && ((ISpringSizable)t).IsSpring )
							{
								if ( this.UiToolbarManager.RightToLeftInternal )
								{
									Point springLoc = Point.Empty;
									springLoc.X = t.Location.X - delta;
									springLoc.Y = t.Location.Y;
									t.InvokeSetLocation( springLoc );
								}
								Size springSize = Size.Empty;
								springSize.Width = ((ISpringSizable)t).SpringSize.Width + delta;
								springSize.Height = rcEdge.Height;
								((ISpringSizable)t).SetSpringSize( springSize, graphics );
								break;
							}
							Point newLoc = Point.Empty;
							if ( this.UiToolbarManager.RightToLeftInternal )
							{
								newLoc.X = t.Location.X - delta;
							}
							else
							{
								newLoc.X = t.Location.X + delta;
							}
							newLoc.Y = t.Location.Y;
							t.InvokeSetLocation( newLoc );
						}
					}
				}
			} // if docked horizontally
			else
			{
				// Vertical layout mirrors the horizontal one with axes swapped: handle at the top,
				// chevron pinned to the bottom, and tools centred horizontally in each column's
				// width.
				int verticalShift = this.Margins.Top + shadowWidth;
				bool bFirstTool = true;

				// position the grab handle
				Rectangle grabHandleRect = this.grabHandleArea;
				if  ( GrabHandleTypes.None == GrabHandle )
				{
					grabHandleRect.Location = Point.Empty;
				}
				else
				{
					grabHandleRect.X = rcBand.Left + this.Margins.Left + shadowWidth + this.ToolsVSpacing;
					grabHandleRect.Y = rcBand.Top + verticalShift;
				}
				this.grabHandleArea = grabHandleRect;
				verticalShift += grabHandleRect.Height;

				// specifies where the chevron gets drawn
				Rectangle chevronRect = this.moreToolsArea;
				chevronRect.Location = Point.Empty;
				chevronRect.X = rcBand.Left + this.Margins.Left + shadowWidth + this.ToolsVSpacing;
				// the chevron is placed at the bottom of the toolbar
				chevronRect.Y = rcBand.Bottom - ( this.MoreToolsArea.Height + this.Margins.Bottom + shadowWidth );
				this.moreToolsArea = chevronRect;

				// position the caption
				Rectangle captionRect = this.captionArea;
				captionRect.Location = Point.Empty;
				if ( (null != Text) && (Text.Length > 0) && (CaptionStyles.Normal == this.CaptionStyle) )
				{
					Size szCaption = graphics.MeasureString( Text, this.UiToolbarManager.Font ).ToSize();
					if ( this.CaptionAlignment == CaptionAlignments.Near )
					{
						captionRect.Y = rcBand.Top + verticalShift;
						verticalShift += captionRect.Height;
					}
					else
					{
						captionRect.Y = rcBand.Bottom - ( this.MoreToolsArea.Height + captionRect.Height );
					}
					int captionTextHeight = szCaption.Height;
					// this centers the text horizontally in the caption
					captionRect.X = rcBand.Left + this.Margins.Left + shadowWidth +
						( rcBand.Width - ( this.Margins.Left + this.Margins.Right + 2 * shadowWidth ) - captionTextHeight ) / 2;
				}
				this.captionArea = captionRect;
				
				// Now begin laying out the tools
				bool bHasSpringTool = false;
				int iCurrentRow = 0;
				int columnShift = this.ToolsVSpacing + this.Margins.Left + shadowWidth;
				int iRowWidth = this.GetDockedRowWidth( 0 );
			
				if ( ToolOverflowTypes.WrapTools != this.ToolsOverflow )
				{
					// Same priority trimming as the horizontal case, but measured on heights
					// against the band height.
					int totalHeight = this.Margins.Top + this.MoreToolsArea.Height + this.GrabHandleArea.Height +
						this.Margins.Bottom + this.CaptionArea.Height + 2 * shadowWidth;
					// The tools are kept in a temporary collection because hiding a tool
					// changes the toolbar's tools collection.
					ToolCollection tempTools = new ToolCollection( this.UiToolbarManager, null );
					bool bFirstInList = true;
					for ( int i = 0; i < toolCount ; i++ )
					{
						Tool t = this.Tools[i];
						if ( null != t && t.Visible )
						{
							t.InternalVisibleTool = true;
							tempTools.Add( t );
							totalHeight += t.Size.Height + this.ToolsHSpacing;
							if ( t.BeginGroup && !bFirstInList )
								totalHeight += overflowSize;
							bFirstInList = false;
						}
					}

					int iterations = 5;
					bool bDone = false;
					bFirstInList = true;
					for ( ; totalHeight > rcBand.Height && iterations > 0 && !bDone ; iterations-- )
					{
						// We want to get rid of tools that aren't as important first
						for ( int i = tempTools.Count - 1; i >= 0; --i )
						{
							Tool t = tempTools[i];
							// if the tool has no command, or the tool's command's priority is
							// greater than our loop level, go ahead and pull the tools off
							if ( ( null == t.Command ) || ( t.Command.Priority >= iterations ) )
							{
								int j = this.Tools.IndexOf( t );
								if ( -1 != j )
								{
									this.Tools[j].InternalVisibleTool = false;
								}
								totalHeight -= t.Size.Height + this.ToolsHSpacing;
								if ( t.BeginGroup && !bFirstInList )
									totalHeight -= overflowSize;
								tempTools.RemoveAt( i );
								if ( totalHeight > rcBand.Height )
									continue;
								bDone = true;
								break;
							}
							bFirstInList = false;
						}
					}
				}

				for ( int i = 0; i< toolCount ; i++ )
				{
					Tool t = this.Tools[i];
					if ( t != null && t.Visible && t.InternalVisibleTool )
					{
						if ( t is ISpringSizable && ((ISpringSizable)t).IsSpring )
						{
							bHasSpringTool = true;
						}
					
						// calculate wrap and location for standard tools
						if ( t.DockedWrapRow != iCurrentRow && !bFirstTool )
						{
							// A new DockedWrapRow starts a new column to the right, back at the
							// top below the handle.
							verticalShift = this.ToolsHSpacing + this.Margins.Top + this.GrabHandleArea.Height + shadowWidth;
							columnShift += iRowWidth + this.ToolsVSpacing;
							iCurrentRow = t.DockedWrapRow;
							iRowWidth = this.GetDockedRowWidth( iCurrentRow );
						}
						else if ( t.BeginGroup && !bFirstTool )
						{
							verticalShift += overflowSize;
						}
						Point newLoc = Point.Empty;
						newLoc.X = rcBand.Left + columnShift + (iRowWidth - t.Size.Width ) / 2;
						newLoc.Y = rcBand.Top + verticalShift;
						t.InvokeSetLocation( newLoc );
						// Add ToolsHSpacing so tools don't stick together
						verticalShift += t.Size.Height + this.ToolsHSpacing;
						bFirstTool = false;
					}
				}

				// stretch the spring tool to fill the remaining space
				if ( bHasSpringTool )
				{
					Rectangle rcEdge = this.moreToolsArea;
					// The spring takes up the gap between the last tool's bottom and the chevron,
					// and the tools below it move down by the same delta.
					int delta = rcEdge.Y - ( rcBand.Top + verticalShift );
					if ( delta != 0 )
					{
						for ( int i = toolCount - 1; i >= 0 ; --i )
						{
							Tool t = this.Tools[i];
							if ( null != t && t.Visible && t.InternalVisibleTool )
							{
								if ( t is ISpringSizable && ((ISpringSizable)t).IsSpring )
								{
									Size springSize = Size.Empty;
									springSize.Width = rcEdge.Width;
									springSize.Height = t.Size.Height + delta;
									((ISpringSizable)t).SetSpringSize( springSize, graphics );
									break;
								}
								Point newLoc = Point.Empty;
								newLoc.X = t.Location.X;
								newLoc.Y = t.Location.Y + delta;
								t.InvokeSetLocation( newLoc );
							}
						}
					}
				}
			}

			// Cleared only after a full pass, so the early returns above leave the request
			// pending.
			this.needsLocationSet = false;
		}

		/// -----------------------------------------------------------------------------
		/// <summary>
		/// Gets or sets the size of the band.
		/// </summary>
		/// -----------------------------------------------------------------------------
		public override Size Size 
		{
			get
			{
				// With AutoSize the size is whatever CalcSize last stored, not the base value.
				if ( this.AutoSize )
				{
					return this.bandSize;
				}

				return base.Size;
			}
			set
			{
				// Only recalculate if the size is different.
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

		/// <summary>
		/// An auto-sized band is recomputed on load, so its size is saved only when set by hand.
		/// </summary>
		protected override bool ShouldSerializeSize()
		{
			return !this.AutoSize;
		}

		#endregion //Overrides


		#endregion //Internal


		#endregion //Properties


		#region Overrides

		protected override void Dispose( bool disposing )
		{
			// No resources of its own are held; disposal is left to the base band.
			base.Dispose( disposing );
		}

		#endregion //Overrides
	}
}
