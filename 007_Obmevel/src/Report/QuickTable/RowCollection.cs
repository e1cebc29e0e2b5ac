using System.Collections.Generic;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Коллекция строк.
	/// </summary>
	internal class RowCollection:
		List<Row>
	{
		/// <summary>
		/// Инициализирует новый экземпляр типа RowCollection.
		/// </summary>
		public RowCollection()
		{
		}
	}
}
