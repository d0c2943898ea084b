/*
 * Computes and maintains the geometry of the docked panes held in the toolbar manager's pane list,
 * working alongside a SplitLayout tree of splitter records that list, by identity, the panes on
 * each side of a split. CreateClientPane has to run first: it adds the identity-0 client pane and
 * builds splitLayout, which the docking, closing, resizing and hit-test code all read. DockPane
 * and SplitPaneRect carve a new pane out of a named parent, ClosePane and RemovePaneFromSplits
 * hand a removed pane's space to its neighbours, and OnClientSizeChanged rescales the client pane
 * and the edge-pinned panes when the host area changes. Positions are kept both in pixels and as
 * percentages of the dock bounds. The Adjust and Distribute methods recurse through neighbouring
 * splits and use either a used-id list or each pane's DimensionAlreadyAdjusted flag, so a pane is
 * changed only once per pass.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Lays out the client pane and the docked panes of a dock manager.
	/// </summary>
	internal class ClientPaneLayout
	{
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Dock manager that supplies DockBounds, the toolbar manager and its pane list. It is set
		/// once by the constructor and most members dereference it, so with a null owner they throw
		/// NullReferenceException.
		/// </summary>
		private PaneDockManager owner;
		/// <summary>
		/// Tree of split records, assigned in this class only by CreateClientPane. The code that
		/// finds, splits, removes or resizes splits reads it, so CreateClientPane has to run before
		/// those calls.
		/// </summary>
		internal SplitLayout splitLayout;

		/// <summary>
		/// Chains to the owner constructor with null, which leaves owner unset.
		/// </summary>
		internal ClientPaneLayout() : this(null)
		{
		}

		internal ClientPaneLayout(PaneDockManager pmOwner)
		{
			InitializeComponent();
			this.owner = pmOwner;
		}

		internal void CreateClientPane()
		{
			// Builds the client pane with identity 0, named ClientPane, pinned and with no pin
			// area. ClosePane refuses identity 0, and the resize passes start at index 1, so this
			// pane is skipped by both as long as it stays first in the list.
			Pane tmpPane = new Pane(owner, null, -1);
			if (tmpPane != null)
			{
				tmpPane.Name = "ClientPane";
				tmpPane.Text = "ClientPane";
				tmpPane.BackColor = SystemColors.AppWorkspace;
				tmpPane.IdentityId = 0;
				tmpPane.AccessibleRole = AccessibleRole.Default;
				tmpPane.AccessibleName = "";
				tmpPane.PinAreaInternal = PinAreaTypes.None;
				tmpPane.Pinned = true;
				// SavedSplitData is read, changed and written back as a whole, the same pattern
				// used wherever a saved size is updated. Here it takes the full dock bounds as the
				// pane's initial size.
				PaneSplits tmpData = tmpPane.SavedSplitData;
				tmpData.Height = owner.DockBounds.Height;
				tmpData.Width = owner.DockBounds.Width;
				tmpPane.SavedSplitData = tmpData;
				this.owner.ToolbarManager.Panes.AddPaneInternal(tmpPane);
				// At run time, when the toolbar manager acts as an MDI container, the client pane
				// is placed straight into the manager's parent control and fills it. In design
				// mode, or when the manager is not an MDI container, the pane gets no parent.
				if (!owner.ToolbarManager.DesignTimeMode && owner.ToolbarManager.EzMdiContainer)
				{
					tmpPane.Parent = owner.ToolbarManager.Parent;
					tmpPane.Dock = DockStyle.Fill;
					// For an MDI container form the MDI pane setup runs once now and then again on
					// every MdiChildActivate, so later child activations are handled as well.
					if (tmpPane.Parent is Form)
					{
						Form tmpForm = tmpPane.Parent as Form;
						if (tmpForm.IsMdiContainer)
						{
							owner.SetupMdiPane(this, EventArgs.Empty);
							tmpForm.MdiChildActivate +=
								new EventHandler(owner.SetupMdiPane);
						}
					}
				}
				else
				{
					tmpPane.Parent = null;
				}
			}
			// The split tree starts from the client pane spanning the whole dock bounds.
			// splitLayout.Panes points back at this object so the tree can reach the pane list.
			splitLayout = new SplitLayout();
			splitLayout.Panes = this;
			splitLayout.AddPaneSplits(tmpPane, owner.DockBounds);
			// Registers this layout as the container of the shared pane collection whenever that
			// collection exists.
			if (this.owner.ToolbarManager.Panes != null)
			{
				this.owner.ToolbarManager.Panes.Container = this;
			}
		}

		/// <summary>
		/// Returns the first TabbedPane in pane-list order, or null when the list holds none.
		/// </summary>
		internal TabbedPane GetDocumentPane()
		{
			int iCount = Panes.PaneCount;
			for (int i = 0; i < iCount; i++)
			{
				if (Panes[i] is TabbedPane)
				{
					return Panes[i] as TabbedPane;
				}
			}
			return null;
		}

		/// <summary>
		/// Records the current dock bounds width and height as the saved split size of the pane at
		/// index 0, which is the client pane when CreateClientPane added it first.
		/// </summary>
		internal void SaveClientPaneSize(Size sz)
		{
			Pane tmpPane = owner.ToolbarManager.Panes[0];
			PaneSplits tmpData = tmpPane.SavedSplitData;
			tmpData.Height = owner.DockBounds.Height;
			tmpData.Width = owner.DockBounds.Width;
			tmpPane.SavedSplitData = tmpData;
		}

		internal void ClearPanes()
		{
			this.owner.ToolbarManager.Panes.ClearPanes();
		}

		internal bool ContainsPane(Pane value)
		{
			return this.owner.ToolbarManager.Panes.ContainsPane(value);
		}


		/// <summary>
		/// Returns 0 instead of throwing when the toolbar manager has no pane collection yet.
		/// </summary>
		internal int PaneCount
		{
			get
			{
				if (this.owner.ToolbarManager.Panes == null)
					return 0;
				return this.owner.ToolbarManager.Panes.PaneCount;
			}
		}


		internal PaneDockManager Owner
		{
			get
			{
				return this.owner;
			}
		}

		/// <summary>
		/// Shortcut to the toolbar manager's pane collection, read through owner on every access.
		/// </summary>
		internal PaneCollection Panes
		{
			get
			{
				return this.owner.ToolbarManager.Panes;
			}
		}

		#region CalculatePinnedSpace

		/// <summary>
		/// Sums the thickness of docked panes pinned to one edge that cross a coordinate. For Left
		/// or Right the coordinate is a Y and pane widths are summed; for Top or Bottom it is an X
		/// and pane heights are summed. Span tests include both ends. Example: two left-pinned
		/// panes of widths 150 and 100 that both span Y 200 give 250 for (Left, 200).
		/// </summary>
		internal int SumPinnedExtent(PinAreaTypes aeEdge, int iCoord)
		{
			int iPinnedSize = 0;
			bool bHeight = aeEdge == PinAreaTypes.Left ||
				aeEdge == PinAreaTypes.Right;
			foreach (Pane pnMember in owner.ToolbarManager.Panes)
			{
				if (pnMember.PaneState != PaneStates.Docked)
					continue;
				// A pane with any split id still at -1 is not linked into the split tree, so it
				// contributes no pinned space.
				if (pnMember.TopSplitId == -1 ||
					pnMember.RightSplitId == -1 ||
					pnMember.BottomSplitId == -1 ||
					pnMember.LeftSplitId == -1)
				{
					continue;
				}
				if (pnMember.PinArea != aeEdge)
					continue;
				if (bHeight)
				{
					if (pnMember.Rect.Top > iCoord)
						continue;
					if (pnMember.Rect.Bottom < iCoord)
						continue;
					iPinnedSize += pnMember.Width;
				}
				else
				{
					if (pnMember.Rect.Left > iCoord)
						continue;
					if (pnMember.Rect.Right < iCoord)
						continue;
					iPinnedSize += pnMember.Height;
				}
			}
			return iPinnedSize;
		}

		/// <summary>
		/// Works like SumPinnedExtent, except that bWidth picks the dimension whatever the edge.
		/// True sums the widths of panes whose vertical span holds iCoord; false sums the heights
		/// of panes whose horizontal span holds it. OnClientSizeChanged calls it with true for left
		/// and right pinned widths and with false for top and bottom heights.
		/// </summary>
		internal int GetPinnedSpaceAtCoord(PinAreaTypes aeEdge, int iCoord,
			int splitId, bool bWidth)
		{
			int iPinnedSize = 0;
			bool bHeight = aeEdge == PinAreaTypes.Left ||
				aeEdge == PinAreaTypes.Right;
			foreach (Pane pnMember in owner.ToolbarManager.Panes)
			{
				if (pnMember.PaneState != PaneStates.Docked)
					continue;
				if (pnMember.TopSplitId == -1 ||
					pnMember.RightSplitId == -1 ||
					pnMember.BottomSplitId == -1 ||
					pnMember.LeftSplitId == -1)
				{
					continue;
				}
				if (pnMember.PinArea != aeEdge)
					continue;
				if (bHeight)
				{
					if (bWidth)
					{
						if (pnMember.Rect.Top <= iCoord &&
							pnMember.Rect.Bottom >= iCoord)
						{
							iPinnedSize += pnMember.Width;
							continue;
						}
						// For Left or Right with bWidth, a pane with negative height that does not
						// span the coordinate is judged by the split rather than by its rectangle.
						// When splitId is given, the pane counts if IsPaneInSplit places it under
						// that split.
						if (pnMember.Height < 0)
						{
							if (splitId != -1)
							{
								if (IsPaneInSplit(splitId, pnMember.IdentityId))
								{
									iPinnedSize += pnMember.Width;
								}
							}
							else if (pnMember.Rect.Top >= iCoord &&
								pnMember.Rect.Bottom <= iCoord)
							{
								iPinnedSize += pnMember.Width;
							}
						}
					}
					else
					{
						if (pnMember.Rect.Left > iCoord)
							continue;
						if (pnMember.Rect.Right < iCoord)
							continue;
						iPinnedSize += pnMember.Height;
					}
				}
				else
				{
					if (bWidth)
					{
						if (pnMember.Rect.Top > iCoord)
							continue;
						if (pnMember.Rect.Bottom < iCoord)
							continue;
						iPinnedSize += pnMember.Width;
					}
					else
					{
						if (pnMember.Rect.Left <= iCoord &&
							pnMember.Rect.Right >= iCoord)
						{
							iPinnedSize += pnMember.Height;
							continue;
						}
						if (pnMember.Width < 0)
						{
							if (pnMember.Rect.Left >= iCoord &&
								pnMember.Rect.Right <= iCoord)
							{
								iPinnedSize += pnMember.Height;
							}
						}
					}
				}
			}
			return iPinnedSize;
		}

		/// <summary>
		/// Reports whether paneId is listed among the FirstPanes of splitId, or else under the
		/// pane's own left split, followed recursively. Split 3 is answered false at once; it is
		/// the split the sticker hit test reads for the left edge. An empty split, or one whose
		/// FirstPanes list is null, also gives false.
		/// </summary>
		private bool IsPaneInSplit(int splitId, int paneId)
		{
			if (splitId == 3)
				return false;
			SplitData tmpSplit = splitLayout.FindById(splitId);
			if (tmpSplit.IsEmpty() || null == tmpSplit.FirstPanes)
			{
				return false;
			}
			if (tmpSplit.FirstPanes.Count > 0)
			{
				int iChildCount = tmpSplit.FirstPanes.Count;
				for (int i = 0; i < iChildCount; i++)
				{
					if ((int)tmpSplit.FirstPanes[i] == paneId)
					{
						return true;
					}
					// When the id is not at this index, the search follows the pane's left split.
					// It skips that step when the left split is the split being searched, which
					// prevents direct self-recursion.
					Pane pnSSS = Panes.FindPaneByIdentity(paneId);
					if (pnSSS != null && pnSSS.LeftSplitId != splitId)
					{
						if (IsPaneInSplit(pnSSS.LeftSplitId, paneId))
						{
							return true;
						}
					}
				}
			}
			return false;
		}

		#endregion CalculatePinnedSpace

		#region ReplaceByIdentity

		/// <summary>
		/// Puts pNew at the index of the first pane whose IdentityId matches, keeping the list
		/// order. Nothing is added when no identity matches. The Adjust methods call it after each
		/// pane they edit.
		/// </summary>
		internal void ReplacePane(Pane pNew)
		{
			int iCount = owner.ToolbarManager.Panes.PaneCount;
			for (int i = 0; i < iCount; i++)
			{
				Pane pOld = owner.ToolbarManager.Panes[i];
				if (pOld != null)
				{
					if (pOld.IdentityId == pNew.IdentityId)
					{
						owner.ToolbarManager.Panes[i] = pNew;
						return;
					}
				}
			}
		}

		#endregion ReplaceByIdentity

		#region AddPane

		/// <summary>
		/// Computes the rectangle a pane would take if docked into the named parent on the given
		/// side, without changing either pane's geometry. rcPane carries the requested size in and
		/// the result out. rcPane is left unchanged when no pane has that name or when pPane is
		/// null. Apart from rcPane, only pPane's Name and Text can change.
		/// </summary>
		internal void SplitPaneRect(string strParentPaneName, DockSlot stSplit, ref Pane pPane,
			bool bFiftyFiftySplit, ref Rectangle rcPane)
		{
			int i = 0;
			int iCount = owner.ToolbarManager.Panes.PaneCount;
			// Finds the parent by linear search; names are compared with Equals, so case matters
			// and only the first match is used.
			for (; i < iCount; i++)
			{
				if (GetPaneAt(i).Name.Equals(strParentPaneName))
					break;
			}
			if (i >= iCount)
			{
				return;
			}
			Pane pParent = GetPaneAt(i);
			if (null == pPane)
				return;
			// A null or blank name becomes "Pane" followed by the current pane count, for example
			// Pane3 when three panes exist. Text then copies the name.
			if (null == pPane.Name)
			{
				pPane.Name = "";
			}
			if (0 == pPane.Name.Trim().Length)
			{
				pPane.Name = "Pane" + iCount.ToString();
			}
			pPane.Text = pPane.Name;
			// A requested size that would leave the parent fewer than 23 pixels on that axis is
			// turned into an even split. Example: with parent height 200 and requested height 180,
			// 180 + 23 = 203 >= 200, so the parent is halved instead.
			if (!bFiftyFiftySplit)
			{
				if (stSplit == DockSlot.BottomSplit ||
					stSplit == DockSlot.TopSplit)
				{
					if (rcPane.Height + 23 >= pParent.Height)
					{
						bFiftyFiftySplit = true;
					}
				}
				else if (rcPane.Width + 23 >= pParent.Width)
				{
					bFiftyFiftySplit = true;
				}
			}

			#region Determine stSplit

			// Each side takes a full edge of the parent, and the other axis copies the parent's
			// extent. In an even split the odd pixel goes to whichever part sits at the top or on
			// the left.
			switch (stSplit)
			{
				// Bottom, even split: with parent top 10 and height 101, mod is 1 and half is 50,
				// so the new pane starts at 10 + 50 + 1 = 61 with height 50. A fixed size is
				// anchored to the parent's bottom edge, after a size taller than the parent is
				// clamped to the parent height minus 23.
				case DockSlot.BottomSplit:
				{
					if (bFiftyFiftySplit || rcPane.IsEmpty)
					{
						int mod = pParent.Height % 2;
						int half = pParent.Height / 2;
						rcPane.Y = pParent.Rect.Top + half + mod;
						rcPane.Height = half;
					}
					else
					{
						if (rcPane.Height > pParent.Height)
						{
							rcPane.Height = pParent.Height - 23;
						}
						rcPane.Y = pParent.Rect.Bottom - rcPane.Height;
					}

					rcPane.X = pParent.Rect.Left;
					rcPane.Width = pParent.Width;
					break;
				}
				// Left: the new pane keeps the parent's left edge. With width 101 an even split
				// gives it 51 pixels and leaves 50 to the parent.
				case DockSlot.LeftSplit:
				{
					if (bFiftyFiftySplit || rcPane.IsEmpty)
					{
						int mod = pParent.Width % 2;
						int half = pParent.Width / 2;
						rcPane.X = pParent.Rect.Left;
						rcPane.Width = half + mod;
					}
					else
					{
						if (rcPane.Width > pParent.Width)
						{
							rcPane.Width = pParent.Width - 23;
						}
						rcPane.X = pParent.Rect.Left;
					}
					rcPane.Y = pParent.Rect.Top;
					rcPane.Height = pParent.Height;
					break;
				}
				// Top: the new pane keeps the parent's top edge and, in an even split, takes the
				// larger half.
				case DockSlot.TopSplit:
				{
					if (bFiftyFiftySplit || rcPane.IsEmpty)
					{
						int mod = pParent.Height % 2;
						int half = pParent.Height / 2;
						rcPane.Y = pParent.Rect.Top;
						rcPane.Height = half + mod;
					}
					else
					{
						if (rcPane.Height > pParent.Height)
						{
							rcPane.Height = pParent.Height - 23;
						}
						rcPane.Y = pParent.Rect.Top;
					}
					rcPane.X = pParent.Rect.Left;
					rcPane.Width = pParent.Width;
					break;
				}
				// Right: the new pane is anchored to the parent's right edge. With width 101 an
				// even split starts it at Left + 51 and gives it 50 pixels.
				case DockSlot.RightSplit:
				{
					if (bFiftyFiftySplit || rcPane.IsEmpty)
					{
						int mod = pParent.Width % 2;
						int half = pParent.Width / 2;
						rcPane.X = pParent.Rect.Left + half + mod;
						rcPane.Width = half;
					}
					else
					{
						if (rcPane.Width > pParent.Width)
						{
							rcPane.Width = pParent.Width - 23;
						}
						rcPane.X = pParent.Rect.Right - rcPane.Width;
					}
					rcPane.Y = pParent.Rect.Top;
					rcPane.Height = pParent.Height;
					break;
				}
			}

			#endregion Determine stSplit
		}

		#endregion AddPane

		#region InitializeOldPane

		/// <summary>
		/// Docks pPane beside the named parent. The geometry matches SplitPaneRect but is written
		/// into the panes themselves and is also expressed as percentages of the dock bounds. When
		/// bCommit is false, only pPane's rectangle and percentages are set. When it is true, the
		/// pane is also added and marked Docked, the parent gives up the space, the parent's
		/// percentages are refreshed and splitLayout records the split.
		/// </summary>
		internal void DockPane(string strParentPaneName, 
			DockSlot stSplit, ref Pane pPane,
			bool bFiftyFiftySplit, bool bCommit)
		{
			int i = 0;
			int iCount = owner.ToolbarManager.Panes.PaneCount;
			for (; i < iCount; i++)
			{
				if (GetPaneAt(i).Name.Equals(strParentPaneName))
					break;
			}
			if (i >= iCount)
			{
				return;
			}
			Pane pParent = GetPaneAt(i);
			if (null == pPane)
				return;
			if (null == pPane.Name)
			{
				pPane.Name = "";
			}
			if (0 == pPane.Name.Trim().Length)
			{
				// The default name uses the count taken before AddPaneInternal, so with three
				// panes the new one becomes Pane3.
				pPane.Name = "Pane" + owner.ToolbarManager.Panes.PaneCount.ToString();
			}
			pPane.Text = pPane.Name;
			if (bCommit)
			{
				owner.ToolbarManager.Panes.AddPaneInternal(pPane);
				pPane.PaneState = PaneStates.Docked;
			}
			// Starts from the parent's percent rectangle; the switch below then overwrites the
			// axis that the split changes.
			pPane.RectPercent = pParent.RectPercent;
			// Percentages are relative to the whole dock bounds, not to the parent. With a zero
			// dock size the float divisions below give infinity or NaN instead of throwing.
			int iHeight = owner.DockBounds.Height;
			int iWidth = owner.DockBounds.Width;
			if (!bFiftyFiftySplit)
			{
				if (stSplit == DockSlot.BottomSplit ||
					stSplit == DockSlot.TopSplit)
				{
					if (pPane.Height + 23 >= pParent.Height)
					{
						bFiftyFiftySplit = true;
					}
				}
				else if (pPane.Width + 23 >= pParent.Width)
				{
					bFiftyFiftySplit = true;
				}
			}

			#region stSplit

			switch (stSplit)
			{
				case DockSlot.BottomSplit:
				{
					if (bFiftyFiftySplit || pPane.Rect.IsEmpty)
					{
						// Even split: the parent keeps half + mod on top, for example 51 of 101,
						// and the new pane takes the lower 50.
						int mod = pParent.Height % 2;
						int half = pParent.Height / 2;
						pPane.Y = pParent.Rect.Top + half + mod;
						pPane.Height = half;
						if (bCommit)
						{
							pParent.Height = half + mod;
						}
					}
					else
					{
						if (pPane.Height > pParent.Height)
						{
							pPane.Height = pParent.Height - 23;
						}
						pPane.Y = pParent.Rect.Bottom - pPane.Height;
						if (bCommit)
						{
							// Fixed split: the parent loses exactly the new pane's height. Its Y
							// is unchanged because the new pane sits at its bottom.
							pParent.Height = pParent.Height - pPane.Height;
						}
					}

					pPane.X = pParent.Rect.Left;
					pPane.Width = pParent.Width;
					// Example: with dock height 400, a pane top of 200 and a height of 100 give
					// PercentY 50 and PercentHeight 25.
					float flVal = pPane.Rect.Top;
					flVal *= 100;
					flVal /= iHeight;
					pPane.PercentY = flVal;
					flVal = pPane.Height;
					flVal *= 100;
					flVal /= iHeight;
					pPane.PercentHeight = flVal;
					if (bCommit)
					{
						flVal = pParent.Rect.Top;
						flVal *= 100;
						flVal /= iHeight;
						pParent.PercentY = flVal;
						flVal = pParent.Height;
						flVal *= 100;
						flVal /= iHeight;
						pParent.PercentHeight = flVal;
						// The split is recorded only after both panes have their final pixel and
						// percent values.
						splitLayout.SplitPane(pPane, pParent, stSplit);
					}
					break;
				}
				case DockSlot.LeftSplit:
				{
					if (bFiftyFiftySplit || pPane.Rect.IsEmpty)
					{
						int mod = pParent.Width % 2;
						int half = pParent.Width / 2;
						pPane.X = pParent.Rect.Left;
						pPane.Width = half + mod;
						if (bCommit)
						{
							// The parent moves right by the width the new pane takes and narrows
							// by the same amount, so its right edge stays put. With width 101 the
							// new pane gets 51 and the parent is left at Left + 51 with width 50.
							pParent.X += half + mod;
							pParent.Width = half;
						}
					}
					else
					{
						if (pPane.Width > pParent.Width)
						{
							pPane.Width = pParent.Width - 23;
						}
						pPane.X = pParent.Rect.Left;
						if (bCommit)
						{
							pParent.X += pPane.Width;
							pParent.Width -= pPane.Width;
						}
					}
					pPane.Y = pParent.Rect.Top;
					pPane.Height = pParent.Height;
					// Example: with dock width 800, a pane left of 0 and a width of 200 give
					// PercentX 0 and PercentWidth 25.
					float flVal = pPane.Rect.Left;
					flVal *= 100;
					flVal /= iWidth;
					pPane.PercentX = flVal;
					flVal = pPane.Width;
					flVal *= 100;
					flVal /= iWidth;
					pPane.PercentWidth = flVal;
					if (bCommit)
					{
						flVal = pParent.Rect.Left;
						flVal *= 100;
						flVal /= iWidth;
						pParent.PercentX = flVal;

						flVal = pParent.Width;
						flVal *= 100;
						flVal /= iWidth;
						pParent.PercentWidth = flVal;
						splitLayout.SplitPane(pPane, pParent, stSplit);
					}
					break;
				}
				case DockSlot.TopSplit:
				{
					if (bFiftyFiftySplit || pPane.Rect.IsEmpty)
					{
						int mod = pParent.Height % 2;
						int half = pParent.Height / 2;
						pPane.Y = pParent.Rect.Top;
						pPane.Height = half + mod;
						if (bCommit)
						{
							// The top split repeats the left split on the vertical axis: the
							// parent moves down by whatever height the new pane takes.
							pParent.Y += half + mod;
							pParent.Height = half;
						}
					}
					else
					{
						if (pPane.Height > pParent.Height)
						{
							pPane.Height = pParent.Height - 23;
						}
						pPane.Y = pParent.Rect.Top;
						if (bCommit)
						{
							pParent.Y += pPane.Height;
							pParent.Height -= pPane.Height;
						}
					}
					pPane.X = pParent.Rect.Left;
					pPane.Width = pParent.Width;
					float flVal = pPane.Rect.Top;
					flVal *= 100;
					flVal /= iHeight;
					pPane.PercentY = flVal;
					flVal = pPane.Height;
					flVal *= 100;
					flVal /= iHeight;
					pPane.PercentHeight = flVal;
					if (bCommit)
					{
						flVal = pParent.Rect.Top;
						flVal *= 100;
						flVal /= iHeight;
						pParent.PercentY = flVal;
						flVal = pParent.Height;
						flVal *= 100;
						flVal /= iHeight;
						pParent.PercentHeight = flVal;
						splitLayout.SplitPane(pPane, pParent, stSplit);
					}
					break;
				}
				case DockSlot.RightSplit:
				{
					if (bFiftyFiftySplit || pPane.Rect.IsEmpty)
					{
						int mod = pParent.Width % 2;
						int half = pParent.Width / 2;
						pPane.X = pParent.Rect.Left + half + mod;
						pPane.Width = half;
						if (bCommit)
						{
							// Right: the parent keeps its X and shrinks, so the new pane occupies
							// the part it gave up on the right.
							pParent.Width = half + mod;
						}
					}
					else
					{
						if (pPane.Width > pParent.Width)
						{
							pPane.Width = pParent.Width - 23;
						}
						pPane.X = pParent.Rect.Right - pPane.Width;
						if (bCommit)
						{
							pParent.Width -= pPane.Width;
						}
					}
					pPane.Y = pParent.Rect.Top;
					pPane.Height = pParent.Height;
					float flVal = pPane.Rect.Left;
					flVal *= 100;
					flVal /= iWidth;
					pPane.PercentX = flVal;
					flVal = pPane.Width;
					flVal *= 100;
					flVal /= iWidth;
					pPane.PercentWidth = flVal;
					if (bCommit)
					{
						flVal = pParent.Rect.Left;
						flVal *= 100;
						flVal /= iWidth;
						pParent.PercentX = flVal;

						flVal = pParent.Width;
						flVal *= 100;
						flVal /= iWidth;
						pParent.PercentWidth = flVal;
						splitLayout.SplitPane(pPane, pParent, stSplit);
					}
					break;
				}
			}

			#endregion stSplit
		}

		#endregion InitializeOldPane

		/// <summary>
		/// Calls SetPaneRect with the dock bounds height and width, then appends the pane if the
		/// list does not already hold it. A repeated call only refreshes the rectangle.
		/// </summary>
		internal void AddPane(Pane pPane)
		{
			pPane.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
			if (!owner.ToolbarManager.Panes.ContainsPane(pPane))
			{
				owner.ToolbarManager.Panes.AddPaneInternal(pPane);
			}
		}

		#region Propagation of Shrink, Grow or Move of a particular PANE

		/// <summary>
		/// Pushes a growth of iChange pixels on the left across the panes listed in alPanes,
		/// recursing into neighbouring splits. alUsedPanes collects every id handled, so each pane
		/// changes at most once per pass. A null list, a null used list or a non-positive change
		/// does nothing. The client pane loses width and moves right, top and bottom pinned panes
		/// shrink by their share of the pinned width in their row, and left-pinned panes move
		/// right.
		/// </summary>
		internal void AdjustLeftPinnedPanes(ArrayList alPanes,
			ref ArrayList alUsedPanes,
			int iChange)
		{
			if (null == alPanes)
				return;
			if (null == alUsedPanes)
				return;
			if (0 >= iChange)
				return;
			foreach (int pnMember in alPanes)
			{
				if (alUsedPanes.Contains(pnMember))
					continue;
				// An id that has no pane is marked used so that later calls skip it.
				Pane pnToResize = GetPaneById(pnMember);
				if (null == pnToResize)
				{
					alUsedPanes.Add(pnMember);
					continue;
				}
				// Client pane: it shrinks from the left. Example: width 600 and iChange 40 give
				// width 560, and X moves 40 to the right.
				if (0 == pnMember)
				{
					pnToResize.Width -= iChange;
					pnToResize.X += iChange;
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					alUsedPanes.Add(pnMember);
					ReplacePane(pnToResize);
					continue;
				}
				if (pnToResize.PinArea == PinAreaTypes.Bottom ||
					pnToResize.PinArea == PinAreaTypes.Top)
				{
					// Panes further right are adjusted first, through the right split's
					// second-side panes. This step is skipped when that split has id 1, the split
					// the sticker hit test reads as the right edge. The split is read again
					// afterwards because the recursion may have replaced it.
					SplitData slLeft = splitLayout.FindById(pnToResize.RightSplitId);
					int pnPinned = GetPinnedSpaceAtCoord(pnToResize.PinArea, pnToResize.Y + 1, -1, true);
					if (slLeft.Id != 1)
					{
						AdjustLeftPinnedPanes(slLeft.SecondPanes, ref alUsedPanes, iChange);
						slLeft = splitLayout.FindById(pnToResize.RightSplitId);
					}
					if (0 != pnPinned)
					{
						// Proportional shrink: a pane 100 wide in a pinned row 300 wide with
						// iChange 30 loses 100 / 300 * 30 = 10 pixels and ends at 90. Its right
						// edge is then placed at the middle of its right splitter.
						pnToResize.Width -= Convert.ToInt32((Convert.ToDouble(pnToResize.Width) /
							Convert.ToDouble(pnPinned)) * iChange);
						pnToResize.X = slLeft.Bounds.Left + (slLeft.Width / 2) - pnToResize.Width;
					}
					// The left splitter is centred on the pane's new left edge and written back to
					// the tree with Replace.
					SplitData slRight = splitLayout.FindById(pnToResize.LeftSplitId);
					if (!slRight.IsEmpty())
					{
						slRight.Left = pnToResize.X - (slRight.Width / 2);
						splitLayout.Replace(slRight);
					}
					alUsedPanes.Add(pnMember);
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					ReplacePane(pnToResize);
				}
				else
					if (pnToResize.PinArea == PinAreaTypes.Left)
				{
					// A left-pinned pane is pushed right. If its right edge comes within 23 pixels
					// of the dock's right edge, its width is halved repeatedly until the edge
					// clears by 3 pixels or the width is 2 or less. The width given up is taken
					// off iChange, and any excess is handed back. Example: width 200 and iChange
					// 40, halved to 50, make iChange 40 - 150 = -110, so the width returns to 160
					// and iChange becomes 0.
					pnToResize.X += iChange;
					if (pnToResize.Right > owner.DockBounds.Right - 23)
					{
						int iTemp = pnToResize.Width;
						pnToResize.Width = pnToResize.Width / 2;
						while (pnToResize.Right > owner.DockBounds.Right - 3 &&
							pnToResize.Width > 2)
						{
							pnToResize.Width = pnToResize.Width / 2;
						}
						iChange -= (iTemp - pnToResize.Width);
						if (iChange < 0)
						{
							pnToResize.Width += (-1 * iChange);
							iChange = 0;
						}
					}
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					alUsedPanes.Add(pnMember);
					ReplacePane(pnToResize);
					// The remaining change then passes to the panes beyond this pane's right
					// splitter.
					SplitData slRight = splitLayout.FindById(pnToResize.RightSplitId);
					if (!slRight.IsEmpty())
					{
						AdjustLeftPinnedPanes(slRight.SecondPanes, ref alUsedPanes, iChange);
					}
				}
			}
		}

		/// <summary>
		/// Mirror of AdjustLeftPinnedPanes for growth from the right. The client pane narrows
		/// without moving. Top and bottom pinned panes shrink in proportion, with their left edge
		/// placed at the middle of the left splitter. Right-pinned panes move left and are halved
		/// when they come within 23 pixels of the dock's left edge. The recursion goes through the
		/// left split's first-side panes and stops at split 3.
		/// </summary>
		internal void AdjustRightPinnedPanes(ArrayList alPanes, ref ArrayList alUsedPanes, int iChange)
		{
			if (null == alPanes)
				return;
			if (null == alUsedPanes)
				return;
			if (0 >= iChange)
				return;
			foreach (int pnMember in alPanes)
			{
				if (alUsedPanes.Contains(pnMember))
					continue;
				Pane pnToResize = GetPaneById(pnMember);
				if (null == pnToResize)
				{
					alUsedPanes.Add(pnMember);
					continue;
				}
				if (0 == pnMember)
				{
					pnToResize.Width -= iChange;
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					alUsedPanes.Add(pnMember);
					ReplacePane(pnToResize);
					continue;
				}
				if (pnToResize.PinArea == PinAreaTypes.Bottom ||
					pnToResize.PinArea == PinAreaTypes.Top)
				{
					int pnPinned = GetPinnedSpaceAtCoord(pnToResize.PinArea, pnToResize.Y + 1, -1, true);
					SplitData slLeft = splitLayout.FindById(pnToResize.LeftSplitId);
					if (slLeft.Id != 3)
					{
						AdjustRightPinnedPanes(slLeft.FirstPanes, ref alUsedPanes, iChange);
						slLeft = splitLayout.FindById(pnToResize.LeftSplitId);
					}
					if (0 != pnPinned)
					{
						pnToResize.Width -= Convert.ToInt32((Convert.ToDouble(pnToResize.Width) /
							Convert.ToDouble(pnPinned)) * iChange);
						// The pane's left edge is placed at the middle of its left splitter, and
						// the right splitter is then centred on the pane's right edge.
						pnToResize.X = slLeft.Bounds.Left + (slLeft.Width / 2);
					}
					SplitData sl = splitLayout.FindById(pnToResize.RightSplitId);
					if (!sl.IsEmpty())
					{
						sl.Left = pnToResize.X - (sl.Width / 2) + pnToResize.Width;
						splitLayout.Replace(sl);
					}
					alUsedPanes.Add(pnMember);
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					ReplacePane(pnToResize);
				}
				else
					if (pnToResize.PinArea == PinAreaTypes.Right)
				{
					// iTemp keeps the old X, so the change left over after halving is measured as
					// the distance the left edge actually moved. Example: X 100, width 200 and
					// iChange 120 put the left edge at -20. Halving to 100 moves it to 80, which
					// clears the edge, and iChange becomes 100 - 80 = 20.
					int iTemp = pnToResize.X;
					pnToResize.X -= iChange;
					if (pnToResize.Left < owner.DockBounds.Left + 23)
					{
						int iTranspose = pnToResize.Width;
						pnToResize.Width = pnToResize.Width / 2;
						// Halving keeps the right edge fixed by moving X on by the width removed.
						pnToResize.X += iTranspose - pnToResize.Width;
						while (pnToResize.Left < owner.DockBounds.Left + 3 &&
							pnToResize.Width > 2)
						{
							iTranspose = pnToResize.Width;
							pnToResize.Width = pnToResize.Width / 2;
							pnToResize.X += iTranspose - pnToResize.Width;
						}
						iChange = iTemp - pnToResize.Left;
						if (iChange < 0)
						{
							pnToResize.Width += (-1 * iChange);
							pnToResize.X -= (-1 * iChange);
							iChange = 0;
						}
					}
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					alUsedPanes.Add(pnMember);
					ReplacePane(pnToResize);
					SplitData slLeft = splitLayout.FindById(pnToResize.LeftSplitId);
					if (!slLeft.IsEmpty())
					{
						AdjustRightPinnedPanes(slLeft.FirstPanes, ref alUsedPanes, iChange);
					}
				}
			}
		}

		/// <summary>
		/// Vertical counterpart of AdjustLeftPinnedPanes for growth at the top. The client pane
		/// loses height and moves down. Left and right pinned panes shrink by their share of the
		/// pinned height in their column, recursing through the bottom split's second-side panes
		/// unless that split is 2. Top-pinned panes move down and are halved when they come near
		/// the dock's bottom.
		/// </summary>
		internal void AdjustTopPinnedPanes(ArrayList alPanes, ref ArrayList alUsedPanes, int iChange)
		{
			if (null == alPanes)
				return;
			if (null == alUsedPanes)
				return;
			if (0 >= iChange)
				return;
			foreach (int pnMember in alPanes)
			{
				if (alUsedPanes.Contains(pnMember))
					continue;
				Pane pnToResize = GetPaneById(pnMember);
				if (null == pnToResize)
				{
					alUsedPanes.Add(pnMember);
					continue;
				}
				if (0 == pnMember)
				{
					pnToResize.Height -= iChange;
					pnToResize.Y += iChange;
					alUsedPanes.Add(pnMember);
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					ReplacePane(pnToResize);
					continue;
				}
				if (pnToResize.PinArea == PinAreaTypes.Left ||
					pnToResize.PinArea == PinAreaTypes.Right)
				{
					SplitData slBottom = splitLayout.FindById(pnToResize.BottomSplitId);
					// The pinned height of the column is sampled at X + 1, one pixel inside the
					// pane's left edge.
					int pnPinned = GetPinnedSpaceAtCoord(pnToResize.PinArea, pnToResize.X + 1, -1, false);
					if (slBottom.Id != 2)
					{
						AdjustTopPinnedPanes(slBottom.SecondPanes, ref alUsedPanes, iChange);
						slBottom = splitLayout.FindById(pnToResize.BottomSplitId);
					}
					if (0 != pnPinned)
					{
						pnToResize.Height -= Convert.ToInt32((Convert.ToDouble(pnToResize.Height) /
							Convert.ToDouble(pnPinned)) * iChange);
						// Example: a pane 120 high in a pinned column 360 high with iChange 30
						// loses 10 pixels. Its bottom is then placed at the middle of its bottom
						// splitter.
						pnToResize.Y = slBottom.Bounds.Top + (slBottom.Height / 2) - pnToResize.Height;
					}
					SplitData slTop = splitLayout.FindById(pnToResize.TopSplitId);
					if (!slTop.IsEmpty())
					{
						slTop.Top = pnToResize.Y - (slTop.Height / 2);
						splitLayout.Replace(slTop);
					}
					alUsedPanes.Add(pnMember);
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					ReplacePane(pnToResize);
				}
				if (pnToResize.PinArea == PinAreaTypes.Top)
				{
					// A top-pinned pane is pushed down, with the same halving and give-back as for
					// left-pinned panes, measured against the dock's bottom edge.
					pnToResize.Y += iChange;
					if (pnToResize.Bottom > owner.DockBounds.Bottom - 23)
					{
						int iTemp = pnToResize.Height;
						pnToResize.Height = pnToResize.Height / 2;
						while (pnToResize.Bottom > owner.DockBounds.Bottom - 3 &&
							pnToResize.Height > 2)
						{
							pnToResize.Height = pnToResize.Height / 2;
						}
						iChange -= (iTemp - pnToResize.Height);
						if (iChange < 0)
						{
							pnToResize.Height += (-1 * iChange);
							iChange = 0;
						}
					}
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					alUsedPanes.Add(pnMember);
					ReplacePane(pnToResize);
					SplitData slBottom = splitLayout.FindById(pnToResize.BottomSplitId);
					if (!slBottom.IsEmpty())
					{
						AdjustTopPinnedPanes(slBottom.SecondPanes, ref alUsedPanes, iChange);
					}
				}
			}
		}

		/// <summary>
		/// Vertical counterpart of AdjustRightPinnedPanes for growth at the bottom. The client pane
		/// only loses height. Left and right pinned panes shrink in proportion, with their top
		/// placed at the middle of their top splitter, recursing through the top split's first-side
		/// panes unless that split is 0. Bottom-pinned panes move up and are halved when they come
		/// near the dock's top.
		/// </summary>
		internal void AdjustBottomPinnedPanes(ArrayList alPanes, ref ArrayList alUsedPanes, int iChange)
		{
			if (null == alPanes)
				return;
			if (null == alUsedPanes)
				return;
			if (0 >= iChange)
				return;
			foreach (int pnMember in alPanes)
			{
				if (alUsedPanes.Contains(pnMember))
					continue;
				Pane pnToResize = GetPaneById(pnMember);
				if (null == pnToResize)
				{
					alUsedPanes.Add(pnMember);
					continue;
				}
				if (0 == pnMember)
				{
					pnToResize.Height -= iChange;
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					alUsedPanes.Add(pnMember);
					ReplacePane(pnToResize);
					continue;
				}
				if (pnToResize.PinArea == PinAreaTypes.Left ||
					pnToResize.PinArea == PinAreaTypes.Right)
				{
					int pnPinned = GetPinnedSpaceAtCoord(pnToResize.PinArea, pnToResize.X + 1, -1, false);
					SplitData slTop = splitLayout.FindById(pnToResize.TopSplitId);
					if (slTop.Id != 0)
					{
						AdjustBottomPinnedPanes(slTop.FirstPanes, ref alUsedPanes, iChange);
						slTop = splitLayout.FindById(pnToResize.TopSplitId);
					}
					if (0 != pnPinned)
					{
						pnToResize.Height -= Convert.ToInt32((Convert.ToDouble(pnToResize.Height) /
							Convert.ToDouble(pnPinned)) * iChange);
						pnToResize.Y = slTop.Bounds.Top + (slTop.Height / 2);
					}
					SplitData slBottom = splitLayout.FindById(pnToResize.BottomSplitId);
					if (!slBottom.IsEmpty())
					{
						slBottom.Top = pnToResize.Y - (slBottom.Height / 2) + pnToResize.Height;
						splitLayout.Replace(slBottom);
					}
					alUsedPanes.Add(pnMember);
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					ReplacePane(pnToResize);
				}
				if (pnToResize.PinArea == PinAreaTypes.Bottom)
				{
					// Example: Y 50, height 80 and iChange 60 put the top at -10. Halving to 40
					// moves Y to 30, which clears the 3-pixel margin, so iChange becomes 50 - 30 =
					// 20.
					int iTemp = pnToResize.Y;
					pnToResize.Y -= iChange;
					if (pnToResize.Top < owner.DockBounds.Top + 23)
					{
						int iTranspose = pnToResize.Height;
						pnToResize.Height = pnToResize.Height / 2;
						pnToResize.Y += iTranspose - pnToResize.Height;
						while (pnToResize.Top < owner.DockBounds.Top + 3 &&
							pnToResize.Height > 2)
						{
							iTranspose = pnToResize.Height;
							pnToResize.Height = pnToResize.Height / 2;
							pnToResize.Y += iTranspose - pnToResize.Height;
						}
						iChange = iTemp - pnToResize.Top;
						if (iChange < 0)
						{
							pnToResize.Height += (-1 * iChange);
							pnToResize.Y -= (-1 * iChange);
							iChange = 0;
						}
					}
					pnToResize.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					alUsedPanes.Add(pnMember);
					ReplacePane(pnToResize);
					SplitData slTop = splitLayout.FindById(pnToResize.TopSplitId);
					if (!slTop.IsEmpty())
					{
						AdjustBottomPinnedPanes(slTop.FirstPanes, ref alUsedPanes, iChange);
					}
				}
			}
		}

		#endregion Propagation of Shrink, Grow or Move of a particular PANE

		#region SanitizeLayout

		#region 1 - RemovePane

		/// <summary>
		/// Removes the Pane from Pane array
		/// </summary>
		/// <param name="strPane">Name of the Pane</param>
		internal void ClosePaneByName(string strPane)
		{
			// The pane count is read once. Each pass looks the name up again and hands the match
			// to ClosePane, so several panes sharing a name are closed one per pass, up to the
			// starting count.
			int iPaneCount = PaneCount;
			for (int i = 0; i < iPaneCount; i++)
			{
				Pane pPane = owner.ToolbarManager.Panes.FindPaneByName(strPane);
				if (null == pPane)
					continue;
				ClosePane(pPane);
			}
		}

		/// <summary>
		/// Closes the pane with this identity; unknown ids are ignored.
		/// </summary>
		internal void ClosePaneById(int iID)
		{
			Pane pPane = GetPaneById(iID);
			if (null != pPane)
			{
				ClosePane(pPane);
			}
		}

		/// <summary>
		/// Takes a pane out of the list and then out of the split tree. Nothing happens when it is
		/// the only pane, when it is not in the list, or when it is the client pane with identity
		/// 0.
		/// </summary>
		internal void ClosePane(Pane pPane)
		{
			if (owner.ToolbarManager.Panes.PaneCount <= 1)
				return;
			int iIndex = owner.ToolbarManager.Panes.IndexOfPane(pPane);
			if (iIndex == -1)
				return;
			if (pPane.IdentityId == 0)
				return;
			owner.ToolbarManager.Panes.RemoveAt(iIndex);
			RemovePaneFromSplits(pPane);
		}

		/// <summary>
		/// Repeatedly finds a split that lists the pane and gives the pane's space to the panes on
		/// the other side of it. It then drops that split and strips the pane's id from its four
		/// edge splits, and stops when FindForPane finds no split. In a horizontal split the
		/// neighbours widen by the pane's width and percent width; in a vertical one they grow by
		/// its height. The neighbours inherit the pane's outer split id and join that split's side
		/// list, so the tree still links them.
		/// </summary>
		internal void RemovePaneFromSplits(Pane pPane)
		{
			Pane pNeighbor;
			SplitData slPaneParent = SplitData.Empty;
			SplitData slVictim = splitLayout.FindForPane(pPane);
			while (!slVictim.IsEmpty())
			{
				int iCount, i, s;
				if (slVictim.Orientation == ToolRowMode.SplitHorizontal)
				{
					// The pane is on the first side, so the second-side neighbours grow leftwards
					// and also take its X and PercentX. Example: removing a pane at X 0 with width
					// 200 leaves a neighbour that was at X 200 with width 300 at X 0 with width
					// 500.
					if (slVictim.FirstPanes.Contains(pPane.IdentityId))
					{
						if (-1 != pPane.LeftSplitId)
						{
							slPaneParent = splitLayout.FindById(pPane.LeftSplitId);
						}
						iCount = slVictim.SecondPanes.Count;
						for (i = 0; i < iCount; i++)
						{
							pNeighbor =
								GetPaneById((int)slVictim.SecondPanes[i]);
							if (pNeighbor != null)
							{
								pNeighbor.Width += pPane.Width;
								pNeighbor.PercentWidth += pPane.PercentWidth;
								pNeighbor.X = pPane.Rect.Left;
								pNeighbor.PercentX = pPane.PercentX;
								pNeighbor.LeftSplitId = pPane.LeftSplitId;
								if (!slPaneParent.IsEmpty())
								{
									slPaneParent.SecondPanes.Add(pNeighbor.IdentityId);
								}
							}
						}
					}
					else
						if (slVictim.SecondPanes.Contains(pPane.IdentityId))
					{
						// The pane is on the second side, so the first-side neighbours keep their
						// X and widen to the right.
						if (-1 != pPane.RightSplitId)
						{
							slPaneParent = splitLayout.FindById(pPane.RightSplitId);
						}
						iCount = slVictim.FirstPanes.Count;
						for (i = 0; i < iCount; i++)
						{
							pNeighbor =
								GetPaneById((int)slVictim.FirstPanes[i]);
							if (pNeighbor != null)
							{
								pNeighbor.Width += pPane.Width;
								pNeighbor.PercentWidth += pPane.PercentWidth;
								pNeighbor.RightSplitId = pPane.RightSplitId;
								if (!slPaneParent.IsEmpty())
								{
									slPaneParent.FirstPanes.Add(pNeighbor.IdentityId);
								}
							}
						}
					}
				}
				else
				{
					// Vertical splits do the same on the other axis. Space from a first-side pane
					// goes to the second side, which takes over its top. Space from a second-side
					// pane goes to the first side, which grows downwards.
					if (slVictim.FirstPanes.Contains(pPane.IdentityId))
					{
						if (-1 != pPane.TopSplitId)
						{
							slPaneParent = splitLayout.FindById(pPane.TopSplitId);
						}
						iCount = slVictim.SecondPanes.Count;
						for (int a = 0; a < iCount; a++)
						{
							pNeighbor =
								GetPaneById((int)slVictim.SecondPanes[a]);
							if (pNeighbor != null)
							{
								pNeighbor.Y = pPane.Rect.Top;
								pNeighbor.PercentY = pPane.PercentY;
								pNeighbor.Height += pPane.Height;
								pNeighbor.PercentHeight += pPane.PercentHeight;
								pNeighbor.TopSplitId = pPane.TopSplitId;
								if (!slPaneParent.IsEmpty())
								{
									slPaneParent.SecondPanes.Add(pNeighbor.IdentityId);
								}
							}
						}
					}
					else
						if (slVictim.SecondPanes.Contains(pPane.IdentityId))
					{
						if (-1 != pPane.BottomSplitId)
						{
							slPaneParent = splitLayout.FindById(pPane.BottomSplitId);
						}
						iCount = slVictim.FirstPanes.Count;
						for (s = 0; s < iCount; s++)
						{
							pNeighbor =
								GetPaneById((int)slVictim.FirstPanes[s]);
							if (pNeighbor != null)
							{
								pNeighbor.Height += pPane.Height;
								pNeighbor.PercentHeight += pPane.PercentHeight;
								pNeighbor.BottomSplitId = pPane.BottomSplitId;
								if (!slPaneParent.IsEmpty())
								{
									slPaneParent.FirstPanes.Add(pNeighbor.IdentityId);
								}
							}
						}
					}
				}
				// After the split is removed, the pane id is cleared from the splits on all four
				// sides, so no remaining split refers to it. Widths and heights in the tree are
				// recomputed before the next search.
				splitLayout.RemoveSplit(slVictim);
				if (-1 != pPane.LeftSplitId)
				{
					slPaneParent = splitLayout.FindById(pPane.LeftSplitId);
					if (!slPaneParent.IsEmpty())
					{
						slPaneParent.RemovePane(pPane.IdentityId);
					}
				}
				if (-1 != pPane.RightSplitId)
				{
					slPaneParent = splitLayout.FindById(pPane.RightSplitId);
					if (!slPaneParent.IsEmpty())
					{
						slPaneParent.RemovePane(pPane.IdentityId);
					}
				}
				if (-1 != pPane.TopSplitId)
				{
					slPaneParent = splitLayout.FindById(pPane.TopSplitId);
					if (!slPaneParent.IsEmpty())
					{
						slPaneParent.RemovePane(pPane.IdentityId);
					}
				}
				if (-1 != pPane.BottomSplitId)
				{
					slPaneParent = splitLayout.FindById(pPane.BottomSplitId);
					if (!slPaneParent.IsEmpty())
					{
						slPaneParent.RemovePane(pPane.IdentityId);
					}
				}
				splitLayout.UpdateWidths();
				splitLayout.UpdateHeights();
				slVictim = splitLayout.FindForPane(pPane);
			}
		}

		#endregion

		#region UpdateSavedData

		/// <summary>
		/// Copies each pane's current width and height into its saved split data. Nothing is saved
		/// while owner.liveLayout is set.
		/// </summary>
		internal void SaveAllPaneSizes()
		{
			if (owner.liveLayout)
				return;

			int iCount = owner.ToolbarManager.Panes.PaneCount;
			for (int i = 0; i < iCount; i++)
			{
				Pane pPane = owner.ToolbarManager.Panes[i];
				PaneSplits psrSplitData = pPane.SavedSplitData;
				// A width or height of zero or less is not saved, so a collapsed pane keeps its
				// last positive size.
				if (pPane.Width > 0)
				{
					psrSplitData.Width = pPane.Width;
				}
				if (pPane.Height > 0)
				{
					psrSplitData.Height = pPane.Height;
				}
				pPane.SavedSplitData = psrSplitData;
			}
		}

		#endregion

		#endregion

		#region Size Changed

		/// <summary>
		/// Calls SetPaneRect with the new size for each pinned pane from index 1 on that has a
		/// positive width and height.
		/// </summary>
		private void UpdatePinnedPaneRects(Size size)
		{
			int iCount = owner.ToolbarManager.Panes.PaneCount;

			// Only the pinned panes need to be updated,
			// so ignore the first one.
			for (int i = 1; i < iCount; i++)
			{
				Pane pPane = owner.ToolbarManager.Panes[i];
				if (false == pPane.Pinned)
					continue;
				if (pPane.Width <= 0)
					continue;
				if (pPane.Height <= 0)
					continue;
				pPane.SetPaneRect(size.Height, size.Width);
			}
		}

		/// <summary>
		/// After a width change, spreads the top-pinned panes under each vertical split across the
		/// new width. The width to share is the split's width, capped at the old width, plus the
		/// change. The widths of other panes met before the first bottom-pinned pane are taken off
		/// it, and left-pinned ones also push the start offset right. The top-pinned panes, sorted
		/// by the left edge of their left splitter, then go to DistributeTopWidths.
		/// </summary>
		private void ResizeTopPinnedWidths(int iOldWidth, int iNewWidth)
		{
			SplitData slTemp = SplitData.Empty;
			int iSplitCount = splitLayout.Count();
			int iChildCount = 0;
			Pane pPaneChild = null;
			ArrayList alSortedChilds = new ArrayList();
			int iStackChange = 0;
			for (int iSplit = 0; iSplit < iSplitCount; iSplit++)
			{
				slTemp = splitLayout.GetAt(iSplit);
				if (slTemp.IsEmpty() || (slTemp.Orientation == ToolRowMode.SplitHorizontal) ||
					(0 == slTemp.SecondPanes.Count))
				{
					continue;
				}
				int iOldNonPinnedWidth = slTemp.Bounds.Width;
				if (iOldNonPinnedWidth > iOldWidth)
				{
					iOldNonPinnedWidth = iOldWidth;
				}
				// Example: a split 500 wide with an old width of 600 and a new width of 700 gets
				// 500 + 100 = 600 to share. iStackChange below returns the 500 it had before the
				// change.
				iOldNonPinnedWidth += (iNewWidth - iOldWidth);
				iChildCount = slTemp.SecondPanes.Count;
				int iOffset = slTemp.Bounds.Left;
				alSortedChilds.Clear();
				for (int iChild = 0; iChild < iChildCount; iChild++)
				{
					pPaneChild = GetPaneById((int)slTemp.SecondPanes[iChild]);
					if (null == pPaneChild)
						continue;
					if (0 == pPaneChild.IdentityId)
						continue;
					// Found a horizontal child, so abort since this is done elsewhere...
					if (pPaneChild.PinArea == PinAreaTypes.Bottom)
						break;
					if (pPaneChild.PinArea != PinAreaTypes.Top)
					{
						// Found a pinned horizonal child, so what is left here is less
						// space to distribute
						iOldNonPinnedWidth -= pPaneChild.Width;
						if (pPaneChild.PinArea == PinAreaTypes.Left)
						{
							iOffset += pPaneChild.Width;
						}
						continue;
					}
					int iSort = 0;
					// Insertion sort on the left edge of each pane's left splitter. A pane goes
					// before the first one whose splitter lies further right, so panes at equal
					// positions keep the order they arrived in.
					while (iSort < alSortedChilds.Count)
					{
						SplitData slChild1 = splitLayout.FindById(pPaneChild.LeftSplitId);
						SplitData slChild2 = splitLayout.FindById(((Pane)alSortedChilds[iSort]).LeftSplitId);
						if (slChild2.Bounds.Left > slChild1.Bounds.Left)
							break;
						iSort++;
					}
					alSortedChilds.Insert(iSort, pPaneChild);
				}
				if (iOffset < 0)
				{
					iOffset = 0;
				}
				// iStackChange removes the size change again to get the share before the resize.
				// It is passed as the old total, and iOldNonPinnedWidth is passed as the new one.
				iStackChange = iOldNonPinnedWidth -
					(iNewWidth - iOldWidth);
				int iRemainder = iOldNonPinnedWidth;
				if ((iRemainder > 0) && (alSortedChilds.Count > 0))
				{
					DistributeTopWidths(alSortedChilds, iOffset, iOffset, iRemainder,
						iRemainder, iStackChange, iOldNonPinnedWidth);
				}
			}
		}

		/// <summary>
		/// Sets X and width for the panes in al in order, each starting where the previous one
		/// ended. The last pane takes whatever width remains, and the others scale by newWidth /
		/// originalWidth. Example: widths 200 and 300 with an old total of 500 and a new one of 600
		/// become 240 and then the remaining 360. Each pane is marked DimensionAlreadyAdjusted, so
		/// a pane reached again through another split keeps its size.
		/// </summary>
		private void DistributeTopWidths(ArrayList al, int offset, int originalOffset, int remainder,
			int originalRemainder, int originalWidth, int newWidth)
		{
			Pane pPane = al[0] as Pane;
			if (false == pPane.DimensionAlreadyAdjusted)
			{
				pPane.X = offset;
				if (1 == al.Count)
				{
					pPane.Width = remainder;
				}
				else
				{
					// When originalWidth is no more than the pane count, the ratio is not used and
					// the remainder is shared evenly. Any exception from the conversion, such as a
					// result too large for an int, ends this call before the rest of the list is
					// placed.
					if (originalWidth <= al.Count)
					{
						pPane.Width = remainder / al.Count;
					}
					else
					{
						try
						{
							pPane.Width = Convert.ToInt32((Convert.ToSingle(pPane.Width) /
								Convert.ToSingle(originalWidth)) * newWidth);
						}
						catch (Exception)
						{
							return;
						}
					}
					offset += pPane.Width;
					remainder -= pPane.Width;
				}
				pPane.DimensionAlreadyAdjusted = true;
			}
			// The head is removed before recursing, so each call sees the next pane as al[0] and
			// the list passed in is consumed.
			al.RemoveAt(0);
			if (al.Count > 0)
			{
				DistributeTopWidths(al, offset, originalOffset, remainder, originalRemainder,
					originalWidth, newWidth);
			}
			// Once the rest of the list has been placed, this pane's right splitter is followed.
			// Second-side top-pinned panes that are not yet adjusted lead to the panes under their
			// top splitter, which continue from the current offset. Other panes met there reduce
			// both totals, and left-pinned ones also push the offset.
			SplitData slSplit = splitLayout.FindById(pPane.RightSplitId);
			if (!slSplit.IsEmpty())
			{
				ArrayList alChildren = new ArrayList();
				int iChildCount = 0;
				int iChildIndex = 0;
				Pane pPaneChild = null;

				if (slSplit.SecondPanes.Count > 0)
				{
					foreach (int iChild in slSplit.SecondPanes)
					{
						pPaneChild = owner.ToolbarManager.Panes.FindPaneByIdentity(iChild);
						if (pPaneChild.DimensionAlreadyAdjusted)
							continue;
						if (pPaneChild.PinArea != PinAreaTypes.Top)
							continue;
						SplitData slTempSplit = splitLayout.FindById(pPaneChild.TopSplitId);
						iChildCount = slTempSplit.SecondPanes.Count;
						for (iChildIndex = 0; iChildIndex < iChildCount; iChildIndex++)
						{
							pPane = GetPaneById((int)slTempSplit.SecondPanes[iChildIndex]);
							if (null == pPane)
								continue;
							if (0 == pPane.IdentityId)
								continue;
							// Found a horizontal child, so abort since this is done elsewhere...
							if (PinAreaTypes.Bottom == pPane.PinArea)
								break;
							if (pPane.PinArea != PinAreaTypes.Top)
							{
								// Found a pinned horizonal child, so what is left here is less
								// space to distribute
								newWidth -= pPane.Width;
								if (pPane.PinArea == PinAreaTypes.Left)
								{
									offset += pPane.Width;
									remainder -= pPane.Width;
								}
								originalWidth -= pPane.Width;
								continue;
							}
							int iSort = 0;
							while (iSort < alChildren.Count)
							{
								if (((Pane)alChildren[iSort]).Left > pPane.Left)
									break;
								iSort++;
							}
							alChildren.Insert(iSort, pPane);
						}
						if (alChildren.Count > 0)
						{
							DistributeTopWidths(alChildren, offset, originalOffset, remainder, originalRemainder,
								originalWidth, newWidth);
							alChildren.Clear();
						}
					}
				}
				// First-side panes restart from the original offset and remainder. When the first
				// or last pane of a group borders a top-pinned pane that is already adjusted, the
				// group's start or remaining width is taken from the middle of that splitter, so
				// the group meets its neighbour.
				if (slSplit.FirstPanes.Count > 0)
				{
					offset = originalOffset;
					remainder = originalRemainder;
					foreach (int iChild in slSplit.FirstPanes)
					{
						pPaneChild = owner.ToolbarManager.Panes.FindPaneByIdentity(iChild);
						if (pPaneChild.DimensionAlreadyAdjusted)
							continue;
						if (pPaneChild.PinArea != PinAreaTypes.Top)
							continue;
						SplitData slTempSplit = splitLayout.FindById(pPaneChild.TopSplitId);
						iChildCount = slTempSplit.SecondPanes.Count;
						for (iChildIndex = 0; iChildIndex < iChildCount; iChildIndex++)
						{
							pPane = GetPaneById((int)slTempSplit.SecondPanes[iChildIndex]);
							if (null == pPane)
								continue;
							if (0 == pPane.IdentityId)
								continue;
							// Found a horizontal child, so abort since this is done elsewhere...
							if (PinAreaTypes.Bottom == pPane.PinArea)
								break;
							if (pPane.PinArea != PinAreaTypes.Top)
							{
								// Found a pinned horizonal child, so what is left here is less
								// space to distribute
								newWidth -= pPane.Width;
								if (pPane.PinArea == PinAreaTypes.Left)
								{
									offset += pPane.Width;
									remainder -= pPane.Width;
								}
								originalWidth -= pPane.Width;
								continue;
							}
							int iSort = 0;
							while (iSort < alChildren.Count)
							{
                                if (((Pane)alChildren[iSort]).Left > pPane.Left)
									break;
								iSort++;
							}
							alChildren.Insert(iSort, pPane);
						}
						if (alChildren.Count > 0)
						{
							// Only splits with ids above 3 are checked here; the edge splits 0 to
							// 3 never move the group's start or end.
							Pane pFirst = alChildren[0] as Pane;
							SplitData slPaneLeftSplit = splitLayout.FindById(pFirst.LeftSplitId);
							if (slPaneLeftSplit.Id > 3)
							{
								// Check whether there IS a first child.
								Pane pChild = GetPaneById((int)slPaneLeftSplit.FirstPanes[0]);
								if (null != pChild)
								{
									if (PinAreaTypes.Top == pChild.PinArea &&
										pChild.DimensionAlreadyAdjusted)
									{
										offset = slPaneLeftSplit.Left +
											(slPaneLeftSplit.Width / 2);
										remainder -= offset;
									}
								}
							}
							Pane pLast = alChildren[alChildren.Count - 1] as Pane;
							SplitData slPaneRightSplit = splitLayout.FindById(pLast.RightSplitId);
							if (slPaneRightSplit.Id > 3)
							{
								// Check whether there IS a last child.
								Pane pChild = GetPaneById((int)slPaneRightSplit.SecondPanes[0]);
								if (null != pChild)
								{
									if (PinAreaTypes.Top == pChild.PinArea &&
										pChild.DimensionAlreadyAdjusted)
									{
										remainder = slPaneRightSplit.Left +
											(slPaneRightSplit.Width / 2) - offset;
									}
								}
							}
							DistributeTopWidths(alChildren, offset, originalOffset, remainder, originalRemainder,
								originalWidth, newWidth);
							alChildren.Clear();
						}
					}
				}
			}
		}

		/// <summary>
		/// Shifts each docked bottom-pinned pane from index 1 on down by the height change, so a
		/// host 50 pixels taller moves each of them down 50.
		/// </summary>
		private void MoveBottomPinnedPanes(int iOldHeight, int iNewHeight)
		{
			int iCount = owner.ToolbarManager.Panes.PaneCount;
			for (int i = 1; i < iCount; i++)
			{
				Pane pPane = owner.ToolbarManager.Panes[i];
				if (pPane.PaneState != PaneStates.Docked)
					continue;
				if (PinAreaTypes.Bottom != pPane.PinArea)
					continue;
				pPane.Y += (iNewHeight - iOldHeight);
			}
		}

		/// <summary>
		/// Writes each docked top-pinned pane's Y back through its setter without changing the
		/// value, after the width pass has run.
		/// </summary>
		private void RefreshTopPinnedPanes()
		{
			int iCount = owner.ToolbarManager.Panes.PaneCount;
			for (int i = 1; i < iCount; i++)
			{
				Pane pPane = owner.ToolbarManager.Panes[i];
				if (pPane.PaneState != PaneStates.Docked)
					continue;
				if (PinAreaTypes.Top != pPane.PinArea)
					continue;
				pPane.Y = pPane.Y;
			}
		}

		/// <summary>
		/// Shifts each docked right-pinned pane from index 1 on to the right by the width change.
		/// </summary>
		private void MoveRightPinnedPanes(int iOldWidth, int iNewWidth)
		{
			int iCount = owner.ToolbarManager.Panes.PaneCount;
			for (int i = 1; i < iCount; i++)
			{
				Pane pPane = owner.ToolbarManager.Panes[i];
				if (pPane.PaneState != PaneStates.Docked)
					continue;
				if (PinAreaTypes.Right != pPane.PinArea)
					continue;
				pPane.X += (iNewWidth - iOldWidth);
			}
		}

		/// <summary>
		/// Writes each docked left-pinned pane's X back through its setter without changing the
		/// value, after the height pass has run.
		/// </summary>
		private void RefreshLeftPinnedPanes()
		{
			int iCount = owner.ToolbarManager.Panes.PaneCount;
			for (int i = 1; i < iCount; i++)
			{
				Pane pPane = owner.ToolbarManager.Panes[i];
				if (pPane.PaneState != PaneStates.Docked)
					continue;
				if (PinAreaTypes.Left != pPane.PinArea)
					continue;
				pPane.X = pPane.X;
			}
		}

		/// <summary>
		/// Mirror of ResizeTopPinnedWidths for bottom-pinned panes. It reads each vertical split's
		/// first-side panes and stops at the first top-pinned one.
		/// </summary>
		private void ResizeBottomPinnedWidths(int iOldWidth, int iNewWidth)
		{
			SplitData slTemp = SplitData.Empty;
			int iSplitCount = splitLayout.Count();
			int iChildCount = 0;
			Pane pPaneChild = null;
			ArrayList alSortedChilds = new ArrayList();
			int iStackChange = 0;
			for (int iSplit = 0; iSplit < iSplitCount; iSplit++)
			{
				slTemp = splitLayout.GetAt(iSplit);
				if (slTemp.IsEmpty() || (slTemp.Orientation == ToolRowMode.SplitHorizontal) ||
					(0 == slTemp.FirstPanes.Count))
				{
					continue;
				}
				int iOldNonPinnedWidth = slTemp.Bounds.Width;
				if (iOldNonPinnedWidth > iOldWidth)
				{
					iOldNonPinnedWidth = iOldWidth;
				}
				iChildCount = slTemp.FirstPanes.Count;
				int iOffset = slTemp.Bounds.Left;
				iOldNonPinnedWidth += (iNewWidth - iOldWidth);
				alSortedChilds.Clear();
				for (int iChild = 0; iChild < iChildCount; iChild++)
				{
					pPaneChild = GetPaneById((int)slTemp.FirstPanes[iChild]);
					if (null == pPaneChild)
						continue;
					if (0 == pPaneChild.IdentityId)
						continue;
					// Found a horizontal child, so abort since this is done elsewhere...
					if (pPaneChild.PinArea == PinAreaTypes.Top)
						break;
					if (pPaneChild.PinArea != PinAreaTypes.Bottom)
					{
						// Found a pinned horizonal child, so what is left here is less
						// space to distribute
						iOldNonPinnedWidth -= pPaneChild.Width;
						if (pPaneChild.PinArea == PinAreaTypes.Left)
						{
							iOffset += pPaneChild.Width;
						}
						continue;
					}
					int iSort = 0;
					while (iSort < alSortedChilds.Count)
					{
						SplitData slChild1 = splitLayout.FindById(pPaneChild.LeftSplitId);
						SplitData slChild2 = splitLayout.FindById(((Pane)alSortedChilds[iSort]).LeftSplitId);
						if (slChild2.Bounds.Left > slChild1.Bounds.Left)
							break;
						iSort++;
					}
					alSortedChilds.Insert(iSort, pPaneChild);
				}
				if (iOffset < 0)
				{
					iOffset = 0;
				}
				iStackChange = iOldNonPinnedWidth -
					(iNewWidth - iOldWidth);
				int iRemainder = iOldNonPinnedWidth;
				if ((iRemainder > 0) && (alSortedChilds.Count > 0))
				{
					DistributeBottomWidths(alSortedChilds, iOffset, iOffset, iRemainder,
						iRemainder, iStackChange, iOldNonPinnedWidth);
				}
			}
		}

		/// <summary>
		/// Bottom-pinned counterpart of DistributeTopWidths. It follows each pane's right splitter
		/// to the panes listed first-side under the bottom splitters of bottom-pinned neighbours.
		/// </summary>
		private void DistributeBottomWidths(ArrayList al, int offset,
			int originalOffset, int remainder, int originalRemainder,
			int originalWidth, int newWidth)
		{
			Pane pPane = al[0] as Pane;
			if (false == pPane.DimensionAlreadyAdjusted)
			{
				pPane.X = offset;
				if (1 == al.Count)
				{
					pPane.Width = remainder;
				}
				else
				{
					if (originalWidth <= al.Count)
					{
						pPane.Width = remainder / al.Count;
					}
					else
					{
						try
						{
							pPane.Width = Convert.ToInt32((Convert.ToSingle(pPane.Width) /
								Convert.ToSingle(originalWidth)) * newWidth);
						}
						catch (Exception)
						{
							return;
						}
					}
					offset += pPane.Width;
					remainder -= pPane.Width;
				}
				pPane.DimensionAlreadyAdjusted = true;
			}
			al.RemoveAt(0);
			if (al.Count > 0)
			{
				DistributeBottomWidths(al, offset, originalOffset, remainder,
					originalRemainder, originalWidth, newWidth);
			}
			SplitData slSplit = splitLayout.FindById(pPane.RightSplitId);
			if (!slSplit.IsEmpty())
			{
				ArrayList alChildren = new ArrayList();
				int iChildCount = 0;
				int iChildIndex = 0;
				Pane pPaneChild = null;

				if (slSplit.SecondPanes.Count > 0)
				{
					foreach (int iChild in slSplit.SecondPanes)
					{
						pPaneChild = owner.ToolbarManager.Panes.FindPaneByIdentity(iChild);
						if (pPaneChild.DimensionAlreadyAdjusted)
							continue;
						if (pPaneChild.PinArea != PinAreaTypes.Bottom)
							continue;
						SplitData slTempSplit = splitLayout.FindById(pPaneChild.BottomSplitId);
						iChildCount = slTempSplit.FirstPanes.Count;
						for (iChildIndex = 0; iChildIndex < iChildCount; iChildIndex++)
						{
							pPane = GetPaneById((int)slTempSplit.FirstPanes[iChildIndex]);
							if (null == pPane)
								continue;
							if (0 == pPane.IdentityId)
								continue;
							// Found a horizontal child, so abort since this is done elsewhere...
							if (PinAreaTypes.Top == pPane.PinArea)
								break;
							if (pPane.PinArea != PinAreaTypes.Bottom)
							{
								// Found a pinned horizonal child, so what is left here is less
								// space to distribute
								newWidth -= pPane.Width;
								if (pPane.PinArea == PinAreaTypes.Left)
								{
									offset += pPane.Width;
									remainder -= pPane.Width;
								}
								originalWidth -= pPane.Width;
								continue;
							}
							int iSort = 0;
							while (iSort < alChildren.Count)
							{
                                if (((Pane)alChildren[iSort]).Left > pPane.Left)
									break;
								iSort++;
							}
							alChildren.Insert(iSort, pPane);
						}
						if (alChildren.Count > 0)
						{
							DistributeBottomWidths(alChildren, offset, originalOffset, remainder, originalRemainder,
								originalWidth, newWidth);
							alChildren.Clear();
						}
					}
				}
				if (slSplit.FirstPanes.Count > 0)
				{
					offset = originalOffset;
					remainder = originalRemainder;
					foreach (int iChild in slSplit.FirstPanes)
					{
						pPaneChild = owner.ToolbarManager.Panes.FindPaneByIdentity(iChild);
						if (pPaneChild.DimensionAlreadyAdjusted)
							continue;
						if (pPaneChild.PinArea != PinAreaTypes.Bottom)
							continue;
						SplitData slTempSplit = splitLayout.FindById(pPaneChild.BottomSplitId);
						iChildCount = slTempSplit.FirstPanes.Count;
						for (iChildIndex = 0; iChildIndex < iChildCount; iChildIndex++)
						{
							pPane = GetPaneById((int)slTempSplit.FirstPanes[iChildIndex]);
							if (null == pPane)
								continue;
							if (0 == pPane.IdentityId)
								continue;
							// Found a horizontal child, so abort since this is done elsewhere...
							if (PinAreaTypes.Top == pPane.PinArea)
								break;
							if (pPane.PinArea != PinAreaTypes.Bottom)
							{
								// Found a pinned horizonal child, so what is left here is less
								// space to distribute
								newWidth -= pPane.Width;
								if (pPane.PinArea == PinAreaTypes.Left)
								{
									offset += pPane.Width;
									remainder -= pPane.Width;
								}
								originalWidth -= pPane.Width;
								continue;
							}
							int iSort = 0;
							while (iSort < alChildren.Count)
							{
                                if (((Pane)alChildren[iSort]).Left > pPane.Left)
									break;
								iSort++;
							}
							alChildren.Insert(iSort, pPane);
						}
						if (alChildren.Count > 0)
						{
							Pane pFirst = alChildren[0] as Pane;
							SplitData slPaneLeftSplit = splitLayout.FindById(pFirst.LeftSplitId);
							if (slPaneLeftSplit.Id > 3)
							{
								// Check whether there IS a first child.
								Pane pChild = GetPaneById((int)slPaneLeftSplit.FirstPanes[0]);
								if (null != pChild)
								{
									if (PinAreaTypes.Bottom == pChild.PinArea &&
										pChild.DimensionAlreadyAdjusted)
									{
										offset = slPaneLeftSplit.Left +
											(slPaneLeftSplit.Width / 2);
										remainder -= offset;
									}
								}
							}
							Pane pLast = alChildren[alChildren.Count - 1] as Pane;
							SplitData slPaneRightSplit = splitLayout.FindById(pLast.RightSplitId);
							if (slPaneRightSplit.Id > 3)
							{
								// Check whether there IS a last child.
								Pane pChild = GetPaneById((int)slPaneRightSplit.SecondPanes[0]);
								if (null != pChild)
								{
									if (PinAreaTypes.Bottom == pChild.PinArea &&
										pChild.DimensionAlreadyAdjusted)
									{
										remainder = slPaneRightSplit.Left +
											(slPaneRightSplit.Width / 2) - offset;
									}
								}
							}
							DistributeBottomWidths(alChildren, offset, originalOffset, remainder, originalRemainder,
								originalWidth, newWidth);
							alChildren.Clear();
						}
					}
				}
			}
		}

		/// <summary>
		/// Height counterpart of the width passes for right-pinned panes. For each horizontal split
		/// with first-side panes, the capped old height plus the change is shared among the
		/// right-pinned panes, sorted by the top of their top splitter. The heights of other panes
		/// met before the first left-pinned one are taken off that share, and top-pinned ones also
		/// push the start offset down.
		/// </summary>
		private void ResizeRightPinnedHeights(int iOldHeight, int iNewHeight)
		{
			SplitData slTemp = SplitData.Empty;
			int iSplitCount = splitLayout.Count();
			int iChildCount = 0;
			Pane pPaneChild = null;
			ArrayList alSortedChilds = new ArrayList();
			int iStackChange = 0;
			for (int iSplit = 0; iSplit < iSplitCount; iSplit++)
			{
				slTemp = splitLayout.GetAt(iSplit);
				if (slTemp.IsEmpty() || (ToolRowMode.SplitVertical == slTemp.Orientation) ||
					(0 == slTemp.FirstPanes.Count))
				{
					continue;
				}
				int iOldNonPinnedHeight = slTemp.Bounds.Height;
				if (iOldNonPinnedHeight > iOldHeight)
				{
					iOldNonPinnedHeight = iOldHeight;
				}
				iOldNonPinnedHeight += (iNewHeight - iOldHeight);
				iChildCount = slTemp.FirstPanes.Count;
				int iOffset = slTemp.Bounds.Top;
				alSortedChilds.Clear();
				for (int iChild = 0; iChild < iChildCount; iChild++)
				{
					pPaneChild = GetPaneById((int)slTemp.FirstPanes[iChild]);
					if (null == pPaneChild)
						continue;
					if (0 == pPaneChild.IdentityId)
						continue;
					// Found a vertical child, so abort since this is done elsewhere...
					if (pPaneChild.PinArea == PinAreaTypes.Left)
						break;
					if (pPaneChild.PinArea != PinAreaTypes.Right)
					{
						// Found a pinned vertical child, so what is left here is less
						// space to distribute
						iOldNonPinnedHeight -= pPaneChild.Height;
						if (pPaneChild.PinArea == PinAreaTypes.Top)
						{
							iOffset += pPaneChild.Height;
						}
						continue;
					}
					int iSort = 0;
					while (iSort < alSortedChilds.Count)
					{
						SplitData slChild1 = splitLayout.FindById(pPaneChild.TopSplitId);
						SplitData slChild2 = splitLayout.FindById(((Pane)alSortedChilds[iSort]).TopSplitId);
						if (slChild2.Bounds.Top > slChild1.Bounds.Top)
							break;
						iSort++;
					}
					alSortedChilds.Insert(iSort, pPaneChild);
				}
				if (iOffset < 0)
				{
					iOffset = 0;
				}
				iStackChange = iOldNonPinnedHeight -
					(iNewHeight - iOldHeight);
				int iRemainder = iOldNonPinnedHeight;
				if ((iRemainder > 0) && (alSortedChilds.Count > 0))
				{
					DistributeRightHeights(alSortedChilds, iOffset, iOffset, iRemainder,
						iRemainder, iStackChange, iOldNonPinnedHeight);
				}
			}
		}

		/// <summary>
		/// Sets Y and height along a list of right-pinned panes, in the same way
		/// DistributeTopWidths sets X and width. It then follows each pane's bottom splitter to the
		/// panes under the right splitters of right-pinned neighbours.
		/// </summary>
		private void DistributeRightHeights(ArrayList al, int offset, int originalOffset, int remainder,
			int originalRemainder, int originalHeight, int newHeight)
		{
			Pane pPane = al[0] as Pane;
			if (false == pPane.DimensionAlreadyAdjusted)
			{
				pPane.Y = offset;
				if (1 == al.Count)
				{
					pPane.Height = remainder;
				}
				else
				{
					if (originalHeight <= al.Count)
					{
						pPane.Height = remainder / al.Count;
					}
					else
					{
						try
						{
							pPane.Height = Convert.ToInt32((Convert.ToSingle(pPane.Height) /
								Convert.ToSingle(originalHeight)) * newHeight);
						}
						catch (Exception)
						{
							return;
						}
					}
					offset += pPane.Height;
					remainder -= pPane.Height;
				}
				pPane.DimensionAlreadyAdjusted = true;
			}
			al.RemoveAt(0);
			if (al.Count > 0)
			{
				DistributeRightHeights(al, offset, originalOffset, remainder, originalRemainder,
					originalHeight, newHeight);
			}
			SplitData slSplit = splitLayout.FindById(pPane.BottomSplitId);
			if (!slSplit.IsEmpty())
			{
				ArrayList alChildren = new ArrayList();
				int iChildCount = 0;
				int iChildIndex = 0;
				Pane pPaneChild = null;
				if (slSplit.SecondPanes.Count > 0)
				{
					foreach (int iChild in slSplit.SecondPanes)
					{
						pPaneChild = owner.ToolbarManager.Panes.FindPaneByIdentity(iChild);
						if (pPaneChild.DimensionAlreadyAdjusted)
							continue;
						if (pPaneChild.PinArea != PinAreaTypes.Right)
							continue;
						SplitData slTempSplit = splitLayout.FindById(pPaneChild.RightSplitId);
						iChildCount = slTempSplit.FirstPanes.Count;
						for (iChildIndex = 0; iChildIndex < iChildCount; iChildIndex++)
						{
							pPane = GetPaneById((int)slTempSplit.FirstPanes[iChildIndex]);
							if (null == pPane)
								continue;
							if (0 == pPane.IdentityId)
								continue;
							// Found a vertical child, so abort since this is done elsewhere...
							if (PinAreaTypes.Left == pPane.PinArea)
								break;
							if (pPane.PinArea != PinAreaTypes.Right)
							{
								// Found a pinned vertical child, so what is left here is less
								// space to distribute
								newHeight -= pPane.Height;
								if (pPane.PinArea == PinAreaTypes.Top)
								{
									offset += pPane.Height;
									remainder -= pPane.Height;
								}
								originalHeight -= pPane.Height;
								continue;
							}
							int iSort = 0;
							while (iSort < alChildren.Count)
							{
								if (((Pane)alChildren[iSort]).Top > pPane.Top)
									break;
								iSort++;
							}
							alChildren.Insert(iSort, pPane);
						}
						if (alChildren.Count > 0)
						{
							DistributeRightHeights(alChildren, offset, originalOffset, remainder, originalRemainder,
								originalHeight, newHeight);
							alChildren.Clear();
						}
					}
				}
				if (slSplit.FirstPanes.Count > 0)
				{
					offset = originalOffset;
					remainder = originalRemainder;
					foreach (int iChild in slSplit.FirstPanes)
					{
						pPaneChild = owner.ToolbarManager.Panes.FindPaneByIdentity(iChild);
						if (pPaneChild.DimensionAlreadyAdjusted)
							continue;
						if (pPaneChild.PinArea != PinAreaTypes.Right)
							continue;
						SplitData slTempSplit = splitLayout.FindById(pPaneChild.RightSplitId);
						iChildCount = slTempSplit.FirstPanes.Count;
						for (iChildIndex = 0; iChildIndex < iChildCount; iChildIndex++)
						{
							pPane = GetPaneById((int)slTempSplit.FirstPanes[iChildIndex]);
							if (null == pPane)
								continue;
							if (0 == pPane.IdentityId)
								continue;
							// Found a vertical child, so abort since this is done elsewhere...
							if (PinAreaTypes.Left == pPane.PinArea)
								break;
							if (pPane.PinArea != PinAreaTypes.Right)
							{
								// Found a pinned vertical child, so what is left here is less
								// space to distribute
								newHeight -= pPane.Height;
								if (pPane.PinArea == PinAreaTypes.Top)
								{
									offset += pPane.Height;
									remainder -= pPane.Height;
								}
								originalHeight -= pPane.Height;
								continue;
							}
							int iSort = 0;
							while (iSort < alChildren.Count)
							{
								if (((Pane)alChildren[iSort]).Top > pPane.Top)
									break;
								iSort++;
							}
							alChildren.Insert(iSort, pPane);
						}
						if (alChildren.Count > 0)
						{
							Pane pFirst = alChildren[0] as Pane;
							SplitData slPaneTopSplit = splitLayout.FindById(pFirst.TopSplitId);
							if (slPaneTopSplit.Id > 3)
							{
								// Check whether there IS a first child.
								Pane pChild = GetPaneById((int)slPaneTopSplit.FirstPanes[0]);
								if (null != pChild)
								{
									if (PinAreaTypes.Right == pChild.PinArea &&
										pChild.DimensionAlreadyAdjusted)
									{
										offset = slPaneTopSplit.Top +
											(slPaneTopSplit.Height / 2);
										remainder -= offset;
									}
								}
							}
							Pane pLast = alChildren[alChildren.Count - 1] as Pane;
							SplitData slPaneBottomSplit = splitLayout.FindById(pLast.BottomSplitId);
							if (slPaneBottomSplit.Id > 3)
							{
								// Check whether there IS a last child.
								Pane pChild = GetPaneById((int)slPaneBottomSplit.SecondPanes[0]);
								if (null != pChild)
								{
									if (PinAreaTypes.Right == pChild.PinArea &&
										pChild.DimensionAlreadyAdjusted)
									{
										remainder = slPaneBottomSplit.Top +
											(slPaneBottomSplit.Height / 2);
									}
								}
							}
							DistributeRightHeights(alChildren, offset, originalOffset, remainder, originalRemainder,
								originalHeight, newHeight);
							alChildren.Clear();
						}
					}
				}
			}
		}

		/// <summary>
		/// Same as ResizeRightPinnedHeights for left-pinned panes. It reads each horizontal split's
		/// second side and stops at the first right-pinned pane.
		/// </summary>
		private void ResizeLeftPinnedHeights(int iOldHeight, int iNewHeight)
		{
			SplitData slTemp = SplitData.Empty;
			int iSplitCount = splitLayout.Count();
			int iChildCount = 0;
			Pane pPaneChild = null;
			ArrayList alSortedChilds = new ArrayList();
			int iStackChange = 0;
			for (int iSplit = 0; iSplit < iSplitCount; iSplit++)
			{
				slTemp = splitLayout.GetAt(iSplit);
				if (slTemp.IsEmpty() || ToolRowMode.SplitVertical == slTemp.Orientation ||
					0 == slTemp.SecondPanes.Count)
				{
					continue;
				}
				int iOldNonPinnedHeight = slTemp.Bounds.Height;
				if (iOldNonPinnedHeight > iOldHeight)
				{
					iOldNonPinnedHeight = iOldHeight;
				}
				iOldNonPinnedHeight += (iNewHeight - iOldHeight);
				iChildCount = slTemp.SecondPanes.Count;
				int iOffset = slTemp.Bounds.Top;
				alSortedChilds.Clear();
				for (int iChild = 0; iChild < iChildCount; iChild++)
				{
					pPaneChild = GetPaneById((int)slTemp.SecondPanes[iChild]);
					if (null == pPaneChild)
						continue;
					if (0 == pPaneChild.IdentityId)
						continue;
					// Found a vertical child, so abort since this is done elsewhere...
					if (pPaneChild.PinArea == PinAreaTypes.Right)
						break;
					if (pPaneChild.PinArea != PinAreaTypes.Left)
					{
						// Found a pinned vertical child, so what is left here is less
						// space to distribute
						iOldNonPinnedHeight -= pPaneChild.Height;
						if (pPaneChild.PinArea == PinAreaTypes.Top)
						{
							iOffset += pPaneChild.Height;
						}
						continue;
					}
					int iSort = 0;
					while (iSort < alSortedChilds.Count)
					{
						SplitData slChild1 = splitLayout.FindById(pPaneChild.TopSplitId);
						SplitData slChild2 = splitLayout.FindById(((Pane)alSortedChilds[iSort]).TopSplitId);
						if (slChild2.Bounds.Top > slChild1.Bounds.Top)
							break;
						iSort++;
					}
					alSortedChilds.Insert(iSort, pPaneChild);
				}
				if (iOffset < 0)
				{
					iOffset = 0;
				}
				iStackChange = iOldNonPinnedHeight -
					(iNewHeight - iOldHeight);
				int iRemainder = iOldNonPinnedHeight;
				if ((iRemainder > 0) && (alSortedChilds.Count > 0))
				{
					DistributeLeftHeights(alSortedChilds, iOffset, iRemainder,
						iStackChange, iOldNonPinnedHeight);
				}
			}
		}

		/// <summary>
		/// Left-pinned counterpart of DistributeRightHeights with a shorter parameter list. There
		/// is no original offset or remainder, so other panes met under a splitter push the offset
		/// without changing the remainder.
		/// </summary>
		private void DistributeLeftHeights(ArrayList al, int offset,
			int remainder, int originalHeight, int newHeight)
		{
			Pane pPane = al[0] as Pane;
			// Kept because pPane is reused as a loop variable below. The first-side branch starts
			// its children at this pane's Y and height.
			Pane pFirstPane = pPane;
			if (false == pPane.DimensionAlreadyAdjusted)
			{
				pPane.Y = offset;
				if (1 == al.Count)
				{
					pPane.Height = remainder;
				}
				else
				{
					if (originalHeight <= al.Count)
					{
						pPane.Height = remainder / al.Count;
					}
					else
					{
						try
						{
							pPane.Height = Convert.ToInt32((Convert.ToSingle(pPane.Height) /
								Convert.ToSingle(originalHeight)) * newHeight);
						}
						catch (Exception)
						{
							return;
						}
					}
					offset += pPane.Height;
					remainder -= pPane.Height;
				}
				pPane.DimensionAlreadyAdjusted = true;
			}
			al.RemoveAt(0);
			if (al.Count > 0)
			{
				DistributeLeftHeights(al, offset, remainder, originalHeight, newHeight);
			}
			SplitData slSplit = splitLayout.FindById(pPane.BottomSplitId);
			if (!slSplit.IsEmpty())
			{
				ArrayList alChildren = new ArrayList();
				int iChildCount = 0;
				int iChildIndex = 0;
				Pane pPaneChild = null;

				if (slSplit.SecondPanes.Count > 0)
				{
					foreach (int iChild in slSplit.SecondPanes)
					{
						pPaneChild = owner.ToolbarManager.Panes.FindPaneByIdentity(iChild);
						if (pPaneChild.DimensionAlreadyAdjusted)
							continue;
						if (pPaneChild.PinArea != PinAreaTypes.Left)
							continue;
						SplitData slTempSplit = splitLayout.FindById(pPaneChild.LeftSplitId);
						iChildCount = slTempSplit.SecondPanes.Count;
						for (iChildIndex = 0; iChildIndex < iChildCount; iChildIndex++)
						{
							pPane = GetPaneById((int)slTempSplit.SecondPanes[iChildIndex]);
							if (null == pPane)
								continue;
							if (0 == pPane.IdentityId)
								continue;
							// Found a vertical child, so abort since this is done elsewhere...
							if (PinAreaTypes.Right == pPane.PinArea)
								break;
							if (pPane.PinArea != PinAreaTypes.Left)
							{
								// Found a pinned vertical child, so what is left here is less
								// space to distribute
								newHeight -= pPane.Height;
								if (pPane.PinArea == PinAreaTypes.Top)
								{
									offset += pPane.Height;
								}
								continue;
							}
							int iSort = 0;
							while (iSort < alChildren.Count)
							{
								if (((Pane)alChildren[iSort]).Top > pPane.Top)
									break;
								iSort++;
							}
							alChildren.Insert(iSort, pPane);
						}
						if (alChildren.Count > 0)
						{
							DistributeLeftHeights(alChildren, offset, remainder, originalHeight, newHeight);
							alChildren.Clear();
						}
					}
				}
				if (slSplit.FirstPanes.Count > 0)
				{
					foreach (int iChild in slSplit.FirstPanes)
					{
						pPaneChild = owner.ToolbarManager.Panes.FindPaneByIdentity(iChild);
						if (pPaneChild.DimensionAlreadyAdjusted)
							continue;
						if (pPaneChild.PinArea != PinAreaTypes.Right)
							continue;
						SplitData slTempSplit = splitLayout.FindById(pPaneChild.LeftSplitId);
						iChildCount = slTempSplit.SecondPanes.Count;
						for (iChildIndex = 0; iChildIndex < iChildCount; iChildIndex++)
						{
							pPane = GetPaneById((int)slTempSplit.SecondPanes[iChildIndex]);
							if (null == pPane)
								continue;
							if (0 == pPane.IdentityId)
								continue;
							// Found a vertical child, so abort since this is done elsewhere...
							if (PinAreaTypes.Right == pPane.PinArea)
								break;
							if (pPane.PinArea != PinAreaTypes.Left)
							{
								// Found a pinned vertical child, so what is left here is less
								// space to distribute
								newHeight -= pPane.Height;
								if (pPane.PinArea == PinAreaTypes.Top)
								{
									offset += pPane.Height;
								}
								continue;
							}
							int iSort = 0;
							while (iSort < alChildren.Count)
							{
								if (((Pane)alChildren[iSort]).Top > pPane.Top)
									break;
								iSort++;
							}
							alChildren.Insert(iSort, pPane);
						}
						if (alChildren.Count > 0)
						{
							DistributeLeftHeights(alChildren, pFirstPane.Y, pFirstPane.Height,
								originalHeight, newHeight);
							alChildren.Clear();
						}
					}
				}
			}
		}

		#endregion Size Changed

		#region Non_Pinned Panes

		/// <summary>
		/// Lays the panes out again after the host area changes from szPrev to szNew. The client
		/// pane at index 0 is handled first, and its width and height become the new size minus the
		/// pinned space on each side. Every other pane's DimensionAlreadyAdjusted flag is then
		/// cleared, so each Distribute pass can change a pane once.
		/// </summary>
		internal void OnClientSizeChanged(Size szPrev, Size szNew)
		{
			int iPrevHeight = szPrev.Height;
			int iNewHeight = szNew.Height;
			int iPrevWidth = szPrev.Width;
			int iNewWidth = szNew.Width;
			Pane pInit;
			int iPaneCount = owner.ToolbarManager.Panes.PaneCount;
			bool bMdiConatiner = (owner.ToolbarManager.EzMdiContainer &&
				!owner.ToolbarManager.DesignTimeMode);
			if (iPaneCount >= 1)
			{
				pInit = owner.ToolbarManager.Panes[0];
				// A client pane that is disposed or being disposed is left untouched.
				if (!pInit.IsDisposed && !pInit.Disposing)
				{
					if (iPaneCount == 1)
					{
						// In run-time MDI container mode the client pane is only brought to the
						// front. Otherwise it is moved to the origin when alone, or past the left
						// and top pinned space when other panes exist.
						if (bMdiConatiner)
						{
							// The container/parent will resize the ClientPane
							pInit.BringToFront();
						}
						else
						{
							pInit.X = 0;
							pInit.Y = 0;
						}
					}
					else
					{
						if (bMdiConatiner)
						{
							// The container/parent will resize the ClientPane
							pInit.BringToFront();
						}
						else
						{
							// X is set first, measured at the pane's current Y, and Y is then
							// measured at the new X. Example: 200 pixels pinned on the left and 80
							// pinned at the top move the pane to (200, 80).
							pInit.X = GetPinnedSpaceAtCoord(PinAreaTypes.Left, pInit.Y,
								pInit.LeftSplitId, true);
							pInit.Y = GetPinnedSpaceAtCoord(PinAreaTypes.Top, pInit.X, -1, false);
						}
					}
                    // Example: a new width of 1000 with 200 pinned on the left and 150 on the
                    // right gives a client width of 650. The height follows the same way from the
                    // top and bottom pinned space.
                    pInit.Width = szNew.Width - 
						(GetPinnedSpaceAtCoord(PinAreaTypes.Left, pInit.Y, pInit.LeftSplitId, true) +
						GetPinnedSpaceAtCoord(PinAreaTypes.Right, pInit.Y, -1, true));
                    pInit.Height = szNew.Height - 
						(GetPinnedSpaceAtCoord(PinAreaTypes.Top, pInit.X, -1, false) +
						GetPinnedSpaceAtCoord(PinAreaTypes.Bottom, pInit.X, -1, false));
					pInit.SetPaneRect(owner.DockBounds.Height, owner.DockBounds.Width);
					if (pInit.SelectedToolWindow != null)
					{
						pInit.SelectedToolWindow.UpdateWindow();
					}
					// The client pane is flagged as adjusted, so the Distribute passes leave it
					// alone.
					pInit.DimensionAlreadyAdjusted = true;
				}
			}
			int iCount;
			for (iCount = 1; iCount < iPaneCount; iCount++)
			{
				Pane pane = owner.ToolbarManager.Panes[iCount];
				if (pane != null)
				{
					if (pane.IsDisposed || pane.Disposing)
						continue;
					pane.DimensionAlreadyAdjusted = false;
				}
			}
			// Top and bottom widths are shared out before bottom panes move by the height change,
			// and left and right heights before right panes move by the width change. Pinned
			// rectangles are refreshed next, split bounds are recalculated once every pane has its
			// final rectangle, and sizes are saved last.
			ResizeTopPinnedWidths(iPrevWidth, iNewWidth);
			RefreshTopPinnedPanes();
			ResizeBottomPinnedWidths(iPrevWidth, iNewWidth);
			MoveBottomPinnedPanes(iPrevHeight, iNewHeight);
			ResizeLeftPinnedHeights(iPrevHeight, iNewHeight);
			RefreshLeftPinnedPanes();
			ResizeRightPinnedHeights(iPrevHeight, iNewHeight);
			MoveRightPinnedPanes(iPrevWidth, iNewWidth);
			UpdatePinnedPaneRects(szNew);
			splitLayout.RecalculateBounds();
			SaveAllPaneSizes();
		}

		#endregion Non_Pinned Panes

		#region Percent OLD Split...

		/// <summary>
		/// Corrects rounding among the first-side panes of a split. Their PercentHeight values are
		/// subtracted from 100, and when the result is off by more than 1 the last pane takes the
		/// whole difference, but only if it is pinned right. Example: 30, 30 and 35 leave 5, so the
		/// last pane becomes 40.
		/// </summary>
		internal void AdjustRightPercentHeight(SplitData split)
		{
			Pane pn = null;
			float flTotal = 100;
			foreach (int id in split.FirstPanes)
			{
				pn = GetPaneById(id);
				flTotal -= pn.PercentHeight;
			}
			if (flTotal > 1 || flTotal < -1)
			{
				if (null != pn)
				{
					if (PinAreaTypes.Right == pn.PinArea)
					{
						pn.PercentHeight += flTotal;
					}
				}
			}
		}

		/// <summary>
		/// Same for the second side with left-pinned panes, except the difference is divided by the
		/// number of left-pinned panes before it is added to the last one. Example: 20, 20 and 50,
		/// all pinned left, leave 10, so the last pane gains 10 / 3.
		/// </summary>
		internal void AdjustLeftPercentHeight(SplitData split)
		{
			Pane pn = null;
			float flTotal = 100;
			int iPinCount = 0;
			foreach (int id in split.SecondPanes)
			{
				pn = GetPaneById(id);
				flTotal -= pn.PercentHeight;
				if (PinAreaTypes.Left == pn.PinArea)
					iPinCount++;
			}
			if (flTotal > 1 || flTotal < -1)
			{
				if (null != pn)
				{
					if (PinAreaTypes.Left == pn.PinArea)
					{
						pn.PercentHeight += flTotal / iPinCount;
					}
				}
			}
		}

		/// <summary>
		/// Width version for a split's first-side panes, applied only when the last pane is pinned
		/// to the bottom.
		/// </summary>
		internal void AdjustBottomPercentWidth(SplitData split)
		{
			Pane pn = null;
			float flTotal = 100;
			foreach (int id in split.FirstPanes)
			{
				pn = GetPaneById(id);
				flTotal -= pn.PercentWidth;
			}
			if (flTotal > 1 || flTotal < -1)
			{
				if (null != pn)
				{
					if (PinAreaTypes.Bottom == pn.PinArea)
					{
						pn.PercentWidth += flTotal;
					}
				}
			}
		}

		/// <summary>
		/// Width version for a split's second-side panes, applied only when the last pane is pinned
		/// to the top.
		/// </summary>
		internal void AdjustTopPercentWidth(SplitData split)
		{
			Pane pn = null;
			float flTotal = 100;
			foreach (int id in split.SecondPanes)
			{
				pn = GetPaneById(id);
				flTotal -= pn.PercentWidth;
			}
			if (flTotal > 1 || flTotal < -1)
			{
				if (null != pn)
				{
					if (PinAreaTypes.Top == pn.PinArea)
					{
						pn.PercentWidth += flTotal;
					}
				}
			}
		}

		#endregion Percent OLD Split...

		#region Percentage based Dimension...

		#region Pinned Panes ~ Percentage based Dimension

		/// <summary>
		/// Rescales one pinned pane for a host height change. Left and right panes scale their
		/// height and offset within the range left between the top and bottom pinned space at their
		/// X. Example: old 400, new 500, and 50 pinned at top and bottom turn a range of 300 into
		/// 400, height 150 into 200, and Y 125 into 50 + 0.25 * 400 = 150. Top and bottom panes
		/// only convert their percent Y and height to the new height.
		/// </summary>
		private void ResizePinnedHeight(int iOldBeginHeight, int iNewBeginHeight, Pane pane)
		{
			// Making sure no "Divide By Zero" issue.
			int iOldHeight = iOldBeginHeight;
			int iNewHeight = iNewBeginHeight;
			// Zero heights are replaced by 1 for the percent conversions. The unmodified heights
			// are still used for the pinned ranges.
			if (iOldHeight == 0)
				iOldHeight = 1;
			if (iNewHeight == 0)
				iNewHeight = 1;

			float flScale = iNewHeight;
			if (iNewHeight == 0)
			{
				flScale = iOldHeight;
			}
			else
			{
				if (iOldHeight != 0)
				{
					flScale /= iOldHeight;
				}
			}
			if (flScale == 0)
				return;
			RectangleF flRect = pane.RectPercent;
			if (pane.PinArea == PinAreaTypes.Left ||
				pane.PinArea == PinAreaTypes.Right)
			{
				int iTop = SumPinnedExtent(PinAreaTypes.Top, pane.X);
				int iBottom = SumPinnedExtent(PinAreaTypes.Bottom, pane.X);
				int iOldPinnedRange = iOldBeginHeight - (iTop + iBottom);
				float flHeightRatio = ((Convert.ToSingle(pane.Height) / Convert.ToSingle(iOldPinnedRange)));
				int iNewPinnedRange = iNewBeginHeight - (iTop + iBottom);
				int iNewPaneHeight = Convert.ToInt32((iNewPinnedRange * flHeightRatio));
				pane.Height = iNewPaneHeight;
				float flOffsetRatio = (Convert.ToSingle(pane.Y) - Convert.ToSingle(iTop)) /
					Convert.ToSingle(iOldPinnedRange);
				pane.Y = Convert.ToInt32(iNewPinnedRange * flOffsetRatio) + iTop;
				// The width argument is the pixel width at which the pane's current percent width
				// is exact. For example, a pane 200 wide at 25 percent gives 800.
				pane.SetPaneRect(iNewBeginHeight,
                    Convert.ToInt32((1 / (flRect.Width / 100)) * pane.Width));
				return;
			}
			if (PinAreaTypes.Bottom == pane.PinArea)
			{
				// Bottom panes keep their distance from the bottom. Y at 75 percent of 400 is 300,
				// and adding the 100-pixel change gives 400, which is 80 percent of 500. A height
				// of 25 percent, 100 pixels, becomes 20 percent.
				float flData = flRect.Y * iOldHeight;
				flData /= 100;
				flData += (iNewHeight - iOldHeight);
				if (0 != iNewHeight)
					flData /= iNewHeight;
				flData *= 100;
				flRect.Y = flData;

				flData = flRect.Height * iOldHeight;
				flData /= 100;
				if (0 != iNewHeight)
					flData /= iNewHeight;
				flData *= 100;
				flRect.Height = flData;

				pane.RectPercent = flRect;
			}
			else
				if (PinAreaTypes.Top == pane.PinArea)
			{
				// Top panes keep their pixel Y and height; only the percentages are rescaled to
				// the new height.
				float flData = flRect.Y * iOldHeight;
				flData /= 100;
				if (0 != iNewHeight)
					flData /= iNewHeight;
				flData *= 100;
				flRect.Y = flData;

				flData = flRect.Height * iOldHeight;
				flData /= 100;
				if (0 != iNewHeight)
					flData /= iNewHeight;
				flData *= 100;
				flRect.Height = flData;

				pane.RectPercent = flRect;
			}
		}

		#endregion Pinned Panes ~ Percentage based Dimension

		#region NonPinned Panes ~ Percentage based Dimension...

		/// <summary>
		/// Rescales a pane's percent rectangle for a host width change; pixel positions are left to
		/// the caller. Top and bottom panes scale their width and offset within the pinned width of
		/// their row, right panes keep their distance from the right edge, and left panes keep
		/// their pixel X and width. A zero old width leaves the rectangle unchanged.
		/// </summary>
		private void ResizePercentWidth(int iOldWidth, int iNewWidth, Pane pane, bool negativeHeight)
		{
			if (iOldWidth == 0)
				return;
			float flScale = iNewWidth;
			flScale /= iOldWidth;
			if (flScale == 0)
				return;
			RectangleF flRect = pane.RectPercent;
			if (pane.PinArea == PinAreaTypes.Top ||
				PinAreaTypes.Bottom == pane.PinArea)
			{
				// The pinned row width is sampled 2 pixels above the pane's vertical middle. When
				// no pinned width is found there, the client pane's width is used.
				int iPinnedWidth = GetPinnedSpaceAtCoord(pane.PinArea, pane.Y + pane.Height / 2 - 2,
					pane.LeftSplitId, true);
                if (0 == iPinnedWidth)
                    iPinnedWidth = owner.ToolbarManager.Panes[0].Width;
				int iWidthChange = iNewWidth - iOldWidth;

				// Example: 25 percent of an old width of 800 is 200. With a pinned row of 400 and
				// a change of 100, it scales to 200 / 400 * 500 = 250, or 27.8 percent of 900. A
				// pane with zero percent width takes the whole row width.
				float flWidthValue = flRect.Width * iOldWidth;
				flWidthValue /= 100;
				if (0 != iPinnedWidth)
				{
					if (0 != flWidthValue)
					{
						flWidthValue /= iPinnedWidth;
						flWidthValue *= (iWidthChange + iPinnedWidth);
					}
					else
					{
						flWidthValue = iPinnedWidth;
					}
				}
				if (0 != iNewWidth)
				{
					flWidthValue /= iNewWidth;
				}
				flWidthValue *= 100;
				flRect.Width = flWidthValue;

				int iPinnedLeft = 0;
				if (PinAreaTypes.Top == pane.PinArea)
				{
					iPinnedLeft = pane.Y;
				}
				else
				{
					iPinnedLeft = (pane.Y + pane.Height);
				}
				int iPinnedLeftWidth;
				// negativeHeight chooses how the pinned width to the pane's left is found. When
				// false it is the left-pinned width at the pane's top or bottom edge; when true it
				// is the pane's X minus the widths of same-area panes chained to its left.
				if (!negativeHeight)
					iPinnedLeftWidth = GetPinnedSpaceAtCoord(PinAreaTypes.Left, iPinnedLeft,
						pane.LeftSplitId, true);
				else
					iPinnedLeftWidth = (pane.X - GetPinnedWidthLeftOf(pane.PinArea, pane.LeftSplitId));
				float flXValue = flRect.X * iOldWidth;
				flXValue /= 100;
				flXValue -= iPinnedLeftWidth;
				if (0 != iPinnedWidth)
				{
					flXValue /= iPinnedWidth;
				}
				float flNewXValue = flXValue * (iPinnedWidth + iWidthChange);
				flNewXValue += iPinnedLeftWidth;
				if (0 != iNewWidth)
				{
					flNewXValue /= iNewWidth;
				}
				flNewXValue *= 100;
				flRect.X = flNewXValue;
			}
			else
				if (PinAreaTypes.Right == pane.PinArea)
			{
				// Right panes keep their distance from the right edge. X at 80 percent of 500 is
				// 400, and adding the 100-pixel change gives 500, which is 83.3 percent of 600.
				float flXValue = flRect.X * iOldWidth;
				flXValue /= 100;
				flXValue += (iNewWidth - iOldWidth);
				if (0 != iNewWidth)
				{
					flXValue /= iNewWidth;
				}
				flXValue *= 100;
				flRect.X = flXValue;

				float flWidthValue = flRect.Width * iOldWidth;
				flWidthValue /= 100;
				if (0 != iNewWidth)
				{
					flWidthValue /= iNewWidth;
				}
				flWidthValue *= 100;
				flRect.Width = flWidthValue;
			}
			else
				if (PinAreaTypes.Left == pane.PinArea)
			{
				// Left panes keep their pixel X and width, so only their percentages shrink or
				// grow.
				float flXValue = flRect.X * iOldWidth;
				flXValue /= 100;
				if (0 != iNewWidth)
				{
					flXValue /= iNewWidth;
				}
				flXValue *= 100;
				flRect.X = flXValue;

				float flWidthValue = flRect.Width * iOldWidth;
				flWidthValue /= 100;
				if (0 != iNewWidth)
				{
					flWidthValue /= iNewWidth;
				}
				flWidthValue *= 100;
				flRect.Width = flWidthValue;
			}

			pane.RectPercent = flRect;
		}

		/// <summary>
		/// Walks leftwards from leftSplitId. While the first pane on a split's first side has the
		/// given pin area, its width is added and the walk moves on to that pane's own left split.
		/// It stops at an empty split, a split with no first-side panes, or a pane in another area.
		/// </summary>
		private int GetPinnedWidthLeftOf(PinAreaTypes pinArea, int leftSplitId)
		{
			int iWidth = 0;
			SplitData tmpSplit = splitLayout.FindById(leftSplitId);
			Pane tmpChild = null;
			if (!tmpSplit.IsEmpty() && (tmpSplit.FirstPanes.Count > 0))
			{
				tmpChild = GetPaneById((int)tmpSplit.FirstPanes[0]);
			}
			while ((null != tmpChild) && (pinArea == tmpChild.PinArea))
			{
				iWidth += tmpChild.Width;
				tmpSplit = splitLayout.FindById(tmpChild.LeftSplitId);
				if (!tmpSplit.IsEmpty() && (tmpSplit.FirstPanes.Count > 0))
				{
					tmpChild = GetPaneById((int)tmpSplit.FirstPanes[0]);
				}
				else
				{
					tmpChild = null;
				}
			}
			return iWidth;
		}

		#endregion NonPinned Panes ~ Percentage based Dimension...

		#endregion Percentage based Dimension...

		#region HitTest getters

		/// <summary>
		/// Returns the first non-floating pane in list order whose bounds contain the point after
		/// it is converted to the host control's client coordinates, or null when none does.
		/// </summary>
		internal Pane FindPaneAtPoint(Point point)
		{
			Pane pnTemp = null;
			int iPaneCount = owner.ToolbarManager.Panes.PaneCount;
			for (int i = 0; i < iPaneCount; i++)
			{
				pnTemp = owner.ToolbarManager.Panes[i];
				if (false == pnTemp.Floating)
				{
					if (pnTemp.Bounds.Contains(owner.HostControl.PointToClient(point)))
					{
						return pnTemp; // Found a Pane under the cursor!
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Searches the floating panes from the end of the list, so when their windows overlap the
		/// one later in the list wins. Bounds are compared in screen coordinates.
		/// </summary>
		internal Pane FindFloatingPaneAtPoint(Point point)
		{
			Pane pnTemp = null;
			int iPaneCount = owner.ToolbarManager.Panes.PaneCount;
			for (int i = iPaneCount - 1; i >= 0; i--)
			{
				pnTemp = owner.ToolbarManager.Panes[i];
				if (false == pnTemp.Floating)
					continue;
				if (pnTemp.FloatToolWindow.Bounds.Contains(point))
				{
					// Found a floating Pane under the cursor!
					return pnTemp;
				}
			}
			return null;
		}

		/// <summary>
		/// Works out what a drag at ptScreen would dock to. pcHits receives the panes hit and is
		/// created when null, and the result holds one hit value per gathered pane. Active dock
		/// stickers are checked first and decide the result on their own. Otherwise a floating
		/// window under the point wins, then the topmost visible docked pane. null with pinArea
		/// None means nothing was hit.
		/// </summary>
		internal Pane.HitTestValues[] HitTestPaneStickers(Point ptScreen,
			ref PaneCollection pcHits, out PinAreaTypes pinArea)
		{
			ArrayList hitValues = new ArrayList();
			if (null == pcHits)
			{
				pcHits = new PaneCollection(owner);
				pcHits.Container = this;
			}
			if (owner.ToolbarManager.ToolWindowOptions.EnableDockStickers &&
				!owner.ToolbarManager.DesignTimeMode)
			{
				// Only the first active sticker is used. A sticker with no pane stands for an
				// outer edge and collects the pinned panes on the inner side of that edge's split.
				pinArea = PinAreaTypes.Top;
				DockArrow stTemp = null;
				int iStickerCount = owner.dockStickers.Count;
				for (int iSticker = 0; iSticker < iStickerCount; iSticker++)
				{
					stTemp = owner.dockStickers[iSticker] as DockArrow;
					if (stTemp.Active)
					{
						if (null == stTemp.Pane)
						{
							switch (stTemp.Side)
							{
								case ToolItemKind.TopSticker:
									{
										// Split 0 is read as the top edge, with the panes below it
										// on its second side; splits 2, 1 and 3 serve the bottom,
										// right and left edges.
										SplitData slTop = splitLayout.FindById(0);
										if (!slTop.IsEmpty())
										{
											int iChildCount = slTop.SecondPanes.Count;
											for (int iChild = 0; iChild < iChildCount; iChild++)
											{
												int iChildId = (int)slTop.SecondPanes[iChild];
												Pane pn = GetPaneById(iChildId);
												if (null == pn)
													continue;
												if (pcHits.ContainsPane(pn))
													continue;
												if (!pn.Pinned)
													continue;
												pcHits.AddPaneInternal(pn);
												hitValues.Add(Pane.HitTestValues.RelativeHTop);
											}
										}
										pinArea = PinAreaTypes.Top;
									}
									break;
								case ToolItemKind.BottomSticker:
									{
										SplitData slBottom = splitLayout.FindById(2);
										if (!slBottom.IsEmpty())
										{
											int iChildCount = slBottom.FirstPanes.Count;
											for (int iChild = 0; iChild < iChildCount; iChild++)
											{
												int iChildId = (int)slBottom.FirstPanes[iChild];
												Pane pn = GetPaneById(iChildId);
												if (null == pn)
													continue;
												if (pcHits.ContainsPane(pn))
													continue;
												if (!pn.Pinned)
													continue;
												pcHits.AddPaneInternal(pn);
												hitValues.Add(Pane.HitTestValues.RelativeHBottom);
											}
										}
										pinArea = PinAreaTypes.Bottom;
									}
									break;
								case ToolItemKind.RightSticker:
									{
										SplitData slRight = splitLayout.FindById(1);
										if (!slRight.IsEmpty())
										{
											int iChildCount = slRight.FirstPanes.Count;
											for (int iChild = 0; iChild < iChildCount; iChild++)
											{
												int iChildId = (int)slRight.FirstPanes[iChild];
												Pane pn = GetPaneById(iChildId);
												if (null == pn)
													continue;
												if (pcHits.ContainsPane(pn))
													continue;
												if (!pn.Pinned)
													continue;
												pcHits.AddPaneInternal(pn);
												hitValues.Add(Pane.HitTestValues.RelativeVRight);
											}
										}
										pinArea = PinAreaTypes.Right;
									}
									break;
								case ToolItemKind.LeftSticker:
									{
										SplitData slLeft = splitLayout.FindById(3);
										if (!slLeft.IsEmpty())
										{
											int iChildCount = slLeft.SecondPanes.Count;
											for (int iChild = 0; iChild < iChildCount; iChild++)
											{
												int iChildId = (int)slLeft.SecondPanes[iChild];
												Pane pn = GetPaneById(iChildId);
												if (null == pn)
													continue;
												if (pcHits.ContainsPane(pn))
													continue;
												if (!pn.Pinned)
													continue;
												pcHits.AddPaneInternal(pn);
												hitValues.Add(Pane.HitTestValues.RelativeVLeft);
											}
										}
										pinArea = PinAreaTypes.Left;
									}
									break;
							}
						}
						else
						{
							// A sticker attached to a pane reports which arrow is under the point.
							// A hit pane without a pin area, such as the client pane, takes its
							// pin area from that arrow.
							pcHits.AddPaneInternal(stTemp.Pane);
							pinArea = pcHits[0].PinArea;
							bool bPaneless = (PinAreaTypes.None == pinArea);
							switch (stTemp.HitTest(ptScreen))
							{
								case ToolItemKind.TitleSticker:
									{
										hitValues.Add(Pane.HitTestValues.TitleBar);
									}
									break;
								case ToolItemKind.TopSticker:
									{
										hitValues.Add(Pane.HitTestValues.SplitHTop);
										if (bPaneless)
										{
											pinArea = PinAreaTypes.Top;
										}
									}
									break;
								case ToolItemKind.RightSticker:
									{
										hitValues.Add(Pane.HitTestValues.SplitVRight);
										if (bPaneless)
										{
											pinArea = PinAreaTypes.Right;
										}
									}
									break;
								case ToolItemKind.BottomSticker:
									{
										hitValues.Add(Pane.HitTestValues.SplitHBottom);
										if (bPaneless)
										{
											pinArea = PinAreaTypes.Bottom;
										}
									}
									break;
								case ToolItemKind.LeftSticker:
									{
										hitValues.Add(Pane.HitTestValues.SplitVLeft);
										if (bPaneless)
										{
											pinArea = PinAreaTypes.Left;
										}
									}
									break;
							}
						}
						Pane.HitTestValues[] hits =
							new Pane.HitTestValues[hitValues.Count];
						hitValues.CopyTo(hits);
						return hits;
					}
				}
			}
			Pane pnToPaneHit;
			Rectangle rcFloat = Rectangle.Empty;
			int iPaneToPaneHit;
			// Floating windows are checked from the end of the list, in screen coordinates.
			for (iPaneToPaneHit = owner.ToolbarManager.Panes.PaneCount - 1;
				iPaneToPaneHit >= 0; iPaneToPaneHit--)
			{
				pnToPaneHit = owner.ToolbarManager.Panes[iPaneToPaneHit];
				if (pnToPaneHit.Floating)
				{
					rcFloat = pnToPaneHit.FloatToolWindow.Bounds;
					if (rcFloat.Contains(ptScreen))
					{
						pcHits.AddPaneInternal(pnToPaneHit);
						break;
					}
				}
			}

			Point ptMouse;
			int iPane;
			if (0 == pcHits.PaneCount)
			{
				ptMouse = Point.Empty;
				// Only panes that are not floating, dragging, hidden or auto-hidden count, and
				// this search also runs from the end of the list.
				for (iPane = owner.ToolbarManager.Panes.PaneCount - 1; iPane >= 0; iPane--)
				{
					pnToPaneHit = owner.ToolbarManager.Panes[iPane];
					if ((PaneStates.Floating != pnToPaneHit.PaneState) &&
						(PaneStates.Dragging != pnToPaneHit.PaneState) &&
						(PaneStates.VisibleDragging != pnToPaneHit.PaneState) &&
						(PaneStates.Hidden != pnToPaneHit.PaneState) &&
						(PaneStates.AutoHidden != pnToPaneHit.PaneState))
					{
						ptMouse = owner.HostControl.PointToClient(ptScreen);
						if (pnToPaneHit.Bounds.Contains(ptMouse))
						{
							pcHits.AddPaneInternal(pnToPaneHit); // Found a Pane under the cursor!
							break;
						}
					}
				}
			}
			if (0 >= pcHits.PaneCount)
			{
				pinArea = PinAreaTypes.None;
				return null;
			}
			// Title bar and tab area hits keep the pane's own pin area. Any other hit on a
			// floating pane is reported as its tab area with no pin area.
			Pane.HitTestValues ret =
				pcHits[0].GetToolWindowHitTest(ptScreen);
			if ((Pane.HitTestValues.TitleBar == ret) ||
				(Pane.HitTestValues.TabArea == ret))
			{
				pinArea = pcHits[0].PinArea;
				hitValues.Add(ret);
			}
			else if (pcHits[0].Floating)
			{
				pinArea = PinAreaTypes.None;
				hitValues.Add(Pane.HitTestValues.TabArea);
			}
			else
			{
				// check against the borders of the Pane
				Point ptScreenNoClick = owner.HostControl.PointToClient(ptScreen);
				// The left band is 25 pixels wide. Within 5 pixels of the edge the pinned panes
				// beside the left splitter are also gathered, each reported as RelativeVLeft;
				// within 10 the hit is RelativeVLeft alone; further in it is SplitVLeft. Example:
				// a point 7 pixels in gives RelativeVLeft.
				if (ptScreenNoClick.X <
					pcHits[0].Bounds.X + 25)
				{
					if (pcHits[0].IdentityId != 0)
					{
						pinArea = pcHits[0].PinArea;
					}
					else
					{
						pinArea = PinAreaTypes.Left;
					}
					if (ptScreenNoClick.X <
						pcHits[0].Bounds.X + 5)
					{
						hitValues.Add(Pane.HitTestValues.RelativeVLeft);
						SplitData slLeft = splitLayout.FindById(pcHits[0].LeftSplitId);
						if (!slLeft.IsEmpty())
						{
							int iChildCount = slLeft.SecondPanes.Count;
							for (int iChild = 0; iChild < iChildCount; iChild++)
							{
								int iChildId = (int)slLeft.SecondPanes[iChild];
								Pane pn = GetPaneById(iChildId);
								if (null == pn)
									continue;
								if (pcHits.ContainsPane(pn))
									continue;
								if (!pn.Pinned)
									continue;
								pcHits.AddPaneInternal(pn);
								hitValues.Add(Pane.HitTestValues.RelativeVLeft);
							}
						}
						// With more than one pane gathered, the edge is Right only when the hit
						// pane is itself right-pinned; otherwise it is Left.
						if (pcHits.PaneCount > 1)
						{
							switch (pcHits[0].PinArea)
							{
								case PinAreaTypes.Right:
									{
										pinArea = PinAreaTypes.Right;
									}
									break;
								default:
									{
										pinArea = PinAreaTypes.Left;
									}
									break;
							}
						}
					}
					else
						if (ptScreenNoClick.X <
							pcHits[0].Bounds.X + 10)
					{
						hitValues.Add(Pane.HitTestValues.RelativeVLeft);
					}
					else
					{
						if (pcHits[0].IdentityId != 0)
						{
							pinArea = pcHits[0].PinArea;
						}
						hitValues.Add(Pane.HitTestValues.SplitVLeft);
					}
				}
				else
					if (ptScreenNoClick.X >
						pcHits[0].Bounds.Right - 25)
				{
					// The right band mirrors the left one, measured in from the right edge with
					// the same 25, 10 and 5 pixel thresholds.
					if (pcHits[0].IdentityId != 0)
					{
						pinArea = pcHits[0].PinArea;
					}
					else
					{
						pinArea = PinAreaTypes.Right;
					}
					if (ptScreenNoClick.X >
						pcHits[0].Bounds.Right - 5)
					{
						hitValues.Add(Pane.HitTestValues.RelativeVRight);
						SplitData slRight = splitLayout.FindById(pcHits[0].RightSplitId);
						if (!slRight.IsEmpty())
						{
							int iChildCount = slRight.FirstPanes.Count;
							for (int iChild = 0; iChild < iChildCount; iChild++)
							{
								int iChildId = (int)slRight.FirstPanes[iChild];
								Pane pn = GetPaneById(iChildId);
								if (null == pn)
									continue;
								if (pcHits.ContainsPane(pn))
									continue;
								if (!pn.Pinned)
									continue;
								pcHits.AddPaneInternal(pn);
								hitValues.Add(Pane.HitTestValues.RelativeVRight);
							}
						}
						if (pcHits.PaneCount > 1)
						{
							switch (pcHits[0].PinArea)
							{
								case PinAreaTypes.Left:
									{
										pinArea = PinAreaTypes.Left;
									}
									break;
								default:
									{
										pinArea = PinAreaTypes.Right;
									}
									break;
							}
						}
					}
					else
						if (ptScreenNoClick.X >
						pcHits[0].Bounds.Right - 10)
					{
						hitValues.Add(Pane.HitTestValues.RelativeVRight);
					}
					else
					{
						if (pcHits[0].IdentityId != 0)
						{
							pinArea = pcHits[0].PinArea;
						}
						hitValues.Add(Pane.HitTestValues.SplitVRight);
					}
				}
				else
					if (ptScreenNoClick.Y <
						pcHits[0].Bounds.Top + 35)
				{
					// The top band is 35 pixels deep but uses the same 5 and 10 pixel thresholds.
					if (pcHits[0].IdentityId != 0)
					{
						pinArea = pcHits[0].PinArea;
					}
					else
					{
						pinArea = PinAreaTypes.Top;
					}
					if (ptScreenNoClick.Y <
						pcHits[0].Bounds.Top + 5)
					{
						hitValues.Add(Pane.HitTestValues.RelativeHTop);
						SplitData slTop = splitLayout.FindById(pcHits[0].TopSplitId);
						if (!slTop.IsEmpty())
						{
							int iChildCount = slTop.SecondPanes.Count;
							for (int iChild = 0; iChild < iChildCount; iChild++)
							{
								int iChildId = (int)slTop.SecondPanes[iChild];
								Pane pn = GetPaneById(iChildId);
								if (null == pn)
									continue;
								if (pcHits.ContainsPane(pn))
									continue;
								if (!pn.Pinned)
									continue;
								pcHits.AddPaneInternal(pn);
								hitValues.Add(Pane.HitTestValues.RelativeHTop);
							}
						}
						if (pcHits.PaneCount > 1)
						{
							switch (pcHits[0].PinArea)
							{
								case PinAreaTypes.Bottom:
									{
										pinArea = PinAreaTypes.Bottom;
									}
									break;
								default:
									{
										pinArea = PinAreaTypes.Top;
									}
									break;
							}
						}
					}
					else
						if (ptScreenNoClick.Y <
							pcHits[0].Bounds.Top + 10)
					{
						hitValues.Add(Pane.HitTestValues.RelativeHTop);
					}
					else
					{
						if (pcHits[0].IdentityId != 0)
						{
							pinArea = pcHits[0].PinArea;
						}
						hitValues.Add(Pane.HitTestValues.SplitHTop);
					}
				}
				else
						if (((1 >= pcHits[0].ToolWindowCount) &&
						(ptScreenNoClick.Y >
						pcHits[0].Bounds.Bottom - 23)) ||
						((1 < pcHits[0].ToolWindowCount) &&
						(ptScreenNoClick.Y >
						pcHits[0].Bounds.Bottom - 45)))
				{
					// The bottom band is 23 pixels deep for a pane with at most one tool window
					// and 45 when it has more.
					if (pcHits[0].IdentityId != 0)
					{
						pinArea = pcHits[0].PinArea;
					}
					else
					{
						pinArea = PinAreaTypes.Bottom;
					}
					if (ptScreenNoClick.Y >
						pcHits[0].Bounds.Bottom - 5)
					{
						hitValues.Add(Pane.HitTestValues.RelativeHBottom);
						SplitData slBottom = splitLayout.FindById(pcHits[0].BottomSplitId);
						if (!slBottom.IsEmpty())
						{
							int iChildCount = slBottom.FirstPanes.Count;
							for (int iChild = 0; iChild < iChildCount; iChild++)
							{
								int iChildId = (int)slBottom.FirstPanes[iChild];
								Pane pn = GetPaneById(iChildId);
								if (null == pn)
									continue;
								if (pcHits.ContainsPane(pn))
									continue;
								if (!pn.Pinned)
									continue;
								pcHits.AddPaneInternal(pn);
								hitValues.Add(Pane.HitTestValues.RelativeHBottom);
							}
						}
						if (pcHits.PaneCount > 1)
						{
							switch (pcHits[0].PinArea)
							{
								case PinAreaTypes.Top:
									{
										pinArea = PinAreaTypes.Top;
									}
									break;
								default:
									{
										pinArea = PinAreaTypes.Bottom;
									}
									break;
							}
						}
					}
					else
						if (ptScreenNoClick.Y >
						pcHits[0].Bounds.Bottom - 10)
					{
						hitValues.Add(Pane.HitTestValues.RelativeHBottom);
					}
					else
					{
						if (pcHits[0].IdentityId != 0)
						{
							pinArea = pcHits[0].PinArea;
						}
						hitValues.Add(Pane.HitTestValues.SplitHBottom);
					}
				}
				else
				{
					// A point in the pane's interior hits no dock zone.
					pinArea = PinAreaTypes.None;
					hitValues.Add(Pane.HitTestValues.None);
				}
			}
			Pane.HitTestValues[] ramassage =
				new Pane.HitTestValues[hitValues.Count];
			hitValues.CopyTo(ramassage);
			return ramassage;
		}

		/// <summary>
		/// Delegates to the pane's own tool window hit test, with ptScreen in screen coordinates.
		/// </summary>
		internal Pane.HitTestValues HitTestPane(Point ptScreen, Pane pPane)
		{
			return pPane.GetToolWindowHitTest(ptScreen);
		}

		#endregion HitTest getters

		#region Misc Getters

		/// <summary>
		/// Indexes out of range give null instead of an exception.
		/// </summary>
		internal Pane GetPaneAt(int iIndex)
		{
			if (iIndex >= PaneCount || iIndex < 0)
				return null;
			return owner.ToolbarManager.Panes[iIndex];
		}

		internal Pane GetPaneById(int iIdentity)
		{
			return owner.ToolbarManager.Panes.FindPaneByIdentity(iIdentity);
		}

		/// <summary>
		/// Returns the first pane, in list order, whose state is AutoVisible.
		/// </summary>
		internal Pane GetAutoVisiblePane()
		{
			foreach (Pane p in owner.ToolbarManager.Panes)
			{
				if (p.PaneState == PaneStates.AutoVisible)
				{
					return p;
				}
			}
			return null;
		}

		/// <summary>
		/// The auto-hidden pane that is slid out, the one ToolWindow.Slide slides in before it
		/// slides another out.
		/// </summary>
		internal Pane GetPaneInEffect()
		{
			return GetAutoVisiblePane();
		}

		/// <summary>
		/// Adds a floating pane to the list. It takes no place in the split tree.
		/// </summary>
		internal void AddFloatingPane(Pane pPane)
		{
			if (!owner.ToolbarManager.Panes.ContainsPane(pPane))
				owner.ToolbarManager.Panes.AddPaneInternal(pPane);
		}

		/// <summary>
		/// Takes a pane that lost its last tool window out of the layout wherever it was (the split
		/// tree, its channel or its floating window) and hands it back to the manager's pane pool.
		/// </summary>
		internal void RemovePaneAndToolWindows(Pane pPane)
		{
			// Ignores null, the client pane and panes not in the list. The pane leaves its
			// channel, the list and the split tree, stops being active, and is hidden with its
			// split ids reset to -1 before it goes back to the pool. Its floating window is
			// detached first and disposed only after pooling, and the dock layout is refreshed
			// last.
			if (pPane == null || pPane.IdentityId == 0 || !owner.ToolbarManager.Panes.ContainsPane(pPane))
				return;
			if (pPane.Channel != null && pPane.Channel.PinnedPanes.ContainsPane(pPane))
				pPane.Channel.RemovePane(pPane);
			ClosePane(pPane);
			if (owner.ActivePane == pPane)
				owner.ActivePane = null;
			FloatingPaneForm floatForm = pPane.FloatToolWindow;
			pPane.FloatToolWindow = null;
			pPane.PaneState = PaneStates.Hidden;
			pPane.Channel = null;
			pPane.LeftSplitId = pPane.TopSplitId = pPane.RightSplitId = pPane.BottomSplitId = -1;
			owner.ToolbarManager.ReturnPaneToPool(pPane);
			if (floatForm != null && !floatForm.IsDisposed)
				floatForm.Dispose();
			owner.RefreshDockLayout();
		}

		#endregion Misc Getters

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		#endregion Component Designer generated code
	}
}
