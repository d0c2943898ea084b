/*
 * Draws Windows visual-style parts onto a Graphics through the theme API wrapped by NativeMethods.
 * Each drawing method first checks state with ValidGraphics, opens theme data for one window
 * class, takes the Graphics HDC and draws. A finally block then closes the theme handle and
 * releases the HDC. Methods return S_OK or the theme call's result on success and an HRESULT error
 * code otherwise, usually E_UNEXPECTED when themes are off or theme data cannot be opened. Some
 * methods convert rectangles with GetDeviceRect and take the clip from the Graphics; others use
 * the given rectangle as is.
 */
using System;
using System.Windows.Forms;
using System.Runtime;
using System.Security;
using System.Security.Permissions;
using DataDynamics.Shared.Native;
using System.Drawing;

namespace DataDynamics.Shared.Native
{
	public class XPThemes
	{
		/// <summary>
		/// Computed once in the constructor; when false, ValidGraphics makes every drawing method
		/// return E_UNEXPECTED before any device context is taken.
		/// </summary>
		private bool m_isThemeSupport = false;

		/// <summary>
		/// The check is not repeated, so a theme switched on or off after construction does not
		/// change this instance's results.
		/// </summary>
		public XPThemes()
		{
			m_isThemeSupport = IsXPThemesSupported();
		}

		//Begin Button
		public int DrawButton(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.ButtonState buttonState)
		{
			// Draws part 1 of the BUTTON theme class with the given state; the shared helper takes
			// the clip from the Graphics and converts the bounds to device pixels.
			return DrawButtonPart(hWnd, graphics, rect, "BUTTON", 1, (int)buttonState);
		}
		//End Button

		//Begin ComboButton
		public int DrawComboButton(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.ButtonState buttonState)
		{
			// Same path as DrawButton, but against the COMBOBOX theme class, whose part 1 is drawn
			// with the given state.
			return DrawButtonPart(hWnd, graphics, rect, "COMBOBOX", 1, (int)buttonState);
		}
		//End ComboButton

		//Begin Spin
		public int DrawSpinButton(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.SpinPart spinPart, 
			NativeMethods.ButtonState buttonState)
		{
			// Unlike the button methods, rect is passed without DPI conversion and also serves as
			// the clip, so the theme part is clipped to rect itself.
			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "SPIN");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					Rectangle clientRect = rect;
					RECT rctBounds = new RECT(rect);
					RECT rctClient = new RECT(clientRect);

					int iPartId = (int) spinPart;
					int iStateId = (int) buttonState;

