using System;
using System.ComponentModel;
using System.Collections;

namespace DataDynamics.SharpUI.Toolbars
{	 
	public sealed class CommandCollection: System.Collections.CollectionBase, IDisposable
	{ 		      
        internal event EventHandler CollectionChanged;
        internal void NotifyChanged()
        {
            RaiseCollectionChanged();
        }
        internal void RaiseCollectionChanged()
        {
            if(CollectionChanged!=null)
            {
                CollectionChanged(this,EventArgs.Empty);
            }
        }

		public CommandCollection(UiToolbarManager bar)
		{
			_uiBar = bar;
		}	
        internal UiToolbarManager UiToolbarManager
		{
			get { return _uiBar; }
			set { _uiBar = value; }		
		}	

        /// <summary>
        /// Does nothing when the command is not in the collection. newIndex applies to the list
        /// after the removal, so with [a, b, c], moving a to 2 gives [b, c, a].
        /// </summary>
        internal void MoveItem(int newIndex, Command command)
        {                                    
            if(this.List.Contains(command))
            {				
                // Removing through InnerList skips OnRemoveComplete, so the moved command is not
                // stripped from popups and no change event fires for the removal half of the move.
                // Insert then renames the command if needed and raises the event once.
                this.InnerList.Remove(command);										
                Insert(newIndex, command);
            }        
        }
		/// <summary>
		/// Represents the entry at the specified index of the <see cref="CommandCollection"/> .
		/// </summary>
		/// <param name="index"><para> The zero-based index of the entry to locate in the collection.</para>.</param>
		/// <value> The entry at the specified index of the collection.</value>
		/// <exception cref="System.ArgumentOutOfRangeException"> <para><paramref name="index"/> is outside the valid range of indexes
		/// for the collection.</para></exception>
		public Command this[int index] 
		{
			get { try
				{
					//test to see index is in range
					return ((Command)(List[index])); 
				}
				catch (ArgumentException e)
				{
					throw(e);
				}
			}      
		}		
        /// <summary>
        /// Throws ArgumentException when no command has this name. FindByName returns null instead.
        /// </summary>
        public Command this[string name]
		{
			get
			{															
                Command res = FindByName(name);
                if (res == null)
                {
                    throw(new ArgumentException("name for Command does not exist"));
                }
                return res;
			}  			
		}
        internal Command FindByName(string name)
        {
            int n = Count;
            for(int i=0;i<n;i++)
            {
                if (name==this[i].Name)
                {
                    return this[i];
                }
            }
            return null;
        }
		/// <summary>
		/// Returns a value indicating whether a specified <see cref="Command"/>
		/// is contained in the <see cref="CommandCollection"/>.
		/// </summary>
		/// <param name="value"> The <see cref="Command"/> to search for in the <see cref="CommandCollection"/>.</param>
		/// <returns><c>true</c> if the <see cref="Command"/> value is contained in the 
		/// <see cref="CommandCollection"/>; otherwise, <c>false</c>.</returns>
		public bool Contains(Command value) 
		{
			// If value is not of type Command, this will return false.
			try
			{
				return(List.Contains(value)); 
			}
			catch (Exception e)
			{
				throw(e);
			}
		}		

		/// <summary>
		/// Copies the entire contents of the <see cref="CommandCollection"/> to a compatible one-dimensional Command array.  The 
		/// copy starts at the specified index of the target array.
		/// </summary>
		/// <param name="values">
		/// A one-dimensional <see cref="Command"/> array that is the destination of the values copied from <see cref="CommandCollection"/>.
		/// </param>
		/// <param name="index">
		/// The index in the array receive to start assigning values.
		/// </param>
		public void CopyTo(Command[] values, int index)
		{
			try
			{
				List.CopyTo(values, index);
			}
			catch (Exception e)
			{
				throw(e);
			}
		}							

		/// <summary>
		/// Returns the index of a <see cref="Command"/> in
		///  the <see cref="CommandCollection"/>.
		/// </summary>
		/// <param name="value">
		/// The <see cref="Command"/> to locate in the <see cref="CommandCollection"/>.
		/// </param>
		/// <returns>
		/// The zero-based index of value in the <see cref="CommandCollection"/>,
		/// if found; otherwise, -1.
		/// </returns>
		public int IndexOf(Command value)
		{
		 
			try
			{
				return(List.IndexOf(value));
			}
			catch (Exception e)
			{
				throw(e);
			}
						 
			 

		}

