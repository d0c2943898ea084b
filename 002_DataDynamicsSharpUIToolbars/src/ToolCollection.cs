using System;
using System.Collections;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Ordered list of Tool items owned by at most one Band. Adding to a band renames duplicates
	/// and marks the band for resize and relayout; listeners hear of changes only when both a band
	/// and a manager with AutoRedraw are set.
	/// </summary>
	public sealed class ToolCollection : CollectionBase, System.IDisposable
	{
		internal event EventHandler CollectionChanged;
		internal void NotifyChanged()
		{
			OnCollectionChanged(EventArgs.Empty);
		}
		private void OnCollectionChanged(EventArgs e)
		{
			if (null != this.CollectionChanged)
				this.CollectionChanged(this, e);
		}

		/// <summary>
		/// Initializes a new instance of <see cref="ToolCollection"/>.
		/// </summary>
		public ToolCollection() : this(null, null)
		{
		}

		internal ToolCollection(UiToolbarManager uiToolbarManager, Band band)
		{
			this.uiToolbarManager = uiToolbarManager;
			this.band = band;
		}

		/// <summary>
		/// Copy constructor: each item is cloned, and the clones are added before band and manager
		/// are set, so no renaming or band bookkeeping happens. The event subscribers are shared
		/// with the source.
		/// </summary>
		internal ToolCollection(ToolCollection collection)
		{
			int count = collection.Count;
			for(int i = 0; i < count; i++)
			{
                this.Add(collection[i].Clone());
			}

			this.CollectionChanged = collection.CollectionChanged;
		}

		internal ToolCollection Clone()
		{
			return new ToolCollection(this);
		}

		public Tool this[int index]
		{
			get
			{
				try
				{
					return (Tool) this.List[index];
				}
				catch(ArgumentException exc)
				{
					throw exc;
				}
				catch(Exception exc)
				{
					throw exc;
				}
			}
		}

		public Tool this[string name]
		{
			get
			{
				Tool tool = this.FindByName(name);

				if (null == tool)
					throw new ArgumentException("Name does not match any Tool objects in this collection");

				return tool;
			}
		}

		/// <summary>
		/// Linear search by exact, case-sensitive name; returns null rather than throwing when
		/// nothing matches, unlike the string indexer.
		/// </summary>
		internal Tool FindByName(string name)
		{
			Tool result;

			int count = this.Count;
			for(int i = 0; i < count; i++)
			{
				result = this[i];

				if (result.Name == name)
					return result;
			}

			return null;
		}

		public bool Contains(Tool value)
		{
			try
			{
				return this.List.Contains(value);
			}
			catch (Exception exc)
			{
				throw exc;
			}
		}

		public void CopyTo(Tool[] values, int index)
		{
			try
			{
				List.CopyTo(values, index);
			}
			catch (Exception exc)
			{
				throw exc;
			}
		}

		public int IndexOf(Tool value)
		{
			try
			{
				return this.List.IndexOf(value);
			}
			catch (Exception exc)
			{
				throw exc;
			}
		}

		public int Add(Tool value)
		{
			// Set before naming so the tool points at its new collection even when the name check
			// below is skipped.
			value.Tools = this;

			//if the object is being added to a band (indicated by a non-null 
			//internalBand) then we need to get the name of the object, get the
			//finalized name and then set the tools textobject's band to the 
			//internalBand.
			if (null != band && value.ParentBand != band)
			{
				// The type of object that we're adding to the band
				string strBase = value.Name;
				// The full type name is cut to its last segment and lower-cased at the first
				// letter, e.g. "A.B.ButtonTool" gives "buttonTool", which seeds generated names
				// like "buttonTool1".
				string strType = value.GetType().ToString();

				// if no specific name for the new object, construct one from the
				// type of object we're adding to this form (textObject1, 
				// textObject2, etc.)
				if (strType.IndexOf(".") != -1)
					strType = strType.Substring(strType.LastIndexOf(".") + 1);

				strType = strType.Substring(0, 1).ToLower() + strType.Substring(1);
      
				// Verify incoming name or set a default name if no name was assigned
				// Generate a unique name for the object based on object type.
				// objectName1, objectName2, etc.
				this.EnsureUniqueName(ref strBase, strType);

				// GenerateUniqueName returns an empty string when no manager or band list is
				// reachable; that empty result is ignored so an existing name is never wiped.
				if (strBase != value.Name && null != strBase && strBase.Length > 0)
					value.Name = strBase;

				value.InternalBand = band;
			}

			int result = 0;

			try
			{
				result = this.List.Add(value);
			} 
			catch (Exception exc)
			{
				throw exc;
			}

			// Size and location flags are raised even without AutoRedraw so the next layout pass
			// picks up the change.
			if (null != band)
			{
				band.NeedsCalcSize = true;
				band.NeedsLocationSet = true;
				if (null != this.uiToolbarManager && this.uiToolbarManager.AutoRedraw)
				{
					band.Refresh();
					this.NotifyChanged();
				}
			}

			return result;
		}

		public void AddRange(Tool[] tools)
		{
			//only set the internalBand values here if we are the new owning
			//collection.
			bool setInternalBand = null != band && tools.Length > 0 && tools[0].ParentBand != band;

			foreach(Tool tool in tools)
			{
				tool.Tools = this;
				if (setInternalBand)
				{
					// The type of object that we're adding to the band
					string strBase = tool.Name;
					string strType = tool.GetType().ToString();

					// if no specific name for the new object, construct one from the
					// type of object we're adding to this form (textObject1, 
					// textObject2, etc.)
					if (strType.IndexOf(".") != -1)
						strType = strType.Substring(strType.LastIndexOf(".") + 1);

					strType = strType.Substring(0, 1).ToLower() + strType.Substring(1);

					// Verify incoming name or set a default name if no name was assigned
					// Generate a unique name for the object based on object type.
					// objectName1, objectName2, etc.
					this.EnsureUniqueName(ref strBase, strType);

					if (strBase != tool.Name && null != strBase && strBase.Length > 0)
						tool.Name = strBase;

					tool.InternalBand = band;
					this.InnerList.Add(tool);
				}
			}

			try
			{
				// InnerList bypasses the CollectionBase hooks; a range joining the band was already
				// added one by one above, so each name check saw the tools before it.
				if (!setInternalBand)
					this.InnerList.AddRange(tools);
			}
			catch (Exception exc)
			{
				throw exc;
			}

			if (null != band)
			{
				band.NeedsCalcSize = true;
				band.NeedsLocationSet = true;
				if (null != this.uiToolbarManager && this.uiToolbarManager.AutoRedraw)
				{
					band.Refresh();
					this.NotifyChanged();
				}
			}
		}

		public void Insert(int index, Tool value)
		{
			value.Tools = this;

			//if the object is being added to a band (indicated by a non-null 
			//internalBand) then we need to get the name of the object, get the
			//finalized name and then set the tools textobject's band to the 
			//internalBand.
			if (null != band)
			{
				// The type of object that we're adding to the band
				string strBase = value.Name;
				string strType = value.GetType().ToString();

				// if no specific name for the new object, construct one from the
				// type of object we're adding to this form (textObject1, 
				// textObject2, etc.)
				if (strType.IndexOf(".") != -1)
					strType = strType.Substring(strType.LastIndexOf(".") + 1);

				strType = strType.Substring(0, 1).ToLower() + strType.Substring(1);

				// Verify incoming name or set a default name if no name was assigned
				// Generate a unique name for the object based on object type.
				// objectName1, objectName2, etc.
				this.EnsureUniqueName(ref strBase, strType);

				// As in Add, an empty result from GenerateUniqueName (no manager reachable) is
				// ignored so an existing name is never wiped.
				if (strBase != value.Name && null != strBase && strBase.Length > 0)
					value.Name = strBase;

				value.InternalBand = band;
			}

			try
			{
				this.List.Insert(index, value);
			}
			catch (Exception exc)
			{
				throw exc;
			}

			if (null != band)
			{
				band.NeedsCalcSize = true;
				band.NeedsLocationSet = true;
				if (null != this.uiToolbarManager && this.uiToolbarManager.AutoRedraw)
				{
					band.Refresh();
					this.NotifyChanged();
				}
			}
		}

		public void RemoveAt(int index)
		{
			Tool value;

			try
			{
				value = this[index];
			}
			catch (Exception exc)
			{
				throw exc;
			}

			// Notifications are generated via a call to the Remove method,
			// so multiple notifications are unlikely.
			if (null != value)
				this.Remove(value);
			else
				throw new ArgumentOutOfRangeException("Invalid index");
		}

		public void Clear()
		{
			int count = this.Count;
			try
			{
				// Walks backwards so each removal leaves the indexes still to be visited
				// unchanged.
				for(int i = count - 1; i >= 0; i--)
				{
					this.RemoveAt(i);
				}
			}
			catch (Exception exc)
			{
				throw exc;
			}
		}

		public void Remove(Tool value)
		{
			// A remove operation may cause a change in the size of the form.
			// Since a remove operation should cause a change in the layout, we
			// shouldn't wait for OnClear().
			try
			{
				this.List.Remove(value);
			}
			catch (Exception exc)
			{
				throw exc;
			}

			if (null != band)
			{
				// Band cleanup runs after the item leaves the list, and only when the collection
				// belongs to a band.
				value.ClearTools();

				if (value is ControlTool)
					((ControlTool)value).UpdateControlState();

				band.NeedsCalcSize = true;
				band.NeedsLocationSet = true;
				if (null != this.uiToolbarManager && this.uiToolbarManager.AutoRedraw)
				{
					band.Refresh();
					this.NotifyChanged();
				}
			}
		}

		public int Count
		{
			get
			{
				return this.List.Count;
			}
		}

		/// <summary>
		/// Removes through InnerList so no removal refresh or notification fires; Insert then does
		/// the band update once. Unknown tools are ignored.
		/// </summary>
		internal void MoveItem(int newIndex, Tool tool)
		{
			if (this.List.Contains(tool))
			{
				this.InnerList.Remove(tool);
				this.Insert(newIndex, tool);
			}
		}


		#region Private Members

		private UiToolbarManager uiToolbarManager;

		private Band band;

		internal UiToolbarManager UiToolbarManager
		{
			get { return this.uiToolbarManager; }
			set { this.uiToolbarManager = value; }
		}

		internal Band OwnerBand
		{
			get { return this.band; }
			set { this.band = value; }
		}

		internal void EnsureUniqueName(ref string strName, string strBase)
		{
			// For those that don't specify a name, then base a name on the
			// type of object that's added to the form and generate a unique name
			if (strName == null || strName.Length == 0 
				|| null == this.uiToolbarManager)
				strName = this.GenerateUniqueName(strBase);
			else
			{
				UiToolbarManager tbMgr = this.uiToolbarManager;
				// The manager field was already tested above, so the band fallback cannot apply on
				// this path.
				if (null == tbMgr && null != this.band)
					tbMgr = this.band.UiToolbarManager;

				if (null == tbMgr || null == tbMgr.Bands)
					return;

				if (null != tbMgr.Bands.FindTool(strName))
				{
					// We can't be sure of the name of the incoming object and how it
					// compares with strBase.   In any case we want the new object name
					// to begin with strBase plus a number.
					strName = this.GenerateUniqueName(strBase);
				}
			}
		}

		internal string GenerateUniqueName(string strBase)
		{
			UiToolbarManager tbMgr = this.uiToolbarManager;

			if (null == tbMgr && null != this.band)
				tbMgr = this.band.UiToolbarManager;

			// An empty result tells callers that no uniqueness could be checked.
			if (null == tbMgr || null == tbMgr.Bands)
				return String.Empty;

			if (strBase == null || strBase.Length == 0)
				strBase = "tool";

			int i = 1;
            // Spaces, hyphens, dots and slashes become underscores, e.g. "my tool" yields
            // "my_tool1".
            strBase = strBase.Replace(" ", "_");
            strBase = strBase.Replace("-", "_");
            strBase = strBase.Replace(".", "_");
            strBase = strBase.Replace("/", "_");
			string strResult = strBase + i.ToString();

            i++;
            // Counts up from the first free suffix that is both unused in any band and accepted by
            // the manager; "x1" taken gives "x2", and so on.
            while (tbMgr.Bands.FindTool(strResult) != null ||
                   !tbMgr.IsValidComponentName(strResult))
			{
				strResult = strBase + i.ToString();
			    i++;
			}

			return strResult;
		}

		public void Dispose()
		{
			// Clearing List runs the CollectionBase hooks; clearing InnerList afterwards leaves it
			// empty either way. Tools are not disposed here.
			this.List.Clear();
			this.InnerList.Clear();
		}

		#endregion Private Members

	}
}
