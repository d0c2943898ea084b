/*
 * Two toolbar tools. SplitMruPopupTool attaches a click handler to every tool in its sub band
 * whenever the sub band is assigned, its tool collection changes, or a size pass runs; clicking an
 * item that has a Command copies that command onto the split tool. StaticTool is a label or a
 * CAPS/NUM/INS-OVR indicator. CalcSize measures text and image to set cachedSize and the sizes of
 * the text, image and border rectangles. SetLocation must run after CalcSize because it places
 * those rectangles at the tool's point using their sizes, and SetSpringSize then stretches them
 * when the band hands out spring space. StaticTool's three own settings are saved after the base
 * Tool data, both as tagged binary values and as integer XML attributes.
 */
using System;

namespace DataDynamics.SharpUI.Toolbars
{
	public sealed class SplitMruPopupTool : SplitPopupTool
	{
		public SplitMruPopupTool()
		{
		}

		/// <summary>
		/// The copy constructor subscribes HandleItemClick on every tool already present in the
		/// copied sub band, so the copy reacts to item clicks straight away.
		/// </summary>
		internal SplitMruPopupTool(SplitMruPopupTool button, Band band, string name)
			: base(button, band, name)
		{
			RefreshImages();
			if (this.SubBand != null)
			{
				int count = SubBand.Tools.Count;

				for (int i = 0; i < count; i++)
				{
					Tool tool = SubBand.Tools[i];
					tool.Click += new EventHandler(this.HandleItemClick);
				}
			}
		}

		/// <summary>
		/// Removing before adding keeps exactly one HandleItemClick subscription per tool, so calling this
		/// repeatedly (on every size pass or collection change) never stacks duplicate handlers.
		/// </summary>
		private void hookupClickHandlers()
		{
			if (this.SubBand != null)
			{
				int count = SubBand.Tools.Count;

				for (int i = 0; i < count; i++)
				{
					Tool tool = SubBand.Tools[i];
					tool.Click -= new EventHandler(this.HandleItemClick);
					tool.Click += new EventHandler(this.HandleItemClick);
				}
			}
		}

		/// <summary>
		/// Raised when the sub band's tool collection changes. Rehooking here gives newly added
		/// tools the click handler.
		/// </summary>
		private void oncollectionchanged(object sender, EventArgs e)
		{
			this.hookupClickHandlers();
		}

		/// <summary>
		/// Senders that are not Tools are ignored, and so are tools whose Command is null.
		/// Otherwise the last clicked item's command replaces this tool's own Command.
		/// </summary>
		private void HandleItemClick(object sender, EventArgs e)
		{
			if (sender is Tool)
			{
				Tool tool = sender as Tool;
				if (tool.Command != null)
				{
					this.Command = tool.Command;
				}
			}
		}

		/// <summary>
		/// The base size pass runs first. The hookup then runs again, and its remove-then-add keeps
		/// one handler per tool.
		/// </summary>
		protected override void CalcSize(System.Drawing.Graphics graphics)
		{
			base.CalcSize(graphics);
			this.hookupClickHandlers();
		}

		public override PopupBand SubBand
		{
			get
			{
				return base.SubBand;
			}
			// The setter unsubscribes from the old band's collection before replacing it, so the
			// old band no longer drives rehooking. Assigning null only detaches.
			set
			{
				if (base.SubBand != null)
				{
					base.SubBand.Tools.CollectionChanged -= new EventHandler(this.oncollectionchanged);
				}
				base.SubBand = value;
				if (base.SubBand != null)
				{
					base.SubBand.Tools.CollectionChanged += new EventHandler(this.oncollectionchanged);
					this.hookupClickHandlers();
				}
			}
		}
	}

	[System.ComponentModel.DefaultPropertyAttribute("Text")]
	public sealed class StaticTool : Tool, ISpringSizable
	{
		/// <summary>
		/// Tag ids written before each Int32 value in the binary layout. TagEndData marks the end
		/// of StaticTool's block for Load.
		/// </summary>
		private const int TagStaticType = 1547;
		private const int TagBorderStyle = 1548;
		private const int TagAutoSize = 1549;
		private const int TagEndData = 4095;

