/*
 * Lays out and paints a floating toolbar whose tools flow in rows. WrapToolRows fills rows up to
 * LengthHorizDisplay, stores each tool's row in DockedWrapRow and records the height this needs.
 * CalcSize sums widths and heights by those row numbers into bandSize. When tools are not wrapped,
 * SetLocations first hides low-priority tools until the rest fit the band width, then places the
 * shown tools row by row. DrawTools paints only tools left with InternalVisibleTool set. All four
 * read the row numbers, so wrapping must run before sizing and placing.
 */
using System;
using System.Drawing;

namespace DataDynamics.SharpUI.Toolbars
{
    public sealed class PopupToolbar : PopupBand
    {
        /// <summary>
        /// Height from the last wrapping call to WrapToolRows; CalcSize uses it only when wrapping
        /// is on and AutoSize is off.
        /// </summary>
        private int m_wrappedHeight = 0;

		public PopupToolbar() : base()
		{
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="band">Band to copy.</param>
		internal PopupToolbar(PopupToolbar band) : base(band)
		{
		}

        protected internal override void CalcSize(Graphics graphics)
        {
			if (this.UiToolbarManager == null)
				return;

			int Count = this.tools.Count;
			this.needsCalcSize = false;

			Tool tool;

				// This loop needs to just calculate SIZE (not the position)
				for( int i = 0; i < Count; i ++)
				{
					tool = this.tools[i];
					if (tool.NeedsCalcSize
						|| (tool is ISpringSizable
						&& ((ISpringSizable)tool).IsSpring))
						tool.InvokeCalcSize(graphics);
				} // for(...)

			ToolbarStyles Style = this.UiToolbarManager.ToolbarStyle;

			int tipSepSpacingH = GetSeparatorMargin(Style);
			int tipSepIndentH = GetOverflowSize(Style);
			int iMarginX = GetCaptionHeight(Style);

			int currMenu = 0;
			int currHeight = 0;
			int currWidth = 0;
			int totalHeight = 0;
			int maxWidth = 0;

			// Rows left over from an earlier wrap are collapsed to row 0 when wrapping is off, so
			// all tools fall into one row below.
			if (this.ToolsOverflow != ToolOverflowTypes.WrapTools && this.lengthVertFloat > 0)
				WrapToolRows(true);

			currHeight = 0;
			totalHeight = this.ToolsVSpacing;
			currWidth = this.ToolsHSpacing;
			bool anyVisibles = false;
			bool firstTime = true;

			// Widths and heights add up per DockedWrapRow, and a row change closes the current
			// row. Example: with spacing 2, tools 20 and 30 wide in one row give 2 + 22 + 32 = 56.
			for(int i = 0; i < Count; i++)
			{
				tool = this.Tools[i];

				if (tool.Visible)
				{
						anyVisibles = true;

					if (currMenu != tool.DockedWrapRow) // new line
					{
							// A group that starts a new row adds vertical separator space; a group
							// inside a row, other than the first tool, adds a horizontal indent.
							totalHeight += currHeight + this.ToolsVSpacing;

							// - separator
							if ( tool.BeginGroup )
								totalHeight += tipSepSpacingH;

							if (currWidth > maxWidth)
								maxWidth = currWidth;

							currHeight = 0;
							currWidth = this.ToolsHSpacing;
							currMenu = tool.DockedWrapRow;
					} // end of if
					else if ( tool.BeginGroup && firstTime == false )
					{
						// - separator
							currWidth += tipSepIndentH;
					} // end of else

					currWidth += tool.Size.Width + this.ToolsHSpacing;

							if (tool.Size.Height > currHeight)
								currHeight = tool.Size.Height;
					firstTime = false;
				} // end of if tool visible

			} // for i

			// A toolbar with no visible tools still gets a 22 by 22 content area.
			if (!anyVisibles)
			{
				currHeight = 22;
				currWidth = 22;
			}

			totalHeight += currHeight + this.ToolsVSpacing;

			if (currWidth > maxWidth)
				maxWidth = currWidth;

			// The caption height acts as an inner border on all four sides.
			maxWidth += 2 * iMarginX;
			totalHeight += 2 * iMarginX;

			// This band uses no caption or more-tools area, so both sizes are zeroed on every
			// pass.
			Rectangle caption = this.captionArea;
			caption.Size = Size.Empty;
			this.captionArea = caption;

			Rectangle moreTools = this.moreToolsArea;
			moreTools.Size = Size.Empty;
			this.moreToolsArea = moreTools;

			Rectangle grabHandle = this.grabHandleArea;
			grabHandle.Size = Size.Empty;

				if (this.Detachable)
				{
					// store the height of the draggable region so
					// we can use it when moving stuff around
					//
					grabHandle.Height = GetBorderWidth(Style);
					grabHandle.Width = maxWidth - 2 * iMarginX;
					totalHeight += grabHandle.Height + GetGripHeight(Style) + GetGripWidth(Style);
				}

			// With neither AutoSize nor wrapping, bandSize is left unchanged.
			if( AutoSize )
			{
				Size size = Size.Empty;
				size.Width = maxWidth + Margins.Left + Margins.Right;
				size.Height = totalHeight + Margins.Top + Margins.Bottom; 

				this.bandSize = size;
			}
			else if (this.ToolsOverflow == ToolOverflowTypes.WrapTools)
			{
				// The current width is kept and the rows are rewrapped to it; the height comes
				// from the wrap, and locations are flagged because rows may have moved.
				LengthHorizDisplay = this.Size.Width;

				WrapToolRows(false);

				Size size = this.Size;
				size.Height = m_wrappedHeight;
				this.bandSize = size;

				if(Detachable)
					grabHandle.Width = Size.Width - 2 * iMarginX;

				// Ensure new row recalc
				this.NeedsLocationSet = true;
			}

			this.grabHandleArea = grabHandle;
		}

		/// <summary>
		/// SetLocations implementation
		/// </summary>
		/// <param name="graphics">Graphics object in which the calculation is performed.</param>
		protected override void SetLocations(System.Drawing.Graphics graphics)
		{
			if (this.UiToolbarManager == null)
				return;

			if (this.BandArea.IsEmpty)
				return;

			this.needsLocationSet = false;

			Rectangle bandArea = this.BandArea;

            ToolbarStyles Style = this.toolbarManager.ToolbarStyle;

			int iShadowWidth = GetShadowWidth(Style);
			int iCaptionHeight = GetCaptionHeight(Style);
			int iTotalHeight = GetSeparatorMargin(Style);
			int tipSepSpacingH = GetOverflowSize(Style);
			int Count = this.tools.Count;

			Tool tool;
			bool firstTool = true;
			int Left = Margins.Left + iCaptionHeight;

			// -- update the location of the grab handle
			Rectangle grabHandle = this.grabHandleArea;
			// grabHandle.Height is 0 unless CalcSize sized a handle, so Top already includes the
			// handle when there is one.
			int Top = ToolsVSpacing + Margins.Top + iCaptionHeight + grabHandle.Height;

			if (Detachable)
			{
				grabHandle.X = bandArea.X + Left;
				grabHandle.Y = bandArea.Y + ToolsVSpacing + Margins.Top + iShadowWidth + GetGripWidth(Style);
				Top += GetGripHeight(Style) + GetGripWidth(Style);
			}
			else
				grabHandle.Location = Point.Empty;

			this.grabHandleArea = grabHandle;

			Rectangle moreTools = Rectangle.Empty;
			this.moreToolsArea = moreTools;

			int currMenu = 0;

			if (ToolsOverflow != ToolOverflowTypes.WrapTools)
			{
				// hide tools of low priority until the remaining ones fit
				int totalWidth = Margins.Left + ToolsHSpacing + Margins.Right;
				ToolCollection shownTools = new ToolCollection(this.UiToolbarManager, null);

				for (int i = 0; i < Count; i++)
				{
					tool = this.Tools[i];

					if (tool != null && tool.Visible)
					{
						tool.InternalVisibleTool = true;
						shownTools.Add(tool);
						totalWidth += tool.Size.Width + ToolsHSpacing;
					}
				}

				bool fits = false;

				// Each pass lowers the threshold. At 5, tools with no command or with priority 5
				// or more are hidden, starting from the right end; the next pass hides priority 4
				// or more, and so on down to 1. It stops once the total fits. Tools with a
				// priority below 1 stay shown even when the row is still too wide.
				for (int priority = 5; totalWidth > bandArea.Width && priority > 0 && !fits; priority--)
				{
					for (int j = shownTools.Count - 1; j >= 0; j--)
					{
						tool = shownTools[j];

						if (tool.Command == null || tool.Command.Priority >= priority)
						{
							// The flag is cleared on the tool found in the band's own collection.
							int index = this.Tools.IndexOf(tool);
							if (index != -1)
								this.Tools[index].InternalVisibleTool = false;

							totalWidth -= tool.Size.Width + ToolsHSpacing;
							shownTools.RemoveAt(j);

							if (totalWidth <= bandArea.Width)
							{
								fits = true;
								break;
							}
						}
					}
				}
			}
			else
			{
				for (int i = 0; i < Count; i++)
				{
					tool = this.Tools[i];

					if (tool != null && tool.Visible)
						tool.InternalVisibleTool = true;
				}
			}

			// Height of row 0 from the band; it is replaced on each row change.
			int currHeight = GetDockedRowHeight(0);
			firstTool = true;

			for(int i = 0; i < Count; i++)
			{
				tool = this.Tools[i];

				if (tool != null	&& tool.Visible && tool.InternalVisibleTool)
				{
					// A new row resets Left to the start margin and moves Top down by the previous
					// row's height plus spacing, plus the separator margin when the tool begins a
					// group.
					if (tool.DockedWrapRow != currMenu && firstTool == false)   // new row
					{
						Left = ToolsHSpacing + iCaptionHeight + Margins.Left;
						Top = Top + currHeight + ToolsVSpacing; 
						// - separator
						if ( tool.BeginGroup == true )
						{
							Top += iTotalHeight;
						}

						currMenu = tool.DockedWrapRow;
						currHeight = GetDockedRowHeight(currMenu);
					} // newrow
					else
					{
						// - separator
						if ( tool.BeginGroup == true && firstTool == false )
						{
							Left = Left + tipSepSpacingH;
						}
					}

					Point p = Point.Empty;

					p.X = bandArea.Left + Left;
					// Tools are centred vertically in their row. Example: a 16-pixel tool in a
					// 24-pixel row is placed 4 pixels down.
					p.Y = bandArea.Top + Top + (currHeight - tool.Size.Height) / 2;

					tool.InvokeSetLocation(p);

					Left = Left + tool.Size.Width + this.ToolsHSpacing;
					firstTool = false;
				}

			}
        }

		/// <summary>
		/// With bReset, or whenever wrapping is off, every tool goes back to row 0 and
		/// lengthVertFloat is cleared; bReset stops there. Otherwise tools fill rows greedily, and
		/// each tool that does not fit starts the next row.
		/// </summary>
		internal void WrapToolRows(bool bReset)
		{
			if (this.UiToolbarManager == null)
				return;

			if (bReset || this.ToolsOverflow != ToolOverflowTypes.WrapTools)
			{
				foreach (Tool tool in this.Tools)
					tool.DockedWrapRow = 0;

				this.lengthVertFloat = 0;
			}

			if (bReset)
				return;

			int firstRowExtra = 0;
			int lastRowExtra = 0;
			int emptyRowHeight = 0;

			ToolbarStyles Style = this.UiToolbarManager.ToolbarStyle;

			int iCaptionHeight = GetCaptionHeight(Style);
			int sepSpacingV = GetSeparatorMargin(Style);
			int sepSpacingH = GetOverflowSize(Style);

			// Keeps the display width at least the margins plus two spacings, so the fit limit
			// below stays at least ToolsHSpacing.
			if (LengthHorizDisplay < Margins.Left + Margins.Right + 2 * ToolsHSpacing + firstRowExtra)
				LengthHorizDisplay = Margins.Left + Margins.Right + 2 * ToolsHSpacing + firstRowExtra;

			// The first row is at least 19 pixels high; each later row starts at its first tool's
			// height and grows.
			int rowHeight = 19;
			int height = iCaptionHeight;
			int rowWidth = ToolsHSpacing;
			int row = 0;
			int extraMargin = 0;
			int horizMargins = Margins.Left + Margins.Right + extraMargin;
			bool firstInRow = true;

			for (int count = this.Tools.Count, i = 0; i < count; i++)
			{
				Tool tool = this.Tools[i];

				if (tool.Visible)
				{
					int rowExtra = 0;
					if (row == 0)
						rowExtra = firstRowExtra;

					int toolWidth = tool.Size.Width;
					int separator = 0;

					if (tool.BeginGroup && !firstInRow)
						separator = sepSpacingH;

					// Example: display width 100, margins 4 and 4, spacing 2 give a limit of 90.
					// Starting at 2, two 40-wide tools bring the row to 44 and then 86; a third
					// would need 128, so it starts row 1 with a width of 42.
					if (rowWidth + toolWidth + ToolsHSpacing + separator <= LengthHorizDisplay - (horizMargins + ToolsHSpacing + rowExtra))
					{
						rowWidth += toolWidth + ToolsHSpacing + separator;

						if (rowHeight < tool.Size.Height)
							rowHeight = tool.Size.Height;

						firstInRow = false;
					}
					else
					{
						// start a new row with this tool
						rowWidth = toolWidth + ToolsHSpacing;
						height += rowHeight + ToolsVSpacing;

						if (tool.BeginGroup)
							height += sepSpacingV;

						rowHeight = tool.Size.Height;
						row++;
					}

					tool.DockedWrapRow = row;

					// If the last tool is visible and its row still exceeds the limit, as when a
					// single tool is wider than the limit, one more empty row is counted.
					if (i == count - 1 && rowWidth > LengthHorizDisplay - (horizMargins + ToolsHSpacing + lastRowExtra + rowExtra))
					{
						rowWidth = lastRowExtra + ToolsHSpacing;
						height += rowHeight + ToolsVSpacing;
						rowHeight = emptyRowHeight;
						row++;
						firstInRow = true;
					}
				}
			}

			// Holds the last row index; CalcSize reads a value above zero as a sign that rows were
			// wrapped.
			this.lengthVertFloat = row;

			height += rowHeight + Margins.Top + Margins.Bottom + 2 * ToolsVSpacing;

			if (Detachable)
				height += GetBorderWidth(Style) + GetGripHeight(Style) + GetGripWidth(Style) + 2;

			m_wrappedHeight = height;
			this.IsDirty = true;
		}

		/// <summary>
		/// Draw implementation.
		/// </summary>
		/// <param name="g">Graphics with which to draw.</param>
		/// <param name="rcDrawLoc">Rectangle wherein to draw the tools.</param>
		/// <param name="horizontal">Indicates whether toolbar is horizontal.</param>
		protected override void DrawTools(System.Drawing.Graphics g, System.Drawing.Rectangle rcDrawLoc, bool horizontal)
		{
			Tool tool;
			int currMenu = 0;
			bool firstTool = true;
			int toolCounter = this.Tools.Count;

			for(int i = 0; i < toolCounter; i++)
			{
				tool = this.Tools[i];

				if( tool != null && tool.Visible && tool.InternalVisibleTool )
				{
					// A tool that begins a group draws its separator with false when it starts a
					// new row and with true inside a row; the first drawn tool draws none.
					if (tool.DockedWrapRow != currMenu && firstTool == false) // new row
					{
						currMenu = tool.DockedWrapRow;

						// draw separator line
						if (tool.BeginGroup)
							ToolRenderer.DrawTool(g, tool, this.toolbarManager, false);

					} // end of if new row
					else if (tool.BeginGroup && !firstTool)
					{
						ToolRenderer.DrawTool(g, tool, this.toolbarManager, true);
					} // end of else

					// Only tools left shown by the priority hiding in SetLocations are drawn
					// here.
					tool.InternalVisibleTool = true;
					// draw the tool
					tool.Draw(g, tool.Location);
					firstTool = false;
				} // end of if

			} // end of for i
		}
    }
}
