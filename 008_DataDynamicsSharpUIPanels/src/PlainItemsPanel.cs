using System.Drawing;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;


namespace DataDynamics.SharpUI.Panels
{
	#region PlainItemsPanel
	/// <summary>
	/// Plain theme: items get the style sheet's own background and border, with no theme colours of
	/// its own added.
	/// </summary>
	internal class PlainItemsPanel : IPanelPainter
	{
		#region Fields
		private UiItemsView _itemsView;
		private GDIObjectCache _cache;

		#endregion

		#region Constructors and Destructors

		/// <summary>
		/// The cache is per painter instance, so each view owns its own pooled GDI objects.
		/// </summary>
		internal PlainItemsPanel(UiItemsView itemsView)
		{
			_itemsView = itemsView;
			_cache = new GDIObjectCache();
		}

		#endregion


		#region Interface implementations

		#region IPanelPainter
		/// <summary>
		/// Draws the background of the tool strip.
		/// </summary>
		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			// Check the basics of the drawing state to ensure correct drawing.
			if (!_itemsView.Enabled)
				drawState = DrawState.Disabled;

			// Get the base style from the style sheet and state.
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			// Draw the background and the border.
			Drawing drawing = new Drawing(_cache);
			UiStyleInfo clientStyle = new UiStyleInfo(style);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawBorders(g, style, rc);
			drawing.DrawForeground(g, style, rc);
		}

		/// <summary>
		/// Draws all of the items in the tool strip.
		/// </summary>
		public void DrawItems(Graphics g, Rectangle rc, UiItem item, UiPanelStyle styleSheet, DrawState drawState)
		{
			// Some convenience bools.
			bool sunken = _itemsView.SunkenImageText &&
				(drawState == DrawState.Pushed || item.Selected);

			// Check the basics of the drawing state to ensure correct drawing.
			if (!_itemsView.Enabled || !item.Enabled)
				drawState = DrawState.Disabled;

			// Get the base style from the style sheet and state.
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			// Determine how the text is to be drawn.
			bool drawText = !(_itemsView.ItemDisplay == DisplayStyle.ImageOnly);
			bool drawImage = !(_itemsView.ItemDisplay == DisplayStyle.TextOnly);

			// Draw the item highlight rectangle if it exists.
			Drawing drawing = new Drawing(_cache);
			UiStyleInfo clientStyle = new UiStyleInfo(style);
			// An empty highlight rectangle skips the fill and border, but the focus cue below
			// still uses it.
			if (!item.HighlightBounds.IsEmpty)
			{
				drawing.DrawBackground(g, style, item.HighlightBounds);
				drawing.DrawBorders(g, style, item.HighlightBounds);
			}

			// Draw the item text.
			if (drawText)
			{
				// A style font takes precedence; the view font is the fallback both when the style
				// has no font data and when conversion yields null.
				Font font = (style.FontData == null) ? _itemsView.Font : TabPainter.ToFont(style.FontData);
				if (font == null) font = _itemsView.Font;
				StringFormat sf = new StringFormat();
				// NoWrap is set only when the view disallows wrapping and the style leaves
				// wrapping at its default, so an explicit style setting wins.
				if (!_itemsView.WrapText && style.TextFormat.WordWrap == WordWrapping.Default)
					sf.FormatFlags |= StringFormatFlags.NoWrap;
				// Near alignment is the StringFormat default, so only Center and Far need setting.
				switch (_itemsView.ItemAlignment)
				{
					case AlignType.Center:
						sf.Alignment = StringAlignment.Center;
						break;
					case AlignType.Far:
						sf.Alignment = StringAlignment.Far;
						break;
				}
				Brush brush = new SolidBrush((style.ForeColor.IsEmpty) ? _itemsView.ForeColor : style.ForeColor);
				Rectangle textBounds = item.TextBounds;
				// Offset(1, 1) shifts the text one pixel right and down, e.g. (10, 4) becomes (11,
				// 5), giving the pressed look.
				if (sunken)
					textBounds.Offset(1, 1);
				g.DrawString(item.Text, font, brush, textBounds, sf);
			}

			// Draw the item image.
			if (drawImage && item.Image != null)
			{
				Rectangle imageBounds = item.ImageBounds;
				if (sunken)
					imageBounds.Offset(1, 1);
				g.DrawImageUnscaled(item.Image, imageBounds);
			}

			// Draw indication that the item has focus, when the control has focus
			// and when the control has a focused member.
			if (item == _itemsView.FocusedItem && _itemsView.Focused)
			{
				Rectangle bounds = item.HighlightBounds;
				// Inflate(-2, 0) narrows the dotted focus frame by 2 pixels on each side, e.g.
				// width 100 becomes 96, and leaves height unchanged.
				bounds.Inflate(-2, 0);
				ControlPaint.DrawBorder(g, bounds, SystemColors.ControlText, ButtonBorderStyle.Dotted);
			}
		}

		/// <summary>
		/// Draws the down scroll button.
		/// </summary>
		public void DrawDownScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			// Get the base style from the style sheet and state.
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			// A clone is first filled with the view's solid back colour so that a partly
			// transparent or gradient style fill is laid over a known base rather than whatever
			// was painted before.
			UiStyle bs = style.Clone() as UiStyle;
			bs.BackColor = _itemsView.BackColor;
			bs.BackOptions.Style = FillStyle.Default;
			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, bs, rc);
			// The clone is disposed right after its fill, since only the original style is needed
			// for the remaining steps.
			bs.Dispose();
			drawing.DrawBackground(g, style, rc);
			drawing.DrawBorders(g, style, rc);
			Color foreColor = (!style.ForeColor.IsEmpty ? style.ForeColor : _itemsView.ForeColor);
			ArrowGlyphs.DrawDownArrow(g, rc, foreColor, style);
		}

		/// <summary>
		/// Draws the up scroll button.
		/// </summary>
		public void DrawUpScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			// Get the base style from the style sheet and state.
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);
			UiStyle bs = style.Clone() as UiStyle;
			bs.BackColor = _itemsView.BackColor;
			bs.BackOptions.Style = FillStyle.Default;
			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, bs, rc);
			bs.Dispose();
			drawing.DrawBackground(g, style, rc);
			drawing.DrawBorders(g, style, rc);
			Color foreColor = (!style.ForeColor.IsEmpty ? style.ForeColor : _itemsView.ForeColor);
			ArrowGlyphs.DrawUpArrow(g, rc, foreColor, style);
		}

		#endregion
		#endregion
	}
	#endregion
}
