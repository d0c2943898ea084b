/*
 * Paints toolbar chrome with GDI+: edge borders, resize grips, drag handles, static-tool borders,
 * and the frame, fill, image, text and split-dropdown outline of a button. BorderPainter's
 * DrawBevelBorder is the shared primitive; the IE and Normal grab handles and the Raised and
 * Sunken static borders are built from it. Each BandPainter method takes a button and its
 * UiToolbarManager, applies the same enabled/customize gate, then chooses colors or an image by
 * switching on button.State. Nothing is kept between calls: each method draws straight onto the
 * Graphics it is given, so the order in which a caller invokes them decides what ends up on top.
 */
using System.Drawing;
using System.Windows.Forms;
namespace DataDynamics.SharpUI.Toolbars
{
	// Drawing methods
	internal partial class ToolbarPainting
	{
		/// <summary>
		/// Stateless helpers that draw borders and grips inside a given rectangle; they never paint
		/// outside its right and bottom edges.
		/// </summary>
		internal class BorderPainter
		{
			/// <summary>
			/// Draws the sides in the order right, bottom, left, top, so the left and top colors
			/// win where sides meet at the corners. Unlike DrawBevelBorder, a side whose thickness
			/// is zero is not skipped and is still passed to DrawLine.
			/// </summary>
			internal static void DrawFourSideBorder(Graphics theGraphics, RectangleF rcButton, Color colorLeft, int thicknessLeft, Color colorTop, int thicknessTop, Color colorRight, int thicknessRight, Color colorBottom, int thicknessBottom)
			{
				Pen pen = new Pen(colorRight, thicknessRight);
				// The right and bottom lines sit at Right - 1 and Bottom - 1 because Right and
				// Bottom lie one past the last pixel, e.g. X = 0 with Width = 10 puts the right
				// edge on x = 9.
				theGraphics.DrawLine(pen, rcButton.Right - 1f, rcButton.Top, rcButton.Right - 1f, rcButton.Bottom - 1f);
				pen.Color = colorBottom;
				pen.Width = thicknessBottom;
				theGraphics.DrawLine(pen, rcButton.Left, rcButton.Bottom - 1f, rcButton.Right - 1f, rcButton.Bottom - 1f);
				pen.Color = colorLeft;
				pen.Width = thicknessLeft;
				theGraphics.DrawLine(pen, rcButton.Left, rcButton.Top, rcButton.Left, rcButton.Bottom - 1f);
				pen.Color = colorTop;
				pen.Width = thicknessTop;
				theGraphics.DrawLine(pen, rcButton.Left, rcButton.Top, rcButton.Right - 1f, rcButton.Top);
			}
			/// <summary>
			/// Draws the sides in the order left, top, right, bottom, so the right and bottom
			/// colors win the shared corners. A side is drawn only when its thickness is above
			/// zero. A light left/top with a dark right/bottom gives a raised look, and the reverse
			/// gives a sunken one. Integer Rectangle arguments convert implicitly to RectangleF.
			/// </summary>
			internal static void DrawBevelBorder(Graphics theGraphics, RectangleF rcButton, Color colorLeft, int thicknessLeft, Color colorTop, int thicknessTop, Color colorRight, int thicknessRight, Color colorBottom, int thicknessBottom)
			{
				// One pen is reused for all four sides, with its color and width reset before each
				// side is drawn.
				Pen pn = new Pen(colorLeft, thicknessLeft);
				if (thicknessLeft > 0)
				{
					theGraphics.DrawLine(pn, rcButton.Left, rcButton.Top, rcButton.Left, rcButton.Bottom - 1f);
				}
				pn.Color = colorTop;
				pn.Width = thicknessTop;
				if (thicknessTop > 0)
				{
					theGraphics.DrawLine(pn, rcButton.Left, rcButton.Top, rcButton.Right - 1f, rcButton.Top);
				}
				pn.Color = colorRight;
				pn.Width = thicknessRight;
				if (thicknessRight > 0)
				{
					theGraphics.DrawLine(pn, rcButton.Right - 1f, rcButton.Top, rcButton.Right - 1f, rcButton.Bottom - 1f);
				}
				pn.Color = colorBottom;
				pn.Width = thicknessBottom;
				if (thicknessBottom > 0)
				{
					theGraphics.DrawLine(pn, rcButton.Left, rcButton.Bottom - 1f, rcButton.Right - 1f, rcButton.Bottom - 1f);
				}
			}
			/// <summary>
			/// Draws a diagonal grip in the bottom-right corner of rect. A style with no matching
			/// case draws nothing.
			/// </summary>
			internal static void DrawSizerGrip(Graphics theGraphics, Rectangle rect, SizerStyles style, UiToolbarManager manager)
			{
				switch (style)
				{
				case SizerStyles.None:
					break;
				case SizerStyles.Office:
				{
					// Each pass draws one diagonal from the bottom row (Bottom - 3) to the right
					// column (Right - 2). For a 10x10 rect at the origin, i = 0 runs from (-1, 7)
					// to (8, -2) and i = 9 collapses to the single point (8, 7).
					int size = rect.Width;
					for (int i = 0; i < size; i++)
					{
						// The pattern repeats every 5 steps: white at 0, dark at 1 to 3, and a gap
						// at 4.
						if (i % 5 != 4)
						{
							Color color = SystemColors.ControlDark;
							if (i % 5 == 0)
							{
								color = Color.White;
							}
							Brush brush = new SolidBrush(color);
							theGraphics.DrawLine(new Pen(brush, 1f), rect.Left - 1 + i, rect.Bottom - 3, rect.Right - 2, rect.Bottom - size - 2 + i);
						}
					}
					// Adds a dark pixel at the corner point (Right - 2, Bottom - 3), where the
					// last diagonals end.
					theGraphics.FillRectangle(SystemBrushes.ControlDark, rect.Right - 2 , rect.Bottom - 3, 1, 1);
					break;
				}
				case SizerStyles.VS:
				{
					int size = rect.Width;
					for (int i = 0; i < size; i++)
					{
						// The pattern repeats every 4 steps: white at 0, dark at 1 and 2, and a
						// gap at 3.
						if (i % 4 != 3)
						{
							Color color = SystemColors.ControlDark;
							if (i % 4 == 0)
							{
								color = Color.White;
							}
							Brush brush = new SolidBrush(color);
							theGraphics.DrawLine(new Pen(brush, 1f), rect.Left - 1 + i, rect.Bottom - 3, rect.Right - 2, rect.Bottom - size - 2 + i);
						}
					}
					break;
				}
				case SizerStyles.Office2003:
					// With visual styles on, draws six raised 2x2 dots in a triangle instead of
					// lines: three in the right column, two in the next column and one in the
					// third. Columns are 4 pixels apart, and rows are 4 pixels apart going up from
					// Bottom - 4.
					if (VisualTheme.IsThemeEnabled)
					{
						Brush shadowBrush = new SolidBrush(Color.FromArgb(184, 180, 163));
						Brush highlightBrush = SystemBrushes.ControlLightLight;
						Rectangle bottomDot = rect;
						Rectangle middleDot = rect;
						Rectangle topDot = rect;
						bottomDot.Width = 2;
						bottomDot.Height = 2;
						middleDot.Width = 2;
						middleDot.Height = 2;
						topDot.Width = 2;
						topDot.Height = 2;
						bottomDot.X = rect.Right - 2;
						bottomDot.Y = rect.Bottom - 4;
						middleDot.X = rect.Right - 2;
						middleDot.Y = bottomDot.Top - 4;
						topDot.X = rect.Right - 2;
						topDot.Y = middleDot.Top - 4;
						theGraphics.FillRectangle(highlightBrush, bottomDot);
						theGraphics.FillRectangle(highlightBrush, middleDot);
						theGraphics.FillRectangle(highlightBrush, topDot);
						// The shadow dot is drawn one pixel up and to the left over the highlight,
						// so only the highlight's lower-right edge stays visible.
						bottomDot.Offset(-1, -1);
						middleDot.Offset(-1, -1);
						topDot.Offset(-1, -1);
						theGraphics.FillRectangle(shadowBrush, bottomDot);
						theGraphics.FillRectangle(shadowBrush, middleDot);
						theGraphics.FillRectangle(shadowBrush, topDot);
						// The net offset of (-4, 0) moves the next column left. The upper dots are
						// not carried along, which shortens each column by one dot.
						bottomDot.Offset(-3, 1);
						middleDot.Offset(-3, 1);
						theGraphics.FillRectangle(highlightBrush, bottomDot);
						theGraphics.FillRectangle(highlightBrush, middleDot);
						bottomDot.Offset(-1, -1);
						middleDot.Offset(-1, -1);
						theGraphics.FillRectangle(shadowBrush, bottomDot);
						theGraphics.FillRectangle(shadowBrush, middleDot);
						bottomDot.Offset(-3, 1);
						theGraphics.FillRectangle(highlightBrush, bottomDot);
						bottomDot.Offset(-1, -1);
						theGraphics.FillRectangle(shadowBrush, bottomDot);
						return;
					}
					else
					{
						int size = rect.Width;
						for (int i = 0; i < size; i++)
						{
							// The unthemed pattern repeats every 5 steps: white at 0, dark at 1
							// and 2, and a gap at 3 and 4.
							if (i % 5 != 3 && i % 5 != 4)
							{
								Color color = SystemColors.ControlDark;
								if (i % 5 == 0)
								{
									color = Color.White;
								}
								Brush brush = new SolidBrush(color);
								theGraphics.DrawLine(new Pen(brush, 1f), rect.Left - 1 + i, rect.Bottom - 3, rect.Right - 2, rect.Bottom - size - 2 + i);
							}
						}
						return;
					}
				}
			}
			/// <summary>
			/// When horizontal is true the handle is a vertical strip at the left of rect and its
			/// patterns run top to bottom. Otherwise the same patterns are turned to run across the
			/// top of rect. A type with no matching case draws nothing.
			/// </summary>
			internal static void DrawGrabHandle(Graphics theGraphics, Rectangle rect, GrabHandleTypes type, bool horizontal, UiToolbarManager theBar)
			{
				if (horizontal)
				{
					switch (type)
					{
						case GrabHandleTypes.Dot:
						{
							int bottom = rect.Bottom - 1;
							int phase = 0;
							// phase cycles through 1, 2, 5, 6, and each row places one pixel at
							// Left + phase. Starting at Top + 1, the rows get white at Left + 1,
							// navy at Left + 2, white at Left + 5, navy at Left + 6, and then the
							// cycle repeats. This forms two columns of staggered pairs.
							for (int y = rect.Top + 1; y < bottom; y++)
							{
								phase++;
								// Jumping from 3 or 4 to 5 skips the middle columns, and wrapping
								// 7 back to 1 restarts the cycle.
								if (phase == 3 || phase == 4)
								{
									phase = 5;
								}
								else
								{
									if (phase == 7)
									{
										phase = 1;
									}
								}
								Brush brush;
								if (phase == 2 || phase == 6)
								{
									brush = Brushes.Navy;
								}
								else
								{
									brush = Brushes.White;
								}
								theGraphics.FillRectangle(brush, phase + rect.Left, y, 1, 1);
							}
							break;
						}
						case GrabHandleTypes.Flat:
						{
							int top = rect.Top + 1;
							int bottom = rect.Bottom - 1;
							// Draws light/dark line pairs at X + 1/X + 2 and X + 4/X + 5, with a
							// one-pixel gap at X + 3 between the two grooves.
							int x = rect.X + 1;
							Pen lightPen = new Pen(SystemBrushes.ControlLightLight, 1f);
							Pen darkPen = new Pen(new SolidBrush(SystemColors.ControlDark), 1f);
							theGraphics.DrawLine(lightPen, x, top, x, bottom);
							x++;
							theGraphics.DrawLine(darkPen, x, top, x, bottom);
							x += 2;
							theGraphics.DrawLine(lightPen, x, top, x, bottom);
							x++;
							theGraphics.DrawLine(darkPen, x, top, x, bottom);
							break;
						}
						case GrabHandleTypes.IE:
						{
							// A single 3-pixel-wide raised bar, inset by one pixel from the top,
							// bottom and left.
							Rectangle bar = Rectangle.Empty;
							bar.X = rect.X + 1;
							bar.Y = rect.Y + 1;
							bar.Width = 3;
							bar.Height = rect.Height - 2;
							DrawBevelBorder(theGraphics, bar, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							break;
						}
						case GrabHandleTypes.Slash:
						{
							int top = rect.Top + 1;
							int bottom = rect.Bottom - 2;
							int left = rect.Left + 1;
							int right = rect.Right - 2;
							// The diagonals start first down the left edge (Height - 2 of them)
							// and then along the bottom (Width - 2 of them). Each one runs up and
							// to the right at 45 degrees.
							int count = rect.Height - 2 + (rect.Width - 2);
							for (int i = 0; i < count; i++)
							{
								bool onLeftEdge = i < rect.Height - 2;
								// Out of every 5 diagonals, index 1 is dark, index 4 is white, and
								// indexes 0, 2 and 3 are left empty.
								int phase = i % 5;
								if (phase != 0)
								{
									if (phase != 2)
									{
										if (phase != 3)
										{
											Pen pen;
											if (phase == 1)
											{
												pen = new Pen(new SolidBrush(SystemColors.ControlDark), 1f);
											}
											else
											{
												pen = new Pen(Brushes.White, 1f);
											}
											Point start = Point.Empty;
											if (!onLeftEdge)
											{
												// Once past the left edge, each start point moves
												// one pixel to the right along the bottom row for
												// each step of i.
												start.X = left + (i - (rect.Height - 3));
												start.Y = bottom;
											}
											else
											{
												start.X = left;
												start.Y = top + i;
											}
											int length = rect.Width - 2;
											if (!onLeftEdge)
											{
												length = right - start.X;
											}
											else
											{
												// On the left edge a line is limited to i pixels, so
												// it stops at the top row instead of rising above
												// it. It is also capped at Width - 2.
												if (i < length)
												{
													length = i;
												}
											}
											Point end = start;
											end.Offset(length, -length);
											theGraphics.DrawLine(pen, start, end);
											pen.Dispose();
										}
									}
								}
							}
							break;
						}
						case GrabHandleTypes.Normal:
						{
							Rectangle bar = Rectangle.Empty;
							bar.X = rect.X + 1;
							bar.Y = rect.Y + 1;
							bar.Width = 3;
							bar.Height = rect.Height - 2;
							DrawBevelBorder(theGraphics, bar, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							// A second bar is placed 3 pixels to the right. Because
							// DrawBevelBorder stops at Right - 1, the two bars sit side by side
							// without overlapping: X + 1..X + 3 and X + 4..X + 6.
							bar.Offset(3, 0);
							DrawBevelBorder(theGraphics, bar, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							break;
						}
						case GrabHandleTypes.Stripe:
						{
							int top = rect.Top + 1;
							int left = rect.Left + 1;
							int right = rect.Right - 2;
							int count = rect.Height - 2;
							for (int i = 0; i < count; i++)
							{
								// Full-width rows repeat every 4 pixels: white at 0, dark at 2,
								// and empty at 1 and 3.
								int phase = i % 4;
								if (phase != 1)
								{
									if (phase != 3)
									{
										Pen pen;
										if (phase == 2)
										{
											pen = new Pen(new SolidBrush(SystemColors.ControlDark), 1f);
										}
										else
										{
											pen = new Pen(Brushes.White, 1f);
										}
										theGraphics.DrawLine(pen, left, top + i, right, top + i);
									}
								}
							}
							break;
						}
						case GrabHandleTypes.XP:
						{
							int bottom = rect.Bottom - 3;
							Rectangle dot = Rectangle.Empty;
							dot.X = rect.Left + 1;
							dot.Width = 3;
							dot.Height = 1;
							// Places 3x1 dashes on every second row from Top + 3 while y < Bottom
							// - 3. For example, Top = 0 and Height = 20 give 7 dashes, at y = 3,
							// 5, ..., 15.
							for (int y = 3 + rect.Top; y < bottom; y += 2)
							{
								dot.Y = y;
								// The dash color comes from the manager passed as theBar, so each
								// bar can have its own handle color.
								theGraphics.FillRectangle(new SolidBrush(theBar.GrabHandleColor), dot);
							}
							break;
						}
						case GrabHandleTypes.Office2003:
						{
							int bottom = rect.Bottom - 4;
							Rectangle dot = Rectangle.Empty;
							dot.X = rect.Left + 2;
							dot.Width = 2;
							dot.Height = 2;
							Brush darkBrush = new SolidBrush(theBar.GrabHandleColor);
							Brush lightBrush = SystemBrushes.ControlLightLight;
							// Places 2x2 dots every 4 rows from Top + 3 while y < Bottom - 4,
							// starting at column Left + 2.
							for (int y = 3 + rect.Top; y < bottom; y += 4)
							{
								dot.Y = y;
								// The light dot is drawn first, one pixel down and to the right.
								// The dark dot then covers most of it, so only a lower-right
								// highlight shows.
								dot.Offset(1, 1);
								theGraphics.FillRectangle(lightBrush, dot);
								dot.Offset(-1, -1);
								theGraphics.FillRectangle(darkBrush, dot);
							}
							break;
						}
					}
				}
				else
				{
					switch (type)
					{
						case GrabHandleTypes.Dot:
						{
							int right = rect.Right - 1;
							int phase = 0;
							int top = rect.Top;
							// Same 1, 2, 5, 6 phase cycle as the vertical strip, with the offset
							// applied to y from rect.Top rather than to x.
							for (int x = rect.Left + 1; x < right; x++)
							{
								phase++;
								if (phase == 3 || phase == 4)
								{
									phase = 5;
								}
								else
								{
									if (phase == 7)
									{
										phase = 1;
									}
								}
								Brush brush;
								if (phase == 2 || phase == 6)
								{
									brush = Brushes.Navy;
								}
								else
								{
									brush = Brushes.White;
								}
								theGraphics.FillRectangle(brush, x, phase + top, 1, 1);
							}
							break;
						}
						case GrabHandleTypes.Flat:
						{
							int left = rect.Left + 1;
							int right = rect.Right - 2;
							int y = rect.Y + 1;
							Pen lightPen = new Pen(SystemBrushes.ControlLightLight, 1f);
							Pen darkPen = new Pen(new SolidBrush(SystemColors.ControlDark), 1f);
							theGraphics.DrawLine(lightPen, left, y, right, y);
							y++;
							theGraphics.DrawLine(darkPen, left, y, right, y);
							y += 2;
							theGraphics.DrawLine(lightPen, left, y, right, y);
							y++;
							theGraphics.DrawLine(darkPen, left, y, right, y);
							break;
						}
						case GrabHandleTypes.IE:
						{
							Rectangle bar = Rectangle.Empty;
							bar.Y = rect.Y + 1;
							bar.X = rect.X + 1;
							bar.Height = 3;
							bar.Width = rect.Width - 2;
							DrawBevelBorder(theGraphics, bar, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							break;
						}
						case GrabHandleTypes.Slash:
						{
							int top = rect.Top + 1;
							int bottom = rect.Bottom - 2;
							int left = rect.Left + 1;
							int right = rect.Right - 2;
							int count = rect.Height - 2 + (rect.Width - 2);
							for (int i = 0; i < count; i++)
							{
								bool onLeftEdge = i < rect.Height - 2;
								int phase = i % 5;
								if (phase != 0)
								{
									if (phase != 2)
									{
										if (phase != 3)
										{
											Pen pen;
											if (phase == 1)
											{
												pen = new Pen(new SolidBrush(SystemColors.ControlDark), 1f);
											}
											else
											{
												pen = new Pen(Brushes.White, 1f);
											}
											Point start = Point.Empty;
											if (!onLeftEdge)
											{
												start.X = left + (i - (rect.Height - 3));
												start.Y = bottom;
											}
											else
											{
												start.X = left;
												start.Y = top + i;
											}
											int length = rect.Width - 2;
											if (!onLeftEdge)
											{
												length = right - start.X;
												// Capping the bottom-edge length at Height - 3 makes
												// the upper end land no higher than the top row. The
												// start is at y = Bottom - 2, so the end is at
												// (Bottom - 2) - (Height - 3) = Top + 1.
												if (length > rect.Height - 3)
												{
													length = rect.Height - 3;
												}
											}
											else
											{
												if (i < length)
												{
													length = i;
												}
											}
											Point end = start;
											end.Offset(length, -length);
											theGraphics.DrawLine(pen, start, end);
											pen.Dispose();
										}
									}
								}
							}
							break;
						}
						case GrabHandleTypes.Normal:
						{
							Rectangle bar = Rectangle.Empty;
							bar.Y = rect.Y + 1;
							bar.X = rect.X + 1;
							bar.Height = 3;
							bar.Width = rect.Width - 2;
							DrawBevelBorder(theGraphics, bar, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							bar.Offset(0, 3);
							DrawBevelBorder(theGraphics, bar, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							break;
						}
						case GrabHandleTypes.Stripe:
						{
							int top = rect.Top + 1;
							int left = rect.Left + 1;
							int bottom = rect.Bottom - 2;
							int count = rect.Width - 2;
							for (int i = 0; i < count; i++)
							{
								int phase = i % 4;
								if (phase != 1)
								{
									if (phase != 3)
									{
										Pen pen;
										if (phase == 2)
										{
											pen = new Pen(new SolidBrush(SystemColors.ControlDark), 1f);
										}
										else
										{
											pen = new Pen(Brushes.White, 1f);
										}
										theGraphics.DrawLine(pen, left + i, top, left + i, bottom);
									}
								}
							}
							break;
						}
						case GrabHandleTypes.XP:
						{
							int right = rect.Right - 3;
							Rectangle dot = Rectangle.Empty;
							dot.Y = rect.Top + 1;
							dot.Width = 1;
							dot.Height = 3;
							// Places 1x3 dashes on every second column from Left + 3 while x <
							// Right - 3.
							for (int x = 3 + rect.Left; x < right; x += 2)
							{
								dot.X = x;
								theGraphics.FillRectangle(new SolidBrush(theBar.GrabHandleColor), dot);
							}
							break;
						}
						case GrabHandleTypes.Office2003:
						{
							int right = rect.Right - 5;
							Rectangle dot = Rectangle.Empty;
							dot.Y = rect.Top + 2;
							dot.Width = 2;
							dot.Height = 2;
							Brush darkBrush = new SolidBrush(theBar.GrabHandleColor);
							Brush lightBrush = SystemBrushes.ControlLightLight;
							// Places 2x2 dots every 4 columns from Left + 4 while x < Right - 5,
							// in the row at Top + 2. Each dot gets the same highlight-then-dark
							// layering as in the vertical strip.
							for (int x = 4 + rect.Left; x < right; x += 4)
							{
								dot.X = x;
								dot.Offset(1, 1);
								theGraphics.FillRectangle(lightBrush, dot);
								dot.Offset(-1, -1);
								theGraphics.FillRectangle(darkBrush, dot);
							}
							break;
						}
					}
				}
			}
			/// <summary>
			/// The Customize state overrides the requested border type and draws a 2-pixel black
			/// outline instead.
			/// </summary>
			internal static void DrawStaticBorder(Graphics theGraphics, Rectangle rect, StaticBorderTypes border, UiToolbarManager manager, StaticTool tool)
			{
				if (tool.State == ToolState.Customize)
				{
					// DrawRectangle outlines Width + 1 by Height + 1 pixels, so shrinking by one
					// keeps the outline inside the tool's bounds.
					rect.Height -= 1;
					rect.Width -= 1;
					theGraphics.DrawRectangle(new Pen(new SolidBrush(Color.Black), 2f), rect);
				}
				else
				{
					switch (border)
					{
						case StaticBorderTypes.FaintSolid:
						{
							rect.Height--;
							rect.Width--;
							// FaintSolid uses the toolbar's own back color, so the outline blends
							// with the background.
							theGraphics.DrawRectangle(new Pen(manager.ToolbarBackColor, 1f), rect);
							break;
						}
						case StaticBorderTypes.Solid:
						{
							rect.Height--;
							rect.Width--;
							theGraphics.DrawRectangle(SystemPens.ControlDark, rect);
							break;
						}
						case StaticBorderTypes.Raised:
						{
							// Raised and Sunken pass the same two colors in swapped positions. No
							// shrinking is needed because DrawBevelBorder already stops at Right -
							// 1 and Bottom - 1.
							DrawBevelBorder(theGraphics, rect, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1);
							break;
						}
						case StaticBorderTypes.Sunken:
						{
							DrawBevelBorder(theGraphics, rect, SystemColors.ControlDark, 1, SystemColors.ControlDark, 1, SystemColors.ControlLightLight, 1, SystemColors.ControlLightLight, 1);
							break;
						}
						case StaticBorderTypes.None:
						{
							break;
						}
					}
				}
			}
		}
		internal partial class BandPainter
		{
			internal static void DrawButtonFrame(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager manager)
			{
				// Shrinking by one makes the DrawRectangle outlines below land on the button's
				// last row and column instead of one pixel beyond them.
				rectangle.Width--;
				rectangle.Height--;
				// A disabled button, or one on a disabled band, normally gets no frame at all. A
				// frame is still drawn when the manager is in customize or design mode and the
				// band is not suppressing layout, or when the button is being customized, or when
				// BandDockManager.IsKeyboardNavigating is set.
				if (!button.Enabled || !button.ParentBand.Enabled)
				{
					if (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout)
					{
						if (button.State != ToolState.Customize && !manager.BandDockManager.IsKeyboardNavigating)
						{
							return;
						}
					}
				}
				switch (button.State)
				{
					case ToolState.Customize:
					{
						// Offsetting by one and shrinking again moves the 2-pixel customize
						// outline inward, so its top and left edges are not clipped.
						rectangle.Offset(1, 1);
						rectangle.Height--;
						rectangle.Width--;
						theGraphics.DrawRectangle(new Pen(new SolidBrush(Color.Black), 2f), rectangle);
						break;
					}
					case ToolState.Normal:
					{
						// A Normal button gets a frame only when it is checked. Unchecked Normal
						// buttons, and any state not listed here, get no frame.
						if (button.Checked)
						{
							theGraphics.DrawRectangle(new Pen(new SolidBrush(manager.HighlightColor), 1f), rectangle);
						}
						break;
					}
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					{
						theGraphics.DrawRectangle(new Pen(new SolidBrush(manager.HighlightColor), 1f), rectangle);
						break;
					}
					case ToolState.SubBandDisplayed:
					{
						theGraphics.DrawRectangle(new Pen(new SolidBrush(manager.PopupBorderColor), 1f), rectangle);
						break;
					}
				}
			}
			internal static void FillButtonBackground(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager manager)
			{
				// Uses the same disabled gate as DrawButtonFrame. The rectangle is not shrunk
				// because FillRectangle covers exactly Width by Height pixels.
				if (!button.Enabled || !button.ParentBand.Enabled)
				{
					if (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout)
					{
						if (button.State != ToolState.Customize && !manager.BandDockManager.IsKeyboardNavigating)
						{
							return;
						}
					}
				}
				switch (button.State)
				{
					case ToolState.Normal:
					{
						if (button.Checked)
						{
							theGraphics.FillRectangle(new SolidBrush(manager.CheckedColor), rectangle);
						}
						break;
					}
					case ToolState.Raised:
					case ToolState.SunkenAway:
					{
						// Under hover (Raised or SunkenAway), a checked button uses the pressed
						// color and an unchecked one uses the hover color. Sunken always uses the
						// pressed color. Customize gets no fill.
						if (button.Checked)
						{
							theGraphics.FillRectangle(new SolidBrush(manager.PressedColor), rectangle);
						}
						else
						{
							theGraphics.FillRectangle(new SolidBrush(manager.HoverColor), rectangle);
						}
						break;
					}
					case ToolState.SubBandDisplayed:
					{
						// With its sub-band open, the button is filled with the manager's
						// BackColor.
						theGraphics.FillRectangle(new SolidBrush(manager.BackColor), rectangle);
						break;
					}
					case ToolState.Sunken:
					{
						theGraphics.FillRectangle(new SolidBrush(manager.PressedColor), rectangle);
						break;
					}
				}
			}
			/// <summary>
			/// In the disabled case, the disabled image is drawn whenever the state is not
			/// Customize. Unlike the frame and background, this path does not consult
			/// BandDockManager.IsKeyboardNavigating. Normal unchecked buttons draw the faded image, and only the
			/// hover state draws HoverImage.
			/// </summary>
			internal static void DrawButtonImage(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager manager)
			{
				if (!button.Enabled || !button.ParentBand.Enabled)
				{
					if (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout)
					{
						if (button.State != ToolState.Customize)
						{
							// DrawImageUnscaled with a Rectangle uses only its location and draws
							// the image at its own size.
							theGraphics.DrawImageUnscaled(button.DisabledImage, rectangle);
							return;
						}
					}
				}
				switch (button.State)
				{
					case ToolState.Normal:
					{
						if (button.Checked)
						{
							// A checked button at rest shows the sunken image, the same image used
							// while it is being pressed.
							theGraphics.DrawImageUnscaled(button.SunkenImage, rectangle);
						}
						else
						{
							theGraphics.DrawImageUnscaled(button.FadedImage, rectangle);
						}
						break;
					}
					case ToolState.Raised:
					case ToolState.SunkenAway:
					{
						if (button.Checked)
						{
							theGraphics.DrawImageUnscaled(button.SunkenImage, rectangle);
						}
						else
						{
							theGraphics.DrawImageUnscaled(button.HoverImage, rectangle);
						}
						break;
					}
					case ToolState.SubBandDisplayed:
					{
						// With the sub-band open, the button shows its normal image instead of the
						// hover or faded one.
						theGraphics.DrawImageUnscaled(button.NormalImage, rectangle);
						break;
					}
					case ToolState.Sunken:
					{
						theGraphics.DrawImageUnscaled(button.SunkenImage, rectangle);
						break;
					}
					case ToolState.Customize:
					{
						theGraphics.DrawImageUnscaled(button.FadedImage, rectangle);
						break;
					}
				}
			}
			internal static void DrawButtonText(Graphics theGraphics, Rectangle rectangle, ButtonTool button, UiToolbarManager manager, bool horizontal)
			{
				Font font = manager.Font;
				// Buttons on a Menubar use the manager's MenuFont; all other buttons use its Font.
				if (button.ParentBand is Menubar)
				{
					font = manager.MenuFont;
				}
				if (!button.Enabled || !button.ParentBand.Enabled)
				{
					// As in DrawButtonImage, the disabled text path does not check
					// BandDockManager.IsKeyboardNavigating. A disabled button draws in
					// DisabledTextColor unless it is being customized.
					if (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout)
					{
						if (button.State != ToolState.Customize)
						{
							button.DrawText(rectangle.Location, theGraphics, new Pen(manager.DisabledTextColor, 1f), font, horizontal, false);
							return;
						}
					}
				}
				switch (button.State)
				{
					// Every listed state uses the same TextColor. A state not listed here draws no
					// text.
					case ToolState.Normal:
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					case ToolState.SubBandDisplayed:
					case ToolState.Customize:
					{
						button.DrawText(rectangle.Location, theGraphics, new Pen(manager.TextColor, 1f), font, horizontal, false);
						break;
					}
				}
			}
			internal static void DrawSplitPopupFrame(Graphics theGraphics, Rectangle rectangle, SplitPopupTool button, UiToolbarManager manager)
			{
				// Shrinking by one matches DrawButtonFrame. The combined frame below is built from
				// this already-shrunk rectangle.
				rectangle.Width--;
				rectangle.Height--;
				if (!button.Enabled || !button.ParentBand.Enabled)
				{
					if (!manager.CustomizeMode && !manager.DesignTimeMode || button.ParentBand.suppressLayout)
					{
						if (button.State != ToolState.Customize && !manager.BandDockManager.IsKeyboardNavigating)
						{
							return;
						}
					}
				}
				Rectangle frame = Rectangle.Empty;
				// The combined frame spans the button body and its dropdown part. With
				// right-to-left layout it runs from DropDownArea.Left to the body's right edge;
				// otherwise it runs from the body's left edge to DropDownArea.Right.
				if (manager.RightToLeftInternal)
				{
					frame = Rectangle.FromLTRB(button.DropDownArea.Left, rectangle.Top, rectangle.Right, rectangle.Bottom);
				}
				else
				{
					frame = Rectangle.FromLTRB(rectangle.Left, rectangle.Top, button.DropDownArea.Right, rectangle.Bottom);
				}
				switch (button.State)
				{
					case ToolState.Customize:
					{
						frame.Offset(1, 1);
						frame.Height--;
						frame.Width--;
						theGraphics.DrawRectangle(new Pen(new SolidBrush(Color.Black), 2f), frame);
						break;
					}
					case ToolState.Raised:
					case ToolState.Sunken:
					case ToolState.SunkenAway:
					{
						// Under hover or press, the dropdown area and the main rectangle are
						// outlined separately, so a divider appears between them. The combined
						// frame is not used in this case.
						Rectangle dropDown = button.DropDownArea;
						dropDown.Width--;
						dropDown.Height--;
						theGraphics.DrawRectangle(new Pen(new SolidBrush(manager.HighlightColor), 1f), dropDown);
						theGraphics.DrawRectangle(new Pen(new SolidBrush(manager.HighlightColor), 1f), rectangle);
						break;
					}
					// While the popup is open, a single outline in PopupBorderColor goes around
					// the combined frame. Normal and other unlisted states draw no frame, even
					// when the button is checked.
					case ToolState.SubBandDisplayed:
					{
						theGraphics.DrawRectangle(new Pen(new SolidBrush(manager.PopupBorderColor), 1f), frame);
						break;
					}
				}
			}
		}
		public ToolbarPainting()
		{
		}
	}
}
