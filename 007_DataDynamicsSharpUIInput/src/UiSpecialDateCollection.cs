using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing.Design;
using System.Runtime.Serialization;
using System.Globalization;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// A date that is drawn with its own style in a calendar.
	/// </summary>
	[TypeConverter(typeof(UiSpecialDateConverter))]
	[Serializable]
	public class UiSpecialDate
	{
		public UiSpecialDate()
		{
		}
		/// <summary>
		/// The frequency defaults to Once and the style name to empty unless they are given.
		/// </summary>
		public UiSpecialDate(DateTime date)
		{
			Value = date;
		}

		public UiSpecialDate(DateTime date,SpecialDateFrequency frequency)
		{
			Value = date;
			SpecialDateFrequency = frequency;
		}

		public UiSpecialDate(DateTime date,SpecialDateFrequency frequency,string styleName)
		{
			Value = date;
			SpecialDateFrequency = frequency;
			StyleName = styleName;
		}
				
		DateTime m_date;
		[Description("")]
		public DateTime Value
		{
			get { return m_date; }
			set { m_date = value; }
		}

		string m_styleName = string.Empty;
		/// <summary>
		/// The name of the style object for the special date.
		/// </summary>
		[Description("The name of the style object for the special date.")]
		public string StyleName
		{
			get { return m_styleName; }
			set { m_styleName = value; }
		}
		
		SpecialDateFrequency m_frequency = SpecialDateFrequency.Once;
		[Description("")]
		[DefaultValue(SpecialDateFrequency.Once)]
		public SpecialDateFrequency SpecialDateFrequency
		{
			get { return m_frequency; }
			set { m_frequency = value; }
		}
		
		/// <summary>
		/// Uses the current culture's short date format, so the text differs between machines.
		/// </summary>
		public override string ToString()
		{
			return m_date.ToShortDateString();
		}
	}

	/// <summary>
	/// A collection of UiSpecialDate objects.
	/// </summary>
	[TypeConverter(typeof(UiSpecialDateCollectionConverter))]
	[Editor(typeof(UiSpecialDatesTypeEditor),typeof(UITypeEditor))]
	[Serializable]
	public sealed class UiSpecialDateCollection : CollectionBase, ISerializable
	{
		internal UiSpecialDateCollection()
		{
		}

		/// <summary>
		/// Each entry becomes one item in enumeration order. GetObjectData writes the entries keyed
		/// "0", "1" and so on. An entry that is not a UiSpecialDate throws an InvalidCastException.
		/// </summary>
		protected UiSpecialDateCollection(SerializationInfo info, StreamingContext context)
		{
			try
			{
				SerializationEntry se;			
				SerializationInfoEnumerator e = info.GetEnumerator();
				while(e.MoveNext())
				{
					se = e.Current;
					this.Add((UiSpecialDate)se.Value);
				}
			}
			catch(Exception e)
			{
				throw e;
			}			
		}

		public UiSpecialDate this[int index]
		{
			get
			{
				// The getter checks the range itself. The setter relies on the underlying list and
				// raises no CollectionChanged.
				if(index < 0 || index >= Count)
				{
					throw new IndexOutOfRangeException();
				}
				return (UiSpecialDate)List[index];
			}
			set { List[index] = value; }
		} 

		/// <summary>
		/// Places something in this Arraylist.
		/// </summary>
		public int Add(UiSpecialDate value)
		{
			int i = List.Add(value);
			OnCollectionChanged();
			return i;
		}
		/// <summary>
		/// Places something in this Arraylist.
		/// </summary>
		public int Add(object value)
		{
			// Anything other than a UiSpecialDate returns -1; nothing is added and no event is
			// raised.
			if(value is UiSpecialDate)return Add((UiSpecialDate)value);
			else return -1;
		}
		/// <summary>
		/// Places something in this Arraylist.
		/// </summary>
		public int Add(DateTime date)
		{
			return Add(new UiSpecialDate(date));
		}

		/// <summary>
		/// Places something in this Arraylist.
		/// </summary>
		public int Add(DateTime date,SpecialDateFrequency frequency)
		{
			return Add(new UiSpecialDate(date,frequency));
		}

		/// <summary>
		/// Places something in this Arraylist.
		/// </summary>
		public int Add(DateTime date,SpecialDateFrequency frequency,string styleName)
		{
			return Add(new UiSpecialDate(date,frequency,styleName));
		}

		/// <summary>
		/// CollectionChanged fires once per added item, not once per call. A null array or
		/// collection throws.
		/// </summary>
		public void AddRange(UiSpecialDate[] value)
		{
			for(int i = 0; i < value.Length; i++)
			{
				Add(value[i]);
			}
		}

		public void AddRange(UiSpecialDateCollection value)
		{
			for(int i = 0; i < value.Count; i++)
			{
				Add(value[i]);
			}
		}

		/// <summary>
		/// Determines whether a value is in the Arraylist.
		/// </summary>
		/// <param name="value">The value to locate.</param>
		public bool Contains(UiSpecialDate value)
		{
			return List.Contains(value);
		}
		
		/// <summary>
		/// Copies the entire Arraylist to a compatible one-dimensional Array, starting at the specified index of the target array.
		/// </summary>
		/// <param name="array">The one-dimensional Array that is the destination of the elements copied from Arraylist. The Array must have zero-based indexing.</param>
		/// <param name="index">The zero-based index in array at which copying begins.</param>
		public void CopyTo(UiSpecialDate[] array, int index)
		{
			((ICollection)List).CopyTo(array, index);
		}
		
		/// <summary>
		/// Gets the zero-based index of the first occurrence of a value in the Arraylist.
		/// </summary>
		/// <param name="value">The value to locate.</param>
		public int IndexOf(UiSpecialDate value)
		{
			return List.IndexOf(value);
		} 
		
		/// <summary>
		/// Inserts an element into the Arraylist at the specified index.
		/// </summary>
		/// <param name="index">The zero-based index at which value should be inserted.</param>
		/// <param name="value">The object to insert.</param>
		public void Insert(int index, UiSpecialDate value)
		{
			List.Insert(index,value);
			OnCollectionChanged();
		} 

		/// <summary>
		/// Returns an enumerator that can iterate through a collection.
		/// </summary>
		public SpecialDateEnumerator GetEnumerator()
		{
			return new SpecialDateEnumerator(this);
		}
		
		/// <summary>
		/// Removes the first occurrence of a specific object from an Arraylist.
		/// </summary>
		/// <param name="value">The object to remove.</param>
		public void Remove(UiSpecialDate value)
		{
			// CollectionChanged is raised even when the value was not in the list.
			List.Remove(value);
			OnCollectionChanged();
		}

		/// <summary>
		/// Removes all elements from the Arraylist.
		/// </summary>
		public new void Clear()
		{
			// This hides CollectionBase.Clear so that clearing also raises CollectionChanged.
			List.Clear();
			OnCollectionChanged();
		}

		internal event EventHandler CollectionChanged;

		/// <summary>
		/// Lets owning code raise the event after changing items in place, which the collection
		/// cannot detect.
		/// </summary>
		internal void NotifyCollectionChanged()
		{
			OnCollectionChanged();
		}

		private void OnCollectionChanged()
		{
			if(CollectionChanged != null)CollectionChanged(this,EventArgs.Empty);
		}

		#region ISerializable Members

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Fixes the assembly name recorded for the serialized collection.
			info.AssemblyName = GetType().Assembly.FullName;
			for(int i=0;i<Count;i++)
			{
				info.AddValue(i.ToString(CultureInfo.InvariantCulture),this[i]);
			}
		}

		#endregion

		/// <summary>
		/// Enumerates the UiSpecialDate objects of a UiSpecialDateCollection.
		/// </summary>
		public class SpecialDateEnumerator : IEnumerator
		{
			IEnumerator m_enumerator;
			IEnumerable m_collection;

			/// <summary>
			/// Wraps the list's own enumerator. Changing the collection while enumerating makes
			/// MoveNext throw.
			/// </summary>
			public SpecialDateEnumerator(UiSpecialDateCollection mappings){
				m_collection = mappings;
				m_enumerator = m_collection.GetEnumerator();
			}	

			/// <summary>
			/// Gets the current element in the enumeration.
			/// </summary>
			public UiSpecialDate Current
			{
				get
				{
					return (UiSpecialDate)m_enumerator.Current;
				}
			}
			

			#region Implementation of IEnumerator

			object IEnumerator.Current
			{
				get
				{
					return m_enumerator.Current;
				}
			}			

			public bool MoveNext()
			{
				return m_enumerator.MoveNext ();
			}

			bool IEnumerator.MoveNext()
			{
				return m_enumerator.MoveNext();
			}

			public void Reset()
			{
				m_enumerator.Reset ();
			}

			void IEnumerator.Reset()
			{
				m_enumerator.Reset ();
			}

			#endregion					
		} //end class
	}
}
