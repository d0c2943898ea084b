/*
 * Paints the classic 3-D look of an items view: the panel background, each item, and the up and
 * down scroll buttons, through the IPanelPainter methods. Each method asks TabPainter.SelectStyle
 * for the UiStyle that matches the draw state. Where that style leaves the back or fore colour
 * empty, the items view's own colour is used instead. All drawing goes through a Drawing object
 * built over one GDIObjectCache, which lives as long as the painter. Borders for items and buttons
 * are drawn by cloning the selected style, changing the clone's border width, style and edge
 * colours, and disposing the clone once it has been drawn.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using CDS = DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Panels
{
	internal class ClassicItemsPanel : IPanelPainter 
	{
		/// <summary>
		/// The items view whose colours, font, display flags and focus are read on every call; it
		/// is set once, in the constructor.
		/// </summary>
		private UiItemsView iv;
		/// <summary>
		/// Shared by every Drawing instance this painter creates, so the GDI objects it caches
		/// outlive a single paint call.
		/// </summary>
		private GDIObjectCache cache;

		internal ClassicItemsPanel(UiItemsView itemsView)
		{
			iv = itemsView;
			cache = new GDIObjectCache();
		}

		#region IPanelPainter Members

		/// <summary>
		/// Fills rc with the resolved back colour, then lets Drawing lay the style's own background
		/// and borders on top of that fill; the string argument is not read.
		/// </summary>
		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
		{
            // A disabled view selects the Disable style whatever state the caller passed.
            if (!iv.Enabled) drawState = DrawState.Disable;
			CDS.UiStyle sts = TabPainter.SelectStyle(styleSheet,drawState);		
			Color clrBack = sts.BackColor==Color.Empty? iv.BackColor:sts.BackColor;
			g.FillRectangle(new SolidBrush(clrBack),rc);		
			Drawing dr = new Drawing(cache);
			dr.DrawBackground(g,sts,rc);
			dr.DrawBorders(g,sts,rc);
		}

        /// <summary>
        /// Paints in a fixed order: highlight fill and border, then text, then image, then the
        /// focus rectangle, so each later step draws over the earlier ones.
        /// </summary>
        public void DrawItems(Graphics g, Rectangle rc, UiItem item, UiPanelStyle styleSheet, DrawState drawState)
        {
            bool selected = item.Selected;

            // This uses the state as passed, before the disabled override below. A pressed or
            // selected item in a disabled view can therefore still be offset.
            bool sunken = iv.SunkenImageText && ((drawState == DrawState.Down) ? true : (selected ? true : false));

            if (!iv.Enabled || !item.Enabled) drawState = DrawState.Disable; 

            CDS.UiStyle sts = TabPainter.SelectStyle(styleSheet,drawState);

            Drawing dr = new Drawing(cache);

            Color clrBack = sts.BackColor == Color.Empty ? iv.BackColor : sts.BackColor;

            Color clrFore = sts.ForeColor == Color.Empty ? iv.ForeColor : sts.ForeColor;

            // Writes the fallback fore colour into the selected style object, so anything that
            // later reads sts sees the view's colour rather than an empty one.
            if (clrFore == iv.ForeColor)
                sts.ForeColor = iv.ForeColor;

            CDS.BorderStyle bs = CDS.BorderStyle.None;
            int borderWidth = 0;
            Color topLeftColor = Color.Empty;
            Color bottomRightColor = Color.Empty;
            // The base background from before any Light() below, so disabled text is embossed
            // from the real panel colour and not from the lightened highlight.
            Color baseBackColor = clrBack;
            // Selected items in Normal, Disable and Down get a 1-pixel outset edge and a lightened
            // fill. Hover keeps the fill unlightened and uses outset when selected or inset when
            // not. Example: an unselected Normal item leaves bs at None, so no border is drawn and
            // clrBack stays as resolved.
            switch(drawState)
            {
                case DrawState.Normal:
                    if(selected)
                    {
                        bs = CDS.BorderStyle.Outset;
                        borderWidth = 1;
                        topLeftColor = ControlPaint.Dark(clrBack);
                        bottomRightColor = ControlPaint.LightLight(clrBack);
                        clrBack = ControlPaint.Light(clrBack);
                    }
                    break;
                case DrawState.Hover:
                    if(selected)
                    {
                        bs = CDS.BorderStyle.Outset;
                        borderWidth = 1;
                        topLeftColor = ControlPaint.Dark(clrBack);
                        bottomRightColor = ControlPaint.LightLight(clrBack);    
                    }
                    else
                    {
                        // For inset, the light and dark edge colours swap sides compared with
                        // outset.
                        bs = CDS.BorderStyle.Inset;
                        bottomRightColor = ControlPaint.Dark(clrBack);
                        topLeftColor = ControlPaint.LightLight(clrBack);
                        borderWidth = 1;
                    }
                    break;

                case DrawState.Down:
                    bs = CDS.BorderStyle.Outset;
                    borderWidth = 1;
                    topLeftColor = ControlPaint.Dark(clrBack);
                    bottomRightColor = ControlPaint.LightLight(clrBack);    
                    clrBack = ControlPaint.Light(clrBack);    
                    break;

                case DrawState.Disable:
                    if(selected)
                    {
                        bs = CDS.BorderStyle.Outset;
                        borderWidth = 1;
                        topLeftColor = ControlPaint.Dark(clrBack);
                        bottomRightColor = ControlPaint.LightLight(clrBack);
                        clrBack = ControlPaint.Light(clrBack);
                    }
                    break;
            }

            bool bDrawImages = iv.ItemDisplay != DisplayStyle.TextOnly;
            bool bDrawText = iv.ItemDisplay != DisplayStyle.ImageOnly;

            // An empty HighlightBounds skips both the fill and the border.
            if(!item.HighlightBounds.IsEmpty)
            {
                // The clone takes the border changes so the style returned by SelectStyle keeps
                // its own. The solid fill in clrBack goes down first, and the style's own
                // background is drawn over it.
                CDS.UiStyle styleBack = sts.Clone() as CDS.UiStyle;
                styleBack.BackColor = clrBack;
                styleBack.BackOptions.Style = FillStyle.Solid;
                dr.DrawBackground(g,styleBack,item.HighlightBounds);

                dr.DrawBackground(g,sts,item.HighlightBounds);
                if(bs!=CDS.BorderStyle.None)
                {
                    // Border takes the width, style and top/left colour; BorderBottom and
                    // BorderRight are then given the bottom-right colour.
                    styleBack.Border.Width = (short)borderWidth;
                    styleBack.Border.Style = bs;
                    styleBack.Border.Color = topLeftColor;
                    styleBack.BorderBottom.Color = bottomRightColor;
                    styleBack.BorderRight.Color = bottomRightColor;
                    dr.DrawBorders(g,styleBack,item.HighlightBounds);
                }

                styleBack.Dispose();
            }

            if(bDrawText && item.Text!=null && item.Text.Length>0)
            {
				// Uses the style's FontData when it has one. If ToFont yields null, the check two
				// lines down falls back to the view's font.
				Font fnt = (sts.FontData==null)? iv.Font:TabPainter.ToFont(sts.FontData);
				StringFormat sf = new StringFormat();
				if(fnt==null) fnt = iv.Font;
                // Wrapping is turned off only when both the view and the style forbid it.
                if(!iv.WrapText && sts.TextFormat.WordWrap==WordWrapping.None)
                    sf.FormatFlags |= StringFormatFlags.NoWrap;

                // StringFormat aligns Near by default, so only Center and Far need setting.
                switch(iv.ItemAlignment)
                {
                    case AlignType.Center : 
                        sf.Alignment = StringAlignment.Center;
                        break;

                    case AlignType.Far : 
                        sf.Alignment = StringAlignment.Far;
                        break;
                }

                // Disabled text is embossed: a light copy shifted by (1,1) is drawn first and a
                // dark copy over it, both in the view's font rather than the style font.
                if(drawState == DrawState.Disable )
                {
                    Rectangle rcText = item.TextBounds;
                    if(sunken)
                        rcText.Offset(1,1);
                    Rectangle rcHighlight = rcText;
                    rcHighlight.Offset(1,1);
                    
                    g.DrawString(item.Text,iv.Font,new SolidBrush(ControlPaint.LightLight(baseBackColor)),rcHighlight,sf);
                    g.DrawString(item.Text,iv.Font,new SolidBrush(ControlPaint.Dark(baseBackColor)), item.TextBounds, sf);
                }
                else
                {
                    Rectangle rcText = item.TextBounds;
                    if(sunken)
                        rcText.Offset(1,1);
                    g.DrawString(item.Text,fnt,new SolidBrush(clrFore), rcText, sf);
                }
            }

            // The image is drawn unscaled at its bounds after the text, so where the two overlap
            // the image covers the text.
            if(bDrawImages)
            {
                if(item.Image!=null)
                {
                    Rectangle rcImage = item.ImageBounds;
                    if(sunken)
                        rcImage.Offset(1,1);
                    g.DrawImageUnscaled(item.Image,rcImage);
                }
            }
                            
            // The focus cue needs both this item to be the focused one and the view to hold focus.
            // Inflate(-2,0) trims 2 pixels from each side: a highlight at x=10 and 100 wide gives
            // a dotted box at x=12 and 96 wide.
            if(item==iv.FocusedItem && iv.Focused)
            {
                Rectangle rcF = item.HighlightBounds;
                rcF.Inflate(-2,0);
                ControlPaint.DrawBorder(g,rcF,SystemColors.ControlText,ButtonBorderStyle.Dotted);
            }
        }

        /// <summary>
        /// The state is used as given, with no Enabled check. Normal and Disable draw both edges
        /// dark, while Hover and Down light the top-left edge. In each of the four listed states
        /// the arrow colour is replaced, so the style's fore colour survives only for any other
        /// state value.
        /// </summary>
        public void DrawDownScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            CDS.UiStyle sts = TabPainter.SelectStyle(styleSheet,drawState);
                   
            Color arrowColor = sts.ForeColor.IsEmpty? iv.ForeColor:sts.ForeColor ;
    
            Color bottomRightColor = Color.Black;
            Color topLeftColor = Color.Black;

            Color bc = sts.BackColor.IsEmpty? iv.BackColor:sts.BackColor;

            switch(drawState)
            {
                case DrawState.Disable:
                    topLeftColor = ControlPaint.Dark(bc);
                    bottomRightColor = ControlPaint.Dark(bc);
                    arrowColor = ControlPaint.Dark(bc);
                    break;
                    
                case DrawState.Normal:
                    topLeftColor = ControlPaint.Dark(bc);
                    bottomRightColor = ControlPaint.Dark(bc);
                    arrowColor = iv.ForeColor;
                    break;

                case DrawState.Hover:
                    topLeftColor = ControlPaint.LightLight(bc);
                    bottomRightColor = ControlPaint.Dark(bc);
                    arrowColor = iv.ForeColor;
                    break;

                case DrawState.Down:     
                    topLeftColor = ControlPaint.LightLight(bc);
                    bottomRightColor = ControlPaint.Dark(bc);
                    arrowColor = iv.ForeColor;
                    break;
            }


            // Same layering as an item: solid fill on a clone, the style's background over it, a
            // 1-pixel Raised border, and the arrow glyph last so it sits on top.
            CDS.UiStyle styleBack = sts.Clone() as CDS.UiStyle;
            styleBack.BackColor = bc;
            styleBack.BackOptions.Style = FillStyle.Solid;
            Drawing dr = new Drawing(cache);
            dr.DrawBackground(g,styleBack,rc);
            dr.DrawBackground(g,sts,rc);

            styleBack.Border.Width = 1;
            // On hover and down the top-left edge goes light.
            styleBack.Border.Color = topLeftColor;
            styleBack.Border.Style = CDS.BorderStyle.Raised;
            styleBack.BorderBottom.Color = bottomRightColor;
            styleBack.BorderRight.Color = bottomRightColor;
            dr.DrawBorders(g,styleBack,rc);
            styleBack.Dispose();
            ArrowGlyphs.DrawDownArrow(g,rc,arrowColor,sts);
        }

        /// <summary>
        /// Mirrors DrawDownScrollButton step for step; only the arrow glyph differs.
        /// </summary>
        public void DrawUpScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            CDS.UiStyle sts = TabPainter.SelectStyle(styleSheet,drawState);
                   
            Color arrowColor = sts.ForeColor.IsEmpty? iv.ForeColor:sts.ForeColor ;
    
            Color bottomRightColor = Color.Black;
            Color topLeftColor = Color.Black;

            Color bc = sts.BackColor.IsEmpty? iv.BackColor:sts.BackColor;

            switch(drawState)
            {
                case DrawState.Disable:
                    topLeftColor = ControlPaint.Dark(bc);
                    bottomRightColor = ControlPaint.Dark(bc);
                    arrowColor = ControlPaint.Dark(bc);
                    break;
                    
                case DrawState.Normal:
                    topLeftColor = ControlPaint.Dark(bc);
                    bottomRightColor = ControlPaint.Dark(bc);
                    arrowColor = iv.ForeColor;
                    break;

                case DrawState.Hover:
                    topLeftColor = ControlPaint.LightLight(bc);
                    bottomRightColor = ControlPaint.Dark(bc);
                    arrowColor = iv.ForeColor;
                    break;

                case DrawState.Down:     
                    topLeftColor = ControlPaint.LightLight(bc);
                    bottomRightColor = ControlPaint.Dark(bc);
                    arrowColor = iv.ForeColor;
                    break;
            }

            CDS.UiStyle styleBack = sts.Clone() as CDS.UiStyle;
            styleBack.BackColor = bc;
            styleBack.BackOptions.Style = FillStyle.Solid;
            Drawing dr = new Drawing(cache);
            dr.DrawBackground(g,styleBack,rc);
            dr.DrawBackground(g,sts,rc);

            styleBack.Border.Width = 1;
            styleBack.Border.Color = topLeftColor;
            styleBack.Border.Style = CDS.BorderStyle.Raised;
            styleBack.BorderBottom.Color = bottomRightColor;
            styleBack.BorderRight.Color = bottomRightColor;

            dr.DrawBorders(g,styleBack,rc);

            styleBack.Dispose();

            ArrowGlyphs.DrawUpArrow(g,rc,arrowColor,sts);
        }       
			
		#endregion
	}
}
