/*
 * Holds the bands of a toolbar manager in list order. It allows at most one Menubar and one
 * Statusbar, and once loaded it gives new bands unique names and keeps the docking layout in step.
 * Add, AddRange, InsertBand and Remove write to InnerList directly, so CollectionBase's OnInsert
 * and OnRemove hooks never run. Their follow-up work is done here instead: tools are reparented or
 * unparented, the BandDockManager is updated, and CollectionChanged is raised when isLoaded is set
 * and the manager has AutoRedraw on. New names come from EnsureUniqueName and GenerateUniqueName,
 * which check the collection, any batch being added and the manager's component-name rule.
 */
namespace DataDynamics.SharpUI.Toolbars
{
	using System;
	using System.Collections;
	using System.Runtime.InteropServices;
	using System.Windows.Forms;

	public class BandCollection : CollectionBase
	{
		/// <summary>
		/// Raised only by OnCollectionChanged, so with AutoRedraw off or isLoaded false the changes
		/// below raise nothing.
		/// </summary>
		internal event System.EventHandler CollectionChanged;

		/// <summary>
		/// Lets other classes raise CollectionChanged without the isLoaded and AutoRedraw checks
		/// the changing methods apply.
		/// </summary>
		internal void NotifyChanged()
		{
			this.OnCollectionChanged();
		}

