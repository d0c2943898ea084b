using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The window a floating band (a toolbar, the menu bar or the status bar) floats in: a frame
	/// with a caption that shows the band's text, its options button and its close button, drawn by
	/// the painter of the manager's ToolbarStyle, around the band itself. The band's mouse input goes
	/// to the band layout manager, in band coordinates, as a dock's does; the close button hides the
	/// band, and dragging an edge wraps the band's tools into more or fewer rows.
	/// </summary>
	public class FloatingWindow : Form
	{
		private const int FrameWidth = 3;
		private const int ButtonSize = 16;

		private UiToolbarManager toolbarManager;
		private Control host;
		private DockableBand heldBand;
		private ToolWindowState hotButton = ToolWindowState.Normal;
		private ToolWindowState currentState = ToolWindowState.Normal;
		private ChannelSide resizeSide = ChannelSide.None;
		private Rectangle caption = Rectangle.Empty;
		private Rectangle closeButton = Rectangle.Empty;
		private Rectangle optionsButton = Rectangle.Empty;
		private bool activateOnShow = true;

		/// <summary>Where the window is held while it is dragged, from its top left corner.</summary>
		internal Point GrabOffset = Point.Empty;

		/// <summary>Where the band was grabbed.</summary>
		internal Point m_ptGrabBandOffset;

		internal ToolbarAlignMode AlignMode = ToolbarAlignMode.Normal;
		internal bool IsMoving;
		internal bool IsDragging;
		internal bool IsDragPending;
		internal bool IsPressed;

		// The glyphs of the caption buttons: the close cross and the options arrow, white for the
		// dark caption and black for a hot button.
		internal static readonly Bitmap CloseIcon = Glyph(Color.Black, true);
		internal static readonly Bitmap CloseNormalIcon = Glyph(Color.White, true);
		internal static readonly Bitmap OptionsIcon = Glyph(Color.White, false);
		internal static readonly Bitmap OptionsHoverIcon = Glyph(Color.Black, false);
		internal static readonly Bitmap CloseIconNormal = CloseNormalIcon;
		internal static readonly Bitmap OptionsIconHot = OptionsHoverIcon;

		public FloatingWindow(UiToolbarManager toolbarManager, Control host)
		{
			this.toolbarManager = toolbarManager;
			this.host = host;
			FormBorderStyle = FormBorderStyle.None;
			StartPosition = FormStartPosition.Manual;
			ShowInTaskbar = false;
			ControlBox = false;
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
		}

		#region The band

		/// <summary>The band the window holds; setting it sizes the window to the band.</summary>
		internal DockableBand ControlDockableBand
		{
			get { return heldBand; }
			set
			{
				heldBand = value;
				if (heldBand != null)
				{
					Text = heldBand.Text;
					AdjustFormSize();
				}
				Invalidate();
			}
		}

		// The painters and the layout manager name the band in these ways.
		internal DockableBand Band { get { return heldBand; } }
		internal DockableBand band { get { return heldBand; } }
		internal DockableBand FloatingBand { get { return heldBand; } }
		internal DockableBand OwnerBand { get { return heldBand; } }
		internal DockableBand CurrentBand { get { return heldBand; } set { ControlDockableBand = value; } }
		internal DockableBand flj { get { return heldBand; } set { ControlDockableBand = value; } }

		/// <summary>The offset of the band in the window: inside the frame, under the caption.</summary>
		internal Point BandOffset
		{
			get { return new Point(FrameWidth, FrameWidth + CaptionHeight); }
		}

		private int CaptionHeight
		{
			get { return Math.Max(ButtonSize + 2, (toolbarManager == null ? Font : toolbarManager.Font).Height + 4); }
		}

		/// <summary>
		/// Sizes the window to the band and lays out the caption and its buttons: the options
		/// button left of the close button in the Office styles, at the caption's start in the
		/// others.
		/// </summary>
		internal void AdjustFormSize()
		{
			if (heldBand == null)
				return;
			Size size = heldBand.Size;
			ClientSize = new Size(size.Width + 2 * FrameWidth, size.Height + 2 * FrameWidth + CaptionHeight);
			caption = new Rectangle(FrameWidth, FrameWidth, size.Width, CaptionHeight);
			int y = caption.Top + (caption.Height - ButtonSize) / 2;
			closeButton = heldBand.AllowHide ? new Rectangle(caption.Right - ButtonSize, y, ButtonSize, ButtonSize) : Rectangle.Empty;
			int right = heldBand.AllowHide ? closeButton.Left : caption.Right;
			bool optionsFirst = toolbarManager != null && (toolbarManager.ToolbarStyle == ToolbarStyles.IE || toolbarManager.ToolbarStyle == ToolbarStyles.Office2000);
			optionsButton = new Rectangle(optionsFirst ? caption.Left : right - ButtonSize, y, ButtonSize, ButtonSize);
			// The band's options open under this button (its area in band coordinates).
			heldBand.MoreToolsArea = new Rectangle(optionsButton.X - BandOffset.X, optionsButton.Y - BandOffset.Y, ButtonSize, ButtonSize);
		}

		internal void ManualResize()
		{
			AdjustFormSize();
			Invalidate();
		}

		internal Rectangle CaptionArea { get { return caption; } }
		internal Rectangle CloseButtonArea { get { return closeButton; } }
		internal Rectangle OptionsButtonArea { get { return optionsButton; } }
		// Other names the painters read the same areas by.
		internal Rectangle captionArea { get { return caption; } }
		internal Rectangle closeButtonArea { get { return closeButton; } }
		internal Rectangle optionsButtonArea { get { return optionsButton; } }
		internal Rectangle OptionsArea { get { return optionsButton; } }
		internal Rectangle menuRect { get { return caption; } }
		internal Rectangle menuButtonRect { get { return optionsButton; } }
		internal Rectangle closeRect { get { return closeButton; } }

		/// <summary>The hot or pressed caption button.</summary>
		internal ToolWindowState ButtonState
		{
			get { return hotButton; }
			set
			{
				if (hotButton != value)
				{
					hotButton = value;
					Invalidate();
				}
			}
		}

		internal ToolWindowState buttonState { get { return hotButton; } }
		internal ToolWindowState CloseButtonState { get { return hotButton; } }
		internal ToolWindowState hideButtonState { get { return hotButton; } }

		/// <summary>Whether the band is active (Active) or not (Normal).</summary>
		internal ToolWindowState CurrentState
		{
			get { return currentState; }
			set { currentState = value; }
		}

		internal ToolWindowState ToolWindowState
		{
			get { return currentState; }
			set { currentState = value; }
		}

		/// <summary>The edge being dragged to wrap the band's tools.</summary>
		internal ChannelSide ResizeSide
		{
			get { return resizeSide; }
		}

		internal Point flc
		{
			get { return GrabOffset; }
			set { GrabOffset = value; }
		}

		internal bool flg
		{
			get { return IsMoving; }
			set { IsMoving = value; }
		}

		/// <summary>False shows the window without taking the focus from the main form.</summary>
		internal bool ActivateOnShow
		{
			get { return activateOnShow; }
			set { activateOnShow = value; }
		}

		protected override bool ShowWithoutActivation
		{
			get { return !activateOnShow; }
		}

		/// <summary>
		/// Mono's Form takes the focus when it is shown, whatever ShowWithoutActivation says, which a
		/// disabled window can't: a window not to be activated is shown disabled.
		/// </summary>
		protected override void SetVisibleCore(bool value)
		{
			bool enabled = Enabled;
			if (value && !activateOnShow)
				Enabled = false;
			base.SetVisibleCore(value);
			Enabled = enabled;
		}

		/// <summary>
		/// What the band has at a point outside its tools (band coordinates): the caption holds it
		/// to be dragged (GrabHandle), its options button opens the toolbar options (MoreTools).
		/// </summary>
		internal BandHitTestValues GetHitTestValue(Point pt)
		{
			Point ptForm = new Point(pt.X + BandOffset.X, pt.Y + BandOffset.Y);
			if (closeButton.Contains(ptForm))
				return BandHitTestValues.Nothing;
			if (optionsButton.Contains(ptForm))
				return BandHitTestValues.MoreTools;
			if (caption.Contains(ptForm))
				return BandHitTestValues.GrabHandle;
			return BandHitTestValues.Border;
		}

		/// <summary>Starts dragging one of the band's tools (customize mode).</summary>
		internal DragDropEffects DoDragTool(Tool tool)
		{
			TbmDragObject item = new TbmDragObject(tool);
			return DoDragDrop(new DataObject(typeof(Tool).FullName, item), DragDropEffects.Copy | DragDropEffects.Move);
		}

		#endregion

		#region Painting

		protected override void OnPaint(PaintEventArgs e)
		{
			if (heldBand == null || toolbarManager == null)
				return;
			Graphics g = e.Graphics;
			g.Clear(toolbarManager.ToolbarBackColor);
			Rectangle frame = ClientRectangle;
			switch (toolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawFloatingWindowFrame(g, frame, this, toolbarManager);
					break;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawFloatingWindow(g, frame, this, toolbarManager);
					break;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.DrawFloatWindowFrame(g, frame, this, toolbarManager);
					break;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.PaintFloatingWindow(g, frame, this, toolbarManager);
					break;
			}
			g.TranslateTransform(BandOffset.X, BandOffset.Y);
			heldBand.DrawInternal(g, new Rectangle(Point.Empty, heldBand.Size), true);
			g.ResetTransform();
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}

		private static Bitmap Glyph(Color color, bool close)
		{
			Bitmap bitmap = new Bitmap(8, 7);
			using (Graphics g = Graphics.FromImage(bitmap))
			using (Pen pen = new Pen(color))
			{
				if (close)
				{
					g.DrawLine(pen, 0, 0, 6, 6);
					g.DrawLine(pen, 1, 0, 7, 6);
					g.DrawLine(pen, 6, 0, 0, 6);
					g.DrawLine(pen, 7, 0, 1, 6);
				}
				else
				{
					g.DrawLine(pen, 0, 2, 6, 2);
					g.DrawLine(pen, 1, 3, 5, 3);
					g.DrawLine(pen, 2, 4, 4, 4);
					g.DrawLine(pen, 3, 5, 3, 5);
				}
			}
			return bitmap;
		}

		#endregion

		#region Mouse

		private BandLayoutManager LayoutManager
		{
			get { return toolbarManager == null ? null : toolbarManager.BandDockManager; }
		}

		/// <summary>The edge of the frame under a point, for wrapping the band by dragging it.</summary>
		private ChannelSide EdgeAt(Point pt)
		{
			if (pt.Y < FrameWidth)
				return ChannelSide.Top;
			if (pt.Y >= ClientSize.Height - FrameWidth)
				return ChannelSide.Bottom;
			if (pt.X < FrameWidth)
				return ChannelSide.Left;
			if (pt.X >= ClientSize.Width - FrameWidth)
				return ChannelSide.Right;
			return ChannelSide.None;
		}

		private MouseEventArgs ToBand(MouseEventArgs e)
		{
			return new MouseEventArgs(e.Button, e.Clicks, e.X - BandOffset.X, e.Y - BandOffset.Y, e.Delta);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			Point pt = new Point(e.X, e.Y);
			GrabOffset = pt;
			if (e.Button == MouseButtons.Left && closeButton.Contains(pt))
			{
				IsPressed = true;
				ButtonState = ToolWindowState.ClosePressed;
				return;
			}
			if (e.Button == MouseButtons.Left && heldBand != null && (resizeSide = EdgeAt(pt)) != ChannelSide.None)
			{
				Capture = true;
				return;
			}
			// The caption drags the window, which docks where it meets a dock; a double click on
			// it docks the band where it last was.
			if (e.Button == MouseButtons.Left && heldBand != null && LayoutManager != null && caption.Contains(pt) && !optionsButton.Contains(pt))
			{
				if (e.Clicks > 1)
				{
					DockAreaTypes area;
					int row;
					bool alone;
					heldBand.RestoreCachedDockState(out area, out row, out alone);
					heldBand.DockingArea = area;
				}
				else
					LayoutManager.BeginBandDrag(heldBand, true);
				return;
			}
			if (LayoutManager != null)
				LayoutManager.OnFormMouseDown(this, ToBand(e));
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			Point pt = new Point(e.X, e.Y);
			if (resizeSide != ChannelSide.None)
			{
				if (LayoutManager != null)
				{
					LayoutManager.PopUpForm = this;
					LayoutManager.AutoResizePopup(PointToScreen(pt));
				}
				return;
			}
			if (!IsPressed)
			{
				if (closeButton.Contains(pt))
					ButtonState = ToolWindowState.CloseHover;
				else if (optionsButton.Contains(pt) && toolbarManager != null && toolbarManager.AllowCustomize)
					ButtonState = ToolWindowState.OptionsHover;
				else
					ButtonState = ToolWindowState.Normal;
				switch (EdgeAt(pt))
				{
					case ChannelSide.Top:
					case ChannelSide.Bottom:
						Cursor = Cursors.SizeNS;
						break;
					case ChannelSide.Left:
					case ChannelSide.Right:
						Cursor = Cursors.SizeWE;
						break;
					default:
						Cursor = Cursors.Default;
						break;
				}
			}
			if (LayoutManager != null && LayoutManager.IsDragging && LayoutManager.PopUpForm == this)
				LayoutManager.HandlePopupMouseMove(host.PointToClient(Control.MousePosition));
			else if (LayoutManager != null && !closeButton.Contains(pt))
				LayoutManager.OnFormMouseMove(this, ToBand(e));
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			Point pt = new Point(e.X, e.Y);
			if (resizeSide != ChannelSide.None)
			{
				resizeSide = ChannelSide.None;
				Capture = false;
				if (LayoutManager != null && LayoutManager.PopUpForm == this)
					LayoutManager.PopUpForm = null;
				return;
			}
			if (IsPressed)
			{
				IsPressed = false;
				ButtonState = ToolWindowState.Normal;
				if (closeButton.Contains(pt) && heldBand != null)
					heldBand.Visible = false;
				return;
			}
			if (LayoutManager != null && LayoutManager.IsDragging && LayoutManager.PopUpForm == this)
				LayoutManager.HandlePopupMouseUp(host.PointToClient(Control.MousePosition), e.Button == MouseButtons.Left);
			else if (LayoutManager != null)
				LayoutManager.OnFormMouseUp(this, ToBand(e));
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			if (!IsPressed)
				ButtonState = ToolWindowState.Normal;
		}

		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing && toolbarManager != null && toolbarManager.OwnedPopupForms.Contains(this))
				toolbarManager.OwnedPopupForms.Remove(this);
			heldBand = null;
			toolbarManager = null;
			host = null;
			base.Dispose(disposing);
		}
	}
}
