/*
 * Paints docking panes in a flat tool-window style with GDI+: the pane background, the caption bar
 * and its text, the close, pin, collapse and expand caption buttons, normal and selected tabs on
 * any of four sides (square or angled), the EzMdi button strip and channel backgrounds. Every
 * method draws straight into the Graphics and rectangle it is given, reading colours and the font
 * from pane.PaneManager.ToolbarManager, and keeps nothing between calls. The two tab methods
 * follow the same layout steps: decide whether the tab strip is vertical, drop the angled shape on
 * short tabs, reserve room for the slant and the icon, then centre a one-line text band, crop the
 * text and rotate the Graphics for vertical strips. Caption buttons choose a sunken or raised
 * bevel from pane.ToolState, so hover and press feedback depends on the caller updating that state
 * before repainting.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
    /// <summary>
    /// The class has no fields, so one instance can draw any number of panes; each result comes
    /// only from the arguments of that call.
    /// </summary>
    internal class ToolWindowRenderer : IPaneRenderer
	{
        public ToolWindowRenderer()
		{
		}

        /// <summary>
        /// The brush is disposed right after the fill because it is built anew on each call from
        /// the manager's current BackColor.
        /// </summary>
        public void DrawBackground(Graphics g, Pane pane)
		{
			Brush control = new SolidBrush(pane.PaneManager.ToolbarManager.BackColor);

			g.FillRectangle(control, pane.ClientRectangle);

			control.Dispose();
		}

        /// <summary>
        /// A focused caption gets a solid ActiveCaption fill, while an unfocused one gets only a
        /// ControlDark outline and leaves whatever was painted beneath visible.
        /// </summary>
        public void DrawTitlebar(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			if (focused)
			{
				g.FillRectangle(SystemBrushes.ActiveCaption, area);
			}
			else
			{
				g.DrawRectangle(SystemPens.ControlDark, area);
			}
		}

        /// <summary>
        /// White text is used when focused so it stands out on the ActiveCaption fill drawn by
        /// DrawTitlebar; otherwise the manager's TextColor is kept.
        /// </summary>
        public void DrawTitlebarText(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			Color color = pane.PaneManager.ToolbarManager.TextColor;

			if (focused)
			{
				color = Color.White;
			}

			// With no selected tool window the text stays empty, and DrawString is still called
			// with that empty string.
			string text = "";
			StringFormat format = new StringFormat();

			if (pane.SelectedToolWindow != null)
			{
				// Right-to-left layout aligns the caption to the far edge and crops with
				// Pane.CropString; left-to-right crops with Pane.CropRightString. Both are limited
				// to area.Width.
				if (pane.PaneManager.ToolbarManager.RightToLeftInternal)
				{
					format.Alignment = StringAlignment.Far;
					text = Pane.CropString(pane.SelectedToolWindow.Text, 
						pane.PaneManager.ToolbarManager.Font,area.Width, g);

				}
				else
				{
					text = Pane.CropRightString(pane.SelectedToolWindow.Text, 
						pane.PaneManager.ToolbarManager.Font, area.Width, g);
				}
			}

			g.DrawString(text, pane.PaneManager.ToolbarManager.Font, 
				new SolidBrush(color), area, format);
		}

        /// <summary>
        /// The close glyph is drawn unscaled 5 px right of and 4 px below area's top-left corner; a
        /// focused caption uses the active variant of the image.
        /// </summary>
        public void DrawClose(Graphics g, Pane pane, Rectangle area, bool focused)
		{
			Rectangle rectIcon = area;

			rectIcon.X += 5;
			rectIcon.Y += 4;

			if (focused)
			{
				g.DrawImageUnscaled(Pane.CloseActiveIcon, rectIcon);
			}
			else
			{
				g.DrawImageUnscaled(Pane.CloseIcon, rectIcon);
			}

            // CloseEnabled passes the dark colours in the first two border slots and the light
            // ones in the last two, and CloseRaised passes them the other way round. Any other
            // ToolState draws the glyph with no border.
            if (pane.ToolState == ToolbarMessageKind.CloseEnabled)
			{
                ToolbarPainting.BorderPainter.DrawBevelBorder(g, area, SystemColors.ControlDarkDark,
				                       1, SystemColors.ControlDarkDark,
				                       1, SystemColors.ControlLightLight,
				                       1, SystemColors.ControlLightLight, 1);
			}
            else if (pane.ToolState == ToolbarMessageKind.CloseRaised)
			{
				ToolbarPainting.BorderPainter.DrawBevelBorder(g, area, SystemColors.ControlLightLight,
				                       1, SystemColors.ControlLightLight,
				                       1, SystemColors.ControlDarkDark,
				                       1, SystemColors.ControlDarkDark, 1);
			}
		}

        /// <summary>
        /// The pin glyph sits at offset (5, 3), one pixel higher than the close glyph. The state of
        /// the pane, not the focus, chooses between the pin and unpin images.
        /// </summary>
        public void DrawPin(Graphics g, Pane pane, Rectangle area, 
											bool focused)
		{
			Rectangle rectIcon = area;

			rectIcon.X += 5;
			rectIcon.Y += 3;

			if (focused)
			{
				// An auto-visible pane shows the unpin image one pixel lower, so it lands at
				// offset (5, 4).
				if (pane.PaneState == PaneStates.AutoVisible)
				{
					rectIcon.Y += 1;
					g.DrawImageUnscaled(Pane.UnpinActiveIcon, rectIcon);
				}
				else
				{
					g.DrawImageUnscaled(Pane.PinActiveIcon, rectIcon);
				}
			}
			else
			{
				if (pane.PaneState == PaneStates.AutoVisible)
				{
					rectIcon.Y += 1;
					g.DrawImageUnscaled(Pane.UnpinIcon, rectIcon);
				}
				else
				{
					g.DrawImageUnscaled(Pane.PinIcon, rectIcon);
				}
			}
			
			// The bevel follows the same dark/light pattern as DrawClose, keyed on PinEnabled and
			// PinRaised.
			if (pane.ToolState == ToolbarMessageKind.PinEnabled)
			{
                ToolbarPainting.BorderPainter.DrawBevelBorder(g, area, SystemColors.ControlDarkDark,
												1, SystemColors.ControlDarkDark,
												1, SystemColors.ControlLightLight,
												1, SystemColors.ControlLightLight, 1);

			}
			else if (pane.ToolState == ToolbarMessageKind.PinRaised)
			{
                ToolbarPainting.BorderPainter.DrawBevelBorder(g, area, SystemColors.ControlLightLight,
												1, SystemColors.ControlLightLight,
												1, SystemColors.ControlDarkDark,
												1, SystemColors.ControlDarkDark, 1);

			}

			return;
		}


        /// <summary>
        /// Y is set to 3 instead of being offset, so the glyph always lands at y = 3 in the
        /// Graphics' coordinates, whatever area.Y is, while X stays at area.X.
        /// </summary>
        public void DrawCollapse(Graphics g, Pane pane, 
										Rectangle area, bool focused)
		{
			Rectangle rectIcon = area;

			rectIcon.Y = 3;

			if (focused)
			{
				g.DrawImageUnscaled(Dock.MinimizeWhiteImage, rectIcon);
			}
			else
			{
				g.DrawImageUnscaled(Dock.MinimizeImage, rectIcon);
			}

            // CollapseEnabled draws dark then light colours and CollapseRaised draws light then
            // dark; any other state leaves the glyph without a border.
            if (pane.ToolState == ToolbarMessageKind.CollapseEnabled)
			{
                ToolbarPainting.BorderPainter.DrawBevelBorder(g, area, SystemColors.ControlDarkDark,
												1, SystemColors.ControlDarkDark,
												1, SystemColors.ControlLightLight,
												1, SystemColors.ControlLightLight, 1);
			}
            else if (pane.ToolState == ToolbarMessageKind.CollapseRaised)
			{
                ToolbarPainting.BorderPainter.DrawBevelBorder(g, area, SystemColors.ControlLightLight,
												1, SystemColors.ControlLightLight,
												1, SystemColors.ControlDarkDark,
												1, SystemColors.ControlDarkDark, 1);

			}

			return;
		}


        /// <summary>
        /// The expand glyph is drawn at area's exact top-left with no offset, and the bevel is
        /// keyed on ExpandEnabled and ExpandRaised.
        /// </summary>
        public void DrawExpand(Graphics g, Pane pane, 
										Rectangle area, bool focused)
		{
			Rectangle rectIcon = area;

			if (focused)
			{
				g.DrawImageUnscaled(Dock.MaxRestoreWhiteImage, rectIcon);
			}
			else
			{
				g.DrawImageUnscaled(Dock.MaxRestoreImage, rectIcon);
			}

            if (pane.ToolState == ToolbarMessageKind.ExpandEnabled)
			{
                ToolbarPainting.BorderPainter.DrawBevelBorder(g, area, SystemColors.ControlDarkDark,
												1, SystemColors.ControlDarkDark,
												1, SystemColors.ControlLightLight,
												1, SystemColors.ControlLightLight, 1);
			}
            else if (pane.ToolState == ToolbarMessageKind.ExpandRaised)
			{
                ToolbarPainting.BorderPainter.DrawBevelBorder(g, area, SystemColors.ControlLightLight,
												1, SystemColors.ControlLightLight,
												1, SystemColors.ControlDarkDark,
												1, SystemColors.ControlDarkDark, 1);

			}

			return;
		}

        /// <summary>
        /// After the TabBackColor fill, a black rule goes along the edge opposite the strip's
        /// position. Bottom tabs get it on the top row; Top tabs get it on Bottom-1, because
        /// Rectangle.Bottom is one past the last pixel; Left tabs get it on column Right-1; Right
        /// tabs get it on the left column.
        /// </summary>
        public void DrawTabBackground(Graphics g, Pane pane, Rectangle area, TabOptions options)
		{
			g.FillRectangle(new SolidBrush(pane.PaneManager.ToolbarManager.TabBackColor), area);

			switch (options.Position)
			{
                case TabPositions.Bottom:
					g.DrawLine(Pens.Black, area.Left, area.Top, area.Right, area.Top);
					break;
                case TabPositions.Top:
					g.DrawLine(Pens.Black, area.Left, area.Bottom-1, area.Right, area.Bottom-1);
					break;
                case TabPositions.Left:
					g.DrawLine(Pens.Black, area.Right-1, area.Top, area.Right-1, area.Bottom);
					break;
                case TabPositions.Right:
					g.DrawLine(Pens.Black, area.Left, area.Top, area.Left, area.Bottom); 
					break;
			}
		}

        /// <summary>
        /// Draws an unselected tab in four steps: optional icon, cropped text, rotation for side
        /// strips, and then a separator after the tab.
        /// </summary>
        public void DrawTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options)
		{
			Rectangle rectLayout = area;
			Rectangle rectOrg = area;
			Image image = null;
			bool showIcons = options.ShowIcons;
			TabPositions tpPosition = options.Position;

            // hPane is true for Left and Right strips, where tabs are stacked vertically and their
            // text runs along the tab's height.
            bool hPane = tpPosition == TabPositions.Left || tpPosition == TabPositions.Right;
			bool angledTab = options.IsTabAngled;
       
			// The angled shape needs more than 25 px along the strip. For example, a Top tab
			// exactly 25 px wide falls back to the square layout with its 6 px margins.
			if (hPane)
			{
				if (angledTab && area.Height <= 25)
				{
					angledTab = false;
				}
			}
			else 
			{
				if (angledTab && area.Width <= 25)
				{
					angledTab = false;
				}
			}
			
			// Angled tabs give up 17 px at their leading edge (top for side strips, left
			// otherwise) to make room for the slant.
			if (angledTab)
			{
				if (hPane) 
				{
					rectLayout.Y += 17;
					rectLayout.Height -= 17;
				}
				else 
				{
					rectLayout.X += 17;
					rectLayout.Width -= 17;
				}
			}


			// Right-to-left applies only to horizontal strips. The icon is centred vertically and
			// set 4 px in from the right edge: a tab 80 px wide with a 16 px icon puts the icon at
			// rectOrg.X + 60. The text rectangle then goes back to rectOrg.X and loses the icon's
			// width.
			if (!hPane && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				image = toolWindow.Image;
				if (showIcons && image != null)
				{
					rectLayout.Y += (rectOrg.Height - image.Height)/2; 
					rectLayout.X += rectOrg.Width - image.Width - 4;
					g.DrawImageUnscaled(image, rectLayout);
					rectLayout.X = rectOrg.X;
					rectLayout.Width -= image.Width;
				}
				else if (!angledTab) 
				{
					rectLayout.X += 6;
				}

				if (!angledTab)
				{
					rectLayout.Width -= 6;
				}
			}
			else 
			{	
				// In side strips the icon is centred across the tab and placed 4 px down, and the
				// text starts 2 px below the icon. With a 24 px wide tab and a 16 px icon, the
				// icon's X offset is 4 and the text's Y offset is 4 + 2 + 16 = 22, plus 17 if the
				// tab is angled.
				image = toolWindow.Image;
				if (showIcons &&  image != null)
				{
					if (hPane) 
					{
						rectLayout.X += (rectOrg.Width - image.Width)/2;
						rectLayout.Y += 4;
						g.DrawImageUnscaled(image, rectLayout);
						rectLayout.Y += 2;
						rectLayout.Y += image.Height;
						rectLayout.Height -= image.Height;
					
					}
					else 
					{
						// In horizontal strips the icon is centred vertically and set 4 px in from
						// the left, and the text begins 2 px after the icon's right edge.
						rectLayout.Y += (rectOrg.Height - image.Height)/2; 
						rectLayout.X += 4;
						g.DrawImageUnscaled(image, rectLayout);
						rectLayout.X += 2;
						rectLayout.X += image.Width;
						rectLayout.Width -= image.Width;
					}
				}
				else
				{
					if (!angledTab) 
					{
						if (hPane) 
						{
							rectLayout.Y += 6;
						}
						else 	
						{
							rectLayout.X += 6;
						}
					}
				}

				// Square tabs also give up 6 px at the trailing end so that the text does not
				// touch the next tab's edge.
				if (!angledTab)
				{
					if (hPane) 
					{
						rectLayout.Height -= 6;
					}
					else 
					{
						rectLayout.Width -= 6;
					}
				}
			}


			// Measuring "Iy" gives a line height that covers both ascenders and descenders. The
			// text band is then set to that thickness and centred across the tab: a 22 px high tab
			// with 15 px text puts the band at Top + 3.
			int textHeight = (int)g.MeasureString("Iy", pane.PaneManager.ToolbarManager.Font).Height;
			if (hPane) 
			{
				rectLayout.Width = textHeight;
				rectLayout.X = rectOrg.X + (rectOrg.Width - textHeight) / 2;
			}
			else 
			{
				rectLayout.Height = textHeight;
				rectLayout.Y = rectOrg.Y + (rectOrg.Height - textHeight) / 2;
			}

			string text;
			StringFormat format = new StringFormat();

			// Side strips crop against the layout height, because after rotation the text runs
			// along the tab's length.
			if (!hPane && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				format.Alignment = StringAlignment.Far;
				text = Pane.CropString(toolWindow.Text, 
					pane.PaneManager.ToolbarManager.Font, rectLayout.Width, g);
			}
			else if (hPane)
			{
				text = Pane.CropRightString(toolWindow.Text, 
					pane.PaneManager.ToolbarManager.Font, rectLayout.Height, g);
			} 
			else 
			{
				text = Pane.CropRightString(toolWindow.Text, 
					pane.PaneManager.ToolbarManager.Font, rectLayout.Width, g);
			}

			// For Left strips, a 270° rotation combined with the translation places the text start
			// at the layout rectangle's bottom-left, with the text reading upward. In the
			// angled-with-icons branch, the -17 and +10 offsets move that start 7 px higher, to
			// (Left, Top + Height - 7).
			switch (tpPosition)
			{
                case TabPositions.Top:
                case TabPositions.Bottom:
					g.DrawString(text, pane.PaneManager.ToolbarManager.Font, 
						new SolidBrush(pane.PaneManager.ToolbarManager.BackTabTextColor), 
						rectLayout, format);
					break;
                case TabPositions.Left:
					if (angledTab && showIcons) 
					{
						g.RotateTransform(270);
						g.TranslateTransform(-(rectLayout.Height-17), 0);	
						g.DrawString(text, pane.PaneManager.ToolbarManager.Font, 
							new SolidBrush(pane.PaneManager.ToolbarManager.BackTabTextColor), 
							-(rectLayout.Top+10), rectLayout.Left, format);
						g.ResetTransform();
					}
					else 
					{
						g.RotateTransform(270);
						g.TranslateTransform(-rectLayout.Height,0);
						g.DrawString(text, pane.PaneManager.ToolbarManager.Font, 
							new SolidBrush(pane.PaneManager.ToolbarManager.BackTabTextColor), 
							-rectLayout.Top, rectLayout.Left, format);
						g.ResetTransform();
					}
					
					break;
                // The 90° rotation and the -Width translation put the text start at the layout
                // rectangle's top-right, with the text reading downward. ResetTransform then
                // leaves the Graphics with the identity transform for the drawing that follows.
                case TabPositions.Right:
					g.RotateTransform(90);
					g.TranslateTransform(0, -rectLayout.Width);
					g.DrawString(text, pane.PaneManager.ToolbarManager.Font, 
						new SolidBrush(pane.PaneManager.ToolbarManager.BackTabTextColor), 
						rectLayout.Top, -rectLayout.Left, format);
					g.ResetTransform();

					break;
			}

			// A ControlDark separator is drawn only in left-to-right layout. It is skipped when
			// the next tab is selected, and the || short-circuit means ToolWindows[iIndex + 1] is
			// read only when this tab is not the last.
			if (!pane.PaneManager.ToolbarManager.RightToLeftInternal) 
			{
				int iIndex = pane.ToolWindows.IndexOf(toolWindow);
				int iCount = pane.ToolWindowCount;

				if (iIndex == iCount - 1 || !pane.ToolWindows[iIndex + 1].Selected)
				{
					// Horizontal strips get a vertical line on column Right-1, inset 3 px from the
					// top and 2 px from the bottom. Side strips get a horizontal line on row
					// Bottom-1, inset 3 px on the left and 2 px on the right.
					switch (tpPosition)
					{
                        case TabPositions.Top:
                        case TabPositions.Bottom:
							g.DrawLine(new Pen(new SolidBrush(SystemColors.ControlDark), 1 ), 
								rectOrg.Right - 1, rectOrg.Top + 3, 
								rectOrg.Right - 1, rectOrg.Bottom - 2);
							break;
                        case TabPositions.Left:
                        case TabPositions.Right:

							g.DrawLine(new Pen(new SolidBrush(SystemColors.ControlDark), 1 ), 
								rectOrg.Left + 3 , rectOrg.Bottom - 1, 
								rectOrg.Right - 2, rectOrg.Bottom - 1);
							break;
					}
				}
			}

			return;

		}
		/// <summary>
		/// Draws the selected tab: first its raised shape, then the icon and bold or plain text,
		/// using the same 25 px fallback and 17 px slant allowance as DrawTab.
		/// </summary>
		public void DrawSelectedTab(Graphics g, Pane pane, ToolWindow toolWindow, Rectangle area, TabOptions options)
		{
			Rectangle rectLayout = area;
			Rectangle rectOrg = area;
			TabPositions tpPosition = options.Position;

            bool hPane = tpPosition == TabPositions.Left || tpPosition == TabPositions.Right;
			bool angledTab = options.IsTabAngled;
       
			if (hPane)
			{
				if (angledTab && area.Height <= 25)
				{
					angledTab = false;
				}
			}
			else 
			{
				if (angledTab && area.Width <= 25)
				{
					angledTab = false;
				}
			}
           

			// Only square tabs get a full Control fill here; an angled tab is filled by its
			// GraphicsPath so the slanted corner keeps the strip colour.
			if (!angledTab) 
			{
				g.FillRectangle(new SolidBrush(SystemColors.Control), rectLayout);
			}

			switch (tpPosition)
			{
                // A square Bottom tab gets a light left edge and black bottom and right edges
                // drawn on Bottom and Right, the row and column just past the filled rectangle.
                case TabPositions.Bottom:
					if (!angledTab)
					{
						g.DrawLine(new Pen(new SolidBrush(SystemColors.ControlLightLight ), 1),
							rectOrg.Left, rectOrg.Top+1, 
							rectOrg.Left, rectOrg.Bottom);

						g.DrawLine(Pens.Black, 
							rectOrg.Left, rectOrg.Bottom,
							rectOrg.Right, rectOrg.Bottom);

						g.DrawLine(Pens.Black, 
							rectOrg.Right, rectOrg.Top+1,
							rectOrg.Right, rectOrg.Bottom);
					}
					else
					{	
						// The angled Bottom shape slopes from the top-left corner down to about
						// (Left + Height, Bottom), a diagonal whose run equals the tab's height,
						// so a 20 px tall tab slants over 20 px. The same path is then reset and
						// reused, first for the light slant edge and then for the dark bottom and
						// right edges.
						GraphicsPath pathTop = new GraphicsPath();
					
						pathTop.AddLine(rectOrg.Left, rectOrg.Top, 
							rectOrg.Left+rectOrg.Height-4, rectOrg.Bottom-3);
						pathTop.AddLine(rectOrg.Left+rectOrg.Height-3, rectOrg.Bottom-2,
							rectOrg.Left+rectOrg.Height, rectOrg.Bottom-1);
						pathTop.AddLine(rectOrg.Left+rectOrg.Height+1, 
							rectOrg.Bottom, rectOrg.Right-2, 
							toolWindow.TabArea.Bottom);
						pathTop.AddLine(rectOrg.Right, rectOrg.Bottom-2,
							rectOrg.Right, rectOrg.Top);

						g.FillPath(SystemBrushes.Control, pathTop);

						pathTop.Reset();
						pathTop.AddLine(rectOrg.Left, rectOrg.Top+1, 
							rectOrg.Left+rectOrg.Height-4, rectOrg.Bottom-3);
						pathTop.AddLine(rectOrg.Left+rectOrg.Height-3, rectOrg.Bottom-2,
							rectOrg.Left+rectOrg.Height, rectOrg.Bottom-1);

						g.DrawPath(SystemPens.ControlLightLight, pathTop);

						pathTop.Reset();
						pathTop.AddLine(rectOrg.Left+rectOrg.Height+1, 
							rectOrg.Bottom, rectOrg.Right-2, rectOrg.Bottom);
						pathTop.AddLine(rectOrg.Right, rectOrg.Bottom-2,
							rectOrg.Right, rectOrg.Top+1);

						g.DrawPath(SystemPens.ControlDarkDark, pathTop);
		
					}
					break;

                // A Top tab mirrors the Bottom layout vertically: light left and top edges with a
                // black right edge, or for an angled tab a slant rising from the bottom-left,
                // drawn in the same fill, light-edge and dark-edge order.
                case TabPositions.Top:
					if (!angledTab)
					{
						g.DrawLine(new Pen(new SolidBrush(SystemColors.ControlLightLight ), 1),
							rectOrg.Left, rectOrg.Top, rectOrg.Left, rectOrg.Bottom-1);
										
						g.DrawLine(new Pen(new SolidBrush(SystemColors.ControlLightLight ), 1),
							rectOrg.Left, rectOrg.Top, rectOrg.Right, rectOrg.Top);
										
						g.DrawLine(Pens.Black, 
						rectOrg.Right, rectOrg.Top, rectOrg.Right, rectOrg.Bottom-1);

					}
					else
					{
						GraphicsPath pathBottom = new GraphicsPath();
						pathBottom.AddLine(rectOrg.Left, rectOrg.Bottom, 
							rectOrg.Left+rectOrg.Height-4, rectOrg.Top+3);
						pathBottom.AddLine(rectOrg.Left+rectOrg.Height-3, rectOrg.Top+2,
							rectOrg.Left+rectOrg.Height, rectOrg.Top+1);
						pathBottom.AddLine(rectOrg.Left+rectOrg.Height+1, rectOrg.Top, 
							rectOrg.Right-2, toolWindow.TabArea.Top);
						pathBottom.AddLine(rectOrg.Right, rectOrg.Top+2,
							rectOrg.Right, rectOrg.Bottom);

						g.FillPath(SystemBrushes.Control, pathBottom);

						pathBottom.Reset();
						pathBottom.AddLine(rectOrg.Left, rectOrg.Bottom-1, 
							rectOrg.Left+rectOrg.Height-4, rectOrg.Top+3);
						pathBottom.AddLine(rectOrg.Left+rectOrg.Height-3, rectOrg.Top+2,
							rectOrg.Left+rectOrg.Height, rectOrg.Top+1);
						pathBottom.AddLine(rectOrg.Left+rectOrg.Height+1, rectOrg.Top, 
							rectOrg.Right-2, rectOrg.Top);

						g.DrawPath(SystemPens.ControlLightLight, pathBottom);

						pathBottom.Reset();

						pathBottom.AddLine(rectOrg.Right-1, rectOrg.Top+1,
							rectOrg.Right, rectOrg.Top+2);
						pathBottom.AddLine(rectOrg.Right, rectOrg.Top+2,
							rectOrg.Right, rectOrg.Bottom-1);

						g.DrawPath(SystemPens.ControlDarkDark, pathBottom);

					}
					break;

                // A Left tab turns the Bottom layout on its side. The angled slant runs from the
                // top-right corner down to the left edge over a height equal to the tab's width,
                // and the dark edge runs along the bottom.
                case TabPositions.Left:
					if (!angledTab)
					{
						g.DrawLine(new Pen(new SolidBrush(SystemColors.ControlLightLight ), 1),
							rectOrg.Left, rectOrg.Top, rectOrg.Left, rectOrg.Bottom);
										
						g.DrawLine(new Pen(new SolidBrush(SystemColors.ControlLightLight ), 1),
							rectOrg.Left, rectOrg.Top, rectOrg.Right-1, rectOrg.Top);
												 
						g.DrawLine(Pens.Black, 
							rectOrg.Left, rectOrg.Bottom, 
							rectOrg.Right-1, rectOrg.Bottom);
					}
					else
					{
						GraphicsPath pathLeft = new GraphicsPath();

						pathLeft.AddLine(rectOrg.Right, rectOrg.Top, 
							rectOrg.Left+3, rectOrg.Top+rectOrg.Width-3);
						pathLeft.AddLine(rectOrg.Left+2, rectOrg.Top+rectOrg.Width-2,
							rectOrg.Left+1, rectOrg.Top+rectOrg.Width);
						pathLeft.AddLine(rectOrg.Left, rectOrg.Top+rectOrg.Width+1, 
							toolWindow.TabArea.Left, rectOrg.Bottom-2);
						pathLeft.AddLine(rectOrg.Left+2, rectOrg.Bottom,
							rectOrg.Right, rectOrg.Bottom);

						g.FillPath(SystemBrushes.Control, pathLeft);

						pathLeft.Reset();
						pathLeft.AddLine(rectOrg.Right-1, rectOrg.Top+1, 
							rectOrg.Left+4, rectOrg.Top+rectOrg.Width-4);
						pathLeft.AddLine(rectOrg.Left+3, rectOrg.Top+rectOrg.Width-3,
							rectOrg.Left+1, rectOrg.Top+rectOrg.Width);
						pathLeft.AddLine(rectOrg.Left, rectOrg.Top+rectOrg.Width+1, 
							rectOrg.Left, rectOrg.Bottom-2);

						g.DrawPath(SystemPens.ControlLightLight, pathLeft);

						pathLeft.Reset();

						pathLeft.AddLine(rectOrg.Left+1, rectOrg.Bottom-1,
							rectOrg.Left+2, rectOrg.Bottom);
						pathLeft.AddLine(rectOrg.Left+2, rectOrg.Bottom,
							rectOrg.Right-1, rectOrg.Bottom);

						g.DrawPath(SystemPens.ControlDarkDark, pathLeft);
	
					}
					break;

                // A Right tab mirrors the Left tab horizontally: the slant runs from the top-left
                // down to the right edge, and the dark edges run along the right side and the
                // bottom.
                case TabPositions.Right:
					if (!angledTab)
					{
						g.DrawLine(new Pen(new SolidBrush(SystemColors.ControlLightLight ), 1),
							rectOrg.Left+1, rectOrg.Top, rectOrg.Right, rectOrg.Top);
			
						g.DrawLine(Pens.Black, 
							rectOrg.Right, rectOrg.Top, rectOrg.Right, rectOrg.Bottom);

						g.DrawLine(Pens.Black, 
							rectOrg.Left+1, rectOrg.Bottom, rectOrg.Right, rectOrg.Bottom);
					}
					else
					{
						GraphicsPath pathRight = new GraphicsPath();
						
						pathRight.AddLine(rectOrg.Left, rectOrg.Top, 
							rectOrg.Right-3, rectOrg.Top+rectOrg.Width-3);
						pathRight.AddLine(rectOrg.Right-2, rectOrg.Top+rectOrg.Width-2,
							rectOrg.Right-1, rectOrg.Top+rectOrg.Width);
						pathRight.AddLine(rectOrg.Right, rectOrg.Top+rectOrg.Width+1, 
							toolWindow.TabArea.Right, rectOrg.Bottom-2);
						pathRight.AddLine(rectOrg.Right-2, rectOrg.Bottom,
							rectOrg.Left, rectOrg.Bottom);

						g.FillPath(SystemBrushes.Control, pathRight);

						pathRight.Reset();
						pathRight.AddLine(rectOrg.Left, rectOrg.Top, 
							rectOrg.Right-4, rectOrg.Top+rectOrg.Width-4);
						pathRight.AddLine(rectOrg.Right-3, rectOrg.Top+rectOrg.Width-3,
							rectOrg.Right-1, rectOrg.Top+rectOrg.Width);

						g.DrawPath(SystemPens.ControlLightLight, pathRight);

						pathRight.Reset();

						pathRight.AddLine(rectOrg.Right, rectOrg.Top+rectOrg.Width+1,
							rectOrg.Right, rectOrg.Bottom-2);
						pathRight.AddLine(rectOrg.Right-2, rectOrg.Bottom,
							rectOrg.Left+1, rectOrg.Bottom);

						g.DrawPath(SystemPens.ControlDarkDark, pathRight);

					}
		
					break;
			}

			bool showIcons = options.ShowIcons;
			Image image = null;
			
			// Unlike DrawTab, the 17 px slant allowance is applied inside each branch here; the
			// icon placement and the 6 px margins match DrawTab step for step.
			if (!hPane && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				if (angledTab)
				{
					rectLayout.X += 17;
					rectLayout.Width -= 17;
				}

				image = toolWindow.Image;
				if (showIcons && image != null)
				{
					rectLayout.Y += (rectOrg.Height - image.Height)/2; 
					rectLayout.X += rectOrg.Width - image.Width - 4;
					g.DrawImageUnscaled(image, rectLayout);
					rectLayout.X = rectOrg.X;
					rectLayout.Width -= image.Width;
				}
				else if (!angledTab) 
				{
					rectLayout.X += 6;
				}

				if (!angledTab)
				{
					rectLayout.Width -= 6;
				}
			}
			else 
			{
				image = toolWindow.Image;
				if (hPane) 
				{
					if (angledTab)
					{
						rectLayout.Y += 17;
						rectLayout.Height -= 17;
					}
					
					if (showIcons && image != null)
					{
						rectLayout.X += (rectOrg.Width - image.Width)/2;
						rectLayout.Y += 4;
						g.DrawImageUnscaled(image, rectLayout);
						rectLayout.Y += 2;
						rectLayout.Y += image.Height;
						rectLayout.Height -= image.Height;
					}
					else if (!angledTab)
					{
						rectLayout.Y += 6;
					}

					if (!angledTab) 
					{
						rectLayout.Height -= 6;	
					}
				}
				else 
				{
					if (angledTab)
					{
						rectLayout.X += 17;
						rectLayout.Width -= 17;
					}

					if (showIcons && image != null)
					{
						rectLayout.Y += (rectOrg.Height - image.Height)/2; 
						rectLayout.X += 4;
						g.DrawImageUnscaled(image, rectLayout);
						rectLayout.X += 2;
						rectLayout.X += image.Width;
						rectLayout.Width -= image.Width;
					}
					else if (!angledTab)
					{
						rectLayout.X += 6;
					}

					if (!angledTab)
					{
						rectLayout.Width -= 6;
					}
				}
			}


			// The text band is again set to one "Iy" line height and centred across the tab, as in
			// DrawTab.
			int textHeight = (int)g.MeasureString("Iy", pane.PaneManager.ToolbarManager.Font).Height;
			if (hPane) 
			{
				rectLayout.Width = textHeight;
				rectLayout.X = rectOrg.X + (rectOrg.Width - textHeight) / 2;
			}
			else 
			{
				rectLayout.Height = textHeight;
				rectLayout.Y = rectOrg.Y + (rectOrg.Height - textHeight) / 2;
			}

			string text;
			StringFormat format = new StringFormat();

			Font layoutfont;

			// Inside a TabbedPane the selected tab's text is bold, using a Font built on each
			// call; other panes use the manager's font unchanged. Cropping uses that font, so bold
			// text is cut to its own wider measure.
			if (pane is TabbedPane) 
			{
				layoutfont = new Font(pane.PaneManager.ToolbarManager.Font, FontStyle.Bold);
			}
			else 
			{
				layoutfont = pane.PaneManager.ToolbarManager.Font;
			}

			if (!hPane && pane.PaneManager.ToolbarManager.RightToLeftInternal)
			{
				format.Alignment = StringAlignment.Far;
				text = Pane.CropString(toolWindow.Text, 
					layoutfont, rectLayout.Width, g);
			}
			else if (hPane)
			{
				text = Pane.CropRightString(toolWindow.Text, 
					layoutfont, rectLayout.Height, g);
			} 
			else 
			{
				text = Pane.CropRightString(toolWindow.Text, 
					layoutfont, rectLayout.Width, g);
			}

			// Selected-tab text uses TextColor, while DrawTab uses BackTabTextColor; the rotations
			// and offsets repeat DrawTab's.
			switch (tpPosition)
			{
                case TabPositions.Top:
                case TabPositions.Bottom:
					g.DrawString(text, layoutfont, 
						new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), 
						rectLayout, format);
					break;
                case TabPositions.Left:
					if (angledTab && showIcons) 
					{
						g.RotateTransform(270);
						g.TranslateTransform(-(rectLayout.Height-17), 0);	
						g.DrawString(text, layoutfont, 
							new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), 
							-(rectLayout.Top+10), rectLayout.Left, format);
						g.ResetTransform();
					}
					else 
					{
						g.RotateTransform(270);
						g.TranslateTransform(-rectLayout.Height,0);
						g.DrawString(text, layoutfont, 
							new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), 
							-rectLayout.Top, rectLayout.Left, format);
						g.ResetTransform();
					}
					
					break;
                case TabPositions.Right:
					g.RotateTransform(90);
					g.TranslateTransform(0, -rectLayout.Width);
					g.DrawString(text, layoutfont, 
						new SolidBrush(pane.PaneManager.ToolbarManager.TextColor), 
						rectLayout.Top, -rectLayout.Left, format);
					g.ResetTransform();

					break;
			}

			return;			
		}

        /// <summary>
        /// Shrinks the area by one pixel on the side that faces the tab strip's content, fills the
        /// rest with TabBackColor and draws a black line in the freed pixel row or column. For
        /// Bottom and Right the line is taken from the original Top or Left before the area moves
        /// over by 1.
        /// </summary>
        public void DrawEzMdiButtonArea(Graphics g, Pane pane, Rectangle area)
        {
            // If the EzMdi position matches none of the cases, both points stay at Point.Empty and
            // the black line collapses to (0, 0).
            Point end = Point.Empty;
            Point start = Point.Empty;
            switch (pane.PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position)
            {

                case TabPositions.Top:
                    area.Height -= 1;
                    start.X = area.Left;
                    start.Y = area.Bottom;
                    end.X = area.Right;
                    end.Y = area.Bottom;
                    break;

                case TabPositions.Bottom:
                    start.X = area.Left;
                    start.Y = area.Top;
                    end.X = area.Right;
                    end.Y = area.Top;
                    area.Height -= 1;
                    area.Y += 1;
                    break;

                case TabPositions.Right:
                    start.X = area.Left;
                    start.Y = area.Top;
                    end.X = area.Left;
                    end.Y = area.Bottom;
                    area.Width -= 1;
                    area.X += 1;
                    break;


                case TabPositions.Left:
                    area.Width -= 1;
                    start.X = area.Right;
                    start.Y = area.Top;
                    end.X = area.Right;
                    end.Y = area.Bottom;
                    break;
            }

            g.FillRectangle(new SolidBrush(pane.PaneManager.ToolbarManager.TabBackColor), area);

            g.DrawLine(Pens.Black, start, end);
        }

        /// <summary>
        /// Both channel methods fill only the rectangle they are given: DrawChannelBack with
        /// TabBackColor, and DrawChannel with BackColor.
        /// </summary>
        public void DrawChannelBack(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager)
        {
            g.FillRectangle(new SolidBrush(toolbarManager.TabBackColor), area);
        }

        public void DrawChannel(Graphics g, Channel channel, Rectangle area, UiToolbarManager toolbarManager, GraphicsPath path)
        {
            g.FillRectangle(new SolidBrush(toolbarManager.BackColor), area);
        }
	}
}
