/*
 * Typed list of grid columns, adding nothing beyond List<Column>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
	internal class ColumnCollection: List<Column>
	{
	}
}
