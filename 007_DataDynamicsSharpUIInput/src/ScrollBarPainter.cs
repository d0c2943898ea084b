/*
 * Lays out and paints a horizontal scroll bar. ScrollBarController owns the geometry: an arrow
 * button at each end, as wide as the system horizontal scroll bar height but at most half the
 * control, a track between them, and a thumb whose length and position follow the owner's Value,
 * Range and LargeChange. DrawScrollBar resolves a UiStyle for each part through ButtonPainter,
 * hands it to the IScrollBarRenderer chosen for the flat style, and disposes it once the part is
 * drawn. UpdatePosition turns mouse drags back into a Value.
 */
namespace DataDynamics.SharpUI.Input
{
    using System.Drawing;
    using System.Windows.Forms;

    using DataDynamics.Shared;
    using DataDynamics.SharpUI;
    using DataDynamics.InternalClasses;

    #region XSiBarPainter

    /// <summary>
    /// Holds the owner scroll bar, the current renderer and the system scroll bar height measured
    /// once at construction; every rectangle is recomputed from these on each read.
    /// </summary>
    internal class ScrollBarController : IScrollBarLayout
    {
        #region Constants

        /// <summary>
        /// Lower bound on the thumb length in pixels. GetThumbOverflow shortens the track so that a
        /// thumb held at this minimum still fits.
        /// </summary>
        private const int MIN_THUMB_WIDTH = 6;

        #endregion // Constants
        
        #region Fields

        private UiScrollBar owner;

        private IScrollBarRenderer renderer = null;

        /// <summary>
        /// Read once in the constructor and used three ways: as the height the owner is sized to,
        /// as the arrow button width, and as the offset where the track starts.
        /// </summary>
        private int systemHScrollBarHeight = -1;

        /// <summary>
        /// The part under the mouse. First or Second makes DrawScrollBar paint a page highlight
        /// before or after the thumb.
        /// </summary>
        private ScrollBarMode hoveredButton = ScrollBarMode.None;

        /// <summary>
        /// The flat style of the current renderer; CreateRenderer compares against it to avoid
        /// rebuilding.
        /// </summary>
        private UiFlatStyle flatStyle = UiFlatStyle.Default;

        #endregion // Fields

        #region Constructors and the Destructor

        /// <summary>
        /// The order matters. flatStyle is set before CreateRenderer, which still builds a renderer
        /// because none exists yet. The owner is then sized to 80 pixels wide and one system scroll
        /// bar height tall.
        /// </summary>
        public ScrollBarController(UiScrollBar scrollBar)
        {
            this.owner = scrollBar;
            this.flatStyle = owner.GetEffectiveFlatStyle();
            this.CreateRenderer(this.flatStyle);
            this.systemHScrollBarHeight = WindowNativeMethods.GetSystemMetrics(WindowNativeMethods.SystemMetric.HSCROLL);
            owner.Size = new Size(80, this.systemHScrollBarHeight);
        }

        #endregion // Constructors and the Destructor

        #region Public Methods

