using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared.Native;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Renderer class for the <see cref="UiSlider"/> control that draws with the visual styles.
	/// </summary>
	internal class XpSliderPainter : ITrackBarRenderer
	{
		/// <summary>
		/// Retrieves the <see cref="UiSlider"/> owning this draweble control.
		/// </summary>
		private UiSlider AdaptedSlider;

		/// <summary>
		/// The <see cref="XPThemes"/> used to draw the thumb.
		/// </summary>
		private XPThemes AdaptedVisualStyle = new XPThemes();

		/// <summary>
		///  Initializes a new instance of <see cref="XpSliderPainter"/> class.
		/// </summary>
		/// <param name="Slider">The owning <see cref="UiSlider"/> control.</param>
		public XpSliderPainter( UiSlider Slider )
		{
			// Unlike the classic painter, no style value is captured here; everything is read from
			// the slider at draw time.
			AdaptedSlider = Slider;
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
			// override Background filling if any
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
			// draw the ticks
			Color CkColor = ButtonPainter.GetEffectiveForeColor( style, AdaptedSlider );
			// Tick drawing matches the classic painter, so both looks place ticks at the same
			// positions.
			SliderDrawing.DrawTicks( g, rc, CkColor, AdaptedSlider.Range, AdaptedSlider.TickFrequency, AdaptedSlider.Orientation, AdaptedSlider.TickStyle, AdaptedSlider.GDICache );

			// draw the TrackBack
			Color TrackBackColor = ButtonPainter.GetEffectiveBackColor( style, AdaptedSlider );
			// Only Transparent falls back to the control color here; an empty color is passed to
			// the bevel as it is, unlike the classic painter.
			if( TrackBackColor == Color.Transparent )
				TrackBackColor = SystemColors.Control;
			// The track bounds come from the slider's Orientation property, while the thumb uses
			// the orientation argument.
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
			// thumb states
			NativeMethods.TrackBarState xpState = NativeMethods.TrackBarState.Normal;

			// sets the state
			switch( drawState )
			{
				// Any draw state not listed stays Normal, so Pressed or unknown states draw as a
				// plain thumb.
				case DataDynamics.SharpUI.Input.DrawState.Hot:
					xpState = NativeMethods.TrackBarState.Hot;
					break;
				case DataDynamics.SharpUI.Input.DrawState.Focused:
					xpState = NativeMethods.TrackBarState.Focused;
					break;
				case DataDynamics.SharpUI.Input.DrawState.Disabled:
					xpState = NativeMethods.TrackBarState.Disabled;
					break;
			}

			// thumb visual styles
			NativeMethods.TrackBarPart xpPart = NativeMethods.TrackBarPart.ThumbRight;

			// set the visual style
			if( orientation == Orientation.Horizontal )
			{
				// Both sides of ticks give the symmetric thumb; TopLeft points it up; every other
				// style, including None, points it down.
				if( AdaptedSlider.TickStyle == TickStyle.Both )
					xpPart = NativeMethods.TrackBarPart.Thumb;
				else
					if( AdaptedSlider.TickStyle == TickStyle.TopLeft )
					xpPart = NativeMethods.TrackBarPart.ThumbTop;
				else
					xpPart = NativeMethods.TrackBarPart.ThumbBottom;
			}
			else
			{
				// In vertical sliders TopLeft means ticks on the left, and every other single-side
				// or no-tick style draws the right-pointing thumb.
				if( AdaptedSlider.TickStyle == TickStyle.Both )
					xpPart = NativeMethods.TrackBarPart.ThumbVertical;
				else if( AdaptedSlider.TickStyle == TickStyle.TopLeft )
					xpPart = NativeMethods.TrackBarPart.ThumbLeft;
				else
					xpPart = NativeMethods.TrackBarPart.ThumbRight;
			}

			// draw the thumb
			AdaptedVisualStyle.DrawSliderThumb( AdaptedSlider.Handle, g, rc, xpPart, xpState );
		}
	}
}
