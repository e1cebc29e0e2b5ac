/*
 * Growable list of grid cells shaped like IBlockCollection: Buffer exposes the storage, Size
 * counts the entries in use, Add returns the new index, and Insert, Remove and Clear work by
 * position.
 */
using System;
using System.Drawing;

using Obmevel.Report.Text;

namespace Obmevel.Report.Grid
{
	// public
	public interface ICellCollection
	{
		ICell[] Buffer { get; }
		int Size { get; }
		int GrowCapacity { set; get; }
		ICell this[int index] { set; get; }
		int Add(ICell value);
		void Add(ICell[] buffer);
		void Add(ICell[] buffer, int size);
		void Add(ICell[] buffer, int offset, int size);
		void Insert(ICell value, int index);
		void Insert(ICell[] buffer, int index);
		void Insert(ICell[] buffer, int size, int index);
		void Insert(ICell[] buffer, int offset, int size, int index);
		void Remove(int index);
		void Remove(int index, int count);
		void Clear();
	}
}
