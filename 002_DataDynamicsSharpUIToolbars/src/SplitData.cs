/*
 * Holds one splitter between docked panes: its orientation, the ids of the panes on its first side
 * (above or left) and second side (below or right), its on-screen bar rectangle, and the drag
 * range derived from those panes. Because this is a struct, copies share the two pane-id lists but
 * not the bounds, id or range, so a changed copy has to be written back by whoever stores it.
 * UpdateBounds derives a 4-pixel bar from the live panes, ComputeRange derives how far the bar may
 * be dragged, and Resize moves the bar and resizes the panes on both sides. Resize also stores
 * each pane's new position and size as percentages of a total. UpdateBounds and Resize drop pane
 * ids that no longer resolve as they meet them.
 */
using System.Drawing;
using System.Collections;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// SplitData structure
	/// </summary>
	/// <remarks>
	/// Internal structure. Has information required for any PaneSplitter
	/// used to split the main Client area into dockable Panes.
	/// </remarks>
	internal struct SplitData
	{
		/// <summary>
		/// Builds the sentinel behind Empty: id and range are -1, the rectangle is empty and both
		/// lists are new. The parameter is not read.
		/// </summary>
		public SplitData(bool empty)
		{
			start = -1;
			isFixed = false;
			splitOrientation = ToolRowMode.SplitVertical;
			end = -1;
			firstPanes = new ArrayList();
			secondPanes = new ArrayList();
			bounds = System.Drawing.Rectangle.Empty;
            id = -1;

		}

		/// <summary>
		/// Passing -1 draws the next id from a counter shared by all splits. Passing an explicit
		/// id at or above the counter moves the counter past it so later automatic ids do not repeat it. Ids 0 to
		/// 3 are the four fixed client-edge splits and are never moved by Resize.
		/// </summary>
		public SplitData(int iID, ToolRowMode orientation, Rectangle rcArea)
		{
			if(iID == -1)
				iID = nextId++;
			else if(iID >= nextId)
				nextId = iID + 1;

			id = iID;
			splitOrientation = orientation;
			bounds = rcArea;
			// Whether a split is fixed is decided once, here, from the id; setting Id later does
			// not change it.
			isFixed = iID > 3 ? false : true;
			firstPanes = new ArrayList();
			secondPanes = new ArrayList();
			end = -1;
			start = -1;
		}

		public ToolRowMode Orientation
		{
			get
			{
				return splitOrientation;
			}
			set
			{
				splitOrientation = value;
			}
		}

		public Rectangle Bounds
		{
			get
			{
				return bounds;
			}
		}

		public int Height
		{
			get
			{
				return bounds.Height;
			}
			set
			{
				bounds.Height = value;
			}
		}

		public int Width
		{
			get
			{
				return bounds.Width;
			}
			set
			{
				bounds.Width = value;
			}
		}

		public int Top
		{
			get
			{
				return bounds.Y;
			}
			set
			{
				bounds.Y = value;
			}
		}

		public int Left
		{
			get
			{
				return bounds.X;
			}
			set
			{
				bounds.X = value;
			}
		}

		public int Id
		{
			get
			{
				return id;
			}
			set
			{
				id = value;
			}
		}

		public int Start
		{
			get
			{
				return start;
			}
			set
			{
				start = value;
			}
		}

		public int End
		{
			get
			{
				return end;
			}
			set
			{
				end = value;
			}
		}

		public ArrayList FirstPanes
		{
			get
			{
				return firstPanes;
			}
			set
			{
				firstPanes = value;
			}
		}

		public ArrayList SecondPanes
		{
			get
			{
				return secondPanes;
			}
			set
			{
				secondPanes = value;
			}
		}
		/// <summary>
		/// The field-by-field value comparison includes the two list references. Only a copy of
		/// Empty itself, which shares its lists, compares equal; a split built by the other
		/// constructor gets new lists.
		/// </summary>
		public bool IsEmpty()
		{
			return Equals(Empty);
		}
		
		/// <summary>
		/// Sets start to the largest first-side boundary plus that pane's minimum extent (at least
		/// 23), and end to the smallest second-side far boundary minus the same margin. Example for
		/// a horizontal split: a first pane with LeftBoundary 100 and minimum width 50 gives start
		/// 150, and a second pane with RightBoundary 600 and minimum width 10 gives end 577. Ids
		/// that do not resolve are skipped, not removed.
		/// </summary>
		public void ComputeRange(ClientPaneLayout pPanes)
		{
			// Find max 
			start = 23;
			// Margin used whenever a pane's minimum size is smaller than it; start never drops
			// below it.
			int iExtra = 23;
			int iCount = firstPanes.Count;
			for(int i = 0; i < iCount; ++i)
			{
				Pane sPane = pPanes.GetPaneById((int) firstPanes[i]);
				if(sPane != null)
				{
					if(splitOrientation == ToolRowMode.SplitHorizontal)
					{
						int iNewTop = sPane.LeftBoundary + (iExtra > sPane.MinCollapseSize.Width ? 
							iExtra : (sPane.MinCollapseSize.Width));
						if(iNewTop > start)
							start = iNewTop;
					}
					else
					{
						int iNewTop = sPane.TopBoundary + (iExtra > sPane.MinCollapseSize.Height ? 
							iExtra : (sPane.MinCollapseSize.Height));
						if(iNewTop > start)
							start = iNewTop;
					}
				}
			}

			// Find min
			end = -1;
			iCount = secondPanes.Count;
			for(int i = 0; i < iCount; ++i)
			{
				Pane sPane = pPanes.GetPaneById((int) secondPanes[i]);
				if(sPane != null)
				{
					if(splitOrientation == ToolRowMode.SplitHorizontal)
					{
						if(end == -1)
							end = sPane.RightBoundary - (iExtra > sPane.MinCollapseSize.Width ? 
								iExtra : sPane.MinCollapseSize.Width);
						else
						{
							int iNewBottom = sPane.RightBoundary - (iExtra > sPane.MinCollapseSize.Width ? 
								iExtra : sPane.MinCollapseSize.Width);
							if(iNewBottom < end)
								end = iNewBottom;
						}
					}
					else
					{
						if(end == -1)
							end = sPane.BottomBoundary - (iExtra > sPane.MinCollapseSize.Height ? 
								iExtra : sPane.MinCollapseSize.Height);
						else
						{
							int iNewBottom = sPane.BottomBoundary - (iExtra > sPane.MinCollapseSize.Height ? 
								iExtra : sPane.MinCollapseSize.Height);
							if(iNewBottom < end)
								end = iNewBottom;
						}
					}
				}
			}

			// When no second-side pane resolves, the limit falls back to the owner's dock width or
			// height minus the 23-pixel margin.
			if(end == -1)
			{
				if(splitOrientation == ToolRowMode.SplitHorizontal)
					end = pPanes.Owner.DockBounds.Width;
				else
					end = pPanes.Owner.DockBounds.Height;

				end -= iExtra;
			}
		}

		/// <summary>
		/// Removes the first occurrence of the id from each list and returns true if either list
		/// held it. A null list is treated as empty.
		/// </summary>
		public bool RemovePane(int iPaneIdentityId)
		{
			bool bFound = false;
			int iCount = 0;
			if(firstPanes != null)
				iCount = firstPanes.Count;

			for(int i = 0; i < iCount; ++i)
			{
				if(iPaneIdentityId == (int) firstPanes[i])
				{
					firstPanes.RemoveAt(i);
					bFound = true;
					break;
				}
			}

			if(secondPanes != null)
				iCount = secondPanes.Count;
			else
				iCount = 0;

			for(int i = 0; i < iCount; ++i)
			{
				if(iPaneIdentityId == (int) secondPanes[i])
				{
					secondPanes.RemoveAt(i);
					bFound = true;
					break;
				}
			}

			return bFound;
		}

		/// <summary>
		/// Rebuilds the bar from the panes on one side only: the first list, or the second when the
		/// first is empty. For a horizontal split, X is the right edge of the first resolved
		/// first-side pane, or the left edge of a second-side pane. Y is the smallest top and
		/// Height the sum of heights, and the bar is then narrowed to 4 pixels centred on X.
		/// Example: two left panes with tops 0 and 100, each 100 high, right edge 200, give (198,
		/// 0, 4, 200). The vertical case swaps the axes.
		/// </summary>
		public void UpdateBounds(ClientPaneLayout pPanes)
		{
			// -1 marks each field as not yet set. If no pane resolves, the fields stay -1 apart
			// from the final 2-pixel shift and 4-pixel thickness.
			bounds.X = bounds.Width = bounds.Y = bounds.Height = -1;

			switch(splitOrientation)
			{
				case ToolRowMode.SplitHorizontal:
				{
					bool bReverse = false;
					int iCount = firstPanes.Count;
					if(iCount == 0)
					{
						iCount = secondPanes.Count;
						bReverse = true;
					}

					for(int i = 0; i < iCount; ++i)
					{
						int id;
						if(bReverse)
							id = (int) secondPanes[i];
						else
							id = (int) firstPanes[i];

						Pane sPane = pPanes.GetPaneById(id);
						if(sPane == null)
						{
							if(bReverse)
								secondPanes.RemoveAt(i);
							else
								firstPanes.RemoveAt(i);

							// Stepping the index back after RemoveAt keeps the next id from being
							// skipped.
							iCount--;
							i--;
						}
						else
						{
							if(-1 == bounds.Left)
								bounds.X = bReverse ? sPane.Rect.Left : sPane.Rect.Right;

							if(-1 == bounds.Top)
								bounds.Y = sPane.Rect.Top;
							else if(bounds.Top > sPane.Rect.Top)
								bounds.Y = sPane.Rect.Top;

							if(-1 == bounds.Height)
								bounds.Height = sPane.Height;
							else
								bounds.Height += sPane.Height;
						}
					}

					bounds.X -= 2;
					bounds.Width = 4;
					break;
				}

				case ToolRowMode.SplitVertical:
				{
					int iCount = firstPanes.Count;
					bool bReverse = false;

					if(iCount == 0)
					{
						iCount = secondPanes.Count;
						bReverse = true;
					}
				
					for(int i = 0; i < iCount; ++i)
					{
						int id;
						if(bReverse)
							id = (int) secondPanes[i];
						else
							id = (int) firstPanes[i];

						Pane sPane = pPanes.GetPaneById(id);
						if(sPane == null)
						{
							if(bReverse)
								secondPanes.RemoveAt(i);
							else
								firstPanes.RemoveAt(i);

							iCount--;
							i--;
						}
						else
						{
							if(-1 == bounds.Top)
								bounds.Y = bReverse ? sPane.Rect.Top : sPane.Rect.Bottom;

							if(-1 == bounds.Left)
								bounds.X = sPane.Rect.Left;
							else if(bounds.Left > sPane.Rect.Left)
								bounds.X = sPane.Rect.Left;

							if(-1 == bounds.Width)
								bounds.Width = sPane.Width;
							else
								bounds.Width += sPane.Width;
						}
					}

					bounds.Y -= 2;
					bounds.Height = 4;
					break;
				}
			}
		}

		/// <summary>
		/// Moves the bar to iPosition and resizes the panes so the first side ends there and the
		/// second side starts there, keeping each second-side pane's far edge in place. Fixed edge
		/// splits return unchanged. Each percentage is the size times 100 over iTotalSize in float
		/// arithmetic, so an iTotalSize of 0 gives infinity or NaN rather than an exception.
		/// </summary>
		public void Resize(ClientPaneLayout pPanes, int iPosition, int iTotalSize)
		{	
			if(isFixed)
				return;

			switch(splitOrientation)
			{
				case ToolRowMode.SplitHorizontal:
				{
					int iCount = firstPanes.Count;
					for(int i = 0; i < iCount; ++i)
					{
						int id = (int) firstPanes[i];
						Pane sPane = pPanes.GetPaneById(id);
						if(sPane == null)
						{
							firstPanes.RemoveAt(i);
							iCount--;
							i--;
						}
						else
						{
							sPane.Width = iPosition - sPane.Rect.Left;
							float fPercent = sPane.Width;
							fPercent *= 100;
							fPercent /= iTotalSize;
							sPane.PercentWidth = fPercent;
						}
					}

					iCount = secondPanes.Count;
					for(int i = 0; i < iCount; ++i)
					{
						int id = (int) secondPanes[i];
						Pane sPane = pPanes.GetPaneById(id);
						if(sPane == null)
						{
							secondPanes.RemoveAt(i);
							iCount--;
							i--;
						}
						else
						{
							int iLeft = sPane.Rect.Left;
							// Layout is suspended on the pane and its parent while X and Width
							// change, then resumed; only this horizontal second-side path does so.
							if(sPane.Parent != null)
								sPane.Parent.SuspendLayout();
							
							sPane.SuspendLayout();
							// Both branches add iLeft - iPosition to the width and set X to
							// iPosition, so the right edge stays put. Example: a pane at left 200
							// with width 300 dragged to 250 becomes X 250, width 250, still ending
							// at 500.
							if(iLeft < iPosition)
							{
								sPane.X = iPosition;
								sPane.Width += iLeft - sPane.X;
							}
							else
							{
								sPane.Width += iLeft - iPosition;
								sPane.X = iPosition;
							}

							sPane.ResumeLayout(true);
							if(sPane.Parent != null)
								sPane.Parent.ResumeLayout(true);

							float fPercent = sPane.Rect.Left;
							fPercent *= 100;
							fPercent /= iTotalSize;
							sPane.PercentX = fPercent;

							fPercent = sPane.Width;
							fPercent *= 100;
							fPercent /= iTotalSize;
							sPane.PercentWidth = fPercent;
						}
					}

					// Re-centres the 4-pixel bar on the new position. This changes only this
					// copy's bounds.
					bounds.X = iPosition - 2;
					bounds.Width = 4;
					break;
				}

				case ToolRowMode.SplitVertical:
				{
					int iCount = firstPanes.Count;
					for(int i = 0; i < iCount; ++i)
					{
						int id = (int) firstPanes[i];
						Pane sPane = pPanes.GetPaneById(id);
						if(sPane == null)
						{
							firstPanes.RemoveAt(i);
							iCount--;
							i--;
						}
						else
						{
							sPane.Height = iPosition - sPane.Rect.Top;

							float fPercent = sPane.Height;
							fPercent *= 100;
							fPercent /= iTotalSize;

							sPane.PercentHeight = fPercent;
						}
					}

					iCount = secondPanes.Count;
					for(int i = 0; i < iCount; ++i)
					{
						int id = (int) secondPanes[i];
						Pane sPane = pPanes.GetPaneById(id);
						if(sPane == null)
						{
							secondPanes.RemoveAt(i);
							iCount--;
							i--;
						}
						else
						{
							int iTop = sPane.Rect.Top;
							// As in the horizontal case, both branches change the height by iTop -
							// iPosition and set Y to iPosition, so the bottom edge stays put.
							if(iPosition < iTop)
							{
								sPane.Y = iPosition;
								sPane.Height += iTop - sPane.Y;
							}
							else
							{
								sPane.Height += iTop - iPosition;
								sPane.Y = iPosition;
							}

							float fPercent = sPane.Rect.Top;
							fPercent *= 100;
							fPercent /= iTotalSize;

							sPane.PercentY = fPercent;
							fPercent = sPane.Height;
							fPercent *= 100;
							fPercent /= iTotalSize;

							sPane.PercentHeight = fPercent;

						}
					}

					bounds.Y = iPosition - 2;
					bounds.Height = 4;
					break;
				}
			}
		}

		/// <summary>
		/// Ids of the four client-edge splits, in the order AddPaneSplits creates them. AutoId asks
		/// the constructor for the next automatic id.
		/// </summary>
		internal const int AutoId = -1;
		internal const int TopId = 0;
		internal const int RightId = 1;
		internal const int BottomId = 2;
		internal const int LeftId = 3;
		/// <summary>
		/// Shared by every SplitData. Only the constructor changes it, by raising it, so ids are
		/// not reused after a layout is cleared.
		/// </summary>
		private static int nextId = 0;
		private int start;
		private int end;
		private ArrayList firstPanes;
		private ArrayList secondPanes;
		private int id;
		private Rectangle bounds;
		private bool isFixed;
		private ToolRowMode splitOrientation;
		
		/// <summary>
		/// Sentinel returned by lookups that find nothing; test for it with IsEmpty.
		/// </summary>
		public static readonly SplitData Empty = new SplitData(true);
	}
}
