/*
 * A list of pages that adds no members to List<Page>.
 */
using System.Collections.Generic;

namespace Obmevel.LEAF
{
    internal class PageCollection : List<Page>
    {
    }
}
