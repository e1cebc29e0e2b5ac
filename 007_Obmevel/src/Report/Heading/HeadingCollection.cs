/*
 * Keeps headings in an array that grows on demand, with Size counting the used slots at the front.
 * Add appends, Insert opens a gap with ShiftRight and fills it, and Remove closes a gap with
 * ShiftLeft. Every path that needs more room calls Grow first, so the shift helpers never check
 * capacity themselves.
 */
using System;

using Obmevel.Report.Text;
using Obmevel.Report.Style;

namespace Obmevel.Report.Heading {

	public class HeadingCollection : IHeadingCollection {

		private IHeading[] _buffer;
		private int _size;

		private int _capacity;
		/// <summary>
		/// Zero means the capacity doubles on each growth; any other value is added as a fixed
		/// step.
		/// </summary>
		private int _growCapacity;

		public HeadingCollection() : this(10) {

		}

		public HeadingCollection(int capacity) {
			_capacity = capacity;
			_growCapacity = 0;
			_buffer = new IHeading[capacity];
			_size = 0;
		}



		public IHeading[] Buffer {
			get { return _buffer; }
		}

		public int Size {
			get { return _size; }
		}

		public int GrowCapacity {
			get { return _growCapacity; }
			set { _growCapacity = value; }
		}



		/// <summary>
		/// Checked only against the array length, not Size, so slots past Size up to capacity can
		/// be read or written.
		/// </summary>
		public IHeading this[int index] {
			get { return _buffer[index]; }
			set { _buffer[index] = value; }
		}



		/// <summary>
		/// Capacity 10 with step 0 becomes 20, and 0 becomes 1; only the first _size references are
		/// copied into the new array.
		/// </summary>
		private void Grow() {

			if (_growCapacity == 0) _capacity += (_capacity > 0) ? _capacity : 1;
			else _capacity += _growCapacity;

			IHeading[] b = new IHeading[_capacity];

			for (int k = 0; k < _size; k++) b[k] = _buffer[k];

			_buffer = b;

		}

		/// <summary>
		/// Works from the last item down, so nothing is overwritten before it moves. With size 3,
		/// index 1 and shift 1: item 2 moves to 3, item 1 moves to 2, slot 1 is set to null and
		/// size becomes 4.
		/// </summary>
		private void ShiftRight(int index, int shift) {

			int k = 0;

			while (_size - k > index) {
				k++;
				_buffer[_size + shift - k] = _buffer[_size - k];
				_buffer[_size - k] = null;
			}

			_size += shift;

		}

		private void ShiftLeft(int index, int shift) {

			int k0 = index - shift;
			int k1 = index;

			int k = k0;
			int s = 0;

			while (k < _size) {

				if (k0 >= 0 && k0 < _size && k1 >= 0 && k1 < _size) {
					_buffer[k0] = _buffer[k1];
					s++;
				}

				k0++;
				k1++;
				k++;
			}

			// Size is the start of the copy plus the number of items copied. Remove(3, 10) on five
			// items copies nothing and sets size to 13 - 10 + 0 = 3, which cuts off the tail.
			_size = index - shift + s;
			if (_size < 0) _size = 0;

		}



		public int Add(IHeading value) {

			if (_size >= _capacity) Grow();

			_buffer[_size] = value;
			_size++;

			return _size - 1;
		}

		public void Add(IHeading[] buffer) {
			Add(buffer, 0, buffer.Length);
		}

		public void Add(IHeading[] buffer, int size) {
			Add(buffer, 0, size);
		}

		public void Add(IHeading[] buffer, int offset, int size) {

			int k0 = offset;
			int k1 = buffer.Length;

			// Copies min(size, buffer.Length - offset) items, so an oversized count stops at the
			// end of the source array.
			if (size < k1 - offset) k1 = offset + size;

			while (_size + k1 - k0 > _capacity) Grow();

			while (k0 < k1) {
				_buffer[_size] = buffer[k0];
				_size++;
				k0++;
			}

		}



		public void Insert(IHeading value, int index) {

			// An index at or past the end appends instead of shifting.
			if (index >= _size) {
				Add(value);
				return;
			}

			if (_size >= _capacity) Grow();

			ShiftRight(index, 1);
			_buffer[index] = value;

		}

		public void Insert(IHeading[] buffer, int index) {
			Insert(buffer, 0, buffer.Length, index);
		}

		public void Insert(IHeading[] buffer, int size, int index) {
			Insert(buffer, 0, size, index);
		}

		public void Insert(IHeading[] buffer, int offset, int size, int index) {

			if (index >= _size) {
				Add(buffer, offset, size);
				return;
			}

			int k0 = offset;
			int k1 = buffer.Length;

			if (size < k1 - offset) k1 = offset + size;

			while (_size + k1 - k0 > _capacity) Grow();

			ShiftRight(index, k1 - k0);

			while (k0 < k1) {
				_buffer[index] = buffer[k0];
				index++;
				k0++;
			}

		}


		public void Remove(int index) {
			ShiftLeft(index + 1, 1);
		}

		public void Remove(int index, int count) {
			ShiftLeft(index + count, count);
		}


		public void Clear() {

			for (int k = 0; k < _size; k++) _buffer[k] = null;

			_size = 0;

		}


	}

}
