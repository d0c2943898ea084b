/*
 * Lays out toolbar bands docked along one edge of a dock, where the bands are grouped into rows. A
 * BandRow keeps its bands in two orders. Its own list is the order along the row, and the code
 * uses each band's RowIndex as its position in that list. bndOriginal is a priority order: bands
 * that are added or moved to the front go first, and they are placed first. Sort lays out each
 * band, then PlaceBandsAfterSort sets each band's offset and length along the row in one of three
 * ways: stretching to fill the row, packing end to end when space runs out, or placing at
 * DockingOffset and pushing overlapping bands apart by their slack. BandRowCollection holds the
 * rows of one Dock and creates, inserts and drops rows as bands are added or detached.
 */
using System;
using System.Collections;
using System.Drawing;

namespace DataDynamics.SharpUI.Toolbars
{
	// Stores different toolbars on same row and allows sort based on the ordering index
	internal class BandRow : BandCollection
	{
		// data members
		private int		iMaxHeight = 0;				// maximum height of all bands on this row
		/// <summary>
		/// Cache written by TotalSize each time it is read.
		/// </summary>
		private int		iWidth = 0;					// width of the row
		private BandRowCollection	rowsOwner;	// owner collection
		/// <summary>
		/// Priority order of the same bands as the row list. Placement walks it from index 0, so
		/// earlier entries keep their wanted offsets and later ones are pushed around them.
		/// </summary>
		private BandCollection		bndOriginal;		// original collection of bands
		/// <summary>
		/// Written only by the Origin setter.
		/// </summary>
		private Point	ptBandRowTopLeft;

		/// <summary>
		/// Office2003 and OfficeXP styles put Spacing*2 pixels between neighbouring bands, and
		/// other styles put none.
		/// </summary>
		internal static int Spacing = 1;		// local padding if new bands are added.
		
		#region construction/destruction
		/// <summary>
		/// A row never starts empty: the first band goes into both lists. The manager is taken from
		/// that band because the layout code reads ToolbarStyle and FillDockingRow from it.
		/// </summary>
		internal BandRow(DockableBand bndNew, BandRowCollection rwsOwner)
		{
			UiToolbarManager = bndNew.UiToolbarManager;
			bndOriginal = new BandCollection();
			Add(bndNew);
			bndOriginal.Add(bndNew);
			rowsOwner = rwsOwner;
		}

		internal int AddBandToRow(DockableBand bndNew){
            // The row list takes the band through Add, but the priority list gets it at the front,
            // so the newest band is placed first at the next layout.
            int loc = Add(bndNew);
			bndOriginal.Insert(0, bndNew);
			return loc;
		}
		
		/// <summary>
		/// Both lists must stay in step, because the slack code looks up each row band's priority
		/// index with IndexOf.
		/// </summary>
		internal void RemoveBand(DockableBand bndDelete)
		{
			Remove(bndDelete);
			bndOriginal.Remove(bndDelete);
		}

		internal void RemoveBandAt(int iLoc)
		{
			// The band is read through this[iLoc] before RemoveAt, because RemoveAt shifts the
			// list.
			bndOriginal.Remove(this[iLoc]);
			RemoveAt(iLoc);
		}
		#endregion

		#region properties
		/// <summary>
		/// Height of the tallest visible band in HeightHorizDisplay. Hidden bands are skipped, so
		/// an empty or all-hidden row gives 0. TotalHeight sums this value over all rows.
		/// </summary>
		internal int RowHeight 
		{
			get
			{
				iMaxHeight = 0;
				if (Owner.DockHost.Horizontal)
				{
					int iBandCount = this.Count;
					for (int i = 0; i < iBandCount; i ++)
					{
						DockableBand bnd = (DockableBand)this[i];
						if (bnd.Visible == true)
						{
							if (bnd.HeightHorizDisplay > iMaxHeight)
								iMaxHeight = bnd.HeightHorizDisplay;
						}
					}
				}
				else
				{
					int iBandCount = this.Count;
					for (int i = 0; i < iBandCount; i ++)
					{
						DockableBand bnd = (DockableBand)this[i];

						if (bnd.Visible == true)
						{
							if (bnd.HeightHorizDisplay > iMaxHeight)
								iMaxHeight = bnd.HeightHorizDisplay;
						}
					}
					
				}
				return iMaxHeight;
			}
		}

		// the minimum width of height if the dock area is Top and Bottom
		// or the minum height of width if the dock area is Left or Right 
		internal int MinWidth
		{
			get
			{
				// Counts every band, hidden ones too, at MinWidthBand plus 2 each. For example,
				// minimums of 40 and 60 give 104. CompressSortRowName compares this sum with
				// AvailableLength.
				int iLength = 0;
				foreach(Band bnd in this)
					iLength += ((DockableBand)bnd).MinWidthBand + 2;
				return iLength;
			}
		}

		// the spreaded width of height if the dock area is Top and Bottom
		// or the spreaded height of width if the dock area is Left or Right 
		internal int TotalSize
		{
			// Sums the visible bands along the row axis: Size.Width on a horizontal dock,
			// Size.Height otherwise. For example, visible widths of 100 and 150 plus one hidden
			// band give 250. PlaceBandsAfterSort subtracts this from AvailableLength to get the
			// free space.
			get
			{
				iWidth = 0;
				if (Owner.DockHost.Horizontal)
				{
					int iBandCount = this.Count;
					for (int i = 0; i < iBandCount; i ++)
					{
						Band bnd = this[i];
						if (bnd.Visible == true)
							iWidth += bnd.Size.Width;
					}
				}
				else
				{
					int iBandCount = this.Count;
					for (int i = 0; i < iBandCount; i ++)
					{
						Band bnd = this[i];
						if (bnd.Visible == true)
							iWidth += bnd.Size.Height;
					}
				}
				return iWidth;
			}
		}

