/*
 * Growable list of report blocks, implemented by BlockCollection: Buffer is the backing array,
 * Size is the count in use, Add returns the new index, and Remove with a count deletes a range.
 */
using System;

namespace Obmevel.Report
{
	// public
	public interface IBlockCollection
	{
		IBlock[] Buffer { get; }
		int Size { get; }
		int GrowCapacity { set; get; }
		IBlock this[int index] { set; get; }
		int Add(IBlock value);
		void Add(IBlock[] buffer);
		void Add(IBlock[] buffer, int size);
		void Add(IBlock[] buffer, int offset, int size);
		void Insert(IBlock value, int index);
		void Insert(IBlock[] buffer, int index);
		void Insert(IBlock[] buffer, int size, int index);
		void Insert(IBlock[] buffer, int offset, int size, int index);
		void Remove(int index);
		void Remove(int index, int count);
		void Clear();
	}
}
