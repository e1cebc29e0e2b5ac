/*
 * Keeps report blocks in order in an array that grows on demand, with Size counting the used slots
 * at its front. Insert opens a gap by shifting later entries right, and Remove closes one by
 * shifting them left. Grow runs first whenever the new count would exceed the capacity.
 */
using System;

namespace Obmevel.Report
{
	// public
	public class BlockCollection : IBlockCollection
	{
		private IBlock[] _buffer;
		private int _size;
		private int _capacity;
		/// <summary>
		/// Zero doubles the capacity on each growth; any other value is added instead.
		/// </summary>
		private int _growCapacity;

		public BlockCollection() : this(10) {}

		public BlockCollection(int capacity)
		{
			_capacity = capacity;
			_growCapacity = 0;
			_buffer = new IBlock[capacity];
			_size = 0;
		}

		public IBlock[] Buffer
		{
			get { return _buffer; }
		}

		public int Size
		{
			get { return _size; }
		}

		public int GrowCapacity
		{
			get { return _growCapacity; }
			set { _growCapacity = value; }
		}

		public IBlock this[int index]
		{
			get { return _buffer[index]; }
			set { _buffer[index] = value; }
		}

		/// <summary>
		/// Example: capacity 10 becomes 20 when GrowCapacity is 0 and 15 when it is 5; capacity 0
		/// grows to 1.
		/// </summary>
		private void Grow()
		{
			if (_growCapacity == 0)
			{
				_capacity += _capacity > 0 ? _capacity : 1;
			}
			else
			{
				_capacity += _growCapacity;
			}

			IBlock[] buffer = new IBlock[_capacity];
			
			for (int i = 0; i < _size; i ++)
			{
				buffer[i] = _buffer[i];
			}
			
			_buffer = buffer;
		}

		/// <summary>
		/// Moves from the last entry down so nothing is overwritten before it moves: [A,B,C] with
		/// ShiftRight(1, 2) gives [A,null,null,B,C] and Size 5.
		/// </summary>
		private void ShiftRight(int index, int shift)
		{
			int i = 0;
			
			while (_size - i > index)
			{
				i ++;
				_buffer[_size + shift - i] = _buffer[_size - i];
				_buffer[_size - i] = null;
			}

			_size += shift;
		}

		/// <summary>
		/// Copies entries from index down to index - shift: for [A,B,C,D,E], ShiftLeft(2, 1) gives
		/// [A,C,D,E] and Size 2 - 1 + 3 = 4.
		/// </summary>
		private void ShiftLeft(int index, int shift)
		{
			int start = index - shift;
			int end = index;
			int length = start;
			int size = 0;
			
			while (length < _size)
			{
				if (start >= 0 && start < _size
					&& end >= 0 && end < _size)
				{
					_buffer[start] = _buffer[end];
					size ++;
				}
				
				start ++;
				end ++;
				length ++;
			}

			_size = index - shift + size;
			
			if (_size < 0)
			{
				_size = 0;
			}
		}

		public int Add(IBlock value)
		{
			if (_size >= _capacity)
			{
				Grow();
			}
			
			_buffer[_size] = value;
			_size ++;

			return _size - 1;
		}

		public void Add(IBlock[] buffer)
		{
			Add(buffer, 0, buffer.Length);
		}

		public void Add(IBlock[] buffer, int size)
		{
			Add(buffer, 0, size);
		}

		public void Add(IBlock[] buffer, int offset, int size)
		{
			int o = offset;
			int sz = buffer.Length;

			if (sz > offset + size)
			{
				sz = offset + size;
			}

			// This is a loop because one doubling may not make room for a large batch.
			while (_size + sz - o > _capacity)
			{
				Grow();
			}

			while (o < sz)
			{
				_buffer[_size] = buffer[o];
				_size ++;
				o ++;
			}
		}

		public void Insert(IBlock value, int index)
		{
			// An index at or past Size appends, so no gap is left.
			if (index >= _size)
			{
				Add(value);
				return;
			}
			
			if (_size >= _capacity)
			{
				Grow();
			}
			
			ShiftRight(index, 1);
			_buffer[index] = value;
		}

		public void Insert(IBlock[] buffer, int index)
		{
			Insert(buffer, 0, buffer.Length, index);
		}

		public void Insert(IBlock[] buffer, int size, int index)
		{
			Insert(buffer, 0, size, index);
		}

		public void Insert(IBlock[] buffer, int offset, int size, int index)
		{
			if (index >= _size)
			{
				Add(buffer, offset, size);
				return;
			}

			int o = offset;
			int sz = buffer.Length;

			if (sz > offset + size)
			{
				sz = offset + size;
			}
			
			while (_size + sz - o > _capacity)
			{
				Grow();
			}
			
			ShiftRight(index, sz - o);
			
			while (o < sz)
			{
				_buffer[index] = buffer[o];
				index ++;
				o ++;
			}
		}

		public void Remove(int index)
		{
			ShiftLeft(index + 1, 1);
		}

		public void Remove(int index, int count)
		{
			// A count running past Size cuts the list off at index, since nothing is left to move
			// down.
			ShiftLeft(index + count, count);
		}

		public void Clear()
		{
			for (int i = 0; i < _size; i ++)
			{
				_buffer[i] = null;
			}

			_size = 0;
		}
	}
}
