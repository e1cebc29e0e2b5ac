/*
 * A plain list of Line objects that adds nothing to List<Line>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Text
{
    class LineCollection : List<Line>
    {
    }
}
