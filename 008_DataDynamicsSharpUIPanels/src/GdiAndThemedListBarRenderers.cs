/*
 * Two painters for a list bar control, each drawing the control's background and one group header
 * at a time. The GDI painter picks a style for the draw state, forcing Disabled while the owner is
 * disabled. It falls back to the owner's colors wherever the style leaves a color empty, then
 * draws fills and borders through Drawing objects built on one shared cache. The themed painter
 * hands the background and header button to XPThemes with the owner's window handle, then draws
 * text, image and focus cue with plain GDI+. Both draw a dotted focus border only while the owner
 * has focus and the group is its focused group.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;

using BorderStyle = DataDynamics.Shared.BorderStyle;

namespace DataDynamics.SharpUI.Panels
{
	#region GdiListBarRenderer
	internal class GdiListBarRenderer : IListBarPainter
	{
		internal GdiListBarRenderer(UiListBar listbar)
		{
			_owner = listbar;
			_cache = new GDIObjectCache();
		}
		#region IListBarPainter Members
		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			if(!_owner.Enabled)
				drawState = DrawState.Disabled;

			UiStyle ss = TabPainter.SelectStyle(styleSheet, drawState);
			// An empty style color means "inherit", so the owner's own colors fill in, as in the
			// group painter.
			Color backColor = (ss.BackColor == Color.Empty ? _owner.BackColor : ss.BackColor);
			Color foreColor = (ss.ForeColor == Color.Empty ? _owner.ForeColor : ss.ForeColor);
			using (SolidBrush backBrush = new SolidBrush(backColor))
				g.FillRectangle(backBrush, rc);

			Drawing d = new Drawing(_cache);
			d.DrawBackground(g, ss, rc);

			// The outline is a one-pixel single border in the fore color, drawn from a clone of
			// the selected style that is disposed straight after.
			UiStyle srb = (UiStyle)ss.Clone();
			srb.Border.Width = 1;
			srb.Border.Color = foreColor;
			srb.Border.Style = BorderStyle.Single;
			d.DrawBorders(g, srb, rc);
			srb.Dispose();

			return;
		}

		public void DrawGroup(Graphics g, UiListBarGroup group, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip)
		{
			if(!_owner.Enabled)
				drawState = DrawState.Disabled;

			UiStyle ss = TabPainter.SelectStyle(styleSheet, drawState);
			Drawing d = new Drawing(_cache);
			Color backColor = (ss.BackColor == Color.Empty ? _owner.BackColor : ss.BackColor);
			Color foreColor = (ss.ForeColor == Color.Empty ? _owner.ForeColor : ss.ForeColor);
			// Writes the owner's fore color into a copy of the selected style when the style had
			// none, so the text drawn later gets a color.
			if(foreColor == _owner.ForeColor)
			{
				ss = (UiStyle)ss.Clone();
				ss.ForeColor = foreColor;
			}

			Color innerTopLeftColor, outerTopLeftColor, bottomRightColor;
			// Normal and Hot, and any other value through default, get a raised bevel: light
			// top-left and dark bottom-right. Selected swaps the shades to look pressed, and
			// Disabled uses one light shade for a flat edge.
			switch(drawState)
			{
				default:
				case DrawState.Hot:
				case DrawState.Normal:
					innerTopLeftColor = ControlPaint.LightLight(backColor);
					outerTopLeftColor = ControlPaint.Light(backColor);
					bottomRightColor = ControlPaint.Dark(backColor);
					break;
				case DrawState.Selected:
					innerTopLeftColor = ControlPaint.DarkDark(backColor);
					outerTopLeftColor = ControlPaint.Dark(backColor);
					bottomRightColor = ControlPaint.Light(backColor);
					break;
				case DrawState.Disabled:
					innerTopLeftColor = ControlPaint.Light(backColor);
					outerTopLeftColor = ControlPaint.Light(backColor);
					bottomRightColor = ControlPaint.Light(backColor);
					break;
			}

			# region body

			// A header outside the clip rectangle is skipped entirely, and so is its focus cue.
			if(rcClip.IntersectsWith(group.HeaderBounds))
			{
				UiStyle sh = ss.Clone() as UiStyle;
				sh.BackColor = backColor;
				sh.BackOptions.Style = FillStyle.HorizontalGradient;
				sh.Border.Style = BorderStyle.Single;

				// The header is filled twice: first as a horizontal gradient from the back color,
				// then with the selected style painted over it.
				d.DrawBackground(g, sh, group.HeaderBounds);
				d.DrawBackground(g, ss, group.HeaderBounds);

				Rectangle rcb = group.HeaderBounds;
				if(drawState == DrawState.Disabled)
				{
					sh.Border.Width = 1;
					sh.Border.Color = innerTopLeftColor;

					sh.BorderBottom.Color = bottomRightColor;
					sh.BorderRight.Color = bottomRightColor;
					d.DrawBorders(g, sh, rcb);
				}
				else
				{
					// Two passes make the bevel. A two-pixel pass draws the outer shade, with
					// bottom and right set to the back color. A one-pixel pass then draws the
					// inner shade, with bottom and right in the dark shade.
					sh.Border.Width = 2;
					sh.Border.Color = outerTopLeftColor;

					sh.BorderBottom.Color = backColor;
					sh.BorderRight.Color = backColor;
					d.DrawBorders(g, sh, rcb);

					sh.Border.Width = 1;
					sh.Border.Color = innerTopLeftColor;

					sh.BorderBottom.Color = bottomRightColor;
					sh.BorderRight.Color = bottomRightColor;
					d.DrawBorders(g, sh, rcb);
				}

				if(group.Text != null && group.Text.Length > 0)
					d.DrawText(g, ss, group.TextBounds, group.Text, _owner.Orientation == ButtonBarOrientation.Horizontal);

				if(group.Image != null)
					g.DrawImageUnscaled(group.Image, group.ImageBounds);

				// The focus border uses the rectangle passed in by the caller, not the header
				// bounds.
				if(_owner.Focused && group == _owner.FocusedGroup)
					ControlPaint.DrawBorder(g, rc, SystemColors.ControlText, ButtonBorderStyle.Dotted);

				sh.Dispose();
			}

			# endregion
		}
		#endregion

		# region Misc

		private UiListBar _owner;
		/// <summary>
		/// A single cache is kept per renderer and shared by every Drawing created in each call.
		/// </summary>
		private GDIObjectCache _cache;

		# endregion	
	}

	#endregion

	#region ThemedListBarRenderer
	internal class ThemedListBarRenderer : IListBarPainter
	{
		internal ThemedListBarRenderer(UiListBar listbar)
		{
			_owner = listbar;
		}

		# region Misc

		private UiListBar _owner;
		private XPThemes xp = new XPThemes();

		# endregion

		#region IListBarPainter Members
		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			// The style sheet, text and draw state are ignored here; the pane is always drawn in
			// its normal state.
			xp.DrawExplorerBar(_owner.Handle, g, rc, NativeMethods.ExplorerBarPart.BackgroundPane,
				NativeMethods.ExplorerBarState.Normal);
		}

		public void DrawGroup(Graphics g, UiListBarGroup group, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip)
		{
			if(!_owner.Enabled)
				drawState = DrawState.Disabled;

			NativeMethods.ButtonState st = NativeMethods.ButtonState.Normal;
			UiStyle ss = TabPainter.SelectStyle(styleSheet, drawState);
			UiStyleInfo ssi = new UiStyleInfo(ss);
			// The caller's rectangle is replaced by the header bounds, so the button and the focus
			// border follow the header.
			rc = group.HeaderBounds;
			ssi.GetContentRectangle(Rectangle.Inflate(rc, -2, -2));

			// Selected maps to a pushed button. Any state not listed keeps Normal.
			switch(drawState)
			{
				case DrawState.Disabled:
					st = NativeMethods.ButtonState.Disabled;
					break;
				case DrawState.Normal:
					st = NativeMethods.ButtonState.Normal;
					break;
				case DrawState.Hot:
					st = NativeMethods.ButtonState.Hot;
					break;
				case DrawState.Selected:
					st = NativeMethods.ButtonState.Pushed;
					break;
			}
			xp.DrawButton(_owner.Handle, g, rc, st);

			// The focus border sits 3 px inside the button on each side; for example, a 100x24
			// header gives 94x18.
			rc.Inflate(-3, -3);

			// Font and text color come from the owner, never from the style sheet.
			Font f = _owner.Font;
			Color clr = _owner.ForeColor;
			SolidBrush br = new SolidBrush(clr);
			StringFormat sf = new StringFormat();
			// A horizontal bar draws its group text vertically, right to left.
			if(_owner.Orientation == ButtonBarOrientation.Horizontal)
				sf.FormatFlags |= StringFormatFlags.DirectionRightToLeft | StringFormatFlags.DirectionVertical;

			g.DrawString(group.Text, f, br, group.TextBounds, sf);
			br.Dispose();
			sf.Dispose();

			if(group.Image != null)
				g.DrawImageUnscaled(group.Image, group.ImageBounds);

			if(_owner.Focused && group == _owner.FocusedGroup)
				ControlPaint.DrawBorder(g, rc, SystemColors.ControlText, ButtonBorderStyle.Dotted);
		}
		#endregion
	}
	#endregion
}
