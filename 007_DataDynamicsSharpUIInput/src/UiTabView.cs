/*
 * Owns a TabPageCollection and draws it through the ITabViewRenderer chosen by FlatStyle. Mouse
 * input sets each page's selection and hover flags, which the painters then read. Selecting a page
 * raises TabChanged and repaints. Adding the first page selects it through the collection's
 * TabAdded event. Painting waits until a tab is selected and a style sheet is set.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	#region Class UiTabView
	internal class UiTabView
		: System.Windows.Forms.Control
    {
		#region Constants

		private const int TAB_CAPTION_MIN_WIDTH = 45;
		private const int TAB_CAPTION_HEIGHT = 24;
	
		#endregion Constants

		#region Fields

		private TabPage m_selectedPage = null;

		private TabPageCollection m_pages = new TabPageCollection();

		private Rectangle m_displayRectangle;

		private ITabViewRenderer m_tabPainter;

		private UiControlStyle m_styleSheet;

		private UiFlatStyle m_flatStyle = UiFlatStyle.System;

		private EventHandler m_tabChanged;

		#endregion

		#region Events

		public event System.EventHandler TabChanged
		{
			add { m_tabChanged += value;}
			remove { m_tabChanged -= value;}
		}

		protected virtual void OnTabChanged (EventArgs e)
		{
			if (m_tabChanged != null) 
			{
				m_tabChanged (this, e);
			}
		}

		#endregion Events

		#region Ctor & Dtor

		public UiTabView ()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint 
				| ControlStyles.UserPaint 
				| ControlStyles.DoubleBuffer,
				true);
			SetStyle (ControlStyles.ResizeRedraw, true);
			SetStyle (ControlStyles.Selectable, false);

			// Reading Handle here creates the control's window handle, which the themed painter
			// draws with.
			m_tabPainter = new ThemedTabPainter(this.Handle);

			m_pages.TabAdded += new EventHandler(m_pages_TabAdded);
			// Every page added gets 45x24 bounds; Origin is left at (0, 0).
			m_pages.TabWidth = TAB_CAPTION_MIN_WIDTH;
			m_pages.TabHeight = TAB_CAPTION_HEIGHT;
		}

		#endregion Ctor & Dtor

		#region Properties


		[ Description(""),
		TypeConverterAttribute(typeof(System.ComponentModel.ExpandableObjectConverter))]
		public UiControlStyle StyleSheet
		{
			get {return this.m_styleSheet;}
			set {this.m_styleSheet = value;}
		}

		public TabPageCollection Tabs
		{
			get {return m_pages;}
			// The handler moves to the new collection, so only the current collection's additions
			// reach m_pages_TabAdded.
			set
			{
				// The first tab added to the new collection is selected, as in the old one.
				m_pages.TabAdded -= new EventHandler(m_pages_TabAdded);
				m_pages = value;
				m_pages.TabAdded += new EventHandler(m_pages_TabAdded);
			}
		}

		[Browsable(false)]
		public TabPage SelectedTab
		{
			get
			{
				return m_selectedPage;
			}
			// Clears the old page's flag first. Null leaves nothing selected, with no event and no
			// repaint.
			set
			{
				int lastSelectedPageIndex = -1;
				if (m_selectedPage != null)
				{
					lastSelectedPageIndex = m_selectedPage.Index;
					m_selectedPage.IsSelected = false;
				}
				
				m_selectedPage = value;

				if (m_selectedPage == null)
				{
					return;
				}

				// Compares Index values, so the first selection (from -1) always raises the event.
				// Handlers run before the new page is marked selected.
				if (lastSelectedPageIndex != m_selectedPage.Index)
				{
					OnTabChanged (EventArgs.Empty);
				}

				m_selectedPage.IsSelected = true;

				// The tabs are drawn again with the new one selected.
				this.Invalidate ();
			}
		}

		[ DefaultValue(UiFlatStyle.System), 
		 Description("Determines the display of the control when users move the mouse over the control and click."),
		 Category("Appearance")]
		public UiFlatStyle FlatStyle
		{
			get
			{
				return m_flatStyle;
			}
			set
			{
				// Reset before every change so the next painter's Offset assignment differs from 0
				// and lays the tabs out again, even if the old painter used the same offset.
				m_pages.Offset = 0;

				if(m_flatStyle != value)
				{
					m_flatStyle = value;

					if (m_flatStyle == UiFlatStyle.System)
					{
						m_tabPainter = new ThemedTabPainter(this.Handle);
					}
					else if (m_flatStyle == UiFlatStyle.Flat)
					{
						m_tabPainter = new BeveledTabPainter();
					}
					else if (m_flatStyle == UiFlatStyle.Standard)
					{
						m_tabPainter = new TabViewPainterAlt();
					}
					else if (m_flatStyle == UiFlatStyle.Popup)
					{
						m_tabPainter = new FlatTabPainter();
					}
					else if (m_flatStyle == UiFlatStyle.Office2003)
					{
						m_tabPainter = new BeveledTabPainter();
					}
					else
					{
						m_tabPainter = new TabViewPainter();
					}

					this.Invalidate();
				}
			}
		}

		public override Rectangle DisplayRectangle
		{
			get
			{
				// Flat styles inset 6 pixels at the sides and 28 at the top, and System insets 8.
				// For example, a 200x150 control in Flat style gives (6, 28, 188, 116): the height
				// loses cx + cy, so the bottom margin equals the side margin.
				int cx = 3 + 3;
				int cy = 2 + 26;

				if (m_flatStyle == UiFlatStyle.System)
				{
					cx = 4 + 4;
				}

				Rectangle displayRectangle = new Rectangle (
					new Point(cx, cy ),
					new Size(base.Width - cx * 2, base.Height - (cx + cy)));

				return displayRectangle;
			}
		}
	

		#endregion

		#region Control Overrides

		protected override void OnPaint(PaintEventArgs e)
		{
			// Painters need a selected tab and a style sheet, so nothing is drawn until both
			// exist; a paint run while a new tab is being selected (its owner's handler showing
			// a panel) waits for it to be marked.
			if (m_selectedPage != null && m_selectedPage.IsSelected && m_styleSheet != null)
			{
				m_tabPainter.DrawTabView (e.Graphics, this.ClientRectangle, m_pages, this.StyleSheet);
			}

			base.OnPaint(e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			foreach (TabPage ntp in m_pages)
			{
				// Clicking the tab that is already selected does nothing.
				if (ntp.Bounds.Contains (e.X, e.Y) && !ntp.IsSelected)
				{
					this.SelectedTab = ntp;
				}
			}

			base.OnMouseDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			bool needRefresh = false;

			foreach (TabPage ntp in m_pages)
			{
				if (ntp.Bounds.Contains (e.X, e.Y))
				{
					// Office2003 never repaints on hover. In other styles a repaint is needed when
					// a tab gains or loses hover.
					needRefresh = (m_flatStyle != UiFlatStyle.Office2003 && !ntp.IsHovered) ? true : false;
					ntp.IsHovered = true;
				}
				else
				{
					if (ntp.IsHovered)
					{
						needRefresh = (m_flatStyle == UiFlatStyle.Office2003) ? false : true;
						ntp.IsHovered = false;
					}
				}

			}

			if (needRefresh)
			{
				// Repaints only the tab strip, from y 0 to the top of DisplayRectangle (28).
				this.Invalidate (new Rectangle (0, 0, this.Width, this.DisplayRectangle.Top));
			}
			
			base.OnMouseMove(e);
		}

		#endregion Control Overrides

		#region Methods

		private void m_pages_TabAdded(object sender, EventArgs e)
		{
			// Only the first page selects itself. Later pages leave the selection unchanged.
			if (m_pages.Count == 1)
			{
				this.SelectedTab = m_pages[0];
			}
						
			// Repaints the stored rectangle made 4 pixels taller.
			Rectangle rr = new Rectangle (m_displayRectangle.Location, new Size (m_displayRectangle.Width, m_displayRectangle.Height + 4));
			
			this.Invalidate (rr);
		}

		#endregion Methods
    }
	#endregion
}
