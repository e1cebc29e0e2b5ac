/*
 * Ordered list of bookmarks with the same Size, indexer, Add, Insert, Remove and Clear members as
 * IBlockCollection. It also has an Owner bookmark and IndexOf, which maps a bookmark to an int
 * position.
 */
using System;

namespace Obmevel.Report.Bookmark
{
	// public
	public interface IBookmarkCollection
	{
		IBookmark Owner { set; get; }
		IBookmark[] Buffer { get; }
		int Size { get; }
		int GrowCapacity { set; get; }
		IBookmark this[int index] { set; get; }
		int Add(IBookmark value);
		void Add(IBookmark[] buffer);
		void Add(IBookmark[] buffer, int size);
		void Add(IBookmark[] buffer, int offset, int size);
		void Insert(IBookmark value, int index);
		void Insert(IBookmark[] buffer, int index);
		void Insert(IBookmark[] buffer, int size, int index);
		void Insert(IBookmark[] buffer, int offset, int size, int index);
		void Remove(int index);
		void Remove(int index, int count);
		void Clear();
		int IndexOf(IBookmark value);
	}
}
