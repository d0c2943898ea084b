/*
 * Paints every docking pane surface with GDI+: pane backgrounds, title bars and their close, pin,
 * collapse and expand buttons, plain and selected tool-window tabs on any of four sides, the EzMdi
 * button strip, and the auto-hide channels with their tabs. One color table is built in the
 * constructor and read by every draw method, so the colors follow the toolbar manager and tab
 * style in force when the renderer was created. Each method draws straight onto the Graphics it
 * receives, using the rectangle passed in. The tab methods first pick a gradient from the tab
 * position, then build an outline path, then place an optional icon, and finally fit and draw the
 * caption, rotating the Graphics for vertical tabs.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;
using System.Security.Permissions;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Implements the pane renderer contract. It keeps no per-call state, so its methods can be
	/// called in any order and any number of times for the same pane.
	/// </summary>
	internal class PaneRenderer : IPaneRenderer
	{
		/// <summary>
		/// Color table shared by every draw method. It is set once in the constructor and not
		/// replaced afterwards.
		/// </summary>
		private ToolbarColorTable m_colors;

		/// <summary>
		/// The table takes the manager's colors first and then has the tab style applied on top, so
		/// the style's colors win wherever both set a value.
		/// </summary>
		public PaneRenderer(UiToolbarManager toolbarManager, TabOptions options)
		{
            m_colors = new ToolbarColorTable(toolbarManager);
            m_colors.ApplyTabStyle(toolbarManager, options.Style);
		}

		#region Drawing methods
		/// <summary>
		/// Fills the pane's client area with a horizontal gradient from the title edge color to the
		/// hover back color.
		/// </summary>
		public void DrawBackground(Graphics g, Pane pane)
		{
			// An empty pane has nothing to paint, so the method returns before any brush is
			// created.
			if (pane.ClientSize.IsEmpty)
				return;

			// LinearGradientBrush throws on a rectangle with zero width or height. The brush below
			// is sized from the host control rather than the pane, so the host control is checked
			// as well.
			if (pane.PaneManager.HostControl.ClientSize.Width == 0 || pane.PaneManager.HostControl.ClientSize.Height == 0)
			{
				return;
			}
			// The gradient spans the host control's client rectangle, not the pane's. Neighbouring
			// panes therefore show slices of one continuous gradient, and a narrow pane sees only
			// part of it.
			LinearGradientBrush backBrush = new LinearGradientBrush(pane.PaneManager.HostControl.ClientRectangle, m_colors.TitleEdgeColor, m_colors.HoverBackColor, LinearGradientMode.Horizontal);
			// For panes pinned right, the blend starts at factor 0.95 instead of 0. The whole span
			// is then at least 95% of the way to the hover back color, which gives an almost flat
			// fill.
			if (pane.PinArea == PinAreaTypes.Right)
			{
				Blend backBlend = new Blend(2);
				backBlend.Factors = new float[2] { 0.95f, 1.0f };
				backBlend.Positions = new float[2] { 0.0f, 1.0f };
				backBrush.Blend = backBlend;
			}
			g.FillRectangle(backBrush, pane.ClientRectangle);
		}

		/// <summary>
		/// Fills the title area with a vertical highlight gradient and then draws a column of
		/// embossed grip dots near its left edge. The focused flag is not read.
		/// </summary>
		public void DrawTitlebar(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			LinearGradientBrush titleBrush = new LinearGradientBrush(area, m_colors.TitleHighlightColor, m_colors.TitleHighlightEdge, LinearGradientMode.Vertical);
			g.FillRectangle(titleBrush, area);
			// The dots stop 4 pixels above the bottom edge. For example, with Top = 0 and Bottom =
			// 20 the limit is 16, so dots sit at Y = 3, 7, 11 and 15.
			int bottom = area.Bottom - 4;
			Rectangle dotArea = Rectangle.Empty;
			dotArea.X = area.Left + 2;
			dotArea.Width = 2;
			dotArea.Height = 2;
			Brush brDots = new SolidBrush(m_colors.ButtonBorderPressedColor);
			Brush brDotsLight = SystemBrushes.ControlLightLight;
			// For each 2x2 dot, a light copy is drawn one pixel down and right, then the dark dot
			// is drawn at the original spot. The dark dot partly covers the light one, leaving a
			// highlight on its lower-right side.
			for (int i = 3 + area.Top; i < bottom; i += 4)
			{
				dotArea.Y = i;
				dotArea.Offset(1, 1);
				g.FillRectangle(brDotsLight, dotArea);
				dotArea.Offset(-1, -1);
				g.FillRectangle(brDots, dotArea);
			}
		}

		/// <summary>
		/// Draws the caption of the pane's selected tool window inside the title area, using the
		/// manager's font and text color.
		/// </summary>
		public void DrawTitlebarText(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			Color m_clrHotTab = pane.PaneManager.ToolbarManager.TextColor;
			// With no selected tool window the text stays empty, so DrawString runs but nothing is
			// visible.
			string text = "";
			StringFormat stringF = new StringFormat();
			if (pane.SelectedToolWindow != null)
			{
				// In right-to-left mode the text is right-aligned and trimmed with
				// TrimTextToWidth. Otherwise it is shortened with ShortenPath and drawn with the
				// default near alignment.
				if (pane.PaneManager.ToolbarManager.RightToLeftInternal)
				{
					stringF.Alignment = StringAlignment.Far;
					text = Pane.TrimTextToWidth(pane.SelectedToolWindow.Text, pane.PaneManager.ToolbarManager.Font, area.Width, g);
				}
				else
				{
					text = Pane.ShortenPath(pane.SelectedToolWindow.Text, pane.PaneManager.ToolbarManager.Font, area.Width, g);
				}
			}

			g.DrawString(text, pane.PaneManager.ToolbarManager.Font, new SolidBrush(m_clrHotTab), area, stringF);
		}

		/// <summary>
		/// Draws the close button. Its background and border appear only while the pane's tool
		/// state is ClosePressed or CloseHot; in any other state only the glyph is drawn.
		/// </summary>
		public void DrawClose(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			// The button is raised one pixel before anything is drawn. Area is a copy of the
			// struct, so the caller's rectangle is unchanged.
			area.Y -= 1;
			// Pressed uses the checked fill gradient and hot uses the selected-to-hover gradient.
			// Both outline the button in the active color.
			if (pane.ToolState == ToolbarMessageKind.ClosePressed)
			{
				Brush btnPushedBrush = new LinearGradientBrush(area,
					m_colors.CheckedFillColor, m_colors.CheckedHoverFillColor, LinearGradientMode.Vertical);
				g.FillRectangle(btnPushedBrush, area);
				g.DrawRectangle(new Pen(m_colors.ActiveColor), area);
			}
			else if (pane.ToolState == ToolbarMessageKind.CloseHot)
			{
				Brush btnHotBrush = new LinearGradientBrush(area,
					m_colors.SelectedFillColor, m_colors.HoverFillColor, LinearGradientMode.Vertical);
				g.FillRectangle(btnHotBrush, area);
				g.DrawRectangle(new Pen(m_colors.ActiveColor), area);
			}

			// The close glyph is drawn at natural size, 5 pixels right of and 4 pixels below the
			// raised button's corner.
			Rectangle imgArea = area;
			imgArea.X += 5;
			imgArea.Y += 4;

			g.DrawImageUnscaled(Pane.img_Close, imgArea);
		}

		/// <summary>
		/// Draws the pin button with the same pressed and hot backgrounds as the close button,
		/// keyed on PinPressed and PinHot.
		/// </summary>
		public void DrawPin(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			if (pane.ToolState == ToolbarMessageKind.PinPressed)
			{
				Brush btnPushedBrush = new LinearGradientBrush(area, m_colors.CheckedFillColor, m_colors.CheckedHoverFillColor, LinearGradientMode.Vertical);
				g.FillRectangle(btnPushedBrush, area);
				g.DrawRectangle(new Pen(m_colors.ActiveColor), area);
			}
			else if (pane.ToolState == ToolbarMessageKind.PinHot)
			{
				Brush btnHotBrush = new LinearGradientBrush(area, m_colors.SelectedFillColor, m_colors.HoverFillColor, LinearGradientMode.Vertical);
				g.FillRectangle(btnHotBrush, area);
				g.DrawRectangle(new Pen(m_colors.ActiveColor), area);
			}

			Rectangle imgArea = area;
			imgArea.X += 5;
			imgArea.Y += 3;
			// An auto-visible pane shows img_NormalButton one pixel lower than the 3-pixel offset.
			// Any other pane state shows img_Favorit at the 3-pixel offset.
			if (pane.PaneState == PaneStates.AutoVisible)
			{
				imgArea.Y += 1;
				g.DrawImageUnscaled(Pane.img_NormalButton, imgArea);
			}
			else
				g.DrawImageUnscaled(Pane.img_Favorit, imgArea);
		}

		/// <summary>
		/// Draws the collapse button, with its background keyed on CollapsePressed and CollapseHot.
		/// </summary>
		public void DrawCollapse(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			if (pane.ToolState == ToolbarMessageKind.CollapsePressed)
			{
				Brush btnPushedBrush = new LinearGradientBrush(area, m_colors.CheckedFillColor, m_colors.CheckedHoverFillColor, LinearGradientMode.Vertical);
				g.FillRectangle(btnPushedBrush, area);
				g.DrawRectangle(new Pen(m_colors.ActiveColor), area);
			}
			else if (pane.ToolState == ToolbarMessageKind.CollapseHot)
			{
				Brush btnHotBrush = new LinearGradientBrush(area, m_colors.SelectedFillColor, m_colors.HoverFillColor, LinearGradientMode.Vertical);
				g.FillRectangle(btnHotBrush, area);
				g.DrawRectangle(new Pen(m_colors.ActiveColor), area);
			}

			Rectangle imgArea = area;
			// Y is set to the absolute value 3 rather than offset from the button, so the minimize
			// image sits 3 pixels from the top of the Graphics, whatever the button's Y. X is left
			// at the button's left edge.
			imgArea.Y = 3;
			g.DrawImageUnscaled(Dock.MinimizeImage, imgArea);
		}

		/// <summary>
		/// Draws the expand button, with its background keyed on ExpandPressed and ExpandHot. The
		/// max/restore image goes at the raised button's top-left corner with no offset.
		/// </summary>
		public void DrawExpand(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			if (pane.ToolState == ToolbarMessageKind.ExpandPressed)
			{

				Brush btnPushedBrush = new LinearGradientBrush(area, m_colors.CheckedFillColor, m_colors.CheckedHoverFillColor, LinearGradientMode.Vertical);
				g.FillRectangle(btnPushedBrush, area);
				g.DrawRectangle(new Pen(m_colors.ActiveColor), area);
			}
			else if (pane.ToolState == ToolbarMessageKind.ExpandHot)
			{
				Brush btnHotBrush = new LinearGradientBrush(area, m_colors.SelectedFillColor, m_colors.HoverFillColor, LinearGradientMode.Vertical);
				g.FillRectangle(btnHotBrush, area);
				g.DrawRectangle(new Pen(m_colors.ActiveColor), area);
			}

			Rectangle imgArea = area;
			g.DrawImageUnscaled(Dock.MaxRestoreImage, imgArea);
		}

		/// <summary>
		/// Draws a single active-color line along the tab strip's inner edge, the edge that faces
		/// the pane content. Bottom tabs get a line one pixel above the strip, top tabs get one on
		/// its bottom edge, left tabs on its right edge and right tabs on its left edge.
		/// </summary>
		public void DrawTabBackground(Graphics g, Pane pane, Rectangle area, TabOptions options)
		{
			switch (options.Position)
			{
				case TabPositions.Bottom:
					g.DrawLine(new Pen(m_colors.ActiveColor), area.Left, area.Top - 1, area.Right, area.Top - 1);
					break;
				case TabPositions.Top:
					g.DrawLine(new Pen(m_colors.ActiveColor), area.Left, area.Bottom, area.Right, area.Bottom);
					break;
				case TabPositions.Left:
					g.DrawLine(new Pen(m_colors.ActiveColor), area.Right, area.Top, area.Right, area.Bottom);
					break;
				case TabPositions.Right:
					g.DrawLine(new Pen(m_colors.ActiveColor), area.Left, area.Top, area.Left, area.Bottom);
					break;
			}
		}

		/// <summary>
		/// Draws an unselected tab in four steps. It picks a gradient by position, builds and
		/// paints the tab outline, lays out the optional icon, then fits the caption into what
		/// space remains and draws it.
		/// </summary>
		public void DrawTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options)
		{
			Rectangle imageArea = area;
			Rectangle brushArea = area;
			Image image = null;

			Pen pn = new Pen(m_colors.ActiveColor);
			Brush br = null;

			TabPositions direction = options.Position;
			switch (direction)
			{
				case TabPositions.Top:
					br = new LinearGradientBrush(brushArea, m_colors.TitleHighlightEdge, m_colors.TitleHighlightColor,
						LinearGradientMode.Vertical);
					break;
				// The brush rectangle is grown by one pixel because the bottom-tab outline reaches
				// up to area.Top - 1. After the brush is built it is shrunk back, so brushArea
				// again equals area when it is used for centering later.
				case TabPositions.Bottom:
					brushArea.Inflate(1, 1);
					br = new LinearGradientBrush(brushArea, m_colors.TitleHighlightColor, m_colors.TitleHighlightEdge,
						LinearGradientMode.Vertical);
					brushArea.Inflate(-1, -1);
					break;
				case TabPositions.Left:
					br = new LinearGradientBrush(brushArea, m_colors.TitleHighlightEdge, m_colors.TitleHighlightColor,
						LinearGradientMode.Horizontal);
					break;
				case TabPositions.Right:
					br = new LinearGradientBrush(brushArea, m_colors.TitleHighlightColor, m_colors.TitleHighlightEdge,
						LinearGradientMode.Horizontal);
					break;
			}

			// An angled tab slants over a run equal to its thickness. Tabs of length 25 pixels or
			// less are drawn square instead, so the slant never takes up the whole tab.
			bool angled = options.IsTabAngled;
			bool vert = direction == TabPositions.Left || direction == TabPositions.Right;
			if (vert)
			{
				if (angled && area.Height <= 25)
					angled = false;
			}
			else
			{
				if (angled && area.Width <= 25)
					angled = false;
			}

			// Each angled shape is built twice. The first path is filled, then it is reset and
			// rebuilt as the outline. The two differ only at the edge that meets the content.
			GraphicsPath pt = new GraphicsPath();
			switch (direction)
			{
				case TabPositions.Bottom:
					if (!angled)
					{
						pt.AddLine(area.Left, area.Top - 1, area.Left, area.Bottom - 2);
						pt.AddLine(area.Left + 2, area.Bottom, area.Right - 2, area.Bottom);
						pt.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top - 1);
						pt.AddLine(area.Right, area.Top - 1, area.Left, area.Top - 1);

						g.FillPath(br, pt);
						g.DrawPath(pn, pt);
					}
					else
					{
						// Bottom angled fill: a slant from the top-left corner down and right
						// across area.Height pixels, a two-step rounding, the flat bottom, then
						// the right side. The bottom run ends at the tool window's TabArea bottom,
						// and FillPath closes the figure back along the top.
						pt.AddLine(area.Left, area.Top,
							area.Left + area.Height - 3, area.Bottom - 3);
						pt.AddLine(area.Left + area.Height - 2, area.Bottom - 2,
							area.Left + area.Height + 1, area.Bottom - 1);
						pt.AddLine(area.Left + area.Height + 2, area.Bottom,
							area.Right - 2, toolWindow.TabArea.Bottom);
						pt.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top);

						g.FillPath(br, pt);

						// The bottom angled outline ends at area.Bottom and adds no top edge.
						// DrawPath leaves the figure open, so the side touching the content gets
						// no border.
						pt.Reset();
						pt.AddLine(area.Left, area.Top,
							area.Left + area.Height - 3, area.Bottom - 3);
						pt.AddLine(area.Left + area.Height - 2, area.Bottom - 2,
							area.Left + area.Height + 1, area.Bottom - 1);
						pt.AddLine(area.Left + area.Height + 2, area.Bottom,
							area.Right - 2, area.Bottom);
						pt.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top);

						g.DrawPath(pn, pt);
					}
					break;
				case TabPositions.Top:
					if (!angled)
					{
						pt.AddLine(area.Left, area.Bottom, area.Left, area.Top + 2);
						pt.AddLine(area.Left + 2, area.Top, area.Right - 2, area.Top);
						pt.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom);
						pt.AddLine(area.Right, area.Bottom, area.Left, area.Bottom);

						g.FillPath(br, pt);
						g.DrawPath(pn, pt);
					}
					else
					{
						// Top angled fill mirrors the bottom case vertically. The slant rises from
						// the bottom-left corner across area.Height pixels, and the top run ends
						// at the tool window's TabArea top.
						pt.AddLine(area.Left, area.Bottom,
							area.Left + area.Height - 4, area.Top + 3);
						pt.AddLine(area.Left + area.Height - 3, area.Top + 2,
							area.Left + area.Height, area.Top + 1);
						pt.AddLine(area.Left + area.Height + 1, area.Top,
							area.Right - 2, toolWindow.TabArea.Top);
						pt.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom);

						g.FillPath(br, pt);

						pt.Reset();
						// The top angled outline starts and ends one pixel above area.Bottom and
						// leaves the bottom edge open.
						pt.AddLine(area.Left, area.Bottom - 1,
							area.Left + area.Height - 4, area.Top + 3);
						pt.AddLine(area.Left + area.Height - 3, area.Top + 2,
							area.Left + area.Height, area.Top + 1);
						pt.AddLine(area.Left + area.Height + 1, area.Top,
							area.Right - 2, area.Top);
						pt.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom - 1);

						g.DrawPath(pn, pt);
					}
					break;
				case TabPositions.Left:
					if (!angled)
					{
						pt.AddLine(area.Right, area.Top, area.Left + 2, area.Top);
						pt.AddLine(area.Left, area.Top + 2, area.Left, area.Bottom - 2);
						pt.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
						pt.AddLine(area.Right, area.Bottom, area.Right, area.Top);

						g.FillPath(br, pt);
						g.DrawPath(pn, pt);
					}
					else
					{
						// Left angled tabs slant over area.Width pixels down the top of the tab,
						// and the long edge runs to the tool window's TabArea left.
						pt.AddLine(area.Right, area.Top,
							area.Left + 3, area.Top + area.Width - 3);
						pt.AddLine(area.Left + 2, area.Top + area.Width - 2,
							area.Left + 1, area.Top + area.Width + 1);
						pt.AddLine(area.Left, area.Top + area.Width + 2,
							toolWindow.TabArea.Left, area.Bottom - 2);
						pt.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);

						g.FillPath(br, pt);

						pt.Reset();
						pt.AddLine(area.Right, area.Top,
							area.Left + 3, area.Top + area.Width - 3);
						pt.AddLine(area.Left + 2, area.Top + area.Width - 2,
							area.Left + 1, area.Top + area.Width + 1);
						pt.AddLine(area.Left, area.Top + area.Width + 2,
							toolWindow.TabArea.Left, area.Bottom - 2);
						pt.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
						// Unlike the top and bottom outlines, the left and right angled outlines
						// add the inner edge as well, so the border is drawn on all sides.
						pt.AddLine(area.Right, area.Bottom, area.Right, area.Top);

						g.DrawPath(pn, pt);
					}
					break;
				case TabPositions.Right:
					if (!angled)
					{
						pt.AddLine(area.Left, area.Top, area.Right - 2, area.Top);
						pt.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom - 2);
						pt.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
						pt.AddLine(area.Left, area.Bottom, area.Left, area.Top);

						g.FillPath(br, pt);
						g.DrawPath(pn, pt);
					}
					else
					{
						pt.AddLine(area.Left, area.Top,
							area.Right - 3, area.Top + area.Width - 3);
						pt.AddLine(area.Right - 2, area.Top + area.Width - 2,
							area.Right - 1, area.Top + area.Width + 1);
						pt.AddLine(area.Right, area.Top + area.Width + 2,
							toolWindow.TabArea.Right, area.Bottom - 2);
						pt.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);

						g.FillPath(br, pt);

						pt.Reset();
						pt.AddLine(area.Left, area.Top,
							area.Right - 3, area.Top + area.Width - 3);
						pt.AddLine(area.Right - 2, area.Top + area.Width - 2,
							area.Right - 1, area.Top + area.Width + 1);
						pt.AddLine(area.Right, area.Top + area.Width + 2,
							toolWindow.TabArea.Right, area.Bottom - 2);
						pt.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
						pt.AddLine(area.Left, area.Bottom, area.Left, area.Top);

						g.DrawPath(pn, pt);
					}
					break;
			}

			// From here on, imageArea is changed step by step until it holds the band where the
			// caption will be drawn.
			bool bShowIcons = options.ShowIcons;

			// Horizontal right-to-left tabs put the icon at the right end and the text before it.
			// Vertical tabs ignore right-to-left.
			if (!vert && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				if (angled)
				{
					// Angled tabs skip 17 pixels for the slanted end.
					imageArea.X += 17;
					imageArea.Width -= 17;
				}

				image = toolWindow.Image;
				if (image != null && bShowIcons)
				{
					imageArea.Y += (brushArea.Height - image.Height) / 2;
					// The icon goes 4 pixels in from the right edge. X is then reset to the tab's
					// left edge, and the width is reduced by the icon width, so the text fills the
					// space left of it.
					imageArea.X += brushArea.Width - image.Width - 4;
					g.DrawImageUnscaled(image, imageArea);
					imageArea.X = brushArea.X;
					imageArea.Width -= image.Width;
				}
				else if (!angled)
				{
					imageArea.X += 6;
				}

				if (!angled)
					imageArea.Width -= 6;
			}
			else
			{
				// Left-to-right layout. Vertical tabs stack the icon above the text, and
				// horizontal tabs place it to the left.
				image = toolWindow.Image;
				if (vert)
				{
					if (angled)
					{
						imageArea.Y += 17;
						imageArea.Height -= 17;
					}
					// The vertical icon is centered across the tab and 4 pixels down. The text
					// starts 2 pixels below the icon.
					if (image != null && bShowIcons)
					{
						imageArea.X += (brushArea.Width - image.Width) / 2;
						imageArea.Y += 4;
						g.DrawImageUnscaled(image, imageArea);
						imageArea.Y += 2;
						imageArea.Y += image.Height;
						imageArea.Height -= image.Height;
					}
					else if (!angled)
					{
						imageArea.Y += 6;
					}
					if (!angled)
						imageArea.Height -= 6;
				}
				else
				{
					if (angled)
					{
						imageArea.X += 17;
						imageArea.Width -= 17;
					}
					// Worked example for an unangled top tab with X = 100, Width = 80 and a
					// 16-pixel icon. The icon is drawn at X = 104, the text starts at 122, and the
					// width becomes 80 - 16 - 6 = 58, so the text ends at 180, the tab's right
					// edge.
					if (image != null && bShowIcons)
					{
						imageArea.Y += (brushArea.Height - image.Height) / 2;
						imageArea.X += 4;
						g.DrawImageUnscaled(image, imageArea);
						imageArea.X += 2;
						imageArea.X += image.Width;
						imageArea.Width -= image.Width;
					}
					else if (!angled)
					{
						imageArea.X += 6;
					}
					if (!angled)
						imageArea.Width -= 6;
				}
			}

			// "Iy" has both a tall capital and a descender, so its measured height serves as a
			// line height. The text band is given that thickness and centered across the tab.
			int textHeight = (int)g.MeasureString("Iy", pane.PaneManager.ToolbarManager.Font).Height;
			if (vert)
			{
				imageArea.Width = textHeight;
				imageArea.X = brushArea.X + (brushArea.Width - textHeight) / 2;
			}
			else
			{
				imageArea.Height = textHeight;
				imageArea.Y = brushArea.Y + (brushArea.Height - textHeight) / 2;
			}

			StringFormat stringF = new StringFormat();
			string text;
			// The caption is trimmed to the band's length. Vertical tabs use the band height as
			// that length, horizontal tabs use its width.
			if (!vert && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				stringF.Alignment = StringAlignment.Far;
				text = Pane.TrimTextToWidth(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, imageArea.Width, g);
			}
			else if (vert)
				text = Pane.ShortenPath(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, imageArea.Height, g);
			else
				text = Pane.ShortenPath(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, imageArea.Width, g);


			switch (direction)
			{
				case TabPositions.Top:
				case TabPositions.Bottom:
					g.DrawString(text, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), imageArea, stringF);
					break;
				// Left tabs turn the text 270 degrees so it reads upward. The translation is
				// applied before the rotation, so the text origin comes out at the bottom of the
				// band. For example, with Top = 40 and Height = 60 the text starts at (Left, 100).
				case TabPositions.Left:
					if (angled && bShowIcons)
					{
						// The angled-with-icons case shifts the origin back by 17 pixels and
						// forward by 10, to allow for the reserved slant area.
						g.RotateTransform(270.0F);
						g.TranslateTransform(-(imageArea.Height - 17), 0);
						g.DrawString(text, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), -(imageArea.Top + 10), imageArea.Left, stringF);
						g.ResetTransform();
					}
					else
					{
						g.RotateTransform(270.0F);
						g.TranslateTransform(-imageArea.Height, 0);
						g.DrawString(text, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), -imageArea.Top, imageArea.Left, stringF);
						g.ResetTransform();
					}
					break;
				case TabPositions.Right:
					// Right tabs turn the text 90 degrees so it reads downward. The translation
					// puts the origin at the band's right edge, Left + Width, level with its top.
					g.RotateTransform(90.0F);
					g.TranslateTransform(0, -imageArea.Width);
					g.DrawString(text, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), imageArea.Top, -imageArea.Left, stringF);
					// ResetTransform sets the Graphics back to identity rather than restoring any
					// transform the caller had. Later drawing on g is therefore not rotated.
					g.ResetTransform();
					break;
			}
		}

		/// <summary>
		/// Same layout as DrawTab, with two differences. The gradient runs between the hover and
		/// selected fill colors, and tabbed panes draw the caption in bold.
		/// </summary>
		public void DrawSelectedTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options)
		{
			Rectangle imageArea = area;
			Rectangle brushArea = area;

			Brush br = null;
			Pen pn = new Pen(m_colors.ActiveColor);
			bool angled = options.IsTabAngled;

			TabPositions direction = options.Position;

			switch (direction)
			{
				case TabPositions.Top:
					br = new LinearGradientBrush(brushArea, m_colors.HoverFillColor, m_colors.SelectedFillColor, LinearGradientMode.Vertical);
					break;
				case TabPositions.Bottom:
					// The one-pixel grow and shrink has the same reason as in DrawTab: the bottom
					// outline reaches up to area.Top - 1.
					brushArea.Inflate(1, 1);
					br = new LinearGradientBrush(brushArea, m_colors.SelectedFillColor, m_colors.HoverFillColor, LinearGradientMode.Vertical);
					brushArea.Inflate(-1, -1);
					break;
				case TabPositions.Left:
					br = new LinearGradientBrush(brushArea, m_colors.HoverFillColor, m_colors.SelectedFillColor, LinearGradientMode.Horizontal);
					break;
				case TabPositions.Right:
					br = new LinearGradientBrush(brushArea, m_colors.SelectedFillColor, m_colors.HoverFillColor, LinearGradientMode.Horizontal);
					break;
			}

			// Angled tabs of length 25 pixels or less are drawn square here as well.
			bool vert = direction == TabPositions.Left || direction == TabPositions.Right;
			if (vert)
			{
				if (angled && area.Height <= 25)
					angled = false;
			}
			else
			{
				if (angled && area.Width <= 25)
					angled = false;
			}

			GraphicsPath pt = new GraphicsPath();
			switch (direction)
			{
				case TabPositions.Bottom:
					if (!angled)
					{
						pt.AddLine(area.Left, area.Top - 1, area.Left, area.Bottom - 2);
						pt.AddLine(area.Left + 2, area.Bottom, area.Right - 2, area.Bottom);
						pt.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top - 1);
						pt.AddLine(area.Right, area.Top - 1, area.Left, area.Top - 1);

						g.FillPath(br, pt);
						g.DrawPath(pn, pt);
					}
					else
					{
						pt.AddLine(area.Left, area.Top,
							area.Left + area.Height - 3, area.Bottom - 3);
						pt.AddLine(area.Left + area.Height - 2, area.Bottom - 2,
							area.Left + area.Height + 1, area.Bottom - 1);
						pt.AddLine(area.Left + area.Height + 2, area.Bottom,
							area.Right - 2, toolWindow.TabArea.Bottom);
						pt.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top);

						g.FillPath(br, pt);

						pt.Reset();
						pt.AddLine(area.Left, area.Top,
							area.Left + area.Height - 3, area.Bottom - 3);
						pt.AddLine(area.Left + area.Height - 2, area.Bottom - 2,
							area.Left + area.Height + 1, area.Bottom - 1);
						pt.AddLine(area.Left + area.Height + 2, area.Bottom,
							area.Right - 2, area.Bottom);
						pt.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top);

						g.DrawPath(pn, pt);
					}
					break;
				case TabPositions.Top:
					if (!angled)
					{
						pt.AddLine(area.Left, area.Bottom, area.Left, area.Top + 2);
						pt.AddLine(area.Left + 2, area.Top, area.Right - 2, area.Top);
						pt.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom);
						pt.AddLine(area.Right, area.Bottom, area.Left, area.Bottom);

						g.FillPath(br, pt);
						g.DrawPath(pn, pt);
					}
					else
					{
						pt.AddLine(area.Left, area.Bottom,
							area.Left + area.Height - 4, area.Top + 3);
						pt.AddLine(area.Left + area.Height - 3, area.Top + 2,
							area.Left + area.Height, area.Top + 1);
						pt.AddLine(area.Left + area.Height + 1, area.Top,
							area.Right - 2, toolWindow.TabArea.Top);
						pt.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom);

						g.FillPath(br, pt);

						pt.Reset();
						pt.AddLine(area.Left, area.Bottom - 1,
							area.Left + area.Height - 4, area.Top + 3);
						pt.AddLine(area.Left + area.Height - 3, area.Top + 2,
							area.Left + area.Height, area.Top + 1);
						pt.AddLine(area.Left + area.Height + 1, area.Top,
							area.Right - 2, area.Top);
						pt.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom - 1);

						g.DrawPath(pn, pt);
					}
					break;
				case TabPositions.Left:
					if (!angled)
					{
						pt.AddLine(area.Right, area.Top, area.Left + 2, area.Top);
						pt.AddLine(area.Left, area.Top + 2, area.Left, area.Bottom - 2);
						pt.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
						pt.AddLine(area.Right, area.Bottom, area.Right, area.Top);

						g.FillPath(br, pt);
						g.DrawPath(pn, pt);
					}
					else
					{
						pt.AddLine(area.Right, area.Top,
							area.Left + 3, area.Top + area.Width - 3);
						pt.AddLine(area.Left + 2, area.Top + area.Width - 2,
							area.Left + 1, area.Top + area.Width + 1);
						pt.AddLine(area.Left, area.Top + area.Width + 2,
							toolWindow.TabArea.Left, area.Bottom - 2);
						pt.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);

						g.FillPath(br, pt);

						pt.Reset();
						pt.AddLine(area.Right, area.Top,
							area.Left + 3, area.Top + area.Width - 3);
						pt.AddLine(area.Left + 2, area.Top + area.Width - 2,
							area.Left + 1, area.Top + area.Width + 1);
						pt.AddLine(area.Left, area.Top + area.Width + 2,
							toolWindow.TabArea.Left, area.Bottom - 2);
						pt.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
						pt.AddLine(area.Right, area.Bottom, area.Right, area.Top);

						g.DrawPath(pn, pt);
					}
					break;
				case TabPositions.Right:
					if (!angled)
					{
						pt.AddLine(area.Left, area.Top, area.Right - 2, area.Top);
						pt.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom - 2);
						pt.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
						pt.AddLine(area.Left, area.Bottom, area.Left, area.Top);

						g.FillPath(br, pt);
						g.DrawPath(pn, pt);
					}
					else
					{
						pt.AddLine(area.Left, area.Top,
							area.Right - 3, area.Top + area.Width - 3);
						pt.AddLine(area.Right - 2, area.Top + area.Width - 2,
							area.Right - 1, area.Top + area.Width + 1);
						pt.AddLine(area.Right, area.Top + area.Width + 2,
							toolWindow.TabArea.Right, area.Bottom - 2);
						pt.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);

						g.FillPath(br, pt);

						pt.Reset();
						pt.AddLine(area.Left, area.Top,
							area.Right - 3, area.Top + area.Width - 3);
						pt.AddLine(area.Right - 2, area.Top + area.Width - 2,
							area.Right - 1, area.Top + area.Width + 1);
						pt.AddLine(area.Right, area.Top + area.Width + 2,
							toolWindow.TabArea.Right, area.Bottom - 2);
						pt.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
						pt.AddLine(area.Left, area.Bottom, area.Left, area.Top);

						g.DrawPath(pn, pt);
					}
					break;
			}

			// The icon and text layout below works exactly as in DrawTab.
			bool bShowIcons = options.ShowIcons;
			Image image = null;
			if (!vert && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				if (angled)
				{
					imageArea.X += 17;
					imageArea.Width -= 17;
				}

				image = toolWindow.Image;
				if (image != null && bShowIcons)
				{
					imageArea.Y += (brushArea.Height - image.Height) / 2;
					imageArea.X += brushArea.Width - image.Width - 4;
					g.DrawImageUnscaled(image, imageArea);
					imageArea.X = brushArea.X;
					imageArea.Width -= image.Width;
				}
				else if (!angled)
				{
					imageArea.X += 6;
				}

				if (!angled)
					imageArea.Width -= 6;
			}
			else
			{
				image = toolWindow.Image;
				if (vert)
				{
					if (angled)
					{
						imageArea.Y += 17;
						imageArea.Height -= 17;
					}
					if (image != null && bShowIcons)
					{
						imageArea.X += (brushArea.Width - image.Width) / 2;
						imageArea.Y += 4;
						g.DrawImageUnscaled(image, imageArea);
						imageArea.Y += 2;
						imageArea.Y += image.Height;
						imageArea.Height -= image.Height;
					}
					else if (!angled)
					{
						imageArea.Y += 6;
					}
					if (!angled)
						imageArea.Height -= 6;
				}
				else
				{
					if (angled)
					{
						imageArea.X += 17;
						imageArea.Width -= 17;
					}
					if (image != null && bShowIcons)
					{
						imageArea.Y += (brushArea.Height - image.Height) / 2;
						imageArea.X += 4;
						g.DrawImageUnscaled(image, imageArea);
						imageArea.X += 2;
						imageArea.X += image.Width;
						imageArea.Width -= image.Width;
					}
					else if (!angled)
					{
						imageArea.X += 6;
					}
					if (!angled)
						imageArea.Width -= 6;
				}
			}

			// The text band is centered across the tab using a one-line height, as in DrawTab.
			int textHeight = (int)g.MeasureString("Iy", pane.PaneManager.ToolbarManager.Font).Height;
			if (vert)
			{
				imageArea.Width = textHeight;
				imageArea.X = brushArea.X + (brushArea.Width - textHeight) / 2;
			}
			else
			{
				imageArea.Height = textHeight;
				imageArea.Y = brushArea.Y + (brushArea.Height - textHeight) / 2;
			}

			StringFormat stringF = new StringFormat();
			Font tabFont;

			// Only a TabbedPane gets a bold font derived from the manager's font. Other panes use
			// the manager's font as is, so the selected tab's text measures differently only in
			// tabbed panes.
			if (pane is TabbedPane)
				tabFont = new Font(pane.PaneManager.ToolbarManager.Font, FontStyle.Bold);
			else
				tabFont = pane.PaneManager.ToolbarManager.Font;
			string text;
			if (!vert && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				stringF.Alignment = StringAlignment.Far;
				text = Pane.TrimTextToWidth(toolWindow.Text, tabFont, imageArea.Width, g);
			}
			else if (vert)
				text = Pane.ShortenPath(toolWindow.Text, tabFont, imageArea.Height, g);
			else
				text = Pane.ShortenPath(toolWindow.Text, tabFont, imageArea.Width, g);

			switch (direction)
			{
				case TabPositions.Top:
				case TabPositions.Bottom:
					g.DrawString(text, tabFont, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), imageArea, stringF);
					break;
				case TabPositions.Left:
					if (angled && bShowIcons)
					{
						g.RotateTransform(270.0F);
						g.TranslateTransform(-(imageArea.Height - 17), 0);
						g.DrawString(text, tabFont, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), -(imageArea.Top + 10), imageArea.Left, stringF);
						g.ResetTransform();
					}
					else
					{
						g.RotateTransform(270.0F);
						g.TranslateTransform(-imageArea.Height, 0); 
						g.DrawString(text, tabFont, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), -imageArea.Top, imageArea.Left, stringF);
						g.ResetTransform();
					}
					break;
				case TabPositions.Right:
					g.RotateTransform(90.0F);
					g.TranslateTransform(0, -imageArea.Width);
					g.DrawString(text, tabFont, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), imageArea.Top, -imageArea.Left, stringF);
					g.ResetTransform();
					break;
			}
		}

		/// <summary>
		/// Fills the EzMdi button area with the same host-wide horizontal gradient as pane
		/// backgrounds, so it lines up with the panes next to it.
		/// </summary>
		public void DrawEzMdiButtonArea(Graphics g, Pane pane, Rectangle area)
		{
			LinearGradientBrush outerBrush = new LinearGradientBrush(pane.PaneManager.HostControl.ClientRectangle, m_colors.TitleEdgeColor, m_colors.HoverBackColor, LinearGradientMode.Horizontal);
			// When EzMdi tabs are on the right, the fill starts 2 pixels further right and is 2
			// pixels narrower.
			if (pane.PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position == TabPositions.Right)
			{
				area.X += 2;
				area.Width -= 2;
			}
			g.FillRectangle(outerBrush, area);
		}

		/// <summary>
		/// Fills a channel's background with a gradient spanning the manager's parent client area.
		/// The right channel gets the same nearly flat 0.95 blend as right-pinned panes.
		/// </summary>
		public void DrawChannelBack(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager)
		{
			LinearGradientBrush backBrush = new LinearGradientBrush(toolbarManager.Parent.ClientRectangle, m_colors.TitleEdgeColor, m_colors.HoverBackColor, LinearGradientMode.Horizontal);
			// The channel's side is read from its name prefix, so a name that starts with the
			// right-channel name gets the right-side blend.
			if (channel.Name.StartsWith(Channel.RightChannelName))
			{
				Blend backBlend = new Blend(2);
				backBlend.Factors = new float[2] { 0.95f, 1.0f };
				backBlend.Positions = new float[2] { 0.0f, 1.0f };
				backBrush.Blend = backBlend;
			}
			g.FillRectangle(backBrush, area);
		}

		/// <summary>
		/// Fills and outlines a path the caller has already built for a channel tab. Only the
		/// gradient orientation is chosen here.
		/// </summary>
		public void DrawChannel(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager, GraphicsPath path)
		{
			Brush br;
			// Left and right channels get a horizontal gradient. Bottom channels and any unmatched
			// name get a vertical one, so a top or unnamed channel falls into the last branch.
			if (channel.Name.StartsWith(Channel.BottomChannelName))
				br = new LinearGradientBrush(area, m_colors.TitleHighlightEdge, m_colors.TitleHighlightColor,
					LinearGradientMode.Vertical);
			
			else if (channel.Name.StartsWith(Channel.LeftChannelName))
				br = new LinearGradientBrush(area, m_colors.TitleHighlightEdge, m_colors.TitleHighlightColor,
					LinearGradientMode.Horizontal);
			else if (channel.Name.StartsWith(Channel.RightChannelName))
				br = new LinearGradientBrush(area, m_colors.TitleHighlightEdge, m_colors.TitleHighlightColor,
					LinearGradientMode.Horizontal);
			else
				br = new LinearGradientBrush(area, m_colors.TitleHighlightEdge, m_colors.TitleHighlightColor,
					LinearGradientMode.Vertical);
			// The outline is drawn after the fill so the active-color border sits on top of the
			// gradient.
			Pen pn = new Pen(m_colors.ActiveColor);

			g.FillPath(br, path);
			g.DrawPath(pn, path);
		}
		#endregion
	}

}
