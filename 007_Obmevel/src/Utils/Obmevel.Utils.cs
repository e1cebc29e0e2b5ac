/*
 * A hash set of non-null objects using separate chaining: an array of buckets, sized once at
 * construction, holds singly linked Entry chains. An item's bucket is its hash code taken as
 * unsigned, modulo the capacity. Add, Remove and Contains all compute that same index and walk the
 * chain comparing with Equals, so an item whose hash or equality changes after insertion may no
 * longer be found. The bucket count never grows, so chains lengthen as the count rises. TextHelper
 * separately supplies a null-or-empty string test.
 */
using System;
using System.Collections;

namespace Obmevel.Utils
{
    public class HashSet
    {
        /// <summary>
        /// One node of a bucket chain; a null Next ends the chain.
        /// </summary>
        public class Entry
        {
            private Object _item;
            private Entry _next;

            public Entry() : this(null)
            {
            }

            public Entry(Object item)
            {
                _item = item;
            }

            public Object Item
            {
                get { return _item; }
                set { _item = value; }
            }

            public Entry Next
            {
                get { return _next; }
                set { _next = value; }
            }
        }

        private int _capacity;
        private Entry[] _buffer;
        /// <summary>
        /// Number of distinct items stored, changed only when Add appends a node or Remove unlinks
        /// one.
        /// </summary>
        private int _count;

        public HashSet() : this(10)
        {
        }

        public HashSet(int capacity)
        {
            // Zero buckets would make the modulo in every index computation divide by zero, so at
            // least one is required.
            if (capacity < 1)
            {
                throw new ArgumentOutOfRangeException("capacity", "[1, ...]");
            }
            _capacity = capacity;
            _buffer = new Entry[_capacity];
        }

        public int Count
        {
            get { return _count; }
        }

        // Items
        public ArrayList Items
        {
            get
            {
                // Builds a new list in bucket order and then chain order, so items come out
                // grouped by hash bucket rather than in insertion order.
                ArrayList list = new ArrayList(_count);
                for (int i = 0; i < _capacity; i++)
                {
                    Entry entry = _buffer[i];
                    if (entry != null)
                    {
                        list.Add(entry.Item);
                        entry = entry.Next;
                        while (entry != null)
                        {
                            list.Add(entry.Item);
                            entry = entry.Next;
                        }
                    }
                }
                return list;
            }
        }

        // Add
        public void Add(Object item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }
            // Casting to uint before the modulo keeps negative hash codes from giving a negative
            // index; for example, hash -1 becomes 4294967295, which with capacity 10 lands in
            // bucket 5.
            int idx = (int) ((uint) item.GetHashCode()%_capacity);
            Entry entry = _buffer[idx];
            if (entry == null) // первый в списке
            {
                _buffer[idx] = new Entry(item);
                _count++;
            }
            else
            {
                Entry prev = null;
                while (entry != null) // помещаем только если такого элемента в списке нет, т.к. пользуем HasSet
                {
                    if (item.Equals(entry.Item)) // уже есть такой
                    {
                        return;
                    }
                    prev = entry;
                    entry = entry.Next;
                }
                // The bucket was non-empty, so prev now holds the chain's last node and the new
                // item is appended at the tail.
                prev.Next = new Entry(item);
                _count++;
            }
        }

        // Remove
        public void Remove(Object item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }
            int idx = (int) ((uint) item.GetHashCode()%_capacity);
            Entry entry = _buffer[idx];
            if (entry == null) // не найден
            {
                return;
            }
            // проверяем
            Entry prev = null;
            Entry curr = entry;
            while (curr != null)
            {
                if (item.Equals(curr.Item))
                {
                    // When the match is the head, prev is still null, so the bucket slot itself is
                    // pointed at the following node instead.
                    if (curr != entry)
                    {
                        prev.Next = curr.Next;
                    }
                    else // первый
                    {
                        _buffer[idx] = entry.Next;
                    }
                    _count--;
                    return;
                }
                prev = curr;
                curr = curr.Next;
            }
        }

        // Clear
        public void Clear()
        {
            // The buffer and its capacity are kept; only the slots are emptied.
            if (_count > 0)
            {
                for (int i = 0; i < _capacity; i++)
                {
                    _buffer[i] = null;
                }
                _count = 0;
            }
        }

        // Contains
        public Boolean Contains(Object item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }
            int idx = (int) ((uint) item.GetHashCode()%_capacity);
            Entry entry = _buffer[idx];
            while (entry != null)
            {
                if (item.Equals(entry.Item))
                {
                    return true;
                }
                entry = entry.Next;
            }
            return false;
        }
    }

    class TextHelper
    {
        // IsNullOrEmpty
        public static Boolean IsNullOrEmpty(String s)
        {
            // Null is checked first so that Length is never read on a null reference.
            if (s == null || s.Length == 0)
            {
                return true;
            }
            return false;
        }
    }
}
