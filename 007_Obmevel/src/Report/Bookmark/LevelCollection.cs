namespace Obmevel.Report.Bookmark {
  using System;

  /// <summary>
  /// LevelCollection is container machine for Level's instance
  /// </summary>
  public class LevelCollection : ILevelCollection {

    private ILevel[] _buffer;
    private int _size;

    private int _capacity;
    private int _growCapacity;


    /// <summary>
    /// Initializes a new instance of the LevelCollection class
    /// </summary>
    public LevelCollection()
      : this(10) {
    }

    /// <summary>
    /// Initializes a new instance of the LevelCollection class
    /// </summary>
    /// <param name="capacity">Initial capacity</param>
    public LevelCollection(int capacity) {
      _capacity = capacity;
      // Zero means double the capacity on each Grow; a positive value grows by that fixed amount.
      _growCapacity = 0; // double
      _buffer = new ILevel[capacity];
      _size = 0;
    }

    /// <summary>Buffer</summary>
    public ILevel[] Buffer {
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
    /// Get(set) ILevel instance by specified argument
    /// </summary>
    /// <param name="index">index</param>
    /// <returns>Instance of ILevel interface</returns>
    public ILevel this[int index] {
      // Reads are not checked against Size, so a slot past the end returns a stale or null entry.
      get { return _buffer[index]; }
      set { _buffer[index] = value; }
    }

    private void Grow() {
      // assert growCapacity >= 0
      if (_growCapacity == 0) {
        _capacity += _capacity > 0 ? _capacity : 1;
      } else {
        _capacity += _growCapacity;
      }

      ILevel[] newArray = new ILevel[_capacity];
      for (int i = 0; i < _size; i++) {
        newArray[i] = _buffer[i];
      }

      _buffer = newArray;
    }

    /// <summary>
    /// Moves items from index onward right by shift, starting at the end. The caller must already
    /// have made room for Size + shift items.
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
    /// index is the first kept item after the removed run. Example: Size 4 and Remove(0, 1) give
    /// ShiftLeft(1, 1): items 1 to 3 move down by one and Size becomes 3.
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

      // Size becomes the items before the run plus the ones moved down. Slots beyond it are not
      // cleared.
      _size = index - shift + size2;
      if (_size < 0) {
        _size = 0;
      }
    }

    /// <summary>
    /// Adds the ILevel instance
    /// </summary>
    /// <param name="value">ILevel instance</param>
    public int Add(ILevel value) {
      if (_size >= _capacity) {
        Grow();
      }
      _buffer[_size] = value;
      _size++;

      return _size - 1;
    }

    /// <summary>
    /// Adds specified array of ILevel instances
    /// </summary>
    /// <param name="buffer">Array of ILevel instances</param>
    public void Add(ILevel[] buffer) {
      Add(buffer, 0, buffer.Length);
    }

    /// <summary>
    /// Adds specified array of ILevel instances
    /// </summary>
    /// <param name="buffer">Array of ILevel instances</param>
    /// <param name="size">Size of buffer elements</param>
    public void Add(ILevel[] buffer, int size) {
      Add(buffer, 0, size);
    }

    /// <summary>
    /// Adds specified array of ILevel instances
    /// </summary>
    /// <param name="buffer">Array of ILevel instances</param>
    /// <param name="offset">Buffer element start index</param>
    /// <param name="size">Size of buffer elements</param>
    public void Add(ILevel[] buffer, int offset, int size) {
      int start = offset;
      // The end is capped at buffer.Length, so a size that runs past the array copies only what is
      // there.
      int stop = buffer.Length;
      if (stop > offset + size) {
        stop = offset + size;
      }

      // The buffer keeps growing until the whole range fits; one Grow may not be enough.
      for (; _size + stop - start > _capacity; Grow()) {
      }
      for (; start < stop; start++) {
        _buffer[_size] = buffer[start];
        _size++;
      }
    }

    /// <summary>
    /// Inserts specified ILevel instance
    /// </summary>
    /// <param name="value">ILevel instance</param>
    /// <param name="index">index</param>
    public void Insert(ILevel value, int index) {
      // An index at or past the end appends instead of shifting.
      if (index >= _size) {
        Add(value);
        return;
      }

      if (_size >= _capacity) {
        Grow();
      }

      ShiftRight(index, 1);
      _buffer[index] = value;
    }

    /// <summary>
    /// Inserts specified array of ILevel instances
    /// </summary>
    /// <param name="buffer">Array of ILevel instances</param>
    /// <param name="index">index</param>
    public void Insert(ILevel[] buffer, int index) {
      Insert(buffer, 0, buffer.Length, index);
    }

    /// <summary>
    /// Inserts specified array of ILevel instances
    /// </summary>
    /// <param name="buffer">Array of ILevel instances</param>
    /// <param name="size">Size of buffer elements</param>
    /// <param name="index">index</param>
    public void Insert(ILevel[] buffer, int size, int index) {
      Insert(buffer, 0, size, index);
    }

    /// <summary>
    /// Inserts specified array of ILevel instances
    /// </summary>
    /// <param name="buffer">Array of ILevel instances</param>
    /// <param name="offset">Buffer element start index</param>
    /// <param name="size">Size of buffer elements</param>
    /// <param name="index">index</param>
    public void Insert(ILevel[] buffer, int offset, int size, int index) {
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

      // Capacity was ensured above for all the inserted items, so the shift stays inside the
      // buffer.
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
      // Slots are nulled so the removed levels are no longer referenced.
      for (int i = 0; i < _size; i++) {
        _buffer[i] = null;
      }
      _size = 0;
    }
  }
}
