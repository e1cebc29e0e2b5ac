using System;
using Obmevel.Graphics;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Index;
using Obmevel.Report.Targets;

namespace Obmevel.Report.Index
{
	/// <summary>
	/// Строка указателя
	/// </summary>
	internal class Item
		: Element
	{
		#region Поля
		private Index _index;
		private Level _level;
		private string _caption;
		private TargetCollection _targets;
		#endregion

		#region Конструктор
		/// <summary>
		/// Создание элемента
		/// </summary>
		/// <param name="report">Отчет</param>
		/// <param name="index">Содержащий указатель</param>
		/// <param name="level">Уровневый элемент</param>
		/// <param name="caption">Текст строки указателя</param>
		/// <param name="targets">Коллекция целей на документе (страницы)</param>
		public Item(Report report, Index index, Level level, string caption, TargetCollection targets)
			: base(report)
		{
			_index = index;
			_level = level;
			_caption = caption;
			_targets = targets;
		}
		#endregion

		#region Свойства
		/// <summary>
		/// Тип элемента
		/// </summary>
		public override ElementType Type
		{ get { return ElementType.IndexItem; } }

		/// <summary>
		/// Содержащий указатель
		/// </summary>
		public Index Index
		{ get { return _index; } }

		/// <summary>
		/// Уровневый элемент
		/// </summary>
		public Level Level
		{ get { return _level; } }

		/// <summary>
		/// Текст строки указателя
		/// </summary>
		public string Caption
		{ get { return _caption; } }

		/// <summary>
		/// Коллекция целей на документе (страницы)
		/// </summary>
		public TargetCollection Targets
		{ get { return _targets; } }
		#endregion

		#region Измерение
		/// <summary>
		/// Измерить элемент
		/// </summary>
		/// <param name="composition">Раскладка элементов текущего контейнера и текущая область для размещения элемента</param>
		/// <param name="graphics">Интерфейс рисования</param>
		/// <param name="mode">Режим измерения</param>
		/// <returns>Результат измерения</returns>
		public override MeasureResult Measure(Obmevel.Report.Projection.Composition composition, Obmevel.Graphics.IGraphics graphics, MeasureMode mode)
		{
			Obmevel.Report.Projection.Index.ItemArea area = null;
			// Задание стилевых характеристик шрифта
			graphics.Font = _level.Style.Font;
			// Определение высоты элемента
			float height = graphics.FontMetrics.Height + _level.Indents.Top + _level.Indents.Bottom;
			while (true)
			{
				switch (_state)
				{
					case MeasureState.Start:
						_freshBreak = false;
						// Смещение состояния
						switch (mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
							case MeasureMode.MasterFlush:
							// Both flush modes place the row whenever any height is left, even if
							// less than a full row.
							case MeasureMode.Flush:
								if (composition.ResidualHeight > 0)
									_state = MeasureState.Create;
								else
									_state = MeasureState.End;
								break;
						}
						break;
					case MeasureState.FreshBreak:
						_freshBreak = true;
						// Смещение состояния
						switch (mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
							case MeasureMode.MasterFlush:
							case MeasureMode.Flush:
								if (composition.ResidualHeight > 0)
									_state = MeasureState.Create;
								else
									_state = MeasureState.End;
								break;
						}
						break;
					case MeasureState.CheckOffset:
						// Проверка свободного места
						if (composition.ResidualHeight < height)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.BreakBefore;
						}
						// Смещение состояния
						_state = MeasureState.Create;
						break;
					case MeasureState.Create:
						// Формирование элемента раскладки строки
						area = new Obmevel.Report.Projection.Index.ItemArea(this);
						area.Parent = composition;
						area.Left = composition.Scene.Left;
						area.Top = composition.Scene.Top + composition.ActiveHeight;
						area.Width = composition.Scene.Width;
						area.Height = height;
						// The level indents become paddings, so the caption sits inside the same
						// height that was counted above.
						area.Paddings = new Paddings(_level.Indents.Left, _level.Indents.Right, _level.Indents.Top, _level.Indents.Bottom);
						area.ResetScene();
						// Смещение состояния
						_state = MeasureState.Layout;
						break;
					case MeasureState.Layout:
						// Добавление области в композицию родителя
						composition.Content.Add(area);
						// Увеличение активной высоты родителя
						composition.ActiveHeight += height;
						// Смещение состояния
						_state = MeasureState.End;
						break;
					case MeasureState.End:
						return MeasureResult.Ok;
				}
			}
		}
		#endregion

		#region Посетитель
		/// <summary>
		/// Обработать посетителя
		/// </summary>
		/// <param name="visitor">Посетитель</param>
		/// <remarks>Обработать элемент вместе со всеми вложенными</remarks>
		public override void Process(Visitor visitor)
		{
			// Обработка строки
			visitor.Process(this);
			// Обработка выхода из строки
			visitor.Exit(this);
		}
		#endregion
	}
}