		/// <summary>
		/// Adds a <see cref="Command"/> with the specified value to the 
		/// <see cref="CommandCollection"/> .
		/// </summary>
		/// <param name="value">The <see cref="Command"/> to add.</param>
		/// <returns>
		/// The index at which the new element was inserted.
		/// </returns>
		/// <seealso cref="CommandCollection.AddRange"/>
		public int Add(Command value)
		{			
            // Names are made unique only when a manager is attached. The collections built by
            // CommandsByCategory and CommandsByShortcut pass null, so adding to them leaves the
            // original names unchanged.
            if (_uiBar!=null)
            {
                value.UiToolbarManager=_uiBar;
                string n = value.Name;
                // The base name is the type name without its namespace, with the first letter
                // lowercased, e.g. a type named PopupCommand gives "popupCommand".
                string bn = value.GetType().ToString();
                if(bn.IndexOf(".")!=-1)
                {
                    bn=bn.Substring(bn.LastIndexOf(".")+1);
                }    
                // Substring(0,1) needs a non-empty type name. A type name always has at least one
                // character, so this holds.
                bn = bn.Substring(0,1).ToLower() + bn.Substring(1);
                EnsureUniqueName(ref n,bn);
                value.Name=n;
            }											
			int result = 0;
			try
			{
				result = List.Add(value);										
			}
			catch (Exception e)
			{
				throw(e);
			}
            // The change event fires when no manager is attached, or when the manager's AutoRedraw
            // is on. With AutoRedraw off, listeners must be told later through NotifyChanged.
            if (_uiBar==null || _uiBar.AutoRedraw)
            {
                RaiseCollectionChanged();
            }		
            return result;
		}

		/// <summary>
		/// Copies the elements of an array to the end of the <see cref="CommandCollection"/> .
		/// </summary>
		/// <param name="commands">
		/// An array of type <see cref="Command"/> containing the objects to add to the collection.
		/// </param>
		/// <seealso cref="CommandCollection.Add"/>
		public void AddRange(Command[] commands)
		{		
            // Each command is checked against the names already in the collection, not against the
            // other commands in the same array. Two new commands with the same name can both be
            // kept.
            if (_uiBar!=null)
            {
                foreach(Command uiBarItem in commands)
                {
                    uiBarItem.UiToolbarManager=_uiBar;
                    string n = uiBarItem.Name;
                    string bn = uiBarItem.GetType().ToString();
                    if(bn.IndexOf(".")!=-1)
                    {
                        bn=bn.Substring(bn.LastIndexOf(".")+1);
                    }    
                    bn = bn.Substring(0,1).ToLower() + bn.Substring(1);
                    EnsureUniqueName(ref n,bn);
                    uiBarItem.Name=n;
                }
            }
			try
			{
				// Goes straight to InnerList, so CollectionBase's OnInsert and OnInsertComplete
				// hooks do not run for these commands. The single change event below covers the
				// whole batch.
				InnerList.AddRange(commands);								
			}
			catch (Exception e)
			{
				throw(e);
			}
            if (_uiBar==null || _uiBar.AutoRedraw)
            {
                RaiseCollectionChanged();
            }		
		}

		/// <summary>
		/// Inserts a <see cref="Command"/> into the <see cref="CommandCollection"/> at the specified index.
		/// </summary>
		/// <param name="index">The zero-based index where value should be inserted.</param>
		/// <param name="value">The <see cref="Command"/> to insert.</param>
		public void Insert(int index, Command value)
		{
			// Unlike Add, Insert makes the name unique even when no manager is attached.
			if (_uiBar!=null)
            {
                value.UiToolbarManager=_uiBar;
            }
            
            string n = value.Name;
            string bn = value.GetType().ToString();
            if(bn.IndexOf(".")!=-1)
            {
                bn=bn.Substring(bn.LastIndexOf(".")+1);
            }    
            bn = bn.Substring(0,1).ToLower() + bn.Substring(1);
            EnsureUniqueName(ref n,bn);
            value.Name=n;
                
            try
			{
				List.Insert(index, value);
			}
			catch (Exception e)
			{
				throw(e);
			}
            if (_uiBar==null || _uiBar.AutoRedraw)
            {
                RaiseCollectionChanged();
            }		
		}

		/// <summary>
		/// Removes a specific <see cref="Command"/> from the <see cref="CommandCollection"/> .
		/// </summary>
		/// <param name="value">The <see cref="Command"/> to remove from the <see cref="CommandCollection"/> .</param>
		public void Remove(Command value)
		{
			try
			{
				List.Remove(value);
			}
			catch (Exception e)
			{
				throw(e);
			}
		 
		}