        /// <summary>
        /// Paints back to front: the track background, the optional page highlight, then either the
        /// two arrows and the thumb or, for a disabled owner, just two disabled arrows.
        /// </summary>
        public void DrawScrollBar(Graphics g, DrawState firstArrowDrawState, DrawState secondArrowDrawState, DrawState thumbDrawState)
        {
            // Check whether we should override the
            // FirstButtonStyle/SecondButtonStyle.
            //
            bool isScrollButtonHot =
                this.FlatStyle == UiFlatStyle.Popup ||
                this.FlatStyle == UiFlatStyle.Office2003;

            // The track uses only Normal or Disabled; hovering or pressing an arrow does not
            // change it.
            DrawState scrollButtonDrawState =
                this.owner.Enabled ? DrawState.Normal : DrawState.Disabled;

            // Draw the client area.
            //
            UiStyle ecStyle =
                ButtonPainter.GetControlStyle(this.owner.Styles.TrackStyle, scrollButtonDrawState, this.owner, true);

            this.renderer.DrawBackground(g,
                this.owner.ClientRectangle,ecStyle,Orientation.Horizontal,scrollButtonDrawState);
            ButtonPainter.DisposeStyle(ecStyle);

            // Draw the page if possible.
            //
            Rectangle page_rect = this.GetPageRectangle();
            // page_rect stays empty unless the mouse is over a track part. The highlight uses the
            // track style's Focused state.
            if (page_rect != Rectangle.Empty)
            {
                ecStyle = ButtonPainter.GetControlStyle(
                    this.owner.Styles.TrackStyle, DrawState.Focused, this.owner, true);

                this.renderer.DrawPage(g, page_rect, ecStyle, Orientation.Horizontal, DrawState.Focused);
            }
            ButtonPainter.DisposeStyle(ecStyle);

            if (this.owner.Enabled)
            {
                // Draw the 1st arrow button and glyph.
                //
                ecStyle = ButtonPainter.GetControlStyle(
                    this.owner.Styles.FirstButtonStyle,
                    isScrollButtonHot
                    ? DrawState.Normal
                    : firstArrowDrawState,
                    this.owner,
                    true);

                // Under Popup and Office2003 the button style is resolved for Normal, but the real
                // arrow state still reaches the renderer, whose DrawButton varies its drawing by
                // state.
                this.renderer.DrawButton(g, this.FirstButtonRectangle,ecStyle,ArrowGlyph.Left, firstArrowDrawState);
                ButtonPainter.DisposeStyle(ecStyle);

                // Draw the 2nd arrow button and glyph.
                //
                ecStyle = ButtonPainter.GetControlStyle(
                    this.owner.Styles.SecondButtonStyle,
                    isScrollButtonHot
                    ? DrawState.Normal
                    : secondArrowDrawState, this.owner, true);

                this.renderer.DrawButton(g, this.SecondButtonRectangle,ecStyle,ArrowGlyph.Right,secondArrowDrawState);
                ButtonPainter.DisposeStyle(ecStyle);

                // Draw the thumb.
                //
                if (thumbDrawState == DrawState.Normal)
                {
                    // A focused owner with a resting thumb alternates between Hot and Normal with
                    // focusBlinkOn, so the thumb blinks. Under Popup and Office2003 any other
                    // thumb state is forced back to Normal.
                    if (this.owner.Focused)
                        thumbDrawState = this.owner.focusBlinkOn ? DrawState.Hot : DrawState.Normal;
                }
                else
                if (isScrollButtonHot)
                {
                    thumbDrawState = DrawState.Normal;
                }

                // No thumb is drawn when the control is no wider than two buttons. With a 17-pixel
                // height, a 34-pixel bar shows none.
                if (this.owner.ClientRectangle.Width > this.systemHScrollBarHeight * 2)
                {
                    ecStyle = ButtonPainter.GetControlStyle(this.owner.Styles.ThumbStyle, thumbDrawState, this.owner, true);

                    this.renderer.DrawThumb(g, this.ThumbRectangle, ecStyle,Orientation.Horizontal, thumbDrawState);
                    ButtonPainter.DisposeStyle(ecStyle);
                }
            }
            else
            {
                // Draw the 'disabled' 1st button.
                //
                ecStyle = ButtonPainter.GetControlStyle(this.owner.Styles.FirstButtonStyle, DrawState.Disabled, this.owner, true);

                this.renderer.DrawButton(g, this.FirstButtonRectangle,ecStyle,ArrowGlyph.Left,DrawState.Disabled);
                ButtonPainter.DisposeStyle(ecStyle);

                // Draw the 'disabled' 2nd button.
                //
                ecStyle = ButtonPainter.GetControlStyle(this.owner.Styles.SecondButtonStyle, DrawState.Disabled, this.owner, true);

                this.renderer.DrawButton(g, this.SecondButtonRectangle,ecStyle,ArrowGlyph.Right, DrawState.Disabled);
                ButtonPainter.DisposeStyle(ecStyle);
            }
        }

        /// <summary>
        /// Both branches give mouse X minus owner.LastMousePosition.X: 120 against 100 gives +20,
        /// and 90 gives -10. The delta builds up in owner.dragOffset and the new Value comes from
        /// that running offset. LastMousePosition is not updated here.
        /// </summary>
        public void UpdatePosition(MouseEventArgs mouseEvent)
        {
            int newPosition = mouseEvent.X;
            int deltaPosition = newPosition >= owner.LastMousePosition.X
                ? (newPosition - owner.LastMousePosition.X)
                : ((owner.LastMousePosition.X - newPosition) * -1);

            owner.dragOffset += deltaPosition;
            owner.Value = this.GetValueFromPosition(owner.dragOffset);
        }

        #endregion // Public Methods

        #region Public Properties

