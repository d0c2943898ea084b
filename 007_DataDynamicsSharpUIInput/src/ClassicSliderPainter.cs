using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Renderer class for the uiSlider (Default Style).
	/// </summary>
	internal class ClassicSliderPainter : ITrackBarRenderer
	{
		/// <summary>
		/// Thumb size and tick length for the classic look; none of these three constants is read
		/// in this class.
		/// </summary>
		protected const int ThumbWidth = 8;

		protected const int ThumbHeight = 8;

		protected const int TickLength = 12;

		/// <summary>
		/// Saves the <see cref="UiSlider"/> control.
		/// </summary>
		private UiSlider AdaptedSlider;

		/// <summary>
		/// Saves the <see cref="UiSliderStyles"/> enumeration.
		/// </summary>
		private UiSliderStyles SliderStyle;

		/// <summary>
		/// Initializes a new instance of <see cref="ClassicSliderPainter"/> class.
		/// </summary>
		/// <param name="Slider"></param>
		public ClassicSliderPainter( UiSlider Slider )
		{
			// The slider is kept for the whole life of the painter; every draw call reads tick
			// settings, orientation and the GDI cache from it.
			AdaptedSlider = Slider;
			// The styles value is captured once here, so a later change to the slider's Styles
			// does not reach this painter.
			SliderStyle = AdaptedSlider.Styles;
		}

		/// <summary>
		/// Draws the given <see cref="UiSlider"/> control's background.
		/// </summary>
		/// <param name="g">The <see cref="Graphics"/> object to draw to.</param>
		/// <param name="rc">The <see cref="Rectangle"/> of the slider background.</param>
		/// <param name="style">The <see cref="UiStyle"/> of the slider.</param>
		/// <param name="orientation">The orientation of the slider.</param>
		/// <param name="drawState">The draw state for the background.</param>
		void ITrackBarRenderer.DrawBackground( Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DataDynamics.SharpUI.Input.DrawState drawState )
		{
			// override background drawing BackColor if any
			ButtonPainter.DrawFrameAndGetContent( g, rc, style, AdaptedSlider.GDICache );
		}

		/// <summary>
		/// Draws the given <see cref="UiSlider"/> control's tick.
		/// </summary>
		/// <param name="g">The <see cref="Graphics"/> object to draw to.</param>
		/// <param name="rc">The <see cref="Rectangle"/> of the slider background.</param>
		/// <param name="style">The <see cref="UiStyle"/> of the slider.</param>
		/// <param name="orientation">The orientation of the slider.</param>
		/// <param name="drawState">The draw state for the background.</param>
		public void DrawTrack( Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DataDynamics.SharpUI.Input.DrawState drawState )
		{
			// Draw the ticks
			Color CkColor = ButtonPainter.GetEffectiveForeColor( style, AdaptedSlider );
			// Ticks are drawn before the track so the raised track bevel paints over any tick that
			// overlaps it.
			SliderDrawing.DrawTicks( g, rc, CkColor, AdaptedSlider.Range, AdaptedSlider.TickFrequency, AdaptedSlider.Orientation, AdaptedSlider.TickStyle, AdaptedSlider.GDICache );

			// Draw the TrackBack
			Color TrackBackColor = ButtonPainter.GetEffectiveBackColor( style, AdaptedSlider );
			// A transparent or empty back color falls back to the system control color, so the
			// raised track is never painted invisible.
			if( TrackBackColor == Color.Transparent || TrackBackColor.IsEmpty )
				TrackBackColor = SystemColors.Control;
			// The track rectangle follows the slider's own Orientation, not the orientation
			// argument passed in.
			ButtonPainter.DrawBevelRaised( g, SliderDrawing.GetTrackBounds( rc, AdaptedSlider.Orientation ), TrackBackColor, style );
		}

		/// <summary>
		/// Draws the given <see cref="UiSlider"/> control's thumb.
		/// </summary>
		/// <param name="g">The <see cref="Graphics"/> object to draw to.</param>
		/// <param name="rc">The <see cref="Rectangle"/> of the slider background.</param>
		/// <param name="style">The <see cref="UiStyle"/> of the slider.</param>
		/// <param name="orientation">The orientation of the slider.</param>
		/// <param name="drawState">The draw state for the background.</param>
		void ITrackBarRenderer.DrawThumb( Graphics g, Rectangle rc, UiStyle style, Orientation orientation, DataDynamics.SharpUI.Input.DrawState drawState )
		{
			// Pens come from the slider's shared cache and are handed back at the end of the pie
			// branch.
			GDIObjectCache cache = AdaptedSlider.GDICache;

			// Determine pen and back color
			Color color = style.BackColor;

			// correct to system control color if appropriate
			if( color.IsEmpty )
				color = SystemColors.Control;

			// the thumb outline
			Color macLightLightBorder = ControlPaint.LightLight( color );
			// Two light and two dark shades of one base color give the beveled look: the outer
			// pair for the outline, the inner pair one pixel in.
			Color winLightLightBorder = ControlPaint.Light( color );
			Color macDarkDarkBorder = ControlPaint.DarkDark( color );
			// Light of Dark gives a mid gray, softer than DarkDark, for the inner shadow.
			Color winDarkDarkBorder = ControlPaint.Light( ControlPaint.Dark( color ) );

			// the thumb pie itself             
			Brush backBrush = ( drawState == DataDynamics.SharpUI.Input.DrawState.Focused ) ? ButtonPainter.CreateCheckerBrush( color, ColorHelper.GetAdjustedBorderColor( color ) ) : new SolidBrush( color );

			// try the macOS style first
			if( AdaptedSlider.TickStyle == TickStyle.Both )
			{
				// the thumb outline drawing
				ButtonPainter.DrawTwoToneBorder( g, rc, color, macLightLightBorder, macDarkDarkBorder, style );

				// the thumb inner pie drawing
				ButtonPainter.DrawTwoToneBorder( g, Rectangle.Inflate( rc, -1, -1 ), color, winLightLightBorder, winDarkDarkBorder, style );

				// the focus rectangle drawing
				if( drawState == DataDynamics.SharpUI.Input.DrawState.Focused )
					g.FillRectangle( backBrush, Rectangle.Inflate( rc, -2, -2 ) );
			}
			else
			{		// else use the pie style <arrow like>
				// the thumb colors
				Pen pieBorderPen = cache.GetPen( macLightLightBorder, 1f );
				// Pen names describe the usual result on a gray base; the real colors come from
				// the style's back color.
				Pen whiteStrokePen = cache.GetPen( winLightLightBorder, 1f );
				Pen blackStrokePen = cache.GetPen( macDarkDarkBorder, 1f );
				Pen grayStrokePen = cache.GetPen( winDarkDarkBorder, 1f );

				// the thumb pie (Point conversion from IdeaRectangle to IdealPie vertices)
				Point[] IdealPie = SliderDrawing.GetThumbPolygon( rc, orientation, AdaptedSlider.TickStyle );

				// fill and draw the pie
				g.FillPolygon( backBrush, IdealPie );
				// The fill covers the whole polygon first; the strokes drawn after it sit on its
				// edges and would be hidden if drawn before the fill.
				g.DrawPolygon( pieBorderPen, IdealPie );

				// left or top stroke
				if( AdaptedSlider.TickStyle == TickStyle.TopLeft )
				{
					// this is the white stroke in left or top
					if( orientation == Orientation.Horizontal )
						g.DrawLines( whiteStrokePen, new Point[] {
							new Point( IdealPie[ 0 ].X, IdealPie[ 0 ].Y + 1 ),	// 0.A
							new Point( IdealPie[ 4 ].X + 1, IdealPie[ 4 ].Y ),	// 4.E
							new Point( IdealPie[ 3 ].X + 1, IdealPie[ 3 ].Y - 1 ) // 3.D
						} );
					else
						g.DrawLines( whiteStrokePen, new Point[] {
							new Point( IdealPie[ 0 ].X + 1, IdealPie[ 0 ].Y ),	// 0.A
							new Point( IdealPie[ 4 ].X, IdealPie[ 4 ].Y + 1 ),	// 4.E
							new Point( IdealPie[ 3 ].X - 1, IdealPie[ 3 ].Y + 1 )	// 3.D
						} );

					// this is the dark gray stroke in left or top
					if( orientation == Orientation.Horizontal )
						g.DrawLines( grayStrokePen, new Point[] {
							new Point( IdealPie[ 0 ].X, IdealPie[ 0 ].Y + 1 ),	// 0.A
							new Point( IdealPie[ 1 ].X - 1, IdealPie[ 1 ].Y ),	// 1.B
							new Point( IdealPie[ 2 ].X - 1, IdealPie[ 2 ].Y - 1 ),// 2.C
							new Point( IdealPie[ 3 ].X + 2, IdealPie[ 3 ].Y - 1 ) // 3.D
						} );
					else
						g.DrawLines( grayStrokePen, new Point[] {
							new Point( IdealPie[ 0 ].X + 1, IdealPie[ 0 ].Y ),	// 0.A
							new Point( IdealPie[ 1 ].X, IdealPie[ 1 ].Y - 1 ),	// 1.B
							new Point( IdealPie[ 2 ].X - 1, IdealPie[ 2 ].Y - 1 ),// 2.C
							new Point( IdealPie[ 3 ].X - 1, IdealPie[ 3 ].Y + 2 ) // 3.D
						} );

					// This is the pie loop 
					g.DrawLines( blackStrokePen, new Point[] {
						IdealPie[ 0 ],
						IdealPie[ 1 ],
						IdealPie[ 2 ],
						IdealPie[ 3 ]
					} );
				}
				else
				{		// this if for the macOS stroke on right or bottom
					// With ticks on the right or bottom the polygon's point order differs, so the
					// same indexes mark other corners than in the top or left branch.
					if( orientation == Orientation.Horizontal )
						g.DrawLines( whiteStrokePen, new Point[] {
							new Point( IdealPie[ 0 ].X, IdealPie[ 0 ].Y - 1 ),	// 0.D
							new Point( IdealPie[ 4 ].X + 1, IdealPie[ 4 ].Y ),	// 4.E
							new Point( IdealPie[ 3 ].X + 1, IdealPie[ 3 ].Y + 1 ),// 3.B
							new Point( IdealPie[ 2 ].X - 1, IdealPie[ 2 ].Y + 1 )	// 2.F
						} );
					else
						g.DrawLines( whiteStrokePen, new Point[] {
							new Point( IdealPie[ 0 ].X - 1, IdealPie[ 0 ].Y ),	// 0.D
							new Point( IdealPie[ 4 ].X, IdealPie[ 4 ].Y + 1 ),	// 4.E
							new Point( IdealPie[ 3 ].X + 1, IdealPie[ 3 ].Y + 1 ),// 3.B
							new Point( IdealPie[ 2 ].X + 1, IdealPie[ 2 ].Y - 1 )	// 2.F
						} );

					// this if for the macOs black stroke on right or bottom
					if( orientation == Orientation.Horizontal )
						g.DrawLines( grayStrokePen, new Point[] {
							new Point( IdealPie[ 0 ].X, IdealPie[ 0 ].Y - 1 ),	// 0.D
							new Point( IdealPie[ 1 ].X - 1, IdealPie[ 1 ].Y ),	// 1.A
							new Point( IdealPie[ 2 ].X - 1, IdealPie[ 2 ].Y + 1 ) // 2.F
						} );
					else
						g.DrawLines( grayStrokePen, new Point[] {
							new Point( IdealPie[ 0 ].X - 1, IdealPie[ 0 ].Y ),	// 0.D
							new Point( IdealPie[ 1 ].X, IdealPie[ 1 ].Y - 1 ),	// 1.A
							new Point( IdealPie[ 2 ].X + 2, IdealPie[ 2 ].Y - 1 ) // 2.F
						} );

					// This is the pie loop 
					g.DrawLines( blackStrokePen, new Point[] {
						IdealPie[ 0 ],
						IdealPie[ 1 ],
						IdealPie[ 2 ]
					} );
				}

				// release all GDI resource
				if( pieBorderPen != null )
					cache.ReleasePen( pieBorderPen );

				// The null checks guard each release on its own, so one missing pen does not keep
				// the others from going back to the cache.
				if( whiteStrokePen != null )
					cache.ReleasePen( whiteStrokePen );

				if( blackStrokePen != null )
					cache.ReleasePen( blackStrokePen );

				if( grayStrokePen != null )
					cache.ReleasePen( grayStrokePen );
			}

			// release the resource
			backBrush.Dispose();
		}
	}
}
