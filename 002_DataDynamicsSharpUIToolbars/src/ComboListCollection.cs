/*
 * Keeps a list of strings that, while Sorted is on, is re-sorted after every Add, Insert, Remove,
 * RemoveAt and indexer set. Because of this, Add returns the item's index after sorting, by
 * searching with IndexOf, so duplicates report the first match. An index given to Insert or to the
 * indexer setter may not be where the string ends up. Turning Sorted on sorts the existing items
 * at once.
 */
using System;
using System.Collections;


namespace DataDynamics.SharpUI.Toolbars
{
	[Serializable()]
	public class ComboListCollection: CollectionBase
	{
		private bool sorted = false;
		
		public ComboListCollection()
		{
		}
        
        internal bool Sorted
		{
			get
			{
				return this.sorted;
			}
			set
			{
				this.sorted = value;
				this.ApplySort();
			}
		}

		internal void ApplySort()
		{
			if (this.sorted)
				this.InnerList.Sort();
		}
        
        public void CopyTo(Array array, int index)
		{
			List.CopyTo(array, index);
		}
		

		public string  this[int index]  
		{
			get  
			{
				return List[index] as string;
			}
			set  
			{
				List[index]=value;
				ApplySort();
			}
		}

		public int Add(string value)  
		{
			List.Add(value);
			ApplySort();
			// After sorting, the position is looked up again because sorting may have moved the
			// new string.
			return IndexOf (value);
		}


		public void Insert(int index,string value)  
		{
			List.Insert(index,value);
			ApplySort();
		}


		public void Remove(string value)  
		{
			List.Remove(value);
			ApplySort();
		}

		public void RemoveAt(int index)  
		{
			List.RemoveAt(index);
			ApplySort();
		}

		public bool Contains(string value)  
		{
			return(List.Contains(value));
		}



		public int IndexOf(string value)  
		{
			return(List.IndexOf(value));
		}

		public void Clear() 
		{
			List.Clear();
		}
  
	}
}
