/*
 * Array-backed, growable list of Brick objects whose first Size slots hold the content; the rest
 * of the array is spare capacity. Insert shifts later bricks right to open a gap, and Remove
 * shifts them left to close one. Grow enlarges the array whenever a write would overflow it.
 */
namespace Obmevel.Report.Text.Blocks
{
	public class BrickCollection
	{
		/// <summary>
		/// Its length always matches _capacity, since Grow and the constructor allocate exactly
		/// that size.
		/// </summary>
		private Brick[] _buffer;
		private int _size;
		private int _capacity;
		/// <summary>
		/// 0 means doubling; any other value is added to the capacity at each growth.
		/// </summary>
		private int _growCapacity;

		public BrickCollection() : this(10) {}

		public BrickCollection(int capacity)
		{
			_capacity = capacity;
			_growCapacity = 0;
			_buffer = new Brick[capacity];
			_size = 0;
		}

		public Brick[] Buffer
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

		public Brick this[int index]
		{
			get { return _buffer[index]; }
			set { _buffer[index] = value; }
		}

		/// <summary>
		/// Copies only the first _size bricks; for example, capacity 4 grows to 8, or to 7 when
		/// GrowCapacity is 3.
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

			Brick[] buffer = new Brick[_capacity];
			
			for (int i = 0; i < _size; i ++)
			{
				buffer[i] = _buffer[i];
			}
			
			_buffer = buffer;
		}

		/// <summary>
		/// Example: [P,Q,R] with ShiftRight(0, 1) becomes [null,P,Q,R] with Size 4; the caller must
		/// reserve the room first.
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
		/// Example: Remove(1, 2) on [P,Q,R,S,T] calls ShiftLeft(3, 2), which copies S and T to
		/// slots 1 and 2 and sets Size to 3 - 2 + 2 = 3.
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

		public int Add(Brick value)
		{
			if (_size >= _capacity)
			{
				Grow();
			}
			
			_buffer[_size] = value;
			_size ++;

			return _size - 1;
		}

		public void Add(Brick[] buffer)
		{
			Add(buffer, 0, buffer.Length);
		}

		public void Add(Brick[] buffer, int size)
		{
			Add(buffer, 0, size);
		}

		public void Add(Brick[] buffer, int offset, int size)
		{
			int o = offset;
			int sz = buffer.Length;

			// Clips the range at the end of the source array: length 4, offset 1 and size 10 copy
			// 3 bricks.
			if (sz > offset + size)
			{
				sz = offset + size;
			}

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

		public void Insert(Brick value, int index)
		{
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

		public void Insert(Brick[] buffer, int index)
		{
			Insert(buffer, 0, buffer.Length, index);
		}

		public void Insert(Brick[] buffer, int size, int index)
		{
			Insert(buffer, 0, size, index);
		}

		public void Insert(Brick[] buffer, int offset, int size, int index)
		{
			// Appends when index is at or past Size.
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
			ShiftLeft(index + count, count);
		}

		public void Clear()
		{
			// Nulls the used slots, which releases those references, and keeps the capacity.
			for (int i = 0; i < _size; i ++)
			{
				_buffer[i] = null;
			}

			_size = 0;
		}
	}
}
