using System.Drawing;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	#region BorderedItemsPanel
	/// <summary>
	/// Etched theme: items and scroll buttons get 1-pixel two-tone borders that look raised or
	/// sunk, derived from the back colour.
	/// </summary>
	internal class BorderedItemsPanel : IPanelPainter
	{
		#region Fields
		private UiItemsView _itemsView;
		private GDIObjectCache _cache;

		#endregion

		#region Constructors and Destructors

		internal BorderedItemsPanel(UiItemsView itemsView)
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

			// Fill the background with the back color.
			Color backColor = (style.BackColor == Color.Empty) ? _itemsView.BackColor : style.BackColor;
			// The default control colour is swapped for a lightened version of its darkened form,
			// so the etched shades stay visible against it.
			if (backColor == Control.DefaultBackColor)
				backColor = ControlPaint.Light (ControlPaint.Dark (backColor));

			g.FillRectangle(new SolidBrush(backColor), rc);


			// Draws the border, as defined in the BorderStyle property.
			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawBorders(g, style, rc);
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

			// Initialize the color values.
			Drawing drawing = new Drawing(_cache);
			Color backColor = (style.BackColor == Color.Empty) ? _itemsView.BackColor : style.BackColor;
			// This uses the same substitution as the panel background, so item fills match the
			// panel behind them.
			if (backColor == Control.DefaultBackColor)
				backColor = ControlPaint.Light (ControlPaint.Dark (backColor));
			Color foreColor = (style.ForeColor == Color.Empty) ? _itemsView.ForeColor : style.ForeColor;
			if (foreColor == _itemsView.ForeColor)
				style.ForeColor = _itemsView.ForeColor;

			// Determine how the text is to be drawn.
			bool drawText = !(_itemsView.ItemDisplay == DisplayStyle.ImageOnly);
			bool drawImage = !(_itemsView.ItemDisplay == DisplayStyle.TextOnly);

			// Draw the item highlight rectangle if it exists.
			if (!item.HighlightBounds.IsEmpty)
			{
				// The clone takes the computed back colour as a solid fill, then the style's own
				// background is laid over it.
				UiStyle tStyle = style.Clone() as UiStyle;
				tStyle.BackColor = backColor;
				tStyle.BackOptions.Style = FillStyle.Default;
				drawing.DrawBackground(g, tStyle, item.HighlightBounds);
				drawing.DrawBackground(g, style, item.HighlightBounds);

				// Sunken wins over Hot: a dark top-left and back-coloured bottom-right look
				// pressed, while Hot reverses the pair to look raised.
				if (sunken)
				{
					tStyle.Border.Width = 1;
					tStyle.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
					// Setting Border.Color first and then BorderBottom and BorderRight overrides
					// only those two sides, leaving top and left dark.
					tStyle.Border.Color = ControlPaint.DarkDark (ControlPaint.Dark (backColor));
					tStyle.BorderBottom.Color = backColor;
					tStyle.BorderRight.Color = backColor;
					drawing.DrawBorders(g, tStyle, item.HighlightBounds);
				}
				else if (drawState == DrawState.Hot)
				{
					tStyle.Border.Width = 1;
					tStyle.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
					tStyle.Border.Color = backColor;
					tStyle.BorderBottom.Color = ControlPaint.DarkDark (ControlPaint.Dark (backColor));
					tStyle.BorderRight.Color = ControlPaint.DarkDark (ControlPaint.Dark (backColor));
					drawing.DrawBorders(g, tStyle, item.HighlightBounds);
				}
				// Normal and disabled items that are not sunken get no border at all.
				tStyle.Dispose();
			}

			// Draw the item text
			if (drawText && item.Text != null && item.Text.Length > 0)
			{
				Font font = (style.FontData == null) ? _itemsView.Font : TabPainter.ToFont(style.FontData);
				if (font == null) font = _itemsView.Font;
				StringFormat sf = new StringFormat();
				if (!_itemsView.WrapText && style.TextFormat.WordWrap == WordWrapping.Default)
					sf.FormatFlags |= StringFormatFlags.NoWrap;
				switch (_itemsView.ItemAlignment)
				{
					case AlignType.Center:
						sf.Alignment = StringAlignment.Center;
						break;
					case AlignType.Far:
						sf.Alignment = StringAlignment.Far;
						break;
				}
				Rectangle textBounds = item.TextBounds;
				if (sunken)
					textBounds.Offset(1, 1);
				g.DrawString(item.Text, font, new SolidBrush(foreColor), textBounds, sf);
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

			Color foreColor = (style.ForeColor.IsEmpty) ? _itemsView.ForeColor : style.ForeColor;
			// Black is only a starting value; every state in the switch replaces it.
			Color borderColor = Color.Black;
			Color bottomBorderColor = Color.Black;
			Color backColor = (style.BackColor.IsEmpty) ? _itemsView.BackColor : style.BackColor;

			// Normal and Hot share one raised look; Pushed swaps the light and dark edges;
			// Disabled keeps the raised edges but greys the arrow to a darkened back colour.
			switch (drawState)
			{
				case DrawState.Disabled:
					borderColor = ControlPaint.LightLight (backColor);
					bottomBorderColor = ControlPaint.Light (ControlPaint.Dark (backColor));
					foreColor = ControlPaint.Dark (backColor);
					break;

				case DrawState.Normal:
				case DrawState.Hot:
					borderColor = ControlPaint.LightLight (backColor);
					bottomBorderColor = ControlPaint.Light (ControlPaint.Dark (backColor));
					break;

				case DrawState.Pushed:
					borderColor = ControlPaint.Light (ControlPaint.Dark (backColor));
					bottomBorderColor = ControlPaint.LightLight (backColor);
					break;
			}

			UiStyle bs = style.Clone() as UiStyle;
			bs.BackColor = backColor;
			bs.BackOptions.Style = FillStyle.Default;
			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, bs, rc);
			drawing.DrawBackground(g, style, rc);
			bs.Border.Width = 1;
			bs.Border.Color = borderColor;
			bs.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
			// Bottom and right share one colour and top and left the other, which gives the etched
			// bevel.
			bs.BorderBottom.Color = bottomBorderColor;
			bs.BorderRight.Color = bottomBorderColor;
			drawing.DrawBorders(g, bs, rc);
			bs.Dispose();
			// The arrow is drawn last so neither the fill nor the border covers it.
			ArrowGlyphs.DrawDownArrow(g, rc, foreColor, style);
		}

		/// <summary>
		/// Draws the up scroll button.
		/// </summary>
		public void DrawUpScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			// Get the base style from the style sheet and state.
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color foreColor = (style.ForeColor.IsEmpty) ? _itemsView.ForeColor : style.ForeColor;
			Color borderColor = Color.Black;
			Color bottomBorderColor = Color.Black;
			Color backColor = (style.BackColor.IsEmpty) ? _itemsView.BackColor : style.BackColor;

			switch (drawState)
			{
				case DrawState.Disabled:
					borderColor = ControlPaint.LightLight (backColor);
					bottomBorderColor = ControlPaint.Light (ControlPaint.Dark (backColor));
					foreColor = ControlPaint.Dark (backColor);
					break;

				case DrawState.Normal:
				case DrawState.Hot:
					borderColor = ControlPaint.LightLight (backColor);
					bottomBorderColor = ControlPaint.Light (ControlPaint.Dark (backColor));
					break;

				case DrawState.Pushed:
					borderColor = ControlPaint.Light (ControlPaint.Dark (backColor));
					bottomBorderColor = ControlPaint.LightLight (backColor);
					break;
			}

			UiStyle bs = style.Clone() as UiStyle;
			bs.BackColor = backColor;
			bs.BackOptions.Style = FillStyle.Default;
			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, bs, rc);
			drawing.DrawBackground(g, style, rc);

			bs.Border.Width = 1;
			bs.Border.Color = borderColor;
			bs.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
			bs.BorderBottom.Color = bottomBorderColor;
			bs.BorderRight.Color = bottomBorderColor;
			drawing.DrawBorders(g, bs, rc);
			bs.Dispose();
			ArrowGlyphs.DrawUpArrow(g, rc, foreColor, style);
		}
		#endregion
		#endregion
	}
	#endregion
}
