using System;
using System.Drawing;
using Obmevel.Utils;

namespace Obmevel.Report.Resources
{
#region ImageCollection

/// <summary>
/// Определяет коллекцию изображений.
/// Determine images collection.
/// </summary>
public class ImageCollection : IImageCollection
{


#region Private fields

				/// <summary>
				/// Буфер элементов.
				/// Buffer of elements.
				/// </summary>
				private IImage[] _buffer;

				/// <summary>
				/// Количество элементов в буфере.
				/// Buffer size.
				/// </summary>
				private int _size;

				/// <summary>
				/// Количество элементов, выделенное под буфер.
				/// Buffer capacity.
				/// </summary>
				private int _capacity;

				/// <summary>
				/// Количество элементов, добавляемое к буферу при расширении.
				/// Capacity growth factor.
				/// </summary>
				private int _growCapacity;
#endregion


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public ImageCollection() : this(10)
				{
				}

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				/// <param name="capacity">Количество элементов, выделенное под буфер. Buffer capacity</param>
				public ImageCollection(int capacity)
				{
								// The capacity must not be negative, because it is used directly
								// as the array length.
								_capacity = capacity;
								// Zero means the buffer doubles when it grows; see Grow.
								_growCapacity = 0;
								_buffer = new IImage[capacity];
								_size = 0;
				}
#endregion


#region Public properties

				/// <summary>
				/// Буфер элементов.
				/// Buffer of elements.
				/// </summary>
				public IImage[] Buffer
    {
        get {
            return _buffer;
        }
    }

				/// <summary>
				/// Количество элементов в буфере.
				/// Buffer size.
				/// </summary>
				public int Size
    {
        get {
            return _size;
        }
    }

				/// <summary>
				/// Количество элементов, на которое будет расширяться буфер при добавлении.
				/// Capacity growth factor.
				/// </summary>
				public int GrowCapacity
    {
        get {
            return _growCapacity;
        }
        set {
            _growCapacity = value;
        }
    }

				/// <summary>
				/// Обращение к элементу по индексу.
				/// Element access by index.
				/// </summary>
				public IImage this[int index]
    {
        get {
            return _buffer[index];
        }
        set {
            _buffer[index] = value;
        }
    }
#endregion


#region Private methods

				/// <summary>
				/// Расширяет буфер.
				/// Grows buffer.
				/// </summary>
				private void Grow()
    {
        // With a growth step of 0 the capacity doubles (10 becomes 20); otherwise the step is
        // added (10 with a step of 5 becomes 15).
        if (_growCapacity == 0) {
            _capacity += _capacity > 0 ? _capacity : 1;
        }
        else {
            _capacity += _growCapacity;
        }
        IImage[] newBuffer = new IImage[_capacity];
        // Only the live items are copied; the rest of the new array is null.
        for (int i = 0; i < _size; i++) {
            newBuffer[i] = _buffer[i];
        }
        _buffer = newBuffer;
    }

				/// <summary>
				/// Сдвигает элементы буфера вправо.
				/// Shift buffer items to right.
				/// </summary>
				/// <param name="index">Индекс элемента, с которого будет начат сдвиг. Item index from which will be started shift</param>
				/// <param name="shift">Количество позиций, на которое будет сдвинут элемент. Number of positions for item shift</param>
				private void ShiftRight(int index, int shift)
    {
        int n = 0;
        while (_size - n > index) {
            n++;
            _buffer[_size + shift - n] = _buffer[_size - n];
            // Vacated slots are nulled until the caller fills them.
            _buffer[_size - n] = null;
        }
        _size += shift;
    }

				/// <summary>
				/// Сдвигает элементы буфера влево, удаляя элементы перед указанной позицией.
				/// Shift buffer items to left with removing ones before specified index.
				/// </summary>
				/// <param name="index">Индекс элемента, с которого будет начат сдвиг. Item index from which will be started shift</param>
				/// <param name="shift">Количество позиций, на которое будет сдвинут элемент. Number of positions for item shift</param>
				private void ShiftLeft(int index, int shift)
    {
        int destIndex = index - shift;
        int sourceIndex = index;
        int i = destIndex;
        int count = 0;
        while (i < _size) {
            // Out-of-range copies are skipped and not counted.
            if (destIndex < 0 || destIndex >= _size || sourceIndex < 0 || sourceIndex >= _size) {
            }
            else {
                _buffer[destIndex] = _buffer[sourceIndex];
                count++;
            }
            destIndex++;
            sourceIndex++;
            i++;
        }
        _size = index - shift + count;
        // Clamped so that over-removal leaves an empty list rather than a negative size.
        if (_size < 0) {
            _size = 0;
        }
    }
#endregion


#region Public methods

				/// <summary>
				/// Добавляет элемент в конец буфера.
				/// Appends element to end of buffer.
				/// </summary>
				/// <param name="value">Добавляемый элемент. Appended element</param>
				/// <returns>Позиция добавленного элемента. Appended element index</returns>
				public int Add(IImage value)
    {
        // A full buffer grows before the write.
        if (_size >= _capacity) {
            Grow();
        }
        _buffer[_size] = value;
        _size++;
        // The returned index is valid only until an insert or remove before it.
        return _size - 1;
    }

				/// <summary>
				/// Добавляет элементы в конец буфера.
				/// Appends elements to end of buffer.
				/// </summary>
				/// <param name="buffer">Добавляемые элементы. Appended elements</param>
				public void Add(IImage[] buffer)
    {
        Add(buffer, 0, buffer.Length);
    }