        /// <summary>
        /// Walks the whole tree of popups below this collection, so a removed command leaves no
        /// references behind in any nested PopupCommand. The while loop strips every copy of the
        /// command from one popup's list, not just the first.
        /// </summary>
        private void RemoveCommandFromChildren(Command command, CommandCollection commands)
        {
            int n = commands.Count;
            Command c;           
            for(int i=0;i<n;i++)
            {
                c=commands[i];                                
                if (c is PopupCommand)
                {
                    while(((PopupCommand)c).Commands.Contains(command))
                    {
                        ((PopupCommand)c).Commands.Remove(command);
                    }                        
                    RemoveCommandFromChildren(command,((PopupCommand)c).Commands); 
                }
            }
        }
		/// <summary>
		/// Performs additional custom processes when removing a 
		/// <see cref="Command"/> value from the <see cref="CommandCollection"/> instance.
		/// </summary>
		/// <param name="index">
		///     The zero-based index at which value can be found.
		/// </param>
		/// <param name="value">
		///     The value to remove of the element to remove.
		/// </param>
		protected override void OnRemoveComplete(int index, object value) 
		{
            // Runs after each removal through List, so the removed command is also taken out of
            // every popup reachable from this collection. Remove on a popup's own Commands fires
            // this again for that collection.
            RemoveCommandFromChildren(value as Command, this);

            if (_uiBar==null || _uiBar.AutoRedraw)
            {
                RaiseCollectionChanged();
            }		
		}

        /// <summary>
        /// Returns a new unattached collection. A null or empty category matches commands whose
        /// Category is null or empty. Any other category must match exactly, with case counting.
        /// </summary>
        public CommandCollection CommandsByCategory(string category)
        {
            CommandCollection res = new CommandCollection(null);
            int n = this.Count;
            if(category == null || category.Length ==0)
            {
                for(int i=0;i<n;i++)
                {
                    if (this[i].Category == null || this[i].Category.Length==0)
                    {
                        res.Add(this[i]);
                    }
                }
            }
            else
            {            
                for(int i=0;i<n;i++)
                {
                    if (category==this[i].Category)
                    {
                        res.Add(this[i]);
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Uses LooseMatch. Each command is added at most once, on its first matching shortcut.
        /// Commands with no shortcuts are skipped.
        /// </summary>
        public CommandCollection CommandsByShortcut(ShortcutKey sk)
        {                                    
            CommandCollection res = new CommandCollection(null);
            int n = this.Count;
            ShortcutKeyCollection sks;
            int l=0;
            for(int i = 0; i<n;i++)
            {
                sks = this[i].Shortcuts;
                if (sks!=null)
                {
                    l=sks.Count;                                
                    if (l>0)
                    {
                        for(int j=0; j<l;j++)
                        {
                            if (sks[j].LooseMatch(sk))
                            {
                                res.Add(this[i]);
                                break;
                            }
                        }
                    }
                }
            }            
            return res;
        }

        /// <summary>
        /// Same as CommandsByShortcut but uses StrictMatch.
        /// </summary>
        internal CommandCollection CommandsByShortcutKey(ShortcutKey sk)
        {                      
            CommandCollection res = new CommandCollection(null);
            int n = this.Count;
            ShortcutKeyCollection sks;
            int l=0;
            for(int i = 0; i<n;i++)
            {
                sks = this[i].Shortcuts;
                if (sks!=null)
                {
                    l=sks.Count;                            
                    if (l>0)
                    {
                        for(int j=0; j<l;j++)
                        {
                            if (sks[j].StrictMatch(sk))
                            {
                                res.Add(this[i]);
                                break;
                            }
                        }
                    }
                }
            }            
            return res;            
        }

        /// <summary>
        /// A null or empty name, or one already used in this collection, is replaced by a generated
        /// name. Otherwise the name is kept. Only this collection is checked, not the popups below
        /// it.
        /// </summary>
        internal void EnsureUniqueName(ref String strName,string strBase)
        {
            if(strName==null || strName.Length==0)
            {                
                strName=GenerateUniqueName(strBase);                
            }
            else
            {
                if (FindByName(strName)!=null)
                {
                    strName=GenerateUniqueName(strBase);                    
                }                    
            }
        }

        /// <summary>
        /// Builds base + counter starting at 1, e.g. a base of "popupCommand" gives
        /// "popupCommand1", then "popupCommand2" and so on. It skips names already in this
        /// collection and names the manager rejects. A null or empty base falls back to "command".
        /// Spaces, hyphens, dots and slashes become underscores.
        /// </summary>
        internal string GenerateUniqueName(string strBase)
        {
            if(strBase==null || strBase.Length==0)
            {
                strBase = "command";
            }            
            int n =1;
            strBase=strBase.Replace(" ","_");
            strBase=strBase.Replace("-","_");
            strBase=strBase.Replace(".","_");
            strBase=strBase.Replace("/","_");
            string gp = strBase + n.ToString();
            while(FindByName(gp)!=null || (_uiBar!=null && _uiBar.IsValidComponentName(gp)==false))
            {
                n++;
                gp = strBase + n.ToString();
            }
            return gp;
        }

		/// <summary>
		/// Only detaches the manager. After this, Add no longer renames commands, and change events
		/// always fire.
		/// </summary>
		public void Dispose()
		{
            _uiBar=null;
		}

		private UiToolbarManager _uiBar = null;
	}
 
}
