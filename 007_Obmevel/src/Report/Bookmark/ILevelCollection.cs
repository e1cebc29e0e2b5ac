/*
 * Growable list of bookmark nesting levels, with the same members as IBlockCollection: Buffer and
 * Size for the used range, GrowCapacity for the growth step, Add returning an index, and
 * positional Insert, Remove and Clear.
 */
using System;

namespace Obmevel.Report.Bookmark
{
	// public
	/// <summary>
	/// Коллекция уровней вложенности закладок
	/// </summary>
	public interface ILevelCollection
	{
		ILevel[] Buffer { get; }
		int Size { get; }
		int GrowCapacity { set; get; }
		ILevel this[int index] { set; get; }
		int Add(ILevel value);
		void Add(ILevel[] buffer);
		void Add(ILevel[] buffer, int size);
		void Add(ILevel[] buffer, int offset, int size);
		void Insert(ILevel value, int index);
		void Insert(ILevel[] buffer, int index);
		void Insert(ILevel[] buffer, int size, int index);
		void Insert(ILevel[] buffer, int offset, int size, int index);
		void Remove(int index);
		void Remove(int index, int count);
		void Clear();
	}
}
