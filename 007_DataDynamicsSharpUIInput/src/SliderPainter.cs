/*
 * Lays out and paints a horizontal slider for a UiSlider and turns mouse drags into slider values.
 * Geometry is worked out on each access from the slider's client width, tick style and current
 * Value: an inset track rectangle, a thumb x position scaled from Value, and the rectangles on
 * either side of the thumb. The drawing itself is handed to an ITrackBarRenderer that SetSliderUI
 * picks by flat style. DrawSlider calls it in a fixed order: background, then track, then thumb.
 * UpdatePosition adds the signed mouse movement to the slider's logicalPosition and maps that back
 * through the same track width to a clamped Value.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
    #region SliderPainter 

    internal class SliderPainter : ISliderRenderer
    {
        /// <summary>
        /// Used as the thumb's width (ThumbWidth), not the track's; half of it, 5 with integer
        /// division, is how far the thumb may overhang either end of the track.
        /// </summary>
        private const int TrackBarWidth = 11;
        /// <summary>
        /// Height of both the inset track rectangle and the thumb rectangle.
        /// </summary>
        private const int TrackBarHeight = 22;
        /// <summary>
        /// Inset on the left and right of the control; ClientRectangle takes it off both sides, so
        /// the track is 26 pixels narrower than the control.
        /// </summary>
        private const int TrackLineWidth = 13;
        /// <summary>
        /// Top offset of the track when no ticks are drawn above it.
        /// </summary>
        private const int TrackLineTickHeight = 2;
        /// <summary>
        /// Top offset of the track when ticks are drawn above it, which leaves room for them.
        /// </summary>
        private const int TrackLineMargin = 10;
        private const int TrackLineMarginV = 6;

        private UiSlider slider;	
        /// <summary>
        /// Chosen by SetSliderUI; DrawSlider calls through it without a null check, and the
        /// constructor always sets it.
        /// </summary>
        private ITrackBarRenderer sliderPainter = null;	
        private UiFlatStyle flatStyle = UiFlatStyle.Office2003;

        public SliderPainter(UiSlider slider,UiFlatStyle flatStyle)
        {
            this.slider = slider;
            // Constructing the painter forces the control to 104 by 34 pixels, replacing any
            // earlier size.
            slider.Size = new Size(104,34);
            this.flatStyle = flatStyle;
            // flatStyle already equals the argument here, so SetSliderUI goes on to build a
            // painter only because sliderPainter is still null.
            SetSliderUI(flatStyle);
        }

        public void DrawSlider(Graphics g, DrawState thumbDrawState)
        {
            // Enabled and focused gives Focused, enabled alone gives Normal, and disabled gives
            // Disabled, whatever thumb state the caller passed.
            DrawState drawState =  slider.Enabled ? slider.Focused ? DrawState.Focused : DrawState.Normal : DrawState.Disabled;
            UiStyle style;

            style = ButtonPainter.GetControlStyle(slider.Styles.BackgroundStyle,drawState,slider,false);
            // The background fills the whole control, while the track uses this class's inset
            // ClientRectangle; both are drawn horizontally with the background style.
            sliderPainter.DrawBackground(g,slider.ClientRectangle,style,Orientation.Horizontal,drawState);
            // The track is always drawn in the Normal state, even when the slider is disabled or
            // focused.
            sliderPainter.DrawTrack(g,this.ClientRectangle,style,Orientation.Horizontal,DrawState.Normal);

            // Each style from GetControlStyle is disposed once drawn, so the variable can be
            // reused for the thumb.
            ButtonPainter.DisposeStyle(style);

            // Draw thumb
            if(slider.Enabled)
            {
                // Flat and Popup ignore hot or pressed thumb states and draw the thumb as Normal;
                // a disabled slider gets no thumb at all.
                thumbDrawState = this.FlatStyle5 == UiFlatStyle.Flat || this.FlatStyle5 == UiFlatStyle.Popup ? DrawState.Normal : thumbDrawState;
                style = ButtonPainter.GetControlStyle(slider.Styles.ThumbStyle,thumbDrawState,slider,true);
                sliderPainter.DrawThumb(g,this.ThumbRect,style,Orientation.Horizontal,thumbDrawState);
                ButtonPainter.DisposeStyle(style);
            }
        }

        public void UpdatePosition(MouseEventArgs mouseEvent)
        {
            int curr_mouse_X = mouseEvent.X;
            int change_in_mouse_pos = 0;
            // Both branches give the same signed difference, current X minus stored X; a move from
            // 40 to 31 gives -9. LastMousePosition is read here but not updated, so the delta is
            // measured against whatever point the slider last stored.
            if(curr_mouse_X >= slider.LastMousePosition.X)
            {
                change_in_mouse_pos = curr_mouse_X - slider.LastMousePosition.X;
            }
            else
            {
                change_in_mouse_pos = (slider.LastMousePosition.X - curr_mouse_X) * (-1);
            }          

            // logicalPosition accumulates in pixels and may run past either end of the track; only
            // the value derived from it is clamped.
            slider.logicalPosition += change_in_mouse_pos;
            slider.Value = logicalPosToValue(slider.logicalPosition );
        }

        public UiFlatStyle FlatStyle5
        {
            get { return flatStyle;}
            set
            {
                // SetSliderUI must run before flatStyle is updated: it compares the stored style
                // with the new one and returns early when they match, so assigning first would
                // keep the old painter.
                SetSliderUI(value);
                flatStyle = value; 
            }
        }

        // Named as the slider uses them: the track before the thumb takes a page off, the track
        // after it adds one.
        Rectangle ISliderRenderer.TrackBounds { get { return FilledTrackRect; } }
        Rectangle ISliderRenderer.ThumbBounds { get { return UnfilledTrackRect; } }
        Rectangle ISliderRenderer.TrackRegion { get { return ThumbRect; } }
        int ISliderRenderer.ThumbLength { get { return ThumbWidth; } }
        int ISliderRenderer.ThumbOffset { get { return ThumbX; } }
        UiFlatStyle ISliderRenderer.FlatStyle { get { return FlatStyle5; } set { FlatStyle5 = value; } }

        /// <summary>
        /// Starts at the track's left edge and takes ThumbX as its width.
        /// </summary>
        public Rectangle FilledTrackRect
        {
            get
            {
                Rectangle rcT=ClientRectangle;
                return new Rectangle(rcT.Left,rcT.Top,ThumbX,rcT.Height);
            }
        }

        /// <summary>
        /// Runs from the thumb's right edge to the track's right edge.
        /// </summary>
        public Rectangle UnfilledTrackRect
        {
            get
            {
                Rectangle rcT=ClientRectangle;
                int left = ThumbRect.Right;
                return new Rectangle(left,rcT.Top,rcT.Right-left,rcT.Height);
            }
        }

        // Width of the trackbar in logical units
        private int TrackBarWidthL
        {
            // The control width minus 26, or 0 when the control is narrower than that.
            get {return ClientRectangle.Width;}
        }

        public int ThumbWidth
        {
            get {return TrackBarWidth;}
        }

        /// <summary>
        /// Sits at ThumbX on the track's top edge and is 11 by 22, so it shares the track's height.
        /// </summary>
        internal Rectangle ThumbRect
        {
            get
            {
                return new Rectangle(ThumbX, ClientRectangle.Top, ThumbWidth, TrackBarHeight);
            }
        }

        internal int ThumbX
        {
            get
            {
                Rectangle sliderRect = ClientRectangle;
                // At the extremes the thumb centre sits on the track ends: with the default
                // 104-pixel control the track is (13, y, 78, 22), so leftMost is 8 and rightMost
                // is 86.
                int leftMost = sliderRect.Left - (ThumbWidth/2);
                int rightMost = sliderRect.Right - (ThumbWidth/2);
				
                // Minimum and Maximum map straight to the ends without the scaling below.
                if(slider.Value == slider.Minimum)
                    return leftMost;
                else if (slider.Value == slider.Maximum)
                    return rightMost;          

                int val = (slider.Value - slider.Minimum);
                // Scales the offset from Minimum by track width over Range with integer division,
                // then clamps: Minimum 0, Range 10 and Value 5 on a 78-pixel track give 5*78/10 =
                // 39, plus 8 = 47.
                int phyVal = ( val* this.TrackBarWidthL)/slider.Range + leftMost;
                return Math.Min(Math.Max(phyVal, leftMost), rightMost);
            }
        }       

        private int logicalPosToValue(int logicalPos)
        {
            // Calculate value of track bar
            float floatLogicalPos = logicalPos;
            // Reverses ThumbX's scaling in float and truncates toward zero: logicalPos 39 with
            // Range 10 on a 78-pixel track gives 390/78 = 5 before Minimum is added.
            int tempValue = (int)((slider.Range * floatLogicalPos)/(TrackBarWidthL));
            tempValue +=slider.Minimum;                   
            // Clamps into Minimum..Maximum, so a drag past either end of the track stops at the
            // limit.
            return Math.Max(slider.Minimum,Math.Min(tempValue,slider.Maximum));
        }   

        // Rectangle of the client area
        private Rectangle ClientRectangle
        {
            get
            {
                int width = slider.ClientRectangle.Width;
                // Takes 13 pixels off each side and clamps at zero, so a control narrower than 26
                // pixels yields an empty track.
                int W = Math.Max(width - (TrackLineWidth*2),0);
                // Ticks below or none put the track 2 pixels from the top; TopLeft or Both move it
                // to 10 to leave room for ticks above. The height is 22 either way.
                if(slider.TickStyle == TickStyle.BottomRight || slider.TickStyle == TickStyle.None)
                    return new Rectangle(TrackLineWidth
                        ,TrackLineTickHeight
                        ,W
                        ,TrackBarHeight);             // top area is less than bottom area

                return new Rectangle(TrackLineWidth
                    ,TrackLineMargin
                    ,W
                    ,TrackBarHeight);            // top area is bigger than bottom area
            }
        }

        private void SetSliderUI(UiFlatStyle flatStyle)
        {
            // Skips rebuilding when the style is unchanged and a painter already exists.
            if(this.flatStyle == flatStyle && sliderPainter != null) return;

            // Office2003 uses XpSliderPainter, Flat and Popup share ClassicSliderPainter, and
            // System and Standard each get their own renderer. Any other value falls back to the
            // image-based renderer. A new instance replaces the previous painter each time.
            switch (flatStyle)
            {
                case UiFlatStyle.Office2003:
                    sliderPainter = new XpSliderPainter(slider);
                    break;
                case UiFlatStyle.Popup:
                case UiFlatStyle.Flat:
                    sliderPainter = new ClassicSliderPainter(slider);
                    break;
                case UiFlatStyle.System:
                    sliderPainter = new ClassicSliderRenderer(slider);
                    break;
                case UiFlatStyle.Standard:
                    sliderPainter = new StandardSliderRenderer(slider);
                    break;
                default:
                    sliderPainter = new ImageSliderRenderer(slider);
                    break;
            }
        }
    }

    #endregion
}
