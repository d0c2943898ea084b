using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The members the docks, the dockable bands and the designer call on the band layout
	/// manager under their own names, and the layout pause the docks and designer share.
	/// </summary>
	internal partial class BandLayoutManager
	{
		private int layoutPauseCount = 0;

		/// <summary>
		/// True while a caller has paused the layout of the bands; the docks then leave the
		/// parent's layout alone.
		/// </summary>
		internal bool IsLayoutSuspended
		{
			get { return this.layoutPauseCount > 0; }
		}

		internal void PauseMenuLayout()
		{
			this.layoutPauseCount++;
		}

		/// <summary>
		/// Ends one pause; the last one lays the docks out again and repaints them.
		/// </summary>
		internal void ResumeMenuLayout()
		{
			if (this.layoutPauseCount > 0 && --this.layoutPauseCount == 0)
			{
				this.InvalidateAll();
			}
		}

		internal void SuspendPainting()
		{
			this.PauseMenuLayout();
		}

		internal void ResumePainting()
		{
			this.ResumeMenuLayout();
		}

		/// <summary>
		/// A change of the manager or a tool window was recorded in the change log.
		/// </summary>
		internal void FlagBandDiff()
		{
			this.BandDiffPending = true;
		}

		internal bool BandDiffPending = false;

		/// <summary>
		/// Tool and keyboard state an edit tool redirects while its list is open, and the flag a
		/// control tool sets while it moves the focus to its control.
		/// </summary>
		internal Tool KeyReceiverTool = null;
		internal bool EatParentFormKeys = false;
		internal bool IsFocusingHostedControl = false;

		#region the names the docks and dockable bands use
		internal Band ActiveBand
		{
			get { return this.CurrentBand; }
			set { this.CurrentBand = value; }
		}

		internal DockableBand FloatingBand
		{
			get { return this.GrabbedBand; }
			set { this.GrabbedBand = value; }
		}

		internal bool IsFloatingDrag
		{
			get { return this.IsDragging; }
			set { this.IsDragging = value; }
		}

		internal bool IsDragActive
		{
			get { return this.IsDragging; }
		}

		internal bool PopUpActive
		{
			get { return this.dragPending; }
			set { this.dragPending = value; }
		}

		internal FloatingWindow PopUpForm
		{
			get { return this.dragForm; }
			set { this.dragForm = value; }
		}

		internal bool LayoutLoadInProgress
		{
			get { return this.isRefreshing; }
		}

		internal int EmbeddedControlBoxPart
		{
			get { return this.MenuVisibility; }
		}

		internal Control HostControl
		{
			get { return this.Host; }
		}

		internal FloatingWindow GetFloatingForm(Band band)
		{
			return this.FindFloatingForm(band);
		}

		internal void CaptureMouse(bool capture)
		{
			this.SetCapture(capture);
		}

		internal void DockMouseDown(Dock dock, Point ptDock)
		{
			this.HandleDockMouseMove(dock, ptDock);
		}

		internal void DockMouseMove(Dock dock, Point ptDock)
		{
			this.HandleDockMouseDrag(dock, ptDock);
		}

		internal void DockMouseUp(Dock dock, Point ptDock, MouseEventArgs e)
		{
			this.HandleDockMouseUp(dock, ptDock, e);
		}

		internal void DockDoubleClick()
		{
			this.EndClickSequence();
		}

		internal DragDropEffects DragOverDock(Point ptDock, TbmDragObject dragObject, IToolDragHandler target)
		{
			return this.HandleDragOver(ptDock, dragObject, target);
		}

		internal void DragLeaveDock()
		{
			this.CancelDrag();
		}

		internal void DropOnDock(Point ptDock, TbmDragObject dragObject, IToolDragHandler target, bool makeCopy)
		{
			this.CompleteDrop(ptDock, dragObject, target, makeCopy);
		}
		#endregion
	}
}
