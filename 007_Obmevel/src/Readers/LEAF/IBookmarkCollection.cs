using System.Collections.Generic;

namespace Obmevel.Readers.LEAF
{
	/// <summary>
	/// Represents bookmark collection
	/// </summary>
	public interface IBookmarkCollection : IEnumerable<IBookmark>
	{
		/// <summary>
		/// Gets the number of bookmarks in the collection
		/// </summary>
		int Count { get; }

		/// <summary>
		/// Gets the bookmark at a specific index
		/// </summary>
		/// <param name="index">Index</param>
		/// <returns>Bookmark</returns>
		IBookmark this[int index] { get; }
	}
}
