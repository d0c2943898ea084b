/*
 * Static helpers for drawing separators. DrawTool passes the work to a style-specific painter,
 * choosing by ToolbarStyle and by whether the tool sits in a PopupMenu or is drawn as a tool
 * separator. DrawSeparator builds one-pixel line rectangles itself from the band's docking state
 * and the tool size. It draws a single line for Office styles and a dark-plus-light pair for all
 * other styles.
 */
namespace DataDynamics.SharpUI.Toolbars {
	using System.Drawing;
	using System.Windows.Forms;

	internal class ToolRenderer {

		internal const int MinorSpacing = 1;
		internal const int MajorSpacing = 2;

		internal static void DrawTool(Graphics theGraphics, Tool tool, UiToolbarManager bar, bool toolSeparator) {
			// A tool without a parent band draws nothing.
			Band par = tool.ParentBand;
			if (par == null)
				return;

			// A PopupMenu parent takes precedence over the toolSeparator flag. In every branch,
			// styles not listed return without drawing.
			if (par is PopupMenu) {

				switch (bar.ToolbarStyle) {
					default: return;
					case ToolbarStyles.OfficeXP: ToolbarPainting.BandPainter.DrawToolBorderSeparator(theGraphics, tool, bar); return;
					case ToolbarStyles.Office2000: ToolbarPainting.Office2000Painter.DrawMenuSeparator(theGraphics, tool, bar); return;
				    case ToolbarStyles.Office2003: ToolbarPainting.Office2003Painter.PaintSeparator(theGraphics, tool, bar); return;
					case ToolbarStyles.IE: ToolbarPainting.IEPainter.DrawToolSeparator(theGraphics, tool, bar); return;
				}
			}

			if (toolSeparator) {
				switch (bar.ToolbarStyle) {
					default: return;
					case ToolbarStyles.OfficeXP: ToolbarPainting.BandPainter.DrawToolSeparator(theGraphics, tool, bar); return;
					case ToolbarStyles.Office2000: ToolbarPainting.Office2000Painter.DrawBandSeparator(theGraphics, tool, bar); return;
					case ToolbarStyles.Office2003: ToolbarPainting.Office2003Painter.DrawToolSeparator(theGraphics, tool, bar); return;
					case ToolbarStyles.IE: ToolbarPainting.IEPainter.PaintToolSeparator(theGraphics, tool, bar); return;
				}
			}
			else {
				switch (bar.ToolbarStyle) {
					default: return;
					case ToolbarStyles.OfficeXP: ToolbarPainting.BandPainter.DrawBandSeparator(theGraphics, tool, bar); return;
					case ToolbarStyles.Office2000: ToolbarPainting.Office2000Painter.DrawPopupSeparator(theGraphics, tool, bar); return;
					case ToolbarStyles.Office2003: ToolbarPainting.Office2003Painter.DrawToolPlaceholder(theGraphics, tool, bar); return;
					case ToolbarStyles.IE: ToolbarPainting.IEPainter.PaintPopupSeparator(theGraphics, tool, bar); return;
				}
			}
		}

		// because of the offset, we need to draw this separate
		internal static void DrawSeparator(Graphics theGraphics, Point pt, Tool tl, bool bHoriz) {
			// Nothing is drawn for a null tool or a tool without a band.
			if(tl == null)
				return;

			Band band = tl.ParentBand;

			if(band == null)
				return;

			Size size = Size.Empty;
			Rectangle rc;

			switch(band.UiToolbarManager.ToolbarStyle) {
                case ToolbarStyles.Office2003:
				case ToolbarStyles.OfficeXP:
					// A floating horizontal separator spans the band width minus 2, placed 2
					// pixels down. A vertical one runs the tool height minus 2, placed 2 pixels
					// right. A docked horizontal one spans the tool width minus 2. For a band that
					// is not a DockableBand the size stays empty and the fill is zero-sized.
					if(band is DockableBand) {
						if(((DockableBand)band).DockingArea == DockAreaTypes.Floating && bHoriz != false) {
							// separator
							size.Height = 1;
							size.Width = band.LengthHorizDisplay - 2;
							pt.Y += 2;
						}
						else if(bHoriz == false) {
							// separator
							size.Width = 1;
							size.Height = tl.Size.Height - 2;
							pt.X += 2;
						}
						else {
							// separator
							size.Height = 1;
							size.Width = tl.Size.Width - 2;
							pt.Y += 2;
						}
					}
					rc = Rectangle.Empty;
					rc.Location = pt;
					rc.Size = size;

					// set the brush to the color for office xp separator line.
					theGraphics.FillRectangle(new SolidBrush(band.UiToolbarManager.SeparatorColor), rc);
					break;
				// Every style other than Office2003 and OfficeXP falls through to the IE look.
				default:
				case ToolbarStyles.IE:
					// 3d line color (this solid separator will later draw the
					// highlighted lines under the border colors)
					if(band is DockableBand && ((DockableBand)band).DockingArea == DockAreaTypes.Floating) {
						if(bHoriz) {
							size.Height = 1;
							size.Width = ((DockableBand)band).HeightHorizDisplay - 4;
							pt.Y += 2;

							pt.Y += 1;
							rc = Rectangle.Empty;
							rc.Location = pt;
							rc.Size = size;

							theGraphics.FillRectangle(new SolidBrush(SystemColors.ControlDark), rc);
							pt.Y += 1;

							rc.Location = pt;
							theGraphics.FillRectangle(new SolidBrush(SystemColors.ControlLightLight), rc);
							return;
						}
					}

					// Horizontal lines are the tool width minus 4, starting 2 pixels right.
					// Vertical lines are the tool height minus 4; a 24-pixel tool gives 20-pixel
					// lines at pt.X+1 (dark) and pt.X+2 (white).
					if(bHoriz) {
						size.Height = 1;
						size.Width = tl.Size.Width - 4;
						pt.X += 2;

						pt.Y += 1;
						rc = Rectangle.Empty;
						rc.Location = pt;
						rc.Size = size;

						theGraphics.FillRectangle(new SolidBrush(SystemColors.ControlDark), rc);
						pt.Y += 1;

						rc.Location = pt;
						theGraphics.FillRectangle(new SolidBrush(SystemColors.ControlLightLight), rc);
					}
					else {
						// separator
						size.Width = 1;
						size.Height = tl.Size.Height - 4;
						pt.Y += 1;

						pt.X += 1;
						rc = Rectangle.Empty;
						rc.Location = pt;
						rc.Size = size;

						theGraphics.FillRectangle(new SolidBrush(SystemColors.ControlDark), rc);
						pt.X += 1;

						rc.Location = pt;
						theGraphics.FillRectangle(Brushes.White, rc);
					}
					break;
			}
		}
	}
}
