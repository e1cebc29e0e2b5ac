/*
 * Keeps a set of distinct items in a fixed array of buckets, each a singly linked chain of Entry
 * nodes. Add, Remove and Contains pick a bucket the same way, from the comparer's hash code modulo
 * the capacity, then walk that chain with the comparer's Equals. The bucket count never grows, so
 * chains get longer as items are added. Add and Remove keep Count in step, and Clear resets it.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Sparkle.Utils
{
	class HashSet<T>
	{
    public class Entry
    {
      public Entry() : this(default(T))
      {
      }

      public Entry(T item)
      {
        _item = item;
      }

      // properties

      #region Item

      /// <summary>
      /// Gets or sets entry item.
      /// </summary>
      public T Item
      {
        get
        {
          return _item;
        }
        set
        {
          _item = value;
        }
      }

      #endregion

      #region Next

      /// <summary>
      /// Gets or sets entry next.
      /// </summary>
      public Entry Next
      {
        get
        {
          return _next;
        }
        set
        {
          _next = value;
        }
      }

      #endregion

      // fields

      private T _item;
      private Entry _next;
    }

		public HashSet() : this(10, null)
		{
		}

		public HashSet(IEqualityComparer<T> comparer) : this(10, comparer)
		{
		}

		public HashSet(int capacity) : this(capacity, null)
		{
		}

		/// <summary>
		/// Capacity must be positive, because each bucket lookup divides by it. A null comparer
		/// falls back to the default equality comparer for T.
		/// </summary>
		public HashSet(int capacity, IEqualityComparer<T> comparer)
		{
			_capacity = capacity;
			_buffer = new Entry[_capacity];

      if (comparer != null)
			{
				_comparer = comparer;
      }
      else
			{
				_comparer = EqualityComparer<T>.Default;
			}
		}

		// properties

		public int Count
		{
			get
			{
				return _count;
			}
		}

		public IEqualityComparer<T> Comparer
		{
			get
			{
				return _comparer;
			}
		}

		/// <summary>
		/// Builds a new list on each call, in bucket order and then chain order, so the order
		/// follows hash values rather than insertion.
		/// </summary>
		public List<T> Items
		{
			get
			{
				List<T> items = new List<T>(_count);
				for (int index = 0; index < _capacity; index++)
				{
					Entry field = _buffer[index];
					if (field != null)
					{
						items.Add(field.Item);
						field = field.Next;
						while (field != null)
						{
							items.Add(field.Item);
							field = field.Next;
						}
					}
				}
				return items;
			}
		}

		// methods

		public void Add(T item)
		{
			// The cast to uint keeps negative hash codes in range: a hash of -7 becomes
			// 4294967289, which maps to bucket 9 when capacity is 10.
			int hash = (int)(((uint)_comparer.GetHashCode(item)) % _capacity);
			Entry field = _buffer[hash];
			if (field == null)
			{
				_buffer[hash] = new Entry(item);
				_count++;
				return;
			}
			Entry prev = null;
			while (field != null)
			{
				// An equal item already present ends the call with no change, so duplicates are
				// never stored or counted.
				if (_comparer.Equals(item, field.Item))
				{
					return;
				}
				prev = field;
				field = field.Next;
			}
			prev.Next = new Entry(item);
			_count++;
		}

		public void Remove(T item)
		{
			int hash = (int)(((uint)_comparer.GetHashCode(item)) % _capacity);
			Entry root = _buffer[hash];
			if (root == null)
			{
				return;
			}
			Entry prev = null;
			Entry field = root;
			while (field != null)
			{
				if (_comparer.Equals(item, field.Item))
				{
					// Removing a chain's head must update the bucket slot itself, because prev is
					// still null there.
					if (field != root)
					{
            prev.Next = field.Next;
          }
					else
					{
						_buffer[hash] = root.Next;
          }
					_count--;
					return;
				}
				prev = field;
				field = field.Next;
			}
		}

		public void Clear()
		{
			if (_count > 0)
			{
				for (int index = 0; index < _capacity; index++)
				{
					_buffer[index] = null;
				}
				_count = 0;
			}
		}

		public bool Contains(T item)
		{
			int hash = (int)(((uint)_comparer.GetHashCode(item)) % _capacity);
			Entry field = _buffer[hash];
			while (field != null)
			{
				if (_comparer.Equals(item, field.Item))
				{
					return true;
				}
				field = field.Next;
			}
			return false;
		}

		// fields

		private int _capacity;
		private Entry[] _buffer;
		private int _count;
		private IEqualityComparer<T> _comparer;
	}
}
