/*
 * A plain list of pages exposed through IPageCollection, with no members of its own.
 */
using System.Collections.Generic;

namespace Obmevel.Readers.LEAF
{
    internal class PageCollection : List<IPage>, IPageCollection
    {
    }
}
