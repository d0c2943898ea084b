/*
 * Paints the chrome of docking panes in flat system colours: the pane background, the caption bar
 * and its text, the caption buttons (close, pin, collapse, expand), tab strips and single tabs in
 * four positions, the EzMdi button area and channels. The renderer has no fields, so each method
 * reads colours and the font from pane.PaneManager.ToolbarManager, or from the toolbarManager
 * argument, at the time it draws. A caption button is drawn as a background fill, then a glyph,
 * then a bevel border that becomes sunken when the pane's ToolState names that button's hover
 * kind. Tab drawing runs in three steps: outline path, then optional icon, then trimmed text,
 * which is rotated for side tabs. Right-to-left layout is applied only to horizontal captions and
 * tabs.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Implements IPaneRenderer without any instance state, so one instance can draw for any number
	/// of panes, and calls can come in any order.
	/// </summary>
	class ToolbarPaneRenderer : IPaneRenderer
	{
		#region Constructor

		/// <summary>
		/// Nothing to set up, since every drawing method gets all it needs from its arguments.
		/// </summary>
		public ToolbarPaneRenderer()
		{
		}

		#endregion

		#region Drawing Routines

		#region Public functions

		/// <summary>
		/// Covers the whole client rectangle with the manager's BackColor; the other parts are
		/// painted over this.
		/// </summary>
		public void DrawBackground(Graphics g, Pane pane)
		{
			g.FillRectangle(new SolidBrush(pane.PaneManager.ToolbarManager.BackColor), pane.ClientRectangle);
		}

		/// <summary>
		/// Only the caption fill is drawn here: ActiveCaption when focused, InactiveCaption
		/// otherwise. Text is drawn separately by DrawTitlebarText.
		/// </summary>
		public void DrawTitlebar(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			if (focused)
				g.FillRectangle(SystemBrushes.ActiveCaption, area);
			else
				g.FillRectangle(SystemBrushes.InactiveCaption, area);
		}

		public void DrawTitlebarText(Graphics g, Pane pane, Rectangle area,
			bool focused)
		{
			// Starts from the manager's TextColor; a focused pane switches to
			// SystemColors.InactiveCaptionText instead.
			Color textColor = pane.PaneManager.ToolbarManager.TextColor;
			if (focused)
				textColor = SystemColors.InactiveCaptionText;

			// Stays empty when no tool window is selected, so the DrawString call below still runs
			// but paints no text.
			string text = "";
			StringFormat stringFormat = new StringFormat();
			if (pane.SelectedToolWindow != null)
			{
				// Right-to-left captions are right-aligned with StringAlignment.Far and trimmed by
				// the RTL helper. Both paths trim to the full area width.
				if (pane.PaneManager.ToolbarManager.RightToLeftInternal)
				{
					stringFormat.Alignment = StringAlignment.Far;
					text = Pane.TrimStringToWidthRtl(pane.SelectedToolWindow.Text,
						pane.PaneManager.ToolbarManager.Font, area.Width, g);
				}
				else
				{
						text = Pane.TrimStringToWidth(pane.SelectedToolWindow.Text,
						  pane.PaneManager.ToolbarManager.Font, area.Width, g);
				}
			}
			// Drawing into the area rectangle keeps the text within the caption bounds; the
			// default StringFormat starts it at the top-left corner.
			g.DrawString(text, pane.PaneManager.ToolbarManager.Font, new SolidBrush(textColor), area, stringFormat);
		}

		/// <summary>
		/// Draws the close button into area, which arrives by value, so the shifts made here don't
		/// reach the caller.
		/// </summary>
		public void DrawClose(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			// Everything is drawn one pixel higher than the given area. The glyph sits 5 right and
			// 4 down from that shifted corner: an area at (100, 3) is filled from y 2 and gets its
			// glyph at (105, 6).
			area.Y -= 1;
			Rectangle rectangle = area;
			rectangle.X += 5;
			rectangle.Y += 4;

			// The fill comes first so it wipes the previous glyph and bevel before the current
			// hover state is drawn.
			g.FillRectangle(new SolidBrush(pane.PaneManager.ToolbarManager.BackColor), area);
			g.DrawImageUnscaled(Pane.bmpClose, rectangle);

			//Draw sunken border when hovered, raised border otherwise
			if (pane.ToolState == ToolbarMessageKind.CloseHover)
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlLightLight, 1);
			else
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlDarkDark, 1);
		}

		/// <summary>
		/// Same layout as DrawClose, except the glyph depends on PaneState and its offset does too.
		/// </summary>
		public void DrawPin(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			Rectangle rectangle = area;
			rectangle.X += 5;
			// The pin-up glyph sits 3 below the shifted top. A docked pane gets the pin-down glyph
			// one pixel lower, at 4, which matches the close glyph.
			rectangle.Y += 3;

			g.FillRectangle(new SolidBrush(pane.PaneManager.ToolbarManager.BackColor), area);

			if (pane.PaneState == PaneStates.Docked)
			{
				rectangle.Y += 1;
				g.DrawImageUnscaled(Pane.bmpPinDown, rectangle);
			}
			else
				g.DrawImageUnscaled(Pane.bmpPinUp, rectangle);

			//Draw sunken border when hovered, raised border otherwise
			if (pane.ToolState == ToolbarMessageKind.PinHover)
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlLightLight, 1);
			else
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlDarkDark, 1);
		}

		/// <summary>
		/// Collapse button: the fill and bevel follow area, shifted up by one pixel, while the
		/// glyph uses the shifted X and a fixed Y.
		/// </summary>
		public void DrawCollapse(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			g.FillRectangle(new SolidBrush(pane.PaneManager.ToolbarManager.BackColor), area);
			Rectangle rectangle = area;
			// Y is set absolutely, not offset from area, so the glyph is drawn at y 2 whatever
			// area.Y is.
			rectangle.Y = 2;
			g.DrawImageUnscaled(Dock.MinimizeImage, rectangle);
			
			//Draw sunken border when hovered, raised border otherwise
			if (pane.ToolState == ToolbarMessageKind.CollapseHover)
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlLightLight, 1);
			else
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlDarkDark, 1);
		}

		/// <summary>
		/// Expand button: the glyph is drawn at the shifted top-left of area with no inset, unlike
		/// the close and pin glyphs.
		/// </summary>
		public void DrawExpand(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			area.Y -= 1;
			g.FillRectangle(new SolidBrush(pane.PaneManager.ToolbarManager.BackColor), area);
			Rectangle rectangle = area;
			g.DrawImageUnscaled(Dock.MaxRestoreImage, rectangle);

			//Draw sunken border when hovered, raised border otherwise
			if (pane.ToolState == ToolbarMessageKind.ExpandHover)
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlLightLight, 1);
			else
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlLightLight, 1,
					SystemColors.ControlDarkDark, 1,
					SystemColors.ControlDarkDark, 1);
		}

		/// <summary>
		/// Draws one ControlDarkDark line along the strip edge opposite the tab position. A
		/// position that matches no case draws nothing.
		/// </summary>
		public void DrawTabBackground(Graphics g, Pane pane, Rectangle area,
			TabOptions options)
		{
			switch (options.Position)
			{
				// Bottom tabs get the line one pixel above the strip, the row where DrawTab's
				// unselected bottom outline starts.
				case TabPositions.Bottom:
					g.DrawLine(SystemPens.ControlDarkDark,
						area.Left, area.Top - 1, area.Right, area.Top - 1);
					break;
				case TabPositions.Top:
					g.DrawLine(SystemPens.ControlDarkDark,
						area.Left, area.Bottom, area.Right, area.Bottom);
					break;
				case TabPositions.Left:
					g.DrawLine(SystemPens.ControlDarkDark,
						area.Right, area.Top, area.Right, area.Bottom);
					break;
				// For right tabs the line is at Left + 1, the same column as the inner edge of
				// DrawTab's right-side outline.
				case TabPositions.Right:
					g.DrawLine(SystemPens.ControlDarkDark,
						area.Left + 1, area.Top, area.Left + 1, area.Bottom);
					break;
			}
		}

		/// <summary>
		/// Draws an unselected tab in three steps: outline, optional icon, then text trimmed to the
		/// space left. DrawSelectedTab repeats this layout with a larger outline and, for tabbed
		/// panes, a bold font.
		/// </summary>
		public void DrawTab(Graphics g, Pane pane, ToolWindow toolWindow,
			Rectangle area, TabOptions options)
		{
			Rectangle rectIcon, rectText, rectRect;
			// Rectangle is a struct, so rectIcon, rectText and rectRect are separate copies of
			// area and can be changed one by one.
			rectIcon = rectText = area;
			rectRect = area;

			bool angled = options.IsTabAngled;
			TabPositions tabPosition = options.Position;

			bool vertical = (tabPosition == TabPositions.Left || tabPosition == TabPositions.Right);

			// A tab must be more than 25 pixels along the strip to stay angled. A horizontal tab
			// 25 wide is drawn square; one 26 wide keeps its slant.
			if (vertical)
			{
				if (angled && area.Height <= 25)
					angled = false;
			}
			else
			{
				if (angled && area.Width <= 25)
					angled = false;
			}


			GraphicsPath path = new GraphicsPath();

			switch (tabPosition)
			{
				case TabPositions.Bottom:
					// Square style fills the tab, then outlines the three sides away from the
					// strip. AddLine joins each segment to the previous one, so the 2-pixel gaps
					// become small diagonal corners.
					if (!angled)
					{
						g.FillRectangle(SystemBrushes.Control, area);
						// Starting at Top - 1 makes the side edges reach the strip line that
						// DrawTabBackground draws one pixel above the area.
						path.AddLine(rectRect.Left, rectRect.Top - 1,
							rectRect.Left, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + 2, rectRect.Bottom,
							rectRect.Right - 2, rectRect.Bottom);
						path.AddLine(rectRect.Right, rectRect.Bottom - 2,
							rectRect.Right, rectRect.Top - 1);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					else
					{
						// The leading edge slants across a distance equal to the tab height, which
						// gives a 45-degree side. For area (0, 0, 80, 20) the points run (0,0) to
						// (18,18), (22,20) to (78,20), then (80,18) to (80,0).
						path.AddLine(rectRect.Left, rectRect.Top,
							rectRect.Left + rectRect.Height - 2, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + rectRect.Height + 2, rectRect.Bottom,
							rectRect.Right - 2, rectRect.Bottom);
						path.AddLine(rectRect.Right, rectRect.Bottom - 2,
							rectRect.Right, rectRect.Top);
						// FillPath closes the figure along the top, but DrawPath leaves that edge
						// open, so the tab has no border toward the strip. The fill comes first so
						// the outline isn't painted over.
						g.FillPath(SystemBrushes.Control, path);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					break;

				case TabPositions.Top:
					if (!angled)
					{
						g.FillRectangle(SystemBrushes.Control, area);
						path.AddLine(rectRect.Left, rectRect.Bottom,
							rectRect.Left, rectRect.Top + 2);
						path.AddLine(rectRect.Left + 2, rectRect.Top,
							rectRect.Right - 2, rectRect.Top);
						path.AddLine(rectRect.Right, rectRect.Top + 2,
							rectRect.Right, rectRect.Bottom);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					else
					{
						// Mirror of the angled bottom tab: the slant rises from the bottom-left
						// over a distance equal to the tab height.
						path.AddLine(rectRect.Left, rectRect.Bottom,
							rectRect.Left + rectRect.Height - 2, rectRect.Top + 2);
						path.AddLine(rectRect.Left + rectRect.Height + 2, rectRect.Top,
							rectRect.Right - 2, rectRect.Top);
						path.AddLine(rectRect.Right, rectRect.Top + 2,
							rectRect.Right, rectRect.Bottom);
						g.FillPath(SystemBrushes.Control, path);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					break;

				case TabPositions.Right:
					if (!angled)
					{
						// Unlike the other positions, right tabs outline all four sides; the inner
						// edge is at Left + 1, on the strip line.
						g.FillRectangle(SystemBrushes.Control, area);
						path.AddLine(rectRect.Left + 1, rectRect.Top,
							rectRect.Right - 2, rectRect.Top);
						path.AddLine(rectRect.Right, rectRect.Top + 2,
							rectRect.Right, rectRect.Bottom - 2);
						path.AddLine(rectRect.Right - 2, rectRect.Bottom,
							rectRect.Left + 1, rectRect.Bottom);
						path.AddLine(rectRect.Left + 1, rectRect.Bottom,
							rectRect.Left + 1, rectRect.Top);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					else
					{
						// Vertical tabs slant over a distance equal to the tab width. With width
						// 20 the first edge goes from (Left + 1, Top) to (Right - 2, Top + 17).
						path.AddLine(rectRect.Left + 1, rectRect.Top,
							rectRect.Right - 2, rectRect.Top + rectRect.Width - 3);
						path.AddLine(rectRect.Right, rectRect.Top + rectRect.Width + 2,
							rectRect.Right, rectRect.Bottom - 2);
						path.AddLine(rectRect.Right - 2, rectRect.Bottom,
							rectRect.Left + 1, rectRect.Bottom);
						path.AddLine(rectRect.Left + 1, rectRect.Bottom,
							rectRect.Left + 1, rectRect.Top);
						g.FillPath(SystemBrushes.Control, path);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					break;

				case TabPositions.Left:
					if (!angled)
					{
						g.FillRectangle(SystemBrushes.Control, area);
						// The outline stays open on the right, the side that faces the pane
						// content.
						path.AddLine(rectRect.Right, rectRect.Top,
							rectRect.Left + 2, rectRect.Top);
						path.AddLine(rectRect.Left, rectRect.Top + 2,
							rectRect.Left, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + 2, rectRect.Bottom,
							rectRect.Right, rectRect.Bottom);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					else
					{
						path.AddLine(rectRect.Right, rectRect.Top,
							rectRect.Left + 2, rectRect.Top + rectRect.Width - 2);
						path.AddLine(rectRect.Left, rectRect.Top + rectRect.Width + 2,
							rectRect.Left, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + 2, rectRect.Bottom,
							rectRect.Right, rectRect.Bottom);
						g.FillPath(SystemBrushes.Control, path);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					break;
			}

			// Draw tab icon
			bool showIcon = options.ShowIcons;
			Image image = null;
			// Right-to-left layout applies only to horizontal tabs. The icon goes 4 pixels from
			// the right end, and the text keeps the full width less the icon.
			if (!vertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				if (angled)
				{
					// An angled tab moves the icon rectangle 17 pixels past the slanted edge.
					rectIcon.X += 17;
					rectIcon.Width -= 17;
				}
				image = toolWindow.Image;
				if (showIcon && image != null)
				{
					// Centres the icon across the tab: a height of 20 and an icon of 16 give an
					// offset of 2.
					rectIcon.Y += (rectRect.Height - image.Height) / 2;
					// Without the angle shift, a tab at X 0, 100 wide, with a 16-pixel icon puts
					// the icon at X 80. The text then starts at 0 and is 84 wide, or 78 after the
					// 6-pixel trim below.
					rectIcon.X += rectRect.Width - image.Width - 4;
					g.DrawImageUnscaled(image, rectIcon);
					rectText.X = rectRect.X;
					rectText.Width -= image.Width;
				}
				else if (!angled)
				{
					// With no icon drawn, square tabs inset the text 6 pixels from the leading
					// edge.
					rectText.X += 6;
				}
				if (!angled)
				{
					rectText.Width -= 6;
				}
			}
			else
			{
				image = toolWindow.Image;
				// Vertical tabs stack the icon above the text. The icon is centred across the tab,
				// 4 pixels below the top (plus 17 on an angled tab), and the text starts image
				// height + 2 below the top.
				if (vertical)
				{
					if (angled)
					{
						rectIcon.Y += 17;
						rectIcon.Height -= 17;
					}
					if (showIcon && image != null)
					{
						rectIcon.X += (rectRect.Width - image.Width) / 2;
						rectIcon.Y += 4;
						g.DrawImageUnscaled(image, rectIcon);
						rectText.Y += 2;
						rectText.Y += image.Height;
						rectText.Height -= image.Height;
					}
					else if (!angled)
					{
						rectText.Y += 6;
					}
					if (!angled)
					{
						rectText.Height -= 6;
					}
				}
				else
				{
					// Left-to-right horizontal tabs put the icon 4 pixels from the left, or 21
					// when angled. The text starts image width + 2 to the right.
					if (angled)
					{
						rectIcon.X += 17;
						rectIcon.Width -= 17;
					}
					if (showIcon && image != null)
					{
						rectIcon.Y += (rectRect.Height - image.Height) / 2;
						rectIcon.X += 4;
						g.DrawImageUnscaled(image, rectIcon);
						rectText.X += 2;
						rectText.X += image.Width;
						rectText.Width -= image.Width;
					}
					else if (!angled)
					{
						rectText.X += 6;
					}
					if (!angled)
					{
						rectText.Width -= 6;
					}
				}
			}

			// Draw tab text
			int fontHeight = (int)g.MeasureString("Iy", pane.PaneManager.ToolbarManager.Font).Height;
			// The height of "Iy" covers both ascenders and descenders, so the text rectangle
			// becomes one line thick and is centred across the tab. A 20-pixel tab with a 13-pixel
			// line gets an offset of 3 (7 / 2 with integer division).
			if (vertical)
			{
				rectText.Width = fontHeight;
				rectText.X = rectRect.X + (rectRect.Width - fontHeight) / 2;
			}
			else
			{
				rectText.Height = fontHeight;
				rectText.Y = rectRect.Y + (rectRect.Height - fontHeight) / 2;
			}

			StringFormat stringFormat = new StringFormat();

			string text;
			// The trim length is the tab's length: width for horizontal tabs, height for vertical
			// ones, where the text runs along the tab.
			if (!vertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				stringFormat.Alignment = StringAlignment.Far;
				text = Pane.TrimStringToWidthRtl(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, rectText.Width, g);
			}
			else if (vertical)
			{
				text = Pane.TrimStringToWidth(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, rectText.Height, g);
			}
			else
			{
				text = Pane.TrimStringToWidth(toolWindow.Text, pane.PaneManager.ToolbarManager.Font, rectText.Width, g);
			}

			switch (tabPosition)
			{
				case TabPositions.Top:
				case TabPositions.Bottom:
					g.DrawString(text, pane.PaneManager.ToolbarManager.Font,
						  new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), rectText, stringFormat);
					break;

				// RotateTransform(270) maps a drawing point (u, v) to (v, -u), and the translate
				// is applied before the rotation. Drawing at (-Top, Left) after shifting by
				// -Height therefore starts the text at (Left, Top + Height), and it reads bottom
				// to top.
				case TabPositions.Left:
					if (angled)
					{
						if (showIcon)
						{
							g.RotateTransform(270);
							// For an angled tab with icons, the offsets of 17 and 10 move the text
							// start to Top + Height - 7 instead of the bottom edge.
							g.TranslateTransform(-(rectText.Height - 17), 0);
							g.DrawString(text, pane.PaneManager.ToolbarManager.Font,
								new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
								-(rectText.Top + 10), rectText.Left, stringFormat);
							// ResetTransform returns g to identity, which also drops any transform
							// g carried when the call started.
							g.ResetTransform();
						}
						else
						{
							g.RotateTransform(270);
							g.TranslateTransform(-(rectText.Height), 0);
							g.DrawString(text, pane.PaneManager.ToolbarManager.Font,
								new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
								-(rectText.Top), rectText.Left, stringFormat);
							g.ResetTransform();
						}
					}
					else
					{
						g.RotateTransform(270);
						g.TranslateTransform(-(rectText.Height), 0);
						g.DrawString(text, pane.PaneManager.ToolbarManager.Font,
							new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
							-(rectText.Top), rectText.Left, stringFormat);
						g.ResetTransform();
					}
					break;

				case TabPositions.Right:
					// RotateTransform(90) maps (u, v) to (-v, u). After the -Width shift, drawing
					// at (Top, -Left) starts the text at (Left + Width, Top), and it reads top to
					// bottom.
					g.RotateTransform(90);
					g.TranslateTransform(0, -(rectText.Width));
					g.DrawString(text, pane.PaneManager.ToolbarManager.Font,
						new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
						rectText.Top, -(rectText.Left), stringFormat);
					g.ResetTransform();
					break;
			}
		}

		/// <summary>
		/// Draws the active tab. The outline grows one pixel on every side, so it covers the strip
		/// line and its neighbours' edges. Angled shapes are filled and outlined from separate
		/// paths, and tabs on a TabbedPane use a bold font.
		/// </summary>
		public void DrawSelectedTab(Graphics g, Pane pane, ToolWindow toolWindow,
			Rectangle area, TabOptions options)
		{
			Rectangle rectIcon, rectText, rectRect;
			rectIcon = rectText = area;
			rectRect = area;

			bool angled = options.IsTabAngled;
			TabPositions tabPosition = options.Position;

			bool vertical = (tabPosition == TabPositions.Left || tabPosition == TabPositions.Right);

			if (vertical)
			{
				if (angled && area.Height <= 25)
					angled = false;
			}
			else
			{
				if (angled && area.Width <= 25)
					angled = false;
			}


			GraphicsPath path = new GraphicsPath();

			switch (tabPosition)
			{
				case TabPositions.Bottom:
					// Inflate(1, 1) grows every side by one: (10, 0, 60, 20) becomes (9, -1, 62,
					// 22). The later icon and text placement also uses these larger sizes.
					rectRect.Inflate(1, 1);
					if (!angled)
					{
						g.FillRectangle(SystemBrushes.Control, rectRect);
						path.AddLine(rectRect.Left, rectRect.Top,
							rectRect.Left, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + 2, rectRect.Bottom,
							rectRect.Right - 2, rectRect.Bottom);
						path.AddLine(rectRect.Right, rectRect.Bottom - 2,
							rectRect.Right, rectRect.Top);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					else
					{
						path.AddLine(rectRect.Left, rectRect.Top,
							rectRect.Left + rectRect.Height - 2, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + rectRect.Height + 2, rectRect.Bottom,
							rectRect.Right - 2, rectRect.Bottom);
						path.AddLine(rectRect.Right, rectRect.Bottom - 2,
							rectRect.Right, rectRect.Top);

						g.FillPath(SystemBrushes.Control, path);

						// Reset clears the filled figure so the outline is drawn as a new open
						// path and never gains the closing edge along the strip.
						path.Reset();
						path.AddLine(rectRect.Left, rectRect.Top,
							rectRect.Left + rectRect.Height - 2, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + rectRect.Height + 2, rectRect.Bottom,
							rectRect.Right - 2, rectRect.Bottom);
						path.AddLine(rectRect.Right, rectRect.Bottom - 2,
							rectRect.Right, rectRect.Top);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					break;

				case TabPositions.Top:
					rectRect.Inflate(1, 1);
					if (!angled)
					{
						g.FillRectangle(SystemBrushes.Control, rectRect);
						path.AddLine(rectRect.Left, rectRect.Bottom - 1,
							rectRect.Left, rectRect.Top + 2);
						path.AddLine(rectRect.Left + 2, rectRect.Top,
							rectRect.Right - 2, rectRect.Top);
						path.AddLine(rectRect.Right, rectRect.Top + 2,
							rectRect.Right, rectRect.Bottom - 1);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					else
					{
						path.AddLine(rectRect.Left, rectRect.Bottom,
							rectRect.Left + rectRect.Height - 2, rectRect.Top + 2);
						path.AddLine(rectRect.Left + rectRect.Height + 2, rectRect.Top,
							rectRect.Right - 2, rectRect.Top);
						path.AddLine(rectRect.Right, rectRect.Top + 2,
							rectRect.Right, rectRect.Bottom);
						g.FillPath(SystemBrushes.Control, path);

						path.Reset();
						// The outline stops at Bottom - 1 while the fill reaches Bottom, so the
						// fill covers the strip line beneath the tab and the border doesn't.
						path.AddLine(rectRect.Left + 1, rectRect.Bottom - 1,
							rectRect.Left + rectRect.Height - 2, rectRect.Top + 2);
						path.AddLine(rectRect.Left + rectRect.Height + 2, rectRect.Top,
							rectRect.Right - 2, rectRect.Top);
						path.AddLine(rectRect.Right, rectRect.Top + 2,
							rectRect.Right, rectRect.Bottom - 1);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					break;

				case TabPositions.Left:
					rectRect.Inflate(1, 1);
					if (!angled)
					{
						g.FillRectangle(SystemBrushes.Control, rectRect);
						path.AddLine(rectRect.Right - 1, rectRect.Top,
							rectRect.Left + 2, rectRect.Top);
						path.AddLine(rectRect.Left, rectRect.Top + 2,
							rectRect.Left, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + 2, rectRect.Bottom,
							rectRect.Right - 1, rectRect.Bottom);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					else
					{
						path.AddLine(rectRect.Right, rectRect.Top,
							rectRect.Left + 2, rectRect.Top + rectRect.Width - 2);
						path.AddLine(rectRect.Left, rectRect.Top + rectRect.Width + 2,
							rectRect.Left, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + 2, rectRect.Bottom,
							rectRect.Right, rectRect.Bottom);
						g.FillPath(SystemBrushes.Control, path);

						path.Reset();
						// As with top tabs, the outline is pulled in one pixel on the strip side
						// (Right - 1) so the fill alone covers the join with the strip.
						path.AddLine(rectRect.Right - 1, rectRect.Top,
							rectRect.Left + 2, rectRect.Top + rectRect.Width - 3);
						path.AddLine(rectRect.Left, rectRect.Top + rectRect.Width + 2,
							rectRect.Left, rectRect.Bottom - 2);
						path.AddLine(rectRect.Left + 2, rectRect.Bottom,
							rectRect.Right - 1, rectRect.Bottom);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					break;

				case TabPositions.Right:
					rectRect.Inflate(1, 1);
					if (!angled)
					{
						g.FillRectangle(SystemBrushes.Control, rectRect);
						path.AddLine(rectRect.Left + 2, rectRect.Top,
							rectRect.Right - 2, rectRect.Top);
						path.AddLine(rectRect.Right, rectRect.Top + 2,
							rectRect.Right, rectRect.Bottom - 2);
						path.AddLine(rectRect.Right - 2, rectRect.Bottom,
							rectRect.Left + 2, rectRect.Bottom);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					else
					{
						// The angled right tab is narrowed by 2 pixels on its inner side before
						// the path is built. The outline ends at (Left, Bottom) without closing,
						// so no border is drawn along the inner edge.
						rectRect.X += 2;
						rectRect.Width -= 2;

						path.AddLine(rectRect.Left, rectRect.Top,
							rectRect.Right - 2, rectRect.Top + rectRect.Width - 2);
						path.AddLine(rectRect.Right, rectRect.Top + rectRect.Width + 2,
							rectRect.Right, rectRect.Bottom - 2);
						path.AddLine(rectRect.Right - 2, rectRect.Bottom,
							rectRect.Left, rectRect.Bottom);
						g.FillPath(SystemBrushes.Control, path);
						g.DrawPath(SystemPens.ControlDarkDark, path);
					}
					break;
			}

			// Draw tab icon
			bool showIcon = options.ShowIcons;
			Image image = null;
			if (!vertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				if (angled)
				{
					rectIcon.X += 17;
					rectIcon.Width -= 17;
				}
				image = toolWindow.Image;
				if (showIcon && image != null)
				{
					rectIcon.Y += (rectRect.Height - image.Height) / 2;
					rectIcon.X += rectRect.Width - image.Width - 4;
					g.DrawImageUnscaled(image, rectIcon);
					rectText.X = rectRect.X;
					rectText.Width -= image.Width;
				}
				else if (!angled)
				{
					rectText.X += 6;
				}
				if (!angled)
				{
					rectText.Width -= 6;
				}
			}
			else
			{
				image = toolWindow.Image;
				if (vertical)
				{
					if (angled)
					{
						rectIcon.Y += 17;
						rectIcon.Height -= 17;
					}
					if (showIcon && image != null)
					{
						rectIcon.X += (rectRect.Width - image.Width) / 2;
						rectIcon.Y += 4;
						g.DrawImageUnscaled(image, rectIcon);
						rectText.Y += 2;
						rectText.Y += image.Height;
						rectText.Height -= image.Height;
					}
					else if (!angled)
					{
						rectText.Y += 6;
					}
					if (!angled)
					{
						rectText.Height -= 6;
					}
				}
				else
				{
					if (angled)
					{
						rectIcon.X += 17;
						rectIcon.Width -= 17;
					}
					if (showIcon && image != null)
					{
						rectIcon.Y += (rectRect.Height - image.Height) / 2;
						rectIcon.X += 4;
						g.DrawImageUnscaled(image, rectIcon);
						rectText.X += 2;
						rectText.X += image.Width;
						rectText.Width -= image.Width;
					}
					else if (!angled)
					{
						rectText.X += 6;
					}
					if (!angled)
					{
						rectText.Width -= 6;
					}
				}
			}

			// Draw tab text
			int fontHeight = (int)g.MeasureString("Iy", pane.PaneManager.ToolbarManager.Font).Height;
			if (vertical)
			{
				rectText.Width = fontHeight;
				rectText.X = rectRect.X + (rectRect.Width - fontHeight) / 2;
			}
			else
			{
				rectText.Height = fontHeight;
				rectText.Y = rectRect.Y + (rectRect.Height - fontHeight) / 2;
			}

			StringFormat stringFormat = new StringFormat();
			Font renderFont;
			// Only tabbed panes draw the selected title in bold. The bold font is used both to
			// trim and to draw, so the trim matches the wider glyphs.
			if (pane is TabbedPane)
				renderFont = new Font(pane.PaneManager.ToolbarManager.Font, FontStyle.Bold);
			else
				renderFont = pane.PaneManager.ToolbarManager.Font;

			string text;
			if (!vertical && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				stringFormat.Alignment = StringAlignment.Far;
				text = Pane.TrimStringToWidthRtl(toolWindow.Text, renderFont, rectText.Width, g);
			}
			else if (vertical)
			{
				text = Pane.TrimStringToWidth(toolWindow.Text, renderFont, rectText.Height, g);
			}
			else
			{
				text = Pane.TrimStringToWidth(toolWindow.Text, renderFont, rectText.Width, g);
			}

			switch (tabPosition)
			{
				case TabPositions.Top:
				case TabPositions.Bottom:
					g.DrawString(text, renderFont,
						  new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), rectText, stringFormat);
					break;

				case TabPositions.Left:
					if (angled)
					{
						if (showIcon)
						{
							g.RotateTransform(270);
							g.TranslateTransform(-(rectText.Height - 17), 0);
							g.DrawString(text, renderFont,
								new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
								-(rectText.Top + 10), rectText.Left, stringFormat);
							g.ResetTransform();
						}
						else
						{
							g.RotateTransform(270);
							g.TranslateTransform(-(rectText.Height), 0);
							g.DrawString(text, renderFont,
								new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
								-(rectText.Top), rectText.Left, stringFormat);
							g.ResetTransform();
						}
					}
					else
					{
						g.RotateTransform(270);
						g.TranslateTransform(-(rectText.Height), 0);
						g.DrawString(text, renderFont,
							new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
							-(rectText.Top), rectText.Left, stringFormat);
						g.ResetTransform();
					}
					break;

				case TabPositions.Right:
					g.RotateTransform(90);
					g.TranslateTransform(0, -(rectText.Width));
					g.DrawString(text, renderFont,
						new SolidBrush(pane.PaneManager.ToolbarManager.TextColor),
						rectText.Top, -(rectText.Left), stringFormat);
					g.ResetTransform();
					break;
			}
		}

		/// <summary>
		/// When the EzMdi tabs are on the right, the fill skips the 2 leftmost pixels of area;
		/// otherwise the whole area takes the manager's BackColor.
		/// </summary>
		public void DrawEzMdiButtonArea(Graphics g, Pane pane, Rectangle area)
		{
			if (pane.PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position == TabPositions.Right)
			{
				area.X += 2;
				area.Width -= 2;
			}

			g.FillRectangle(new SolidBrush(pane.PaneManager.ToolbarManager.BackColor), area);
		}

		/// <summary>
		/// A channel's background is a plain BackColor fill of area, taken from the toolbarManager
		/// argument rather than from a pane.
		/// </summary>
		public void DrawChannelBack(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager)
		{
			g.FillRectangle(new SolidBrush(toolbarManager.BackColor), area);
		}

		/// <summary>
		/// Paints only a BackColor fill of area, the same fill as DrawChannelBack.
		/// </summary>
		public void DrawChannel(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager, GraphicsPath path)
		{
			g.FillRectangle(new SolidBrush(toolbarManager.BackColor), area);
		}

		#endregion

		#endregion
	}
}
