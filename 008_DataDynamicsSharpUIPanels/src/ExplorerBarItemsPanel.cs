/*
 * Paints an items view in Explorer-bar style. The background is one flat colour, read at
 * construction from a bitmap in the current visual style's shell resource file. Item text is drawn
 * like a link: it takes the highlight colour and an underline on hover, press or selection. Scroll
 * buttons are drawn by XPThemes with an arrow on top. All colours are fixed in Init, called from
 * the constructor. DrawBackground and DrawItems only read them and never look at the style sheet.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using System.Text;
using System.IO;
using CDS=DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	internal class ExplorerBarItemsPanel : IPanelPainter
	{
		/// <summary>
		/// Set once in Init. backColor keeps its default value if the theme lookup there fails or
		/// the resource file is not found.
		/// </summary>
		private Color selectedTextColor;
		private Color normalTextColor;
		private Color backColor;
        private UiItemsView iv;
	    /// <summary>
	    /// Draws the themed scroll button faces against the items view's window handle.
	    /// </summary>
	    private readonly XPThemes xpThemes = new XPThemes();

        public ExplorerBarItemsPanel(UiItemsView itemsView)
        {
            iv = itemsView;
            Init();
        }

        #region IPanelPainter Members

        /// <summary>
        /// Ignores the style sheet, the state and the string, and fills rc with the colour found in
        /// Init.
        /// </summary>
        public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState)
        {
            using (SolidBrush brush = new SolidBrush(backColor))
                g.FillRectangle(brush, rc);
        }

        public void DrawItems(Graphics g, Rectangle rc, UiItem item,UiPanelStyle styleSheet, DrawState drawState)
        {
            // Worked out from the state as passed, before the disabled override on the next line.
            bool sunken = (iv.SunkenImageText && (drawState == DrawState.Down || item.Selected)) ? true : false;

            if (!iv.Enabled || !item.Enabled) drawState = DrawState.Disable;

            bool bDrawImages = iv.ItemDisplay != DisplayStyle.TextOnly;
            bool bDrawText = iv.ItemDisplay != DisplayStyle.ImageOnly;

            if (bDrawText && item.Text != null && item.Text.Length > 0)
            {

                Color clrFore;
                Font fnt;
                bool fc = false;

                // A hovered or sunken item gets the highlight colour and an underlined copy of the
                // view's font. fc records that this copy was created here, so only that font is
                // disposed and never iv.Font.
                if (sunken || drawState == DrawState.Hover)
                {
                    clrFore = selectedTextColor;
                    fnt = new Font(iv.Font, iv.Font.Style | FontStyle.Underline);
                    fc = true;
                }
                else
                {
                    clrFore = normalTextColor;
                    fnt = iv.Font;
                }


                StringFormat sf = new StringFormat();

                // Unlike the other painters, wrapping depends only on the view's WrapText setting,
                // not on the style.
                if (!iv.WrapText)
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
                using (SolidBrush brush = new SolidBrush(clrFore))
                    g.DrawString(item.Text, fnt, brush, rcText, sf);
                sf.Dispose();
                if (fc)
                    fnt.Dispose();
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
        /// Maps the draw state to the native button state, with Down becoming Graded and Normal or
        /// any other value staying Normal. The theme then draws the button face, and the arrow is
        /// painted over it in the style's fore colour or the view's.
        /// </summary>
        public void DrawDownScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            NativeMethods.ButtonState state = NativeMethods.ButtonState.Normal;
            UiStyle sts = TabPainter.SelectStyle(styleSheet, drawState);

            UiStyleInfo tSt = new UiStyleInfo(sts);
            tSt.GetContentRectangle(Rectangle.Inflate(rc, -2, -2));
            switch (drawState)
            {
                case DrawState.Disable:
                    state = NativeMethods.ButtonState.Disable;
                    break;
                case DrawState.Hover:
                    state = NativeMethods.ButtonState.Hover;
                    break;
                case DrawState.Down:
                    state = NativeMethods.ButtonState.Graded;
                    break;

            }

            xpThemes.DrawButton(iv.Handle, g, rc, state);
            Color clrFore = sts.ForeColor.IsEmpty ? iv.ForeColor : sts.ForeColor;

            ArrowGlyphs.DrawDownArrow(g,rc,clrFore,sts);
        }

        public void DrawUpScrollButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState)
        {
            NativeMethods.ButtonState state = NativeMethods.ButtonState.Normal;
            UiStyle sts = TabPainter.SelectStyle(styleSheet, drawState);

            UiStyleInfo tSt = new UiStyleInfo(sts);
            tSt.GetContentRectangle(Rectangle.Inflate(rc, -2, -2));

            switch(drawState)
            {
                case DrawState.Disable:
                    state = NativeMethods.ButtonState.Disable;
                    break;
                case DrawState.Hover:
                    state = NativeMethods.ButtonState.Hover;
                    break;
                case DrawState.Down:
                    state = NativeMethods.ButtonState.Graded;
                    break;

            }

            xpThemes.DrawButton(iv.Handle, g, rc, state);
            Color clrFore = sts.ForeColor.IsEmpty ? iv.ForeColor : sts.ForeColor;

            ArrowGlyphs.DrawUpArrow(g, rc, clrFore, sts);
        }

	    #endregion

		/// <summary>
		/// Sets the two text colours, then derives the background from the current theme. The first
		/// name buffer's text up to its last backslash gives a folder, and the second buffer's text
		/// names a subfolder under Shell. Example: "D:\T\a.msstyles" and "Blue" build
		/// "D:\T\Shell\Blue\shellstyle.dll".
		/// </summary>
		private void Init()
		{
            normalTextColor = SystemColors.ControlText;
            selectedTextColor = ColorHelper.ApplyAlpha(SystemColors.Highlight, 240);
          
			IntPtr lres = ThemeNativeMethods.OpenThemeData(iv.Handle,"ExplorerBar");

			#region Back color
			StringBuilder pszColorBuff = new StringBuilder(" ",1000);
			StringBuilder pszSizeBuff = new StringBuilder(" ",1000);
			StringBuilder pszThemeName = new StringBuilder(" ",1000);

			int res = ThemeNativeMethods.GetCurrentThemeName(pszColorBuff,1000,pszSizeBuff,1000,pszThemeName,1000);
			
			// A result of 0 is the success code; on any other result backColor is left untouched.
			if(res==0)
			{
				string sStrColor = pszColorBuff.ToString();
				sStrColor = sStrColor.Substring(0,sStrColor.LastIndexOf(@"\"));
				sStrColor += @"\Shell\" + pszSizeBuff.ToString()+@"\shellstyle.dll";

                // The library is loaded only when the built path exists on disk.
                if (sStrColor.Length > 0 && File.Exists(sStrColor))
                {
                    IntPtr h = ThemeNativeMethods.LoadLibrary(sStrColor);

                    IntPtr hBitmap = ThemeNativeMethods.LoadImage(h,14,0,0,0,0);

                    Bitmap bmap = Bitmap.FromHbitmap(hBitmap);
                    // The background colour is taken from the loaded bitmap's top-left pixel. The
                    // bitmap is disposed before the library is freed.
                    backColor = bmap.GetPixel(0, 0);
                    bmap.Dispose();
                    ThemeNativeMethods.FreeLibrary(h);        
                }
            }
			#endregion
		}

  
	}
}
