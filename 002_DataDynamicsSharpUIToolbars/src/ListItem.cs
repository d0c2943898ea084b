/*
 * Holds the text and image of one list entry with a dirty flag, and the collection of such
 * entries. Changing Text or Image, or loading from XML, sets IsDirty; Tag does not, and only
 * outside code clears the flag. The collection turns CollectionBase's hooks into CollectionChanged
 * after every change and ItemRemoved for each entry that leaves, including the one an indexer set
 * replaces.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Xml;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// One entry of a ListTool or ListCommand: its text and image. Tag holds the tool that shows
	/// the item; IsDirty marks an item whose tool must be made again.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class ListItem
	{
		private string text = string.Empty;
		private Image image;
		private object tag;
		/// <summary>
		/// Starts true, because a new item has no tool made for it yet.
		/// </summary>
		private bool isDirty = true;

		public ListItem()
		{
		}

		public ListItem(string text, Image image)
		{
			this.text = text;
			this.image = image;
		}

		[DefaultValue("")]
		public string Text
		{
			get { return text; }
			set
			{
				text = value;
				isDirty = true;
			}
		}

		[DefaultValue(null)]
		public Image Image
		{
			get { return image; }
			set
			{
				image = value;
				isDirty = true;
			}
		}

		[Browsable(false)]
		public object Tag
		{
			get { return tag; }
			set { tag = value; }
		}

		internal bool IsDirty
		{
			get { return isDirty; }
			set { isDirty = value; }
		}

		internal void LoadXml(XmlElement elm)
		{
			ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Text", ref text);
			string imageText = null;
			// The image is replaced only when the element has an Image attribute; otherwise the
			// current image stays.
			if (ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Image", ref imageText))
			{
				image = ImageSerializer.LoadTransparentImage(imageText);
			}
			isDirty = true;
		}

		internal void SaveXml(XmlElement elm, XmlDocument layoutDoc)
		{
			ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Text", text);
			// A null image writes no attribute, so loading the element back keeps whatever image
			// the item has at that time.
			if (image != null)
			{
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Image", ImageSerializer.EncodeImageHex(image));
			}
		}

		public override string ToString()
		{
			// Controls that display the item as an object show its text.
			return text;
		}
	}

	/// <summary>
	/// The items of a ListTool or ListCommand. Every change raises CollectionChanged, and a
	/// removed item is also handed to ItemRemoved, so its tool goes with it.
	/// </summary>
	public class ListItemCollection : CollectionBase
	{
		internal event EventHandler CollectionChanged;
		internal event InternalBandEventHandler ItemRemoved;

		public ListItem this[int index]
		{
			get { return (ListItem)List[index]; }
			set { List[index] = value; }
		}

		public int Add(ListItem item)
		{
			return List.Add(item);
		}

		/// <summary>
		/// Each item is added on its own, so adding three items raises CollectionChanged three
		/// times.
		/// </summary>
		public void AddRange(ListItem[] items)
		{
			foreach (ListItem item in items)
			{
				List.Add(item);
			}
		}

		public void Insert(int index, ListItem item)
		{
			List.Insert(index, item);
		}

		public void Remove(ListItem item)
		{
			List.Remove(item);
		}

		public bool Contains(ListItem item)
		{
			return List.Contains(item);
		}

		public int IndexOf(ListItem item)
		{
			return List.IndexOf(item);
		}

		public ListItem[] ToArray()
		{
			ListItem[] items = new ListItem[Count];
			InnerList.CopyTo(items);
			return items;
		}

		protected override void OnClear()
		{
			// Runs before the list is emptied, while InnerList still holds every item, so each
			// item gets ItemRemoved; CollectionChanged then fires once from OnClearComplete.
			foreach (ListItem item in InnerList)
			{
				OnItemRemoved(item);
			}
		}

		protected override void OnClearComplete()
		{
			OnCollectionChanged();
		}

		protected override void OnInsertComplete(int index, object value)
		{
			OnCollectionChanged();
		}

		protected override void OnRemoveComplete(int index, object value)
		{
			OnItemRemoved((ListItem)value);
			OnCollectionChanged();
		}

		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			// Replacing an entry counts as removing the old one, so its tool goes too; the new
			// entry raises no event of its own.
			OnItemRemoved((ListItem)oldValue);
			OnCollectionChanged();
		}

		private void OnItemRemoved(ListItem item)
		{
			if (ItemRemoved != null)
			{
				ItemRemoved(this, new ListItemEventArgs(item));
			}
		}

		private void OnCollectionChanged()
		{
			if (CollectionChanged != null)
			{
				CollectionChanged(this, EventArgs.Empty);
			}
		}
	}
}
