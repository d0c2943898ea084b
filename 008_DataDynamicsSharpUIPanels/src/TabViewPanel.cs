/*
 * Paints a UiTabView: the tab strip background, each tab with a two-pixel bevel, rounded corners,
 * focus rectangle, text and image, the close and scroll buttons, and the framed client page. Every
 * public method starts the same way. It forces the draw state to Disabled when the control (or,
 * for pages, the page) is disabled, picks a UiStyle from the UiPanelStyle with
 * TabPainter.SelectStyle, and uses the control's BackColor when the style has no back color. One
 * GDIObjectCache is created in the constructor and handed to each short-lived Drawing helper, so
 * all calls share it. The buttons fill the background, draw two etched border passes on a
 * disposable clone of the style, then draw a glyph.
 */
using System.Drawing;
using System.ComponentModel.Design;
using System.Windows.Forms;

using DataDynamics.Shared;
using DataDynamics.InternalClasses;

using BorderStyle = DataDynamics.Shared.BorderStyle;

namespace DataDynamics.SharpUI.Panels
{
	internal class TabViewPanel : ITabPagePainter
	{
		/// <summary>
		/// Source of every layout and appearance decision: enabled state, selection, tab style and
		/// position, angles, rounded-corner flags and the precomputed tab areas.
		/// </summary>
		private UiTabView _tabView;
		/// <summary>
		/// Created once per painter and passed to every Drawing instance, so cached GDI objects
		/// outlive a single paint call.
		/// </summary>
		private GDIObjectCache _cache;

		internal TabViewPanel(UiTabView tabView)
		{
			_tabView = tabView;
			// The cache is tied to this painter's lifetime rather than to one draw call.
			_cache = new GDIObjectCache();
		}

		/// <summary>
		/// Paints the whole tab-strip area first, then the pages area over it, so the pages
		/// rectangle ends up with the selected-tab look.
		/// </summary>
		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			// A disabled control overrides whatever state the caller passed, so the disabled style
			// is always chosen for it.
			if(!_tabView.Enabled)
				drawState  = DrawState.Disabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			// An empty style color falls back to the control's own BackColor, so a style without a
			// color still gets an opaque fill.
			Color backCol	= (style.BackColor == Color.Empty) ? _tabView.BackColor : style.BackColor;

			// The solid fill goes down before the style's background, foreground and borders, so
			// any gradient or image in the style lands on a known color.
			g.FillRectangle(new SolidBrush(backCol), rc);

			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);
			drawing.DrawBorders(g, style, rc);

