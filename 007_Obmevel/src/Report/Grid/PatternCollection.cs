using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
	/// <summary>
	/// Коллекция шаблонов.
	/// </summary>
	internal class PatternCollection:
		List<Pattern>
	{
		/// <summary>
		/// Инициализирует новый экземпляр типа PatternCollection.
		/// </summary>
		public PatternCollection()
		{
		}
	}
}
