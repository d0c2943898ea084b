/*
 * Represents one collapsible group inside a UiTaskBar, holding header options, images, alignments
 * and an optional hosted control, and computing its own rectangles. Once attached through TaskBar,
 * most option setters ask the bar to redo layout. The bar in turn calls UpdateLayout with a point,
 * size and style to fill the header, image, text, button, client and overall bounds. Those cached
 * rectangles are then read by HitTest, by the bar and by the nested accessible object, so they are
 * only as current as the last UpdateLayout call.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

using System.ComponentModel;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
    [TypeConverter(typeof(UiTaskBarGroupTypeConverter))]
    public class UiTaskBarGroup : UiGroup
    {
        public UiTaskBarGroup() {}

        /// <summary>
        /// The setters below share one pattern: store the value, then relayout through the owning
        /// bar when attached. A detached group only records the value.
        /// </summary>
        private bool m_allowExpandCollapse = true;
		[Localizable(true)]
		[DefaultValue(true)]
		[Description("Gets or sets whether the user can Expand and collapse the group by clicking the header.")]
		public bool AllowExpandCollapse
		{
			get { return m_allowExpandCollapse; }
			set 
			{
				m_allowExpandCollapse = value;
                if (m_taskBar != null)
                    m_taskBar.UpdateLayout(true);
			}
		}

        private bool m_showHeader = true;
        [Localizable(true)]
        [DefaultValue(true)]
        [Description("Gets or sets whether the header is shown.")]
        public bool ShowHeader
        {
            get { return m_showHeader; }
            set
            {
                m_showHeader = value;
                if (m_taskBar != null)
                    m_taskBar.UpdateLayout(true);
            }
        }

        private bool m_showCloseButton = false;
        [Localizable(true)]
        [DefaultValue(false)]
        [Description("Gets or set whether the Close button is shown.")]
        public bool ShowCloseButton
        {
            get { return m_showCloseButton; }
            set
            {
                m_showCloseButton = value;
                if ( m_taskBar != null )
                    m_taskBar.UpdateLayout(true);
            }
        }

        private bool m_showExpandCollapseButton = true;
        [Localizable(true)]
        [DefaultValue(true)]
        [Description("Gets or set whether the Expand/Collapse button is shown.")]
        public bool ShowExpandCollapseButton
        {
          get { return m_showExpandCollapseButton; }
          set
          {
            m_showExpandCollapseButton = value;
             if ( m_taskBar != null )
                m_taskBar.UpdateLayout(true);
          }
        }

        private bool m_isExpanded = true;
		[Localizable(true)]
		[DefaultValue(true)]
		[Description("Gets or sets whether the group is expanded.")]
        public bool Expanded
        {
            get { return m_isExpanded; }
            set
            {
                // The expand/collapse notification and the relayout happen only on a real change,
                // so assigning the current value raises nothing. The notification is raised before
                // the layout is redone.
                if (m_isExpanded != value)
                {
                    m_isExpanded = value;
                    if (m_taskBar != null)
                    {
                        m_taskBar.RaiseGroupExpandCollapse(this);
                        m_taskBar.UpdateLayout(true);
                    }
                }
            }
        }

        private bool m_visible = true;
        [Localizable(true)]
        [DefaultValue(true)]
		[Description("Gets or sets if the group is visible.")]
        public bool Visible
        {
            get { return m_visible;}
            set 
			{
				m_visible = value;
                // The hosted control's visibility is kept in step with the group's.
                if (HostedControl != null)
                    HostedControl.Visible = m_visible;
                if (m_taskBar != null)
                    m_taskBar.UpdateLayout(true);
			}
        }
        
		private bool m_special = false;
		[Localizable(true)]
		[DefaultValue(false)]
		[Description("Gets or sets if this group is to be painted as Special.")]
		public bool Special
		{
			get { return m_special; }
			set 
			{
				m_special = value;
				if (m_taskBar != null)
					m_taskBar.UpdateLayout(true);
			}
		}

        private AlignType m_alignment = AlignType.Near;
		[Localizable(true)]
		[DefaultValue(AlignType.Near)]
		[Description("Gets or sets where the text is located on the header.")]
        public AlignType TextAlignment
        {
            get { return m_alignment; }
            set 
			{
				m_alignment = value;
				if (m_taskBar != null)
                    m_taskBar.UpdateLayout(true);
			}
        }

        private string m_toolTipText;
        [Localizable(true)]
        [DefaultValue(null)]
        [Description("Gets or sets the tooltip text associated with this group.")]
        public string ToolTipText 
        {
            get { return m_toolTipText; }
            // Tooltip text does not affect layout, so no relayout is requested.
            set { m_toolTipText = value;  }
        }

        private TextAlignType m_imageAlignment = TextAlignType.Near;
		[Localizable(true)]
		[DefaultValue(TextAlignType.Near)]
        [Description("Gets or sets where the image is aligned relative to the text.")]
        public TextAlignType ImageAlignment
        {
            get { return m_imageAlignment; }
            set 
			{
				m_imageAlignment = value;
				if (m_taskBar != null)
					m_taskBar.UpdateLayout(true);
			}
        }

        [Localizable(true)]
        [TypeConverter(typeof(HostedControlConverter))]
        [DefaultValue(null)]
        [Description("Gets or sets the Control that is displayed in this Group.")]
        public override Control HostedControl
        {
            get { return base.HostedControl; }
            set
            {
                base.HostedControl = value;
                if ( m_taskBar != null )
                    m_taskBar.UpdateLayout(true);
            }
        }

        private TextAlignType m_buttonAlignment = TextAlignType.Near;
		[Localizable(true)]
		[DefaultValue(TextAlignType.Near)]
        [Description("Gets or sets the location of the close button relative to the expand/collapse button.")]
        public TextAlignType CloseButtonAlignment
        {
            get { return m_buttonAlignment; }
            set 
			{
				m_buttonAlignment = value;
				if (m_taskBar != null)
					m_taskBar.UpdateLayout(true);
			}
        }

        /// <summary>
        /// -1 means no image, and Image ignores any index outside the bar's image list.
        /// </summary>
        private int m_imageIndex = -1;
		[Localizable(true)]
		[Editor(typeof(UiImageIndexTypeEditor), typeof(UITypeEditor))]
		[TypeConverter(typeof(UiItemImageIndexTypeConverter))]
        [Description("Gets or sets the ImageIndex of the image associated with this group.")]
        [DefaultValue(-1)]
        public int ImageIndex
        {
            get { return m_imageIndex; }
            set 
			{
				m_imageIndex = value;
				if (m_taskBar != null)
					m_taskBar.UpdateLayout(true);
			}
        }

        private int m_hoverImageIndex = -1;
		[Localizable(true)]
		[TypeConverter(typeof(UiItemImageIndexTypeConverter))]
		[Editor(typeof(UiImageIndexTypeEditor), typeof(UITypeEditor))]
        [DefaultValue(-1)]
		[Description("Gets or sets the image index of the image associated with this group when the group is hot.")]
        public int HoverImageIndex
        {
            get { return m_hoverImageIndex; }
            set
            {
                m_hoverImageIndex = value;
                if (m_taskBar != null)
                    m_taskBar.UpdateLayout(true);
            }
        }

        private int m_columnSpan = 1;
		[Localizable(true)]
		[DefaultValue(1)]
		[Description("Gets or sets the number of columns this group spans.")]
        public int ColumnSpan
        {
            get { return m_columnSpan; }
            set
            {
                m_columnSpan = value;
                if (m_taskBar != null)
                    m_taskBar.UpdateLayout(true);
            }
        }

        /// <summary>
        /// Label editing is handed to the bar, and both calls do nothing on a detached group.
        /// </summary>
        public void BeginEdit()
        {
            if (m_taskBar != null)
                m_taskBar.BeginLabelEdit(this);
        }

        public void EndEdit(bool cancel)
        {
            if (m_taskBar != null)
                m_taskBar.CommitLabelEdit(this, cancel);
        }

        #region "Drawing member variable and properties"

        /// <summary>
        /// This is the header height before the style's top and bottom content offsets are added.
        /// Text taller than the inner area enlarges the header.
        /// </summary>
        const int HeaderHeight = 23;

        private UiTaskBar m_taskBar;
        
        private Rectangle m_bounds = Rectangle.Empty;
        /// <summary>
        /// These rectangles are in the task bar's client coordinates and are filled by
        /// UpdateLayout.
        /// </summary>
        internal Rectangle Bounds
        {
            get { return m_bounds; }
            set { m_bounds = value; }
        }

        private Rectangle m_clientBounds = Rectangle.Empty;
        internal Rectangle ClientBounds
        {
            get { return m_clientBounds; }
            set { m_clientBounds = value; } 
        }

        Rectangle m_buttonBounds = Rectangle.Empty;
        internal Rectangle ButtonBounds
        {
          get { return m_buttonBounds; }
          set { m_buttonBounds = value; }
        }

        DrawState m_closeButtonDrawState = DrawState.Normal;
        internal DrawState CloseButtonDrawState
        {
            get { return m_closeButtonDrawState; }
            set { m_closeButtonDrawState = value; }
        }

        Rectangle m_closeButtonBounds = Rectangle.Empty;
        internal Rectangle CloseButtonBounds
        {
            get { return m_closeButtonBounds; }
            set { m_closeButtonBounds = value; }
        }

        Rectangle m_imageBounds = Rectangle.Empty;
        internal Rectangle ImageBounds
        {
            get { return m_imageBounds; }
            set { m_imageBounds = value; }
        }

        Rectangle m_textBounds = Rectangle.Empty;
        internal Rectangle TextBounds
        {
            get {return m_textBounds; }
            set { m_textBounds = value; }
        }
        
        Rectangle m_headerBounds = Rectangle.Empty; 
        internal Rectangle HeaderBounds
        {
            get { return m_headerBounds; }
            set { m_headerBounds = value; }
        }

        internal UiTaskBar TaskBar
        {
            get { return m_taskBar; }
            set
            {
                m_taskBar = value;
                // Setting the bar also makes it the group's Parent, so the two references agree.
                this.Parent = value;
            }
        }

        internal Image Image
        {
            get 
			{
                int imageIndex = m_imageIndex;
                // While hovered, the hover image is used if one is set; with ImageIndex 2 and
                // HoverImageIndex -1 a hovered group still shows image 2. An index at or beyond
                // the image count, such as 2 with a two-image list, yields null.
                if (DrawState == DrawState.Hover && m_hoverImageIndex != -1)
                    imageIndex = m_hoverImageIndex;
                if (imageIndex >= 0 && m_taskBar != null && m_taskBar.ImageList != null &&
                    imageIndex < m_taskBar.ImageList.Images.Count)
                {
                    return m_taskBar.ImageList.Images[imageIndex];
                }
                return null;
			}
        }

        /// <summary>
        /// Works in three stages: measure the header parts, then size the client area and overall
        /// bounds, then place image, text and buttons inside the header. The client area is stacked
        /// below the header when horizontal is false and laid out as a column when it is true.
        /// Returns false without touching anything when the group is not attached.
        /// </summary>
        protected internal override bool UpdateLayout(Point point, Size size, Graphics g, bool horizontal, UiStyleInfo styleInfo)
        {
            if (m_taskBar == null)
            {
                return false;
            }
            bool ltr = m_taskBar.RightToLeft == RightToLeft.No;
            Rectangle rc = new Rectangle(point, size);
            Rectangle rcContent = styleInfo.GetContentRectangle(rc);
            #region Measure header
            if (m_showHeader)
            {
                m_headerBounds.Location = point;
                // With top and bottom offsets of 3, the header starts at 23 + 3 + 3 = 29 pixels
                // tall. In horizontal mode its width is set later from the client width.
                m_headerBounds.Height = HeaderHeight + styleInfo.ContentOffsetTop + styleInfo.ContentOffsetBottom;
                if (!horizontal)
                {
                    m_headerBounds.Width = size.Width;
                }
            }
            else
            {
                m_headerBounds = Rectangle.Empty;
            }

            if (Image != null && m_showHeader)
            {
                m_imageBounds.Size = Image.Size;
            }
            else
            {
                m_imageBounds = Rectangle.Empty;
            }

            if (Text != null && m_showHeader)
            {
                Font font = m_taskBar.Font;
                // The System flat style always uses the bar's font. Otherwise a font from the
                // resolved style wins, falling back to the bar's font when conversion yields null.
                if (m_taskBar.FlatStyle != UiFlatStyle.System && styleInfo.QueriedStyle.ResolvedStyle.FontData != null)
                {
                    font = TabPainter.ToFont(styleInfo.QueriedStyle.ResolvedStyle.FontData);
                    if (font == null)
                        font = m_taskBar.Font;
                }
                m_textBounds.Size = g.MeasureString(Text, font).ToSize();
                // add 8 pixels to make sure it doesn't cut off the text
                m_textBounds.Width += 8;
                // Text taller than the header's inner area grows the header: text 30 high with
                // offsets of 3 and 3 gives 36.
                if ((m_textBounds.Height + styleInfo.ContentOffsetTop + styleInfo.ContentOffsetBottom) > m_headerBounds.Height)
                {
                    m_headerBounds.Height = m_textBounds.Height + styleInfo.ContentOffsetTop + styleInfo.ContentOffsetBottom;
                }
            }
            else
            {
                m_textBounds = Rectangle.Empty;
            }

            if (m_showHeader)
            {
                // The expand/collapse button is sized from the image for the current expanded and
                // draw state, or from the bar's buttonSize when no image exists. The close button
                // always uses buttonSize. Hidden buttons get an empty rectangle with zero width,
                // so HitTest never matches them.
                if (AllowExpandCollapse && m_showExpandCollapseButton)
                {
                    if (Expanded)
                    {
                        Image img = m_taskBar.GetExpandImage(DrawState);
                        if (img != null)
                        {
                            m_buttonBounds.Size = img.Size;
                        }
                        else
                        {
                            m_buttonBounds.Size = m_taskBar.buttonSize;
                        }
                    }
                    else
                    {
                        Image img = m_taskBar.GetCollapseImage(DrawState);
                        if (img != null)
                        {
                            m_buttonBounds.Size = img.Size;
                        }
                        else
                        {
                            m_buttonBounds.Size = m_taskBar.buttonSize;
                        }
                    }
                }
                else
                {
                    m_buttonBounds = Rectangle.Empty;
                }
                if (m_showCloseButton)
                {
                    m_closeButtonBounds.Size = m_taskBar.buttonSize;
                }
                else
                {
                    m_closeButtonBounds = Rectangle.Empty;
                }
            }
            else
            {
                m_closeButtonBounds = Rectangle.Empty;
                m_buttonBounds = Rectangle.Empty;
            }
            #endregion
            #region Measure Client
			Rectangle hr;
            // Only an expanded group gets a client area. Collapsing hides the hosted control and
            // empties the client rectangle.
            if (m_isExpanded)
            {
                m_clientBounds.X = point.X;
                m_clientBounds.Y = point.Y + m_headerBounds.Height;
                if (!horizontal)
                {
                    m_clientBounds.Width = size.Width;
				}
				else
				{
					m_clientBounds.Height = size.Height - m_headerBounds.Height;
				}

                if (HostedControl != null)
                {
                    // The hosted control is inset one pixel on the left. Vertically it keeps its
                    // own height and spans the width less 2; horizontally it keeps its own width
                    // and fills the client height less 1. The client area then wraps it, so a
                    // control 100 high gives a client height of 101.
                    hr = Rectangle.Empty;
                    hr.Location = m_clientBounds.Location;
					hr.X += 1;
                    hr.Size = Size.Empty;
                    if (!horizontal)
                    {
                        hr.Height = HostedControl.Height;
                        hr.Width = size.Width - 2;
                    }
                    else
                    {
                        hr.Width = HostedControl.Width;
                        hr.Height = m_clientBounds.Height - 1;
                    }
                    // Layout makes an expanded group's hosted control visible again, reversing the
                    // hiding done on collapse.
                    if (!HostedControl.Visible)
                        HostedControl.Visible = true;
                    if (!horizontal)
                    {
                        m_clientBounds.Height = hr.Height + 1;
                    }
                    else
                    {
                        m_clientBounds.Width = hr.Width + 2;
                    }

                    // check first to see if anything has changed
                    if (!HostedControl.Bounds.Equals(hr))
                    {
                        HostedControl.SetBounds(hr.X, hr.Y, hr.Width, hr.Height);
                    }
                }
                else
                {
					// An expanded vertical group with nothing hosted still reserves 20 pixels of
					// client height.
					if (!horizontal)
					{
						m_clientBounds.Height = 20;
					}
                }
            }
            else
            {
                if (HostedControl != null && HostedControl.Visible)
                    HostedControl.Visible = false;
                m_clientBounds = Rectangle.Empty;
            }

            m_bounds.Location = point;
            // Vertically, the group's height is header plus client, for example 29 + 101 = 130.
            // Horizontally, the header takes the client width when there is one. A zero client
            // width falls back to the hosted control's width, or gives the header a default width
            // of 100 when nothing is hosted.
            if (!horizontal)
            {
                m_bounds.Width = size.Width;
                m_bounds.Height = m_clientBounds.Height + m_headerBounds.Height;
			}
            else
            {
                if (m_clientBounds.Width == 0)
                {
                    // no hosted control just use a default.
                    if (HostedControl != null)
                    {
                        m_clientBounds.Width = HostedControl.Width;
                    }
                    else
                    {
                        m_headerBounds.Width = 100;
                    }
                }
                else
                {
                    m_headerBounds.Width = m_clientBounds.Width;
                }
                m_bounds.Height = size.Height + m_headerBounds.Height;
                m_bounds.Width = m_headerBounds.Width;
            }
            #endregion
            // Now start placing them
            if (m_imageBounds.Height > (m_headerBounds.Height - (styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop)))
            {
                m_imageBounds.Y = point.Y + (m_headerBounds.Height - styleInfo.ContentOffsetBottom - m_imageBounds.Height);
            }
            else
            {
                m_imageBounds.Y = point.Y + styleInfo.ContentOffsetTop
                    + ((m_headerBounds.Height - (styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop)) - m_imageBounds.Height) / 2;
            }



            // Text and both buttons are centred the same way, and the text is pushed 2 pixels
            // further down.
            m_textBounds.Y = point.Y + styleInfo.ContentOffsetTop +
                ((m_headerBounds.Height - (styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop)) - m_textBounds.Height) / 2 + 2;
            m_closeButtonBounds.Y = point.Y + styleInfo.ContentOffsetTop +
                ((m_headerBounds.Height - (styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop)) - m_closeButtonBounds.Height) / 2;
            m_buttonBounds.Y = point.Y + styleInfo.ContentOffsetTop +
                ((m_headerBounds.Height - (styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop)) - m_buttonBounds.Height) / 2;

            #region Horizontal Placement
            // For left-to-right, buttons are laid out leftwards from the header's right edge, and
            // x ends as the left edge of the leftmost button, which is the limit for text and
            // image.
            if (ltr)
            {
                int x = styleInfo.ContentOffsetRight;
                // With header right 200, right offset 4 and two 16-wide buttons, Far puts the
                // close button at 200 - 16 - 4 - 2 = 178 and the expand button at 178 - 16 - 4 =
                // 158. A hidden button has zero width, but the 4-pixel gap still applies.
                if (m_buttonAlignment == TextAlignType.Far)
                {
                    m_closeButtonBounds.X = m_headerBounds.Right - m_closeButtonBounds.Width - x - 2;
                    m_buttonBounds.X = m_closeButtonBounds.Left - m_buttonBounds.Width - 4;
                    x = m_buttonBounds.X;
                }
                else
                {
                    m_buttonBounds.X = m_headerBounds.Right - m_buttonBounds.Width - x - 2;
                    m_closeButtonBounds.X = m_buttonBounds.Left - m_closeButtonBounds.Width - 4;
                    x = m_closeButtonBounds.X;
                }
                int nx = point.X + styleInfo.ContentOffsetLeft;
                if (m_imageAlignment == TextAlignType.Near)
                {
                    m_imageBounds.X = nx;
                    if (m_imageBounds.Width > 0)
                    {
                        nx += m_imageBounds.Width;
                        nx += 5;
                    }
                    m_textBounds.X = nx;
                    // Text running past x is shortened: text at 30 that is 150 wide, against x =
                    // 158, loses 180 - 158 + 5 = 27 pixels.
                    if (m_textBounds.Right > x)
                    {
                        m_textBounds.Width -= m_textBounds.Right - x + 5; // remove 5 for a bit of extra space
                    }
                    nx += m_textBounds.Width;
                    nx += 5;
                }
                else
                {
                    m_textBounds.X = nx;
                    if (m_textBounds.Right > x)
                    {
                        m_textBounds.Width -= m_textBounds.Right - x + 5 + m_imageBounds.Width; // remove 5 for a bit of extra space
                    }
                    if (m_textBounds.Width > 0)
                    {
                        nx += m_textBounds.Width;
                        nx += 5;
                    }
                    m_imageBounds.X = nx;
                    nx += m_imageBounds.Width;
                    nx += 5;
                }
                // nx now lies just past the image, the text and a 5-pixel gap. Far shifts both by
                // the free space up to x, Center by half of it, and Near leaves them in place.
                switch (m_alignment)
                {
                    case AlignType.Far:
                        int offset = x - nx;
                        m_textBounds.X += offset;
                        m_imageBounds.X += offset;
                        break;
                    case AlignType.Center:
                        int centerOffset = x - nx;
                        centerOffset = centerOffset / 2;
                        m_textBounds.X += centerOffset;
                        m_imageBounds.X += centerOffset;
                        break;
                }
            }
            else
            {
                // Right-to-left mirrors the layout. Buttons are placed rightwards from the left
                // content edge, each followed by a 5-pixel gap only when it has width, then text
                // and image; Far image alignment puts the image first.
                int nx = point.X + styleInfo.ContentOffsetLeft;
                if (m_buttonAlignment == TextAlignType.Near)
                {
                    m_closeButtonBounds.X = nx;
                    nx += m_closeButtonBounds.Width;
                    if (m_closeButtonBounds.Width > 0)
                        nx += 5;
                    m_buttonBounds.X = nx;
                    nx += m_buttonBounds.Width;
                    if (m_buttonBounds.Width > 0)
                        nx += 5;
                }
                else
                {
                    m_buttonBounds.X = nx;
                    nx += m_buttonBounds.Width;
                    if (m_buttonBounds.Width > 0)
                        nx += 5;
                    m_closeButtonBounds.X = nx;
                    nx += m_closeButtonBounds.Width;
                    if (m_closeButtonBounds.Width > 0)
                        nx += 5;
                }
                if (m_imageAlignment == TextAlignType.Far)
                {
                    m_imageBounds.X = nx;
                    if (m_imageBounds.Width > 0)
                    {
                        nx += m_imageBounds.Width;
                        nx += 5;
                    }
                    m_textBounds.X = nx;
                    nx += m_textBounds.Width;
                    nx += 5;
                }
                else
                {
                    m_textBounds.X = nx;
                    if (m_textBounds.Width > 0)
                    {
                        nx += m_textBounds.Width;
                        nx += 5;
                    }
                    m_imageBounds.X = nx;
                    nx += m_imageBounds.Width;
                    nx += 5;
                }
                // Here Near means the right side: the pair moves by the space left before the
                // header's right edge, less the right offset and 2 pixels, or by half of it for
                // Center. Far leaves them just after the buttons.
                switch (m_alignment)
                {
                    case AlignType.Near:
                        int offset = m_headerBounds.Right - styleInfo.ContentOffsetRight - 2 - nx;
                        m_textBounds.X += offset;
                        m_imageBounds.X += offset;
                        break;
                    case AlignType.Center:
                        int centerOffset = m_headerBounds.Right - styleInfo.ContentOffsetRight - 2 - nx;
                        centerOffset = centerOffset / 2;
                        m_textBounds.X += centerOffset;
                        m_imageBounds.X += centerOffset;
                        break;
                } 
            }
            #endregion
            return true;
        }

        /// <summary>
        /// Uses the rectangles from the last UpdateLayout. The close button is checked before the
        /// expand button, buttons count only inside the header, and any other point inside the
        /// bounds but below the header is the client area.
        /// </summary>
        internal GroupKind HitTest(Point point)
        {
            if (m_bounds.Contains(point))
            {
                if (m_headerBounds.Contains(point))
                {
                    if (m_closeButtonBounds.Contains(point))
                    {
                        return GroupKind.CloseButton;
                    }

                    if (m_buttonBounds.Contains(point))
                    {
                        return GroupKind.ExpandCollapseButton;
                    }
                    return GroupKind.Header;
                }
                return GroupKind.ClientArea;
            }
            else
            {
                return GroupKind.None;
            }
        }

        #endregion

        #region Accessibility

        private AccessibleObject m_accessibilityObject = null;
        internal AccessibleObject AccessibilityObject
        {
            get
            {
                // Created on first use and cached, so accessibility clients get the same object
                // for this group on every request.
                if (m_accessibilityObject == null)
                {
                    m_accessibilityObject = new GroupAccessibleObject(this);
                }
                return m_accessibilityObject;
            }
        }

        /// <summary>
        /// Presents one group as an outline item under the bar's accessible object, reading the
        /// group's live state on each call.
        /// </summary>
        private class GroupAccessibleObject : AccessibleObject
        {
            UiTaskBarGroup group;
            public GroupAccessibleObject(UiTaskBarGroup group)
            {
                this.group = group;
            }

            public override AccessibleObject Parent
            {
                get
                {
                    return group.TaskBar.AccessibilityObject;
                }
            }

            public override Rectangle Bounds
            {
                get
                {
                    // Group bounds are in the bar's client coordinates, hence the conversion to
                    // screen coordinates.
                    Rectangle r = group.TaskBar.RectangleToScreen(group.Bounds);
                    return r;
                }
            }

            public override string Name
            {
                get
                {
                    return group.Text;
                }
            }

            public override AccessibleRole Role
            {
                get
                {
                    return AccessibleRole.OutlineItem;
                }
            }

            public override AccessibleStates State
            {
                get
                {
                    // A hidden group adds only Invisible to the base state. Otherwise it is
                    // focusable and selectable, focused and selected when it is the bar's
                    // FocusedGroup, and expanded or collapsed according to Expanded.
                    if (!group.Visible)
                    {
                        return base.State | AccessibleStates.Invisible;
                    }
                    AccessibleStates states = base.State | AccessibleStates.Focusable | AccessibleStates.Selectable;
                    if (group.TaskBar.FocusedGroup == group)
                    {
                        states = states | AccessibleStates.Focused | AccessibleStates.Selected;
                    }
                    if (group.Expanded)
                    {
                        states = states | AccessibleStates.Expanded;
                    }
                    else
                    {
                        states = states | AccessibleStates.Collapsed;
                    }
                    return states;
                }
            }
        }
        #endregion
    }
}
