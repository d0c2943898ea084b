/*
 * Paints a flat, modern look for an items view, following the same IPanelPainter flow as the
 * classic painter with different visual rules. A view left at the default control back colour is
 * painted with the system window colour. Items get a thin border in the view's back colour plus
 * underlined text instead of 3-D colour swaps. Scroll buttons get a 2-pixel and a 1-pixel raised
 * ring. Styles come from TabPainter.SelectStyle, with empty colours falling back to the view's.
 * Drawing runs through one GDIObjectCache, and edits go to disposable clones.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using DataDynamics.InternalClasses;
using CDS=DataDynamics.Shared;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Panels
{
	internal class ModernItemsPanel : IPanelPainter 
	{
		/// <summary>
		/// Source of colours, font, flags and focus on every call; set once, in the constructor.
		/// </summary>
		private UiItemsView iv;
		/// <summary>
		/// Shared by every Drawing instance this painter creates across calls.
		/// </summary>
		private GDIObjectCache cache;

		internal ModernItemsPanel(UiItemsView itemsView)
		{
			iv = itemsView;
			cache = new GDIObjectCache();

		}

		#region IPanelPainter Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
            if (!iv.Enabled) drawState = DrawState.Disable;
            CDS.UiStyle sts = TabPainter.SelectStyle(styleSheet,drawState);
			Color clrBack = sts.BackColor==Color.Empty? iv.BackColor:sts.BackColor;
            // An exact match with Control.DefaultBackColor is swapped for SystemColors.Window, so
            // a view still on the default colour paints with the window colour.
            if (clrBack == Control.DefaultBackColor)
            {
                clrBack = SystemColors.Window;
            }
			Color clrFore = sts.ForeColor==Color.Empty? iv.ForeColor:sts.ForeColor;
			g.FillRectangle(new SolidBrush(clrBack),rc);		
			Drawing dr = new Drawing(cache);
			dr.DrawBackground(g,sts,rc);
			dr.DrawBorders(g,sts,rc);
	
		}


        public void DrawItems(Graphics g, Rectangle rc, UiItem item, UiPanelStyle styleSheet, DrawState drawState)
        {
            // Taken from the state as passed, before the disabled override below.
            bool sunken = (iv.SunkenImageText && (drawState == DrawState.Down || item.Selected)) ?true:false;

            if (!iv.Enabled || !item.Enabled) drawState = DrawState.Disable;

            CDS.UiStyle sts = TabPainter.SelectStyle(styleSheet,drawState);

            Drawing dr = new Drawing(cache);

            Color clrBack = sts.BackColor == Color.Empty ? iv.BackColor : sts.BackColor;
            // Same swap of the default control colour for the window colour as in DrawBackground.
            if (clrBack == Control.DefaultBackColor)
            {
                clrBack = SystemColors.Window;
            }
            Color clrFore = sts.ForeColor == Color.Empty ? iv.ForeColor : sts.ForeColor;

            // Writes the fallback fore colour into the selected style object, so later reads of
            // sts see it rather than an empty colour.
            if (clrFore == iv.ForeColor)
                sts.ForeColor = iv.ForeColor;

            bool bDrawImages = iv.ItemDisplay != DisplayStyle.TextOnly;
            bool bDrawText = iv.ItemDisplay != DisplayStyle.ImageOnly;

            // The item is filled solid and then with the style's background. Sunken takes
            // precedence over hover: a sunken item gets an Outset edge, an item that is only
            // hovered gets Inset, and any other item gets no border. The border colour is the
            // view's BackColor, not the swapped clrBack.
            if (!item.HighlightBounds.IsEmpty)
            {
                CDS.UiStyle styleBack = sts.Clone() as CDS.UiStyle;
                styleBack.BackColor = clrBack;
                styleBack.BackOptions.Style = FillStyle.Solid;
                dr.DrawBackground(g, styleBack, item.HighlightBounds);
                dr.DrawBackground(g, sts, item.HighlightBounds);
                if(sunken)
                {
                    styleBack.Border.Color = this.iv.BackColor;
                    styleBack.Border.Width = 1;
                    styleBack.Border.Style = CDS.BorderStyle.Outset;
                    dr.DrawBorders(g,styleBack,item.HighlightBounds);
                }
                else if (drawState == DrawState.Hover)
                {
                    styleBack.Border.Color = this.iv.BackColor;
                    styleBack.Border.Width = 1;
                    styleBack.Border.Style = CDS.BorderStyle.Inset;
                    dr.DrawBorders(g,styleBack,item.HighlightBounds);

                }

                styleBack.Dispose();
            }

            if (bDrawText && item.Text != null && item.Text.Length > 0)
            {
				Font fnt = (sts.FontData==null)? iv.Font:TabPainter.ToFont(sts.FontData);
                if (fnt == null)
                    fnt = iv.Font;
                // The underline depends on item.Selected itself, not on sunken. Example: with
                // SunkenImageText off, a selected item is underlined but not shifted by (1,1).
                // Because this check runs after the disabled override, a disabled selected item is
                // still underlined.
                if (item.Selected || drawState == DrawState.Hover || drawState == DrawState.Down)
                {
                    fnt = new Font(fnt, fnt.Style | FontStyle.Underline);
                }
                StringFormat sf = new StringFormat();

                if (!iv.WrapText && sts.TextFormat.WordWrap == WordWrapping.None)
                    sf.FormatFlags |= StringFormatFlags.NoWrap;

                switch (iv.ItemAlignment)
                {
                    case AlignType.Center:
                        sf.Alignment = StringAlignment.Center;
                        break;

                    case AlignType.Far:
                        sf.Alignment = StringAlignment.Far;
                        break;
                }

                Rectangle rcText = item.TextBounds;
                if (sunken)
                    rcText.Offset(1, 1);
                // Disabled text is not embossed here; it is drawn in the fore colour of the
                // Disable style, or the view's.
                g.DrawString(item.Text, fnt, new SolidBrush(clrFore), rcText, sf);

            }

            if (bDrawImages)
            {
                if (item.Image != null)
                {
                    Rectangle rcImage = item.ImageBounds;
                    if (sunken)
                        rcImage.Offset(1, 1);
                    g.DrawImageUnscaled(item.Image, rcImage);
                }
            }

            if (item == iv.FocusedItem && iv.Focused)
            {
                Rectangle rcF = item.HighlightBounds;
                rcF.Inflate(-2, 0);
                ControlPaint.DrawBorder(g, rcF, SystemColors.ControlText, ButtonBorderStyle.Dotted);
            }
		}


        /// <summary>
        /// Unlike the classic painter, Normal, Hover and Down keep the style's fore colour for the
        /// arrow; only Disable darkens it. Down paints all four edges in one colour darkened from
        /// iv.BackColor rather than from bc, which gives a flat pressed look. The Disable inner
        /// bottom-right edge is Light(Dark(bc)), a softer shade than the DarkDark used in Normal
        /// and Hover.
        /// </summary>
        public void DrawDownScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            CDS.UiStyle sts = TabPainter.SelectStyle(styleSheet, drawState);

            Color arrowColor = sts.ForeColor.IsEmpty ? iv.ForeColor : sts.ForeColor;

            Color innerTopLeftColor = Color.Black;
            Color innerBottomRightColor = Color.Black;
            // The outer colours are for the 2-pixel ring and the inner ones for the 1-pixel ring;
            // when the button is disabled the outer ring stays black.
            Color outerTopLeftColor = Color.Black;
            Color outerBottomRightColor = Color.Black;

            Color bc = sts.BackColor.IsEmpty ? iv.BackColor : sts.BackColor;
            switch (drawState)
            {
                case DrawState.Disable:
                    innerTopLeftColor = ControlPaint.LightLight(bc);
                    innerBottomRightColor = ControlPaint.Light(ControlPaint.Dark(bc));
                    arrowColor = ControlPaint.Dark(bc);
                    break;

                case DrawState.Normal:
                case DrawState.Hover:
                    innerTopLeftColor = ControlPaint.LightLight(bc);
                    innerBottomRightColor = ControlPaint.DarkDark(bc);
                    outerTopLeftColor = ControlPaint.Light(bc);
                    outerBottomRightColor = ControlPaint.Dark(bc);
                    break;

                case DrawState.Down:
                    innerTopLeftColor = ControlPaint.Dark(iv.BackColor);
                    outerTopLeftColor = ControlPaint.Dark(iv.BackColor);
                    outerBottomRightColor = ControlPaint.Dark(iv.BackColor);
                    innerBottomRightColor = ControlPaint.Dark(iv.BackColor);
                    break;
            }

            CDS.UiStyle styleBack = sts.Clone() as CDS.UiStyle;
            styleBack.BackColor = bc;
            styleBack.BackOptions.Style = FillStyle.Solid;

            Drawing dr = new Drawing(cache);
            dr.DrawBackground(g, styleBack, rc);
            dr.DrawBackground(g, sts, rc);

            // The 2-pixel pass is drawn first and the 1-pixel pass second over the same rectangle,
            // so wherever they overlap the inner colours win.
            styleBack.Border.Width = 2;
            styleBack.Border.Color = outerTopLeftColor;
            styleBack.Border.Style = CDS.BorderStyle.Raised;
            styleBack.BorderBottom.Color = outerBottomRightColor;
            styleBack.BorderRight.Color = outerBottomRightColor;
            dr.DrawBorders(g, styleBack, rc);

            styleBack.Border.Width = 1;
            styleBack.Border.Color = innerTopLeftColor;
            styleBack.Border.Style = CDS.BorderStyle.Raised;
            styleBack.BorderBottom.Color = innerBottomRightColor;
            styleBack.BorderRight.Color = innerBottomRightColor;
            dr.DrawBorders(g, styleBack, rc);

            styleBack.Dispose();
            ArrowGlyphs.DrawDownArrow(g, rc, arrowColor, sts);           
        }

        /// <summary>
        /// Mirrors DrawDownScrollButton step for step; only the arrow glyph differs.
        /// </summary>
        public void DrawUpScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            CDS.UiStyle sts = TabPainter.SelectStyle(styleSheet, drawState);

            Color arrowColor = sts.ForeColor.IsEmpty ? iv.ForeColor : sts.ForeColor;

            Color innerTopLeftColor = Color.Black;
            Color innerBottomRightColor = Color.Black;
            Color outerTopLeftColor = Color.Black;
            Color outerBottomRightColor = Color.Black;

            Color bc = sts.BackColor.IsEmpty ? iv.BackColor : sts.BackColor;

            switch (drawState)
            {
                case DrawState.Disable:
                    innerTopLeftColor = ControlPaint.LightLight(bc);
                    innerBottomRightColor = ControlPaint.Light(ControlPaint.Dark(bc));
                    arrowColor = ControlPaint.Dark(bc);
                    break;

                case DrawState.Normal:
                case DrawState.Hover:
                    innerTopLeftColor = ControlPaint.LightLight(bc);
                    innerBottomRightColor = ControlPaint.DarkDark(bc);
                    outerTopLeftColor = ControlPaint.Light(bc);
                    outerBottomRightColor = ControlPaint.Dark(bc);
                    break;

                case DrawState.Down:
                    innerTopLeftColor = ControlPaint.Dark(iv.BackColor);
                    outerTopLeftColor = ControlPaint.Dark(iv.BackColor);
                    outerBottomRightColor = ControlPaint.Dark(iv.BackColor);
                    innerBottomRightColor = ControlPaint.Dark(iv.BackColor);
                    break;
            }

            CDS.UiStyle styleBack = sts.Clone() as CDS.UiStyle;
            styleBack.BackColor = bc;
            styleBack.BackOptions.Style = FillStyle.Solid;

            Drawing dr = new Drawing(cache);
            dr.DrawBackground(g, styleBack, rc);
            dr.DrawBackground(g, sts, rc);

            styleBack.Border.Width = 2;
            styleBack.Border.Color = outerTopLeftColor;
            styleBack.Border.Style = CDS.BorderStyle.Raised;
            styleBack.BorderBottom.Color = outerBottomRightColor;
            styleBack.BorderRight.Color = outerBottomRightColor;
            dr.DrawBorders(g, styleBack, rc);

            styleBack.Border.Width = 1;
            styleBack.Border.Color = innerTopLeftColor;
            styleBack.Border.Style = CDS.BorderStyle.Raised;
            styleBack.BorderBottom.Color = innerBottomRightColor;
            styleBack.BorderRight.Color = innerBottomRightColor;
            dr.DrawBorders(g, styleBack, rc);

            styleBack.Dispose();
            ArrowGlyphs.DrawUpArrow(g, rc, arrowColor, sts);            
        }       

		#endregion
	}
}
