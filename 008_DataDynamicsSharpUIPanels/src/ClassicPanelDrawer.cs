/*
 * Paints a task bar's background and its groups in a flat style built from the panel style sheets
 * and system colors. Both paint methods force the Disabled state when the owning task bar is
 * disabled and pick a UiStyle from the sheet for that state. They then draw through Drawing
 * helpers that all share this drawer's one GDIObjectCache. DrawGroup paints the group body first.
 * Then, only when the header is shown and meets the clip rectangle, it paints the header, the
 * expand or collapse button, the close button, the text, the image and the focus rectangle, in
 * that order so later parts land on top. Styles are cloned before they are changed, so the sheet's
 * own styles keep their settings.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using StringFormat = System.Drawing.StringFormat;
using BorderStyle = DataDynamics.Shared.BorderStyle;

namespace DataDynamics.SharpUI.Panels
{
	#region Class ClassicPanelDrawer

	internal class ClassicPanelDrawer : ITaskBarPainter
	{
		private UiTaskBar _taskBar;
		/// <summary>
		/// Handed to every Drawing helper this drawer creates, so all paint calls go through the
		/// same cache.
		/// </summary>
		private GDIObjectCache _gdiCache;

		internal ClassicPanelDrawer(UiTaskBar taskBar)
		{			
			_taskBar = taskBar;
			_gdiCache = new GDIObjectCache();
		}

		public void DrawBackground(Graphics g, Rectangle rc,
			string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			// A disabled task bar overrides whatever state the caller passed in.
			if (!_taskBar.Enabled)
			{
				drawState = DrawState.Disabled;
			}

			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			// Empty colors fall back: the back color to the window color and the fore color to the
			// task bar's ForeColor, which then also colors the border drawn below.
			Color clrBack = style.BackColor == Color.Empty ? SystemColors.Window : style.BackColor;
			Color clrFore = style.ForeColor == Color.Empty ? _taskBar.ForeColor : style.ForeColor;
			// The plain fill gives a known base under the style's own background, which is drawn
			// over it next.
			using (SolidBrush backBrush = new SolidBrush(clrBack))
				g.FillRectangle(backBrush, rc);

			Drawing dr = new Drawing(_gdiCache);

			dr.DrawBackground(g, style, rc);

			//Override Style for drawing solid border
			UiStyle styleCopy = (UiStyle) style.Clone();
			// The border is forced to one solid pixel in the fore color, whatever the sheet says.
			// Changing the clone leaves the sheet's style as it was.
			styleCopy.Border.Width = 1;
			styleCopy.Border.Style = BorderStyle.Solid;
			styleCopy.Border.Color = clrFore;

			dr.DrawBorders(g, styleCopy, rc);
		} //func DrawBackground()

		public void DrawGroup(Graphics g, UiTaskBarGroup group, Rectangle rc, UiPanelStyle styleSheet, 
			UiPanelStyle buttonStyleSheet, DrawState drawState, Rectangle rcClip)
		{
			if (!_taskBar.Enabled)
			{
				drawState = DrawState.Disabled;
			}

			UiStyle gs = TabPainter.SelectStyle(styleSheet, drawState);
			UiStyle bs = TabPainter.SelectStyle(buttonStyleSheet, drawState);
			Drawing dr = new Drawing(_gdiCache);

			// Special groups take the active caption colors and the others take the control
			// colors. The same choice is made again for the header.
			Color back = (group.Special) ? SystemColors.ActiveCaption : SystemColors.Control;
			Color fore = (group.Special) ? SystemColors.ActiveCaptionText : SystemColors.ControlText;

			//style for clearing area under header
			UiStyle clearStyle = (UiStyle)gs.Clone();
			// A solid fill in the back color is laid under the group style's own background, which
			// is drawn over it just after.
			clearStyle.BackColor = back;
			clearStyle.BackOptions.Style = FillStyle.Solid;

			// Clear the area under header
			dr.DrawBackground(g, clearStyle, group.ClientBounds);
			clearStyle.Dispose();

			dr.DrawBackground(g, gs, group.ClientBounds);
			dr.DrawBorders(g, gs, group.ClientBounds);

			// Header parts are skipped when the header is hidden or lies outside the clip
			// rectangle, so a repaint of the body alone leaves the header untouched.
			if (group.ShowHeader && rcClip.IntersectsWith(group.HeaderBounds))
			{
				back = (group.Special) ? SystemColors.ActiveCaption : SystemColors.Control;
				fore = (group.Special) ? SystemColors.ActiveCaptionText : SystemColors.ControlText;

				//style for header
				UiStyle styleCopy = (UiStyle)gs.Clone();
				styleCopy.BackColor = back;
				styleCopy.BackOptions.Style = FillStyle.Solid;
				styleCopy.ForeColor = fore;

				dr.DrawBackground(g, styleCopy, group.HeaderBounds);
				styleCopy.Dispose();

				dr.DrawBackground(g, gs, group.HeaderBounds);
				dr.DrawBorders(g, gs, group.HeaderBounds);

				// An expanded group shows an up chevron and a collapsed one a down chevron. A task
				// bar image for the current state replaces the whole drawn glyph.
				if (group.AllowExpandCollapse && group.ShowExpandCollapseButton)
				{
					if (group.Expanded)
					{
						Image img = _taskBar.GetExpandImage(drawState);
						if (img != null)
						{
							g.DrawImageUnscaled(img, group.ButtonBounds);
						}
						else
						{
							// Fallback button: a solid back fill, then the button style's
							// background, with a border in the back color only while hovered or
							// pressed.
							UiStyle bsCopy = (UiStyle)bs.Clone();
							bsCopy.Border.Style = BorderStyle.Custom;
							bsCopy.Border.Width = 1;
							bsCopy.Border.Color = back;
							bsCopy.BackColor= back;
							bsCopy.BackOptions.Style = FillStyle.Solid;

							dr.DrawBackground(g, bsCopy, group.ButtonBounds);

							dr.DrawBackground(g, bs, group.ButtonBounds);

							if (drawState == DrawState.Hovered ||
								drawState == DrawState.Pressed)
							{
								dr.DrawBorders(g, bsCopy, group.ButtonBounds);
							}

							ArrowGlyphs.DrawUpChevron(g, group.ButtonBounds, fore);
							bsCopy.Dispose();
						}
					}
					else
					{
						Image img = _taskBar.GetCollapseImage(drawState);
						if (img != null)
						{
							g.DrawImageUnscaled(img, group.ButtonBounds);
						}
						else
						{
							UiStyle bsCopy = (UiStyle)bs.Clone();
							bsCopy.Border.Style = BorderStyle.Custom;
							bsCopy.Border.Width = 1;
							bsCopy.Border.Color = back;
							bsCopy.BackColor= back;
							bsCopy.BackOptions.Style = FillStyle.Solid;

							dr.DrawBackground(g, bsCopy, group.ButtonBounds);

							dr.DrawBackground(g, bs, group.ButtonBounds);

							if (drawState == DrawState.Hovered ||
								drawState == DrawState.Pressed)
							{
								dr.DrawBorders(g, bsCopy, group.ButtonBounds);
							}

							ArrowGlyphs.DrawDownChevron(g, group.ButtonBounds, fore);
							bsCopy.Dispose();
						}
					}
				}

				if (group.ShowCloseButton)
				{
					// The close button uses its own draw state rather than drawState, so it can be
					// highlighted apart from the header and is not forced to Disabled.
					UiStyle cs = TabPainter.SelectStyle(buttonStyleSheet, group.CloseButtonDrawState);
					UiStyle bsCopy = (UiStyle)cs.Clone();
					bsCopy.Border.Style = BorderStyle.Custom;
					bsCopy.Border.Width = 1;
					bsCopy.Border.Color = back;
					bsCopy.BackColor= back;
					bsCopy.BackOptions.Style = FillStyle.Solid;

					dr.DrawBackground(g, bsCopy, group.CloseButtonBounds);
					
					dr.DrawBackground(g, cs, group.CloseButtonBounds);

					if (group.CloseButtonDrawState == DrawState.Hovered ||
						group.CloseButtonDrawState == DrawState.Pressed)
					{
						dr.DrawBorders(g, bsCopy, group.CloseButtonBounds);
					}

					ArrowGlyphs.DrawCloseXRaised(g, group.CloseButtonBounds, fore, cs);
					bsCopy.Dispose();
					cs.Dispose();
				}

				if ((group.Text != null) && (group.Text.Length > 0))
				{
					// Font order: the style's FontData when set and convertible, otherwise the
					// task bar font. In both cases it is made bold if it is not already.
					Font font = _taskBar.Font;
					if (gs.FontData != null)
						font = TabPainter.ToFont(gs.FontData);
					if (font == null)
						font = _taskBar.Font;
					if (!font.Bold)
						font = new Font(font, FontStyle.Bold);

					using (SolidBrush textBrush = new SolidBrush(fore))
						g.DrawString(group.Text, font, textBrush, group.TextBounds);
				}

				if (group.Image != null)
				{
					g.DrawImageUnscaled(group.Image, group.ImageBounds);
				}

				if (group == _taskBar.FocusedGroup && _taskBar.Focused)
				{
					// Inflate(-2, -1) and then Y + 1 turn a header at (0,0,200,25) into
					// (2,2,196,23), a dotted rectangle set just inside the header.
					Rectangle focusRect = group.HeaderBounds;
					focusRect.Inflate(-2, -1);
					focusRect.Y += 1;
					ControlPaint.DrawBorder(g, focusRect, SystemColors.ControlText, ButtonBorderStyle.Dotted);
				}
			} //if header
		} //func DrawGroup()
	} //class ClassicPanelDrawer

	#endregion
} //namespace DataDynamics.SharpUI.Panels
