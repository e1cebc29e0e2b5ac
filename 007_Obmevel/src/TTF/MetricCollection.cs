/*
 * A plain list of Metric entries that adds nothing to List<Metric>.
 */
using System.Collections.Generic;

namespace Obmevel.TTF
{
    class MetricCollection : List<Metric>
    {
    }
}
