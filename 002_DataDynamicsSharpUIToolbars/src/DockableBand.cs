/*
 * Implements a toolbar band that can sit in one of four edge docks or float in its own window, and
 * handles moving it between those places. The allowed places are kept in a bit mask, and the
 * current area sets the band's orientation: for left and right docks, width and height are swapped
 * in Size, BandArea and the length and height helpers. The DockingArea setter removes the band
 * from its old Dock, appends it to the new Dock or creates or closes a FloatingWindow, reparents
 * the tools and notifies the manager through PropertyChangedHandler. Most property setters set the
 * needsCalcSize, needsLocationSet and needsInvalidate flags and call Refresh, which runs
 * UpdateLayout; UpdateLayout then hands the work to the band's row or runs CalcSize, SetLocations
 * and Invalidate itself. The dock position is saved to cached fields while the band is hidden and
 * restored when it is shown again, and the whole layout is persisted both as XML attributes and as
 * a tagged binary section.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Xml;
using System.IO;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Abstract base class for bands that can be docked or floated.
	/// </summary>
	public abstract class DockableBand : Band
	{

		#region DockableBand Members

		/// <summary>
		/// Each area has its own bit, so any combination fits in AllowedDockAreas as one int, which
		/// is saved and loaded whole.
		/// </summary>
		const int DOCKABLE_TOP = 1;
		const int DOCKABLE_RIGHT = 2;
		const int DOCKABLE_BOTTOM = 4;
		const int DOCKABLE_LEFT = 8;
		const int DOCKABLE_FLOAT = 16;

		/// <summary>
		/// The BandRow the band currently sits in, or null when it is not in a row. RowIndex and
		/// RowsIndex report -1 while it is null.
		/// </summary>
		BandRow mNewLocationCache;
		/// <summary>
		/// Mask of DOCKABLE_* bits. The constructor sets all five, and each AllowDock* or
		/// AllowFloat setter refuses to clear the bit of the area the band currently occupies.
		/// </summary>
		protected int AllowedDockAreas;
		/// <summary>
		/// The area the band is in now. Nearly every geometry member branches on it to choose
		/// horizontal or vertical measuring.
		/// </summary>
		DockAreaTypes myCurrentDockingArea;
		protected Rectangle PreviousBandArea;
		/// <summary>
		/// Set only by the HeightHorizDisplay setter, and only while docked: half the display
		/// thickness when not stretched, the full thickness when stretched.
		/// </summary>
		int msDragThreshold;
		AccessibleObject maoAccessibility;
		/// <summary>
		/// Position of the band along its row. It becomes the X of BandArea on top and bottom docks
		/// and the Y on left and right docks; RowOffsetDisplay clamps it at 0.
		/// </summary>
		int miRowOffsetDisplay = 0;
		bool mbDesiredStretch = false;
		/// <summary>
		/// Requested row index within the dock. After a real move, DockingRow overwrites it with
		/// the row the dock actually chose.
		/// </summary>
		int msDesiredDockingRow = 0;
		bool msLocked = false;
		int msDesiredDockingOffset = 0;
		bool mbShowToolbarOptions = true;
		protected bool allowHideValue = true;
		Size msDefaultDockedSize = Size.Empty;
		Size msDefaultFloatSize = Size.Empty;
		protected Point floatLocationValue = Point.Empty;
		GrabHandleTypes msGrabHandleType = GrabHandleTypes.Default;

		//internal use members
		int miCachedDockRow = 0;
		/// <summary>
		/// These cached fields are filled by SaveCachedDockState and read back by
		/// RestoreCachedDockState. They let a band that was hidden return to the same area, row and
		/// offset; mbCachedRowAlone records whether the band was the only one in its row.
		/// </summary>
		int miCachedDockingOffset = 0;
		bool mbCachedRowAlone = false;
		DockAreaTypes miCachedDockingArea = DockAreaTypes.Top;
		/// <summary>
		/// Reentrancy guards for UpdateLayout: one stops a row invalidation from calling back into
		/// itself, the other stops nested CalcSize and SetLocations passes.
		/// </summary>
		bool mbInvalidatingRow = false;
		bool mbUpdatingLayout = false;

		/// <summary>
		/// A new band starts docked at the top, with all four docks and floating allowed.
		/// </summary>
		public DockableBand()
			: base()
		{

			myCurrentDockingArea = DockAreaTypes.Top;
			AllowedDockAreas = DOCKABLE_TOP | DOCKABLE_LEFT | DOCKABLE_RIGHT | DOCKABLE_BOTTOM | DOCKABLE_FLOAT;

		}

		/// <summary>
		/// The base constructor copies the Band part, then CopySettingsFrom copies the docking
		/// settings.
		/// </summary>
		internal DockableBand(DockableBand band)
			: base(band)
		{
			CopySettingsFrom(band);
		}

		/// <summary>
		/// The Allow flags go through the public setters, which will not clear the bit of this
		/// band's area at that moment, so the copied mask can keep that one extra bit. The area is
		/// assigned after the flags. DockingRowInternal notifies the manager, and the final
		/// SaveCachedDockState makes the copied values the cached dock state.
		/// </summary>
		internal void CopySettingsFrom(DockableBand band)
		{
			CopyFrom(band);
			AllowDockBottom = band.AllowDockBottom;
			AllowDockLeft = band.AllowDockLeft;
			AllowDockRight = band.AllowDockRight;
			AllowDockTop = band.AllowDockTop;
			AllowFloat = band.AllowFloat;
			myCurrentDockingArea = band.DockingAreaInternal;
			msDefaultDockedSize = band.DefaultDockedSize;
			msDefaultFloatSize = band.DefaultFloatSize;
			floatLocationValue = band.FloatLocation;
			msGrabHandleType = band.GrabHandle;
			msLocked = band.Locked;
			mbDesiredStretch = band.Stretch;
			msDesiredDockingOffset = band.DockingOffset;
			mbShowToolbarOptions = band.ShowToolbarOptions;
			DockingRowInternal = band.DockingRow;
			allowHideValue = band.AllowHide;
			SaveCachedDockState();
		}

		[Category("Appearance"),
		Description("Gets or sets the size of the band."),
		Localizable(true)]
		public override Size Size
		{
			// With AutoSize the size is rebuilt from the visible tools, starting at 20x20. For a
			// horizontal band the widths are added to 20 and the height becomes the larger of 20
			// and the tallest tool plus 3; for example, tools of 23x22 and 30x22 on the top dock
			// give 73x25. Vertical docks do the same with the axes swapped. The result is written
			// back to bandSize.
			get
			{
				Size lsTemp;

				if (AutoSize)
				{
					//recalculate width and height based on Tools
					int liHeight = 20;
					int liWidth = 20;
					foreach (Tool loChild in Tools)
					{
						// Null entries in Tools are skipped rather than measured.
						if (loChild == null)
						{
							continue;
						}
						if (loChild.InternalVisibleTool && loChild.Visible)
						{
							if (myCurrentDockingArea == DockAreaTypes.Left ||
								myCurrentDockingArea == DockAreaTypes.Right)
							{
								liHeight += loChild.Size.Height;
								if ((loChild.Size.Width + 3) > liWidth)
								{
									liWidth = loChild.Size.Width + 3;
								}
							}
							else
							{
								liWidth += loChild.Size.Width;
								if ((loChild.Size.Height + 3) > liHeight)
								{
									liHeight = loChild.Size.Height + 3;
								}
							}
						}
					}

					Size lsNew = bandSize;
					lsNew.Width = liWidth;
					lsNew.Height = liHeight;
					bandSize = lsNew;

					return bandSize;
				}
				else
				{
					// Without AutoSize, bandSize is held in horizontal form (length by thickness).
					// On a left or right dock it is returned transposed, so a stored 200x25 reads
					// as 25x200.
					if ((myCurrentDockingArea == DockAreaTypes.Left) ||
						(myCurrentDockingArea == DockAreaTypes.Right))
					{
						lsTemp = Size.Empty;
						lsTemp.Width = bandSize.Height;
						lsTemp.Height = bandSize.Width;
						return lsTemp;
					}
					else
					{
						return bandSize;
					}
				}
			}
			// Ignored while AutoSize is on, because the getter recomputes the size. For left and
			// right docks the value is transposed before it is stored, so bandSize stays in
			// horizontal form, and then a relayout is forced.
			set
			{
				if (AutoSize == false)
				{
					if ((myCurrentDockingArea == DockAreaTypes.Left) ||
						(myCurrentDockingArea == DockAreaTypes.Right))
					{
						Size lTemp = Size.Empty;
						lTemp.Width = value.Height;
						lTemp.Height = value.Width;
						bandSize = lTemp;
					}
					else
					{
						bandSize = value;
					}
					needsLocationSet = true;
					needsInvalidate = true;
					IsDirty = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Read-only view of msDragThreshold, which changes only through HeightHorizDisplay.
		/// </summary>
		internal int DragThreshold
		{
			get
			{
				return msDragThreshold;
			}
		}

		/// <summary>
		/// Sort comparison for bands. It orders first by DockingArea enum value, then by DockingRow
		/// when neither is -1, then by the row's index in its dock, then by DockingOffset, and
		/// finally by RowOffsetDisplay. A negative result means this band sorts first. Equal
		/// display offsets still return -1, so two bands never compare equal. A null or
		/// non-DockableBand argument returns 0.
		/// </summary>
		internal int CompareBandOrder(object lvA)
		{
			if (null != lvA && lvA is DockableBand)
			{
				DockableBand loB = (DockableBand)lvA;

				if (loB.DockingArea > this.DockingArea) return -1;
				if (loB.DockingArea < this.DockingArea) return 1;

				if (loB.DockingRow != -1 && this.DockingRow != -1)
				{
					if (loB.DockingRow < this.DockingRow) return 1;
					if (loB.DockingRow > this.DockingRow) return -1;
				}

				if (loB.RowsIndex < this.RowsIndex) return 1;
				if (loB.RowsIndex > this.RowsIndex) return -1;

				if (loB.DockingOffset > this.DockingOffset) return -1;
				if (loB.DockingOffset < this.DockingOffset) return 1;

				if (loB.RowOffsetDisplay >= this.RowOffsetDisplay) return -1;

				return 1;
			}
			else
			{
				return 0;
			}
		}

		/// <summary>
		/// Resolves Default from the manager's toolbar style, then maps the handle type to a width:
		/// None gives 0, two handle types give Band.BorderWidth, and every other type gives
		/// Band.DefaultSpacing. A style with no case here leaves Default as it is, so it falls to
		/// the last branch.
		/// </summary>
		internal int GetGrabHandleWidth()
		{
			GrabHandleTypes lgTemp = this.GrabHandle;
			if (lgTemp == GrabHandleTypes.Default)
			{
				switch (this.UiToolbarManager.ToolbarStyle)
				{
					case ToolbarStyles.OfficeXP:
						lgTemp = GrabHandleTypes.XP;
						break;
					case ToolbarStyles.Office2000:
					case ToolbarStyles.Office2003:
						lgTemp = GrabHandleTypes.Normal;
						break;
					case ToolbarStyles.IE:
						lgTemp = GrabHandleTypes.IE;
						break;
				}
			}

			switch (lgTemp)
			{
				case GrabHandleTypes.None:
					return 0;
				case GrabHandleTypes.XP:
				case GrabHandleTypes.IE:
					return Band.BorderWidth;
				default:
					return Band.DefaultSpacing;
			}
		}
		
		[Description("Gets or sets if a band is allowed to dock in the bottom dock area."),
		Localizable(true),
		DefaultValue(true),
		Category("Docking")]
		public bool AllowDockBottom
		{
			// Reports whether the bottom bit is set in AllowedDockAreas.
			get
			{
				return ((AllowedDockAreas & DOCKABLE_BOTTOM) == 0) ? false : true;
			}
			// Setting true always sets the bit. Setting false clears it only when the band is not
			// docked at the bottom now, so the area the band occupies always stays allowed; in
			// that case the request is dropped without any error.
			set
			{
				if (value)
				{
					AllowedDockAreas |= DOCKABLE_BOTTOM;
				}
				else
				{
					if (myCurrentDockingArea != DockAreaTypes.Bottom)
					{
						AllowedDockAreas &= ~DOCKABLE_BOTTOM;
					}
				}
			}
		}

		[Description("Gets or sets if a band is allowed to dock in the left dock area."),
		DefaultValue(true),
		Category("Docking"),
		Localizable(true)]
		public bool AllowDockLeft
		{
			get
			{
				// Reports whether the left bit is set in AllowedDockAreas.
				return ((AllowedDockAreas & DOCKABLE_LEFT) == 0) ? false : true;
			}
			// Follows the same rule as AllowDockBottom: the left bit is not cleared while the band
			// is docked on the left.
			set
			{
				if (value)
				{
					AllowedDockAreas |= DOCKABLE_LEFT;
				}
				else
				{
					if (myCurrentDockingArea != DockAreaTypes.Left)
					{
						AllowedDockAreas &= ~DOCKABLE_LEFT;
					}
				}
			}
		}

		[Description("Gets or sets if a band is allowed to dock in the right dock area."),
		DefaultValue(true),
		Category("Docking"),
		Localizable(true)]
		public bool AllowDockRight
		{
			get
			{
				// Reports whether the right bit is set in AllowedDockAreas.
				return ((AllowedDockAreas & DOCKABLE_RIGHT) == 0) ? false : true;
			}
			// Follows the same rule as AllowDockBottom: the right bit is not cleared while the
			// band is docked on the right.
			set
			{
				if (value)
				{
					AllowedDockAreas |= DOCKABLE_RIGHT;
				}
				else
				{
					if (myCurrentDockingArea != DockAreaTypes.Right)
					{
						AllowedDockAreas &= ~DOCKABLE_RIGHT;
					}
				}
			}
		}

		[Description("Gets or sets if a band is allowed to dock in the top dock area."),
		DefaultValue(true),
		Category("Docking"),
		Localizable(true)]
		public bool AllowDockTop
		{
			get
			{
				// Reports whether the top bit is set in AllowedDockAreas.
				return ((AllowedDockAreas & DOCKABLE_TOP) == 0) ? false : true;
			}
			// Follows the same rule as AllowDockBottom: the top bit is not cleared while the band
			// is docked at the top.
			set
			{
				if (value)
				{
					AllowedDockAreas |= DOCKABLE_TOP;
				}
				else
				{
					if (myCurrentDockingArea != DockAreaTypes.Top)
					{
						AllowedDockAreas &= ~DOCKABLE_TOP;
					}
				}
			}
		}

		[Description("Gets or sets if a band is allowed to float."),
		DefaultValue(true),
		Category("Docking"),
		Localizable(true)]
		public bool AllowFloat
		{
			get
			{
				// Reports whether the float bit is set in AllowedDockAreas.
				return ((AllowedDockAreas & DOCKABLE_FLOAT) == 0) ? false : true;
			}
			// Follows the same rule as AllowDockBottom: the float bit is not cleared while the
			// band is floating.
			set
			{
				if (value)
				{
					AllowedDockAreas |= DOCKABLE_FLOAT;
				}
				else
				{
					if (myCurrentDockingArea != DockAreaTypes.Floating)
					{
						AllowedDockAreas &= ~DOCKABLE_FLOAT;
					}
				}
			}
		}

		internal int DockingRowInternal
		{
			// Stores the row without moving the band in its dock; negative values are stored as 0.
			// The manager still receives the unclamped value. Suspending painting around the
			// notification lets the dock repaint once, after the change.
			set
			{
				if (msDesiredDockingRow == value) return;

				if (value < 0)
				{
					msDesiredDockingRow = 0;
				}
				else
				{
					msDesiredDockingRow = value;
				}

				IsDirty = true;
				if (UiToolbarManager != null)
				{
					UiToolbarManager.BandDockManager.SuspendPainting();
					UiToolbarManager.PropertyChangedHandler(
						this,
						"DockingRow",
						value,
						ToolbarFeature.NeedRefresh7);
					UiToolbarManager.BandDockManager.ResumePainting();
				}
			}
		}

		[Description("Gets or sets the row on the dock that this Band is displayed on."),
		DefaultValue(0),
		Category("Docking"),
		Localizable(true)]
		public int DockingRow
		{
			get
			{
				return msDesiredDockingRow;
			}
			// Has four outcomes. An unchanged value returns at once. A floating or hidden band
			// only records the row, and also writes it to the cache so it is used on the next
			// show. With an AutoRedraw manager, the dock moves the band now. In every other case
			// the value is stored and a relayout runs.
			set
			{
				if (msDesiredDockingRow == value)
				{
					return;
				}
				
				else if ((myCurrentDockingArea == DockAreaTypes.Floating) || !Visible)
				{
					// Writing miCachedDockRow as well is what makes RestoreCachedDockState put the
					// band on this row when it becomes visible.
					msDesiredDockingRow = value;
					miCachedDockRow = value;
					return;
				}
				else if ((toolbarManager != null) && (toolbarManager.AutoRedraw))
				{
					//move the band to a new row
					Dock loDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
					if (loDock == null)
					{
						return;
					}
					else
					{
						// Values past the last row are clamped: to Rows.Count, which is a new row,
						// unless the last row holds at most one band, in which case to the last
						// row itself. For example, with 3 rows a value of 7 becomes 3, or 2 if row
						// 2 holds a single band.
						if (value < 0)
						{
							throw new ArgumentException("DockLine must be greater than or equal to 0.");
						}
						else if (value >= loDock.Rows.Count)
						{
							value = loDock.Rows.Count;
							if (loDock.Rows[value - 1].Count <= 1)
							{
								value--;
							}
							if (msDesiredDockingRow == value)
							{
								return;
							}
						}
					}
					// After the move, the stored row is read back from RowsIndex, so it reflects
					// where the dock placed the band rather than the number that was requested.
					loDock.MoveBandToRow(this, value);
					msDesiredDockingRow = RowsIndex;
					toolbarManager.RedockBands();
					IsDirty = true;
				}
				else
				{
					msDesiredDockingRow = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					IsDirty = true;
					Refresh();
				}
				// Paths that returned earlier send no notification: an unchanged value, a floating
				// or hidden band, a missing dock, or a clamp that landed on the current row.
				if (UiToolbarManager != null)
				{
					UiToolbarManager.PropertyChangedHandler(
						this,
						"DockingRow",
						value,
						ToolbarFeature.NeedRefresh7);
				}
			}
		}

		internal DockAreaTypes DockingAreaInternal
		{
			get
			{
				return myCurrentDockingArea;
			}
			// Changes only the area field, and only when the target's allowed bit is set; the band
			// is not moved between docks or windows. The area is assigned before Size, so the Size
			// setter transposes for the new orientation. A target that is not allowed leaves the
			// area unchanged, but IsDirty is still set.
			set
			{
				DockAreaTypes lgOldValue;

				lgOldValue = myCurrentDockingArea;
				if (value == DockAreaTypes.Floating)
				{
					if ((AllowedDockAreas & DOCKABLE_FLOAT) != 0)
					{
						myCurrentDockingArea = value;
						if (!AutoSize)
						{
							if (!DefaultFloatSize.IsEmpty)
							{
								// Applied only when AutoSize is off and a non-empty default
								// exists; otherwise the current size is kept.
								Size = DefaultFloatSize;
							}
						}
					}
				}
				else if (value == DockAreaTypes.Top)
				{
					if ((AllowedDockAreas & DOCKABLE_TOP) != 0)
					{
						myCurrentDockingArea = value;
						if (!AutoSize)
						{
							if (!DefaultDockedSize.IsEmpty)
							{
								Size = DefaultDockedSize;
							}
						}
					}
				}
				else if (value == DockAreaTypes.Right)
				{
					if ((AllowedDockAreas & DOCKABLE_RIGHT) != 0)
					{
						myCurrentDockingArea = value;
						if (!AutoSize)
						{
							if (!DefaultDockedSize.IsEmpty)
							{
								Size = DefaultDockedSize;
							}
						}
					}
				}
				else if (value == DockAreaTypes.Bottom)
				{
					if ((AllowedDockAreas & DOCKABLE_BOTTOM) != 0)
					{
						myCurrentDockingArea = value;
						if (!AutoSize)
						{
							if (!DefaultDockedSize.IsEmpty)
							{
								Size = DefaultDockedSize;
							}
						}
					}
				}
				else if (value == DockAreaTypes.Left)
				{
					if ((AllowedDockAreas & DOCKABLE_LEFT) != 0)
					{
						myCurrentDockingArea = value;
						if (!AutoSize)
						{
							if (!DefaultDockedSize.IsEmpty)
							{
								Size = DefaultDockedSize;
							}
						}
					}
				}
				// OnDockAreaChange and the manager notification fire only when the area really
				// changed.
				if (lgOldValue != myCurrentDockingArea)
				{
					OnDockAreaChange();
					if (toolbarManager != null)
					{
						toolbarManager.BandDockManager.SuspendPainting();
						toolbarManager.PropertyChangedHandler(
							this,
							"DockingArea",
							myCurrentDockingArea,
							ToolbarFeature.NeedRefresh2);
						toolbarManager.BandDockManager.ResumePainting();
					}
				}
				IsDirty = true;
			}
		}

		[Description("Gets or sets the point where a floating band is located."),
		DefaultValue(typeof(Point), "0,0"),
		Localizable(true)]
		public Point FloatLocation
		{
			get
			{
				return floatLocationValue;
			}
			// The value is always stored. The floating window moves at once only when the band is
			// floating and already has one; otherwise the value waits and is used when a window is
			// created later.
			set
			{
				floatLocationValue = value;
				if ((UiToolbarManager != null) &&
					(UiToolbarManager.BandDockManager != null) &&
					(myCurrentDockingArea == DockAreaTypes.Floating))
				{
					FloatingWindow loForm = UiToolbarManager.BandDockManager.GetFloatingForm(this);
					if (loForm != null)
					{
						loForm.Location = value;
					}
				}
				IsDirty = true;
			}
		}

		[Category("Docking"),
		DefaultValue(DockAreaTypes.Top),
		Description("Gets or sets where a Band is current docked at."),
		Localizable(true)]
		public DockAreaTypes DockingArea
		{
			get
			{
				return myCurrentDockingArea;
			}
			// Before any real move, four cases just store the area. With no manager, the area is
			// stored and OnDockAreaChange fires. With AutoRedraw off, the area is stored and the
			// band refreshes, with no event and no notification. With no parent, or with no dock
			// manager, the area is stored, the band refreshes, the event fires and the manager is
			// notified. Only with all of these present do the branches below move the band.
			set
			{
				DockAreaTypes lgOldArea;
				
				lgOldArea = myCurrentDockingArea;

				if (this.UiToolbarManager == null)
				{
					myCurrentDockingArea = value;
					if (myCurrentDockingArea != lgOldArea)
					{
						OnDockAreaChange();
					}
					return;
				}
				if ((toolbarManager != null) && (!toolbarManager.AutoRedraw))
				{
					myCurrentDockingArea = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					IsDirty = true;
					Refresh();
					return;
				}
				if (UiToolbarManager.Parent == null)
				{
					//the manager is not attached to a parent control yet
					myCurrentDockingArea = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					IsDirty = true;
					Refresh();
					if (myCurrentDockingArea != lgOldArea)
					{
						OnDockAreaChange();
					}
					if (UiToolbarManager != null)
					{
						UiToolbarManager.PropertyChangedHandler(
							this,
							"DockingArea",
							value,
							ToolbarFeature.NeedRefresh2);
					}
					return;
				}
				else
				{
					//no dock manager available yet
					if (UiToolbarManager.BandDockManager == null)
					{
						myCurrentDockingArea = value;
						needsCalcSize = true;
						needsLocationSet = true;
						needsInvalidate = true;
						IsDirty = true;
						Refresh();
						if (myCurrentDockingArea != lgOldArea)
						{
							OnDockAreaChange();
						}
						if (UiToolbarManager != null)
						{
							UiToolbarManager.PropertyChangedHandler(
								this,
								"DockingArea",
								value,
								ToolbarFeature.NeedRefresh2);
						}
						return;
					}
				}
				// When the float bit is clear, the value is ignored and nothing changes.
				if (value == DockAreaTypes.Floating)
				{
					//if the state of the band is allowed to change to floating
					if (AllowFloat)
					{
						Dock loOldDock;

						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						Point loNewPosition;

						//remove the band from the dock
						if (loOldDock != null)
						{
							//compute the screen position of the band so that it
							//stays in place when it becomes floating
							loNewPosition = loOldDock.Parent.PointToScreen(loOldDock.Location);
							loNewPosition.X = loNewPosition.X + this.Location.X;
							loNewPosition.Y = loNewPosition.Y + this.Location.Y;
							loOldDock.RemoveBand(this);
						}
						else
						{
							// With no dock to leave, the last FloatLocation is used as the window
							// position.
							loNewPosition = floatLocationValue;
						}
						myCurrentDockingArea = value;

						// Tools are reparented after the area switch and before any window exists.
						ReparentTools();
						//see if there is already a floating form
						FloatingWindow loForm;
						loForm = toolbarManager.BandDockManager.GetFloatingForm(this);
						// A window is created only if none exists and the band is visible; a
						// hidden band gets its window from the Visible setter later.
						// SaveCachedDockState runs after the area is already Floating and after
						// the band has left its dock, so the cached area is Floating and the row
						// is recorded as alone.
						if (loForm == null &&
							Visible)
						{
							//if not create a new form to hold ourself
							SaveCachedDockState();
							if (!AutoSize && !DefaultFloatSize.IsEmpty)
							{
								Size = DefaultFloatSize;
							}
							else
							{
								IsDirty = true;
								Refresh();
							}
							// The window is owned by the parent form and listed in
							// OwnedPopupForms. It is hidden while it is positioned, then shown
							// without activation and resized to fit the band.
							loForm = new FloatingWindow(toolbarManager, toolbarManager.Parent);
							loForm.CurrentBand = this;
							//add the form to the owner form
							Form loParentForm;
							loParentForm = toolbarManager.Parent.FindForm();
							if (loParentForm != null)
							{
								loParentForm.AddOwnedForm(loForm);
							}
							toolbarManager.OwnedPopupForms.Add(loForm);
							loForm.Visible = false;
							loForm.Location = loNewPosition;
							// Keeps FloatLocation in step with the window's actual position.
							floatLocationValue = loNewPosition;
							loForm.ActivateOnShow = false;
							loForm.TopLevel = true;
							loForm.Visible = true;

							loForm.ManualResize();
						}
						// The floating layout needs new sizes and positions, whether the window is
						// new or already existed.
						needsLocationSet = true;
						needsCalcSize = true;
						Refresh();
					}
					else
					{
						return;
					}
				}
				else if (value == DockAreaTypes.Top)
				{
					//if the the state of band is allowed to change to docked on top
					if (AllowDockTop)
					{
						FloatingWindow loForm;

						//if we are moving from a floating band
						if (myCurrentDockingArea == DockAreaTypes.Floating)
						{
							//close up the floating form and remove link to it
							loForm = this.UiToolbarManager.BandDockManager.GetFloatingForm(this);
							if (loForm != null)
							{
								// Tools are unparented before the window closes, so they are not
								// disposed together with it.
								UnparentTools();
								loForm.Close();
								if (this.UiToolbarManager.Parent.FindForm() != null)
								{
									this.UiToolbarManager.Parent.FindForm().RemoveOwnedForm(loForm);
								}
								this.UiToolbarManager.OwnedPopupForms.Remove(loForm);
								this.UiToolbarManager.BandDockManager.PopUpActive = false;
								this.UiToolbarManager.BandDockManager.PopUpForm = null;
							}
						}
						//remove the band from the dock it is on
						Dock loOldDock;
						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (loOldDock != null && loOldDock.DockedBands.IndexOf(this) != -1)
						{
							loOldDock.RemoveBand(this);
						}

						myCurrentDockingArea = value;
						//get the new Dock object
						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (loOldDock != null)
						{
							if (loOldDock.DockedBands.IndexOf(this) == -1)
							{
								loOldDock.AppendBand(this, false, true);
							}
						}
						ReparentTools();

						// Size is set after the area, so the Size setter transposes for the new
						// orientation.
						if (!AutoSize && !DefaultDockedSize.IsEmpty)
						{
							Size = DefaultDockedSize;
						}
						else
						{
							IsDirty = true;
							Refresh();
						}

						if (loOldDock != null)
						{
							// RecalcLayout runs after the resize, so the dock's rows use the new
							// size.
							loOldDock.RecalcLayout();
						}

						Invalidate();
					}
					else
					{
						return;
					}
				}
				else if (value == DockAreaTypes.Right)
				{
					// Same sequence as the Top branch, for the right dock.
					if (AllowDockRight)
					{
						FloatingWindow loForm;

						//if we are moving from a floating band
						if (myCurrentDockingArea == DockAreaTypes.Floating)
						{
							//close up the floating form and remove link to it
							loForm = this.UiToolbarManager.BandDockManager.GetFloatingForm(this);
							if (loForm != null)
							{
								UnparentTools();
								loForm.Close();
								if (this.UiToolbarManager.Parent.FindForm() != null)
								{
									this.UiToolbarManager.Parent.FindForm().RemoveOwnedForm(loForm);
								}
								this.UiToolbarManager.OwnedPopupForms.Remove(loForm);
								this.UiToolbarManager.BandDockManager.PopUpActive = false;
								this.UiToolbarManager.BandDockManager.PopUpForm = null;
							}
						}
						//remove the band from the dock it is on
						Dock loOldDock;
						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (loOldDock != null)
						{
							if (loOldDock.DockedBands.IndexOf(this) != -1)
							{
								loOldDock.RemoveBand(this);
							}
						}

						myCurrentDockingArea = value;
						//get the new Dock object
						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (loOldDock != null)
						{
							if (loOldDock.DockedBands.IndexOf(this) == -1)
							{
								loOldDock.AppendBand(this, false, true);
							}
						}
						ReparentTools();

						if (!AutoSize && !DefaultDockedSize.IsEmpty)
						{
							Size = DefaultDockedSize;
						}
						else
						{
							IsDirty = true;
							Refresh();
						}

						if (loOldDock != null)
						{
							loOldDock.RecalcLayout();
						}

						Invalidate();
					}
					else
					{
						return;
					}
				}
				else if (value == DockAreaTypes.Bottom)
				{
					// Same sequence as the Top branch, for the bottom dock.
					if (AllowDockBottom)
					{
						FloatingWindow loForm;

						//if we are moving from a floating band
						if (myCurrentDockingArea == DockAreaTypes.Floating)
						{
							//close up the floating form and remove link to it
							loForm = this.UiToolbarManager.BandDockManager.GetFloatingForm(this);
							if (loForm != null)
							{
								UnparentTools();
								loForm.Close();
								if (this.UiToolbarManager.Parent.FindForm() != null)
								{
									this.UiToolbarManager.Parent.FindForm().RemoveOwnedForm(loForm);
								}
								this.UiToolbarManager.OwnedPopupForms.Remove(loForm);
								this.UiToolbarManager.BandDockManager.PopUpActive = false;
								this.UiToolbarManager.BandDockManager.PopUpForm = null;
							}
						}
						//remove the band from the dock it is on
						Dock loOldDock;
						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (loOldDock != null)
						{
							if (loOldDock.DockedBands.IndexOf(this) != -1)
							{
								loOldDock.RemoveBand(this);
							}
						}

						myCurrentDockingArea = value;
						//get the new Dock object
						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (loOldDock != null)
						{
							if (loOldDock.DockedBands.IndexOf(this) == -1)
							{
								loOldDock.AppendBand(this, false, true);
							}
						}
						ReparentTools();

						if (!AutoSize && !DefaultDockedSize.IsEmpty)
						{
							Size = DefaultDockedSize;
						}
						else
						{
							IsDirty = true;
							Refresh();
						}

						if (loOldDock != null)
						{
							loOldDock.RecalcLayout();
						}

						Invalidate();
					}
					else
					{
						return;
					}
				}
				else if (value == DockAreaTypes.Left)
				{
					// Same sequence as the Top branch, for the left dock.
					if (AllowDockLeft)
					{
						FloatingWindow loForm;

						//if we are moving from a floating band
						if (myCurrentDockingArea == DockAreaTypes.Floating)
						{
							//close up the floating form and remove link to it
							loForm = this.UiToolbarManager.BandDockManager.GetFloatingForm(this);
							if (loForm != null)
							{
								UnparentTools();
								loForm.Close();
								if (this.UiToolbarManager.Parent.FindForm() != null)
								{
									this.UiToolbarManager.Parent.FindForm().RemoveOwnedForm(loForm);
								}
								this.UiToolbarManager.OwnedPopupForms.Remove(loForm);
								this.UiToolbarManager.BandDockManager.PopUpActive = false;
								this.UiToolbarManager.BandDockManager.PopUpForm = null;
							}
						}
						//remove the band from the dock it is on
						Dock loOldDock;
						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (loOldDock != null)
						{
							if (loOldDock.DockedBands.IndexOf(this) != -1)
							{
								loOldDock.RemoveBand(this);
							}
						}

						myCurrentDockingArea = value;
						//get the new Dock object
						loOldDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (loOldDock != null)
						{
							if (loOldDock.DockedBands.IndexOf(this) == -1)
							{
								loOldDock.AppendBand(this, false, true);
							}
						}
						ReparentTools();

						if (!AutoSize && !DefaultDockedSize.IsEmpty)
						{
							Size = DefaultDockedSize;
						}
						else
						{
							IsDirty = true;
							Refresh();
						}

						if (loOldDock != null)
						{
							loOldDock.RecalcLayout();
						}

						Invalidate();
					}
					else
					{
						return;
					}
				}
				// Reached only after a successful move. The event and notification fire only when
				// the area actually differs from the area at entry.
				if (myCurrentDockingArea != lgOldArea)
				{
					ReparentTools();
					OnDockAreaChange();

					if (UiToolbarManager != null)
					{
						UiToolbarManager.PropertyChangedHandler(
							this,
							"DockingArea",
							value,
							ToolbarFeature.NeedRefresh2);
					}
				}
			}
		}

		internal int DockingOffsetInternal
		{
			get
			{
				return msDesiredDockingOffset;
			}
			// Unlike DockingOffset, negative values are clamped to 0 instead of throwing, and no
			// row reorder or manager notification takes place.
			set
			{
				if (value == msDesiredDockingOffset) return;

				if (value < 0)
				{
					msDesiredDockingOffset = 0;
				}
				else
				{
					msDesiredDockingOffset = value;
				}

				needsLocationSet = true;
				needsInvalidate = true;
				IsDirty = true;
				Refresh();
			}
		}

		[Description("The number of pixels the band is from the left or top edge of the dock area."),
		Localizable(true),
		DefaultValue(0),
		Category("Docking")]
		public int DockingOffset
		{
			get
			{
				return msDesiredDockingOffset;
			}
			// Negative values throw. When the band is in a row, the row moves it to the front and
			// is invalidated so every band's position is recomputed; otherwise the band refreshes
			// by itself. The manager notification is bracketed by a suspend and resume of
			// painting.
			set
			{
				if (value == msDesiredDockingOffset) return;

				if (value < 0)
				{
					throw new ArgumentOutOfRangeException("value must be 0 or greater.");
				}

				msDesiredDockingOffset = value;

				if (RowLocation != null)
				{
					RowLocation.MoveToFront(this);
					//invalidate to ensure everything gets recalculated
					RowLocation.Invalidate();
					IsDirty = true;
				}
				else 
				{
					needsLocationSet = true;
					needsInvalidate = true;
					IsDirty = true;
					Refresh();
				}
				if (UiToolbarManager != null)
				{
					UiToolbarManager.BandDockManager.SuspendPainting();
					UiToolbarManager.PropertyChangedHandler(
						this,
						"DockingOffset",
						value,
						ToolbarFeature.NeedRefresh7);
					UiToolbarManager.BandDockManager.ResumePainting();
				}
			}
		}

		[Category("Appearance"),
		Localizable(true),
		Description("Gets or sets the style of the GrabHandle.")]
		public GrabHandleTypes GrabHandle
		{
			get
			{
				return msGrabHandleType;
			}
			// A change forces a full recompute of size and locations, because the handle takes up
			// space in the band's length.
			set
			{
				if (msGrabHandleType != value)
				{
					msGrabHandleType = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					IsDirty = true;
					Refresh();
					if (UiToolbarManager != null)
					{
						UiToolbarManager.PropertyChangedHandler(
							this,
							"GrabHandle",
							value,
							ToolbarFeature.NeedRefresh2);
					}
				}				
			}
		}

		/// <summary>
		/// Designer reset and serialization pair: the value is serialized only when it is not
		/// Default. Reset writes the field directly, so no refresh follows.
		/// </summary>
		protected virtual void ResetGrabHandle()
		{
			msGrabHandleType = GrabHandleTypes.Default;
		}

		protected virtual bool ShouldSerializeGrabHandle()
		{
			return msGrabHandleType != GrabHandleTypes.Default;
		}

		[Category("Appearance"),
		Localizable(true),
		DefaultValue(typeof(Size), "0,0"),
		Description("Gets or sets the initial size of the band when it is floating. Valid when AutoSize is false;")]
		public Size DefaultFloatSize
		{
			get
			{
				return msDefaultFloatSize;
			}
			// Plain store with no immediate effect. The size is applied on the next switch to
			// floating, and only when AutoSize is off and the size is non-empty.
			set
			{
				msDefaultFloatSize = value;
			}
		}

		/// <summary>
		/// Clears the whole owner collection of the row, not only this band's entry, then clears
		/// the row itself and drops the reference.
		/// </summary>
		protected override void CleanUp()
		{
			if (mNewLocationCache != null)
			{
				if (mNewLocationCache.Owner != null)
				{
					mNewLocationCache.Owner.Clear();
					mNewLocationCache.Owner = null;
				}
				mNewLocationCache.Clear();
				mNewLocationCache = null;
			}
		}

		[Localizable(true),
		Category("Appearance"),
		DefaultValue(typeof(Size), "0,0"),
		Description("Gets or sets the initial size of the band when it is docked. Valid when AutoSize is false;")]
		public Size DefaultDockedSize
		{
			// Both branches return the stored size as given. It is applied through the Size
			// setter, which transposes for left and right docks: 200x25 is stored as 25x200, and
			// Size then reads back 200x25.
			get
			{
				if ((myCurrentDockingArea == DockAreaTypes.Left) || 
					(myCurrentDockingArea == DockAreaTypes.Right))
				{
					Size lsReturn = Size.Empty;
					lsReturn.Width = msDefaultDockedSize.Width ;
					lsReturn.Height = msDefaultDockedSize.Height ;
					return lsReturn;
				}
				else
				{
					return msDefaultDockedSize;
				}
			}
			set
			{
				msDefaultDockedSize = value;
			}
		}

		[Description("Gets or sets whether a band is Allowed to be hidden (closed)."),
		DefaultValue(true),
		Localizable(true)]
		public bool AllowHide
		{
			get
			{
				return allowHideValue;
			}
			// Plain flag with no refresh or notification. It is persisted in both layout formats.
			set
			{
				allowHideValue = value;
			}
		}

		[Localizable(true),
		Description("Gets or sets whether a band displays on the Toolbar Options button on the far side.")]
		public bool ShowToolbarOptions
		{
			get
			{
				return mbShowToolbarOptions;
			}
			// A change forces a relayout. HitTest reports MoreTools only while this is true.
			set
			{
				if (mbShowToolbarOptions != value)
				{
					mbShowToolbarOptions = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					IsDirty = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// The default is true, so the value is serialized only when it is false.
		/// </summary>
		protected virtual void ResetShowToolbarOptions()
		{
			mbShowToolbarOptions = true;
		}

		protected virtual bool ShouldSerializeShowToolbarOptions()
		{
			return mbShowToolbarOptions == false;
		}

		[Description("Gets or sets whether a band is to strecth to fill the entire docking row."),
		Localizable(true)]
		public bool Stretch
		{
			get
			{
				return mbDesiredStretch;
			}
			// Turning stretch off moves the band down one row if the row has other bands. Turning
			// it on increments DockingRow for every band in the row, this band included. Each
			// increment goes through the DockingRow setter, which can move that band, and the band
			// count is read once before the loop.
			set
			{
				if (value == mbDesiredStretch) return;

				mbDesiredStretch = value;

				if (mbDesiredStretch == false)
				{
					if (RowLocation != null)
					{
						if (RowLocation.Count > 1)
						{
							DockingRow++;
						}
					}
				}
				else
				{
					if (RowLocation != null)
					{
						int liBands = RowLocation.Count;
						if (liBands > 1)
						{
							DockableBand lo;
							for (int liCurrentBand = 0; liCurrentBand < liBands; liCurrentBand++)
							{
								lo = (DockableBand)RowLocation[liCurrentBand];
								lo.DockingRow++;
							}
						}
					}
				}

				needsCalcSize = true;
				needsLocationSet = true;
				needsInvalidate = true;
				IsDirty = true;
				Refresh();
				if (UiToolbarManager != null)
				{
					UiToolbarManager.PropertyChangedHandler(
						this,
						"Stretch",
						value,
						ToolbarFeature.NeedRefresh1);
				}
			}
		}

		/// <summary>
		/// Resets through the property, so the row moves described in the Stretch setter take
		/// place.
		/// </summary>
		protected virtual void ResetStretch()
		{
			Stretch = false;
		}

		/// <summary>
		/// Serialized only when stretched, which makes false the default.
		/// </summary>
		protected virtual bool ShouldSerializeStretch()
		{
			bool lbDefaultStretched = true;
			return (mbDesiredStretch == lbDefaultStretched);
		}

		[DefaultValue(false),
		Localizable(true),
		Description("Gets or sets if the band is locked in place.")]
		public bool Locked
		{
			get
			{
				return msLocked;
			}
			// Stores the value and notifies the manager; nothing in this class relayouts because
			// of it.
			set
			{
				msLocked = value;
				if (UiToolbarManager != null)
				{
					UiToolbarManager.PropertyChangedHandler(
						this,
						"Locked",
						value,
						ToolbarFeature.NeedRefresh1);
				}
			}
		}

		internal int MinWidthBand
		{
			// The smallest length the band can have along its dock. For a docked Menubar that
			// wraps and shows embedded control-box parts, the widest of MinimumWidth, the icon,
			// the three buttons together and the caption is used, plus the handle, the options
			// button and the margins; for example, MinimumWidth 40 and three 16-pixel buttons give
			// 48 plus those parts. Other bands add every part, measured on the axis of the dock.
			get
			{
				if ((this is Menubar) && 
					(toolbarManager.BandDockManager.EmbeddedControlBoxPart != 0) &&
					(myCurrentDockingArea != DockAreaTypes.Floating) && 
					(ToolsOverflow == ToolOverflowTypes.WrapTools))
				{
					int lgiSize = MinimumWidth;

					if (MdiIconArea.Width > lgiSize)
					{
						lgiSize = MdiIconArea.Width;
					}

					int lgLocal = MdiCloseArea.Width + MdiRestoreArea.Width + MdiMinArea.Width;

					if (lgLocal > lgiSize)
					{
						lgiSize = lgLocal;
					}

					if (CaptionArea.Width > lgiSize)
					{
						lgiSize = CaptionArea.Width;
					}

					return lgiSize + GrabHandleArea.Width + MoreToolsArea.Width +
						Margins.Left + Margins.Right;
				}
				else if ((myCurrentDockingArea == DockAreaTypes.Left) 
					|| (myCurrentDockingArea == DockAreaTypes.Right))
				{

					return GrabHandleArea.Height + MoreToolsArea.Height + CaptionArea.Height + ToolsHSpacing + ToolsHSpacing
						+ MinimumWidth + Margins.Top + Margins.Bottom + MdiCloseArea.Height +
							MdiRestoreArea.Height + MdiMinArea.Height + MdiIconArea.Height;
				}
				else if (myCurrentDockingArea == DockAreaTypes.Floating)
				{
					// A floating band has no grab handle area, so fixed spacing and grab widths
					// stand in for it.
					return Band.DefaultSpacing + Band.GrabWidth + CaptionArea.Width + ToolsHSpacing + ToolsHSpacing
						+ MinimumWidth + Margins.Right + Margins.Left + MdiCloseArea.Width +
							MdiRestoreArea.Width + MdiMinArea.Width + MdiIconArea.Width;
				}
				else	//docked top and bottom where grab handle and more tools need to be included
				{
					return GrabHandleArea.Width + MoreToolsArea.Width + CaptionArea.Width + ToolsHSpacing
						+ ToolsHSpacing + MinimumWidth + Margins.Right + Margins.Left + MdiCloseArea.Width +
							MdiRestoreArea.Width + MdiMinArea.Width + MdiIconArea.Width;
				}


			}
		}

		internal int MinimumWidth
		{
			// Length of the single longest visible tool along the band's axis, using its height on
			// vertical docks and SpringSize for spring tools; 0 when no tool is visible. For
			// example, widths 23, 80 and 30 give 80.
			get
			{
				int liLength = 0, liCurrLength = 0;
				bool lbVertical = ((myCurrentDockingArea == DockAreaTypes.Left) || (myCurrentDockingArea == DockAreaTypes.Right));

				foreach (Tool loTemp in Tools)
				{
					if (loTemp.Visible && loTemp.InternalVisibleTool)
					{
						if (loTemp is ISpringSizable && ((ISpringSizable)loTemp).IsSpring)
						{
							if (lbVertical)
							{
								liCurrLength = ((ISpringSizable)loTemp).SpringSize.Height;
							}
							else
							{
								liCurrLength = ((ISpringSizable)loTemp).SpringSize.Width;
							}
						}
						else
						{
							if (lbVertical)
							{
								liCurrLength = loTemp.Size.Height;
							}
							else
							{
								liCurrLength = loTemp.Size.Width;
							}
						}
						if (liCurrLength > liLength)
						{
							liLength = liCurrLength;
						}
					}
				}
				return liLength;
			}
		}

		internal int MaxWidthBand
		{
			// Length needed to put every tool on one line. The spacing counts all tools, hidden
			// ones too, plus one: 3 tools with a spacing of 2 add 8. A fixed 2 pixels is added at
			// the end.
			get
			{
				int liLength = Margins.Left + GrabHandleArea.Width + MaximumWidth +
					MoreToolsArea.Width + Margins.Right + (Tools.Count + 1) * ToolsHSpacing +
					CaptionArea.Width + MdiIconArea.Width + MdiMinArea.Width +
					MdiRestoreArea.Width + MdiCloseArea.Width + 2;

				return liLength;
			}
		}

		internal int MaximumWidth
		{
			// Without AutoSize this is the current Size.Width, already transposed for the dock;
			// with AutoSize it is the sum of the visible tool widths.
			get
			{
				if (AutoSize == false)
				{
					return Size.Width;
				}
				else
				{
					int liLength = 0;
					foreach (Tool loTemp in Tools)
					{
						if (loTemp.Visible && loTemp.InternalVisibleTool)
						{
							liLength += loTemp.Size.Width;
						}
					}
					return liLength;
				}
			}
		}

		internal int MaximumHeight
		{
			// Sum of the visible tool heights, plus 6 for each visible tool that begins a group,
			// including the first tool if it is flagged.
			get
			{
				int liLength = 0;
				foreach (Tool loTemp in this.Tools)
				{
					if (loTemp.Visible && loTemp.InternalVisibleTool)
					{
						liLength += loTemp.Size.Height;
						if (loTemp.BeginGroup == true)
						{
							liLength += 6;	//margin between tool groups
						}
					}
				}
				return liLength;
			}
		}

		[Category("Appearance"),
		DefaultValue(true),
		Description("Gets or sets if this band is Visible."),
		Localizable(true)]
		public override bool Visible
		{
			get
			{
				return base.Visible;

			}
			// Whatever the base class records decides what happens next. Floating bands get a
			// window created or reused when shown, and closed and disposed when hidden. Docked
			// bands are re-added from the cached state when shown, and cached and removed when
			// hidden. Nothing beyond the base flag happens while a layout load is in progress or
			// before a parent and dock manager exist.
			set
			{
				base.Visible = value;

				// If the base class did not take the requested value, the dock and window are left
				// alone.
				if (base.Visible != value)
				{
					return;
				}

				if ((toolbarManager != null) &&
					(toolbarManager.Parent != null) &&
					(toolbarManager.BandDockManager != null))
				{
					if (toolbarManager.BandDockManager.LayoutLoadInProgress)
					{
						return; 
					}
					if (myCurrentDockingArea == DockAreaTypes.Floating)
					{
						FloatingWindow loForm = toolbarManager.BandDockManager.GetFloatingForm(this);
						if (value == true)
						{
							if (loForm != null)
							{
								// A window that has already been disposed is unregistered and
								// replaced.
								if (loForm.IsDisposed || loForm.Disposing)
								{
									if (toolbarManager.Parent.FindForm() != null)
									{
										toolbarManager.Parent.FindForm().RemoveOwnedForm(loForm);
									}
									toolbarManager.OwnedPopupForms.Remove(loForm);
									loForm = null;
								}
							}
							
							if (loForm == null)
							{
								loForm = new FloatingWindow(toolbarManager, toolbarManager.Parent);
								//add the form to the owner form
								if (toolbarManager.Parent.FindForm() != null)
								{
									toolbarManager.Parent.FindForm().AddOwnedForm(loForm);
								}
								toolbarManager.OwnedPopupForms.Add(loForm);
								needsCalcSize = true;
								needsLocationSet = true;
								needsInvalidate = true;
								IsDirty = true;
								Refresh();
								//link things up
								loForm.CurrentBand = this;
							}

							// Point.Empty is (0,0), so a band saved exactly at the screen origin
							// opens at the mouse position instead.
							if (FloatLocation.IsEmpty == true)
							{
								FloatLocation = Control.MousePosition;
							}

							loForm.Location = FloatLocation;
							ReparentTools();

							// Shown only if hidden, then resized to fit the band in every case.
							if (!loForm.Visible)
								loForm.Visible = value;
							loForm.ManualResize();
						}
						else
						{
							if (loForm != null)
							{
								UnparentTools();
								loForm.Close();
								loForm.Dispose();

								loForm = null;
							}
						}
					}
					else	//docked
					{
						// The current dock is used only to check that it exists and that the band
						// is not already in it; the band is then added to the dock named by the
						// cached area, which can be a different one.
						Dock loDock = toolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
						if (value == true)
						{
							//makes sure the dock is there...if not, the band stays
							//hidden until it is redocked in the right place
							if (loDock != null)
							{
								//make sure we have not already been added
								if (!loDock.DockedBands.Contains(this))
								{
									ReparentTools();
									//use the cached values for this band
									DockAreaTypes ldNewDock;
									int liRowAlone;
									bool lbAlone;
									RestoreCachedDockState(out ldNewDock, out liRowAlone, out lbAlone);

									Dock loNewDock = toolbarManager.BandDockManager.GetDock(ldNewDock);

									if (loNewDock != null)
									{
										// A cached row of -1 is placed on row 0.
										if (liRowAlone == -1)
										{
											liRowAlone = 0;
										}
										loNewDock.AddBandToRow(this, liRowAlone, lbAlone);
									}
									else
									{
										this.Invalidate();
									}
								}
							}
						}
						else
						{
							UnparentTools();
							//cache values to use the next time we make ourself visible
							SaveCachedDockState();

							if (loDock != null)
							{
								loDock.RemoveBand(this);
								this.Invalidate();
							}
						}
					}
					// Fixed-size bands rewrap their tools on show, because the dock's available
					// length may have changed.
					if (!AutoSize && value)
					{
						LayoutToolsWrap(false);
					}
				}
			}
		}

		/// <summary>
		/// Floating bands refit and repaint their window; docked bands repaint only their BandArea
		/// on the dock. With no manager or dock manager nothing happens.
		/// </summary>
		internal virtual void Invalidate()
		{
			if (UiToolbarManager == null || UiToolbarManager.BandDockManager == null)
				return;
			if (myCurrentDockingArea == DockAreaTypes.Floating)
			{
				FloatingWindow form = UiToolbarManager.BandDockManager.GetFloatingForm(this);
				if (form != null)
				{
					form.ManualResize();
					form.Invalidate();
				}
			}
			else
			{
				Dock dock = UiToolbarManager.BandDockManager.GetDock(myCurrentDockingArea);
				if (dock != null)
				{
					dock.Invalidate(BandArea);
				}
			}
		}

		/// <summary>
		/// Changes how many rows a floating or horizontal band wraps into; lengthHorizFloat holds
		/// the number of extra rows. With AutoSize, decreasing stops at 0 extra rows, and
		/// increasing stops once each visible tool has its own row or the width is already at
		/// MinimumWidth.
		/// </summary>
		internal void AdjustWrapRows(bool bIncrease)
		{
			if (AutoSize && bIncrease == false && lengthHorizFloat < 1)
			{
				return;
			}
			int liTempTools = 0;

			int liCount = tools.Count;
			for (int loPos = 0; loPos < liCount; loPos++)
			{
				Tool loTemp = tools[loPos];
				if (loTemp.Visible && loTemp.InternalVisibleTool)
				{
					liTempTools++;
				}
			}
			if (AutoSize)
			{
				if (bIncrease)
				{
					if (lengthHorizFloat + 1 >= liTempTools)
					{
						//nothing to do since it's already split into the max number of rows
						return;
					}
					else
					{
						if (this.Size.Width <= this.MinimumWidth)
						{
							return;
						}
					}
				}
			}
			bool lbFull;
			if ((myCurrentDockingArea == DockAreaTypes.Floating) ||
				(myCurrentDockingArea == DockAreaTypes.Bottom) ||
				(myCurrentDockingArea == DockAreaTypes.Top))
			{
				lbFull = false;
				if (AutoSize)
				{
					if (bIncrease)
					{
						lengthHorizFloat++;
					}
					else
					{
						lengthHorizFloat--;
					}
				}
				// Packing is repeated until the row count settles. Decreasing lowers the target
				// each time the packing yields more rows than requested; increasing raises it
				// while the packing yields fewer. A width clamped to MinimumWidth ends the loop
				// unless a decrease reopens it.
				int liIncreaseCount = lengthHorizFloat;
				while (lbFull == false)
				{
					// The target row width is the full length divided by the row count, and never
					// less than the longest tool.
					int liWidth = MaximumWidth / (lengthHorizFloat + 1);
					if (AutoSize == false)
					{
						liWidth = MaximumWidth;
					}
					if (liWidth < MinimumWidth)
					{
						liWidth = MinimumWidth;
						lbFull = true;
					}
					int liTotalWidth = 0;
					int liCurrentRow = 0;
					for (int loPos = 0; loPos < liCount; loPos++)
					{
						Tool loTemp = Tools[loPos];
						if (loTemp.InternalVisibleTool && loTemp.Visible)
						{
							// A tool stays on the row if half its width still fits. For example,
							// with a width of 60 and three 40-pixel tools: 0+20 and 40+20 fit,
							// while 80+20 does not, so the third tool starts row 1.
							if (liTotalWidth + loTemp.Size.Width / 2 <= liWidth)
							{
								liTotalWidth += loTemp.Size.Width;
							}
							else
							{
								liTotalWidth = loTemp.Size.Width;
								liCurrentRow++;
							}
							loTemp.FloatWrapRow = liCurrentRow;
						}
					}
					if (AutoSize && (bIncrease == false) && (liCurrentRow > liIncreaseCount))
					{
						liIncreaseCount--;
						lengthHorizFloat = liIncreaseCount;
						lbFull = false;
					}
					else if (AutoSize && (bIncrease == true) && (liCurrentRow < liIncreaseCount))
					{
						liIncreaseCount++;
						lengthHorizFloat = liIncreaseCount;
					}
					else
					{
						// The final extra-row count is the one the packing actually produced, not
						// the requested one.
						lbFull = true;
						IsDirty = true;
						needsCalcSize = true;
						needsLocationSet = true;
						lengthHorizFloat = liCurrentRow;
					}
				}
			}
			else
			{
				// The vertical case splits by height, with at least 25 per column, and places
				// every tool whether visible or not.
				int liHeight = Size.Height / (lengthHorizFloat + 1);
				if (liHeight < 25)
				{
					liHeight = 25;
				}
				int liTotalHeight = 0;
				int liCurrentRow = 0;
				for (int loPos = 0; loPos < liCount; loPos++)
				{
					Tool loTemp = Tools[loPos];
					if (liTotalHeight + loTemp.Size.Height <= liHeight)
					{
						liTotalHeight += loTemp.Size.Height;
					}
					else
					{
						liTotalHeight = loTemp.Size.Height;
						liCurrentRow++;
					}
					loTemp.FloatWrapRow = liCurrentRow;
				}
				lengthHorizFloat = liCurrentRow;
			}
		}

		/// <summary>
		/// Assigns DockedWrapRow to each tool of a docked band and measures the band's thickness;
		/// floating bands return at once. With bReset, or when tools do not wrap, every row index
		/// is set to 0 and the pass only measures, so tools that do not fit stay on row 0.
		/// </summary>
		internal void LayoutToolsWrap(bool bReset)
		{
			if (myCurrentDockingArea == DockAreaTypes.Floating)
				return;

			if (bReset || ToolsOverflow != ToolOverflowTypes.WrapTools)
			{
				foreach (Tool loTemp in this.Tools)
				{
					loTemp.DockedWrapRow = 0;
				}
				lengthVertFloat = 0;
				bReset = true;
			}

			bool lbHorizontal = (myCurrentDockingArea == DockAreaTypes.Floating)
				|| (myCurrentDockingArea == DockAreaTypes.Bottom)
				|| (myCurrentDockingArea == DockAreaTypes.Top);

			int liIconLength = 0;
			int liButtonsLength = 0;
			int liIconHeight = 0;
			int liButtonsHeight = 0;
			int liShadow = GetShadowWidth(toolbarManager.ToolbarStyle) * 2;

			// Each embedded control-box bit adds one part: 8 the icon, 4 minimize, 2 restore and 1
			// close, the last two with 2 extra pixels each. The icon is reserved on the first row,
			// and the buttons after the last tool.
			if ((this is Menubar) && (toolbarManager.BandDockManager.EmbeddedControlBoxPart != 0))
			{
				int liParts = toolbarManager.BandDockManager.EmbeddedControlBoxPart;

				if ((liParts & 8) != 0)
				{
					liIconLength += MdiIconArea.Width;
					liIconHeight = MdiIconArea.Height;
				}

				if ((liParts & 4) != 0)
				{
					liButtonsLength += MdiMinArea.Width;
					liButtonsHeight = MdiMinArea.Height;
				}

				if ((liParts & 2) != 0)
				{
					liButtonsLength += MdiRestoreArea.Width + 2;
					liButtonsHeight = MdiRestoreArea.Height;
				}

				if ((liParts & 1) != 0)
				{
					liButtonsLength += MdiCloseArea.Width + 2;
					liButtonsHeight = MdiCloseArea.Height;
				}
			}

			if (lbHorizontal)
			{
				// The display length is never less than the longest tool plus the fixed parts, so
				// at least one tool fits on a row.
				if (LengthHorizDisplay < MinimumWidth + Margins.Left + CaptionArea.Width + Margins.Right +
					GrabHandleArea.Width + MoreToolsArea.Width + 2 * ToolsHSpacing + liIconLength)
				{
					LengthHorizDisplay = MinimumWidth + Margins.Left + CaptionArea.Width + Margins.Right +
						GrabHandleArea.Width + MoreToolsArea.Width + 2 * ToolsHSpacing + liIconLength;
				}

				// This is only the starting row height; taller tools raise it.
				int liRowHeight = 19;
				if (this is Statusbar)
				{
					liRowHeight = 18;
				}

				//height of the band
				int liNewHeight = 0;
				//width of the current tool row
				int liRowWidth = CaptionArea.Width + ToolsHSpacing;
				//current row
				int liNewRow = 0;

				//account for grab handle and toolbar options
				int liEdges = 0;
				if (DockingArea != DockAreaTypes.Floating)
				{
					liEdges += MoreToolsArea.Width;
					liEdges += GrabHandleArea.Width;
				}
				// Reserved length that tools cannot use: the margins, the handle and options
				// button when docked, and the shadow on both sides.
				int liReserved = Margins.Left + Margins.Right + liEdges + liShadow;

				//true while the next tool would be the first on its row
				bool lbFirst = true;

				int liCount = Tools.Count;
				for (int liPos = 0; liPos < liCount; liPos++)
				{
					Tool loTemp = Tools[liPos];
					if (loTemp.Visible && loTemp.InternalVisibleTool)
					{
						int liAdditional = 0;
						if (liNewRow == 0)
						{
							liAdditional = liIconLength;
						}
						int liCurrentToolLength = loTemp.Size.Width;

						if (loTemp is ISpringSizable && ((ISpringSizable)loTemp).IsSpring)
						{
							liCurrentToolLength = ((ISpringSizable)loTemp).SpringSize.Width;
						}

						if (loTemp.BeginGroup && lbFirst == false)
						{
							liCurrentToolLength += 6;
						}

						// A tool fits if the row plus the tool and one spacing stays within the
						// display length minus the reserved length, one more spacing and, on the
						// first row, the icon. For example: length 200, reserved 20, spacing 2, no
						// caption or icon, three 60-pixel tools. The limit is 178, the row reaches
						// 64 and then 126, and 188 for the third tool does not fit, so it wraps.
						if (liRowWidth + liCurrentToolLength + ToolsHSpacing <=
							LengthHorizDisplay - (liReserved + ToolsHSpacing + liAdditional))
						{
							liRowWidth += liCurrentToolLength + ToolsHSpacing;
							if (liRowHeight < loTemp.Size.Height)
							{
								liRowHeight = loTemp.Size.Height;
							}

							lbFirst = false;
						}
						else if (!bReset)
						{
							// When the previous tool also started a row, the height added is the
							// icon height rather than the current row height.
							if (lbFirst)
							{
								liRowWidth = liCurrentToolLength + ToolsHSpacing;
								liNewHeight += liIconHeight + ToolsVSpacing;
								liRowHeight = loTemp.Size.Height;
								liNewRow++;
								lbFirst = true;
							}
							else
							{
								liRowWidth = liCurrentToolLength + ToolsHSpacing;
								liNewHeight += liRowHeight + ToolsVSpacing;
								liRowHeight = loTemp.Size.Height;
								liNewRow++;
								lbFirst = true;
							}
						}
						loTemp.DockedWrapRow = liNewRow;
						// After the last tool, if the remaining row cannot also hold the
						// control-box buttons, the buttons get a row of their own.
						if (liPos == liCount - 1
							&& !bReset
							&& liRowWidth > LengthHorizDisplay - (liReserved + ToolsHSpacing + liButtonsLength + liAdditional))
						{
							//the control box buttons need a row of their own
							liRowWidth = liButtonsLength + ToolsHSpacing;
							liNewHeight += liRowHeight + ToolsVSpacing;
							liRowHeight = liButtonsHeight;
							liNewRow++;
							lbFirst = true;
						}
					}
				}

				// Stores the extra-row count, which Wrapped uses to report a docked band as
				// wrapped.
				lengthVertFloat = liNewRow;
				// AutoSize thickness is the rows already closed, plus the last row, margins, two
				// vertical spacings and the shadow.
				if (AutoSize)
				{
					liNewHeight += liRowHeight + Margins.Top + Margins.Bottom + 2 * ToolsVSpacing + liShadow;
					HeightHorizDisplay = liNewHeight;
				}
				else
				{
					HeightHorizDisplay = this.HeightHorizActual;
				}
			}
			else
			{
				// Vertical docks run the same packing down columns: the column length is checked
				// against the display length, and the column widths add up to the band's
				// thickness.
				if (LengthHorizDisplay < MinimumWidth + Margins.Top + CaptionArea.Height + Margins.Bottom +
					GrabHandleArea.Height + MoreToolsArea.Height + 2 * ToolsHSpacing + liIconLength)
				{
					LengthHorizDisplay = MinimumWidth + Margins.Top + CaptionArea.Height + Margins.Bottom +
						GrabHandleArea.Height + MoreToolsArea.Height + 2 * ToolsHSpacing + liIconLength;
				}

				//current column
				int liNewColumn = 0;
				//width of the current column
				int liColumnWidth = 19;
				//width of the band
				int liNewWidth = 0;
				//length of the current tool column
				int liColumnLength = CaptionArea.Height;
				int liReserved = Margins.Top + Margins.Bottom + GrabHandleArea.Height + MoreToolsArea.Height + liShadow;

				bool lbFirst = true;

				int liCount = Tools.Count;
				for (int liPos = 0; liPos < liCount; liPos++)
				{
					Tool loTemp = Tools[liPos];
					if (loTemp.Visible && loTemp.InternalVisibleTool)
					{
						int liAdditional = 0;
						if (liNewColumn == 0)
						{
							liAdditional = liIconLength;
						}
						int liCurrentToolLength = loTemp.Size.Height;

						if (loTemp.BeginGroup && lbFirst == false)
						{
							liCurrentToolLength += 6;
						}

						// Same fit test as the horizontal pass, applied to tool heights.
						if (liColumnLength + liCurrentToolLength + ToolsHSpacing <=
							LengthHorizDisplay - (liReserved + ToolsHSpacing + liAdditional))
						{
							liColumnLength += liCurrentToolLength + ToolsHSpacing;
							if (liColumnWidth < loTemp.Size.Width)
							{
								liColumnWidth = loTemp.Size.Width;
							}

							lbFirst = false;
						}
						else if (!bReset)
						{
							if (lbFirst)
							{
								liColumnLength = liCurrentToolLength + ToolsHSpacing;
								liNewWidth += liIconHeight + ToolsVSpacing;
								liColumnWidth = loTemp.Size.Width;
								liNewColumn++;
								lbFirst = true;
							}
							else
							{
								liColumnLength = liCurrentToolLength + ToolsHSpacing;
								liNewWidth += liColumnWidth + ToolsVSpacing;
								liColumnWidth = loTemp.Size.Width;
								liNewColumn++;
								lbFirst = true;
							}
						}
						loTemp.DockedWrapRow = liNewColumn;
						if (liPos == liCount - 1
							&& !bReset
							&& liColumnLength > LengthHorizDisplay - (liReserved + ToolsHSpacing + liButtonsLength + liAdditional))
						{
							liColumnLength = liButtonsLength + ToolsHSpacing;
							liNewWidth += liColumnWidth + ToolsVSpacing;
							liColumnWidth = liButtonsHeight;
							liNewColumn++;
							lbFirst = true;
						}
					}
				}

				lengthVertFloat = liNewColumn;
				if (AutoSize)
				{
					liNewWidth += liColumnWidth + Margins.Top + Margins.Bottom + 2 * ToolsVSpacing + liShadow;
					HeightHorizDisplay = liNewWidth;
				}
				else
				{
					HeightHorizDisplay = this.HeightHorizActual;
				}
			}

			// The layout is always marked dirty, even when no row changed.
			IsDirty = true;
		}

		[Browsable(false)]
		internal int RowOffsetDisplay
		{
			get
			{
				return miRowOffsetDisplay;
			}
			// Negative values are stored as 0.
			set
			{
				if (value == miRowOffsetDisplay)
				{
					return;
				}
				if (value < 0)
				{
					miRowOffsetDisplay = 0;
				}
				else
				{
					miRowOffsetDisplay = value;
				}
			}
		}

		[Browsable(false)]
		internal BandRow RowLocation
		{
			get
			{
				return mNewLocationCache;
			}
			// When a row is assigned, the band's cross coordinate snaps to the row origin: Y on
			// top and bottom docks, X on left and right docks. Assigning null leaves BandArea
			// alone.
			set
			{
				if (mNewLocationCache == value)
				{
					return;
				}
				mNewLocationCache = value;
				if (mNewLocationCache != null)
				{
					Rectangle loTemp = this.BandArea;
					if ((myCurrentDockingArea == DockAreaTypes.Top) ||
						(myCurrentDockingArea == DockAreaTypes.Bottom))
					{
						loTemp.Y = mNewLocationCache.Origin.Y;
					}
					else if ((myCurrentDockingArea == DockAreaTypes.Right) ||
						(myCurrentDockingArea == DockAreaTypes.Left))
					{
						loTemp.X = mNewLocationCache.Origin.X;
					}
					this.BandArea = loTemp;
				}
			}
		}

		internal int LengthHorizActual
		{
			// Length along the dock axis. Size is already transposed for vertical docks, so its
			// height is used there.
			get
			{
				if ((DockAreaTypes.Bottom == myCurrentDockingArea) || (DockAreaTypes.Top == myCurrentDockingArea))
				{
					return Size.Width;
				}
				else if ((DockAreaTypes.Left == myCurrentDockingArea) || (DockAreaTypes.Right == myCurrentDockingArea))
				{
					return Size.Height;
				}
				else
				{
					return Size.Width;
				}
			}
		}

		/// <summary>
		/// Position of the band inside its row; -1 when it has no row.
		/// </summary>
		internal int RowIndex
		{
			get
			{
				if (mNewLocationCache == null) return -1;
				return mNewLocationCache.IndexOf(this);
			}
		}

		/// <summary>
		/// Index of the band's row inside its owner; -1 when it has no row or the row has no owner.
		/// </summary>
		internal int RowsIndex
		{
			get
			{
				if (mNewLocationCache == null) return -1;
				if (mNewLocationCache.Owner == null) return -1;
				return mNewLocationCache.Owner.IndexOf(mNewLocationCache);
			}
		}

		/// <summary>
		/// Tests in a fixed order: first the BandArea bounds (a floating band asks its window about
		/// points outside them), then each visible tool, then the MDI areas, then the window frame
		/// or the handle and options button, and finally Border.
		/// </summary>
		protected override BandHitTestValues HitTest(Point pt, ref Tool toolReturn)
		{
			if (BandArea.Contains(pt) == false)
			{
				toolReturn = null;

				if (DockingArea == DockAreaTypes.Floating)
				{
					FloatingWindow loTest = this.UiToolbarManager.BandDockManager.GetFloatingForm(this);
					if (loTest != null)
					{
						return loTest.GetHitTestValue(pt);
					}
				}

				return BandHitTestValues.Nothing;
			}

			foreach (Tool loTool in Tools)
			{
				if (loTool.Visible && loTool.InternalVisibleTool && loTool.InvokeHitTest(pt) != 0)
				{
					toolReturn = loTool;
					return BandHitTestValues.Tool;
				}
			}

			toolReturn = null;

			//test mdi locations here
			if (MdiIconArea.Contains(pt))
			{
				return BandHitTestValues.MdiIcon;
			}

			if (MdiMinArea.Contains(pt))
			{
				return BandHitTestValues.MdiMinimize;
			}

			if (MdiRestoreArea.Contains(pt))
			{
				return BandHitTestValues.MdiMaxRestore;
			}

			if (MdiCloseArea.Contains(pt))
			{
				return BandHitTestValues.MdiClose;
			}

			if (DockingArea == DockAreaTypes.Floating)
			{
				FloatingWindow loTest = this.UiToolbarManager.BandDockManager.GetFloatingForm(this);
				if (loTest != null)
				{
					return loTest.GetHitTestValue(pt);
				}			
			}
			else
			{
				if (GrabHandleArea.Contains(pt))
				{
					return BandHitTestValues.GrabHandle;
				}
				if (ShowToolbarOptions)
				{
					if (MoreToolsArea.Contains(pt))
					{
						return BandHitTestValues.MoreTools;
					}
				}
			}
			return BandHitTestValues.Border;
		}

		/// <summary>
		/// A band with no row counts as alone.
		/// </summary>
		internal void SaveCachedDockState()
		{
			miCachedDockRow = msDesiredDockingRow;
			miCachedDockingOffset = msDesiredDockingOffset;
			miCachedDockingArea = myCurrentDockingArea;
			if (mNewLocationCache != null)
			{
				mbCachedRowAlone = (mNewLocationCache.Count <= 1);
			}
			else
			{
				mbCachedRowAlone = true;
			}
		}

		/// <summary>
		/// Writes the cached offset back into the live field without a refresh, and returns the
		/// cached area, row and alone flag for the caller to apply.
		/// </summary>
		internal void RestoreCachedDockState(out DockAreaTypes dlDock, out int iRowIndex, out bool bAlone)
		{
			msDesiredDockingOffset = miCachedDockingOffset;
			dlDock = miCachedDockingArea;
			iRowIndex = miCachedDockRow;
			bAlone = mbCachedRowAlone;
		}

		/// <summary>
		/// Must be called before a move so that UpdateAfterMove can compare the new area with the
		/// old one.
		/// </summary>
		internal void CacheBandArea()
		{
			PreviousBandArea = BandArea;
		}

		internal void UpdateAfterMove(Graphics graphics)
		{
			// A size change forces size, location and repaint work; a position change alone forces
			// only location and repaint. When docked, the union of the old and new rectangles is
			// repainted so the vacated strip is cleared: (0,0,100,25) moved to (40,0,100,25)
			// repaints (0,0,140,25). Docked use requires the band to sit in a row whose owner
			// exists.
			if (!PreviousBandArea.Equals(BandArea))
			{
				needsCalcSize = !PreviousBandArea.Size.Equals(BandArea.Size);
				needsLocationSet = needsCalcSize || !PreviousBandArea.Location.Equals(BandArea.Location);
				needsInvalidate = needsCalcSize || needsLocationSet;

				UpdateLayout(graphics);

				if (this.UiToolbarManager != null && myCurrentDockingArea != DockAreaTypes.Floating)
				{
					if (!PreviousBandArea.Size.Equals(BandArea.Size))
					{
						mNewLocationCache.Owner.DesignatedTargetDock.UpdateDockSize(false);
					}

					//repaint the union of the previous and the current area
					Region loPaintRegion = new Region(PreviousBandArea);
					loPaintRegion.Union(BandArea);
					RowLocation.Owner.DesignatedTargetDock.Invalidate(loPaintRegion);
				}
			}
		}

		/// <summary>
		/// Written after the base attributes. Sizes and the float point are split into separate
		/// integer attributes, and enums are saved as ints.
		/// </summary>
		protected override void SaveXml(XmlElement elm, XmlDocument layoutDoc)
		{
			base.SaveXml(elm, layoutDoc);

			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Stretched", mbDesiredStretch);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Locked", msLocked);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "AllowHide", allowHideValue);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "ShowToolbarOptions", mbShowToolbarOptions);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "CachedRowAlone", mbCachedRowAlone);

			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockLine", msDesiredDockingRow);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "BandLocations", AllowedDockAreas);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockingOffset", msDesiredDockingOffset);

			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "CachedDockLine", miCachedDockRow);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "CachedDockingOffset", miCachedDockingOffset);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockWidth", msDefaultDockedSize.Width);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockHeight", msDefaultDockedSize.Height);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatWidth", msDefaultFloatSize.Width);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatHeight", msDefaultFloatSize.Height);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatX", floatLocationValue.X);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatY", floatLocationValue.Y);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockArea", (int)myCurrentDockingArea);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "CachedDockArea", (int)miCachedDockingArea);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "GrabHandle", (int)msGrabHandleType);

		}

		/// <summary>
		/// Each value follows a short tag, and 4095 closes this section after the base section.
		/// LoadInternal reads tags until it finds 4095, so the two must stay in step.
		/// </summary>
		protected override void SaveInternal(BinaryWriter bwOut)
		{
			base.SaveInternal(bwOut);

			bwOut.Write((short)515);
			bwOut.Write(mbDesiredStretch);
			bwOut.Write((short)518);
			bwOut.Write(msLocked);
			bwOut.Write((short)546);
			bwOut.Write(allowHideValue);
			bwOut.Write((short)547);
			bwOut.Write(mbShowToolbarOptions);

			bwOut.Write((short)519);
			bwOut.Write(msDesiredDockingRow);
			bwOut.Write((short)520);
			bwOut.Write(AllowedDockAreas);
			bwOut.Write((short)525);
			bwOut.Write(msDesiredDockingOffset);

			bwOut.Write((short)526);
			bwOut.Write(miCachedDockRow);
			bwOut.Write((short)527);
			bwOut.Write(miCachedDockingOffset);
			bwOut.Write((short)528);
			bwOut.Write(mbCachedRowAlone);

			bwOut.Write((short)532);
			bwOut.Write((int)myCurrentDockingArea);
			bwOut.Write((short)533);
			bwOut.Write((int)miCachedDockingArea);
			bwOut.Write((short)534);
			bwOut.Write((int)msGrabHandleType);

			bwOut.Write((short)537);
			bwOut.Write(msDefaultDockedSize.Width);
			bwOut.Write((short)538);
			bwOut.Write(msDefaultDockedSize.Height);
			bwOut.Write((short)539);
			bwOut.Write(msDefaultFloatSize.Width);
			bwOut.Write((short)540);
			bwOut.Write(msDefaultFloatSize.Height);
			bwOut.Write((short)541);
			bwOut.Write(floatLocationValue.X);
			bwOut.Write((short)542);
			bwOut.Write(floatLocationValue.Y);

			//end of the section
			bwOut.Write((short)4095);

		}

		/// <summary>
		/// Values go straight into the fields, with no refresh or notification; callers must
		/// relayout afterwards.
		/// </summary>
		protected override void LoadXml(XmlElement elm)
		{
			base.LoadXml(elm);

			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Stretched", ref mbDesiredStretch);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Locked", ref msLocked);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "AllowHide", ref allowHideValue);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "ShowToolbarOptions", ref mbShowToolbarOptions);

			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockLine", ref msDesiredDockingRow);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "BandLocations", ref AllowedDockAreas);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockingOffset", ref msDesiredDockingOffset);

			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "CachedRowAlone", ref mbCachedRowAlone);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "CachedDockLine", ref miCachedDockRow);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "CachedDockingOffset", ref miCachedDockingOffset);

			// The locals are reset before each pair, so a value read for one pair cannot carry
			// into the next.
			int liWidth = 0;
			int liHeight = 0;
				
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockWidth", ref liWidth);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockHeight", ref liHeight);
			msDefaultDockedSize.Width = liWidth;
			msDefaultDockedSize.Height = liHeight;
			
			liWidth = 0;
			liHeight = 0;
			
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatWidth", ref liWidth);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatHeight", ref liHeight);
			msDefaultFloatSize.Width = liWidth;
			msDefaultFloatSize.Height = liHeight;

			liWidth = 0;
			liHeight = 0;
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatX", ref liWidth);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatY", ref liHeight);
			floatLocationValue.X = liWidth;
			floatLocationValue.Y = liHeight;

			int liTemp = 0;
			// The three enum fields change only when their attribute is read successfully, even
			// though liTemp is shared.
			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockArea", ref liTemp))
			{
				myCurrentDockingArea = (DockAreaTypes)liTemp;
			}

			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "CachedDockArea", ref liTemp))
			{
				miCachedDockingArea = (DockAreaTypes)liTemp;
			}

			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "GrabHandle", ref liTemp))
			{
				msGrabHandleType = (GrabHandleTypes)liTemp;
			}
		}

		/// <summary>
		/// Tags may come in any order. An unrecognized tag reads no payload, so every tag written
		/// by SaveInternal needs a case here. A stream without the 4095 terminator makes
		/// BinaryReader throw at its end.
		/// </summary>
		protected override void LoadInternal(BinaryReader brIn)
		{
			base.LoadInternal(brIn);

			int liTemp = brIn.ReadInt16();

			while (liTemp != 4095)
			{
				switch (liTemp)
				{
					case 515:
						mbDesiredStretch = brIn.ReadBoolean();
						break;
					case 518:
						msLocked = brIn.ReadBoolean();
						break;
					case 546:
						this.allowHideValue = brIn.ReadBoolean();
						break;
					case 547:
						this.mbShowToolbarOptions = brIn.ReadBoolean();
						break;

					case 519:
						msDesiredDockingRow = brIn.ReadInt32();
						break;
					case 520:
						AllowedDockAreas = brIn.ReadInt32();
						break;
					case 525:
						msDesiredDockingOffset	= brIn.ReadInt32();
						break;

					case 526:
						miCachedDockRow = brIn.ReadInt32();
						break;
					case 527:
						miCachedDockingOffset = brIn.ReadInt32();
						break;
					case 528:
						mbCachedRowAlone = brIn.ReadBoolean();
						break;

					case 532:
						myCurrentDockingArea = (DockAreaTypes)brIn.ReadInt32();
						break;
					case 533:
						miCachedDockingArea = (DockAreaTypes)brIn.ReadInt32();
						break;
					case 534:
						msGrabHandleType = (GrabHandleTypes)brIn.ReadInt32();
						break;

					case 537:
						msDefaultDockedSize.Width = brIn.ReadInt32();
						break;
					case 538:
						msDefaultDockedSize.Height = brIn.ReadInt32();
						break;
					case 539:
						msDefaultFloatSize.Width = brIn.ReadInt32();
						break;
					case 540:
						msDefaultFloatSize.Height = brIn.ReadInt32();
						break;
					case 541:
						floatLocationValue.X = brIn.ReadInt32();
						break;
					case 542:
						floatLocationValue.Y = brIn.ReadInt32();
						break;


					default:
						break;
				}

				liTemp = brIn.ReadInt16();
			}
		}

		/// <summary>
		/// Only acts with an AutoRedraw manager. When the band is in a row, the row is invalidated
		/// and this method returns, leaving the layout work to the row; the guard flag lets a
		/// callback from the row fall through to the band's own CalcSize, SetLocations and
		/// Invalidate steps.
		/// </summary>
		internal void UpdateLayout(Graphics graphics)
		{
			ReleaseCommands();

			if (toolbarManager != null && toolbarManager.AutoRedraw)
			{
				//guard against recursion while the row is relayouted
				if (!mbInvalidatingRow && mNewLocationCache != null)
				{
					mbInvalidatingRow = true;
					mNewLocationCache.Invalidate();
					mbInvalidatingRow = false;
					return;
				}

				if (!mbUpdatingLayout)
				{
					mbUpdatingLayout = true;
					if (needsCalcSize)
					{
						CalcSize(graphics);
					}
					if (needsLocationSet)
					{
						SetLocations(graphics);
					}
					if (needsInvalidate)
					{
						this.Invalidate();
					}
					mbUpdatingLayout = false;
				}
			}
		}

		/// <summary>
		/// Floating bands test the float row count; docked bands count as wrapped only in wrap mode
		/// with at least one extra row.
		/// </summary>
		internal bool Wrapped
		{
			get
			{
				if (DockAreaTypes.Floating == myCurrentDockingArea)
				{
					return lengthHorizFloat > 0;
				}
				else
				{
					return ((ToolsOverflow == ToolOverflowTypes.WrapTools) && (lengthVertFloat > 0));
				}
			}
		}

		/// <summary>
		/// Finds the next visible tool for keyboard movement. A ListTool that can advance inside
		/// itself keeps the focus. Passing the end continues at index 0 for a Menubar or floating
		/// band, and returns null for other bands. For example, with tools A, hidden B and C: from
		/// A the result is C, and from C it is null on a docked toolbar and A on a Menubar.
		/// </summary>
		internal override Tool GetNextTool(Tool tool)
		{
			bool lbNoWrap;

			lbNoWrap = (this is Menubar) ? true : (myCurrentDockingArea == DockAreaTypes.Floating);

			int curPos;
			if (tool == null)
			{
				curPos = -1;
			}
			else
			{
				curPos = Tools.IndexOf(tool);
				if (curPos == -1) return null;

				if (tool is ListTool && ((ListTool)tool).SelectNextTool())
				{
					return tool;
				}
			}

			bool ldDidWrap = false;
			int newPos = curPos + 1;
			if (newPos >= Tools.Count)
			{
				newPos = -1;
				ldDidWrap = !(lbNoWrap);
			}
			while (newPos != curPos)
			{
				if (ldDidWrap)
					return null;

				if (newPos == -1) newPos = 0;

				Tool nextTool = Tools[newPos];
				if (nextTool == null || nextTool.Visible == false || nextTool.InternalVisibleTool == false)
				{
					if (++newPos >= Tools.Count)
					{
						newPos = (curPos == -1) ? -1 : 0;
						ldDidWrap = !(lbNoWrap);
					}
				}
				else
				{
					if (nextTool is ListTool)
						((ListTool)nextTool).SelectNextTool();

					return nextTool;
				}
			}
			// Reached when the search comes back to the start tool without finding another visible
			// one.
			return tool;
		}

		/// <summary>
		/// Mirror of GetNextTool. A null tool starts past the end, and moving back from the first
		/// tool returns null for docked non-Menubar bands or continues at the last tool otherwise.
		/// </summary>
		internal override Tool GetPreviousTool(Tool tool)
		{
			bool lbNoWrap;

			lbNoWrap = (this is Menubar) ? true : (myCurrentDockingArea == DockAreaTypes.Floating);

			int curPos = (tool == null) ? Tools.Count : Tools.IndexOf(tool);

			bool ldDidWrap = false;
			if (curPos == -1) return null;

			int newPos = curPos - 1;
			if (newPos < 0)
			{
				newPos = Tools.Count - 1;
				ldDidWrap = !(lbNoWrap);
				if (ldDidWrap)
				{
					tool = null;
				}
			}
			else
			{
				if (tool is ListTool && ((ListTool)tool).SelectPreviousTool())
				{
					return tool;
				}
			}
			while (newPos != curPos)
			{
				if (ldDidWrap)
					return null;

				Tool nextTool = Tools[newPos];
				if (nextTool == null || nextTool.Visible == false || nextTool.InternalVisibleTool == false)
				{
					if (--newPos < 0)
					{
						newPos = (curPos == Tools.Count) ? curPos : Tools.Count - 1;
						ldDidWrap = !(lbNoWrap);
					}
				}
				else
				{
					if (nextTool is ListTool)
						((ListTool)nextTool).SelectPreviousTool();

					return nextTool;
				}
			}
			return tool;
		}

		/// <summary>
		/// Floating bands draw no border here; otherwise the painter is chosen by the manager's
		/// toolbar style.
		/// </summary>
		protected override void DrawBorder(Graphics theGraphics, Rectangle rect)
		{
			if (myCurrentDockingArea == DockAreaTypes.Floating) return;

			switch (toolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawToolbarCorners(theGraphics, rect, this, toolbarManager);
					break;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawBandFrame(theGraphics, rect, this, toolbarManager);
					break;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.DrawBandBorder(theGraphics, rect, this, toolbarManager);
					break;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.PaintBandBorder(theGraphics, rect, this, toolbarManager);
					break;

			}
		}

		/// <summary>
		/// Passing false as horizontal draws the text vertically, for left and right docks.
		/// </summary>
		internal void DrawTitle(Graphics theGraphics, Rectangle rect, bool horizontal)
		{
			StringFormat s = new StringFormat(StringFormat.GenericTypographic);
			if (!horizontal) s.FormatFlags = StringFormatFlags.DirectionVertical;
			theGraphics.DrawString(Text, toolbarManager.Font,
				new SolidBrush(toolbarManager.TextColor), rect.Location, s);
		}

		/// <summary>
		/// Default is resolved from the toolbar style with its own mapping, separate from the one
		/// in GetGrabHandleWidth.
		/// </summary>
		internal void DrawGrabHandle(Graphics theGraphics, Rectangle rect, ToolbarStyles style, bool horizontal)
		{
			GrabHandleTypes gl = this.GrabHandle;
			if (gl == GrabHandleTypes.Default)
			{
				switch (this.UiToolbarManager.ToolbarStyle)
				{
					case ToolbarStyles.OfficeXP:
						gl = GrabHandleTypes.XP;
						break;
					case ToolbarStyles.Office2000:
						gl = GrabHandleTypes.IE;
						break;
					case ToolbarStyles.Office2003:
						gl = GrabHandleTypes.Office2003;
						break;

					case ToolbarStyles.IE:
						gl = GrabHandleTypes.IE;
						break;

				}
			}

			ToolbarPainting.BorderPainter.DrawGrabHandle(theGraphics, rect, gl, horizontal, toolbarManager);
		}

		/// <summary>
		/// True when the displayed length is shorter than the band's full size along the dock axis;
		/// floating bands never report it.
		/// </summary>
		internal bool Compressed
		{
			get
			{
				if ((DockAreaTypes.Bottom == myCurrentDockingArea) || (DockAreaTypes.Top == myCurrentDockingArea))
				{
					return lengthHorizDisplay < Size.Width;
				}
				else if ((DockAreaTypes.Left == myCurrentDockingArea) || (DockAreaTypes.Right == myCurrentDockingArea))
				{
					return lengthHorizDisplay < Size.Height;
				}
				else
				{
					return false;
				}
			}
		}

		[DefaultValue(BandState.Normal),
		Browsable(false)]
		internal override PaneContentKind State
		{
			get
			{
				return state;
			}
			// Floating bands pass Normal and Active on to their window state and update it, and
			// only repaint for other states; docked bands repaint their BandArea.
			set
			{
				if (state != value)
				{
					state = value;
					if (myCurrentDockingArea == DockAreaTypes.Floating)
					{
						FloatingWindow loTest = toolbarManager.BandDockManager.GetFloatingForm(this);
						if (loTest != null)
						{
							switch (state)
							{
								case PaneContentKind.Normal:
									loTest.CurrentState = ToolWindowState.Normal;
									loTest.Update();
									break;
								case PaneContentKind.Active:
									loTest.CurrentState = ToolWindowState.Active;
									loTest.Update();
									break;
								default:
									loTest.Invalidate();
									break;

							}
						}
					}
					else
					{
						Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Thickness across the dock axis, which is the transposed Size width on vertical docks.
		/// The setter writes defaultHeight and does not change Size.
		/// </summary>
		internal int HeightHorizActual
		{
			get
			{
				if ((DockAreaTypes.Bottom == myCurrentDockingArea) || (DockAreaTypes.Top == myCurrentDockingArea))
				{
					return Size.Height;
				}
				else if ((DockAreaTypes.Left == myCurrentDockingArea) || (DockAreaTypes.Right == myCurrentDockingArea))
				{
					return Size.Width;
				}
				else
				{
					return Size.Height;
				}
			}
			set
			{
				defaultHeight = value;
			}
		}

		internal int HeightHorizDisplay
		{
			get
			{
				return lengthVertDisplay;
			}
			// Also sets the drag threshold while docked. For example, a thickness of 25 gives 12
			// when not stretched, by integer division, and 25 when stretched.
			set
			{
				lengthVertDisplay = value;
				if (DockingArea != DockAreaTypes.Floating)
				{
					if (mbDesiredStretch == false)
					{
						msDragThreshold = lengthVertDisplay / 2;
					}
					else
					{
						msDragThreshold = lengthVertDisplay;
					}
				}
			}
		}

		internal Rectangle BandArea
		{
			// Built from the display fields: on top and bottom docks it is the row offset by
			// thickness, on left and right docks the same values transposed, and when floating it
			// is Location and Size. The setter writes locationRect, which this getter does not
			// read.
			get
			{
				{
					if ((DockAreaTypes.Left == myCurrentDockingArea) || (DockAreaTypes.Right == myCurrentDockingArea))
					{
						return new Rectangle(this.Location.X, RowOffsetDisplay, HeightHorizDisplay, LengthHorizDisplay);
					}
					else if (DockAreaTypes.Floating == myCurrentDockingArea)
					{
						return new Rectangle(this.Location, Size);
					}
					else
					{
						return new Rectangle(RowOffsetDisplay, Location.Y, LengthHorizDisplay, HeightHorizDisplay);
					}
				}
			}
			set
			{
				locationRect = value;
			}
		}

		/// <summary>
		/// The grab handle and caption are drawn only while docked, and the caption only when there
		/// is text and the caption style is Normal; the frame is always drawn.
		/// </summary>
		protected override void DrawAdornments(Graphics g, Rectangle rcDrawLoc, bool horizontal)
		{
			if (DockingArea != DockAreaTypes.Floating)
			{
				DrawGrabHandle(g, grabHandleArea, toolbarManager.ToolbarStyle, horizontal);
				if (Text != null && Text.Length > 0 && CaptionStyle == CaptionStyles.Normal)
				{
					DrawTitle(g, captionArea, horizontal);
				}
			}
			DrawBandFrame(g, rcDrawLoc, horizontal);
		}

		internal void DrawFrame(Graphics theGraphics, Rectangle rect, bool horizontal)
		{
			DrawBandFrame(theGraphics, rect, horizontal);
		}

		/// <summary>
		/// Draws the floating options button with the painter for the current style; nothing is
		/// drawn when the band has no floating window.
		/// </summary>
		internal void DrawFloatingFrame(Graphics theGraphics, Rectangle rect)
		{
			FloatingWindow loTest = this.UiToolbarManager.BandDockManager.GetFloatingForm(this);
			if (loTest == null) return;

			switch (toolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawFloatingOptionsButton(theGraphics, rect, loTest, toolbarManager);
					break;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawFloatingOptionsIcon(theGraphics, rect, loTest, toolbarManager);
					break;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.DrawToolbarOptionsButton(theGraphics, rect, loTest, toolbarManager);
					break;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.PaintFloatOptionsIcon(theGraphics, rect, loTest, toolbarManager);
					break;

			}
		}

		protected void DrawBandFrame(Graphics theGraphics, Rectangle rect, bool horizontal)
		{
			switch (toolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawDockableBandDecorations(theGraphics, rect, this, toolbarManager, horizontal);
					break;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawBandDecorations(theGraphics, rect, this, toolbarManager, horizontal);
					break;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintDockableBand(theGraphics, rect, this, toolbarManager, horizontal);
					break;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.PaintBandChrome(theGraphics, rect, this, toolbarManager, horizontal);
					break;

			}
		}

		protected override void DrawBack(Graphics theGraphics, Rectangle rect)
		{
			// A band picture is scaled once and scaled again only when the target size changes.
			// When the manager has its own picture, nothing is filled here. Otherwise the style
			// painter fills the background.
			if (backgroundPicture != null)
			{
				if (scaledBackground == null ||
					!scaledBackground.Size.Equals(rect.Size))
				{
					this.UpdateBackgroundScaled(rect.Size);
				}
				theGraphics.DrawImageUnscaled(scaledBackground, rect);
			}
			else if (toolbarManager.BackgroundPicture == null)
			{
				switch (toolbarManager.ToolbarStyle)
				{
					case ToolbarStyles.OfficeXP:
						ToolbarPainting.BandPainter.FillToolbarBackground(theGraphics, rect, this, toolbarManager);
						break;
					case ToolbarStyles.Office2000:
						ToolbarPainting.Office2000Painter.FillBandBackground(theGraphics, rect, this, toolbarManager);
						break;
					case ToolbarStyles.Office2003:
						ToolbarPainting.Office2003Painter.FillBandBackground(theGraphics, rect, this, toolbarManager);
						break;
					case ToolbarStyles.IE:
						ToolbarPainting.IEPainter.FillBandBackground(theGraphics, rect, this, toolbarManager);
						break;

				}
			}

			//the actual area that we've drawn on with our background
			this.BandArea = rect;
			this.needsInvalidate = false;
		}

		public override void Refresh()
		{
			// Without a parent with a created handle nothing runs, but the needs* flags stay set,
			// so a later Refresh applies them.
			if (toolbarManager == null ||
				toolbarManager.Parent == null ||
				!toolbarManager.Parent.IsHandleCreated)
			{
				return;
			}

			Graphics gr = Graphics.FromHwnd(
				toolbarManager.Parent.Handle);
			UpdateLayout(gr);
			gr.Dispose();
		}

		//accessibility
		internal System.Windows.Forms.AccessibleObject AccessibilityObject
		{
			// Created on first use and kept, so each band has one accessible object.
			get
			{
				if (maoAccessibility == null)
				{
					maoAccessibility = new ToolbarOptionsAccessibleObject(this);
				}

				return maoAccessibility;
			}
		}

		/// <summary>
		/// The child id counts one entry per tool, plus one options entry, for every band before
		/// this one in the dock, and then adds this band's tool count. For example, earlier bands
		/// with 3 and 4 tools and this band with 2 give 4+5+2=11.
		/// </summary>
		internal void NotifyAccessibilityChange(AccessibleEvents events)
		{
			if (RowLocation != null)
			{
				if (RowLocation.Owner != null)
				{
					Dock loDock = RowLocation.Owner.DesignatedTargetDock;
					if (loDock != null)
					{
						int liPos = 0;
						for (int i = 0; i < loDock.DockedBands.Count; i++)
						{
							if (loDock.DockedBands[i] == this)
							{
								break;
							}
							liPos += loDock.DockedBands[i].Tools.Count + 1;
						}

						((System.Windows.Forms.Control.ControlAccessibleObject)loDock.AccessibilityObject).NotifyClients(
							events, liPos + Tools.Count);
					}
				}
			}
		}

		/// <summary>
		/// Accessible object for a band's toolbar options button: a menu item with a localized
		/// name, bounds mapped to the screen through the dock, and focus and selection states
		/// always reported.
		/// </summary>
		private class ToolbarOptionsAccessibleObject : AccessibleObject
		{

			private DockableBand moBand;

			public ToolbarOptionsAccessibleObject(DockableBand band)
				: base()
			{
				moBand = band;
			}

			public override AccessibleRole Role
			{
				get
				{
					return AccessibleRole.MenuItem;
				}
			}

			public override String Name
			{
				get
				{
					return Localization.ResourceStrings.GetStringOrDefault("ToolbarOptions", "Toolbar Options");
				}
			}

			public override Rectangle Bounds
			{
				get
				{
					// moreToolsArea is in dock coordinates, so it is mapped to the screen through
					// the dock of the current area. A floating band has no dock and reports empty
					// bounds.
					Rectangle r = moBand.moreToolsArea;
					Dock dock = moBand.UiToolbarManager.BandDockManager.GetDock(
						moBand.DockingArea);

					if (dock == null)
					{
						return Rectangle.Empty;
					}
					r = dock.RectangleToScreen(r);
					return r;
				}
			}

			public override AccessibleStates State
			{
				get
				{
					// HotTracked, Selected and Focused are added regardless of the actual input
					// state.
					return base.State | AccessibleStates.HotTracked | AccessibleStates.Selected | AccessibleStates.Focused;
				}
			}
		}

		#endregion
	}
}