		// Length if the dock area is Top and Bottom is horizontal
		// Length if the dock area is Left or Right is vertical 
		internal int AvailableLength 
		{
			get
			{
				// Every offset and slack in this class is measured against this value.
				return Owner.DockHost.LengthHoriz;
			}
		}

		internal Point Origin
		{
			get
			{
				return ptBandRowTopLeft;
			}
			// Keeps each band's place along the row and replaces only the cross-axis coordinate: Y
			// on a horizontal dock, X otherwise. NeedsLocationSet is raised and the band is laid
			// out again with one Graphics from the dock, which is disposed after the loop.
			set
			{
				ptBandRowTopLeft = value;
				bool bIsHoriz = Owner.DockHost.Horizontal;
				int iBandCount = this.Count;

				Graphics graphics = Owner.DockHost.CreateGraphics();
				for (int i = 0; i < iBandCount; i++)
				{
					DockableBand bnd = (DockableBand)this[i];
					Rectangle rect=Rectangle.Empty;

					if (bIsHoriz)
					{
						rect.X = bnd.BandArea.X;
						rect.Y = ptBandRowTopLeft.Y;
						rect.Width = bnd.BandArea.Width;
						rect.Height = bnd.BandArea.Height;
					}
					else
					{
						rect.X = ptBandRowTopLeft.X;
						rect.Y = bnd.BandArea.Y;
						rect.Width = bnd.BandArea.Width;
						rect.Height = bnd.BandArea.Height;
					}

					bnd.BandArea = rect;
					bnd.NeedsLocationSet = true;
					bnd.UpdateLayout(graphics);
				}
				graphics.Dispose();
			}
		}

		internal BandRowCollection Owner
		{
			get
			{
				return rowsOwner;
			}
			set
			{
				// BandRow reads DockHost through this owner for orientation, length, handle and
				// drag state, so the owner and its dock must be set before any layout.
				rowsOwner = value;
			}			
		}
		#endregion

		/// <summary>
		/// Lays the row out again: each band's own layout, then their places in the row.
		/// </summary>
		internal void Invalidate()
		{
			SortBands();
		}

		/// <summary>
		/// Only the priority order changes, and the new order takes effect at the next placement. A
		/// null band is ignored.
		/// </summary>
		internal void MoveToFront(DockableBand bndFocus)
		{
			if (bndFocus != null)
			{
				bndOriginal.Remove(bndFocus);
				bndOriginal.Insert(0, bndFocus);
			}
		}

		internal void DescribeBands()
		{
			int iBandCount = bndOriginal.Count;
			for (int i=0; i < iBandCount; i++)
			{
				DockableBand bnd = (DockableBand)bndOriginal[i];
				string strDescription = i + " Band " + bnd.Text +  " Area: " + bnd.BandArea.ToString()
					+ " :DockingRow " + bnd.DockingRow 
					+ " :DockingOffset " + bnd.DockingOffset;
			}
		}

		/// <summary>
		/// After the base sort, the steps must run in this order. Each band is laid out and its
		/// area cached first, because placement reads the fresh actual lengths and heights. After
		/// placement, UpdateAfterMove runs on every band. All three passes share one Graphics taken
		/// from the dock's window handle.
		/// </summary>
		protected override void Sort()
		{
			base.Sort ();	//the list should now be sorted
			// sum up all the widths of the bands from the left.

			int count = Count;

			Graphics graphics = Graphics.FromHwnd(Owner.DockHost.Handle);
			
			for (int i = 0; i < count; i++)
			{
				((DockableBand)this[i]).UpdateLayout(graphics);
				((DockableBand)this[i]).CacheBandArea();
			}
						
			PlaceBandsAfterSort();
			
			for (int i = 0; i < count; i++)
			{
				((DockableBand)this[i]).UpdateAfterMove(graphics);
			}

			graphics.Dispose();
		}

