/*
 * Draws the pieces of button-like input controls (arrow glyphs, raised, flat and sunken frames,
 * checker fills, positioned or tiled images, captions and small plus, minus and cross marks) and
 * converts between the alignment enums these drawings use. It also resolves which UiStyle, font
 * and colours apply to a control in a given draw state. Routines that change border settings first
 * clone the caller's UiStyle, set colour, width and style on the clone, draw it through a
 * Shared.Drawing instance and dispose it, so the caller's style is left untouched. Brushes, pens
 * and fonts are borrowed from a GDIObjectCache, usually DefaultGdiCache, and handed back with the
 * matching Release call.
 */
namespace DataDynamics.SharpUI.Input
{
	internal sealed partial class ButtonPainter {
		/// <summary>
		/// Shared cache created by the static constructor. DrawArrowGlyph, GetEffectiveFont and
		/// DrawBorderWithDefaultColor always use it, DrawScrollArrow falls back to it when passed
		/// null, and the parameterless renderer constructors take it.
		/// </summary>
		internal static DataDynamics.InternalClasses.GDIObjectCache DefaultGdiCache;
		/// <summary>
		/// Properties that ResetUnsavedProperties resets one by one when their bit is clear in a
		/// style's save flags. ForeColor and BackColor are not in the list because that method
		/// resets them through their own methods.
		/// </summary>
		private static readonly DataDynamics.Shared.StyleProperties[] ResettableProperties = new DataDynamics.Shared.StyleProperties[]{
			DataDynamics.Shared.StyleProperties.BorderColor,
			DataDynamics.Shared.StyleProperties.TextTrimming,
			DataDynamics.Shared.StyleProperties.BorderBottomColor,
			DataDynamics.Shared.StyleProperties.BorderRightColor,
			DataDynamics.Shared.StyleProperties.BorderTopColor,
			DataDynamics.Shared.StyleProperties.BorderLeftStyle,
			DataDynamics.Shared.StyleProperties.BorderBottomStyle,
			DataDynamics.Shared.StyleProperties.BorderRightStyle,
			DataDynamics.Shared.StyleProperties.BorderTopStyle,
			DataDynamics.Shared.StyleProperties.Underline,
			DataDynamics.Shared.StyleProperties.Strikeout,
			DataDynamics.Shared.StyleProperties.SizeInPoints,
			DataDynamics.Shared.StyleProperties.Size,
			DataDynamics.Shared.StyleProperties.Italic,
			DataDynamics.Shared.StyleProperties.Name,
			DataDynamics.Shared.StyleProperties.GdiCharSet,
			DataDynamics.Shared.StyleProperties.Bold,
			DataDynamics.Shared.StyleProperties.ShadowColor,
			DataDynamics.Shared.StyleProperties.TextEffect,
			DataDynamics.Shared.StyleProperties.BackOptions,
			DataDynamics.Shared.StyleProperties.UseTransparency,
			DataDynamics.Shared.StyleProperties.NameOrCharSet,
			DataDynamics.Shared.StyleProperties.WordWrap,
			DataDynamics.Shared.StyleProperties.TextAlignment,
			DataDynamics.Shared.StyleProperties.ForeColorEmpty,
			DataDynamics.Shared.StyleProperties.BackColorEmpty,
			DataDynamics.Shared.StyleProperties.TypeAndEffect,
			DataDynamics.Shared.StyleProperties.FontName,
			DataDynamics.Shared.StyleProperties.Shadow,
			DataDynamics.Shared.StyleProperties.BorderWidth,
			DataDynamics.Shared.StyleProperties.Alignment,
			DataDynamics.Shared.StyleProperties.Color2,
			DataDynamics.Shared.StyleProperties.Tag,
			DataDynamics.Shared.StyleProperties.Image,
			DataDynamics.Shared.StyleProperties.ImageAlignment,
			DataDynamics.Shared.StyleProperties.BackgroundAlignment,
			DataDynamics.Shared.StyleProperties.BackgroundTransparentColor,
			DataDynamics.Shared.StyleProperties.CustomFormat,
			DataDynamics.Shared.StyleProperties.FormatType,
			DataDynamics.Shared.StyleProperties.Format,
			DataDynamics.Shared.StyleProperties.FormatInfo,
			DataDynamics.Shared.StyleProperties.CustomCaption
		};
		static ButtonPainter(){
			DefaultGdiCache = new DataDynamics.InternalClasses.GDIObjectCache();
		}
		/// <summary>
		/// Paints background, then border, then the arrow. The arrow comes last so the fill cannot
		/// cover it. The face takes its colours from style, and the arrow is 7 by 4 in arrowColor.
		/// </summary>
		internal static void DrawArrowButtonFace(System.Drawing.Graphics g, System.Drawing.Rectangle rc, ArrowGlyph arrowGlyph, System.Drawing.Color backColor, System.Drawing.Color arrowColor, System.Drawing.Color borderColor, DataDynamics.Shared.UiStyle style){
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing();
			drawing.DrawBackground(g, style, rc);
			drawing.DrawBorders(g, style, rc);
			ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, arrowColor);
		}
		/// <summary>
		/// Picks the look by state. Focused gives the styled flat face, Disabled gives an engraved
		/// arrow on a raised face, and any other state gives a raised face with the arrow one pixel
		/// up and left of centre.
		/// </summary>
		internal static void DrawArrowButtonByState(System.Drawing.Graphics g, System.Drawing.Rectangle rc, ArrowGlyph arrowGlyph, System.Drawing.Color backColor, System.Drawing.Color arrowColor, DrawState drawState, DataDynamics.Shared.UiStyle style){
			if (drawState == DrawState.Focused)
			{
				System.Drawing.Color borderColor = ColorHelper.GetBorderColor(backColor);
				ButtonPainter.DrawArrowButtonFace(g, rc, arrowGlyph, backColor, arrowColor, borderColor, style);
				return;
			}
			else
			{
				if (drawState == DrawState.Disabled)
				{
					// Disabled look: a white arrow at the centre, then the same arrow one pixel up
					// and left in the derived border colour. A white edge is left showing on the
					// lower right, so the glyph reads as engraved.
					ButtonPainter.DrawRaisedFace(g, rc, backColor, style);
					ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, System.Drawing.Color.White);
					rc.Y -= 1;
					rc.X -= 1;
					ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, ColorHelper.GetBorderColor(backColor));
					return;
				}
				ButtonPainter.DrawRaisedFace(g, rc, backColor, style);
				// Offset(-1, -1) moves the whole rectangle, so the arrow's centre shifts too. For
				// a 17 by 17 button at 0,0 the centre moves from 8,8 to 7,7.
				rc.Offset(-1, -1);
				ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, arrowColor);
				return;
			}
		}
		/// <summary>
		/// Draws a one-pixel two-tone frame filled with backColor. Normal and Hot put the light
		/// colour top-left and the dark colour bottom-right. Focused swaps them and nudges the
		/// arrow down and right so the button looks pressed. Any other state draws nothing.
		/// </summary>
		internal static void DrawArrowButtonHighlighted(System.Drawing.Graphics g, System.Drawing.Rectangle rc, ArrowGlyph arrowGlyph, System.Drawing.Color backColor, System.Drawing.Color arrowColor, DrawState drawState, DataDynamics.Shared.UiStyle style){
			switch (drawState)
			{
			case DrawState.Disabled:
			{
				// Disabled keeps the Normal frame but engraves the arrow the same way
				// DrawArrowButtonByState does.
				System.Drawing.Color lightColor = System.Windows.Forms.ControlPaint.LightLight(backColor);
				System.Drawing.Color darkColor = ColorHelper.GetBorderColor(backColor);
				ButtonPainter.DrawTwoToneBorder(g, rc, backColor, lightColor, darkColor, style);
				ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, System.Drawing.Color.White);
				rc.Y -= 1;
				rc.X -= 1;
				ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, ColorHelper.GetBorderColor(backColor));
				return;
			}
			case DrawState.Normal:
			case DrawState.Hot:
			{
				System.Drawing.Color lightColor = System.Windows.Forms.ControlPaint.LightLight(backColor);
				System.Drawing.Color darkColor = ColorHelper.GetBorderColor(backColor);
				ButtonPainter.DrawTwoToneBorder(g, rc, backColor, lightColor, darkColor, style);
				ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, arrowColor);
				return;
			}
			case DrawState.Focused:
			{
				System.Drawing.Color darkColor = ColorHelper.GetBorderColor(backColor);
				System.Drawing.Color lightColor = System.Windows.Forms.ControlPaint.LightLight(backColor);
				// The dark colour is passed as the top-left colour here, the reverse of the Normal
				// branch, which makes the frame read as sunken.
				ButtonPainter.DrawTwoToneBorder(g, rc, backColor, darkColor, lightColor, style);
				// The arrow moves one pixel down and right, matching the pressed frame. In a 17 by
				// 17 button the centre moves from 8,8 to 9,9.
				rc.Offset(1, 1);
				ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, arrowGlyph, arrowColor);
				return;
			}
			default:
				return;
			}
		}
		/// <summary>
		/// Fills rc with a 2 by 2 checker tiled by a TextureBrush: color1 at (0,0) and (1,1),
		/// color2 at (1,0) and (0,1). An alphaLevel other than 255 replaces the alpha of both
		/// colours, so 128 gives a half-transparent checker. At 255 each colour keeps its own
		/// alpha.
		/// </summary>
		internal static void FillPatternRectangle(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color color1, System.Drawing.Color color2, int alphaLevel){
			System.Drawing.Bitmap pattern = new System.Drawing.Bitmap(2, 2);
			if (alphaLevel != 255)
			{
				color1 = System.Drawing.Color.FromArgb(alphaLevel, (int)color1.R, (int)color1.G, (int)color1.B);
				color2 = System.Drawing.Color.FromArgb(alphaLevel, (int)color2.R, (int)color2.G, (int)color2.B);
			}
			pattern.SetPixel(0, 0, color1);
			pattern.SetPixel(1, 1, color1);
			pattern.SetPixel(1, 0, color2);
			pattern.SetPixel(0, 1, color2);
			System.Drawing.TextureBrush brush = new System.Drawing.TextureBrush(pattern);
			g.FillRectangle(brush, rc);
			brush.Dispose();
			pattern.Dispose();
		}
		/// <summary>
		/// Fills a triangle pointing as the glyph says, centred in rc: width across its base and
		/// height from the base to the tip. An arrow 7 by 4 in a 17 by 17 button spans x 5 to 11
		/// and y 6 to 9 pointing down. ArrowGlyph.None draws nothing.
		/// </summary>
		internal static void DrawArrowGlyph(System.Drawing.Graphics g, System.Drawing.Rectangle rc, int width, int height, ArrowGlyph arrowGlyph, System.Drawing.Color color){
			// The centre pixel rounds down for even sizes: a 16-pixel-wide rect at x 0 gives cx 7,
			// while a 17-pixel one gives 8.
			int cx = rc.Left + (rc.Width - 1) / 2;
			int cy = rc.Top + (rc.Height - 1) / 2;
			// half is the half-base. The base runs from cx - half to cx + half, so an odd width
			// such as 7 covers exactly 7 pixels, and an even width such as 6 covers the same 7.
			int half = width / 2;
			System.Drawing.Point[] points;
			switch (arrowGlyph)
			{
			case ArrowGlyph.Up:
				// The base sits at cy + height/2 and the tip height - 1 rows above it, so the
				// glyph spans exactly height rows. With height 4 and cy 8 the base is row 10 and
				// the tip row 7.
				points = new System.Drawing.Point[] { new System.Drawing.Point(cx - half, cy + height / 2), new System.Drawing.Point(cx + half, cy + height / 2), new System.Drawing.Point(cx, cy + height / 2 - (height - 1)) };
				break;
			case ArrowGlyph.Down:
				points = new System.Drawing.Point[] { new System.Drawing.Point(cx - half, cy - height / 2), new System.Drawing.Point(cx + half, cy - height / 2), new System.Drawing.Point(cx, cy - height / 2 + (height - 1)) };
				break;
			case ArrowGlyph.Left:
				// Left and Right swap the axes. The base is a vertical line at cx + height/2 or cx
				// - height/2, and the tip lies height - 1 columns further in the direction the
				// arrow points.
				points = new System.Drawing.Point[] { new System.Drawing.Point(cx + height / 2, cy - half), new System.Drawing.Point(cx + height / 2, cy + half), new System.Drawing.Point(cx + height / 2 - (height - 1), cy) };
				break;
			case ArrowGlyph.Right:
				points = new System.Drawing.Point[] { new System.Drawing.Point(cx - height / 2, cy - half), new System.Drawing.Point(cx - height / 2, cy + half), new System.Drawing.Point(cx - height / 2 + (height - 1), cy) };
				break;
			default:
				return;
			}
			// The polygon is filled and then outlined with a one-pixel pen of the same colour, so
			// the edge pixels are painted as well as the interior.
			System.Drawing.SolidBrush brush = ButtonPainter.DefaultGdiCache.GetSolidBrush(color);
			g.FillPolygon(brush, points);
			System.Drawing.Pen pen = ButtonPainter.DefaultGdiCache.GetPen(color, 1);
			g.DrawPolygon(pen, points);
			ButtonPainter.DefaultGdiCache.ReleasePen(pen);
			ButtonPainter.DefaultGdiCache.ReleaseSolidBrush(brush);
		}
		/// <summary>
		/// The same glyph at 5 by 3. The backColor argument is the arrow's fill. In a 17 by 17 rect
		/// a down arrow covers x 6 to 10 and y 7 to 9.
		/// </summary>
		internal static void DrawSmallArrow(System.Drawing.Graphics g, System.Drawing.Rectangle rc, ArrowGlyph arrowGlyph, System.Drawing.Color backColor){
			ButtonPainter.DrawArrowGlyph(g, rc, 5, 3, arrowGlyph, backColor);
		}
		/// <summary>
		/// The Normal look of DrawRaisedFaceByState.
		/// </summary>
		internal static void DrawRaisedFace(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color backColor, DataDynamics.Shared.UiStyle style){
			ButtonPainter.DrawRaisedFaceByState(g, rc, backColor, DrawState.Normal, style);
		}
		/// <summary>
		/// Builds a 3D face from two frames drawn on the same rc: first a two-pixel frame with the
		/// fill, then a one-pixel frame whose colours show where the two overlap. When not focused
		/// this is backColor and dark-dark over light-light and shadow, which looks raised. When
		/// Focused it is shadow and light-light over dark-dark and backColor, which looks pressed.
		/// </summary>
		internal static void DrawRaisedFaceByState(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color backColor, DrawState drawState, DataDynamics.Shared.UiStyle style){
			// All three shades derive from backColor through ControlPaint. shadowColor is a
			// softened dark (Light of Dark), and darkDarkColor is the deepest shade.
			System.Drawing.Color lightLightColor = System.Windows.Forms.ControlPaint.LightLight(backColor);
			System.Drawing.Color shadowColor = System.Windows.Forms.ControlPaint.Light(System.Windows.Forms.ControlPaint.Dark(backColor));
			System.Drawing.Color darkDarkColor = System.Windows.Forms.ControlPaint.DarkDark(backColor);
			if (drawState != DrawState.Focused)
			{
				ButtonPainter.DrawTwoToneBorderWithWidth(g, rc, 2, backColor, lightLightColor, shadowColor, style);
				// Color.Empty makes DrawTwoToneBorderWithWidth skip the fill, so this pass only
				// adds the one-pixel frame over the first.
				ButtonPainter.DrawTwoToneBorder(g, rc, System.Drawing.Color.Empty, backColor, darkDarkColor, style);
				return;
			}
			else
			{
				ButtonPainter.DrawTwoToneBorderWithWidth(g, rc, 2, backColor, darkDarkColor, backColor, style);
				ButtonPainter.DrawTwoToneBorder(g, rc, backColor, shadowColor, lightLightColor, style);
				return;
			}
		}
		/// <summary>
		/// The Normal look of DrawFlatFaceByState.
		/// </summary>
		internal static void DrawFlatFace(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color backColor, DataDynamics.Shared.UiStyle style){
			ButtonPainter.DrawFlatFaceByState(g, rc, backColor, DrawState.Normal, style);
		}
		/// <summary>
		/// A single one-pixel frame with a backColor fill. It uses light-light top-left and shadow
		/// bottom-right when not focused, and the swapped pair when Focused.
		/// </summary>
		internal static void DrawFlatFaceByState(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color backColor, DrawState drawState, DataDynamics.Shared.UiStyle style){
			System.Drawing.Color lightLightColor = System.Windows.Forms.ControlPaint.LightLight(backColor);
			System.Drawing.Color shadowColor = System.Windows.Forms.ControlPaint.Light(System.Windows.Forms.ControlPaint.Dark(backColor));
			if (drawState != DrawState.Focused)
			{
				ButtonPainter.DrawTwoToneBorder(g, rc, backColor, lightLightColor, shadowColor, style);
				return;
			}
			else
			{
				ButtonPainter.DrawTwoToneBorder(g, rc, backColor, shadowColor, lightLightColor, style);
				return;
			}
		}
		/// <summary>
		/// A one-pixel version of DrawBorderWithWidth.
		/// </summary>
		internal static void DrawSingleBorder(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color backColor, System.Drawing.Color borderColor, DataDynamics.Shared.UiStyle style){
			ButtonPainter.DrawBorderWithWidth(g, rc, 1, backColor, borderColor, style);
		}
		/// <summary>
		/// Draws a Single border of borderWidth in borderColor using a clone of style. backColor
		/// only decides whether the background is drawn: Color.Empty skips it, and any other value
		/// draws the style's own background settings.
		/// </summary>
		internal static void DrawBorderWithWidth(System.Drawing.Graphics g, System.Drawing.Rectangle rc, int borderWidth, System.Drawing.Color backColor, System.Drawing.Color borderColor, DataDynamics.Shared.UiStyle style){
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing();
			// The clone carries the changed border settings so the caller's style is not altered.
			// It is disposed at the end.
			DataDynamics.Shared.UiStyle borderStyle = style.Clone() as DataDynamics.Shared.UiStyle;
			if (backColor != System.Drawing.Color.Empty)
			{
				drawing.DrawBackground(g, borderStyle, rc);
			}
			borderStyle.Border.Color = borderColor;
			borderStyle.Border.Width = (short)borderWidth;
			borderStyle.Border.Style = DataDynamics.Shared.BorderStyle.Single;
			drawing.DrawBorders(g, borderStyle, rc);
			((DataDynamics.Shared.DisposableObject)borderStyle).Dispose();
		}
		/// <summary>
		/// A one-pixel version of DrawTwoToneBorderWithWidth.
		/// </summary>
		internal static void DrawTwoToneBorder(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color backColor, System.Drawing.Color upColor, System.Drawing.Color bottomColor, DataDynamics.Shared.UiStyle style){
			ButtonPainter.DrawTwoToneBorderWithWidth(g, rc, 1, backColor, upColor, bottomColor, style);
		}
		/// <summary>
		/// upColor goes to the general Border colour and bottomColor overrides only BorderBottom
		/// and BorderRight, so top and left, which are not set separately, follow Border. A
		/// non-empty backColor becomes a solid fill drawn before the frame. Color.Empty leaves the
		/// background alone so the call only adds a frame.
		/// </summary>
		internal static void DrawTwoToneBorderWithWidth(System.Drawing.Graphics g, System.Drawing.Rectangle rc, int borderWidth, System.Drawing.Color backColor, System.Drawing.Color upColor, System.Drawing.Color bottomColor, DataDynamics.Shared.UiStyle style){
			DataDynamics.Shared.UiStyle borderStyle = style.Clone() as DataDynamics.Shared.UiStyle;
			borderStyle.Border.Color = upColor;
			borderStyle.Border.Width = (short)borderWidth;
			borderStyle.Border.Style = DataDynamics.Shared.BorderStyle.Single;
			borderStyle.BorderBottom.Color = bottomColor;
			borderStyle.BorderRight.Color = bottomColor;
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing();
			if (backColor != System.Drawing.Color.Empty)
			{
				borderStyle.BackColor = backColor;
				borderStyle.BackOptions.Style = DataDynamics.Shared.FillStyle.Solid;
				drawing.DrawBackground(g, borderStyle, rc);
			}
			// Borders are drawn after the background so the fill cannot cover them.
			drawing.DrawBorders(g, borderStyle, rc);
			((DataDynamics.Shared.DisposableObject)borderStyle).Dispose();
		}
		/// <summary>
		/// Paints the same two passes as the Focused branch of DrawRaisedFaceByState: a two-pixel
		/// dark-dark and backColor frame with fill, then a one-pixel shadow and light-light frame.
		/// </summary>
		internal static void DrawBevelRaised(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color backColor, DataDynamics.Shared.UiStyle style){
			System.Drawing.Color lightLightColor = System.Windows.Forms.ControlPaint.LightLight(backColor);
			System.Drawing.Color shadowColor = System.Windows.Forms.ControlPaint.Light(System.Windows.Forms.ControlPaint.Dark(backColor));
			System.Drawing.Color darkDarkColor = System.Windows.Forms.ControlPaint.DarkDark(backColor);
			ButtonPainter.DrawTwoToneBorderWithWidth(g, rc, 2, backColor, darkDarkColor, backColor, style);
			ButtonPainter.DrawTwoToneBorder(g, rc, backColor, shadowColor, lightLightColor, style);
		}
		/// <summary>
		/// The same two passes as DrawBevelRaised, but the shades derive from borderColor and the
		/// wide frame's lower-right edge is borderColor itself. DrawSunkenBorder calls it with
		/// Color.Empty so that only the frames are drawn and the fill comes afterwards.
		/// </summary>
		internal static void DrawBevelFromBorder(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color backColor, System.Drawing.Color borderColor, DataDynamics.Shared.UiStyle style){
			System.Drawing.Color lightLightColor = System.Windows.Forms.ControlPaint.LightLight(borderColor);
			System.Drawing.Color shadowColor = System.Windows.Forms.ControlPaint.Light(System.Windows.Forms.ControlPaint.Dark(borderColor));
			System.Drawing.Color darkDarkColor = System.Windows.Forms.ControlPaint.DarkDark(borderColor);
			ButtonPainter.DrawTwoToneBorderWithWidth(g, rc, 2, backColor, darkDarkColor, borderColor, style);
			ButtonPainter.DrawTwoToneBorder(g, rc, backColor, shadowColor, lightLightColor, style);
		}
		/// <summary>
		/// Draws with the shared DefaultGdiCache.
		/// </summary>
		internal static void DrawDownTriangle(System.Drawing.Graphics g, System.Drawing.Rectangle rect, System.Drawing.Color backColor, System.Drawing.Color foreColor, System.Drawing.Color borderColor, DataDynamics.Shared.UiStyle style){
			ButtonPainter.DrawTriangleWithCache(g, rect, backColor, foreColor, borderColor, ButtonPainter.DefaultGdiCache, style);
		}
		/// <summary>
		/// Paints background, then glyph, then frame: a solid backColor fill, a small triangle in
		/// foreColor, and a one-pixel Single border in borderColor on top.
		/// </summary>
		internal static void DrawTriangleWithCache(System.Drawing.Graphics g, System.Drawing.Rectangle rect, System.Drawing.Color backColor, System.Drawing.Color foreColor, System.Drawing.Color borderColor, DataDynamics.InternalClasses.GDIObjectCache gdiCashe, DataDynamics.Shared.UiStyle style){
			System.Drawing.SolidBrush brush = gdiCashe.GetSolidBrush(foreColor);
			// The triangle has a fixed size and its base is on top. For a 16 by 16 rect at 0,0 the
			// centre is 8,8 and the points are (6,7), (11,7) and (8,10).
			System.Drawing.Point center = new System.Drawing.Point(rect.Left + rect.Width / 2, rect.Top + rect.Height / 2);
			System.Drawing.Point[] triangle = new System.Drawing.Point[]{new System.Drawing.Point(center.X - 2, center.Y - 1), new System.Drawing.Point(center.X + 3, center.Y - 1), new System.Drawing.Point(center.X, center.Y + 2)};
			DataDynamics.Shared.UiStyle buttonStyle = style.Clone() as DataDynamics.Shared.UiStyle;
			buttonStyle.Border.Width = 1;
			buttonStyle.Border.Style = DataDynamics.Shared.BorderStyle.Single;
			buttonStyle.Border.Color = borderColor;
			buttonStyle.BackColor = backColor;
			buttonStyle.BackOptions.Style = DataDynamics.Shared.FillStyle.Solid;
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing();
			drawing.DrawBackground(g, buttonStyle, rect);
			g.FillPolygon(brush, triangle);
			gdiCashe.ReleaseSolidBrush(brush);
			drawing.DrawBorders(g, buttonStyle, rect);
			((DataDynamics.Shared.DisposableObject)buttonStyle).Dispose();
		}
		/// <summary>
		/// Fills a small arrow in color about rect's centre. It points down for ScrollButton.Down
		/// and up for any other value.
		/// </summary>
		internal static void DrawScrollArrow(System.Drawing.Graphics g, System.Drawing.Rectangle rect, System.Drawing.Color color, System.Windows.Forms.ScrollButton sb, DataDynamics.InternalClasses.GDIObjectCache gdiCashe){
			if (gdiCashe == null)
			{
				gdiCashe = ButtonPainter.DefaultGdiCache;
			}
			System.Drawing.SolidBrush brush = gdiCashe.GetSolidBrush(color);
			System.Drawing.Point center = new System.Drawing.Point(rect.Left + rect.Width / 2, rect.Top + rect.Height / 2);
			rect.Width -= 1;
			if (sb == System.Windows.Forms.ScrollButton.Down)
			{
				rect.Height -= 1;
			}
			System.Drawing.Point[] arrow;
			if (sb == System.Windows.Forms.ScrollButton.Down)
			{
				// The down arrow has its base from (cx-1, cy-1) to (cx+2, cy-1) and its tip at
				// (cx, cy+1). The up arrow is larger, with its base from (cx-2, cy+2) to (cx+3,
				// cy+2) and its tip at (cx, cy-1).
				arrow = new System.Drawing.Point[]{new System.Drawing.Point(center.X - 1, center.Y - 1), new System.Drawing.Point(center.X + 2, center.Y - 1), new System.Drawing.Point(center.X, center.Y + 1)};
			}
			else
			{
				arrow = new System.Drawing.Point[]{new System.Drawing.Point(center.X - 2, center.Y + 2), new System.Drawing.Point(center.X + 3, center.Y + 2), new System.Drawing.Point(center.X, center.Y - 1)};
			}
			g.FillPolygon(brush, arrow);
			gdiCashe.ReleaseSolidBrush(brush);
		}
		/// <summary>
		/// Draws the style's CustomFormat string as a caption in rc. When that string is null or
		/// empty, a 7 by 4 down arrow in the style's fore colour is drawn instead.
		/// </summary>
		internal static void DrawCustomText(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, System.Drawing.Font defaultFont, DataDynamics.InternalClasses.GDIObjectCache gdiCache){
			string text = style.TextFormat.CustomFormat == null ? string.Empty : style.TextFormat.CustomFormat;
			if (text.Length == 0)
			{
				ButtonPainter.DrawArrowGlyph(g, rc, 7, 4, ArrowGlyph.Down, style.ForeColor);
				return;
			}
			System.Drawing.SolidBrush brush = gdiCache.GetSolidBrush(style.ForeColor);
			DataDynamics.InternalClasses.FontRef fontRef = gdiCache.GetFont(style.FontData);
			// Fonts are tried in order: the cached font for style.FontData, then defaultFont, then
			// Control.DefaultFont.
			System.Drawing.Font font = (fontRef == null) ? ((defaultFont == null) ? System.Windows.Forms.Control.DefaultFont : defaultFont) : fontRef.Font;
			// With no control, CreateStringFormat makes no text box multiline check and adds no
			// right-to-left flag, so wrapping follows only the style's WordWrap.
			System.Drawing.StringFormat format = ButtonPainter.CreateStringFormat(style, null);
			g.DrawString(text, font, brush, (System.Drawing.RectangleF)rc, format);
			gdiCache.ReleaseFont(fontRef);
			gdiCache.ReleaseSolidBrush(brush);
		}
		/// <summary>
		/// Copies the style's back colour, fore colour and horizontal text alignment onto a
		/// WinForms TextBox.
		/// </summary>
		internal static void ApplyTextBoxStyle(System.Windows.Forms.TextBox textBox, DataDynamics.Shared.UiStyle style){
			System.Drawing.Color color = style.BackColor;
			// The back colour is applied unless it has alpha 0 with red, green and blue all 255,
			// which is the ARGB value of Color.Transparent. Any other colour is applied,
			// Color.Empty (all zero) included.
			if ((color.A != 0) || (color.B != 255) || (color.G != 255) || (color.R != 255))
			{
				((System.Windows.Forms.Control)textBox).BackColor = color;
			}
			// A disabled box with no style back colour gets SystemColors.Window, overriding
			// whatever the previous step set.
			if ((!((System.Windows.Forms.Control)textBox).Enabled) && (style.BackColor == System.Drawing.Color.Empty))
			{
				((System.Windows.Forms.Control)textBox).BackColor = System.Drawing.SystemColors.Window;
			}
			color = style.ForeColor;
			((System.Windows.Forms.Control)textBox).ForeColor = color;
			// Only the horizontal part of TextAlignment reaches the TextBox: near, centre and far
			// become Left, Center and Right.
			System.Drawing.StringAlignment alignment = ButtonPainter.TextAlignToStringAlignment(style.TextFormat.TextAlignment);
			textBox.TextAlign = ButtonPainter.StringAlignToHorizontalAlignment(alignment);
		}
		/// <summary>
		/// Fit stretches the image to rc, Tile repeats it, and every other alignment places it at
		/// its natural size.
		/// </summary>
		internal static void DrawAlignedImage(System.Drawing.Graphics gr, System.Drawing.Image img, DataDynamics.Shared.ImageAlignment alignment, System.Drawing.Rectangle rc){
			if (alignment == DataDynamics.Shared.ImageAlignment.Fit)
			{
				ButtonPainter.DrawImageFit(gr, img, rc);
				return;
			}
			else
			{
				if (alignment == DataDynamics.Shared.ImageAlignment.Tile)
				{
					ButtonPainter.DrawImageTiled(gr, img, rc);
					return;
				}
				ButtonPainter.DrawImagePositioned(gr, img, alignment, rc);
				return;
			}
		}
		/// <summary>
		/// Stretches the whole image onto rc without keeping its aspect ratio. A null image draws
		/// nothing.
		/// </summary>
		internal static void DrawImageFit(System.Drawing.Graphics gr, System.Drawing.Image img, System.Drawing.Rectangle rc){
			if (img != null)
			{
				int width = img.Width;
				int height = img.Height;
				System.Drawing.Rectangle sourceRect = new System.Drawing.Rectangle(0, 0, width, height);
				System.Drawing.GraphicsUnit unit = System.Drawing.GraphicsUnit.Pixel;
				gr.DrawImage(img, rc, sourceRect, unit);
			}
		}
		internal static void DrawImagePositioned(System.Drawing.Graphics gr, System.Drawing.Image img, DataDynamics.Shared.ImageAlignment alignment, System.Drawing.Rectangle rc){
			if (img == null)
			{
				return;
			}
			// Clip and PageScale are saved here and restored in finally, so the caller's Graphics
			// state survives even if DrawImage throws.
			System.Drawing.Region oldClip = gr.Clip;
			float oldPageScale = gr.PageScale;
			try
			{
				// The new clip is rc intersected with the old clip, so an image larger than rc
				// cannot spill outside it or outside the caller's clip.
				System.Drawing.Region clip = new System.Drawing.Region(rc);
				clip.Intersect(oldClip);
				gr.Clip = clip;
				int rectWidth = rc.Width;
				int rectHeight = rc.Height;
				int imageWidth = img.Width;
				int imageHeight = img.Height;
				int x = rc.X;
				int y = rc.Y;
				// x and y start at rc's top-left, and each case moves only the coordinates its
				// alignment needs, so TopLeft and unlisted values stay at the corner. Centring
				// uses integer halves: a 20-pixel image in a 50-pixel rect at x 10 lands at 10 +
				// 15 = 25. A wider image gets a negative offset and is clipped on both sides.
				switch (alignment)
				{
				case DataDynamics.Shared.ImageAlignment.TopCenter:
					x = rc.X + (rectWidth - imageWidth) / 2;
					break;
				case DataDynamics.Shared.ImageAlignment.TopRight:
					x = rc.Right - imageWidth;
					break;
				case DataDynamics.Shared.ImageAlignment.MiddleLeft:
					y = rc.Y + (rectHeight - imageHeight) / 2;
					break;
				case DataDynamics.Shared.ImageAlignment.MiddleCenter:
					y = rc.Y + (rectHeight - imageHeight) / 2;
					x = rc.X + (rectWidth - imageWidth) / 2;
					break;
				case DataDynamics.Shared.ImageAlignment.MiddleRight:
					y = rc.Y + (rectHeight - imageHeight) / 2;
					x = rc.Right - imageWidth;
					break;
				case DataDynamics.Shared.ImageAlignment.BottomLeft:
					y = rc.Bottom - imageHeight;
					break;
				case DataDynamics.Shared.ImageAlignment.BottomCenter:
					y = rc.Bottom - imageHeight;
					x = rc.X + (rectWidth - imageWidth) / 2;
					break;
				case DataDynamics.Shared.ImageAlignment.BottomRight:
					y = rc.Bottom - imageHeight;
					x = rc.Right - imageWidth;
					break;
				}
				gr.DrawImage(img, x, y, imageWidth, imageHeight);
			}
			finally
			{
				gr.PageScale = oldPageScale;
				gr.Clip = oldClip;
			}
		}
		/// <summary>
		/// Repeats the image from rc's top-left in steps of its own size while a tile still starts
		/// inside rc, and the clip cuts the partial tiles. A 16-pixel-wide image across a 40-pixel
		/// rect at x 0 is drawn at x 0, 16 and 32.
		/// </summary>
		internal static void DrawImageTiled(System.Drawing.Graphics gr, System.Drawing.Image img, System.Drawing.Rectangle rc){
			if (img != null)
			{
				int width = img.Width;
				int height = img.Height;
				int right = rc.Right - 1;
				int bottom = rc.Bottom - 1;
				System.Drawing.Region oldClip = gr.Clip;
				try
				{
					System.Drawing.Region clip = new System.Drawing.Region(rc);
					clip.Intersect(oldClip);
					gr.Clip = clip;
					for (int x = rc.X; x <= right; x += width)
					{
						for (int y = rc.Y; y <= bottom; y += height)
						{
							gr.DrawImage(img, x, y, width, height);
						}
					}
				}
				finally
				{
					gr.Clip = oldClip;
				}
			}
		}
		/// <summary>
		/// ResolveControlStyle with PartFlags.None.
		/// </summary>
		internal static DataDynamics.Shared.UiStyle GetControlStyle(UiControlStyle sheet, DrawState drawState, UiControlBase control, bool ignoreSystem){
			return ButtonPainter.ResolveControlStyle(sheet, drawState, control, ignoreSystem, PartFlags.None);
		}
		/// <summary>
		/// A named style in the control's style manager takes precedence for drawState. Otherwise
		/// the sheet's resolved style for that state is returned, and any state other than Hot,
		/// Disabled and Focused falls back to ResolvedNormal.
		/// </summary>
		internal static DataDynamics.Shared.UiStyle ResolveControlStyle(UiControlStyle sheet, DrawState drawState, UiControlBase control, bool ignoreSystem, PartFlags canBeNull){
			// designer is null only when control is null, and then no style manager is consulted.
			IStyleDesigner designer = control;
			DataDynamics.Shared.UiStyleManager styleManager = designer == null ? null : designer.ControlStyles.StyleManager;
			// The manager is queried only when the sheet holds a style name for this state.
			if (!sheet.IsStyleNameEmpty(drawState) && (styleManager != null))
			{
				try
				{
					// A NullReferenceException during the named lookup is swallowed, and the code
					// falls through to the sheet's own state styles.
					DataDynamics.Shared.UiStyle namedStyle = styleManager[sheet.GetStyleName(drawState)];
					if (namedStyle != null)
					{
						return namedStyle.ResolvedStyle;
					}
				}
				catch (System.NullReferenceException)
				{
				}
			}
			switch (drawState)
			{
			case DrawState.Hot:
				return sheet.ResolvedHot;
			case DrawState.Disabled:
				return sheet.ResolvedDisabled;
			case DrawState.Focused:
				return sheet.ResolvedFocused;
			default:
				return sheet.ResolvedNormal;
			}
		}
		/// <summary>
		/// A null-tolerant dispose for styles returned by GetControlStyle and its relatives.
		/// DrawScrollBar calls it after each part it draws.
		/// </summary>
		internal static void DisposeStyle(DataDynamics.Shared.UiStyle style){
			if (style != null)
			{
				((DataDynamics.Shared.DisposableObject)style).Dispose();
			}
		}
		/// <summary>
		/// Fills fd from Control.DefaultFont.
		/// </summary>
		internal static void SetDefaultFont(DataDynamics.Shared.FontData fd){
			ButtonPainter.CopyFontToFontData(fd, System.Windows.Forms.Control.DefaultFont);
		}
		/// <summary>
		/// Copies every attribute that CreateFontFromData reads back: name, point size, the four
		/// style flags and the GDI character set.
		/// </summary>
		internal static void CopyFontToFontData(DataDynamics.Shared.FontData fd, System.Drawing.Font f){
			fd.Name = f.Name;
			fd.SizeInPoints = f.SizeInPoints;
			fd.Bold = f.Bold;
			fd.Italic = f.Italic;
			fd.Underline = f.Underline;
			fd.Strikeout = f.Strikeout;
			fd.GdiCharSet = f.GdiCharSet;
		}
		/// <summary>
		/// Name, size and character set are written only when they differ between oldFont and
		/// newFont. Each style flag is written when it differs or when newFont has it on, so a flag
		/// that is off in both fonts keeps whatever fd already holds.
		/// </summary>
		internal static void UpdateFontData(DataDynamics.Shared.FontData fd, System.Drawing.Font newFont, System.Drawing.Font oldFont){
			if (newFont.Name != oldFont.Name)
			{
				fd.Name = newFont.Name;
			}
			if (newFont.SizeInPoints != oldFont.SizeInPoints)
			{
				fd.SizeInPoints = newFont.SizeInPoints;
			}
			if ((newFont.Bold != oldFont.Bold) || (newFont.Bold))
			{
				fd.Bold = newFont.Bold;
			}
			if ((newFont.Italic != oldFont.Italic) || (newFont.Italic))
			{
				fd.Italic = newFont.Italic;
			}
			if ((newFont.Underline != oldFont.Underline) || (newFont.Underline))
			{
				fd.Underline = newFont.Underline;
			}
			if ((newFont.Strikeout != oldFont.Strikeout) || (newFont.Strikeout))
			{
				fd.Strikeout = newFont.Strikeout;
			}
			if (newFont.GdiCharSet != oldFont.GdiCharSet)
			{
				fd.GdiCharSet = newFont.GdiCharSet;
			}
		}
		/// <summary>
		/// Takes only the horizontal part: centre columns give Center, right columns give Far, and
		/// left columns or any other value give Near.
		/// </summary>
		internal static System.Drawing.StringAlignment ImageAlignToStringAlignment(DataDynamics.Shared.ImageAlignment imageAlign){
			switch (imageAlign)
			{
			case DataDynamics.Shared.ImageAlignment.TopCenter:
			case DataDynamics.Shared.ImageAlignment.MiddleCenter:
			case DataDynamics.Shared.ImageAlignment.BottomCenter:
				return System.Drawing.StringAlignment.Center;
			case DataDynamics.Shared.ImageAlignment.TopRight:
			case DataDynamics.Shared.ImageAlignment.MiddleRight:
			case DataDynamics.Shared.ImageAlignment.BottomRight:
				return System.Drawing.StringAlignment.Far;
			default:
				return System.Drawing.StringAlignment.Near;
			}
		}
		/// <summary>
		/// Right-to-left mirrors Near and Far and leaves Center alone. Values other than
		/// RightToLeft.Yes, Inherit included, do not mirror.
		/// </summary>
		internal static System.Drawing.StringAlignment ImageAlignToStringAlignmentRtl(DataDynamics.Shared.ImageAlignment imageAlign, System.Windows.Forms.RightToLeft rtl){
			System.Drawing.StringAlignment alignment = ButtonPainter.ImageAlignToStringAlignment(imageAlign);
			if (rtl == System.Windows.Forms.RightToLeft.Yes)
			{
				if (alignment == System.Drawing.StringAlignment.Far)
				{
					return System.Drawing.StringAlignment.Near;
				}
				if (alignment == System.Drawing.StringAlignment.Near)
				{
					return System.Drawing.StringAlignment.Far;
				}
			}
			return alignment;
		}
		/// <summary>
		/// Center maps to Center, Far to Right, and Near or anything else to Left.
		/// </summary>
		internal static System.Windows.Forms.HorizontalAlignment StringAlignToHorizontalAlignment(System.Drawing.StringAlignment sa){
			if (sa == System.Drawing.StringAlignment.Center)
			{
				return System.Windows.Forms.HorizontalAlignment.Center;
			}
			else
			{
				if (sa == System.Drawing.StringAlignment.Far)
				{
					return System.Windows.Forms.HorizontalAlignment.Right;
				}
				return System.Windows.Forms.HorizontalAlignment.Left;
			}
		}
		/// <summary>
		/// Alignment names without Left or Right (Top, Middle, Bottom) are the centre column, so
		/// they map to Center.
		/// </summary>
		internal static System.Drawing.StringAlignment TextAlignToStringAlignment(DataDynamics.Shared.Alignment textAlign){
			switch (textAlign)
			{
			case DataDynamics.Shared.Alignment.Top:
			case DataDynamics.Shared.Alignment.Middle:
			case DataDynamics.Shared.Alignment.Bottom:
				return System.Drawing.StringAlignment.Center;
			case DataDynamics.Shared.Alignment.TopRight:
			case DataDynamics.Shared.Alignment.MiddleRight:
			case DataDynamics.Shared.Alignment.BottomRight:
				return System.Drawing.StringAlignment.Far;
			default:
				return System.Drawing.StringAlignment.Near;
			}
		}
		/// <summary>
		/// Mirrors Near and Far under RightToLeft.Yes, as ImageAlignToStringAlignmentRtl does.
		/// </summary>
		internal static System.Drawing.StringAlignment TextAlignToStringAlignmentRtl(DataDynamics.Shared.Alignment textAlign, System.Windows.Forms.RightToLeft rtl){
			System.Drawing.StringAlignment alignment = ButtonPainter.TextAlignToStringAlignment(textAlign);
			if (rtl == System.Windows.Forms.RightToLeft.Yes)
			{
				if (alignment == System.Drawing.StringAlignment.Far)
				{
					return System.Drawing.StringAlignment.Near;
				}
				if (alignment == System.Drawing.StringAlignment.Near)
				{
					return System.Drawing.StringAlignment.Far;
				}
			}
			return alignment;
		}
		/// <summary>
		/// Takes the vertical part: Middle rows give Center, Bottom rows give Far, and top rows or
		/// unknown values give Near.
		/// </summary>
		internal static System.Drawing.StringAlignment TextAlignToLineAlignment(DataDynamics.Shared.Alignment textAlign){
			switch (textAlign)
			{
			case DataDynamics.Shared.Alignment.MiddleLeft:
			case DataDynamics.Shared.Alignment.Middle:
			case DataDynamics.Shared.Alignment.MiddleRight:
				return System.Drawing.StringAlignment.Center;
			case DataDynamics.Shared.Alignment.BottomLeft:
			case DataDynamics.Shared.Alignment.Bottom:
			case DataDynamics.Shared.Alignment.BottomRight:
				return System.Drawing.StringAlignment.Far;
			default:
				return System.Drawing.StringAlignment.Near;
			}
		}
		/// <summary>
		/// Every result is in the top row: Left gives TopLeft, Right gives TopRight, and Center or
		/// anything else gives Top.
		/// </summary>
		internal static DataDynamics.Shared.Alignment HorizontalToTextAlignment(System.Windows.Forms.HorizontalAlignment ha, System.Windows.Forms.RightToLeft rtl){
			if (ha == System.Windows.Forms.HorizontalAlignment.Left)
			{
				return DataDynamics.Shared.Alignment.TopLeft;
			}
			else
			{
				if (ha == System.Windows.Forms.HorizontalAlignment.Right)
				{
					return DataDynamics.Shared.Alignment.TopRight;
				}
				return DataDynamics.Shared.Alignment.Top;
			}
		}
		/// <summary>
		/// The centred ContentAlignment values map to the Alignment names without Left or Right.
		/// Unknown values give TopLeft.
		/// </summary>
		internal static DataDynamics.Shared.Alignment ContentToTextAlignment(System.Drawing.ContentAlignment ca){
			switch (ca)
			{
			case System.Drawing.ContentAlignment.TopCenter:
				return DataDynamics.Shared.Alignment.Top;
			case System.Drawing.ContentAlignment.TopLeft:
				return DataDynamics.Shared.Alignment.TopLeft;
			case System.Drawing.ContentAlignment.TopRight:
				return DataDynamics.Shared.Alignment.TopRight;
			case System.Drawing.ContentAlignment.MiddleCenter:
				return DataDynamics.Shared.Alignment.Middle;
			case System.Drawing.ContentAlignment.MiddleLeft:
				return DataDynamics.Shared.Alignment.MiddleLeft;
			case System.Drawing.ContentAlignment.MiddleRight:
				return DataDynamics.Shared.Alignment.MiddleRight;
			case System.Drawing.ContentAlignment.BottomCenter:
				return DataDynamics.Shared.Alignment.Bottom;
			case System.Drawing.ContentAlignment.BottomLeft:
				return DataDynamics.Shared.Alignment.BottomLeft;
			case System.Drawing.ContentAlignment.BottomRight:
				return DataDynamics.Shared.Alignment.BottomRight;
			default:
				return DataDynamics.Shared.Alignment.TopLeft;
			}
		}
		/// <summary>
		/// A one-to-one mapping by name. Unknown values give TopLeft.
		/// </summary>
		internal static DataDynamics.Shared.ImageAlignment ContentToImageAlignment(System.Drawing.ContentAlignment ca){
			switch (ca)
			{
			case System.Drawing.ContentAlignment.TopCenter:
				return DataDynamics.Shared.ImageAlignment.TopCenter;
			case System.Drawing.ContentAlignment.TopLeft:
				return DataDynamics.Shared.ImageAlignment.TopLeft;
			case System.Drawing.ContentAlignment.TopRight:
				return DataDynamics.Shared.ImageAlignment.TopRight;
			case System.Drawing.ContentAlignment.MiddleCenter:
				return DataDynamics.Shared.ImageAlignment.MiddleCenter;
			case System.Drawing.ContentAlignment.MiddleLeft:
				return DataDynamics.Shared.ImageAlignment.MiddleLeft;
			case System.Drawing.ContentAlignment.MiddleRight:
				return DataDynamics.Shared.ImageAlignment.MiddleRight;
			case System.Drawing.ContentAlignment.BottomCenter:
				return DataDynamics.Shared.ImageAlignment.BottomCenter;
			case System.Drawing.ContentAlignment.BottomLeft:
				return DataDynamics.Shared.ImageAlignment.BottomLeft;
			case System.Drawing.ContentAlignment.BottomRight:
				return DataDynamics.Shared.ImageAlignment.BottomRight;
			default:
				return DataDynamics.Shared.ImageAlignment.TopLeft;
			}
		}
		/// <summary>
		/// The inverse of ContentToTextAlignment, so a round trip returns the starting value for
		/// all nine positions.
		/// </summary>
		internal static System.Drawing.ContentAlignment TextAlignToContentAlignment(DataDynamics.Shared.Alignment a){
			switch (a)
			{
			case DataDynamics.Shared.Alignment.Top:
				return System.Drawing.ContentAlignment.TopCenter;
			case DataDynamics.Shared.Alignment.TopLeft:
				return System.Drawing.ContentAlignment.TopLeft;
			case DataDynamics.Shared.Alignment.TopRight:
				return System.Drawing.ContentAlignment.TopRight;
			case DataDynamics.Shared.Alignment.Middle:
				return System.Drawing.ContentAlignment.MiddleCenter;
			case DataDynamics.Shared.Alignment.MiddleLeft:
				return System.Drawing.ContentAlignment.MiddleLeft;
			case DataDynamics.Shared.Alignment.MiddleRight:
				return System.Drawing.ContentAlignment.MiddleRight;
			case DataDynamics.Shared.Alignment.Bottom:
				return System.Drawing.ContentAlignment.BottomCenter;
			case DataDynamics.Shared.Alignment.BottomLeft:
				return System.Drawing.ContentAlignment.BottomLeft;
			case DataDynamics.Shared.Alignment.BottomRight:
				return System.Drawing.ContentAlignment.BottomRight;
			default:
				return System.Drawing.ContentAlignment.TopLeft;
			}
		}
		/// <summary>
		/// The inverse of ContentToImageAlignment. Fit, Tile and other values fall to TopLeft.
		/// </summary>
		internal static System.Drawing.ContentAlignment ImageAlignToContentAlignment(DataDynamics.Shared.ImageAlignment ia){
			switch (ia)
			{
			case DataDynamics.Shared.ImageAlignment.TopCenter:
				return System.Drawing.ContentAlignment.TopCenter;
			case DataDynamics.Shared.ImageAlignment.TopLeft:
				return System.Drawing.ContentAlignment.TopLeft;
			case DataDynamics.Shared.ImageAlignment.TopRight:
				return System.Drawing.ContentAlignment.TopRight;
			case DataDynamics.Shared.ImageAlignment.MiddleCenter:
				return System.Drawing.ContentAlignment.MiddleCenter;
			case DataDynamics.Shared.ImageAlignment.MiddleLeft:
				return System.Drawing.ContentAlignment.MiddleLeft;
			case DataDynamics.Shared.ImageAlignment.MiddleRight:
				return System.Drawing.ContentAlignment.MiddleRight;
			case DataDynamics.Shared.ImageAlignment.BottomCenter:
				return System.Drawing.ContentAlignment.BottomCenter;
			case DataDynamics.Shared.ImageAlignment.BottomLeft:
				return System.Drawing.ContentAlignment.BottomLeft;
			case DataDynamics.Shared.ImageAlignment.BottomRight:
				return System.Drawing.ContentAlignment.BottomRight;
			default:
				return System.Drawing.ContentAlignment.TopLeft;
			}
		}
		/// <summary>
		/// Places rectToDraw's size inside clientRect according to textAlign, and trims the size to
		/// the client. Max keeps the corner from going above or left of the client, so an oversized
		/// rect is pinned top-left. For a client of 0,0,100,40, a 30 by 10 rect and Middle, the
		/// result is left 50 - 15 = 35, top 20 - 5 = 15, giving 35,15,30,10.
		/// </summary>
		internal static System.Drawing.Rectangle AlignRectangleToText(System.Drawing.Rectangle clientRect, System.Drawing.Rectangle rectToDraw, DataDynamics.Shared.Alignment textAlign){
			System.Drawing.StringAlignment lineAlignment = ButtonPainter.TextAlignToLineAlignment(textAlign);
			System.Drawing.StringAlignment alignment = ButtonPainter.TextAlignToStringAlignment(textAlign);
			int top = clientRect.Top;
			int left = clientRect.Left;
			if (lineAlignment == System.Drawing.StringAlignment.Center)
			{
				top = System.Math.Max(top, clientRect.Top + ((clientRect.Height / 2) - (rectToDraw.Height / 2)));
			}
			else
			{
				if (lineAlignment == System.Drawing.StringAlignment.Far)
				{
					top = System.Math.Max(top, clientRect.Bottom - rectToDraw.Height);
				}
			}
			if (alignment == System.Drawing.StringAlignment.Center)
			{
				left = System.Math.Max(left, clientRect.Left + ((clientRect.Width / 2) - (rectToDraw.Width / 2)));
			}
			else
			{
				if (alignment == System.Drawing.StringAlignment.Far)
				{
					left = System.Math.Max(left, clientRect.Right - rectToDraw.Width);
				}
			}
			return new System.Drawing.Rectangle(left, top, System.Math.Min(clientRect.Width, rectToDraw.Width), System.Math.Min(clientRect.Height, rectToDraw.Height));
		}
		/// <summary>
		/// The four style flags must agree exactly. Size and name count only when set (size above
		/// 0, name non-empty), so an empty FontData with all flags off matches any regular font.
		/// GdiCharSet is not compared.
		/// </summary>
		internal static System.Boolean FontDataMatches(DataDynamics.Shared.FontData fontData, System.Drawing.Font controlFont){
			if ((((fontData.Bold != controlFont.Bold) || (fontData.Underline != controlFont.Underline)) || (fontData.Italic != controlFont.Italic)) || (fontData.Strikeout != controlFont.Strikeout))
			{
				return false;
			}
			if ((fontData.SizeInPoints > 0) && (fontData.SizeInPoints != controlFont.SizeInPoints))
			{
				return false;
			}
			if (((fontData.Name != null) && (fontData.Name.Length > 0)) && (fontData.Name != controlFont.Name))
			{
				return false;
			}
			return true;
		}
		/// <summary>
		/// Changes and returns the same FontData. It is left as is when it has both a name and a
		/// size, or when it already matches the control font. Otherwise a missing name or a size of
		/// 0 or less is taken from controlFont.
		/// </summary>
		internal static DataDynamics.Shared.FontData FillFontDataDefaults(DataDynamics.Shared.FontData fontData, System.Drawing.Font controlFont){
			if ((((fontData.Name != null) && (fontData.Name.Length != 0)) && (fontData.SizeInPoints > 0)) || ButtonPainter.FontDataMatches(fontData, controlFont))
			{
				return fontData;
			}
			if ((fontData.Name == null) || (fontData.Name.Length == 0))
			{
				fontData.Name = controlFont.Name;
			}
			if (fontData.SizeInPoints <= 0)
			{
				fontData.SizeInPoints = controlFont.SizeInPoints;
			}
			return fontData;
		}
		/// <summary>
		/// Returns controlFont itself when fontData is null or matches it, and a new Font
		/// otherwise. A caller that disposes the result must therefore check which of the two it
		/// got.
		/// </summary>
		internal static System.Drawing.Font CreateFontFromData(DataDynamics.Shared.FontData fontData, System.Drawing.Font controlFont){
			if (fontData == null)
			{
				return controlFont;
			}
			if (ButtonPainter.FontDataMatches(fontData, controlFont))
			{
				return controlFont;
			}
			System.Drawing.FontStyle fontStyle = System.Drawing.FontStyle.Regular;
			if (fontData.Bold)
			{
				fontStyle |= System.Drawing.FontStyle.Bold;
			}
			if (fontData.Italic)
			{
				fontStyle |= System.Drawing.FontStyle.Italic;
			}
			if (fontData.Underline)
			{
				fontStyle |= System.Drawing.FontStyle.Underline;
			}
			if (fontData.Strikeout)
			{
				fontStyle |= System.Drawing.FontStyle.Strikeout;
			}
			// Unset size and name come from controlFont. FontData with Bold on and size 0, for
			// example, yields a bold font at controlFont's size.
			float size = fontData.SizeInPoints > 0 ? fontData.SizeInPoints : controlFont.SizeInPoints;
			string name = ((fontData.Name != null) && (fontData.Name.Length > 0)) ? fontData.Name : controlFont.Name;
			return new System.Drawing.Font(name, size, fontStyle, System.Drawing.GraphicsUnit.Point, fontData.GdiCharSet);
		}
		/// <summary>
		/// A null style gives NoWrap with default alignment. For a UiTextBox, wrapping follows
		/// Multiline; for any other control, or none, it follows the style's WordWrap. Alignment,
		/// line alignment and trimming then come from the style, and a control with RightToLeft.Yes
		/// adds DirectionRightToLeft.
		/// </summary>
		internal static System.Drawing.StringFormat CreateStringFormat(DataDynamics.Shared.UiStyle style, UiControlBase control){
			System.Drawing.StringFormat format = new System.Drawing.StringFormat();
			if (style == null)
			{
				format.FormatFlags = System.Drawing.StringFormatFlags.NoWrap;
				return format;
			}
			UiTextBox textBox = control as UiTextBox;
			if (textBox != null)
			{
				if (!textBox.Multiline)
				{
					format.FormatFlags = System.Drawing.StringFormatFlags.NoWrap;
				}
			}
			else
			{
				if (style.TextFormat.WordWrap == DataDynamics.Shared.WordWrapping.None)
				{
					format.FormatFlags = System.Drawing.StringFormatFlags.NoWrap;
				}
			}
			format.Alignment = ButtonPainter.TextAlignToStringAlignment(style.TextFormat.TextAlignment);
			format.LineAlignment = ButtonPainter.TextAlignToLineAlignment(style.TextFormat.TextAlignment);
			if (control != null)
			{
				if (control.RightToLeft == System.Windows.Forms.RightToLeft.Yes)
				{
					format.FormatFlags = format.FormatFlags | System.Drawing.StringFormatFlags.DirectionRightToLeft;
				}
			}
			format.Trimming = style.TextFormat.TextTrimming;
			return format;
		}
		/// <summary>
		/// Picks a border painter by flat style. Standard, Flat and Popup draw a one-pixel frame,
		/// Office2003 a two-pixel bevel, System a pen rectangle, and Default the style's own
		/// borders. An empty style border colour is replaced by the system colour for that case:
		/// for System it is Highlight, or ControlDark when disabled.
		/// </summary>
		internal static void DrawFlatStyleBorder(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.Shared.UiFlatStyle flatStyle, DrawState drawState, DataDynamics.InternalClasses.GDIObjectCache cache){
			System.Drawing.Color borderColor = style == null ? System.Drawing.Color.Empty : style.Border.Color;
			switch (flatStyle)
			{
			case DataDynamics.Shared.UiFlatStyle.Standard:
			case DataDynamics.Shared.UiFlatStyle.Flat:
			case DataDynamics.Shared.UiFlatStyle.Popup:
				borderColor = borderColor == System.Drawing.Color.Empty ? System.Drawing.SystemColors.ControlDark : borderColor;
				ButtonPainter.DrawBorderAndBackground(g, rc, style, cache, borderColor);
				return;
			case DataDynamics.Shared.UiFlatStyle.Office2003:
				borderColor = borderColor == System.Drawing.Color.Empty ? System.Drawing.SystemColors.Control : borderColor;
				ButtonPainter.DrawSunkenBorder(g, rc, style, cache, borderColor);
				return;
			case DataDynamics.Shared.UiFlatStyle.System:
				borderColor = borderColor == System.Drawing.Color.Empty ? drawState == DrawState.Disabled ? System.Drawing.SystemColors.ControlDark : System.Drawing.SystemColors.Highlight : borderColor;
				ButtonPainter.DrawPenBorder(g, rc, style, cache, borderColor);
				return;
			case DataDynamics.Shared.UiFlatStyle.Default:
				ButtonPainter.DrawFrameAndGetContent(g, rc, style, cache);
				return;
			default:
				return;
			}
		}
		/// <summary>
		/// Swaps Linear and Reverse gradients on a clone and returns the clone. Any other gradient
		/// style returns the original object, so a caller that disposes the result must tell the
		/// two cases apart.
		/// </summary>
		internal static DataDynamics.Shared.UiStyle ToggleGradientStyle(DataDynamics.Shared.UiStyle style){
			if (style.BackOptions.GradientOptions.Style == DataDynamics.Shared.GradientStyle.Linear)
			{
				style = style.Clone() as DataDynamics.Shared.UiStyle;
				style.BackOptions.GradientOptions.Style = DataDynamics.Shared.GradientStyle.Reverse;
			}
			else
			{
				if (style.BackOptions.GradientOptions.Style == DataDynamics.Shared.GradientStyle.Reverse)
				{
					style = style.Clone() as DataDynamics.Shared.UiStyle;
					style.BackOptions.GradientOptions.Style = DataDynamics.Shared.GradientStyle.Linear;
				}
			}
			return style;
		}
		/// <summary>
		/// Resolves the style for drawing; a disabled control always resolves the Disabled state.
		/// </summary>
		internal static DataDynamics.Shared.UiStyle ResolveDrawStyle(UiControlStyle cs, DrawState drawState, UiControlBase control){
			DataDynamics.Shared.UiFlatStyle flatStyle = control.GetEffectiveFlatStyle();
			bool enabled = control.Enabled;
			drawState = enabled ? drawState : DrawState.Disabled;
			DataDynamics.Shared.UiStyle style = ButtonPainter.ResolveControlStyle(cs, drawState, control, true, PartFlags.Hot | PartFlags.Focused | PartFlags.Disabled);
			// For Flat, Office2003 and Popup, the base style replaces the resolved one (Normal, or
			// Disabled for a disabled control) when no style resolved, or when a state other than
			// Normal and Disabled resolved a style without an image.
			if ((((flatStyle == DataDynamics.Shared.UiFlatStyle.Flat) || (flatStyle == DataDynamics.Shared.UiFlatStyle.Office2003)) || (flatStyle == DataDynamics.Shared.UiFlatStyle.Popup)) && ((style == null) || ((drawState != DrawState.Normal) && (drawState != DrawState.Disabled) && (style.Image == null))))
			{
				ButtonPainter.DisposeStyle(style);
				style = ButtonPainter.GetControlStyle(cs, enabled ? DrawState.Normal : DrawState.Disabled, control, false);
			}
			return style;
		}
		/// <summary>
		/// With no style, this returns the control's font, or Control.DefaultFont when there is no
		/// control. Otherwise FillFontDataDefaults fills the missing name and size from that font,
		/// the cache supplies a matching font, and fontRef is released before the Font it holds is
		/// returned.
		/// </summary>
		internal static System.Drawing.Font GetEffectiveFont(DataDynamics.Shared.UiStyle style, UiControlBase control){
			if (style == null)
			{
				return (control == null) ? System.Windows.Forms.Control.DefaultFont : control.Font;
			}
			DataDynamics.InternalClasses.GDIObjectCache cache = ButtonPainter.DefaultGdiCache;
			System.Drawing.Font controlFont = (control == null) ? System.Windows.Forms.Control.DefaultFont : control.Font;
			DataDynamics.Shared.FontData fontData = ButtonPainter.FillFontDataDefaults(style.FontData, controlFont);
			DataDynamics.InternalClasses.FontRef fontRef = cache.GetFont(fontData);
			System.Drawing.Font font = (fontRef == null) ? controlFont : fontRef.Font;
			cache.ReleaseFont(fontRef);
			return font;
		}
		/// <summary>
		/// Returns the style's fore colour unless it is empty. In that case, or with no style, it
		/// returns the control's colour, or the WinForms default when control is null.
		/// </summary>
		internal static System.Drawing.Color GetEffectiveForeColor(DataDynamics.Shared.UiStyle style, UiControlBase control){
			if (style == null)
			{
				return (control == null) ? System.Windows.Forms.Control.DefaultForeColor : control.ForeColor;
			}
			if (style.ForeColor == System.Drawing.Color.Empty)
			{
				return (control == null) ? System.Windows.Forms.Control.DefaultForeColor : control.ForeColor;
			}
			return style.ForeColor;
		}
		/// <summary>
		/// Uses the same fallback chain as GetEffectiveForeColor, for the back colour.
		/// </summary>
		internal static System.Drawing.Color GetEffectiveBackColor(DataDynamics.Shared.UiStyle style, UiControlBase control){
			if (style == null)
			{
				return (control == null) ? System.Windows.Forms.Control.DefaultBackColor : control.BackColor;
			}
			if (style.BackColor == System.Drawing.Color.Empty)
			{
				return (control == null) ? System.Windows.Forms.Control.DefaultBackColor : control.BackColor;
			}
			return style.BackColor;
		}
		/// <summary>
		/// Resets every property whose bit is clear in the style's save flags. Flags of 0 mean
		/// nothing is saved, and the whole style is reset in one call. Otherwise ForeColor,
		/// BackColor and each entry of ResettableProperties are tested and reset one at a time.
		/// </summary>
		internal static void ResetUnsavedProperties(DataDynamics.Shared.UiStyle style){
			if (style == null)
			{
				return;
			}
			DataDynamics.Shared.StyleProperties saveFlags = style.GetSaveFlags();
			if (saveFlags == 0)
			{
				style.Reset();
				return;
			}
			if ((saveFlags & DataDynamics.Shared.StyleProperties.ForeColor) == 0)
			{
				style.ResetForeColor();
			}
			if ((saveFlags & DataDynamics.Shared.StyleProperties.BackColor) == 0)
			{
				style.ResetBackColor();
			}
			foreach (DataDynamics.Shared.StyleProperties property in ButtonPainter.ResettableProperties)
			{
				if ((saveFlags & property) == 0)
				{
					style.ResetProperty(property);
				}
			}
		}
		/// <summary>
		/// Insets rc by the four border offsets. Left 2, top 1, right 3 and bottom 4 turn
		/// 0,0,100,50 into 2,1,95,45.
		/// </summary>
		internal static System.Drawing.Rectangle ShrinkByBorderOffsets(System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyleInfo styleInfo){
			System.Drawing.Rectangle result = new System.Drawing.Rectangle(rc.X, rc.Y, rc.Width, rc.Height);
			int offset = styleInfo.BorderOffsetLeft;
			result.X += offset;
			result.Width -= offset;
			offset = styleInfo.BorderOffsetTop;
			result.Y += offset;
			result.Height -= offset;
			offset = styleInfo.BorderOffsetRight;
			result.Width -= offset;
			offset = styleInfo.BorderOffsetBottom;
			result.Height -= offset;
			return result;
		}
		/// <summary>
		/// The frame colour is the style's BackColor, or ControlDark with no style, and the frame
		/// is drawn through DefaultGdiCache.
		/// </summary>
		internal static System.Drawing.Rectangle DrawBorderWithDefaultColor(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache){
			System.Drawing.Color borderColor = (style == null) ? System.Drawing.SystemColors.ControlDark : style.BackColor;
			return ButtonPainter.DrawBorderAndBackground(g, rc, style, ButtonPainter.DefaultGdiCache, borderColor);
		}
		/// <summary>
		/// Fills with the style's background, then draws a one-pixel frame in borderColor unless
		/// the style's border style is None. With a null style nothing is filled and ControlPaint
		/// draws a solid frame. rc is returned unchanged in every case.
		/// </summary>
		internal static System.Drawing.Rectangle DrawBorderAndBackground(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache, System.Drawing.Color borderColor){
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(gdiCache);
			System.Boolean drawBorder = (style == null) || (style.Border.Style != DataDynamics.Shared.BorderStyle.None);
			if (style != null)
			{
				drawing.DrawBackground(g, style, rc);
			}
			if (drawBorder)
			{
				if (style == null)
				{
					System.Windows.Forms.ControlPaint.DrawBorder(g, rc, borderColor, System.Windows.Forms.ButtonBorderStyle.Solid);
					return rc;
				}
				// The clone keeps the style's border style but forces borderColor and a width of
				// 1.
				DataDynamics.Shared.UiStyle borderStyle = style.Clone() as DataDynamics.Shared.UiStyle;
				borderStyle.Border.Color = borderColor;
				borderStyle.Border.Width = 1;
				drawing.DrawBorders(g, borderStyle, rc);
				((DataDynamics.Shared.DisposableObject)borderStyle).Dispose();
			}
			return rc;
		}
		/// <summary>
		/// Fills first, then draws a pen rectangle. DrawRectangle covers Width + 1 by Height + 1
		/// pixels, so the size is trimmed by one to keep the frame inside rc. The returned
		/// rectangle is inset by one per side: 0,0,20,10 becomes 1,1,18,8.
		/// </summary>
		internal static System.Drawing.Rectangle DrawPenBorder(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache, System.Drawing.Color borderColor){
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(gdiCache);
			System.Boolean drawBorder = (style == null) || (style.Border.Style != DataDynamics.Shared.BorderStyle.None);
			if (style != null)
			{
				drawing.DrawBackground(g, style, rc);
			}
			if (drawBorder)
			{
				System.Drawing.Pen pen = gdiCache.GetPen(borderColor, 1F);
				rc.Width -= 1;
				rc.Height -= 1;
				g.DrawRectangle(pen, rc);
				rc.Width += 1;
				rc.Height += 1;
				rc.Inflate(-1, -1);
				gdiCache.ReleasePen(pen);
			}
			return rc;
		}
		/// <summary>
		/// The base colour is the style's BackColor, or SystemColors.Control with no style.
		/// </summary>
		internal static System.Drawing.Rectangle DrawSunkenBorderDefault(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache){
			System.Drawing.Color borderColor = (style == null) ? System.Drawing.SystemColors.Control : style.BackColor;
			return ButtonPainter.DrawSunkenBorder(g, rc, style, gdiCache, borderColor);
		}
		/// <summary>
		/// Draws a two-pixel frame, then the background inside it, and returns rc inset by 2. With
		/// border style None there is no frame, and the background fills the whole rc, which comes
		/// back unchanged.
		/// </summary>
		internal static System.Drawing.Rectangle DrawSunkenBorder(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache, System.Drawing.Color borderColor){
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(gdiCache);
			System.Boolean drawBorder = (style == null) || (style.Border.Style != DataDynamics.Shared.BorderStyle.None);
			if (drawBorder)
			{
				if (style == null)
				{
					System.Drawing.Color lightLightColor = System.Windows.Forms.ControlPaint.LightLight(borderColor);
					System.Drawing.Color shadowColor = System.Windows.Forms.ControlPaint.Light(System.Windows.Forms.ControlPaint.Dark(borderColor));
					System.Drawing.Color darkDarkColor = System.Windows.Forms.ControlPaint.DarkDark(borderColor);
					// Without a style, ControlPaint draws a two-pixel frame, dark-dark on the left
					// and top and borderColor on the right and bottom. It then draws a one-pixel
					// shadow and light-light frame over its outer pixel.
					System.Windows.Forms.ControlPaint.DrawBorder(g, rc, darkDarkColor, 2, System.Windows.Forms.ButtonBorderStyle.Solid, darkDarkColor, 2, System.Windows.Forms.ButtonBorderStyle.Solid, borderColor, 2, System.Windows.Forms.ButtonBorderStyle.Solid, borderColor, 2, System.Windows.Forms.ButtonBorderStyle.Solid);
					System.Windows.Forms.ControlPaint.DrawBorder(g, rc, shadowColor, 1, System.Windows.Forms.ButtonBorderStyle.Solid, shadowColor, 1, System.Windows.Forms.ButtonBorderStyle.Solid, lightLightColor, 1, System.Windows.Forms.ButtonBorderStyle.Solid, lightLightColor, 1, System.Windows.Forms.ButtonBorderStyle.Solid);
				}
				else
				{
					ButtonPainter.DrawBevelFromBorder(g, rc, System.Drawing.Color.Empty, borderColor, style);
				}
				rc.Inflate(-2, -2);
			}
			if (style != null)
			{
				drawing.DrawBackground(g, style, rc);
			}
			return rc;
		}
		/// <summary>
		/// The base colour is the style's BackColor, or SystemColors.Control with no style.
		/// </summary>
		internal static System.Drawing.Rectangle DrawFocusedBorderDefault(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache){
			System.Drawing.Color borderColor = (style == null) ? System.Drawing.SystemColors.Control : style.BackColor;
			return ButtonPainter.DrawFocusedBorder(g, rc, style, gdiCache, borderColor);
		}
		/// <summary>
		/// Draws a one-pixel frame, shadow top-left and light-light bottom-right, then the style
		/// background inset by one, and returns rc inset by 1. Without a style, all of rc is first
		/// filled with borderColor.
		/// </summary>
		internal static System.Drawing.Rectangle DrawFocusedBorder(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache, System.Drawing.Color borderColor){
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(gdiCache);
			System.Boolean drawBorder = (style == null) || (style.Border.Style != DataDynamics.Shared.BorderStyle.None);
			if (drawBorder)
			{
				if (style == null)
				{
					System.Drawing.Color lightLightColor = System.Windows.Forms.ControlPaint.LightLight(borderColor);
					System.Drawing.Color shadowColor = System.Windows.Forms.ControlPaint.Light(System.Windows.Forms.ControlPaint.Dark(borderColor));
					System.Drawing.SolidBrush brush = gdiCache.GetSolidBrush(borderColor);
					g.FillRectangle(brush, rc);
					gdiCache.ReleaseSolidBrush(brush);
					System.Windows.Forms.ControlPaint.DrawBorder(g, rc, shadowColor, 1, System.Windows.Forms.ButtonBorderStyle.Solid, shadowColor, 1, System.Windows.Forms.ButtonBorderStyle.Solid, lightLightColor, 1, System.Windows.Forms.ButtonBorderStyle.Solid, lightLightColor, 1, System.Windows.Forms.ButtonBorderStyle.Solid);
				}
				else
				{
					ButtonPainter.DrawFlatFaceByState(g, rc, borderColor, DrawState.Focused, style);
				}
				rc.Inflate(-1, -1);
			}
			if (style != null)
			{
				drawing.DrawBackground(g, style, rc);
			}
			return rc;
		}
		/// <summary>
		/// Draws with the shared DefaultGdiCache.
		/// </summary>
		internal static System.Drawing.Rectangle DrawFrameWithDefaultCache(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style){
			return ButtonPainter.DrawFrameAndGetContent(g, rc, style, ButtonPainter.DefaultGdiCache);
		}
		/// <summary>
		/// Draws the style's own background and borders over the whole of rc, and returns the
		/// content area that UiStyleInfo computes for that style.
		/// </summary>
		internal static System.Drawing.Rectangle DrawFrameAndGetContent(System.Drawing.Graphics g, System.Drawing.Rectangle rc, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache){
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(gdiCache);
			DataDynamics.Shared.UiStyleInfo styleInfo = new DataDynamics.Shared.UiStyleInfo(style);
			System.Drawing.Rectangle contentRect = styleInfo.GetContentRectangle(rc);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawBorders(g, style, rc);
			return contentRect;
		}
		/// <summary>
		/// Works like DrawFrameAndGetContent but also draws text through DrawForeground. The text
		/// is laid out in the full rc, and the content rectangle is computed only afterwards for
		/// the return value.
		/// </summary>
		internal static System.Drawing.Rectangle DrawTextWithFrame(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.String text, DataDynamics.Shared.UiStyle style, DataDynamics.InternalClasses.GDIObjectCache gdiCache){
			DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(gdiCache);
			DataDynamics.Shared.UiStyleInfo styleInfo = new DataDynamics.Shared.UiStyleInfo(style);
			drawing.DrawBackground(g, style, rc);
			drawing.DrawBorders(g, style, rc);
			drawing.DrawForeground(g, style, rc, text);
			rc = styleInfo.GetContentRectangle(rc);
			return rc;
		}
		/// <summary>
		/// Builds the same 2 by 2 checker as FillPatternRectangle, without the alpha override. The
		/// returned brush is new, and the caller disposes it.
		/// </summary>
		internal static System.Drawing.Brush CreateCheckerBrush(System.Drawing.Color color1, System.Drawing.Color color2){
			System.Drawing.Bitmap pattern = new System.Drawing.Bitmap(2, 2);
			pattern.SetPixel(0, 0, color1);
			pattern.SetPixel(1, 1, color1);
			pattern.SetPixel(1, 0, color2);
			pattern.SetPixel(0, 1, color2);
			System.Drawing.Brush brush = new System.Drawing.TextureBrush(pattern);
			pattern.Dispose();
			return brush;
		}
		/// <summary>
		/// Rejects points outside the bounding box, then runs an even-odd ray test over edges
		/// (2,0), (0,1) and (1,2). The inside flag flips each time a ray from the point toward
		/// positive x crosses an edge, and the comparison is cross-multiplied so no division is
		/// needed. For triangle (0,0), (10,0), (5,10) and point (5,5): edge (2,0) crosses at x 2.5
		/// and does not flip, edge (0,1) does not straddle y 5, and edge (1,2) crosses at x 7.5 and
		/// flips, so the result is true.
		/// </summary>
		internal static System.Boolean IsPointInTriangle(System.Drawing.Point point, System.Drawing.Point[] triangle){
			int px = point.X;
			int py = point.Y;
			int x0 = triangle[0].X;
			int y0 = triangle[0].Y;
			int x1 = triangle[1].X;
			int y1 = triangle[1].Y;
			int x2 = triangle[2].X;
			int y2 = triangle[2].Y;
			int min = System.Math.Min(System.Math.Min(x0, x1), x2);
			int max = System.Math.Max(System.Math.Max(x0, x1), x2);
			if ((point.X < min) || (point.X > max))
			{
				return false;
			}
			min = System.Math.Min(System.Math.Min(y0, y1), y2);
			max = System.Math.Max(System.Math.Max(y0, y1), y2);
			if ((point.Y < min) || (point.Y > max))
			{
				return false;
			}
			System.Boolean inside = false;
			// An edge counts only when its two ends fall on different sides of the point's row,
			// with y >= py as one side and y < py as the other.
			System.Boolean previousAbove = (y2 >= py);
			System.Boolean currentAbove = (y0 >= py);
			if (previousAbove != currentAbove)
			{
				if (previousAbove)
				{
					if ((((y0 - py) * (x2 - x0)) >= ((x0 - px) * (y2 - y0))) == currentAbove)
					{
						inside = !inside;
					}
				}
				else
				{
					if ((((y2 - py) * (x2 - x0)) >= ((x2 - px) * (y2 - y0))) == currentAbove)
					{
						inside = !inside;
					}
				}
			}
			previousAbove = currentAbove;
			currentAbove = (y1 >= py);
			if (previousAbove != currentAbove)
			{
				if (previousAbove)
				{
					if ((((y1 - py) * (x0 - x1)) >= ((x1 - px) * (y0 - y1))) == currentAbove)
					{
						inside = !inside;
					}
				}
				else
				{
					if ((((y0 - py) * (x0 - x1)) >= ((x0 - px) * (y0 - y1))) == currentAbove)
					{
						inside = !inside;
					}
				}
			}
			previousAbove = currentAbove;
			currentAbove = (y2 >= py);
			if (previousAbove != currentAbove)
			{
				if (previousAbove)
				{
					if ((((y2 - py) * (x1 - x2)) >= ((x2 - px) * (y1 - y2))) == currentAbove)
					{
						inside = !inside;
					}
				}
				else
				{
					if ((((y1 - py) * (x1 - x2)) >= ((x1 - px) * (y1 - y2))) == currentAbove)
					{
						inside = !inside;
					}
				}
			}
			return inside;
		}
		/// <summary>
		/// Works like AlignRectangleToText but switches on the Alignment values directly.
		/// Left-column and unknown values keep the left edge, top-row values keep the top edge, and
		/// the size is trimmed to the client.
		/// </summary>
		internal static System.Drawing.Rectangle AlignSizeToText(System.Drawing.Rectangle clientRect, System.Drawing.Size size, DataDynamics.Shared.Alignment aligment){
			int top = clientRect.Top;
			int left = clientRect.Left;
			switch (aligment)
			{
			case DataDynamics.Shared.Alignment.Top:
			case DataDynamics.Shared.Alignment.Middle:
			case DataDynamics.Shared.Alignment.Bottom:
			{
				left = System.Math.Max(left, clientRect.Left + ((clientRect.Width / 2) - (size.Width / 2)));
				break;
			}
			case DataDynamics.Shared.Alignment.TopRight:
			case DataDynamics.Shared.Alignment.MiddleRight:
			case DataDynamics.Shared.Alignment.BottomRight:
			{
				left = System.Math.Max(left, clientRect.Right - size.Width);
				break;
			}
			}
			switch (aligment)
			{
			case DataDynamics.Shared.Alignment.MiddleLeft:
			case DataDynamics.Shared.Alignment.Middle:
			case DataDynamics.Shared.Alignment.MiddleRight:
			{
				top = System.Math.Max(top, clientRect.Top + ((clientRect.Height / 2) - (size.Height / 2)));
				break;
			}
			case DataDynamics.Shared.Alignment.BottomLeft:
			case DataDynamics.Shared.Alignment.Bottom:
			case DataDynamics.Shared.Alignment.BottomRight:
			{
				top = System.Math.Max(top, clientRect.Bottom - size.Height);
				break;
			}
			}
			return new System.Drawing.Rectangle(left, top, System.Math.Min(clientRect.Width, size.Width), System.Math.Min(clientRect.Height, size.Height));
		}
		/// <summary>
		/// Right-to-left mirrors only the horizontal choice. Under RightToLeft.Yes, right-column
		/// values stay at the left edge and left-column or other values move to the right edge,
		/// while centred values are unchanged. For a client of 0,0,100,50, a 20 by 10 size and
		/// MiddleLeft with RightToLeft.Yes, the result is left 80, top 20.
		/// </summary>
		internal static System.Drawing.Rectangle AlignSizeToImage(System.Drawing.Rectangle clientRect, System.Drawing.Size size, DataDynamics.Shared.ImageAlignment aligment, System.Windows.Forms.RightToLeft rightToLeft){
			int top = clientRect.Top;
			int left = clientRect.Left;
			switch (aligment)
			{
			case DataDynamics.Shared.ImageAlignment.TopCenter:
			case DataDynamics.Shared.ImageAlignment.MiddleCenter:
			case DataDynamics.Shared.ImageAlignment.BottomCenter:
			{
				left = System.Math.Max(left, clientRect.Left + ((clientRect.Width / 2) - (size.Width / 2)));
				break;
			}
			case DataDynamics.Shared.ImageAlignment.TopRight:
			case DataDynamics.Shared.ImageAlignment.MiddleRight:
			case DataDynamics.Shared.ImageAlignment.BottomRight:
			{
				if (rightToLeft != System.Windows.Forms.RightToLeft.Yes)
				{
					left = System.Math.Max(left, clientRect.Right - size.Width);
				}
				break;
			}
			default:
			{
				if (rightToLeft == System.Windows.Forms.RightToLeft.Yes)
				{
					left = System.Math.Max(left, clientRect.Right - size.Width);
				}
				break;
			}
			}
			switch (aligment)
			{
			case DataDynamics.Shared.ImageAlignment.MiddleLeft:
			case DataDynamics.Shared.ImageAlignment.MiddleCenter:
			case DataDynamics.Shared.ImageAlignment.MiddleRight:
			{
				top = System.Math.Max(top, clientRect.Top + ((clientRect.Height / 2) - (size.Height / 2)));
				break;
			}
			case DataDynamics.Shared.ImageAlignment.BottomLeft:
			case DataDynamics.Shared.ImageAlignment.BottomCenter:
			case DataDynamics.Shared.ImageAlignment.BottomRight:
			{
				top = System.Math.Max(top, clientRect.Bottom - size.Height);
				break;
			}
			}
			return new System.Drawing.Rectangle(left, top, System.Math.Min(clientRect.Width, size.Width), System.Math.Min(clientRect.Height, size.Height));
		}
		/// <summary>
		/// Walks up the parent chain to the first value other than Inherit. If every ancestor
		/// inherits, or there is no parent, the result is No.
		/// </summary>
		internal static System.Windows.Forms.RightToLeft GetEffectiveRightToLeft(System.Windows.Forms.Control c){
			System.Windows.Forms.RightToLeft rightToLeft = c.RightToLeft;
			if (rightToLeft != System.Windows.Forms.RightToLeft.Inherit)
			{
				return rightToLeft;
			}
			else
			{
				System.Windows.Forms.Control parent = c.Parent;
				System.Windows.Forms.RightToLeft parentRightToLeft = System.Windows.Forms.RightToLeft.No;
				for (; parent != null; parent = parent.Parent)
				{
					parentRightToLeft = parent.RightToLeft;
					if (parentRightToLeft != System.Windows.Forms.RightToLeft.Inherit)
					{
						return parentRightToLeft;
					}
				}
				if (parentRightToLeft != System.Windows.Forms.RightToLeft.Inherit)
				{
					return parentRightToLeft;
				}
				return System.Windows.Forms.RightToLeft.No;
			}
		}
		/// <summary>
		/// Under an effective right-to-left layout, Left becomes Right and every other value
		/// becomes Left. Otherwise ba is returned as given.
		/// </summary>
		internal static ButtonAlignment ResolveButtonAlignment(System.Windows.Forms.Control c, ButtonAlignment ba){
			System.Windows.Forms.RightToLeft rightToLeft = ButtonPainter.GetEffectiveRightToLeft(c);
			if (rightToLeft != System.Windows.Forms.RightToLeft.No)
			{
				if (ba != ButtonAlignment.Left)
				{
					return ButtonAlignment.Left;
				}
				else
				{
					return ButtonAlignment.Right;
				}
			}
			else
			{
				return ba;
			}
		}
		/// <summary>
		/// Compares the four ARGB channels with Color.Transparent instead of using ==, which also
		/// compares how the colour was named, so any colour with alpha 0 and white channels counts.
		/// </summary>
		internal static System.Boolean IsTransparentColor(System.Drawing.Color color){
			if (color.A == System.Drawing.Color.Transparent.A)
			{
				if (color.R == System.Drawing.Color.Transparent.R)
				{
					if (color.G == System.Drawing.Color.Transparent.G)
					{
						if (color.B == System.Drawing.Color.Transparent.B)
						{
							return true;
						}
					}
				}
			}
			return false;
		}
		/// <summary>
		/// Office2003 borders are 1 pixel wide, and every other flat style is treated as 3.
		/// </summary>
		internal static System.Int32 GetFlatStyleBorderWidth(DataDynamics.Shared.UiFlatStyle flatStyle){
			if (flatStyle == DataDynamics.Shared.UiFlatStyle.Office2003)
			{
				return 1;
			}
			else
			{
				return 3;
			}
		}
		/// <summary>
		/// Parses text as a current-culture number and formats it. If the output equals the format
		/// string itself, the format had no number placeholder and the date path is tried; a
		/// FormatException tries the date path as well. A null or empty format, or empty text,
		/// returns text unchanged. For example, 3.5 with F2 gives 3.50 in a culture using a point
		/// for decimals.
		/// </summary>
		internal static System.String FormatNumericText(System.String text, System.String format){
			if (((format == null) || (format.Length == 0)) || (text.Length == 0))
			{
				return text;
			}
			try
			{
				System.Double number = System.Convert.ToDouble(text, System.Globalization.CultureInfo.CurrentCulture);
				System.String formatted = System.String.Format("{0:" + format + "}", number);
				if (formatted == format)
				{
					return ButtonPainter.FormatDateText(text, format);
				}
				else
				{
					return formatted;
				}
			}
			catch (System.FormatException)
			{
				return ButtonPainter.FormatDateText(text, format);
			}
		}
		/// <summary>
		/// Parses text as a current-culture date and formats it. Unparsable text, or output equal
		/// to the format string, returns text unchanged.
		/// </summary>
		internal static System.String FormatDateText(System.String text, System.String format){
			if (text.Length == 0)
			{
				return text;
			}
			try
			{
				System.DateTime date = System.Convert.ToDateTime(text, System.Globalization.CultureInfo.CurrentCulture);
				System.String formatted = System.String.Format("{0:" + format + "}", date);
				if (formatted == format)
				{
					return text;
				}
				else
				{
					return formatted;
				}
			}
			catch (System.FormatException)
			{
				return text;
			}
		}
		/// <summary>
		/// Draws the control's own Text.
		/// </summary>
		internal static void DrawControlCaption(System.Drawing.Graphics g, System.Drawing.Rectangle rc, UiControlBase control, DataDynamics.Shared.UiStyle style){
			ButtonPainter.DrawCaptionText(g, rc, control, style, control.Text);
		}
		/// <summary>
		/// The brush uses the style's fore colour, or the control's when the style is null or its
		/// colour empty. The font comes from the style's FontData, or the control's font.
		/// </summary>
		internal static void DrawCaptionText(System.Drawing.Graphics g, System.Drawing.Rectangle rc, UiControlBase control, DataDynamics.Shared.UiStyle style, System.String caption){
			DataDynamics.InternalClasses.GDIObjectCache cache = control.GDICache;
			System.Drawing.StringFormat format = ButtonPainter.CreateStringFormat(style, control);
			System.Drawing.SolidBrush brush = cache.GetSolidBrush((style == null || (style.ForeColor == System.Drawing.Color.Empty)) ? control.ForeColor : style.ForeColor);
			DataDynamics.InternalClasses.FontRef fontRef = (style == null) ? null : cache.GetFont(style.FontData);
			System.Drawing.Font font = (fontRef == null) ? control.Font : fontRef.Font;
			// Widens the layout box to the left while keeping its right edge, by 1 pixel for
			// centred text and 2 otherwise. rc 10,0,50,20 with near alignment becomes 8,0,52,20.
			if (format.Alignment == System.Drawing.StringAlignment.Center)
			{
				rc.Width++;
				rc.X--;
			}
			else
			{
				rc.Width += 2;
				rc.X -= 2;
			}
			g.DrawString(caption, font, brush, (System.Drawing.RectangleF)rc, format);
			cache.ReleaseFont(fontRef);
			cache.ReleaseSolidBrush(brush);
		}
		/// <summary>
		/// Draws a 7 by 6 cross centred in rc. Each diagonal is drawn twice, one pixel apart, to
		/// make it two pixels thick, and an empty colour draws black. The pen is created and
		/// disposed here instead of coming from the cache.
		/// </summary>
		internal static void DrawCrossMark(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color color){
			System.Drawing.Pen pen = new System.Drawing.Pen(((color == System.Drawing.Color.Empty) ? System.Drawing.Color.Black : color));
			// For a 17 by 16 rect at 0,0 the mark box is 5,5,7,6, so the first diagonal runs from
			// (5,5) to (11,11).
			System.Drawing.Rectangle markRect = new System.Drawing.Rectangle(rc.X + ((rc.Width - 7) / 2), rc.Y + ((rc.Height - 6) / 2), 7, 6);
			System.Drawing.Point start = new System.Drawing.Point(markRect.Left, markRect.Top);
			System.Drawing.Point end = new System.Drawing.Point(markRect.Right - 1, markRect.Bottom);
			g.DrawLine(pen, start, end);
			start.X++;
			end.X++;
			g.DrawLine(pen, start, end);
			start = new System.Drawing.Point(markRect.Left, markRect.Bottom);
			end = new System.Drawing.Point(markRect.Right - 1, markRect.Top);
			g.DrawLine(pen, start, end);
			start.X++;
			end.X++;
			g.DrawLine(pen, start, end);
			pen.Dispose();
		}
		/// <summary>
		/// Uses a 5 by 5 box centred in rc. The horizontal bar is drawn at rows top+2 and top+3 and
		/// the vertical bar at columns left+2 and left+3, so both strokes are two pixels thick. An
		/// empty colour draws black.
		/// </summary>
		internal static void DrawPlusMark(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color color){
			System.Drawing.Pen pen = new System.Drawing.Pen(((color == System.Drawing.Color.Empty) ? System.Drawing.Color.Black : color));
			System.Drawing.Rectangle markRect = new System.Drawing.Rectangle(rc.X + ((rc.Width - 5) / 2), rc.Y + ((rc.Height - 5) / 2), 5, 5);
			System.Drawing.Point start = new System.Drawing.Point(markRect.Left, markRect.Top + 2);
			System.Drawing.Point end = new System.Drawing.Point(markRect.Right, markRect.Top + 2);
			g.DrawLine(pen, start, end);
			start.Y++;
			end.Y++;
			g.DrawLine(pen, start, end);
			start = new System.Drawing.Point(markRect.Left + 2, markRect.Top);
			end = new System.Drawing.Point(markRect.Left + 2, markRect.Bottom);
			g.DrawLine(pen, start, end);
			start.X++;
			end.X++;
			g.DrawLine(pen, start, end);
			pen.Dispose();
		}
		/// <summary>
		/// Draws only the two-pixel horizontal bar of DrawPlusMark.
		/// </summary>
		internal static void DrawMinusMark(System.Drawing.Graphics g, System.Drawing.Rectangle rc, System.Drawing.Color color){
			System.Drawing.Pen pen = new System.Drawing.Pen(((color == System.Drawing.Color.Empty) ? System.Drawing.Color.Black : color));
			System.Drawing.Rectangle markRect = new System.Drawing.Rectangle(rc.X + ((rc.Width - 5) / 2), rc.Y + ((rc.Height - 5) / 2), 5, 5);
			System.Drawing.Point start = new System.Drawing.Point(markRect.Left, markRect.Top + 2);
			System.Drawing.Point end = new System.Drawing.Point(markRect.Right, markRect.Top + 2);
			g.DrawLine(pen, start, end);
			start.Y++;
			end.Y++;
			g.DrawLine(pen, start, end);
			pen.Dispose();
		}
		/// <summary>
		/// Does nothing unless the style has a back image or the control uses transparency.
		/// Otherwise it fills the editor rectangle, grown by one pixel per side, with the style's
		/// back colour, and for Popup controls that have a button it outlines the button in that
		/// colour too.
		/// </summary>
		internal static void DrawEditorBackground(System.Drawing.Graphics g, UiControlBase control, System.Drawing.Rectangle editorRectangle, System.Drawing.Rectangle buttonRectangle, DataDynamics.Shared.UiStyle style){
			if ((style.BackOptions.Image == null) && !control.UseTransparency)
			{
				return;
			}
			System.Drawing.SolidBrush brush = control.GDICache.GetSolidBrush(style.BackColor);
			g.FillRectangle(brush, System.Drawing.Rectangle.Inflate(editorRectangle, 1, 1));
			if ((control.FlatStyle == DataDynamics.Shared.UiFlatStyle.Popup) && (buttonRectangle.Width > 0))
			{
				System.Drawing.Pen pen = control.GDICache.GetPen(style.BackColor, 1F);
				// Width and height are reduced by one because DrawRectangle covers one extra pixel
				// on the right and bottom.
				System.Drawing.Rectangle buttonBorder = new System.Drawing.Rectangle(buttonRectangle.Location, new System.Drawing.Size(buttonRectangle.Width - 1, buttonRectangle.Height - 1));
				g.DrawRectangle(pen, buttonBorder);
				control.GDICache.ReleasePen(pen);
			}
			control.GDICache.ReleaseSolidBrush(brush);
		}
	}
}
