/*
 * List of slot cells, adding nothing to List<Cell>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Slot
{
    internal class CellCollection: List<Cell>
    {
    }
    
}
