/*
 * Draws one docking target (a full compass, a mini compass or a single edge sticker) into its
 * rectangle, and maps a pointer position to the part of the target under it. HitTest stores the
 * hot part for the two compass kinds. When Active is set, Draw uses that stored part to pick a
 * highlighted image, so HitTest has to run before Draw for the highlight to follow the pointer.
 * Draw clears Dirty after every paint, and only the initial value or the Dirty setter turns it
 * back on.
 */
using System.Drawing;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// DockArrow class
	/// </summary>
	/// <remarks>
	/// This class is not exported from the DLL and internally
	/// defines the square visiblity compass and is used to dock
	/// toolwindows in that square compass.
	/// </remarks>
	internal class DockArrow
	{
		/// <summary>
		/// For the full compass, 30-pixel bands along each edge are tested in the order top,
		/// bottom, left, right, so a corner point such as (5,5) in a 100×100 area at the origin
		/// resolves to Top. Any point outside all four bands is Center. The result is also kept in
		/// hotSide for Draw.
		/// </summary>
		public ToolItemKind HitTest(Point point)
		{
			if(side == ToolItemKind.ClientCompass)
			{
				hotSide = ToolItemKind.ClientCompassCenter;
				if(point.Y < area.Top + 30)
					hotSide = ToolItemKind.ClientCompassTop;
				else if(point.Y > area.Bottom - 30)
					hotSide = ToolItemKind.ClientCompassBottom;
				else if(point.X < area.Left + 30)
					hotSide = ToolItemKind.ClientCompassLeft;
				else if(point.X > area.Right - 30)
					hotSide = ToolItemKind.ClientCompassRight;

				return hotSide;
			}

			if(side == ToolItemKind.ClientCompassMini)
			{
				// The mini compass has no center and no top-band test: the default is Top, the
				// bands are 40 pixels wide, and any point outside the bottom, left and right bands
				// counts as Top.
				hotSide = ToolItemKind.ClientCompassTop;
				if(point.Y > area.Bottom - 40)
					hotSide = ToolItemKind.ClientCompassBottom;
				else if(point.X < area.Left + 40)
					hotSide = ToolItemKind.ClientCompassLeft;
				else if(point.X > area.Right - 40)
					hotSide = ToolItemKind.ClientCompassRight;

				return hotSide;
			}

			// Edge stickers report their own kind and leave hotSide unchanged.
			return side;
		}

		private Pane pane = null;
		private ToolItemKind side;
		/// <summary>
		/// Part under the pointer at the last HitTest; Draw reads it only for the two compass
		/// kinds.
		/// </summary>
		private ToolItemKind hotSide;
		/// <summary>
		/// Both hit testing and drawing use this rectangle; images are drawn at its location at
		/// their own size.
		/// </summary>
		private Rectangle area = Rectangle.Empty;
		private bool active = false;
		private bool dirty = true;

		public DockArrow(ToolItemKind relative, Pane pane, Rectangle area)
		{
			this.pane = pane;
			side = relative;
			this.area = area;
		}

		/// <summary>
		/// Active compasses draw the image for the hot part last set by HitTest, and a hot part
		/// with no matching case draws nothing. Active stickers draw their hot image. Kinds with no
		/// image are filled red when active and pink when inactive.
		/// </summary>
		public void Draw(Graphics g)
		{
			if(active)
			{
				if(side == ToolItemKind.ClientCompass)
				{
					switch(hotSide)
					{
						case ToolItemKind.ClientCompassTop:
							g.DrawImageUnscaled(Pane.CompassTopHotImage, area);
							break;
						case ToolItemKind.ClientCompassBottom:
							g.DrawImageUnscaled(Pane.CompassBottomHotImage, area);
							break;
						case ToolItemKind.ClientCompassLeft:
							g.DrawImageUnscaled(Pane.CompassLeftHotImage, area);
							break;
						case ToolItemKind.ClientCompassRight:
							g.DrawImageUnscaled(Pane.CompassRightHotImage, area);
							break;
						case ToolItemKind.ClientCompassCenter:
							g.DrawImageUnscaled(Pane.CompassCenterHotImage, area);
							break;
					}
				}
				else if(side == ToolItemKind.ClientCompassMini)
				{
					switch(hotSide)
					{
						case ToolItemKind.ClientCompassTop:
							g.DrawImageUnscaled(Pane.CompassMiniTopHotImage, area);
							break;
						case ToolItemKind.ClientCompassBottom:
							g.DrawImageUnscaled(Pane.CompassMiniBottomHotImage, area);
							break;
						case ToolItemKind.ClientCompassLeft:
							g.DrawImageUnscaled(Pane.CompassMiniLeftHotImage, area);
							break;
						case ToolItemKind.ClientCompassRight:
							g.DrawImageUnscaled(Pane.CompassMiniRightHotImage, area);
							break;
					}
				}
				else
				{
					switch(side)
					{
						case ToolItemKind.ClientCompassTop:
							g.DrawImageUnscaled(Pane.StickerTopHotImage, area);
							break;
						case ToolItemKind.ClientCompassBottom:
							g.DrawImageUnscaled(Pane.StickerBottomHotImage, area);
							break;
						case ToolItemKind.ClientCompassLeft:
							g.DrawImageUnscaled(Pane.StickerLeftHotImage, area);
							break;
						case ToolItemKind.ClientCompassRight:
							g.DrawImageUnscaled(Pane.StickerRightHotImage, area);
							break;
						default:
							g.FillRectangle(Brushes.Red, area);
							break;
					}
				}
			}
			else
			{
				switch(side)
				{
					case ToolItemKind.ClientCompass:
						g.DrawImageUnscaled(Pane.CompassImage, area);
						break;
					case ToolItemKind.ClientCompassMini:
						g.DrawImageUnscaled(Pane.CompassMiniImage, area);
						break;
					case ToolItemKind.ClientCompassTop:
						g.DrawImageUnscaled(Pane.StickerTopImage, area);
						break;
					case ToolItemKind.ClientCompassBottom:
						g.DrawImageUnscaled(Pane.StickerBottomImage, area);
						break;
					case ToolItemKind.ClientCompassLeft:
						g.DrawImageUnscaled(Pane.StickerLeftImage, area);
						break;
					case ToolItemKind.ClientCompassRight:
						g.DrawImageUnscaled(Pane.StickerRightImage, area);
						break;
					default:
						g.FillRectangle(Brushes.Pink, area);
						break;
				}
			}

			// Reset after every paint, including the red and pink fallback fills.
			dirty = false;
		}

		public bool Active
		{
			get
			{
				return active;
			}
			set
			{
				active = value;
			}
		}

		public Rectangle Area
		{	
			get
			{
				return area;
			}
		
			set
			{
				area = value;
			}
		}

		public Pane Pane
		{
			get
			{
				return pane;
			}
			set
			{
				pane = value;
			}
		}

		public ToolItemKind Side
		{
			get
			{
				return side;
			}
			set
			{
				side = value;
			}
		}

		public bool Dirty
		{
			get
			{
				return dirty;
			}
			set
			{
				dirty = value;
			}
		}
	}
}
