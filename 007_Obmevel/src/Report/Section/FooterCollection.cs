/*
 * A plain typed list of Footer objects with no added behaviour.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Section
{
    class FooterCollection : List<Footer>
    {
    }
}
