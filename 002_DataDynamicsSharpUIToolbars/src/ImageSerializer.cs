/*
 * Turns toolbar images into hex text and back, builds disabled, shadowed, faded, scaled and tiled
 * variants of bitmaps, and reads and writes typed XML attributes. EncodeImageHex gives transparent
 * pixels the Bisque key color, saves the bitmap's BMP bytes and puts an eight-character header in
 * front. LoadTransparentImage passes such text through StringToImage and HexToStream, then makes
 * Bisque transparent again. HexImageCodec shares one static hex lookup table, which the first
 * HexToStream or ImageListToImage call fills. Colors are stored as integers through ColorToInt and
 * IntToColor.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using DataDynamics.SharpUI.Toolbars;
using Stream=System.IO.Stream;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class ImageSerializer
	{
		/// <summary>
		/// Returns the image as hex text. The image is copied into a new Bitmap, its transparent
		/// pixels get the Bisque key color, and the copy is written to memory in BMP format. The
		/// stream is rewound so the character conversion starts at its first byte. The result is
		/// the fixed header followed by those characters, which is the form StringToImage reads.
		/// </summary>
		internal static string EncodeImageHex(System.Drawing.Image img)
		{
			MemoryStream memoryStream = new MemoryStream();
			Bitmap bitmap = new Bitmap(img);
			// LoadTransparentImage later turns this key color back into transparency, so pixels
			// that were already Bisque in the source also come back transparent.
			ImageSerializer.BitmapEffects.MakeColorTransparent(ref bitmap, Color.Bisque);
			bitmap.Save(memoryStream, ImageFormat.Bmp);
			memoryStream.Seek(0L, 0);
			string str = new string(ImageSerializer.HexImageCodec.StreamToHexChars(memoryStream, -1L));
			// StringToImage skips these eight characters and reads the digit at index 1, so this
			// header sends it down the type-3 branch, which loads the bytes with Image.FromStream.
			string encoded = string.Concat("03000000", str);
			memoryStream.Dispose();
			return encoded;
		}

		/// <summary>
		/// Decodes text made by EncodeImageHex and makes every Bisque pixel transparent. A null
		/// from StringToImage is returned unchanged; that happens for short text, bad hex, or a
		/// type other than 3. The cast requires the decoded image to be a Bitmap.
		/// </summary>
		internal static System.Drawing.Image LoadTransparentImage(string str)
		{
			System.Drawing.Image image = ImageSerializer.HexImageCodec.StringToImage(str);
			if (image != null)
			{
				((Bitmap)image).MakeTransparent(Color.Bisque);
			}
			return image;
		}

		/// <summary>
		/// Unpacks the integer written by ColorToInt: the low byte is red, the next byte green and
		/// the third blue. Alpha is always 255 and bits above 23 are ignored. Example: 0x563412
		/// gives R=0x12, G=0x34, B=0x56.
		/// </summary>
		internal static Color IntToColor(int val)
		{
			return Color.FromArgb(val & 255, val >> 8 & 255, val >> 16 & 255);
		}

		/// <summary>
		/// Packs a color as red + green*256 + blue*65536 and drops alpha. Example: R=0x12, G=0x34,
		/// B=0x56 gives 0x563412.
		/// </summary>
		internal static int ColorToInt(Color color)
		{
			// Color.Empty and Color.Transparent both become 16777215, with all three bytes set.
			// IntToColor reads that back as opaque white, not as an empty color.
			if (color == Color.Empty || color == Color.Transparent)
			{
				return 16777215;
			}
			int rgb = color.R;
			rgb += color.G << 8;
			rgb += color.B << 16;
			return rgb;
		}

		/// <summary>
		/// Records the image into a new enhanced metafile held in a memory stream and returns that
		/// stream positioned at its start. The screen device context from
		/// Graphics.FromHwnd(IntPtr.Zero) only serves as the reference for creating the metafile
		/// and is released at once. The image is then drawn unscaled at the origin through a
		/// Graphics on the metafile. The caller owns the returned stream and must dispose it.
		/// </summary>
		internal static MemoryStream ImageToMetafileStream(System.Drawing.Image img)
		{
			MemoryStream memoryStream = new MemoryStream();
			Graphics graphic = Graphics.FromHwnd(IntPtr.Zero);
            IntPtr hdc = graphic.GetHdc();
			System.Drawing.Imaging.Metafile metaFile = new System.Drawing.Imaging.Metafile(memoryStream, hdc, System.Drawing.Imaging.EmfType.EmfOnly);
			graphic.ReleaseHdc(hdc);
			graphic.Dispose();
			graphic = Graphics.FromImage(metaFile);
			graphic.DrawImageUnscaled(img, 0, 0);
			graphic.Dispose();
			// The Graphics and the metafile are disposed before the stream is rewound, so the
			// recording is complete when the caller reads it.
			metaFile.Dispose();
			memoryStream.Seek(0L, 0);
			return memoryStream;
		}

		/// <summary>
		/// Pixel effects for toolbar glyphs. DisabledWithShadow, CreateShadow and FadeBitmap treat
		/// any pixel whose alpha is not 0 (the alpha of Color.Transparent) as drawn, so partly
		/// transparent pixels count as part of the glyph. Several methods use one GetPixel or
		/// SetPixel call per pixel.
		/// </summary>
		internal class BitmapEffects
		{
			/// <summary>
			/// Returns a copy two pixels wider and two taller, with the source drawn at (1,1),
			/// which leaves a one-pixel transparent margin on every side. A 16x16 glyph becomes
			/// 18x18.
			/// </summary>
			internal static Bitmap AddBorder(Bitmap bmpSource)
			{
				Bitmap bitmap;
				Bitmap result;
				if (bmpSource != null)
				{
					int width = bmpSource.Width;
					int height = bmpSource.Height;
					result = new Bitmap(width + 2, height + 2);
					Graphics graphic = Graphics.FromImage(result);
					graphic.Clear(Color.Transparent);
					graphic.DrawImageUnscaled(bmpSource, 1, 1);
					graphic.Dispose();
					bitmap = result;
				}
				else
				{
					bitmap = null;
				}
				return bitmap;
			}

			/// <summary>
			/// Doubles the size by nearest-neighbour copying: source pixel (i,j) fills the 2x2
			/// block whose top-left corner is (2i,2j). A 16x16 glyph becomes 32x32, with each pixel
			/// repeated four times.
			/// </summary>
			internal static Bitmap ScaleUp(Bitmap bmpSource)
			{
				Bitmap bitmap;
				Bitmap result;
				if (bmpSource != null)
				{
					int width = bmpSource.Width;
					int height = bmpSource.Height;
					result = new Bitmap(width * 2, height * 2);
					for (int i = 0; i < width; i++)
					{
						for (int j = 0; j < height; j++)
						{
							result.SetPixel(i * 2, j * 2, bmpSource.GetPixel(i, j));
							result.SetPixel(i * 2, j * 2 + 1, bmpSource.GetPixel(i, j));
							result.SetPixel(i * 2 + 1, j * 2, bmpSource.GetPixel(i, j));
							result.SetPixel(i * 2 + 1, j * 2 + 1, bmpSource.GetPixel(i, j));
						}
					}
					bitmap = result;
				}
				else
				{
					bitmap = null;
				}
				return bitmap;
			}

			/// <summary>
			/// Halves the size by keeping the top-left pixel of each 2x2 block and discarding the
			/// other three.
			/// </summary>
			internal static Bitmap ScaleDown(Bitmap bmpSource)
			{
				Bitmap bitmap;
				Bitmap result;
				if (bmpSource != null)
				{
					int width = bmpSource.Width;
					int height = bmpSource.Height;
					// Integer division rounds odd sizes down, and the loops stop before width-1
					// and height-1, so a trailing odd column or row is dropped. Example: a source
					// 5 wide gives a result 2 wide, filled from source columns 0 and 2.
					result = new Bitmap(width / 2, height / 2);
					for (int i = 0; i < width - 1; i = i + 2)
					{
						for (int j = 0; j < height - 1; j = j + 2)
						{
							result.SetPixel(i / 2, j / 2, bmpSource.GetPixel(i, j));
						}
					}
					bitmap = result;
				}
				else
				{
					bitmap = null;
				}
				return bitmap;
			}

			/// <summary>
			/// Builds a disabled glyph with a drop shadow, in two passes over a blank bitmap of the
			/// same size. Pixels that are exactly white or silver keep their color and cast no
			/// shadow. Every other drawn pixel becomes clrDisabled and casts a clrShadow pixel one
			/// step down and to the right. An empty shadow color falls back to white, and an empty
			/// disabled color to ControlDark.
			/// </summary>
			internal static Bitmap DisabledWithShadow(Bitmap bitmap, Color clrDisabled, Color clrShadow)
			{
				Bitmap output;
				Bitmap result;
				if (bitmap != null)
				{
					if (clrShadow.IsEmpty)
					{
						clrShadow = Color.White;
					}
					if (clrDisabled.IsEmpty)
					{
						clrDisabled = SystemColors.ControlDark;
					}
					int width = bitmap.Width;
					int height = bitmap.Height;
					result = new Bitmap(width, height);
					// The shadow pass runs first so the glyph pass can paint over any shadow pixel
					// that lands under the glyph. Stopping at width-1 and height-1 keeps the
					// offset target (i+1, j+1) inside the bitmap.
					for (int i = 0; i < width - 1; i++)
					{
						for (int j = 0; j < height - 1; j++)
						{
							Color pixel = bitmap.GetPixel(i, j);
							// The color tests use ToArgb, so a white or silver pixel must also be
							// fully opaque to count as white or silver.
							if (pixel.A != Color.Transparent.A)
							{
								if (pixel.ToArgb() != Color.White.ToArgb())
								{
									if (pixel.ToArgb() != Color.Silver.ToArgb())
									{
										result.SetPixel(i + 1, j + 1, clrShadow);
									}
								}
							}
						}
					}
					// In the second pass, white and silver pixels are copied as they are and all
					// other drawn pixels become clrDisabled at their own position. Transparent
					// source pixels are left alone, so any shadow pixel beneath them stays
					// visible.
					for (int k = 0; k < width - 1; k++)
					{
						for (int l = 0; l < height - 1; l++)
						{
							Color color = bitmap.GetPixel(k, l);
							if (color.A != Color.Transparent.A)
							{
								if (color.ToArgb() == Color.White.ToArgb() || color.ToArgb() == Color.Silver.ToArgb())
								{
									result.SetPixel(k, l, color);
								}
								else
								{
									result.SetPixel(k, l, clrDisabled);
								}
							}
						}
					}
					output = result;
				}
				else
				{
					output = null;
				}
				return output;
			}

			/// <summary>
			/// Returns a same-size bitmap holding the output of ControlPaint.DrawImageDisabled,
			/// drawn at the origin on a transparent background.
			/// </summary>
			internal static Bitmap DrawDisabled(Bitmap bitmap)
			{
				Bitmap output;
				if (bitmap != null)
				{
					Bitmap result = new Bitmap(bitmap.Width, bitmap.Height);
					Graphics graphic = Graphics.FromImage(result);
					ControlPaint.DrawImageDisabled(graphic, bitmap, 0, 0, Color.Transparent);
					graphic.Dispose();
					output = result;
				}
				else
				{
					output = null;
				}
				return output;
			}

			/// <summary>
			/// Makes a flat, single-color disabled glyph in two draws. The first draw remaps white
			/// and silver pixels to transparent and uses a color matrix that zeroes red, green and
			/// blue while keeping alpha, which leaves a black silhouette of the other pixels. The
			/// second draw copies that silhouette into the result with black remapped to
			/// clrDisabled, which is ControlDark when the argument is empty.
			/// </summary>
			internal static Bitmap DisabledBitmap(Bitmap bitmap, Color clrDisabled)
			{
				Bitmap output;
				if (bitmap != null)
				{
					if (clrDisabled.IsEmpty)
					{
						clrDisabled = SystemColors.ControlDark;
					}
					int width = bitmap.Width;
					int height = bitmap.Height;
					Bitmap result = new Bitmap(width, height);
					Bitmap silhouette = new Bitmap(width, height);
					Graphics graphic = Graphics.FromImage(silhouette);
					ImageAttributes imageAttribute = new ImageAttributes();
					System.Drawing.Imaging.ColorMap[] colorMapArray = new System.Drawing.Imaging.ColorMap[2];
					colorMapArray[0] = new System.Drawing.Imaging.ColorMap();
					colorMapArray[0].NewColor = Color.Transparent;
					colorMapArray[0].OldColor = Color.Silver;
					colorMapArray[1] = new System.Drawing.Imaging.ColorMap();
					colorMapArray[1].NewColor = Color.Transparent;
					colorMapArray[1].OldColor = Color.White;
					imageAttribute.SetRemapTable(colorMapArray);
					Rectangle rectangle = Rectangle.Empty;
					rectangle.Width = width;
					rectangle.Height = height;
					// The rows are the red, green, blue, alpha and constant inputs. Only the alpha
					// row carries 1 into the alpha output and the constant row carries 1 to
					// itself, so every output color is black with the source pixel's alpha.
					float[][] singleArray = new float[][] { new float[5] { 0f, 0f, 0f, 0f, 0f }, new float[5] { 0f, 0f, 0f, 0f, 0f }, new float[5] { 0f, 0f, 0f, 0f, 0f }, new float[5] { 0f, 0f, 0f, 1f, 0f }, new float[5] { 0f, 0f, 0f, 0f, 1f } };
					ColorMatrix colorMatrix = new ColorMatrix(singleArray);
					imageAttribute.SetColorMatrix(colorMatrix);
					graphic.DrawImage(bitmap, rectangle, 0, 0, width, height, GraphicsUnit.Pixel, imageAttribute);
					graphic.Dispose();
					graphic = Graphics.FromImage(result);
					// Both adjustments are cleared before the new table is set, so the second draw
					// applies only the black-to-clrDisabled remap and not the zeroing matrix
					// again.
					imageAttribute.ClearRemapTable();
					imageAttribute.ClearColorMatrix();
					colorMapArray = new System.Drawing.Imaging.ColorMap[1];
					colorMapArray[0] = new System.Drawing.Imaging.ColorMap();
					colorMapArray[0].NewColor = clrDisabled;
					colorMapArray[0].OldColor = Color.Black;
					imageAttribute.SetRemapTable(colorMapArray);
					graphic.DrawImage(silhouette, rectangle, 0, 0, width, height, GraphicsUnit.Pixel, imageAttribute);
					imageAttribute.Dispose();
					silhouette.Dispose();
					graphic.Dispose();
					output = result;
				}
				else
				{
					output = null;
				}
				return output;
			}

			/// <summary>
			/// Returns a same-size copy moved one pixel right and one down, over a transparent
			/// background. The source's last column and row fall outside and are lost. For a 16x16
			/// glyph, source pixel (3,3) lands at (4,4) and source pixel (15,15) is clipped.
			/// </summary>
			internal static Bitmap CopyShiftedBy1(Bitmap bitmap)
			{
				Bitmap output;
				if (bitmap != null)
				{
					int width = bitmap.Width;
					int height = bitmap.Height;
					Bitmap result = new Bitmap(width, height);
					Graphics graphic = Graphics.FromImage(result);
					graphic.Clear(Color.Transparent);
					graphic.DrawImageUnscaled(bitmap, 1, 1);
					graphic.Dispose();
					output = result;
				}
				else
				{
					output = null;
				}
				return output;
			}

			/// <summary>
			/// Produces the glyph moved one pixel up and left and, when bShadow is set, a clrShadow
			/// silhouette moved one pixel down and right, so the shadow sits two pixels from the
			/// glyph. Example: a drawn source pixel at (3,3) gives a shadow pixel at (4,4) and a
			/// glyph pixel at (2,2). The source's first column and row are not copied. An empty
			/// clrShadow falls back to ControlDark.
			/// </summary>
			internal static Bitmap CreateShadow(Bitmap bitmap, bool bShadow, Color clrShadow)
			{
				Bitmap output;
				if (bitmap != null)
				{
					if (clrShadow.IsEmpty)
					{
						clrShadow = SystemColors.ControlDark;
					}
					int width = bitmap.Width;
					int height = bitmap.Height;
					Bitmap result = new Bitmap(width, height);
					if (bShadow)
					{
						for (int i = 0; i < width - 1; i++)
						{
							for (int j = 0; j < height - 1; j++)
							{
								Color pixel = bitmap.GetPixel(i, j);
								if (pixel.A != Color.Transparent.A)
								{
									result.SetPixel(i + 1, j + 1, clrShadow);
								}
							}
						}
					}
					// The glyph pass runs after the shadow pass so glyph pixels cover any shadow
					// they overlap. Only drawn source pixels are copied, so the shadow shows
					// through the transparent parts.
					for (int k = 1; k < width; k++)
					{
						for (int l = 1; l < height; l++)
						{
							Color color = bitmap.GetPixel(k, l);
							if (color.A != Color.Transparent.A)
							{
								result.SetPixel(k - 1, l - 1, color);
							}
						}
					}
					output = result;
				}
				else
				{
					output = null;
				}
				return output;
			}

			/// <summary>
			/// Same as calling CreateShadow with ControlDark, which is also the value CreateShadow
			/// uses in place of an empty color.
			/// </summary>
			internal static Bitmap CreateShadowDefault(Bitmap bitmap, bool bShadow)
			{
				return ImageSerializer.BitmapEffects.CreateShadow(bitmap, bShadow, SystemColors.ControlDark);
			}

			/// <summary>
			/// Blends a clone of the bitmap toward fadeColor, which is white when empty. Each drawn
			/// pixel is filled with fadeColor at alpha 74 of 255, about 29 percent coverage.
			/// Transparent pixels are skipped so the background gets no tint. Pixels are read from
			/// the unchanged source while the clone is painted.
			/// </summary>
			internal static Bitmap FadeBitmap(Bitmap bitmap, Color fadeColor)
			{
				Bitmap output;
				if (bitmap != null)
				{
					if (fadeColor.IsEmpty)
					{
						fadeColor = Color.White;
					}
					Bitmap result = (Bitmap)bitmap.Clone();
					Graphics graphic = Graphics.FromImage(result);
					Brush solidBrush = new SolidBrush(Color.FromArgb(74, fadeColor));
					int width = bitmap.Width;
					int height = bitmap.Height;
					for (int i = 0; i < width; i++)
					{
						for (int j = 0; j < height; j++)
						{
							Color pixel = bitmap.GetPixel(i, j);
							if (pixel.A != Color.Transparent.A)
							{
								graphic.FillRectangle(solidBrush, i, j, 1, 1);
							}
						}
					}
					graphic.Dispose();
					output = result;
				}
				else
				{
					output = null;
				}
				return output;
			}

			/// <summary>
			/// Passes Color.Empty, which FadeBitmap replaces with white.
			/// </summary>
			internal static Bitmap FadeBitmapDefault(Bitmap bitmap)
			{
				return ImageSerializer.BitmapEffects.FadeBitmap(bitmap, Color.Empty);
			}

			/// <summary>
			/// Fills a bitmap of szBitmap's size with copies of img, laid row by row from the
			/// top-left corner, each drawn at its natural size. Returns null when the size is
			/// empty. Example: a 16x16 image on a 40x20 target gets tiles at x = 0, 16 and 32 on
			/// rows y = 0 and 16, and the loop ends when y reaches 32.
			/// </summary>
			internal static Bitmap TileImage(System.Drawing.Image img, Size szBitmap)
			{
				Bitmap bitmap;
				if (!szBitmap.IsEmpty)
				{
					Bitmap result = new Bitmap(szBitmap.Width, szBitmap.Height);
					Graphics graphic = Graphics.FromImage(result);
					// The tile rectangle keeps the full target size, so only the tile at (0,0)
					// passes the in-bounds test. Every later tile takes the first branch, which
					// passes the width and height left between the tile's corner and the target's
					// edges.
					Rectangle tileRect = Rectangle.Empty;
					tileRect.Width = szBitmap.Width;
					tileRect.Height = szBitmap.Height;
					while (tileRect.Top < szBitmap.Height)
					{
						if (tileRect.Right > szBitmap.Width || tileRect.Bottom > szBitmap.Height)
						{
							int height = szBitmap.Height - tileRect.Top;
							int width = szBitmap.Width - tileRect.Left;
							if (height > szBitmap.Height)
							{
								height = szBitmap.Height;
							}
							if (width > szBitmap.Width)
							{
								width = szBitmap.Width;
							}
							graphic.DrawImageUnscaled(img, tileRect.Left, tileRect.Top, width, height);
						}
						else
						{
							graphic.DrawImageUnscaled(img, tileRect);
						}
						// Moves right by the image's own width. Once the left edge reaches the
						// target width, the next row starts at x = 0, one image height lower.
						tileRect.X = tileRect.X + img.Width;
						if (tileRect.Left >= szBitmap.Width)
						{
							tileRect.X = 0;
							tileRect.Y = tileRect.Y + img.Height;
						}
					}
					graphic.Dispose();
					bitmap = result;
				}
				else
				{
					bitmap = null;
				}
				return bitmap;
			}

			/// <summary>
			/// Gives every pixel with alpha 0 the opaque color clrTransparent, changing the bitmap
			/// in place. All other pixels are kept, including partly transparent ones.
			/// EncodeImageHex uses this to turn transparency into the Bisque key before saving.
			/// </summary>
			internal static void MakeColorTransparent(ref Bitmap bitmap, Color clrTransparent)
			{
				int width = bitmap.Width;
				int height = bitmap.Height;
				for (int i = 0; i < width; i++)
				{
					for (int j = 0; j < height; j++)
					{
						Color pixel = bitmap.GetPixel(i, j);
						if (pixel.A == Color.Transparent.A)
						{
							bitmap.SetPixel(i, j, clrTransparent);
						}
					}
				}
			}
		}

		internal partial class HexImageCodec
		{
			/// <summary>
			/// Set by the first call to HexToStream or ImageListToImage, after InitializeTable has
			/// filled hexValues, so later calls skip the rebuild.
			/// </summary>
			private static bool tableInitialized;

			/// <summary>
			/// Maps each byte value to its hex digit value, 0 to 15, or to 255 for a byte that is
			/// not a hex digit. The static constructor only allocates it; InitializeTable fills in
			/// the mapping.
			/// </summary>
			private static int[] hexValues;

			static HexImageCodec()
			{
				ImageSerializer.HexImageCodec.tableInitialized = false;
				ImageSerializer.HexImageCodec.hexValues = new int[256];
			}

			/// <summary>
			/// First marks all 256 entries as non-digits with 255. Then it gives the ASCII codes of
			/// '0'-'9' the values 0-9, and those of 'a'-'f' and 'A'-'F' the values 10-15, so
			/// decoding ignores case. Example: code 66 ('B') maps to 11.
			/// </summary>
			private static void InitializeTable()
			{
				int arr = 0;
				while (arr < 256)
				{
					ImageSerializer.HexImageCodec.hexValues[(byte)arr] = 255;
					arr = arr + 1;
				}
				arr = 48;
				while (arr <= 57)
				{
					ImageSerializer.HexImageCodec.hexValues[(byte)arr] = arr - 48;
					arr = arr + 1;
				}
				arr = 97;
				while (arr <= 102)
				{
					ImageSerializer.HexImageCodec.hexValues[(byte)arr] = arr - 97 + 10;
					arr = arr + 1;
				}
				arr = 65;
				while (arr <= 70)
				{
					ImageSerializer.HexImageCodec.hexValues[(byte)arr] = arr - 65 + 10;
					arr = arr + 1;
				}
			}

			/// <summary>
			/// Draws every image of the list side by side, left to right, into one strip. The
			/// strip's width is the image count times ImageSize.Width and its height is
			/// ImageSize.Height. Example: five 16x16 images give an 80x16 bitmap with image i at x
			/// = 16*i.
			/// </summary>
			internal static System.Drawing.Image ImageListToImage(ImageList il)
			{
				if (!ImageSerializer.HexImageCodec.tableInitialized)
				{
					ImageSerializer.HexImageCodec.InitializeTable();
					ImageSerializer.HexImageCodec.tableInitialized = true;
				}
				int count = il.Images.Count;
				int width = il.ImageSize.Width;
				Bitmap bitmap = new Bitmap(count * width, il.ImageSize.Height);
				Graphics graphic = Graphics.FromImage(bitmap);
				int x = 0;
				for (int i = 0; i < count; i++)
				{
					graphic.DrawImageUnscaled(il.Images[i], x, 0);
					x = x + width;
				}
				graphic.Dispose();
				return bitmap;
			}

			/// <summary>
			/// Decodes pairs of hex digits into bytes in a new memory stream, then rewinds it.
			/// Space, tab, CR and LF between pairs are skipped. Any other non-digit ends decoding,
			/// and the bytes read so far are returned. A first digit that is not followed by a
			/// second digit makes the method return null. Example: "4A 0f" gives the bytes 0x4A and
			/// 0x0F.
			/// </summary>
			internal static MemoryStream HexToStream(string buffer)
			{
				if (!ImageSerializer.HexImageCodec.tableInitialized)
				{
					ImageSerializer.HexImageCodec.InitializeTable();
					ImageSerializer.HexImageCodec.tableInitialized = true;
				}
				MemoryStream memoryStream = new MemoryStream();
				int position = 0;
				int length = buffer.Length;
				while (position < length)
				{
					// The cast keeps only the low byte of each character, so the table lookup
					// always stays within its 256 entries.
					byte charCode = (byte)buffer[position];
					byte value = (byte)ImageSerializer.HexImageCodec.hexValues[charCode];
					if (value == 255)
					{
						if (charCode != 32 && charCode != 10 && charCode != 13 && charCode != 9)
						{
							break;
						}
						position++;
					}
					else
					{
						// The first digit becomes the high nibble: '4' gives 0x40, and then 'A'
						// adds 10 for 0x4A.
						value = (byte)(value << 4);
						position++;
						charCode = (byte)buffer[position];
						int lowNibble = ImageSerializer.HexImageCodec.hexValues[charCode];
						if (lowNibble == 255)
						{
							return null;
						}
						else
						{
							value = (byte)(value + lowNibble);
							memoryStream.WriteByte(value);
							position++;
						}
					}
				}
				memoryStream.Seek(0L, 0);
				return memoryStream;
			}

			/// <summary>
			/// Returns an image only when three things hold: the text has at least eight
			/// characters, the part after those eight decodes to a non-empty byte stream, and the
			/// character at index 1 is '3'. A '0', '1', '2' or any other character there gives
			/// null. The decoded stream is left open, because Image.FromStream needs its stream for
			/// as long as the image is used.
			/// </summary>
			internal static System.Drawing.Image StringToImage(string str)
			{
				System.Drawing.Image image = null;
				if (str != null && str.Length >= 8)
				{
					System.IO.Stream stream = ImageSerializer.HexImageCodec.HexToStream(str.Substring(8));
					if (stream != null && stream.Length != 0L)
					{
						int imageType = str[1] - 48;
						if (imageType == 0)
						{
							image = null;
						}
						else if (imageType != 1 && imageType != 2 && imageType == 3)
						{
							image = System.Drawing.Image.FromStream(stream);
						}
					}
				}
				return image;
			}
		}

		/// <summary>
		/// Typed helpers that add attributes to an XmlElement through its owner document and read
		/// them back from a node's attributes. Each TryGet method leaves val untouched and returns
		/// false when the attribute is absent. A number that is present but malformed makes the
		/// Parse call throw instead of returning false.
		/// </summary>
		internal class XmlAttributeHelper
		{
			/// <summary>
			/// Attribute and element names used when saving and loading settings for toolbars,
			/// bands, tools, panes and events.
			/// </summary>
			internal class PersistenceKeys
			{
				public const string TopBottomFull = "TopBottomFull";

				public const string DisplayKeysTooltips = "DisplayKeysTooltips";

				public const string DisplayTooltips = "DisplayTooltips";

				public const string FillDockingRow = "FillDockingRow";

				public const string AdaptiveMenus = "AdaptiveMenus";

				public const string LargeIcons = "LargeIcons";

				public const string ShowFullMenus = "ShowFullMenus";

				public const string EzMdiContainer = "EzMdiContainer";

				public const string EzMdiIcons = "EzMdiIcons";

				public const string AllowAutoHide = "AllowAutoHide";

				public const string AllowCustomize = "AllowCustomize";

				public const string AllowQuickCustomize = "AllowQuickCustomize";

				public const string AllowReset = "AllowReset";

				public const string AllowExpandCollapse = "AllowExpandCollapse";

				public const string FullMenusDelay = "FullMenusDelay";

				public const string AdaptiveUIThreshold = "AdaptiveUIThreshold";

				public const string ToolbarStyle = "ToolbarStyle";

				public const string MenuAnimation = "MenuAnimation";

				public const string BandDrag = "BandDrag";

				public const string PaneDrag = "PaneDrag";

				public const string MenuFont = "MenuFont";

				public const string TextFont = "TextFont";

				public const string BackColor = "BackColor";

				public const string ForeColor = "ForeColor";

				public const string ShadowColor = "ShadowColor";

				public const string HighlightColor = "HighlightColor";

				public const string Images = "Images";

				public const string ImageWidth = "ImageWidth";

				public const string ImageHeight = "ImageHeight";

				public const string TransColor = "TransColor";

				public const string BackImage = "BackImage";

				public const string CustomizeImageList = "CustomizeImageList";

				public const string Fonts = "Fonts";

				public const string FontSize = "FontSize";

				public const string FontStyle = "FontStyle";

				public const string Font = "Font";

				public const string TWOptionsAlphaDockColor = "TWOptionsAlphaDockColor";

				public const string TWOptionsAlphaDockOpacity = "TWOptionsAlphaDockOpacity";

				public const string TWOptionsEnableAlphaDocking = "TWOptionsEnableAlphaDocking";

				public const string TWOptionsEnableDockStickers = "TWOptionsEnableDockStickers";

				public const string TWOptionsSplitterTracker = "TWOptionsSplitterTracker";

				public const string TWOptionsTabsAllowTabReorder = "TWOptionsTabsAllowTabReorder";

				public const string TWOptionsTabsIsTabAngled = "TWOptionsTabsIsTabAngled";

				public const string TWOptionsTabsPosition = "TWOptionsTabsPosition";

				public const string TWOptionsTabsShowIcons = "TWOptionsTabsShowIcons";

				public const string TWOptionsTabSStyle = "TWOptionsTabSStyle";

				public const string EZMDIOptionsOverflow = "EZMDIOptionsOverflow";

				public const string EZMDIOptionsTabsAllowTabReorder = "EZMDIOptionsTabsAllowTabReorder";

				public const string EZMDIOptionsTabsIsTabAngled = "EZMDIOptionsTabsIsTabAngled";

				public const string EZMDIOptionsTabsPosition = "EZMDIOptionsTabsPosition";

				public const string EZMDIOptionsTabsShowIcons = "EZMDIOptionsTabsShowIcons";

				public const string EZMDIOptionsTabsstyle = "EZMDIOptionsTabsstyle";

				public const string Commands = "Commands";

				public const string CommandType = "CommandType";

				public const string Enabled = "Enabled";

				public const string Checked = "Checked";

				public const string AutoCheck = "AutoCheck";

				public const string AutoTimeRepeat = "AutoTimeRepeat";

				public const string HelpContext = "HelpContext";

				public const string Priority = "Priority";

				public const string ImageIndex = "ImageIndex";

				public const string Name = "Name";

				public const string Tooltip = "Tooltip";

				public const string Text = "Text";

				public const string Category = "Category";

				public const string Description = "Description";

				public const string Group = "Group";

				public const string Image = "Image";

				public const string ReadOnly = "ReadOnly";

				public const string Sorted = "Sorted";

				public const string ShowDropdownArrow = "ShowDropdownArrow";

				public const string ListWidth = "ListWidth";

				public const string MaxItems = "MaxItems";

				public const string SelectedIndex = "SelectedIndex";

				public const string DisplayItemNumbers = "DisplayItemNumbers";

				public const string Grouped = "Grouped";

				public const string DisplayType = "DisplayType";

				public const string MaxDisplayItems = "MaxDisplayItems";

				public const string PopupWidth = "PopupWidth";

				public const string PopupHeight = "PopupHeight";

				public const string PopupType = "PopupType";

				public const string SubCommands = "SubCommands";

				public const string ComboItems = "ComboItems";

				public const string ComboText = "ComboText";

				public const string ListItems = "ListItems";

				public const string ListItemText = "ListItemText";

				public const string ListItemImage = "ListItemImage";

				public const string Shortcuts = "Shortcuts";

				public const string Alt = "Alt";

				public const string Control = "Control";

				public const string Shift = "Shift";

				public const string Keystrokes = "Keystrokes";

				public const string BandCollection = "BandCollection";

				public const string Band = "Band";

				public const string BandType = "BandType";

				public const string Detachable = "Detachable";

				public const string Stretched = "Stretched";

				public const string AutoSize = "AutoSize";

				public const string Visible = "Visible";

				public const string Locked = "Locked";

				public const string DockLine = "DockLine";

				public const string BandLocations = "BandLocations";

				public const string ToolsHPadding = "ToolsHPadding";

				public const string ToolsHSpacing = "ToolsHSpacing";

				public const string ToolsVPadding = "ToolsVPadding";

				public const string ToolsVSpacing = "ToolsVSpacing";

				public const string DockingOffset = "DockingOffset";

				public const string CachedDockLine = "CachedDockLine";

				public const string CachedDockingOffset = "CachedDockingOffset";

				public const string CachedRowAlone = "CachedRowAlone";

				public const string CaptionStyle = "CaptionStyle";

				public const string CaptionAlignment = "CaptionAlignment";

				public const string ToolOverflow = "ToolOverflow";

				public const string DockArea = "DockArea";

				public const string CachedDockArea = "CachedDockArea";

				public const string GrabHandle = "GrabHandle";

				public const string AutoSizeWidth = "AutoSizeWidth";

				public const string AutoSizeHeight = "AutoSizeHeight";

				public const string DockWidth = "DockWidth";

				public const string DockHeight = "DockHeight";

				public const string FloatWidth = "FloatWidth";

				public const string FloatHeight = "FloatHeight";

				public const string FloatX = "FloatX";

				public const string FloatY = "FloatY";

				public const string BandMargins = "BandMargins";

				public const string ShowToolbarOptions = "ShowToolbarOptions";

				public const string SizerStyle = "SizerStyle";

				public const string Tools = "Tools";

				public const string Tool = "Tool";

				public const string ToolType = "ToolType";

				public const string FloatWrapRow = "FloatWrapRow";

				public const string DockWrapRow = "DockWrapRow";

				public const string AdaptiveUICounter = "AdaptiveUICounter";

				public const string BeginGroup = "BeginGroup";

				public const string DisplayStyle = "DisplayStyle";

				public const string MenuMergeOrder = "MenuMergeOrder";

				public const string MenuMergeType = "MenuMergeType";

				public const string SubBandName = "SubBandName";

				public const string CommandName = "CommandName";

				public const string StaticType = "StaticType";

				public const string StaticBorder = "StaticBorder";

				public const string AutoSizeType = "AutoSizeType";

				public const string BandHost = "BandHost";

				public const string LocationIndex = "LocationIndex";

				public const string DisplayAs = "DisplayAs";

				/// <summary>
				/// BandDisplayItemNumbers, BandGrouped and BandMaxDisplayItems hold the same
				/// strings as DisplayItemNumbers, Grouped and MaxDisplayItems, so code that uses
				/// either name reads and writes the same attribute.
				/// </summary>
				public const string BandDisplayItemNumbers = "DisplayItemNumbers";

				public const string BandGrouped = "Grouped";

				public const string BandMaxDisplayItems = "MaxDisplayItems";

				public const string ShowMruTool = "ShowMruTool";

				public const string Toolwindows = "Toolwindows";

				public const string Toolwindow = "Toolwindow";

				public const string Identity = "Identity";

				public const string AllowHide = "AllowHide";

				public const string AllowFloat = "AllowFloat";

				public const string PaneName = "PaneName";

				public const string Width = "Width";

				public const string Height = "Height";

				public const string X = "X";

				public const string Y = "Y";

				public const string RelativeAdd = "RelativeAdd";

				public const string PaneID = "PaneID";

				public const string SplitPane = "SplitPane";

				public const string PaneState = "PaneState";

				public const string SplitMethod = "SplitMethod";

				public const string PaneIDs = "PaneIDs";

				public const string RelativeLocations = "RelativeLocations";

				public const string RelativeLocation = "RelativeLocation";

				public const string Index = "Index";

				public const string Floating = "Floating";

				public const string Pinned = "Pinned";

				public const string Tabbed = "Tabbed";

				public const string Edges = "Edges";

				public const string Direction = "Direction";

				public const string Panes = "Panes";

				public const string PaneSplits = "PaneSplits";

				public const string PinLocation = "PinLocation";

				public const string CachedPinLocation = "CachedPinLocation";

				public const string CachedSettings = "CachedSettings";

				public const string TWCachedSettings = "TWCachedSettings";

				public const string MinWidth = "MinWidth";

				public const string MinHeight = "MinHeight";

				public const string CachedWidth = "CachedWidth";

				public const string CachedHeight = "CachedHeight";

				public const string PaneCached = "PaneCached";

				public const string PaneLocations = "PaneLocations";

				public const string SelectedTW = "SelectedTW";

				public const string Events = "Events";

				public const string Event = "Event";

				public const string Target = "Target";

				public const string Usage = "Usage";

				public const string PropertyType = "PropertyType";

				public const string RecordType = "RecordType";

				public const string PropertyName = "PropertyName";

				public const string PropertyValue = "PropertyValue";

				public const string ObjectName = "ObjectName";

				public const string ClassName = "ClassName";

				public PersistenceKeys()
				{
				}
			}

			public XmlAttributeHelper()
			{
			}

			/// <summary>
			/// Writes "1" or "0". TryGetBool reads these back as integers, and it also accepts
			/// "true" and "false".
			/// </summary>
			public static void SetBoolAttribute(XmlElement elm, string name, bool flag)
			{
				XmlAttribute xmlAttribute = elm.OwnerDocument.CreateAttribute(name);
				xmlAttribute.Value = (flag ? "1" : "0");
				elm.Attributes.Append(xmlAttribute);
			}

			public static void SetStringAttribute(XmlElement elm, string name, string val)
			{
				XmlAttribute xmlAttribute = elm.OwnerDocument.CreateAttribute(name);
				xmlAttribute.Value = val;
				elm.Attributes.Append(xmlAttribute);
			}

			public static void SetIntAttribute(XmlElement elm, string name, int val)
			{
				XmlAttribute xmlAttribute = elm.OwnerDocument.CreateAttribute(name);
				xmlAttribute.Value = val.ToString();
				elm.Attributes.Append(xmlAttribute);
			}

			/// <summary>
			/// The number writers use ToString with the current culture, which is the same culture
			/// the TryGet parse methods use. Values written and read under one culture therefore
			/// round-trip.
			/// </summary>
			public static void SetFloatAttribute(XmlElement elm, string name, float val)
			{
				XmlAttribute xmlAttribute = elm.OwnerDocument.CreateAttribute(name);
				xmlAttribute.Value = val.ToString();
				elm.Attributes.Append(xmlAttribute);
			}

			public static void SetDoubleAttribute(XmlElement elm, string name, double val)
			{
				XmlAttribute xmlAttribute = elm.OwnerDocument.CreateAttribute(name);
				xmlAttribute.Value = val.ToString();
				elm.Attributes.Append(xmlAttribute);
			}

			/// <summary>
			/// Stores the color as the integer from ColorToInt, so Empty and Transparent are
			/// written as 16777215.
			/// </summary>
			public static void SetColorAttribute(XmlElement elm, string name, Color color)
			{
				ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, name, ImageSerializer.ColorToInt(color));
			}

			/// <summary>
			/// Writes Left, Top, Width and Height, each multiplied by 1440 in double precision and
			/// stored as a float string. Example: loc.X = 0.5 becomes "720".
			/// </summary>
			public static void SetBoundsAttributes(XmlElement elm, PointF loc, SizeF size)
			{
				XmlAttribute xmlAttribute = elm.OwnerDocument.CreateAttribute("Left");
				xmlAttribute.Value = ((float)((double)loc.X * 1440)).ToString();
				elm.Attributes.Append(xmlAttribute);
				xmlAttribute = elm.OwnerDocument.CreateAttribute("Top");
				xmlAttribute.Value = ((float)((double)loc.Y * 1440)).ToString();
				elm.Attributes.Append(xmlAttribute);
				xmlAttribute = elm.OwnerDocument.CreateAttribute("Width");
				xmlAttribute.Value = ((float)((double)size.Width * 1440)).ToString();
				elm.Attributes.Append(xmlAttribute);
				xmlAttribute = elm.OwnerDocument.CreateAttribute("Height");
				xmlAttribute.Value = ((float)((double)size.Height * 1440)).ToString();
				elm.Attributes.Append(xmlAttribute);
			}

			/// <summary>
			/// Writes the face name and the size in points. For any style other than Regular it
			/// also writes the FontStyle flags as an integer; Bold|Italic is stored as 3.
			/// TryGetFont reads the same three names back.
			/// </summary>
			public static void SetFontAttributes(XmlElement elm, Font font)
			{
				XmlAttribute xmlAttribute = elm.OwnerDocument.CreateAttribute("Font");
				xmlAttribute.Value = font.Name;
				elm.Attributes.Append(xmlAttribute);
				xmlAttribute = elm.OwnerDocument.CreateAttribute("FontSize");
				xmlAttribute.Value = font.SizeInPoints.ToString();
				elm.Attributes.Append(xmlAttribute);
				// Regular is 0, so leaving the attribute out is enough; TryGetFont treats a
				// missing FontStyle as Regular.
				if (font.Style != FontStyle.Regular)
				{
					xmlAttribute = elm.OwnerDocument.CreateAttribute("FontStyle");
					int style = (int)font.Style;
					xmlAttribute.Value = style.ToString();
					elm.Attributes.Append(xmlAttribute);
				}
			}

			/// <summary>
			/// Rebuilds the font only when both Font and FontSize are present; otherwise font is
			/// left as it was and false is returned. The size goes to a Font constructor whose
			/// default unit is points, which matches the SizeInPoints that SetFontAttributes
			/// writes.
			/// </summary>
			public static bool TryGetFont(XmlNode controlNode, ref Font font)
			{
				XmlNode xmlNode = controlNode.Attributes.GetNamedItem("Font");
				bool found = false;
				if (xmlNode != null)
				{
					string fontName = xmlNode.Value;
					xmlNode = controlNode.Attributes.GetNamedItem("FontSize");
					if (xmlNode != null)
					{
						float fontSize = Convert.ToSingle(xmlNode.Value);
						xmlNode = controlNode.Attributes.GetNamedItem("FontStyle");
						FontStyle fontStyle = (xmlNode != null ? (FontStyle)int.Parse(xmlNode.Value) : FontStyle.Regular);
						font = new Font(fontName, fontSize, fontStyle);
						found = true;
					}
				}
				return found;
			}

			/// <summary>
			/// Returns the text of the node's first child when that child is a CDATA section. A
			/// node with no children, or whose first child is another node type, gives null. Later
			/// children are not checked.
			/// </summary>
			public static string GetCDataText(XmlNode node)
			{
				string str = null;
				if (node.ChildNodes.Count != 0)
				{
					XmlNode item = node.ChildNodes[0];
					XmlCDataSection xmlCDataSection = item as XmlCDataSection;
					if (xmlCDataSection != null)
					{
						// The text is encoded as UTF-8 in this step, so characters outside ASCII
						// survive when the bytes are decoded as UTF-8.
						byte[] utf8Bytes = Encoding.UTF8.GetBytes(xmlCDataSection.Data);
						str = new string(Encoding.UTF8.GetChars(utf8Bytes));
					}
				}
				return str;
			}

			/// <summary>
			/// The node parameter is replaced by the attribute node found by name. val is set only
			/// when the attribute exists, so callers can preload a default.
			/// </summary>
			public static bool TryGetString(XmlNode node, string attribName, ref string val)
			{
				node = node.Attributes.GetNamedItem(attribName);
				bool found = false;
				if (node != null)
				{
					val = node.Value;
					found = true;
				}
				return found;
			}

			/// <summary>
			/// Accepts exactly "true" and "false". Any other value is parsed as an integer, where 0
			/// means false and anything else true. Example: "2" gives true, while "True" with a
			/// capital letter goes to int.Parse and throws.
			/// </summary>
			public static bool TryGetBool(XmlNode node, string attribName, ref bool val)
			{
				node = node.Attributes.GetNamedItem(attribName);
				bool found = false;
				if (node != null)
				{
					if (node.Value != "true")
					{
						if (node.Value != "false")
						{
							val = Convert.ToBoolean(int.Parse(node.Value));
						}
						else
						{
							val = false;
						}
					}
					else
					{
						val = true;
					}
					found = true;
				}
				return found;
			}

			/// <summary>
			/// Example: an attribute value of "12" gives 12. An empty or non-numeric value makes
			/// int.Parse throw.
			/// </summary>
			public static bool TryGetInt(XmlNode node, string attribName, ref int val)
			{
				node = node.Attributes.GetNamedItem(attribName);
				bool found = false;
				if (node != null)
				{
					val = int.Parse(node.Value);
					found = true;
				}
				return found;
			}

			public static bool TryGetFloat(XmlNode node, string attribName, ref float val)
			{
				node = node.Attributes.GetNamedItem(attribName);
				bool found = false;
				if (node != null)
				{
					val = float.Parse(node.Value);
					found = true;
				}
				return found;
			}

			public static bool TryGetDouble(XmlNode node, string attribName, ref double val)
			{
				node = node.Attributes.GetNamedItem(attribName);
				bool found = false;
				if (node != null)
				{
					val = double.Parse(node.Value);
					found = true;
				}
				return found;
			}
		}

		/// <summary>
		/// Numeric codes kept as short constants. The values fall in runs: 1-50, 257-282, 513-548,
		/// 1025-1040, 1281-1284, 1537-1560, 2049-2054 and 2305-2306, plus codes between 2576 and
		/// 2587, and 4095.
		/// </summary>
		internal class MessageCodes
		{
			public const short MessageCode2587 = 2587;

			public const short MessageCode2576 = 2576;

			public const short MessageCode1 = 1;

			public const short MessageCode2 = 2;

			public const short MessageCode3 = 3;

			public const short MessageCode4 = 4;

			public const short MessageCode5 = 5;

			public const short MessageCode6 = 6;

			public const short MessageCode7 = 7;

			public const short MessageCode8 = 8;

			public const short MessageCode9 = 9;

			public const short MessageCode10 = 10;

			public const short MessageCode11 = 11;

			public const short MessageCode12 = 12;

			public const short MessageCode13 = 13;

			public const short MessageCode14 = 14;

			public const short MessageCode15 = 15;

			public const short MessageCode16 = 16;

			public const short MessageCode17 = 17;

			public const short MessageCode18 = 18;

			public const short MessageCode19 = 19;

			public const short MessageCode20 = 20;

			public const short MessageCode21 = 21;

			public const short MessageCode22 = 22;

			public const short MessageCode23 = 23;

			public const short MessageCode24 = 24;

			public const short MessageCode25 = 25;

			public const short MessageCode26 = 26;

			public const short MessageCode27 = 27;

			public const short MessageCode28 = 28;

			public const short MessageCode29 = 29;

			public const short MessageCode30 = 30;

			public const short MessageCode31 = 31;

			public const short MessageCode32 = 32;

			public const short MessageCode33 = 33;

			public const short MessageCode34 = 34;

			public const short MessageCode35 = 35;

			public const short MessageCode36 = 36;

			public const short MessageCode37 = 37;

			public const short MessageCode38 = 38;

			public const short MessageCode39 = 39;

			public const short MessageCode40 = 40;

			public const short MessageCode41 = 41;

			public const short MessageCode42 = 42;

			public const short MessageCode43 = 43;

			public const short MessageCode44 = 44;

			public const short MessageCode45 = 45;

			public const short MessageCode46 = 46;

			public const short MessageCode47 = 47;

			public const short MessageCode48 = 48;

			public const short MessageCode49 = 49;

			public const short MessageCode50 = 50;

			public const short MessageCode2577 = 2577;

			public const short MessageCode257 = 257;

			public const short MessageCode258 = 258;

			public const short MessageCode259 = 259;

			public const short MessageCode260 = 260;

			public const short MessageCode261 = 261;

			public const short MessageCode262 = 262;

			public const short MessageCode263 = 263;

			public const short MessageCode264 = 264;

			public const short MessageCode265 = 265;

			public const short MessageCode266 = 266;

			public const short MessageCode267 = 267;

			public const short MessageCode268 = 268;

			public const short MessageCode269 = 269;

			public const short MessageCode270 = 270;

			public const short MessageCode271 = 271;

			public const short MessageCode272 = 272;

			public const short MessageCode273 = 273;

			public const short MessageCode274 = 274;

			public const short MessageCode275 = 275;

			public const short MessageCode276 = 276;

			public const short MessageCode277 = 277;

			public const short MessageCode278 = 278;

			public const short MessageCode279 = 279;

			public const short MessageCode280 = 280;

			public const short MessageCode281 = 281;

			public const short MessageCode282 = 282;

			public const short MessageCode2584 = 2584;

			public const short MessageCode2049 = 2049;

			public const short MessageCode2585 = 2585;

			public const short MessageCode2305 = 2305;

			public const short MessageCode2306 = 2306;

			public const short MessageCode2581 = 2581;

			public const short MessageCode1281 = 1281;

			public const short MessageCode1282 = 1282;

			public const short MessageCode1283 = 1283;

			public const short MessageCode1284 = 1284;

			public const short MessageCode2578 = 2578;

			public const short MessageCode513 = 513;

			public const short MessageCode514 = 514;

			public const short MessageCode515 = 515;

			public const short MessageCode516 = 516;

			public const short MessageCode517 = 517;

			public const short MessageCode518 = 518;

			public const short MessageCode519 = 519;

			public const short MessageCode520 = 520;

			public const short MessageCode521 = 521;

			public const short MessageCode522 = 522;

			public const short MessageCode523 = 523;

			public const short MessageCode524 = 524;

			public const short MessageCode525 = 525;

			public const short MessageCode526 = 526;

			public const short MessageCode527 = 527;

			public const short MessageCode528 = 528;

			public const short MessageCode529 = 529;

			public const short MessageCode530 = 530;

			public const short MessageCode531 = 531;

			public const short MessageCode532 = 532;

			public const short MessageCode533 = 533;

			public const short MessageCode534 = 534;

			public const short MessageCode535 = 535;

			public const short MessageCode536 = 536;

			public const short MessageCode537 = 537;

			public const short MessageCode538 = 538;

			public const short MessageCode539 = 539;

			public const short MessageCode540 = 540;

			public const short MessageCode541 = 541;

			public const short MessageCode542 = 542;

			public const short MessageCode543 = 543;

			public const short MessageCode544 = 544;

			public const short MessageCode545 = 545;

			public const short MessageCode546 = 546;

			public const short MessageCode547 = 547;

			public const short MessageCode548 = 548;

			public const short MessageCode2579 = 2579;

			public const short MessageCode2580 = 2580;

			public const short MessageCode1025 = 1025;

			public const short MessageCode1026 = 1026;

			public const short MessageCode1027 = 1027;

			public const short MessageCode1028 = 1028;

			public const short MessageCode1029 = 1029;

			public const short MessageCode1030 = 1030;

			public const short MessageCode1031 = 1031;

			public const short MessageCode1032 = 1032;

			public const short MessageCode1033 = 1033;

			public const short MessageCode1034 = 1034;

			public const short MessageCode1035 = 1035;

			public const short MessageCode1036 = 1036;

			public const short MessageCode1037 = 1037;

			public const short MessageCode1038 = 1038;

			public const short MessageCode1039 = 1039;

			public const short MessageCode1040 = 1040;

			public const short MessageCode2582 = 2582;

			public const short MessageCode1537 = 1537;

			public const short MessageCode1538 = 1538;

			public const short MessageCode1539 = 1539;

			public const short MessageCode1540 = 1540;

			public const short MessageCode1541 = 1541;

			public const short MessageCode1542 = 1542;

			public const short MessageCode1543 = 1543;

			public const short MessageCode1544 = 1544;

			public const short MessageCode1545 = 1545;

			public const short MessageCode1546 = 1546;

			public const short MessageCode1547 = 1547;

			public const short MessageCode1548 = 1548;

			public const short MessageCode1549 = 1549;

			public const short MessageCode1550 = 1550;

			public const short MessageCode1551 = 1551;

			public const short MessageCode1552 = 1552;

			public const short MessageCode1553 = 1553;

			public const short MessageCode1554 = 1554;

			public const short MessageCode1555 = 1555;

			public const short MessageCode1556 = 1556;

			public const short MessageCode1557 = 1557;

			public const short MessageCode1558 = 1558;

			public const short MessageCode1559 = 1559;

			public const short MessageCode1560 = 1560;

			public const short MessageCode2583 = 2583;

			/// <summary>
			/// MessageCodeAlt2584 and MessageCodeAlt2049 repeat the values of MessageCode2584 and
			/// MessageCode2049. A switch over these constants therefore cannot use both names of a
			/// pair as case labels.
			/// </summary>
			public const short MessageCodeAlt2584 = 2584;

			public const short MessageCodeAlt2049 = 2049;

			public const short MessageCode2050 = 2050;

			public const short MessageCode2051 = 2051;

			public const short MessageCode2052 = 2052;

			public const short MessageCode2053 = 2053;

			public const short MessageCode2054 = 2054;

			public const short MessageCode4095 = 4095;
		}
	}
}
