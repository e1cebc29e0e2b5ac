using System;

namespace Obmevel.Report.Target
{
	/// <summary>
	/// Discrete linear data array.
	/// </summary>
	public class TargetCollection : ITargetCollection
	{
		/// <summary>
		/// Slots from _size up to _capacity are unused. Clear and ShiftRight set vacated slots to
		/// null.
		/// </summary>
		private ITarget[] _buffer;
		private int _size;
		private int _capacity;
		private int _growCapacity;

		/// <summary>
		/// Creates instance <c>TargetCollection</c> with initial capacity 10.
		/// </summary>
		public TargetCollection() : this(10)
		{
		}

		/// <summary>
		/// Creates instance <c>TargetCollection</c>.
		/// </summary>
		/// <param name="capacity">Initial buffer capacity.</param>
		public TargetCollection(int capacity)
		{
			_capacity     = capacity;
			_growCapacity = 0;

			_buffer = new ITarget[capacity];
			_size   = 0;
		}

		/// <summary>
		/// Getter of static buffer capacity.
		/// </summary>
		public ITarget[] Buffer
		{ get { return _buffer; } }

		/// <summary>
		/// Getter of current external size of collection.
		/// </summary>
		public int Size
		{ get { return _size; } }

		/// <summary>
		/// Property that determines increment of current capacity of collection.
		/// </summary>
		public int GrowCapacity
		{ get { return _growCapacity; }
			set { _growCapacity = value; }
		}

		/// <summary>
		/// Direct access to data at index.
		/// </summary>
		/// <param name="index">Index of data.</param>
		/// <returns>Data at index.</returns>
		public ITarget this[int index]
		{ get { return _buffer[index];  }
			set { _buffer[index] = value; }
		}

		//
		// Private methods

		private void Grow()
		{
			// With no grow step set, the capacity doubles, for example 10 to 20, or becomes 1 from
			// 0. Otherwise it grows by the step.
			if ( _growCapacity == 0 )
				_capacity += ( _capacity > 0 ) ? _capacity : 1;
			else
				_capacity += _growCapacity;

			ITarget[] buf = new ITarget[_capacity];
			for ( int i = 0; i < _size; i++ )
				buf[i] = _buffer[i];

			_buffer = buf;
		}

		private void ShiftRight( int index, int shift )
		{
			int n = 0;

			// Moves items from the end backwards, so no item is overwritten before it has been
			// copied. Inserting 1 at index 2 of 5 items moves 4 to 5, then 3 to 4, then 2 to 3,
			// giving size 6.
			while ( ( _size - n ) > index )
			{
				n++;
				_buffer[_size + shift - n] = _buffer[_size - n];
				_buffer[_size - n] = null;
			}

			_size += shift;
		}

		private void ShiftLeft( int index, int shift )
		{
			// Items from index onward are copied down by shift. Remove(2) on 5 items calls this
			// with index 3 and shift 1. It copies 3 to 2 and 4 to 3, and the size becomes 3 - 1 +
			// 2 = 4.
			int n    = index - shift;
			int i    = index;
			int size = n;

			int nLen = 0;

			for ( ; size < _size; size++ )
			{
				if ( ( n >= 0 && n < _size ) &&
					( i >= 0 && i < _size ) )
				{
					_buffer[n] = _buffer[i];
					nLen++;
				}

				n++;
				i++;
			}

			_size = index - shift + nLen;

			// Keeps the size from going negative when the shift reaches before the start.
			if ( _size < 0 )
				_size = 0;
		}

		//
		// Public methods

		/// <summary>
		/// Adds value to collection.
		/// </summary>
		/// <param name="value">Value to add.</param>
		/// <returns>The index in collection value has been added.</returns>
		public int Add( ITarget value )
		{
			// Grows at most once per call, which is enough for a single item.
			if ( _size >= _capacity ) Grow();

			_buffer[_size] = value;
			_size++;

			return _size - 1;
		}

