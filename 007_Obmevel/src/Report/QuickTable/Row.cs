/*
 * Lays out one table row. Each cell gets a width summed from the table's columns over its ColSpan
 * and is measured into the shared composition. The row height becomes that of the tallest cell,
 * and every cell's area is then stretched to it and aligned. Measure is a resumable state machine:
 * Auto-height rows in Normal mode may split or move to the next area, while other heights and
 * flush modes are laid out in one pass. Each cell contributes one area, and the row's areas are
 * the last ones in the composition's content, which Stretch relies on.
 */
using System;
using System.Diagnostics;

using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Projection;
using Obmevel.Utils;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Строка QuickTable.
	/// </summary>
	internal class Row: Element, IRow
	{
		protected QuickTable _table;
		protected Height _height;
		protected CellCollection _cells;
		protected bool _keepSolid;
		protected bool _keepWithNext;
		/// <summary>
		/// Height the row took in its last Measure; Reset zeroes it.
		/// </summary>
		protected float _activeHeight;

		/// <summary>
		/// Инициализирует новый экземпляр типа Row.
		/// </summary>
		/// <param name="report">Отчет.</param>
		/// <param name="table">QuickTable.</param>
		public Row(Report report, QuickTable table):
			base(report)
		{
			_table = table;
			// Rows start with automatic height, sized by their tallest cell.
			_height = new AutoHeight();
			_cells = new CellCollection();
		}



		/// <summary>
		/// Возвращает тип элемента отчета.
		/// </summary>
		public override ElementType Type{
			get{return ElementType.QuickTableRow;}
		}





		#region IRow

		/// <summary>
		/// Возвращает QuickTable.
		/// </summary>
		public QuickTable Table{
			get{return _table;}
		}


		/// <summary>
		/// Возвращает или задает высоту.
		/// </summary>
		/// <remarks>Присваиваемое значее не может быть пустой ссылкой.</remarks>
		public Height Height{
			get{return _height;}
			set{
				if(value == null)
					throw new ArgumentNullException();
				_height = value;
			}
		}


		/// <summary>
		/// Задает высоту строки.
		/// </summary>
		/// <param name="value">Высота строки.</param>
		/// <see cref="Height.Parse(string)"/>
		public void SetHeight(string value)
		{
			_height = Height.Parse(value);
		}


		/// <summary>
		/// Возвращает коллекцию ячеек.
		/// </summary>
		public CellCollection Cells{
			get{return _cells;}
		}


		/// <summary>
		/// Возвращает или задает значение, указывающее, что строка должна быть цельной.
		/// </summary>
		public bool KeepSolid{
			get{return _keepSolid;}
			set{_keepSolid = value;}
		}


		/// <summary>
		/// Возвращает или задает значение, указывающее, что строка должна быть слита со строками следующими за ней.
		/// </summary>
		public bool KeepWithNext{
			get{return _keepWithNext;}
			set{_keepWithNext = value;}
		}


		/// <summary>
		/// Возвращает или задает фактическую высоту строки, полученную при разметке.
		/// </summary>
		public float ActiveHeight{
			get{return _activeHeight;}
			set{_activeHeight = value;}
		}






		/// <summary>
		/// Добавляет новую ячейку, интерпретируемую как группа ячеек (<see cref="ContainerCell"/>).
		/// </summary>
		public IContainerCell AddCell()
		{
			ContainerCell cell = new ContainerCell(_report, this);
			_cells.Add(cell);
			return cell;
		}


		/// <summary>
		/// Добавляет новую ячейку, содержащую текст.
		/// </summary>
		/// <param name="text">Текст.</param>
		/// <exception cref="ArgumentNullException"><paramref name="text"/> имеет пустую ссылку.</exception>
		public ITextCell AddCell(string text)
		{
			if(text == null) throw new ArgumentNullException("text");
			TextCell cell = new TextCell(_report, this, text);
			_cells.Add(cell);
			return cell;
		}


		/// <summary>
		/// Добавляет новую ячейку, содержащую изображение.
		/// </summary>
		/// <param name="image">Изображение.</param>
		/// <exception cref="ArgumentNullException"><paramref name="image"/> имеет пустую ссылку.</exception>
		public IImageCell AddCell(Image image)
		{
			if(image == null)
				throw new ArgumentNullException("image");
			ImageCell cell = new ImageCell(_report, this, image);
			_cells.Add(cell);
			return cell;
		}
		#endregion










		/// <summary>
		/// Получает набор сцен.
		/// </summary>
		/// <param name="composition">Область разметки.</param>
		/// <param name="graphics">Графическое представление.</param>
		/// <param name="mode">Режим разметки.</param>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
		{
			// Target height for non-Auto rows, recomputed on each call from the current residual
			// height. For example, Relative 25 with residual 200 gives 50 before any constraint.
			// Max takes all the residual height, a negative result is clamped to 0, and Auto
			// leaves 0.
			float fixedHeight = 0;
			switch(_height.Type){
			case HeightType.Fixed:
				fixedHeight = ((FixedHeight)_height).Value;
				break;
			case HeightType.Relative:
				RelativeHeight relHeight = (RelativeHeight)_height;
				fixedHeight = composition.ResidualHeight * relHeight.Value / 100f;
				if(relHeight.Constraint != null) fixedHeight = relHeight.Constraint.Apply(fixedHeight);
				break;
			case HeightType.Max:
				fixedHeight = composition.ResidualHeight;
				break;
			}
			if(fixedHeight < 0) fixedHeight = 0;

			for(;;){switch(_state){
			case MeasureState.Start:
				_freshBreak = false;
				switch(mode){
				case MeasureMode.Normal:
					_state = MeasureState.CheckOffset;
					break;
				case MeasureMode.Flush:
				case MeasureMode.MasterFlush:
					_state = MeasureState.Create;
					break;
				}
				break;
			case MeasureState.FreshBreak:
				_freshBreak = true;
				switch(mode){
				case MeasureMode.Normal:
					_state = MeasureState.CheckOffset;
					break;
				case MeasureMode.Flush:
				case MeasureMode.MasterFlush:
					_state = MeasureState.Create;
					break;
				}
				break;
			case MeasureState.CheckOffset:
				float hmin = 0;
				// Only non-Auto rows have a known minimum; an Auto row always proceeds and finds
				// out in Layout whether it fits.
				if(_height.Type != HeightType.Auto) hmin += fixedHeight;
				if(composition.ResidualHeight < hmin){
					_state = MeasureState.FreshBreak;
					return MeasureResult.BreakBefore;
				}
				_state = MeasureState.Create;
				break;
			case MeasureState.Create:
				// The scene is moved to the free space below the placed content while the cells
				// are measured. RestoreScene later puts it back, so each pass leaves the
				// composition's own scene unchanged.
				composition.SaveScene();
				composition.Scene.Top += composition.ActiveHeight;
				composition.Scene.Height = composition.ResidualHeight;
				// Only an Auto row in Normal mode can break; all others go to Flush and are laid
				// out at once.
				if(mode == MeasureMode.Normal && _height.Type == HeightType.Auto)
					_state = MeasureState.Layout;
				else
					_state = MeasureState.Flush;
				break;
			case MeasureState.Layout:
				// Index of the first area this row adds; everything from here on is removed if the
				// row must move.
				int markLeft = composition.Content.Count;
				bool breakBefore = false;
				bool contentBreak = false;
				float residualHeight = 0;
				bool empty = true;

				int col = 0;
				int cols = _table.Columns.Count;
				int pos = 0;
				int count = _cells.Count;
				while(!breakBefore && pos < count){
					Cell cell = _cells[pos];
					// The width sums the next ColSpan columns, capped at the column count: with
					// columns 40, 60 and 30, col 1 and ColSpan 3, the width is 60+30 = 90.
					if(!cell.Measured){
						float w = 0;
						int i = 0;
						int n = cell.ColSpan;
						while(i < n && col < cols){
							w += _table.Columns[col++];
							i++;
						}
						cell.ActiveWidth = w;
						MeasureResult r = cell.Measure(composition, graphics, MeasureMode.Normal);
						switch(r){
						case MeasureResult.BreakBefore:
							breakBefore = true;
							break;
						case MeasureResult.ContentBreak:
							contentBreak = true;
							break;
						}
						if(!breakBefore){
							// The cell's area is taken as the last content entry. The row height
							// is that of the tallest non-empty area, including its vertical
							// spacings.
							Area area = composition.Content[composition.Content.Count - 1];
							if(!area.Empty){
								float h = area.Height + area.Spacings.Top + area.Spacings.Bottom;
								if(residualHeight < h) residualHeight = h;
								empty = false;
							}
						}
					}
					else{
						// A cell already marked Measured only advances the column and gets an
						// empty placeholder area with its own geometry. This keeps one area per
						// cell for the stretching below.
						col += cell.ColSpan;
						Area area = new Area();
						area.Left = composition.Scene.Left + cell.Spacings.Left;
						area.Top = composition.Scene.Top + cell.Spacings.Top;
						area.Width = cell.ActiveWidth - cell.Spacings.Left - cell.Spacings.Right;
						area.Borders = cell.Borders;
						area.Spacings = cell.Spacings;
						area.Paddings = cell.Paddings;
						area.Background = cell.Background;
						composition.Content.Add(area);
						area.Parent = composition;
					}
					// Each cell moves the scene's left edge by its width, so the next cell starts
					// to its right.
					composition.Scene.Left += cell.ActiveWidth;
					pos++;
				}
				// A solid row that would split on a non-fresh area moves whole instead.
				if(!_freshBreak && _keepSolid && contentBreak) breakBefore = true;
				// The row is undone: its cells are reset, its areas removed and the scene
				// restored. On a non-fresh area, the row moves to the next area. On a fresh area
				// it cannot move further, so it is redone in Flush on this area.
				if(breakBefore){
					Reset();
					composition.Content.RemoveRange(markLeft, composition.Content.Count - markLeft);
					composition.RestoreScene();
					if(!_freshBreak){
						_state = MeasureState.FreshBreak;
						return MeasureResult.BreakBefore;
					}
					composition.SaveScene();
					composition.Scene.Top += composition.ActiveHeight;
					composition.Scene.Height = composition.ResidualHeight;
					_state = MeasureState.Flush;
				}
				else{
					// A row whose cells are all empty adds nothing. Otherwise each area is matched
					// to its cell by its offset from markLeft and stretched to the row height
					// minus its own spacings. The cell then aligns its content in it.
					if(empty){
						composition.Content.RemoveRange(markLeft, composition.Content.Count - markLeft);
					}
					else{
						pos = markLeft;
						count = composition.Content.Count;
						while(pos < count){
							Cell cell = _cells[pos - markLeft];
							Area area = composition.Content[pos];
							area.Height = residualHeight - area.Spacings.Top - area.Spacings.Bottom;
							area.ResetScene();
							cell.Align(area);
							pos++;
						}
						composition.ActiveHeight += residualHeight;
					}
					_activeHeight = residualHeight;
					composition.RestoreScene();
					// The row is placed, but some cell continues in the next area; FreshBreak
					// resumes it there.
					if(contentBreak){
						_state = MeasureState.FreshBreak;
						return MeasureResult.ContentBreak;
					}
					_state = MeasureState.End;
				}
				break;
			case MeasureState.Flush:
				int markRight = composition.Content.Count;
				float maxHeight = 0;
				bool allEmpty = true;

				col = 0;
				cols = _table.Columns.Count;
				pos = 0;
				count = _cells.Count;
				while(pos < count){
					Cell cell = _cells[pos];
					bool addArea = true;
					if(!cell.Measured){
						float w = 0;
						int i = 0;
						int n = cell.ColSpan;
						while(i < n && col < cols){
							w += _table.Columns[col++];
							i++;
						}
						cell.ActiveWidth = w;
						int mark = composition.Content.Count;
						cell.Measure(composition, graphics, MeasureMode.MasterFlush);
						int newCount = composition.Content.Count;
						// A cell that added an area supplies it. If it added none, a placeholder
						// is added below so that each cell still has one area.
						if(mark < newCount){
							Area area = composition.Content[composition.Content.Count - 1];
							if(!area.Empty){
								float h = area.Height + area.Spacings.Top + area.Spacings.Bottom;
								if(maxHeight < h) maxHeight = h;
								allEmpty = false;
							}
							addArea = false;
						}
					}
					else{
						col += cell.ColSpan;
					}
					if(addArea){
						Area area = new Area();
						area.Left = composition.Scene.Left + cell.Spacings.Left;
						area.Top = composition.Scene.Top + cell.Spacings.Top;
						area.Width = cell.ActiveWidth - cell.Spacings.Left - cell.Spacings.Right;
						area.Borders = cell.Borders;
						area.Spacings = cell.Spacings;
						area.Paddings = cell.Paddings;
						area.Background = cell.Background;
						composition.Content.Add(area);
						area.Parent = composition;
					}
					composition.Scene.Left += cell.ActiveWidth;
					pos++;
				}
				if(allEmpty){
					composition.Content.RemoveRange(markRight, composition.Content.Count - markRight);
				}
				else{
					// Non-Auto rows take their target height regardless of content; Auto rows use
					// the tallest cell.
					if(_height.Type != HeightType.Auto) maxHeight = fixedHeight;
					pos = markRight;
					count = composition.Content.Count;
					while(pos < count){
						Cell cell = _cells[pos - markRight];
						Area area = composition.Content[pos];
						area.Height = maxHeight - area.Spacings.Top - area.Spacings.Bottom;
						area.ResetScene();
						cell.Align(area);
						pos++;
					}
					composition.ActiveHeight += maxHeight;
				}
				_activeHeight = maxHeight;
				composition.RestoreScene();
				_state = MeasureState.End;
				break;
			case MeasureState.End:
				return MeasureResult.Ok;
			}}
		}




		/// <summary>
		/// Выравнивает ячейки строки по общей высоте.
		/// Вызов должен осуществляться после того, как была подсчитана реальная высота строки.
		/// </summary>
		/// <param name="composition">Текущая область разметки.</param>
		public void Stretch(Composition composition)
		{
			// The row's areas must be the last _cells.Count entries of the content, so this must
			// run right after the row is measured. Each area is extended down to the scene's
			// bottom, minus its bottom spacing.
			float bottom = composition.Scene.Top + composition.Scene.Height;
			int pos = composition.Content.Count - _cells.Count;
			foreach(Cell cell in _cells){
				Area area = composition.Content[pos];
				area.Height = bottom - area.Top - area.Spacings.Bottom;
				area.ResetScene();
				cell.Align(area);
				pos++;
			}
		}








		/// <summary>
		/// Сбрасывает состояние элемента отчета и дочерние элементы (если имеются) к первоначальному виду и готовит их к новой разметке в области просмотра.
		/// </summary>
		public override void Reset()
		{
			// Cells keep their own measuring progress, so they are reset with the row.
			foreach(Cell cell in _cells){
				cell.Reset();
			}
			_activeHeight = 0;
			base.Reset();
		}








		/// <summary>
		/// Обрабатывает активную структуру (дерево) проекции.
		/// </summary>
		/// <param name="visitor">Посетитель.</param>
		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			foreach(Cell cell in _cells){
				cell.Process(visitor);
			}
			visitor.Exit(this);
		}
	}
}