        public UiFlatStyle FlatStyle
        {
            get { return this.flatStyle; }
            
            // CreateRenderer runs before the field changes, so it compares the new value with the
            // old one and rebuilds only when they differ.
            set 
            {
                this.CreateRenderer(value);
                this.flatStyle = value;
            }
        }

        /// <summary>
        /// The width is the system height, capped at half the client so the two buttons cannot
        /// overlap. A 20-pixel bar with a 17-pixel height gets 10-pixel buttons.
        /// </summary>
        public Rectangle FirstButtonRectangle
        {
            get
            {
                Rectangle rcCtrl = owner.ClientRectangle;
                int buttonWidth = System.Math.Min(
                    rcCtrl.Width / 2, this.systemHScrollBarHeight);
                return new Rectangle(
                    rcCtrl.Left, 0, buttonWidth, rcCtrl.Height);
            }
        }

        /// <summary>
        /// Mirrors the first button against the right edge.
        /// </summary>
        public Rectangle SecondButtonRectangle
        {
            get
            {
                Rectangle rcCtrl = owner.ClientRectangle;
                int buttonWidth = System.Math.Min(
                    rcCtrl.Width / 2, this.systemHScrollBarHeight);
                return new Rectangle(
                    rcCtrl.Right - buttonWidth, 0, buttonWidth, rcCtrl.Height);
            }
        }

        /// <summary>
        /// Runs from the system height to the thumb's left edge. The offset is the system height,
        /// not the capped button width.
        /// </summary>
        public Rectangle TrackBeforeThumbRectangle
        {
            get
            {
                Rectangle rcCtrl = owner.ClientRectangle;
                return new Rectangle(
                    rcCtrl.Left + systemHScrollBarHeight,
                    rcCtrl.Top,
                    this.ThumbPosition - systemHScrollBarHeight,
                    rcCtrl.Height);
            }
        }

        /// <summary>
        /// Runs from the thumb's right edge to one system height before the right edge.
        /// </summary>
        public Rectangle TrackAfterThumbRectangle
        {
            get 
            {
                Rectangle rcCtrl = owner.ClientRectangle;
                int rightBorder = this.ThumbRectangle.Right;
                return new Rectangle(
                    rightBorder,
                    rcCtrl.Top,
                    rcCtrl.Right - systemHScrollBarHeight - rightBorder,
                    rcCtrl.Height);
            }
        }

        public ScrollBarMode HotPart
        {
            get { return this.hoveredButton; }
            set{ this.hoveredButton = value; }
        }

        /// <summary>
        /// The span that positions are scaled over: client width minus two system heights minus the
        /// overflow. Width 200, height 17, Range 100 and LargeChange 10 give 200 - 34 - 0 = 166.
        /// </summary>
        private int TrackLength
        {
            get
            {
                return owner.ClientRectangle.Width -
                    systemHScrollBarHeight * 2 - this.GetThumbOverflow();
            }
        }
        /// <summary>
        /// Track length times LargeChange over Range, at least MIN_THUMB_WIDTH; a Range of 0 makes
        /// the thumb fill the track. In the example, 166 / (100 / 10) = 16.
        /// </summary>
        public int ThumbLength
        {
            get
            {
                if (owner.Range == 0)
                {
                    return TrackLength;
                }

                int ecThumbWidth = 0;
                if (owner.LargeChange != 0 && owner.Range != 0)
                {
                    ecThumbWidth =
                        (int)((float)TrackLength / ((float)owner.Range/(float)owner.LargeChange));
                }

                return System.Math.Max(ecThumbWidth, MIN_THUMB_WIDTH);
            }
        }

        public Rectangle ThumbRectangle
        {
            get 
            {
                Rectangle rcCtrl = owner.ClientRectangle;
                return new Rectangle(
                    this.ThumbPosition,
                    rcCtrl.Top,
                    this.ThumbLength,
                    rcCtrl.Height);
            }
        }

        /// <summary>
        /// The thumb's left edge in client pixels. Minimum pins it to the track start and Maximum -
        /// LargeChange to ThumbLogicalLastPos. Other values scale linearly and are clamped between
        /// the two: in the example, Value 50 gives 50 * 166 / 100 + 17 = 100, which lies within 17
        /// to 167.
        /// </summary>
        public int ThumbPosition
        {
            get
            {
                if (owner.Value == owner.Minimum)
                {
                    return systemHScrollBarHeight;
                }

                if (owner.Value == owner.Maximum - owner.LargeChange)
                {
                    return ThumbLogicalLastPos;
                }

                int ret = owner.Value - owner.Minimum;

                if (owner.Range == 0)
                    return systemHScrollBarHeight;

                int thumbLogicalPos =
                    (ret * TrackLength) / owner.Range + systemHScrollBarHeight;

                return System.Math.Min(
                    System.Math.Max(thumbLogicalPos, systemHScrollBarHeight),
                    ThumbLogicalLastPos);
            }
        }

