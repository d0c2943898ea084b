/*
 * Covers the GDI object cache, the painting of a style's background, borders and text, and the
 * theme calls on a machine without themes. Font requests are built from fresh UiStyle objects, so
 * the cache has to match them on name, size and bold alone, not on object identity. The drawing
 * tests paint into small bitmaps and read single pixels back to check where each part landed.
 */
using System;
using System.Drawing;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using Xunit;

namespace DataDynamics.Tests
{
	/// <summary>
	/// The GDI object cache, the painting of styles and the theme drawing without a theme.
	/// </summary>
	public class DrawingTests
	{
		#region GDI object cache

		/// <summary>
		/// A new UiStyle is made for each call, so two calls with the same arguments return
		/// separate FontData objects.
		/// </summary>
		private static FontData CreateFontData(string name, float size, bool bold)
		{
			UiStyle style = new UiStyle();
			style.FontData.Name = name;
			style.FontData.SizeInPoints = size;
			style.FontData.Bold = bold;
			return style.FontData;
		}

		[Fact]
		public void FontCacheHandsOutOneFontPerNameSizeAndStyle()
		{
			GDIObjectCache cache = new GDIObjectCache();
			FontRef first = cache.GetFont(CreateFontData("Tahoma", 9, false));
			FontRef again = cache.GetFont(CreateFontData("Tahoma", 9, false));
			FontRef bold = cache.GetFont(CreateFontData("Tahoma", 9, true));
			FontRef larger = cache.GetFont(CreateFontData("Tahoma", 12, false));

			// Equal name, size and bold give back the same FontRef; changing bold or size gives a
			// new one.
			Assert.Same(first, again);
			Assert.NotSame(first, bold);
			Assert.True(bold.Font.Bold);
			Assert.Equal(12f, larger.Font.SizeInPoints);
			// A FontData with no name gives null rather than a font.
			Assert.Null(cache.GetFont(CreateFontData(null, 9, false)));
			// A size of 129 points is rejected with ArgumentOutOfRangeException instead of being
			// passed on to GDI.
			Assert.Throws<ArgumentOutOfRangeException>(() => cache.GetFont(CreateFontData("Tahoma", 129, false)));
		}

		[Fact]
		public void FontsPurgedFromTheCacheAreCreatedAgain()
		{
			GDIObjectCache cache = new GDIObjectCache();
			FontData data = CreateFontData("Tahoma", 1, false);
			cache.ReleaseFont(cache.GetFont(data));
			// More than 32 live fonts make the next creation drop every released one.
			for (int size = 2; size <= 36; size++)
				cache.ReleaseFont(cache.GetFont(CreateFontData("Tahoma", size, false)));

			// The size-1 font was released, so it may have been purged. Drawing with the returned
			// font shows that it is still usable and not a disposed one.
			FontRef fontRef = cache.GetFont(data);
			using (Bitmap bitmap = new Bitmap(10, 10))
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				g.DrawString("x", fontRef.Font, Brushes.Black, 0, 0);
			}
			Assert.Equal(1f, fontRef.Font.SizeInPoints);
		}

		#endregion

		#region Drawing

		[Fact]
		public void BordersAreDrawnInsideTheRectangleAndRoundedCornersAreCut()
		{
			UiStyle style = new UiStyle();
			style.BackColor = Color.White;
			style.BackOptions.Style = FillStyle.Solid;
			style.BorderLeft.Style = DataDynamics.Shared.BorderStyle.Solid;
			style.BorderLeft.Width = 3;
			style.BorderLeft.Color = Color.Red;

			using (Bitmap bitmap = new Bitmap(20, 20))
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				g.Clear(Color.Black);
				Drawing drawing = new Drawing();
				// Background first, then borders on top of it, the same order a control paints in.
				drawing.DrawBackground(g, style, new Rectangle(0, 0, 20, 20));
				drawing.DrawBorders(g, style, new Rectangle(0, 0, 20, 20));
				// With a 3-pixel left border inside the rectangle, columns 0 to 2 are red and
				// column 3 is already background; (2,10) is the last red pixel and (3,10) the
				// first white one.
				Assert.Equal(Color.Red.ToArgb(), bitmap.GetPixel(2, 10).ToArgb());
				Assert.Equal(Color.White.ToArgb(), bitmap.GetPixel(3, 10).ToArgb());
				// The top and right borders were never set, so the top-right corner stays
				// background.
				Assert.Equal(Color.White.ToArgb(), bitmap.GetPixel(19, 0).ToArgb());
			}

			style.Corners.RoundedCorners = RoundedCornerFlags.TopLeft;
			style.Corners.RadiusX = 8;
			using (Region region = Drawing.CreateRoundedRegion(new Rectangle(0, 0, 20, 20), style))
			{
				// Only the top-left corner has the flag, so only (0,0) falls outside the region
				// and the other three corners stay inside.
				Assert.False(region.IsVisible(0, 0));
				Assert.True(region.IsVisible(19, 0));
				Assert.True(region.IsVisible(0, 19));
				Assert.True(region.IsVisible(10, 10));
			}
		}

		[Fact]
		public void TextNeedsAFontFromTheStyle()
		{
			UiStyle style = new UiStyle();
			using (Bitmap bitmap = new Bitmap(40, 20))
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				Drawing drawing = new Drawing();
				// A style without a font name cannot draw text and throws DDException rather than
				// drawing nothing.
				Assert.Throws<DDException>(() => drawing.DrawTextItem(g, style, new Rectangle(0, 0, 40, 20), "Ab"));

				style.FontData.Name = "Tahoma";
				style.FontData.SizeInPoints = 10;
				style.ForeColor = Color.Black;
				g.Clear(Color.White);
				drawing.DrawTextItem(g, style, new Rectangle(0, 0, 40, 20), "Ab");
				// Any pixel darker than half brightness counts as ink from the black text on the
				// white background.
				bool inked = false;
				for (int x = 0; x < 40 && !inked; x++)
					for (int y = 0; y < 20 && !inked; y++)
						inked = bitmap.GetPixel(x, y).R < 128;
				Assert.True(inked);
			}
		}

		#endregion

		#region XP themes

		[Fact]
		public void ThemeDrawingReportsFailureWhereNoThemeIs()
		{
			XPThemes themes = new XPThemes();
			using (Bitmap bitmap = new Bitmap(20, 20))
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				// Without theme support, the drawing calls return E_UNEXPECTED instead of
				// throwing; a zero window handle is enough for that.
				Assert.False(XPThemes.IsXPThemesSupported());
				Assert.Equal(HRESULT.E_UNEXPECTED, themes.DrawButton(IntPtr.Zero, g, new Rectangle(0, 0, 20, 20), NativeMethods.ButtonState.Normal));
				Assert.Equal(HRESULT.E_UNEXPECTED, themes.DrawProgressBar(IntPtr.Zero, g, new Rectangle(0, 0, 20, 20), System.Windows.Forms.Orientation.Horizontal, true, 50));
			}
		}

		#endregion
	}
}
