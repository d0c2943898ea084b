using System;
using System.ComponentModel;
using System.Collections;
using System.Globalization;
using System.Drawing.Design;
using DataDynamics.SharpUI.Input.Design;
using System.Runtime.Serialization;
using DataDynamics.SharpUI;

namespace DataDynamics.SharpUI.Input
{

	/// <summary>
	/// The UiControlButtonCollection represents the collection of UiControlButton items in a UiTextBox control.
	/// </summary>
	[Serializable]
	[Editor(typeof(UiControlButtonTypeEditor), typeof(UITypeEditor))]
	[DescriptionAttribute("The UiControlButtonCollection represents the collection of UiControlButton items in a UiTextBox control.")]
	[TypeConverter(typeof(UiControlButtonCollectionConverter))]
	public sealed class UiControlButtonCollection : CollectionBase, ISerializable
	{
		#region Construction

		internal UiControlButtonCollection()
		{
		}

		protected UiControlButtonCollection(SerializationInfo info, StreamingContext context)
		{
			try 
			{
				// Entries are read in the order GetObjectData wrote them, under the keys "0", "1",
				// and so on. Each one goes through Add, so duplicate keys are rejected, indexes
				// are reassigned and the change events are hooked again.
				SerializationInfoEnumerator infoenum = info.GetEnumerator();
				SerializationEntry infoentry;
				while (infoenum.MoveNext())
				{
					infoentry = infoenum.Current;
					Add((UiControlButton)infoentry.Value);
				}
			} 
			catch (Exception ex) 
			{
				throw ex;
			}
		}

		#endregion
		#region Standard CollectionBase stuff.

		/// <summary>
		/// Adds the specified UiControlButton to the collection.
		/// </summary>
		/// <param name="value">The UiControlButton to add.</param>
		public int Add(UiControlButton value)
		{
			// If the key exists throw an exception.
			string key = value.Key;
			// An empty key skips the duplicate check, so any number of buttons may share the empty
			// key, which is what Add(ControlButtonType) uses.
			if (key.Length > 0)
			{
				ControlButtonEnumerator etr = this.GetEnumerator();
				while (etr.MoveNext()) 
				{
					UiControlButton cbi = etr.Current;
					if (cbi.Key == key) 
					{
						//Throw an error - cannot add duplicate Keys.
						ControlStringsProvider mh = new ControlStringsProvider();
						string sErrText = mh.GetLocalizedString("ERROR_GENERAL_KEYEXIST");
						// The localized message holds "@@@" as the placeholder for the clashing
						// key.
						throw new Exception(sErrText.Replace("@@@",key));
					}
				}
			}

			// The index is set before the list add and equals the position the button is about to
			// take. For example, with 3 buttons already present the new one gets index 3.
			value.SetIndex(this.Count);
			int i = List.Add(value);

			// These handlers let radio-style exclusivity and changes to a button's properties
			// raise CollectionChanged for the owning control.
			value.ValueChanged += new EventHandler(ButtonStateChanged);
			value.ItemChanged += new System.EventHandler(this.ItemChanged);

			this.OnCollectionChanged();
			return i;
		}

		/// <summary>
		/// Adds the specified UiControlButton to the collection.
		/// </summary>
		/// <param name="value">The UiControlButton to add.</param>
		public int Add(object value)
		{
			// Anything that is not a UiControlButton, including null, is ignored and gives -1
			// without changing the collection.
			if (value is UiControlButton)
				return Add((UiControlButton)value);
			else
				return -1;
		}
		
		/// <summary>
		/// Adds a UiControlButton that contains the assigned key to the collection.
		/// </summary>
		/// <param name="key">The specified key for this UiControlButton</param>
		/// <returns>Return an integer that specifies the position of the UiControlButton in the collection.</returns>
		public int Add(string key)
		{
			return Add(new UiControlButton( key ));
		}