        #endregion // Public Properties

        #region Private Methods

        /// <summary>
        /// Reverses ThumbPosition's scaling: (100 - 17) * 100 / 166 = 50 in the example. The result
        /// is clamped to Minimum through Maximum - LargeChange + 1.
        /// </summary>
        private int GetValueFromPosition(int logicalPos)
        {
            float deltaPos = logicalPos - systemHScrollBarHeight;
            int newValue = (int)((owner.Range * deltaPos) / TrackLength);
            newValue += owner.Minimum;
            return System.Math.Max(
                owner.Minimum,
                System.Math.Min(newValue, owner.Maximum - owner.LargeChange + 1));
        }

        /// <summary>
        /// Maps the flat style to a renderer: Default takes the XP theme renderer on the owner's
        /// window handle, Office2003 FlatPainter, Popup DefaultColorPainter, Flat
        /// DisabledAwarePainter, System ClassicPainter, and anything else StandardPainter. Every
        /// renderer except the theme one gets the owner's GDI cache.
        /// </summary>
        private void CreateRenderer(UiFlatStyle flatStyle)
        {
            if (this.flatStyle == flatStyle && this.renderer != null)
            {
                return;
            }

            switch (flatStyle)
            {
                case UiFlatStyle.Default:
                {
                    this.renderer = new XPThemeScrollBarRenderer(this.owner.Handle);
                    return;
                }
                case UiFlatStyle.Office2003:
                {
                    this.renderer = new FlatPainter(this.owner.GDICache);
                    return;
                }
                case UiFlatStyle.Popup:
                {
                    this.renderer = new DefaultColorPainter(this.owner.GDICache);
                    return;
                }
                case UiFlatStyle.Flat:
                {
                    this.renderer = new DisabledAwarePainter(this.owner.GDICache);
                    return;
                }
                case UiFlatStyle.System:
                {
                    this.renderer = new ClassicPainter(this.owner.GDICache);
                    return;
                }
                default:
                {
                    this.renderer = new StandardPainter(this.owner.GDICache);
                    return;
                }
            }
        }

        /// <summary>
        /// The rightmost left edge that keeps the thumb clear of the second button: 200 - 17 - 16 =
        /// 167 in the example.
        /// </summary>
        private int ThumbLogicalLastPos
        {
            get { return owner.ClientRectangle.Width - systemHScrollBarHeight - ThumbLength; }
        }

        /// <summary>
        /// When one LargeChange step of track is shorter than MIN_THUMB_WIDTH, the shortfall is
        /// removed from the track. With Range 1000, LargeChange 10 and a 166-pixel span, a step is
        /// 1 pixel, the overflow is 5, and TrackLength drops to 161.
        /// </summary>
        private int GetThumbOverflow()
        {
            int oneUnitTravelLength = (int)((owner.ClientRectangle.Width - systemHScrollBarHeight * 2) / ((float)owner.Range / (float)owner.LargeChange));
            return System.Math.Max(MIN_THUMB_WIDTH - oneUnitTravelLength, 0);
        }

        /// <summary>
        /// Rectangle.Empty tells DrawScrollBar to skip the page highlight.
        /// </summary>
        private Rectangle GetPageRectangle()
        {
            switch (this.hoveredButton)
            {
                case ScrollBarMode.First:
                {
                    return this.TrackBeforeThumbRectangle;
                }
                case ScrollBarMode.Second:
                {
                    return this.TrackAfterThumbRectangle;
                }
                default:
                {
                    return Rectangle.Empty;
                }
            }
        }


        #region IScrollBarLayout