		/// <summary>
		/// Raises the CollectionChanged event.
		/// </summary>
		internal virtual void OnCollectionChanged()
		{
			if(this.CollectionChanged != null)
				this.CollectionChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// While false, adding bands skips renaming, IsDirty and dock updates, and changes raise no
		/// CollectionChanged.
		/// </summary>
		internal bool isLoaded = false;
		internal BandCollection()
		{
		}
		/// <summary>
		/// Sets only the field, unlike the UiToolbarManager setter, which also pushes the manager
		/// into every band already held.
		/// </summary>
		internal BandCollection(UiToolbarManager parent):this()
		{
			this.myUiTbarManager = parent;
		}
		internal UiToolbarManager UiToolbarManager
		{
			get{return this.myUiTbarManager;}
			set
			{
				this.myUiTbarManager = value;
				// Bands already in the list follow the new manager; null entries are skipped.
				foreach(Band band in this)
				{
					if(band != null)
						band.UiToolbarManager = value;
				}
			}
		}

		private UiToolbarManager myUiTbarManager;

		#region Methods

		/// <summary>
		/// Returns true if the collection contains the specified band; otherwise, false.
		/// </summary>
		/// <param name="band"></param>
		/// <returns></returns>
		public bool Contains(Band band)
		{
			return this.List.Contains(band);
		}
		/// <summary>
		/// Copies the elements of the 'BandCollection' instance to 
		/// an Array, starting at a particular Array index.
		/// </summary>
		/// <param name="array"></param>
		/// <param name="index"></param>
		public void CopyTo(Array array, int index)
		{
			this.List.CopyTo(array,index);
		}
		/// <summary>
		/// Removes the specified band from the collection.
		/// </summary>
		/// <param name="band"></param>
		public void Remove(Band band)
		{
			try
			{
				this.InnerList.Remove(band);
			}
			catch(Exception e)
			{
				throw e;
			}
			band.UnparentAllTools();

			if(isLoaded && this.UiToolbarManager != null)
			{
				if(this.UiToolbarManager.BandDockManager != null && this.UiToolbarManager.AutoRedraw)
				{
					// A band whose DockingArea has a Dock is taken out of that dock. Otherwise it
					// is treated as floating: its window is closed, removed from the host form's
					// owned forms and the manager's popup list, and disposed.
					if(band is DockableBand)
					{
						Dock dock = this.UiToolbarManager.BandDockManager.GetDock(((DockableBand)band).DockingArea);

						if(dock != null)
						{
							dock.RemoveBand(band as DockableBand);
						}
						else
						{
							FloatingWindow floater = this.UiToolbarManager.BandDockManager.FindFloatingForm(band);
							if(floater != null)
							{
								floater.Close();
								if(this.UiToolbarManager.Parent.FindForm() != null)
									this.UiToolbarManager.Parent.FindForm().RemoveOwnedForm(floater);
								this.UiToolbarManager.OwnedPopupForms.Remove(floater);
								floater.Dispose();
								floater = null;
							}
						}
					}
					this.OnCollectionChanged();
				}
			}

		}
		/// <summary>
		/// Removes the band at the specified index position.
		/// </summary>
		/// <param name="index"></param>
		public void RemoveAt(int index)
		{
			try
			{
				// Reading the band first routes the removal through Remove, so dock and tool
				// cleanup still happens; a bad index throws from the indexer.
				Band band = this[index];
				Remove(band);
			}
			catch(Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Removes all of the elements from the collection.
		/// </summary>
		public new void Clear()
		{
			try
			{
				// Counts down because each Remove shrinks the list, and counting up would skip
				// every other band. Being declared new, this is reached only through a
				// BandCollection reference; a call through CollectionBase runs the base Clear
				// instead.
				for (int i = this.Count-1; i >= 0; i--)
				{
					Band band = this[i];
					Remove(band);
				}
			}
			catch(Exception e)
			{
				throw e;
			}
		}


		/// <summary>
		/// Adds the specified band to the collection
		/// </summary>
		/// <param name="band"></param>
		/// <returns></returns>
		public int Add(Band band)
		{
			if(band == null)
			{
				throw new ArgumentNullException("band cannot be null");
			}

			// The single-Menubar and single-Statusbar checks run before anything changes, so a
			// rejected band leaves the collection untouched.
			if(band is Menubar)
			{
				for(int i=0;i<this.Count;i++)
				{
					if(this[i] is Menubar)
						throw new ArgumentException("Only 1 Menubar is allowed per ToolbarManager");
				}
			}
			else if(band is Statusbar)
			{
				for(int i=0;i<this.Count;i++)
				{
					if(this[i] is Statusbar)
						throw new ArgumentException("Only 1 Statusbar is allowed per ToolbarManager");
				}
			}

			if(this.UiToolbarManager != null)
				band.UiToolbarManager = this.UiToolbarManager;

			if(isLoaded)
			{
				// The type name is cut to its last part and its first letter lowercased: a type
				// X.Y.Menubar gives "menubar", so a nameless or clashing band becomes "menubar1",
				// "menubar2" and so on.
				string name = band.Name;
				string bandType = band.GetType().ToString();
				if(bandType.IndexOf(".") != -1)
					bandType = bandType.Substring(bandType.LastIndexOf(".")+1);
				bandType = bandType.Substring(0,1).ToLower() + bandType.Substring(1);
				EnsureUniqueName(ref name, bandType);
				band.Name = name;
			}
			int index = 0;
			try
			{
				index = this.InnerList.Add(band) ;
			}
			catch(Exception e)
			{
				throw e;
			}
			// The band is already in the list when its tools are reparented.
			band.ReparentAllTools();

			if(isLoaded)
			{
				band.IsDirty = true;

				if(this.UiToolbarManager != null)
				{
					if(this.UiToolbarManager.BandDockManager != null && this.UiToolbarManager.AutoRedraw)
					{
						if(band is DockableBand)
						{
							// A dockable band goes into its stored area and row; any other band is
							// treated as a PopupBand and its popup is invalidated.
							this.UiToolbarManager.BandDockManager.AddBandToRow(((DockableBand)band), ((DockableBand)band).DockingArea, ((DockableBand)band).DockingRow);
						}
						else
						{
							this.UiToolbarManager.BandDockManager.InvalidatePopup(band as PopupBand);
						}
						this.OnCollectionChanged();
					}
				}
			}
			return index;
		}

		/// <summary>
		/// Adds the elements of an band array to the end of the collection.
		/// </summary>
		/// <param name="bands"></param>
		public void AddRange(Band[] bands)
		{
			// Uniqueness checks and naming happen only when a manager is set; each band is checked
			// against the bands already in the collection.
			if(this.UiToolbarManager != null)
			{
				int i;
				for(int j=0; j < bands.Length;j++)
				{
					if(bands[j] is Menubar)
					{
						for(i=0;i<this.Count;i++)
						{
							if(this[i] is Menubar)
								throw new ArgumentException("Only 1 Menubar is allowed per ToolbarManager");
						}
					}
					else if(bands[j] is Statusbar)
					{
						for(i=0;i<this.Count;i++)
						{
							if(this[i] is Statusbar)
								throw new ArgumentException("Only 1 Statusbar is allowed per ToolbarManager");
						}
					}

					bands[j].UiToolbarManager = this.UiToolbarManager;
					if(isLoaded)
					{
						string name = bands[j].Name;
						string bandName = bands[j].GetType().ToString();
						if(bandName.IndexOf(".") != -1)
							bandName = bandName.Substring(bandName.LastIndexOf(".")+1);
						bandName = bandName.Substring(0,1).ToLower() + bandName.Substring(1);
						EnsureUniqueName(ref name, bandName);
						// The earlier entries of the same array, 0 to j-1, are not in the list
						// yet, so they are checked too. For example, two unnamed bands of one type
						// both get "menubar1" from EnsureUniqueName; the second then hits the
						// first here and becomes "menubar2".
						if(IsNameInBands(name, bands, j))
							name = GenerateUniqueName(bandName, bands, j);
						bands[j].Name = name;
					}
				}
			}

			try
			{
				this.InnerList.AddRange(bands);
			}
			catch(Exception e)
			{
				throw e;
			}

			if(isLoaded && this.UiToolbarManager != null && this.UiToolbarManager.AutoRedraw)
			{
				this.OnCollectionChanged();
			}
		}

		/// <summary>
		/// Inserts the specified band to the collection at the specified position.
		/// </summary>
		/// <param name="index"></param>
		/// <param name="value"></param>
		internal void InsertBand(int index, Band value)
		{
			// Follows the same rules as Add, but renaming happens only when a manager is set, and
			// an index past Count throws from ArrayList.Insert.
			if(value is Menubar)
			{
				for(int i=0;i<this.Count;i++)
				{
					if(this[i] is Menubar)
						throw new ArgumentException("Only 1 Menubar is allowed per ToolbarManager");
				}
			}
			else if(value is Statusbar)
			{
				for(int i=0;i<this.Count;i++)
				{
					if(this[i] is Statusbar)
						throw new ArgumentException("Only 1 Statusbar is allowed per ToolbarManager");
				}
			}

			if(this.UiToolbarManager != null)
			{
				value.UiToolbarManager = this.UiToolbarManager;
				if(isLoaded)
				{
					string name = value.Name;
					string bandName = value.GetType().ToString();
					if(bandName.IndexOf(".") != -1)
						bandName = bandName.Substring(bandName.LastIndexOf(".")+1);
					bandName = bandName.Substring(0,1).ToLower() + bandName.Substring(1);
					EnsureUniqueName(ref name, bandName);
					value.Name = name;
				}
			}
			try
			{
				this.InnerList.Insert(index, value);
			}
			catch(Exception e)
			{
				throw e;
			}
			value.ReparentAllTools();

			if(isLoaded && this.UiToolbarManager != null && this.UiToolbarManager.AutoRedraw )
			{
				this.OnCollectionChanged();
			}
		}

		/// <summary>
		/// Returns the position of the band, or -1.
		/// </summary>
		public int IndexOf(Band band)
		{
			return IndexOfBand(band);
		}

		/// <summary>
		/// Inserts the band at the given position.
		/// </summary>
		public void Insert(int index, Band band)
		{
			InsertBand(index, band);
		}

		/// <summary>
		/// Puts the bands back in their docking order after their rows changed.
		/// </summary>
		internal void Reindex()
		{
			SortBands();
		}

		internal void SortBands()
		{
			Sort();
		}
		/// <summary>
		/// Sorts the collection using the default comparison of the bands.
		/// </summary>
		protected virtual void Sort()
		{
			// ArrayList.Sort uses the bands' own IComparable order and throws
			// InvalidOperationException if an element does not implement it. Reindex and SortBands
			// both end here, and subclasses may override the order.
			this.InnerList.Sort();
		}

		/// <summary>
		/// Returns the index of the specified band object.
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		internal int IndexOfBand(Band value)
		{
			// Throws on null instead of returning -1, and IndexOf passes this on to its callers.
			if(value == null)
			{
				throw new ArgumentNullException("band cannot be null");
			}
			try
			{
				return this.InnerList.IndexOf(value) ;
			}
			catch(Exception e)
			{
				throw e;
			}
		}

		#endregion Methods

		#region Properties

		public Band this[int index]
		{
			get
			{
				return (Band) this.InnerList[index];
			}
			set
			{
				try
				{
					// Replaces the entry as is, without naming checks or reparenting tools.
					this.InnerList[index] = value;
				}
				catch(ArgumentException e)
				{
					throw e;
				}

				if(isLoaded && this.UiToolbarManager != null && this.UiToolbarManager.AutoRedraw)
				{
					this.OnCollectionChanged();
				}
			}
		}

		/// <summary>
		/// Matches the first band whose Name is exactly equal, case-sensitive. The getter returns
		/// null when nothing matches, while the setter throws.
		/// </summary>
		public Band this[string name]
		{
			get
			{
				return FindBandByName(name);
			}
			set
			{
				Band b = FindBandByName(name);
				if(b != null)
				{
					this.InnerList[IndexOfBand(b)] = value;
					if(isLoaded && this.UiToolbarManager != null && this.UiToolbarManager.AutoRedraw)
						this.OnCollectionChanged();
					return;
				}
				else
					throw new ArgumentException("name does not exist");
			}
		}

		public int Count
		{
			get
			{
				return this.InnerList.Count;
			}
		}

		#endregion Properties
		internal Band FindBandByName(string name)
		{
			if(name == null)
				return null;
			foreach(Band b in this)
			{
				if(b != null && b.Name != null && b.Name.Equals(name))
					return b;
			}
			return null;
		}

		/// <summary>
		/// Searches bands in list order and returns the first tool with that name, or null.
		/// </summary>
		public Tool FindTool(string toolName)
		{
			int count = this.Count;
			for(int i = 0 ; i < count ; i++)
			{
				Band currentBand = this[i];
				Tool tool = currentBand.Tools.FindByName(toolName);
				if(tool != null)
					return tool;
			}
			return null;
		}

		/// <summary>
		/// Keeps a non-empty name no band in the collection uses, and generates a new one from
		/// strBase otherwise; bands in a pending batch are not checked here.
		/// </summary>
		internal void EnsureUniqueName(ref string strName, string strBase)
		{
			if(strName == null || strName.Length == 0)
			{
				strName = this.GenerateUniqueName(strBase);
			}
			else
				if(this[strName] != null)
			{
				strName = this.GenerateUniqueName(strBase);
			}
		}

		/// <summary>
		/// count is how many leading array entries to check; with a null array and count 0, nothing
		/// is checked.
		/// </summary>
		private bool IsNameInBands(string strName, Band[] bands, int count)
		{
			for(int k = 0; k < count; k++)
			{
				if(bands[k] != null && strName.Equals(bands[k].Name))
					return true;
			}
			return false;
		}

		/// <summary>
		/// Spaces, hyphens, dots and slashes become underscores, and a number starting at 1 is
		/// appended. For example, "my band" tries "my_band1", then "my_band2", until the name is
		/// free in the collection and the batch and the manager accepts it as a component name.
		/// </summary>
		internal string GenerateUniqueName(string strBase, Band[] bands = null, int count = 0)
		{
			if(strBase == null || strBase.Length == 0)
				strBase = "band";

			int i = 1;
			strBase = strBase.Replace(" ", "_");
			strBase = strBase.Replace("-", "_");
			strBase = strBase.Replace(".", "_");
			strBase = strBase.Replace("/", "_");

			string strName = strBase + i.ToString();
			while(this[strName] != null || IsNameInBands(strName, bands, count) ||
				!myUiTbarManager.IsValidComponentName(strName)
				)
			{
				i++;
				strName = strBase + i.ToString();
			}
			return strName;
		}
	}
}
