using System;
using System.Collections;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Panels
{
	#region UiTabPageCollection

	/// <summary>
	/// Typed collection of UiTabPages
	/// </summary>
	/// <seealso cref="UiTabPage">UiTabPage</seealso>	
	public class UiTabPageCollection :CollectionBase
	{
		#region fields

		// Reference to the tabview associated with the collection
		private UiTabView _tabview;

		#endregion

		#region ctor

		/// <summary>
		/// Initialize a new instance of the TabPageCollection class.
		/// </summary>
		/// <param name="tabView">UiTabView that owns the collection.</param>
		public UiTabPageCollection(UiTabView tabView)
		{
			_tabview = tabView;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the TabPage object at the specified index.
		/// </summary>
		public UiTabPage this[int index]
		{
			get
			{
                // An entry that is not a UiTabPage yields null here rather than throwing.
                return base.List[index] as UiTabPage;
			}
			set
			{
				base.List[index] = value;
			}
		}
	
		/// <summary>
		/// Copies the elements of the collection to an array, starting at the given index.
		/// </summary>
		/// <param name="values">The array to copy into.</param>
		/// <param name="index">The position in the array at which copying begins.</param>
		public void CopyTo(UiTabPage[] values, int index)
		{
			try 
			{ 
				base.List.CopyTo(values, index); 
			}
			catch (Exception ex) 
			{
				// Rethrowing this way resets the exception's stack trace to this method.
				throw ex;
			}
		}

		#endregion

		#region Add, Insert, Contains, IndexOf, Remove methods

		/// <summary>
		/// Adds the given Tabpage to the collection.
		/// </summary>
		/// <param name="value">The tabpage to add.</param>
		/// <returns>The index of the new object.</returns>
		public int Add(UiTabPage value)
		{
            // Goes through List so the CollectionBase hooks run and the page is linked to the view
            // with the layout refreshed.
            return base.List.Add(value);
		}

		/// <summary>
		/// Inserts a tabpage into the collection.
		/// </summary>
		/// <param name="index">The position to insert the tabpage.</param>
		/// <param name="value">The UiTabPage to insert.</param>
		/// <summary>
		/// Adds the pages in their order, as Add does with each.
		/// </summary>
		public void AddRange(UiTabPage[] values)
		{
			foreach (UiTabPage value in values)
			{
				Add(value);
			}
		}

		public void Insert(int index, UiTabPage value)
		{
            base.List.Insert(index, value);
		}

		/// <summary>
		/// Gets a value indicating whether the collection contains the specified UiTabPage.
		/// </summary>
		/// <param name="value">The UiTabPage to search for.</param>
		/// <returns>True if the collection contains the value, otherwise false.</returns>
		public bool Contains(UiTabPage value)
		{
            return base.List.Contains(value);
		}

		/// <summary>
		/// Gets the index of a specified UiTabPage object in the collection.
		/// </summary>
		/// <param name="value">The UiTabPage object to find.</param>
		/// <returns>The zero-based index of value if found; otherwise, -1.</returns>
		public int IndexOf(UiTabPage value)
		{
            return base.List.IndexOf(value);
		}

		/// <summary>
		/// Removes the specified UiTabPage object from the collection.
		/// </summary>
		/// <param name="value">The UiTabPage object to remove.</param>
		public void Remove(UiTabPage value)
		{
            base.List.Remove(value);
		}

		#endregion

        #region TabView

        internal UiTabView TabView
        {
            get { return _tabview; }
            // Changing the owner affects only pages added afterwards; pages already held keep
            // their old TabView.
            set { _tabview = value; }
        }

        #endregion

		#region CollectionBase overrides

		// Setup TabView when we get an insert into this collection
		protected override void OnInsertComplete(int index, object value)
		{
			// A collection built with a null view still stores pages, but never links them or
			// refreshes a layout.
			if (_tabview != null)
			{
                ((UiTabPage)value).TabView = _tabview;
                _tabview.UpdateLayout(true);
			}
		}

		// Update the layout when a page is replaced
		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			if (_tabview != null)
			{				
                ((UiTabPage)newValue).TabView = _tabview;
				if (oldValue != newValue && (_tabview.Site == null || !_tabview.Site.DesignMode))
				{
					_tabview.Controls.Remove((UiTabPage)oldValue);
				}

                _tabview.UpdateLayout(true);
			}
		}

		// Remove the page's control and update the layout when a page is removed
		protected override void OnRemoveComplete(int index, object value)
		{
			if (_tabview != null)
			{
				// In design mode the designer host owns the child controls, so the page's control
				// stays; at run time it is taken out of the view.
				if (_tabview.Site == null || !_tabview.Site.DesignMode)
				{
					_tabview.Controls.Remove((UiTabPage)value);
				}

                // The layout refreshes in both modes.
                _tabview.UpdateLayout(true);
			}
		}

		// Remove all controls and update the layout when the list is cleared outside design mode
		protected override void OnClearComplete()
		{
			if (_tabview != null)
			{
				// Clearing empties every control of the view, not only the pages, and in design
				// mode neither controls nor layout are touched.
				if (_tabview.Site == null || !_tabview.Site.DesignMode)
				{
					_tabview.Controls.Clear();
                    _tabview.UpdateLayout(true);
				}
			}
		}

		#endregion
	}

	#endregion
}
