/*
 * Holds the tab data and its layout. TabPage carries a caption, a number, a rectangle and
 * selection and hover flags. TabPageCollection keeps the pages in order in an ArrayList and gives
 * each new page a rectangle from Origin, TabWidth and TabHeight. Setting Offset packs the pages
 * again from left to right. TabAdded is raised after each page is stored, so handlers see the new
 * Count.
 */
#region Using Directives

using System;
using System.Drawing;

#endregion

namespace DataDynamics.SharpUI.Input
{
	#region Class TabPage
	internal class TabPage
    {
		internal TabPage(string caption)
		{
			m_caption = caption;
		}

		#region Constants

		private const int DISTANCE_BETWEEN_TAB_CAPTION_AND_BORDERS = 2;

		#endregion

		#region Fields

		private Rectangle m_rect;
		private string m_caption = "";
		private int m_collectionIndex = 0;
		private bool m_isSelected = false;
		private bool m_isHot = false;

		#endregion

		#region Properties

		public string Caption
		{
			get {return m_caption;}
			set {m_caption = value;}
		}

		public int Index
		{
			get {return m_collectionIndex;}
			set {m_collectionIndex = value;}
		}

		public Rectangle Bounds
		{
			get {return m_rect;}
			set {m_rect = value;}
		}

		public bool IsSelected
		{
			get {return m_isSelected;}
			set {m_isSelected = value;}
		}

		public bool IsHovered
		{
			get {return m_isHot;}
			set {m_isHot = value;}
		}

		#endregion
    }
	#endregion

	#region Class TabPageCollection
	/// <summary>
	/// Index-based collection of tabs. Enumeration goes through PageAt, and foreach works through
	/// IEnumerable alone.
	/// </summary>
	internal class TabPageCollection : System.Collections.IEnumerable
	{
		#region Fields

		private System.Collections.ArrayList m_tabPages = new System.Collections.ArrayList();
		private int m_tabWidth;
		private int m_tabHeight;
		private int m_childTopMargin;
		private Point m_tabPageOffsetXY;

		#endregion

		#region TabAdded Event

		public event System.EventHandler TabAdded;

		protected virtual void OnTabAdded (EventArgs e)
		{
			if (TabAdded != null)
			{
				TabAdded (this, e);
			}
		}

		#endregion

		#region Properties

		public int Offset
		{
			get {return m_childTopMargin;}
			// Only a change of value moves the tabs: each X is set in turn and every tab starts
			// where the one before it ends. For example, with Offset 3 and widths 45, the tabs get
			// X 3, 48 and 93; their Y, width and height stay as they were.
			set
			{
				int origValue = m_childTopMargin;
				m_childTopMargin = value;

				if (m_childTopMargin != origValue)
				{
					int childTopMargin = m_childTopMargin;

					for (int i=0; i < Count; i++)
					{
						Rectangle rr = this[i].Bounds;
						rr.X = childTopMargin;

						this[i].Bounds = rr;
						childTopMargin += this[i].Bounds.Width;
					}
					
				}
			}
		}

		#endregion

		#region Methods

		// Add new tabs
		public TabPage AddPage (string caption)
		{
			// The page's position in the list before it is added.
			int pageIndex = Count;
			TabPage tp = new TabPage (caption);
			// Index is 1-based: the first page gets 1, the third page gets 3.
			tp.Index = pageIndex + 1;

			// For example, Origin (0, 0) and TabWidth 45 put the third page (pageIndex 2) at x 90.
			// TabWidth, TabHeight and Origin only affect pages added after they are set.
			int defaultTabPositionX = m_tabPageOffsetXY.X + m_tabWidth * pageIndex;
			tp.Bounds = new Rectangle (defaultTabPositionX, m_tabPageOffsetXY.Y, m_tabWidth, m_tabHeight);
			// The first page added is selected at once, so painters find a selected tab.
			if (pageIndex == 0)
			{
				tp.IsSelected = true;
			}

			AddToCollection (tp);

			OnTabAdded (EventArgs.Empty);
			
			return tp;
		}

		private bool AddToCollection(TabPage page)
		{
			int effPageIndex = Count;

			return InsertIntoCollection (effPageIndex, page);
		}

		/// <summary>
		/// Always reports success.
		/// </summary>
		private bool InsertIntoCollection (int index, TabPage page)
		{
			m_tabPages.Insert (index, page);
			return true;
		}

		// Get Tabs
		public TabPage PageAt(int index)
		{
			// Returns null for an out-of-range index instead of throwing.
			if (index >= 0 && index < Count)
			{
				return (TabPage)m_tabPages [index];
			}
			
			return null;
		}

		public TabPage FindPage(string key)
		{
			// Returns the first page whose caption is equal by ordinal string comparison, or null.
			for (int i=0; i < Count; i++)
			{
				TabPage tp = (TabPage)m_tabPages [i];
				if (tp.Caption == key)
				{
					return tp;
				}
			}
			
			return null;
		}

		// Delete Tabs
		public void RemovePage (int index)
		{
			// Out-of-range indexes are ignored. The remaining pages keep their Index and Bounds.
			if (index >= 0 && index < Count)
			{
				m_tabPages.RemoveAt (index);
			}
		}

		public void Clear()
		{
			m_tabPages.Clear();
		}

		// Count
		public int Count
		{
			get {return m_tabPages.Count;}
		}

		#endregion

		#region IEnumerable Members

		public System.Collections.IEnumerator GetEnumerator()
		{
			return new TabPageEnumerator (this);
		}

		public int TabWidth
		{
			get {return m_tabWidth;} 
			set {m_tabWidth = value;}
		}

		public int TabHeight
		{
			get {return m_tabHeight;} 
			set {m_tabHeight = value;}
		}

		public Point Origin
		{
			get { return m_tabPageOffsetXY;}
			set { m_tabPageOffsetXY = value;}
		}

		public TabPage this [int pageIndex]
		{
			get {return PageAt (pageIndex);}
		}

		/// <summary>
		/// Looks a page up by caption through FindPage.
		/// </summary>
		public TabPage this [string pageKey]
		{
			get {return FindPage (pageKey);}
		}

		// Create a special enumerator
		private class TabPageEnumerator
			: System.Collections.IEnumerator
		{
			private int m_index = -1;
			private TabPageCollection m_pages;

			public TabPageEnumerator (TabPageCollection pages)
			{
				m_pages = pages;
			}

			public bool MoveNext()
			{
				// Reads Count on each step, so pages added during enumeration are visited. Before
				// the first MoveNext, CurrentPage is PageAt(-1), which is null.
				if (m_index < (m_pages.Count-1))
				{
					m_index++;
					return true;
				}
				else
				{
					return false;
				}

			}

			public void Reset()
			{
				m_index = -1;
			}

			public object CurrentPage
			{
				get {return m_pages.PageAt (m_index);}
			}

			object System.Collections.IEnumerator.Current
			{
				get {return this.CurrentPage;}
			}
		}

		#endregion Methods
		
	}

	#endregion Class TabPageCollection
}
