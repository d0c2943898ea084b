/*
 * Panel renderers report how much space a UiPanel must reserve around its client area, lay out the
 * caption and its buttons, and paint everything outside the display rectangle. PanelRenderer is
 * the shared contract, and NullPanelRenderer reserves nothing and paints nothing.
 * ClassicPanelRenderer fills the border with a solid color. Its Draw runs layoutPanel first, which
 * stores CaptionRectangle, CaptionTextRectangle and each button's hitBounds; painting and the
 * caption hit test then read that state. SkinPanelRenderer tiles nine slices cut from a bitmap and
 * tinted with the border color. ShadowPanelRenderer paints a rounded panel over a gradient shadow.
 */
namespace DataDynamics.SharpUI.Panels;

using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;


/// <summary>
/// The border extents give the space kept free on each side of the client area. The transparent
/// extents and HasTransparentArea report an edge band that the renderer treats as transparent.
/// IsInsideCaption tests a point against the layout from the last Draw.
/// </summary>
internal abstract class PanelRenderer
{
	public abstract void Draw(PaintEventArgs e, UiPanel ctl);

	public abstract void GetBorderExtents(UiPanel ctl, out int left, out int top,
		out int right, out int bottom);

	public abstract bool IsInsideCaption(int x, int y);

	public abstract void GetTransparentBorderExtents(UiPanel ctl, out int left, out int top,
		out int right, out int bottom);

	public abstract bool HasTransparentArea(UiPanel ctl);

}

/// <summary>
/// Every query on this renderer returns zero or false, and Draw paints nothing, so a panel using it
/// has no border or caption band.
/// </summary>
internal class NullPanelRenderer : PanelRenderer
{
	public override void Draw(PaintEventArgs e, UiPanel ctl)
	{
	}

	public override void GetBorderExtents(UiPanel ctl, out int left, out int top, out int right, out int bottom)
	{
		left = top = right = bottom = 0;
	}

	public override bool IsInsideCaption(int x, int y)
	{
		return false;
	}

	public override void GetTransparentBorderExtents(UiPanel ctl, out int left, out int top, out int right, out int bottom)
	{
		left = right = top = bottom = 0;
	}

	public override bool HasTransparentArea(UiPanel ctl)
	{
		return false;
	}

}

internal partial class ClassicPanelRenderer : PanelRenderer
{
	/// <summary>
	/// This value is added to each measured button caption width, and it is also used as the gap on
	/// each side of the caption text.
	/// </summary>
	private const int CaptionHeightMargin = 4;

	/// <summary>
	/// The inner and outer caption margins are both set to captionMargin.
	/// </summary>
	public ClassicPanelRenderer(int borderMargin, int captionMargin) : this(borderMargin, captionMargin, captionMargin)
	{
	}

	/// <summary>
	/// CaptionMarginInner is the gap between the display rectangle and the caption.
	/// CaptionMarginOuter only adds to the caption band height reserved in GetBorderExtents.
	/// </summary>
	protected int CaptionMarginInner = 0;
	protected int CaptionMarginOuter = 0;
	protected int BorderMargin = 1;
	/// <summary>
	/// The caption and text rectangles are rewritten by every layoutPanel call. They start empty,
	/// so IsInsideCaption returns false before the first paint.
	/// </summary>
	protected Rectangle CaptionRectangle = Rectangle.Empty;
	protected Rectangle CaptionTextRectangle = Rectangle.Empty;

	public ClassicPanelRenderer(int borderMargin, int captionMarginInner, int captionMarginOuter)
	{
		BorderMargin = borderMargin;
		CaptionMarginInner = captionMarginInner;
		CaptionMarginOuter = captionMarginOuter;
	}

	/// <summary>
	/// Each side gets BorderMargin plus BorderWidth, and one side also gets the caption band.
	/// Example: margin 1, width 2, font height 13, and both caption margins 2 with a top alignment
	/// give top = 3 + 17 = 20, while the other three sides get 3.
	/// </summary>
	public override void GetBorderExtents(UiPanel ctl, out int left, out int top, out int right, out int bottom)
	{
		right = bottom = left = top = BorderMargin;
		right += ctl.BorderWidth;
		bottom += ctl.BorderWidth;
		left += ctl.BorderWidth;
		top += ctl.BorderWidth;
		var captionHeight = 0;
		// A caption band is reserved only when there is text or at least one button.
		if (ctl.Text != string.Empty || ctl.Buttons.Count > 0)
		{
			captionHeight = ctl.CaptionFont.Height + CaptionMarginInner + CaptionMarginOuter;
		}
		// Only the three Top alignments put the band on top; every other alignment puts it at the
		// bottom.
		if (ctl.CaptionAlignmentMode == CaptionAlignment.TopCenter || ctl.CaptionAlignmentMode == CaptionAlignment.TopLeft || ctl.CaptionAlignmentMode == CaptionAlignment.TopRight)
		{
			top += captionHeight;
		}
		else
		{
			bottom += captionHeight;
		}
	}

