/*
 * Maps 16-bit chars to values through a four-level trie. Each level uses one nibble of the char,
 * and nodes are stored as 16-entry blocks in one ushort array, addressed by block offset. Blocks 1
 * to 3 are shared defaults that every unset path falls through, ending at value slot 0. The setter
 * copies a shared block only when a path first diverges from it.
 */
using System;

namespace Obmevel.Utils
{
	internal class CharMap<T>
	{
		/// <summary>
		/// _mask picks one nibble. 16, 32 and 48 are the offsets of the shared level blocks, so
		/// finding one of them in a node means that path has no block of its own yet.
		/// </summary>
		private static ushort _mask = 15;
		private static ushort _level1 = 16;
		private static ushort _level2 = 32;
		private static ushort _level3 = 48;

		private ushort[] _nodes;
		private int _size;
		private int _length;
		
		private T[] _values;
		private int _count;
		private int _capacity;

		public CharMap()
			: this(10)
		{
		}

		public CharMap(int capacity)
		{
			_capacity = capacity;
			// Capacity rounded up to 16 plus 160 spare entries; a capacity of 10 gives 176 nodes.
			_length = ((_capacity + 15)& ~15) + 160;
			_nodes = new ushort[_length];
			_size = 4;
			_values = new T[_capacity];
			// Slot 0 is reserved as "absent", so a leaf index of 0 means no entry, and the getter
			// returns default(T) for any unmapped char.
			_count = 1;
			SetNode(0,_level1);SetNode(_level1, _level2);SetNode(_level2, _level3);
		}

		/// <summary>
		/// Adopts the arrays as given; the block count is derived from the node length, so arrays
		/// taken from a shrunk map rebuild it exactly.
		/// </summary>
		public CharMap(ushort[] nodes, T[] values)
		{
			_nodes = nodes;
			_values = values;
			_length = _nodes.Length;
			_size = _length >> 4;
			_count = _values.Length;
			_capacity = _count;
		}

		private void SetNode(int position, ushort offset)
		{
			int limit = position + 16;
			while(position<limit) _nodes[position++] = offset;
		}
		
		private void GrowNodes()
		{
			_length <<= 1;
			ushort[] temp = new ushort[_length];
			Array.Copy(_nodes,temp,_size<<4);
			_nodes = temp;
		}
		
		private void GrowValues()
		{
			_capacity <<= 1;
			T[] temp = new T[_capacity];
			Array.Copy(_values,temp,_count);
			_values = temp;
		}

		public bool Contains(char ch)
		{
			if(_nodes[_nodes[_nodes[_nodes[(ch>>12) & _mask]+((ch>>8) & _mask)]+((ch>>4) & _mask)]+(ch & _mask)] == 0) return false;
			return true;
		}

		public int Count
		{
			get { return _count; }
		}
		
		public T[] GetValues()
		{
			return _values;
		}

		/// <summary>
		/// Trims nodes to the used blocks and values to the used slots; the setter grows both again
		/// when needed.
		/// </summary>
		public void Shrink()
		{
			int length = _size << 4;
			if(length < _length)
			{
				ushort[] temp = new ushort[length];
				Array.Copy(_nodes,temp,length);
				_nodes = temp;
				_length = length;
			}
			if(_count < _capacity)
			{
				T[] temp = new T[_count];
				Array.Copy(_values,temp,_count);
				_values = temp;
				_capacity = _count;
			}
		}

		public T this[char ch]
		{
			get
			{
				return _values[_nodes[_nodes[_nodes[_nodes[(ch>>12) & _mask]+((ch>>8) & _mask)]+((ch>>4) & _mask)]+(ch & _mask)]];
			}
			set
			{
				// One set can add at most three new blocks, so room for three is ensured before
				// walking.
				if(((_size + 3) << 4) >= _length) GrowNodes();
				if(_count >= _capacity) GrowValues();
				// For 'A' (0x0041) in a fresh map the nibbles are 0,0,4,1: new blocks go at 64
				// (filled with 32), 80 (filled with 48) and 96 (left zero), and node 97 gets value
				// index 1.
				int index = (ch>>12) & _mask;
				int position = index;
				int result = _nodes[position];
				if(result == _level1)
				{
					result = _size << 4;
					SetNode(result,_level2);
					_nodes[position] = (ushort)result;
					_size++;
				}
				index = (ch>>8) & _mask;
				position = result + index;
				result = _nodes[position];
				if(result == _level2)
				{
					result = _size << 4;
					SetNode(result,_level3);
					_nodes[position] = (ushort)result;
					_size++;
				}
				index = (ch>>4) & _mask;
				position = result + index;
				result = _nodes[position];
				// A new leaf block is not filled, because zero already means "absent".
				if(result == _level3)
				{
					result = _size << 4;
					_nodes[position] = (ushort)result;
					_size++;
				}
				index = ch & _mask;
				position = result + index;
				index = _nodes[position];
				// An unset leaf gets the next value slot; a set one has its value overwritten in
				// place, so Count does not change.
				if(index == 0)
				{
					_nodes[position] = (ushort)_count;
					_values[_count] = value;
					_count++;
				}
				else
				{
					_values[index] = value;
				}
			}
		}
	}
}
