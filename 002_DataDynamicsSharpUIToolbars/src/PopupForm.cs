using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The window that shows a popup band (a menu or a popup toolbar). The manager keeps a few
	/// and hands a free one to each band it opens; the form paints its band, sizes itself to it,
	/// and passes the mouse to the band layout manager. While tools are dragged in customize mode
	/// it takes drops like a dock.
	/// </summary>
	internal class PopupForm : NoFocusForm, IToolDragHandler
	{
		private UiToolbarManager toolbarManager;
		private Control owner;
		private bool isDragging;
		private Rectangle dragBounds = Rectangle.Empty;

		/// <summary>
		/// The band shown in this form.
		/// </summary>
		internal PopupBand popmePopupBand;

		/// <summary>
		/// Set while the form is taken by a band, from its showing until it is hidden.
		/// </summary>
		internal bool bNewStart;

		/// <summary>
		/// Cleared when the band is being dragged out of the form.
		/// </summary>
		internal bool isMouseLeave = true;

		internal PopupForm(UiToolbarManager toolbarManager, Control owner)
		{
			this.toolbarManager = toolbarManager;
			this.owner = owner;
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.ResizeRedraw, true);
			if (owner != null && owner.FindForm() != null)
			{
				owner.FindForm().AddOwnedForm(this);
			}
		}

		internal PopupBand OwnerBand
		{
			get { return popmePopupBand; }
		}

		internal PopupBand Band
		{
			get { return popmePopupBand; }
		}

		/// <summary>
		/// True while a band holds this form.
		/// </summary>
		internal bool Used
		{
			get { return bNewStart; }
		}

		/// <summary>
		/// Shows the form for its band; the band's size is taken first.
		/// </summary>
		internal void InitializeAnimation()
		{
			SetFormSize();
			Visible = true;
		}

		/// <summary>
		/// Makes the form as large as its band.
		/// </summary>
		internal void SetFormSize()
		{
			if (popmePopupBand != null && popmePopupBand.Size != this.Size)
			{
				this.Size = popmePopupBand.Size;
			}
		}

		/// <summary>
		/// Drops what the form drew for its band, so the next paint starts from the band's
		/// present size.
		/// </summary>
		internal void UnhookWindow()
		{
			SetFormSize();
		}

		/// <summary>
		/// Starts dragging one of the band's tools (customize mode).
		/// </summary>
		internal DragDropEffects DoDragTool(Tool tool)
		{
			TbmDragObject item = new TbmDragObject(tool);
			return DoDragDrop(new DataObject(typeof(Tool).FullName, item), DragDropEffects.Copy | DragDropEffects.Move);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (popmePopupBand == null)
			{
				return;
			}
			SetFormSize();
			popmePopupBand.DrawInternal(e.Graphics, new Rectangle(Point.Empty, popmePopupBand.Size), true);
			if (isDragging && !dragBounds.IsEmpty)
			{
				e.Graphics.FillRectangle(SystemBrushes.ControlText, dragBounds);
			}
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (toolbarManager != null && toolbarManager.BandDockManager != null)
			{
				toolbarManager.BandDockManager.OnFormMouseDown(this, e);
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if (toolbarManager != null && toolbarManager.BandDockManager != null)
			{
				toolbarManager.BandDockManager.OnFormMouseMove(this, e);
			}
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if (toolbarManager != null && toolbarManager.BandDockManager != null)
			{
				toolbarManager.BandDockManager.OnFormMouseUp(this, e);
			}
		}

		protected override void OnDragOver(DragEventArgs e)
		{
			TbmDragObject item = DragItem(e);
			e.Effect = item == null ? DragDropEffects.None : toolbarManager.BandDockManager.HandleDragOver(new Point(e.X, e.Y), item, this);
		}

		protected override void OnDragEnter(DragEventArgs e)
		{
			OnDragOver(e);
		}

		protected override void OnDragLeave(EventArgs e)
		{
			toolbarManager.BandDockManager.CancelDrag();
		}

		protected override void OnDragDrop(DragEventArgs e)
		{
			TbmDragObject item = DragItem(e);
			if (item != null)
			{
				toolbarManager.BandDockManager.CompleteDrop(new Point(e.X, e.Y), item, this, e.Effect == DragDropEffects.Copy);
			}
		}

		private static TbmDragObject DragItem(DragEventArgs e)
		{
			if (e.Data.GetDataPresent(typeof(Command).FullName))
			{
				return e.Data.GetData(typeof(Command).FullName) as TbmDragObject;
			}
			if (e.Data.GetDataPresent(typeof(Tool).FullName))
			{
				return e.Data.GetData(typeof(Tool).FullName) as TbmDragObject;
			}
			return null;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && toolbarManager != null && toolbarManager.OwnedPopupForms.Contains(this))
			{
				toolbarManager.OwnedPopupForms.Remove(this);
			}
			popmePopupBand = null;
			toolbarManager = null;
			owner = null;
			base.Dispose(disposing);
		}

		#region IToolDragHandler
		Control IToolDragHandler.DragControl
		{
			get { return this; }
		}

		bool IToolDragHandler.IsDragging
		{
			get { return isDragging; }
			set
			{
				if (isDragging != value)
				{
					isDragging = value;
					Invalidate();
				}
			}
		}

		Rectangle IToolDragHandler.DragBounds
		{
			get { return dragBounds; }
			set
			{
				if (!dragBounds.Equals(value))
				{
					dragBounds = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// A popup toolbar lays its tools out side by side, a menu one under another.
		/// </summary>
		bool IToolDragHandler.CanDrop
		{
			get { return popmePopupBand is PopupToolbar; }
		}

		Band IToolDragHandler.HitTestDrag(Point ptDock, ref Tool tl, ref bool bBefore)
		{
			bBefore = true;
			if (popmePopupBand == null)
			{
				return null;
			}
			popmePopupBand.HitTestInternal(ptDock, ref tl);
			if (tl != null)
			{
				bBefore = popmePopupBand is PopupToolbar
					? ptDock.X < tl.Location.X + tl.Size.Width / 2
					: ptDock.Y < tl.Location.Y + tl.Size.Height / 2;
			}
			return popmePopupBand;
		}

		Cursor IToolDragHandler.GetDragCursor(DragDropEffects dde)
		{
			return null;
		}
		#endregion
	}
}
