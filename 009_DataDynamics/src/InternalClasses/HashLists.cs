/*
 * Typed collections used in this namespace. StringIntHash wraps a Hashtable so that keys are
 * strings and values are ints. Its public members take typed arguments, and its explicit
 * IDictionary members cast object arguments and then forward to them. StringIntHashEnumerator
 * walks the wrapped table through the internal InnerHash property and casts each key and value
 * back to its type. IntVector is a growable int array that tracks its used length separately from
 * its allocated capacity and doubles the capacity as it grows.
 */
using System;
using System.Collections;

namespace DataDynamics.InternalClasses
{
	#region class StringIntHash
	public class StringIntHash : IDictionary, ICloneable 
	{
		/// <summary>
		/// The only storage. Every member reads or writes this table, and the copy, clone and
		/// synchronized factories each replace it.
		/// </summary>
		private Hashtable _hash;

		#region constructors
		public StringIntHash() 
		{
			_hash = new Hashtable();
		}
		
		public StringIntHash(int capacity)
		{
			_hash = new Hashtable(capacity);
		}
		#endregion

		public StringIntHash(StringIntHash original)
		{
			_hash = new Hashtable(original._hash);
		}

		/// <summary>
		/// Passes 1.0 as the load factor, the densest packing Hashtable accepts.
		/// </summary>
		public StringIntHash(IDictionary dictionary) : this(dictionary, 1.0f)
		{
		}
		public StringIntHash(IDictionary dictionary, float loadFactor)
		{
			_hash = new Hashtable(dictionary, loadFactor);
		}
		public StringIntHash(IHashCodeProvider codeProvider, IComparer comparer)
		{
			_hash = new Hashtable(codeProvider, comparer);
		}
		
		public StringIntHash(int capacity, int loadFactor)
		{
			_hash = new Hashtable(capacity, loadFactor);
		}
		public StringIntHash(IDictionary dictionary, IHashCodeProvider codeProvider, IComparer comparer)
			: this(dictionary, 1.0f, codeProvider, comparer)
		{
		}
		public StringIntHash(int capacity, IHashCodeProvider codeProvider, IComparer comparer)
			: this(capacity, 1.0f, codeProvider, comparer)
		{
		}
		public StringIntHash(IDictionary dictionary, float loadFactor, IHashCodeProvider codeProvider, IComparer comparer)
		{
			_hash = new Hashtable(dictionary, loadFactor, codeProvider, comparer);
		}
		public StringIntHash(int capacity, float loadFactor, IHashCodeProvider codeProvider, IComparer comparer)
		{
			_hash = new Hashtable(capacity, loadFactor, codeProvider, comparer);
		}
		
		public IDictionaryEnumerator GetEnumerator()
		{
			return new StringIntHashEnumerator(this);
		}
		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}
		
		public void Remove(string key)
		{
			_hash.Remove(key);
		}
		void IDictionary.Remove(object key)
		{
			// The explicit interface members cast their arguments, so a non-string key throws
			// InvalidCastException instead of being stored.
			Remove((string)key);
		}
		
		public bool Contains(string key)
		{
			return _hash.Contains(key);
		}
		bool IDictionary.Contains(object key)
		{
			return Contains((string)key);
		}
		
		public void Clear()
		{
			_hash.Clear();
		}
		
		public void Add(string key, int value)
		{
			_hash.Add(key,value);
		}
		void IDictionary.Add(object key, object value)
		{
			// A value that is not a boxed int fails this cast before anything is added.
			Add((string)key, (int)value);
		}
		
		
		public bool IsReadOnly
		{
			get { return _hash.IsReadOnly; }
		}

		public int this[string key]
		{
			get
			{
				// For a missing key the table returns null, and unboxing null to int throws
				// NullReferenceException instead of returning zero.
				return (int)_hash[key];
			}
			set
			{
				_hash[key] = value;
			}
		}

		object IDictionary.this[object key]
		{
			get
			{
				return this[(string)key];
			}
			set
			{
				this[(string)key] = (int)value;
			}
		}

		public ICollection Values
		{
			get 
			{
				return _hash.Values; 
			}
		}

		public ICollection Keys
		{
			get 
			{
				return _hash.Keys; 
			}
		}

		public bool IsFixedSize
		{
			get { return _hash.IsFixedSize; }
		}

		public void CopyTo(Array array, int index)
		{
			_hash.CopyTo (array, index);
		}

		public bool IsSynchronized
		{
			get { return _hash.IsSynchronized; }
		}

		public int Count
		{
			get { return _hash.Count; }
		}

		public object SyncRoot
		{
			get { return _hash.SyncRoot; }
		}

		/// <summary>
		/// The new wrapper gets a shallow copy of the table. Since keys are strings and values are
		/// boxed ints, later changes to either wrapper do not show in the other.
		/// </summary>
		public StringIntHash Clone()
		{
			StringIntHash s = new StringIntHash();
			s._hash = (Hashtable)_hash.Clone();
			return s;
		}

		object ICloneable.Clone()
		{
			return Clone();
		}

		public bool ContainsKey(string key)
		{
			return _hash.ContainsKey(key);
		}

		public bool ContainsValue(int value)
		{
			return _hash.ContainsValue(value);
		}

		/// <summary>
		/// The returned wrapper holds a thread-safe view of nonSync's own table. Both objects
		/// therefore share the same entries, and writes through either are visible in the other.
		/// </summary>
		public static StringIntHash Synchronized(StringIntHash nonSync)
		{
			StringIntHash s = new StringIntHash();
			s._hash = Hashtable.Synchronized(nonSync._hash);
			return s;
		}

