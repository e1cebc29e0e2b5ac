/*
 * A plain typed list of Decoration objects with no added behaviour.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Section
{
    class DecorationCollection : List<Decoration>
    {
    }
}
