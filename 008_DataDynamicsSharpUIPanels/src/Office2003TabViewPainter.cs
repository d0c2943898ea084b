/*
 * Paints a tab view: the strip background and page area, each tab's outline, rounded corners,
 * text, image and focus cue, a page's client area, and the close, first, previous, next and last
 * buttons. Each drawing method picks a UiStyle from the given style sheet and draw state through
 * TabPainter.SelectStyle, forcing the disabled state when the view is disabled. Where the style
 * has no color, it falls back to colors derived from the view. It then draws through a Drawing
 * helper built on the one GDIObjectCache this painter owns. DrawTabPage also takes a bitmap of the
 * already painted background, which it copies back over cut corners and the scroll-button area.
 */
#region Using
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using UiRound = DataDynamics.Shared.RoundedCornerFlags;
using UiTabStyle = DataDynamics.SharpUI.Panels.TabStyle;
#endregion

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Tab painter whose tab fill, edges and corner rules change with TabPosition and with whether
	/// the view's TabStyle is Office2003; all state is the owning view and a GDI object cache.
	/// </summary>
	internal class Office2003TabViewPainter : ITabPagePainter
	{
	#region Constructors
		/// <summary>
		/// Keeps the view for reading colors, geometry and selection on every draw call, and
		/// creates one GDIObjectCache shared by every Drawing helper this painter makes.
		/// </summary>
		internal Office2003TabViewPainter(UiTabView tabView)
		{
			_tabView = tabView;
			_gdi = new GDIObjectCache();
		}
	#endregion

	#region Private Methods
		/// <summary>
		/// Derives the fill used for the strip background, unselected tabs and button backgrounds.
		/// It keeps the hue, passes 240 as the third HslToColor argument and raises the second by
		/// (240 - saturation) / 9 with integer division. Example: saturation 120 and luminance 180
		/// give 120 / 9 = 13, so 193. Saturation 0 and luminance 230 give 26, so 256, which is
		/// clamped to 240.
		/// </summary>
		private Color SelectedTabColor(Color clrTab)
		{
			int clrHue = 0, clrSaturation = 0, clrLuminance = 0;
			// The refs are passed in hue, luminance, saturation order, and the second and third
			// values feed the formula below, so swapping them changes every derived color.
			ColorHelper.ColorToHsl(ref clrHue, ref clrLuminance, ref clrSaturation, clrTab);

			int max = 240;
			int lum = ((max - clrSaturation) / 9) + clrLuminance;
			// Clamps to 240, the top of the 0..240 scale this method works in.
			if (lum > 240) 
				lum = 240;

			return ColorHelper.HslToColor(clrHue, lum, max);
		}
	#endregion

	#region Implementation
		/// <summary>
		/// Paints the whole tab strip. It fills rc with the lightened back color, applies the
		/// style's background and foreground, then outlines rc with a one-pixel single border
		/// darker than the back color. Finally, if there are pages, it paints the pages area in the
		/// selected tab's colors so that area matches the selected tab.
		/// </summary>
		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!_tabView.Enabled)
				drawState = DrawState.StateDisabled;
			UiStyle style = TabPainter.SelectStyle(styleSheet,drawState);

			Color clrBack = (style.BackColor == Color.Empty) ? _tabView.BackColor : style.BackColor;
			Color clrFore = (style.ForeColor == Color.Empty) ? _tabView.ForeColor : style.ForeColor;
			g.FillRectangle(new SolidBrush(SelectedTabColor(clrBack)),rc);

			DataDynamics.Shared.Drawing drawing = new Drawing(_gdi);

			drawing.DrawBackground(g,style,rc);
			drawing.DrawForeground(g,style,rc);
			// Borders are set on a clone so the sheet's own style keeps its border settings for
			// later draws.
			UiStyle cs = style.Clone() as UiStyle;
			cs.Border.Color = ControlPaint.Dark(clrBack);
			cs.Border.Width = 1;
			cs.Border.Style = DataDynamics.Shared.BorderStyle.Single;
			drawing.DrawBorders(g, cs, rc);

			// With no pages, PagesArea is left with the strip fill.
			if (_tabView.TabPageCount > 0) 
			{
				g.FillRectangle(new SolidBrush(_tabView.SelectedTabBackColor),_tabView.PagesArea);
				drawing.DrawBackground(g,_tabView.Styles.SelectedTabStyle.Normal,this._tabView.PagesArea);
			}
		}

		/// <summary>
		/// Paints one tab. It fills the tab outline, applies the style, draws the edges and rounded
		/// corners, then the focus cue, text and image. Last it restores the scroll-button area
		/// from bmpBack. bmpBack must hold the background already painted at the same coordinates
		/// as g, because its pixels are copied back at identical source and target rectangles.
		/// </summary>
		public void DrawTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, 
			UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip, Bitmap bmpBack)
		{
			bool bSelected = (_tabView.SelectedTab == tabPage);

			if (!_tabView.Enabled || !tabPage.Enabled)
				drawState = DrawState.StateDisabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			DataDynamics.Shared.Drawing drawing = new Drawing(_gdi);

			Color foreColor, backColor, clrSel;
			Pen wpn, bpn;

			// The selected tab uses the style's colors or the view's own colors, with a very light
			// pen (wpn) and a black pen (bpn) for a raised look. Unselected tabs use the lightened
			// fill and draw every edge in one muted color.
			if (bSelected) 
			{
				foreColor = style.ForeColor.IsEmpty ? _tabView.ForeColor : style.ForeColor;
				backColor = style.BackColor.IsEmpty ? _tabView.BackColor : style.BackColor; 
				clrSel = backColor;

				wpn = new Pen(ControlPaint.LightLight(clrSel),1.0F);
				bpn = Pens.Black;
			}
			else 
			{
				foreColor = 
					style.ForeColor.IsEmpty ? 
					ControlPaint.Light(ControlPaint.Dark(_tabView.BackColor)) :
					style.ForeColor;

				backColor =
					style.BackColor.IsEmpty ?	
					SelectedTabColor(_tabView.BackColor) :
					style.BackColor; 
				clrSel = ControlPaint.Light(ControlPaint.Dark(_tabView.BackColor));
				wpn = new Pen(clrSel,1.0F);
				bpn = new Pen(clrSel,1.0F);
			}

			// Pulls the right-hand corners one pixel left and the bottom corners one pixel up.
			// Later fills, edges and corner patches all use these adjusted points.
			TabOutline quad = tabPage.Quadrilateral;
			Point pt = quad.TopRight;
			pt.X--;
			quad.TopRight = pt;
			pt = quad.BottomRight;
			pt.X--; pt.Y--;
			quad.BottomRight = pt;
			pt = quad.BottomLeft;
			pt.Y--;
			quad.BottomLeft = pt;

			// Office2003 fills SidePolygon, while other styles fill FramePoints.
			if (_tabView.TabStyle == UiTabStyle.Office2003)
			{
				g.FillPolygon(new SolidBrush(backColor), quad.SidePolygon);
			}
			else
			{
				g.FillPolygon(new SolidBrush(backColor), quad.FramePoints);
			}

			drawing.DrawBackground(g,style,tabPage.TabArea,quad.BasePoints);
			drawing.DrawForeground(g,style,tabPage.TabArea);


			// Each flag enables one edge, and the names are kept as they stand: bTL draws the
			// right edge, bNR the bottom, bNL the top and bTR the left. All start at 1, so styles
			// other than Office2003 get all four edges.
			int bNL = 1, bNR = 1, bTR = 1, bTL = 1;

			if (_tabView.TabStyle == UiTabStyle.Office2003)
			{
				switch (_tabView.TabPosition)
				{
					// Top: the bottom edge is never drawn. An unselected top tab keeps only its
					// right edge, so adjacent tabs read as separated by a single line.
					case TabPosition.Top:
						bNR = 0;
						if (!bSelected)
						{
							bNL = 0;
							bTR = 0;
						}
						break;
					
					// Left drops the right edge. Unselected left tabs also lose top and left,
					// keeping only the bottom edge.
					case TabPosition.Left:
						bTL = 0;
						if (!bSelected)
						{
							bNL = 0;
							bTR = 0;
						}
						break;
					
					// Right drops the left edge. Unselected right tabs also lose top and right,
					// keeping only the bottom edge.
					case TabPosition.Right:
						bTR = 0;
						if (!bSelected)
						{
							bNL = 0;
							bTL = 0;
						}
						break;
					
					// Bottom drops the top edge. Unselected bottom tabs also lose bottom and left,
					// keeping only the right edge.
					case TabPosition.Bottom:
						bNL = 0;
						if (!bSelected)
						{
							bNR = 0;
							bTR = 0;
						}
						break;
				}
			}

			// Right and bottom edges use the dark pen and top and left edges the light pen, so a
			// selected tab looks raised.
			if (bTL > 0)
				g.DrawLine(bpn, quad.BottomRight, quad.TopRight);
		
			if (bNR > 0)
				g.DrawLine(bpn, quad.BottomLeft, quad.BottomRight);

			if (bNL > 0)
				g.DrawLine(wpn, quad.TopLeft, quad.TopRight);
		
			if (bTR > 0)
				g.DrawLine(wpn, quad.TopLeft, quad.BottomLeft);

			Rectangle rce;
			Point[] points;

			
			// Paint top left rounded corner
			if ((_tabView.RoundedCorners & UiRound.TopLeft) > 0)
			{
				// Each corner is skipped when the view's LeftAngle or RightAngle is positive, or
				// for Office2003 when that corner sits against the page area. Example: Office2003
				// with TabPosition.Bottom skips top-left.
				bool bDraw = true;

				if (_tabView.LeftAngle > 0)
				{
					bDraw = false;
				}
				else
				{
					if (_tabView.TabStyle == UiTabStyle.Office2003)
					{
						if (_tabView.TabPosition == TabPosition.Right ||
							_tabView.TabPosition == TabPosition.Bottom)
						{
							bDraw = false;
						}
					}
				}

				if (bDraw)
				{
					// Copies a 2x2 patch of the background over the square corner before drawing
					// the curve, so the pixel outside the curve shows background rather than tab
					// fill.
					rce = Rectangle.Empty;
					rce.X = quad.TopLeft.X;
					rce.Y = quad.TopLeft.Y;
					rce.Height = 2;
					rce.Width = 2;
					g.DrawImage(bmpBack, rce, rce, GraphicsUnit.Pixel);

					// Three points two pixels apart along each edge, with the middle point one
					// pixel in diagonally, form a small arc drawn with the light pen.
					points = new Point[3];
					points[0] = quad.TopLeft;
					points[0].Y += 2;
					points[1] = quad.TopLeft;
					points[1].Offset(1, 1);
					points[2] = quad.TopLeft;
					points[2].X += 2;
			
					g.DrawCurve(wpn, points);
				}
			}

			if ((_tabView.RoundedCorners & UiRound.TopRight) > 0)
			{
				// Top-right skips differ by side: Office2003 skips it for Left and Bottom, other
				// styles when RightAngle > 0. Top tabs test RightAngle, and Right tabs test
				// LeftAngle.
				bool bDraw = true;

				if (_tabView.TabPosition == TabPosition.Left)
				{
					if (_tabView.TabStyle == UiTabStyle.Office2003)
						bDraw = false;
					else if (_tabView.RightAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Bottom)
				{
					if (_tabView.TabStyle == UiTabStyle.Office2003)
						bDraw = false;
					else if (_tabView.RightAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Top)
				{
					if (_tabView.RightAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Right)
				{
					if (_tabView.LeftAngle > 0)
						bDraw = false;
				}

				if (bDraw)
				{
					rce = Rectangle.Empty;
					// The patch starts one pixel left of the corner because the right-hand corner
					// was already pulled in one pixel. The curve uses the dark pen, matching the
					// right edge.
					rce.X = quad.TopRight.X - 1;
					rce.Y = quad.TopRight.Y;
					rce.Height = 2;
					rce.Width = 2;
					g.DrawImage(bmpBack, rce, rce, GraphicsUnit.Pixel);

					points = new Point[3];
					points[0] = quad.TopRight;
					points[0].Offset(-2, 0);
					points[1] = quad.TopRight;
					points[1].Offset(-1, 1);
					points[2] = quad.TopRight;
					points[2].Offset(0, 2);
			
					g.DrawCurve(bpn, points);
				}
			}

			if ((_tabView.RoundedCorners & UiRound.BottomLeft) > 0)
			{
				// Bottom-left skips: Office2003 skips it for Right and Top, other styles when
				// LeftAngle > 0. Bottom tabs test LeftAngle, and Left tabs test RightAngle.
				bool bDraw = true;

				if (_tabView.TabPosition == TabPosition.Right)
				{
					if (_tabView.TabStyle == UiTabStyle.Office2003)
						bDraw = false;
					else if (_tabView.LeftAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Top)
				{
					if (_tabView.TabStyle == UiTabStyle.Office2003)
						bDraw = false;
					else if (_tabView.LeftAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Bottom)
				{
					if (_tabView.LeftAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Left)
				{
					if (_tabView.RightAngle > 0)
						bDraw = false;
				}

				if (bDraw)
				{
					// Offset one pixel up to sit on the adjusted bottom-left corner. The curve
					// uses the light pen, matching the left edge.
					rce = Rectangle.Empty;
					rce.X = quad.BottomLeft.X;
					rce.Y = quad.BottomLeft.Y - 1;
					rce.Height = 2;
					rce.Width = 2;
					g.DrawImage(bmpBack, rce, rce, GraphicsUnit.Pixel);

					points = new Point[3];
					points[0] = quad.BottomLeft;
					points[0].Offset(2, 0);
					points[1] = quad.BottomLeft;
					points[1].Offset(1, -1);
					points[2] = quad.BottomLeft;
					points[2].Offset(0, -2);
			
					g.DrawCurve(wpn, points);
				}
			}

			if ((_tabView.RoundedCorners & UiRound.BottomRight) > 0)
			{
				// Bottom-right skips: Office2003 skips it for Left and Top. Otherwise it is
				// skipped whenever RightAngle > 0, for every position.
				bool bDraw = true;

				if (_tabView.TabPosition == TabPosition.Left)
				{
					if (_tabView.TabStyle == UiTabStyle.Office2003)
						bDraw = false;
					else if (_tabView.RightAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Top)
				{
					if (_tabView.TabStyle == UiTabStyle.Office2003)
						bDraw = false;
					else if (_tabView.RightAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Bottom)
				{
					if (_tabView.RightAngle > 0)
						bDraw = false;
				}
				else if (_tabView.TabPosition == TabPosition.Right)
				{
					if (_tabView.RightAngle > 0)
						bDraw = false;
				}

				if (bDraw)
				{
					// Offset one pixel up and left to sit on the adjusted bottom-right corner. The
					// curve uses the dark pen.
					rce = Rectangle.Empty;
					rce.X = quad.BottomRight.X - 1;
					rce.Y = quad.BottomRight.Y - 1;
					rce.Height = 2;
					rce.Width = 2;
					g.DrawImage(bmpBack, rce, rce, GraphicsUnit.Pixel);

					points = new Point[3];
					points[0] = quad.BottomRight;
					points[0].Offset(-2, 0);
					points[1] = quad.BottomRight;
					points[1].Offset(-1, -1);
					points[2] = quad.BottomRight;
					points[2].Offset(0, -2);
			
					g.DrawCurve(bpn, points);
				}
			}

			// Check if page has visible text
			bool bText = 
				(tabPage.Text != null) && 
				(tabPage.Text.Length > 0) && 
				(!tabPage.TextArea.Size.IsEmpty);

			// Check if image is valid
			Image img = tabPage.Image;
			// An image is drawn only when one is set and its area has a size; an empty ImageArea
			// suppresses it even if Image is set.
			bool bImage = (img != null) && (!tabPage.ImageArea.Size.IsEmpty);

			// local variables
			bool bVertical = false;
    
			// draw focus rectangle
			if (_tabView.HasKeyboardFocus)
			{
				// The focus cue is inset 2 pixels horizontally and 3 vertically from the tab's
				// inner bounds. It is drawn only on the selected tab while the view has keyboard
				// focus.
				Rectangle rcFocus = quad.InnerBounds;
				rcFocus.Inflate(-2, -3);
				if (tabPage == _tabView.SelectedTab)
				{
					ControlPaint.DrawBorder(g, rcFocus, SystemColors.ControlText, ButtonBorderStyle.Dotted);
				}

			}

			// Wrapping is written into the selected style on every call, so it always follows the
			// view's MultiLine setting.
			if (_tabView.MultiLine)
			{
				style.TextFormat.WordWrap = Shared.WordWrapping.True;
			}
			else
			{
				style.TextFormat.WordWrap = Shared.WordWrapping.False;
			}

			if (bText)
			{
				// Text runs vertically only when RotateVertical is set and tabs are on the left or
				// right; top and bottom tabs stay horizontal.
				if (_tabView.RotateVertical)
				{
					bVertical = ((_tabView.TabPosition == TabPosition.Left ||  _tabView.TabPosition ==TabPosition.Right));
				}

				StringFormat sf = new StringFormat();

				if (bVertical)
				{
					sf.FormatFlags |= StringFormatFlags.DirectionVertical;
				}

				Font f = _tabView.Font;
				// Uses the style's font data when present. If it cannot be turned into a font, the
				// view's font is used.
				if (style.FontData != null)
				{
					f = TabPainter.ToFont(style.FontData);
					if (f == null) f = _tabView.Font;
				}

				g.DrawString(tabPage.Text, 
					f, 
					new SolidBrush(foreColor), 
					tabPage.TextArea, sf);
			} 

			if (bImage)
			{
				g.DrawImageUnscaled(img, tabPage.ImageArea); 
			}

			// If the tab reaches into the scroll buttons' bounds, that whole rectangle is restored
			// from bmpBack so no part of this tab stays over the buttons' area.
			if (tabPage.TabArea.IntersectsWith(_tabView.ScrollButtonsBounds))
			{
				g.DrawImage(bmpBack,
					_tabView.ScrollButtonsBounds,
					_tabView.ScrollButtonsBounds,
					GraphicsUnit.Pixel);
			}
		}

		/// <summary>
		/// Paints the close button. The back is a gradient of the lightened view color, then the
		/// style's own background and foreground go over it. A bevel border follows, and the close
		/// glyph goes on top. The first, previous, next and last buttons below follow the same
		/// steps and differ only in the glyph.
		/// </summary>
		public void DrawCloseButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!_tabView.Enabled)
				drawState = DrawState.StateDisabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			// Without style colors, the glyph uses the same muted color as unselected tab edges,
			// and the back uses the lightened fill.
			Color clrFore = (style.ForeColor == Color.Empty) ? ControlPaint.Light(ControlPaint.Dark(_tabView.BackColor)) : style.ForeColor;
			Color clrLight = Color.White;
			Color clrDark = Color.Black;
			Color clrBack = (style.BackColor == Color.Empty) ? SelectedTabColor(_tabView.BackColor) : style.BackColor;
		
			// Normal keeps white top/left and black bottom/right edges, a raised look. Selected
			// swaps them to look pressed. None and Disabled clear both, so no border is drawn. Any
			// other state keeps the normal colors.
			switch (drawState)
			{
				case DrawState.StateNone:
				case DrawState.StateDisabled:
					clrLight = Color.Empty;
					clrDark = Color.Empty;
					break;
				case DrawState.StateNormal:
					break;
				case DrawState.StateSelected:
					clrLight = Color.Black;
					clrDark = Color.White;
					break;
			}

			DataDynamics.Shared.Drawing drawing = new Drawing(_gdi);
			// The clone carries the gradient back color and later the bevel border, leaving the
			// sheet's style unchanged; it is disposed once drawing is done.
			UiStyle cs = style.Clone() as UiStyle;
			cs.BackColor = clrBack;
			cs.BackOptions.Style = DataDynamics.Shared.FillStyle.Gradient;
			drawing.DrawBackground(g, cs, rc);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);

			if (!clrLight.IsEmpty)
			{
				cs.Border.Width = 1;
				cs.Border.Color = clrLight;
				cs.Border.Style = DataDynamics.Shared.BorderStyle.Single;
				// Border sets all sides to the light color first; the bottom and right colors are
				// then overridden with the dark one to form the bevel.
				cs.BorderBottom.Color = clrDark;
				cs.BorderRight.Color = clrDark;
				drawing.DrawBorders(g, cs, rc);
			}
			cs.Dispose();

			ArrowGlyphs.DrawCloseX(g, rc, clrFore, style);
		}

		/// <summary>
		/// Paints the first-page button the same way as the close button, with a left arrow against
		/// a bar.
		/// </summary>
		public void DrawFirstButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!_tabView.Enabled)
				drawState = DrawState.StateDisabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color clrFore = (style.ForeColor == Color.Empty) ? ControlPaint.Light(ControlPaint.Dark(_tabView.BackColor)) : style.ForeColor;
			Color clrLight = Color.White;
			Color clrDark = Color.Black;
			Color clrBack = (style.BackColor == Color.Empty) ? SelectedTabColor(_tabView.BackColor) : style.BackColor;
		
			switch (drawState)
			{
				case DrawState.StateNone:
				case DrawState.StateDisabled:
					clrLight = Color.Empty;
					clrDark = Color.Empty;
					break;
				case DrawState.StateNormal:
					break;
				case DrawState.StateSelected:
					clrLight = Color.Black;
					clrDark = Color.White;
					break;
			}

			DataDynamics.Shared.Drawing drawing = new Drawing(_gdi);
			UiStyle cs = style.Clone() as UiStyle;
			cs.BackColor = clrBack;
			cs.BackOptions.Style = DataDynamics.Shared.FillStyle.Gradient;

			drawing.DrawBackground(g, cs, rc);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);

			if (!clrLight.IsEmpty)
			{
				cs.Border.Width = 1;
				cs.Border.Color = clrLight;
				cs.Border.Style = DataDynamics.Shared.BorderStyle.Single;
				cs.BorderBottom.Color = clrDark;
				cs.BorderRight.Color = clrDark;
				drawing.DrawBorders(g, cs, rc);
			}
			cs.Dispose();

			ArrowGlyphs.DrawLeftArrowWithBar(g, rc, clrFore, style);
		}

		/// <summary>
		/// Paints the previous button the same way as the close button, with a plain left arrow.
		/// </summary>
		public void DrawPreviousButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!_tabView.Enabled)
				drawState = DrawState.StateDisabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color clrFore = (style.ForeColor == Color.Empty) ? ControlPaint.Light(ControlPaint.Dark(_tabView.BackColor)) : style.ForeColor;
			Color clrLight = Color.White;
			Color clrDark = Color.Black;
			Color clrBack = (style.BackColor == Color.Empty) ? SelectedTabColor(_tabView.BackColor) : style.BackColor;
		
			switch (drawState)
			{
				case DrawState.StateNone:
				case DrawState.StateDisabled:
					clrLight = Color.Empty;
					clrDark = Color.Empty;
					break;
				case DrawState.StateNormal:
					break;
				case DrawState.StateSelected:
					clrLight = Color.Black;
					clrDark = Color.White;
					break;
			}

			DataDynamics.Shared.Drawing drawing = new Drawing(_gdi);
			UiStyle cs = style.Clone() as UiStyle;
			cs.BackColor = clrBack;
			cs.BackOptions.Style = DataDynamics.Shared.FillStyle.Gradient;
			drawing.DrawBackground(g, cs, rc);

			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);

			if (!clrLight.IsEmpty)
			{
				cs.Border.Width = 1;
				cs.Border.Color = clrLight;
				cs.Border.Style = DataDynamics.Shared.BorderStyle.Single;
				cs.BorderBottom.Color = clrDark;
				cs.BorderRight.Color = clrDark;
				drawing.DrawBorders(g, cs, rc);
			}
			cs.Dispose();

			ArrowGlyphs.DrawLeftArrow(g, rc, clrFore, style);
		}

		/// <summary>
		/// Paints the next button the same way as the close button, with a plain right arrow.
		/// </summary>
		public void DrawNextButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!_tabView.Enabled)
				drawState = DrawState.StateDisabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color clrFore = (style.ForeColor == Color.Empty) ? ControlPaint.Light(ControlPaint.Dark(_tabView.BackColor)) : style.ForeColor;
			Color clrLight = Color.White;
			Color clrDark = Color.Black;
			Color clrBack = (style.BackColor == Color.Empty) ? SelectedTabColor(_tabView.BackColor) : style.BackColor;
		
			switch (drawState)
			{
				case DrawState.StateNone:
				case DrawState.StateDisabled:
					clrLight = Color.Empty;
					clrDark = Color.Empty;
					break;
				case DrawState.StateNormal:
					break;
				case DrawState.StateSelected:
					clrLight = Color.Black;
					clrDark = Color.White;
					break;
			}

			DataDynamics.Shared.Drawing drawing = new Drawing(_gdi);
			UiStyle cs = style.Clone() as UiStyle;
			cs.BackColor = clrBack;
			cs.BackOptions.Style = DataDynamics.Shared.FillStyle.Gradient;
			drawing.DrawBackground(g, cs, rc);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);

			if (!clrLight.IsEmpty)
			{
				cs.Border.Width = 1;
				cs.Border.Color = clrLight;
				cs.Border.Style = DataDynamics.Shared.BorderStyle.Single;
				cs.BorderBottom.Color = clrDark;
				cs.BorderRight.Color = clrDark;
				drawing.DrawBorders(g, cs, rc);
			}
			cs.Dispose();

			ArrowGlyphs.DrawRightArrow(g, rc, clrFore, style);
		}

		/// <summary>
		/// Paints the last-page button the same way as the close button, with a right arrow against
		/// a bar.
		/// </summary>
		public void DrawLastButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!_tabView.Enabled)
				drawState = DrawState.StateDisabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color clrFore = (style.ForeColor == Color.Empty) ? ControlPaint.Light(ControlPaint.Dark(_tabView.BackColor)) : style.ForeColor;
			Color clrLight = Color.White;
			Color clrDark = Color.Black;
			Color clrBack = (style.BackColor == Color.Empty) ? SelectedTabColor(_tabView.BackColor) : style.BackColor;
		
			switch (drawState)
			{
				case DrawState.StateNone:
				case DrawState.StateDisabled:
					clrLight = Color.Empty;
					clrDark = Color.Empty;
					break;
				case DrawState.StateNormal:
					break;
				case DrawState.StateSelected:
					clrLight = Color.Black;
					clrDark = Color.White;
					break;
			}

			DataDynamics.Shared.Drawing drawing = new Drawing(_gdi);
			UiStyle cs = style.Clone() as UiStyle;
			cs.BackColor = clrBack;
			cs.BackOptions.Style = DataDynamics.Shared.FillStyle.Gradient;
			drawing.DrawBackground(g, cs, rc);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);

			if (!clrLight.IsEmpty)
			{
				cs.Border.Width = 1;
				cs.Border.Color = clrLight;
				cs.Border.Style = DataDynamics.Shared.BorderStyle.Single;
				cs.BorderBottom.Color = clrDark;
				cs.BorderRight.Color = clrDark;
				drawing.DrawBorders(g, cs, rc);
			}
			cs.Dispose();

			ArrowGlyphs.DrawRightArrowWithBar(g, rc, clrFore, style);
		}
		#endregion

		#region ITabPagePainter Members
		public void DrawMoreTabsButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
		}

		/// <summary>
		/// Paints a page's client area into a bitmap sized to the page's ClientSize, then copies
		/// the rcClip part of it to g at rcClip's location. rc and rcClip are therefore read in the
		/// page's client coordinates, and anything outside ClientSize is not buffered.
		/// </summary>
		public void DrawClientTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, 
			UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip)
		{
			// create temp memory bitmap
			Bitmap bmpBuf = new Bitmap(tabPage.ClientSize.Width, tabPage.ClientSize.Height);

			System.Drawing.Graphics paintGraphics = Graphics.FromImage(bmpBuf);

			if (!_tabView.Enabled || !tabPage.Enabled)
				drawState = DrawState.StateDisabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			DataDynamics.Shared.Drawing drawing = new Drawing(_gdi);

			// Background and foreground are painted before any clip is set, so only the borders
			// are affected by the exclusion below.
			drawing.DrawBackground(paintGraphics, style, rc);

			drawing.DrawForeground(paintGraphics, style, rc);

			// When NonClipRegion is not empty it is cut out of the clip, so borders are not drawn
			// inside it.
			if (!tabPage.NonClipRegion.IsEmpty)
			{
				paintGraphics.SetClip( tabPage.NonClipRegion, 
					System.Drawing.Drawing2D.CombineMode.Exclude);
			}

			drawing.DrawBorders(paintGraphics, style, rc);

			// The bitmap's Graphics is released before the bitmap is drawn to the target.
			paintGraphics.Dispose();

			// copy memory bitmap to screen at correct point
			g.DrawImage(bmpBuf, rcClip.X, rcClip.Y, rcClip, GraphicsUnit.Pixel);

			// release temp bitmap
			bmpBuf.Dispose();
		}

		
		#endregion

		#region Data
		/// <summary>
		/// View being painted; read for colors, fonts, geometry, selection, focus and enabled state
		/// on every call.
		/// </summary>
		UiTabView _tabView;
		/// <summary>
		/// Cache handed to every Drawing helper this painter creates, so all draw calls share it.
		/// </summary>
		GDIObjectCache _gdi;
		#endregion
	}
}
