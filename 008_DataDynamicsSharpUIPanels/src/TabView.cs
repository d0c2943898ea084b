using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace DataDynamics.SharpUI.Panels
{
	#region UiTabPage

	[
	DesignerAttribute(typeof(UiTabPageDesigner), typeof(IDesigner)), 
	ToolboxItem(false)]
	public class UiTabPage : Panel
	{
		/// <summary>
		/// User painting with double buffering lets the owning UiTabView paint the page in one
		/// pass. ResizeRedraw repaints the whole page on every resize.
		/// </summary>
		public UiTabPage ()
		{
			this.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint |
				ControlStyles.DoubleBuffer, true);
			this.ResizeRedraw = true;
		}

		protected override AccessibleObject CreateAccessibilityInstance()  
		{
			return new UiTabPageAccessible ( this );	
		} 

		#region "Public Properties"

		#region Image Index
		[DefaultValue(-1), Localizable(true)]
		[Description("Gets or sets the index of the small image.")]
		[Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(UiItemImageIndexTypeConverter))]
		public int SmallImageIndex 
		{
			get 
			{ 
				return m_smallImageIndex; 
			}
			set 
			{ 
				// Layout is updated only for the main small and large indices. The disabled and
				// hover indices do not trigger relayout, since they swap an image in the same
				// slot.
				m_smallImageIndex = value;
				if ( m_tabView != null )
				{
					m_tabView.UpdateLayout(true );					
				}
			}
		}
		int m_smallImageIndex = -1;

		[DefaultValue(-1), Localizable(true)]
		[Description("Gets or sets the index of the small disabled image.")]
		[Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(UiItemImageIndexTypeConverter))]
		public int SmallDisableImageIndex 
		{
			get 
			{ 
				return m_smallDisableImageIndex; 
			}
			set 
			{ 
				m_smallDisableImageIndex = value; 
			}
		}
		int m_smallDisableImageIndex = -1;


		[DefaultValue(-1), Localizable(true)]
		[Description("Gets or sets the index of the small hover image.")]
		[Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(UiItemImageIndexTypeConverter))]
		public int SmallHoverImageIndex 
		{
			get 
			{ 
				return m_smallHoverImageIndex; 
			}
			set 
			{ 
				m_smallHoverImageIndex = value; 
			}
		}
		int m_smallHoverImageIndex = -1;


		[DefaultValue(-1), Localizable(true)]
		[Description("Gets or sets the index of the large image.")]
		[Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(UiItemImageIndexTypeConverter))]
		public int LargeImageIndex 
		{
			get 
			{ 
				return m_largeImageIndex; 
			}
			set 
			{ 
				m_largeImageIndex = value; 
				if ( m_tabView != null )
				{
					m_tabView.UpdateLayout(true );					
				}
			}
		}
		int m_largeImageIndex = -1;


		[DefaultValue(-1), Localizable(true)]
		[Description("Gets or sets the index of the large disabled image.")]
		[Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(UiItemImageIndexTypeConverter))]
		public int LargeDisableImageIndex 
		{
			get 
			{ 
				return m_largeDisableImageIndex; 
			}
			set 
			{ 
				m_largeDisableImageIndex = value;
			}
		}
		int m_largeDisableImageIndex = -1;

		[DefaultValue(-1)]
		[Description("Gets or sets the index of the Large Hover index.")]
		[Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(UiItemImageIndexTypeConverter))]
		[Localizable(true)]
		public int LargeHoverImageIndex 
		{
			get 
			{ 
				return m_largeHoverImageIndex; 
			}
			set 
			{ 
				m_largeHoverImageIndex = value; 
			}
		}
		int m_largeHoverImageIndex = -1;
		#endregion Image Index

		/// <summary>
		/// Gets or sets the text associated with this UiTabPage.
		/// </summary>
		[Browsable(true), Localizable(true), Description("Gets or sets the Text associated with this UiTabPage.")]
		public override string Text 
		{
			get 
			{
				return m_text;
			}
			set 
			{
				m_text = value;
				if ( m_tabView != null )
				{
					m_tabView.UpdateLayout(true);
				}
			}
		}

				
		/// <summary>
		/// Gets or sets the Back Color of this UiTabPage.
		/// </summary>
		[
        LocalizableAttribute(true),
		Description("Gets or sets the Back Color of this UiTabPage.")
		]
		public override Color BackColor
		{
			get
			{
				// The tab view's TabPageStyle Normal color takes precedence over the control's own
				// value. An empty style color falls back to the base color.
				if ( m_tabView != null )
				{
					UiPanelStyle styleSheet = m_tabView.Styles.TabPageStyle;

					if ( styleSheet != null )
						if (styleSheet.Normal.BackColor == Color.Empty )
							return base.BackColor;
						else
							return styleSheet.Normal.BackColor;
                    else
						return base.BackColor;
				}
				return base.BackColor;
			}
			set
			{


				// An empty color is replaced by the tab view's back color, or SystemColors.Control
				// when there is no owner. This goes back through the setter, so the stored value
				// is never Empty.
				if ( value == Color.Empty )
				{

					if ( m_tabView != null )
						this.BackColor = m_tabView.BackColor;
					else
						this.BackColor = System.Drawing.SystemColors.Control;
				}
				else
				{
					base.BackColor = value;
				}

				if ( m_tabView != null )
				{
					UiPanelStyle styleSheet = m_tabView.Styles.TabPageStyle;

					// The chosen color is written back into the shared TabPageStyle. Invalidation
					// happens only when the color actually changes, which avoids repaint loops.
					if ( styleSheet.Normal.BackColor != base.BackColor )
					{
						styleSheet.Normal.BackColor = base.BackColor;

						base.Invalidate ( true );
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the tooltip associated with this UiTabPage.
		/// </summary>
		[
        LocalizableAttribute(true),
		Description("Gets or sets the ToolTip associated with this UiTabPage.")
		]
		public string ToolTipText 
		{
			get
			{
				return m_toolTipText;
			}
			set
			{
				m_toolTipText = value;
			}
		}

		/// <summary>
		/// The width of this page's tab. -1 lets it follow its text and image; 0 or more fixes it.
		/// </summary>
		[DefaultValue(-1), Localizable(true)]
		public int TabItemWidth
		{
			get { return m_tabItemWidth; }
			set
			{
				m_tabItemWidth = value;
				if ( m_tabView != null )
					m_tabView.UpdateLayout(true);
			}
		}
		int m_tabItemWidth = -1;

		/// <summary>
		/// A pinned page stays when the tab view's close button is clicked.
		/// </summary>
		[DefaultValue(false)]
		public bool Pinned { get; set; }

		/// <summary>
		/// Held for a form's designer: the page always fills the tab view's page area.
		/// </summary>
		[DefaultValue(false)]
		public bool Fill { get; set; }

		/// <summary>
		/// Held for a form's designer: a page has no title bar of its own; its title is on its tab.
		/// </summary>
		[DefaultValue(false)]
		public bool HideTitleBar { get; set; }

		/// <summary>
		/// Held for a form's designer, as HideTitleBar.
		/// </summary>
		public int TitleBarHeight { get; set; }

        #endregion

		#region ArrangeTabPage

        /// <summary>Scroll tabs into view to display the specified <see cref="UiTabView"></see>.</summary>
		public void EnsureVisible() 
		{
			if (m_tabView != null) 
			{
				m_tabView.EnsureVisible(m_tabView.TabPages.IndexOf(this));
			}
		}
		#endregion ArrangeTabPage

		#region "Properties" 

		/// <summary>
		/// Gets or sets the 'Tab' area occupied by this tab page, relative to its owning tab window.
		/// </summary>
		internal Rectangle TabArea 
		{
			get 
			{ 
				return m_tabRect; 
			}
			set 
			{ 
				m_tabRect = value; 
			}
		}

		/// <summary>
		/// Gets or sets the client 'Text' area occupied by this tab page, relative to its owning tab window.
		/// </summary>
		internal Rectangle TextArea 
		{
			get 
			{ 
				return m_textRect; 
			}
			set 
			{ 
				m_textRect = value; 
			}
		}

		/// <summary>
		/// Gets or sets the client 'Image' area occupied by this tab page, relative to its owning tab window.
		/// </summary>
		internal Rectangle ImageArea 
		{
			get 
			{ 
				return m_imageRect; 
			}
			set 
			{ 
				m_imageRect = value; 
			}
		}


		internal Rectangle NonClipRegion 
		{
			get 
			{ 
				return m_NonClipRect; 
			}
			set 
			{ 
				m_NonClipRect = value; 
			}
		}

		/// <summary>
		/// Gets or sets the row occupied by this tab page.
		/// </summary>
		internal int DisplayRow 
		{
			get			
			{ 
				return m_row; 
			}
			set 
			{ 
				m_row = value; 
			}
		}
		#endregion "Properties" 

		#region "Methods"
		/// <summary>Invokes the paint method for owning <see cref="UiTabView"></see>.</summary>
		protected override void OnPaint(PaintEventArgs e) 
		{	
			base.OnPaint(e);

			if ( m_tabView != null )
			{
				m_tabView.DrawTabPage ( e, this );
			}
		}

		/// <summary>
		/// Layout tab control.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout (e);
			
			if ( m_tabView != null )
			{
				m_tabView.ApplyTabRegion ( this );
			}
		}

		/// <summary>
		/// Handle's that our handle has been destroyed, and remove
		/// ourselves from our owner's TabPages collection.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnHandleDestroyed(EventArgs e)
		{
			// The page removes itself from TabPages only when its handle is destroyed
			// independently. It stays listed when the owner or top-level form is being disposed,
			// the view is not yet created, or a designer is active.
			if ( m_tabView!=null && !m_tabView.IsDisposed && !m_tabView.Disposing 
				&& m_tabView.Created && m_tabView.TabPages.Contains(this))
			{
				if (m_tabView.Site==null || !m_tabView.Site.DesignMode )
				{
					if ( m_tabView.TopLevelControl!=null && !m_tabView.TopLevelControl.IsDisposed 
						&& !m_tabView.TopLevelControl.Disposing)
					{
						m_tabView.TabPages.Remove(this);
					}
				}
			}

			base.OnHandleDestroyed(e);
		}

		protected override void OnEnabledChanged(EventArgs e)
		{
			base.OnEnabledChanged (e);

			if ( m_tabView!=null )
			{
				m_tabView.UpdateLayout(true);
			}
		}
		#endregion "Methods"

		/// <summary>
		/// Gets the small or large image apply to this tab page.
		/// </summary>
		internal System.Drawing.Image Image 
		{ 
			get 
			{
				// The view's LargeIcons setting picks the image list. The main index gives the
				// default image. When the page or view is disabled, a valid disabled index
				// overrides it; otherwise, in the Hot state, a valid hover index overrides it.
				// Out-of-range indices are ignored, and a missing list gives null.
				if ( m_tabView != null ) 
				{
					if ( m_tabView.LargeIcons )
					{
						if ( m_tabView.LargeImageList != null )
						{
							System.Drawing.Image image = null;

							if  ( m_largeImageIndex >= 0 
								&& m_largeImageIndex < m_tabView.LargeImageList.Images.Count )
								image = m_tabView.LargeImageList.Images[m_largeImageIndex];

							if ( !this.Enabled || !m_tabView.Enabled )
							{
								if ( m_largeDisableImageIndex >= 0 
									&& m_largeDisableImageIndex < m_tabView.LargeImageList.Images.Count )
									image = m_tabView.LargeImageList.Images[m_largeDisableImageIndex];
							}
							else if  ( m_drawState == DrawState.Hot  )
							{
								if  ( m_largeHoverImageIndex >= 0 
									&& m_largeHoverImageIndex < m_tabView.LargeImageList.Images.Count )
									image = m_tabView.LargeImageList.Images[m_largeHoverImageIndex];
							}

							return image;

						}									

					}
					else
					{
						if ( m_tabView.SmallImageList != null )
						{
							System.Drawing.Image image = null;

							if  ( m_smallImageIndex >= 0 
								&& m_smallImageIndex < m_tabView.SmallImageList.Images.Count )
								image = m_tabView.SmallImageList.Images[m_smallImageIndex];

							if ( !this.Enabled || !m_tabView.Enabled )
							{
								if ( m_smallDisableImageIndex >= 0 
									&& m_smallDisableImageIndex < m_tabView.SmallImageList.Images.Count )
									image = m_tabView.SmallImageList.Images[m_smallDisableImageIndex];
							}
							else if  ( m_drawState == DrawState.Hot  )
							{
								if  ( m_smallHoverImageIndex >= 0 
									&& m_smallHoverImageIndex < m_tabView.SmallImageList.Images.Count )
									image = m_tabView.SmallImageList.Images[m_smallHoverImageIndex];
							}
							return image;
						}									
					}
				}

				return null;
			}
		}

		internal TabOutline Quadrilateral 
		{
			get
			{
				return m_quadrilateral;
			}
		}

		/// <summary>
		/// Sets the tab's outline from its four corners, clockwise from the top left. The painters
		/// round the corners themselves, as the tab view's RoundedCorners say.
		/// </summary>
		internal void SetPoints(Point[] points, DataDynamics.Shared.RoundedCornerFlags roundedCorners)
		{
			m_quadrilateral = new TabOutline(points[0], points[1], points[2], points[3], m_tabView.TabPosition, m_tabView);
		}

		internal DrawState DrawState 
		{
			get 
			{ 
				return m_drawState; 
			}
			set 
			{ 
				m_drawState = value; 
			}
		}

		internal UiTabView TabView 
		{
			get 
			{ 
				return m_tabView; 
			}
			set 
			{ 
				m_tabView = value;
				// Assigning an owner also reparents the page into the tab view, so the two
				// references always match.
				this.Parent = m_tabView;				
			}
		}


		#region HiddenProperties
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Localizable(true)]
		public bool Visible 
		{
			set 
			{ 
				base.Visible = value; 
			}

			get 
			{ 
				return base.Visible; 
			}
		}

		#endregion HiddenProperties

		#region Private Fields

		string m_text = string.Empty;

		string m_toolTipText;

		/// <summary>
		/// Owner <see cref="UiTabView"></see> for this page.
		/// </summary>
		UiTabView m_tabView;

		Rectangle m_NonClipRect;

		Rectangle m_tabRect;
		Rectangle m_textRect;
		Rectangle m_imageRect;

		/// <summary>
		/// This page's current row.
		/// </summary>
		int m_row;

		TabOutline	m_quadrilateral;

		#endregion Private Fields

		#region "Fields"
		DrawState m_drawState = DrawState.Normal ;

		#endregion "Fields"
	}
	#endregion UiTabPage

	#region UiTabPageAccessible

	public class UiTabPageAccessible : Control.ControlAccessibleObject
	{
		public UiTabPageAccessible ( UiTabPage tabPage ) : base ( tabPage )
		{			
		}

		public override AccessibleRole Role
		{
			get
			{
				return AccessibleRole.PageTab ;
			}
		}

		public override AccessibleStates State
		{
			get
			{
				UiTabPage tabPage = Owner as UiTabPage ;

				// Only the selected page reports Selected and Focused. Every other page reports
				// Focusable and Selectable. This assumes TabView is set.
				if ( tabPage.TabView.SelectedTab == tabPage )
					return base.State | AccessibleStates.Selected | AccessibleStates.Focused;
				else
					return base.State | AccessibleStates.Focusable | AccessibleStates.Selectable;
			}
		}


		public override int  GetChildCount()
		{								
			UiTabPage tabPage = Owner as UiTabPage ;	
			return tabPage.Controls.Count;
		}

		public override AccessibleObject GetChild(int index)
		{
			UiTabPage tabPage = Owner as UiTabPage ;
			return tabPage.Controls[index].AccessibilityObject ;
		}

		/// <summary>
		/// Gets the accessible name
		/// </summary>
		public override string Name
		{
			get
			{
				UiTabPage tabPage = Owner as UiTabPage ;
							
				string name = base.Name;

				// When no accessible name is set explicitly, the tab caption is used.
				if ( name == null || name.Length == 0 )
					name = tabPage.Text;

				return name;
			}
		}

		public override Rectangle Bounds
		{
			get
			{
				UiTabPage tabPage = Owner as UiTabPage ;
				UiTabView tabView = tabPage.TabView ;

				// The bounds reported for accessibility are those of the tab header, not the page
				// body, converted from tab view coordinates to screen coordinates.
				return tabView.RectangleToScreen(tabPage.TabArea);
			}
		}


		public override AccessibleObject Parent
		{
			get
			{
				UiTabPage tabPage = Owner as UiTabPage ;
				return tabPage.TabView.AccessibilityObject ;
			}
		}

		public override AccessibleObject HitTest(int x, int y)
		{
			UiTabPage tabPage = Owner as UiTabPage ;

			// Points inside the page's bounds use the default hit test. Any other point is mapped
			// to page client coordinates and checked against the tab headers, and a miss falls
			// back to the tab view's object.
			if (tabPage.Bounds.Contains(x, y))
				return base.HitTest(x, y);
			else 
			{
				Point screenPoint = new Point ( x, y );

				Point point = tabPage.PointToClient(screenPoint);

				UiTabPage found = null;

				tabPage.TabView.HitTest ( point, ref found );

				if ( found!=null )
					return found.AccessibilityObject ;
				else 
					return tabPage.TabView.AccessibilityObject;
			}
		}		
	}

	#endregion UiTabpageAccessible
}
