/*
 * Typed list of grid cells, adding nothing beyond List<Cell>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
	internal class CellCollection: List<Cell>
	{
	}
}
