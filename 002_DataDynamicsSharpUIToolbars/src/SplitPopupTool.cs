/*
 * Lays out and paints a button whose face has a separate drop-down segment beside the main caption
 * or icon. CalcSize sizes the button, and the drop-down area and triangle inside it, for toolbars;
 * it hands off to CalcPopupMenuToolSize when the owner band is a PopupMenu. SetLocation,
 * SetPopupLocation and SetPopupWidth then place those rectangles, and HitTest reads _dropDownArea
 * to tell a drop-down click from a main-button click. Assigning a PopupCommand builds its popup
 * right away when the manager redraws automatically. Otherwise the build waits behind
 * _needsRefresh until Refresh runs. Painting goes through per-style switches that call the painter
 * for the manager's current ToolbarStyle.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// A ButtonTool with a second hit region, the drop-down segment. Size, position and drawing all
	/// keep the drop-down area and its arrow glyph in step with the rest of the button's
	/// rectangles.
	/// </summary>
	public class SplitPopupTool : ButtonTool
	{
		/// <summary>
		/// Bounds of the drop-down segment. Its size comes from CalcSize or CalcPopupMenuToolSize
		/// and its position from SetLocation, SetPopupLocation or SetPopupWidth. HitTest uses it to
		/// return SubBandArea, so a layout step left out here makes clicks land in the wrong
		/// region.
		/// </summary>
		private Rectangle _dropDownArea;
		/// <summary>
		/// Bounds of the arrow glyph drawn inside the drop-down segment. It is 13x7 with large
		/// icons, 5x3 otherwise, and a fixed 4x8 in popup menus. Each layout path centres it
		/// vertically within the button.
		/// </summary>
		private Rectangle _dropDownTriangle;
		/// <summary>
		/// Set when a PopupCommand is assigned while there is no band, no manager, or AutoRedraw is
		/// off. Refresh clears it and builds the popup at that point.
		/// </summary>
		private bool _needsRefresh = false;
		public SplitPopupTool() : base ()
		{
		}
		/// <summary>
		/// Copy constructor used by Clone. Images are refreshed after the base copy so the clone's
		/// cached images match the copied settings.
		/// </summary>
		internal SplitPopupTool(SplitPopupTool button, Band band, string name) : base(button,band,name)
		{
			RefreshImages();
		}
		public override Tool Clone()
		{
			// The clone keeps this tool's owner band but gets an empty name.
			SplitPopupTool newTool = new SplitPopupTool(this, this.ownerBand, string.Empty);
			return newTool;
		}
		/// <summary>
		/// Gets/sets the command associated with the button.
		/// </summary>
		public override Command Command
		{
			get
			{
				return base.Command;
			}
			set
			{
				// Assigning the same command again does nothing, so its popup is not built a
				// second time.
				if (base.Command != value)
				{
					base.Command = value;
					if (value is PopupCommand)
					{
						// The popup is built only when a band, a manager and AutoRedraw are all
						// present. In any other case the build is deferred to Refresh through
						// _needsRefresh.
						if (this.ownerBand == null || this.ownerBand.UiToolbarManager == null || !this.ownerBand.UiToolbarManager.AutoRedraw)
						{
							this._needsRefresh = true;
						}
						else
						{
							((PopupCommand)value).Create(this);
						}
					}
				}
			}
		}
		protected override void Refresh()
		{
			// Returning here leaves _needsRefresh set, so a deferred popup build waits until the
			// tool has a band and a manager.
			if (this.ownerBand == null) return;
			UiToolbarManager manager = this.ownerBand.UiToolbarManager;
			if (manager == null) return;
			if (this._needsRefresh)
			{
				// The flag is cleared before Create runs, so the deferred build happens once per
				// pending assignment.
				this._needsRefresh = false;
				// The command may have been replaced by a non-popup command since the build was
				// deferred, so the type is checked again.
				if (this.Command is PopupCommand)
				{
					((PopupCommand)this.Command).Create(this);
				}
			}
			// The deferred popup build above still runs when AutoRedraw is off; only the repaint
			// is skipped.
			if (manager.AutoRedraw)
			{
				base.Refresh();
			}

		}
		protected override bool HasSubBand
		{
			get
			{
				// Reports a sub-band as soon as a sub-band popup object is attached, whatever the
				// command is.
				return (subBandPopup != null);
			}
		}
		/// <summary>
		/// Bounds come from Location and Size, and a point inside them is then tested against the
		/// drop-down area. Example: Location (10,5), Size 40x22, drop-down area X 40, width 10 and
		/// full height: point (45,10) gives SubBandArea, (20,10) gives Normal, and (60,10) gives
		/// None. A point inside _dropDownArea but outside the tool bounds still gives None.
		/// </summary>
		protected override ToolHitTestValues HitTest(Point pt)
		{
			Rectangle temp = Rectangle.Empty;
			temp.Location = this.Location;
			temp.Size = this.Size;
			if (temp.Contains(pt))
			{
				if (this._dropDownArea.Contains(pt))
				{
					return ToolHitTestValues.SubBandArea;
				}
				return ToolHitTestValues.Normal;
			}
			return ToolHitTestValues.None;
		}
		/// <summary>
		/// Stretches the button to iWidth, for example to match the widest row of a popup. In
		/// left-to-right layouts the triangle and drop-down area are re-anchored to the new right
		/// edge. In right-to-left layouts they keep their X, because they sit on the left.
		/// </summary>
		protected override void SetPopupWidth(Graphics graphics, int iWidth)
		{
			base.SetPopupWidth(graphics, iWidth);


			Rectangle temp;
			if( !this.ownerBand.UiToolbarManager.RightToLeftInternal )
			{
				temp = this._dropDownTriangle;
				// The triangle sits 7 pixels in from the right edge, measured to its right side.
				// Example: Location.X 0, iWidth 150, triangle width 4 gives X = 150 - (4 + 7) =
				// 139.
				temp.X = this.Location.X + iWidth - (temp.Width + 7);
				this._dropDownTriangle = temp;

				temp = this._dropDownArea;
				// Example: Location.X 0, iWidth 150, area width 12 gives X = 138, flush with the
				// right edge.
				temp.X = this.Location.X + iWidth - temp.Width;
				this._dropDownArea = temp;
			}
			Size buttonSize = this.ButtonSize;
			buttonSize.Width = iWidth;
			this.ButtonSize = buttonSize;
		}
		/// <summary>
		/// Computes ButtonSize and the sizes of the image, text, border, extra and drop-down
		/// rectangles. Positions are left to SetLocation. Without a parent band, a manager, or a
		/// live parent control, the method returns and keeps the previous layout.
		/// </summary>
		protected override void CalcSize(Graphics graphics)
		{
			if(this.ParentBand == null)
			{
				return;
			}
			if(this.ParentBand.UiToolbarManager == null)
			{
				return;
			}
			if(this.ParentBand.UiToolbarManager.Parent == null
				|| this.ParentBand.UiToolbarManager.Parent.Disposing)
			{
				return;
			}
			// Menu rows use a different layout: text, shortcut and a check or image column. The
			// flag at needsSizeCalc is not cleared on this path.
			if (this.ownerBand is PopupMenu)
			{
				this.CalcPopupMenuToolSize(graphics);
				return;
			}

			// Cleared only once the guards above pass, so a tool that could not be measured stays
			// marked for a later size pass.
			this.needsSizeCalc = false;

			// Kept so the toolbar is invalidated only when the computed size actually changes.
			Size previousSize = this.Size;

			const int BUTTON_EDGE_WIDTH = 1;
			const int BUTTON_EDGE_HEIGHT = 1;
			const int SIDE_EDGE_WIDTH = 1;
			const int SIDE_EDGE_HEIGHT = 1;
			const int BUTTON_EXTRA_WIDTH = 2;
			const int IMAGE_WIDTH = 16;
			const int IMAGE_HEIGHT = 16;
			ToolbarStyles style = this.ownerBand.UiToolbarManager.ToolbarStyle;
			// Per-style amount trimmed from the final width. It is zero for any style outside the
			// four handled in GetBorderWidth.
			int imageTextOffset = this.GetBorderWidth(style);
			// Images are reloaded before NormalImage is read, so the measurement uses the current
			// image.
			if (this.NeedsImageReload)
			{
				this.RefreshImages();
			}
			Size size = Size.Empty;

			// Get the image size
			Image image = this.NormalImage;
			// Icon-only with no image still reserves a 16x16 image cell. Example with HPadding 2
			// and VPadding 2: width = 2 + 1 + 2 + 16 + 4 = 25, height = 2 + 1 + 1 + 16 + 4 = 24,
			// before the arrow width is added.
			if (image == null && this.captionStyleValue == ToolCaptionStyles.IconOnly)
			{
				size = this.ButtonSize;
				size.Width = BUTTON_EDGE_WIDTH * 2 + SIDE_EDGE_WIDTH + BUTTON_EXTRA_WIDTH + IMAGE_WIDTH + this.ParentBand.ToolsHPadding * 2;
				size.Height = BUTTON_EDGE_WIDTH * 2 + BUTTON_EDGE_HEIGHT + SIDE_EDGE_HEIGHT + IMAGE_HEIGHT + this.ParentBand.ToolsVPadding * 2;

				// Set the drop down area to 0
				this._dropDownArea.Size = Size.Empty;

				// the Size here represents the width of the drop down arrow.
				this._dropDownArea.Width += this.GetArrowLeftPadding(style);
				// Arrow segment width = style left padding + glyph width (13 with large icons, 5
				// otherwise) + style right padding. The same sum is repeated in the general path
				// below.
				if( this.ownerBand.UiToolbarManager.LargeIcons )
					this._dropDownArea.Width += 13;
				else
					this._dropDownArea.Width += 5;
				this._dropDownArea.Width += this.GetArrowRightPadding(style);

				// Set the areas in the caption.
				size.Width += this._dropDownArea.Width;
				// The drop-down segment spans the full button height, so clicks anywhere in that
				// column hit it.
				this._dropDownArea.Height = size.Height;

				if (this.ownerBand.UiToolbarManager.LargeIcons)
				{
					this._dropDownTriangle.Width = 13;
					this._dropDownTriangle.Height = 7;
				}
				else
				{
					this._dropDownTriangle.Width = 5;
					this._dropDownTriangle.Height = 3;
				}

				// The border offset is taken off after the arrow width has been added, so it
				// reduces the total button width.
				size.Width -= imageTextOffset;

				this.ButtonSize = size;

				// The image rectangle is set to the placeholder 16x16 even though there is no
				// image to draw.
				Rectangle rectFrame = this.imageAreaRect;
				rectFrame.Width = IMAGE_WIDTH;
				rectFrame.Height = IMAGE_HEIGHT;
				this.imageAreaRect = rectFrame;

				rectFrame = this.extraArea;
				rectFrame.Size = this.ButtonSize;
				this.extraArea = rectFrame;
				rectFrame = this.borderAreaRect;
				rectFrame.Size = this.ButtonSize;
				this.borderAreaRect = rectFrame;
				rectFrame = this.textAreaRect;
				// No caption is shown in this mode, so the text rectangle is emptied.
				rectFrame.Size = Size.Empty;
				this.textAreaRect = rectFrame;

				// Size is compared with the value captured on entry; only a change marks the
				// toolbar for redraw.
				if (!this.Size.Equals(previousSize))
				{
					// Mark the toolbar to redraw.
					this.NeedsInvalidate = true;
				}
				return;
			}

			// Get the size of the image, bordered by more things
			Size imageSize = Size.Empty;

			// Bands that are not PopupBand are cast to DockableBand. Any such band docked Left or
			// Right is vertical, and every other placement counts as horizontal.
			bool toolbarIsHorizontal = this.ownerBand is PopupBand ||
				(((DockableBand)this.ownerBand).DockingArea != DockAreaTypes.Left &&
				((DockableBand)this.ownerBand).DockingArea != DockAreaTypes.Right);
			// Image cell = image size + band padding on both sides + edge widths. Example: a 16x16
			// image with HPadding 2 and VPadding 3 gives 16 + 4 + 2 + 1 + 2 = 25 wide and 16 + 6 +
			// 2 + 1 + 1 = 26 high.
			if (image != null)
			{
				Rectangle imageFrame = Rectangle.Empty;
				imageFrame.Size = image.Size;
				this.imageAreaRect = imageFrame;

				imageSize.Width =
					imageFrame.Width + this.ParentBand.ToolsHPadding * 2 +
					BUTTON_EDGE_WIDTH * 2 +	SIDE_EDGE_WIDTH + BUTTON_EXTRA_WIDTH;

				imageSize.Height =
					imageFrame.Height + this.ParentBand.ToolsVPadding * 2 +
					BUTTON_EDGE_WIDTH * 2 + BUTTON_EDGE_HEIGHT + SIDE_EDGE_HEIGHT;
			}

			SizeF stringSize = SizeF.Empty;
			Rectangle captionFrame = this.textAreaRect;

			captionFrame.Size = Size.Empty;
			// The caption is measured without its accelerator marker, so the marker character does
			// not add width.
			if (this.textWithoutAccelerator != null && this.textWithoutAccelerator.Length > 0)
			{
				StringFormat stringFormat;
				try
				{
					// Typographic format with NoWrap and a 2000-pixel layout width, so the whole
					// caption is measured on one line.
					stringFormat = new StringFormat(StringFormat.GenericTypographic);

					stringFormat.FormatFlags |= StringFormatFlags.NoWrap;
					stringSize = graphics.MeasureString(this.textWithoutAccelerator, this.ParentBand.UiToolbarManager.Font, 2000, stringFormat);

					// A fixed 0.19 pixel is added to the measured height; the later
					// Convert.ToInt32 then rounds it to a whole pixel.
					stringSize.Height += 0.19f;

					// acceleratorIndex -1 means no accelerator; otherwise the underline's width
					// (separatorWidth) and offset from the caption's left edge (extraSpacing) are
					// measured.
					if (this.acceleratorIndex != -1)
					{
						// For a leading accelerator, the first character's width is taken as
						// width(first two characters) minus width(second character), which folds
						// any pairing between them into the result. For a one-character caption it
						// is simply the Accelerator width.
						if (this.acceleratorIndex == 0)
						{
							this.extraSpacing = 0;
							float widthA = graphics.MeasureString(this.Accelerator, this.ParentBand.UiToolbarManager.Font, 2000, stringFormat).Width;
							float widthAB = widthA;
							float widthB = 0.0F;
							if (this.textWithoutAccelerator.Length > 1)
							{
								widthB = graphics.MeasureString(this.textWithoutAccelerator.Substring(1, 1), this.ParentBand.UiToolbarManager.Font, 2000, stringFormat).Width;
								widthAB = graphics.MeasureString(this.textWithoutAccelerator.Substring(0, 2), this.ParentBand.UiToolbarManager.Font, 2000, stringFormat).Width;
							}
							this.separatorWidth = Convert.ToInt32(Math.Round(widthAB - widthB, 0));
						}
						else
						{
							// Example: caption "Save As" with index 5: widthAB = width("Save A")
							// and widthA = width("Save "). The underline width is their difference
							// less 0.19, rounded, and the offset is widthA less 0.19.
							float widthAB = graphics.MeasureString(this.textWithoutAccelerator.Substring(0, this.acceleratorIndex + 1), this.ParentBand.UiToolbarManager.Font, 2000, stringFormat).Width;
							float widthA = graphics.MeasureString(this.textWithoutAccelerator.Substring(0, this.acceleratorIndex), this.ParentBand.UiToolbarManager.Font, 2000, stringFormat).Width;
							this.separatorWidth = Convert.ToInt32(Math.Round(widthAB - widthA - 0.19, 0));
							this.extraSpacing = Convert.ToInt32(widthA - 0.19);
						}
						// One pixel is taken off every accelerator underline. SetPopupLocation
						// skips the underline when the result is not positive.
						this.separatorWidth--;
					}
					else
					{
						this.extraSpacing = 0;
						this.separatorWidth = 0;
					}
				}
				catch (ArithmeticException)
				{
				}

				// On a vertical toolbar the caption is turned sideways, so the measured width
				// becomes the frame's height and the measured height its width.
				if (toolbarIsHorizontal)
				{
					captionFrame.Height = Convert.ToInt32(stringSize.Height);
					captionFrame.Width = Convert.ToInt32(stringSize.Width);
					captionFrame.Width += this.GetCaptionWidthPadding(this.ownerBand.UiToolbarManager.ToolbarStyle);
				}
				else
				{
					captionFrame.Height = Convert.ToInt32(stringSize.Width) + this.GetCaptionHeightPadding(this.ownerBand.UiToolbarManager.ToolbarStyle);
					captionFrame.Width = Convert.ToInt32(stringSize.Height);
				}
				this.textAreaRect = captionFrame;
			}

			Size textElementSize = Size.Empty;
			// Uses Text rather than the accelerator-free text, and IconOnly suppresses the text
			// element even when text exists.
			if (this.Text != null && this.Text.Length > 0 && this.captionStyleValue != ToolCaptionStyles.IconOnly)
			{
				if (toolbarIsHorizontal)
				{
					textElementSize.Width = captionFrame.Width + this.ParentBand.ToolsHPadding * 2 + BUTTON_EDGE_WIDTH * 2 * 2;
					// Text element height is a fixed 22 plus vertical padding on horizontal bars;
					// width is a fixed 21 plus horizontal padding on vertical ones.
					textElementSize.Height = 22 + this.ParentBand.ToolsVPadding * 2;
				}
				else
				{
					textElementSize.Height = captionFrame.Height + this.ParentBand.ToolsVPadding * 2 + BUTTON_EDGE_WIDTH * 2 * 2;
					textElementSize.Width = 21 + this.ParentBand.ToolsHPadding * 2;
				}
			}
			else
			{
				// With no visible text the accelerator metrics are zeroed, so no underline is
				// positioned later.
				this.extraSpacing = 0;
				this.separatorWidth = 0;
				// The text element of the button has no height or width.
				textElementSize = Size.Empty;
			}

			Size temp = Size.Empty;
			// Default and TextOnlyInMenus size like an image-only button, IconAndText combines the
			// image and text cells, and TextOnly uses the text cell alone.
			switch (this.captionStyleValue)
			{
				case ToolCaptionStyles.Default:
				case ToolCaptionStyles.TextOnlyInMenus:
					temp.Height = imageSize.Height;
					temp.Width = imageSize.Width;
					break;
				case ToolCaptionStyles.IconAndText:
					temp.Height = imageSize.Height;
					temp.Width = imageSize.Width;
					// Text above or below the image: the width becomes the larger of the two
					// cells, and the height grows by the text cell minus the padding the image
					// cell already includes. Example: image 25x26, text cell 60x26, VPadding 2:
					// the width becomes 60 and the height 26 + 26 - (4 + 4) = 44.
					if (this.TextAlign == ToolAlignTypes.Above || this.TextAlign == ToolAlignTypes.Below)
					{
						if (toolbarIsHorizontal)
						{
							if (textElementSize.Width > temp.Width)
							{
								temp.Width = textElementSize.Width;
							}
							temp.Height += textElementSize.Height - (this.ParentBand.ToolsVPadding * 2 + BUTTON_EDGE_WIDTH * 2 * 2);
						}
						else
						{
							if (textElementSize.Height > temp.Height)
							{
								temp.Height = textElementSize.Height;
							}
							temp.Width += textElementSize.Width - (this.ParentBand.ToolsHPadding * 2 + BUTTON_EDGE_WIDTH * 2 * 2);
						}
					}
					else if (toolbarIsHorizontal)
					{
						// Text beside the image on a horizontal bar: the widths add, less the
						// duplicated padding, and the height is the taller of the two cells.
						temp.Width += textElementSize.Width - (this.ParentBand.ToolsHPadding * 2 + BUTTON_EDGE_WIDTH * 2 * 2);
						if (textElementSize.Height > imageSize.Height)
						{
							temp.Height = textElementSize.Height;
						}
					}
					else
					{
						// Text beside the image on a vertical bar: the heights add, less the
						// duplicated padding, and the width is the wider of the two cells.
						temp.Height += textElementSize.Height - (this.ParentBand.ToolsVPadding * 2 + BUTTON_EDGE_WIDTH * 2 * 2);
						if (textElementSize.Width > imageSize.Width)
						{
							temp.Width = textElementSize.Width;
						}
					}
					break;
				case ToolCaptionStyles.TextOnly:
					temp.Width = textElementSize.Width;
					temp.Height = textElementSize.Height;
					break;
			}

			// The drop-down segment width is rebuilt from zero each pass, so arrow widths do not
			// pile up across repeated size calculations.
			this._dropDownArea.Size = Size.Empty;

			// the Size here represents the width of the drop down arrow.
			this._dropDownArea.Width += this.GetArrowLeftPadding(style);
			if( this.ownerBand.UiToolbarManager.LargeIcons )
				this._dropDownArea.Width += 13;
			else
				this._dropDownArea.Width += 5;
			this._dropDownArea.Width += this.GetArrowRightPadding(style);

			// Set the areas in the caption.
			temp.Width += this._dropDownArea.Width;
			// The drop-down segment takes the final content height, after the caption style has
			// been applied.
			this._dropDownArea.Height = temp.Height;

			if( this.ownerBand.UiToolbarManager.LargeIcons )
			{
				this._dropDownTriangle.Width = 13;
				this._dropDownTriangle.Height = 7;
			}
			else
			{
				this._dropDownTriangle.Width = 5;
				this._dropDownTriangle.Height = 3;
			}

			// Same style border trim as in the icon-only path.
			temp.Width -= imageTextOffset;

			this.ButtonSize = temp;

			// The extra and border rectangles cover the whole button, so background and border
			// painting include the drop-down segment.
			Rectangle extraRect = this.extraArea;
			extraRect.Size = this.ButtonSize;
			this.extraArea = extraRect;
			Rectangle borderRect = this.borderAreaRect;
			borderRect.Size = this.ButtonSize;
			this.borderAreaRect = borderRect;

			if (!this.Size.Equals(previousSize))
			{
				// Mark the toolbar to redraw.
				this.NeedsInvalidate = true;
			}
		}
		/// <summary>
		/// Read-only view of the drop-down segment for other toolbar classes. Being a struct, a
		/// caller gets a copy and cannot move the stored area.
		/// </summary>
		internal Rectangle DropDownArea
		{
			get
			{
				return this._dropDownArea;
			}
		}
		/// <summary>
		/// Style-specific border offset read from the painter classes. Any style other than the
		/// four listed returns 0.
		/// </summary>
		protected int GetBorderWidth(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric05;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ChevronMargin;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.ToolPaddingY;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric05;
			}
			return 0;
		}
		/// <summary>
		/// Style-specific drop-down segment width, used by CalcPopupMenuToolSize. Any other style
		/// returns 0.
		/// </summary>
		protected int GetDropDownWidth(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric34;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.CloseIconSize;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.FloatingHeaderHeight;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric35;
			}
			return 0;
		}
		/// <summary>
		/// Style-specific spacing added before the arrow glyph inside the drop-down segment; 0 for
		/// unlisted styles.
		/// </summary>
		protected int GetArrowLeftPadding(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric03;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.GripWidth;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.SeparatorThickness;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric03;
			}
			return 0;
		}
		/// <summary>
		/// Style-specific spacing added after the arrow glyph; 0 for unlisted styles.
		/// </summary>
		protected int GetArrowRightPadding(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric04;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.GripGap;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.RightMargin;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.GripRightMargin;
			}
			return 0;
		}
		/// <summary>
		/// Menu-row layout. It measures the caption and shortcut with MenuFont, builds the check or
		/// image column, and sets the drop-down area to a style width spanning the row height.
		/// Positions are set later by SetPopupLocation and SetLocation.
		/// </summary>
		private void CalcPopupMenuToolSize(Graphics graphics)
		{
			Image image = this.NormalImage;
			// Captured so a size change can mark the menu for redraw at the end.
			Size size = this.Size;

			Size temp = Size.Empty;
			Rectangle textArea;
			if (this.textWithoutAccelerator != null && this.textWithoutAccelerator.Length > 0)
			{
				// temp is the size of the text element of the tool.
				temp = Size.Empty;
				SizeF textSize = SizeF.Empty;
				try
				{
					StringFormat stringFormat = new StringFormat(StringFormat.GenericTypographic);
					stringFormat.FormatFlags = StringFormatFlags.NoWrap;
					textSize = graphics.MeasureString(this.textWithoutAccelerator, this.ParentBand.UiToolbarManager.MenuFont, 2000, stringFormat);

					textSize.Height += 0.19f;

					// The accelerator underline is measured the same way as in CalcSize, but with
					// the menu font.
					if (this.acceleratorIndex != -1)
					{
						if (this.acceleratorIndex == 0)
						{
							this.extraSpacing = 0;
							float widthA = graphics.MeasureString(this.Accelerator, this.ParentBand.UiToolbarManager.MenuFont, 2000, stringFormat).Width;
							float widthB = 0.0F;
							float widthAB = widthA;
							if (this.textWithoutAccelerator.Length > 1)
							{
								widthB = graphics.MeasureString(this.textWithoutAccelerator.Substring(1, 1), this.ParentBand.UiToolbarManager.MenuFont, 2000, stringFormat).Width;
								widthAB = graphics.MeasureString(this.textWithoutAccelerator.Substring(0, 2), this.ParentBand.UiToolbarManager.MenuFont, 2000, stringFormat).Width;
							}
							this.separatorWidth = Convert.ToInt32(Math.Round(widthAB - widthB, 0));
						}
						else
						{
							float widthAB = graphics.MeasureString(this.textWithoutAccelerator.Substring(0, this.acceleratorIndex + 1), this.ParentBand.UiToolbarManager.MenuFont, 2000, stringFormat).Width;
							float widthA = graphics.MeasureString(this.textWithoutAccelerator.Substring(0, this.acceleratorIndex), this.ParentBand.UiToolbarManager.MenuFont, 2000, stringFormat).Width;
							this.separatorWidth = Convert.ToInt32(Math.Round(widthAB - widthA - 0.19, 0));
							this.extraSpacing = Convert.ToInt32(widthA - 0.19);
						}
						this.separatorWidth--;
					}
					else
					{
						this.extraSpacing = 0;
						this.separatorWidth = 0;
					}
				}
				catch (ArithmeticException)
				{
				}

				ToolbarStyles style = this.ownerBand.UiToolbarManager.ToolbarStyle;

				// The caption rectangle keeps its position and takes the rounded measured size.
				textArea = this.textAreaRect;
				textArea.Height = Convert.ToInt32(textSize.Height);
				textArea.Width = Convert.ToInt32(textSize.Width);
				this.textAreaRect = textArea;

				// Set the height and width of the popup menu tool element
				temp.Width = textArea.Width + this.ParentBand.ToolsHPadding * 2 + this.GetIconSpacingX(style);
				temp.Height = textArea.Height + this.ParentBand.ToolsVPadding * 2 + this.GetIconPaddingY(style);
			}
			else
			{
				temp.Width = 0;
				if( image != null )
					temp.Height = image.Height + this.ParentBand.ToolsVPadding * 2;
				else
					temp.Height = 0;
				textArea = this.textAreaRect;
				textArea.Size = Size.Empty;
				this.textAreaRect = textArea;
			}

			// The shortcut rectangle is emptied first, so a command without shortcut text leaves a
			// zero width. DrawForPopup then skips the shortcut.
			Rectangle shortcut = this.ShortcutRect;
			shortcut.Size = Size.Empty;
			try
			{
				StringFormat stringFormat2 = new StringFormat(StringFormat.GenericTypographic);
				stringFormat2.FormatFlags = StringFormatFlags.NoWrap;

				if (this.Command != null && this.Command.ShortcutDisplayText != null && this.Command.ShortcutDisplayText.Length > 0)
				{
					shortcut.Size = graphics.MeasureString(this.Command.ShortcutDisplayText, this.ParentBand.UiToolbarManager.MenuFont, 2000, stringFormat2).ToSize();
				}
			}
			catch (ArithmeticException)
			{
			}
			this.ShortcutRect = shortcut;
			// Set up the frames for drawing
			Rectangle imageArea = this.imageAreaRect;
			Rectangle imageBorder = this.ImageBorderRect;

			ToolbarStyles style2 = this.ownerBand.UiToolbarManager.ToolbarStyle;

			// Per-style offsets for the image column. The selected-image border is a fixed 1 pixel
			// on each side.
			int popupToolInnerBufferY = this.GetImageTopOffset(style2);
			int popupImageBackBorder = this.GetImageLeftOffset(style2);
			int popupToolImageSelectedBorder = 1;
			int popupMenuTopBuffer = this.GetCheckTopOffset(style2);
			int popupMenuImageLeftBuffer = this.GetCheckLeftOffset(style2);
			int popupMenuHeight = this.GetArrowSize(style2);

			Size buttonSize;
			// With an image, the inner cell = image + both offsets, and the border adds 1 pixel
			// per side. The row grows to fit the border plus the top and left buffers. Example: a
			// 16x16 image with offsets 2 and 1 gives a 19x19 cell and a 21x21 border; with buffers
			// summing to 3 the row is at least 24 high.
			if (image != null)
			{
				imageArea.Width = image.Width + popupToolInnerBufferY + popupImageBackBorder;
				imageArea.Height = image.Height + popupToolInnerBufferY + popupImageBackBorder;
				imageBorder.Height = imageArea.Height + 2 * popupToolImageSelectedBorder;
				imageBorder.Width = imageArea.Width + 2 * popupToolImageSelectedBorder;
				buttonSize = this.ButtonSize;
				if (buttonSize.Height < imageBorder.Height + (popupMenuTopBuffer + popupMenuImageLeftBuffer))
				{
					buttonSize.Height = imageBorder.Height + (popupMenuTopBuffer + popupMenuImageLeftBuffer);
					this.ButtonSize = buttonSize;
				}
			}
			else
			{
				// Without an image, the row is at least the arrow size high. The border becomes a
				// square of row height minus buffers, and the inner cell is 1 pixel in from it on
				// each side, giving room for a check mark.
				imageArea.Size = Size.Empty;
				buttonSize = this.ButtonSize;
				if (buttonSize.Height < popupMenuHeight)
				{
					buttonSize.Height = popupMenuHeight;
					this.ButtonSize = buttonSize;
				}
				imageBorder.Height = buttonSize.Height - (popupMenuTopBuffer + popupMenuImageLeftBuffer);
				imageBorder.Width = buttonSize.Height - (popupMenuTopBuffer + popupMenuImageLeftBuffer);
				imageArea.Width = imageBorder.Height - 2 * popupToolImageSelectedBorder;
				imageArea.Height = imageBorder.Height - 2 * popupToolImageSelectedBorder;
			}
			// The triangle gets a fixed 4x8 size; the image size worked out above is kept in imageArea.
			Rectangle triangleFrame = this._dropDownTriangle;
			// The triangle gets a fixed 4x8 size in menus, replacing the toolbar glyph sizes.
			triangleFrame.Width = 4;
			triangleFrame.Height = 8;
			this._dropDownTriangle = triangleFrame;
			// The public image rectangles both take the border bounds, while the inner
			// imageAreaRect keeps the smaller cell that the image or check is drawn in.
			this.ImageAreaRect = imageBorder;
			this.ImageBorderRect = imageBorder;
			this.imageAreaRect = imageArea;

			Rectangle area = this.extraArea;
			area.Size = this.ButtonSize;
			this.extraArea = area;
			area = this.borderAreaRect;
			area.Size = this.ButtonSize;
			this.borderAreaRect = area;

			Rectangle dropDownArea = this._dropDownArea;

			// The drop-down segment takes a style-defined width and the row's height; its X and Y
			// are assigned when the row is placed.
			int popupToolDropDownRectSize = this.GetDropDownWidth(this.ownerBand.UiToolbarManager.ToolbarStyle);
			dropDownArea.Width = popupToolDropDownRectSize;
			dropDownArea.Height = area.Height;
			this._dropDownArea = dropDownArea;

			if (!this.Size.Equals(size))
			{
				// Mark the toolbar to redraw.
				this.NeedsInvalidate = true;
			}
		}
		protected override int GetTextWidth(Graphics graphics)
		{
			// Reserves 12 extra pixels beyond the base text width, room for the drop-down segment.
			return base.GetTextWidth(graphics) + 12;
		}
		/// <summary>
		/// Without a parent band nothing is moved, not even the base rectangles.
		/// </summary>
		protected override void SetLocation(Point point)
		{
			if (this.ParentBand == null)
			{
				return;
			}
			base.SetLocation(point);
			Size size = base.Size;

			// In a menu the drop-down segment sits at the right edge, or at the left edge in
			// right-to-left mode, and the triangle is centred vertically. Example: Y 100, height
			// 24, triangle height 8 gives triangle Y = 108. The triangle's X is left to
			// SetPopupLocation.
			if (this.ParentBand is PopupMenu)
			{
				this._dropDownArea.Y = point.Y;
				if( this.ownerBand.UiToolbarManager.RightToLeftInternal )
					this._dropDownArea.X = point.X;
				else
					this._dropDownArea.X = point.X + size.Width - this._dropDownArea.Width;
				Rectangle temp;
				temp = Rectangle.Empty;
				temp.Location = point;
				temp.Size = size;

				this._dropDownTriangle.Y = (temp.Height - this._dropDownTriangle.Height)/2 + temp.Top;
				return;
			}

			Rectangle rect = Rectangle.Empty;
			rect.Location = point;
			rect.Size = size;

			// Right-to-left: the drop-down segment moves to the left edge and the triangle is
			// centred in it. Example: Left 10, area width 11, triangle width 5 gives X = 10 + (11
			// + 1 - 5) / 2 = 13. The image and text then shift right by the area width so they
			// clear it.
			if( this.ParentBand.UiToolbarManager.RightToLeftInternal )
			{
				this._dropDownArea.X = point.X;

				this._dropDownTriangle.X = rect.Left + (this._dropDownArea.Width + 1 - this._dropDownTriangle.Width )/2;
				Rectangle temp = this.imageAreaRect;
				// Empty rectangles are not shifted, so an absent image or caption keeps its
				// position.
				if( ! temp.Size.IsEmpty )
				{
					temp.X += this._dropDownArea.Width;
					this.imageAreaRect = temp;
				}
				Rectangle textArea = this.textAreaRect;
				if( ! textArea.Size.IsEmpty )
				{
					textArea.X += this._dropDownArea.Width;
					this.textAreaRect = textArea;
				}
			}
			else
			{
				// Left-to-right: the segment is flush right and the triangle is centred in it from
				// the right. Example: Right 50, area width 11, triangle width 5 gives X = 50 - 3 -
				// 5 = 42.
				this._dropDownArea.X = point.X + size.Width - this._dropDownArea.Width;
				this._dropDownTriangle.X = rect.Right - (this._dropDownArea.Width + 1 - this._dropDownTriangle.Width)/2 - this._dropDownTriangle.Width;
			}


			this._dropDownArea.Y = point.Y;
			// The triangle is centred vertically in the button with integer division, so odd gaps
			// lean one pixel upward.
			this._dropDownTriangle.Y = (rect.Height - this._dropDownTriangle.Height)/2 + rect.Top;
		}
		/// <summary>
		/// Places a menu row's pieces from point pt: border and extra areas, image column, caption,
		/// shortcut, drop-down triangle and area, plus the accelerator underline. Run it after
		/// CalcPopupMenuToolSize, which supplies the sizes used here.
		/// </summary>
		protected override void SetPopupLocation(Point pt)
		{
			Rectangle temp = this.borderAreaRect;
			temp.Location = pt;
			this.borderAreaRect = temp;
			temp = this.extraArea;
			temp.Location = pt;
			this.extraArea = temp;
			ToolbarStyles style = this.ownerBand.UiToolbarManager.ToolbarStyle;
			// Distance from the row start to the caption. Inside a PopupMenu it becomes the menu's
			// shared image column width plus the band's text padding, so captions line up across
			// rows.
			int buffer = this.GetTextTopInset(style);
			if (this.ParentBand is PopupMenu)
			{
				buffer = ((PopupMenu)this.ParentBand).toolImageWidth;
				buffer += this.ParentBand.GetTextPadding(style);
			}

			// Set some buffers that we'll use when figuring out where to put the popup and its linked image
			int popupMenuTopBuffer = this.GetCheckTopOffset(style);

			// The local names differ from the getters they read; the offsets used are the getters'
			// values.
			int popupMenuImageLeftBuffer = this.GetImageTopMargin(style);
			int popupToolImageSelectedBorder = this.GetImageHeightOffset(style);
			int popupToolInnerBufferY = this.GetImageLeftOffset(style);

			Rectangle popupCaptionFrame = this.textAreaRect;

			if (this.ownerBand.UiToolbarManager.RightToLeftInternal)
			{

				// Right-to-left layout works leftward from the right edge of the extra area, which
				// has just been moved to pt.
				pt.X = temp.Right;

				if (this.ownerBand is PopupMenu)
				{
					// Menus that contain check tools add extra spacing at the row start; here it
					// moves the start point left.
					if (((PopupMenu)(this.ownerBand)).hasCheckTools)
					{
						pt.X -= this.GetShortcutSpacing(style);
					}
				}

				Size rectSize = this.ButtonSize;
				Rectangle hilightFrame = this.ImageBorderRect;
				// The highlight frame sits just left of the start point, one border width in, and
				// the image cell is inset within it.
				hilightFrame.X = pt.X - hilightFrame.Width - popupToolImageSelectedBorder;
				hilightFrame.Y = pt.Y + popupMenuTopBuffer;
				this.ImageBorderRect = hilightFrame;
				this.ImageAreaRect = this.ImageBorderRect;
				Rectangle imageFrame = this.imageAreaRect;
				imageFrame.X = hilightFrame.X + popupToolInnerBufferY;
				imageFrame.Y = hilightFrame.Y + popupToolInnerBufferY;
				this.imageAreaRect = imageFrame;
				// The caption is placed to the left of the image column, at the distance given by
				// buffer and the caption's own width.
				pt.X -= buffer;
				popupCaptionFrame = this.textAreaRect;

				pt.X -= popupCaptionFrame.Width;
				popupCaptionFrame.X = pt.X;
				// Captions are centred vertically in the row, and the shortcut shares the
				// caption's Y.
				popupCaptionFrame.Y = pt.Y + (rectSize.Height - popupCaptionFrame.Height)/2;
				this.textAreaRect = popupCaptionFrame;
				Rectangle shortcutFrame = this.ShortcutRect;
				shortcutFrame.Y = popupCaptionFrame.Y;
				this.ShortcutRect = shortcutFrame;
				Rectangle arrowFrame = this._dropDownTriangle;
				arrowFrame.Y = pt.Y + (rectSize.Height - arrowFrame.Height)/2;
				// In right-to-left rows, the triangle and drop-down area are both anchored 7
				// pixels in from the row's left edge.
				arrowFrame.X = temp.Left + 7;
				this._dropDownTriangle = arrowFrame;
				arrowFrame = this._dropDownArea;
				arrowFrame.Y = pt.Y + (rectSize.Height - arrowFrame.Height)/2;
				arrowFrame.X = temp.Left + 7;
				this._dropDownArea = arrowFrame;
			}
			else
			{
				// Left-to-right: spacing for check tools moves the start point right before the
				// caption is placed.
				if (this.ownerBand is PopupMenu)
				{
					if (((PopupMenu)(this.ownerBand)).hasCheckTools)
					{
						pt.X += this.GetShortcutSpacing(style);
					}
				}

				popupCaptionFrame.X = pt.X + buffer;

				Size rectSize = this.ButtonSize;

				popupCaptionFrame.Y = pt.Y + (rectSize.Height - popupCaptionFrame.Height)/2;
				this.textAreaRect = popupCaptionFrame;
				Rectangle shortcutFrame = this.ShortcutRect;
				shortcutFrame.Y = popupCaptionFrame.Y;
				this.ShortcutRect = shortcutFrame;
				// Only the vertical position of the triangle and drop-down area is set here; their
				// X comes from SetLocation. Since the area height equals the row height, its Y
				// works out to pt.Y.
				Rectangle triangleRect = this._dropDownTriangle;
				triangleRect.Y = pt.Y + (rectSize.Height - triangleRect.Height)/2;
				this._dropDownTriangle = triangleRect;
				triangleRect = this._dropDownArea;
				triangleRect.Y = pt.Y + (rectSize.Height - triangleRect.Height)/2;
				this._dropDownArea = triangleRect;
				Rectangle hilightFrame = this.ImageBorderRect;
				hilightFrame.X = pt.X + popupMenuImageLeftBuffer;
				hilightFrame.Y = pt.Y + popupMenuTopBuffer;
				this.ImageBorderRect = hilightFrame;
				this.ImageAreaRect = this.ImageBorderRect;
				Rectangle imageFrame = this.imageAreaRect;
				imageFrame.X = hilightFrame.X + popupToolInnerBufferY;
				imageFrame.Y = hilightFrame.Y + popupToolInnerBufferY;
				this.imageAreaRect = imageFrame;
			}

			// The underline runs along the caption's bottom pixel row, offset by extraSpacing.
			// Example: caption X 40, extraSpacing 22, separatorWidth 6 gives a line from X 62 to
			// 68.
			if (this.separatorWidth > 0)
			{
				Point location = Point.Empty;
				Point endPoint = Point.Empty;

				// Specify the start point for the line that will be drawn to underline the text.
				location.X = this.extraSpacing + popupCaptionFrame.X;

				// Specify the end point for the line that will be drawn to underline the text.
				endPoint.X = location.X + this.separatorWidth;

				// Specify the y coordinate for both points, the bottom of the caption
				// less one since the starting point of the line is 0 and not 1.
				location.Y = popupCaptionFrame.Bottom - 1;
				endPoint.Y = location.Y;

				this.separatorStart = location;
				this.separatorEnd = endPoint;

			}
			else
			{
				// Empty points mark that no underline is drawn for this row.
				this.separatorStart = Point.Empty;
				this.separatorEnd = Point.Empty;
			}
		}
		/// <summary>
		/// Fills the drop-down segment's pressed background with the current style's painter; any
		/// other style draws nothing.
		/// </summary>
		internal void DrawDropDownBack(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawSplitPopupPressed(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.FillSplitPopupBackground(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintSplitToolPressedFill(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawSplitPopupBackground(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
			}
		}
		/// <summary>
		/// Draws the divider between the main button and the drop-down segment with the style's
		/// painter.
		/// </summary>
		internal void DrawDropDownBorder(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawSplitSeparator(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawSplitPopupSeparator(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintSplitSeparator(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawSplitPopupDivider(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
			}
		}
		/// <summary>
		/// Draws the menu-row arrow; the OfficeXP case uses the right-to-left glyph painter.
		/// </summary>
		internal void DrawPopupArrow(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawArrowGlyphRightToLeft(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawDropdownArrow(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintButtonArrow(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawDropArrow(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
			}
		}
		/// <summary>
		/// Paints a menu row, returning early when the row lies outside the visible clip.
		/// Back-to-front order matters, because the frame, text background, shortcut and image
		/// paint over the separator and drop-down layers drawn first.
		/// </summary>
		protected override void DrawForPopup(Graphics theGraphics, Point pt)
		{
			Rectangle temp = Rectangle.Empty;
			temp.Location = this.Location;
			temp.Size = this.Size;
			if (!theGraphics.IsVisible(temp))
			{
				return;
			}
			UiToolbarManager manager = this.ownerBand.UiToolbarManager;
			this.DrawAdaptiveSeparator(theGraphics, this.extraArea, manager.ToolbarStyle);
			this.DrawDropDownBack(theGraphics,this._dropDownArea, manager.ToolbarStyle);
			this.DrawDropDownBorder(theGraphics,this._dropDownArea, manager.ToolbarStyle);
			this.DrawPopupArrow(theGraphics,this._dropDownTriangle, manager.ToolbarStyle);
			this.DrawPopupFrame(theGraphics, this.borderAreaRect, manager.ToolbarStyle);
			this.DrawTextBackground(theGraphics, this.textAreaRect, manager.ToolbarStyle);
			Rectangle shortcut = this.ShortcutRect;
			if ((this.Command != null) && (shortcut.Width > 0))
			{
				this.DrawShortcutText(theGraphics, this.ShortcutRect, manager.ToolbarStyle);
			}
			// A checked row draws its image column as selected. With no image on the tool or its
			// command, a check background is drawn in place of the image.
			if (this.Checked)
			{
				this.DrawIconBackground(theGraphics, this.ImageAreaRect, manager.ToolbarStyle, true);
				this.DrawImageBorder(theGraphics, this.ImageBorderRect, manager.ToolbarStyle, true);
				if ((this.Image == null) && (this.Command == null || this.Command.Image == null))
				{
					this.DrawCheckBackground(theGraphics, this.imageAreaRect, manager.ToolbarStyle);
				}
				else
				{
					this.DrawImageState(theGraphics, this.imageAreaRect, manager.ToolbarStyle, true);
				}
			}
			else if (this.NormalImage != null)
			{
				this.DrawIconBackground(theGraphics, this.ImageAreaRect, manager.ToolbarStyle, false);
				this.DrawImageBorder(theGraphics, this.ImageBorderRect, manager.ToolbarStyle, false);
				this.DrawImageState(theGraphics, this.imageAreaRect, manager.ToolbarStyle, false);
			}
		}
		/// <summary>
		/// Draws the toolbar caption with the current style's text painter, passing the orientation
		/// so vertical bars can draw rotated text.
		/// </summary>
		protected override void DrawCaption(Graphics theGraphics, Rectangle rect, ToolbarStyles style, bool horizontal)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawSplitPopupCaption(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawToolText(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintSplitToolText(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawSplitButtonText(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
					return;
			}
		}
		/// <summary>
		/// Fills the whole button background with the current style's painter.
		/// </summary>
		protected override void DrawBack(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawSplitPopupBackground(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.FillCheckedButtonHatch(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintSplitDropDownGradient(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawCheckedHatch(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
			}
		}
		/// <summary>
		/// Draws the button frame with the current style's painter.
		/// </summary>
		protected override void DrawBorder(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawSplitPopupFrame(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawSplitPopupBorder(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintSplitDropDownBorder(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawSplitPopupBorder(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
			}
		}
		/// <summary>
		/// Draws the button image with the current style's painter.
		/// </summary>
		protected override void DrawImage(Graphics theGraphics, Rectangle rect, ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawSplitPopupImage(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawButtonImage(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintSplitToolImage(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawButtonImage(theGraphics, rect, this, this.ownerBand.UiToolbarManager);
					return;
			}
		}
		/// <summary>
		/// Draws the toolbar drop-down glyph in the triangle rectangle.
		/// </summary>
		internal void DrawDropDownArrow(Graphics theGraphics, Rectangle rect, ToolbarStyles style, bool horizontal)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawArrowGlyph(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawDropDownTriangle(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.PaintArrowTriangle(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
					return;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawArrowGlyph(theGraphics, rect, this, this.ownerBand.UiToolbarManager, horizontal);
					return;
			}
		}
		/// <summary>
		/// Paints the tool on a toolbar; menu rows go to DrawForPopup instead. Layers are drawn
		/// back to front: background, caption, image, border, then the drop-down arrow on top.
		/// </summary>
		internal override void Draw(Graphics graphics, Point point)
		{
			if (this.ParentBand == null)
			{
				return;
			}

			if (this.ownerBand is PopupMenu)
			{
				this.DrawForPopup(graphics, point);
				return;
			}
			bool toolbarIsHorizontal = this.ownerBand is PopupBand ||
				(((DockableBand)this.ownerBand).DockingArea != DockAreaTypes.Left &&
				((DockableBand)this.ownerBand).DockingArea != DockAreaTypes.Right);

			// Cleared before painting, so this tool counts as repainted once Draw has run.
			this.needsRepaint = false;

			// TextOnlyInMenus counts as image-only on a toolbar, so its caption is not drawn here.
			bool imageOnly = this.captionStyleValue == ToolCaptionStyles.IconOnly || this.captionStyleValue == ToolCaptionStyles.TextOnlyInMenus;
			bool textOnly = this.captionStyleValue == ToolCaptionStyles.TextOnly;
			bool textImage = this.captionStyleValue == ToolCaptionStyles.IconAndText;

			ToolbarStyles style = this.ownerBand.UiToolbarManager.ToolbarStyle;

			this.DrawBack(graphics, this.extraArea, style);

			if (textImage || textOnly )
			{
				this.DrawCaption(graphics, this.textAreaRect, style, toolbarIsHorizontal );
			}
			if (textImage || imageOnly)
			{
				// An image is drawn only when a normal image index is set (zero or above).
				if (this.NormalImageIndex >= 0)
				{
					this.DrawImage(graphics, this.imageAreaRect, style);
				}
			}

			this.DrawBorder(graphics, this.borderAreaRect, style);
			// The drop-down arrow is always drawn with horizontal set to true, whatever the
			// toolbar's orientation.
			this.DrawDropDownArrow(graphics, this._dropDownTriangle, this.ownerBand.UiToolbarManager.ToolbarStyle, true);
		}
	}
}
