using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
    /// <summary>
    /// List of row elements
    /// </summary>
	internal class RowCollection: List<Row>
	{
	}
    
}