		/// <summary>
		/// Exposes the raw table to the enumerator so it can iterate without copying the entries.
		/// </summary>
		internal Hashtable InnerHash
		{
			get { return _hash; }
		}
	}
	#endregion
	
	#region class StringIntHashEnumerator
	/// <summary>
	/// Forwards every call to the wrapped table's enumerator. The typed Key and Value cast each
	/// entry, while Entry and Current return the untyped DictionaryEntry.
	/// </summary>
	public class StringIntHashEnumerator: IDictionaryEnumerator
	{
		private IDictionaryEnumerator _enumerator;

		internal StringIntHashEnumerator(StringIntHash enumerable)
		{
			_enumerator = enumerable.InnerHash.GetEnumerator();
		}
		
		public string Key
		{
			get { return (string)_enumerator.Key; }
		}
		object IDictionaryEnumerator.Key
		{
			get { return this.Key; }
		}
		public int Value
		{
			get { return (int)_enumerator.Value; }
		}

		object IDictionaryEnumerator.Value
		{
			get { return this.Value; }
		}
		
		public DictionaryEntry Entry
		{
			get { return _enumerator.Entry; }
		}
		
		public void Reset()
		{
			_enumerator.Reset();
		}
		public bool MoveNext()
		{
			return _enumerator.MoveNext();
		}
		
		public object Current
		{
			get { return _enumerator.Current; }
		}
	}
	#endregion

	#region class IntVector
	/// <summary>
	/// _size counts the stored elements and _capacity is the length allocated in _data. Only the
	/// indices from 0 to _size - 1 are readable.
	/// </summary>
	public class IntVector
	{
		#region Constants
		const int DefaultCapacity = 16;
		#endregion

		#region Variables
		int[] _data;
		int _capacity = 0;
		int _size = 0;
		#endregion

		#region Constructors
		public IntVector()
		{
			_data = new int[16];
			_capacity = 16;
		}

		public IntVector(int capacity)
		{
			_data = new int[capacity];
			_capacity = capacity;
		}
		#endregion
		
		#region Count
		public int Count
		{
			get {return _size;}
		}
		#endregion

		#region Indexer
		/// <summary>
		/// Bounds are checked against _size, not the array length, so slots that are allocated but
		/// unused stay unreachable.
		/// </summary>
		public int this[int index] 
		{
			get 
			{
				CheckIndex(index);
				return _data[index];
			}
			set 
			{
				CheckIndex(index);
				_data[index] = value;
			}
		}
		#endregion

		#region Add
		/// <summary>
		/// Returns the index the value was written to, which is the count before the add. For
		/// example, adding to an empty vector returns 0.
		/// </summary>
		public int Add(int val) 
		{
			if(_capacity <= _size)
				SetMinimumCapacity(_size+1);
			_data[_size] = val;
			return _size++;
		}
		#endregion
		
		#region Clear
		public void Clear()
		{
			_data = new int[16];
			_capacity = 16;
			_size = 0;
		}
		#endregion

		#region Capacity
		/// <summary>
		/// Setting a value below the element count is raised to that count, so stored elements are
		/// never dropped. For example, with 5 elements, setting 2 gives a capacity of 5.
		/// </summary>
		public int Capacity 
		{
			get { return _capacity;}
			set 
			{
				// never shrink below size
				if(value < _size) 
					value = _size;

				if(value != _capacity) 
				{
					if(value > 0) 
					{
						// Copies only the elements in use. Slots past _size in the new array start
						// at zero.
						int minlen = _size <= value ? _size : value;

						int [] data = new int[value];
						Array.Copy(_data, data, minlen);
						_data = data;
					} 
					else 
					{
						_data = new int[DefaultCapacity];
					}
					_capacity = value;
				}
			}
		}
		#endregion

		#region AddRange
		/// <summary>
		/// Grows once to fit both ranges and then block-copies them. For example, with 10 elements,
		/// capacity 16 and 20 more, max is 30, SetMinimumCapacity makes the capacity 32, and the
		/// method returns 30.
		/// </summary>
		public int AddRange(IntVector x) 
		{
			int max = _size + x.Count;
			if(max >= _capacity)
				SetMinimumCapacity(max);
			Array.Copy(x._data, 0, this._data, _size, x.Count);
			_size += x.Count;
			return _size;
		}

		public int AddRange(int[] x) 
		{
			int max = _size + x.Length;
			if(max >= _capacity)
				SetMinimumCapacity(max);
			Array.Copy(x, 0, this._data, _size, x.Length);
			_size += x.Length;
			return _size;
		}
		#endregion

		#region Internal Methods
		/// <summary>
		/// Throws ArgumentOutOfRangeException for a negative index or one at or past the count.
		/// </summary>
		private void CheckIndex(int i)
		{
			if (i < 0 || i >= _size)                
				throw new ArgumentOutOfRangeException("Index was out of range. Must be non-negative and less than the size of the collection.", i, "Specified argument was out of the range of valid values.");
		}
		/// <summary>
		/// Sets the list size to at least 'min'.
		/// </summary>
		private void SetMinimumCapacity(int min) 
		{
			// Doubles from the current capacity until it reaches min. For example, capacity 16 and
			// min 17 give 32. A capacity of 0 stops the loop at once, and presize then becomes min
			// exactly.
			if(min > _capacity) 
			{
				int presize = _capacity;
				for(;presize<min && presize>0; presize*=2) ;
				if(presize < min)
					presize = min;
				this.Capacity = presize;
			}
		}
		#endregion
	}

	#endregion
}
