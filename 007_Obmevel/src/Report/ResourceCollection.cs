/*
 * A plain List of Resource with no added members.
 */
using System.Collections.Generic;

namespace Obmevel.Report
{
    internal class ResourceCollection : List<Resource>
    {
        public ResourceCollection()
        {
        }
    }
}