        // The scroll bar names the parts by what it does with them: the track before the thumb
        // pages back, the track after it pages on, and the thumb blinks while focused.
        Rectangle IScrollBarLayout.FirstArrowBounds { get { return FirstButtonRectangle; } }
        Rectangle IScrollBarLayout.SecondArrowBounds { get { return SecondButtonRectangle; } }
        Rectangle IScrollBarLayout.ThumbBounds { get { return TrackBeforeThumbRectangle; } }
        Rectangle IScrollBarLayout.TrackBounds { get { return TrackAfterThumbRectangle; } }
        Rectangle IScrollBarLayout.PageBounds { get { return ThumbRectangle; } }
        int IScrollBarLayout.ThumbLength { get { return ThumbLength; } }
        int IScrollBarLayout.PageLength { get { return ThumbPosition; } }
        /// <summary>
        /// FlatStyle and Mode pass through to FlatStyle and HotPart, so setting FlatStyle through
        /// the interface also rebuilds the renderer.
        /// </summary>
        UiFlatStyle IScrollBarLayout.FlatStyle { get { return FlatStyle; } set { FlatStyle = value; } }
        ScrollBarMode IScrollBarLayout.Mode { get { return HotPart; } set { HotPart = value; } }

        #endregion

        #endregion // Private methods
    }

    #endregion // XSiBarPainter

    #region TextPainter

    /// <summary>
    /// Office2003 renderer: a checkered track, flat two-tone buttons and thumb, and a solid page
    /// fill.
    /// </summary>
    internal class FlatPainter : IScrollBarRenderer
    {
        #region Fields

        private GDIObjectCache gdiObjCache;

        #endregion // Fields

        #region Constructors and the Destructor

        public FlatPainter()
        {
            this.gdiObjCache = ButtonPainter.DefaultGdiCache;
        }

        public FlatPainter(GDIObjectCache cashe)
        {
            this.gdiObjCache = cashe;
        }
    
        #endregion // Constructors and the Destructor

        #region IScrollBarRenderer Members

        void IScrollBarRenderer.DrawBackground(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            // The track is a checker of BackColor and ForeColor. AlphaLevel replaces their alpha
            // unless it is 255.
            ButtonPainter.FillPatternRectangle(g, rc, style.BackColor, style.ForeColor, style.BackOptions.AlphaLevel);
        }

        void IScrollBarRenderer.DrawButton(Graphics g, Rectangle rc, UiStyle style, ArrowGlyph arrowGlyph, DrawState drawState)
        {
            ButtonPainter.DrawArrowButtonHighlighted(g, rc, arrowGlyph, style.BackColor, style.ForeColor, drawState, style);
        }

        /// <summary>
        /// Draws a one-pixel raised frame filled with BackColor. A Focused thumb is also checkered
        /// inside, one pixel in from each edge.
        /// </summary>
        void IScrollBarRenderer.DrawThumb(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            ButtonPainter.DrawTwoToneBorder(
                g,
                rc,
                style.BackColor,
                ControlPaint.LightLight(style.BackColor),
                ColorHelper.GetBorderColor(style.BackColor),
                style);

            if (drawState == DrawState.Focused)
            {
                ButtonPainter.FillPatternRectangle(g, Rectangle.Inflate(rc, -1, -1), style.BackColor, style.ForeColor, style.BackOptions.AlphaLevel);
            }
        }

        void IScrollBarRenderer.DrawPage(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            // The page is a solid BackColor fill using a brush borrowed from the cache.
            SolidBrush brush = gdiObjCache.GetSolidBrush(style.BackColor);
            g.FillRectangle(brush, rc);
            gdiObjCache.ReleaseSolidBrush(brush);
        }

        #endregion // IScrollBarRenderer Members
    }

    #endregion // TextPainter

    #region ImagePainter

    /// <summary>
    /// Wraps a FlatPainter and overrides only the Normal button and the Normal, Focused and Hot
    /// thumb; background and page are delegated unchanged.
    /// </summary>
    internal class DisabledAwarePainter : IScrollBarRenderer
    {
        #region Fields

        private IScrollBarRenderer innerPainter = null;

        private GDIObjectCache gdiObjCache;

        #endregion // Fields

        #region Constructors and the Destructor

        public DisabledAwarePainter()
        {
            this.gdiObjCache = ButtonPainter.DefaultGdiCache;
            this.innerPainter = new FlatPainter(gdiObjCache);
        }

        public DisabledAwarePainter(GDIObjectCache cashe)
        {
            gdiObjCache = cashe;
            this.innerPainter = new FlatPainter(gdiObjCache);
        }
    
        #endregion // Constructors and the Destructor

        #region IScrollBarRenderer Members

        void IScrollBarRenderer.DrawBackground(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            innerPainter.DrawBackground(g, rc, style, orientation, drawState);
        }