		/// <summary>
		/// Adds a UiControlButton of the assigned button type to the collection.
		/// </summary>
		/// <param name="buttonType">The specified button type for this UiControlButton</param>
		/// <returns>Return an integer that specifies the position of the UiControlButton in the collection.</returns>
		public int Add(ControlButtonType buttonType)
		{
			return Add(new UiControlButton(string.Empty, buttonType , ButtonAlignment.Right));
		}

		/// <summary>
		/// Adds a UiControlButton that contains the assigned key, button type and alignment to the collection.
		/// </summary>
		/// <param name="key">The specified key for this UiControlButton.</param>
		/// <param name="buttonType">The specified button type for this UiControlButton.</param>
		/// <param name="buttonAlignment">The specified alignment for this UiControlButton.</param>
		/// <returns>Return an integer that specifies the position of the UiControlButton in the collection.</returns>
		public int Add(string key, ControlButtonType buttonType, ButtonAlignment buttonAlignment)
		{
			return Add(new UiControlButton(key, buttonType, buttonAlignment));
		}

		/// <summary>
		/// Adds a UiControlButton that contains the assigned key, button type, alignment and shortcut key to the collection.
		/// </summary>
		/// <param name="key">The specified key for this UiControlButton.</param>
		/// <param name="buttonType">The specified button type for this UiControlButton.</param>
		/// <param name="buttonAlignment">The specified alignment for this UiControlButton.</param>
		/// <param name="shortcutKey">The specified shortcut key for this UiControlButton.</param>
		/// <returns>Return an integer that specifies the position of the UiControlButton in the collection.</returns>
		public int Add(string key, ControlButtonType buttonType, ButtonAlignment buttonAlignment, System.Windows.Forms.Keys shortcutKey)
		{
			return Add(new UiControlButton(key, buttonType, buttonAlignment, 0, shortcutKey, System.Windows.Forms.Cursors.Default ));
		}

		/// <summary>
		/// Adds the specified array of UiControlButtons to the collection.
		/// </summary>
		/// <param name="value">An array of type UiControlButton that contains the UiControlButtons to add</param>
		public void AddRange(UiControlButton[] value)
		{
			// Buttons are added one by one, so a duplicate key partway through throws and leaves
			// the earlier buttons already added.
			for (int item = 0; item < value.Length; item++)
			{
				this.Add(value[item]);
			}
		}

		/// <summary>
		/// Adds the specified UiControlButtonCollection to the collection.
		/// </summary>
		/// <param name="value">A UiControlButtonCollection that contains the UiControlButtons to add</param>
		public void AddRange(UiControlButtonCollection value)
		{
			// Each button passes through Add, so it gets a new index and this collection's
			// handlers while still belonging to the source collection.
			for (int item = 0; item < value.Count; item++)
			{
				this.Add(value[item]);
			}
		}
		
		/// <summary>
		/// Checks if the specified UiControlButton exists in the collection.
		/// </summary>
		/// <param name="value">The specified object the method is cheking for in the collection.</param>
		/// <returns>Returns a boolean indicating that the specified object exists or not.</returns>
		public bool Contains(UiControlButton value) 
		{ 
			return List.Contains(value); 
		}
		
		/// <summary>
		/// Copies the UiControlButtons of the collection to an array.
		/// </summary>
		/// <param name="array"></param>
		/// <param name="index"></param>
		public void CopyTo(UiControlButton[] array, int index)
		{
			((ICollection)List).CopyTo(array, index);
		}

		/// <summary>
		/// Finds the specified UiControlButton in the collection.
		/// </summary>
		/// <param name="value">The UiControlButton value to find in the collection.</param>    
		/// <returns>Returns an integer specifying the position of the specified UiControlButton in the collection.</returns>		
		public int IndexOf(UiControlButton value) 
		{ 
			return List.IndexOf(value); 
		}
		
