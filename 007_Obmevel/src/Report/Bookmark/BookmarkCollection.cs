namespace Obmevel.Report.Bookmark {

  using System;

  /// <summary>
  /// BookmarkCollection is container machine for Bookmark's instance
  /// </summary>
  public class BookmarkCollection : IBookmarkCollection {

    private IBookmark _owner;
    private IBookmark[] _buffer;
    private int _size;

    private int _capacity;
    private int _growCapacity;

    /// <summary>
    /// Initializes a new instance of the BookmarkCollection class
    /// </summary>
    public BookmarkCollection()
      : this(10) {
    }

    /// <summary>
    /// Initializes a new instance of the BookmarkCollection class
    /// </summary>
    /// <param name="capacity">Initial capacity</param>
    public BookmarkCollection(int capacity) {
      _owner = null;
      _capacity = capacity;
      // Zero means double the capacity on each Grow; a positive value grows by that fixed amount.
      _growCapacity = 0; // double
      _buffer = new IBookmark[capacity];
      _size = 0;
    }

    /// <summary>Owner</summary>
    public IBookmark Owner {
      get { return _owner; }
      set { _owner = value; }
    }

    /// <summary>Buffer</summary>
    public IBookmark[] Buffer {
      get { return _buffer; }
    }

    /// <summary>Size</summary>
    public int Size {
      get { return _size; }
    }

    /// <summary>Grow capacity</summary>
    public int GrowCapacity {
      get { return _growCapacity; }
      set { _growCapacity = value; }
    }

    /// <summary>
    /// Get(set) IBookmark instance by specified argument
    /// </summary>
    /// <param name="index">index</param>
    /// <returns>Instance of IBookmark interface</returns>
    public IBookmark this[int index] {
      // Reads are not checked against Size, so an index between Size and the capacity returns a
      // stale slot or null rather than throwing.
      get { return _buffer[index]; }
      set {
        // Assigning through the indexer takes the item over: its Parent is set to this
        // collection's owner.
        value.Parent = _owner;
        _buffer[index] = value;
      }
    }

    private void Grow() {
      // assert growCapacity >= 0
      if (_growCapacity == 0) {
        _capacity += _capacity > 0 ? _capacity : 1;
      } else {
        _capacity += _growCapacity;
      }

      IBookmark[] newArray = new IBookmark[_capacity];
      for (int i = 0; i < _size; i++) {
        newArray[i] = _buffer[i];
      }

      _buffer = newArray;
    }

    /// <summary>
    /// Moves items from index onward right by shift, starting at the end so nothing is overwritten,
    /// then nulls the old slots. The caller must already have made room for Size + shift items.
    /// </summary>
    private void ShiftRight(int index, int shift) {
      // assert shift > 0

      int i = 0;
      while (_size - i > index) {
        i++;
        _buffer[_size + shift - i] = _buffer[_size - i];
        _buffer[_size - i] = null;
      }

      _size += shift;
    }

    /// <summary>
    /// index is the first item kept after the removed run. Items from index onward move down by
    /// shift, and Size is cut to the new count, never below zero. Example: Size 5 and Remove(1, 2)
    /// give ShiftLeft(3, 2): items 3 and 4 move to 1 and 2, and Size becomes 3.
    /// </summary>
    private void ShiftLeft(int index, int shift) {
      // assert shift > 0

      int j = index - shift;
      int i = index;
      int size1 = j;
      int size2 = 0;

      while (size1 < _size) {
        if (j >= 0 && j < _size) {
          if (i >= 0 && i < _size) {
            _buffer[j] = _buffer[i];
            size2++;
          }
        }

        j++;
        i++;
        size1++;
      }

      // The slots past the new Size are not cleared, so they keep references to the items that
      // moved down.
      _size = index - shift + size2;
      if (_size < 0) {
        _size = 0;
      }
    }

    /// <summary>
    /// Adds the IBookmark instance
    /// </summary>
    /// <param name="value">IBookmark instance</param>
    public int Add(IBookmark value) {
      value.Parent = _owner;

      if (_size >= _capacity) {
        Grow();
      }
      _buffer[_size] = value;
      _size++;

      return _size - 1;
    }

    /// <summary>
    /// Adds specified array of IBookmark instances
    /// </summary>
    /// <param name="buffer">Array of IBookmark instances</param>
    public void Add(IBookmark[] buffer) {
      Add(buffer, 0, buffer.Length);
    }

    /// <summary>
    /// Adds specified array of IBookmark instances
    /// </summary>
    /// <param name="buffer">Array of IBookmark instances</param>
    /// <param name="size">Size of buffer elements</param>
    public void Add(IBookmark[] buffer, int size) {
      Add(buffer, 0, size);
    }

    /// <summary>
    /// Adds specified array of IBookmark instances
    /// </summary>
    /// <param name="buffer">Array of IBookmark instances</param>
    /// <param name="offset">Buffer element start index</param>
    /// <param name="size">Size of buffer elements</param>
    public void Add(IBookmark[] buffer, int offset, int size) {
      // The end is capped at buffer.Length, so a size that runs past the array copies only what is
      // there.
      int start = offset;
      int stop = buffer.Length;
      if (stop > offset + size) {
        stop = offset + size;
      }

      // The buffer keeps growing until the whole range fits; one Grow may not be enough for a
      // large batch.
      for (; _size + stop - start > _capacity; Grow()) {
      }
      // Unlike the single-item Add, bulk adds do not set Parent on the items.
      for (; start < stop; start++) {
        _buffer[_size] = buffer[start];
        _size++;
      }
    }

    /// <summary>
    /// Inserts specified IBookmark instance
    /// </summary>
    /// <param name="value">IBookmark instance</param>
    /// <param name="index">index</param>
    public void Insert(IBookmark value, int index) {
      // An index at or past the end appends instead.
      if (index >= _size) {
        Add(value);
        return;
      }
      value.Parent = _owner;

      if (_size >= _capacity) {
        Grow();
      }

      // The single-item check above already made room for one more item before this shift.
      ShiftRight(index, 1);
      _buffer[index] = value;
    }

    /// <summary>
    /// Inserts specified array of IBookmark instances
    /// </summary>
    /// <param name="buffer">Array of IBookmark instances</param>
    /// <param name="index">index</param>
    public void Insert(IBookmark[] buffer, int index) {
      Insert(buffer, 0, buffer.Length, index);
    }

    /// <summary>
    /// Inserts specified array of IBookmark instances
    /// </summary>
    /// <param name="buffer">Array of IBookmark instances</param>
    /// <param name="size">Size of buffer elements</param>
    /// <param name="index">index</param>
    public void Insert(IBookmark[] buffer, int size, int index) {
      Insert(buffer, 0, size, index);
    }

    /// <summary>
    /// Inserts specified array of IBookmark instances
    /// </summary>
    /// <param name="buffer">Array of IBookmark instances</param>
    /// <param name="offset">Buffer element start index</param>
    /// <param name="size">Size of buffer elements</param>
    /// <param name="index">index</param>
    public void Insert(IBookmark[] buffer, int offset, int size, int index) {
      if (index >= _size) {
        Add(buffer, offset, size);
        return;
      }

      int start = offset;
      int stop = buffer.Length;
      if (stop > offset + size) {
        stop = offset + size;
      }

      for (; _size + stop - start > _capacity; Grow()) {
      }

      // Bulk inserts likewise leave Parent untouched on the inserted items.
      ShiftRight(index, stop - start);
      for (; start < stop; start++) {
        _buffer[index] = buffer[start];
        index++;
      }
    }

    /// <summary>
    /// Removes the element at the specified index
    /// </summary>
    /// <param name="index">index</param>
    public void Remove(int index) {
      ShiftLeft(index + 1, 1);
    }

    /// <summary>
    /// Removes specified count of element at the specified index
    /// </summary>
    /// <param name="index">index</param>
    /// <param name="count">Count of elements</param>
    public void Remove(int index, int count) {
      ShiftLeft(index + count, count);
    }

    /// <summary>
    /// Remove all elements from collection
    /// </summary>
    public void Clear() {
      // Slots are nulled so the removed bookmarks are no longer referenced by the buffer.
      for (int i = 0; i < _size; i++) {
        _buffer[i] = null;
      }
      _size = 0;
    }

    /// <summary>
    /// The index of the first occurrence of a value in this collection
    /// </summary>
    /// <param name="value">IBookmark instance</param>
    public int IndexOf(IBookmark value) {
      for (int i = 0; i < _size; i++) {
        // Items are matched by reference, not by Equals.
        if (value == _buffer[i]) {
          return i;
        }
      }

      return -1;
    }
  }
}
