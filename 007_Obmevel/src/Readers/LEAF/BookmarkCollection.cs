/*
 * A plain list of bookmarks exposed through IBookmarkCollection; it adds no members of its own.
 */
using System.Collections.Generic;

namespace Obmevel.Readers.LEAF
{
    internal class BookmarkCollection : List<IBookmark>, IBookmarkCollection
    {
    }
}
