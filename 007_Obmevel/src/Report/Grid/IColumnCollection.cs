/*
 * Growable list of grid columns with the same members as the flow column list, but for the Grid
 * column type: Buffer, Size, GrowCapacity, indexer, Add, Insert, Remove and Clear.
 */
using System;

namespace Obmevel.Report.Grid
{
	// public
	public interface IColumnCollection
	{
		IColumn[] Buffer { get; }
		int Size { get; }
		int GrowCapacity { set; get; }
		IColumn this[int index] { set; get; }
		int Add(IColumn value);
		void Add(IColumn[] buffer);
		void Add(IColumn[] buffer, int size);
		void Add(IColumn[] buffer, int offset, int size);
		void Insert(IColumn value, int index);
		void Insert(IColumn[] buffer, int index);
		void Insert(IColumn[] buffer, int size, int index);
		void Insert(IColumn[] buffer, int offset, int size, int index);
		void Remove(int index);
		void Remove(int index, int count);
		void Clear();
	}
}
