using System.Collections.Generic;

namespace Obmevel.Report.Bookmarks
{
	/// <summary>
	/// Коллекция уровней закладок
	/// </summary>
    internal class LevelCollection : List<Level>
    {
        /// <summary>
		/// Конструктор
		/// </summary>
        public LevelCollection()
        { }
    }
}
