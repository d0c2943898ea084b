/*
 * Computes the vertical scroll bar's geometry and paints it. The arrow buttons sit at the top and
 * bottom, sized from a system scroll metric, and the thumb length is the track length scaled by
 * LargeChange over Range. ThumbTop and PositionToValue convert between Value and the thumb's pixel
 * offset in opposite directions. Painting is done by an IScrollBarRenderer chosen from the flat
 * style and rebuilt when that style changes. The IScrollBarLayout members at the end expose these
 * rectangles to UiScrollBar under the names its hit testing and drag code use.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Input
{
    internal class VerticalScrollBarLayout : IScrollBarLayout
	{
		#region Fields...

		/// <summary>
		/// Smallest thumb length in pixels, however large Range is compared to LargeChange.
		/// </summary>
		private const int MinThumbLength = 6;

		/// <summary>
		/// Height of each arrow button and the control's width; it is -1 until the constructor
		/// reads the system metric.
		/// </summary>
		private int buttonSize = -1;

		#endregion

		#region Locals...

		private UiScrollBar scrollBar;

		private IScrollBarRenderer renderer;

        /// <summary>
        /// Track piece being paged, set by the control through Mode; it selects the highlighted
        /// rectangle.
        /// </summary>
        private ScrollBarMode activePart = ScrollBarMode.None;

		private UiFlatStyle flatStyle = UiFlatStyle.System;

		#endregion

		#region Constructors...

		public VerticalScrollBarLayout(UiScrollBar scrollBar)
		{
		    this.scrollBar = scrollBar;
		    
            // renderer is still null here, so CreateRenderer builds one even though flatStyle
            // already equals its argument.
            flatStyle = this.scrollBar.GetEffectiveFlatStyle();

			CreateRenderer(flatStyle);
		
			// SM_CXHTHUMB is the system width of a horizontal scroll thumb; here it sizes the
			// arrow buttons and the control's width.
			buttonSize = WindowNativeMethods.GetSystemMetrics(WindowNativeMethods.SystemMetric.SM_CXHTHUMB);

			// Creating the layout resizes the control to one button wide and 80 pixels tall.
			this.scrollBar.Size = new Size(buttonSize, 80);
		}

		#endregion

		#region Internal section...

		#region Draw...

		/// <summary>
		/// Paints in layers: the track background, then the highlighted page while a track piece is
		/// held, then the arrows, then the thumb. Flat and Office2003 styles take arrow colors from
		/// the Normal style whatever the state, although the arrows' real state is still passed to
		/// the renderer.
		/// </summary>
		public void DrawScrollBar(Graphics g, DrawState firstArrowDrawState, DrawState secondArrowDrawState, DrawState thumbDrawState)
		{
			bool isFlatStyle = (FlatStyle == UiFlatStyle.Flat || FlatStyle == UiFlatStyle.Office2003);

			var isEnabled = scrollBar.Enabled;
			
			var drawState = isEnabled ? DrawState.Normal : DrawState.Disabled;

			var style = ButtonPainter.GetControlStyle(scrollBar.Styles.TrackStyle, drawState, scrollBar, true);

			renderer.DrawBackground(g, scrollBar.ClientRectangle, style, Orientation.Vertical, drawState);
			
			ButtonPainter.DisposeStyle(style);

			var rect = GetActivePageRect();
		    
		    // Rectangle.Empty means no track piece is active, so there is no page highlight.
		    if (rect != Rectangle.Empty)
		    {
				style = ButtonPainter.GetControlStyle(scrollBar.Styles.TrackStyle, DrawState.Focused, scrollBar, true);

				renderer.DrawPage(g, rect, style, Orientation.Vertical, DrawState.Focused);
			}
			
			ButtonPainter.DisposeStyle(style);
			
			if (isEnabled)
			{
				style = ButtonPainter.GetControlStyle(scrollBar.Styles.FirstButtonStyle, isFlatStyle ? DrawState.Normal : firstArrowDrawState, scrollBar, true);
				renderer.DrawButton(g, FirstButtonRect, style, ArrowGlyph.Up, firstArrowDrawState);
				
				ButtonPainter.DisposeStyle(style);

				style = ButtonPainter.GetControlStyle(scrollBar.Styles.SecondButtonStyle, isFlatStyle ? DrawState.Normal : secondArrowDrawState, scrollBar, true);
			    renderer.DrawButton(g, SecondButtonRect, style, ArrowGlyph.Down, secondArrowDrawState);
			    
				ButtonPainter.DisposeStyle(style);

				if(thumbDrawState == DrawState.Normal)
				{
					// A focused, idle thumb alternates between Normal and Hot as the control's
					// blink timer toggles focusBlinkOn; on flat styles a non-normal thumb falls
					// back to Normal.
					if (scrollBar.Focused)
					{
						thumbDrawState = scrollBar.focusBlinkOn ? DrawState.Hot : DrawState.Normal;
					}
				}
				else if (isFlatStyle)
				{
					thumbDrawState = DrawState.Normal;
				}

                // The thumb is skipped when the control is no taller than its two buttons, leaving
                // no track to draw it in.
                if (scrollBar.ClientRectangle.Height > buttonSize * 2)
                {
                    style = ButtonPainter.GetControlStyle(scrollBar.Styles.ThumbStyle, thumbDrawState, scrollBar, true);
					renderer.DrawThumb(g, ThumbRect, style, Orientation.Vertical, thumbDrawState);
			
					ButtonPainter.DisposeStyle(style);
                }
			}
			else
			{
				// A disabled bar draws both arrows disabled and no thumb.
				style = ButtonPainter.GetControlStyle(scrollBar.Styles.FirstButtonStyle, DrawState.Disabled, scrollBar, true);
                renderer.DrawButton(g, FirstButtonRect, style, ArrowGlyph.Up, DrawState.Disabled);

				ButtonPainter.DisposeStyle(style);

				style = ButtonPainter.GetControlStyle(scrollBar.Styles.SecondButtonStyle, DrawState.Disabled, scrollBar, true);
				renderer.DrawButton(g, SecondButtonRect, style, ArrowGlyph.Down, DrawState.Disabled);
			
				ButtonPainter.DisposeStyle(style);
			}
		}

        /// <summary>
        /// Adds the vertical mouse movement since the control's LastMousePosition to dragOffset and
        /// sets Value from it; the control records the new position afterwards. Both branches give
        /// pos minus the last Y, so 40 after 50 gives -10.
        /// </summary>
        public void UpdatePosition(MouseEventArgs mouseEvent)
		{
		    int pos = mouseEvent.Y;
			int delta = 0;

		    if (pos >= scrollBar.LastMousePosition.Y)
		    {
		        delta = pos - scrollBar.LastMousePosition.Y;
		    }
		    else
		    {
		        delta = (scrollBar.LastMousePosition.Y - pos) * -1;
		    }

			scrollBar.dragOffset += delta;

			// PositionToValue clamps, so a drag past either end stops at the limits.
			scrollBar.Value = PositionToValue(scrollBar.dragOffset);
		}

		#endregion

		#region Locations...

	    public UiFlatStyle FlatStyle
	    {
		    get
		    {
			    return flatStyle;
		    }
		    set
		    {
				CreateRenderer(value);

			    flatStyle = value;
		    }
	    }

        /// <summary>
        /// Gets the up arrow location of the attached control
        /// </summary>
		public Rectangle FirstButtonRect
		{
			get
			{
				Rectangle clientRect = scrollBar.ClientRectangle;

				// Each button is at most half the height, so a short control splits its height
				// between the two; a 20-pixel control with 16-pixel buttons gets two 10-pixel
				// buttons.
				int h = System.Math.Min(clientRect.Height / 2, buttonSize);

				return new Rectangle(0, clientRect.Top, clientRect.Width, h);
			}
        }

        /// <summary>
        /// Gets the down arrow location of the attached control
        /// </summary>
		public Rectangle SecondButtonRect
		{
			get
			{
				Rectangle clientRect = scrollBar.ClientRectangle;

				int h = System.Math.Min(clientRect.Height / 2, buttonSize);

				return new Rectangle(0, clientRect.Bottom - h, clientRect.Width, h);
			}
		}

        /// <summary>
        /// Gets the up track location of the attached control
        /// </summary>
		public Rectangle FirstTrackRect
		{
			get
			{
				Rectangle clientRect = scrollBar.ClientRectangle;
				// Runs from below the top button down to the top of the thumb.
				return new Rectangle(clientRect.Left, clientRect.Top + buttonSize, clientRect.Width, ThumbRect.Top - buttonSize);
			}
        }

        /// <summary>
        /// Gets the down track location of the attached control
        /// </summary>
		public Rectangle SecondTrackRect
		{
			get
			{
				Rectangle clientRect = scrollBar.ClientRectangle;

				int t = ThumbRect.Bottom;

				// Runs from the bottom of the thumb down to the top of the lower button.
				return new Rectangle(clientRect.Left, t, clientRect.Width, clientRect.Bottom - buttonSize - t);
			}
        }

        /// <summary>
        /// Gets or sets the track part that is currently being paged
        /// </summary>
		public ScrollBarMode ActivePart
		{
			get
			{
				return activePart;
			}
		    set
		    {
		        activePart = value;
		    }
		}
		#endregion

		#region Thumb...

        private int AvailableTrackLength
		{
			get
			{
				// Pixels across which the thumb is placed: the height minus both buttons, minus
				// the padding that keeps a tiny thumb at MinThumbLength.
				return scrollBar.ClientRectangle.Height - buttonSize * 2 - GetMinThumbPadding();
			}
        }

		public int ThumbLength
		{
			get
			{
				int height = 0;

                if (scrollBar.Range == 0)
                {
                    return AvailableTrackLength;
                }

				if (scrollBar.LargeChange != 0 && scrollBar.Range != 0)
				{
					// Track length times LargeChange over Range, floored at MinThumbLength. A
					// 112-pixel control with 16-pixel buttons, Range 100 and LargeChange 10 has an
					// 80-pixel track and an 8-pixel thumb.
					height = (int)(AvailableTrackLength / ((float)scrollBar.Range / (float)scrollBar.LargeChange));
				}

				return System.Math.Max(height, MinThumbLength);
			}
        }

        public Rectangle ThumbRect
		{
			get
			{
				return new Rectangle(0, ThumbTop, scrollBar.ClientRectangle.Width, ThumbLength);
			}
        }

        public int ThumbTop
		{
            get
            {
                // The end values are pinned so the thumb sits flush against a button: Minimum at
                // the top button, Maximum - LargeChange at MaxThumbTop.
                if (scrollBar.Value == scrollBar.Minimum)
                {
                    return buttonSize;
                }
                if (scrollBar.Value == scrollBar.Maximum - scrollBar.LargeChange)
                {
                    return MaxThumbTop;
                }
                if (scrollBar.Range == 0)
                {
                    return buttonSize;
                }
                int pixelRange = scrollBar.Value - scrollBar.Minimum;
                // Other values scale linearly: Value 50 in the example above gives 50 * 80 / 100 +
                // 16 = 56, clamped between buttonSize and MaxThumbTop (88).
                int thumbPos = pixelRange * AvailableTrackLength / scrollBar.Range + buttonSize;
                return System.Math.Min(System.Math.Max(thumbPos, buttonSize), MaxThumbTop);
            }
		}

        /// <summary>
        /// Inverse of ThumbTop: removes the button offset, scales pixels back to values and clamps
        /// to the range from Minimum to Maximum - LargeChange + 1, the same upper bound
        /// SetValueClamped uses. Position 56 in the example maps back to 50.
        /// </summary>
        private int PositionToValue(int logicalPos)
		{
			float tempPos = (float)logicalPos - buttonSize;

			int range = (int)(scrollBar.Range * tempPos / AvailableTrackLength);
			range += scrollBar.Minimum;

			return System.Math.Max(scrollBar.Minimum, System.Math.Min(range, scrollBar.Maximum - scrollBar.LargeChange + 1));
		}

        private int MaxThumbTop
		{
			get
			{
				// Top position at which the thumb's bottom meets the lower button.
				return scrollBar.ClientRectangle.Height - buttonSize - ThumbLength;
			}
		}

		private int GetMinThumbPadding()
		{
			// Thumb length without padding; when that falls under MinThumbLength, the shortfall is
			// taken from the track so a minimum-size thumb still fits. A 52-pixel control with
			// 16-pixel buttons and Range over LargeChange of 10 gives 2, so the padding is 4.
			int pos = (int)((scrollBar.ClientRectangle.Height - buttonSize * 2) / ((float)scrollBar.Range / (float)scrollBar.LargeChange));
			return System.Math.Max(MinThumbLength - pos, 0);
		}
		#endregion

		#region Hit rects...

		private Rectangle GetActivePageRect()
		{
			switch(activePart)
			{
                // LowerRightTrack highlights the piece above the thumb and UpperLeftTrack the
                // piece below; the arrow hover modes and None return Empty.
                case ScrollBarMode.LowerRightTrack:
					return FirstTrackRect;
                case ScrollBarMode.UpperLeftTrack:
					return SecondTrackRect;
			}

		    return Rectangle.Empty;
		}

		#endregion
		#endregion

		#region Private section...

		private void CreateRenderer(UiFlatStyle flatStyle)
		{
		    // The renderer is rebuilt only when the style changes or no renderer exists yet.
		    // FlatStyle assigns flatStyle only after this call, so the comparison uses the old
		    // style.
		    if (this.flatStyle == flatStyle &&
			    renderer != null)
		    {
			    return;
		    }

		    switch (flatStyle)
		    {
			    case UiFlatStyle.System:
				    // The system style uses the visual-theme renderer; reading Handle creates the
				    // control's window handle if it does not exist yet.
				    renderer = new XPThemeScrollBarRenderer(scrollBar.Handle);
				    break;
			    case UiFlatStyle.Office2003:
				    // The other styles draw with painters that share the control's GDICache.
				    renderer = new FlatPainter(scrollBar.GDICache);
				    break;
			    case UiFlatStyle.Flat:
				    renderer = new DefaultColorPainter(scrollBar.GDICache);
				    break;
			    case UiFlatStyle.Popup:
				    renderer = new DisabledAwarePainter(scrollBar.GDICache);
				    break;
			    case UiFlatStyle.Standard:
				    renderer = new ClassicPainter(scrollBar.GDICache);
				    break;
			    default:
				    renderer = new StandardPainter(scrollBar.GDICache);
				    break;
		    }
		}
		#endregion

		#region IScrollBarLayout

		// Named as the scroll bar uses them: the track above the thumb pages back, the track
		// below it pages on, and the thumb blinks while focused.
		Rectangle IScrollBarLayout.FirstArrowBounds { get { return FirstButtonRect; } }
		Rectangle IScrollBarLayout.SecondArrowBounds { get { return SecondButtonRect; } }
		Rectangle IScrollBarLayout.ThumbBounds { get { return FirstTrackRect; } }
		Rectangle IScrollBarLayout.TrackBounds { get { return SecondTrackRect; } }
		Rectangle IScrollBarLayout.PageBounds { get { return ThumbRect; } }
		int IScrollBarLayout.ThumbLength { get { return ThumbLength; } }
		/// <summary>
		/// A drag starts from ThumbTop, which UiScrollBar stores in dragOffset.
		/// </summary>
		int IScrollBarLayout.PageLength { get { return ThumbTop; } }
		UiFlatStyle IScrollBarLayout.FlatStyle { get { return FlatStyle; } set { FlatStyle = value; } }
		ScrollBarMode IScrollBarLayout.Mode { get { return ActivePart; } set { ActivePart = value; } }

		#endregion
	}
}