		/// <summary>
		/// Adds buffer of values to collection.
		/// </summary>
		/// <param name="buffer">Value to add.</param>
		public void Add( ITarget[] buffer )
		{
			this.Add( buffer, 0, buffer.Length );
		}

		/// <summary>
		/// Adds buffer of values to collection.
		/// </summary>
		/// <param name="buffer">Values to add.</param>
		/// <param name="size">The number of values to add.</param>
		public void Add ( ITarget[] buffer, int size )
		{
			this.Add ( buffer, 0, size );
		}

		/// <summary>
		/// Adds buffer of values to collection.
		/// </summary>
		/// <param name="buffer">Values to add.</param>
		/// <param name="offset">The index in <paramref name="buffer"/> where copying begins.</param>
		/// <param name="size">The number of values to add.</param>
		public void Add ( ITarget[] buffer, int offset, int size )
		{
			int off = offset;
			// Here count is the end index in the source, clamped to the source length. Length 5,
			// offset 2 and size 10 gives end 5, so 3 items are copied.
			int count = buffer.Length;
			if ( count > offset + size )
				count = offset + size;

			// Grow may have to run more than once when many items are added.
			while ( _size + count - off > _capacity )
				Grow();

			while ( off < count )
			{
				_buffer[_size] = buffer[off];
				_size++;
				off++;
			}
		}

		/// <summary>
		/// Inserts at position.
		/// </summary>
		/// <param name="value">Value to insert.</param>
		/// <param name="index">Index of position.</param>
		public void Insert( ITarget value, int index )
		{
			// An index at or past the end appends the value.
			if ( index >= _size )
			{
				Add ( value );
				return;
			}

			if ( _size >= _capacity ) Grow();

			ShiftRight ( index, 1 );
			_buffer[index] = value;
		}

		/// <summary>
		/// Inserts at position.
		/// </summary>
		/// <param name="buffer">An array <paramref name="buffer"/> to insert.</param>
		/// <param name="index">Index of position.</param>
		public void Insert ( ITarget[] buffer, int index )
		{
			this.Insert ( buffer, 0, buffer.Length, index );
		}

		/// <summary>
		/// Inserts at position.
		/// </summary>
		/// <param name="buffer">An array <paramref name="buffer"/> to insert.</param>
		/// <param name="size">The number of elements to insert.</param>
		/// <param name="index">Index of position.</param>
		public void Insert ( ITarget[] buffer, int size, int index )
		{
			this.Insert ( buffer, 0, size, index );
		}

		/// <summary>
		/// Inserts at position.
		/// </summary>
		/// <param name="buffer">An array <paramref name="buffer"/> to insert.</param>
		/// <param name="offset">The index in <paramref name="buffer"/> where copying begins.</param>
		/// <param name="size">The number of elements to insert.</param>
		/// <param name="index">Index of position.</param>
		public void Insert ( ITarget[] buffer, int offset, int size, int index )
		{
			// An index at or past the end appends the whole range.
			if ( index >= _size )
			{
				Add ( buffer, offset, size );
				return;
			}

			int off = offset;
			int count = buffer.Length;
			if ( count > offset + size )
				count = offset + size;

			while ( _size + count - off > _capacity )
				Grow();

			// Opens a gap of exactly the number of items to copy before they are written.
			ShiftRight( index, count - off );

			while ( off < count )
			{
				_buffer[index] = buffer[off];
				index++;
				off++;
			}
		}

		/// <summary>
		/// Removes value(s) at position.
		/// </summary>
		/// <param name="index">Index of position.</param>
		public void Remove( int index )
		{
			ShiftLeft( index+1, 1 );
		}

		/// <summary>
		/// Removes value(s) at position.
		/// </summary>
		/// <param name="index">Index of position.</param>
		/// <param name="count">The number of elements to remove.</param>
		public void Remove( int index, int count )
		{
			ShiftLeft( index+count, count );
		}

		/// <summary>
		/// Clears collection (removes all values) but maintains capacity.
		/// </summary>
		public void Clear()
		{
			for ( int i = 0; i < _size; i++ )
				_buffer[i] = null;
			_size = 0;
		}
	}
}