	public override bool IsInsideCaption(int x, int y)
	{
		return CaptionRectangle.Contains(x, y);
	}

	public override void Draw(PaintEventArgs e, UiPanel ctl)
	{
		var g = e.Graphics;
		g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
		// The clip covers the whole control minus the display rectangle, so painting here never
		// reaches the client area that holds child controls.
		var clip = new Region(new Rectangle(new Point(0, 0), ctl.Bounds.Size));
		clip.Exclude(ctl.DisplayRectangle);
		g.Clip = clip;
		// Layout has to run before drawing, because drawCaptionText and drawButtons read the
		// rectangles and hitBounds that layoutPanel writes.
		layoutPanel(g, ctl);
		drawPanel(g, ctl);
		drawCaptionText(g, CaptionTextRectangle, ctl);
		drawButtons(g, ctl);
	}

	public override void GetTransparentBorderExtents(UiPanel ctl, out int left, out int top, out int right, out int bottom)
	{
		left = right = top = bottom = 0;
	}

	public override bool HasTransparentArea(UiPanel ctl)
	{
		return false;
	}

	/// <summary>
	/// The caption takes the display rectangle's width and is one font height tall. It sits above
	/// the display rectangle, or below it, with CaptionMarginInner as the gap. Buttons are packed
	/// from the caption's left edge: Near buttons stay there, and the run of all other buttons is
	/// then shifted to end at the right edge.
	/// </summary>
	protected virtual void layoutPanel(Graphics g, UiPanel ctl)
	{
		//store topleft position of the caption
		CaptionRectangle = ctl.DisplayRectangle;
		CaptionRectangle.Height = ctl.CaptionFont.Height;
		if (ctl.CaptionAlignmentMode == CaptionAlignment.TopCenter || ctl.CaptionAlignmentMode == CaptionAlignment.TopLeft || ctl.CaptionAlignmentMode == CaptionAlignment.TopRight)
		{
			CaptionRectangle.Offset(0, -CaptionMarginInner - CaptionRectangle.Height);
		}
		else
		{
			CaptionRectangle.Offset(0, ctl.DisplayRectangle.Height + CaptionMarginInner);
		}
		var rectLeftButton = CaptionRectangle;
		rectLeftButton.Width = 0;
		var rectRightButton = rectLeftButton;
		var widthLeft = 0;
		var widthRight = 0;
		foreach (PanelButton button in ctl.Buttons)
		{
			var captionSize = g.MeasureString(button.Caption, button.Font);
			// Each button is at least as wide as the caption is tall. Example: a caption measuring
			// 9.6 gives 9 + 4 = 13, and with a caption height of 15 the button width is 15.
			var width = Math.Max((int) captionSize.Width + CaptionHeightMargin, rectLeftButton.Height);
			if (button.Position == ButtonPosition.Near)
			{
				rectLeftButton.Width = width;
				// hitBounds is both the area drawn for the button and its hit target.
				button.hitBounds = rectLeftButton;
				rectLeftButton.Offset(width, 0);
				widthLeft += width;
			}
			else
			{
				rectRightButton.Width = width;
				button.hitBounds = rectRightButton;
				rectRightButton.Offset(width, 0);
				widthRight += width;
			}
		}

		//move right buttons to the right
		{
			if (widthRight > 0)
			{
				// Example: a 200-pixel caption with far buttons of 20 and 30 gives widthRight 50
				// and a shift of 150, so those buttons span x offsets 150 to 200 of the caption.
				var farShift = CaptionRectangle.Width - widthRight;
				foreach (PanelButton button in ctl.Buttons)
				{
					if (button.Position == ButtonPosition.Far)
					{
						button.hitBounds.Offset(farShift, 0);
					}
				}
			}
			//the text
			CaptionTextRectangle = CaptionRectangle;
			// The text area excludes both button runs plus a CaptionHeightMargin gap on each side,
			// and it starts right after the near buttons.
			CaptionTextRectangle.Width -= widthLeft + widthRight + (2 * CaptionHeightMargin);
			CaptionTextRectangle.Offset(widthLeft + CaptionHeightMargin, 0);
		}

	}

