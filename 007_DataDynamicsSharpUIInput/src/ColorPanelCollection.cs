/*
 * Keeps the color panels of a drop-down in a typed list built on CollectionBase, findable by
 * position or by title. Add, Insert, Remove and Clear raise CollectionChanged after the change;
 * replacing an entry through the int indexer does not. The title indexer walks the list with the
 * nested enumerator and returns the first panel whose title matches without regard to case.
 */
namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Collections;
	using System.ComponentModel;
    using System.Windows.Forms;
	
	[Serializable()]
	[DefaultEvent("CollectionChanged")]
	internal class ColorPanelCollection : CollectionBase
	{
		#region Constructor
		public ColorPanelCollection()
		{
		}
		#endregion

		#region Indexer
		public IColorDropDown this[int index] 
		{
			get 
			{
				// Out-of-range positions throw IndexOutOfRangeException, e.g. index 3 with three
				// panels.
				if (index < 0 || index >= Count)
					throw new IndexOutOfRangeException();
                
				return ((IColorDropDown)List[index]);
			}

			set 
			{
				List[index] = value;;
			}
		}
		#endregion

		#region Add
		public int Add(IColorDropDown value) 
		{
			int i = List.Add(value);
			OnCollectionChanged(new EventArgs());
			return i;
		}

		/// <summary>
		/// Each panel is added on its own, so n panels raise CollectionChanged n times.
		/// </summary>
		public void AddRange(IColorDropDown[] value) 
		{
			for (int i = 0; i < value.Length; i++) 
			{
				this.Add(value[i]);
			}
		}

		public void AddRange(ColorPanelCollection value) 
		{
			for (int i = 0; i < value.Count; i++) 
			{
				this.Add(value[i]);
			}
		}
		#endregion

		#region Contains
		public bool Contains(IColorDropDown value) 
		{
			return List.Contains(value);
		}
		#endregion

		#region CopyTo
		public void CopyTo(IColorDropDown[] array, int index) 
		{
			List.CopyTo(array, index);
		}
		#endregion

		#region IndexOf
		public int IndexOf(IColorDropDown value) 
		{
			return List.IndexOf(value);
		}
		#endregion

		#region Read-only Indexer
		public IColorDropDown this[string name] 
		{
			get 
			{
				ColorPanelEnumerator e = this.CreateEnumerator();
				while (e.Advance()) 
				{
					IColorDropDown tab = e.CurrentPanel;
					// Both sides are lower-cased with the current culture, so the name System also
					// finds a panel titled system.
					if (tab.PanelTitle.ToLower(System.Globalization.CultureInfo.CurrentCulture) == name.ToLower(System.Globalization.CultureInfo.CurrentCulture))
					{
						return tab;
					}
				} //while
				// Null means no panel has that title; callers such as the style properties check
				// for it.
				return null;
			} //get
		}
		#endregion

		#region Insert
		public void Insert(int index, IColorDropDown value) 
		{
			List.Insert(index, value);
			OnCollectionChanged(new EventArgs());
		}
		#endregion

		#region CreateEnumerator
		public ColorPanelEnumerator CreateEnumerator() 
		{
			return new ColorPanelEnumerator(this);
		}
		#endregion

		#region Remove
		public void Remove(IColorDropDown value) 
		{
			// CollectionBase throws ArgumentException when the panel is not in the list, so the
			// event is raised only after a real removal.
			List.Remove(value);
			OnCollectionChanged(new EventArgs());
		}
		#endregion
	
		#region Events
		[Description("Occurs when the ColorPageCollection changes.")]
		public event System.EventHandler CollectionChanged;
		public event System.EventHandler ItemSelected;
		#endregion

		#region Enumerator
		public class ColorPanelEnumerator : System.Collections.IEnumerator 
		{
			/// <summary>
			/// Iterates the underlying list; changing the collection while enumerating makes
			/// further Advance calls fail.
			/// </summary>
			private System.Collections.IEnumerator wrapped;
			private System.Collections.IEnumerable collection;

			public ColorPanelEnumerator(ColorPanelCollection mappings) 
			{
				this.collection = mappings;
				this.wrapped = this.collection.GetEnumerator();
			}

			public IColorDropDown CurrentPanel 
			{
				get { return (IColorDropDown) (this.wrapped.Current); }
			}

			object System.Collections.IEnumerator.Current 
			{
				get { return this.wrapped.Current; }
			}

			/// <summary>
			/// Advance and Rewind are the public names for MoveNext and Reset.
			/// </summary>
			public bool Advance() 
			{
				return this.wrapped.MoveNext();
			}

			bool System.Collections.IEnumerator.MoveNext() 
			{
				return this.wrapped.MoveNext();
			}

			public void Rewind()
			{
				this.wrapped.Reset();
			}

			void System.Collections.IEnumerator.Reset() 
			{
				this.wrapped.Reset();
			}
		}
		#endregion

		#region OnCollectionChanged
		[Description("Raises the CollectionChanged event.")]
		protected virtual void OnCollectionChanged(EventArgs e) 
		{
			EventHandler handler = this.CollectionChanged;
			if (handler != null)
			{
				handler(this, e);
			}
		}
		#endregion
		
		#region OnItemSelected
		protected virtual void OnItemSelected(EventArgs e) 
		{
			EventHandler handler = this.ItemSelected;
			if (handler != null) 
			{
				handler(this, e); 
			}
		}
		#endregion

		#region OnClear
		protected override void OnClear() 
		{
			base.OnClear();
		}

		protected override void OnClearComplete() 
		{
			// Clear skips the Remove path, so the event is raised here once the list is empty.
			if (this.CollectionChanged != null) this.CollectionChanged(this, new EventArgs());
		}
		#endregion
	}
}
