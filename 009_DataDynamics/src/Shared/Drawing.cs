using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
	/// <summary>
	/// Paints an element the way a UiStyle describes it: the background (fill, gradient, image),
	/// the four borders and the text with the foreground image. Fonts, brushes and pens come from
	/// a GDIObjectCache; without one the drawing shares a default cache.
	/// </summary>
	public class Drawing
	{
		#region Construction

		private static GDIObjectCache s_defaultCache;
		private GDIObjectCache m_cache;

		public Drawing() : this(null)
		{
		}

		public Drawing(GDIObjectCache cache)
		{
			if (cache == null)
			{
				if (s_defaultCache == null)
					s_defaultCache = new GDIObjectCache();
				cache = s_defaultCache;
			}
			m_cache = cache;
		}

		#endregion

		#region Background

		/// <summary>
		/// Fills rc as the style's BackOptions say, within the rounded corners, then draws the
		/// background image. The alpha level applies to the fill colors.
		/// </summary>
		public void DrawBackground(Graphics g, UiStyle style, Rectangle rc)
		{
			if (g == null || style == null || rc.Width <= 0 || rc.Height <= 0)
				return;

			GraphicsState state = null;
			if (style.Corners.RoundedCorners != RoundedCornerFlags.None)
			{
				state = g.Save();
				using (Region region = CreateRoundedRegion(rc, style))
				{
					g.IntersectClip(region);
				}
			}
			try
			{
				BackgroundOptions options = style.BackOptions;
				int alpha = options.AlphaLevel;
				switch (options.Style)
				{
					case FillStyle.Solid:
						if (!style.BackColor.IsEmpty)
						{
							SolidBrush brush = m_cache.GetSolidBrush(WithAlpha(style.BackColor, alpha));
							g.FillRectangle(brush, rc);
							m_cache.ReleaseSolidBrush(brush);
						}
						break;
					case FillStyle.Hatched:
						using (HatchBrush brush = new HatchBrush(options.HatchStyle, WithAlpha(style.ForeColor, alpha), WithAlpha(style.BackColor, alpha)))
						{
							g.FillRectangle(brush, rc);
						}
						break;
					case FillStyle.Gradient:
						FillGradient(g, options.GradientOptions, style.BackColor, alpha, rc, LinearGradientMode.Horizontal);
						break;
					case FillStyle.GradientVertical:
						FillGradient(g, options.GradientOptions, style.BackColor, alpha, rc, LinearGradientMode.Vertical);
						break;
					case FillStyle.Custom:
						if (options.Brush != null)
							g.FillRectangle(options.Brush, rc);
						break;
				}

				if (options.Image != null)
					DrawImage(g, options.Image, rc, options.ImageAlignment, ImageAlignment.CenterCenter);
			}
			finally
			{
				if (state != null)
					g.Restore(state);
			}
		}

		/// <summary>
		/// Fills the polygon's area as the style's BackOptions say: the background of rc, clipped
		/// to the polygon. Fewer than three points fill rc itself.
		/// </summary>
		public void DrawBackground(Graphics g, UiStyle style, Rectangle rc, Point[] points)
		{
			if (g == null || points == null || points.Length < 3)
			{
				DrawBackground(g, style, rc);
				return;
			}
			GraphicsState state = g.Save();
			try
			{
				using (GraphicsPath path = new GraphicsPath())
				{
					path.AddPolygon(points);
					g.SetClip(path, CombineMode.Intersect);
					Rectangle bounds = Rectangle.Round(path.GetBounds());
					bounds.Inflate(1, 1);
					DrawBackground(g, style, Rectangle.Union(rc, bounds));
				}
			}
			finally
			{
				g.Restore(state);
			}
		}

		/// <summary>
		/// None draws a gradient along mode (left to right, or top to bottom), Reverse the same
		/// one the other way; the other gradient styles spread from the center outwards. Empty start or end colors take the back color; a
		/// middle color, if set, lies half way.
		/// </summary>
		private void FillGradient(Graphics g, GradientOptions gradient, Color backColor, int alpha, Rectangle rc, LinearGradientMode mode)
		{
			Color start = WithAlpha(gradient.StartColor.IsEmpty ? backColor : gradient.StartColor, alpha);
			Color end = WithAlpha(gradient.EndColor.IsEmpty ? backColor : gradient.EndColor, alpha);
			Color middle = gradient.MiddleColor;

			if (gradient.Style == GradientStyle.None || gradient.Style == GradientStyle.Reverse)
			{
				// Reverse runs the same gradient the other way.
				if (gradient.Style == GradientStyle.Reverse)
				{
					Color first = start;
					start = end;
					end = first;
				}
				LinearGradientBrush brush = m_cache.GetLinearGradientBrush(start, end, rc, mode);
				if (!middle.IsEmpty)
					brush.InterpolationColors = CreateBlend(start, WithAlpha(middle, alpha), end);
				g.FillRectangle(brush, rc);
				m_cache.ReleaseLinearGradientBrush(brush);
			}
			else
			{
				// The path brush paints only inside its shape, so the area around it gets the
				// outer color first.
				SolidBrush outer = m_cache.GetSolidBrush(end);
				g.FillRectangle(outer, rc);
				m_cache.ReleaseSolidBrush(outer);

				PathGradientBrush brush = m_cache.GetPathGradientBrush(start, end, rc, gradient.Style);
				if (!middle.IsEmpty)
					brush.InterpolationColors = CreateBlend(end, WithAlpha(middle, alpha), start);
				g.FillRectangle(brush, rc);
				m_cache.ReleasePathGradientBrush(brush);
			}
		}

		private static ColorBlend CreateBlend(Color first, Color middle, Color last)
		{
			ColorBlend blend = new ColorBlend(3);
			blend.Colors = new Color[] { first, middle, last };
			blend.Positions = new float[] { 0.0f, 0.5f, 1.0f };
			return blend;
		}

		#endregion

		#region Borders

		/// <summary>
		/// Draws each side whose style is not None and whose width is above 0, inside rc. With
		/// rounded corners the outline follows the rounded shape in the left side's settings.
		/// </summary>
		public void DrawBorders(Graphics g, UiStyle style, Rectangle rc)
		{
			if (g == null || style == null || rc.Width <= 0 || rc.Height <= 0)
				return;

			if (style.Corners.RoundedCorners != RoundedCornerFlags.None && style.BorderLeft.Style != BorderStyle.None && style.BorderLeft.Width > 0)
			{
				int width = style.BorderLeft.Width;
				Rectangle r = rc;
				r.X += width / 2;
				r.Y += width / 2;
				r.Width -= width;
				r.Height -= width;
				using (GraphicsPath path = CreateRoundedPath(r, style.Corners.RoundedCorners, style.Corners.RadiusX, style.Corners.RadiusY))
				{
					Pen pen = m_cache.GetPen(BorderColor(style.BorderLeft.Color), width, DashOf(style.BorderLeft.Style));
					g.DrawPath(pen, path);
					m_cache.ReleasePen(pen);
				}
				return;
			}

			DrawSide(g, rc, Borders.Left, style.BorderLeft);
			DrawSide(g, rc, Borders.Top, style.BorderTop);
			DrawSide(g, rc, Borders.Right, style.BorderRight);
			DrawSide(g, rc, Borders.Bottom, style.BorderBottom);
		}

		/// <summary>
		/// Draws the open outline through the points (no closing edge), each edge in the settings
		/// of the side it lies on. An empty borders mask draws every edge; otherwise only the edges
		/// on the named sides.
		/// </summary>
		public void DrawBorders(Graphics g, UiStyle style, Point[] points, Borders borders)
		{
			if (g == null || style == null || points == null || points.Length < 2)
				return;

			int left = int.MaxValue, top = int.MaxValue, right = int.MinValue, bottom = int.MinValue;
			foreach (Point p in points)
			{
				left = Math.Min(left, p.X);
				top = Math.Min(top, p.Y);
				right = Math.Max(right, p.X);
				bottom = Math.Max(bottom, p.Y);
			}
			for (int i = 0; i + 1 < points.Length; i++)
			{
				Point a = points[i];
				Point b = points[i + 1];
				Borders side;
				if (Math.Abs(b.X - a.X) < Math.Abs(b.Y - a.Y))
					side = (a.X + b.X <= left + right) ? Borders.Left : Borders.Right;
				else
					side = (a.Y + b.Y <= top + bottom) ? Borders.Top : Borders.Bottom;
				if (borders != 0 && (borders & side) == 0)
					continue;

				BorderInfo border = side == Borders.Left ? style.BorderLeft : side == Borders.Top ? style.BorderTop :
					side == Borders.Right ? style.BorderRight : style.BorderBottom;
				if (border.Style == BorderStyle.None || border.Width <= 0)
					continue;
				Pen pen = m_cache.GetPen(BorderColor(border.Color), border.Width, DashOf(border.Style));
				g.DrawLine(pen, a, b);
				m_cache.ReleasePen(pen);
			}
		}

		private void DrawSide(Graphics g, Rectangle rc, Borders side, BorderInfo border)
		{
			int width = border.Width;
			if (border.Style == BorderStyle.None || width <= 0)
				return;

			Color color = BorderColor(border.Color);
			switch (border.Style)
			{
				case BorderStyle.Solid:
					FillBand(g, rc, side, 0, width, color);
					break;
				case BorderStyle.Dashed:
				case BorderStyle.Dotted:
					Pen pen = m_cache.GetPen(color, width, DashOf(border.Style));
					float offset = width / 2.0f;
					switch (side)
					{
						case Borders.Left:
							g.DrawLine(pen, rc.Left + offset, rc.Top, rc.Left + offset, rc.Bottom);
							break;
						case Borders.Top:
							g.DrawLine(pen, rc.Left, rc.Top + offset, rc.Right, rc.Top + offset);
							break;
						case Borders.Right:
							g.DrawLine(pen, rc.Right - offset, rc.Top, rc.Right - offset, rc.Bottom);
							break;
						case Borders.Bottom:
							g.DrawLine(pen, rc.Left, rc.Bottom - offset, rc.Right, rc.Bottom - offset);
							break;
					}
					m_cache.ReleasePen(pen);
					break;
				case BorderStyle.Double:
					// Two lines with a gap between them; below 3 pixels there is no room for a
					// gap, so one line is drawn.
					if (width < 3)
					{
						FillBand(g, rc, side, 0, width, color);
					}
					else
					{
						int line = width / 3;
						FillBand(g, rc, side, 0, line, color);
						FillBand(g, rc, side, width - line, line, color);
					}
					break;
				case BorderStyle.Separator:
					if (side == Borders.Bottom)
						FillBand(g, rc, side, 0, width, color);
					break;
				case BorderStyle.Etched:
					// A groove: the shaded line outside, the lit one inside.
					FillBand(g, rc, side, 0, Math.Max(width / 2, 1), ControlPaint.Dark(color));
					if (width > 1)
						FillBand(g, rc, side, width / 2, width - width / 2, ControlPaint.LightLight(color));
					break;
				case BorderStyle.Inset:
				case BorderStyle.ThreeDOutset:
				case BorderStyle.ThreeDLightOutset:
					// Raised: the left and top sides lit, the right and bottom sides shaded. The
					// full outset has a brighter and a darker outer line. Inset is the full outset
					// the other way round.
					bool lit = (side == Borders.Left || side == Borders.Top) != (border.Style == BorderStyle.Inset);
					if (border.Style != BorderStyle.ThreeDLightOutset && width > 1)
					{
						FillBand(g, rc, side, 0, 1, lit ? ControlPaint.LightLight(color) : ControlPaint.DarkDark(color));
						FillBand(g, rc, side, 1, width - 1, lit ? ControlPaint.Light(color) : ControlPaint.Dark(color));
					}
					else
					{
						FillBand(g, rc, side, 0, width, lit ? ControlPaint.LightLight(color) : ControlPaint.Dark(color));
					}
					break;
			}
		}

		/// <summary>
		/// Fills the strip of one side that lies from offset to offset + width pixels inside rc.
		/// </summary>
		private void FillBand(Graphics g, Rectangle rc, Borders side, int offset, int width, Color color)
		{
			Rectangle band;
			switch (side)
			{
				case Borders.Left:
					band = new Rectangle(rc.Left + offset, rc.Top, width, rc.Height);
					break;
				case Borders.Top:
					band = new Rectangle(rc.Left, rc.Top + offset, rc.Width, width);
					break;
				case Borders.Right:
					band = new Rectangle(rc.Right - offset - width, rc.Top, width, rc.Height);
					break;
				default:
					band = new Rectangle(rc.Left, rc.Bottom - offset - width, rc.Width, width);
					break;
			}
			SolidBrush brush = m_cache.GetSolidBrush(color);
			g.FillRectangle(brush, band);
			m_cache.ReleaseSolidBrush(brush);
		}

		private static Color BorderColor(Color color)
		{
			return color.IsEmpty ? SystemColors.ControlDark : color;
		}

		private static DashStyle DashOf(BorderStyle style)
		{
			switch (style)
			{
				case BorderStyle.Dashed:
					return DashStyle.Dash;
				case BorderStyle.Dotted:
					return DashStyle.Dot;
				default:
					return DashStyle.Solid;
			}
		}

		#endregion

		#region Text

		/// <summary>
		/// Draws background and borders, then the foreground (see <see cref="DrawForeground"/>).
		/// </summary>
		public void DrawTextItem(Graphics g, UiStyle style, Rectangle rc, string text)
		{
			if (g == null || style == null)
				return;

			DrawBackground(g, style, rc);
			DrawBorders(g, style, rc);
			DrawForeground(g, style, rc, text);
		}

		/// <summary>
		/// Draws, inside the margins and borders of rc, the foreground image and the text in the
		/// style's font, color and format. Text needs a font: a style whose font data give none
		/// raises DDException.
		/// </summary>
		public void DrawForeground(Graphics g, UiStyle style, Rectangle rc, string text)
		{
			if (g == null || style == null)
				return;

			Rectangle content = style.Info.GetContentRectangle(rc);
			if (content.Width <= 0 || content.Height <= 0)
				return;

			if (style.Image != null)
				DrawImage(g, style.Image, content, style.ImageAlignment, ImageAlignment.CenterCenter);

			DrawText(g, style, content, text, false);
		}

		/// <summary>
		/// Draws the style's foreground image inside the margins and borders of rc.
		/// </summary>
		public void DrawForeground(Graphics g, UiStyle style, Rectangle rc)
		{
			if (g == null || style == null || style.Image == null)
				return;

			Rectangle content = style.Info.GetContentRectangle(rc);
			if (content.Width > 0 && content.Height > 0)
				DrawImage(g, style.Image, content, style.ImageAlignment, ImageAlignment.CenterCenter);
		}

		/// <summary>
		/// Draws the text alone, as DrawText does.
		/// </summary>
		public void DrawForeground(Graphics g, UiStyle style, Rectangle rc, string text, bool vertical)
		{
			DrawText(g, style, rc, text, vertical);
		}

		public void DrawText(Graphics g, UiStyle style, Rectangle rc, string text)
		{
			DrawText(g, style, rc, text, false);
		}

		/// <summary>
		/// Draws the text in rc in the style's font, color and format, with no background;
		/// vertical text runs top to bottom. Text needs a font: a style whose font data give none
		/// raises DDException.
		/// </summary>
		public void DrawText(Graphics g, UiStyle style, Rectangle rc, string text, bool vertical)
		{
			if (g == null || style == null || text == null || text.Length == 0 || rc.Width <= 0 || rc.Height <= 0)
				return;

			FontRef fontRef = m_cache.GetFont(style.FontData);
			if (fontRef == null)
				throw new DDException("The style has no font to draw text with.");
			try
			{
				FormatInfo format = style.TextFormat;
				if (format.TrimStart == TextTrimming.Enabled)
					text = text.TrimStart();
				if (format.TrimEnd == TextTrimming.Enabled)
					text = text.TrimEnd();

				using (StringFormat sf = new StringFormat())
				{
					int position = PositionOf((int)format.TextAlignment, (int)Alignment.NearCenter);
					sf.Alignment = Across(position);
					sf.LineAlignment = Down(position);
					sf.Trimming = format.TextTrimming;
					if (format.WordWrap != WordWrapping.Enabled)
						sf.FormatFlags |= StringFormatFlags.NoWrap;
					if (vertical)
						sf.FormatFlags |= StringFormatFlags.DirectionVertical;

					SolidBrush brush = m_cache.GetSolidBrush(style.ForeColor.IsEmpty ? SystemColors.ControlText : style.ForeColor);
					g.DrawString(text, fontRef.Font, brush, rc, sf);
					m_cache.ReleaseSolidBrush(brush);
				}
			}
			finally
			{
				m_cache.ReleaseFont(fontRef);
			}
		}

		#endregion

		#region Images and alignment

		/// <summary>
		/// Stretch fills rc, Tile repeats the image from rc's corner, the nine positions place it
		/// at its own size. Default takes the position given as fallback.
		/// </summary>
		private static void DrawImage(Graphics g, Image image, Rectangle rc, ImageAlignment alignment, ImageAlignment fallback)
		{
			if (alignment == ImageAlignment.Stretch)
			{
				g.DrawImage(image, rc);
				return;
			}
			if (alignment == ImageAlignment.Tile)
			{
				using (TextureBrush brush = new TextureBrush(image, WrapMode.Tile))
				{
					brush.TranslateTransform(rc.X, rc.Y);
					g.FillRectangle(brush, rc);
				}
				return;
			}

			int position = PositionOf((int)alignment, (int)fallback);
			int x = rc.X;
			int y = rc.Y;
			switch (Across(position))
			{
				case StringAlignment.Center: x += (rc.Width - image.Width) / 2; break;
				case StringAlignment.Far: x = rc.Right - image.Width; break;
			}
			switch (Down(position))
			{
				case StringAlignment.Center: y += (rc.Height - image.Height) / 2; break;
				case StringAlignment.Far: y = rc.Bottom - image.Height; break;
			}
			GraphicsState state = g.Save();
			g.IntersectClip(rc);
			g.DrawImage(image, new Rectangle(x, y, image.Width, image.Height));
			g.Restore(state);
		}

		/// <summary>
		/// Alignment and ImageAlignment number the nine positions alike, 1 (near, top) to 9 (far,
		/// bottom); any other value takes the fallback.
		/// </summary>
		private static int PositionOf(int value, int fallback)
		{
			return (value >= 1 && value <= 9) ? value : fallback;
		}

		private static StringAlignment Across(int position)
		{
			return (StringAlignment)((position - 1) % 3);
		}

		private static StringAlignment Down(int position)
		{
			return (StringAlignment)((position - 1) / 3);
		}

		private static Color WithAlpha(Color color, int alpha)
		{
			if (color.IsEmpty || alpha >= 255)
				return color;
			return Color.FromArgb(color.A * alpha / 255, color);
		}

		#endregion

		#region Rounded corners

		/// <summary>
		/// The region of rc with the style's rounded corners cut off; without rounded corners or
		/// radii it is rc itself. The caller owns the region.
		/// </summary>
		public static Region CreateRoundedRegion(Rectangle rc, UiStyle style)
		{
			if (style == null || style.Corners.RoundedCorners == RoundedCornerFlags.None ||
				(style.Corners.RadiusX <= 0 && style.Corners.RadiusY <= 0))
			{
				return new Region(rc);
			}
			using (GraphicsPath path = CreateRoundedPath(rc, style.Corners.RoundedCorners, style.Corners.RadiusX, style.Corners.RadiusY))
			{
				return new Region(path);
			}
		}

		private static GraphicsPath CreateRoundedPath(Rectangle rc, RoundedCornerFlags corners, int radiusX, int radiusY)
		{
			// A zero radius on one axis takes the other, so a single radius still rounds.
			if (radiusX <= 0) radiusX = radiusY;
			if (radiusY <= 0) radiusY = radiusX;
			int dx = Math.Min(radiusX * 2, rc.Width);
			int dy = Math.Min(radiusY * 2, rc.Height);

			GraphicsPath path = new GraphicsPath();
			path.StartFigure();
			if ((corners & RoundedCornerFlags.TopLeft) != 0 && dx > 0 && dy > 0)
				path.AddArc(rc.Left, rc.Top, dx, dy, 180, 90);
			else
				path.AddLine(rc.Left, rc.Top, rc.Left, rc.Top);
			if ((corners & RoundedCornerFlags.TopRight) != 0 && dx > 0 && dy > 0)
				path.AddArc(rc.Right - dx, rc.Top, dx, dy, 270, 90);
			else
				path.AddLine(rc.Right, rc.Top, rc.Right, rc.Top);
			if ((corners & RoundedCornerFlags.BottomRight) != 0 && dx > 0 && dy > 0)
				path.AddArc(rc.Right - dx, rc.Bottom - dy, dx, dy, 0, 90);
			else
				path.AddLine(rc.Right, rc.Bottom, rc.Right, rc.Bottom);
			if ((corners & RoundedCornerFlags.BottomLeft) != 0 && dx > 0 && dy > 0)
				path.AddArc(rc.Left, rc.Bottom - dy, dx, dy, 90, 90);
			else
				path.AddLine(rc.Left, rc.Bottom, rc.Left, rc.Bottom);
			path.CloseFigure();
			return path;
		}

		#endregion
	}
}