			// With no tab pages the pages area is left as painted by the strip style; otherwise it
			// is refilled with SelectedTabBackColor plus the Normal variant of SelectedTabStyle.
			if (_tabView.TabPageCount>0)
			{
				g.FillRectangle(new SolidBrush(_tabView.SelectedTabBackColor), _tabView.PagesArea);
				drawing.DrawBackground(g, _tabView.Styles.SelectedTabStyle.Normal, _tabView.PagesArea);
			}
		}


		/// <summary>
		/// Draws one tab: fills its outline, lays two bevel lines per edge, rounds the chosen
		/// corners by restoring background pixels from bmpBack, then adds the focus rectangle,
		/// text, image, and restores the scroll-button area.
		/// </summary>
		public void DrawTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip, Bitmap bmpBack)
		{
			// Selection is compared by reference against the control's SelectedTab, independently
			// of drawState.
			bool IsSelected = _tabView.SelectedTab==tabPage;

			// A page can be disabled on its own even when the control is enabled; either case
			// forces the disabled style.
			if(!_tabView.Enabled || !tabPage.Enabled)
				drawState  = DrawState.Disabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Drawing drawing = new Drawing(_cache);

			// Same fallback as the strip: an empty style color uses the control's BackColor.
			Color backCol	= (style.BackColor.IsEmpty) ? _tabView.BackColor : style.BackColor;

			Pen SPen, DPen, LPen, LLPen;

			// The outline is trimmed so the right and bottom edges sit on the last pixel inside
			// the tab, since DrawLine includes both endpoints. Example: corners
			// (10,5),(60,5),(60,25),(10,25) become TopRight (59,5), BottomRight (59,24),
			// BottomLeft (10,24); TopLeft is unchanged.
			TabOutline quadri  = tabPage.Quadrilateral;
			Point corner = quadri.TopRight;
			corner.X -= 1;			//The top need a space to align to the next button
			quadri.TopRight = corner;
			corner = quadri.BottomRight;
			corner.X -= 1;
			corner.Y -= 1;
			quadri.BottomRight = corner;
			corner = quadri.BottomLeft;
			corner.Y -= 1;
			quadri.BottomLeft = corner;
			
			// SPen and DPen draw the left and top edges, LPen and LLPen the right and bottom.
			// Light colors on the left/top give a raised look; dark ones there give a sunken look.
			switch(drawState)
			{
				case DrawState.Selected:
					// In Button style a Selected state gets the sunken set: left/top in DarkDark
					// and Dark, right/bottom in Light and LightLight.
					if(_tabView.TabStyle==TabStyle.Button)
					{
						LPen  = new Pen(ControlPaint.Light(backCol), 1.0f);
						LLPen = new Pen(ControlPaint.LightLight(backCol), 1.0f);
						DPen  = new Pen(ControlPaint.Dark(backCol), 1.0f);
						SPen  = new Pen(ControlPaint.DarkDark(backCol), 1.0f);
					}else{
						// Any other tab style shows a Selected state raised, with every shade
						// derived from the style's back color.
						SPen  = new Pen(ControlPaint.LightLight(backCol), 1.0f);
						DPen  = new Pen(ControlPaint.Light(backCol), 1.0f);
						LPen  = new Pen(ControlPaint.DarkDark(backCol), 1.0f);
						LLPen = new Pen(ControlPaint.Dark(backCol), 1.0f);
					}
					break;
				default:
					// Outside the Selected state, the currently selected tab in Button style still
					// looks pressed, matching the Selected-state Button case.
					if(IsSelected && _tabView.TabStyle==TabStyle.Button)
					{
						LPen  = new Pen(ControlPaint.Light(backCol), 1.0f);
						LLPen = new Pen(ControlPaint.LightLight(backCol), 1.0f);
						DPen  = new Pen(ControlPaint.Dark(backCol), 1.0f);
						SPen  = new Pen(ControlPaint.DarkDark(backCol), 1.0f);
					}else
					{
						SPen  = new Pen(ControlPaint.LightLight(backCol), 1.0f);
						DPen  = new Pen(ControlPaint.Light(backCol), 1.0f);
						// In this raised branch the dark right/bottom pens come from the control's
						// BackColor, not the style color, while the light pens follow the style
						// color.
						LPen  = new Pen(ControlPaint.DarkDark(_tabView.BackColor), 1.0f);
						LLPen = new Pen(ControlPaint.Dark(_tabView.BackColor), 1.0f);
					}
					break;
			}

			// With TabStyle.None the selected tab is shifted 2 pixels right and down before
			// filling, so its fill, edges and corners all move together.
			if(IsSelected && _tabView.TabStyle==TabStyle.None)
				quadri.Offset(2,2);

			// The polygon fill covers the exact trimmed outline; the style background is then
			// clipped to those same points within TabArea.
			g.FillPolygon(new SolidBrush(backCol), quadri.BasePoints);
			drawing.DrawBackground(g, style, tabPage.TabArea, quadri.BasePoints);
			drawing.DrawForeground(g, style, tabPage.TabArea);
			
			// Each flag gates one edge despite its name. NoBottomLeft controls the right edge,
			// NoTopLeft the bottom edge, NoBottomRight the left edge and NoTopRight the top edge.
			int NoBottomRight   = 1;
			int NoBottomLeft    = 1;
			int NoTopLeft       = 1;
			int NoTopRight      = 1;
			// Only TabStyle.None hides an edge, always the one opposite the position. Top hides
			// the bottom edge, Bottom the top, Left the right, and Right the left. Other styles
			// draw all four edges.
			if(_tabView.TabStyle==TabStyle.None)
			{
				switch(_tabView.TabPosition)
				{
					case TabPosition.Bottom:

						NoTopRight = 0;
						break;

					case TabPosition.Left:

						NoBottomLeft = 0;
						break;

					case TabPosition.Right:

						NoBottomRight = 0;
						break;
				
					case TabPosition.Top:

						NoTopLeft = 0;
						break;
				}
			}
				
			//Draw Border (hide the side according to position)
			if (NoBottomLeft>0)	g.DrawLine(LPen, quadri.BottomRight, quadri.TopRight);
			// The outer bevel line uses LPen for the bottom and SPen for the left and top edges,
			// matching the pen roles chosen above.
			if (NoTopLeft>0)	g.DrawLine(LPen, quadri.BottomLeft, quadri.BottomRight);
			if (NoBottomRight>0)g.DrawLine(SPen, quadri.TopLeft, quadri.BottomLeft);
			if (NoTopRight>0)	g.DrawLine(SPen, quadri.TopLeft, quadri.TopRight);
			
			//Draw Border on other side
			quadri.Offset(-1,-1);
			// The outline is moved one pixel up and left, and a second line is drawn with LLPen
			// and DPen, giving each edge a two-pixel bevel.
			if (NoBottomLeft>0)	g.DrawLine(LLPen, quadri.BottomRight, quadri.TopRight);
			if (NoTopLeft>0)	g.DrawLine(LLPen, quadri.BottomLeft, quadri.BottomRight);
			if (NoBottomRight>0)g.DrawLine(DPen, quadri.TopLeft, quadri.BottomLeft);
			if (NoTopRight>0)	g.DrawLine(DPen, quadri.TopLeft, quadri.TopRight);
			// The shift is undone so the corner rounding below works on the same coordinates as
			// the first bevel pass.
			quadri.Offset(1,1);

			//Draw corners using corresponding bmpBack
			//Top Left

			if ((_tabView.RoundedCorners & RoundedCornerFlags.TopLeft) >0)
			{
				// A rounded top-left is skipped when LeftAngle is positive (a slanted edge), or
				// with TabStyle.None when tabs sit on the right or bottom.
				bool  draw1stLeft = true;

				if (_tabView.LeftAngle>0)
				{
					draw1stLeft= false;
				}else if(_tabView.TabStyle==TabStyle.None)
				{
					if (_tabView.TabPosition== TabPosition.Right || _tabView.TabPosition == TabPosition.Bottom)
					{
						draw1stLeft = false;
					}
				}

				if (draw1stLeft)
				{
					// The same 2x2 rectangle is the source and the destination, so bmpBack must be
					// in the same pixel coordinates as g; copying it erases the square corner
					// pixels.
					Rectangle rctmp = Rectangle.Empty;
					rctmp.X = quadri.TopLeft.X;
					rctmp.Y = quadri.TopLeft.Y;
					rctmp.Height = 2;
					rctmp.Width =  2;
					g.DrawImage(bmpBack, rctmp, rctmp, GraphicsUnit.Pixel);
					// Three points from (x, y+2) through (x+1, y+1) to (x+2, y) draw a small arc
					// in the left/top shadow pen. Example: TopLeft (10,5) gives
					// (10,7),(11,6),(12,5).
					Point[] ptRound	= new Point[3];
					ptRound[0]		= quadri.TopLeft;
					ptRound[0].Y	+=2;
					ptRound[1]		= quadri.TopLeft;
					ptRound[1].Offset(1,1);
					ptRound[2]		= quadri.TopLeft;
					ptRound[2].X	+=2;
					g.DrawCurve(SPen, ptRound);
				}
			}
			//Top Right
			if ((_tabView.RoundedCorners & RoundedCornerFlags.TopRight) >0)
			{
			
				// A rounded top-right is dropped for Left or Bottom positions with TabStyle.None
				// or a positive RightAngle, for Top with a positive RightAngle, and for Right with
				// a positive LeftAngle.
				bool  draw2ndRight = true;

				if (_tabView.TabPosition==TabPosition.Left)
				{
					if(_tabView.TabStyle==TabStyle.None)
						draw2ndRight = false;
					else if (_tabView.RightAngle>0)
						draw2ndRight = false;
				}else if (_tabView.TabPosition==TabPosition.Bottom)
				{
					if(_tabView.TabStyle==TabStyle.None)
						draw2ndRight = false;
					else if (_tabView.RightAngle>0)
						draw2ndRight = false;
				}else if (_tabView.TabPosition==TabPosition.Top)
				{
					if (_tabView.RightAngle>0)
						draw2ndRight = false;
				}else if (_tabView.TabPosition==TabPosition.Right)
				{
					if (_tabView.LeftAngle>0)
						draw2ndRight = false;
				}
				
				if (draw2ndRight)
				{
					// The patch starts one column left of TopRight.X, so it covers the trimmed
					// corner pixel and the one beside it. The arc uses LPen because this corner
					// joins the right edge.
					Rectangle rctmp = Rectangle.Empty;
					rctmp.X = quadri.TopRight.X-1;
					rctmp.Y = quadri.TopRight.Y;
					rctmp.Height = 2;
					rctmp.Width =  2;
					g.DrawImage(bmpBack, rctmp, rctmp, GraphicsUnit.Pixel);
					Point[] ptRound	= new Point[3];
					ptRound[0]		= quadri.TopRight;
					ptRound[0].Offset(-2,0);
					ptRound[1]		= quadri.TopRight;
					ptRound[1].Offset(-1,1);
					ptRound[2]		= quadri.TopRight;
					ptRound[2].Offset(0,2);
					g.DrawCurve(LPen, ptRound);
				}
			}
			//Bottom Left
			if ((_tabView.RoundedCorners & RoundedCornerFlags.BottomLeft) >0)
			{

				// A rounded bottom-left is dropped for Right or Top positions with TabStyle.None
				// or a positive LeftAngle, for Bottom with a positive LeftAngle, and for Left with
				// a positive RightAngle.
				bool  draw3Right = true;

				if(_tabView.TabPosition==TabPosition.Right)
				{
					if(_tabView.TabStyle==TabStyle.None)
						draw3Right = false;
					else if (_tabView.LeftAngle>0)
						draw3Right = false;
				}else if(_tabView.TabPosition==TabPosition.Top)
				{
					if(_tabView.TabStyle==TabStyle.None)
						draw3Right = false;
					else if (_tabView.LeftAngle>0)
						draw3Right = false;
				}else if (_tabView.TabPosition==TabPosition.Bottom)
				{
					if (_tabView.LeftAngle>0)
						draw3Right = false;
				}else if (_tabView.TabPosition==TabPosition.Left)
				{
					if (_tabView.RightAngle>0)
						draw3Right = false;
				}

				if (draw3Right)
				{
					// The patch starts one row above BottomLeft.Y to cover the corner pixel and
					// the one above it. The arc runs from (x+2,y) to (x,y-2) in SPen, since it
					// meets the left edge.
					Rectangle rctmp = Rectangle.Empty;
					rctmp.X = quadri.BottomLeft.X;
					rctmp.Y = quadri.BottomLeft.Y-1;
					rctmp.Height = 2;
					rctmp.Width =  2;
					g.DrawImage(bmpBack, rctmp, rctmp, GraphicsUnit.Pixel);
					Point[] ptRound	= new Point[3];
					ptRound[0]		= quadri.BottomLeft;
					ptRound[0].Offset(2,0);
					ptRound[1]		= quadri.BottomLeft;
					ptRound[1].Offset(1,-1);
					ptRound[2]		= quadri.BottomLeft;
					ptRound[2].Offset(0,-2);
					g.DrawCurve(SPen, ptRound);
				}
			}
			
			//Bottom Right
			if ((_tabView.RoundedCorners & RoundedCornerFlags.BottomRight) >0)
			{

				// A rounded bottom-right is dropped for Left or Top positions with TabStyle.None
				// or a positive RightAngle, and for Bottom or Right with a positive RightAngle.
				bool  draw4Left = true;

				if(_tabView.TabPosition==TabPosition.Left)
				{
					if(_tabView.TabStyle==TabStyle.None)
						draw4Left = false;
					else if (_tabView.RightAngle>0)
						draw4Left = false;
				}else if(_tabView.TabPosition==TabPosition.Top)
				{
					if(_tabView.TabStyle==TabStyle.None)
						draw4Left = false;
					else if (_tabView.RightAngle>0)
						draw4Left = false;
				}else if (_tabView.TabPosition==TabPosition.Bottom)
				{
					if (_tabView.RightAngle>0)
						draw4Left = false;
				}else if (_tabView.TabPosition==TabPosition.Right)
				{
					if (_tabView.RightAngle>0)
						draw4Left = false;
				}

				if (draw4Left)
				{
					// The patch is offset by one in both axes so it covers the 2x2 block ending at
					// the trimmed corner. The arc uses LPen, matching the right and bottom edges.
					Rectangle rctmp = Rectangle.Empty;
					rctmp.X = quadri.BottomRight.X-1;
					rctmp.Y = quadri.BottomRight.Y-1;
					rctmp.Height = 2;
					rctmp.Width =  2;
					g.DrawImage(bmpBack, rctmp, rctmp, GraphicsUnit.Pixel);
					Point[] ptRound	= new Point[3];
					ptRound[0]		= quadri.BottomRight;
					ptRound[0].Offset(-2,0);
					ptRound[1]		= quadri.BottomRight;
					ptRound[1].Offset(-1,-1);
					ptRound[2]		= quadri.BottomRight;
					ptRound[2].Offset(0,-2);
					g.DrawCurve(LPen, ptRound);
				}
			}

			// A dotted focus border appears only on the selected tab, and only while the control
			// has keyboard focus.
			if(_tabView.HasKeyboardFocus)
			{
				// Inflate(-2,-3) pulls the rectangle 2 pixels in from the left and right and 3
				// from the top and bottom. Example: 50x20 at (10,5) becomes 46x14 at (12,8).
				Rectangle rct = quadri.InnerBounds;
				rct.Inflate(-2,-3);
				if(tabPage ==  _tabView.SelectedTab)
					ControlPaint.DrawBorder(g, rct, SystemColors.ControlText, ButtonBorderStyle.Dotted);
			}

			//Draw Text and image
			bool IsText          = tabPage.Text != null && tabPage.Text.Length>0 && !tabPage.TextArea.Size.IsEmpty;
			Image img		     = tabPage.Image;
			bool IsImage	     = img != null && !tabPage.ImageArea.Size.IsEmpty;

			// Text needs a non-null, non-empty string and a non-empty TextArea; an image needs a
			// non-null Image and a non-empty ImageArea. Either may be skipped on its own.
			bool NeedRotation    = false;

			// The wrap mode is written onto the selected style's TextFormat before drawing, so
			// MultiLine decides whether tab text breaks across lines.
			if(_tabView.MultiLine)
				style.TextFormat.WordWrap = WordWrapping.WordBreak;
			else
				style.TextFormat.WordWrap = WordWrapping.NoWrap;

			//Draw Text
			if (IsText)
			{
				// Text is rotated only when RotateVertical is set and the tabs sit on the left or
				// right; top and bottom tabs stay horizontal.
				if (_tabView.RotateVertical)
					NeedRotation = (_tabView.TabPosition == TabPosition.Left || _tabView.TabPosition == TabPosition.Right);

				drawing.DrawForeground(g, style, tabPage.TextArea, tabPage.Text, NeedRotation);
			}

			//Draw Image
			if (IsImage)
			{
				// The image is drawn at its natural size at the ImageArea location, so an area
				// smaller than the image does not scale it.
				g.DrawImageUnscaled(img, tabPage.ImageArea);
			}

			//ScrollButtons
			if(tabPage.TabArea.IntersectsWith(_tabView.ScrollButtonsBounds))
			{
				// When this tab overlaps the scroll buttons, that region is copied back from
				// bmpBack at the same coordinates, removing the tab's painting there.
				g.DrawImage(bmpBack, _tabView.ScrollButtonsBounds, _tabView.ScrollButtonsBounds, GraphicsUnit.Pixel);
			}
		}


		/// <summary>
		/// Draws the close button: a solid base fill, the style's own background and foreground, a
		/// 2-pixel and then a 1-pixel etched border, and finally an X glyph in the foreground
		/// color.
		/// </summary>
		public void DrawCloseButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if(!_tabView.Enabled)
				drawState  = DrawState.Disabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Color FORE	= (style.ForeColor.IsEmpty) ? _tabView.ForeColor : style.ForeColor;

			// All four bevel colors start as black; a DrawState value not handled by the switch
			// leaves them black.
			Color B		= Color.Black;//Button
			Color S		= Color.Black;//Shadow
			Color D		= Color.Black;
			Color L		= Color.Black;
			Color BKG	= (style.BackColor.IsEmpty) ? _tabView.BackColor : style.BackColor;

			switch(drawState)
			{
				// Normal, HotTrack and Disabled share one raised scheme from the resolved back
				// color: LightLight and Light on the main border, DarkDark and Dark on bottom and
				// right.
				case DrawState.Normal:
				case DrawState.HotTrack:
				case DrawState.Disabled:
					B = ControlPaint.LightLight(BKG);
					S = ControlPaint.DarkDark(BKG);
					L  = ControlPaint.Light(BKG);
					D  = ControlPaint.Dark(BKG);
					break;
				// Selected swaps dark and light shades for a pressed look, and derives them from
				// the control's BackColor rather than the style color.
				case DrawState.Selected:
					B = ControlPaint.DarkDark(_tabView.BackColor);
					L = ControlPaint.Dark(_tabView.BackColor);
					D  = ControlPaint.Light(_tabView.BackColor);
					S  = ControlPaint.LightLight(_tabView.BackColor);
					break;
			}
			
			Drawing drawing			= new Drawing(_cache);
			// The border work uses a clone, so the changes to back color, fill style and border
			// settings below never reach the style chosen from the stylesheet.
			UiStyle styleForBorder	= style.Clone() as UiStyle;
			styleForBorder.BackColor		= BKG;
			styleForBorder.BackOptions.Style = FillStyle.Solid;

			//Backgournd
			drawing.DrawBackground(g, styleForBorder, rc);
			//Need to draw Image on button if any
			drawing.DrawBackground(g, style, rc);
			// The clone's solid fill goes down first; the original style background then draws
			// over it, so a style image shows on an opaque base.
			drawing.DrawForeground(g, style, rc);
			//Draw button border, fill border space with button's background color
			styleForBorder.Border.Width		= 2;
			// First pass, 2 pixels wide: Light as the border color, with bottom and right
			// overridden to Dark.
			styleForBorder.Border.Color		= L;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= D;
			styleForBorder.BorderRight.Color		= D;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Draw 1st border bold
			styleForBorder.Border.Width		= 1;
			// Second pass, 1 pixel wide over the first: LightLight (or its Selected counterpart)
			// with bottom and right in the shadow color, leaving an outer and inner bevel ring.
			styleForBorder.Border.Color		= B;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= S;
			styleForBorder.BorderRight.Color		= S;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Clean
			styleForBorder.Dispose();

			// The glyph comes last, so it sits above the fill and borders, using the style's
			// foreground color or the control's ForeColor when that is empty.
			ArrowGlyphs.DrawCloseX(g, rc, FORE, style);
		}


		/// <summary>
		/// Same colors, fills and two border passes as the close button, ending with a left arrow
		/// against a bar.
		/// </summary>
		public void DrawFirstButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if(!_tabView.Enabled)
				drawState  = DrawState.Disabled;

			UiStyle style			= TabPainter.SelectStyle(styleSheet, drawState);
			Color FORE	= (style.ForeColor.IsEmpty) ? _tabView.ForeColor : style.ForeColor;

			Color B		= Color.Black;//Button
			Color S		= Color.Black;//Shadow
			Color D		= Color.Black;
			Color L		= Color.Black;
			Color BKG	= (style.BackColor.IsEmpty) ? _tabView.BackColor : style.BackColor;

			switch(drawState)
			{
				case DrawState.Normal:
				case DrawState.HotTrack:
				case DrawState.Disabled:
					B = ControlPaint.LightLight(BKG);
					S = ControlPaint.DarkDark(BKG);
					L  = ControlPaint.Light(BKG);
					D  = ControlPaint.Dark(BKG);
					break;
				case DrawState.Selected:
					B = ControlPaint.DarkDark(_tabView.BackColor);
					L = ControlPaint.Dark(_tabView.BackColor);
					D  = ControlPaint.Light(_tabView.BackColor);
					S  = ControlPaint.LightLight(_tabView.BackColor);
					break;
			}
			
			Drawing drawing			= new Drawing(_cache);
			UiStyle styleForBorder	= style.Clone() as UiStyle;
			styleForBorder.BackColor		= BKG;
			styleForBorder.BackOptions.Style = FillStyle.Solid;

			//Backgournd
			drawing.DrawBackground(g, styleForBorder, rc);
			//Need to draw Image on button if any
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);
			//Draw button border, fill border space with button's background color
			styleForBorder.Border.Width		= 2;
			styleForBorder.Border.Color		= L;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= D;
			styleForBorder.BorderRight.Color		= D;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Draw 1st border bold
			styleForBorder.Border.Width		= 1;
			styleForBorder.Border.Color		= B;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= S;
			styleForBorder.BorderRight.Color		= S;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Clean
			styleForBorder.Dispose();

			// Only the glyph differs from the other buttons; everything drawn before it matches
			// them step for step.
			ArrowGlyphs.DrawLeftArrowWithBar(g, rc, FORE, style);
		}

		/// <summary>
		/// Same sequence as the close button, finished with a plain left arrow.
		/// </summary>
		public void DrawPreviousButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if(!_tabView.Enabled)
				drawState  = DrawState.Disabled;

			UiStyle style			= TabPainter.SelectStyle(styleSheet, drawState);
			Color FORE	= (style.ForeColor.IsEmpty) ? _tabView.ForeColor : style.ForeColor;

			Color B		= Color.Black;//Button
			Color S		= Color.Black;//Shadow
			Color D		= Color.Black;
			Color L		= Color.Black;
			Color BKG	= (style.BackColor.IsEmpty) ? _tabView.BackColor : style.BackColor;

			switch(drawState)
			{
				case DrawState.Normal:
				case DrawState.HotTrack:
				case DrawState.Disabled:
					B = ControlPaint.LightLight(BKG);
					S = ControlPaint.DarkDark(BKG);
					L  = ControlPaint.Light(BKG);
					D  = ControlPaint.Dark(BKG);
					break;
				case DrawState.Selected:
					B = ControlPaint.DarkDark(_tabView.BackColor);
					L = ControlPaint.Dark(_tabView.BackColor);
					D  = ControlPaint.Light(_tabView.BackColor);
					S  = ControlPaint.LightLight(_tabView.BackColor);
					break;
			}
			
			Drawing drawing			= new Drawing(_cache);
			UiStyle styleForBorder	= style.Clone() as UiStyle;
			styleForBorder.BackColor		= BKG;
			styleForBorder.BackOptions.Style = FillStyle.Solid;

			//Backgournd
			drawing.DrawBackground(g, styleForBorder, rc);
			//Need to draw Image on button if any
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);
			//Draw button border, fill border space with button's background color
			styleForBorder.Border.Width		= 2;
			styleForBorder.Border.Color		= L;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= D;
			styleForBorder.BorderRight.Color		= D;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Draw 1st border bold
			styleForBorder.Border.Width		= 1;
			styleForBorder.Border.Color		= B;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= S;
			styleForBorder.BorderRight.Color		= S;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Clean
			styleForBorder.Dispose();

			ArrowGlyphs.DrawLeftArrow(g, rc, FORE, style);
		}

		/// <summary>
		/// Same sequence as the close button, finished with a plain right arrow.
		/// </summary>
		public void DrawNextButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if(!_tabView.Enabled)
				drawState  = DrawState.Disabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Color FORE	= (style.ForeColor.IsEmpty) ? _tabView.ForeColor : style.ForeColor;

			Color B		= Color.Black;//Button
			Color S		= Color.Black;//Shadow
			Color D		= Color.Black;
			Color L		= Color.Black;
			Color BKG	= (style.BackColor.IsEmpty) ? _tabView.BackColor : style.BackColor;

			switch(drawState)
			{
				case DrawState.Normal:
				case DrawState.HotTrack:
				case DrawState.Disabled:
					B = ControlPaint.LightLight(BKG);
					S = ControlPaint.DarkDark(BKG);
					L  = ControlPaint.Light(BKG);
					D  = ControlPaint.Dark(BKG);
					break;
				case DrawState.Selected:
					B = ControlPaint.DarkDark(_tabView.BackColor);
					L = ControlPaint.Dark(_tabView.BackColor);
					D  = ControlPaint.Light(_tabView.BackColor);
					S  = ControlPaint.LightLight(_tabView.BackColor);
					break;
			}
			
			Drawing drawing			= new Drawing(_cache);
			UiStyle styleForBorder	= style.Clone() as UiStyle;
			styleForBorder.BackColor		= BKG;
			styleForBorder.BackOptions.Style = FillStyle.Solid;

			//Backgournd
			drawing.DrawBackground(g, styleForBorder, rc);
			//Need to draw Image on button if any
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);
			//Draw button border, fill border space with button's background color
			styleForBorder.Border.Width		= 2;
			styleForBorder.Border.Color		= L;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= D;
			styleForBorder.BorderRight.Color		= D;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Draw 1st border bold
			styleForBorder.Border.Width		= 1;
			styleForBorder.Border.Color		= B;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= S;
			styleForBorder.BorderRight.Color		= S;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Clean
			styleForBorder.Dispose();

			ArrowGlyphs.DrawRightArrow(g, rc, FORE, style);
		}

		/// <summary>
		/// Same sequence as the close button, finished with a right arrow against a bar.
		/// </summary>
		public void DrawLastButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			if(!_tabView.Enabled)
				drawState  = DrawState.Disabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Color FORE	= (style.ForeColor.IsEmpty) ? _tabView.ForeColor : style.ForeColor;

			Color B		= Color.Black;//Button
			Color S		= Color.Black;//Shadow
			Color D		= Color.Black;
			Color L		= Color.Black;
			Color BKG	= (style.BackColor.IsEmpty) ? _tabView.BackColor : style.BackColor;

			switch(drawState)
			{
				case DrawState.Normal:
				case DrawState.HotTrack:
				case DrawState.Disabled:
					B = ControlPaint.LightLight(BKG);
					S = ControlPaint.DarkDark(BKG);
					L  = ControlPaint.Light(BKG);
					D  = ControlPaint.Dark(BKG);
					break;
				case DrawState.Selected:
					B = ControlPaint.DarkDark(_tabView.BackColor);
					L = ControlPaint.Dark(_tabView.BackColor);
					D  = ControlPaint.Light(_tabView.BackColor);
					S  = ControlPaint.LightLight(_tabView.BackColor);
					break;
			}
			
			Drawing drawing			= new Drawing(_cache);
			UiStyle styleForBorder	= style.Clone() as UiStyle;
			styleForBorder.BackColor	= BKG;
			styleForBorder.BackOptions.Style = FillStyle.Solid;

			//Backgournd
			drawing.DrawBackground(g, styleForBorder, rc);
			//Need to draw Image on button if any
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);
			//Draw button border, fill border space with button's background color
			styleForBorder.Border.Width		= 2;
			styleForBorder.Border.Color		= L;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= D;
			styleForBorder.BorderRight.Color		= D;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Draw 1st border bold
			styleForBorder.Border.Width		= 1;
			styleForBorder.Border.Color		= B;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.BorderBottom.Color	= S;
			styleForBorder.BorderRight.Color		= S;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Clean
			styleForBorder.Dispose();

			ArrowGlyphs.DrawRightArrowWithBar(g, rc, FORE, style);
		}

		/// <summary>
		/// Draws nothing, so whatever the caller painted in rc before this call stays visible.
		/// </summary>
		public void DrawMoreTabsButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
		}

		/// <summary>
		/// Paints the client page body: the style's background and foreground over the full
		/// rectangle, then two etched border passes on a slightly smaller rectangle, skipping the
		/// page's NonClipRegion.
		/// </summary>
		public void DrawClientTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip)
		{
			if(!_tabView.Enabled || !tabPage.Enabled)
				drawState  = DrawState.Disabled;

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawForeground(g, style, rc);

			// The four bevel shades all come from the resolved back color; unlike the buttons,
			// there is no separate scheme for a Selected state.
			Color backCol	= (style.BackColor == Color.Empty) ? _tabView.BackColor : style.BackColor;
			Color LL = ControlPaint.LightLight(backCol);
			Color DD = ControlPaint.DarkDark(backCol);
			Color L	= ControlPaint.Light(backCol);
			Color D	= ControlPaint.Dark(backCol);

			// The border rectangle is shrunk after the fill so its right and bottom lines land
			// inside the painted area. Example: a 200x150 rc gets borders in 198x149 at the same
			// origin.
			rc.Height -= 1;
			rc.Width  -= 2;
	
			// Excluding NonClipRegion keeps the borders off that area; when it is empty the clip
			// is left as it is.
			if (!tabPage.NonClipRegion.IsEmpty)
				g.ExcludeClip(tabPage.NonClipRegion);

			// The border settings are changed only on a clone, which is disposed after both
			// passes.
			UiStyle styleForBorder	= style.Clone() as UiStyle;

			//Draw tabpage border bold
			styleForBorder.Border.Width		= 2;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.Border.Color		= L;
			styleForBorder.BorderBottom.Color	= D;
			styleForBorder.BorderRight.Color		= D;
			drawing.DrawBorders(g, styleForBorder, rc);

			//Draw tabpage border thin
			styleForBorder.Border.Width		= 1;
			styleForBorder.Border.Style		= BorderStyle.Etched;
			styleForBorder.Border.Color		= LL;
			styleForBorder.BorderBottom.Color	= DD;
			styleForBorder.BorderRight.Color		= DD;
			drawing.DrawBorders(g, styleForBorder, rc);
			//Clean
			styleForBorder.Dispose();

			// ResetClip sets an infinite clip region, removing the exclusion and also any clip the
			// caller had set on g before this call.
			g.ResetClip();
		}
	}
}
