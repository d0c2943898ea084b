/*
 * Derives the toolbar's shade colors from the current system colors and converts colors between
 * RGB and an integer hue, luminance and saturation scale. The properties compute from SystemColors
 * on every get, so nothing is cached. Many of them mix a system color into SystemColors.Window
 * through BlendColors or darken one through ScaleAlpha. ConvertToHsl and ConvertFromHsl share the
 * HLSMAX and RGBMAX scales, with Hue2RGB serving ConvertFromHsl, and MenuSideFace and TabBlend
 * pass a color through both.
 */
using System;
using System.Drawing;


namespace DataDynamics.SharpUI.Toolbars
{
	internal class ColorUtils
	{
		public static Color DarkBorder
		{
			get
			{
				return BlendColors(SystemColors.ControlDark, SystemColors.Window, 178);
			}
		}


		public static Color DarkerBorder
		{
			get
			{
				return BlendColors(SystemColors.ControlDark, SystemColors.Window, 226);
			}
			
		}


		public static Color DarkBorderShade
		{
			get
			{
				return DarkBorder;
			}
		}


		public static Color FaceColor
		{
			get
			{
				return SystemColors.Control;
			}
		}


		public static Color LightFace
		{
			get
			{
				return BlendColors(SystemColors.Control, SystemColors.Window, 200);
			}
		}


		public static Color MenuFace
		{
			get
			{
				return FaceColor;
			}
		}


		public static Color MenuLightFace
		{
			get
			{
				return LightFace;
			}
		}


		public static Color MenuSideFace
		{
			get
			{
				// Moves the control color's luminance by 19 on the 0..240 scale, darker when it is
				// above 208 and lighter otherwise, so the result stays inside the scale without a
				// clamp; a gray control color keeps saturation 0 and comes back gray.
				Color clr = SystemColors.Control;
				int h = 0, l = 0, s = 0;
				ConvertToHsl(ref h, ref l, ref s, clr);
				if (l > 208)
				{
					l -= 19;
				}
				else
				{
					l += 19;
				}
				return ConvertFromHsl(h, l, s);
			}
		}


		public static Color MenuFaceBlend
		{
			get
			{
				return ScaleAlpha(LightFace, 238);
			}
		}


		public static Color SeparatorShade
		{
			get
			{
				return ScaleAlpha(SystemColors.ControlDark, 202);
			}
		}


		public static Color ShadowShade
		{
			get
			{
				return BlendColors(SystemColors.ControlDark, SystemColors.Window, 13);
			}
		}


		public static Color DragShade
		{
			get
			{
				return ScaleAlpha(SystemColors.ControlDark, 216);
			}
		}


		public static Color TabBlend(Color clrTab)
		{
			// Forces full saturation (240) and raises luminance by one ninth of the saturation
			// gained, capped at 240; ConvertToHsl takes luminance before saturation, hence the h,
			// l, s order. Example: s 60, l 180 gives (240 - 60) / 9 + 180 = 200.
			int h = 0, s = 0, l = 0;
			ConvertToHsl(ref h, ref l, ref s, clrTab);
			int newS = 240;
			int newL = (newS - s) / 9 + l;
			if (newL > 240)
			{
				newL = 240;
			}
			return ConvertFromHsl(h, newL, newS);
		}


		public static Color HoverBlend
		{
			get
			{
				return BlendColors(FaceColor, SystemColors.Window, 100);
			}
		}


		public static Color HoverBlendLight
		{
			get
			{
				return BlendColors(FaceColor, SystemColors.Window, 53);
			}
		}


