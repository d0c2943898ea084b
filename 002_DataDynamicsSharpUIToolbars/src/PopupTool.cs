/*
 * Implements a toolbar or menu button that owns a popup command and draws a drop-down arrow beside
 * its caption. When a PopupCommand is assigned, the Command setter builds the popup at once if the
 * owner band's manager has AutoRedraw on. Otherwise it sets pendingCreate, and the next Refresh
 * builds it. Layout has two phases: CalcSize fills in sizes (ButtonSize, text, image and arrow
 * rectangles, and the accelerator underline metrics separatorWidth and extraSpacing), then
 * SetLocation places those rectangles at a point. Both phases divert to
 * CalcPopupSize/SetPopupLocation when the owner band is a PopupMenu, and Draw likewise diverts to
 * DrawForPopup, so sizing must run before locating and locating before drawing.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// A sealed ButtonTool whose sizing, placement, hit testing and painting all reserve and draw
	/// an arrow glyph, and whose popup content comes from a PopupCommand.
	/// </summary>
	public sealed class PopupTool:DataDynamics.SharpUI.Toolbars.ButtonTool
	{
		/// <summary>
		/// Arrow glyph bounds. CalcSize or CalcPopupSize sets the size; SetLocation,
		/// SetPopupLocation or SetPopupWidth sets the position.
		/// </summary>
		private System.Drawing.Rectangle arrowRect=System.Drawing.Rectangle.Empty;
		/// <summary>
		/// Set when a PopupCommand arrives while there is no owner band or manager, or AutoRedraw
		/// is off. Refresh consumes it once.
		/// </summary>
		private bool pendingCreate=false;

		public PopupTool() {}

		/// <summary>
		/// Used by Clone. The base copies the state, then the images are rebuilt for this instance.
		/// </summary>
		internal PopupTool(PopupTool button,Band band,string name):base(button,band,name)
		{
			RefreshImages();
		}

		protected override string Accelerator
		{
			get
			{
				// Returns the accelerator character from textWithoutAccelerator, for example "F"
				// for "File" at index 0. An index of -1 or past the end yields an empty string
				// instead of throwing.
				if (textWithoutAccelerator!=null && acceleratorIndex>-1 && acceleratorIndex<textWithoutAccelerator.Length)
				{
					return textWithoutAccelerator[acceleratorIndex].ToString();
				}
				return string.Empty;
			}
		}

		public override Tool Clone()
		{
			// The clone stays in the same owner band but gets an empty name.
			return new PopupTool(this,ownerBand,string.Empty);
		}
		
		/// <summary>
		/// Size always mirrors ButtonSize and the setter discards its value, so only CalcSize,
		/// CalcPopupSize or SetPopupWidth can change a popup tool's size.
		/// </summary>
		public override System.Drawing.Size Size
		{
			get
			{
				return ButtonSize;
			}
			set	
			{ 
			}
		}

		public override DataDynamics.SharpUI.Toolbars.Command Command
		{
			get
			{
				return base.Command;
			}
			set
			{
				// Assigning the command that is already set does nothing, so Create is not run
				// twice for the same command.
				if (base.Command!=value)
				{
					base.Command=value;
					
					if (value is DataDynamics.SharpUI.Toolbars.PopupCommand)
					{
						// Building is deferred unless a live manager has AutoRedraw on. Setting a
						// non-popup command only updates the base.
						if (ownerBand==null ||
							ownerBand.UiToolbarManager==null ||
							ownerBand.UiToolbarManager.AutoRedraw==false)
						{
							pendingCreate=true;
						}
						else
						{
							((DataDynamics.SharpUI.Toolbars.PopupCommand)value).Create(this);
						}
					}					
				}
			}
		}

		protected override void Refresh()
		{
			if (ownerBand==null) return;

			DataDynamics.SharpUI.Toolbars.UiToolbarManager bar=ownerBand.UiToolbarManager;
			if (bar==null)
				return;

			// The flag is cleared before Create runs, so one deferred build happens per
			// assignment. The command is checked again because it may have been replaced by a
			// non-popup command since the flag was set.
			if (pendingCreate==true)
			{
				pendingCreate=false;
				if (base.Command is DataDynamics.SharpUI.Toolbars.PopupCommand)
				{
					((DataDynamics.SharpUI.Toolbars.PopupCommand)base.Command).Create(this);
				}
			}

			// The deferred build above runs even when AutoRedraw is off; only the base repaint is
			// skipped in that case.
			if (bar.AutoRedraw==true)
			{
				base.Refresh();
			}
		}

		protected override bool HasSubBand
		{
			// Depends only on subBandPopup being set, not on the command.
			get{return (subBandPopup!=null);}
		}

		protected override void GenerateClick()
		{
			// A click on a popup tool only updates the adaptive usage counters; it raises no click
			// through this override.
			UpdateAdaptiveCounters();
		}

		/// <summary>
		/// The whole tool bounds count as one area. With a SubBand present every inside point
		/// reports SubBandArea, so the arrow has no separate zone.
		/// </summary>
		protected override ToolHitTestValues HitTest(System.Drawing.Point pt)
		{
			System.Drawing.Rectangle rect=System.Drawing.Rectangle.Empty;
			rect.Location=this.Location;
			rect.Size=this.Size;
			
			if (rect.Contains(pt))
			{
				if (SubBand!=null)
					return DataDynamics.SharpUI.Toolbars.ToolHitTestValues.SubBandArea;
				return DataDynamics.SharpUI.Toolbars.ToolHitTestValues.Normal;
			}
			return DataDynamics.SharpUI.Toolbars.ToolHitTestValues.None;
		}

		/// <summary>
		/// In left-to-right layout the arrow is pinned near the new right edge. For example,
		/// Location.X 2, width 150 and arrow width 4 give X = 2+150-11 = 141. Only the width of
		/// ButtonSize changes; the height is kept.
		/// </summary>
		protected override void SetPopupWidth(System.Drawing.Graphics graphics, int iWidth)
		{
			base.SetPopupWidth(graphics,iWidth);
			if (ownerBand.UiToolbarManager.RightToLeftInternal==false)
			{

				arrowRect.X=Location.X + iWidth - (arrowRect.Width+7);
			}
			System.Drawing.Size temp=ButtonSize;
			temp.Width=iWidth;
			ButtonSize=temp;
		}

		protected override void CalcSize(System.Drawing.Graphics graphics)
		{
			// Sizing is skipped without a band, a manager, or a live parent control, leaving
			// earlier sizes in place.
			if (ParentBand==null) return;
			if (ParentBand.UiToolbarManager==null) return;
			if (ParentBand.UiToolbarManager.Parent==null || ParentBand.UiToolbarManager.Parent.Disposing) return;

			if (NeedsImageReload)
			{
				RefreshImages();
			}

			// Popup menus use their own column-based layout instead of the toolbar rules below.
			if (ownerBand is DataDynamics.SharpUI.Toolbars.PopupMenu)
			{
				CalcPopupSize(graphics);
				return;
			}

			needsSizeCalc=false;
			System.Drawing.Image image=NormalImage;
			// When the caption style is anything but IconAndText, the image is ignored for sizing
			// even if one exists.
			bool noImage=image==null || captionStyleValue!=DataDynamics.SharpUI.Toolbars.ToolCaptionStyles.IconAndText;
			// Kept to decide at the end whether the size changed and a repaint is needed.
			System.Drawing.Size current=Size;
			System.Drawing.Size imageSize=System.Drawing.Size.Empty;
			System.Drawing.Size captionSize=System.Drawing.Size.Empty;

			// A PopupBand is always horizontal; any other owner is cast to DockableBand and is
			// vertical only when docked Left or Right. The owner must therefore be one of these
			// two types here.
			bool horizontal=ownerBand is DataDynamics.SharpUI.Toolbars.PopupBand || ((DataDynamics.SharpUI.Toolbars.DockableBand)ownerBand).DockingArea!=DataDynamics.SharpUI.Toolbars.DockAreaTypes.Left && ((DataDynamics.SharpUI.Toolbars.DockableBand)ownerBand).DockingArea!=DataDynamics.SharpUI.Toolbars.DockAreaTypes.Right;

			int toolBorder=1;
			int padLeft=1;
			int padRight=2;
			int padTop=1;
			int padBottom=1;

			if (!noImage)
			{
				System.Drawing.Rectangle img=System.Drawing.Rectangle.Empty;
				img.Size=image.Size;
				imageAreaRect=img;
				// For example, a 16x16 image with padding 2 gives 16+4+2+1+2 = 25 wide and
				// 16+4+2+1+1 = 24 high.
				imageSize.Width=img.Width + ParentBand.ToolsHPadding * 2 + toolBorder * 2 + padLeft + padRight;
				imageSize.Height=img.Height + ParentBand.ToolsVPadding * 2 + toolBorder * 2 + padTop + padBottom;
			}

			if (textWithoutAccelerator!=null && textWithoutAccelerator.Length>0)
			{
				System.Drawing.SizeF textExtent=System.Drawing.SizeF.Empty;
				try
				{
					// Typographic format with MeasureTrailingSpaces makes trailing blanks count
					// toward the caption width.
					System.Drawing.StringFormat stringFormat=new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic);
					stringFormat.FormatFlags=System.Drawing.StringFormatFlags.MeasureTrailingSpaces;

					System.Drawing.Font font=ParentBand.UiToolbarManager.Font;
					if (ownerBand is DataDynamics.SharpUI.Toolbars.Menubar)
					{
						font=ParentBand.UiToolbarManager.MenuFont;
					}

					// Width is capped at 2000 so the text never wraps. The 0.19 height allowance
					// is subtracted again when the accelerator widths are computed below.
					textExtent=graphics.MeasureString(textWithoutAccelerator,font,2000,stringFormat);
					textExtent.Height=textExtent.Height + 0.19F;
					// Computes the accelerator underline. extraSpacing is its offset from the
					// caption start and separatorWidth is its length, both later used by
					// SetLocation.
					if (acceleratorIndex!=-1)
					{
						if (acceleratorIndex==0)
						{
							// For the first character, its width is taken as the width of the
							// first two characters minus the second, so spacing between them
							// counts. Single-character text uses the character alone.
							extraSpacing=0;
							float accelWidth=graphics.MeasureString(this.Accelerator,ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
							float secondWidth=0;
							float pairWidth=accelWidth;
							if (textWithoutAccelerator.Length>1)
							{
								secondWidth=graphics.MeasureString(textWithoutAccelerator.Substring(1,1),ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
								pairWidth=graphics.MeasureString(textWithoutAccelerator.Substring(0,2),ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
							}
							separatorWidth=System.Convert.ToInt32(System.Math.Round((float)pairWidth-(float)secondWidth,0));
						}
						else
						{
							// The width of the accelerator is width(prefix + char) minus
							// width(prefix). For example, 40.3 and 32.1 give round(8.01) = 8, then
							// one less = 7, with extraSpacing 32.
							float upToAccel=graphics.MeasureString(textWithoutAccelerator.Substring(0,acceleratorIndex+1),ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
							float beforeAccel=graphics.MeasureString(textWithoutAccelerator.Substring(0,acceleratorIndex),ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
							separatorWidth=System.Convert.ToInt32(System.Math.Round((float)upToAccel - beforeAccel - 0.19,0));
							extraSpacing=System.Convert.ToInt32(beforeAccel - 0.19);
						}
						separatorWidth--;
					}
					else
					{
						extraSpacing=0;
						separatorWidth=0;
					}
				}
				catch(System.ArithmeticException){}

				ToolbarStyles style=ownerBand.UiToolbarManager.ToolbarStyle;
				System.Drawing.Rectangle caption=textAreaRect;
				// In vertical bands the text runs sideways, so the measured width becomes the
				// height and the style spacing moves to the other axis.
				if (horizontal)
				{
					caption.Height=System.Convert.ToInt32(textExtent.Height);
					caption.Width=System.Convert.ToInt32(textExtent.Width);
					captionSize.Width=caption.Width + ParentBand.ToolsHPadding * 2 + GetIconSpacingX(style);
					captionSize.Height=caption.Height + ParentBand.ToolsVPadding * 2 + GetIconPaddingY(style);
				}
				else
				{
					caption.Height=System.Convert.ToInt32(textExtent.Width);
					caption.Width=System.Convert.ToInt32(textExtent.Height);
					captionSize.Height=caption.Height + ParentBand.ToolsVPadding * 2 + GetIconSpacingY(style);
					captionSize.Width=caption.Width + ParentBand.ToolsHPadding * 2 + GetIconPaddingX(style);
				}
				textAreaRect=caption;
			}
			else
			{
				// Without text the height still follows the image plus padding even when the
				// caption style hides the image, and the text rectangle is collapsed to zero size.
				captionSize.Width=0;
				if (image!=null)
				{
					captionSize.Height=image.Height+ParentBand.ToolsVPadding*2;
				}
				else
				{
					captionSize.Height=0;
				}
				System.Drawing.Rectangle emptyCaption=textAreaRect;
				emptyCaption.Size=System.Drawing.Size.Empty;
				textAreaRect=emptyCaption;
			}

			// Merges the image and caption sizes and subtracts the padding and borders they share.
			// For example, image 25x24 with caption 40x20 (padding 2) stacked Above or Below gives
			// width 40 and height 24+20-8 = 36; side by side it gives width 25+40-8 = 57.
			System.Drawing.Size total=captionSize;
			if (!noImage)
			{
				total=imageSize;
				if (TextAlign==DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Above || TextAlign==DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Below)
				{
					if (horizontal)
					{
						if (captionSize.Width>total.Width)
						{
							total.Width=captionSize.Width;
						}
						total.Height+=captionSize.Height - (ParentBand.ToolsVPadding * 2 + toolBorder * 2 * 2);
					}
					else
					{
						if (captionSize.Height>total.Height)
						{
							total.Height=captionSize.Height;
						}
						total.Width+=captionSize.Width - (ParentBand.ToolsHPadding * 2 + toolBorder * 2 * 2);
					}
				}
				else if (horizontal)
				{
					total.Width+=captionSize.Width - (ParentBand.ToolsHPadding * 2 + toolBorder * 2 * 2);
					if (captionSize.Height>imageSize.Height)
					{
						total.Height=captionSize.Height;
					}
				}
				else
				{
					total.Height+=captionSize.Height - (ParentBand.ToolsVPadding * 2 + toolBorder * 2 * 2);
					if (captionSize.Width>imageSize.Width)
					{
						total.Width=captionSize.Width;
					}
				}
			}

			// Only sizes are set here. SetLocation later moves the fill and border rectangles to
			// the tool position.
			ButtonSize=total;

			System.Drawing.Rectangle area=extraArea;
			area.Size=ButtonSize;
			extraArea=area;

			area=borderAreaRect;
			area.Size=ButtonSize;
			borderAreaRect=area;

			// Menubar items get no arrow. Otherwise the glyph is 5x3 in horizontal bands and 3x6
			// in vertical ones.
			if (!(ownerBand is DataDynamics.SharpUI.Toolbars.Menubar))
			{
				System.Drawing.Rectangle arrow=arrowRect;
				if (horizontal)
				{
					arrow.Width=5;
					arrow.Height=3;
				}
				else
				{
					arrow.Width=3;
					arrow.Height=6;
				}
				arrowRect=arrow;
			}

			// Size reads ButtonSize, so this compares the new result with the size saved at the
			// start.
			if (!Size.Equals(current))
			{
				NeedsInvalidate=true;
			}
		}

		/// <summary>
		/// Sizes a tool inside a PopupMenu. The layout is always horizontal and uses MenuFont, with
		/// the same accelerator math as CalcSize, then measures the shortcut text and the image
		/// column and fixes the arrow at 4x8.
		/// </summary>
		private void CalcPopupSize(System.Drawing.Graphics graphics)
		{
			System.Drawing.Image image=NormalImage;
			System.Drawing.Size current=Size;
			System.Drawing.Size buttonSize=System.Drawing.Size.Empty;
			
			
			
			if (textWithoutAccelerator!=null && textWithoutAccelerator.Length>0)
			{
				System.Drawing.SizeF textExtent=System.Drawing.SizeF.Empty;
				try
				{
					System.Drawing.StringFormat stringFormat=new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic);
					stringFormat.FormatFlags=System.Drawing.StringFormatFlags.MeasureTrailingSpaces;
					
					textExtent=graphics.MeasureString(textWithoutAccelerator,ParentBand.UiToolbarManager.MenuFont,2000,stringFormat);
					textExtent.Height=textExtent.Height + 0.19F;
					if (acceleratorIndex!=-1)
					{
						if (acceleratorIndex==0)
						{
							extraSpacing=0;
							float fTmp=graphics.MeasureString(this.Accelerator,ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
							float fTemp=0;
							float fTemp2=fTmp;
							if (textWithoutAccelerator.Length>1)
							{
								fTemp=graphics.MeasureString(textWithoutAccelerator.Substring(1,1),ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
								fTemp2=graphics.MeasureString(textWithoutAccelerator.Substring(0,2),ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
							}
							separatorWidth=System.Convert.ToInt32(System.Math.Round((float)fTemp2-(float)fTemp,0));
						}
						else
						{
							float fText2=graphics.MeasureString(textWithoutAccelerator.Substring(0,acceleratorIndex+1),ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
							float fText1=graphics.MeasureString(textWithoutAccelerator.Substring(0,acceleratorIndex),ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).Width;
							separatorWidth=System.Convert.ToInt32(System.Math.Round((float)fText2 - fText1 - 0.19,0));
							extraSpacing=System.Convert.ToInt32(fText1 - 0.19);
						}
						separatorWidth--;
					}
					else
					{
						extraSpacing=0;
						separatorWidth=0;
					}
				}
				catch(System.ArithmeticException ae){}

				ToolbarStyles oStyle=ownerBand.UiToolbarManager.ToolbarStyle;
				System.Drawing.Rectangle captionext=textAreaRect;
				// No orientation swap here, because menu items are always laid out horizontally.
				captionext.Height=System.Convert.ToInt32(textExtent.Height);
				captionext.Width=System.Convert.ToInt32(textExtent.Width);

				buttonSize.Width=captionext.Width + ParentBand.ToolsHPadding * 2 + GetIconSpacingX(oStyle);
				buttonSize.Height=captionext.Height + ParentBand.ToolsVPadding * 2 + GetIconPaddingY(oStyle);

				textAreaRect=captionext;
			}
			else
			{
				buttonSize.Width=0;
				if (image!=null)
				{
					buttonSize.Height=image.Height+ParentBand.ToolsVPadding*2;
				}
				else
				{
					buttonSize.Height=0;
				}	
				System.Drawing.Rectangle caption=textAreaRect;
				caption.Size=System.Drawing.Size.Empty;
				textAreaRect=caption;
			}
			
			ButtonSize=buttonSize;
			// The shortcut size is reset to empty and measured only for non-empty
			// ShortcutDisplayText. A zero width is what DrawForPopup uses to skip the shortcut.
			System.Drawing.Rectangle measure=ShortcutRect;
			
			measure.Size=System.Drawing.Size.Empty;
			try
			{	System.Drawing.StringFormat stringFormat=new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic);

				stringFormat.FormatFlags=System.Drawing.StringFormatFlags.MeasureTrailingSpaces;

				if (this.Command!=null && this.Command.ShortcutDisplayText!=null && this.Command.ShortcutDisplayText.Length>0)
				{
					measure.Size=graphics.MeasureString(this.Command.ShortcutDisplayText,ParentBand.UiToolbarManager.MenuFont,2000,stringFormat).ToSize();
				}
			}
			catch(System.ArithmeticException ae){}
			ShortcutRect=measure;


			//Image Area
			System.Drawing.Rectangle rImage=imageAreaRect;
			System.Drawing.Rectangle imageBorder=ImageBorderRect;

			#region Math....

			// Style-dependent offsets. The locals are named loosely relative to the helpers that
			// fill them.
			int imageLeftOffset=GetImageLeftOffset(ownerBand.UiToolbarManager.ToolbarStyle);
			int buttonVPad=GetImageTopOffset(ownerBand.UiToolbarManager.ToolbarStyle);
			int borderDouble=1;
			int iconVPad=GetCheckTopOffset(ownerBand.UiToolbarManager.ToolbarStyle);
			int captionVPad=GetCheckLeftOffset(ownerBand.UiToolbarManager.ToolbarStyle);
			int iPadded=GetArrowSize(ownerBand.UiToolbarManager.ToolbarStyle);

			#endregion
			if (image!=null)
			{
				// The image gains buttonVPad + imageLeftOffset, and the border adds one pixel per
				// side. For example, with a 16 image, offsets 2 and 1 and pads 1 and 1, this gives
				// 19, a border of 21 and a minimum row height of 23.
				rImage.Width=image.Width + buttonVPad + imageLeftOffset;
				rImage.Height=image.Height + buttonVPad + imageLeftOffset;
				imageBorder.Height=rImage.Height + 2*borderDouble;
				imageBorder.Width=rImage.Width + 2*borderDouble;

				System.Drawing.Size cur=ButtonSize;
				if (cur.Height<imageBorder.Height+(iconVPad+captionVPad))
				{
					cur.Height=imageBorder.Height+(iconVPad+captionVPad);
					ButtonSize=cur;
				}
			}
			else
			{
				// With no image the row is at least iPadded high, and a square border is derived
				// from the height. For example, height 22 with pads totalling 2 gives a 20x20
				// border and an 18x18 inner area.
				rImage.Size=System.Drawing.Size.Empty;
				System.Drawing.Size temp=ButtonSize;
				if (temp.Height<iPadded)
				{
					temp.Height=iPadded;
					ButtonSize=temp;
				}
				imageBorder.Height=temp.Height-(iconVPad+captionVPad);
				imageBorder.Width=temp.Height-(iconVPad+captionVPad);
				rImage.Width=imageBorder.Height-2*borderDouble;
				rImage.Height=imageBorder.Height-2*borderDouble;
			}
			System.Drawing.Rectangle rArrow=arrowRect;
			rArrow.Width=4;
			rArrow.Height=8;
			arrowRect=rArrow;

			// imageAreaRect is assigned last, so after this it holds the inner image rectangle,
			// while ImageAreaRect and ImageBorderRect hold the border. DrawForPopup uses both.
			ImageAreaRect=imageBorder;
			ImageBorderRect=imageBorder;
			imageAreaRect=rImage;

			System.Drawing.Rectangle rectBack=extraArea;
			rectBack=extraArea;
			rectBack.Size=ButtonSize;
			extraArea=rectBack;

			rectBack=borderAreaRect;
			rectBack.Size=ButtonSize;
			borderAreaRect=rectBack;
			if (!Size.Equals(current))
			{
				NeedsInvalidate=true;
			}
		}

		protected override void SetLocation(System.Drawing.Point point)
		{
			if (ParentBand==null) return;

			// A repaint is flagged only when the point actually changes, but the rectangles below
			// are recomputed either way.
			if (!Location.Equals(point))
			{
				locationPoint=point;
				NeedsInvalidate=true;
			}

			if (ownerBand is DataDynamics.SharpUI.Toolbars.PopupMenu)
			{				
				SetPopupLocation (point);

				return;
			}

			// Same orientation rule as CalcSize, with the same requirement on the owner band's
			// type.
			bool horizontal=ownerBand is DataDynamics.SharpUI.Toolbars.PopupBand || ((DataDynamics.SharpUI.Toolbars.DockableBand)ownerBand).DockingArea!=DataDynamics.SharpUI.Toolbars.DockAreaTypes.Left && ((DataDynamics.SharpUI.Toolbars.DockableBand)ownerBand).DockingArea!=DataDynamics.SharpUI.Toolbars.DockAreaTypes.Right;
			bool imageRight=false;
			if (horizontal && ParentBand.UiToolbarManager.RightToLeftInternal ==true)
			{
				// In horizontal right-to-left bands the Near alignment takes the role that Far has
				// elsewhere. When false, the image is placed after the caption; when true, the
				// caption is placed after the image.
				imageRight=TextAlign==DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Near;				
			}
			else
			{
				imageRight=TextAlign==DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Far;
			}
			
			
			int toolBorder=1;
			int borderWidth=1;
			int captionPad =1;
			int captionShift=1;

			#region Math...

			System.Drawing.Rectangle img=imageAreaRect;
			System.Drawing.Rectangle caption=textAreaRect;
			System.Drawing.Rectangle rectBack=borderAreaRect;
			System.Drawing.Image image=NormalImage;

			bool noImage=image==null || captionStyleValue!=DataDynamics.SharpUI.Toolbars.ToolCaptionStyles.IconAndText;

			#endregion

			#region Text Not Null & Not Empty
			// Text-only layout. Nothing is placed when Text is empty, so textAreaRect and the
			// separator keep their previous values.
			if (noImage)
			{
				if (Text!=null && Text.Length>0)
				{
					caption.Location=point;
					if (horizontal)
					{
						caption.X+=GetMenuBorderWidth(ownerBand.UiToolbarManager.ToolbarStyle);
						caption.Y+=GetMenuBorderHeight(ownerBand.UiToolbarManager.ToolbarStyle);

						// Outside menubars the caption is nudged 5 px toward the arrow side's
						// opposite, depending on reading direction.
						if (!(ownerBand is DataDynamics.SharpUI.Toolbars.Menubar))
						{
							if (ParentBand.UiToolbarManager.RightToLeftInternal ==true)
							{
								caption.X+=5;
							}
							else
							{
								caption.X-=5;
							}
						}
					}
					else
					{
						caption.Y+=GetMenuBorderWidth(ownerBand.UiToolbarManager.ToolbarStyle);
						caption.X+=GetMenuBorderHeight(ownerBand.UiToolbarManager.ToolbarStyle);
						if (!(ownerBand is DataDynamics.SharpUI.Toolbars.Menubar))
						{
							caption.Y-=3;
						}
					}			
					textAreaRect=caption;

					// The underline starts extraSpacing into the caption. For example, caption.X
					// 10, extraSpacing 32 and width 7 draw from 42 to 49 on the row
					// caption.Bottom-1. Vertical bands draw it downward at caption.Left+1.
					if (separatorWidth>0)
					{
						if (horizontal)
						{
							System.Drawing.Point start=System.Drawing.Point.Empty;
							System.Drawing.Point end=System.Drawing.Point.Empty;
							start.X=extraSpacing+caption.X;
							end.X=start.X + separatorWidth;
							start.Y=caption.Bottom-1;
							end.Y=start.Y;
								separatorStart=start;
								separatorEnd=end;
						}
						else
						{
							System.Drawing.Point under1v=System.Drawing.Point.Empty;
							System.Drawing.Point under2v=System.Drawing.Point.Empty;
							under1v.Y=extraSpacing+caption.Y;
							under2v.Y=under1v.Y + separatorWidth;
							under1v.X=caption.Left+1;
							under2v.X=under1v.X;
								separatorStart=under1v;
								separatorEnd=under2v;
						}
					}
					else
					{
						separatorStart=System.Drawing.Point.Empty;
						separatorEnd=System.Drawing.Point.Empty;
					}
				}
			}
			#endregion

			#region IF THERE SHOULD BE AN IMAGE ON THE BUTTON
			else
			{			
				//Image Location
				if (!img.Size.IsEmpty)
				{
					// Placed only when CalcSize gave the image a size. With padding 2, the offset
					// is 1+1+2 = 4 on X.
					img.Location=point;
					img.Offset(toolBorder+borderWidth+ParentBand.ToolsHPadding,
						toolBorder+captionPad+ParentBand.ToolsVPadding);
					imageAreaRect=img;
				} 

				//Text Location
				if (Text!=null && Text.Length>0)
				{
					caption.Location=point;
					caption.Offset(toolBorder+borderWidth+ParentBand.ToolsHPadding,
						toolBorder+captionPad+ParentBand.ToolsVPadding);
					// Side-by-side layouts center the caption across the band axis. For example, a
					// back height of 24, padding 2 and caption height 14 give (24-4-4-14)/2 = 1.
					if (TextAlign!=DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Above &&
						TextAlign!=DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Below)
					{
						if (horizontal)
						{
							caption.Y+=(rectBack.Height-2*(2*toolBorder)-2*ParentBand.ToolsVPadding - caption.Height)/2;
						}
						else
						{
							caption.X+=(rectBack.Width-2*(2*toolBorder)-2*ParentBand.ToolsHPadding - caption.Width)/2;
						}
					}
					textAreaRect=caption;
				}
			
				// The locals are re-read from the stored rectangles, because the steps above store
				// them only when an image size or text exists.
				caption=textAreaRect;
				img=imageAreaRect;
			
				// Stacked layouts center both parts across the band, then push whichever comes
				// second past the first. Horizontally that is by height; vertically it is by
				// width.
				if (TextAlign==DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Above||TextAlign==DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Below)
				{
					if (horizontal)
					{
						img.X+=(rectBack.Width-2*(2*toolBorder)-2*ParentBand.ToolsHPadding - img.Width)/2;
						caption.X+=(rectBack.Width-2*(2*toolBorder)-2*ParentBand.ToolsHPadding - caption.Width)/2;
						caption.X+=captionShift;
						if (TextAlign==DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Below)
						{
							caption.Y+=img.Height;
						}
						else
						{
							img.Y+=caption.Height;
						}
					}
					else
					{
						img.Y+=(rectBack.Height-2*(2*toolBorder)-2*ParentBand.ToolsVPadding - img.Height)/2;
						caption.Y+=(rectBack.Height-2*(2*toolBorder)-2*ParentBand.ToolsVPadding - caption.Height)/2;
						caption.Y+=captionShift;
						if (TextAlign==DataDynamics.SharpUI.Toolbars.ToolAlignTypes.Below)
						{
							img.X+=caption.Width;
						}
						else
						{
							caption.X+=img.Width;
						}
					}
					textAreaRect=caption;
					imageAreaRect=img;
				}
				else
				{
					// Side by side, either the image moves past the caption or the caption moves
					// past the image plus its border.
					if (!imageRight)
					{
						if (horizontal)
						{
							img.X+=caption.Width;
							imageAreaRect=img;
						}
						else
						{
							img.Y+=caption.Height;
							imageAreaRect=img;
						}
					}
					else
					{
						if (imageRight==true)
						{
							if (horizontal)
							{
								caption.X+=img.Width+toolBorder+borderWidth;
								textAreaRect=caption;
							}
							else
							{
								caption.Y+=img.Height+toolBorder+captionPad;
								textAreaRect=caption;
							}
						}
					}
				}

				if (separatorWidth>0)
				{
					if (horizontal)
					{
						System.Drawing.Point start=System.Drawing.Point.Empty;
						System.Drawing.Point end=System.Drawing.Point.Empty;
						start.X=extraSpacing+caption.X;
						end.X=start.X + separatorWidth;
						start.Y=caption.Bottom-1;
						end.Y=start.Y;
						separatorStart=start;
						separatorEnd=end;
					}
					else
					{
						System.Drawing.Point under1v=System.Drawing.Point.Empty;
						System.Drawing.Point under2v=System.Drawing.Point.Empty;
						under1v.Y=extraSpacing+caption.Y;
						under2v.Y=under1v.Y + separatorWidth;
						under1v.X=caption.Left+1;
						under2v.X=under1v.X;
						separatorStart=under1v;
						separatorEnd=under2v;
					}
				}
				else
				{
					separatorStart=System.Drawing.Point.Empty;
					separatorEnd=System.Drawing.Point.Empty;
				}
			}
			#endregion


			//BorderArea
			rectBack.Location=point;
			borderAreaRect=rectBack;
			//Fill
			rectBack=extraArea;
			rectBack.Location=point;
			extraArea=rectBack;
			
			// For example, back rectangle Left 0, width 30, height 22 and a 5x3 arrow give X =
			// 30-5-5 = 20 and Y = (22-3)/2 = 9. Right-to-left puts the arrow at Left+3, and
			// vertical bands put it near the bottom, centered.
			if (!(ownerBand is DataDynamics.SharpUI.Toolbars.Menubar))
			{
				System.Drawing.Rectangle arrow=arrowRect;
				if (horizontal)
				{
					if (ParentBand.UiToolbarManager.RightToLeftInternal==true)
					{
						arrow.X=rectBack.Left+3;
					}
					else
					{
						arrow.X=rectBack.Right- 5- arrow.Width;
					}
					arrow.Y=(rectBack.Height- arrow.Height)/2+rectBack.Top;
				}
				else
				{
					arrow.Y=rectBack.Bottom-3-arrow.Height;
					arrow.X= (rectBack.Width- arrow.Width)/2 + rectBack.Left;
				}

				arrowRect=arrow;
			}
		}

		/// <summary>
		/// moves the tool to the proper position on a popupmenu.
		/// </summary>
		protected override void SetPopupLocation(System.Drawing.Point pt)
		{
			// temp is reused for extraArea, so later uses of temp.Right and temp.Left refer to the
			// fill rectangle.
			System.Drawing.Rectangle temp=borderAreaRect;
			temp.Location=pt;
			borderAreaRect=temp;

			temp = extraArea;
			temp.Location=pt;
			extraArea=temp;

			ToolbarStyles popStyle=ownerBand.UiToolbarManager.ToolbarStyle;
			int textOffset = GetTextTopInset(popStyle);

			// Inside a PopupMenu the text starts after the menu's shared image column plus text
			// padding, so all items align.
			if(ParentBand != null && ParentBand is PopupMenu){
				textOffset = ((PopupMenu) ParentBand).toolImageWidth;

				textOffset += ParentBand.GetTextPadding(popStyle);
			}
			int imageTopOffset = GetCheckTopOffset(popStyle);
			
			int imageMargin = GetImageTopMargin(popStyle);
			
			int borderDouble = GetImageHeightOffset(popStyle);
			int buttonVPad = GetImageLeftOffset(popStyle);

			Rectangle textArea=textAreaRect;
			// Right-to-left items are laid out leftward from the right edge: check spacing, then
			// the image border, then the text offset and the text width. The arrow goes to Left+7.
			if (ownerBand.UiToolbarManager.RightToLeftInternal==true)
			{
				pt.X = temp.Right;

				if (this.ownerBand is PopupMenu)
				{
					if(((PopupMenu)this.ownerBand).hasCheckTools==true)
					{
						pt.X -= GetShortcutSpacing(popStyle);
					}
				}

				System.Drawing.Size cur=ButtonSize;

				Rectangle imageBorder=ImageBorderRect;
				imageBorder.X=pt.X - imageBorder.Width - borderDouble;
				imageBorder.Y=pt.Y + imageTopOffset;
				ImageBorderRect=imageBorder;
				ImageAreaRect=ImageBorderRect;


				Rectangle imageArea=imageAreaRect;
				imageArea.X=imageBorder.X + buttonVPad;
				imageArea.Y=imageBorder.Y + buttonVPad;
				imageAreaRect=imageArea;

				pt.X -= textOffset;

				textArea=textAreaRect;
				pt.X -= textArea.Width;
				textArea.X=pt.X;
				// The text is centered in the row. For example, a row height of 22 and text height
				// 15 give an offset of 3. The shortcut shares the text's Y.
				textArea.Y=pt.Y + (cur.Height- textArea.Height)/2;
				textAreaRect=textArea;

				Rectangle shortcut=ShortcutRect;
				shortcut.Y=textArea.Y;
				ShortcutRect=shortcut;

				Rectangle arrow=arrowRect;
				arrow.Y=pt.Y + (cur.Height- arrow.Height)/2;
				arrow.X = temp.Left+7;
				arrowRect=arrow;
			}
			else
			{
				// Left-to-right items are laid out rightward from pt. Only the arrow's Y is set
				// here; its X comes from SetPopupWidth.
				if (ownerBand is PopupMenu)
				{
					if(((PopupMenu)ownerBand).hasCheckTools==true)
					{
						pt.X += GetShortcutSpacing(popStyle);
					}
				}

				textArea.X=pt.X + textOffset;
				System.Drawing.Size buttonSize =ButtonSize;
				textArea.Y=pt.Y + (buttonSize.Height- textArea.Height)/2;
				textAreaRect=textArea;

				Rectangle shortcut=ShortcutRect;
				shortcut.Y=textArea.Y;
				ShortcutRect=shortcut;

				
				Rectangle arrow=arrowRect;
				arrow.Y=pt.Y + (buttonSize.Height- arrow.Height)/2;
				arrowRect=arrow;


				Rectangle imageBorder=ImageBorderRect;
				imageBorder.X=pt.X + imageMargin;
				imageBorder.Y=pt.Y + imageTopOffset;
				ImageBorderRect=imageBorder;
				ImageAreaRect=ImageBorderRect;

				Rectangle imageArea=imageAreaRect;
				imageArea.X=imageBorder.X + buttonVPad;
				imageArea.Y=imageBorder.Y + buttonVPad;
				imageAreaRect=imageArea;			
			}

			// Menu underlines are always horizontal, because popup items never run vertically.
			if (separatorWidth>0)
			{
				System.Drawing.Point start=System.Drawing.Point.Empty;
				System.Drawing.Point end=System.Drawing.Point.Empty;
				start.X=extraSpacing+textArea.X;
				end.X=start.X + separatorWidth;
				start.Y=textArea.Bottom-1;
				end.Y=start.Y;
				separatorStart=start;
				separatorEnd=end;
			}
			else
			{
				separatorStart=System.Drawing.Point.Empty;
				separatorEnd=System.Drawing.Point.Empty;
			}
		}
		
		/// <summary>
		/// Arrow used for popup-menu rows, chosen by toolbar style. Any style not listed draws
		/// nothing.
		/// </summary>
		internal void DrawArrow(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rect,DataDynamics.SharpUI.Toolbars.ToolbarStyles style)
		{
			switch (style)
			{
				case DataDynamics.SharpUI.Toolbars.ToolbarStyles.OfficeXP:
					DataDynamics.SharpUI.Toolbars.ToolbarPainting.BandPainter.DrawArrowGlyphRightToLeft(theGraphics,rect,this,ownerBand.UiToolbarManager);
					break;
				case DataDynamics.SharpUI.Toolbars.ToolbarStyles.Office2000:
					DataDynamics.SharpUI.Toolbars.ToolbarPainting.Office2000Painter.DrawDropdownArrow(theGraphics,rect,this,ownerBand.UiToolbarManager);
					break;
				case DataDynamics.SharpUI.Toolbars.ToolbarStyles.Office2003:
					DataDynamics.SharpUI.Toolbars.ToolbarPainting.Office2003Painter.PaintButtonArrow(theGraphics,rect,this,ownerBand.UiToolbarManager);
					break;
				case DataDynamics.SharpUI.Toolbars.ToolbarStyles.IE:
					DataDynamics.SharpUI.Toolbars.ToolbarPainting.IEPainter.DrawDropArrow(theGraphics,rect,this,ownerBand.UiToolbarManager);
					break;
			}
		}

		protected override void DrawForPopup(System.Drawing.Graphics theGraphics, System.Drawing.Point pt)
		{
			System.Drawing.Rectangle bnds=System.Drawing.Rectangle.Empty;
			bnds.Location=Location;
			bnds.Size=Size;
			
			// Nothing is drawn when the tool lies outside the clip region.
			if (theGraphics.IsVisible(bnds)==false)
				return;

			
			DataDynamics.SharpUI.Toolbars.UiToolbarManager bar=ownerBand.UiToolbarManager;

			// Paint order is separator, frame, text background, shortcut, arrow, then the icon, so
			// later parts overlay earlier ones.
			DrawAdaptiveSeparator(theGraphics,extraArea,bar.ToolbarStyle);
			DrawPopupFrame(theGraphics,borderAreaRect,bar.ToolbarStyle);



			{
				DrawTextBackground(theGraphics,textAreaRect,bar.ToolbarStyle);
				System.Drawing.Rectangle zh=ShortcutRect;
				if (this.Command!=null && zh.Width>0)
				{
					DrawShortcutText(theGraphics,ShortcutRect,bar.ToolbarStyle);
				}
				DrawArrow(theGraphics,arrowRect,bar.ToolbarStyle);

				// A checked tool with no image on itself or its command gets a check background;
				// otherwise the image is drawn in its checked state. Unchecked tools draw an icon
				// only if NormalImage exists.
				if (Checked)
				{
					DrawIconBackground(theGraphics,ImageAreaRect,bar.ToolbarStyle,true);
					DrawImageBorder(theGraphics,ImageBorderRect,bar.ToolbarStyle,true);

					if (Image==null && (Command==null || Command.Image==null))
					{
						DrawCheckBackground(theGraphics,imageAreaRect,bar.ToolbarStyle);
					}
					else
					{
						DrawImageState(theGraphics,imageAreaRect,bar.ToolbarStyle,true);
					}
				}
				else if (NormalImage!=null)
				{
					DrawIconBackground(theGraphics,ImageAreaRect,bar.ToolbarStyle,false);
					DrawImageBorder(theGraphics,ImageBorderRect,bar.ToolbarStyle,false);
					DrawImageState(theGraphics,imageAreaRect,bar.ToolbarStyle,false);
				}
			}
		}


		/// <summary>
		/// Toolbar variant of the arrow that receives the band orientation. Unlisted styles draw
		/// nothing.
		/// </summary>
		internal void DrawArrowOriented(System.Drawing.Graphics theGraphics, System.Drawing.Rectangle rect, ToolbarStyles style, bool horizontal)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					DataDynamics.SharpUI.Toolbars.ToolbarPainting.BandPainter.DrawArrowGlyph(theGraphics, rect, this, ownerBand.UiToolbarManager, horizontal);
					break;
				case ToolbarStyles.Office2000:
					DataDynamics.SharpUI.Toolbars.ToolbarPainting.Office2000Painter.DrawDropDownTriangle(theGraphics, rect, this, ownerBand.UiToolbarManager, horizontal);
					break;
				case ToolbarStyles.Office2003:
					DataDynamics.SharpUI.Toolbars.ToolbarPainting.Office2003Painter.PaintArrowTriangle(theGraphics, rect,this,ownerBand.UiToolbarManager,horizontal);
					break;
				case ToolbarStyles.IE:
					DataDynamics.SharpUI.Toolbars.ToolbarPainting.IEPainter.DrawArrowGlyph(theGraphics, rect,this,ownerBand.UiToolbarManager,horizontal);
					break;
			}
			
		}			

		internal override void Draw(System.Drawing.Graphics graphics, System.Drawing.Point point)
		{
			if (ParentBand==null) 
				return;
			
			// The repaint flag is cleared before the visibility test, so a clipped-out tool also
			// counts as painted.
			needsRepaint=false;

			if (ParentBand is DataDynamics.SharpUI.Toolbars.PopupMenu)
			{
				DrawForPopup(graphics,point);
				return;
			}

			System.Drawing.Rectangle bnds=System.Drawing.Rectangle.Empty;
			bnds.Location=Location;
			bnds.Size=Size;
			
			bool showImage = captionStyleValue == DataDynamics.SharpUI.Toolbars.ToolCaptionStyles.IconAndText;

			bool horizontal=ownerBand is DataDynamics.SharpUI.Toolbars.PopupBand || ((DataDynamics.SharpUI.Toolbars.DockableBand)ownerBand).DockingArea!=DataDynamics.SharpUI.Toolbars.DockAreaTypes.Left && ((DataDynamics.SharpUI.Toolbars.DockableBand)ownerBand).DockingArea!=DataDynamics.SharpUI.Toolbars.DockAreaTypes.Right;

			if (graphics.IsVisible(bnds)==false)
			{
				return;
			}
			
			ToolbarStyles store = ownerBand.UiToolbarManager.ToolbarStyle;

			DrawBack(graphics,extraArea,store); 

			DrawCaption(graphics,textAreaRect,store,horizontal);
			// The image is drawn only for the IconAndText style with a valid image index. The
			// border is painted last so it lies on top.
			if (showImage && NormalImageIndex >=0)
			{
				DrawImage(graphics,imageAreaRect,store);
			}

			if (!(ownerBand is DataDynamics.SharpUI.Toolbars.Menubar))
			{
				DrawArrowOriented(graphics,arrowRect,store,horizontal);
			}


			DrawBorder(graphics,borderAreaRect,store);
		}
	}
}
