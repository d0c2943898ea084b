/*
 * Stores images in per-size ImageList objects and hands out integer ids that map to a position in
 * those lists. ImageCache keeps a sorted map from id to an ImageEntry struct holding the list
 * index, image index, size and reference count. AddImage finds or creates the list for the image's
 * size. ReleaseImage lowers the count, and on the last release removes the image and shifts the
 * stored indices of the other entries. ReplaceImage overwrites in place when the sizes match.
 * ImageListCollection and ImageEntryDictionary are typed wrappers over list and hashtable storage
 * for the same kinds of values.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Runtime.InteropServices;

using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Manages Wide images.
	/// </summary>
	internal class ImageListCollection : System.Collections.CollectionBase
	{
		public ImageListCollection()
		{
		}

		public ImageList this[int nIndex]
		{
			get
			{
				return (ImageList)List[nIndex];
			}
		}

		public bool ContainsImageList(ImageList value)
		{
			return(List.Contains(value));
		}

		public void CopyImageListsTo(ImageList[] values, int nIndex)
		{
			List.CopyTo(values, nIndex);
		}

		public int IndexOfImageList(ImageList value)
		{
			return(List.IndexOf(value));
		}

		public int AddImageList(ImageList value)
		{
			return(List.Add(value));
		}

		public void InsertImageList(int nIndex, ImageList value)
		{
			List.Insert(nIndex, value);
		}

		public void RemoveImageList(ImageList value)
		{
			List.Remove(value);
		}

		/// <summary>
		/// Looks up the list by the entry's ListIndex, then the image by its ImageIndex; returns
		/// null only when the slot at ListIndex holds null.
		/// </summary>
		public Image GetImage(ImageEntry imageIndex)
		{
			ImageList list = this[imageIndex.ListIndex];
			if(list!=null)
				return list.Images[imageIndex.ImageIndex];
			return null;
		}
	}

	/// <summary>
	/// Locates one cached image as a pair of positions: the ImageList within the cache's list of
	/// lists, and the image inside that ImageList.
	/// </summary>
	internal struct ImageEntry
	{
		internal int ImageIndex;
		internal int ListIndex;
		internal System.Drawing.Size ImageSize;
		/// <summary>
		/// Number of callers holding the id; the image is removed only when a release arrives while
		/// this is 1 or less.
		/// </summary>
		internal int RefCount;

		internal void DecrementImageIndex()
		{
			this.ImageIndex--;
		}

		internal void DecrementListIndex()
		{
			this.ListIndex--;
		}
	}

	internal class ImageEntryDictionary : System.Collections.DictionaryBase
	{
		internal void AddEntry(int key, ImageEntry value)
		{
			InnerHashtable.Add(key, value);
		}

		internal void RemoveEntry(int key)
		{
			InnerHashtable.Remove(key);
		}

		internal bool ContainsEntry(int key)
		{
			return InnerHashtable.Contains(key);
		}

		/// <summary>
		/// Because ImageEntry is a struct, the getter returns a copy, so changes must be written
		/// back through the setter.
		/// </summary>
		internal ImageEntry this[int id] 
		{
			get{ return (ImageEntry)InnerHashtable[id]; }
			set{ InnerHashtable[id] = value; }
		}
	}

	internal class ImageCache
	{
		const int INDEX_INVALID = -2;

		/// <summary>
		/// One ImageList per distinct image size; an entry's ListIndex is a position in this list.
		/// </summary>
		ArrayList m_ImageLists;

		/// <summary>
		/// Maps id to a boxed ImageEntry; kept sorted so ReleaseImage can walk and update entries
		/// by position with GetByIndex and SetByIndex.
		/// </summary>
		SortedList m_ImageMap;

		/// <summary>
		/// Ids start at 1001 and only increase, so an id is never handed out twice by AddImage.
		/// </summary>
		int m_nNextIndex = 1001;

		ArrayList m_CachedBitmaps;

		internal ImageCache()
		{
			m_ImageMap = new SortedList();
			m_ImageLists = new ArrayList();
		}

		internal Image this[int id] 
		{
			get
			{ 
				if (m_ImageMap.ContainsKey(id))
				{
					ImageEntry index = (ImageEntry)m_ImageMap[id];
					ImageList imageList = (ImageList)m_ImageLists[index.ListIndex];
					return imageList.Images[index.ImageIndex];
				}
				else
					return null;
			}
		}
		
		internal void IncrementRefCount(int id)
		{
			if (m_ImageMap.ContainsKey(id))
			{
				ImageEntry index = (ImageEntry)m_ImageMap[id];
				// The entry is a boxed struct copy, so the incremented count must be stored back
				// into the map.
				index.RefCount++;
				m_ImageMap[id] = index;
			}
			return;
		}

		/// <summary>
		/// Returns -1 for a null image; otherwise a new id with a reference count of 1.
		/// </summary>
		internal int AddImage(Image image)
		{
			if (image == null)
				return -1;

			ImageEntry index;
			
			index.ImageIndex = -1;
			index.ListIndex = -1;
			index.ImageSize = System.Drawing.Size.Empty;
			index.RefCount = 0;

			// Reuses the list whose ImageSize equals the image size, so each list only holds
			// images of one size.
			ImageList bestList = FindBestImageList(image.Size);

			if (bestList == null)
			{
				bestList = new ImageList();
				bestList.TransparentColor = System.Drawing.Color.Transparent;
				bestList.ColorDepth = ColorDepth.Depth32Bit;
				bestList.ImageSize = image.Size;

				index.ListIndex = m_ImageLists.Add(bestList);
			}
			else
				index.ListIndex = m_ImageLists.IndexOf(bestList);

			bestList.Images.Add(image);
			// The image was appended, so its index is the last one; for example a 16x16 list that
			// held 3 images gives ImageIndex 3.
			index.ImageIndex = bestList.Images.Count - 1;
			index.ImageSize = bestList.ImageSize;
			index.RefCount = 1;

			m_ImageMap.Add(m_nNextIndex, index);

			return m_nNextIndex++;
		}

		/// <summary>
		/// With a count above 1 only the count drops; otherwise the image is removed and disposed,
		/// and the other entries are renumbered to match the shortened lists.
		/// </summary>
		internal void ReleaseImage(int id)
		{
			if (!m_ImageMap.ContainsKey(id))
				return;

			ImageEntry index = (ImageEntry)m_ImageMap[id];

			if (index.RefCount > 1)
			{
				index.RefCount--;
				m_ImageMap[id] = index;
				return;
			}

			//find real ImageList
			ImageEntry otherIndex;
			ImageList imageListContainsImage = null;
			if (index.ListIndex < m_ImageLists.Count)
			{
				imageListContainsImage = (ImageList)m_ImageLists[index.ListIndex];
			}
			else
				return;
			
			//find real image
			Image imageRemoved = null;
			if (index.ImageIndex < imageListContainsImage.Images.Count)
			{
				try
				{
					imageRemoved = imageListContainsImage.Images[index.ImageIndex];
					imageListContainsImage.Images.RemoveAt(index.ImageIndex);
				}
				catch(ExternalException)
				{
					return;
				}
				finally
				{
					// Runs even when RemoveAt throws ExternalException, so the id leaves the map
					// in both cases.
					m_ImageMap.Remove(id);
				}
			}
			else 
				return;

			if (imageRemoved != null)
				imageRemoved.Dispose();


			int nCount = m_ImageMap.Count; //before adjusting, record original counting

			// If the list still has images, entries after the removed one in that list shift down
			// by one; if it is now empty, the list itself is removed and entries in later lists
			// shift their ListIndex down.
			bool exists = imageListContainsImage.Images.Count > 0;

			if (!exists)
			{
				if (index.ListIndex < m_ImageLists.Count)
					m_ImageLists.RemoveAt(index.ListIndex);

			}

			for (int j = 0; j< nCount; j ++)
			{
				otherIndex = (ImageEntry) m_ImageMap.GetByIndex(j);
				if (exists)
				{
					// Example: removing image 1 from list 0 turns an entry at image 2 of list 0
					// into image 1.
					if(otherIndex.ListIndex == index.ListIndex)
						if ( otherIndex.ImageIndex > index.ImageIndex)
						{
							otherIndex.DecrementImageIndex();
							m_ImageMap.SetByIndex(j, otherIndex);
						}
				}
				else
				{
					if (otherIndex.ListIndex > index.ListIndex)
					{
						otherIndex.DecrementListIndex();
						m_ImageMap.SetByIndex(j, otherIndex);
					}
				}
			}
		}

		/// <summary>
		/// Store an image in the image manager under a designated id
		/// </summary>
		/// <param name="image"></param>
		/// <param name="id"></param>
		/// <returns>The id under which the image is stored: the given id
		/// when the image replaced one of the same size, otherwise a newly
		/// assigned id.
		/// </returns>
		internal int ReplaceImage(Image image, int id)
		{
			if (!m_ImageMap.ContainsKey(id))
				return AddImage(image);

			ImageEntry index = (ImageEntry)m_ImageMap[id];
			ImageList imageList;

			// A null image or one of a different size cannot reuse the slot, so it is released and
			// added again under a new id.
			if (image != null && image.Size.Equals(index.ImageSize))
			{
				//if the button with this id has the same image size as previous one
				imageList = (ImageList)m_ImageLists[index.ListIndex];
				if (imageList != null && index.ImageIndex >= 0 &&
					index.ImageIndex < imageList.Images.Count)
					imageList.Images[index.ImageIndex] = image;
				return id;
			}
			else 
			{
				ReleaseImage(id);
				return AddImage(image);
			}
		}

		internal void ClearImages()
		{
			// Disposes and drops every ImageList; entries in the id map are left as they are.
			foreach(ImageList list in m_ImageLists)
			{
				list.Dispose();
			}
			m_ImageLists.Clear();
		}

		private ImageList FindBestImageList(System.Drawing.Size size)
		{
			int nImageLists = m_ImageLists.Count;
			ImageList m_tempList;
			for (int i = 0; i< nImageLists; i ++)
			{
				m_tempList = (ImageList)m_ImageLists[i];
				if (m_tempList != null)
				{
					if (m_tempList.ImageSize.Equals(size))
						return m_tempList;
				}
			}
			return null;
		}
	}
}
