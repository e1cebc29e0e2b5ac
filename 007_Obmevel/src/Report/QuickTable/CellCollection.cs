using System.Collections.Generic;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Cells collection.
	/// </summary>
	internal class CellCollection : List<Cell>
	{
		/// <summary>
		/// Creates a new instance of CellCollection.
		/// </summary>
		public CellCollection()
		{
		}
	}
}