	protected virtual void drawPanel(Graphics g, UiPanel ctl)
	{
		var FullRect = ctl.Bounds;
		FullRect.Location = new Point(0, 0);
		// The fill covers the whole control, but the clip set in Draw limits it to the border
		// area.
		g.FillRectangle(new SolidBrush(ctl.BorderColor), FullRect);

		// The outline uses the border color at four fifths brightness, for example (200, 100, 50)
		// becomes (160, 80, 40).
		var borderColor = Color.FromArgb(ctl.BorderColor.R * 4 / 5, ctl.BorderColor.G * 4 / 5, ctl.BorderColor.B * 4 / 5);
		g.DrawRectangle(new Pen(borderColor), FullRect);
	}

	protected virtual void drawButtons(Graphics g, UiPanel ctl)
	{
		foreach (PanelButton ct in ctl.Buttons)
		{
			drawButton(g, ct.hitBounds, ct, ctl.BackColor);
		}
	}

	protected virtual void drawCaptionText(Graphics g, Rectangle rect, UiPanel ctl)
	{
		if (ctl.Text != string.Empty && ctl.CaptionFont != null && ctl.ForeColor != Color.Transparent)
		{
			var format = new StringFormat();
			// The two Left alignments map to Near and the two Center alignments to Center; any
			// other alignment maps to Far.
			format.Alignment = ctl.CaptionAlignmentMode == CaptionAlignment.BottomLeft || ctl.CaptionAlignmentMode == CaptionAlignment.TopLeft ? StringAlignment.Near : (ctl.CaptionAlignmentMode == CaptionAlignment.BottomCenter || ctl.CaptionAlignmentMode == CaptionAlignment.TopCenter) ? StringAlignment.Center : StringAlignment.Far;
			format.LineAlignment = StringAlignment.Center;
			format.Trimming = StringTrimming.EllipsisCharacter;
			// For fonts taller than 14 pixels, a white copy offset up-left and a black copy offset
			// down-right are drawn first. The offsets sum to zero, so the final caption-color text
			// lands at the original position.
			if (ctl.CaptionFont.Height > 14)
			{
				rect.Offset(-1, -1);
				g.DrawString(ctl.Text, ctl.CaptionFont, new SolidBrush(Color.White), rect, format);
				rect.Offset(2, 2);
				g.DrawString(ctl.Text, ctl.CaptionFont, new SolidBrush(Color.Black), rect, format);
				rect.Offset(-1, -1);
			}
			g.DrawString(ctl.Text, ctl.CaptionFont, new SolidBrush(ctl.CaptionColor), rect, format);
		}
	}

	protected virtual void getButtonBorderExtents(PanelButtonState buttonState, out int left, out int top, out int right, out int bottom)
	{
		// Every side is 1 pixel regardless of the button state.
		right = left = top = bottom = 1;
	}

}

internal class SkinPanelRenderer : ClassicPanelRenderer
{
	/// <summary>
	/// The skin offsets are the slice sizes at the bitmap's edges. They are also the fixed border
	/// thickness drawn on each side of the control.
	/// </summary>
	private int skinTop;
	private int skinBottom;
	private int skinLeft;
	private int skinRight;
	private int transparentTop;
	private int transparentBottom;
	private int transparentLeft;
	private int transparentRight;
	/// <summary>
	/// The caption band positions are set by SetCaptionLayout and used only when the caption
	/// overlaps the skin.
	/// </summary>
	private int topCaptionOffset;
	private int topCaptionHeight;
	private int bottomCaptionHeight;
	private int bottomCaptionOffset;

