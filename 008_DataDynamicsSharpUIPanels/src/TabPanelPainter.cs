/*
 * Paints a tab control: the strip background, each tab's outline with optional rounded corners,
 * focus cue, text and image, the scroll and close buttons, and the client area of a page. Every
 * method first works out the effective DrawState, which becomes Disabled when the control (and,
 * for pages, the page) is disabled. It then picks a UiStyle from the given style sheet through
 * TabPainter.SelectStyle and draws through a Drawing object built on one shared GDIObjectCache.
 * The owning UiTabView supplies geometry and settings on each call. DrawTabPage copies pixels from
 * bmpBack at the same coordinates, so that bitmap is expected to hold the already painted
 * background in control coordinates.
 */
namespace DataDynamics.SharpUI.Panels
{
	using System.Drawing;
	using System.Drawing.Text;
	using System.Drawing.Drawing2D;
	using System.Windows.Forms;

	using DataDynamics.Shared;
	using DataDynamics.InternalClasses;

	using ControlPaint		 = System.Windows.Forms.ControlPaint;
	using SystemColors		 = System.Drawing.SystemColors;
	using ButtonBorderStyle	 = System.Windows.Forms.ButtonBorderStyle;
	using BorderStyle		 = DataDynamics.Shared.BorderStyle;
	using UiRoundedCorners	 = DataDynamics.Shared.RoundedCornerFlags;
		
	/// <summary>
	/// Stateless apart from its two fields, so one instance can paint every tab and button of its
	/// view on each paint pass.
	/// </summary>
	internal class TabPanelPainter : ITabPagePainter
	{
		/// <summary>
		/// Tab view read on every call for enabled state, selection, colors, tab position and
		/// style, angles, corner flags and layout rectangles.
		/// </summary>
		private UiTabView _reg;
		/// <summary>
		/// Created once per painter and handed to every Drawing built here, so GDI objects can be
		/// shared across calls instead of living only for one draw.
		/// </summary>
		private GDIObjectCache _cache;

		internal TabPanelPainter(UiTabView tabView)
		{
			_reg = tabView;
			_cache = new GDIObjectCache();
		}

		#region ITabPagePainter implementation

		/// <summary>
		/// Paints the whole strip: a solid fill, then the style's background, foreground and
		/// borders over rc, and finally the pages area so it matches the selected tab's look.
		/// </summary>
		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!_reg.Enabled) drawState = DrawState.Disabled;
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			// An empty style color falls back to the control's own BackColor, so the fill is never
			// transparent.
			Color bkColor = style.BackColor == Color.Empty ? _reg.BackColor : style.BackColor;

			g.FillRectangle(new SolidBrush(bkColor), rc);

			Drawing d = new Drawing(_cache);

			d.DrawBackground(g, style, rc);
			d.DrawForeground(g, style, rc);
			d.DrawBorders(g, style, rc);

