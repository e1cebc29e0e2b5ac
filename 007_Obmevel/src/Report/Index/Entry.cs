using System;
using Obmevel.Report.Targets;

namespace Obmevel.Report.Index
{
	/// <summary>
	/// Статья (Раздел, Категория)
	/// </summary>
	internal class Entry
	{
		#region Поля
		private string _path;
		private string _caption;
		private int _level;
		private TargetCollection _targets;
		#endregion

		#region Конструктор
		/// <summary>
		/// Создание элемента
		/// </summary>
		/// <param name="path">Путь</param>
		/// <param name="caption">Заголовок</param>
		/// <param name="level">Уровень</param>
		public Entry(string path, string caption, int level)
		{
			_path = path;
			_caption = caption;
			_level = level;
			_targets = new TargetCollection();
		}
		#endregion

		#region Свойства
		/// <summary>
		/// Путь статьи указателя
		/// </summary>
		public string Path
		{ get { return _path; } }

		/// <summary>
		/// Заголовок статьи указателя
		/// </summary>
		public string Caption
		{ get { return _caption; } }

		/// <summary>
		/// Уровень (глубина) статьи указателя
		/// </summary>
		public int Level
		{ get { return _level; } }

		/// <summary>
		/// Коллекция целей статьи указателя
		/// </summary>
		public TargetCollection Targets
		{ get { return _targets; } }
		#endregion
	}
}