	/// <summary>
	/// The skin bitmap is loaded from an embedded resource whose name is the fixed prefix followed
	/// by resourceFileName.
	/// </summary>
	public SkinPanelRenderer(int captionMargin, string resourceFileName, int offsetLeft, int offsetTop, int offsetRight, int offsetBottom, int transpLeft, int transpTop, int transpRight, int transpBottom, bool captionOverlap) : this(captionMargin, new Bitmap(typeof(UiPanel).Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Panels.UiPanel.Resources." + resourceFileName)), offsetLeft, offsetTop, offsetRight, offsetBottom, transpLeft, transpTop, transpRight, transpBottom, captionOverlap)
	{
	}

	/// <summary>
	/// The slices are stored row by row at index row * 3 + column: 0 to 2 are the top row, 3 to 5
	/// the middle row and 6 to 8 the bottom row. drawPanel never draws the center slice 4.
	/// </summary>
	private Image[] ImgBorder = new Image[9];
	/// <summary>
	/// The cache starts as Color.Empty, so the first drawPanel with a real border color builds the
	/// tint attributes.
	/// </summary>
	private Color clBorderCache = Color.Empty;
	private ImageAttributes imAttrDisabled = null;
	private bool captionOverlap = false;

	/// <summary>
	/// The base gets border margin 0, inner caption margin captionMargin and outer margin 0,
	/// because the skin slices supply the border thickness.
	/// </summary>
	public SkinPanelRenderer(int captionMargin, Bitmap skinBitmap, int offsetLeft, int offsetTop, int offsetRight, int offsetBottom, int transpLeft, int transpTop, int transpRight, int transpBottom, bool captionOverlap) : base(0, captionMargin, 0)
	{
		// The offsets must leave at least one pixel of center in each direction. Example: a
		// 10-pixel-wide bitmap with left and right offsets of 5 throws.
		if (skinBitmap.Width <= offsetLeft + offsetRight || skinBitmap.Height <= offsetTop + offsetBottom)
		{
			throw new Exception("invalid offset values");
		}

		skinLeft = offsetLeft;
		skinTop = offsetTop;
		skinBottom = offsetBottom;
		skinRight = offsetRight;
		transparentLeft = transpLeft;
		transparentTop = transpTop;
		transparentBottom = transpBottom;
		transparentRight = transpRight;
		this.captionOverlap = captionOverlap;
		topCaptionOffset = topCaptionHeight = bottomCaptionHeight = bottomCaptionOffset = 0;
		// Example: a 30 by 30 bitmap with all offsets 8 gives x starts 0, 8 and 22 with widths 8,
		// 14 and 8, and the same values for y.
		var xposes = new int[] {0, offsetLeft, skinBitmap.Width - offsetRight};
		var yposes = new int[] {0, offsetTop, skinBitmap.Height - offsetBottom};
		var xWidths = new int[] {offsetLeft, skinBitmap.Width - offsetRight - offsetLeft, offsetRight};
		var yHeights = new int[] {offsetTop, skinBitmap.Height - offsetBottom - offsetTop, offsetBottom};
		for (var m = 0; m < 3; m++)
		{
			for (var r = 0; r < 3; r++)
			{
				var imgIndex = r * 3 + m;
				// Each slice is copied pixel by pixel into a new bitmap with the source pixel
				// format.
				var bm = new Bitmap(xWidths[m], yHeights[r], skinBitmap.PixelFormat);
				for (var x = 0; x < xWidths[m]; x++)
				{
					for (var y = 0; y < yHeights[r]; y++)
					{
						var cl = skinBitmap.GetPixel(x + xposes[m], y + yposes[r]);
						bm.SetPixel(x, y, cl);
					}
				}
				ImgBorder[imgIndex] = bm;
			}
		}
	}

	/// <summary>
	/// The top offset is measured down from the control's top edge and the bottom offset up from
	/// its bottom edge. Each height is the height of the skin band in which the caption is
	/// centered.
	/// </summary>
	public void SetCaptionLayout(int captionOffsetTop, int captionHeightTop, int captionOffsetBottom, int captionHeightBottom)
	{
		topCaptionOffset = captionOffsetTop;
		topCaptionHeight = captionHeightTop;
		bottomCaptionHeight = captionHeightBottom;
		bottomCaptionOffset = captionOffsetBottom;
	}

	/// <summary>
	/// After the base layout, an overlapping caption is moved so its vertical center matches the
	/// center of the skin's caption band. The text rectangle and button hitBounds move by the same
	/// amount to stay aligned. Example: a band offset of 4 and height of 20 give center 14. A
	/// caption at top 30 with height 13 has center 36, so everything shifts by -22.
	/// </summary>
	protected override void layoutPanel(Graphics g, UiPanel ctl)
	{
		base.layoutPanel(g, ctl);
		if (captionOverlap)
		{
			int captionOffset;
			int captionHeight;
			if (ctl.CaptionAlignmentMode == CaptionAlignment.TopCenter || ctl.CaptionAlignmentMode == CaptionAlignment.TopLeft || ctl.CaptionAlignmentMode == CaptionAlignment.TopRight)
			{
				captionOffset = topCaptionOffset;
				captionHeight = topCaptionHeight;
			}
			else
			{
				captionHeight = bottomCaptionHeight;
				// Example: with a control height of 200, a bottom offset of 4 and a band height of
				// 20, the band's top is at 176.
				captionOffset = ctl.Bounds.Height - bottomCaptionOffset - captionHeight;
			}
			var newCaptionOffset = captionOffset + captionHeight / 2 - (CaptionRectangle.Top + CaptionRectangle.Height / 2);
			CaptionRectangle.Offset(0, newCaptionOffset);
			CaptionTextRectangle.Offset(0, newCaptionOffset);
			foreach (PanelButton ct in ctl.Buttons)
			{
				ct.hitBounds.Offset(0, newCaptionOffset);
			}
		}
	}

	protected override void drawButtons(Graphics g, UiPanel ctl)
	{
		foreach (PanelButton ct in ctl.Buttons)
		{
			// When the caption overlaps the skin, the buttons sit on the border, so their face
			// uses the border color instead of the back color.
			drawButton(g, ct.hitBounds, ct, captionOverlap ? ctl.BorderColor : ctl.BackColor);
		}
	}

	protected override void drawButton(Graphics g, Rectangle rect, PanelButton button, Color faceColor)
	{
		if (button.buttonState != PanelButtonState.Disabled)
		{
			//first draw background gradient
			var r = rect;
			// The gradient spans twice the button height, so the filled button shows only its
			// upper half: faceColor fading to midway toward ControlPaint.Dark. Disabled buttons
			// skip the gradient.
			r.Height += rect.Height;
			Brush b = new System.Drawing.Drawing2D.LinearGradientBrush(r, faceColor, ControlPaint.Dark(faceColor), System.Drawing.Drawing2D.LinearGradientMode.Vertical);
			g.FillRectangle(b, rect);
		}

		base.drawButton(g, rect, button, faceColor);
	}

	protected override void drawPanel(Graphics g, UiPanel ctl)
	{
		var FullRect = ctl.Bounds;
		FullRect.Location = new Point(0, 0);

		// The tint matrix is rebuilt only when the border color changes. Each output channel is
		// the sum of the pixel's red, green and blue values times that channel of the border color
		// divided by 3. Example: a white skin pixel takes exactly the border color, mid-gray takes
		// half of it, and black stays black.
		if (ctl.BorderColor != clBorderCache)
		{
			//compute color factor
			var clRed = ctl.BorderColor.R / 255f / 3f;
			var clGreen = ctl.BorderColor.G / 255f / 3f;
			var clBlue = ctl.BorderColor.B / 255f / 3f;
			//compute new matrix
			var lMatrixElements = new float[][] {new float[] {clRed, clGreen, clBlue, 0f, 0f}, new float[] {clRed, clGreen, clBlue, 0f, 0f}, new float[] {clRed, clGreen, clBlue, 0f, 0f}, new float[] {0f, 0f, 0f, 1f, 0f}, new float[] {0f, 0f, 0f, 0f, 1f}};
			var imMatrix = new ColorMatrix(lMatrixElements);
			imAttrDisabled = new ImageAttributes();
			imAttrDisabled.ClearColorKey();
			imAttrDisabled.SetColorMatrix(imMatrix);
			clBorderCache = ctl.BorderColor;
		}

		// If the control is smaller than the fixed edges together, nothing is painted.
		if (skinTop + skinBottom > FullRect.Height || skinLeft + skinRight > FullRect.Width)
		{
			return;
		}

		// The top and bottom edge slices are tiled horizontally between the corners, and the left
		// and right slices are tiled vertically.
		var ImgBorderRc = new Rectangle(skinLeft, 0, FullRect.Width - skinLeft - skinRight, skinTop);
		drawImageExpander(g, ImgBorderRc, ImgBorder[1], false);
		ImgBorderRc = new Rectangle(skinLeft, FullRect.Height - skinBottom, FullRect.Width - skinLeft - skinRight, skinBottom);
		drawImageExpander(g, ImgBorderRc, ImgBorder[7], false);
		ImgBorderRc = new Rectangle(0, skinTop, skinLeft, FullRect.Height - skinTop - skinBottom);
		drawImageExpander(g, ImgBorderRc, ImgBorder[3], true);
		ImgBorderRc = new Rectangle(FullRect.Width - skinRight, skinTop, skinRight, FullRect.Height - skinTop - skinBottom);
		drawImageExpander(g, ImgBorderRc, ImgBorder[5], true);
		// The four corner slices are drawn once each at their natural size, with the same tint.
		g.DrawImage(ImgBorder[0], new Rectangle(0, 0, skinLeft, skinTop), 0, 0, skinLeft, skinTop, GraphicsUnit.Pixel, imAttrDisabled);
		g.DrawImage(ImgBorder[2], new Rectangle(FullRect.Width - skinRight, 0, skinRight, skinTop), 0, 0, skinRight, skinTop, GraphicsUnit.Pixel, imAttrDisabled);
		g.DrawImage(ImgBorder[6], new Rectangle(0, FullRect.Height - skinBottom, skinLeft, skinBottom), 0, 0, skinLeft, skinBottom, GraphicsUnit.Pixel, imAttrDisabled);
		g.DrawImage(ImgBorder[8], new Rectangle(FullRect.Width - skinRight, FullRect.Height - skinBottom, skinRight, skinBottom), 0, 0, skinRight, skinBottom, GraphicsUnit.Pixel, imAttrDisabled);
	}

	/// <summary>
	/// Each side is BorderWidth plus that side's skin thickness. The caption band is added only
	/// when the caption does not overlap the skin, because an overlapping caption sits inside the
	/// skin border.
	/// </summary>
	public override void GetBorderExtents(UiPanel ctl, out int left, out int top, out int right, out int bottom)
	{
		top = bottom = left = right = ctl.BorderWidth;
		top += skinTop;
		bottom += skinBottom;
		left += skinLeft;
		right += skinRight;

		if (!captionOverlap)
		{
			var captionHeight = 0;
			if (ctl.Text != string.Empty || ctl.Buttons.Count > 0)
			{
				captionHeight = ctl.CaptionFont.Height + CaptionMarginInner + CaptionMarginOuter;
			}
			if (ctl.CaptionAlignmentMode == CaptionAlignment.TopCenter || ctl.CaptionAlignmentMode == CaptionAlignment.TopLeft || ctl.CaptionAlignmentMode == CaptionAlignment.TopRight)
			{
				top += captionHeight;
			}
			else
			{
				bottom += captionHeight;
			}
		}
	}

	public override void GetTransparentBorderExtents(UiPanel ctl, out int left, out int top, out int right, out int bottom)
	{
		left = transparentLeft;
		top = transparentTop;
		bottom = transparentBottom;
		right = transparentRight;
	}

	public override bool HasTransparentArea(UiPanel ctl)
	{
		// A transparent area is reported when the four transparent extents sum to more than zero.
		return (transparentLeft + transparentTop + transparentBottom + transparentRight > 0);
	}

	/// <summary>
	/// The image is repeated along the band from its start, first as whole tiles while they fit and
	/// then as one tile cropped from the image's top-left for the remainder. Across the band, the
	/// tile keeps the image's own size. Example: a 50-pixel band from 0 with a 14-pixel tile draws
	/// whole tiles at 0, 14 and 28, then an 8-pixel-wide piece at 42.
	/// </summary>
	private void drawImageExpander(Graphics g, Rectangle rectBand, Image img, bool vertical)
	{
		var rectCur = new Rectangle(rectBand.Location, new Size(img.Width, img.Height));
		int imgSz;
		int coordinate;
		int coordinateMax;
		if (vertical)
		{
			imgSz = img.Height;
			coordinate = rectBand.Top;
			coordinateMax = rectBand.Bottom - imgSz;
		}
		else
		{
			imgSz = img.Width;
			coordinate = rectBand.Left;
			coordinateMax = rectBand.Right - imgSz;
		}

		while (coordinate <= coordinateMax)
		{
			g.DrawImage(img, rectCur, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, imAttrDisabled);
			if (vertical)
			{
				rectCur.Offset(0, imgSz);
			}
			else
			{
				rectCur.Offset(imgSz, 0);
			}
			coordinate += imgSz;
		}
		if (coordinate < coordinateMax + imgSz)
		{
			if (vertical)
			{
				rectCur.Height = coordinateMax + imgSz - coordinate;
			}
			else
			{
				rectCur.Width = coordinateMax + imgSz - coordinate;
			}
			g.DrawImage(img, rectCur, 0, 0, rectCur.Width, rectCur.Height, GraphicsUnit.Pixel, imAttrDisabled);
		}
	}

}
internal class ShadowPanelRenderer : ClassicPanelRenderer
{
	/// <summary>
	/// The corner radius also sets the top and bottom extents. The two offsets become the base's
	/// border margin and inner caption margin.
	/// </summary>
	private const int ShadowCornerRadius = 10;
	private const int FullShadowInvisibleOffset = 2;
	private const int ShadowInvisibleOffset = 7;
	/// <summary>
	/// Both values are percentages of the panel's BorderWidth.
	/// </summary>
	private int topLeftShadowPercent = 0;
	private int bottomRightShadowPercent = 0;

	public ShadowPanelRenderer(int shadowOffsetTopLeft, int shadowOffsetBottomRight) : base(ShadowInvisibleOffset, FullShadowInvisibleOffset, 0)
	{
		topLeftShadowPercent = shadowOffsetTopLeft;
		bottomRightShadowPercent = shadowOffsetBottomRight;
	}

	protected override void drawPanel(Graphics g, UiPanel ctl)
	{
		// Shadow sizes use integer division. Example: BorderWidth 10 and 50 percent give 5, while
		// 15 percent gives 1.
		var ShadowSizeTopLeft = ctl.BorderWidth * topLeftShadowPercent / 100;
		var ShadowSizeBottomRight = ctl.BorderWidth * bottomRightShadowPercent / 100;
		var ShadowSize = Math.Max(Math.Max(ShadowSizeTopLeft, ShadowSizeBottomRight), 0);
		var BackRect = ctl.Bounds;
		BackRect.Location = new Point(0, 0);
		var wndRect = BackRect;
		// A negative size insets the shadow shape on that side instead of the panel.
		if (ShadowSizeTopLeft < 0)
		{
			wndRect.Offset(-ShadowSizeTopLeft, -ShadowSizeTopLeft);
			wndRect.Height += ShadowSizeTopLeft;
			wndRect.Width += ShadowSizeTopLeft;
		}
		if (ShadowSizeBottomRight < 0)
		{
			wndRect.Height += ShadowSizeBottomRight;
			wndRect.Width += ShadowSizeBottomRight;
		}
		var wndPath = CreateRoundedPath(wndRect, ShadowCornerRadius);

		var wndBrush = new System.Drawing.Drawing2D.PathGradientBrush(wndPath);
		// The shadow fades from black at its center to the parent's back color at its edge.
		// FocusScales keeps the black core inset by ShadowSize. Example: a width of 200 with
		// ShadowSize 5 gives a horizontal scale of 1 - 10 / 200 = 0.95.
		wndBrush.SurroundColors = new Color[] {ctl.Parent.BackColor};
		wndBrush.CenterColor = Color.Black;

		wndBrush.FocusScales = new PointF((1 - 2 * (float) ShadowSize / wndRect.Width), (1 - 2 * (float) ShadowSize / wndRect.Height));

		g.FillPath(wndBrush, wndPath);

		var backRect = BackRect;
		// Positive shadow sizes shrink the panel shape, leaving the shadow visible on that side.
		if (ShadowSizeTopLeft > 0)
		{
			backRect.Offset(ShadowSizeTopLeft, ShadowSizeTopLeft);
			backRect.Height -= ShadowSizeTopLeft;
			backRect.Width -= ShadowSizeTopLeft;
		}
		if (ShadowSizeBottomRight > 0)
		{
			backRect.Height -= ShadowSizeBottomRight;
			backRect.Width -= ShadowSizeBottomRight;
		}

		var backPath = CreateRoundedPath(backRect, ShadowCornerRadius);
		// The panel shape is filled with the border color and outlined at four fifths brightness.
		// The clip from Draw keeps both inside the border area.
		g.FillPath(new SolidBrush(ctl.BorderColor), backPath);

		var borderColor = Color.FromArgb(ctl.BorderColor.R * 4 / 5, ctl.BorderColor.G * 4 / 5, ctl.BorderColor.B * 4 / 5);
		g.DrawPath(new Pen(borderColor), backPath);
	}

	/// <summary>
	/// The base extents are 7 on the left and right and 10 on the top and bottom, plus any positive
	/// shadow size on that side. A caption band of font height plus 2 is added. Example:
	/// BorderWidth 10, percents 0 and 50 and font height 13 with a top caption give left 7, right
	/// 12, top 25 and bottom 15.
	/// </summary>
	public override void GetBorderExtents(UiPanel ctl, out int left, out int top, out int right, out int bottom)
	{
		right = left = ShadowInvisibleOffset;
		bottom = top = ShadowCornerRadius;
		var ShadowSizeTopLeft = ctl.BorderWidth * topLeftShadowPercent / 100;
		var ShadowSizeBottomRight = ctl.BorderWidth * bottomRightShadowPercent / 100;

		if (ShadowSizeTopLeft > 0)
		{
			left = left + ShadowSizeTopLeft;
			top = top + ShadowSizeTopLeft;
		}
		if (ShadowSizeBottomRight > 0)
		{
			right = right + ShadowSizeBottomRight;
			bottom = bottom + ShadowSizeBottomRight;
		}

		var captionHeight = 0;
		if (ctl.Text != string.Empty || ctl.Buttons.Count > 0)
		{
			captionHeight = ctl.CaptionFont.Height + FullShadowInvisibleOffset;
		}

		if (ctl.CaptionAlignmentMode == CaptionAlignment.TopCenter || ctl.CaptionAlignmentMode == CaptionAlignment.TopLeft || ctl.CaptionAlignmentMode == CaptionAlignment.TopRight)
		{
			top += captionHeight;
		}
		else
		{
			bottom += captionHeight;
		}
	}

	/// <summary>
	/// The transparent band has no horizontal part except positive shadow sizes, and vertically it
	/// is the corner radius plus any positive shadow size.
	/// </summary>
	public override void GetTransparentBorderExtents(UiPanel ctl, out int left, out int top, out int right, out int bottom)
	{
		left = right = 0;
		top = bottom = ShadowCornerRadius;
		var ShadowSizeTopLeft = ctl.BorderWidth * topLeftShadowPercent / 100;
		var ShadowSizeBottomRight = ctl.BorderWidth * bottomRightShadowPercent / 100;
		if (ShadowSizeTopLeft > 0)
		{
			left = left + ShadowSizeTopLeft;
			top = top + ShadowSizeTopLeft;
		}
		if (ShadowSizeBottomRight > 0)
		{
			right = right + ShadowSizeBottomRight;
			bottom = bottom + ShadowSizeBottomRight;
		}
	}

	public override bool HasTransparentArea(UiPanel ctl)
	{
		// This depends only on BorderWidth, not on the shadow percentages.
		return ctl.BorderWidth > 0;
	}

	/// <summary>
	/// The path runs clockwise from the top-left corner: a 90-degree arc of the given radius at
	/// each corner, joined by straight edges.
	/// </summary>
	protected System.Drawing.Drawing2D.GraphicsPath CreateRoundedPath(Rectangle r, int radius)
	{
		var cornerTotalWidth = radius * 2;
		var path = new System.Drawing.Drawing2D.GraphicsPath();
		// The corners are ordered Top Left, Top Right, Bottom Right, Bottom Left
		path.AddArc(r.Left, r.Top, cornerTotalWidth, cornerTotalWidth, 180, 90);

		path.AddLine(r.Left + radius, r.Top, r.Right - radius, r.Top);

		path.AddArc(r.Right - cornerTotalWidth, r.Top, cornerTotalWidth, cornerTotalWidth, 270, 90);

		path.AddLine(r.Right, r.Top + radius, r.Right, r.Bottom - radius);

		path.AddArc(r.Right - cornerTotalWidth, r.Bottom - cornerTotalWidth, cornerTotalWidth, cornerTotalWidth, 0, 90);

		path.AddLine(r.Right - radius, r.Bottom, r.Left + radius, r.Bottom);

		path.AddArc(r.Left, r.Bottom - cornerTotalWidth, cornerTotalWidth, cornerTotalWidth, 90, 90);

		path.AddLine(r.Left, r.Bottom - radius, r.Left, r.Top + radius);
		return path;
	}

}
