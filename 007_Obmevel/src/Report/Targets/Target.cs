namespace Obmevel.Report.Targets
{
	/// <summary>
	/// Общий класс настроек назначения для вывода сгененрированного отчета.
	/// Определяет имя настройки генерации и параметры назначения.
	/// </summary>
	class Target
	{
		string _name;
		string _caption;
		Projection.Destination _destination;

		/// <summary>
		/// Конструктор для настройки генерации
		/// </summary>
		/// <param name="name">Имя генератора</param>
		/// <param name="caption">Заголовок генератора</param>
		public Target(string name, string caption)
		{
			_name = name;
			_caption = caption;
			// The destination is always created here, so Destination is never null after
			// construction. Its settings are changed through the returned instance, while name and
			// caption stay fixed once set.
			_destination = new Projection.Destination();
		}

		/// <summary>
		/// Имя генератора
		/// </summary>
		public string Name { get { return _name; } }

		/// <summary>
		/// Заголовок генератора
		/// </summary>
		public string Caption { get { return _caption; } }

		/// <summary>
		/// Параметры назначения
		/// </summary>
		public Projection.Destination Destination { get { return _destination; } }
	}
}
