using System;
using System.Collections;
using System.Collections.Generic;

namespace Obmevel.Sparkle.Utils
{
    /// <summary>
    /// Growable array with explicit count; slots at or beyond Count keep stale items until
    /// overwritten.
    /// </summary>
    internal class Buffer<T> : IEnumerable<T>, IEnumerable
    {
        #region Field

        protected T[] _buffer;

        protected int _count;

        protected int _capacity;

        #endregion

        #region Constructor

        public Buffer() : this(10)
        {
        }

        public Buffer(int capacity)
        {
            _capacity = capacity;

            _buffer = new T[_capacity];
        }

        public Buffer(T[] buffer) : this(buffer, buffer.Length)
        {
        }

        /// <summary>
        /// Copies at most buffer.Length items; an empty source yields an empty buffer with capacity
        /// 10.
        /// </summary>
        public Buffer(T[] buffer, int length)
        {
            if (length > buffer.Length)
            {
                length = buffer.Length;
            }

            _capacity = length;
            if (_capacity > 0)
            {
                _buffer = new T[_capacity];

                _count = _capacity;
                System.Array.Copy(buffer, _buffer, _count);
            }
            else
            {
                _capacity = 10;

                _buffer = new T[_capacity];
            }
        }

        #endregion

        #region Property

        /// <summary>
        /// Gets the number of <see cref="T"/> contained in the <see cref="Buffer"/>
        /// </summary>
        public int Count
        {
            get { return _count; }
        }

        IEnumerator<T> IEnumerable<T>.GetEnumerator()
        {
            // Enumerates a snapshot of the array and count; items added later, or a grow during
            // iteration, are not seen.
            return new Enumerator(_buffer, _count);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return new Enumerator(_buffer, _count);
        }

        /// <summary>
        /// The indexer checks only the array bounds, not Count, so indices up to the capacity are
        /// accepted.
        /// </summary>
        public T this[int index]
        {
            get { return _buffer[index]; }
            set { _buffer[index] = value; }
        }

        #endregion

        #region Method

        /// <summary>
        /// Kepp the buffer data, grow the buffer capacity.
        /// </summary>
        /// <param name="size"></param>
        protected void Grow(int size)
        {
            _capacity = _capacity + size;

            var buffer = new T[_capacity];
            System.Array.Copy(_buffer, buffer, _count);

            _buffer = buffer;
        }

        /// <summary>
        /// Kepp the buffer data, grow the buffer capacity to double of current capacity.
        /// </summary>
        protected void Grow()
        {
            // A capacity of 0 would stay 0 when doubled, so it restarts at 10.
            if (_capacity == 0)
            {
                _capacity = 10;
            }
            else
            {
                _capacity = _capacity << 1;
            }

            var buffer = new T[_capacity];
            System.Array.Copy(_buffer, buffer, _count);

            _buffer = buffer;
        }

        /// <summary>
        /// Returns the backing array itself, including unused slots past Count.
        /// </summary>
        public T[] GetBuffer()
        {
            return _buffer;
        }

        /// <summary>
        /// Adds an item to the end of the <see cref="Buffer"/>
        /// </summary>
        /// <param name="item">
        /// The item being appended.
        /// </param>
        public void Add(T item)
        {
            if (_count >= _capacity)
            {
                Grow();
            }

            _buffer[_count] = item;
            _count++;
        }

        /// <summary>
        /// Inserts an item at specified index in the <see cref="Buffer"/>
        /// </summary>
        /// <param name="index"></param>
        /// <param name="item">
        /// The item being inserted.
        /// </param>
        public void Insert(int index, T item)
        {
            // An out-of-range index is silently ignored; index == Count appends.
            if (index >= 0 && index <= _count)
            {
                if (_count >= _capacity)
                {
                    Grow();
                }

                System.Array.Copy(_buffer, index, _buffer, index + 1, _count - index);
                _buffer[index] = item;

                _count++;
            }
        }

        /// <summary>
        /// Removes the item at specified index from the <see cref="Buffer"/>
        /// </summary>
        /// <param name="index"></param>
        public void Remove(int index)
        {
            if (index >= 0 && index < _count)
            {
                System.Array.Copy(_buffer, index + 1, _buffer, index, _count - index - 1);

                _count--;
            }
        }

        /// <summary>
        /// Removes a range of items, starting from the specified index, from the <see cref="Buffer"/>
        /// </summary>
        /// <param name="index"></param>
        /// <param name="cnt"></param>
        public void Remove(int index, int cnt)
        {
            // A count running past the end is clipped: index 3, cnt 10 on 5 items removes 2.
            if (cnt > 0 && index >= 0 && index < _count)
            {
                if (index + cnt > _count)
                {
                    cnt = _count - index;
                }

                System.Array.Copy(_buffer, index + cnt, _buffer, index, _count - index - cnt);

                _count -= cnt;
            }
        }

        /// <summary>
        /// Reverses a range of items, starting from the specified index, from the <see cref="Buffer"/>
        /// </summary>
        /// <param name="index"></param>
        /// <param name="cnt"></param>
        public void Invert(int index, int cnt)
        {
            if (cnt > 0 && index >= 0 && index < _count)
            {
                if (index + cnt > _count)
                {
                    cnt = _count - index;
                }

                System.Array.Reverse(_buffer, index, cnt);
            }
        }

        /// <summary>
        /// Shrink the capacity of <see cref="Buffer"/> to fit the count of items.
        /// </summary>
        public void Shrink()
        {
            if (_count < _capacity)
            {
                // With no items this leaves capacity 0; the next Add then grows to 10.
                var buffer = new T[_count];
                System.Array.Copy(_buffer, buffer, _count);

                _buffer = buffer;
                _capacity = _count;
            }

            return;
        }

        /// <summary>
        /// Empties the <see cref="Buffer"/>.
        /// </summary>
        public void Clear()
        {
            _count = 0;
        }

        /// <summary>
        /// Sets the number of items allowed in the <see cref="Buffer"/>.
        /// </summary>
        /// <param name="length">The new count to set.</param>
        public void SetLength(int length)
        {
            // Only shrinks the count; a larger length is ignored.
            if (length <= _count)
            {
                _count = length;
            }
        }

        #endregion

        #region Nested Type

        private class Enumerator : IEnumerator<T>
        {
            #region Field

            private T[] _buffer;

            private int _count;

            private int _index;

            #endregion

            #region Constructor

            public Enumerator(T[] buffer, int count)
            {
                _buffer = buffer;
                _count = count;
                _index = -1;
            }

            #endregion

            #region Property

            T IEnumerator<T>.Current
            {
                get { return _buffer[_index]; }
            }

            object IEnumerator.Current
            {
                get { return _buffer[_index]; }
            }

            #endregion

            #region Method

            public void Dispose()
            {
                _buffer = null;
            }

            public void Reset()
            {
                _index = -1;
            }

            public bool MoveNext()
            {
                _index++;

                if (_index < _count)
                {
                    return true;
                }

                return false;
            }

            #endregion
        }

        #endregion
    }
}
