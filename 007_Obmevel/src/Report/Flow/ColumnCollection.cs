/*
 * Typed list of flow columns, adding nothing to List<Column>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Flow
{
	internal class ColumnCollection:List<Column>
	{
		public ColumnCollection() {}
	}
}
