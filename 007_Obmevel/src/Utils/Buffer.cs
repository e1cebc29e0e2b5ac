/*
 * A growable, array-backed list of T. Items live in _buffer, only the first _count slots are
 * meaningful, and _capacity tracks the array length. Add and Insert double the array when it is
 * full. Remove and Invert shift or reverse ranges in place, while Clear and SetLength only lower
 * the count and release no slots. Enumerators capture the array reference and count at creation,
 * so items added afterwards are not visited.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Obmevel.Utils
{
  internal class Buffer<T> : IEnumerable<T>
  {
    protected T[] _buffer;
    protected int _count;
    protected int _capacity;

    /// <summary>
    /// Starts with room for 10 items and a count of 0.
    /// </summary>
    public Buffer() : this(10) { }

    public Buffer(int capacity)
    {
      _capacity = capacity;
      _buffer = new T[_capacity];
    }

    public Buffer(T[] buffer) : this(buffer, buffer.Length) { }

    /// <summary>
    /// Copies at most length items, so length is clamped to the source size. For example, a
    /// 5-element array with length 3 gives Count 3 and capacity 3. A length of 0 or less gives an
    /// empty buffer with 10 slots instead of a zero-length array.
    /// </summary>
    public Buffer(T[] buffer, int length)
    {
      if (length > buffer.Length) length = buffer.Length;
      _capacity = length;
      if (_capacity > 0)
      {
        _buffer = new T[_capacity];
        _count = _capacity;
        Array.Copy(buffer, _buffer, _count);
      }
      else
      {
        _capacity = 10;
        _buffer = new T[_capacity];
      }
    }

    public int Count { get { return _count; } }

    IEnumerator<T> IEnumerable<T>.GetEnumerator()
    {
      return new Enumerator(_buffer, _count);
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      return new Enumerator(_buffer, _count);
    }

    public T this[int index]
    {
      get { return _buffer[index]; }
      set { _buffer[index] = value; }
    }

    /// <summary>
    /// Returns the backing array itself, which may be longer than Count, so callers must read only
    /// the first Count slots. The next Grow or Shrink replaces the array, so a reference held from
    /// here no longer sees later changes.
    /// </summary>
    public T[] GetBuffer()
    {
      return _buffer;
    }

    /// <summary>
    /// Adds a fixed number of slots rather than doubling, and keeps the first _count items.
    /// </summary>
    protected void Grow(int size)
    {
      _capacity += size;
      T[] buffer = new T[_capacity];
      Array.Copy(_buffer, buffer, _count);
      _buffer = buffer;
    }

    /// <summary>
    /// Doubles the capacity, so 10 becomes 20. A capacity of 0, which Shrink leaves on an empty
    /// buffer, restarts at 10 because doubling 0 would never make room.
    /// </summary>
    protected void Grow()
    {
      if (_capacity == 0)
      {
        _capacity = 10;
      }
      else
      {
        _capacity = _capacity << 1;
      }
      T[] buffer = new T[_capacity];
      Array.Copy(_buffer, buffer, _count);
      _buffer = buffer;
    }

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
    /// An index equal to Count appends. Indexes outside 0..Count are silently ignored.
    /// </summary>
    public void Insert(int index, T item)
    {
      if (index >= 0 && index <= _count)
      {
        if (_count >= _capacity)
        {
          Grow();
        }
        // Growth runs first so that there is a free slot at the end. The tail then shifts right by
        // one: with Count 3 and index 1, items 1..2 move to 2..3.
        Array.Copy(_buffer, index, _buffer, index + 1, _count - index);
        _buffer[index] = item;
        _count++;
      }
    }

    public void Remove(int index)
    {
      if (index >= 0 && index < _count)
      {
        Array.Copy(_buffer, index + 1, _buffer, index, _count - index - 1);
        _count--;
      }
    }

    /// <summary>
    /// Clamps cnt to the items that exist after index. With Count 5, Remove(3, 4) removes only
    /// items 3 and 4 and leaves Count 3.
    /// </summary>
    public void Remove(int index, int cnt)
    {
      if (cnt > 0 && index >= 0 && index < _count)
      {
        if (index + cnt > _count) cnt = _count - index;
        Array.Copy(_buffer, index + cnt, _buffer, index, _count - index - cnt);
        _count -= cnt;
      }
    }

    /// <summary>
    /// Reverses the order of a range in place, clamping cnt the same way Remove does.
    /// </summary>
    public void Invert(int index, int cnt)
    {
      if (cnt > 0 && index >= 0 && index < _count)
      {
        if (index + cnt > _count) cnt = _count - index;
        Array.Reverse(_buffer, index, cnt);
      }
    }

    /// <summary>
    /// Trims the array to exactly Count slots, so an empty buffer ends with a zero-length array and
    /// capacity 0.
    /// </summary>
    public void Shrink()
    {
      if (_count < _capacity)
      {
        T[] buffer = new T[_count];
        Array.Copy(_buffer, buffer, _count);
        _buffer = buffer;
        _capacity = _count;
      }
    }

    /// <summary>
    /// Only resets the count. Old slots keep their references until they are overwritten.
    /// </summary>
    public void Clear()
    {
      _count = 0;
    }

    /// <summary>
    /// Can only shorten the buffer. A length larger than Count is ignored.
    /// </summary>
    public void SetLength(int length)
    {
      if (length <= _count) _count = length;
    }

    private class Enumerator : IEnumerator<T>
    {
      private T[] _buffer;
      private int _count;
      private int _index;

      public Enumerator(T[] buffer, int count)
      {
        _buffer = buffer;
        _count = count;
        _index = -1;
      }

      T IEnumerator<T>.Current { get { return _buffer[_index]; } }

      object IEnumerator.Current { get { return _buffer[_index]; } }

      public void Dispose()
      {
        _buffer = null;
      }

      public void Reset()
      {
        _index = -1;
      }

      /// <summary>
      /// Advances first, because _index starts at -1 so that the first call lands on slot 0. It
      /// stops at the count captured at creation.
      /// </summary>
      public bool MoveNext()
      {
        _index++;
        if (_index < _count) return true;
        return false;
      }
    }
  }
}