				/// <summary>
				/// Добавляет элементы в конец буфера.
				/// Appends elements to end of buffer.
				/// </summary>
				/// <param name="buffer">Добавляемые элементы. Appended elements</param>
				/// <param name="size">Номер добавляемого элемента, который будет последним. Number of appended element which would be last</param>
				public void Add(IImage[] buffer, int size)
    {
        Add(buffer, 0, size);
    }

				/// <summary>
				/// Добавляет элементы в конец буфера.
				/// Appends elements to end of buffer.
				/// </summary>
				/// <param name="buffer">Добавляемые элементы. Appended elements</param>
				/// <param name="offset">Номер первого добавляемого элемента. Number of first appended element</param>
				/// <param name="size">Номер добавляемого элемента, который будет последним. Number of appended element which would be last</param>
				public void Add(IImage[] buffer, int offset, int size)
    {
        // size counts items from offset and is cut at the array end. For example, with a length of
        // 8, an offset of 2 and a size of 3, items 2 to 4 are appended.
        int n = offset;
        int count = buffer.Length;
        if (count > offset + size) {
            count = offset + size;
        }
        // Growth repeats until the whole range fits.
        while (_size + count - n > _capacity) {
            Grow();
        }
        while (n < count) {
            _buffer[_size] = buffer[n];
            _size++;
            n++;
        }
    }

				/// <summary>
				/// Вставляет элемент в указанную позицию со сдвигом остальных элементов.
				/// Inserts elements to specified index position with shifting other items.
				/// </summary>
				/// <param name="value">Вставляемый элемент. Inserted element</param>
				/// <param name="index">Позиция вставляемого элемента. Inserted element index</param>
				public void Insert(IImage value, int index)
    {
        // An index at or past the end becomes a plain append at Size.
        if (index >= _size) {
            Add(value);
            return;
        }
        // ShiftRight needs one spare slot, so a full buffer grows first.
        if (_size >= _capacity) {
            Grow();
        }
        ShiftRight(index, 1);
        _buffer[index] = value;
    }

				/// <summary>
				/// Вставляет элементы в указанную позицию со сдвигом остальных элементов.
				/// Inserts elements to specified index position with shifting other items.
				/// </summary>
				/// <param name="buffer">Вставляемые элементы. Inserted elements</param>
				/// <param name="index">Позиция первого вставляемого элемента. Inserted elements indexies</param>
				public void Insert(IImage[] buffer, int index)
    {
        Insert(buffer, 0, buffer.Length, index);
    }

				/// <summary>
				/// Вставляет элементы в указанную позицию со сдвигом остальных элементов.
				/// Inserts elements to specified index position with shifting other items.
				/// </summary>
				/// <param name="buffer">Вставляемые элементы. Inserted elements</param>
				/// <param name="size">Номер элемента, который будет последним при вставке. Number of element which would be last while inserting</param>
				/// <param name="index">Позиция первого вставляемого элемента. Inserted elements indexies</param>
				public void Insert(IImage[] buffer, int size, int index)
    {
        Insert(buffer, 0, size, index);
    }

				/// <summary>
				/// Вставляет элементы в указанную позицию со сдвигом остальных элементов.
				/// Inserts elements to specified index position with shifting other items.
				/// </summary>
				/// <param name="buffer">Вставляемые элементы. Inserted elements</param>
				/// <param name="offset">Номер первого вставляемого элемента. Number of first inserted element</param>
				/// <param name="size">Номер элемента, который будет последним при вставке. Number of element which would be last while inserting</param>
				/// <param name="index">Позиция первого вставляемого элемента. Inserted elements indexies</param>
				public void Insert(IImage[] buffer, int offset, int size, int index)
    {
        // An index at or past the end becomes an append of the same range.
        if (index >= _size) {
            Add(buffer, offset, size);
            return;
        }
        int n = offset;
        int count = buffer.Length;
        if (count > offset + size) {
            count = offset + size;
        }
        // Growth must happen before ShiftRight writes past the old Size.
        while (_size + count - n > _capacity) {
            Grow();
        }
        // count - n is the number of source items actually inserted.
        ShiftRight(index, count - n);
        while (n < count) {
            _buffer[index] = buffer[n];
            index++;
            n++;
        }
    }

				/// <summary>
				/// Удаляет элемент.
				/// Remove element.
				/// </summary>
				/// <param name="index">Позиция удаляемого элемента.Removed element index</param>
				public void Remove(int index)
    {
        // Removing one item shifts the tail left by one.
        ShiftLeft(index + 1, 1);
    }

				/// <summary>
				/// Удаляет группу элементов.
				/// Remove elements.
				/// </summary>
				/// <param name="index">Первая позиция удаляемого элемента. Removed elements start index</param>
				/// <param name="count">Количество удаляемых элементов. Removed elements count</param>
				public void Remove(int index, int count)
    {
        // The items from index to index + count - 1 are dropped.
        ShiftLeft(index + count, count);
    }

				/// <summary>
				/// Очищает содержимое буфера.
				/// Clears buffer content.
				/// </summary>
				public void Clear()
    {
        // References are nulled so that cleared images and their streams are not kept alive by the
        // array.
        for (int i = 0; i < _size; i++) {
            _buffer[i] = null;
        }
        _size = 0;
    }
#endregion
}
#endregion
}