		private System.Drawing.Image image;
		private StaticToolTypes staticType = StaticToolTypes.Label;
		private AutoSizeTypes autoSizeType = AutoSizeTypes.Content;
		private StaticBorderTypes borderStyle = StaticBorderTypes.Solid;
		/// <summary>
		/// Size granted by spring layout. CalcSize resets it to the natural size, and SetSpringSize
		/// overwrites it.
		/// </summary>
		private System.Drawing.Size springSize = System.Drawing.Size.Empty;

		public StaticTool()
		{
			borderStyle = StaticBorderTypes.Solid;
		}

		/// <summary>
		/// The copy takes image, type, auto-size mode, border and cachedSize; springSize starts
		/// empty until the next CalcSize.
		/// </summary>
		public StaticTool(StaticTool staticTool, Band band, string name)
			: base(staticTool, band, name)
		{
			this.image = staticTool.image;
			this.staticType = staticTool.staticType;
			this.autoSizeType = staticTool.autoSizeType;
			this.borderStyle = staticTool.borderStyle;
			this.cachedSize = staticTool.cachedSize;
		}

		public override Tool Clone()
		{
			return new StaticTool(this, ownerBand, string.Empty);
		}

		/// <summary>
		/// Reads return cachedSize. Writes take effect only in AutoSize None. In Content or Spring
		/// mode, CalcSize decides the size, so setting Size = (100,20) does nothing.
		/// </summary>
		public override System.Drawing.Size Size
		{
			get
			{
				return cachedSize;
			}
			set
			{
				if (this.autoSizeType == AutoSizeTypes.None)
				{
					cachedSize = value;
					NeedsCalcSize = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Size is persisted unless the mode is Content, because a Content size is always
		/// recomputed from text and image.
		/// </summary>
		protected override bool ShouldSerializeSize()
		{
			return this.autoSizeType != AutoSizeTypes.Content;
		}

		protected override bool ShouldSerializeImage()
		{
			return this.image != null;
		}

		public override System.Drawing.Image Image
		{
			get
			{
				return this.image;
			}
			set
			{
				// Nothing happens when the same image is assigned. A real change marks the tool
				// for resizing, repaint and dirty state. It records the change with the manager
				// only when Tools and its manager exist.
				if (this.image != value)
				{
					this.image = value;
					NeedsCalcSize = true;
                    NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();

					if (Tools != null && Tools.UiToolbarManager != null)
						Tools.UiToolbarManager.RecordToolPropertyChange(this, "Image", value, ToolbarFeature.Image);
				}
			}
		}

		protected override void CalcSize(System.Drawing.Graphics graphics)
		{
			// Without a parent band or manager there is no font to measure with, so sizes and
			// rectangles are left unchanged.
			if (this.ParentBand == null || this.ParentBand.UiToolbarManager == null)
				return;

			// The bar counts as horizontal only when the owner is a DockableBand not docked Left
			// or Right; any other owner is laid out as vertical.
			bool horizontalBar = ownerBand is DockableBand && ((DockableBand)ownerBand).DockingArea != DockAreaTypes.Left &&
				((DockableBand)ownerBand).DockingArea != DockAreaTypes.Right;
			int borderWidth = 1;
			int textBorders = 2;
			needsSizeCalc = false;

			System.Drawing.Size o_BarSize = this.Size;
			System.Drawing.Size barSize = System.Drawing.Size.Empty;

			// 14x14 acts only as a floor in the icon-and-text branches; the text-only branches
			// overwrite both dimensions.
			barSize.Width = 14;
			barSize.Height = 14;

			int separatorHeight = 0;

			// calculate the size of the text
			System.Drawing.Size textSize = System.Drawing.Size.Empty;
			// An empty label measures a sample string so it still gets a text height. Indicators
			// measure a fixed word regardless of their current Text, so toggling a key does not
			// change their size. Any other type keeps an empty text size.
			switch (staticType)
			{
				case StaticToolTypes.Label:
					if (Text == null || Text.Length == 0)
					{
						textSize = graphics.MeasureString("TyyT", this.ParentBand.UiToolbarManager.Font).ToSize();
					}
					else
					{
						textSize = graphics.MeasureString(Text, this.ParentBand.UiToolbarManager.Font).ToSize();
					}
					break;
				case StaticToolTypes.InsOvr:
					textSize = graphics.MeasureString("OVR", this.ParentBand.UiToolbarManager.Font).ToSize();
					break;
				case StaticToolTypes.CAPS:
					textSize = graphics.MeasureString("CAPS", this.ParentBand.UiToolbarManager.Font).ToSize();
					break;
				case StaticToolTypes.NUM:
					textSize = graphics.MeasureString("NUM", this.ParentBand.UiToolbarManager.Font).ToSize();
					break;
			}
			int tempVal = 0;
			// On a vertical bar width and height are swapped; for example, a 40x13 measurement
			// becomes 13x40.
			if (!horizontalBar)
			{
				tempVal = textSize.Height;
				textSize.Height = textSize.Width;
				textSize.Width = tempVal;
			}

			textSize.Height += textBorders;
			textSize.Width += textBorders;

            // Rectangle is a value type, so it is copied, resized and written back. Only the size
            // is set here; SetLocation sets the location.
            System.Drawing.Rectangle textRect = textAreaRect;
            textRect.Size = textSize;
            textAreaRect = textRect;


			// calculate the size of the icon
			System.Drawing.Size imageSize = System.Drawing.Size.Empty;
			if (image != null)
				imageSize = image.Size;

            System.Drawing.Rectangle imageRect = imageAreaRect;
            imageRect.Size = System.Drawing.Size.Empty;
			if (horizontalBar)
			{
				#region Docked Horizontal
				// Above/Below stacks image over text: height = image + text + 2*ToolsHPadding,
				// width = image width (at least 14). Near/Far puts them side by side. Example for
				// side by side: a 16x16 image, 40x15 text and VPadding 2 give width 16+40+4=60 and
				// height max(14,15)=15, which becomes 62x17 after the border.
				if (this.CaptionStyle == ToolCaptionStyles.IconAndText)
				{
					switch (this.TextAlign)
					{
						case ToolAlignTypes.Above:
						case ToolAlignTypes.Below:
							if (imageSize.Width > barSize.Width)
								barSize.Width = imageSize.Width;
							barSize.Height = imageSize.Height + textSize.Height + this.ParentBand.ToolsHPadding * 2;

                            imageRect.Size = imageSize;
							break;

						default:
							if (imageSize.Height - 1 > barSize.Height)
								barSize.Height = imageSize.Height - 1;

							barSize.Width = imageSize.Width + textSize.Width + this.ParentBand.ToolsVPadding * 2;

                            imageRect.Size = imageSize;
							break;
					}
				}
				else // text only - image hidden
				{
					// With text only, imageRect keeps an empty size, so no space is reserved for
					// an image.
					barSize.Height = textSize.Height + this.ParentBand.ToolsVPadding * 2 + 1;
					barSize.Width = textSize.Width + this.ParentBand.ToolsHPadding * 2;
				}
				#endregion Docked Horizontal
			}
			else // vertical
			{
				#region Docked Vertical
				// On vertical bars separatorHeight is 0, so it adds nothing. Above/Below sets the
				// width from the image and Near/Far sets the height from image plus text.
				if (CaptionStyle == ToolCaptionStyles.IconAndText)
				{
					if (this.TextAlign == ToolAlignTypes.Above || this.TextAlign == ToolAlignTypes.Below)
					{
						if (imageSize.Height > barSize.Height)
							barSize.Height = imageSize.Height;
						barSize.Width = imageSize.Width + separatorHeight + this.ParentBand.ToolsHPadding * 2;

                        imageRect.Size = imageSize;
					}
					else // Near or Far
					{
						if (imageSize.Width > barSize.Width)
							barSize.Width = imageSize.Width;
						barSize.Height = imageSize.Height + textSize.Height + this.ParentBand.ToolsHPadding * 2;

                        imageRect.Size = imageSize;
					}
				}
				else // image hidden TextOnly
				{
					barSize.Width = textSize.Width + this.ParentBand.ToolsVPadding * 2;
					barSize.Height = textSize.Height + this.ParentBand.ToolsHPadding * 2;
				}
				#endregion Docked Vertical
			}

            imageAreaRect = imageRect;

			// Adds a 1-pixel border on each side.
			barSize.Height += 2 * borderWidth;
			barSize.Width += 2 * borderWidth;

			// In None mode the computed size is discarded for the Size set by the user. The text
			// and image rectangle sizes computed above still stand.
			if (this.autoSizeType == AutoSizeTypes.None)
				barSize = cachedSize;

            System.Drawing.Rectangle bounds = borderAreaRect;
            bounds.Size = barSize;
            borderAreaRect = bounds;

			cachedSize = barSize;
			this.springSize = cachedSize;

			// Repaint is flagged only when the final size differs from the size at entry.
			if (!Size.Equals(o_BarSize))
                NeedsInvalidate = true;
		}

		protected override void SetLocation(System.Drawing.Point pt)
		{
			// The text, image, border and extra rectangles are positioned relative to pt. Without
			// a parent band they keep their old locations.
			base.SetLocation(pt);

			if (ParentBand == null)
				return;
			bool horizontalBar = ownerBand is DockableBand && ((DockableBand)ownerBand).DockingArea != DockAreaTypes.Left &&
				((DockableBand)ownerBand).DockingArea != DockAreaTypes.Right;
			int borderWidth = 1;
			int textBorders = 1;
			bool isNextTo = true;

			// isNextTo is false only when the text sits at the start edge (Far in left-to-right,
			// Near in right-to-left). In that case the text is pushed past the image; otherwise
			// the image follows the text.
			if (ownerBand.UiToolbarManager.RightToLeftInternal)
				isNextTo = TextAlign != ToolAlignTypes.Near;
			else
				isNextTo = TextAlign != ToolAlignTypes.Far;

			System.Drawing.Rectangle imageRect = imageAreaRect;
			System.Drawing.Rectangle textRect = textAreaRect;

			// Text is placed only when non-empty. It is offset by border, text border and padding,
			// then centred on the cross axis. Example: Size.Height 24, VPadding 2 and text height
			// 15 give (24-8-15)/2 = 0 extra, plus the fixed 1.
			if (Text != null && Text.Length > 0)
			{
                textRect.Location = pt;
				textRect.Offset(borderWidth + textBorders + ParentBand.ToolsHPadding, borderWidth + textBorders + ParentBand.ToolsVPadding);
				if (horizontalBar)
				{
					textRect.X += 1;
					textRect.Y += 1;
					textRect.Y += (Size.Height - (2 *
						(borderWidth + textBorders) +
						2 * ParentBand.ToolsVPadding) - textRect.Height) / 2;
				}
				else
				{
					textRect.Y += 1;
					textRect.X += (Size.Width - (2 *
						(borderWidth + textBorders) +
						2 * ParentBand.ToolsHPadding) - textRect.Width) / 2;
				}
                textAreaRect = textRect;
			}

			// The image is laid out only for IconAndText with an image set. Its Y offset omits
			// textBorders. When there is text, the text is recomputed from pt; Near/Far adds 2
			// rather than 1 on Y, and Above/Below skips centring.
			if (captionStyleValue == ToolCaptionStyles.IconAndText && image != null)
			{
				imageRect.Location = pt;
				imageRect.Offset(borderWidth + textBorders + ParentBand.ToolsHPadding, borderWidth + ParentBand.ToolsVPadding);
                imageAreaRect = imageRect;

				// reposition the text with the image
				if ((Text != null) && (Text.Length > 0))
				{
                    textRect.Location = pt;
					textRect.Offset(borderWidth + textBorders + ParentBand.ToolsHPadding, borderWidth + textBorders + ParentBand.ToolsVPadding);
						
					// if not above or below, we have to adjust X or Y because of the image
					if (TextAlign != ToolAlignTypes.Above && TextAlign != ToolAlignTypes.Below)
					{
						if (horizontalBar)
						{
							textRect.X += 1;
							textRect.Y += 2;
							textRect.Y += (Size.Height - (2 *
								(borderWidth + textBorders) +
								2 * ParentBand.ToolsVPadding) - textRect.Height) / 2;
						}
						else
						{
							textRect.Y += 1;
							textRect.X += (Size.Width - (2 *
								(borderWidth + textBorders) +
								2 * ParentBand.ToolsHPadding) - textRect.Width) / 2;
						}
					}

                    textAreaRect = textRect;
				}

				// Need to adjust based on alignment.
				textRect = textAreaRect;
				imageRect = imageAreaRect;
				if (isNextTo)
				{
					if (horizontalBar)
					{
						imageRect.X += textRect.Width;
                        imageAreaRect = imageRect;
					}
					else
					{
						imageRect.Y += textRect.Height;
                        imageAreaRect = imageRect;
					}
				}
				else if (!isNextTo)
				{
					if (horizontalBar)
					{
						// The text moves past the image's width plus 2 pixels of border.
						textRect.X += (imageRect.Width) + borderWidth + textBorders;
                        textAreaRect = textRect;
					}
					else
					{
						textRect.Y += (imageRect.Height) + borderWidth + textBorders;
                        textAreaRect = textRect;
					}
				}
			}

			// The border rectangle starts one pixel right of pt, and extraArea starts at pt.
			System.Drawing.Rectangle springRect = borderAreaRect;
			springRect.Location = pt;
			springRect.Offset(1, 0);
			borderAreaRect = springRect;

			springRect = this.extraArea;
            springRect.Location = pt;
            extraArea = springRect;
		}

		/// <summary>
		/// Stores the granted size. Text at the end edge (Near in right-to-left, Far in
		/// left-to-right) is pinned to the far end: Location.X 100, spring width 200 and text width
		/// 40 give X = 260. Above/Below is centred: 100 + (200-40)/2 = 180. The image rectangle is
		/// not moved.
		/// </summary>
		void ISpringSizable.SetSpringSize(System.Drawing.Size szSpring, System.Drawing.Graphics graphics)
		{
			bool horizontalBar = ownerBand is DockableBand && ((DockableBand)ownerBand).DockingArea != DockAreaTypes.Left &&
				((DockableBand)ownerBand).DockingArea != DockAreaTypes.Right;
			this.springSize = szSpring;

			System.Drawing.Rectangle textRect;
			switch (TextAlign)
			{
				case ToolAlignTypes.Near:
					if (ownerBand.UiToolbarManager.RightToLeftInternal)
					{
						textRect = textAreaRect;
						if (!horizontalBar)
							textRect.Y = Location.Y + szSpring.Height - textRect.Height;
						else
							textRect.X = Location.X + szSpring.Width - textRect.Width;
						textAreaRect = textRect;
					}
					break;
				case ToolAlignTypes.Far:
					if (!ownerBand.UiToolbarManager.RightToLeftInternal)
					{
						textRect = textAreaRect;
						if (!horizontalBar)
							textRect.Y = Location.Y + szSpring.Height - textRect.Height;
						else
							textRect.X = Location.X + szSpring.Width - textRect.Width;
						textAreaRect = textRect;
					}
					break;
				case ToolAlignTypes.Above:
				case ToolAlignTypes.Below:
					textRect = textAreaRect;
					if (!horizontalBar)
						textRect.Y = Location.Y + (szSpring.Height - textRect.Height) / 2;
					else
						textRect.X = Location.X + (szSpring.Width - textRect.Width) / 2;
					textAreaRect = textRect;
					break;
			}

            // Only the border's length along the bar grows to the spring size; its thickness is
            // kept.
            System.Drawing.Rectangle rect = borderAreaRect;
			if (!horizontalBar)
				rect.Height = szSpring.Height;
			else
				rect.Width = szSpring.Width;
            this.borderAreaRect = rect;
		}

		bool ISpringSizable.IsSpring
		{
			get
			{
				// Only the Spring auto-size mode takes part in spring layout.
				return this.autoSizeType == AutoSizeTypes.Spring;
			}
		}

		System.Drawing.Size ISpringSizable.SpringSize
		{
			get
			{
				// Reports the natural size from CalcSize, not the granted springSize.
				return cachedSize;
			}
		}

		System.Drawing.Size ISpringSizable.MinimumSize
		{
			get
			{
				// The getter itself writes springSize: its height is forced to the current Size
				// height, while its width stays the last natural or granted width.
				springSize.Height = this.Size.Height;
				return springSize;
			}
		}

		internal override void Draw(System.Drawing.Graphics theGraphics, System.Drawing.Point point)
		{
			// needsRepaint is cleared even when the tool has no band and nothing is drawn.
			needsRepaint = false;

			if (ParentBand == null)
				return;

			bool isHorizontal = ownerBand is DockableBand && ((DockableBand)ownerBand).DockingArea != DockAreaTypes.Left &&
				((DockableBand)ownerBand).DockingArea != DockAreaTypes.Right;

			// Paint order is text in the manager's style, then the unscaled image, then the border
			// on top.
			ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
			DrawByStyle(theGraphics, textAreaRect, style, isHorizontal);

			if (captionStyleValue == ToolCaptionStyles.IconAndText && image != null)
				theGraphics.DrawImageUnscaled(image, imageAreaRect);

			ToolbarPainting.BorderPainter.DrawStaticBorder(theGraphics, borderAreaRect, this.borderStyle, ownerBand.UiToolbarManager, this);
		}

		protected void DrawByStyle(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rect, ToolbarStyles style, bool horizontal)
		{
			// Any ToolbarStyle other than the four listed draws no text.
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.DrawStaticText(theGraphics, rect, this, ownerBand.UiToolbarManager, horizontal);
					break;
				case ToolbarStyles.Office2000:
					ToolbarPainting.Office2000Painter.DrawStaticToolText(theGraphics, rect, this, ownerBand.UiToolbarManager, horizontal);
					break;
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintStaticText(theGraphics, rect, this, ownerBand.UiToolbarManager, horizontal);
                    break;
				case ToolbarStyles.IE:
					ToolbarPainting.IEPainter.DrawStaticToolText(theGraphics, rect, this, ownerBand.UiToolbarManager, horizontal);
					break;
				default:
					break;
			}
		}

		/// <summary>
		/// Gets or sets if this StaticTool will size itself to hold it's content, spring (fit in the remaining area of it's band) or none (neither).
		/// </summary>
		/// <value>The auto size.</value>
		[System.ComponentModel.LocalizableAttribute((true)),
		System.ComponentModel.DefaultValueAttribute(AutoSizeTypes.Content),
		System.ComponentModel.Description("Gets or sets if this StaticTool will size itself to hold it's content, spring (fit in the remaining area of it's band) or none (neither).")]
		public AutoSizeTypes AutoSize
		{
			get
			{
				return this.autoSizeType;
			}
			set
			{
				// Only Label-type tools accept a new mode; indicator types keep Content, which
				// RefreshLockIndicator enforces. Load and LoadXml set the field directly and
				// bypass this check.
				if (this.staticType == StaticToolTypes.Label && this.autoSizeType != value)
				{
					this.autoSizeType = value;
					NeedsCalcSize = true;
                    NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Gets or sets if this static is just a label, or a more specialized static.
		/// </summary>
		/// <value>The type.</value>
		[System.ComponentModel.DefaultValueAttribute(StaticToolTypes.Label),
		System.ComponentModel.Description("Gets or sets if this static is just a label, or a more specialized static."),
		System.ComponentModel.LocalizableAttribute((true))]
		public StaticToolTypes Type
		{
			get
			{
				return this.staticType;
			}
			set
			{
				// On a change the indicator text is refreshed first, so CalcSize measures the new
				// type's text.
				if (this.staticType != value)
				{
					this.staticType = value;
					this.RefreshLockIndicator();
					NeedsCalcSize = true;
                    NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Gets or sets the Border style of this static.
		/// </summary>
		/// <value>The border style.</value>
		[System.ComponentModel.DefaultValueAttribute(typeof(StaticBorderTypes), "Solid"),
		System.ComponentModel.LocalizableAttribute((true)),
		System.ComponentModel.Description("Gets or sets the Border style of this static.")]
		public StaticBorderTypes BorderStyle
		{
			get
			{
				return borderStyle;
			}
			set
			{
				if (borderStyle != value)
				{
					borderStyle = value;
					NeedsCalcSize = true;
                    NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();
				}
			}
		}

		internal void RefreshLockIndicator()
		{
			// For indicator types this forces Content sizing and sets Text from the low bit of
			// GetKeyState, the key's toggle state (VK_CAPITAL, VK_NUMLOCK, VK_INSERT). An inactive
			// CAPS or NUM shows a single space, which keeps Text non-empty so SetLocation still
			// places it. Labels are left untouched.
			switch (staticType)
			{
				case StaticToolTypes.CAPS:
					autoSizeType = AutoSizeTypes.Content;
					int capsStateOn = User32.GetKeyState(0x14) & 1;
					if (capsStateOn > 0)
						this.Text = "CAPS";
					else
						this.Text = " ";
					break;
				case StaticToolTypes.NUM:
					autoSizeType = AutoSizeTypes.Content;
					int numStateOn = User32.GetKeyState(0x90) & 1;
					if (numStateOn > 0)
						this.Text = "NUM";
					else
						this.Text = " ";
					break;
				case StaticToolTypes.InsOvr:
					autoSizeType = AutoSizeTypes.Content;
					int insStateOn = User32.GetKeyState(0x2D) & 1;
					if (insStateOn > 0)
						this.Text = "INS";
					else
						this.Text = "OVR";
					break;
				default:
					break;
			}
		}

		protected override void Load(System.IO.BinaryReader brIn)
		{
			base.Load(brIn);

			// Reads Int16 tags until TagEndData; each known tag is followed by an Int32 cast to
			// its enum. An unknown tag is skipped without reading any value after it. A stream
			// that ends before TagEndData throws EndOfStreamException.
			for (int ifId= brIn.ReadInt16(); ifId != TagEndData;ifId= brIn.ReadInt16())
			{
				switch (ifId)
				{
					case TagAutoSize:
						autoSizeType = (AutoSizeTypes)brIn.ReadInt32();
						break;
					case TagBorderStyle:
						borderStyle = (StaticBorderTypes)brIn.ReadInt32();
						break;
					case TagStaticType:
						staticType = (StaticToolTypes)brIn.ReadInt32();
						break;
					default:
						continue;
				}
			}
		}

		protected override void LoadXml(System.Xml.XmlElement elm)
		{
			base.LoadXml(elm);

			// Each attribute is optional, and a missing one leaves the current value in place.
			int intVal = 0;
			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "AutoSizeType", ref intVal))
				this.autoSizeType = (AutoSizeTypes)intVal;
			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "StaticBorder", ref intVal))
				this.borderStyle = (StaticBorderTypes)intVal;
			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "StaticType", ref intVal))
				this.staticType = (StaticToolTypes)intVal;
		}

		protected override void Save(System.IO.BinaryWriter bwOut)
		{
			base.Save(bwOut);

			// Tags are written in a fixed order, each followed by an Int32, then TagEndData. Load
			// accepts them in any order.
			bwOut.Write((short)TagAutoSize);
			bwOut.Write((int)this.autoSizeType);
			bwOut.Write((short)TagBorderStyle);
			bwOut.Write((int)this.borderStyle);
			bwOut.Write((short)TagStaticType);
			bwOut.Write((int)this.staticType);
			bwOut.Write((short)TagEndData);
		}

		protected override void SaveXml(System.Xml.XmlElement elm, System.Xml.XmlDocument layoutDoc)
		{
			base.SaveXml(elm, layoutDoc);
			// These attribute names must match the ones LoadXml reads.
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "AutoSizeType", (int)this.autoSizeType);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "StaticBorder", (int)this.borderStyle);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "StaticType", (int)this.staticType);
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
	}
}
