/*
 * Measures, lays out and paints one button that can sit on a docked or floating band or inside a
 * popup menu, handing the actual drawing to a painter class picked by the manager's ToolbarStyle.
 * Its picture lives in the manager's shared image cache under an index. RefreshImages turns that
 * picture into a set of state variants (normal, disabled, hover, faded, sunken) and holds a cache
 * reference on each one, which CleanUp releases again. Layout runs in a fixed order. CalcSize, or
 * CalcPopupDims for popup menus, fixes ButtonSize and the sizes of the text, image and shortcut
 * rectangles. SetLocation, or SetPopupLocation, then moves those rectangles to a point, and Draw
 * paints from them. Setters only raise dirty flags and call Refresh, so a pending image rebuild is
 * also picked up lazily at the start of CalcSize and Draw.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;

namespace DataDynamics.SharpUI.Toolbars
{
    /// <summary>
    /// Text is the default property, so a property grid selects it first.
    /// </summary>
    [
    DefaultProperty("Text")
    ]
    public class ButtonTool : Tool
    {
        /// <summary>
        /// Fixed height of the text cell that CalcSize uses for non-Default caption styles on
        /// horizontal bands. The band's vertical padding is added on both sides.
        /// </summary>
        internal const int CaptionBarHeight = 22;
        /// <summary>
        /// Fixed width of the text cell that CalcSize uses on vertical bands, where the text runs
        /// along the band.
        /// </summary>
        internal const int CaptionBarWidth = 21;

        /// <summary>
        /// Manager whose ImageManager holds every slot index below. It is filled lazily from the
        /// parent band or the Tools collection and is never replaced once set. Every cache call
        /// guards on it, so indices are meaningless until it is known.
        /// </summary>
        internal UiToolbarManager ToolbarManager;
		/// <summary>
		/// Holds an image assigned while no manager could be reached. RefreshImages moves it into
		/// the cache and clears this field once a manager exists.
		/// </summary>
		private Image _image;
        /// <summary>
        /// The computed size that Size returns. Only CalcSize, CalcPopupDims and SetPopupWidth
        /// change it, because the Size setter discards its value.
        /// </summary>
        protected Size ButtonSize = Size.Empty;
        /// <summary>
        /// Cache slot of the user-assigned image, or -1 when there is none. The Image getter
        /// prefers this slot over the Command's image and over _image.
        /// </summary>
        protected int ImageIndex = -1;
        /// <summary>
        /// Cache slots of the generated state variants, each -1 until RefreshImages fills it. Which
        /// of these slots get filled depends on the toolbar style.
        /// </summary>
        protected int NormalImageIndex = -1;
        protected int DisabledImageIndex = -1;
        protected int HoverImageIndex = -1;
        protected int SunkenImageIndex = -1;
        protected int FadedImageIndex = -1;
        /// <summary>
        /// Starts true, so the first CalcSize or Draw builds the variants. RefreshImages clears it
        /// once a manager and band are known.
        /// </summary>
        protected bool NeedsImageReload = true;
        /// <summary>
        /// Position and size of the shortcut text in a popup row. A zero width means no shortcut is
        /// drawn and GetTextWidth adds no gap for it.
        /// </summary>
        internal Rectangle ShortcutRect = Rectangle.Empty;
        /// <summary>
        /// In popup layout this is always set equal to ImageBorderRect. The inner picture rectangle
        /// is the separate imageAreaRect.
        /// </summary>
        internal Rectangle ImageAreaRect = Rectangle.Empty;
        /// <summary>
        /// Rectangle of the frame around the image in a popup row, 1 pixel larger than the image on
        /// every side when an image is present.
        /// </summary>
        internal Rectangle ImageBorderRect = Rectangle.Empty;
        /// <summary>
        /// When true, CalcPopupDims measures the popup text with a bold copy of MenuFont, which
        /// makes the row wider.
        /// </summary>
        private bool _defaultItem = false;//Represents if this item will appear bold on underlying menu object.

        #region Construction

        /// <summary>
        /// Far is the default alignment. In SetLocation it means the image comes before the text,
        /// except on horizontal right-to-left bands, where Near does.
        /// </summary>
        public ButtonTool()
        {
            TextAlign = ToolAlignTypes.Far;
        }


		/// <summary>
		/// Copy constructor. It builds the image variants at once. RefreshImages returns without
		/// doing anything when neither this tool nor the band can supply a manager.
		/// </summary>
		internal ButtonTool(ButtonTool button, Band band, string name ) : base (button, band, name )
		{
			RefreshImages();
		}

		/// <summary>
		/// The copy keeps the same parent band and gets an empty name.
		/// </summary>
		public override Tool Clone()
		{			
			return new ButtonTool( this, this.ParentBand, string.Empty );
		}

		#endregion

        #region Overrides

        #region General Overrides

        /// <summary>
        /// Read-only in effect: the setter ignores its value, so the size can only come from the
        /// layout routines.
        /// </summary>
        public override Size Size{get{return ButtonSize;} set {}}
        /// <summary>
        /// On a band that is not a popup, the icon-only caption styles (Default and
        /// TextOnlyInMenus) report no accelerator, because no text is shown there. Popup bands and
        /// the text-showing styles use the base value.
        /// </summary>
        protected override string Accelerator
        {
            get
            {
                if(ParentBand!=null && !(ParentBand is PopupBand))
                    if(base.CaptionStyle==ToolCaptionStyles.Default || base.CaptionStyle==ToolCaptionStyles.TextOnlyInMenus )
                        return string.Empty;

                return base.Accelerator;
            }
        }
        /// <summary>
        /// Forwards only real changes. Unlike DefaultItem and Command, it raises no layout flags
        /// here.
        /// </summary>
        public override ToolCaptionStyles CaptionStyle
        {
            get{return base.CaptionStyle;}
            set
            {
                if(base.CaptionStyle!=value)
                {
                    base.CaptionStyle=value;
                }
            }
        }

        [
        DefaultValue(false), 
        Localizable(true), 
        Description("Gets or sets whether this Tool will appear as the default item (text is bold)."),
        ]
        public bool DefaultItem 
        {
            get{return _defaultItem;}
            // A change alters the text width in popup menus through the bold font, so the size is
            // marked for recalculation and the tool is refreshed. Setting the same value again
            // does nothing.
            set
            {
                if(_defaultItem == value) return;

                _defaultItem = value;
                NeedsCalcSize = true;
                NeedsInvalidate = true;
                dirtyFlag = true;
                Refresh();
            }
        }

        public override Command Command
        {
            get
            {
                return base.Command;
            }
            // The Command can supply the Image (when ImageIndex is -1) and the shortcut text, so a
            // new command triggers both a size recalculation and an image rebuild.
            set
            {
                if(base.Command!=value)
                {
                    base.Command=value;
                    NeedsCalcSize=true;
                    NeedsInvalidate=true;
                    dirtyFlag=true;
                    NeedsImageReload=true;
                    Refresh();
                }
            }
        }


        /// <summary>
        /// The manager's RaiseToolClickForTool result decides whether OnClick runs; true means
        /// cancelled. Without a band or manager the click cannot be cancelled. The adaptive
        /// counters are updated even for a cancelled click.
        /// </summary>
        protected override void GenerateClick()
        {
            bool bCanceled=false;
            if(ParentBand!=null)
                if(ParentBand.UiToolbarManager!=null)
                    bCanceled=ParentBand.UiToolbarManager.RaiseToolClickForTool(this,GeneratedByTypes.ToolPress);
            
            if(!bCanceled)
                OnClick();
                
            UpdateAdaptiveCounters();
        }

        /// <summary>
        /// Returns Normal when the point lies inside Location and Size, otherwise None.
        /// Rectangle.Contains excludes the right and bottom edges.
        /// </summary>
        protected override ToolHitTestValues HitTest(Point pt)
        {
            Rectangle rect = Rectangle.Empty;
            rect.Location = Location;
            rect.Size = Size;

            if(rect.Contains(pt))
                return ToolHitTestValues.Normal;
            return ToolHitTestValues.None;
        }

        internal override Band InternalBand 
        {
            // Adopts the manager of the first band that has one. Moving the tool to a band of
            // another manager later leaves the old manager in place.
            set
            {
                base.InternalBand=value;
                if(ToolbarManager==null)
                    if(value!=null)
                        if(value.UiToolbarManager!=null)
                            ToolbarManager=value.UiToolbarManager;
            }
        }

        /// <summary>
        /// Does nothing without a band or manager, or when AutoRedraw is off. The flags set by the
        /// caller stay raised, so the next CalcSize or Draw still honours them.
        /// </summary>
        protected override void Refresh()
        {
            if(ParentBand==null)
                return;
            UiToolbarManager manager= ParentBand.UiToolbarManager;
            if(manager==null)
                return;
            if(manager.AutoRedraw)
            {
                RefreshImages();
                base.Refresh();
            }
        }
    
        #endregion

        #region Image Handling

        /// <summary>
        /// Exposes ImageBorderRect to other classes of the assembly, for reading and writing.
        /// </summary>
        internal Rectangle ImageBorderArea {get{return ImageBorderRect;} set{ImageBorderRect=value;}}

        #region Image Serialization

        /// <summary>
        /// Serializes only an image stored in the cache. An image still held in _image, or one that
        /// comes from the Command, is not written out.
        /// </summary>
        protected override bool ShouldSerializeImage()
        {
            return ImageIndex!=-1 && ToolbarManager!=null && Image!=null;
        }

        #endregion

        #region Image Property

        public override Image Image
        {
            // Order of precedence: the cache slot, then the Command's image when there is no slot,
            // then _image. With a slot set but no manager, it falls through to _image.
            get
            {
                if(ImageIndex!=-1)
                {
                    if (ToolbarManager != null)
                        return ToolbarManager.ImageManager[ImageIndex];
                }
                else if (this.Command != null)
                {
                    if (this.Command.Image != null)
                        return this.Command.Image;
                }
                return this._image;
            }
            set
            {
                // Resolves the manager first from the parent band, then from the Tools collection.
                // If neither has one, the value is kept in _image and put into the cache later by
                // RefreshImages.
                if(ToolbarManager==null)
                {
                    if(ParentBand!=null && ParentBand.UiToolbarManager!=null)
                        ToolbarManager=ParentBand.UiToolbarManager;
                    else if(Tools!=null && Tools.UiToolbarManager!=null)
                        ToolbarManager=Tools.UiToolbarManager;
                    else
                    {
                        _image=value;
                        NeedsImageReload=true;
                        return;
                    }
                }

                // Null releases the cache slot and resets it to -1. Layout and images are then
                // rebuilt, and the change is recorded with the manager.
                if(value==null)
                {
					if(ImageIndex>=0)
					{
						ToolbarManager.ImageManager.ReleaseImage(ImageIndex);
						ImageIndex=-1;
					}
                    NeedsCalcSize=true;
                    NeedsImageReload=true;
                    NeedsInvalidate=true;
                    dirtyFlag=true;
                    Refresh();
                    ToolbarManager.RecordToolPropertyChange(this,"Image",value,ToolbarFeature.Standard);
                    return;
                }

                // The value must be a Bitmap; the cast throws InvalidCastException for any other
                // Image type.
                Bitmap bmp =(Bitmap)value;
			    // The first assignment adds a new slot. Later assignments replace the picture in
			    // place, and the index ReplaceImage returns becomes the tool's slot.
			    if(ImageIndex<0)
				    ImageIndex=ToolbarManager.ImageManager.AddImage(bmp);
			    else
				    ImageIndex=ToolbarManager.ImageManager.ReplaceImage(bmp, ImageIndex);
                // Setting NeedsImageReload makes the next refresh throw away the old variants and
                // build them from the new picture.
                NeedsCalcSize=true;
                NeedsImageReload=true;
                NeedsInvalidate=true;
                dirtyFlag=true;
                Refresh();
                ToolbarManager.RecordToolPropertyChange(this,"Image",value,ToolbarFeature.Standard);
            }
        }

        #endregion

        #region ImageClone

        /// <summary>
        /// Copies every slot index from the source button and adds a cache reference for each one.
        /// Each tool can then release its own references on cleanup without freeing the other's
        /// images. Nothing is copied when this tool has no manager yet. The base copy always runs.
        /// </summary>
        protected override void ImageClone(Tool tool)
        {
            if(tool is ButtonTool && ToolbarManager!=null)
            {
                ButtonTool toolBtn=(tool as ButtonTool);   
                
                ImageIndex=toolBtn.ImageIndex;
                if( toolBtn.ImageIndex!=-1 )
                    ToolbarManager.ImageManager.IncrementRefCount(toolBtn.ImageIndex);

                NormalImageIndex=toolBtn.NormalImageIndex;
                if(toolBtn.NormalImageIndex!=-1)
                    ToolbarManager.ImageManager.IncrementRefCount(toolBtn.NormalImageIndex);

                SunkenImageIndex=toolBtn.SunkenImageIndex;
                if(toolBtn.SunkenImageIndex!=-1)
                    ToolbarManager.ImageManager.IncrementRefCount(toolBtn.SunkenImageIndex);

                FadedImageIndex=toolBtn.FadedImageIndex;
                if(toolBtn.FadedImageIndex!=-1)
                    ToolbarManager.ImageManager.IncrementRefCount(toolBtn.FadedImageIndex);

                DisabledImageIndex=toolBtn.DisabledImageIndex;
                if(toolBtn.DisabledImageIndex!=-1)
                    ToolbarManager.ImageManager.IncrementRefCount(toolBtn.DisabledImageIndex);

                HoverImageIndex=toolBtn.HoverImageIndex;
                if(toolBtn.HoverImageIndex!=-1)
                    ToolbarManager.ImageManager.IncrementRefCount(toolBtn.HoverImageIndex);
            }
            base.ImageClone (tool);
        }

        #endregion

        #region ImageIndices

        /// <summary>
        /// Null when there is no manager or no generated normal variant. CalcSize and CalcPopupDims
        /// size the image from this, so a tool whose variants were never built is measured as if it
        /// had no image.
        /// </summary>
        internal Image NormalImage
        {
                get
                {
                    if(ToolbarManager!=null)
                        if(NormalImageIndex!=-1) return ToolbarManager.ImageManager[NormalImageIndex];
                    return null;
                }    
        }

        /// <summary>
        /// Falls back to NormalImage when no disabled variant was generated. It is null only when
        /// no manager is known.
        /// </summary>
        internal Image DisabledImage
        {
                get
                {
                    if(ToolbarManager!=null)
                        if(DisabledImageIndex!=-1) 
                            return ToolbarManager.ImageManager[DisabledImageIndex];
                        else
                            return NormalImage;
                    return null;
                }
        }

        /// <summary>
        /// Falls back to NormalImage. For Office2003, RefreshImages builds no hover variant, so
        /// this always returns the normal image there.
        /// </summary>
        internal Image HoverImage
        {
                get
                {
                    if(ToolbarManager!=null)
                        if(HoverImageIndex!=-1)
                            return ToolbarManager.ImageManager[HoverImageIndex];
                        else
                            return NormalImage;
                    return null;
                }
        }

        /// <summary>
        /// Falls back to NormalImage when no sunken variant exists, as with Office2003.
        /// </summary>
        internal Image SunkenImage
        {
                get
                {
                    if(ToolbarManager!=null)
                        if(SunkenImageIndex!=-1)
                            return ToolbarManager.ImageManager[SunkenImageIndex];
                        else
                            return NormalImage;
                    return null;
                }
        }

        /// <summary>
        /// Falls back to NormalImage when no faded variant exists. In OfficeXP without
        /// SmoothIconColors, the faded slot is the normal slot itself.
        /// </summary>
        internal Image FadedImage
        {
                get
                {
                    if(ToolbarManager!=null)
                        if(FadedImageIndex!=-1)
                            return ToolbarManager.ImageManager[FadedImageIndex];
                        else
                            return NormalImage;
                    return null;
                }
        }
        #endregion

        #endregion

        #region CalcSize Routines 

        /// <summary>
        /// Stretches the row's outer and border rectangles to the common width iWidth. The shortcut
        /// is right-aligned with an inset from GetTextLeftInset, or left-aligned when
        /// right-to-left. Example: Location.X 0, iWidth 200, shortcut width 40, inset 10 gives a
        /// shortcut X of 200 - (40 + 10) = 150.
        /// </summary>
        protected override void SetPopupWidth(Graphics graphics,int iWidth)
        {
            Rectangle area=extraArea;
            area.Width=iWidth;
            extraArea=area;
            area=borderAreaRect;
            area.Width=iWidth;
            borderAreaRect=area;
            area=ShortcutRect;
            if(ParentBand.UiToolbarManager.RightToLeftInternal)
                area.X=Location.X+GetTextLeftInset(ParentBand.UiToolbarManager.ToolbarStyle);   
            else
                area.X=Location.X+iWidth-(area.Width+GetTextLeftInset( ParentBand.UiToolbarManager.ToolbarStyle));   
            ShortcutRect=area;

            this.ButtonSize.Width = iWidth;
        }

        /// <summary>
        /// Width the text part of a popup row needs. It is the text width plus, when there is a
        /// shortcut, the gap from GetTextRightInset plus the shortcut width. Example: text 80, gap
        /// 10, shortcut 40 gives 130; without a shortcut it is 80.
        /// </summary>
        protected override int GetTextWidth(Graphics graphics)
        {
            int iWidth=0;
            Rectangle area=textAreaRect;
            iWidth+=area.Width;
            area=ShortcutRect;
            if(area.Width>0)
                iWidth+=GetTextRightInset(ParentBand.UiToolbarManager.ToolbarStyle)+area.Width;
            return iWidth;
            
        }

        /// <summary>
        /// Places the rectangles of a popup-menu row at pt. The outer and border rectangles start
        /// at pt. The text is offset by the menu's toolImageWidth plus its text padding, and the
        /// image box is set inside the leading column. When the parent band is not a PopupMenu, the
        /// text offset comes from GetTextTopInset instead.
        /// </summary>
        protected virtual void SetPopupLocation(Point pt)
        {
            Rectangle rect=borderAreaRect;
            rect.Location=pt;
            borderAreaRect=rect;
            rect=extraArea;
            rect.Location=pt;
            extraArea=rect;

            ToolbarStyles toolbarStyle = ParentBand.UiToolbarManager.ToolbarStyle;
            int iAddForTextX=GetTextTopInset(toolbarStyle);
            
            if(ParentBand!=null && ParentBand is PopupMenu)
            {
                iAddForTextX = ((PopupMenu)ParentBand).toolImageWidth;
                iAddForTextX+=ParentBand.GetTextPadding(toolbarStyle);
            }     

            // The style metrics set the margins. iMarginY is the image box's top offset, iMarginX
            // its left offset in left-to-right rows, iMarginRight its gap from the right edge in
            // right-to-left rows, and iMargin the inset of the picture inside the box.
            int iMarginY=GetCheckTopOffset(toolbarStyle);
            int iMarginX=GetImageTopMargin(toolbarStyle);
            int iMarginRight=GetImageHeightOffset(toolbarStyle);
            int iMargin=GetImageLeftOffset(toolbarStyle);
            Rectangle rectPopupTextSize=textAreaRect;

            // Right-to-left rows are laid out from the right edge leftwards. A check-tool column
            // shifts the start further left, the image box sits flush right less its margin, and
            // the text ends iAddForTextX to the left of the start.
            if(ParentBand.UiToolbarManager.RightToLeftInternal)
            {
                pt.X=rect.Right;
                if(ParentBand is PopupMenu)
                    if(((PopupMenu)ParentBand).hasCheckTools)
                        pt.X -= GetShortcutSpacing(toolbarStyle);

                Rectangle imageBorder=ImageBorderRect;
                imageBorder.X=pt.X - imageBorder.Width - iMarginRight;
                imageBorder.Y=pt.Y + iMarginY;
                ImageBorderRect=imageBorder;
                // ImageAreaRect mirrors the box. The picture rectangle is inset by iMargin on both
                // axes from the box's corner.
                ImageAreaRect=ImageBorderRect;
                Rectangle imageArea=imageAreaRect;
                imageArea.X=imageBorder.X + iMargin;
                imageArea.Y=imageBorder.Y + iMargin;
                imageAreaRect=imageArea;

                pt.X-=iAddForTextX;
                rectPopupTextSize=textAreaRect;
                pt.X -= rectPopupTextSize.Width;
                rectPopupTextSize.X=pt.X;
                // Centres the text in the row height using integer division. Example: row height
                // 22 and text height 15 give an offset of 3; the shortcut then shares this Y.
                rectPopupTextSize.Y=pt.Y + (ButtonSize.Height - rectPopupTextSize.Height)/2;
                textAreaRect=rectPopupTextSize;
                Rectangle shortcut=ShortcutRect;
                shortcut.Y=rectPopupTextSize.Y;
                ShortcutRect=shortcut;
            }
            else
            {
                // In left-to-right rows a check-tool column shifts everything right by
                // GetShortcutSpacing before the text and image box are placed.
                if(ParentBand is PopupMenu)
                    if(((PopupMenu)ParentBand).hasCheckTools)
                        pt.X += GetShortcutSpacing(toolbarStyle);
                        
                rectPopupTextSize.X=pt.X + iAddForTextX;
                rectPopupTextSize.Y=pt.Y + (ButtonSize.Height - rectPopupTextSize.Height) / 2;
                textAreaRect=rectPopupTextSize;

                Rectangle shortcut =ShortcutRect;
                shortcut.Y=rectPopupTextSize.Y;
                ShortcutRect=shortcut;

                Rectangle imageBorder =ImageBorderRect;
                imageBorder.X=pt.X + iMarginX;
                imageBorder.Y=pt.Y + iMarginY;
                ImageBorderRect=imageBorder;
                ImageAreaRect=ImageBorderRect;
                Rectangle imageArea=imageAreaRect;
                imageArea.X=imageBorder.X + iMargin;
                imageArea.Y=imageBorder.Y + iMargin;
                imageAreaRect=imageArea;
            }
			
            // A positive separatorWidth places a horizontal segment under the accelerator
            // character. It starts extraSpacing pixels into the text, is separatorWidth pixels
            // long and lies on the text's last pixel row. Zero clears both points.
            if(separatorWidth>0)
            {
                Point startPoint= Point.Empty;
                Point endPoint= Point.Empty;
                startPoint.X=extraSpacing + rectPopupTextSize.X;
                endPoint.X=startPoint.X + separatorWidth;
                startPoint.Y=rectPopupTextSize.Bottom-1;
                endPoint.Y=startPoint.Y;
                separatorStart=startPoint;
                separatorEnd=endPoint;
            }
            else
            {
                separatorStart=Point.Empty;
                separatorEnd=Point.Empty;
            }
        }

        /// <summary>
        /// The base location is set first. Popup menus then take the popup layout. Any other band
        /// that is not a PopupBand is cast to DockableBand, and it counts as horizontal unless
        /// docked left or right.
        /// </summary>
        protected override void SetLocation(Point pt)
        {
            base.SetLocation (pt);

            if(ParentBand==null)
                return;

            if(ParentBand is PopupMenu)
            {
                SetPopupLocation(pt);
                return;
            }

            bool bHorizontal=ParentBand is PopupBand;
            if(!bHorizontal)
                bHorizontal = ((DockableBand)ParentBand).DockingArea!=DockAreaTypes.Left && ((DockableBand)ParentBand).DockingArea!=DockAreaTypes.Right;
                
            // On horizontal right-to-left bands, Near means image first. Everywhere else Far does,
            // so the two alignments swap roles in mirrored toolbars.
            bool bImageFirst=false;
            if(bHorizontal && ParentBand.UiToolbarManager.RightToLeftInternal)
                bImageFirst=TextAlign==ToolAlignTypes.Near;
            else
                bImageFirst=TextAlign==ToolAlignTypes.Far;

            // Both sizes are 1 pixel. Every content rectangle is therefore offset 2 pixels plus
            // the band padding from pt. Example: pt (10,5), ToolsHPadding 3 and ToolsVPadding 2
            // put the content origin at (15,9).
            int iImgBorder = 1;
            int iImgSize = 1;
            Rectangle rectImage=imageAreaRect;
            Rectangle rectText=textAreaRect;
            Rectangle rectSize =this.borderAreaRect;;

            // TextOnlyInMenus is laid out like Default on bands: only the image is placed, and
            // only when its size is not empty.
            switch (captionStyleValue)
            {
                case ToolCaptionStyles.TextOnlyInMenus:
                case ToolCaptionStyles.Default:
                    if(rectImage.Size!=Size.Empty)
                    {
                        rectImage.Location=pt;
                        rectImage.Offset(iImgBorder + iImgSize + ParentBand.ToolsHPadding,
                            iImgBorder + iImgSize +ParentBand.ToolsVPadding);
                        imageAreaRect=rectImage;
                    }
                    break;

                // TextOnly places only the text, and only when Text is non-empty, so an empty
                // caption leaves the text rectangle where it was.
                case ToolCaptionStyles.TextOnly:
                    if(Text!=null && Text.Length>0)
                    {
                        rectText.Location=pt;
                        rectText.Offset(iImgBorder + iImgSize + ParentBand.ToolsHPadding,
                            iImgBorder + iImgSize +  ParentBand.ToolsVPadding);

                        // Centres the text across the band. The 4 subtracted is twice a doubled
                        // 1-pixel border. Example: border height 30, ToolsVPadding 2, text 15
                        // gives (30 - 4 - 4 - 15)/2 = 3 pixels, plus the 1-pixel nudge.
                        if(bHorizontal)
                        {
                            rectText.X+=1;
                            rectText.Y+= (rectSize.Height - (2 * (iImgBorder * 2) + 2 * ParentBand.ToolsVPadding) - rectText.Height)/2;
                        }
                        else
                        {
                            rectText.Y+=1;
                            rectText.X+= (rectSize.Width - (2 * (iImgBorder * 2) + 2 * ParentBand.ToolsHPadding) - rectText.Width)/2;
                        }
                        
                        textAreaRect=rectText;
                        // On vertical bands the accelerator segment runs along Y, 1 pixel inside
                        // the text's left edge, because the text runs down the band there.
                        if(separatorWidth>0)
                        {
                            if(bHorizontal)
                            {
                                Point startPoint = Point.Empty;
                                Point endPoint = Point.Empty;
                                startPoint.X=extraSpacing+rectText.X;
                                endPoint.X=startPoint.X+separatorWidth;
                                startPoint.Y=rectText.Bottom-1;
                                endPoint.Y = startPoint.Y;
                                separatorStart=startPoint;
                                separatorEnd=endPoint;
                            }
                            else
                            {
                                Point startPoint = Point.Empty;
                                Point endPoint = Point.Empty;
                                startPoint.Y=extraSpacing+rectText.Y;
                                endPoint.Y=startPoint.Y+separatorWidth;
                                startPoint.X=rectText.Left+1;
                                endPoint.X = startPoint.X;
                                separatorStart=startPoint;
                                separatorEnd=endPoint;
                            }
                            
                        }
                        else
                        {
                            separatorStart=Point.Empty;
                            separatorEnd=Point.Empty;
                        }
                    }
                    break;

                // IconAndText first puts both rectangles at the same padded origin, then shifts
                // one of them past the other below.
                case ToolCaptionStyles.IconAndText:
                    if(rectImage.Size!=Size.Empty)
                    {
                        rectImage.Location=pt;
                        rectImage.Offset(iImgBorder + iImgSize + ParentBand.ToolsHPadding,
                            iImgBorder + iImgSize + ParentBand.ToolsVPadding);
                        imageAreaRect=rectImage;
                    }
                    if(Text!=null && Text.Length>0)
                    {
                        rectText.Location=pt;
                        rectText.Offset(iImgBorder + iImgSize + ParentBand.ToolsHPadding,
                            iImgBorder + iImgSize + ParentBand.ToolsVPadding);
                        // When the text is beside the image, it is centred on the band's cross
                        // axis. For Above and Below it is centred on the main axis further down.
                        if(TextAlign!=ToolAlignTypes.Below && TextAlign!=ToolAlignTypes.Above)
                        {
                            if(bHorizontal)
                            {
                                rectText.Y+= (rectSize.Height - (2 * (iImgBorder * 2) + 2 * ParentBand.ToolsVPadding) - rectText.Height)/2;
                            }
                            else
                            {
                                rectText.X+= (rectSize.Width - (2 * (iImgBorder * 2) + 2 * ParentBand.ToolsHPadding) - rectText.Width)/2;
                            }
                        }
                                
                        textAreaRect=rectText;
                    }
                    // Re-reads both rectangles because an empty image or empty text skipped the
                    // writes above.
                    rectText=textAreaRect;
                    rectImage=imageAreaRect;
                    // Above and Below centre both parts and stack them. On horizontal bands, Below
                    // moves the text down by the image height, and Above moves the image down by
                    // the text height. On vertical bands, the same two values shift along X: Below
                    // moves the image right by the text width, and Above moves the text right by
                    // the image width.
                    if(TextAlign==ToolAlignTypes.Below || TextAlign==ToolAlignTypes.Above)
                    {
                        if(bHorizontal)
                        {
                            rectImage.X+= (rectSize.Width - (2 * (iImgBorder * 2) + 2 * ParentBand.ToolsHPadding) - rectImage.Width)/2;
                            rectText.X+= (rectSize.Width - (2 * (iImgBorder * 2) + 2 * ParentBand.ToolsHPadding) - rectText.Width)/2;
                            rectText.X += 1;
                            if(TextAlign==ToolAlignTypes.Below)
                                rectText.Y+=rectImage.Height;
                            else
                                rectImage.Y+=rectText.Height;
                        }
                        else
                        {
                            rectImage.Y+= (rectSize.Height - (2 * (iImgBorder * 2) + 2 * ParentBand.ToolsVPadding) - rectImage.Height)/2;
                            rectText.Y+= (rectSize.Height - (2 * (iImgBorder * 2) + 2 * ParentBand.ToolsVPadding) - rectText.Height)/2;
                            rectText.Y +=1;
                            if(TextAlign==ToolAlignTypes.Below)
                                rectImage.X+=rectText.Width;
                            else
                                rectText.X+=rectImage.Width;
                        }
                        textAreaRect=rectText;
                        imageAreaRect=rectImage;
                    }
                    else if(!bImageFirst)
                    {
                        if(bHorizontal)
                        {
                            rectImage.X+=rectText.Width;
                            imageAreaRect=rectImage;
                        }
                        else
                        {
                            rectImage.Y+=rectText.Height;
                            imageAreaRect=rectImage;
                        }
                    }
                    else if(bImageFirst)
                    {
                        if(bHorizontal)
                        {
                            rectText.X+=rectImage.Width + iImgBorder + iImgSize;
                            textAreaRect=rectText;
                        }
                        else
                        {
                            rectText.Y+=rectImage.Height + iImgBorder + iImgSize;
                            textAreaRect=rectText;
                        }

                    }

                    // Same accelerator segment as in the TextOnly case, computed from the text
                    // rectangle after it has been shifted.
                    if(separatorWidth > 0)
                    {
                        if(bHorizontal)
                        {
                            Point startPoint = Point.Empty;
                            Point endPoint = Point.Empty;
                            startPoint.X= extraSpacing + rectText.X;
                            endPoint.X=startPoint.X+separatorWidth;
                            startPoint.Y=rectText.Bottom-1;
                            endPoint.Y = startPoint.Y;
                            separatorStart=startPoint;
                            separatorEnd=endPoint;
                        }
                        else
                        {
                            Point startPoint =Point.Empty;
                            Point endPoint = Point.Empty;
                            startPoint.Y=extraSpacing+rectText.Y;
                            endPoint.Y=startPoint.Y+separatorWidth;
                            startPoint.X=rectText.Left+1;
                            endPoint.X = startPoint.X;
                            separatorStart=startPoint;
                            separatorEnd=endPoint;
                        }
                    }
                    else
                    {
                        separatorStart=Point.Empty;
                        separatorEnd=Point.Empty;
                    }
                    break;
            }

            // The border and outer rectangles start at pt itself, without the padding offset
            // applied to the content.
            rectSize.Location=pt;
            borderAreaRect=rectSize;
            rectSize=extraArea;
            rectSize.Location=pt;
            extraArea=rectSize;




        }

        /// <summary>
        /// Sizes a popup-menu row. It measures the accelerator-free text with MenuFont, or a bold
        /// copy for the default item, using a typographic, non-wrapping format with a 2000-pixel
        /// limit. It then measures the shortcut text and sizes the image box. The row height only
        /// grows here; its width is set later by SetPopupWidth.
        /// </summary>
        private void CalcPopupDims(Graphics graphics)
        {
            Image img =NormalImage;
            Size size = Size;
            if (Text != null)
            {
                if (textWithoutAccelerator.Length > 0)
                {
                    SizeF sizeText = SizeF.Empty;
                    try
                    {
                        StringFormat strFormat = new StringFormat(StringFormat.GenericTypographic);
                        strFormat.FormatFlags = StringFormatFlags.NoWrap;
                        Font font;
                        if (_defaultItem)
                            font = new Font(ParentBand.UiToolbarManager.MenuFont, ParentBand.UiToolbarManager.MenuFont.Style |  FontStyle.Bold);
                        else
                            font = ParentBand.UiToolbarManager.MenuFont;
                        sizeText = graphics.MeasureString(textWithoutAccelerator, font, 2000, strFormat);
                        // A fixed 0.19 is added to the measured height before it is rounded to
                        // whole pixels.
                        sizeText.Height += 0.19f;
                        // An acceleratorIndex of -1 means no accelerator, which zeroes the
                        // segment. At index 0, the first character's width is the width of the
                        // first two characters minus the second one's. Example: "Fi" 12 and "i" 4
                        // give 8, then 7 after the decrement. A one-character text uses the
                        // Accelerator string's width alone.
                        if (acceleratorIndex != -1)
                        {
                            if (acceleratorIndex == 0)
                            {
                                extraSpacing = 0;
                                float widthA = graphics.MeasureString(Accelerator, ParentBand.UiToolbarManager.MenuFont, 2000, strFormat).Width;
                                float widthB = 0;
                                float widthAB = widthA;
                                if (textWithoutAccelerator.Length > 1)
                                {
                                    widthB = graphics.MeasureString(textWithoutAccelerator.Substring(1, 1), font, 2000, strFormat).Width;
                                    widthAB = graphics.MeasureString(textWithoutAccelerator.Substring(0, 2), font, 2000, strFormat).Width;
                                }
                                separatorWidth = Convert.ToInt32(Math.Round((double)(widthAB - widthB), 0));
                            }
                            else
                            {
                                // The accelerator width is the prefix through the accelerator
                                // minus the prefix before it, less 0.19. The segment starts after
                                // the prefix. Example: 27.1 and 20.4 give round(6.51) = 7, then 6
                                // after the decrement, and extraSpacing is ToInt32(20.21) = 20.
                                float widthAB = graphics.MeasureString(textWithoutAccelerator.Substring(0, acceleratorIndex + 1), font, 2000, strFormat).Width;
                                float widthA = graphics.MeasureString(textWithoutAccelerator.Substring(0, acceleratorIndex), font, 2000, strFormat).Width;
                                separatorWidth = Convert.ToInt32(Math.Round((double)(widthAB - widthA - 0.19), 0));
                                extraSpacing = Convert.ToInt32((double)(widthA - 0.19));
                            }
                            separatorWidth--;
                        }
                        else
                        {
                            extraSpacing = 0;
                            separatorWidth = 0;
                        }
                    }
                    catch (ArithmeticException) { }

                    Rectangle rectSize = textAreaRect;
                    rectSize.Height = Convert.ToInt32(sizeText.Height);
                    rectSize.Width = Convert.ToInt32(sizeText.Width);
                    textAreaRect = rectSize;
                }
                else
                {
                    Rectangle rectSize = textAreaRect;
                    rectSize.Size = Size.Empty;
                    textAreaRect = rectSize;
                }
            }
            // The shortcut is measured only for a Command with non-empty ShortcutDisplayText.
            // Otherwise its size stays zero, which suppresses both drawing it and the gap
            // GetTextWidth adds for it.
            Rectangle rectMax = ShortcutRect;
            rectMax.Size = Size.Empty;
            try
            {
                StringFormat strFormat = new StringFormat(StringFormat.GenericTypographic);
                strFormat.FormatFlags = StringFormatFlags.NoWrap;
                if (Command != null && Command.ShortcutDisplayText != null && Command.ShortcutDisplayText.Length > 0)
                    rectMax.Size = graphics.MeasureString(Command.ShortcutDisplayText, ParentBand.UiToolbarManager.MenuFont, 2000, strFormat).ToSize();
            }
            catch (ArithmeticException) { }
            ShortcutRect = rectMax;
            Rectangle imageArea = imageAreaRect;
            Rectangle imageBorder = ImageBorderRect;
            int iImgBorerSz = 1;
            int iMarginY = GetCheckTopOffset(ParentBand.UiToolbarManager.ToolbarStyle);
            int iMarginX = GetCheckLeftOffset(ParentBand.UiToolbarManager.ToolbarStyle);
            int iMinHeight = GetArrowSize(ParentBand.UiToolbarManager.ToolbarStyle);
            // With an image, the box is the image plus 1 pixel on each side, and the row height is
            // raised to hold the box plus both margins. Example: a 16x16 image gives an 18x18 box,
            // and with margins 3 and 2 the height becomes at least 23.
            if (img != null)
            {
                imageArea.Width = img.Width;
                imageArea.Height = img.Height;
                imageBorder.Height = imageArea.Height + 2 * iImgBorerSz;
                imageBorder.Width = imageArea.Width + 2 * iImgBorerSz;
                if (ButtonSize.Height < (imageBorder.Height + (iMarginY + iMarginX)))
                    ButtonSize.Height = imageBorder.Height + (iMarginY + iMarginX);
            }
            else
            {
                imageArea.Width = 0;
                imageArea.Height = 0;
                if (ButtonSize.Height < iMinHeight)
                    ButtonSize.Height = iMinHeight;
                imageBorder.Height= ButtonSize.Height - (iMarginY + iMarginX);
                imageBorder.Width= ButtonSize.Height - (iMarginY + iMarginX);
                imageArea.Width= imageBorder.Height - (iImgBorerSz * 2);
                imageArea.Height= imageBorder.Height - (iImgBorerSz * 2);
            }
            // ImageAreaRect receives the box, not the inner area; imageAreaRect holds the inner
            // area.
            ImageAreaRect= imageBorder;
            ImageBorderRect= imageBorder;
            imageAreaRect= imageArea;
            Rectangle area = extraArea;
            area.Size = ButtonSize;
            extraArea = area;

            area = borderAreaRect;
            area.Size = ButtonSize;
            borderAreaRect = area;
            // Invalidation is requested only when the size differs from the size on entry.
            if (!Size.Equals(size))
                NeedsInvalidate = true;
        }

        /// <summary>
        /// Sizes the tool for its band. Without a band, manager, live parent control, or while that
        /// parent is being disposed, nothing changes. The images are rebuilt first because the size
        /// depends on NormalImage. Popup menus use CalcPopupDims, which leaves needsSizeCalc
        /// untouched.
        /// </summary>
        protected override void CalcSize(Graphics graphics)
        {
            if(ParentBand==null) return;
            if(ParentBand.UiToolbarManager==null) return;
            if(ParentBand.UiToolbarManager.Parent==null || ParentBand.UiToolbarManager.Parent.Disposing) return;

            if(NeedsImageReload)
                RefreshImages();

            if(ParentBand is PopupMenu)
            {
                CalcPopupDims(graphics);
                return;
            }

            needsSizeCalc=false;
            Size size = Size;
            
            // Fixed pixel sizes for the borders and margins. The two 16s are the placeholder image
            // size for a Default-style tool without an image.
            int iImgBorerSz = 1;
            int iTextBorderSize = 1;
            int iMarginSize = 1;
            int iImgMarginSize =2;
            int iImgSz = 16;
            int iTxSz = 16;
            Rectangle rect;
            Size imgsize = Size.Empty;
            Image img = NormalImage;
            // A Default-style tool without an image gets a fixed placeholder size and no text
            // area. With zero padding that is width 2+1+2+16 = 21 and height 2+1+1+16 = 20.
            if (img == null && captionStyleValue == ToolCaptionStyles.Default)
            {
                ButtonSize.Width=(iImgBorerSz * 2) + iTextBorderSize + iImgMarginSize + iImgSz + ParentBand.ToolsHPadding * 2;
                ButtonSize.Height=(iImgBorerSz * 2) + iTextBorderSize + iMarginSize + iTxSz + ParentBand.ToolsVPadding * 2;
                rect=imageAreaRect;
                rect.Width=iImgSz;
                rect.Height=iTxSz;
                imageAreaRect=rect;
                rect=extraArea;
                rect.Size = ButtonSize;
                extraArea=rect;
                rect=borderAreaRect;
                rect.Size = ButtonSize;
                borderAreaRect=rect;
                rect=textAreaRect;
                rect.Size = Size.Empty;
                textAreaRect=rect;
                if(!Size.Equals(size))
                    NeedsInvalidate=true;
                return;
            }
            Size newImgSz = Size.Empty;
            // Bands that are not PopupBands are cast to DockableBand; only docking left or right
            // makes the band vertical.
            bool bHorizontal = ParentBand is PopupBand || ((DockableBand)ParentBand).DockingArea!=DockAreaTypes.Left && ((DockableBand)ParentBand).DockingArea != DockAreaTypes.Right;
            if(img!=null)
            {
                rect=imageAreaRect;
                rect.Size = img.Size;
                imageAreaRect=rect;
                // The image cell is the image plus twice the padding, a 2-pixel border, 1
                // text-border pixel and a margin (2 across, 1 down). A 16x16 image with zero
                // padding gives 21x20, the same as the placeholder.
                newImgSz.Width = rect.Width + ParentBand.ToolsHPadding * 2 + (iImgBorerSz * 2) + iTextBorderSize + iImgMarginSize;
                newImgSz.Height = rect.Height + ParentBand.ToolsVPadding * 2 + (iImgBorerSz * 2) + iTextBorderSize + iMarginSize;
            }

            SizeF textSize=SizeF.Empty;
            Rectangle textArea=textAreaRect;
            textArea.Size = Size.Empty;
            if(textWithoutAccelerator != null && textWithoutAccelerator.Length>0)
            {
                try
                {
                    StringFormat strFormat=new StringFormat(StringFormat.GenericTypographic);
                    strFormat.FormatFlags|=StringFormatFlags.NoWrap;
                    // Menubars measure with MenuFont; all other bands use the manager's Font.
                    Font font=ParentBand.UiToolbarManager.Font;
                    if(ParentBand is Menubar) font=ParentBand.UiToolbarManager.MenuFont;

                    textSize = graphics.MeasureString(textWithoutAccelerator,font,2000,strFormat);
                    textSize.Height+=0.19f;
                    // Same accelerator measurement as in CalcPopupDims. The result feeds the
                    // segment placed by SetLocation.
                    if(acceleratorIndex!=-1)
                    {
                        if(acceleratorIndex==0)
                        {
                            extraSpacing=0;
                            float acceleratorWidth=graphics.MeasureString(Accelerator,font,2000,strFormat).Width;
                            float nextCharWidth=0;
                            float pairWidth=acceleratorWidth;
                            if(textWithoutAccelerator.Length > 1)
                            {
                                nextCharWidth=graphics.MeasureString(textWithoutAccelerator.Substring(1,1),font,2000,strFormat).Width;
                                pairWidth=graphics.MeasureString(textWithoutAccelerator.Substring(0,2),font,2000,strFormat).Width;
                            }
                            separatorWidth = Convert.ToInt32(Math.Round((double)(pairWidth-nextCharWidth),0));
                        }
                        else
                        {
                            float widthThroughAccelerator=graphics.MeasureString(textWithoutAccelerator.Substring(0,acceleratorIndex + 1),font,2000,strFormat).Width;
                            float widthBeforeAccelerator=graphics.MeasureString(textWithoutAccelerator.Substring(0,acceleratorIndex),font,2000,strFormat).Width;
                            separatorWidth = Convert.ToInt32(Math.Round((double)(widthThroughAccelerator-widthBeforeAccelerator-0.19),0));
                            extraSpacing = Convert.ToInt32((double)(widthBeforeAccelerator-0.19));
                        }
                        separatorWidth--;
                    }
                    else
                    {
                        extraSpacing=0;
                        separatorWidth=0;
                    }
                }
                catch(ArithmeticException)
                {
                }

                // Horizontal bands add the style's width padding to the measured text. Vertical
                // bands swap width and height so the text runs along the band, and add the style's
                // height padding to the length.
                if(bHorizontal)
                {
                    textArea.Height=Convert.ToInt32(textSize.Height);
                    textArea.Width=Convert.ToInt32(textSize.Width);

                    textArea.Width += GetCaptionWidthPadding( ParentBand.UiToolbarManager.ToolbarStyle );
                }
                else
                {
                    textArea.Height=Convert.ToInt32(textSize.Width) + GetCaptionHeightPadding( ParentBand.UiToolbarManager.ToolbarStyle );
                    textArea.Width=Convert.ToInt32(textSize.Height);
                }
                textAreaRect=textArea;
            }

            // Builds the text cell for the non-Default styles. Horizontal: the text width plus
            // twice the padding plus 4, by a fixed CaptionBarHeight plus twice the padding.
            // Example: text 40 wide with zero padding gives 44x22. Vertical bands mirror this
            // using CaptionBarWidth.
            if(Text!=null && Text.Length>0 && captionStyleValue!=ToolCaptionStyles.Default)
            {
                if(bHorizontal)
                {
                    imgsize.Width=textArea.Width + ParentBand.ToolsHPadding * 2 + iImgBorerSz * 2 * 2;
                    imgsize.Height = ButtonTool.CaptionBarHeight + ParentBand.ToolsVPadding * 2;
                }
                else
                {
                    imgsize.Height=textArea.Height + ParentBand.ToolsVPadding * 2 + iImgBorerSz * 2 * 2;
                    imgsize.Width = ButtonTool.CaptionBarWidth + ParentBand.ToolsHPadding * 2;
                }
            }
            else
            {
                extraSpacing=0;
                separatorWidth=0;
            }
			Size calcSize = Size.Empty;
            switch(captionStyleValue)
            {
                // Icon-only styles use just the image cell. A TextOnlyInMenus tool without an
                // image therefore ends up 0x0 on bands.
                case ToolCaptionStyles.Default:
                case ToolCaptionStyles.TextOnlyInMenus:
                    calcSize.Height=newImgSz.Height;
                    calcSize.Width=newImgSz.Width;
                    break;			

                case ToolCaptionStyles.IconAndText:
                    calcSize.Height=newImgSz.Height;
                    calcSize.Width=newImgSz.Width;
                    // Stacking: the wider cell sets the width, and the height adds the text cell
                    // less its padding-and-border share. Example: image 21x20, text 44x22, zero
                    // padding give 44 x (20 + 22 - 4) = 44x38.
                    if(TextAlign==ToolAlignTypes.Above || TextAlign==ToolAlignTypes.Below)
                    {
                        if(bHorizontal)
                        {
                            if(imgsize.Width > calcSize.Width)
                                calcSize.Width=imgsize.Width;
                            calcSize.Height+= imgsize.Height - (ParentBand.ToolsVPadding * 2 + iImgBorerSz * 2 * 2); 
                        }
                        else
                        {
                            if(imgsize.Height > calcSize.Height)
                                calcSize.Height=imgsize.Height;
                            calcSize.Width+= imgsize.Width - (ParentBand.ToolsHPadding * 2 + iImgBorerSz * 2 * 2);
                        }
                    }
                    else
                    {
                        // Side by side: the width adds the text cell less its share, and the
                        // taller cell sets the height. Example: 21 + 44 - 4 = 61 wide and 22 high.
                        if(bHorizontal)
                        {
                            calcSize.Width+= imgsize.Width - (ParentBand.ToolsHPadding * 2 + iImgBorerSz * 2 * 2);
                            if(imgsize.Height > newImgSz.Height)
                                calcSize.Height=imgsize.Height;
                        }
                        else
                        {
                            calcSize.Height+= imgsize.Height - (ParentBand.ToolsVPadding * 2 + iImgBorerSz * 2 * 2); 
                            if(imgsize.Width > newImgSz.Width)
                                calcSize.Width=imgsize.Width;
                        }
                    }
                    break;

                // TextOnly uses the text cell alone, which is 0x0 when Text is empty.
                case ToolCaptionStyles.TextOnly:
                    calcSize.Width=imgsize.Width;
                    calcSize.Height=imgsize.Height;
                    break;
            }
            ButtonSize=calcSize;

            rect=extraArea;
            rect.Size = ButtonSize;
            extraArea=rect;

            rect=borderAreaRect;
            rect.Size = ButtonSize;
            borderAreaRect=rect;

            if(!Size.Equals(size))
                NeedsInvalidate=true;

        }

        /// <summary>
        /// Forces an immediate image rebuild regardless of AutoRedraw.
        /// </summary>
        protected override void ResetImageReload()
        {
            NeedsImageReload=true;
            RefreshImages();
        }

        /// <summary>
        /// Rebuilds the state variants. It needs a band with a manager; otherwise it returns early
        /// with NeedsImageReload still set. Every variant slot is released first, so repeated calls
        /// do not pile up references.
        /// </summary>
        internal void RefreshImages()
        {
			if(ToolbarManager==null)
			{
				if(ParentBand==null)return;
				if(ParentBand.UiToolbarManager==null)return;
				ToolbarManager=ParentBand.UiToolbarManager;
			}
            else 
			{
				if(ParentBand==null)return;
				if(ParentBand.UiToolbarManager==null)return;
			}
            UiToolbarManager manager=ParentBand.UiToolbarManager;
            // The flag is cleared before the source is checked, so a tool with no image is not
            // rebuilt again on every CalcSize or Draw.
            NeedsImageReload=false;
            ImageCache ls=this.ToolbarManager.ImageManager;
            if(NormalImageIndex!=-1)
            {
                ls.ReleaseImage(NormalImageIndex);
                NormalImageIndex=-1;
            }
            if(FadedImageIndex!=-1)
            {
                ls.ReleaseImage(FadedImageIndex);
                FadedImageIndex=-1;
            }
            if(DisabledImageIndex!=-1)
            {
                ls.ReleaseImage(DisabledImageIndex);
                DisabledImageIndex=-1;
            }
            if(SunkenImageIndex!=-1)
            {
                ls.ReleaseImage(SunkenImageIndex);
                SunkenImageIndex=-1;
            }
            if(HoverImageIndex!=-1)
            {
                ls.ReleaseImage(HoverImageIndex);
                HoverImageIndex=-1;
            }

            // The source comes, in order, from the cache slot, then from _image, then from the
            // Command's image when there is no slot. Each source gets a border added before the
            // variants are made.
            Bitmap bmpSile = null;
            if(ImageIndex>=0)
            {
                bmpSile = ImageSerializer.BitmapEffects.AddBorder( (Bitmap)ls[ImageIndex] );
            }
            else if(_image!=null)
            {
                // The pending _image is copied into a new Bitmap for the variants, and the
                // original is stored in the cache under ImageIndex.
                bmpSile = ImageSerializer.BitmapEffects.AddBorder( new Bitmap(_image) );
                if ( this.ToolbarManager != null)
                {
                    Bitmap bmpTemp = (Bitmap)_image;
                    if (ImageIndex < 0)
                        ImageIndex = ls.AddImage(bmpTemp);
                    else
                        ImageIndex = ls.ReplaceImage(bmpTemp, ImageIndex);
                    // From here on the Image getter serves the picture from the cache slot, not
                    // from this field.
                    _image = null;
                }
            }
            else if(ImageIndex<0 && (Command!=null))
            {
                Image img=Command.Image;
                if(img!=null)
                {
                    bmpSile = ImageSerializer.BitmapEffects.AddBorder((Bitmap)img);
                }
            }
            
            // No source means no variants. NormalImageIndex stays -1, and Draw skips the image.
            if(bmpSile==null)
                return;
            
            // Large icons are scaled up only on bands; popup menus keep the original size.
            if(manager.LargeIcons && !(this.ParentBand is PopupMenu))
                bmpSile=ImageSerializer.BitmapEffects.ScaleUp(bmpSile);
            // Each style builds its own set of variants. OfficeXP without SmoothIconColors reuses
            // the normal slot for faded and adds a second reference, so the two releases stay
            // balanced. Office2003 builds only normal and disabled, and the other getters fall
            // back to normal. IE stores the DrawDisabled result as normal and a plain clone as
            // hover. Every other style, including Office2000, takes the default set.
            switch(manager.ToolbarStyle)
            {
                case ToolbarStyles.OfficeXP:
                    NormalImageIndex=ls.AddImage(bmpSile);
                    DisabledImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.DisabledBitmap(bmpSile,manager.DisabledImageColor));
                    HoverImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.CreateShadow(bmpSile,true,manager.ShadowColor));
                    if(manager.SmoothIconColors)
                        FadedImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.FadeBitmapDefault(bmpSile));
                    else
                    {
                        FadedImageIndex=NormalImageIndex;
                        ls.IncrementRefCount(NormalImageIndex);
                    }

                    SunkenImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.CopyShiftedBy1(bmpSile));
                    break;			

                case ToolbarStyles.Office2003:
                    NormalImageIndex=ls.AddImage(bmpSile);
                    DisabledImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.DisabledBitmap(bmpSile,manager.DisabledImageColor));
                    break;
					
                case ToolbarStyles.IE:
                    NormalImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.DrawDisabled(bmpSile));
                    DisabledImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.DisabledWithShadow(bmpSile, Color.Empty, Color.White));
                    HoverImageIndex=ls.AddImage(((Bitmap)bmpSile.Clone()));
                    FadedImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.FadeBitmapDefault(bmpSile));
                    SunkenImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.CopyShiftedBy1(bmpSile));
                    break;

                default:				
                    NormalImageIndex=ls.AddImage(bmpSile);
                    DisabledImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.DisabledWithShadow(bmpSile, Color.Empty, Color.Empty));
                    HoverImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.CreateShadowDefault(bmpSile, false));
                    FadedImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.FadeBitmapDefault(bmpSile));
                    SunkenImageIndex=ls.AddImage(ImageSerializer.BitmapEffects.CopyShiftedBy1(bmpSile));
                    break;

            }
        }
        #endregion

        #region Draw

        /// <summary>
        /// Paints the tool on a band, or hands off to DrawForPopup inside popup menus. Pending
        /// images are rebuilt first. The order is background, caption, image, then border, so the
        /// frame is drawn over the content. The image is painted only when a normal variant exists.
        /// </summary>
        internal override void Draw(Graphics theGraphics,Point point)
        {
            if(ParentBand==null)return;
            if(NeedsImageReload)
                RefreshImages();
            if(ParentBand is PopupMenu)
            {
                DrawForPopup(theGraphics,point);
                return;
            }

            bool bHorizontal=ParentBand is PopupBand;
            if(!bHorizontal)
                bHorizontal=((DockableBand)ParentBand).DockingArea!=DockAreaTypes.Left && ((DockableBand)ParentBand).DockingArea!=DockAreaTypes.Right;

            needsRepaint=false;

            // As in SetLocation, TextOnlyInMenus is drawn like Default on bands: image only, no
            // caption.
            bool bCapIconOnly=captionStyleValue==ToolCaptionStyles.Default||captionStyleValue==ToolCaptionStyles.TextOnlyInMenus;
            bool bCapTextOnly=captionStyleValue==ToolCaptionStyles.TextOnly;
            bool bCapIconAndText=captionStyleValue==ToolCaptionStyles.IconAndText;
            ToolbarStyles toolbarStyle=ParentBand.UiToolbarManager.ToolbarStyle;

            DrawBack(theGraphics,extraArea,toolbarStyle);

            if(bCapIconAndText || bCapTextOnly)
                DrawCaption(theGraphics,textAreaRect,toolbarStyle,bHorizontal);

            if(bCapIconAndText || bCapIconOnly)
            {
                if(NormalImageIndex>=0)
                {
                    DrawImage(theGraphics,imageAreaRect,toolbarStyle);
                }
            }

            DrawBorder(theGraphics,borderAreaRect,toolbarStyle);
        }




        /// <summary>
        /// Cache references are returned only on an explicit dispose; the finalizer path (disposing
        /// false) skips CleanUp.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                CleanUp();
            }
            base.Dispose (disposing);
        }

        /// <summary>
        /// Releases this tool's reference on every cache slot and resets it to -1, so a second call
        /// releases nothing twice. Slots are touched only while the manager and its ImageManager
        /// exist. A picture still pending in _image is disposed directly, since it was never put in
        /// the cache.
        /// </summary>
        protected override void CleanUp()
        {
            if (ToolbarManager != null)
            {
                if (ToolbarManager.ImageManager != null)
                {
                    if (DisabledImageIndex != -1)
                    {
                        ToolbarManager.ImageManager.ReleaseImage(DisabledImageIndex);
                        DisabledImageIndex = -1;
                    }
                    if (FadedImageIndex != -1)
                    {
                        ToolbarManager.ImageManager.ReleaseImage(FadedImageIndex);
                        FadedImageIndex = -1;
                    }
                    if (HoverImageIndex != -1)
                    {
                        ToolbarManager.ImageManager.ReleaseImage(HoverImageIndex);
                        HoverImageIndex = -1;
                    }
                    if (SunkenImageIndex != -1)
                    {
                        ToolbarManager.ImageManager.ReleaseImage(SunkenImageIndex);
                        SunkenImageIndex = -1;
                    }
                    if (NormalImageIndex != -1)
                    {
                        ToolbarManager.ImageManager.ReleaseImage(NormalImageIndex);
                        NormalImageIndex = -1;
                    }
                    if (ImageIndex >= 0)
                    {
                        ToolbarManager.ImageManager.ReleaseImage(ImageIndex);
                        ImageIndex = -1;
                    }
                }
            }
            if(_image!=null)
            {
                _image.Dispose();
                _image=null;
            }
            SubBand = null;
            base.CleanUp ();
        }
        /// <summary>
        /// Draws the caption through the painter for the current style. Styles not listed draw no
        /// caption.
        /// </summary>
        protected virtual void DrawCaption(Graphics theGraphics,Rectangle rect,ToolbarStyles style, bool horizontal)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawButtonText(theGraphics,rect,this,ParentBand.UiToolbarManager,horizontal);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawBandToolText(theGraphics,rect,this,ParentBand.UiToolbarManager,horizontal);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintButtonCaption(theGraphics,rect,this,ParentBand.UiToolbarManager,horizontal);
                    break;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawToolCaption(theGraphics,rect,this,ParentBand.UiToolbarManager,horizontal);
                    break;
            }
        }

        /// <summary>
        /// Extra length added to the text along vertical bands in CalcSize; 0 for styles not
        /// listed.
        /// </summary>
        protected int GetCaptionHeightPadding(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric02;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.ToolPaddingY;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.GripHeight;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric02;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Extra width added to the measured text on horizontal bands in CalcSize; 0 for styles not
        /// listed.
        /// </summary>
        protected int GetCaptionWidthPadding(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric01;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.ToolPaddingX;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.GripWidth;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric01;

                default:
                    return 0;
            }
        }

		/// <summary>
		/// Fills the tool's background through the style's painter; nothing is drawn for other
		/// styles.
		/// </summary>
		protected virtual void DrawBack(Graphics theGraphics,Rectangle rect,ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.FillButtonBackground(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawCheckedHatchOverlay(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintButtonBackground(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawCheckedHatch(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
            }
        }

		/// <summary>
		/// Draws the tool frame last in Draw, over the caption and image.
		/// </summary>
		protected virtual void DrawBorder(Graphics theGraphics,Rectangle rect,ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawButtonFrame(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawToolFrame(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintButtonBorder(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawButtonFrame(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
            }
        }
        /// <summary>
        /// Draws the button image through the style's painter; Draw calls it only when a normal
        /// variant exists.
        /// </summary>
        protected virtual void DrawImage(Graphics theGraphics,Rectangle rect,ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawButtonImage(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawButtonImageByState(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintButtonImage(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawButtonPicture(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
            }
        }

        /// <summary>
        /// Draws a popup-menu row, skipping rows outside the visible clip. The order is the
        /// adaptive background, the frame, the text, the shortcut, then either the checked glyph or
        /// image, or the plain image.
        /// </summary>
        protected virtual void DrawForPopup(Graphics theGraphics,Point pt)
        {
            Rectangle rectTemp= Rectangle.Empty;
            rectTemp.Location=Location;
            rectTemp.Size=Size;
            if (!theGraphics.IsVisible(rectTemp))
                return;

            // Unlike band drawing, TextOnlyInMenus counts as text-only here, so such items show no
            // image in menus.
            bool capTextOnly = captionStyleValue == ToolCaptionStyles.TextOnly || captionStyleValue == ToolCaptionStyles.TextOnlyInMenus;
            UiToolbarManager manager=ParentBand.UiToolbarManager;
            DrawAdaptiveSeparator(theGraphics,extraArea,manager.ToolbarStyle);
            DrawPopupFrame(theGraphics,borderAreaRect,manager.ToolbarStyle);
            DrawTextBackground(theGraphics,textAreaRect,manager.ToolbarStyle);

            if(Command!=null)
                if(ShortcutRect.Width>0)
                    DrawShortcutText(theGraphics,ShortcutRect,manager.ToolbarStyle);

            // Checked items, except PopupButtonTool, draw the check box background and border
            // first. The condition binds as (no own image and no command image) or text-only:
            // either case shows the check glyph, and otherwise the image is drawn in its checked
            // state.
            if(Checked && !(this is PopupButtonTool))
            {
                DrawIconBackground(theGraphics,ImageAreaRect,manager.ToolbarStyle,true);
                DrawImageBorder(theGraphics,ImageBorderRect,manager.ToolbarStyle,true);
                		
                if(Image == null && (Command == null || Command.Image == null) || capTextOnly)
                    DrawCheckBackground(theGraphics,imageAreaRect,manager.ToolbarStyle);
                else
                    DrawImageState(theGraphics,imageAreaRect,manager.ToolbarStyle,true);
            }
            else if(!capTextOnly && NormalImage!=null)
            {
                DrawIconBackground(theGraphics,ImageAreaRect,manager.ToolbarStyle,false);
                DrawImageBorder(theGraphics,ImageBorderRect,manager.ToolbarStyle,false);
                DrawImageState(theGraphics,imageAreaRect,manager.ToolbarStyle,false);
            }
        }

        /// <summary>
        /// Draws the image through the style's painter with the checked state passed along.
        /// </summary>
        internal void DrawImageState(Graphics theGraphics,Rectangle rect,ToolbarStyles style,bool bChecked)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawButtonImage(theGraphics,rect,this,ParentBand.UiToolbarManager,bChecked);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawButtonImage(theGraphics,rect,this,ParentBand.UiToolbarManager,bChecked);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintButtonImage(theGraphics,rect,this,ParentBand.UiToolbarManager,bChecked);
                    break;
                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawButtonImage(theGraphics,rect,this,ParentBand.UiToolbarManager,bChecked);
                    break;
            }
        }

        /// <summary>
        /// Draws the check glyph or mark into the inner image rectangle when there is no image to
        /// show.
        /// </summary>
        protected void DrawCheckBackground(Graphics theGraphics,Rectangle rect,ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawCenteredGlyph(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawCenteredBitmap(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintCenteredGlyph(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawCheckMark(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
            }
        }

        /// <summary>
        /// Fills the image box behind a popup item's icon; bChecked selects the checked look.
        /// </summary>
        protected void DrawIconBackground(Graphics theGraphics,Rectangle rect,ToolbarStyles style,bool bChecked)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawButtonCheckedBackground(theGraphics,rect,this,ParentBand.UiToolbarManager, bChecked);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.FillCheckedMenuItemHatch(theGraphics,rect,this,ParentBand.UiToolbarManager, bChecked);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintCheckedButtonFill(theGraphics,rect,this,ParentBand.UiToolbarManager, bChecked);
                    break;
                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.PaintCheckedButtonHover(theGraphics,rect,this,ParentBand.UiToolbarManager, bChecked);
                    break;
            }
        }

        /// <summary>
        /// Draws the frame of the image box in a popup row; bChecked selects the checked look.
        /// </summary>
        protected void DrawImageBorder(Graphics theGraphics,Rectangle rect,ToolbarStyles style,bool bChecked)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawButtonCheckedBorder(theGraphics,rect,this,ParentBand.UiToolbarManager, bChecked);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawCheckedMenuBorder(theGraphics,rect,this,ParentBand.UiToolbarManager, bChecked);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintCheckedButtonBorder(theGraphics,rect,this,ParentBand.UiToolbarManager, bChecked);
                    break;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.PaintCheckedButton(theGraphics,rect,this,ParentBand.UiToolbarManager, bChecked);
                    break;
            }
        }

        /// <summary>
        /// Reads Command.ShortcutDisplayText, so Command must be non-null; DrawForPopup checks this
        /// first.
        /// </summary>
        internal void DrawShortcutText(Graphics theGraphics,Rectangle rect,ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawShortcutText(theGraphics,rect,this,ParentBand.UiToolbarManager,this.Command.ShortcutDisplayText);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawShortcutText(theGraphics,rect,this,ParentBand.UiToolbarManager,this.Command.ShortcutDisplayText);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintShortcutText(theGraphics,rect,this,ParentBand.UiToolbarManager,this.Command.ShortcutDisplayText);
                    break;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawShortcutText(theGraphics,rect,this,ParentBand.UiToolbarManager,this.Command.ShortcutDisplayText);
                    break;
            }
        }

        /// <summary>
        /// Draws the popup item's text through the style's painter.
        /// </summary>
        internal void DrawTextBackground(Graphics theGraphics,Rectangle rect,ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawMenuItemText(theGraphics,rect,this,ParentBand.UiToolbarManager,true);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawMenuItemText(theGraphics,rect,this,ParentBand.UiToolbarManager,true);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintToolText(theGraphics,rect,this,ParentBand.UiToolbarManager,true);
                    break;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawToolText(theGraphics,rect,this,ParentBand.UiToolbarManager,true);
                    break;
            }
        }

        /// <summary>
        /// Draws the popup row's border through the style's painter.
        /// </summary>
        internal void DrawPopupFrame(Graphics theGraphics,Rectangle rect,ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    ToolbarPainting.BandPainter.DrawMenuItemBorder(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;			

                case ToolbarStyles.Office2000:
                    ToolbarPainting.Office2000Painter.DrawMenuItemBorder(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
					
                case ToolbarStyles.Office2003:
                    ToolbarPainting.Office2003Painter.PaintToolBorder(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;

                case ToolbarStyles.IE:
                    ToolbarPainting.IEPainter.DrawCustomizeFrame(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
            }
        }

        /// <summary>
        /// An item counts as adaptive when the manager has AdaptiveMenus on and the item's
        /// AdaptiveUICounter is not positive. Adaptive items first get the band background painted
        /// behind them, and then the normal item background is drawn.
        /// </summary>
        internal void DrawAdaptiveSeparator(Graphics theGraphics,Rectangle rect,ToolbarStyles style)
        {
            UiToolbarManager manager=ParentBand.UiToolbarManager;
            bool bAdaptive=manager.AdaptiveMenus && !(AdaptiveUICounter>0);
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    // The background strip is narrowed to the leading column, with 22 more pixels
                    // for a check-tool column. It is then stretched upward to the bottom of the
                    // nearest earlier visible tool, unless that tool has a positive counter.
                    // Example: top 50 and previous bottom 46 move Y to 46 and add 4 to the height.
                    if(bAdaptive)
                    {
                        Rectangle rectOuter=extraArea;
                        rectOuter.X-=1;
                        if(ParentBand is PopupMenu)
                        {
                            rectOuter.Width=ToolbarPainting.BandPainter.LayoutMetric14;
                            if(((PopupMenu)ParentBand).hasCheckTools)
                                rectOuter.Width+=22;
                        }
                        int iIndex=ParentBand.Tools.IndexOf(this);
                        // The loop stops at the first visible tool whether or not it stretches, so
                        // only the immediately preceding visible item counts.
                        for ( int i = iIndex-1 ; i>=0; i--)
                        {
                            Tool tool=ParentBand.Tools[i];
                            if(tool.Visible && tool.InternalVisibleTool)
                            {
                                if(tool.AdaptiveUICounter > 0)break;
                                int iVertDist=rectOuter.Top-tool.BorderArea.Bottom;
                                rectOuter.Y-=iVertDist;
                                rectOuter.Height+=iVertDist;
                                break;
                            }
                        }
                        ToolbarPainting.BandPainter.DrawBandBackground(theGraphics,rectOuter,ParentBand,manager);
                    }
                    ToolbarPainting.BandPainter.DrawToolPopupBackground(theGraphics,extraArea,this,ParentBand.UiToolbarManager);
                    break;			

                case ToolbarStyles.Office2000:
                    if(bAdaptive)
                    {
                        Rectangle rectOuter=rect;
                        // Items that begin a group extend the background upward and 1 pixel left
                        // to cover the group gap.
                        if(BeginGroup)
                        {
                            rectOuter.X-=1;
                            rectOuter.Y-=ToolbarPainting.Office2000Painter.TextPaddingX;
                            rectOuter.Height+=ToolbarPainting.Office2000Painter.TextPaddingX;
                        }
                        ToolbarPainting.Office2000Painter.FillBandBackground(theGraphics,rectOuter,ParentBand,manager);
                    }
                    ToolbarPainting.Office2000Painter.FillMenuItemHighlight(theGraphics,rect,this,ParentBand.UiToolbarManager);	
                    break;
					
                case ToolbarStyles.Office2003:
                    if(bAdaptive)
                    {
                        Rectangle rectOuter=extraArea;
                        rectOuter.X-=1;
                        if(ParentBand is PopupMenu)
                        {
                            rectOuter.Width=ToolbarPainting.BandPainter.LayoutMetric14;
                            if(((PopupMenu)ParentBand).hasCheckTools)
                                rectOuter.Width+=22;
                        }
                        // Same upward stretch to the previous visible tool as in the OfficeXP
                        // branch.
                        int iIndex=ParentBand.Tools.IndexOf(this);
                        for ( int i = iIndex-1 ; i>=0; i--)
                        {
                            Tool tool=ParentBand.Tools[i];
                            if(tool.Visible && tool.InternalVisibleTool)
                            {
                                if(tool.AdaptiveUICounter > 0)break;
                                int iVertDist=rectOuter.Top-tool.BorderArea.Bottom;
                                rectOuter.Y-=iVertDist;
                                rectOuter.Height+=iVertDist;
                                break;
                            }
                        }
                        ToolbarPainting.Office2003Painter.PaintBandBackground(theGraphics,rectOuter,ParentBand,manager);
                    }
                    ToolbarPainting.Office2003Painter.PaintMenuItemHover(theGraphics,extraArea,this,ParentBand.UiToolbarManager);
                    break;

                case ToolbarStyles.IE:
                    if(bAdaptive)
                    {
                        Rectangle rectBack=rect;
                        // As in Office2000, items that begin a group extend the background over
                        // the group gap.
                        if(BeginGroup)
                        {
                            rectBack.X-=1;
                            rectBack.Y-=ToolbarPainting.IEPainter.LayoutMetric14;
                            rectBack.Height+=ToolbarPainting.IEPainter.LayoutMetric14;
                        }
                        ToolbarPainting.IEPainter.FillBandBackgroundDark(theGraphics,rectBack,ParentBand,manager);
                    }
                    ToolbarPainting.IEPainter.DrawToolHighlight(theGraphics,rect,this,ParentBand.UiToolbarManager);
                    break;
            }
        }

        /// <summary>
        /// Each metric getter below maps the toolbar style to a fixed painter constant and returns
        /// 0 for styles it does not list.
        /// </summary>
        protected int GetMenuBorderWidth(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric53;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.PopupItemGap;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.PopupPadding;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric54;

                default:
                    return 0;
            }
        }

        protected int GetMenuBorderHeight(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric54;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.PopupEdgeMargin;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.PopupOffset;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric55;

                default:
                    return 0;
            }
        }

        protected int GetIconSpacingX(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric49;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.DockedSpacing;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ComboSpacing;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric50;

                default:
                    return 0;
            }
        }

        protected int GetIconSpacingY(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric50;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.FloatingSpacing;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ComboRowHeight;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric51;

                default:
                    return 0;
            }
        }

        protected int GetIconPaddingY(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric51;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.PopupPadding;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ArrowBaseWidth;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric52;

                default:
                    return 0;
            }
        }

        protected int GetIconPaddingX(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric52;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.PopupBorderInset;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.PopupMargin;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric53;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Inset of the shortcut text from the popup row's edge, used by SetPopupWidth in both
        /// directions.
        /// </summary>
        protected int GetTextLeftInset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric36;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.PinIconSize;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.FloatingTitleHeight;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric37;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Inset of the picture inside the image box in SetPopupLocation.
        /// </summary>
        protected int GetImageLeftOffset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric18;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.SeparatorMargin;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ArrowInset;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric27;

                default:
                    return 0;
            }
        }

        protected int GetImageTopOffset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric19;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.ShadowWidth;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ArrowStroke;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric28;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Gap between the image box and the row's right edge in right-to-left popup rows.
        /// </summary>
        protected int GetImageHeightOffset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric29;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.FocusWidth;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ShadowInset;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric30;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Left offset of the image box in left-to-right popup rows.
        /// </summary>
        protected int GetImageTopMargin(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric28;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.HighlightWidth;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ShadowWidth;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric29;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Top offset of the image box, also part of the vertical margin that sets popup row
        /// height.
        /// </summary>
        protected int GetCheckTopOffset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric31;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.TitleGap;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.CaptionInset;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric32;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Second margin that CalcPopupDims adds to the image box to get the minimum row height.
        /// </summary>
        protected int GetCheckLeftOffset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric30;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.TitleOffset;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ContentInset;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric31;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Minimum popup row height when the item has no image.
        /// </summary>
        protected int GetArrowSize(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric32;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.CaptionHeight;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.CaptionHeight;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric33;

                default:
                    return 0;
            }
        }

        protected int GetArrowOffset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric33;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.CaptionInset;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.CaptionIconSize;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric34;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Text offset used by SetPopupLocation when the parent band is not a PopupMenu.
        /// </summary>
        protected int GetTextTopInset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric15;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.ButtonMaxWidth;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ComboHeight;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric18;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Gap between the text and the shortcut that GetTextWidth adds.
        /// </summary>
        protected int GetTextRightInset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric35;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.CloseIconOffset;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.FloatingIconSize;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric36;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Width of the check-tool column that shifts popup content in SetPopupLocation.
        /// </summary>
        protected int GetShortcutSpacing(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric20;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.HighlightExtraWidth;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ButtonSize;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric24;

                default:
                    return 0;
            }
        }

        protected int GetShortcutOffset(ToolbarStyles style)
        {
            switch(style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric21;

                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.MenuItemInset;

                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ButtonHeight;

                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric25;

                default:
                    return 0;
            }
        }

        #endregion Draw
        #endregion
    }
}