		/// <summary>
		/// Each channel is front * iAlpha / 255 + back * (255 - iAlpha) / 255, so 255 yields the
		/// front color and 0 the back; input alpha is discarded and the result is opaque. The byte
		/// cast truncates: red 200 over 100 at 128 gives 100.39 + 49.80 = 150.19, stored as 150.
		/// </summary>
		internal static Color BlendColors(Color clrFront, Color clrBack, int iAlpha)
		{
			Color clrF = Color.FromArgb(255, clrFront);
			Color clrB = Color.FromArgb(255, clrBack);
			float fltFRed = clrF.R;
			float fltFGreen = clrF.G;
			float fltFBlue = clrF.B;
			float fltBRed = clrB.R;
			float fltBGreen = clrB.G;
			float fltBBlue = clrB.B;
			float fltRed, fltBlue, fltGreen;
			fltRed = ((fltFRed * iAlpha) / 255f) + (fltBRed * ((255 - iAlpha) / 255f));
			byte bRed = (byte)fltRed;
			fltGreen = ((fltFGreen * iAlpha) / 255f) + (fltBGreen * ((255 - iAlpha) / 255f));
			byte bGreen = (byte)fltGreen;
			fltBlue = ((fltFBlue * iAlpha) / 255f) + (fltBBlue * ((255 - iAlpha) / 255f));
			byte bBlue = (byte)fltBlue;
			Color clrResult = Color.FromArgb(255, bRed, bGreen, bBlue);
			return clrResult;
		}


		/// <summary>
		/// Leaves alpha opaque and instead scales each RGB channel toward black by iAlpha / 255
		/// with integer division. Example: red 200 at 192 gives 38400 / 255 = 150.
		/// </summary>
		internal static Color ScaleAlpha(Color clrFront, int iAlpha)
		{
			if (iAlpha > 255)
			{
				iAlpha = 255;
			}
			int iR = clrFront.R;
			int iG = clrFront.G;
			int iB = clrFront.B;
			iR = (iR * iAlpha) / 255;
			iG = (iG * iAlpha) / 255;
			iB = (iB * iAlpha) / 255;
			Color clrResult = Color.FromArgb(iR, iG, iB);
			return clrResult;
		}


		/// <summary>
		/// Adds one signed increment to every channel and clamps each to 0..255 on its own: (250,
		/// 10, 100) plus 20 gives (255, 30, 120).
		/// </summary>
		internal static Color AdjustBrightness(Color crIn, int iIncrement)
		{
			int iR = crIn.R + iIncrement;
			int iG = crIn.G + iIncrement;
			int iB = crIn.B + iIncrement;
			if (iR > 255)
			{
				iR = 255;
			}
			else
			{
				if (iR < 0)
				{
					iR = 0;
				}
			}
			if (iG > 255)
			{
				iG = 255;
			}
			else
			{
				if (iG < 0)
				{
					iG = 0;
				}
			}
			if (iB > 255)
			{
				iB = 255;
			}
			else
			{
				if (iB < 0)
				{
					iB = 0;
				}
			}
			Color clrResult = Color.FromArgb(iR, iG, iB);
			return clrResult;
		}


		// Gets the Hue-Luminance-Saturation values represented by this color.
		internal static void ConvertToHsl(ref int hue, ref int luminance, ref int saturation,
									Color color)
		{

            // Each division first adds half its divisor, so integer results round instead of
            // truncating. Pure red (255, 0, 0) gives luminance 120, saturation 240, hue 0.
            int red    = color.R;
            int green  = color.G;
            int blue   = color.B;
              
			int min = Math.Min(Math.Min(red, blue), green);
			int max = Math.Max(Math.Max(red, blue), green);
			
			// Luminance
			luminance = ( ( (max + min) * HLSMAX) + RGBMAX ) / ( 2 * RGBMAX);

			// Saturation
			if (max == min)
			{
				// Grays return here, which also keeps every later divisor nonzero: max - min for
				// the hue deltas, and max + min or 2 * RGBMAX - max - min, which reach zero only
				// when both are 0 or both 255.
				saturation = 0; 
				hue = UNDEFINED;
				return;
			}  
			else 
			{ 
				if (luminance <= HLSMAX/2) 
				{
					saturation = ((max - min) * HLSMAX + ((max + min) / 2)) / (max + min);
				}
				else
				{	
					saturation = ((max - min) * HLSMAX + ((2 * RGBMAX - max - min) / 2)) / (2 * RGBMAX - max - min);
				}
			}
            
			// Hue
			int Rdelta = ( ((max - red) * (HLSMAX / 6)) + ((max - min) / 2)) / (max - min);
			int Gdelta = ( ((max - green) * (HLSMAX / 6)) + ((max - min) / 2)) / (max - min);
			int Bdelta = ( ((max - blue) * (HLSMAX / 6)) + ((max - min) / 2)) / (max - min);
			 
			// The largest channel picks the sector, red at 0, green at 80, blue at 160, and the
			// other two channels' deltas shift the hue within it.
			if (red == max)
			{
				hue = Bdelta - Gdelta;
			}
			else if (green == max) 
			{
				hue = (HLSMAX / 3) + Rdelta - Bdelta;
			}
			else
			{
				hue = (2 * HLSMAX / 3) + Gdelta - Rdelta;
			}
              
			if (hue < 0)
			{
				hue = hue + HLSMAX; 
			}
                
			if (hue > HLSMAX)
			{
				hue = hue - HLSMAX;
			}
		} 


