namespace Obmevel.Report.Grid
{
	/// <summary>
	/// Менеджер границ.
	/// </summary>
	/// <remarks>
	/// Производит расчет координат границ с учетом перекрытия (объединения) ячеек.
	/// </remarks>
	internal class BoundsManager
	{
		private Entry[] _buffer;






		/// <summary>
		/// Инициализирует новый экземпляр типа BoundsManager.
		/// </summary>
		/// <param name="capacity">Вместимость.</param>
		public BoundsManager(int capacity)
		{
			// One entry is created per slot up front, so the indexer returns null only where null
			// has been assigned.
			_buffer = new Entry[capacity];
			for(int i = 0; i < capacity; i++){
				_buffer[i] = new Entry();
			}
		}







		/// <summary>
		/// Возвращает или задает элемент по его позиции.
		/// </summary>
		/// <param name="index">Позиция элемента.</param>
		public Entry this[int index]{
			get{return _buffer[index];}
			set{_buffer[index] = value;}
		}


		/// <summary>
		/// Сброс состояния.
		/// </summary>
		public void Reset()
		{
			// Min and Max are left as they are; only the merge state is cleared.
			foreach(var entry in _buffer){
				entry.SkipCounter = 0;
				entry.Cell = null;
			}
		}


		/// <summary>
		/// Переход к следующей строке.
		/// </summary>
		/// <remarks>
		/// Уменьшает на единицу счетчик пропуска.
		/// </remarks>
		public void Next()
		{
			foreach(var entry in _buffer){
				// Counters stop at zero. A counter of 2 reaches 0 after two rows, and the counter
				// marks rows still covered by a vertically merged cell.
				if(entry.SkipCounter > 0) entry.SkipCounter--;
			}
		}








		#region Entry
		/// <summary>
		/// Запись информации о текущем столбце.
		/// </summary>
		public class Entry
		{
			private int _skipCounter;
			private Cell _cell;
			private float _min;
			private float _max;





			/// <summary>
			/// Возвращает или задает счетчик пропуска.
			/// </summary>
			/// <remarks>
			/// Содержит количество строк, которые нужно пропустить после строки с текущей ячейкой.
			/// Задается при операции объединения ячеек по вертикали.
			/// </remarks>
			public int SkipCounter{
				get{return _skipCounter;}
				set{_skipCounter = value;}
			}


			/// <summary>
			/// Возвращает или задает текущую ячейку.
			/// </summary>
			public Cell Cell{
				get{return _cell;}
				set{_cell = value;}
			}


			/// <summary>
			/// Возвращает или задает нижнюю границу идентифицируемой области.
			/// </summary>
			public float Min{
				get{return _min;}
				set{_min = value;}
			}


			/// <summary>
			/// Возвращает или задает верхнюю границу идентифицируемой области.
			/// </summary>
			public float Max{
				get{return _max;}
				set{_max = value;}
			}
		}
		#endregion
	}
}
