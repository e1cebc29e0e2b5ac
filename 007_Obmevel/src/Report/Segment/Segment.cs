using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Projection;

namespace Obmevel.Report.Segment
{
	/// <summary>
	/// Сегмент
	/// </summary>
	internal class Segment
		: DecoratedBlock, ISegment
	{
		#region Поля
		private ContentAlignment _alignment;
		private bool _stretch;
		private HeaderCollection _headers;
		private FooterCollection _footers;
		private ElementCollection _content;
		// Динамические данные
		private HeaderCollection _bodyHeaders;
		private FooterCollection _bodyFooters;
		private int _bodyCounter;
		private int _marker;
		#endregion

		#region Конструктор
		public Segment(Report report)
			: base(report)
		{
			_alignment = new ContentAlignment();
			_headers = new HeaderCollection();
			_footers = new FooterCollection();
			_content = new ElementCollection();
			// Динамические данные
			_bodyHeaders = new HeaderCollection();
			_bodyFooters = new FooterCollection();
		}
		#endregion

		#region Свойства
		/// <summary>
		/// Тип элемента
		/// </summary>
		public override ElementType Type
		{ get { return ElementType.Segment; } }

		/// <summary>
		/// Выравнивание содержимого тела
		/// </summary>
		public ContentAlignment Alignment
		{
			get { return _alignment; }
			set
			{
				if (value == null)
					throw new ArgumentNullException();
				_alignment = value;
			}
		}

		/// <summary>
		/// Растягивать содержимое
		/// </summary>
		public bool Stretch
		{
			get { return _stretch; }
			set { _stretch = value; }
		}

		/// <summary>
		/// Коллекция колонтитулов верхних
		/// </summary>
		public HeaderCollection Headers
		{ get { return _headers; } }

		/// <summary>
		/// Коллекция колонтитулов нижних
		/// </summary>
		public FooterCollection Footers
		{ get { return _footers; } }

		/// <summary>
		/// Коллекция содержимого тела
		/// </summary>
		public ElementCollection Content
		{ get { return _content; } }
		#endregion

		#region Интерфейс ISegment
		/// <summary>
		/// Определить выравнивание содержимого тела
		/// </summary>
		/// <param name="value">Выравнивание сторон</param>
		/// <remarks>Выполняется разбор переданной через параметр строки.</remarks>
		public void SetAlignment(string value)
		{ _alignment = ContentAlignment.Parse(value); }

		/// <summary>
		/// Добавление верхнего колонтитула в коллекцию верхних колонтитулов сегмента
		/// </summary>
		/// <returns>Сформированный верхний колонтитул</returns>
		public IHeader AddHeader()
		{
			Header header = new Header(_report, this);
			_headers.Add(header);
			return header;
		}

		/// <summary>
		/// Добавление нижнего колонтитула в коллекцию нижних колонтитулов сегмента
		/// </summary>
		/// <returns>Сформированный нижний колонтитул</returns>
		public IFooter AddFooter()
		{
			Footer footer = new Footer(_report, this);
			_footers.Add(footer);
			return footer;
		}

		/// <summary>
		/// Добавление сегмента в тело сегмента
		/// </summary>
		/// <returns>Сформированный сегмент</returns>
		public ISegment AddSegment()
		{
			Segment segment = new Segment(_report);
			_content.Add(segment);
			return segment;
		}

		/// <summary>
		/// Добавление быстрого текста в тело сегмента
		/// </summary>
		/// <param name="text">Текст</param>
		/// <returns>Сформированный быстрый текст</returns>
		public Obmevel.Report.QuickText.IQuickText AddQuickText(string text)
		{
			if (text == null)
				throw new ArgumentNullException("text");
			Obmevel.Report.QuickText.QuickText quickText = new Obmevel.Report.QuickText.QuickText(_report, text);
			_content.Add(quickText);
			return quickText;
		}

		/// <summary>
		/// Добавление быстрого изображения в тело сегмента
		/// </summary>
		/// <param name="image">Изображение</param>
		/// <returns>Сформированное быстрое изображение</returns>
		public IQuickImage AddQuickImage(Obmevel.Graphics.Image image)
		{
			if (image == null)
				throw new ArgumentNullException("image");
			QuickImage quickImage = new QuickImage(_report, image);
			_content.Add(quickImage);
			return quickImage;
		}

		/// <summary>
		/// Добавление быстрого списка в тело сегмента
		/// </summary>
		/// <returns>Сформированный быстрый список</returns>
		public Obmevel.Report.QuickList.IQuickList AddQuickList()
		{
			Obmevel.Report.QuickList.QuickList quickList = new Obmevel.Report.QuickList.QuickList(_report);
			_content.Add(quickList);
			return quickList;
		}

		/// <summary>
		/// Добавление быстрой таблицы в тело сегмента
		/// </summary>
		/// <returns>Сформированная быстрая таблица</returns>
		public Obmevel.Report.QuickTable.IQuickTable AddQuickTable()
		{
			Obmevel.Report.QuickTable.QuickTable quickTable = new Obmevel.Report.QuickTable.QuickTable(_report);
			_content.Add(quickTable);
			return quickTable;
		}

		/// <summary>
		/// Добавление текста в тело сегмента
		/// </summary>
		/// <returns>Сформированный текст</returns>
		public Obmevel.Report.Text.IText AddText()
		{
			Obmevel.Report.Text.Text text = new Obmevel.Report.Text.Text(_report);
			_content.Add(text);
			return text;
		}

		/// <summary>
		/// Добавление изображения в тело сегмента
		/// </summary>
		/// <param name="image">Изображение</param>
		/// <returns>Сформированное изображение</returns>
		public IImage AddImage(Obmevel.Graphics.Image image)
		{
			if (image == null)
				throw new ArgumentNullException("image");
			Image imgElement = new Image(_report, image);
			_content.Add(imgElement);
			return imgElement;
		}

		/// <summary>
		/// Добавление метафайла в тело сегмента
		/// </summary>
		/// <param name="metafile">Метафайл</param>
		/// <returns>Сформированный метафайл</returns>
		public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
		{
			if (metafile == null)
				throw new ArgumentNullException("metafile");
			Metafile mtfElement = new Metafile(_report, metafile);
			_content.Add(mtfElement);
			return mtfElement;
		}

		/// <summary>
		/// Добавление линии в тело сегмента
		/// </summary>
		/// <returns>Сформированная линия</returns>
		public IRule AddRule()
		{
			Rule rule = new Rule(_report);
			_content.Add(rule);
			return rule;
		}

		/// <summary>
		/// Добавление разрыва в тело сегмента
		/// </summary>
		/// <returns>Сформированный разрыв</returns>
		public IGap AddGap()
		{
			Gap gap = new Gap(_report);
			_content.Add(gap);
			return gap;
		}

		/// <summary>
		/// Добавление группы в тело сегмента
		/// </summary>
		/// <returns>Сформированная группа</returns>
		public IGroup AddGroup()
		{
			Group group = new Group(_report);
			_content.Add(group);
			return group;
		}

		/// <summary>
		/// Добавление связки в тело сегмента
		/// </summary>
		/// <returns>Сформированная связка</returns>
		public IChain AddChain()
		{
			Chain chain = new Chain(_report);
			_content.Add(chain);
			return chain;
		}

		/// <summary>
		/// Добавление бэнда в тело сегмента
		/// </summary>
		/// <returns>Сформированный бэнд</returns>
		public Obmevel.Report.Band.IBand AddBand()
		{
			Obmevel.Report.Band.Band band = new Obmevel.Report.Band.Band(_report);
			_content.Add(band);
			return band;
		}

		/// <summary>
		/// Добавление таблицы в тело сегмента
		/// </summary>
		/// <returns>Сформированная таблица</returns>
		public Obmevel.Report.Table.ITable AddTable()
		{
			Obmevel.Report.Table.Table table = new Obmevel.Report.Table.Table(_report);
			_content.Add(table);
			return table;
		}

		/// <summary>
		/// Добавление сетки в тело сегмента
		/// </summary>
		/// <returns>Сформированная сетка</returns>
		public Obmevel.Report.Grid.IGrid AddGrid()
		{
			Obmevel.Report.Grid.Grid grid = new Obmevel.Report.Grid.Grid(_report);
			_content.Add(grid);
			return grid;
		}

		/// <summary>
		/// Добавление потока ячеек в тело сегмента
		/// </summary>
		/// <returns>Сформированный поток</returns>
		public Obmevel.Report.Flow.IFlow AddFlow()
		{
			Obmevel.Report.Flow.Flow flow = new Obmevel.Report.Flow.Flow(_report);
			_content.Add(flow);
			return flow;
		}

		/// <summary>
		/// Добавление списка в тело сегмента
		/// </summary>
		/// <returns>Сформированный список</returns>
		public Obmevel.Report.List.IList AddList()
		{
			Obmevel.Report.List.List list = new Obmevel.Report.List.List(_report);
			_content.Add(list);
			return list;
		}

		/// <summary>
		/// Добавление дерева в тело сегмента
		/// </summary>
		/// <returns>Сформированное дерево</returns>
		public Obmevel.Report.Tree.ITree AddTree()
		{
			Obmevel.Report.Tree.Tree tree = new Obmevel.Report.Tree.Tree(_report);
			_content.Add(tree);
			return tree;
		}

		/// <summary>
		/// Добавление координатной плоскости в тело сегмента
		/// </summary>
		/// <returns>Сформированная координатная плоскость</returns>
		public ISite AddSite()
		{
			Site site = new Site(_report);
			_content.Add(site);
			return site;
		}

		/// <summary>
		/// Добавление холста в тело сегмента
		/// </summary>
		/// <returns>Сформированный холст</returns>
		public ICanvas AddCanvas()
		{
			Canvas canvas = new Canvas(_report);
			_content.Add(canvas);
			return canvas;
		}

		/// <summary>
		/// Добавление вращателя в тело сегмента
		/// </summary>
		/// <returns>Сформированный вращатель</returns>
		public IRotator AddRotator()
		{
			Rotator rotator = new Rotator(_report);
			_content.Add(rotator);
			return rotator;
		}

		/// <summary>
		/// Добавление контейнера в тело сегмента
		/// </summary>
		/// <param name="name">Имя контейнера</param>
		/// <returns>Сформированный контейнер</returns>
		public IContainer AddContainer(string name)
		{
			if (name == null)
				throw new ArgumentNullException("name");
			Container container = new Container(_report, name);
			_content.Add(container);
			return container;
		}

		/// <summary>
		/// Добавление условия в тело сегмента
		/// </summary>
		/// <param name="container">Контейнер</param>
		/// <param name="fit">Необходимость пометки как FIT</param>
		/// <returns>Сформированное условие</returns>
		public ICondition AddCondition(IContainer container, bool fit)
		{
			if (container == null)
				throw new ArgumentNullException("container");
			// The cast needs a container made by this engine; the condition is registered both in
			// the container and in the body.
			Container cont = (Container)container;
			Condition condition = new Condition(_report, cont, fit);
			cont.Conditions.Add(condition);
			_content.Add(condition);
			return condition;
		}

		/// <summary>
		/// Добавление растягивателя в тело сегмента
		/// </summary>
		/// <returns>Сформированный растягиватель</returns>
		public IStretcher AddStretcher()
		{
			Stretcher stretcher = new Stretcher(_report);
			_content.Add(stretcher);
			return stretcher;
		}

		/// <summary>
		/// Добавление заглушки в тело сегмента
		/// </summary>
		public void AddDummy()
		{
			Dummy dummy = new Dummy(_report);
			_content.Add(dummy);
		}

		/// <summary>
		/// Добавление разрыва страницы в тело сегмента
		/// </summary>
		public void AddPageBreak()
		{
			PageBreak pageBreak = new PageBreak(_report);
			_content.Add(pageBreak);
		}

		/// <summary>
		/// Добавление оглавления в тело сегмента
		/// </summary>
		/// <returns>Сформированное оглавление</returns>
		public Obmevel.Report.TOC.ITOC AddTOC()
		{
			Obmevel.Report.TOC.TOC toc = new Obmevel.Report.TOC.TOC(_report);
			// Only one table of contents per report: later calls return a new object that is
			// neither added to the content nor registered.
			if (_report.TOC == null)
			{
				_content.Add(toc);
				_report.TOC = toc;
			}
			return toc;
		}

		/// <summary>
		/// Добавление указателя в тело сегмента
		/// </summary>
		/// <returns>Сформированный указатель</returns>
		public Obmevel.Report.Index.IIndex AddIndex()
		{
			Obmevel.Report.Index.Index index = new Obmevel.Report.Index.Index(_report);
			// Only one index per report, with the same rule as for the table of contents.
			if (_report.Index == null)
			{
				_content.Add(index);
				_report.Index = index;
			}
			return index;
		}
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
			Obmevel.Report.Projection.Composition segment = null;
			Obmevel.Report.Projection.Composition area = null;
			Obmevel.Report.Projection.Composition header = null;
			Obmevel.Report.Projection.Composition footer = null;
			// Measure is a resumable state machine: it returns BreakBefore or ContentBreak midway
			// and continues from _state on the next call, with _marker and _bodyCounter carrying
			// progress between pages.
			while (true)
			{
				switch (_state)
				{
					case MeasureState.Start:
						// The header and footer lists are rebuilt here on every Start, so Reset
						// must clear them first or each pass would append the same entries again.
						_freshBreak = false;
						// Формирование списка колонтитулов сегмента
						foreach (Header dHeader in _headers)
						{
							_bodyHeaders.Add(dHeader);
						}
						foreach (Footer dFooter in _footers)
						{
							_bodyFooters.Add(dFooter);
						}
						// Смещение состояния
						switch (mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
							case MeasureMode.Flush:
								if (composition.ResidualHeight > 0)
									_state = MeasureState.Create;
								else
									_state = MeasureState.End;
								break;
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						break;
					case MeasureState.FreshBreak:
						// FreshBreak marks that this call starts on a fresh area after a break,
						// which lets the layout loop force out a first element that still does not
						// fit.
						_freshBreak = true;
						// Смещение состояния
						switch (mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
							case MeasureMode.Flush:
								if (composition.ResidualHeight > 0)
									_state = MeasureState.Create;
								else
									_state = MeasureState.End;
								break;
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						break;
					case MeasureState.CheckOffset:
						// Определение высоты отступов
						float spacer = _spacings.Top + _spacings.Bottom;
						// Проверка доступного пространства по высоте
						if (composition.ResidualHeight < spacer)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.BreakBefore;
						}
						// Смещение состояния
						_state = MeasureState.Create;
						break;
					case MeasureState.Create:
						// Формирование элемента раскладки сегмента
						segment = new Obmevel.Report.Projection.Composition();
						segment.Parent = composition;
						segment.Left = composition.Scene.Left + _spacings.Left;
						// The segment starts below what the parent has already used, so the
						// parent's ActiveHeight must be current before Create runs.
						segment.Top = composition.Scene.Top + composition.ActiveHeight + _spacings.Top;
						segment.Width = composition.Scene.Width - _spacings.Left - _spacings.Right;
						// Can go negative when spacings exceed the residual height in the flush
						// modes, since only Normal mode checks the space first.
						segment.Height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
						segment.Borders = this._borders;
						segment.Spacings = this._spacings;
						segment.Paddings = this._paddings;
						segment.Background = this._background;
						segment.ResetScene();
						// Определение последующего состояния
						if (mode == MeasureMode.Normal)
							_state = MeasureState.Layout;
						else
							_state = MeasureState.Flush;
						// Формирование элемента раскладки области сегмента
						area = new Obmevel.Report.Projection.Composition();
						area.Parent = segment;
						area.Left = segment.Scene.Left;
						area.Top = segment.Scene.Top;
						area.Width = segment.Scene.Width;
						area.Height = segment.Scene.Height;
						// Проверка списка верхних колонтитулов
						if (_bodyCounter < _bodyHeaders.Count)
						{
							Header measure = _bodyHeaders[_bodyCounter];
							// A header with no content takes no height and appends no repeat; the
							// list runs out sooner and later pages get none.
							if (measure.Content.Count > 0)
							{
								// Обработка флага повторения
								if (measure.Repeat)
									_bodyHeaders.Add(measure);
								// Формирование элемента раскладки для измерения колонтитула
								header = new Obmevel.Report.Projection.Composition();
								header.Parent = segment;
								// The header is measured on a fake composition of the whole
								// segment height only to learn its real height, which is then
								// taken off the body area.
								header.Fake = true;
								header.Left = segment.Scene.Left;
								header.Top = segment.Scene.Top;
								header.Width = segment.Scene.Width;
								header.Height = segment.Scene.Height;
								header.ResetScene();
								// Сброс колонтитула
								measure.Reset();
								// Измерение
								measure.Measure(header, graphics, MeasureMode.MasterFlush);
								// Определение действительной высоты элемента раскладки
								if (header.ResidualHeight > 0)
									header.Height -= header.ResidualHeight;
								// Уменьшение высоты эл.раскл.фрагмента
								area.Height -= header.Height;
							}
						}
						// Проверка списка нижних колонтитулов
						if (_bodyCounter < _bodyFooters.Count)
						{
							Footer measure = _bodyFooters[_bodyCounter];
							if (measure.Content.Count > 0)
							{
								// Обработка флага повторения
								if (measure.Repeat)
									_bodyFooters.Add(measure);
								// Формирование элемента раскладки для измерения колонтитула
								footer = new Obmevel.Report.Projection.Composition();
								footer.Parent = segment;
								footer.Fake = true;
								footer.Left = segment.Scene.Left;
								footer.Top = segment.Scene.Top;
								footer.Width = segment.Scene.Width;
								footer.Height = segment.Scene.Height;
								footer.ResetScene();
								// Сброс колонтитула
								measure.Reset();
								// Измерение
								measure.Measure(footer, graphics, MeasureMode.MasterFlush);
								// Определение действительной высоты элемента раскладки
								if (footer.ResidualHeight > 0)
									footer.Height -= footer.ResidualHeight;
								// Уменьшение высоты эл.раскл.фрагмента
								area.Height -= footer.Height;
							}
						}
						area.ResetScene();
						break;
					case MeasureState.Layout:
						// Объявление переменных процедуры раскладки
						bool breaker = false;
						// A local copy, because only the first element tried on a fresh area may
						// be forced; after any success it is cleared.
						bool freshbreak = _freshBreak;
						int marker = _marker;
						int limit = _content.Count;
						// Измерение элемента
						while (!breaker && marker < limit)
						{
							Element element = _content[marker];
							MeasureResult result = element.Measure(area, graphics, MeasureMode.Normal);
							if (result != MeasureResult.Ok)
							{
								// An element that will not fit even on a fresh area is flushed in
								// place and skipped, so an oversized element cannot stall the
								// layout for ever.
								if (freshbreak && result == MeasureResult.BreakBefore)
								{
									// Форсированный сброс единственного элемента на повторной области при недостатке места (ExactBreak)
									element.Measure(area, graphics, MeasureMode.Flush);
									marker++;
									// A break is asked for only if elements remain; if the forced
									// one was last, the loop ends and the state goes to End.
									if (marker < limit)
										breaker = true;
								}
								else
								{
									// Защита сегмента от зацикливания
									if (_marker == marker)
									{
										if (result == MeasureResult.BreakBefore)
										{
											_state = MeasureState.FreshBreak;
											return MeasureResult.BreakBefore;
										}
									}
									// Установка разрыва
									if (result == MeasureResult.PageBreak)
										marker++;
									breaker = true;
								}
							}
							else
							{
								// Смещение к следующему элементу
								marker++;
								freshbreak = false;
							}
						}
						// Добавление области в композицию родителя
						if (area.Content.Count > 0)
						{
							// Добавление элемента в контейнер
							composition.Content.Add(segment);
							// Увеличение счетчика 
							_bodyCounter++;
							// Проверка наличия и добавление эл.раскл. верхнего колонтитула
							if (header != null)
							{
								// Добавление эл.раскл. колонтитула сегмента в родительский контейнер
								segment.Content.Add(header);
								// Задание родителя для колонтитула
								header.Parent = segment;
								// Определение позиции колонтитула
								header.Top = segment.Scene.Top + segment.ActiveHeight;
								// Увеличение активной высоты родительского контейнера
								segment.ActiveHeight += header.Height;
							}
							// Добавление эл.раскл. области в контейнер
							segment.Content.Add(area);
							// Задание родителя для области
							area.Parent = segment;
							// Определение действительной высоты эл.раскл.
							if (!_stretch)
							{
								if (area.ResidualHeight > 0)
									area.Height -= area.ResidualHeight;
							}
							// Определение позиции фрагмента
							area.Top = segment.Scene.Top + segment.ActiveHeight;
							// Увеличение активной высоты родительского контейнера
							segment.ActiveHeight += area.Height;
							// Сброс данных измерения содержимого
							area.ResetScene();
							// Выравнивание содержимого эл.раскл. области
							Obmevel.Report.Projection.Composition.AlignHorizontal(area, _alignment, Obmevel.Report.Layout.Vertical);
							Obmevel.Report.Projection.Composition.AlignVertical(area, _alignment, Obmevel.Report.Layout.Vertical);
							// Проверка наличия и добавление эл.раскл. нижнего колонтитула
							if (footer != null)
							{
								// Добавление эл.раскл. колонтитула сегмента в родительский контейнер
								segment.Content.Add(footer);
								// Задание родителя для колонтитула
								footer.Parent = segment;
								// Определение позиции колонтитула
								footer.Top = segment.Scene.Top + segment.ActiveHeight;
								// Увеличение активной высоты родительского контейнера
								segment.ActiveHeight += footer.Height;
							}
							// Проверка высоты сегмента
							if (segment.ResidualHeight > 0)
								segment.Height -= segment.ResidualHeight;
							// Увеличение активной высоты родительского контейнера
							composition.ActiveHeight += segment.Height + _spacings.Top + _spacings.Bottom;
						}
						// Запись данных
						_marker = marker;
						// Задание последующего состояния измерения
						if (breaker)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.ContentBreak;
						}
						_state = MeasureState.End;
						break;
					case MeasureState.Flush:
						// Объявление переменных процедуры раскладки
						marker = _marker;
						limit = _content.Count;
						// Измерение элемента
						while (marker < limit)
						{
							Element element = _content[marker];
							element.Measure(area, graphics, MeasureMode.MasterFlush);
							marker++;
						}
						// Добавление области в композицию родителя
						// Добавление элемента в контейнер
						composition.Content.Add(segment);
						// Увеличение счетчика 
						_bodyCounter++;
						// Проверка наличия и добавление эл.раскл. верхнего колонтитула
						if (header != null)
						{
							// Добавление эл.раскл. колонтитула сегмента в родительский контейнер
							segment.Content.Add(header);
							// Задание родителя для колонтитула
							header.Parent = segment;
							// Определение позиции колонтитула
							header.Top = segment.Scene.Top + segment.ActiveHeight;
							// Увеличение активной высоты родительского контейнера
							segment.ActiveHeight += header.Height;
						}
						// Проверка высоты эл.раскл. фрагмента
						if (area.ResidualHeight > 0)
							area.Height -= area.ResidualHeight;
						// Заполнение области содержимым
						if (area.Height > 0)
						{
							// Добавление эл.раскл. области в контейнер
							segment.Content.Add(area);
							// Задание родителя для области
							area.Parent = segment;
							// Определение позиции фрагмента
							area.Top = segment.Scene.Top + segment.ActiveHeight;
							// Увеличение активной высоты родительского контейнера
							segment.ActiveHeight += area.Height;
							// Сброс данных измерения содержимого
							area.ResetScene();
							// Выравнивание содержимого эл.раскл. области
							Obmevel.Report.Projection.Composition.AlignHorizontal(area, _alignment, Obmevel.Report.Layout.Vertical);
							Obmevel.Report.Projection.Composition.AlignVertical(area, _alignment, Obmevel.Report.Layout.Vertical);
						}
						// Проверка наличия и добавление эл.раскл. нижнего колонтитула
						if (footer != null)
						{
							// Добавление эл.раскл. колонтитула сегмента в родительский контейнер
							segment.Content.Add(footer);
							// Задание родителя для колонтитула
							footer.Parent = segment;
							// Определение позиции колонтитула
							footer.Top = segment.Scene.Top + segment.ActiveHeight;
							// Увеличение активной высоты родительского контейнера
							segment.ActiveHeight += footer.Height;
						}
						// Проверка высоты сегмента
						if (segment.ResidualHeight > 0)
							segment.Height -= segment.ResidualHeight;
						// Увеличение активной высоты родительского контейнера
						composition.ActiveHeight += segment.Height + _spacings.Top + _spacings.Bottom;
						// Запись данных
						_marker = marker;
						// Смещение состояния
						_state = MeasureState.End;
						break;
					case MeasureState.End:
						return MeasureResult.Ok;
				}
			}
		}

		/// <summary>
		/// Сбросить элемент для повторного измерения
		/// </summary>
		public override void Reset()
		{
			// Сброс членов элемента
			foreach (Element element in _content)
			{
				// Child elements are reset first, then the per-page header/footer lists,
				// _bodyCounter and _marker; base.Reset is expected to return _state to Start.
				element.Reset();
			}
			// Очистка динамических данных
			_bodyHeaders.Clear();
			_bodyFooters.Clear();
			_bodyCounter = 0;
			_marker = 0;
			// Сброс базового члена элемента
			base.Reset();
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
			// Обработка сегмента
			visitor.Process(this);
			// Обработка верхних колонтитулов в коллекции
			foreach (Header header in _headers)
			{
				header.Process(visitor);
			}
			// Обработка нижних колонтитулов в коллекции
			foreach (Footer footer in _footers)
			{
				footer.Process(visitor);
			}
			// Обработка элементов в коллекции
			foreach (Element element in _content)
			{
				element.Process(visitor);
			}
			// Обработка выхода из сегмента
			visitor.Exit(this);
		}
		#endregion
	}
}