		/// <summary>
		/// Reports whether any two bands' spans [offset, offset+length] meet. The bounds are
		/// inclusive, so a band at 0 with length 50 and one starting at 50 count as overlapping.
		/// </summary>
		private bool IsOverlapped()
		{
			int iBandCount = this.Count;
			for (int i = 0; i < iBandCount-1; i++)
			{
				for (int j = i+1; j < iBandCount; j ++)
				{
					DockableBand bndLeft = (DockableBand)this[i];
					DockableBand bndRight = (DockableBand)this[j];

					if ((bndRight.RowOffsetDisplay >= bndLeft.RowOffsetDisplay &&
						bndRight.RowOffsetDisplay <= (bndLeft.RowOffsetDisplay + bndLeft.LengthHorizDisplay)) ||
						( bndLeft.RowOffsetDisplay > bndRight.RowOffsetDisplay &&
						bndLeft.RowOffsetDisplay <= (bndRight.RowOffsetDisplay + bndRight.LengthHorizDisplay)))
						return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Gives the distance that separates two bands, padding included; 0 means they are apart.
		/// If the right band starts inside the left band's span, for example left at 0 with length
		/// 100, padding 2 and right at 90, the result is 100+2-90 = 12. If the left band starts
		/// after the right one, for example left at 50 with length 30, right at 40 and padding 0,
		/// the result is 30+(50-40) = 40, which moves the right band to 80, the left band's end.
		/// </summary>
		private int GetOverlap(DockableBand bndLeft, DockableBand bndRight)
		{
			int iPadding;
			switch (this.UiToolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.Office2003:
                case ToolbarStyles.OfficeXP:
					iPadding = BandRow.Spacing*2;
					break;
				default:
					iPadding = 0;
					break;
			}

			int iOverlap = 0;
			if ((bndLeft.RowOffsetDisplay <= bndRight.RowOffsetDisplay) &&
				(bndRight.RowOffsetDisplay <= (bndLeft.RowOffsetDisplay + bndLeft.LengthHorizDisplay)))
				iOverlap = bndLeft.RowOffsetDisplay + bndLeft.LengthHorizDisplay +iPadding- bndRight.RowOffsetDisplay;

			if (bndLeft.RowOffsetDisplay > bndRight.RowOffsetDisplay)
				iOverlap = bndLeft.LengthHorizDisplay + iPadding + (bndLeft.RowOffsetDisplay -bndRight.RowOffsetDisplay);
			
			return iOverlap;
		}
		
		/// <summary>
		/// InsertBand and FindRowIndex use this to keep other bands off rows that hold a stretching
		/// band.
		/// </summary>
		internal bool HasStretchBand()
		{
			foreach (Band bnd in this)
			{
				if (((DockableBand)bnd).Stretch)
					return true;
			}
			return false;
		}

		#region bands sorting
		/// <summary>
		/// Fills the slack for priority indexes 0..iPaintIndex. Row is the free space to the band's
		/// left and Column the free space to its right. Each starts as the distance to the row
		/// start or row end and is cut to the gap to any already-placed band on that side; bands
		/// with a higher priority index are ignored. For example, with length 500, a band at 100
		/// with length 50, a placed band to its left at 0 with length 80 and padding 2, Row =
		/// min(100, 18) = 18 and Column = 350.
		/// </summary>
		private void UpdateCurrentSlack(int iPaintIndex, ref ToolbarPosition[] arrSlack)
		{
			int iBandCount = this.Count;
			int iPadding;
			switch (this.UiToolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.Office2003:
                case ToolbarStyles.OfficeXP:
					iPadding = BandRow.Spacing*2;
					break;
				default:
					iPadding = 0;
					break;
			}

			for (int i = 0; i <= iPaintIndex; i++)
			{
				DockableBand bndThis = (DockableBand)bndOriginal[i];
				int iRowIndexOfThisBand = bndThis.RowIndex;
				arrSlack[i].Row = bndThis.RowOffsetDisplay;
				arrSlack[i].Column = AvailableLength - (bndThis.RowOffsetDisplay + bndThis.LengthHorizDisplay);

				for (int n = 0; n < iBandCount; n++)
				{
					if (n != bndThis.RowIndex)
					{
						DockableBand bndNext = (DockableBand)this[n];

						int iNextIndex = bndOriginal.IndexOf(bndNext);

						if (iNextIndex <= iPaintIndex)
						{
							if (n < iRowIndexOfThisBand)
							{
								int iSlack = bndThis.RowOffsetDisplay - (bndNext.RowOffsetDisplay + bndNext.LengthHorizDisplay + iPadding);
								if (arrSlack[i].Row > iSlack)
									arrSlack[i].Row = iSlack;
							}
							else
							{
								int iSlack = bndNext.RowOffsetDisplay - (bndThis.RowOffsetDisplay + bndThis.LengthHorizDisplay + iPadding);
								if (arrSlack[i].Column > iSlack)
									arrSlack[i].Column = iSlack;
							}
						}
					}
				}

				// A negative gap means the bands already overlap, and it counts as no slack at
				// all.
				if (arrSlack[i].Row < 0)
					arrSlack[i].Row = 0;
				if (arrSlack[i].Column < 0)
					arrSlack[i].Column = 0;
			}
		}


		/// <summary>
		/// Clears iOverlap pixels between two bands given by priority index, where bndLeft comes
		/// before bndRight in the row. bBandLeftFirst true moves the right band rightward first,
		/// and false moves the left band leftward first. When one side's slack is used up, the rest
		/// goes to the other side or is pushed on to the next placed band, recursively.
		/// iPaintArrayThreshold limits which bands count as placed. iExtremeIndex starts at -1.
		/// </summary>
		private void PushOverlap(ref ToolbarPosition[] strSlackLR, int iOverlap, int iLeftPaintIndex, int iRightPaintIndex, int iPaintArrayThreshold, bool bBandLeftFirst, int iExtremeIndex)
		{
			DockableBand bndLeft = (DockableBand)bndOriginal[iLeftPaintIndex];
			DockableBand bndRight = (DockableBand)bndOriginal[iRightPaintIndex];

			// iExtremeIndex becomes the priority index of the band moved first, unless a lower
			// index is already held there. The direction of later pushes in the chain is chosen by
			// comparing against it.
			if (iExtremeIndex == -1)
			{
				if (bBandLeftFirst == true)
					iExtremeIndex = iLeftPaintIndex;
				else
					iExtremeIndex = iRightPaintIndex;
			}
			else
			{
				if (bBandLeftFirst == true)
				{
					if (iExtremeIndex > iLeftPaintIndex)
						iExtremeIndex = iLeftPaintIndex;
				}
				else
				{
					if (iExtremeIndex > iRightPaintIndex)
						iExtremeIndex = iRightPaintIndex;
				}
			}
			
			if (bBandLeftFirst == true)
			{
				// If the right slack covers the overlap, the right band moves by all of it. For
				// example, an overlap of 12 with a right slack of 350 moves the band 12 to the
				// right.
				if (iOverlap < strSlackLR[iRightPaintIndex].Column)
				{
					bndRight.RowOffsetDisplay += iOverlap;
					return;
				}
				else
				{
					int iNewLeftSlack = strSlackLR[iRightPaintIndex].Column;

					// If the right band is not last in the row, it moves by the whole overlap
					// anyway. The loop then walks right to the first band that is already placed,
					// skipping unplaced ones, and pushes that band by its new overlap.
					if (bndRight.RowIndex < this.Count - 1)
					{
						bndRight.RowOffsetDisplay += iOverlap;
						bool bPushDone = false;
						int x = bndRight.RowIndex;
						while (bPushDone == false)
						{
							x++;

							if (x >= this.Count)
								break;

							
							DockableBand bndNext = (DockableBand)this[x];

							int i = bndOriginal.IndexOf(bndNext);

							if (i <= iPaintArrayThreshold)
							{
								iOverlap = GetOverlap(bndRight, bndNext);
								UpdateCurrentSlack(iPaintArrayThreshold, ref strSlackLR);

								// code optimization
								bool bLeftFirst = i > iExtremeIndex;
								if (bLeftFirst)
								{
									int iBoundaryRight = 0;
                                    for (int n = this.Count, j = x; j < n; ++j)
									{
										Band bndNext2 = this[j];
										int nextIndex = bndOriginal.IndexOf(bndNext2);
										iBoundaryRight += strSlackLR[nextIndex].Column;
									}
									if (iBoundaryRight <= 0)
										bLeftFirst = false;
								}
								else
								{
									// The push turns right instead when the bands left of x-1 have
									// no left slack at all.
									int iBoundaryLeft = 0;
                                    for (int n = 0; n < x-1; ++n)
									{
										Band bndNext2 = this[n];
										int nextIndex = bndOriginal.IndexOf(bndNext2);
										iBoundaryLeft += strSlackLR[nextIndex].Row;
									}
									if (iBoundaryLeft <= 0)
										bLeftFirst = true;
								}
								// :code optimization

								PushOverlap(ref strSlackLR, iOverlap, iRightPaintIndex, i, iPaintArrayThreshold, bLeftFirst, iExtremeIndex);
								bPushDone = true;
							}
						}

						// If no placed band lies to the right, control falls through to the
						// left-side step below.
						if (bPushDone == true)
							return;
					}
					else
					{
						// Last band in the row: it uses up all its right slack, and the remainder
						// is left for the left band.
						bndRight.RowOffsetDisplay += strSlackLR[iRightPaintIndex].Column;
						iOverlap -= iNewLeftSlack;
					}


					// The remainder moves the left band if its left slack allows. Otherwise the
					// left band gives all its slack, the slack is recomputed, and the rest is
					// pushed with the direction flipped to leftward.
					if (iOverlap < strSlackLR[iLeftPaintIndex].Row)
					{
						bndLeft.RowOffsetDisplay -= iOverlap;
						return;
					}
					else
					{
						bndLeft.RowOffsetDisplay -= strSlackLR[iLeftPaintIndex].Row;
						iOverlap -= strSlackLR[iLeftPaintIndex].Row;

						UpdateCurrentSlack(iPaintArrayThreshold, ref strSlackLR);
						PushOverlap(ref strSlackLR, iOverlap, iLeftPaintIndex, iRightPaintIndex, iPaintArrayThreshold, false, iExtremeIndex);
					}
				}
			}
			else
			{
				// Mirror of the branch above: the left band moves leftward first and stops here if
				// its slack is enough.
				if (iOverlap < strSlackLR[iLeftPaintIndex].Row)
				{
					bndLeft.RowOffsetDisplay -= iOverlap;
					return;
				}
				else
				{
					int iNewRightSlack = strSlackLR[iLeftPaintIndex].Row;

					// If the left band is not first in the row, it moves by the whole overlap. The
					// loop then walks left to the first already-placed band and pushes against it.
					if (bndLeft.RowIndex > 0)
					{
						bndLeft.RowOffsetDisplay -= iOverlap;
						iOverlap -= iNewRightSlack;

						bool bPushDone = false;
						int x = bndLeft.RowIndex;
						while (bPushDone == false)
						{
							x--;

							if (x < 0)
								break;

							
							DockableBand bndNext = (DockableBand)this[x];

							int i = bndOriginal.IndexOf(bndNext);

							if (i <= iPaintArrayThreshold)
							{
								iOverlap = GetOverlap(bndNext, bndLeft);
								UpdateCurrentSlack(iPaintArrayThreshold, ref strSlackLR);

								// code optimization
								bool bLeftFirst = i < iExtremeIndex;
								if (bLeftFirst)
								{
									int iBoundaryRight = 0;
                                    for (int n = this.Count, j = x+2; j < n; ++j)
									{
										Band bndNext2 = this[j];
										int nextIndex = bndOriginal.IndexOf(bndNext2);
										iBoundaryRight += strSlackLR[nextIndex].Column;
									}
									if (iBoundaryRight <= 0)
										bLeftFirst = false;
								}
								else
								{
									int iBoundaryLeft = 0;
                                    for (int n = 0; n <= x; ++n)
									{
										Band bndNext2 = this[n];
										int nextIndex = bndOriginal.IndexOf(bndNext2);
										iBoundaryLeft += strSlackLR[nextIndex].Row;
									}
									if (iBoundaryLeft <= 0)
										bLeftFirst = true;
								}
								// :code optimization

								PushOverlap(ref strSlackLR, iOverlap, i, iLeftPaintIndex, iPaintArrayThreshold, bLeftFirst, iExtremeIndex);
								bPushDone = true;
							}
						}

						if (bPushDone == true)
							return;
					}
					else
					{
						// First band in the row: it gives all its left slack, and the remainder
						// goes to the right band.
						bndLeft.RowOffsetDisplay -= strSlackLR[iLeftPaintIndex].Row;
						iOverlap -= iNewRightSlack;
					}

					// The right band takes what is left if its slack allows. Otherwise it gives
					// all its slack, the slack is recomputed, and the rest is pushed rightward
					// first.
					if (iOverlap  < strSlackLR[iRightPaintIndex].Column)
					{
						bndRight.RowOffsetDisplay += iOverlap;
						return;
					}
					else
					{
						bndRight.RowOffsetDisplay += strSlackLR[iRightPaintIndex].Column;
						iOverlap -= strSlackLR[iRightPaintIndex].Column;
						UpdateCurrentSlack(iPaintArrayThreshold, ref strSlackLR);
						PushOverlap(ref strSlackLR, iOverlap, iLeftPaintIndex, iRightPaintIndex, iPaintArrayThreshold, true, iExtremeIndex);
					}

				}
			}
		}

		// Deals with the bands in the rows with the length overlap where the toollength goes off the dock edge
		// Trying to fit more bands in the row is favour currently.
		// As compensate the rightmost toolbar widths shrinks to try fit within DockArea
		private void CompressSortRowName(int iCompressAmount)
		{
			// If even the minimum widths (MinWidth) exceed the row, every band drops to
			// MinWidthBand. Otherwise bands are shrunk from the end of the priority list toward
			// its front until the amount is used up. For example, with 30 to remove, a last band
			// of length 120 and minimum 100 gives 20, and the next band of length 80 and minimum
			// 50 gives the remaining 10.
			bool bBandWidthCombinedWTooLarge = this.MinWidth > AvailableLength;

			if (bBandWidthCombinedWTooLarge == true)
			{
				foreach (Band bndShrink in bndOriginal)
					bndShrink.LengthHorizDisplay = ((DockableBand)bndShrink).MinWidthBand;
			}
			else
			{
				int iBandCount = bndOriginal.Count;
				for (int i=iBandCount-1; i >= 0 && iCompressAmount > 0; i--)
				{
					DockableBand bndCompress = (DockableBand)bndOriginal[i];
					int iLengthHoriz = bndCompress.LengthHorizDisplay;
					int iMinWidthBand = bndCompress.MinWidthBand;

					if (iLengthHoriz > iMinWidthBand)
					{
						if (iLengthHoriz - iMinWidthBand > iCompressAmount)
						{
							bndCompress.LengthHorizDisplay -= iCompressAmount;		
						}
						else
						{
							bndCompress.LengthHorizDisplay = iMinWidthBand;
						}

						iCompressAmount -= iLengthHoriz - bndCompress.LengthHorizDisplay;
					}
				}
			}
		}


		private void PlaceBandsAfterSort()
		{
			// Stretch mode is used when the manager asks to fill docking rows or the first band in
			// row order stretches.
			if (this.UiToolbarManager.FillDockingRow || (this.Count > 0 && ((DockableBand)this[0]).Stretch))
			{
				stretchBandsOnSameRow();
			}
			else
			{
				int iPadding;
				switch (this.UiToolbarManager.ToolbarStyle)
				{
					case ToolbarStyles.Office2003:
                    case ToolbarStyles.OfficeXP:
						iPadding = BandRow.Spacing*2;
						break;
					default:
						iPadding = 0;
						break;
				}

				int iDisplayAmount;
				// Free space after the visible bands and the gaps between them. For example, 500 -
				// 480 - 2*2 with three bands leaves 16, so free placement is used. A value of 0 or
				// less packs the bands instead.
				iDisplayAmount = AvailableLength - TotalSize - ((Count-1)*iPadding);

				// no spacing when filling up space
				if (iDisplayAmount <= 0)
				{
					// The bands are packed end to end from 0 in row order at their actual sizes.
					// When the row is exactly full, wrap-tools bands are laid out with
					// LayoutToolsWrap(true).
					int iRowBandCount = Count;
					for (int i = 0; i < iRowBandCount; i++)
					{
						DockableBand bnd = (DockableBand)this[i];
						if (bnd != null)
						{
							bnd.HeightHorizDisplay = bnd.HeightHorizActual;
							bnd.LengthHorizDisplay = bnd.LengthHorizActual;
							
							if (i > 0)
							{
								DockableBand bndPrev = (DockableBand)this[i-1];
								bnd.RowOffsetDisplay = bndPrev.RowOffsetDisplay + bndPrev.LengthHorizDisplay + iPadding;
							}
							else
							{
								bnd.RowOffsetDisplay = 0;
							}

							// When the space left is 0, we just need to wrap the bands
							if (iDisplayAmount == 0 && bnd.ToolsOverflow == ToolOverflowTypes.WrapTools)
								bnd.LayoutToolsWrap(true);
						}
					}

					// inserted band caused there to be no space and some bands to be ripped out, they must be compressed
					// otherwise, will be stuck off the dock area
					if (iDisplayAmount < 0)
					{
						// The shortage is made positive: -25 becomes 25 pixels to take off the
						// band lengths.
						iDisplayAmount *= -1;
						CompressSortRowName(iDisplayAmount);
						// The lengths changed, so the offsets are packed again from 0.
						for (int i = 0; i < iRowBandCount; i++)
						{
							DockableBand bnd = (DockableBand)this[i];
							if (bnd != null)
							{
								if (i > 0)
								{
									DockableBand bndPrev = (DockableBand)this[i-1];
									bnd.RowOffsetDisplay = bndPrev.RowOffsetDisplay + bndPrev.LengthHorizDisplay + iPadding;
								}
								else
								{
									bnd.RowOffsetDisplay = 0;
								}
							
								if (bnd.ToolsOverflow == ToolOverflowTypes.WrapTools)
									bnd.LayoutToolsWrap(false);
							}
						}						
					}
					return;
				}

				// when not filling up space
				ToolbarPosition[] arrSlack = new ToolbarPosition[bndOriginal.Count];

				DockableBand lastOriginalBand = (DockableBand)this[0];

				// GrabbedBand comes from the dock's BandDockManager. If it is in this dock and
				// this row but not first, and both it and the first band have a DockingOffset of
				// 0, the two swap offsets and the base sort runs again, so the grabbed band takes
				// the row start.
				DockableBand lastFloatingBand = Owner.DockHost.BandDockManager.GrabbedBand;
				
				if (lastFloatingBand != null)
				{
					if (lastFloatingBand.DockingArea == Owner.DockHost.DockedAt)
					{
						if (lastFloatingBand.RowsIndex == Owner.IndexOfRow(this))
						{
							if (lastFloatingBand.RowIndex != 0)
							{
								if (lastOriginalBand.DockingOffset == 0 && lastFloatingBand.DockingOffset == 0)	// if user is not just trying to drag the band to the beginning, but lengthen it
								{
									lastOriginalBand.RowOffsetDisplay = lastFloatingBand.LengthHorizActual + iPadding;
									lastFloatingBand.RowOffsetDisplay = 0;
									base.Sort();
								}
							}
						}
						else
						{
							lastFloatingBand = null;
						}
					}
					else
					{
						lastFloatingBand = null;
					}
				}
				lastOriginalBand = null;


				int iBandCount = bndOriginal.Count;
				// Bands are placed in priority order. Each gets its actual size and its
				// DockingOffset, pulled back so it ends inside the row. For example, with length
				// 500, an offset of 460 and a band length of 80, the offset becomes 420.
				for (int i = 0; i < iBandCount; i++)
				{
					DockableBand bndThis = (DockableBand)bndOriginal[i];

					bndThis.LengthHorizDisplay = bndThis.LengthHorizActual;

					// all floating (non stretched) window has the wrap option turned on, this causes floating window's creation to hide its stretched non stretched bands
					// when last stretched tool is removed. As this band is not stretched, lngHorizDisplay returns the length of the old floating window so the toolbardisplay hides this.
					// so if we wrap bands here, the band will be relayed out automatically during the screen refresh so it will then show.
					// stretching is turned off so that if the next toolbar is too wide along the row, it will be wrapped.
					if (bndThis.Wrapped == true)
						bndThis.LayoutToolsWrap(true);

					bndThis.HeightHorizDisplay = bndThis.HeightHorizActual;

					if ((bndThis.DockingOffset + bndThis.LengthHorizDisplay) > AvailableLength)
					{
						bndThis.RowOffsetDisplay = AvailableLength - bndThis.LengthHorizDisplay;
					}
					else
					{
						bndThis.RowOffsetDisplay = bndThis.DockingOffset;
					}

					// set the slack for the band just placed
					arrSlack[i].Index = bndThis.RowIndex;
					// The new band's slack must be known before it is checked against the earlier
					// bands.
					UpdateCurrentSlack(i, ref arrSlack);

					for (int j = 0; j < i; j ++)
					{
						DockableBand bndComparison = (DockableBand)bndOriginal[j];

						int iOverlap;
						if (bndComparison.RowIndex > bndThis.RowIndex)
							iOverlap = GetOverlap(bndThis, bndComparison);
						else
							iOverlap = GetOverlap(bndComparison, bndThis);

						if (iOverlap > 0)
						{
							// Because j < i, bLeftFirst is false here. So the newly placed band is
							// moved first (leftward when it is on the left, rightward when it is
							// on the right), and earlier bands move only when its slack runs out.
							bool bLeftFirst = i < j;
							if (bndComparison.RowIndex > bndThis.RowIndex)
								PushOverlap(ref arrSlack, iOverlap, i, j, i,  bLeftFirst, -1);
							else
								PushOverlap(ref arrSlack, iOverlap, j, i, i, !bLeftFirst, -1);

							// recalculate the slack after a push
							UpdateCurrentSlack(i, ref arrSlack);
						}
					}
				}

			}
		}

		/// <summary>
		/// Stretch layout. If the minimum widths plus padding fit the row, each band's
		/// DockingOffset is clamped so that the bands before and after it can still have their
		/// minimum widths. Then each band is stretched up to 1 pixel before the next band, and the
		/// last one to the row end. If they don't fit, the bands are packed at their minimum
		/// widths.
		/// </summary>
		private void stretchBandsOnSameRow()
		{
			int iPadding;
			switch (this.UiToolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.Office2003:
                case ToolbarStyles.OfficeXP:
					iPadding = BandRow.Spacing*2;
					break;
				default:
					iPadding = 0;
					break;
			}

			int iMinWidths = 0;
			int iBandCount = Count;
			for (int i = 0; i < iBandCount; i++)
				iMinWidths += ((DockableBand)this[i]).MinWidthBand + iPadding;

			bool bToolbarDoesntFit = (iMinWidths > AvailableLength);

			if (bToolbarDoesntFit == false)
			{
				for (int i = 0; i < iBandCount; i++)
				{
					DockableBand bndIndex = (DockableBand)this[i];

					int iBoundaryMin,iBoundaryMax;
					// calculate the boundaries
					if (i==0)			// leftmost
					{
						iBoundaryMin=0;
						iBoundaryMax=0;
					}
					else if (i==iBandCount-1) // rightmost
					{
						// This intermediate maximum is only used to get the minimum: the sum of
						// the earlier bands' minimums plus padding. The maximum is then replaced
						// so the last band keeps its own minimum width.
						iBoundaryMax=AvailableLength-(iMinWidths -(bndIndex.MinWidthBand+iPadding));
						
						iBoundaryMin=AvailableLength-iBoundaryMax;
						iBoundaryMax=AvailableLength-bndIndex.MinWidthBand;
					}
					else				// in the middle somewhere
					{
						int iLeftBoundary=0;
						int iRightBoundary=0;
						for(int j=0; j<iBandCount; j++)
						{
							if (j<i)
								iLeftBoundary+= ((DockableBand)this[j]).MinWidthBand+iPadding;	
							else
								iRightBoundary+=((DockableBand)this[j]).MinWidthBand+iPadding;
						}
						iBoundaryMin=iLeftBoundary;
						iBoundaryMax=AvailableLength-iRightBoundary;

					}
					// :end calculate the boundaries



					if (bndIndex.DockingOffset < iBoundaryMin)
					{
						bndIndex.RowOffsetDisplay = iBoundaryMin;
					}
					else if (bndIndex.DockingOffset > iBoundaryMax)
					{
						bndIndex.RowOffsetDisplay = iBoundaryMax;
					}
					else
					{
						bndIndex.RowOffsetDisplay = bndIndex.DockingOffset;
					}
				}

				for (int i=0; i < iBandCount; i++)
				{
					DockableBand bndLeft = (DockableBand)this[i];

					if (i==iBandCount-1)	//rightmost
					{
						bndLeft.LengthHorizDisplay = AvailableLength - bndLeft.RowOffsetDisplay;
					}
					else
					{
						DockableBand bndRight = (DockableBand)this[i + 1];
						// A band squeezed below its minimum keeps its minimum, and the next band
						// is moved right to start 1 pixel after it. That next band then gets its
						// own length from the following band.
						bndLeft.LengthHorizDisplay = bndRight.RowOffsetDisplay - bndLeft.RowOffsetDisplay - 1;

						if (bndLeft.LengthHorizDisplay < bndLeft.MinWidthBand)
						{
							bndLeft.LengthHorizDisplay = bndLeft.MinWidthBand;
							bndRight.RowOffsetDisplay = bndLeft.RowOffsetDisplay + bndLeft.LengthHorizDisplay + 1;
						}
					}
					bndLeft.LayoutToolsWrap(false);
				}
			}
			else
			{
				for (int i = 0; i < iBandCount; i++)
				{
					DockableBand bnd = (DockableBand)this[i];

					if (i == 0)
					{
						bnd.RowOffsetDisplay = 0;
					}
					else
					{
						bnd.RowOffsetDisplay = ((DockableBand)this[i - 1]).RowOffsetDisplay + (this[i - 1]).LengthHorizDisplay + iPadding;
					}

					bnd.LengthHorizDisplay = bnd.MinWidthBand;

					if (bnd.ToolsOverflow == ToolOverflowTypes.WrapTools)
						bnd.LayoutToolsWrap(false);							
				}
			}
		}
		#endregion
	}

	// User is allowed to have multiple BandRow on Dock. This class represents it.
	// Implement in a form of collection.
	internal class BandRowCollection : System.Collections.CollectionBase
	{
		/// <summary>
		/// BandRow reads this dock through Owner.DockHost, so it must be set before any row is laid
		/// out.
		/// </summary>
		private Dock dckOwner;
		
		internal BandRowCollection()
		{
		}
		
		// Returns the position of the given BandRow in this collection
		internal int IndexOfRow(BandRow value)
		{
			// Returns -1 for a row not in this collection.
			return List.IndexOf(value);
		}

		// Indexer : int
		// used to return BandRow given the index.
		internal BandRow this[int index]
		{
			get
			{
				return (BandRow) List[index];
			}
		}

		/// <summary>
		/// True only when the first row holds exactly one band and that band is a Statusbar. The
		/// insert methods then move location 0 to 1 so the status bar keeps row 0.
		/// </summary>
		internal bool FirstRowIsStatusbar
		{
			get
			{
				if (this.Count > 0)
				{
					BandRow rw = this[0];

					if (rw.Count == 1 && rw[0] is Statusbar)
						return true;
				}
				return false;
			}
		}

		// Adding a new Band.
		// Dock will call this function after making sure it is a Dockable Band
		// BandManager don't want to touch any graphics
		// at all, so the default behavior of the function
		// is to add a new row.
		internal void AddNewRow(DockableBand bndNew)
		{
			// Always appends a new row. The dock repositions its rows before the band's
			// RowLocation is set.
			BandRow rwNew = new BandRow(bndNew, this);
			List.Add(rwNew);

			// this is to say that the content of the BandRow has changed.
			if (dckOwner != null)
				dckOwner.PositionRows();

			bndNew.RowLocation = rwNew;
		}

		/// <summary>
		/// A location at or past the end appends a new row. A negative location becomes 0. If the
		/// target row or the new band stretches, a new row is inserted at that index, ahead of the
		/// existing row. Otherwise the band joins the row and goes to the front of its priority
		/// order.
		/// </summary>
		internal void InsertBand(DockableBand bndNew, int iLocation)
		{
			if(bndNew == null)
				return;


			if (iLocation == 0 && this.FirstRowIsStatusbar)
				iLocation = 1;

			if (this.Count <= iLocation)
			{
				BandRow rw = new BandRow(bndNew, this);

				if (rw==null)
					return;
				List.Add(rw);
				bndNew.RowLocation = rw;
				return;
			}

			if (iLocation < 0)
				iLocation = 0;

			BandRow rwInsert = this[iLocation];
			if (rwInsert == null)
				return;

			if (rwInsert.Count > 0)
			{
				if (rwInsert.HasStretchBand() || bndNew.Stretch)
				{
					// insert new one on a new row
					BandRow rwNew = new BandRow(bndNew, this);
					List.Insert(iLocation, rwNew);
					bndNew.RowLocation = rwNew;
					return;
                }
			}
			
			rwInsert.AddBandToRow(bndNew);
			bndNew.RowLocation = rwInsert;
		}


		/// <summary>
		/// Same steps as InsertBand, but bNewRow inserts a new row at iLocation regardless of
		/// stretching. An IndexOutOfRangeException inside is swallowed, and the band then gets no
		/// row.
		/// </summary>
		internal void InsertBandInRow(DockableBand bndNew, int iLocation, bool bNewRow)
		{
			if(bndNew == null)
				return;


			if (iLocation == 0 && this.FirstRowIsStatusbar)
				iLocation = 1;

			if (this.Count <= iLocation)
			{
				BandRow rw = new BandRow(bndNew, this);

				if (rw==null)
					return;
				List.Add(rw);
				bndNew.RowLocation = rw;
				return;
			}

            try
            {
			    if (bNewRow)
			    {
				    BandRow rw = new BandRow(bndNew, this);

				    if (rw==null)
					    return;
                    List.Insert(iLocation, rw);
			    
				    bndNew.RowLocation = rw;
				    return;
				}

                BandRow rwInsert = this[iLocation];
                if (rwInsert == null)
                    return;

                if (rwInsert.Count > 0)
                {
                    if (rwInsert.HasStretchBand() || bndNew.Stretch)
                    {
                        // insert new one on a new row
                        BandRow rwNew = new BandRow(bndNew, this);
                        List.Insert(iLocation, rwNew);
                        bndNew.RowLocation = rwNew;
                        return;
                    }
                }
			
                rwInsert.AddBandToRow(bndNew);
                bndNew.RowLocation = rwInsert;
            }
            catch (System.IndexOutOfRangeException){}
		}

		/// <summary>
		/// Removes the band from its row and clears its RowLocation. A row left empty is removed
		/// from the collection, so the rows after it move up by one index.
		/// </summary>
		internal void DetachBand(DockableBand bndDelete)
		{
			if (bndDelete != null && bndDelete.RowLocation != null)
				bndDelete.RowLocation.RemoveBand(bndDelete);

			BandRow rwAssociated = bndDelete.RowLocation;
			bndDelete.RowLocation = null;

			if (rwAssociated == null)
				return;

			if (rwAssociated.Count == 0)
			{
				List.Remove(rwAssociated);
			}
		}

		// to check whether all other rows are caussing the band to squash.
		// if so, create a new row
		internal int FindRowIndex(int iCurrentRow, bool bGreaterThan, ref bool bNewRow)
		{
			// Returns the first row without a stretch band, searching up from iCurrentRow or down
			// from iCurrentRow-1, or -1 if there is none. bNewRow is true if a stretch row was
			// skipped. For example, with current row 1 searching upward, a stretch row 1 and a
			// plain row 2, it returns 2 with bNewRow true.
			bNewRow = false;

			int iTotalNoOfRow = Count;

			int iRow = -1;
			if(bGreaterThan)
			{
				for (int i = iCurrentRow; i < iTotalNoOfRow; i++)
				{
					if (!this[i].HasStretchBand())
					{
						iRow = i;
						break;
					}
					else
					{
						bNewRow = true;
					}
				}
			}
			else
			{
				for (int i = iCurrentRow - 1; i >= 0; i--)
				{
					if (!this[i].HasStretchBand())
					{
						iRow = i;
						break;
					}
					else
					{
						bNewRow = true;
					}
				}
			}
			return iRow;
		}


		internal int TotalHeight
		{
			get
			{
				// Rows are stacked without gaps, so the total is the plain sum of their RowHeight
				// values.
				int iTotalNoOfRow = 0;
				int iBandRowCount = Count;

				for (int i = 0; i < iBandRowCount; i++)
					iTotalNoOfRow += this[i].RowHeight;

				return iTotalNoOfRow;
			}
		}

		internal Dock DockHost
		{
			get
			{
				return dckOwner;
			}
			set
			{
				dckOwner = value;
			}
		}

		/// <summary>
		/// The dock these rows belong to, under the name the dockable bands use.
		/// </summary>
		internal Dock DesignatedTargetDock
		{
			get { return dckOwner; }
		}

		internal int IndexOf(BandRow row)
		{
			// Same result as IndexOfRow, including -1 for a row not in this collection.
			return IndexOfRow(row);
		}

		internal void PaintBands(Graphics graphics)
		{			
			int iBandRowCount = Count;
			for (int i = 0; i < iBandRowCount; i++)
			{
				BandRow rw = this[i];

				int iBandCount = rw.Count;
				for (int k = 0; k < iBandCount; k++)
				{
					DockableBand bnd = rw[k] as DockableBand;
					if (bnd != null)
						bnd.UpdateLayout(graphics);
					break;
				}
			}
		}
	}
}
