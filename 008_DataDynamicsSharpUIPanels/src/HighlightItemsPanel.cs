using System.Drawing;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	#region HighlightItemsPanel
	/// <summary>
	/// Highlight theme: hot, pushed and selected items get a fill blended from the system highlight
	/// colour with a solid highlight-coloured border.
	/// </summary>
	internal class HighlightItemsPanel : IPanelPainter
	{
		#region Fields
		private UiItemsView _itemsView;
		private GDIObjectCache _cache;
		private Color _hot;
		private Color _pushed;
		#endregion

		#region Constructors and Destructors

		internal HighlightItemsPanel(UiItemsView itemsView)
		{
			_itemsView = itemsView;
			_cache = new GDIObjectCache();
			// The blend colours are taken once at construction, so later system colour changes are
			// not picked up by this instance.
			InitColors();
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
			// This solid fill goes under the style's own background so a style without a fill
			// still shows the effective back colour.
			using (SolidBrush backBrush = new SolidBrush(backColor))
				g.FillRectangle(backBrush, rc);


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
			Color foreColor = (style.ForeColor == Color.Empty) ? _itemsView.ForeColor : style.ForeColor;
			// The view fore colour is written back only when the style already holds its own
			// colour, so an empty style colour keeps following the view.
			if (foreColor == _itemsView.ForeColor && style.ForeColor != Color.Empty)
				style.ForeColor = _itemsView.ForeColor;

			// Determine how the text is to be drawn.
			bool drawText = !(_itemsView.ItemDisplay == DisplayStyle.ImageOnly);
			bool drawImage = !(_itemsView.ItemDisplay == DisplayStyle.TextOnly);

			// Determine if the highlight fill should be used.
			bool useFill = (drawState == DrawState.Pushed
				|| drawState == DrawState.Hot
				|| item.Selected);

			// Draw the item highlight rectangle if it exists.
			if (!item.HighlightBounds.IsEmpty)
			{
				// The clone lets the base and highlight fills, and the border, change colours
				// without touching the shared style sheet style.
				UiStyle tStyle = style.Clone() as UiStyle;
				tStyle.BackColor = backColor;
				tStyle.BackOptions.Style = FillStyle.Default;
				drawing.DrawBackground(g, tStyle, item.HighlightBounds);
				if (useFill)
				{
					// Hot takes the lighter blend; pushed and selected-but-not-hot items take the
					// stronger one.
					if (drawState == DrawState.Hot)
						tStyle.BackColor = _hot;
					else
						tStyle.BackColor = _pushed;
					drawing.DrawBackground(g, tStyle, item.HighlightBounds);
				}
				else
					drawing.DrawBackground(g, style, item.HighlightBounds);
				// The highlight border is drawn only together with the fill, after it, so the fill
				// cannot cover it.
				if (useFill)
				{
					tStyle.Border.Width = 1;
					tStyle.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
					tStyle.Border.Color = SystemColors.Highlight;
					drawing.DrawBorders(g, tStyle, item.HighlightBounds);
				}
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
				using (SolidBrush textBrush = new SolidBrush(foreColor))
					g.DrawString(item.Text, font, textBrush, textBounds, sf);
				sf.Dispose();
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

			Color foreColor = _itemsView.ForeColor;
			Color backColor = _itemsView.BackColor;

			// Every branch keeps the view fore colour; only the back colour varies: darker when
			// hot, lighter when pushed, unchanged otherwise.
			switch (drawState)
			{
				case DrawState.Disabled:
					foreColor = _itemsView.ForeColor;
					backColor = _itemsView.BackColor;
					break;

				default:
				case DrawState.Normal:
					foreColor = _itemsView.ForeColor;
					backColor = _itemsView.BackColor;
					break;

				case DrawState.Hot:
					foreColor = _itemsView.ForeColor;
					backColor = ControlPaint.Dark(_itemsView.BackColor);
					break;

				case DrawState.Pushed:
					foreColor = _itemsView.ForeColor;
					backColor = ControlPaint.Light(_itemsView.BackColor);
					break;
			}

			// A back colour set in the style overrides the state-derived one, so hot and pushed
			// shading only shows when the style leaves it empty.
			Color fillColor = (style.BackColor == Color.Empty) ? backColor : style.BackColor;

			UiStyle bs = style.Clone() as UiStyle;
			bs.BackColor = fillColor;
			bs.BackOptions.Style = FillStyle.Default;
			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, bs, rc);
			drawing.DrawBackground(g, style, rc);

			// The border is drawn in the fore colour at 1 pixel regardless of the style's own
			// border settings.
			bs.Border.Width = 1;
			bs.Border.Color = foreColor;
			bs.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
			drawing.DrawBorders(g, bs, rc);
			// The arrow takes the style fore colour when set, else the state-derived one.
			ArrowGlyphs.DrawDownArrow(g, rc,
				((style.ForeColor == Color.Empty) ? foreColor : style.ForeColor), style);
			// The clone is disposed only after its border has been drawn, since it carries the
			// border settings.
			bs.Dispose();
		}

		/// <summary>
		/// Draws the up scroll button.
		/// </summary>
		public void DrawUpScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
		{
			// Get the base style from the style sheet and state.
			UiStyle style = TabPainter.SelectStyle(styleSheet, drawState);

			Color foreColor = _itemsView.ForeColor;
			Color backColor = _itemsView.BackColor;
			switch (drawState)
			{
				case DrawState.Disabled:
					foreColor = _itemsView.ForeColor;
					backColor = _itemsView.BackColor;
					break;

				default:
				case DrawState.Normal:
					foreColor = _itemsView.ForeColor;
					backColor = _itemsView.BackColor;
					break;

				case DrawState.Hot:
					foreColor = _itemsView.ForeColor;
					backColor = ControlPaint.Dark(_itemsView.BackColor);
					break;

				case DrawState.Pushed:
					foreColor = _itemsView.ForeColor;
					backColor = ControlPaint.Light(_itemsView.BackColor);
					break;
			}

			Color fillColor = (style.BackColor == Color.Empty) ? backColor : style.BackColor;
			UiStyle bs = style.Clone() as UiStyle;
			bs.BackColor = fillColor;
			bs.BackOptions.Style = FillStyle.Default;
			Drawing drawing = new Drawing(_cache);
			drawing.DrawBackground(g, bs, rc);
			UiStyleInfo clientStyle = new UiStyleInfo(style);
			clientStyle.GetContentRectangle(rc);
			drawing.DrawBackground(g, style, rc);

			// Draw the border.
			bs.Border.Width = 1;
			bs.Border.Color = foreColor;
			bs.Border.Style = DataDynamics.Shared.BorderStyle.Solid;
			drawing.DrawBorders(g, bs, rc);
			ArrowGlyphs.DrawUpArrow(g, rc,
				((style.ForeColor == Color.Empty) ? foreColor : style.ForeColor), style);
			bs.Dispose();
		}

		/// <summary>
		/// The blend weights 76 and 128 set how strongly the highlight colour is mixed with the
		/// window colour for hot and pushed fills.
		/// </summary>
		private void InitColors()
		{
			_hot = ColorHelper.BlendColors(SystemColors.Highlight, SystemColors.Window, 76);
			_pushed = ColorHelper.BlendColors(SystemColors.Highlight, SystemColors.Window, 128);
		}
		#endregion
		#endregion
	}
	#endregion
}
