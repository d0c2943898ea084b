using System;
using System.Collections;

namespace DataDynamics.SharpUI.Panels
{
	#region UiItemCollection
	
	/// <summary>
	/// A collection of UiItem objects.
	/// </summary>
	public class UiItemCollection : CollectionBase
	{
		#region Fields

		/// <summary>
		/// This is the view whose layout is refreshed on change. It may be null, in which case
		/// changes skip the refresh.
		/// </summary>
		private UiItemsView  _itemsView;

		#endregion

		#region Constructors

		internal UiItemCollection(UiItemsView itemsView)
		{
			_itemsView = itemsView;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the UiItem at the specified index.
		/// </summary>
		public UiItem this[int index]
		{
			get
			{
				// The cast uses "as", so an element that is not a UiItem is returned as null
				// instead of throwing.
				return List[index] as UiItem;
			}
			set
			{
				List[index] = value;
				if(value != null)
				{
					value.Items = this;
				}
				if(_itemsView != null)
				{
					_itemsView.RefreshLayout(true);
				}
			}
		}

        internal UiItemsView ItemsView
        {
            get { return _itemsView; }
            set { _itemsView = value; }
        }
		#endregion

		#region Methods

		/// <summary>
		/// Copies the entire UiItemCollection to a one dimensional array, starting at the specified index of the target array.
		/// </summary>
		/// <param name="values"></param>
		/// <param name="index"></param>
		public void CopyTo(UiItem[] values, int index)
		{
			try
			{
                ((ICollection)List).CopyTo(values, index);
			}
			catch(Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Searches for the specified UiItem and returns the zero-based index of the first occurrence within the entire Collection.
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		public int IndexOf(UiItem value)
		{
			return List.IndexOf(value);
		}

		/// <summary>
		/// Determines whether a UiItem is in the Collection.
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		public bool Contains(UiItem value) 
		{ 
			return (List.Contains(value)); 
		}

        /// <summary>
        /// Adds a UiItem to the end of the collection.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
		public int Add(UiItem value) 
		{ 
			return (List.Add(value)); 
		}

		/// <summary>
		/// Inserts a UiItem into the Collection at the specified index.
		/// </summary>
		/// <param name="index"></param>
		/// <param name="value"></param>
		public void Insert(int index, UiItem value) 
		{
			List.Insert(index, value);
		}

		/// <summary>
		/// Removes a UiItem from the Collection.
		/// </summary>
		/// <param name="value"></param>
		public void Remove(UiItem value) 
		{
			List.Remove(value);
		}
		
		/// <summary>
		/// Removing first shifts later items down, so newIndex refers to positions after the
		/// removal. Each step triggers its own remove and insert callbacks, so the layout is
		/// refreshed for each.
		/// </summary>
		internal void Move(int newIndex, UiItem value)
		{
			Remove(value);
			Insert(newIndex, value);
		}

		#endregion

		#region CollectionBase

		/// <summary>
		/// Performs additional custom processes after inserting a new UiItem into the Collection.
		/// </summary>
		/// <param name="index"></param>
		/// <param name="value"></param>
		protected override void OnInsertComplete(int index, object value)
		{
			((UiItem)value).Items = this;
			if(_itemsView != null)
			{
                // The item is linked back to this collection before the layout is refreshed, so
                // layout code can already reach it through its Items property.
                _itemsView.RefreshLayout(true);
			}
			base.OnInsertComplete(index, value);
		}

		/// <summary>
		/// OnRemoveComplete
		/// </summary>
		/// <param name="index"></param>
		/// <param name="value"></param>
		protected override void OnRemoveComplete(int index, object value)
		{
			if(_itemsView != null)
			{
				// In design mode the refresh is skipped after a remove, but it still runs after an
				// insert.
				if(_itemsView.Site == null || !_itemsView.Site.DesignMode)
				{
                    _itemsView.RefreshLayout(true);
				}
			}
			base.OnRemoveComplete (index, value);
		}

		/// <summary>
		/// Performs additional custom processes after clearing the collection. 
		/// </summary>
		protected override void OnClearComplete()
		{
            if (_itemsView != null)
            {
                // As with remove, clearing in design mode does not refresh the layout.
                if (_itemsView.Site == null || !_itemsView.Site.DesignMode)
                {
                    _itemsView.RefreshLayout(true);
                }
            }
		}

		#endregion
	}


	#endregion
}
