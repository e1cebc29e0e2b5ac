using System.Collections.Generic;

namespace Obmevel.Report.QuickList
{
	/// <summary>
	/// Коллекция элементов списка.
	/// </summary>
	internal class ItemCollection: List<Item>
	{
		/// <summary>
		/// Инициализирует новый экземпляр типа ItemCollection.
		/// </summary>
		public ItemCollection()
		{
		}
	}
}