			// With no pages the pages area keeps the strip background; otherwise it gets
			// SelectedTabBackColor plus the selected tab's Normal style background, making the
			// page read as one piece with its tab.
			if (_reg.TabPageCount > 0) 
			{
				g.FillRectangle(new SolidBrush(_reg.SelectedTabBackColor), _reg.PagesArea);
				d.DrawBackground(g, _reg.Styles.SelectedTabStyle.Normal, _reg.PagesArea);
			}
		}

		/// <summary>
		/// Draws one tab in a fixed order: fill, edge lines, corner rounding, focus rectangle, text
		/// or plain foreground, image, then the scroll buttons restored over the tab when they
		/// overlap it.
		/// </summary>
		public void DrawTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip, Bitmap bmpBack)
		{
			// Captured before drawState is reassigned, because the Hot and default pen choices
			// below still test selection.
			bool selected = _reg.SelectedTab == tabPage;
			
			// Disabled wins over selection; an enabled selected tab is always drawn as Pressed,
			// whatever state was passed in.
			if (!_reg.Enabled || !tabPage.Enabled) drawState = DrawState.Disabled;
			else if (_reg.SelectedTab == tabPage) drawState = DrawState.Pressed;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Drawing drawing = new Drawing(_cache);

			Pen rb;
			Pen ra;
			
			TabOutline quad = tabPage.Quadrilateral;
			Point pt = quad.TopRight;
		
			// Pulls the right edge in by one pixel and the bottom edge up by one, so 1-pixel lines
			// land on the tab's last pixel column and row; e.g. TopRight (100,0) becomes (99,0)
			// and BottomRight (100,20) becomes (99,19).
			pt.X -= 1;
			quad.TopRight = pt;
			pt = quad.BottomRight;
			pt.X -= 1;
			pt.Y -= 1;
			quad.BottomRight = pt;
			pt = quad.BottomLeft;
			pt.Y -= 1;
			quad.BottomLeft = pt;

			// ra draws the right and bottom edges and rb the left and top edges; swapping light
			// and dark between them switches the tab between a raised and a sunken look.
			switch (drawState)
			{
				case DrawState.Pressed:
					// Pressed Button tabs get a light bottom-right and dark top-left, so they look
					// pushed in; Pressed normal tabs get the reverse, a raised look.
					if (_reg.TabStyle == TabStyle.Button)
					{
						ra = new Pen(ControlPaint.LightLight(_reg.BackColor), 1.0F);
						rb = new Pen(ControlPaint.Dark(_reg.BackColor), 1.0F);
					}
					else
					{
						rb = new Pen(ControlPaint.LightLight(_reg.BackColor), 1.0F);
						ra = new Pen(ControlPaint.Dark(_reg.BackColor), 1.0F);
					}
					break;
				
				case DrawState.Hot:
					if (selected && _reg.TabStyle == TabStyle.Button)
					{
						ra = new Pen(ControlPaint.LightLight(_reg.BackColor), 1.0F);
						rb = new Pen(ControlPaint.Dark(_reg.BackColor), 1.0F);
					}
					else
					{
						rb = new Pen(ControlPaint.LightLight(_reg.BackColor), 1.0F);
						ra = new Pen(ControlPaint.Dark(_reg.BackColor), 1.0F);
					}
					break;
				
				default:
					if (selected && _reg.TabStyle == TabStyle.Button)
					{
						ra = new Pen(ControlPaint.LightLight(_reg.BackColor), 1.0F);
						rb = new Pen(ControlPaint.Dark(_reg.BackColor), 1.0F);
					}
					else
					{
						// Unselected tabs in the default state get the same dark pen for all four
						// edges, a flat outline.
						rb = new Pen(ControlPaint.Dark(_reg.BackColor), 1.0F);
						ra = new Pen(ControlPaint.Dark(_reg.BackColor), 1.0F);
					}				
					break;
			}

			// The fill comes before the edge lines and corners so these are drawn on top of it.
			drawing.DrawBackground(g, style, tabPage.TabArea, quad.BasePoints);

			// Each flag enables one edge line; Button tabs drop the edge facing the pages, e.g.
			// TabPosition.Top clears bottomLine.
			int topLine = 1, bottomLine = 1, leftLine = 1, rightLine = 1;

			if (_reg.TabStyle == TabStyle.Button)
			{
				switch (_reg.TabPosition)
				{
					case TabPosition.Top:
						bottomLine = 0;
						break;
					case TabPosition.Bottom:
						topLine = 0;
						break;
					case TabPosition.Left:
						rightLine = 0;
						break;
					case TabPosition.Right:
						leftLine = 0;
						break;
				}
			}

			if (rightLine > 0)	g.DrawLine(ra, quad.BottomRight, quad.TopRight);
			if (bottomLine > 0)	g.DrawLine(ra, quad.BottomLeft, quad.BottomRight);
			if (leftLine > 0)	g.DrawLine(rb, quad.TopLeft, quad.BottomLeft);
			if (topLine > 0)	g.DrawLine(rb, quad.TopLeft, quad.TopRight);
			
			// TopLeft is not rounded when the tabs have a left slant (LeftAngle > 0), or for
			// Button tabs placed on the Right or Bottom.
			if ((_reg.RoundedCorners & UiRoundedCorners.TopLeft) == UiRoundedCorners.TopLeft)
			{
				bool round = true;

				if (_reg.LeftAngle > 0)
				{
					round = false;
				}
				else if (_reg.TabStyle == TabStyle.Button)
				{
					if (_reg.TabPosition == TabPosition.Right || _reg.TabPosition == TabPosition.Bottom) 
					{
						round = false;
					}
				}
				
				if (round)
				{
					// A 2x2 block copied from bmpBack erases the square corner pixels, then a
					// three-point curve draws the round corner; e.g. TopLeft (10,5) restores
					// (10,5,2,2) and curves through (10,7), (11,6) and (12,5).
					Rectangle patch = Rectangle.Empty;
					patch.X = quad.TopLeft.X;
					patch.Y = quad.TopLeft.Y;
					patch.Height = 2;
					patch.Width = 2;
					g.DrawImage(bmpBack, patch, patch, GraphicsUnit.Pixel);
					Point[] apt = new Point[3];
					apt[0] = quad.TopLeft;
					apt[0].Y += 2;
					apt[1] = quad.TopLeft;
					apt[1].Offset(1, 1);
					apt[2] = quad.TopLeft;
					apt[2].X += 2;
					g.DrawCurve(rb, apt);
				}
			}

			// Whether TopRight is rounded depends on the tab position: Left and Bottom skip it for
			// Button tabs or a right slant, Top skips it only for a right slant, and Right skips
			// it for a left slant.
			if ((_reg.RoundedCorners & UiRoundedCorners.TopRight) == UiRoundedCorners.TopRight)
			{
				bool round = true;

				if (_reg.TabPosition == TabPosition.Left)
				{
					if (_reg.TabStyle == TabStyle.Button)
					{
						round = false;
					}
					else if (_reg.RightAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Bottom)
				{
					if (_reg.TabStyle == TabStyle.Button)
					{
						round = false;
					}
					else if (_reg.RightAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Top)
				{
					if (_reg.RightAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Right)
				{
					if (_reg.LeftAngle > 0)
					{
						round = false;
					}
				}
				
				if (round)
				{
					Rectangle patch = Rectangle.Empty;
					// X is one less because TopRight was already pulled in a pixel; e.g. TopRight
					// (99,0) restores (98,0,2,2) and curves through (97,0), (98,1) and (99,2).
					patch.X = quad.TopRight.X - 1;
					patch.Y = quad.TopRight.Y;
					patch.Height = 2;
					patch.Width = 2;
					g.DrawImage(bmpBack, patch, patch, GraphicsUnit.Pixel);
					Point[] apt = new Point[3];

					apt[0] = quad.TopRight;
					apt[0].Offset(-2, 0);
					apt[1] = quad.TopRight;
					apt[1].Offset(-1, 1);
					apt[2] = quad.TopRight;
					apt[2].Offset(0, 2);

					g.DrawCurve(ra, apt);
				}
			}

			if ((_reg.RoundedCorners & UiRoundedCorners.BottomRight) == UiRoundedCorners.BottomRight)
			{
				bool round = true;

				if (_reg.TabPosition == TabPosition.Right)
				{
					if (_reg.TabStyle == TabStyle.Button)
					{
						round = false;
					}
					else if (_reg.LeftAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Top)
				{
					if (_reg.TabStyle == TabStyle.Button)
					{
						round = false;
					}
					else if (_reg.LeftAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Bottom)
				{
					if (_reg.LeftAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Left)
				{
					if (_reg.RightAngle > 0)
					{
						round = false;
					}
				}
				
				if (round)
				{
					Rectangle patch = Rectangle.Empty;
					patch.X = quad.BottomLeft.X;
					patch.Y = quad.BottomLeft.Y - 1;
					patch.Height = 2;
					patch.Width = 2;

					g.DrawImage(bmpBack, patch, patch, GraphicsUnit.Pixel);
					
					Point[] apt = new Point[3];

					apt[0] = quad.BottomLeft;
					apt[0].Offset(2, 0);
					apt[1] = quad.BottomLeft;
					apt[1].Offset(1, -1);
					apt[2] = quad.BottomLeft;
					apt[2].Offset(0, -2);
					
					g.DrawCurve(rb, apt);
				}
			}

			if ((_reg.RoundedCorners & UiRoundedCorners.BottomLeft) == UiRoundedCorners.BottomLeft)
			{
				bool round = true;

				if (_reg.TabPosition == TabPosition.Left)
				{
					if (_reg.TabStyle == TabStyle.Button)
					{
						round = false;
					}
					else if (_reg.RightAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Top)
				{
					if (_reg.TabStyle == TabStyle.Button)
					{
						round = false;
					}
					else if (_reg.RightAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Bottom)
				{
					if (_reg.RightAngle > 0)
					{
						round = false;
					}
				}
				else if (_reg.TabPosition == TabPosition.Right)
				{
					if (_reg.RightAngle > 0)
					{
						round = false;
					}
				}
				
				if (round)
				{
					Rectangle patch = Rectangle.Empty;
					patch.X = quad.BottomRight.X - 1;
					patch.Y = quad.BottomRight.Y - 1;
					patch.Height = 2;
					patch.Width = 2;
					
					g.DrawImage(bmpBack, patch, patch, GraphicsUnit.Pixel);
					
					Point [] apt = new Point[3];
					
					apt[0] = quad.BottomRight;
					apt[0].Offset(-2, 0);
					apt[1] = quad.BottomRight;
					apt[1].Offset(-1, -1);
					apt[2] = quad.BottomRight;
					apt[2].Offset(0, -2);
					
					g.DrawCurve(ra, apt);
				}
			}	
			
			// Text is drawn only when it is non-null and non-empty and the layout gave it a
			// non-empty area; an image likewise needs a non-empty ImageArea.
			bool bDrawText = tabPage.Text != null && tabPage.Text.Length > 0 && !tabPage.TextArea.Size.IsEmpty;
			Image image = tabPage.Image;
			bool bDrawImage = image != null && !tabPage.ImageArea.Size.IsEmpty;
			bool rotate = false;

			// The dotted focus cue appears only on the selected tab while the control has keyboard
			// focus, inset 2 pixels left and right and 3 pixels top and bottom from InnerBounds.
			if (_reg.HasKeyboardFocus) 
			{
				Rectangle rcf = quad.InnerBounds;
				rcf.Inflate(-2, -3);

				if (tabPage == _reg.SelectedTab) 
					ControlPaint.DrawBorder(g, rcf, SystemColors.ControlText, ButtonBorderStyle.Dotted);
			}
			
			// Set on the chosen style just before the text is drawn: multi-line tabs may break
			// words to fit, single-line tabs clip instead.
			if (_reg.MultiLine)
				style.TextFormat.WordWrap = WordWrapping.EmergencyBreak;
			else
				style.TextFormat.WordWrap = WordWrapping.Clip;
			
			if (bDrawText)
			{
				// Text is turned only for tabs on the Left or Right, and only when RotateVertical
				// is set; Top and Bottom tabs always stay horizontal.
				if (_reg.RotateVertical)
					rotate = _reg.TabPosition == TabPosition.Left || _reg.TabPosition == TabPosition.Right;
				
				drawing.DrawForeground(g, style, tabPage.TextArea, tabPage.Text, rotate);
			}
			else
			{
				// Without text the style's foreground still covers the whole tab area.
				drawing.DrawForeground(g, style, tabPage.TabArea);
			}

			// The image is drawn at its natural size after the text, so it lies on top where the
			// two overlap.
			if (bDrawImage)
				g.DrawImageUnscaled(image, tabPage.ImageArea);
				
			// When a tab runs under the scroll buttons, their area is copied back from bmpBack so
			// the tab does not cover them.
			if (tabPage.TabArea.IntersectsWith(_reg.ScrollButtonsBounds))
				g.DrawImage(bmpBack, _reg.ScrollButtonsBounds, _reg.ScrollButtonsBounds, GraphicsUnit.Pixel);
		}

		/// <summary>
		/// Draws the close button; the First, Previous, Next and Last buttons below follow the same
		/// steps and differ only in the glyph drawn last.
		/// </summary>
		public void DrawCloseButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			if (!_reg.Enabled) drawState = DrawState.Disabled;
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			// Each of the four handled states replaces this value, so the style's ForeColor is
			// kept only for some other DrawState.
			Color color = style.ForeColor.IsEmpty ? _reg.ForeColor : style.ForeColor;
			Color topLeftColor = Color.Black;
			Color bottomRightColor = Color.Black;

			Color bkColor = style.BackColor.IsEmpty ? _reg.BackColor : style.BackColor;
			
			// Disabled and Normal give a flat dark frame, Hot and Pressed a light top-left and
			// dark bottom-right (a raised frame); Disabled also draws the glyph in the dark color.
			switch (drawState)
			{
				case DrawState.Disabled:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = ControlPaint.Dark(bkColor);
					break;
				
				case DrawState.Normal:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Hot:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Pressed:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;
			}
			
			Drawing d = new Drawing(_cache);
			
			// Drawing on a clone keeps the border and fill changes below out of the style that
			// came from the sheet; the clone is disposed once the borders are drawn.
			UiStyle s = style.Clone() as UiStyle;
			s.BackColor = bkColor;
			s.BackOptions.Style = FillStyle.None;

			// The clone, with its fill style set to None and its BackColor resolved, lays down a
			// plain base color first; the real style's background and foreground are drawn over
			// it.
			d.DrawBackground(g, s, rc);
			d.DrawBackground(g, style, rc);
			d.DrawForeground(g, style, rc);

			// A 1-pixel outset border whose top and left use topLeftColor and whose bottom and
			// right sides are overridden with bottomRightColor.
			s.Border.Width = 1;
			s.Border.Color = topLeftColor;
			s.Border.Style = BorderStyle.Outset;
			s.BorderBottom.Color = bottomRightColor;
			s.BorderRight.Color = bottomRightColor;

			d.DrawBorders(g, s, rc);
			s.Dispose();
			
			// The glyph is drawn last, on top of the frame, in the color picked for the state.
			ArrowGlyphs.DrawCloseX(g, rc, color, style);
		}

		/// <summary>
		/// Same steps as DrawCloseButton, with a left arrow and bar as the glyph.
		/// </summary>
		public void DrawFirstButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			if (!_reg.Enabled) drawState = DrawState.Disabled;
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color color = style.ForeColor.IsEmpty ? _reg.ForeColor : style.ForeColor;
			Color topLeftColor = Color.Black;
			Color bottomRightColor = Color.Black;

			Color bkColor = style.BackColor.IsEmpty ? _reg.BackColor : style.BackColor;
			
			switch (drawState)
			{
				case DrawState.Disabled:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = ControlPaint.Dark(bkColor);
					break;
				
				case DrawState.Normal:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Hot:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Pressed:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;
			}
			
			Drawing d = new Drawing(_cache);
			
			UiStyle s = style.Clone() as UiStyle;
			s.BackColor = bkColor;
			s.BackOptions.Style = FillStyle.None;

			d.DrawBackground(g, s, rc);
			d.DrawBackground(g, style, rc);
			d.DrawForeground(g, style, rc);

			s.Border.Width = 1;
			s.Border.Color = topLeftColor;
			s.Border.Style = BorderStyle.Outset;
			s.BorderBottom.Color = bottomRightColor;
			s.BorderRight.Color = bottomRightColor;

			d.DrawBorders(g, s, rc);
			s.Dispose();
			
			ArrowGlyphs.DrawLeftArrowWithBar(g, rc, color, style);
		}

		/// <summary>
		/// Same steps as DrawCloseButton, with a single left arrow as the glyph.
		/// </summary>
		public void DrawPreviousButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			if (!_reg.Enabled) drawState = DrawState.Disabled;
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color color = style.ForeColor.IsEmpty ? _reg.ForeColor : style.ForeColor;
			Color topLeftColor = Color.Black;
			Color bottomRightColor = Color.Black;

			Color bkColor = style.BackColor.IsEmpty ? _reg.BackColor : style.BackColor;
			
			switch (drawState)
			{
				case DrawState.Disabled:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = ControlPaint.Dark(bkColor);
					break;
				
				case DrawState.Normal:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Hot:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Pressed:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;
			}
			
			Drawing d = new Drawing(_cache);
			
			UiStyle s = style.Clone() as UiStyle;
			s.BackColor = bkColor;
			s.BackOptions.Style = FillStyle.None;

			d.DrawBackground(g, s, rc);
			d.DrawBackground(g, style, rc);
			d.DrawForeground(g, style, rc);

			s.Border.Width = 1;
			s.Border.Color = topLeftColor;
			s.Border.Style = BorderStyle.Outset;
			s.BorderBottom.Color = bottomRightColor;
			s.BorderRight.Color = bottomRightColor;

			d.DrawBorders(g, s, rc);
			s.Dispose();
			
			ArrowGlyphs.DrawLeftArrow(g, rc, color, style);
		}

		/// <summary>
		/// Same steps as DrawCloseButton, with a single right arrow as the glyph.
		/// </summary>
		public void DrawNextButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			if (!_reg.Enabled) drawState = DrawState.Disabled;
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color color = style.ForeColor.IsEmpty ? _reg.ForeColor : style.ForeColor;
			Color topLeftColor = Color.Black;
			Color bottomRightColor = Color.Black;

			Color bkColor = style.BackColor.IsEmpty ? _reg.BackColor : style.BackColor;
			
			switch (drawState)
			{
				case DrawState.Disabled:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = ControlPaint.Dark(bkColor);
					break;
				
				case DrawState.Normal:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Hot:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Pressed:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;
			}
			
			Drawing d = new Drawing(_cache);
			
			UiStyle s = style.Clone() as UiStyle;
			s.BackColor = bkColor;
			s.BackOptions.Style = FillStyle.None;

			d.DrawBackground(g, s, rc);
			d.DrawBackground(g, style, rc);
			d.DrawForeground(g, style, rc);

			s.Border.Width = 1;
			s.Border.Color = topLeftColor;
			s.Border.Style = BorderStyle.Outset;
			s.BorderBottom.Color = bottomRightColor;
			s.BorderRight.Color = bottomRightColor;

			d.DrawBorders(g, s, rc);
			s.Dispose();

			ArrowGlyphs.DrawRightArrow(g, rc, color, style);
		}

		/// <summary>
		/// Same steps as DrawCloseButton, with a right arrow and bar as the glyph.
		/// </summary>
		public void DrawLastButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			if (!_reg.Enabled) drawState = DrawState.Disabled;
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color color = style.ForeColor.IsEmpty ? _reg.ForeColor : style.ForeColor;
			Color topLeftColor = Color.Black;
			Color bottomRightColor = Color.Black;

			Color bkColor = style.BackColor.IsEmpty ? _reg.BackColor : style.BackColor;
			
			switch (drawState)
			{
				case DrawState.Disabled:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = ControlPaint.Dark(bkColor);
					break;
				
				case DrawState.Normal:
					topLeftColor = ControlPaint.Dark(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Hot:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;

				case DrawState.Pressed:
					topLeftColor = ControlPaint.LightLight(bkColor);
					bottomRightColor = ControlPaint.Dark(bkColor);
					color = _reg.ForeColor;
					break;
			}
			
			Drawing d = new Drawing(_cache);
			
			UiStyle s = style.Clone() as UiStyle;
			s.BackColor = bkColor;
			s.BackOptions.Style = FillStyle.None;

			d.DrawBackground(g, s, rc);
			d.DrawBackground(g, style, rc);
			d.DrawForeground(g, style, rc);

			s.Border.Width = 1;
			s.Border.Color = topLeftColor;
			s.Border.Style = BorderStyle.Outset;
			s.BorderBottom.Color = bottomRightColor;
			s.BorderRight.Color = bottomRightColor;

			d.DrawBorders(g, s, rc);
			s.Dispose();
			
			ArrowGlyphs.DrawRightArrowWithBar(g, rc, color, style);
		}

		public void DrawMoreTabsButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{}

		/// <summary>
		/// Paints a page's client area in a buffer the size of ClientSize, so rc and rcClip are
		/// read in the page's client coordinates.
		/// </summary>
		public void DrawClientTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip)
		{
			using (Bitmap buffer = new Bitmap(tabPage.ClientSize.Width, tabPage.ClientSize.Height))
			{
				using (Graphics bg = Graphics.FromImage(buffer))
				{
					// A disabled control or disabled page both force the Disabled style.
					if (!_reg.Enabled || !tabPage.Enabled) drawState = DrawState.Disabled;
					UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
					Drawing d = new Drawing(_cache);

					d.DrawBackground(bg, style, rc);
					d.DrawForeground(bg, style, rc);

					// The clip is set only after background and foreground, so it keeps just the
					// borders out of NonClipRegion; an empty region leaves the clip unchanged.
					if (!tabPage.NonClipRegion.IsEmpty)
						bg.SetClip(tabPage.NonClipRegion, CombineMode.Exclude);

					d.DrawBorders(bg, style, rc);
				}

				// The page is composed in an off-screen bitmap and then its rcClip part is copied to
				// the same place on the page.
				g.DrawImage(buffer, rcClip.X, rcClip.Y, rcClip, GraphicsUnit.Pixel);
			}
		}
		#endregion
	}
}