		/// <summary>
		/// Inserts a UiControlButton at the specified index into the collection.
		/// </summary>
		/// <param name="index">The index to insert the UiControlButton at.</param>
		/// <param name="value">The UiControlButton to store in the collection.</param>
		public void Insert(int index, UiControlButton value) 
		{ 
			string key = value.Key;
			if (key.Length > 0 && this[key] != null)
			{
				//Throw an error - cannot add duplicate Keys.
				ControlStringsProvider mh = new ControlStringsProvider();
				string sErrText = mh.GetLocalizedString("ERROR_GENERAL_KEYEXIST");
				throw new Exception(sErrText.Replace("@@@",key));
			}
			List.Insert(index, value);
			value.ValueChanged += new EventHandler(ButtonStateChanged);
			value.ItemChanged += new System.EventHandler(this.ItemChanged);
			// Inserting shifts the buttons after index, so all positions are renumbered to match
			// their list order.
			this.SetRecordInfo();
			OnCollectionChanged();
		}

		/// <summary>
		/// Returns an enumerator to use to iterate through the UiControlButtons in the collection.
		/// </summary>
		public new ControlButtonEnumerator GetEnumerator()
		{
			return new ControlButtonEnumerator(this);
		}

		/// <summary>
		/// Removes the specified UiControlButton from the collection.
		/// </summary>
		/// <param name="value">The UiControlButton to remove.</param>
		public void Remove(UiControlButton value) 
		{ 
			List.Remove(value); 
			// Removing closes the gap, so the remaining buttons are renumbered from 0.
			this.SetRecordInfo();
			OnCollectionChanged();
		}


		/// <summary>
		/// Removes the UiControlButton at the specified index from the collection.
		/// </summary>
		/// <param name="index">The index of the UiControlButton to remove.</param>
		public new void RemoveAt(int index) 
		{ 
			base.RemoveAt(index); 
			this.SetRecordInfo();
			OnCollectionChanged();
		}

		/// <summary>
		/// Removes all UiControlButtons in the collection.
		/// </summary>
		public new void Clear() 
		{ 
			// Nothing is left to renumber after a clear, so only the change is reported.
			base.Clear(); 
			OnCollectionChanged();
		}

		/// <summary>
		/// The indexer that returns an UiControlButton.
		/// </summary>
		/// <returns>Return an UiControlButton at the specified index.</returns>
		[DescriptionAttribute("Represents the entry at the specified index of the UiControlButton")] 
		public UiControlButton this[int index]
		{
			get 
			{
				// An index outside 0..Count-1 throws here before the list is touched.
				if (index < 0 || index >= Count) 
					throw new IndexOutOfRangeException();
				return ((UiControlButton)List[index]); 
			}
		}

		/// <summary>
		/// The indexer that returns an UiControlButton.
		/// </summary>
		/// <param name="buttonKey">The specified button key.</param>
		/// <returns>Return the UiControlButton with the specified key.</returns>
		[DescriptionAttribute("Represents the entry with the specified key of the UiControlButton")] 
		public UiControlButton this[string buttonKey]
		{
			get 
			{
				ControlButtonEnumerator etr = this.GetEnumerator();
				while (etr.MoveNext()) 
				{
					UiControlButton item = etr.Current;
					// The first button with a matching key is returned. A non-empty key is unique
					// because Add rejects duplicates.
					if (item.Key == buttonKey) 
						return item;
				}
				
				// When no button has the key the result is null rather than an exception.
				return null;
			}
		}

		#endregion
		#region Event stuff

		#region Event member variables

		private EventHandler eventCollectionChanged;


		#endregion
		#region Public events
		

		/// <summary>
		/// Occurs when the contents of the collection have changed.
		/// </summary>
		[DescriptionAttribute("Occurs when the UiControlButtonCollection changes.")]
		internal event EventHandler CollectionChanged
		{
			add
			{
				eventCollectionChanged += value;
			}
			remove
			{
				eventCollectionChanged -= value;
			}
		}
		#endregion

		/// <summary>
		/// This lets other classes in the assembly raise CollectionChanged when a change happens
		/// that the collection cannot detect itself.
		/// </summary>
		internal void NotifyCollectionChanged()
		{
			OnCollectionChanged();
		}

