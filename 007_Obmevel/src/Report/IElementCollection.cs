/*
 * Growable list of elements, used as a figure's content, with IBlockCollection's members: Buffer,
 * Size, GrowCapacity, indexer, an Add that returns the index, and positional Insert, Remove and
 * Clear.
 */
using System;

namespace Obmevel.Report
{
	// public
	public interface IElementCollection
	{
		IElement[] Buffer { get; }
		int Size { get; }
		int GrowCapacity { set; get; }
		IElement this[int index] { set; get; }
		int Add(IElement value);
		void Add(IElement[] buffer);
		void Add(IElement[] buffer, int size);
		void Add(IElement[] buffer, int offset, int size);
		void Insert(IElement value, int index);
		void Insert(IElement[] buffer, int index);
		void Insert(IElement[] buffer, int size, int index);
		void Insert(IElement[] buffer, int offset, int size, int index);
		void Remove(int index);
		void Remove(int index, int count);
		void Clear();
	}
}
