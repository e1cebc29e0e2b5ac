/*
 * Stores Bookmark items in an ordered list, inheriting every List operation.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Bookmarks
{
    class BookmarkCollection : List<Bookmark>
    {
        /// <summary>
        /// Starts empty, with List's default capacity.
        /// </summary>
        public BookmarkCollection()
            : base()
        {
        }
    }
}