        void IScrollBarRenderer.DrawButton(Graphics g, Rectangle rc, UiStyle style, ArrowGlyph arrowGlyph, DrawState drawState)
        {
            // Normal buttons use the style's own background and borders with a 7 by 4 arrow. Other
            // states get FlatPainter's highlighted buttons.
            switch (drawState)
            {
                case DrawState.Normal:
                {
                    ButtonPainter.DrawArrowButtonFace(g, rc, arrowGlyph, style.BackColor, style.ForeColor, ColorHelper.GetBorderColor(style.BackColor), style);
                    return;
                }
                default:
                {
                    this.innerPainter.DrawButton(g, rc, style, arrowGlyph, drawState);
                    return;
                }
            }
        }

        void IScrollBarRenderer.DrawThumb(Graphics g, Rectangle rc, UiStyle style,Orientation orientation, DrawState drawState)
        {
            // A Normal thumb is the style's own background and borders. Focused and Hot draw
            // FlatPainter's Normal thumb, and any other state draws nothing.
            switch (drawState)
            {
                case DrawState.Normal:
                {
                    Drawing drw = new Drawing();
                    drw.DrawBackground(g, style, rc);
                    drw.DrawBorders(g, style, rc);
                    return;
                }
                case DrawState.Focused:
                case DrawState.Hot:
                {
                    this.innerPainter.DrawThumb(g, rc, style, orientation, DrawState.Normal);
                    return;
                }
            }
        }

        void IScrollBarRenderer.DrawPage(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            this.innerPainter.DrawPage(g, rc, style, orientation, drawState);
        }

        #endregion // IScrollBarRenderer Members
    }

    #endregion // ImagePainter

    #region HotImagePainter

    /// <summary>
    /// Popup renderer: raised 3D buttons and thumb over a checkered track. An empty BackColor falls
    /// back to SystemColors.Control for the buttons and thumb.
    /// </summary>
    internal class DefaultColorPainter : IScrollBarRenderer
    {
        #region Constants

        protected const int ThumbBorderWidth = 8;
        protected const int GripWidth = 8;

        protected const int MinGripTrackSize = 12;

        #endregion // Constants
        
        #region Fields

        private GDIObjectCache gdiObjCache;

        #endregion // Fields

        #region Constructors and the Destructor

        public DefaultColorPainter()
        {
            this.gdiObjCache = ButtonPainter.DefaultGdiCache;
        }

        public DefaultColorPainter(GDIObjectCache cashe)
        {
            this.gdiObjCache = cashe;
        }

        #endregion // Constructors and the Destructor
        
        #region IScrollBarRenderer Members

        void IScrollBarRenderer.DrawBackground(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            ButtonPainter.FillPatternRectangle(g, rc, style.BackColor, style.ForeColor, style.BackOptions.AlphaLevel);
        }

        void IScrollBarRenderer.DrawButton(Graphics g, Rectangle rc, UiStyle style, ArrowGlyph arrowGlyph, DrawState drawState)
        {
            Color
                backColor = style.BackColor;
            if (backColor.IsEmpty)
                backColor = SystemColors.Control;

            // The state picks the look: Focused is flat, Disabled has an engraved arrow, and other
            // states are raised with the arrow offset up and left.
            ButtonPainter.DrawArrowButtonByState(g, rc,arrowGlyph,backColor,style.ForeColor,drawState,style);
        }

        void IScrollBarRenderer.DrawThumb(Graphics g, Rectangle rc, UiStyle style,Orientation orientation, DrawState drawState)
        {
            Color
                backColor = style.BackColor;
            if (backColor.IsEmpty)
                backColor = SystemColors.Control;

            // DrawRaisedFace paints a two-pixel frame, so the Focused checker below starts two
            // pixels in from each edge.
            ButtonPainter.DrawRaisedFace(g, rc, backColor, style);

            if (drawState == DrawState.Focused)
            {
                ButtonPainter.FillPatternRectangle(g, Rectangle.Inflate(rc, -2, -2), backColor, style.ForeColor, style.BackOptions.AlphaLevel);
            }
        }

        void IScrollBarRenderer.DrawPage(Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DrawState drawState)
        {
            // The page is a solid BackColor fill; unlike the buttons, an empty BackColor gets no
            // fallback.
            SolidBrush brush = gdiObjCache.GetSolidBrush(style.BackColor);
            g.FillRectangle(brush, rc);
            gdiObjCache.ReleaseSolidBrush(brush);
        }

        #endregion // IScrollBarRenderer Members
    }

    #endregion // HotImagePainter
}
