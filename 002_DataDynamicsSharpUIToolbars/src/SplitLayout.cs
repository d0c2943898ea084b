/*
 * Keeps the list of splitters that divide the client area into docked panes, and keeps them in
 * step with the panes. AddPaneSplits seeds four zero-thickness edge splits around the client pane.
 * SplitPane adds a splitter when one pane is docked against another and rewires the neighbouring
 * splits, and the lookups find splits by id, by pane or by point. Because SplitData is a struct
 * stored boxed in an ArrayList, a change to a split's bounds on a retrieved copy must be written
 * back with Replace. Additions to its pane lists take effect directly, since the lists are shared.
 * Panes must be set before any method that resolves pane ids.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace DataDynamics.SharpUI.Toolbars
{

	internal class SplitLayout
	{
		public SplitLayout()
		{
			splits = new ArrayList();
		}

		public ClientPaneLayout Panes
		{
			get
			{
				return panes;
			}
			set
			{
				panes = value;
			}
		}

		/// <summary>
		/// Linear search by id. Returns Empty when the id is absent, so callers check IsEmpty.
		/// </summary>
		public SplitData FindById(int iID)
		{
			int iCount = splits.Count;
			for(int i = 0; i < iCount; ++i)
			{
				if(iID == ((SplitData) splits[i]).Id)
					return(SplitData) splits[i];
			}

			return SplitData.Empty;
		}

		/// <summary>
		/// Searches from the newest split down to index 4, skipping the first four entries, which
		/// are the edge splits when AddPaneSplits ran first. A split listing the pane on either
		/// side is returned at once if the pane is at least as long as the split along the bar
		/// (width for a vertical split, height for a horizontal one). Otherwise the newest shorter
		/// match is kept as a fallback. Returns Empty if no split lists the pane.
		/// </summary>
		public SplitData FindForPane(Pane pane)
		{
			SplitData sSplit;
			SplitData sSplitFound = SplitData.Empty;

			int iCount = splits.Count;
			for(int i = iCount - 1; i > 3; i--)
			{
				sSplit = (SplitData) splits[i];
				if(sSplit.FirstPanes.Contains(pane.IdentityId))
				{
					if(sSplit.Orientation == ToolRowMode.SplitVertical)
					{
						if(pane.Width < sSplit.Width)
						{
							if(sSplitFound.IsEmpty())
								sSplitFound = sSplit;
						}
						else
							return sSplit;

					}
					else if(pane.Height < sSplit.Height)
					{
						if(sSplitFound.IsEmpty())
							sSplitFound = sSplit;
					}
					else
						return sSplit;
				}

				if(sSplit.SecondPanes.Contains(pane.IdentityId))
				{
					if(sSplit.Orientation == ToolRowMode.SplitVertical)
					{
						if(pane.Width < sSplit.Width)
						{
							if(sSplitFound.IsEmpty())
								sSplitFound = sSplit;
						}
						else
							return sSplit;

					}
					else if(pane.Height < sSplit.Height)
					{
						if(sSplitFound.IsEmpty())
							sSplitFound = sSplit;
					}
					else
						return sSplit;
				}
			}

			return sSplitFound;
		}

		/// <summary>
		/// Returns the first split in list order whose bar contains the point, or Empty.
		/// </summary>
		public SplitData SplitAt(Point pt)
		{
			if(splits == null)
				return SplitData.Empty;

			int iCount = splits.Count;
			for(int i = 0; i < iCount; ++i)
			{
				SplitData sSplit = (SplitData) splits[i];
				if(sSplit.Bounds.Contains(pt))
					return sSplit;
			}

			return SplitData.Empty;
		}

		/// <summary>
		/// Writes a modified copy back over the entry with the same id, and does nothing if no
		/// entry has that id.
		/// </summary>
		public void Replace(SplitData spNew)
		{
			int iCount = splits.Count;
			for(int i = 0; i < iCount; ++i)
			{
				SplitData spOld = (SplitData) splits[i];
				if(spOld.Id == spNew.Id)
				{
					splits[i] = spNew;
					break;
				}
			}
		}

		/// <summary>
		/// Each split is recomputed on a copy and stored back; UpdateBounds may also drop stale
		/// pane ids from the shared lists.
		/// </summary>
		public void RecalculateBounds()
		{
			int iCount = splits.Count;
			for(int i = 0; i < iCount; ++i)
			{
				SplitData sp = (SplitData) splits[i];
				sp.UpdateBounds(panes);
				Replace(sp);
			}
		}

		/// <summary>
		/// For each split that is not vertical, recomputes only Top and Height, from the first-side
		/// panes or from the second-side panes when the first list is empty. Top becomes the
		/// smallest pane top and Height the sum of pane heights. X and Width are left alone, and
		/// unresolved ids are skipped, not removed.
		/// </summary>
		public void UpdateHeights()
		{
			int iCount = splits.Count;
			for(int x = 0; x < iCount; ++x)
			{
				SplitData sp = (SplitData) splits[x];
				ToolRowMode orientation = sp.Orientation;
				if(ToolRowMode.SplitVertical != orientation)
				{
					sp.Top = sp.Height = -1;
					bool bTemp = false;
					int iiCount = 0;
					if(sp.FirstPanes != null)
						iiCount = sp.FirstPanes.Count;

					if(iiCount == 0 && sp.SecondPanes != null)
					{
						iiCount = sp.SecondPanes.Count;
						bTemp = true;
					}

					for(int i = 0; i < iiCount; ++i)
					{
						Pane pp;
						if(bTemp)
							pp = panes.GetPaneById((int) sp.SecondPanes[i]);
						else
							pp = panes.GetPaneById((int) sp.FirstPanes[i]);

						if(pp != null)
						{
							if(-1 == sp.Bounds.Top)
								sp.Top = pp.Rect.Top;
							else
							{
								if(pp.Rect.Top < sp.Bounds.Top)
									sp.Top = pp.Rect.Top;
							}

							if(-1 == sp.Bounds.Height)
								sp.Height = pp.Height;
							else
								sp.Height += pp.Height;
						}
					}

					Replace(sp);
				}
			}
		}

		/// <summary>
		/// Counterpart of UpdateHeights for splits that are not horizontal, recomputing only Left
		/// and Width. It expects both lists to be non-null.
		/// </summary>
		public void UpdateWidths()
		{
			int iCount = splits.Count;
			for(int x = 0; x < iCount; ++x)
			{
				SplitData sp = (SplitData) splits[x];
				if(ToolRowMode.SplitHorizontal != sp.Orientation)
				{
					sp.Left = sp.Width = -1;
					bool bTemp = false;

					int iiCount = sp.FirstPanes.Count;
					if(iiCount == 0)
					{
						iiCount = sp.SecondPanes.Count;
						bTemp = true;
					}

					for(int i = 0; i < iiCount; ++i)
					{
						Pane pp;
						if(bTemp)
							pp = panes.GetPaneById((int) sp.SecondPanes[i]);
						else
							pp = panes.GetPaneById((int) sp.FirstPanes[i]);

						if(pp != null)
						{
							if(-1 == sp.Bounds.Left)
								sp.Left = pp.Rect.Left;
							else
							{
								if(pp.Rect.Left < sp.Bounds.Left)
									sp.Left = pp.Rect.Left;
							}

							if(-1 == sp.Bounds.Width)
								sp.Width = pp.Width;
							else
								sp.Width += pp.Width;
						}
					}

					Replace(sp);
				}
			}
		}

		/// <summary>
		/// Creates the four edge splits with ids 0 to 3, each a zero-thickness line along one side
		/// of rctArea. The client pane is on the second side of the top and left splits and the
		/// first side of the right and bottom ones, matching first = above or left. FindForPane
		/// skips indices 0 to 3, so these must be the first four entries.
		/// </summary>
		public void AddPaneSplits(Pane pClient, Rectangle rctArea)
		{
			Rectangle rctPaneRect = Rectangle.Empty;

			rctPaneRect.X = rctArea.X;
			rctPaneRect.Y = rctArea.Y;
			rctPaneRect.Width = rctArea.Width;
			rctPaneRect.Height = 0;

			SplitData spClientTop = new SplitData(0, ToolRowMode.SplitVertical, rctPaneRect);
			spClientTop.SecondPanes.Add(pClient.IdentityId);
			pClient.TopSplitId = 0;
			splits.Add(spClientTop);
            
			rctPaneRect.X = rctArea.Right;
			rctPaneRect.Y = rctArea.Y;
			rctPaneRect.Width = 0;
			rctPaneRect.Height = rctArea.Height;

			SplitData spClientRight = new SplitData(1, ToolRowMode.SplitHorizontal, rctPaneRect);
			spClientRight.FirstPanes.Add(pClient.IdentityId);
			pClient.RightSplitId = 1;
			splits.Add(spClientRight);

			rctPaneRect.X = rctArea.X;
			rctPaneRect.Y = rctArea.Bottom;
			rctPaneRect.Width = rctArea.Width;
			rctPaneRect.Height = 0;

			SplitData spClientBottom = new SplitData(2, ToolRowMode.SplitVertical, rctPaneRect);
			spClientBottom.FirstPanes.Add(pClient.IdentityId);
			pClient.BottomSplitId = 2;
			splits.Add(spClientBottom);

			rctPaneRect.X = rctArea.X;
			rctPaneRect.Y = rctArea.Y;
			rctPaneRect.Width = 0;
			rctPaneRect.Height = rctArea.Height;

			SplitData spClientLeft = new SplitData(3, ToolRowMode.SplitHorizontal, rctPaneRect);
			spClientLeft.SecondPanes.Add(pClient.IdentityId);
			pClient.LeftSplitId = 3;
			splits.Add(spClientLeft);
		}

		/// <summary>
		/// Removes the four edge splits by id, if present. ArrayList.Remove matches by field-wise
		/// equality, which the copy from FindById satisfies because it shares the stored entry's
		/// lists.
		/// </summary>
		public void RemoveEmptySplits()
		{
			SplitData sp;
			sp = FindById(0);
			if(!sp.IsEmpty())
				splits.Remove(sp);

			sp = FindById(2);
			if(!sp.IsEmpty())
				splits.Remove(sp);

			sp = FindById(3);
			if(!sp.IsEmpty())
				splits.Remove(sp);

			sp = FindById(1);
			if(!sp.IsEmpty())
				splits.Remove(sp);
		}

		/// <summary>
		/// Computes the bounds from the panes before storing, so Panes must be set and the split's
		/// lists filled first.
		/// </summary>
		public void AddSplit(SplitData splitNew)
		{
			splitNew.UpdateBounds(panes);
			splits.Add(splitNew);
		}

		/// <summary>
		/// Docks pPane on side eSplit of pSplitPane by inserting a new split with an automatic id
		/// between them. Top and Bottom produce a vertical-mode split, Left and Right a horizontal
		/// one. The panes' rectangles are not changed; the new bar is placed on pSplitPane's
		/// current edge.
		/// </summary>
		public bool SplitPane(Pane pPane, Pane pSplitPane, DockSlot eSplit)
		{
			ToolRowMode orientation;

			if(DockSlot.Top == eSplit || DockSlot.Bottom == eSplit)
				orientation = ToolRowMode.SplitVertical;
			else
				orientation = ToolRowMode.SplitHorizontal;

			SplitData spNew = new SplitData(-1, orientation, Rectangle.Empty);
			if(spNew.IsEmpty())
				return false;

			switch(eSplit)
			{
				case DockSlot.Top:
				{
					// pPane goes above, so it is on the first side and pSplitPane on the second.
					spNew.FirstPanes.Add(pPane.IdentityId);
					spNew.SecondPanes.Add(pSplitPane.IdentityId);

					// pPane takes over pSplitPane's old top edge, and that split swaps pSplitPane
					// for pPane on its second side. The list edits reach the stored split because
					// the lists are shared, so no Replace is needed.
					if(-1 != pSplitPane.TopSplitId)
					{
						pPane.TopSplitId = pSplitPane.TopSplitId;
						SplitData spTemp = FindById(pSplitPane.TopSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.RemovePane(pSplitPane.IdentityId);
							spTemp.SecondPanes.Add(pPane.IdentityId);
						}
					}

					pSplitPane.TopSplitId = spNew.Id;
					pPane.BottomSplitId = spNew.Id;

					// pPane spans the same columns, so it also joins pSplitPane's left and right
					// splits, on the same sides.
					if(-1 != pSplitPane.LeftSplitId)
					{
						SplitData spTemp = FindById(pSplitPane.LeftSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.SecondPanes.Add(pPane.IdentityId);
							pPane.LeftSplitId = pSplitPane.LeftSplitId;
						}
					}

					if(-1 != pSplitPane.RightSplitId)
					{
						SplitData spTemp = FindById(pSplitPane.RightSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.FirstPanes.Add(pPane.IdentityId);
							pPane.RightSplitId = pSplitPane.RightSplitId;
						}
					}

					// The bar spans pSplitPane's width and sits 4 pixels thick, centred on its top
					// edge; a top at 100 gives Top 98 and Height 4.
					spNew.Left = pSplitPane.Rect.Left;
					spNew.Width = pSplitPane.Width;
					spNew.Top = pSplitPane.Rect.Top - 2;
					spNew.Height = 4;
					break;
				}

				case DockSlot.Bottom:
				{
					// Mirror of Top: pPane goes below, so it is on the second side and inherits
					// pSplitPane's bottom split.
					spNew.FirstPanes.Add(pSplitPane.IdentityId);
					spNew.SecondPanes.Add(pPane.IdentityId);

					if(-1 != pSplitPane.BottomSplitId)
					{
						pPane.BottomSplitId = pSplitPane.BottomSplitId;
						SplitData spTemp = FindById(pSplitPane.BottomSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.RemovePane(pSplitPane.IdentityId);
							spTemp.FirstPanes.Add(pPane.IdentityId);
						}
					}

					pSplitPane.BottomSplitId = spNew.Id;
					pPane.TopSplitId = spNew.Id;

					if(-1 != pSplitPane.LeftSplitId)
					{
						SplitData spTemp = FindById(pSplitPane.LeftSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.SecondPanes.Add(pPane.IdentityId);
							pPane.LeftSplitId = pSplitPane.LeftSplitId;
						}
					}

					if(-1 != pSplitPane.RightSplitId)
					{
						SplitData spTemp = FindById(pSplitPane.RightSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.FirstPanes.Add(pPane.IdentityId);
							pPane.RightSplitId = pSplitPane.RightSplitId;
						}
					}

					spNew.Left = pSplitPane.Rect.Left;
					spNew.Width = pSplitPane.Width;
					spNew.Top = pSplitPane.Rect.Bottom - 2;
					spNew.Height = 4;
					break;
				}

				case DockSlot.Left:
				{
					// Left and Right repeat the pattern across columns, with pPane also joining
					// pSplitPane's top and bottom splits.
					spNew.FirstPanes.Add(pPane.IdentityId);
					spNew.SecondPanes.Add(pSplitPane.IdentityId);

					if(-1 != pSplitPane.LeftSplitId)
					{
						pPane.LeftSplitId = pSplitPane.LeftSplitId;
						SplitData spTemp = FindById(pSplitPane.LeftSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.RemovePane(pSplitPane.IdentityId);
							spTemp.SecondPanes.Add(pPane.IdentityId);
						}
					}

					pSplitPane.LeftSplitId = spNew.Id;
					pPane.RightSplitId = spNew.Id;

					if(-1 != pSplitPane.TopSplitId)
					{
						SplitData spTemp = FindById(pSplitPane.TopSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.SecondPanes.Add(pPane.IdentityId);
							pPane.TopSplitId = pSplitPane.TopSplitId;
						}
					}

					if(-1 != pSplitPane.BottomSplitId)
					{
						SplitData spTemp = FindById(pSplitPane.BottomSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.FirstPanes.Add(pPane.IdentityId);
							pPane.BottomSplitId = pSplitPane.BottomSplitId;
						}
					}

					spNew.Left = pSplitPane.Rect.Left - 2;
					spNew.Width = 4;
					spNew.Top = pSplitPane.Rect.Top;
					spNew.Height = pSplitPane.Height;
					break;
				}

				case DockSlot.Right:
				{
					spNew.FirstPanes.Add(pSplitPane.IdentityId);
					spNew.SecondPanes.Add(pPane.IdentityId);

					if(-1 != pSplitPane.RightSplitId)
					{
						pPane.RightSplitId = pSplitPane.RightSplitId;
						SplitData spTemp = FindById(pSplitPane.RightSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.RemovePane(pSplitPane.IdentityId);
							spTemp.FirstPanes.Add(pPane.IdentityId);
						}
					}

					pSplitPane.RightSplitId = spNew.Id;
					pPane.LeftSplitId = spNew.Id;

					if(-1 != pSplitPane.TopSplitId)
					{
						SplitData spTemp = FindById(pSplitPane.TopSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.SecondPanes.Add(pPane.IdentityId);
							pPane.TopSplitId = pSplitPane.TopSplitId;
						}
					}

					if(-1 != pSplitPane.BottomSplitId)
					{
						SplitData spTemp = FindById(pSplitPane.BottomSplitId);
						if(!spTemp.IsEmpty())
						{
							spTemp.FirstPanes.Add(pPane.IdentityId);
							pPane.BottomSplitId = pSplitPane.BottomSplitId;
						}
					}

					// Left plus Width is pSplitPane's right edge, and the bar is centred on it.
					spNew.Left = pSplitPane.Rect.Left + pSplitPane.Width - 2;
					spNew.Width = 4;
					spNew.Top = pSplitPane.Rect.Top;
					spNew.Height = pSplitPane.Height;
					break;
				}
			}

			// Added last, after the neighbouring splits are rewired, so FindForPane checks it
			// first.
			splits.Add(spNew);

			return true;
		}

		/// <summary>
		/// Returns the ids, not the splits, of every bar that intersects rcPane.
		/// </summary>
		public ArrayList FindIntersecting(Rectangle rcPane)
		{
			ArrayList ewArray = new ArrayList();
			foreach(SplitData sp in splits)
			{
				if(rcPane.IntersectsWith(sp.Bounds))
					ewArray.Add(sp.Id);
			}

			return ewArray;
		}

		public int Count()
		{
			return splits.Count;
		}

		public SplitData GetAt(int iIndex)
		{
			return(SplitData) splits[iIndex];
		}

		/// <summary>
		/// Empties the list but does not reset the shared id counter in SplitData, so later
		/// automatic ids continue from where they were.
		/// </summary>
		public void Clear()
		{
			splits.Clear();
		}

		/// <summary>
		/// Removes the first entry that is equal field by field.
		/// </summary>
		public void RemoveSplit(SplitData sSplit)
		{
			splits.Remove(sSplit);
		}

		/// <summary>
		/// Fills the rectangle with a black-on-aqua cross hatch; the rectangle is only read.
		/// </summary>
		public static void DrawSplit(Graphics g, ref Rectangle rcSplit)
		{
			g.FillRectangle(new HatchBrush(HatchStyle.Cross, Color.Black, Color.Aqua), rcSplit);
		}

		/// <summary>
		/// Boxed SplitData values; retrieving one yields a copy.
		/// </summary>
		private ArrayList splits;
		private ClientPaneLayout panes = null;
	}
}
