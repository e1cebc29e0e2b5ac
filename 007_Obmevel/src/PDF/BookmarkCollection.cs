using System.Collections.Generic;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    /// <summary>
    /// An ordered list of child bookmarks, where list order is the outline order.
    /// </summary>
    internal class BookmarkCollection : List<Bookmark>
    {
    }
}
