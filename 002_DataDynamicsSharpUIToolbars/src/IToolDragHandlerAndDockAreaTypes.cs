using System.Drawing;

//-----------------------------------------------------------------------------
// Internals for custom controls
//-----------------------------------------------------------------------------
namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Contract between a drop target and the tool drag code: the target reports where a dragged
	/// tool would land and which cursor to show for a given drag effect.
	/// </summary>
	internal interface IToolDragHandler
	{
		System.Windows.Forms.Control DragControl
		{
			get;
		}

		bool IsDragging
		{
			get;
			set;
		}

		System.Drawing.Rectangle DragBounds
		{
			get;
			set;
		}

		bool CanDrop
		{
			get;
		}

		/// <summary>
		/// Returns the band under ptDock, or null if none is hit; tl and bBefore give the tool to
		/// insert next to and which side of it.
		/// </summary>
		Band HitTestDrag(System.Drawing.Point ptDock, ref Tool tl, ref bool bBefore);
		System.Windows.Forms.Cursor GetDragCursor(System.Windows.Forms.DragDropEffects dde);
	}

	/// <summary>
	/// Where a band sits. Top, Right, Bottom and Left are also the indices of their docks in the
	/// band layout manager, which creates them in that order.
	/// </summary>
	public enum DockAreaTypes
	{
		Top,
		Right,
		Bottom,
		Left,
		Floating
	}
}