		#endregion
		#region Internal and Private methods


		/// <summary>
		/// Raises the CollectionChanged event.
		/// </summary>
		[DescriptionAttribute("Raises the CollectionChanged event.")]
		private void OnCollectionChanged()
		{
			// This is a no-op when nothing is subscribed.
			if ( eventCollectionChanged != null )
			{
				eventCollectionChanged( this, EventArgs.Empty );
			}
		}

		private void ItemChanged(object sender, System.EventArgs e)
		{
			OnCollectionChanged();
		}

		/// <summary>
		/// Value changes that are not a radio button being turned on raise no CollectionChanged
		/// from here.
		/// </summary>
		private void ButtonStateChanged(object sender, System.EventArgs e)
		{
			UiControlButton b = (UiControlButton)sender;
			bool bChanged = false;

			// When one of a set is checked, uncheck all the others
			if (b.ButtonType == ControlButtonType.RadioButton &&
				b.Value != 0)
			{
				ControlButtonEnumerator etr = this.GetEnumerator();
				while (etr.MoveNext()) 
				{
					UiControlButton cbi = etr.Current;
					if (cbi.ButtonType == ControlButtonType.RadioButton &&
						cbi != b)
					{
						// Clearing another radio button can raise its ValueChanged again, which
						// re-enters this handler. That call sees Value 0 and does nothing, so the
						// handlers cannot loop.
						cbi.Value = 0;
						// This is set for every other radio button found, even one that was
						// already 0, so any second radio button in the collection causes a
						// notification.
						bChanged = true;
					}
				}
			}

			if (bChanged) 
				OnCollectionChanged();
		}

		private void SetRecordInfo()
		{
			int i = 0;
			ControlButtonEnumerator etr = this.GetEnumerator();
			while (etr.MoveNext()) 
			{
				UiControlButton cbi = etr.Current;
				cbi.SetIndex(i);
				i++;
			}
		}
		
		#endregion

		#region ISerializable interface.

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// This stamps the assembly name on the stream, so deserialization looks for the type
			// in SharpUI.Input.
			info.AssemblyName = "SharpUI.Input";

			for (int i = 0; i < this.Count; i++)
			{
				// The invariant culture keeps the entry names the same on every machine. Buttons
				// are written in list order, so the rebuilt collection keeps the same positions.
				info.AddValue(i.ToString(CultureInfo.InvariantCulture), this[i]);
			}
		}

		#endregion
		#region Internal IEnumerator classes

		/// <summary>
		/// The ControlButtonEnumerator.
		/// </summary>
		public class ControlButtonEnumerator : IEnumerator
		{
			#region Construction

			public ControlButtonEnumerator(UiControlButtonCollection mappings) 
			{
				_Collection = mappings;
				// _Collection is typed as IEnumerable, so this calls the list enumerator from
				// CollectionBase and not the collection's own GetEnumerator, which would build
				// another ControlButtonEnumerator and recurse without end.
				_Enumerator = _Collection.GetEnumerator();
			}

			#endregion

			#region IEnumerator interface.
			
			/// <summary>
			/// Typed access, so loops over the collection need no cast.
			/// </summary>
			public UiControlButton Current
			{
				get { return (UiControlButton)_Enumerator.Current; }
			}
			
			object IEnumerator.Current
			{
				get { return _Enumerator.Current; }
			}
			
			public bool MoveNext()
			{
				return _Enumerator.MoveNext();
			}
			
			bool IEnumerator.MoveNext()
			{
				return _Enumerator.MoveNext();
			}
			
			public void Reset()
			{
				_Enumerator.Reset();
			}
			
			void IEnumerator.Reset()
			{
				_Enumerator.Reset();
			}
			#endregion
			
			#region Member variables.
		
			private IEnumerator _Enumerator = null;
			private IEnumerable _Collection = null;
			#endregion
		}


		#endregion
	}
}