		internal static Color ConvertFromHsl(int hue, int lum, int sat)
		{
			// It is ok to receive Hue values of undefined, those are the cases 
			// that saturation is equal to 0.
			int red;
			int green;
			int blue;
			int magic1;
			int magic2;
                
			if (sat == 0)            
			{ 
				// Achromatic color (gray).
				red = (lum * RGBMAX) / HLSMAX;
				green = (lum * RGBMAX) / HLSMAX;
				blue = (lum * RGBMAX) / HLSMAX;
			}
			else
			{
				// Compute magic values
				if (lum <= (HLSMAX / 2))
				{
					// magic2 is the peak channel value and magic1, mirrored around lum, the floor;
					// both stay on the 0..240 scale until rescaling. From (0, 120, 240) they are
					// 240 and 0.
					magic2 = (lum * (HLSMAX + sat) + (HLSMAX / 2)) / HLSMAX;
				}
				else
				{
					magic2 = lum + sat - (((lum * sat) + (HLSMAX / 2))) / HLSMAX;
				}
				magic1 = 2 * lum - magic2;

				// Having started the complex rainbow stuff, time for Red, Green and Blue.
				red = (Hue2RGB(magic1, magic2, hue + (HLSMAX / 3)) * RGBMAX + (HLSMAX / 2)) / HLSMAX;
				// Red samples the hue 80 ahead and blue 80 behind; for hue 0 that yields red 255,
				// green 0, blue 0.
				green = (Hue2RGB(magic1, magic2, hue) * RGBMAX + (HLSMAX / 2)) / HLSMAX;
				blue = (Hue2RGB(magic1, magic2, hue - (HLSMAX / 3)) * RGBMAX + (HLSMAX / 2)) / HLSMAX;
			}

			return (Color.FromArgb(red, green, blue));
		}

		/// <summary>
		/// Ramps from n1 to n2 across hue 0..40, holds n2 until 120, ramps back to n1 by 160 and
		/// stays there; each range check shifts by one full turn only once.
		/// </summary>
		private static int Hue2RGB(int n1, int n2, int hue)
		{
			// Range check
			if (hue < 0) 
			{
				hue += HLSMAX;
			}

			if (hue > HLSMAX)
			{
				hue -= HLSMAX;
			}

			if (hue < (HLSMAX / 6))
			{
				return (n1 + (((n2 - n1) * hue + (HLSMAX / 12)) / (HLSMAX / 6)));
			}

			if (hue < (HLSMAX / 2))
			{
				return (n2);
			}

			if (hue < (HLSMAX * 2 / 3))
			{
				return (n1 + (((n2 - n1) * ((HLSMAX * 2 / 3) - hue) + (HLSMAX / 12)) / (HLSMAX / 6)));
			}

			else
			{
				return (n1);
			}
		}


		private static int HLSMAX = 240;
		private static int UNDEFINED = 160;
		private static int RGBMAX = 255; 
	} // class ColorUtils
} // namespace DataDynamics.SharpUI.Toolbars
