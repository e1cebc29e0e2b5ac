using System;

using Obmevel.Graphics;
using Obmevel.Report;

namespace Obmevel.Report.Grid
{
	/// <summary>
	/// Разделитель Grid.
	/// </summary>
	/// <remarks>
	/// На самом деле разделитель является строкой, реализация схожа с <see cref="QuickTable.Row"/>.
	/// </remarks>
	internal class Divider:
		Row,
		IDivider
	{
		private bool _inner;





		/// <summary>
		/// Инициализирует новый экземпляр типа Divider.
		/// </summary>
		/// <param name="report">Отчет.</param>
		/// <param name="grid">Grid.</param>
		public Divider(Report report, Grid grid):
			base(report, grid)
		{
		}








		#region IRow
		/// <summary>
		/// Возвращает тип элемента отчета.
		/// </summary>
		public override ElementType Type{
			get{return ElementType.GridDivider;}
		}


		/// <summary>
		/// Возвращает или задает значение, указывающее, что данный разделитель находится внутри (между) строк.
		/// </summary>
		/// <remarks>
		/// Если разделитель не является <see cref="Inner">внутренним</see>, значит он является шапкой (если находится до всех строк) или подвалом (если после всех строк).
		/// </remarks>
		public bool Inner{
			get{return _inner;}
			set{_inner = value;}
		}
		#endregion










		/// <summary>
		/// Применяет шаблон к ячейке.
		/// </summary>
		/// <param name="cell">Ячейка.</param>
		protected override void ApplyPattern(ICell cell)
		{
			// Without a grid pattern the cell is left as it is. With one, the divider's cell
			// pattern is applied instead of a row's.
			if(_grid.Pattern != null) _grid.Pattern.Divider.Cell.Apply(cell);
		}








		/// <summary>
		/// Обрабатывает активную структуру (дерево) проекции.
		/// </summary>
		/// <param name="visitor">Посетитель.</param>
		public override void Process(Visitor visitor)
		{
			// The visitor sees the divider before its cells and leaves it after them, in the same
			// order as a row.
			visitor.Process(this);
			foreach(Cell cell in _cells){
				cell.Process(visitor);
			}
			visitor.Exit(this);
		}
	}
}
