/*
 * Provides three interchangeable ways to paint a slider's background, track and thumb, plus the
 * shared geometry and tick drawing they call. Each renderer keeps only the UiSlider it was built
 * with. It reads orientation, tick style, range and tick frequency from that slider on every call
 * and takes its colors from the UiStyle passed in. SliderDrawing supplies a fixed 4-pixel groove
 * inside the given rectangle, tick marks along its edges, and a thumb polygon whose point faces
 * the ticks. Pens and brushes taken from the slider's GDI cache are released after use.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using DataDynamics.InternalClasses;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
    /// <summary>
    /// Frames the background, draws the track as a raised bevel and, when the thumb style has an
    /// image, draws that image turned to face the ticks.
    /// </summary>
    internal class ImageSliderRenderer : ITrackBarRenderer
    {
        private UiSlider slider;
        public ImageSliderRenderer(UiSlider Slider){slider=Slider;}
        void ITrackBarRenderer.DrawBackground(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState) 
        {
            ButtonPainter.DrawFrameAndGetContent(g,rc,style,slider.GDICache);
        }
        public void DrawTrack(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState) 
        {
            Color Color = ButtonPainter.GetEffectiveForeColor(style,slider);
            // Ticks follow the slider's own orientation and tick style rather than the orientation
            // argument.
            SliderDrawing.DrawTicks(g,rc,Color,slider.Range,slider.TickFrequency,slider.Orientation,slider.TickStyle,slider.GDICache);

            Color bkColor = ButtonPainter.GetEffectiveBackColor(style,slider);
            // A transparent back color is replaced by the system control color before the bevel is
            // drawn.
            if(bkColor==Color.Transparent)bkColor = SystemColors.Control;

            ButtonPainter.DrawBevelRaised(g,
                SliderDrawing.GetTrackBounds(rc,slider.Orientation),
                bkColor,style);
        }
        void ITrackBarRenderer.DrawThumb(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState)
        {
            if(style.Image==null)
            {
                // Without an image the thumb is drawn as a framed box; for a vertical thumb whose
                // back fill is an image, the style first goes through
                // ButtonPainter.ToggleGradientStyle.
                if(orientation == Orientation.Vertical && style.BackOptions.Style == FillStyle.Image)
                    style = ButtonPainter.ToggleGradientStyle(style);

                ButtonPainter.DrawFrameAndGetContent(g,rc,style,slider.GDICache);
                return;
            }

            int x,y;
            // The image is used unturned only on a horizontal slider with ticks below; every other
            // combination draws a rotated copy.
            if(slider.Orientation==Orientation.Horizontal && slider.TickStyle == TickStyle.BottomRight)
            {
                // Centres the image in the thumb rectangle: an 11-pixel-wide image in an 11-pixel
                // thumb gives x = Left + 5 - 5 = Left.
                x = rc.Left + (rc.Width/2) - (style.Image.Width/2);
                y = rc.Top + (rc.Height/2) - (style.Image.Height/2);
                g.DrawImage(style.Image,x,y);
            }
            else
            {
                // The rotation is applied to a new Bitmap copy so style.Image itself stays
                // unturned; the copy is disposed once drawn.
                Image img = new Bitmap(style.Image);
                // Vertical with ticks on the left turns 90 degrees and other vertical cases turn
                // 270. Horizontal with ticks above, on both sides or none turns 180.
                if(slider.Orientation==Orientation.Vertical)
                {if(slider.TickStyle==TickStyle.TopLeft)
                    img.RotateFlip(RotateFlipType.Rotate90FlipNone);
                    else img.RotateFlip(RotateFlipType.Rotate270FlipNone);
                }
                else img.RotateFlip(RotateFlipType.Rotate180FlipNone);
                x = rc.Left + (rc.Width/2) - (img.Width/2);
                y = rc.Top + (rc.Height/2) - (img.Height/2);
                g.DrawImage(img,x,y);
                img.Dispose();
            }
        }
    }

    /// <summary>
    /// Draws the track as a checkered groove and the thumb as a filled, outlined polygon pointing
    /// at the ticks.
    /// </summary>
    internal class StandardSliderRenderer : ITrackBarRenderer
    {
        private UiSlider slider;
        public StandardSliderRenderer(UiSlider Slider){slider=Slider;}
        
        void ITrackBarRenderer.DrawBackground(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState) 
        {
            ButtonPainter.DrawFrameAndGetContent(g,rc,style,slider.GDICache);
        }
        
        public void DrawTrack(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState) 
        {
            // The style's fore color is used unless it is Color.Empty, in which case the control's
            // ForeColor colors the ticks.
            Color foreColor = (style.ForeColor != Color.Empty) ? style.ForeColor : slider.ForeColor;
            SliderDrawing.DrawTicks(g,rc,foreColor,slider.Range,slider.TickFrequency,slider.Orientation,slider.TickStyle,slider.GDICache);

            // The checker pairs the style's back color with an adjusted border shade of it; this
            // brush is created here rather than taken from the cache, so it is disposed after the
            // fill.
            Brush b = ButtonPainter.CreateCheckerBrush(style.BackColor,ColorHelper.GetAdjustedBorderColor(style.BackColor));
            g.FillRectangle(b,SliderDrawing.GetTrackBounds(rc,slider.Orientation));
            b.Dispose();
        }
        
        void ITrackBarRenderer.DrawThumb(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState)
        {
            Color bkColor = ButtonPainter.GetEffectiveBackColor(style,slider);
            SliderDrawing.DrawThumbShape(g,rc,orientation,slider.TickStyle,bkColor,style.Border.Color,slider.GDICache);
        }
    }

    /// <summary>
    /// Like StandardSliderRenderer, but colors come from ButtonPainter's effective colors, and hot
    /// or focused thumbs are drawn by ClassicSliderPainter.
    /// </summary>
    internal class ClassicSliderRenderer : ITrackBarRenderer
    {
        private UiSlider slider;
        public ClassicSliderRenderer(UiSlider Slider){slider=Slider;}
        
        void ITrackBarRenderer.DrawBackground(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState) 
        {
            ButtonPainter.DrawFrameAndGetContent(g,rc,style,slider.GDICache);
        }
        
        public void DrawTrack(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState) 
        {
            Color Color = ButtonPainter.GetEffectiveForeColor(style,slider);
            SliderDrawing.DrawTicks(g,rc,Color,slider.Range,slider.TickFrequency,slider.Orientation,slider.TickStyle,slider.GDICache);

            Color bkColor = ButtonPainter.GetEffectiveBackColor(style,slider);
            Brush b = ButtonPainter.CreateCheckerBrush(bkColor,ColorHelper.GetAdjustedBorderColor(bkColor));
            g.FillRectangle(b,SliderDrawing.GetTrackBounds(rc,slider.Orientation));
            b.Dispose();
        }
        void ITrackBarRenderer.DrawThumb(Graphics g,Rectangle rc,UiStyle style,Orientation orientation,DrawState drawState)
        {
            // A new ClassicSliderPainter is built on each hot or focused paint and only its
            // DrawThumb is used; other states draw the plain polygon.
            if(drawState==DrawState.Hot || drawState==DrawState.Focused)
            {
                ITrackBarRenderer sliderPainter = new ClassicSliderPainter(slider);
                sliderPainter.DrawThumb(g,rc,style,orientation,drawState);
                return;
            }
			
            Color bkColor = ButtonPainter.GetEffectiveBackColor(style,slider);
            SliderDrawing.DrawThumbShape(g,rc,orientation,slider.TickStyle,bkColor,style.Border.Color,slider.GDICache);
        }
    }

    /// <summary>
    /// Static geometry and drawing helpers shared by the renderers; they keep no state between
    /// calls.
    /// </summary>
    internal sealed class SliderDrawing
    {
        internal static Rectangle GetTrackBounds(Rectangle clientRect,Orientation orientation) 
        {
            // A 4-pixel groove 9 pixels in from the top (or left) edge: the track (13, 2, 78, 22)
            // gives the groove (13, 11, 78, 4).
            if(orientation == Orientation.Horizontal)
                return new Rectangle(clientRect.X,clientRect.Top+9,clientRect.Width,4);
            return new Rectangle(clientRect.X+9,clientRect.Top,4,clientRect.Height);
        }

        internal static void DrawTicks(Graphics g,Rectangle rc,Color foreColor,int range,int tickFrequency,Orientation orientation,TickStyle tickStyle,GDIObjectCache cache)
        {
            // A negative frequency counts as positive, and zero becomes range, which leaves a
            // single tick at the start plus the two end marks.
            tickFrequency = Math.Abs(tickFrequency);
            if(tickFrequency==0)tickFrequency = range;
			
            // Returns before a pen is taken from the cache, so nothing needs releasing.
            if(tickStyle == TickStyle.None)
                return;
			
            Pen p = cache.GetPen(foreColor,1);
			
            if(orientation==Orientation.Horizontal)
            {
                // Float spacing spreads ticks over the whole width: width 78, range 10 and
                // frequency 2 give 7.8 pixels per step and offsets 0, 15, 31, 46 and 62 after
                // truncation.
                float pixelsPerStep = ((float)rc.Width)/range;

                if(tickStyle == TickStyle.BottomRight || tickStyle == TickStyle.Both)
                {
                    // rc is a copy, so growing it only moves these ticks 2 pixels below the track
                    // within this call; the end marks are one pixel longer than the inner ticks.
                    rc.Height += 2;
					
                    g.DrawLine(p,new Point(rc.Left,rc.Bottom)
                        ,new Point(rc.Left,rc.Bottom+3));
					
                    g.DrawLine(p,new Point(rc.Right,rc.Bottom)
                        ,new Point(rc.Right,rc.Bottom+3));
					
                    // The loop stops before range, so the right end is marked only by the separate
                    // end mark.
                    for(int i=0;i<range;i+=tickFrequency)
                    {
                        int x = rc.Left + (int)(pixelsPerStep*i);
						
                        Point tickStart = new Point(x,rc.Bottom);
						
                        Point tickEnd = new Point(x,rc.Bottom+2);
						
                        g.DrawLine(p,tickStart,tickEnd);
                    }
                }
                if(tickStyle == TickStyle.TopLeft || tickStyle == TickStyle.Both)
                {
                    // Moving Y up places the upper ticks 2 pixels above the track; in the Both
                    // case the height change above leaves Top unchanged, so it does not shift
                    // these.
                    rc.Y -= 2;
					
                    g.DrawLine(p,new Point(rc.Left,rc.Top-3)
                        ,new Point(rc.Left,rc.Top));

                    g.DrawLine(p,new Point(rc.Right,rc.Top-3)
                        ,new Point(rc.Right,rc.Top));
					
                    for(int i=0;i<range;i+=tickFrequency)
                    {
                        int x = rc.Left + (int)(pixelsPerStep*i);
						
                        Point tickStart = new Point(x,rc.Top-2);

                        Point tickEnd = new Point(x,rc.Top);
						
                        g.DrawLine(p,tickStart,tickEnd);
                    }
                }
            }
            else
            {
                // The vertical layout mirrors the horizontal one, spacing ticks down the height
                // and placing them right or left of the track.
                float pixelsPerStep = ((float)rc.Height)/range;
				
                if(tickStyle == TickStyle.BottomRight || tickStyle == TickStyle.Both)
                {
                    rc.Width += 2;
					
                    g.DrawLine(p,new Point(rc.Right,rc.Top)
                        ,new Point(rc.Right+3,rc.Top));
					
                    g.DrawLine(p,new Point(rc.Right,rc.Bottom)
                        ,new Point(rc.Right+3,rc.Bottom));
					
                    for(int i=0;i<range;i+=tickFrequency)
                    {
                        int y = rc.Top + (int)(pixelsPerStep*i);
						
                        Point tickStart = new Point(rc.Right,y);
						
                        Point tickEnd = new Point(rc.Right+2,y);
						
                        g.DrawLine(p,tickStart,tickEnd);
                    }
                }
                if(tickStyle == TickStyle.TopLeft || tickStyle == TickStyle.Both)
                {
                    rc.X -= 2;
					
                    g.DrawLine(p,new Point(rc.Left-3,rc.Top)
                        ,new Point(rc.Left,rc.Top));

                    g.DrawLine(p,new Point(rc.Left-3,rc.Bottom)
                        ,new Point(rc.Left,rc.Bottom));
					
                    for(int i=0;i<range;i+=tickFrequency)
                    {
                        int y = rc.Top + (int)(pixelsPerStep*i);
						
                        Point tickStart = new Point(rc.Left-2,y);

                        Point tickEnd = new Point(rc.Left,y);
						
                        g.DrawLine(p,tickStart,tickEnd);
                    }
                }
            }
			
            // Released once, after whichever branches ran, matching the single GetPen above.
            cache.ReleasePen(p);
        }
        internal static void DrawThumbShape(Graphics g,Rectangle rc,Orientation orientation,TickStyle tickStyle,Color backColor,Color borderColor,GDIObjectCache cache)
        {
            // Fill comes before outline so the border is drawn on top; both cached objects are
            // handed back afterwards.
            SolidBrush b = cache.GetSolidBrush(backColor);
            Pen p = cache.GetPen(borderColor,1);
            Point[] pts = SliderDrawing.GetThumbPolygon(rc,orientation,tickStyle);
            g.FillPolygon(b,pts);
            g.DrawPolygon(p,pts);

            cache.ReleaseSolidBrush(b);
            cache.ReleasePen(p);
        }

        internal static Point[] GetThumbPolygon(Rectangle rc,Orientation orientation,TickStyle tickStyle)
        {
            // Ticks below or none on a horizontal slider give a pentagon pointing down. Narrowing
            // by 1 keeps the right edge inside rc: rc (47, 2, 11, 22) becomes width 10, the band
            // starts at y 19, and the points are (52, 24), (57, 19), (57, 2), (47, 2), (47, 19). A
            // vertical slider falls through to the checks below.
            if(tickStyle == TickStyle.None ||  tickStyle == TickStyle.BottomRight)
                if(orientation == Orientation.Horizontal)
                {
                    rc.Width -= 1;
                    Rectangle pointBand = new Rectangle(rc.X,rc.Y+17,rc.Width,5);
                    Point tip = new Point(pointBand.X+5,pointBand.Bottom);
                    Point[] pts = new Point[5] {tip,
						new Point(rc.Right,pointBand.Top),
						new Point(rc.Right,rc.Top),
						new Point(rc.Left,rc.Top),
						new Point(pointBand.Left,pointBand.Top)};
                    return pts;
                }

            // Ticks above flip the shape: the 5-pixel band sits at the top edge and the point is
            // at the top.
            if(tickStyle == TickStyle.TopLeft && orientation == Orientation.Horizontal)
            {
                rc.Width -= 1;
				
                Rectangle pointBand = new Rectangle(rc.X,rc.Y,rc.Width,5);
                Point tip = new Point(pointBand.X+5,pointBand.Top);
				
                Point[] pts = new Point[5]{tip,
                    new Point(rc.Right,pointBand.Bottom),
                    new Point(rc.Right,rc.Bottom),
                    new Point(rc.Left,rc.Bottom),
                    new Point(rc.Left,pointBand.Bottom)};
                return pts;
            }

            // Vertical with ticks on the right or none: the band is 17 pixels in from the left,
            // and the point faces right 5 pixels below the top.
            if(tickStyle == TickStyle.None ||  tickStyle == TickStyle.BottomRight)
                if(orientation == Orientation.Vertical)
                {
                    rc.Height -= 1;
                    Rectangle pointBand = new Rectangle(rc.X+17,rc.Y,5,rc.Height);
                    Point tip = new Point(pointBand.Right,rc.Top+5);
                    Point[] pts = new Point[5] {
						tip,
						new Point(pointBand.Left,rc.Bottom),
						new Point(rc.Left,rc.Bottom),
						new Point(rc.Left,rc.Top),
						new Point(pointBand.Left,rc.Top)};
                    return pts;
                }

            // Ticks on the left put the point on the left edge, 5 pixels below the top.
            if(tickStyle == TickStyle.TopLeft && orientation == Orientation.Vertical)
            {
                rc.Height -= 1;
                Rectangle pointBand = new Rectangle(rc.X,rc.Y,5,rc.Height);
                Point tip = new Point(rc.X,rc.Top+5);
                Point[] pts = new Point[5]{
					tip,
					new Point(pointBand.Right,rc.Bottom),
					new Point(rc.Right,rc.Bottom),
					new Point(rc.Right,rc.Top),
					new Point(pointBand.Right,rc.Top)};
                return pts;
            }

            // Ticks on both sides reach here and get a plain rectangle, inset by one pixel on the
            // right and bottom so the outline stays within rc.
            return new Point[]
                       {
                           new Point(rc.X,rc.Y),
                           new Point(rc.Right-1,rc.Y),
                           new Point(rc.Right-1,rc.Bottom-1),
                           new Point(rc.Left,rc.Bottom-1)
                       };
        }
    }
}
