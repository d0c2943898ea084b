/*
 * Lays out and paints a popup menu whose tools stack in one column, with an optional grab handle,
 * a more-tools strip and scroll arrows. CalcSize finds the widest text and image, gives every
 * visible tool that one width and sums their heights into bandSize. SetLocations then places the
 * tools top-down inside the areas and scroll rectangles that CalcSize sized, so CalcSize must run
 * first. The tool flag InternalVisibleTool is shared state: SwitchAdaptiveUI and SetLocations
 * write it, and DrawTools and the scroll methods read it. The scroll members only change the
 * offset and raise the layout flags; nothing moves until the next CalcSize and SetLocations pass.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Encapsulates a popup (free-floating) menu within a toolbar manager.
	/// </summary>
	public sealed class PopupMenu : PopupBand
	{
        /// <summary>
        /// True while every tool is shown; false after SwitchAdaptiveUI hid some tools, which makes
        /// CalcSize reserve the more-tools strip.
        /// </summary>
        private bool _fullMenu = true;
		/// <summary>
		/// Width of the image column that CalcSize adds to the text width; it starts at the style's
		/// arrow width and grows to fit the widest tool image plus item spacing on both sides.
		/// </summary>
		internal int toolImageWidth = 0;
		internal bool hasCheckTools = false;
		internal bool hasImageTools = false;
		/// <summary>
		/// An empty size means the arrow is not shown, so the Contains checks in HitTest never
		/// match it.
		/// </summary>
		private Rectangle m_iLocScrollUp = Rectangle.Empty;
		private Rectangle m_iLocScrollDown = Rectangle.Empty;
		/// <summary>
		/// Pixels of tool content scrolled off the top; SetLocations hides tools until this much
		/// height is used up.
		/// </summary>
		private int m_iScrollOffset = 0;
		private int m_iScrollMaxHeight = 0;
		private bool m_bScrollMode = false;

		/// <summary>
		/// Initializes a new instance of the <b>PopupMenu</b> class.
		/// </summary>
		public PopupMenu() : base()
		{		
		}

		/// <summary>
		/// Copy Constructor.
		/// </summary>
		/// <param name="band">Band to copy.</param>
		internal PopupMenu(PopupMenu band) : base(band)
		{		
		}

		internal bool FullMenu
		{
			get
			{
                return _fullMenu;
			}
			set
			{
				// The value read back can differ from the value set: a request for a reduced menu
				// leaves it full when no tool has a positive adaptive counter.
				this.SwitchAdaptiveUI( value );

                // Resizes the hosting popup window to follow the band's new size; skipped when
                // there is no manager or no popup form is found for this band.
                if( this.UiToolbarManager != null && this.UiToolbarManager.BandDockManager != null )
				{
					PopupForm popupForm = this.UiToolbarManager.BandDockManager.FindPopupForm( this );
					if( popupForm != null )
						popupForm.SetFormSize();
				}
			}
		}

		#region Drawing

		#region DrawTools
		/// <summary> 
		/// Draws the tools located in this menu.
		/// </summary>
		/// <param name="g">Graphics with which to draw.</param>
		/// <param name="rcDrawLoc">Rectangle wherein to draw the tools.</param>
		/// <param name="horizontal">Indicates whether toolbar is horizontal.</param>
		protected override void DrawTools(Graphics g, Rectangle rcDrawLoc, bool horizontal)
		{		
			Tool tool;
			bool firstTool = true;

			for( int i = 0, count = this.Tools.Count; i < count; i++ )
			{
				tool = this.Tools[i];

				// Tools hidden by the adaptive UI, scrolled off the top or cut off at the bottom
				// by SetLocations have InternalVisibleTool false and are skipped.
				if (tool != null
					&& tool.Visible
					&& tool.AdaptiveUIHidden == false
					&& tool.InternalVisibleTool == true
					)
				{
					// draw the tool using the specified location
					tool.Draw( g, tool.Location );

					// handle line separators
					if (tool.BeginGroup && !firstTool)
						ToolRenderer.DrawTool(g, tool, this.toolbarManager, true );

					// Only drawn tools clear this, so the first drawn tool never gets a separator,
					// even if it begins a group.
					firstTool = false;
				}
			} // end of for loop
		}
		#endregion DrawTools

		#region DrawBorder
		protected override void DrawBorder(Graphics g, Rectangle rectangle)
		{
			// Styles without a case here draw no border.
			switch (this.toolbarManager.ToolbarStyle)
			{				
				case ToolbarStyles.OfficeXP:     
					ToolbarPainting.BandPainter.DrawPopupFrame(g,rectangle,this,this.toolbarManager);  
					break;				
				case ToolbarStyles.Office2000:   
					ToolbarPainting.Office2000Painter.DrawPopupBandBorder(g,rectangle,this,this.toolbarManager);                
					break;				
				case ToolbarStyles.Office2003:   
					ToolbarPainting.Office2003Painter.PaintPopupMenuBorder(g,rectangle,this,this.toolbarManager);  
					break;
				case ToolbarStyles.IE:   
					ToolbarPainting.IEPainter.DrawPopupBorder(g,rectangle,this,this.toolbarManager); 
					break;
			}
		}
		#endregion DrawBorder

		#region DrawAdornments
		protected override void DrawAdornments(Graphics g, Rectangle rectangle, bool horizontal)
		{
			// The base adornments are painted first, so the style's scroll and more-tools areas
			// paint over them.
			base.DrawAdornments(g, rectangle, horizontal);

			switch (this.toolbarManager.ToolbarStyle)
			{				
				case ToolbarStyles.OfficeXP:     
					ToolbarPainting.BandPainter.DrawPopupScrollArea(g,rectangle,this,this.toolbarManager);  
					break;				
				case ToolbarStyles.Office2000:   
					ToolbarPainting.Office2000Painter.DrawPopupMenuScrollArea(g,rectangle,this,this.toolbarManager);  
					break;				
				case ToolbarStyles.Office2003:   
					ToolbarPainting.Office2003Painter.PaintPopupMenu(g,rectangle,this,this.toolbarManager);  
					break;
				case ToolbarStyles.IE:   
					ToolbarPainting.IEPainter.DrawMoreToolsAndScrollArrows(g,rectangle,this,this.toolbarManager);  
					break;
				default : break;
			}
		}
		#endregion DrawAdornments
		#endregion Drawing

		#region Sizing

		#region CalcSize
		/// <summary>
		/// CalcSize implementation.
		/// </summary>
		/// <param name="graphics">Graphics object in which the calculation is performed.</param>
		protected internal override void CalcSize(Graphics graphics)
		{
			// Returning here leaves needsCalcSize set, so the size is computed again on a later
			// pass.
			if (this.UiToolbarManager == null)
				return;
			this.needsCalcSize = false;

			// Image column width kept when AutoSize is off; with AutoSize it is replaced by the
			// style's arrow width.
			const int ToolOffset = 24;

			Tool tool;
			Size oldSize = this.Size;
			int i;

			// Tool sizes are refreshed first because the sums below read tool.Size; spring tools
			// are recomputed on every pass.
			for (i = 0; i < this.tools.Count; i++)
			{
				tool = this.tools[i];
				if (tool.NeedsCalcSize || (tool is ISpringSizable && ((ISpringSizable)tool).IsSpring))
					tool.InvokeCalcSize(graphics);
			}

			ToolbarStyles Style = this.toolbarManager.ToolbarStyle;

			this.toolImageWidth = ToolOffset;

			// With AutoSize off, bandSize keeps its old value.
			if (this.AutoSize)
			{
				int height = 0;
				int maxTextWidth = 0;
				int totalHeight = 0;
				int textWidth = 0;
				int Count = this.Tools.Count;

				this.hasCheckTools = false;
				this.hasImageTools = false;
            
				maxTextWidth = 0;
				this.toolImageWidth = GetArrowWidth(Style);

				int iFrameWidth = GetFrameWidth(Style);
				int iItemSpacing = GetItemSpacing(Style);
				int iFrameHeight = GetFrameHeight(Style);

				bool firstTool = true;
				int toolTextWidth;

				for( i = 0; i < Count; i++ )
				{
					tool = this.Tools[i];

					if (tool.Visible && tool.AdaptiveUIHidden == false )
					{
						toolTextWidth = tool.InvokeGetTextWidth(graphics);

						if (toolTextWidth > maxTextWidth)
							maxTextWidth = toolTextWidth;

						if (tool is PopupButtonTool)
							this.hasCheckTools = true;

						// Example: with item spacing 2, a 16-pixel image makes the column 20
						// unless it is already wider.
						if (tool.Image != null && tool.Image.Width + 2 * iItemSpacing > this.toolImageWidth)
							this.toolImageWidth = tool.Image.Width + 2 * iItemSpacing;

						// - separator
						if (tool.BeginGroup && !firstTool)
							height += iFrameHeight;

						firstTool = false;
					} // end of if 
				} // end of for 

				// add room for tool text maximum text width plus padding
				// 
				textWidth = maxTextWidth;
				// The common width is the widest text plus text and icon padding, plus the arrow
				// height when a popup button tool is visible, plus the image column.
				textWidth += GetTextPadding(Style) + GetIconPadding(Style);

				if (this.hasCheckTools)
					textWidth += GetArrowHeight(Style);

				// pad tool images and size toolbar to fit
				// 
				textWidth += this.toolImageWidth;

				for( i = 0; i < Count; i++ )
				{
					tool = this.Tools[i];

					if (tool.Visible && tool.AdaptiveUIHidden == false )
					{
						// Each visible tool adds its height plus one frame width of gap.
						tool.InvokeSetPopupWidth(graphics, textWidth);
						height += tool.Size.Height + iFrameWidth;
					}
				}

				// Drops the gap after the last tool. Example: three visible 22-pixel tools with a
				// frame width of 1 give 3 × 23 − 1 = 68.
				if (Count > 0)
					height -= iFrameWidth;

				Rectangle moreTools = this.moreToolsArea;
				moreTools.Size = Size.Empty;

				// A reduced menu reserves a strip as wide as the text column below the tools for
				// the more-tools area.
				if (!this._fullMenu)
				{
					moreTools.Height = GetMoreToolsHeight(Style);
					moreTools.Width = textWidth;
					height += moreTools.Height;
				}

				Rectangle grabHandle = this.grabHandleArea;
				this.moreToolsArea = moreTools;

				int iCaptionHeight = GetCaptionHeight(Style);
				// The caption height is added on both sides as an inner border; the grab handle
				// takes those two amounts back out, so it spans only the text column.
				textWidth += 2 * iCaptionHeight;

				grabHandle.Size = Size.Empty;

				if (this.Detachable)	
				{
					grabHandle.Height = GetBorderWidth(Style);
					grabHandle.Width = textWidth - 2 * GetCaptionHeight(Style);
					height += grabHandle.Height + GetGripHeight(Style);
				} // end of if

				this.grabHandleArea = grabHandle;

				totalHeight = height + 2 * iCaptionHeight;

				this.m_iLocScrollUp.Size = Size.Empty;
				this.m_iLocScrollDown.Size = Size.Empty;

				// The up arrow appears only when content is scrolled off the top, and the down
				// arrow only while the height limit plus the offset is still below the content
				// height. Example: limit 300, offset 40, total 400: 340 < 400, so the down arrow
				// is sized.
				if (this.m_bScrollMode)
				{
					if (this.m_iScrollOffset > 0)
					{
						this.m_iLocScrollUp.Height = 20;
						this.m_iLocScrollUp.Width = textWidth;
					}

					if (this.m_iScrollMaxHeight + this.m_iScrollOffset < totalHeight)
					{
						this.m_iLocScrollDown.Height = 20;
						this.m_iLocScrollDown.Width = textWidth;
					}
				}

				Size size = Size.Empty;

                size.Width = textWidth + Margins.Left + Margins.Right;

				// In scroll mode the height is the fixed limit from EnableScrollMode, not the
				// content height, and no margins are added.
				if (this.m_bScrollMode)
					size.Height = this.m_iScrollMaxHeight;
				else
					size.Height = totalHeight + Margins.Top + Margins.Bottom;
				
				if ( size.Height < 10 ) // an empty menu is shown with a minimum height of 10
					size.Height = 10;

				this.bandSize = size;
			}

			if (!oldSize.Equals(this.Size))
				this.needsInvalidate = true;
		}
		#endregion CalcSize

		/// <summary>
		/// Height of the more-tools strip for each style; unlisted styles get 0, so no strip space
		/// is reserved.
		/// </summary>
		internal int GetMoreToolsHeight(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP: return ToolbarPainting.BandPainter.MoreToolsHeight;
				case ToolbarStyles.Office2000: return ToolbarPainting.Office2000Painter.PinIconOffset;
				case ToolbarStyles.Office2003: return ToolbarPainting.Office2003Painter.FloatingCloseSize;
				case ToolbarStyles.IE: return ToolbarPainting.IEPainter.MoreToolsHeight;
				default: return (0);
			}
		}

		internal bool HasCheck
		{
			get
			{
				return this.hasCheckTools;
			}
		}

		internal bool HasImages
		{
			get
			{
				return this.hasImageTools;
			}
		}

		internal int ImageWidth
		{
			get
			{
				return this.toolImageWidth;
			}
		}

		/// <summary>
		/// Shows every tool when bFull is true; otherwise hides tools whose adaptive counter is
		/// zero or less. If that would hide every tool, all are shown again and the menu stays
		/// full. Layout is flagged and the band refreshed only when the full/reduced state actually
		/// changes.
		/// </summary>
		private void SwitchAdaptiveUI(bool bFull)
		{
			bool wasFullMenu = this._fullMenu;
			// Assumed full; the loop clears it as soon as one tool is hidden.
			this._fullMenu = true;
			bool noToolUsed = true;

			if (bFull)
			{
				foreach (Tool tool in this.Tools)
					tool.InternalVisibleTool = true;
			}
			else
			{
				foreach (Tool tool in this.Tools)
				{
					if (tool.AdaptiveUICounter <= 0)
					{
						tool.InternalVisibleTool = false;
						this._fullMenu = false;
					}
					else
						noToolUsed = false;
				}

				// never hide every tool of the menu
				if (noToolUsed)
				{
					this._fullMenu = true;
					foreach (Tool tool in this.Tools)
						tool.InternalVisibleTool = true;
				}
			}

			if (wasFullMenu != this._fullMenu)
			{
				this.needsCalcSize = true;
				this.needsLocationSet = true;
				this.Refresh();
			}
		}

		#region SetLocations
		/// <summary>
		/// SetLocations implementation
		/// </summary>
		/// <param name="graphics">Graphics object in which the calculation is performed.</param>
		protected override void SetLocations(Graphics graphics)
		{
			// Both early returns leave needsLocationSet set, so positions are computed again
			// later.
			if (this.UiToolbarManager == null)
				return;
			if (this.BandArea.IsEmpty)
				return;

			this.needsLocationSet = false;

			Rectangle bandArea = this.BandArea;

			Tool tool;
			ToolbarStyles Style = this.toolbarManager.ToolbarStyle;

			int Count = this.Tools.Count;
			int iCaptionHeight = GetCaptionHeight(Style);
			// Top and Left are offsets inside the band; the caption height acts as an inner border
			// on both axes, as in CalcSize.
			int Top = Margins.Top + iCaptionHeight;
			int iFrameWidth = GetFrameWidth(Style);
			int iFrameHeight = GetFrameHeight(Style);
			bool firstTool = true;
			int Left = Margins.Left + iCaptionHeight;

			// --------------------------------------------------------
			// update the location of the grab handle for dragging
			Rectangle grabHandle = this.grabHandleArea;

			if (this.Detachable)
			{
				grabHandle.X = bandArea.X + Left;
				grabHandle.Y = bandArea.Y + Top;
				Top += grabHandle.Height;
				Top += GetGripHeight(Style);
			}
			else
				grabHandle.Location = Point.Empty;

			this.grabHandleArea = grabHandle;

			Rectangle moreTools = this.moreToolsArea;
			// Limit for tool bottoms in band-relative terms, keeping room at the bottom for the
			// more-tools strip and the down arrow.
			int maxTop = bandArea.Height - (moreTools.Height + this.m_iLocScrollDown.Height);

			this.m_iLocScrollUp.Location = Point.Empty;
			this.m_iLocScrollDown.Location = Point.Empty;

			int skipHeight = 0;

			// The up arrow sits below the grab handle and pushes the first tool down; the down
			// arrow is pinned to the band's bottom edge.
			if (this.m_bScrollMode)
			{
				if (this.m_iScrollOffset > 0)
				{
					this.m_iLocScrollUp.X = bandArea.X + Left;
					this.m_iLocScrollUp.Y = bandArea.Y + Top;
					Top += this.m_iLocScrollUp.Height;
				}

				if (this.m_iLocScrollDown.Size.IsEmpty == false)
				{
					this.m_iLocScrollDown.X = bandArea.X + Left;
					this.m_iLocScrollDown.Y = bandArea.Bottom - this.m_iLocScrollDown.Height;
				}

				skipHeight = this.m_iScrollOffset;
			}

			for (int i = 0; i < Count; i++)
			{
				tool = this.Tools[i];

				// only for tools in a 'visible state' ... 
				if (tool != null && tool.Visible && tool.AdaptiveUIHidden == false )
				{
					// tools scrolled out at the top are hidden
					if (skipHeight > 0)
					{
						// Each skipped tool uses its height plus a frame gap, and the first tool
						// that finds skipHeight at zero or below is shown. Example: offset 40,
						// 22-pixel tools, gap 1: 40 − 23 = 17, then 17 − 23 = −6, so two tools are
						// hidden.
						skipHeight -= tool.Size.Height + iFrameWidth;
						tool.InternalVisibleTool = false;
					}
					else
					{
						tool.InternalVisibleTool = true;

						// - separator
						if ( tool.BeginGroup && !firstTool )
							Top += iFrameHeight;

						Point p = Point.Empty;

						p.X = bandArea.Left + Left;
						p.Y = bandArea.Top + Top;

						tool.InvokeSetLocation(p);
						// Top now points past this tool and its gap; if that is beyond maxTop the
						// tool is hidden even though it was positioned, so a tool that only partly
						// fits is not drawn.
						Top += tool.Size.Height + iFrameWidth;

						// Re-applies the tool's own width, which keeps the common width set in
						// CalcSize.
						tool.InvokeSetPopupWidth(graphics, tool.Size.Width);
						firstTool = false;

						// tools below the visible area are hidden
						if (Top > maxTop)
							tool.InternalVisibleTool = false;
					}
				} // end of	

			} // for i

			// --------------------------------------------------------
			// update the more tools area
			// --------------------------------------------------------			
			moreTools.Location = Point.Empty;

			// The strip starts right after the last placed tool, with the trailing gap removed;
			// unlike the other areas, the band area's origin is not added here.
			if (!this._fullMenu)
			{
				moreTools.Y = Top;
				if (Count > 0)
					moreTools.Y -= iFrameWidth;
				moreTools.X = Left;
			}

			this.moreToolsArea = moreTools;
		}
		#endregion SetLocations

		#endregion Sizing

		#region HitTest
		protected override BandHitTestValues HitTest(Point pt, ref Tool toolReturn)
		{
			// Down is tested before up; hidden arrows have an empty size and never match, so the
			// base hit test runs.
			if (this.m_iLocScrollDown.Contains(pt)) return (BandHitTestValues.ScrollDown);
			if (this.m_iLocScrollUp.Contains(pt)) return (BandHitTestValues.ScrollUp);

			return base.HitTest(pt, ref toolReturn);
		}
		#endregion HitTest

		#region Scroll Methods
		internal bool ScrollMode
		{
			get
			{
				return this.m_bScrollMode;
			}
			set
			{
				// Flags are raised only on a change; the offset and height limit are kept when
				// scroll mode is turned off.
				if (this.m_bScrollMode != value)
				{
					this.m_bScrollMode = value;

					this.NeedsCalcSize = true;
					this.NeedsLocationSet = true;
				}
			}
		}

		/// <summary>
		/// height becomes the menu height and offset the scrolled-away content height, both applied
		/// on the next layout pass.
		/// </summary>
		internal void EnableScrollMode(int height, int offset)
		{
			this.m_bScrollMode = true;
			this.m_iScrollOffset = offset;
			this.m_iScrollMaxHeight = height;

			this.NeedsCalcSize = true;
			this.NeedsLocationSet = true;
		}

		internal Rectangle ScrollDownArea
		{
			get
			{
				return this.m_iLocScrollDown;
			}
		}

		internal Rectangle ScrollUpArea
		{
			get
			{
				return this.m_iLocScrollUp;
			}
		}

		/// <summary>
		/// Adds the height of the first tool that is currently shown, so the next layout hides it;
		/// returns false without changes when no tool is shown.
		/// </summary>
		internal bool TryScrollForward()
		{
			int Count = this.Tools.Count;
			Tool tool = null;

			for	(int i = 0; i < Count; i++)
			{
				tool = this.Tools[i];
				if (tool.InternalVisibleTool && tool.Visible)
				{
					this.m_iScrollOffset = this.m_iScrollOffset + tool.Size.Height;
					this.NeedsCalcSize = true;
					this.NeedsLocationSet = true;
					return (true);
				}
			}

			return (false);
		}

		/// <summary>
		/// Scans from the end and subtracts the height of the last shown tool from the offset;
		/// returns false when no tool is shown.
		/// </summary>
		internal bool TryScrollBackward()
		{
			int Count = this.Tools.Count;
			Tool tool = null;

			for	(int i = Count - 1; i >= 0; i--)
			{
				tool = this.Tools[i];
				if (tool.InternalVisibleTool && tool.Visible)
				{
					this.m_iScrollOffset = this.m_iScrollOffset - tool.Size.Height;

					this.NeedsCalcSize = true;
					this.NeedsLocationSet = true;
					return (true);
				}
			}

			return (false);
		}

		#endregion Scroll Methods
	}
}
