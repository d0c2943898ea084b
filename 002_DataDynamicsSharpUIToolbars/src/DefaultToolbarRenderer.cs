/*
 * Paints the docking panes, title bars, caption buttons, tabs and channel strips with GDI+
 * gradients and paths. Apart from system colors and the white fill of the selected tab, every
 * color comes from one color table that the constructor builds from the toolbar manager and the
 * tab style. Each Draw method works only on the Graphics, rectangle and objects it is given, and
 * the color table is the only thing kept between calls, so which drawing covers which depends on
 * the order the caller uses. Tab drawing runs in three stages: an outline path chosen by tab
 * position, then an optional icon that narrows the text bounds, then a trimmed caption centered
 * across the tab, with the Graphics rotated for left and right strips.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Implements IPaneRenderer. Its only state is the color table, so one instance can paint any
	/// number of panes, tabs and channels.
	/// </summary>
	internal class DefaultToolbarRenderer
		: IPaneRenderer
	{
		/// <summary>
		/// Set once in the constructor and read by every Draw method that is not using system
		/// colors or white.
		/// </summary>
		private ToolbarColorTable colors;
		/// <summary>
		/// The tab style from options is applied after the table has been created from the manager,
		/// so options must be non-null here because its Style is read.
		/// </summary>
		public DefaultToolbarRenderer(UiToolbarManager toolbarManager, TabOptions options)
		{
			colors = new ToolbarColorTable(toolbarManager);
			colors.ApplyTabStyle(toolbarManager, options.Style);
		}
		/// <summary>
		/// The gradient is laid out over the host control's whole client rectangle, not the pane's,
		/// while only the pane's client rectangle is filled. Neighbouring panes therefore show
		/// slices of one continuous gradient instead of each repeating the full sweep.
		/// </summary>
		public void DrawBackground(Graphics g, Pane pane)
		{
			// A pane with an empty client size has nothing to paint.
			if(pane.ClientSize.IsEmpty)
				return;
			// LinearGradientBrush throws on a rectangle with zero width or height, so a collapsed
			// host control is skipped before the brush is built.
			if(pane.PaneManager.HostControl.ClientSize.Width == 0 || pane.PaneManager.HostControl.ClientSize.Height == 0)
				return;

			LinearGradientBrush brush = new LinearGradientBrush(pane.PaneManager.HostControl.ClientRectangle, colors.TitleEdgeColor, colors.HoverBackColor, LinearGradientMode.Horizontal);
			// For panes pinned to the right, the blend puts 95% of HoverBackColor at the left edge
			// and 100% at the right. This gives an almost flat fill in the end color instead of
			// the full sweep from TitleEdgeColor.
			if(pane.PinArea == PinAreaTypes.Right)
			{
				Blend blend = new Blend(2);
				blend.Factors = new float[] {0.95f, 1f};
				blend.Positions= new float[] { 0f, 1f};
				brush.Blend = blend;
			}
			g.FillRectangle(brush, pane.ClientRectangle);
		}
		/// <summary>
		/// Fills the title strip with a horizontal gradient. When focused, it runs from the active
		/// caption system color into the accent color; otherwise it runs from the inactive border
		/// color into the light separator color. The caption text and the buttons are painted over
		/// this fill by the methods below.
		/// </summary>
		public void DrawTitlebar(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			Brush bb;
			if(focused)
			{
				bb = new LinearGradientBrush(area, SystemColors.ActiveCaption, colors.AccentColor, LinearGradientMode.Horizontal);
				g.FillRectangle(bb, area);
			}
			else
			{
				Brush cc = new LinearGradientBrush(area, SystemColors.InactiveBorder, colors.SeparatorLightColor, LinearGradientMode.Horizontal);
				g.FillRectangle(cc, area);
			}
		}
		/// <summary>
		/// Draws the caption of the pane's selected tool window, trimmed to the area width. Focused
		/// title bars use white text against the focused gradient; others use the manager's text
		/// color.
		/// </summary>
		public void DrawTitlebarText(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			Color color = pane.PaneManager.ToolbarManager.TextColor;
			if(focused)
				color = Color.White;

			// With no selected tool window the string stays empty, so DrawString runs but nothing
			// shows.
			string s = "";
			StringFormat ss = new StringFormat();
			if(pane.SelectedToolWindow != null)
			{
				// In right-to-left mode the text is aligned far and trimmed with the right-to-left
				// helper, so the kept part of the caption sits against the right edge.
				if(pane.PaneManager.ToolbarManager.RightToLeftInternal)
				{
					ss.Alignment = StringAlignment.Far;
					s = Pane.TrimTextRightToLeft(pane.SelectedToolWindow.Text, pane.PaneManager.ToolbarManager.Font, area.Width, g);
				}
				else
				{
					s = Pane.TrimText(pane.SelectedToolWindow.Text, pane.PaneManager.ToolbarManager.Font, area.Width, g);
				}
			}
			// The area is the layout rectangle. For left-to-right text the StringFormat keeps its
			// default near alignment, so the caption starts at the area's top-left.
			g.DrawString(s, pane.PaneManager.ToolbarManager.Font, new SolidBrush(color), area, ss);
		}
		/// <summary>
		/// DrawClose, DrawPin, DrawCollapse and DrawExpand share one pattern. The area moves up one
		/// pixel. A pressed state gets the checked fill and a hot state the selected fill, each
		/// outlined in the highlight color. Any other state leaves the title bar showing, and the
		/// glyph is then drawn on top.
		/// </summary>
		public void DrawClose(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			// ToolState and the message kinds are compared as ints, so a state matches only when
			// both enums give it the same number.
			if((int) pane.ToolState == (int) ToolbarMessageKind.ClosePressed)
			{
				SolidBrush bbb = new SolidBrush(colors.CheckedFillColor);
				g.FillRectangle(bbb, area);
				g.DrawRectangle(new Pen(SystemColors.Highlight), area);
			}
			else if((int) pane.ToolState == (int) ToolbarMessageKind.CloseHot)
			{
				SolidBrush ccc = new SolidBrush(colors.SelectedFillColor);
				g.FillRectangle(ccc, area);
				g.DrawRectangle(new Pen(SystemColors.Highlight), area);
			}

			// The glyph is offset 5 right and 4 down from the shifted area. For example, an area
			// at (100, 3) becomes (100, 2), and the image's top-left lands at (105, 6).
			// DrawImageUnscaled draws at the image's own size, so only the location of r matters.
			Rectangle r = area;
			r.X += 5;
			r.Y += 4;
			g.DrawImageUnscaled(Pane.CloseImage, r);
		}
		/// <summary>
		/// Same pressed and hot handling as DrawClose. The glyph shows whether the pane is
		/// auto-hidden or docked.
		/// </summary>
		public void DrawPin(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			if((int) pane.ToolState == (int) ToolbarMessageKind.PinPressed)
			{
				SolidBrush bbb = new SolidBrush(colors.CheckedFillColor);
				g.FillRectangle(bbb, area);
				g.DrawRectangle(new Pen(SystemColors.Highlight), area);
			}
			else if((int) pane.ToolState == (int) ToolbarMessageKind.PinHot)
			{
				SolidBrush ccc = new SolidBrush(colors.SelectedFillColor);
				g.FillRectangle(ccc, area);
				g.DrawRectangle(new Pen(SystemColors.Highlight), area);
			}

			Rectangle r = area;
			r.X += 5;
			r.Y += 3;
			// The auto-hide pin is drawn one pixel lower than the docked pin: 4 below the shifted
			// area instead of 3.
			if((int)pane.PaneState == (int) PaneStates.AutoHidden)
			{
				r.Y += 1;
				g.DrawImageUnscaled(Pane.AutoHidePinImage, r);
			}
			else
			{
				g.DrawImageUnscaled(Pane.DockedPinImage, r);
			}
		}
		/// <summary>
		/// Same pressed and hot handling as DrawClose, using the minimize glyph from Dock.
		/// </summary>
		public void DrawCollapse(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			if((int) pane.ToolState == (int) ToolbarMessageKind.CollapsePressed)
			{
				SolidBrush bbb = new SolidBrush(colors.CheckedFillColor);
				g.FillRectangle(bbb, area);
				g.DrawRectangle(new Pen(SystemColors.Highlight), area);
			}
			else if((int) pane.ToolState == (int) ToolbarMessageKind.CollapseHot)
			{
				SolidBrush ccc = new SolidBrush(colors.SelectedFillColor);
				g.FillRectangle(ccc, area);
				g.DrawRectangle(new Pen(SystemColors.Highlight), area);
			}

			Rectangle r = area;
			// Unlike the other buttons, Y is set to the absolute value 3 instead of an offset from
			// the area, and X is the area's X unchanged.
			r.Y = 3;

			g.DrawImageUnscaled(Dock.MinimizeImage, r);
		}
		/// <summary>
		/// Same pressed and hot handling as DrawClose. The max/restore glyph is drawn at the
		/// shifted area's top-left with no extra offset.
		/// </summary>
		public void DrawExpand(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			if((int) pane.ToolState == (int) ToolbarMessageKind.ExpandPressed)
			{
				SolidBrush bbb = new SolidBrush(colors.CheckedFillColor);
				g.FillRectangle(bbb, area);
				g.DrawRectangle(new Pen(SystemColors.Highlight), area);
			}
			else if((int) pane.ToolState == (int) ToolbarMessageKind.ExpandHot)
			{
				SolidBrush ccc = new SolidBrush(colors.SelectedFillColor);
				g.FillRectangle(ccc, area);
				g.DrawRectangle(new Pen(SystemColors.Highlight), area);
			}

			Rectangle r = area;

			g.DrawImageUnscaled(Dock.MaxRestoreImage, r);
		}
		/// <summary>
		/// Draws one dark line on the edge of the tab strip that faces the pane content. For bottom
		/// tabs the line is one pixel above the strip, for top tabs on its bottom row, for left
		/// tabs on its right edge, and for right tabs on its left edge.
		/// </summary>
		public void DrawTabBackground(Graphics g, Pane pane, Rectangle area, TabOptions options)
		{
			switch (options.Position)
			{
				case TabPositions.Bottom:
					g.DrawLine(new Pen(colors.ControlDarkColor), area.Left, area.Top - 1, area.Right, area.Top - 1);
					break;
				case TabPositions.Top:
					g.DrawLine(new Pen(colors.ControlDarkColor), area.Left, area.Bottom, area.Right, area.Bottom);
					break;
				case TabPositions.Left:
					g.DrawLine(new Pen(colors.ControlDarkColor), area.Right, area.Top, area.Right, area.Bottom);
					break;
				case TabPositions.Right:
					g.DrawLine(new Pen(colors.ControlDarkColor), area.Left, area.Top, area.Left, area.Bottom);
					break;
				default:
					// Do nothing
					break;
			}
		}
		/// <summary>
		/// Paints one unselected tab. DrawSelectedTab repeats the same geometry and text layout,
		/// with a white fill and, for tabbed panes, a bold caption.
		/// </summary>
		public void DrawTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options)
		{
			// textBounds shrinks step by step as slant, icon and padding space is reserved.
			// onlyTextBounds keeps the full tab area and serves as the reference for centering.
			Rectangle textBounds = area;
			Rectangle onlyTextBounds = area;
			Image image = null;
			Brush background = null;

			bool isAngled = options.IsTabAngled;

			TabPositions position = options.Position;
			// Whatever the position, the gradient runs from LightEdgeColor at the tab's outer edge
			// to FrameColor at the edge next to the pane. For example, top tabs are light at the
			// top and bottom tabs are light at the bottom.
			switch (position)
			{
				case TabPositions.Top:
					background = new LinearGradientBrush(
						onlyTextBounds, colors.LightEdgeColor, colors.FrameColor, LinearGradientMode.Vertical);
					break;
				case TabPositions.Bottom:
					// For bottom tabs the brush rectangle grows by one pixel on every side and
					// then shrinks back, so onlyTextBounds ends unchanged. The larger gradient
					// also covers the outline row at area.Top - 1.
					onlyTextBounds.Inflate(1, 1);
					background = new LinearGradientBrush(
						onlyTextBounds, colors.FrameColor, colors.LightEdgeColor, LinearGradientMode.Vertical);
					onlyTextBounds.Inflate(-1, -1);
					break;
				case TabPositions.Left:
					background = new LinearGradientBrush(
						onlyTextBounds, colors.LightEdgeColor, colors.FrameColor, LinearGradientMode.Horizontal);
					break;
				case TabPositions.Right:
					background = new LinearGradientBrush(
						onlyTextBounds, colors.FrameColor, colors.LightEdgeColor, LinearGradientMode.Horizontal);
					break;
				// Any other position leaves background null, and the path switch below also draws
				// nothing for such positions.
				default:
					// Do nothing
					break;
			}

			bool isVertical = 
				(position == TabPositions.Left || 
				 position == TabPositions.Right);

			// A slanted tab needs room for its diagonal, so a tab 25 pixels or shorter along its
			// strip falls back to the square shape. For example, a 60-wide top tab stays angled,
			// while a 25-wide one does not.
			if(isVertical)
			{
				if(isAngled)
					if(area.Height <= 25)
						isAngled = false;
			}
			else
			{
				if(isAngled)
					if(area.Width <= 25)
						isAngled = false;
			}

			// AddLine joins each segment to the end of the previous one, so the 2-pixel gaps
			// between segment ends become chamfered corners. In angled tabs, the first diagonal
			// has a run equal to the tab's thickness (Height for horizontal strips, Width for
			// vertical ones), which gives a 45-degree slant.
			GraphicsPath path = new GraphicsPath();
			switch (position)
			{
				case TabPositions.Bottom:
					if (!isAngled)
					{
						// Square bottom tab: down the left side, along the bottom with chamfers,
						// up the right side, then back along the row one pixel above the area,
						// which closes the shape.
						path.AddLine(area.Left, area.Top - 1, area.Left, area.Bottom - 2);
						path.AddLine(area.Left + 2, area.Bottom, area.Right - 2, area.Bottom);
						path.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top - 1);
						path.AddLine(area.Right, area.Top - 1, area.Left, area.Top - 1);

						g.FillPath(background, path);
						g.DrawPath(new Pen(colors.ControlDarkColor), path);
					}
					else
					{
						// The fill path's long edge ends at the tool window's TabArea bottom,
						// while the outline rebuilt after Reset uses area.Bottom. The fill is
						// drawn first so the outline lies on top of it.
						path.AddLine(area.Left, area.Top, area.Left + area.Height - 3, area.Bottom - 3);
						path.AddLine(area.Left + area.Height - 2, area.Bottom - 2, area.Left + area.Height + 1, area.Bottom - 1);
						path.AddLine(area.Left + area.Height + 2, area.Bottom, area.Right - 2, toolWindow.TabArea.Bottom);
						path.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top);
						g.FillPath(background, path);

						// Reset clears the fill figure so the outline can be built again from
						// scratch on the same path object.
						path.Reset();
						path.AddLine(area.Left, area.Top, area.Left + area.Height - 3, area.Bottom - 3);
						path.AddLine(area.Left + area.Height - 2, area.Bottom - 2, area.Left + area.Height + 1, area.Bottom - 1);
						path.AddLine(area.Left + area.Height + 2, area.Bottom, area.Right - 2, area.Bottom);
						path.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top);
						Pen body = new Pen(colors.ControlDarkColor);
						g.DrawPath(body, path);
					}
					break;
				case TabPositions.Top:
					if (!isAngled)
					{
						path.AddLine(area.Left, area.Bottom, area.Left, area.Top + 2);
						path.AddLine(area.Left + 2, area.Top, area.Right - 2, area.Top);
						path.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom);
						path.AddLine(area.Right, area.Bottom, area.Left, area.Bottom);

						g.FillPath(background, path);
						g.DrawPath(new Pen(colors.ControlDarkColor), path);
					}
					else
					{
						// Mirror of the angled bottom tab: the slant rises from the bottom-left
						// corner to the top edge.
						path.AddLine(area.Left, area.Bottom, area.Left + area.Height - 4, area.Top + 3);
						path.AddLine(area.Left + area.Height - 3, area.Top + 2, area.Left + area.Height, area.Top + 1);
						path.AddLine(area.Left + area.Height + 1, area.Top, area.Right - 2, toolWindow.TabArea.Top);
						path.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom);
						g.FillPath(background, path);

						path.Reset();
						// The outline starts and ends one row above area.Bottom, unlike the fill.
						// This leaves the edge next to the pane without a dark line.
						path.AddLine(area.Left, area.Bottom - 1, area.Left + area.Height - 4, area.Top + 3);
						path.AddLine(area.Left + area.Height - 3, area.Top + 2, area.Left + area.Height, area.Top + 1);
						path.AddLine(area.Left + area.Height + 1, area.Top, area.Right - 2, area.Top);
						path.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom - 1);
						Pen body = new Pen(colors.ControlDarkColor);
						g.DrawPath(body, path);
					}
					break;
				case TabPositions.Left:
					if (!isAngled)
					{
						path.AddLine(area.Right, area.Top, area.Left + 2, area.Top);
						path.AddLine(area.Left, area.Top + 2, area.Left, area.Bottom - 2);
						path.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
						path.AddLine(area.Right, area.Bottom, area.Right, area.Top);

						g.FillPath(background, path);
						g.DrawPath(new Pen(colors.ControlDarkColor), path);
					}
					else
					{
						// Vertical version of the angled shape: the slant runs from the top-right
						// corner down and to the left over area.Width pixels. The outline adds a
						// closing line up the right edge that the fill path lacks.
						path.AddLine(area.Right, area.Top, area.Left + 3, area.Top + area.Width - 3);
						path.AddLine(area.Left + 2, area.Top + area.Width - 2, area.Left + 1, area.Top + area.Width + 1);
						path.AddLine(area.Left, area.Top + area.Width + 2, toolWindow.TabArea.Left, area.Bottom - 2);
						path.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
						g.FillPath(background, path);

						path.Reset();
						path.AddLine(area.Right, area.Top, area.Left + 3, area.Top + area.Width - 3);
						path.AddLine(area.Left + 2, area.Top + area.Width - 2, area.Left + 1, area.Top + area.Width + 1);
						path.AddLine(area.Left, area.Top + area.Width + 2, toolWindow.TabArea.Left, area.Bottom - 2);
						path.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
						path.AddLine(area.Right, area.Bottom, area.Right, area.Top);
						Pen body = new Pen(colors.ControlDarkColor);
						g.DrawPath(body, path);
					}
					break;
				case TabPositions.Right:
					if (!isAngled)
					{
						path.AddLine(area.Left, area.Top, area.Right - 2, area.Top);
						path.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom - 2);
						path.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
						path.AddLine(area.Left, area.Bottom, area.Left, area.Top);

						g.FillPath(background, path);
						g.DrawPath(new Pen(colors.ControlDarkColor), path);
					}
					else
					{
						// Mirror of the angled left tab for right strips: the slant runs down and
						// to the right from the top-left corner.
						path.AddLine(area.Left, area.Top, area.Right - 3, area.Top + area.Width - 3);
						path.AddLine(area.Right - 2, area.Top + area.Width - 2, area.Right - 1, area.Top + area.Width + 1);
						path.AddLine(area.Right, area.Top + area.Width + 2, toolWindow.TabArea.Right, area.Bottom - 2);
						path.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
						g.FillPath(background, path);

						path.Reset();
						path.AddLine(area.Left, area.Top, area.Right - 3, area.Top + area.Width - 3);
						path.AddLine(area.Right - 2, area.Top + area.Width - 2, area.Right - 1, area.Top + area.Width + 1);
						path.AddLine(area.Right, area.Top + area.Width + 2, toolWindow.TabArea.Right, area.Bottom - 2);
						path.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
						path.AddLine(area.Left, area.Bottom, area.Left, area.Top);
						Pen body = new Pen(colors.ControlDarkColor);
						g.DrawPath(body, path);
					}
					break;
				default:
					// Do nothing
					break;
			}
			
			bool showIcons = options.ShowIcons;
			// Right-to-left layout applies only to horizontal strips. Vertical tabs always use the
			// layout in the else branch.
			if (!isVertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				// renders with right to left layout

				if (isAngled)
				{
					// The slant is still on the left in right-to-left mode, so 17 pixels of slant
					// are reserved at the left.
					textBounds.X += 17;
					textBounds.Width -= 17;
				}

				image = toolWindow.Image;
				if (showIcons && image != null)
				{
					textBounds.Y += (onlyTextBounds.Height - image.Height) / 2;
					// The icon is placed against the right edge with a 4-pixel margin. For
					// example, in a 100-wide square tab at X = 0, a 16-wide icon is drawn at X =
					// 80.
					textBounds.X += onlyTextBounds.Width - image.Width - 4;
					g.DrawImageUnscaled(image, textBounds);

					// Text then starts back at the tab's left, and its width loses the icon. With
					// the square padding below, that example leaves 100 - 16 - 6 = 78 pixels.
					textBounds.X = onlyTextBounds.X;
					textBounds.Width -= image.Width;
				}
				else if(!isAngled)
				{
					// With no icon, a square tab gets 6 pixels of padding at the start and 6 taken
					// off the width.
					textBounds.X += 6;
				}

				if (!isAngled)
				{
					textBounds.Width -= 6;
				}
			}
			else
			{
				image = toolWindow.Image;
				// Vertical tabs lay out along Y. A 17-pixel slant is reserved at the top, the icon
				// is centered across the tab 4 pixels down, and text starts 2 pixels below the
				// icon.
				if (isVertical)
				{
					if (isAngled)
					{
						textBounds.Y += 17;
						textBounds.Height -= 17;
					}

					if (showIcons && image != null)
					{
						textBounds.X += (onlyTextBounds.Width - image.Width) / 2;
						textBounds.Y += 4;
						g.DrawImageUnscaled(image, textBounds);

						textBounds.Y += 2;
						textBounds.Y += image.Height;
						textBounds.Height -= image.Height;
					}
					else if(!isAngled)
					{
						textBounds.Y += 6;
					}

					if (!isAngled)
					{
						textBounds.Height -= 6;
					}

				}
				else
				{
					if (isAngled)
					{
						textBounds.X += 17;
						textBounds.Width -= 17;
					}

					if (showIcons && image != null)
					{
						// Centers the icon across the tab height. For example, a 22-high tab with
						// a 16-high icon places it 3 pixels down.
						textBounds.Y += (onlyTextBounds.Height - image.Height) / 2;
						textBounds.X += 4;
						g.DrawImageUnscaled(image, textBounds);

						// Text starts 2 pixels after the icon. In a 100-wide square tab at X = 0
						// with a 16-wide icon, the icon sits at 4, the text at 22, and the width
						// is 100 - 16 - 6 = 78.
						textBounds.X += 2;
						textBounds.X += image.Width;
						textBounds.Width -= image.Width;
					}
					else if(!isAngled)
					{
						textBounds.X += 6;
					}

					if (!isAngled)
					{
						textBounds.Width -= 6;
					}
				}
			}

			// The height of "Iy" covers both ascender and descender, giving the thickness of one
			// text line. The text box gets that thickness and is centered across the tab. For
			// example, in a 22-high tab a 15-pixel line starts (22 - 15) / 2 = 3 pixels down,
			// using integer division.
			int measureHeight = (int) g.MeasureString ("Iy", pane.PaneManager.ToolbarManager.Font).Height;
			if (isVertical)
			{
				textBounds.Width = measureHeight;
				textBounds.X = onlyTextBounds.X + (onlyTextBounds.Width - measureHeight) / 2;
			}
			else
			{
				textBounds.Height = measureHeight;
				textBounds.Y = onlyTextBounds.Y + (onlyTextBounds.Height - measureHeight) / 2;
			}

			StringFormat s = new StringFormat();
			string caption;
			// Vertical captions run along the tab's length once rotated, so they are trimmed to
			// textBounds.Height instead of its width.
			if (!isVertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				s.Alignment = StringAlignment.Far;
				caption = Pane.TrimTextRightToLeft(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, textBounds.Width, g);
			}
			else if(isVertical)
			{
				caption = Pane.TrimText(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, textBounds.Height, g);
			}
			else
			{
				caption = Pane.TrimText(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, textBounds.Width, g);
			}

			switch (position)
			{
				case TabPositions.Top:
				case TabPositions.Bottom:
					g.DrawString(caption, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), textBounds, s);
					break;
				case TabPositions.Left:
					// RotateTransform(270) maps a point (x, y) to (y, -x). The translate,
					// prepended by default, shifts x by -Height. Drawing at (-Top, Left) therefore
					// starts the caption at the bottom-left of textBounds, and it reads upward.
					if(isAngled)
					{
						if(showIcons)
						{
							// Here the total x becomes -(Top + Height) + 7, so the caption starts
							// 7 pixels above the bottom of textBounds.
							g.RotateTransform(270);
							g.TranslateTransform(-(textBounds.Height - 17), 0);
							g.DrawString(caption, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), -(textBounds.Top + 10), textBounds.Left, s);
							// ResetTransform restores the identity matrix. Any transform the
							// caller had set on g does not survive this call.
							g.ResetTransform();
						}
						else
						{
							g.RotateTransform(270);
							g.TranslateTransform(-(textBounds.Height), 0);
							g.DrawString(caption, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), textBounds.Top*-1, textBounds.Left, s);
							g.ResetTransform();
						}
					}
					else
					{
						g.RotateTransform(270);
						g.TranslateTransform(-(textBounds.Height), 0);
						g.DrawString(caption, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), textBounds.Top*-1, textBounds.Left, s);
						g.ResetTransform();
					}
					
					break;
				case TabPositions.Right:
					// RotateTransform(90) maps (x, y) to (-y, x). With the -Width shift, drawing
					// at (Top, -Left) starts the caption at the top-right corner of textBounds,
					// and it reads downward.
					g.RotateTransform(90);
					g.TranslateTransform(0, -textBounds.Width);
					g.DrawString(caption, pane.PaneManager.ToolbarManager.Font, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), textBounds.Top, -textBounds.Left, s);
					g.ResetTransform();
					break;
				default:
					// Do nothing
					break;
			}
		}
		/// <summary>
		/// Paints the tab of the selected tool window. It uses the same size threshold for the
		/// slant, the same outline paths, icon layout and rotation as DrawTab, but fills with white
		/// instead of a gradient.
		/// </summary>
		public void DrawSelectedTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options)
		{
			Rectangle textBounds = area;
			Rectangle onlyTextBounds = area;
			
			bool isAngled = options.IsTabAngled;
			
			TabPositions position = options.Position;
			bool isVertical = 
				(position == TabPositions.Left || 
				 position == TabPositions.Right);
			
			if(isVertical)
			{
				if(isAngled)
					if(area.Height <= 25)
						isAngled = false;
			}
			else
			{
				if(isAngled)
					if(area.Width <= 25)
						isAngled = false;
			}
			
			// The paths match DrawTab point for point, so the selected tab lines up exactly over
			// where an unselected tab would be.
			GraphicsPath path = new GraphicsPath();
			switch (position)
			{
				case TabPositions.Bottom:
					if (!isAngled)
					{
						path.AddLine(area.Left, area.Top - 1, area.Left, area.Bottom - 2);
						path.AddLine(area.Left + 2, area.Bottom, area.Right - 2, area.Bottom);
						path.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top - 1);
						path.AddLine(area.Right, area.Top - 1, area.Left, area.Top - 1);
						
						g.FillPath(Brushes.White, path);
						g.DrawPath(new Pen(colors.ControlDarkColor), path);
					}
					else
					{
						path.AddLine(area.Left, area.Top, area.Left + area.Height - 3, area.Bottom - 3);
					path.AddLine(area.Left + area.Height - 2, area.Bottom - 2, area.Left + area.Height + 1, area.Bottom - 1);
					path.AddLine(area.Left + area.Height + 2, area.Bottom, area.Right - 2, toolWindow.TabArea.Bottom);
					path.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top);
					g.FillPath(Brushes.White, path);
					
					path.Reset();
					path.AddLine(area.Left, area.Top, area.Left + area.Height - 3, area.Bottom - 3);
					path.AddLine(area.Left + area.Height - 2, area.Bottom - 2, area.Left + area.Height + 1, area.Bottom - 1);
					path.AddLine(area.Left + area.Height + 2, area.Bottom, area.Right - 2, area.Bottom);
					path.AddLine(area.Right, area.Bottom - 2, area.Right, area.Top);
					Pen body = new Pen(colors.ControlDarkColor);
					g.DrawPath(body, path);
				}
				break;
			case TabPositions.Top:
				if (!isAngled)
				{
					path.AddLine(area.Left, area.Bottom, area.Left, area.Top + 2);
					path.AddLine(area.Left + 2, area.Top, area.Right - 2, area.Top);
					path.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom);
					path.AddLine(area.Right, area.Bottom, area.Left, area.Bottom);
					
					g.FillPath(Brushes.White, path);
					g.DrawPath(new Pen(colors.ControlDarkColor), path);
				}
				else
				{
					path.AddLine(area.Left, area.Bottom, area.Left + area.Height - 4, area.Top + 3);
					path.AddLine(area.Left + area.Height - 3, area.Top + 2, area.Left + area.Height, area.Top + 1);
					path.AddLine(area.Left + area.Height + 1, area.Top, area.Right - 2, toolWindow.TabArea.Top);
					path.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom);
					g.FillPath(Brushes.White, path);
					
					path.Reset();
					path.AddLine(area.Left, area.Bottom - 1, area.Left + area.Height - 4, area.Top + 3);
					path.AddLine(area.Left + area.Height - 3, area.Top + 2, area.Left + area.Height, area.Top + 1);
					path.AddLine(area.Left + area.Height + 1, area.Top, area.Right - 2, area.Top);
					path.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom - 1);
					Pen body = new Pen(colors.ControlDarkColor);
					g.DrawPath(body, path);
				}
				break;
			case TabPositions.Left:
				if (!isAngled)
				{
					path.AddLine(area.Right, area.Top, area.Left + 2, area.Top);
					path.AddLine(area.Left, area.Top + 2, area.Left, area.Bottom - 2);
					path.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
					path.AddLine(area.Right, area.Bottom, area.Right, area.Top);
					
					g.FillPath(Brushes.White, path);
					g.DrawPath(new Pen(colors.ControlDarkColor), path);
				}
				else
				{
					path.AddLine(area.Right, area.Top, area.Left + 3, area.Top + area.Width - 3);
					path.AddLine(area.Left + 2, area.Top + area.Width - 2, area.Left + 1, area.Top + area.Width + 1);
					path.AddLine(area.Left, area.Top + area.Width + 2, toolWindow.TabArea.Left, area.Bottom - 2);
					path.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
					g.FillPath(Brushes.White, path);
					
					path.Reset();
					path.AddLine(area.Right, area.Top, area.Left + 3, area.Top + area.Width - 3);
					path.AddLine(area.Left + 2, area.Top + area.Width - 2, area.Left + 1, area.Top + area.Width + 1);
					path.AddLine(area.Left, area.Top + area.Width + 2, toolWindow.TabArea.Left, area.Bottom - 2);
					path.AddLine(area.Left + 2, area.Bottom, area.Right, area.Bottom);
					path.AddLine(area.Right, area.Bottom, area.Right, area.Top);
					Pen body = new Pen(colors.ControlDarkColor);
					g.DrawPath(body, path);
				}
				break;
			case TabPositions.Right:
				if (!isAngled)
				{
					path.AddLine(area.Left, area.Top, area.Right - 2, area.Top);
					path.AddLine(area.Right, area.Top + 2, area.Right, area.Bottom - 2);
					path.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
					path.AddLine(area.Left, area.Bottom, area.Left, area.Top);
					
					g.FillPath(Brushes.White, path);
					g.DrawPath(new Pen(colors.ControlDarkColor), path);
				}
				else
				{
					path.AddLine(area.Left, area.Top, area.Right - 3, area.Top + area.Width - 3);
					path.AddLine(area.Right - 2, area.Top + area.Width - 2, area.Right - 1, area.Top + area.Width + 1);
					path.AddLine(area.Right, area.Top + area.Width + 2, toolWindow.TabArea.Right, area.Bottom - 2);
					path.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
					g.FillPath(Brushes.White, path);
					
					path.Reset();
					path.AddLine(area.Left, area.Top, area.Right - 3, area.Top + area.Width - 3);
					path.AddLine(area.Right - 2, area.Top + area.Width - 2, area.Right - 1, area.Top + area.Width + 1);
					path.AddLine(area.Right, area.Top + area.Width + 2, toolWindow.TabArea.Right, area.Bottom - 2);
					path.AddLine(area.Right - 2, area.Bottom, area.Left, area.Bottom);
					path.AddLine(area.Left, area.Bottom, area.Left, area.Top);
					Pen body = new Pen(colors.ControlDarkColor);
					g.DrawPath(body, path);
				}
				break;
			default:
				// Do nothing
				break;
			}

			// From here the icon and text-bounds layout is the same as in DrawTab, so the two must
			// change together to keep selected and unselected captions aligned.
			bool showIcons = options.ShowIcons;

			Image image = null;
			if (!isVertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				// renders with right to left layout

				if (isAngled)
				{
					textBounds.X += 17;
					textBounds.Width -= 17;
				}

				image = toolWindow.Image;
				if (showIcons && image != null)
				{
					textBounds.Y += (onlyTextBounds.Height - image.Height) / 2;
					textBounds.X += onlyTextBounds.Width - image.Width - 4;
					g.DrawImageUnscaled(image, textBounds);

					textBounds.X = onlyTextBounds.X;
					textBounds.Width -= image.Width;
				}
				else if(!isAngled)
				{
					textBounds.X += 6;
				}

				if (!isAngled)
				{
					textBounds.Width -= 6;
				}
			}
			else
			{
				image = toolWindow.Image;
				if (isVertical)
				{
					if (isAngled)
					{
						textBounds.Y += 17;
						textBounds.Height -= 17;
					}

					if (showIcons && image != null)
					{
						textBounds.X += (onlyTextBounds.Width - image.Width) / 2;
						textBounds.Y += 4;
						g.DrawImageUnscaled(image, textBounds);

						textBounds.Y += 2;
						textBounds.Y += image.Height;
						textBounds.Height -= image.Height;
					}
					else if(!isAngled)
					{
						textBounds.Y += 6;
					}

					if (!isAngled)
					{
						textBounds.Height -= 6;
					}

				}
				else
				{
					if (isAngled)
					{
						textBounds.X += 17;
						textBounds.Width -= 17;
					}

					if (showIcons && image != null)
					{
						textBounds.Y += (onlyTextBounds.Height - image.Height) / 2;
						textBounds.X += 4;
						g.DrawImageUnscaled(image, textBounds);

						textBounds.X += 2;
						textBounds.X += image.Width;
						textBounds.Width -= image.Width;
					}
					else if(!isAngled)
					{
						textBounds.X += 6;
					}

					if (!isAngled)
					{
						textBounds.Width -= 6;
					}
				}
			}

			int measureHeight = (int) g.MeasureString ("Iy", pane.PaneManager.ToolbarManager.Font).Height;
			if (isVertical)
			{
				textBounds.Width = measureHeight;
				textBounds.X = onlyTextBounds.X + (onlyTextBounds.Width - measureHeight) / 2;
			}
			else
			{
				textBounds.Height = measureHeight;
				textBounds.Y = onlyTextBounds.Y + (onlyTextBounds.Height - measureHeight) / 2;
			}

			StringFormat s = new StringFormat();
			Font bbb;
			// Tabbed panes show the selected caption in a new bold copy of the manager's font;
			// other panes keep the regular font.
			if (pane is TabbedPane)
			{
				bbb = new Font(pane.PaneManager.ToolbarManager.Font, FontStyle.Bold);
			}
			else
			{
				bbb = pane.PaneManager.ToolbarManager.Font;
			}
			
			// Trimming uses the same font that is drawn, so the cut-off point allows for the wider
			// bold glyphs.
			string caption;
			if (!isVertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				s.Alignment = StringAlignment.Far;
				caption = Pane.TrimTextRightToLeft(toolWindow.Text, bbb, textBounds.Width, g);
			}
			else if(isVertical)
			{
				caption = Pane.TrimText(toolWindow.Text, bbb, textBounds.Height, g);
			}
			else
			{
				caption = Pane.TrimText(toolWindow.Text, bbb, textBounds.Width, g);
			}

			switch (position)
			{
				case TabPositions.Top:
				case TabPositions.Bottom:
					g.DrawString(caption, bbb, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), textBounds, s);
					break;
				case TabPositions.Left:
					if(isAngled)
					{
						if(showIcons)
						{
							g.RotateTransform(270);
							g.TranslateTransform(-(textBounds.Height - 17), 0);
							g.DrawString(caption, bbb, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), -(textBounds.Top + 10), textBounds.Left, s);
							g.ResetTransform();
						}
						else
						{
							g.RotateTransform(270);
							g.TranslateTransform(-(textBounds.Height), 0);
							g.DrawString(caption, bbb, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), textBounds.Top*-1, textBounds.Left, s);
							g.ResetTransform();
						}
					}
					else
					{
						g.RotateTransform(270);
						g.TranslateTransform(-(textBounds.Height), 0);
						g.DrawString(caption, bbb, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), textBounds.Top*-1, textBounds.Left, s);
						g.ResetTransform();
					}

					break;
				case TabPositions.Right:
					g.RotateTransform(90);
					g.TranslateTransform(0, -textBounds.Width);
					g.DrawString(caption, bbb, new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), textBounds.Top, -textBounds.Left, s);
					g.ResetTransform();
					break;
				default:
					// Do nothing
					break;
			}
		}
		/// <summary>
		/// Fills the EzMdi button area with the same host-wide gradient as DrawBackground, so it
		/// blends with the pane backgrounds.
		/// </summary>
		public void DrawEzMdiButtonArea(Graphics g, Pane pane, Rectangle area)
		{
			if(pane.PaneManager.HostControl.ClientSize.Width == 0 || pane.PaneManager.HostControl.ClientSize.Height == 0)
				return;
			LinearGradientBrush background = new LinearGradientBrush(pane.PaneManager.HostControl.ClientRectangle, colors.TitleEdgeColor, colors.HoverBackColor, LinearGradientMode.Horizontal);

			// With EzMdi tabs on the right, the fill starts 2 pixels further right, so this method
			// leaves the left two pixels of the area unpainted.
			if(pane.PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position == TabPositions.Right)
			{
				area.X += 2;
				area.Width -= 2;
			}
			g.FillRectangle(background, area);
		}

		/// <summary>
		/// Fills a channel strip with the gradient laid out over the toolbar manager's parent
		/// client rectangle, so it matches the pane backgrounds. The zero-size check guards the
		/// brush constructor in the same way as in DrawBackground.
		/// </summary>
		public void DrawChannelBack(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager)
		{
			if(toolbarManager.Parent.ClientSize.Width == 0 || toolbarManager.Parent.ClientSize.Height == 0)
				return;
			LinearGradientBrush background = new LinearGradientBrush(toolbarManager.Parent.ClientRectangle, colors.TitleEdgeColor, colors.HoverBackColor, LinearGradientMode.Horizontal);

			// Channels are identified by name prefix. Right channels get the same nearly flat
			// 95-to-100% blend as right-pinned panes.
			if(channel.Name.StartsWith(Channel.RightChannelName))
			{
				Blend blend = new Blend(2);
				blend.Factors = new float[] {0.95f, 1f};
				blend.Positions= new float[] { 0f, 1f};
				background.Blend = blend;
			}

			g.FillRectangle(background, area);
		}
		/// <summary>
		/// Fills, then outlines, a path built by the caller for one channel item. The gradient is
		/// laid out over area, while the shape comes only from path.
		/// </summary>
		public void DrawChannel(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager, GraphicsPath path)
		{
			Brush background;

			// Prefixes are tested in the order bottom, left, right. Left and right get a
			// horizontal gradient; bottom and any name matching none of the three get a vertical
			// one.
			if(channel.Name.StartsWith(Channel.BottomChannelName))
			{
				background = new LinearGradientBrush(area, colors.FrameColor, colors.LightEdgeColor, LinearGradientMode.Vertical);
			}
			else if(channel.Name.StartsWith(Channel.LeftChannelName))
			{
				background = new LinearGradientBrush(area, colors.FrameColor, colors.LightEdgeColor, LinearGradientMode.Horizontal);
			}
			else if(channel.Name.StartsWith(Channel.RightChannelName))
			{
				background = new LinearGradientBrush(area, colors.FrameColor, colors.LightEdgeColor, LinearGradientMode.Horizontal);
			}
			else
			{
				background = new LinearGradientBrush(area, colors.FrameColor, colors.LightEdgeColor, LinearGradientMode.Vertical);
			}
			// The outline is drawn after the fill so the dark edge is not covered.
			Pen body = new Pen(colors.ControlDarkColor);
			g.FillPath(background, path);
			g.DrawPath(body, path);
		}
	}
}
