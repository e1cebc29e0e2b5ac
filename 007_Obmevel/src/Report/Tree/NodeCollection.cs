/*
 * A plain typed list of Node objects with no added behaviour.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Tree
{
    class NodeCollection : List<Node>
    {
    } // NodeCollection
} // Obmevel.Report.Tree