					// Paints the parent window's background into the area first, so partly
					// transparent edges of the spin part show the parent instead of stale pixels.
					NativeMethods.DrawThemeParentBackground(hWnd,
						hDC,
						ref rctBounds);

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						iPartId,
						iStateId,
						ref rctClient,
						ref rctBounds);
				}
				finally
				{
					// Runs even if drawing throws, so the theme handle is closed and the HDC
					// released before the Graphics is used again.
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}
		//End Spin

		//Begin CheckBox
		public int DrawCheckBox(IntPtr hWnd, Graphics graphics,
			Rectangle rect, Rectangle clipRect, 
			NativeMethods.CheckBoxState buttonState)
		{
			// The checkbox glyph is part 3 of the BUTTON class; the CheckBoxState value passes
			// straight through as the state id.
			return DrawButtonPartClipped(hWnd, graphics, rect, "BUTTON", 3, (int)buttonState, clipRect);
		}
		//End CheckBox

		//Begin RadioButton
		public int DrawRadioButton(IntPtr hWnd, Graphics graphics,
			Rectangle rect, Rectangle clipRect, 
			NativeMethods.RadioButtonState buttonState)
		{
			// The radio glyph is part 2 of the BUTTON class, drawn by the same clipped helper as
			// the checkbox.
			return DrawButtonPartClipped(hWnd, graphics, rect, "BUTTON", 2, (int)buttonState, clipRect);
		}
		//End RadioButton

		//Begin Progress
		public int DrawProgressBar(IntPtr hWnd, Graphics graphics,
			Rectangle rect, Orientation orientation, bool border, int percent)
		{
			// The clip comes from the Graphics, but in this method neither it nor rect is
			// converted with GetDeviceRect.
			Rectangle graphicsClip = GetClipRegion(graphics, rect);
			RECT itemClipRect = new RECT(graphicsClip);
			RECT itemRect = new RECT(rect);

			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "PROGRESS");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
                    // Clamps to 0 through 100, so 150 draws a full bar and -5 draws no chunk at
                    // all.
                    int percentFull = Math.Min(100, Math.Max(percent, 0));
					int part = 0, chunk = 0;
					int state = 0; 
					if (orientation == Orientation.Horizontal)
					{
						part = NativeMethods.PP_BAR;
						chunk = NativeMethods.PP_CHUNK;
					}
					else
					{
						part = NativeMethods.PP_BARVERT;
						chunk = NativeMethods.PP_CHUNKVERT;
					}
					// With a border, the parent background and the bar frame are drawn, then the
					// frame's content area is fetched so it can clip the chunk.
					if (border)
					{
						NativeMethods.DrawThemeParentBackground(hWnd,
							hDC,
							ref itemRect);

						res = NativeMethods.DrawThemeBackground(hTheme, 
							hDC,
							part,
							state,
							ref itemRect,
							ref itemClipRect);

						// The content rectangle comes back in the second rectangle argument,
						// itemClipRect, replacing the Graphics clip copied there earlier; its
						// return code replaces the one from drawing the frame.
						res = NativeMethods.GetThemeBackgroundContentRect(hTheme, 
							hDC,
							part,
							state,
							ref itemRect,
							ref itemClipRect);
					}
					// At 0 percent no chunk is drawn, and res keeps the border drawing's result,
					// or S_OK from ValidGraphics when there is no border.
					if (percentFull != 0)
					{
						// Narrows the chunk clip to what the Graphics can show, on top of the
						// content area when a border was drawn.
						Rectangle visibleClip = itemClipRect.GetRectangle();
						visibleClip.Intersect(graphicsClip);
						itemClipRect = new RECT(visibleClip);

						if (orientation == Orientation.Horizontal)
						{
							// Horizontal bars fill from the left: a bar 200 pixels wide at 45
							// percent gets a chunk 90 pixels wide.
							int calcRight = (int) ((itemRect.Right - itemRect.Left) *
								(percentFull / 100.0F));
							itemRect.Right = itemRect.Left + calcRight;
						}
						else
						{
							// Vertical bars fill from the bottom up: a bar 100 pixels high at 30
							// percent gets its top moved to 30 pixels above the bottom edge.
							int calcRight = (int) ((itemRect.Bottom - itemRect.Top) *
								(percentFull / 100.0F));
							itemRect.Top = itemRect.Bottom - calcRight;
						}

						res = NativeMethods.DrawThemeBackground(hTheme, 
							hDC,
							chunk,
							state,
							ref itemRect,
							ref itemClipRect);
					}
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}
		//End Progress

		//Begin Scroll
		public int DrawScrollTrack(IntPtr hWnd, Graphics graphics,
			Rectangle rect, Orientation orientation)
		{
            // Draws the track in the normal state.
            return DrawScrollTrack(hWnd, graphics, rect, orientation, NativeMethods.ScrollBarState.SCRBS_NORMAL);
		}

		public int DrawScrollTrack(IntPtr hWnd, Graphics graphics,
			Rectangle rect, Orientation orientation, NativeMethods.ScrollBarState scrollBarState)
		{
			Rectangle graphicsClip = GetClipRegion(graphics, rect);
			int res = ValidGraphics(hWnd, graphics);
			// Both the bounds and the Graphics clip are converted to device pixels before they
			// reach the theme call.
			rect = GetDeviceRect(graphics, rect);
			graphicsClip = GetDeviceRect(graphics, graphicsClip);

			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "SCROLLBAR");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT rctClip = new RECT(graphicsClip);
					RECT rctBounds = new RECT(rect);
					int iPartId;

					// The ScrollBarState value passes straight through as the theme state id.
					int iStateId = (int) scrollBarState;
					bool vertical = true;
					if(orientation == Orientation.Horizontal)
					{
						if (vertical)
						{
							iPartId = NativeMethods.SBP_UPPERTRACKHORZ;
						}
						else
						{
							iPartId = NativeMethods.SBP_LOWERTRACKHORZ;
						}
					}
					else
					{
						if (vertical)
						{
							iPartId = NativeMethods.SBP_UPPERTRACKVERT;
						}
						else
						{
							iPartId = NativeMethods.SBP_LOWERTRACKVERT;
						}
					}

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						iPartId,
						iStateId,
						ref rctBounds,
						ref rctClip);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}

		/// <summary>
		/// If theme data cannot be opened this method returns E_INVALIDARG, where the other methods
		/// return E_UNEXPECTED; rect is used without DPI conversion.
		/// </summary>
		public int DrawScrollButton(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.ArrowButtonState arrowButtonState)
		{
			Rectangle graphicsClip = GetClipRegion(graphics, rect);

			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "SCROLLBAR");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					int iStateId = (int) arrowButtonState;
					RECT rctClip = new RECT(graphicsClip);
					RECT rctBounds = new RECT(rect);
					// The part is fixed, so any arrow direction has to come from the
					// ArrowButtonState value.
					int iPartId = NativeMethods.SBP_ARROWBTN;

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						iPartId,
						iStateId,
						ref rctBounds,
						ref rctClip);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				res = HRESULT.E_INVALIDARG;
			}
			return res;
		}

		public int DrawScrollThumb(IntPtr hWnd, Graphics graphics,
			Rectangle rect, Orientation orientation, NativeMethods.ScrollBarState scrollBarState)
		{
			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "SCROLLBAR");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					// The thumb is clipped to its own rectangle; both RECTs hold rect, so their
					// argument order below makes no difference.
					int iStateId = 0;
					RECT rctClip = new RECT(rect);
					RECT rctBounds = new RECT(rect);
					int iPartId;
					int gripPartId;
					bool showGrip;
					iStateId = (int) scrollBarState;
					if (orientation == Orientation.Horizontal)
					{
						iPartId = NativeMethods.SBP_THUMBBTNHORZ;
						// Grip part id for this orientation, drawn over the thumb with the same
						// state and rectangles.
						gripPartId = 8;
						// The grip is drawn only when the thumb is at least 16 pixels long along
						// the bar: a horizontal thumb 12 pixels wide gets none, and one 40 pixels
						// wide gets one.
						showGrip = (rect.Width >= 16);
					}
					else
					{
						iPartId = NativeMethods.SBP_THUMBBTNVERT;
						gripPartId = 9;
						showGrip = (rect.Height >= 16);
					}

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						iPartId,
						iStateId,
						ref rctClip,
						ref rctBounds);

					// When the grip is drawn, its result replaces the thumb's result in res.
					if(showGrip)
						res = NativeMethods.DrawThemeBackground(hTheme, 
								hDC,
								gripPartId,
								iStateId,
								ref rctClip,
								ref rctBounds);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}
		//End Scroll

		//Begin Tab
		public int DrawTab(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.TabPart tabPart, NativeMethods.TabState tabState)
		{
			// Tab parts use the Graphics clip without DPI conversion; the TabPart and TabState
			// values pass straight through as part and state ids.
			Rectangle graphicsClip = GetClipRegion(graphics, rect);
			
			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "TAB");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT itemClipRect = new RECT(graphicsClip);
					RECT itemRect = new RECT(rect);
					
					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						(int) tabPart,
						(int) tabState,
						ref itemRect,
						ref itemClipRect);

				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}
		//End Tab

		//Begin TreeExpander
		public int DrawExpander(IntPtr hWnd, Graphics graphics, Rectangle rect, 
			bool open)
		{
			// Draws the tree-view expand or collapse glyph, choosing the opened or closed state
			// from open; bounds and clip are converted to device pixels first.
			Rectangle graphicsClip = GetClipRegion(graphics, rect);
			int res = ValidGraphics(hWnd, graphics);
			rect = GetDeviceRect(graphics, rect);
			graphicsClip = GetDeviceRect(graphics, graphicsClip);

			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "TREEVIEW");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT itemClipRect = new RECT(graphicsClip);
					RECT itemRect = new RECT(rect);
					int iPartId = NativeMethods.TVP_GLYPH;
					int iStateId = open ? NativeMethods.GLPS_OPENED : NativeMethods.GLPS_CLOSED;
					
					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						iPartId,
						iStateId,
						ref itemRect,
						ref itemClipRect);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}
		//End TreeExpander

		//Begin Slider
		public int DrawSliderThumb(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.TrackBarPart part, NativeMethods.TrackBarState trackBarState)
		{
			// The thumb is clipped to its own rectangle with no DPI conversion; the TrackBarPart
			// value passes straight through as the part id.
			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "TRACKBAR");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT rctClip = new RECT(rect);
					RECT rctBounds = new RECT(rect);
					int iStateId = (int) trackBarState;

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						(int)part,
						iStateId,
						ref rctBounds,
						ref rctClip);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}

		public int DrawSliderTrack(IntPtr hWnd, Graphics graphics,
			Rectangle rect, Orientation orientation)
		{
			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "TRACKBAR");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					int iStateId = 0;
					RECT rctClip = new RECT(rect);
					RECT rctBounds = new RECT(rect);
					int iPartId;

					// The track is always drawn in the normal state, since the method takes no
					// state parameter.
					iStateId = NativeMethods.TUS_NORMAL;

					// Part id 1 is used for horizontal tracks and 2 for vertical ones.
					if (orientation == Orientation.Horizontal)
					{
						iPartId = 1;
					}
					else
					{
						iPartId = 2;
					}

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						iPartId,
						iStateId,
						ref rctBounds,
						ref rctClip);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}
		//End Slider

		//Begin Header
		public int DrawHeader(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.HeaderPart part, NativeMethods.HeaderState headerState)
		{
			// Header items get both bounds and clip converted to device pixels, as the button
			// methods do.
			Rectangle graphicsClip = GetClipRegion(graphics, rect);
			int res = ValidGraphics(hWnd, graphics);
			rect = GetDeviceRect(graphics, rect);
			graphicsClip = GetDeviceRect(graphics, graphicsClip);

			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "HEADER");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT itemClipRect = new RECT(graphicsClip);
					RECT itemRect = new RECT(rect);
					int iStateId = (int) headerState;

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						(int)part,
						iStateId,
						ref itemRect,
						ref itemClipRect);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}
		//End Header

		public void Close()
		{
		}

		/// <summary>
		/// Scales a rectangle from 96-DPI units to the Graphics resolution and adds the transform's
		/// translation. The factor is cast to a whole number: at 192 DPI it is 2, so (10, 5, 20,
		/// 20) with an x offset of 3 becomes (26, 10, 40, 40).
		/// </summary>
		private Rectangle GetDeviceRect(Graphics gr, Rectangle rect)
		{
			// At 96 DPI on both axes the rectangle comes back unchanged; the transform offset is
			// only added on the scaled path.
			if (gr.DpiX == 96 && gr.DpiY == 96) return rect;
			int scaleX = (int)(gr.DpiX/96.0f);
			int scaleY = (int)(gr.DpiY/96.0f);
			int dx = (int)gr.Transform.OffsetX*scaleX;
			int dy = (int)gr.Transform.OffsetY*scaleY;
			Rectangle r = new Rectangle(dx+rect.X*scaleX,dy+rect.Y*scaleY,rect.Width*scaleX,rect.Height*scaleY);
			return r;
		}

		/// <summary>
		/// Explorer-bar background parts, with bounds and clip converted to device pixels; the part
		/// and state values pass straight through as ids.
		/// </summary>
		public int DrawExplorerBar(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.ExplorerBarPart part, NativeMethods.ExplorerBarState explorerBarState)
		{
			Rectangle graphicsClip = GetClipRegion(graphics, rect);
			int res = ValidGraphics(hWnd, graphics);
			rect = GetDeviceRect(graphics, rect);
			graphicsClip = GetDeviceRect(graphics, graphicsClip);

			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "EXPLORERBAR");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT itemClipRect = new RECT(graphicsClip);
					RECT itemRect = new RECT(rect);
					int iStateId = (int) explorerBarState;

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						(int)part,
						iStateId,
						ref itemRect,
						ref itemClipRect);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}

		/// <summary>
		/// Draws text in the theme's font and colour for the part, centred both ways in rect, which
		/// is not DPI-converted here.
		/// </summary>
		public int DrawExplorerBarText(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.ExplorerBarPart part, NativeMethods.ExplorerBarState explorerBarState, 
			string text)
		{
			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}
			
			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "EXPLORERBAR");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT itemClipRect = new RECT(rect);
					RECT itemRect = new RECT(rect);
					int iStateId = (int) explorerBarState;

					NativeMethods.WindowOptions flags = NativeMethods.WindowOptions.TextAlignCenter | NativeMethods.WindowOptions.TextVerticalCenter;

					res = NativeMethods.DrawThemeText(hTheme, 
						hDC,
						(int)part,
						iStateId,
						text,
						text.Length,
						(uint)flags,
						0,
						ref itemRect);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}

		public int DrawExplorerBarIcon(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.ExplorerBarPart part, NativeMethods.ExplorerBarState explorerBarState, 
			IntPtr hImageList, int imageIndex)
		{
			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}
			// Here rect is converted only after validation succeeds; the image list entry at
			// imageIndex is drawn into the converted rectangle.
			rect = GetDeviceRect(graphics, rect);

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "EXPLORERBAR");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT itemClipRect = new RECT(rect);
					RECT itemRect = new RECT(rect);

					res = NativeMethods.DrawThemeIcon(hTheme, 
						hDC,
						(int)part,
						(int)explorerBarState,
						ref itemRect,
						hImageList,
						imageIndex);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}

		/// <summary>
		/// Draws parts of the WINDOW theme class using the Graphics clip, without DPI conversion.
		/// </summary>
		public int DrawTheme(IntPtr hWnd, Graphics graphics,
			Rectangle rect, NativeMethods.ThemeParts part, NativeMethods.ThemeStates themeState)
		{
			Rectangle graphicsClip = GetClipRegion(graphics, rect);
			int res = ValidGraphics(hWnd, graphics);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, "WINDOW");
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT itemClipRect = new RECT(graphicsClip);
					RECT itemRect = new RECT(rect);
					int iStateId = (int) themeState;

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						(int)part,
						iStateId,
						ref itemRect,
						ref itemClipRect);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}
		//End Explorer

		//Begin Private
		public static bool IsXPThemesSupported()
		{
			// Themes count as supported only if the OS has the feature and the application is
			// themed. A SecurityException from the unmanaged code demand, or a system without the
			// theme library, reports false.
			bool result = OSFeature.Feature.IsPresent(OSFeature.Themes);
			if (result)
			{
				try
				{
					SecurityPermission  securityThemePermission = 
						new SecurityPermission(SecurityPermissionFlag.UnmanagedCode);
					securityThemePermission.Demand( );
					securityThemePermission.Assert( );
					SecurityPermission.RevertAssert( );
					result = NativeMethods.IsAppThemed();
				}
				catch(SecurityException)
				{
					result = false;
				}
				catch(DllNotFoundException)
				{
					result = false;
				}
			}
			return result;
		}

		private int DrawButtonPart(IntPtr hWnd, Graphics graphics,
			Rectangle rect, string buttonClass, int partId, int stateId)
		{
			// Uses the bounds as the clip rectangle; DrawButtonPartClipped reads the clip from the
			// Graphics and not from its clipRect argument.
			return DrawButtonPartClipped(hWnd, graphics, rect, buttonClass, partId, stateId, rect);
		}

		/// <summary>
		/// Shared body of the button-class methods: it takes the clip from the Graphics, converts
		/// bounds and clip to device pixels, validates, then draws one part and state.
		/// </summary>
		private int DrawButtonPartClipped(IntPtr hWnd, Graphics graphics,
			Rectangle rect, string buttonClass, int partId, int stateId,
			Rectangle clipRect)
		{
			Rectangle graphicsClip = GetClipRegion(graphics, rect);
			int res = ValidGraphics(hWnd, graphics);
			rect = GetDeviceRect(graphics, rect);
			graphicsClip = GetDeviceRect(graphics, graphicsClip);
			if (res != HRESULT.S_OK)
			{
				return res;
			}

			IntPtr hTheme = NativeMethods.OpenThemeData(hWnd, buttonClass);
			if (hTheme != IntPtr.Zero)
			{
				IntPtr hDC = graphics.GetHdc();
				try
				{
					RECT buttonClipRect = new RECT(graphicsClip);
					RECT buttonRect = new RECT(rect);

					res = NativeMethods.DrawThemeBackground(hTheme, 
						hDC,
						partId,
						stateId,
						ref buttonRect,
						ref buttonClipRect);
				}
				finally
				{
					NativeMethods.CloseThemeData(hTheme);
					graphics.ReleaseHdc(hDC);
				}
			}
			else
			{
				return HRESULT.E_UNEXPECTED;
			}
			return res;
		}

		/// <summary>
		/// Returns the first failing check in order: themes unsupported gives E_UNEXPECTED, while a
		/// null Graphics, a Graphics that yields no HDC, or a nonzero hWnd that is not a live
		/// window each give E_INVALIDARG. A zero hWnd skips the window check.
		/// </summary>
		private int ValidGraphics(IntPtr hWnd, Graphics graphics)
		{
			if (!m_isThemeSupport)
			{
				return HRESULT.E_UNEXPECTED;
			}
			if (graphics == null)
			{
				return HRESULT.E_INVALIDARG;
			}
			IntPtr gfxHdc = graphics.GetHdc();
			if (gfxHdc == IntPtr.Zero)
			{
				return HRESULT.E_INVALIDARG;
			}
			// Released at once because the Graphics cannot be drawn on while its HDC is held; each
			// caller takes its own HDC later.
			graphics.ReleaseHdc(gfxHdc);
			if (hWnd != IntPtr.Zero)
			{
				//Safeguard against a graphics object from one control being
				//passed into another control's drawing method.
				int status = NativeMethods.IsWindow(hWnd);
				if (status == 0)
				{
					return HRESULT.E_INVALIDARG;
				}
			}
			return HRESULT.S_OK;
		}

		/// <summary>
		/// Returns the bounds of the Graphics clip rounded up by Rectangle.Ceiling, so (0.5, 0.5,
		/// 10.2, 10.2) becomes (1, 1, 11, 11); rect is the result only when graphics is null.
		/// </summary>
		private Rectangle GetClipRegion(Graphics graphics, Rectangle rect)
		{
			if (graphics == null)
			{
				return rect;
			}

			Region clipRegion = graphics.Clip;
			// The bounds are in the Graphics' world coordinates; callers that need device pixels
			// pass the result through GetDeviceRect.
			return Rectangle.Ceiling(clipRegion.GetBounds(graphics));
		}
		//End Private
	}
}
