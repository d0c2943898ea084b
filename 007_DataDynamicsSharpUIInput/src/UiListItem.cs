/*
 * Defines a list-box item and a collection that serves items either from its own array or from a
 * bound data source. UiListItemCollection forwards every call to one IItemStore. ArrayItemStore
 * holds UiListItem objects. DataBoundItemStore instead builds a new item from a CurrencyManager
 * row on each read and keeps check marks as row indices. Setting DataSource or BindingManager
 * swaps the store, and where the collection has subscribed, it re-raises the store's
 * CollectionChanged events. For binding, CurrencyManager is assigned apart from BindingManager,
 * and only the former feeds Count and GetItem.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using System.Globalization;
using System.Collections;
using System.Reflection;
using System.Windows.Forms;
using System.Security.Permissions;
using System.Runtime.Serialization;

using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{	
	/// <summary>
	/// Represents an item in a <see cref="UiListBox"/>.
	/// </summary>    
	[
	Description("The UiListItem represents an item in a UiListBox control."),
	Localizable(true),
	TypeConverter(typeof(UiListItemConverter)),
	Serializable
	]
	public class UiListItem
	{
		/// <summary>
		/// The subscribers, the accessible object and the image list belong to the list the item
		/// is shown in and are not serialized; a deserialized item has none of them.
		/// </summary>
		[NonSerialized]
		private EventHandler onItemChecked;
		/// <summary>
		/// Returned by the Image getter only when no in-range image list entry exists.
		/// </summary>
		private Image image;
		[NonSerialized]
		[Browsable(false)]
		internal int sourceIndex=-1;
		private string text = String.Empty;
		private object itemData = null;
		[NonSerialized]
		private bool isChecked=false;
		[NonSerialized]
		private AccessibleObject accessibleObject;
		/// <summary>
		/// -1 means no image list entry is used.
		/// </summary>
		private int imageIndex=-1;
		[NonSerialized]
		private ImageList imageList=null;

		public UiListItem()
		{
		}

		public UiListItem(string text)
		{
			this.Text = text;
		}

		public UiListItem(string text,object itemData)
		{
			this.Text = text;
			this.ItemData = itemData;
		}

		public UiListItem(string text,object itemData,Image picture)
		{
			this.Text = text;
			this.ItemData = itemData;
			this.Image = picture;
		}

		public UiListItem(string text,object itemData,int imageIndex)
		{
			this.Text = text;
			this.ItemData = itemData;
			this.ImageIndex = imageIndex;
		}
		
		
		
		
		
		/// <summary>
		/// Accepts null; ToString then returns null as well.
		/// </summary>
		[
		Description("The text of the item."),
		Localizable(true)
		]
		public string Text
		{
			get
			{
				return text;
			}
			set
			{
				text = value;
			}
		}
		/// <summary>
		/// A data object to store information about the item
		/// </summary>
		[
		Browsable(false),
		Localizable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Description("An object that contains data to associate with the item.")
		]
		public object ItemData
		{
			get
			{
				return itemData;
			}
			set
			{
				itemData = value;
			}
		}
		/// <summary>
		/// Gets or sets the value indicating whether the item has been checked.
		/// </summary>
		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		internal bool Checked
		{
			get
			{
				return isChecked;
			}
			set
			{
				// The old value is kept so ItemChecked fires only on a real change; setting true
				// twice raises the event once.
				bool oldIsChecked=isChecked;
				isChecked = value;
				if(oldIsChecked!=isChecked)
					OnItemChecked(new EventArgs());
			}
		}


		/// <summary>
		/// Gets or sets the image displayed on this item.
		/// </summary>
		[
		Description("Gets or sets the image displayed on this item."),
		Localizable(false)
		]
		public Image Image
		{
			get
			{
				// An in-range image list entry wins over the Image field. With 3 images, index 2
				// returns the third, while index 3 or -1 falls through to the field.
				if (imageList != null && 
					imageIndex > -1 && 
					imageIndex < imageList.Images.Count)
					return imageList.Images[imageIndex];

				return image;
			}
			set
			{
				// Setting this leaves ImageIndex as it is, so with a valid list index the getter
				// still returns the list image.
				image = value;
			}
		}



		/// <summary>
		/// Gets or sets the index of the image displayed on this item.
		/// </summary>
		[
		TypeConverter(typeof(UiImageIndexTypeConverter)),
		Description("The index of the image that is displayed for the item."),
		Editor(typeof(UiImageIndexEditor), typeof(UITypeEditor)),
		DefaultValue(-1)
		]
		public int ImageIndex
		{
			get
			{
				return imageIndex;
			}
			set
			{
				imageIndex = value;
			}
		}

		/// <summary>
		/// Gets or sets the ImageList control from which this item gets it's images.
		/// </summary>
		[
		Browsable(false),
		Category("Appearance"),
		Description("The image list to get images to display in the ListBox."),
		DefaultValue(null),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public ImageList ImageList
		{
			get
			{
				return imageList;
			}
			set
			{
				imageList = value;
			}
		}
		
		
		public event EventHandler ItemChecked
		{
			add
			{
				onItemChecked += value;
			}
			remove
			{
				onItemChecked -= value;
			}
		}
		protected virtual void OnItemChecked(EventArgs e)
		{
			if(onItemChecked!=null)
				onItemChecked(this,e);
		}
		public override string ToString()
		{
			return text;
		}

		internal AccessibleObject GetAccessibilityObject(UiListBox listBox)
		{
			// Built once and cached; later calls return the first object even if a different
			// listBox is passed.
			if (accessibleObject == null)
			{
				accessibleObject = new ListItemAccessibleObject(this, listBox);
			}
			return accessibleObject;
		}


	}
	
	/// <summary>
	/// Encapsulates a collection of <see cref="UiListItem"></see> for the UiListBox control..
	/// </summary>
	[
	DefaultEvent("CollectionChanged"), 
	Serializable,
	Description("The UiComboBoxStyles represents the collection of items in a UiListBox control.")
	] 
	public sealed partial class UiListItemCollection : IList,ICollection ,IEnumerable,ISerializable
	{
		/// <summary>
		/// All of the collection's behaviour sits behind this contract, so swapping the store
		/// changes every member at once.
		/// </summary>
		private interface IItemStore
		{
			UiListItem GetItem(int index);
			int Add(UiListItem value);
			bool Contains(UiListItem value);
			int IndexOf(UiListItem value);
			void Insert(int index, UiListItem value);
			int Count {get;}

			void Clear();
			void Remove(UiListItem value);
			void RemoveAt(int index);
			void Sort(SortOrder sortOrder);

			bool GetChecked(int index);
			void SetChecked(int index,bool value);

			object DataSource { get; set; }
			BindingMemberInfo DisplayMember { get; set; }
			BindingMemberInfo ValueMember { get; set; }
			BindingMemberInfo ImageMember { get; set; }
			BindingManagerBase BindingManager { get; set; }
			CurrencyManager CurrencyManager { get; set; }

			event UiListItemCollectionChangedEventHandler CollectionChanged;
		}

		#region DataBoundItemStore

		private partial class DataBoundItemStore : IItemStore
		{
			/// <summary>
			/// This store keeps no items; each read builds one from the current row list, and only
			/// check marks are held here.
			/// </summary>
			private object dataSource;
			private BindingManagerBase bindingManagerBase;
			private IBindingList bindingList;
			// No member named: an empty field, as the framework's reads an unset one (Mono's
			// reads it as null).
			private BindingMemberInfo displayMember = new BindingMemberInfo(string.Empty);
			private BindingMemberInfo valueMember = new BindingMemberInfo(string.Empty);
			private BindingMemberInfo imageMember = new BindingMemberInfo(string.Empty);
			private CurrencyManager currencyManager;

			public event UiListItemCollectionChangedEventHandler CollectionChanged;
			private void OnCollectionChanged(UiListItemCollectionChangedEventArgs e)
			{
				if( CollectionChanged != null)
					CollectionChanged(this, e);
			}

			public UiListItem GetItem(int index)
			{
				try
				{
					// Without a currency manager there are no rows, and null is returned.
					if(currencyManager!=null)
					{
						IList list=currencyManager.List;

						UiListItem item=null;
						PropertyDescriptor textDescriptor=null;
						PropertyDescriptor valueDescriptor=null;

						// The display member is looked up ignoring case. When no property matches,
						// the row object itself becomes the text source below.
						textDescriptor = currencyManager.GetItemProperties().Find(displayMember.BindingField, true);
						// The value member is only looked up when a name is set, so an empty name
						// leaves ItemData null.
						if (valueMember.BindingField.Length != 0)
							valueDescriptor = currencyManager.GetItemProperties().Find(valueMember.BindingField, true);

						if (textDescriptor != null)
						{
							object propertyValue = textDescriptor.GetValue(list[index]);
							// A null property value gives empty text rather than null.
							string itemValue = (propertyValue == null) ? string.Empty : propertyValue.ToString();

							if (valueDescriptor != null)
								item=new UiListItem(itemValue,valueDescriptor.GetValue(list[index]));
							else
								item=new UiListItem(itemValue);
						}
						else
						{
							object propertyValue = list[index];
							// A row that is itself an Image becomes an item with empty text and
							// that image.
							if (propertyValue is System.Drawing.Image)
								item=new UiListItem(string.Empty,null, (System.Drawing.Image)propertyValue);
							else
							{
								// A null row gives null text here, unlike the empty string used
								// for a null property above.
								string itemValue = (propertyValue == null) ? null : propertyValue.ToString();
                                item = new UiListItem(itemValue);
							}

						}

						if (item!=null)
						{
							// Check state comes from the store's index set, because each call
							// builds a new UiListItem with no memory of earlier ones.
							item.Checked=itemsChecked.Contains(index);
							item.sourceIndex=index;
							// An image member, when named and found, overrides any image set
							// above; values that are not an Image are ignored.
							if (imageMember.BindingField.Length != 0)
							{
								PropertyDescriptor imageDescriptor=null;
								imageDescriptor = currencyManager.GetItemProperties().Find(imageMember.BindingField, true);
								if(imageDescriptor!=null)
								{
									object propertyValue = imageDescriptor.GetValue(list[index]);
									if (propertyValue is System.Drawing.Image)
										item.Image=(Image)propertyValue;

								}
							}
						}

						return item;
					}
					return null;
				}
				catch (Exception ex)
				{
					throw ex;
				}
			}
			public int Add(UiListItem value)
			{
				// Rows come only from the source: nothing is stored and -1 is returned.
				return -1;
			}

			public bool Contains(UiListItem value)
			{
				// Items are rebuilt on every read, so no object handed in is held here; false is
				// returned.
				return false;
			}
            
			public int IndexOf(UiListItem value)
			{
				// Relies on the row index stamped by GetItem; an item not built by this store
				// gives -1.
				return value.sourceIndex;
			}

			public void Insert(int index, UiListItem value)
			{
				// Adding rows through the list is refused with a localized message.
				ControlStringsProvider strings=new ControlStringsProvider();
				throw new Exception(strings.GetLocalizedString("ERROR_DATABINDING_CANNOTADDITEM"));
			}

			public int Count
			{
				get
				{
					if(currencyManager!=null)
						return currencyManager.List.Count;
					else
						return 0;
				}
			}

			/// <summary>
			/// Rows belong to the source, so clear, remove and sort leave it untouched.
			/// </summary>
			public void Clear()
			{

			}
            
			public void Remove(UiListItem value)
			{
			}

			public void RemoveAt(int index)
			{
			}

			public void Sort(SortOrder sortOrder)
			{
			}

			public bool GetChecked(int index)
			{
				// Check marks are stored as boxed row indices in itemsChecked.
				return itemsChecked.Contains(index);
			}

			/// <summary>
			/// The index is added or removed only on a change, so the set never holds duplicates.
			/// </summary>
			public void SetChecked(int index,bool value)
			{
				if(itemsChecked.Contains(index))
				{
					if(value==false)
						itemsChecked.Remove(index);
				}
				else
				{
					if(value==true)
						itemsChecked.Add(index);
				}

			}

			public object DataSource 
			{
				get
				{
					return dataSource;
				}
				set
				{
					// The Disposed handler moves from the old component to the new one, so only
					// the current source can empty the store.
					if(dataSource!=null && dataSource is IComponent)
					{
						((IComponent)dataSource).Disposed -= new EventHandler(DataSource_Disposed);
					}

					dataSource = value;

					if (dataSource is IComponent)
					{
						((IComponent)dataSource).Disposed += new EventHandler(DataSource_Disposed);
					}
				}
			}
			/// <summary>
			/// A disposed source leaves the store empty: the source, its managers and the check
			/// marks are dropped, and the list is reset.
			/// </summary>
			private void DataSource_Disposed(object sender, EventArgs e)
			{
				DataSource = null;
				bindingManagerBase = null;
				currencyManager = null;
				if (bindingList != null)
					bindingList.ListChanged -= new ListChangedEventHandler(BindingList_ListChanged);
				bindingList = null;
				itemsChecked = new ArrayList();
				OnCollectionChanged(new UiListItemCollectionChangedEventArgs(UiCollectionChangedAction.Reset, -1));
			}

			public BindingMemberInfo DisplayMember
			{
				get{return displayMember;}
				set
				{
					if(displayMember.Equals(value))
						return;
					displayMember=value;
				}
			}
			public BindingMemberInfo ValueMember
			{
				get{return valueMember;}
				set{valueMember=value;}
			}
			public BindingMemberInfo ImageMember
			{
				get{return imageMember;}
				set{imageMember=value;}
			}
			public BindingManagerBase BindingManager
			{
				get{return bindingManagerBase;}
				set
				{
					try
					{
						// Only the manager is stored here; the currencyManager field read by
						// GetItem and Count is set through the CurrencyManager property.
						bindingManagerBase=value;

						CurrencyManager currencyManager=bindingManagerBase as CurrencyManager;
						if(currencyManager!=null)
						{
							IList list=currencyManager.List;

							// Only an IBindingList reports row changes. For other lists the check
							// marks are not shifted when rows come and go.
							if (list is IBindingList)
							{
								this.bindingList=(IBindingList)list;
								if(bindingList!=null)
								{
									bindingList.ListChanged+=new ListChangedEventHandler(BindingList_ListChanged);
								}
							}
							else
								bindingList=null;

						}
					}
					catch (Exception ex)
					{
						throw ex;
					}
				}
			}
			public CurrencyManager CurrencyManager
			{
				get
				{
					return currencyManager;
				}
				set{currencyManager=value;}
			}
			

			private void BindingList_ListChanged(object sender, ListChangedEventArgs e)
			{
				switch(e.ListChangedType)
				{
					// Removes the deleted row first, then moves each higher index down by one.
					// With checked {2, 5} and row 3 deleted, the set becomes {2, 4}. A deleted
					// row's index comes in NewIndex; OldIndex is -1.
					case ListChangedType.ItemDeleted:
						if(itemsChecked.Contains(e.NewIndex))
							itemsChecked.Remove(e.NewIndex);

						// Decrement the values in the itemsChecked that are 
						// above the deleted index, as their index have moved.						
						for (int i = 0; i < itemsChecked.Count; i++)
						{							
							int itemChecked=(int)itemsChecked[i];
							if(e.NewIndex<itemChecked)
								itemsChecked[i]=itemChecked-1;
						}

						OnCollectionChanged(new UiListItemCollectionChangedEventArgs(UiCollectionChangedAction.Remove,e.NewIndex));
						break;
					// Indices at or above NewIndex are moved, so a checked row at exactly NewIndex
					// moves down with its row. With checked {2, 5} and a row added at 2, the set
					// becomes {3, 6}.
					case ListChangedType.ItemAdded:
						// Increment the values in the itemsChecked that are 
						// at or above the added index, as their index have moved.
						for (int i = 0; i < itemsChecked.Count; i++)
						{							
							int itemChecked=(int)itemsChecked[i];
							if(e.NewIndex<=itemChecked)
								itemsChecked[i]=itemChecked+1;
						}

						OnCollectionChanged(new UiListItemCollectionChangedEventArgs(UiCollectionChangedAction.Add,e.NewIndex));
						break;
					case ListChangedType.Reset:
						itemsChecked=new ArrayList();
						OnCollectionChanged(new UiListItemCollectionChangedEventArgs(UiCollectionChangedAction.Reset,-1));
						break;
					// Moves, property changes and other notices leave the check set as it is and
					// raise no event.
					default:
						break;
				}
                
			}
			/// <summary>
			/// Row indices of checked rows. Entries are shifted by ListChanged and dropped on a
			/// reset or when the source is disposed.
			/// </summary>
			private ArrayList itemsChecked=new ArrayList();
		}
		#endregion 

		#region ArrayItemStore
		/// <summary>
		/// Keeps the items in an ArrayList in insertion order until Sort reorders them.
		/// </summary>
		private class ArrayItemStore : IItemStore
		{
			/// <summary>
			/// Holds the UiListItem objects themselves; check state lives on each item.
			/// </summary>
			private ArrayList items = new ArrayList();

			public event UiListItemCollectionChangedEventHandler CollectionChanged;
			private void OnCollectionChanged(UiListItemCollectionChangedEventArgs e)
			{
				if( CollectionChanged != null)
					CollectionChanged(this, e);
			}

			public UiListItem GetItem(int index)
			{
				// Bounds are checked here, so a bad index throws IndexOutOfRangeException rather
				// than the ArrayList's own exception.
				if(index<0 || index >= items.Count)
					throw new System.IndexOutOfRangeException();
				return (UiListItem) items[index];
			}

			public int Add(UiListItem value)
			{
				if(value==null)
					throw new System.ArgumentNullException();
				try
				{
					// ArrayList.Add returns the new item's position, which equals the old Count.
					return items.Add(value);
				}
				catch (Exception ex)
				{
					throw ex;
				}
			}

			public bool Contains(UiListItem value)
			{
				// Matches by reference, as UiListItem overrides only ToString and not Equals.
				return items.Contains(value);
			}
            
			public int IndexOf(UiListItem value)
			{
				return items.IndexOf(value);
			}

			public void Insert(int index, UiListItem value)
			{
				items.Insert(index, value);
			}

			public int Count
			{
				get
				{
					return items.Count;
				}
			}

			public void Clear()
			{
				items.Clear();
			}
            
			public void Remove(UiListItem value)
			{
				items.Remove(value);
			}

			public void RemoveAt(int index)
			{
				items.RemoveAt(index);
			}

			public void Sort(SortOrder sortOrder)
			{
				// Comparison ignores case under the current culture; SortOrder.None leaves the
				// order unchanged.
				if(sortOrder==SortOrder.Ascending)
					items.Sort(new AscendingTextComparer());
				else if(sortOrder==SortOrder.Descending)
					items.Sort(new DescendingTextComparer());
			}

			public bool GetChecked(int index)
			{
				// Reads the flag on the stored item; an out-of-range index throws from the
				// ArrayList.
				UiListItem item=(UiListItem)items[index];
				return item.Checked;
			}
            
			public void SetChecked(int index,bool value)
			{
				UiListItem item=(UiListItem)items[index];
				item.Checked=value;
			}
            
			/// <summary>
			/// This store has no binding: the getters return null or an empty member, and the
			/// setters drop the value.
			/// </summary>
			public object DataSource {get{return null;}set{}}
			public BindingMemberInfo DisplayMember {get{return new System.Windows.Forms.BindingMemberInfo(string.Empty);}set{}}
			public BindingMemberInfo ValueMember {get{return new System.Windows.Forms.BindingMemberInfo(string.Empty);}set{}}
			public BindingMemberInfo ImageMember {get{return new System.Windows.Forms.BindingMemberInfo(string.Empty);}set{}}
			public BindingManagerBase BindingManager {get{return null;}set{}}
			public CurrencyManager CurrencyManager {get{return null;}set{}}
			
			internal class AscendingTextComparer:IComparer
			{
				public int Compare(object x, object y)
				{
					UiListItem listItemX=(UiListItem)x;
					UiListItem listItemY=(UiListItem)y;

					return string.Compare(listItemX.Text,listItemY.Text,true,CultureInfo.CurrentCulture);
				}
			}
			internal class DescendingTextComparer:IComparer
			{
				public int Compare(object x, object y)
				{
					UiListItem listItemX=(UiListItem)x;
					UiListItem listItemY=(UiListItem)y;

					// Negating the ascending result reverses the order.
					return string.Compare(listItemX.Text,listItemY.Text,true,CultureInfo.CurrentCulture)*-1;
				}
			}
		}
		#endregion

		/// <summary>
		/// The store in use. DataSource and BindingManager replace it, and every public member
		/// reads through it.
		/// </summary>
		private IItemStore itemProvider = null;

		#region Events
		
		[Description("Occurs when the Position of the bound item has changed.")]
		internal event EventHandler PositionChanged;
		
		[Description("Occurs when the bound value changes.")]
		internal event EventHandler CurrentChanged;
		
		[Description("Occurs when the UiListItemCollection changes.")]
		internal event UiListItemCollectionChangedEventHandler CollectionChanged;


		[Description("Raises the CollectionChanged event.")]
		internal void OnCollectionChanged(UiListItemCollectionChangedEventArgs e)
		{
			if (CollectionChanged != null)
				CollectionChanged(this, e);
		}
		/// <summary>
		/// Re-raises the store's event with the collection as sender.
		/// </summary>
		private void ItemProvider_CollectionChanged(object sender, UiListItemCollectionChangedEventArgs e)
		{
			OnCollectionChanged(e);
		}

		#endregion
		
		#region Constructor
		internal UiListItemCollection()
		{
			InitializeItemProvider();
		}

		/// <summary>
		/// Each serialized entry holds one item. Entries are added in enumeration order into a
		/// fresh array store, so a deserialized collection is not bound.
		/// </summary>
		private UiListItemCollection(SerializationInfo info, StreamingContext context)
		{
			InitializeItemProvider();
			try
			{
				SerializationEntry element;
				SerializationInfoEnumerator enumerator = info.GetEnumerator();
				while(enumerator.MoveNext()) {
					element = enumerator.Current;
					// Add raises CollectionChanged per item, but no handlers can be attached yet
					// inside the constructor.
					Add((UiListItem)element.Value);
				}

			}
			catch(Exception e) {
				throw e;
			}
			return;
		}
		#endregion

		private void InitializeItemProvider()
		{
			// Every collection starts with an empty array store whose change events are forwarded.
			itemProvider=new ArrayItemStore();
			itemProvider.CollectionChanged+=new UiListItemCollectionChangedEventHandler(ItemProvider_CollectionChanged);
		}

		#region Item Indexer
		public UiListItem this[int index] 
		{
			get 
			{
				return itemProvider.GetItem(index);
			}
			set
			{
			}
		}
		#endregion

		#region Add
		public int Add(UiListItem value)
		{
			if(value==null)
				throw new ArgumentNullException();

			try
			{
				// The store's index is passed through: ArrayItemStore gives the item's position,
				// DataBoundItemStore gives -1, and the event carries that value.
				int index=itemProvider.Add(value);
				OnCollectionChanged(new UiListItemCollectionChangedEventArgs(UiCollectionChangedAction.Add,index));
				return index;
			}
			catch (Exception)
			{
				throw;
			}
		}

		/// <summary>
		/// These overloads wrap their arguments in a new UiListItem and go through Add(UiListItem),
		/// so each one raises a single Add event.
		/// </summary>
		public int Add(string text)
		{
			int index=Add(new UiListItem(text));
			return index;
		}
		public int Add(object itemData,string text)
		{
			int index=Add(new UiListItem(text,itemData));
			return index;
		}
		public int Add(object itemData,string text,Image image)
		{
			int index=Add(new UiListItem(text,itemData,image));
			return index;
		}
		public int Add(object itemData,string text,int imageIndex)
		{
			int index=Add(new UiListItem(text,itemData,imageIndex));
			return index;
		}
		#endregion

		#region Add Range
		public void AddRange(UiListItem[] value) 
		{
			// Each element is added on its own, so n items raise n Add events. A null element
			// throws partway through, and the elements before it stay added.
			for (int i = 0; i < value.Length; i++) 
			{
				Add(value[i]);
			}
		}
		public void AddRange(string[] value) 
		{
			for (int i = 0; i < value.Length; i++) 
			{
				// Resolves to Add(string), which wraps each string in an item.
				Add(value[i]);
			}
		}
		public void AddRange(UiListItemCollection value) 
		{
			// Count is reread on each pass. For a bound source, the items added are the new copies
			// built by its indexer.
			for (int i = 0; i < value.Count; i++) 
			{
				Add(value[i]);
			}
		}
		#endregion

		#region Utility Functions
		public bool Contains(UiListItem value) 
		{
			return itemProvider.Contains(value);
		}
		#endregion

		#region CopyTo
		public void CopyTo(UiListItem[] array, int index) 
		{
			// index is the collection position copying starts from; the array is filled from its
			// lower bound. With Count 5, index 3 and a four-slot array, slots 0 and 1 get items 3
			// and 4, and the rest stay unchanged.
			int currIndex = index;
			if (array == null) 
			{
				return;
			}
			for (int i = array.GetLowerBound(0); i <= array.GetUpperBound(0); i++) 
			{
				// A negative start copies nothing.
				if (currIndex < 0)
					break;
				if (currIndex >= Count) 
				{
					return;
				}
				array.SetValue(itemProvider.GetItem(currIndex), i);
				currIndex++;
			}
		}
		#endregion

		#region IndexOf
		public int IndexOf(UiListItem value) 
		{
			return itemProvider.IndexOf(value);
		}
		#endregion

		#region Insert
		public void Insert(int index, UiListItem value) 
		{
			// The Add event carries the requested index. The bound store throws before any event
			// is raised.
			itemProvider.Insert(index, value);
			OnCollectionChanged(new UiListItemCollectionChangedEventArgs(UiCollectionChangedAction.Add,index));
		}
		#endregion

		#region Count
		public int Count 
		{
			get 
			{
				return itemProvider.Count;
			}
		}
		#endregion

		#region Clear
		public void Clear() 
		{
			itemProvider.Clear();
			OnCollectionChanged(new UiListItemCollectionChangedEventArgs(UiCollectionChangedAction.Clear,-1));
		}
		#endregion

		#region GetEnumerator
		private System.Collections.IEnumerator GetEnum() 
		{
			return new ItemEnumerator(itemProvider);
		}
		#endregion

		#region Remove
		public void Remove(UiListItem value) 
		{
			if (value == null) 
			{
				return;
			}
			// An item not found gives -1, which RemoveAt ignores.
			RemoveAt(itemProvider.IndexOf(value));
		}

		public void RemoveAt(int index) 
		{
			// Out-of-range indices return quietly with no event.
			if (index < 0 || index >= itemProvider.Count) 
			{
				return;
			}
			itemProvider.RemoveAt(index);
			OnCollectionChanged(new UiListItemCollectionChangedEventArgs(UiCollectionChangedAction.Remove,index));
		}
		#endregion

		#region Sort
		public void Sort(SortOrder sortOrder) 
		{
			// No CollectionChanged is raised after sorting.
			itemProvider.Sort(sortOrder);
		}
		#endregion





		#region DataBinding and Data Binding Methods
	
		#region Properties
		[Description("Gets or sets the data source for the list control."),
		Category("Data")]
		internal object DataSource 
		{
			get 
			{
				return itemProvider.DataSource;
			}
			set 
			{
				// Setting null on an unbound collection, or setting the same source again, changes
				// nothing.
				if(value==null && itemProvider.DataSource==null)
					return;

				if(itemProvider.DataSource!=null && itemProvider.DataSource.Equals(value))
					return;

				if(value==null)
				{
					// Clearing the source starts a fresh, empty array store; items held before
					// binding are not brought back.
					itemProvider=null;
					itemProvider=new ArrayItemStore();
					itemProvider.CollectionChanged+=new UiListItemCollectionChangedEventHandler(ItemProvider_CollectionChanged);
				}
				else if(!(itemProvider is DataBoundItemStore))
				{
					// Moving from the array store to a source drops the array's items. An existing
					// bound store is kept and only gets the new source.
					itemProvider=new DataBoundItemStore();
				}

				itemProvider.DataSource=value;

				OnPositionChanged(this, EventArgs.Empty);
			}
		}
		[Description("Gets or sets a string that specifies the property of the data source whose contents you want to display."),
		Category("Data")]
		internal BindingMemberInfo DisplayMember
		{
			get { return itemProvider.DisplayMember; }
			set
			{
				itemProvider.DisplayMember=value;
				OnPositionChanged(this, EventArgs.Empty);
			}
		}
		[Description("Gets or sets a string that specifies the property of the data source from which to draw the value."),
		Category("Data")]
		internal BindingMemberInfo ValueMember
		{
			get { return itemProvider.ValueMember; }
			set { itemProvider.ValueMember=value; }
		}
		[Description("Gets or sets a string that specifies the property of the data source from which to draw the image."),
		Category("Data")]
		internal BindingMemberInfo ImageMember
		{
			get { return itemProvider.ImageMember; }
			set { itemProvider.ImageMember=value; }
		}
		internal CurrencyManager CurrencyManager
		{
			get	{ return itemProvider.CurrencyManager;	}
			set { itemProvider.CurrencyManager=value; }
		}

		internal BindingManagerBase BindingManager
		{
			get { return itemProvider.BindingManager; }
			set 
			{ 
				// Reassigning the same manager returns early, so its handlers are not added twice.
				if(itemProvider.BindingManager==value)
					return;

				try
				{
					//backup the memberinfo.
					BindingMemberInfo tempDisplayMemberBackup=itemProvider.DisplayMember;
					BindingMemberInfo tempValueMemberBackup=itemProvider.ValueMember;

					if (!(itemProvider is DataBoundItemStore))
						itemProvider=new DataBoundItemStore();
					itemProvider.CollectionChanged+=new UiListItemCollectionChangedEventHandler(ItemProvider_CollectionChanged);
					//restore the memberinfo
					itemProvider.DisplayMember=tempDisplayMemberBackup;
					itemProvider.ValueMember=tempValueMemberBackup;

					// The list is subscribed inside the store's BindingManager, so the members have to be in
					// place before this call, because GetItem can run as soon as list events fire.
					itemProvider.BindingManager=value;
					if(itemProvider.BindingManager!=null)
					{
						// The manager's events are forwarded as the collection's CurrentChanged
						// and PositionChanged.
						itemProvider.BindingManager.CurrentChanged+=new EventHandler(CurrentChanged_EventHandler);
						itemProvider.BindingManager.PositionChanged+=new EventHandler(OnPositionChanged);
					}
				}
				catch (Exception ex)
				{
					throw ex;
				}
			}
		}
		#endregion

		private void CurrentChanged_EventHandler(object sender, EventArgs e)
		{
			if(CurrentChanged!=null)
				CurrentChanged(this, e);
		}
		/// <summary>
		/// Serves both as the manager's PositionChanged handler and as a direct call after
		/// DataSource or DisplayMember changes.
		/// </summary>
		private void OnPositionChanged(object sender, EventArgs e)
		{
			if (PositionChanged != null)
				PositionChanged(this, e);
		}

		/// <summary>
		/// An array store reads the item's own flag; a bound store checks its index set.
		/// </summary>
		internal bool IsItemChecked(int index)
		{
			return itemProvider.GetChecked(index);
		}

		internal void SetItemChecked(int index, bool value)
		{
			itemProvider.SetChecked(index,value);
		}

		internal UiListItem FindItemByText(string text)
		{
			foreach(UiListItem item in this)
			{
				// Matching ignores case by lowering both sides in the current culture. The first
				// match in enumeration order wins, and for a bound source that is a newly built
				// item.
				if(item.Text.ToLower(CultureInfo.CurrentCulture)==text.ToLower(CultureInfo.CurrentCulture))
					return item;
			}
			return null;
		}


		internal UiListItem FindItemByValue(object itemValue)
		{
			return null;
		}


		internal Size PictureSize
		{
			get
			{
				try
				{
					// Only the first item's image sizes the picture area; an empty list, or a
					// first item without an image, gives 0x0.
					if(this.Count==0 || this[0].Image==null)
						return new System.Drawing.Size(0,0);
					else
						return this[0].Image.Size;
				}
				catch (Exception ex)
				{
					throw ex;
				}
			}
		}

		#endregion

		#region FindString
		/// <summary>
		/// Wraps around: searches from startIndex+1 to the end, then from 0 back to startIndex.
		/// startIndex of -1 starts at item 0; a startIndex on the last item is moved to -1, so the
		/// search then begins at item 0 too. With Count 5 and startIndex 2, items 3, 4, 0, 1, 2
		/// are tried in that order.
		/// </summary>
		internal int FindString(string s, int startIndex, bool exact) 
		{
			if (startIndex== Count-1)
				startIndex=-1;

			// A startIndex past the last item, or an empty list, returns -1.
			if (s == null || startIndex < -1 || startIndex >= Count - 1) 
			{
				return -1;
			}
            
			bool found = false;
			// In prefix mode only the first s.Length characters are compared: s "ap" matches
			// "Apple", while "apples" does not match "Apple".
			int itemLength = s.Length;
			int curIndex = startIndex;
			do 
			{
				curIndex++;
				if (exact) 
				{
					found = string.Compare(s, this[curIndex].Text, true, CultureInfo.CurrentCulture) == 0;

				}
				else 
				{
					found = string.Compare(s, 0, this[curIndex].Text, 0, itemLength, true, CultureInfo.CurrentCulture) == 0;
				}
				if (found) 
				{
					return curIndex;
				}
				// Wrapping to -1 lets the next pass test item 0; the loop ends once the startIndex
				// item has been tried.
				if (curIndex == Count - 1)
					curIndex=-1;
            
			} while (curIndex != startIndex);
			return -1;
		}
		#endregion

		#region IEnumerable, ICollection, IList and ISerializable Interface Implementations
		System.Collections.IEnumerator IEnumerable.GetEnumerator() 
		{
			return GetEnum();
		}
		int ICollection.Count 
		{
			get 
			{
				return Count;
			}
		}
		/// <summary>
		/// The collection offers no synchronization: IsSynchronized is false and SyncRoot is null.
		/// </summary>
		bool ICollection.IsSynchronized 
		{
			get 
			{
				return false;
			}
		}
		object ICollection.SyncRoot 
		{
			get 
			{
				return null;
			}
		}
		void ICollection.CopyTo(Array array, int index) 
		{
			// Arrays of any other element type are ignored without copying.
			if (array is UiListItem[]) 
			{
				CopyTo((UiListItem[])array, index);
			}
		}
		bool IList.IsFixedSize 
		{
			get 
			{
				return false;
			}
		}
		bool IList.IsReadOnly 
		{
			get 
			{
				return false;
			}
		}
		object IList.this[int index] 
		{
			get 
			{
				return this[index];
			}
			set 
			{
				try 
				{
					if(value is UiListItem)
						this[index] = (UiListItem)value;
				}
				catch(Exception ex) 
				{
					throw ex;
				}
			}
		}
		int IList.Add(object value) 
		{
			// A value that is not a UiListItem becomes null, and Add then throws
			// ArgumentNullException.
			Add(value as UiListItem);
			return -1;
		}
		void IList.Clear() 
		{
			Clear();
		}
		bool IList.Contains(object value) 
		{
			return Contains(value as UiListItem);
		}
		int IList.IndexOf(object value) 
		{
			return IndexOf(value as UiListItem);
		}
		void IList.Insert(int index, object value) 
		{
			// Values of other types are ignored, and no event is raised.
			if (value is UiListItem)
				Insert(index, value as UiListItem);
		}
		void IList.Remove(object value) 
		{
			// Values that are not items become null, and Remove returns from null quietly.
			Remove(value as UiListItem);
		}
		void IList.RemoveAt(int index) 
		{
			RemoveAt(index);
		}
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context) 
		{
			try 
			{
				// The assembly name is recorded so the formatter can find this type when reading
				// the data back.
				info.AssemblyName = GetType().Assembly.FullName;
				for (int i = 0; i < Count; i++) 
				{
					// Each item is stored under its index written in invariant culture, as "0",
					// "1" and so on. For a bound source these are snapshots built by the indexer.
					info.AddValue(i.ToString(CultureInfo.InvariantCulture), this[i]);
				}
			}
			catch(Exception e) {
				throw e;
			}
		}
		#endregion

		#region Enumerator
	
		/// <summary>
		/// Represents a strongly typed enumerator.
		/// </summary>
		private class ItemEnumerator : IEnumerator 
		{
			/// <summary>
			/// Starts before the first item, so MoveNext must run before Current is read.
			/// </summary>
			private int currentIndex = -1;
			private IItemStore itemProvider;
        
			public ItemEnumerator(IItemStore itemProvider)
			{
				Rewind();
				this.itemProvider = itemProvider;
			}

			public UiListItem CurrentItem 
			{
				get {
					// Each read goes to the store, so a bound source yields a new item object on
					// every access.
					return itemProvider.GetItem(currentIndex);
				}
			}
        
			object IEnumerator.Current {
				get {
					return itemProvider.GetItem(currentIndex);
				}
			}
            
			public bool Advance() 
			{
				// Count is read on each move, so rows added or removed during enumeration change
				// where it stops.
				if (currentIndex < itemProvider.Count - 1) 
				{
					currentIndex++;
					return true;
				}
				return false;
			}
			bool IEnumerator.MoveNext() 
			{
				return Advance();
			}
            
			public void Rewind() 
			{
				currentIndex = -1;
			}
			void IEnumerator.Reset() 
			{
				Rewind();
			}
                
		}
		#endregion
            
	}





	#region Event Arguments and Delegates


	/// <summary>
	/// Provides data for the <see cref="UiListItemCollection.CollectionChanged"/> event.
	/// </summary>
	[
	Description("Provides data for the CollectionChanged event.")
	]
	public class UiListItemCollectionChangedEventArgs : EventArgs 
	{
		/// <summary>
		/// Reset and Clear events pass -1 here, since they name no single position.
		/// </summary>
		private int index = -1;
		private UiCollectionChangedAction action = UiCollectionChangedAction.None;
		
		
		public UiListItemCollectionChangedEventArgs(UiCollectionChangedAction action, int index) 
		{
			this.Action = action;
			this.Index = index;
		}

		public UiCollectionChangedAction Action 
		{
			get 
			{
				return action;
			}
			set 
			{
				action = value;
			}
		}
        
		public int Index 
		{
			get 
			{
				return index;
			}
			set 
			{
				index = value;
			}
		}
		
	}

	#endregion

}
