using System;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Projection;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Quick table.
	/// </summary>
	internal class QuickTable : DecoratedBlock, IQuickTable
	{
		private Header _header;
		private Footer _footer;
		private Divider _divider;
		private System.Collections.Generic.List<float> _columns;
		private RowCollection _rows;
		private bool _keepSolid;
		private bool _stretch;
		
		/// <summary>
		/// Number of fragments already added to the parent. A non-repeating header is drawn only
		/// while this is zero.
		/// </summary>
		private int _bodyCounter;
		/// <summary>
		/// Index of the first row not yet committed to a page. Both Layout and Flush resume from
		/// it.
		/// </summary>
		private int _marker;
		
		/// <summary>
		/// Creates a new instance of QuickTable.
		/// </summary>
		public QuickTable(Report report):base(report)
		{
			_header = new Header(_report, this);
			_footer = new Footer(_report, this);
			_divider = new Divider(_report, this);
			_columns = new System.Collections.Generic.List<float>();
			_rows = new RowCollection();
		}
		
		/// <summary>
		/// Gets an element type.
		/// </summary>
		public override ElementType Type
		{
			get
			{
				return ElementType.QuickTable;
			}
		}
		
		/// <summary>
		/// Gets a table header.
		/// </summary>
		public IHeader Header
		{
			get
			{
				return _header;
			}
		}
		
		/// <summary>
		/// Gets a table footer.
		/// </summary>
		public IFooter Footer
		{
			get
			{
				return _footer;
			}
		}
		
		/// <summary>
		/// Gets a table divider.
		/// </summary>
		public IDivider Divider
		{
			get
			{
				return _divider;
			}
		}

		/// <summary>
		/// Gets a rows collection.
		/// </summary>
		public RowCollection Rows
		{
			get
			{
				return _rows;
			}
		}

		/// <summary>
		/// Gets a table column sizes.
		/// </summary>
		public System.Collections.Generic.List<float> Columns
		{
			get
			{
				return _columns;
			}
		}
		
		/// <summary>
		/// Gets or sets a table keep solid flag.
		/// </summary>
		public bool KeepSolid
		{
			get
			{
				return _keepSolid;
			}
			set
			{
				_keepSolid = value;
			}
		}
		
		/// <summary>
		/// Gets or sets a table stretch flag. Requires <see cref="KeepSolid"/> enabled.
		/// </summary>
		public bool Stretch
		{
			get
			{
				return _stretch;
			}
			set
			{
				_stretch = value;
			}
		}
		
		/// <summary>
		/// Adds a column to the table.
		/// </summary>
		/// <param name="width">A column width.</param>
		public void AddColumn(float width)
		{
			_columns.Add(width);
		}
		
		/// <summary>
		/// Adds a row to the table.
		/// </summary>
		/// <returns>A new row instance.</returns>
		public IRow AddRow()
		{
			Row row = new Row(_report, this);
			_rows.Add(row);
			return row;
		}

		/// <summary>
		/// Calculates a dimensionless visual size requirement of the element.
		/// </summary>
		/// <param name="composition"><see cref="Composition"/> instance.</param>
		/// <param name="graphics">An <see cref="IGraphics"/> instance.</param>
		/// <returns>A <see cref="Bounds"/> instance.</returns>
		public override Bounds GetBounds(Composition composition, IGraphics graphics)
		{
			// Width is the column sum plus horizontal spacings and paddings and half of each side
			// border. Min and max are the same value. Example: columns 100 and 50, spacings 5+5,
			// paddings 2+2, 1pt side borders give 165.
			float bounds = _spacings.Left + _spacings.Right + _paddings.Left + _paddings.Right;
			
			foreach(float column in _columns)
			{
				bounds += column;
			}
			
			if (_borders.Left.Pen != null)
				bounds += _borders.Left.Pen.Width / 2;
			
			if (_borders.Right.Pen != null)
				bounds += _borders.Right.Pen.Width / 2;
			
			return new Bounds(bounds, bounds);
		}

		/// <summary>
		/// Measures a visual size of the content.
		/// </summary>
		/// <param name="composition">A <see cref="Composition"/> instance.</param>
		/// <param name="graphics">An <see cref="IGraphics"/> instance.</param>
		/// <param name="mode"><see cref="MeasureMode"/> enumeration constant.</param>
		/// <returns><see cref="MeasureResult"/> enumeration constant.</returns>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
		{
			Composition area = null, header = null, mirror = null, footer = null, divider = null;
			
			//измерение
			while(true)
			{
				switch(_state)
				{
					case MeasureState.Start:
						_freshBreak = false;
						
						switch(mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
								
							case MeasureMode.Flush:
								// A plain flush with no room left ends without output, while
								// MasterFlush always creates the table.
								if (composition.ResidualHeight > 0.0f) _state = MeasureState.Create; else _state = MeasureState.End;
								break;
								
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						
						break;
						
					case MeasureState.FreshBreak:
						_freshBreak = true;
						
						switch(mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
								
							case MeasureMode.Flush:
								if (composition.ResidualHeight > 0.0f) _state = MeasureState.Create; else _state = MeasureState.End;
								break;
								
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						
						break;
						
					case MeasureState.CheckOffset:
						
						float actualHeight = _spacings.Top + _spacings.Bottom;
						// Unlike the cells, the table checks ResidualHeight, the room left below
						// what the composition already holds.
						if (composition.ResidualHeight < actualHeight)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.BreakBefore;
						}
						
						_state = MeasureState.Create;
						
						break;

					case MeasureState.Create:
						area = new Composition();
						area.Parent = composition;
						area.Left = composition.Scene.Left + _spacings.Left;
						// The area is placed below the content the parent already holds.
						area.Top = composition.Scene.Top + composition.ActiveHeight + _spacings.Top;
						area.Width = GetBounds(composition, graphics).Max - _spacings.Left - _spacings.Right; // ширина без рамки
						area.Height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
						area.Borders = _borders;
						area.Spacings = _spacings;
						area.Paddings = _paddings;
						area.Background = _background;
						area.ResetScene();
						
						// Rows are measured into mirror, which joins area only after layout. A
						// page where no row fits therefore adds nothing.
						mirror = new Composition();
						mirror.Parent = area;
						mirror.Left = area.Scene.Left;
						mirror.Top = area.Scene.Top;
						mirror.Width = area.Scene.Width;
						mirror.Height = area.Scene.Height;
						
						// _state is set before the reservations below because the footer and
						// divider checks read it.
						if (mode == MeasureMode.Normal)
							_state = MeasureState.Layout;
						else
							_state = MeasureState.Flush;
						
						if (_header.Cells.Count > 0)
						{
							if (_header.Repeat || _bodyCounter == 0)
							{
								header = new Composition();
								header.Parent = area;
								header.Fake = true;
								header.Left = area.Scene.Left;
								header.Top = area.Scene.Top;
								header.Width = area.Scene.Width;
								header.Height = area.Scene.Height;
								header.ResetScene();
								
								// Header, footer and divider are reset and measured in MasterFlush
								// for every fragment. Mirror shrinks by each measured height.
								_header.Reset();
								_header.Measure(header, graphics, MeasureMode.MasterFlush);
								header.Height = _header.ActiveHeight;
								
								mirror.Height -= header.Height;
							}
						}
						
						if (_footer.Cells.Count > 0)
						{
							// A non-repeating footer is reserved here only when flushing, because
							// that fragment ends the table. In Layout it is reserved when the last
							// row comes up.
							if (_footer.Repeat || _state == MeasureState.Flush)
							{
								footer = new Composition();
								footer.Parent = area;
								footer.Fake = true;
								footer.Left = area.Scene.Left;
								footer.Top = area.Scene.Top;
								footer.Width = area.Scene.Width;
								footer.Height = area.Scene.Height;
								footer.ResetScene();
								
								_footer.Reset();
								_footer.Measure(footer, graphics, MeasureMode.MasterFlush);
								footer.Height = _footer.ActiveHeight;
								
								mirror.Height -= footer.Height;
							}
						}
						
						// The divider is reserved only in Layout, because a flush fragment never
						// ends in a content break.
						if (_divider.Cells.Count > 0 && _state == MeasureState.Layout)
						{
							divider = new Composition();
							divider.Parent = area;
							divider.Fake = true;
							divider.Left = area.Scene.Left;
							divider.Top = area.Scene.Top;
							divider.Width = area.Scene.Width;
							divider.Height = area.Scene.Height;
							divider.ResetScene();
							
							_divider.Reset();
							_divider.Measure(divider, graphics, MeasureMode.MasterFlush);
							divider.Height = _divider.ActiveHeight;

							mirror.Height -= divider.Height;
						}
						
						// The scene is reset after all reservations so it reflects the reduced
						// height.
						mirror.ResetScene();
						break;
						
					case MeasureState.Layout:

						bool breakContent = false;
						Row lastMeasuredRow = null;
						
						int rowCounter = _marker;
						int rowCount = _rows.Count;
						
						// With KeepSolid, a break on a page that is not fresh resets every row
						// from _marker and moves the whole table to the next page. On a fresh page
						// the rows that fit are kept and the rest continues.
						if (_keepSolid)
						{	//если рисуем целиком, то не проверяем, что создалась запись в области
							
							while(!breakContent && rowCounter < rowCount)
							{	//пока идем по строкам
								Row row = _rows[rowCounter];
								if (rowCounter == rowCount - 1)
								{	//если это последняя строка
									if (_footer.Cells.Count > 0 && !_footer.Repeat)
									{	//и есть фиксированный подвал, то отнимаем высоту подвала
										footer = new Composition();
										footer.Parent = area;
										footer.Fake = true;
										footer.Left = area.Scene.Left;
										footer.Top = area.Scene.Top;
										footer.Width = area.Scene.Width;
										footer.Height = area.Scene.Height;
										footer.ResetScene();
										
										_footer.Reset();
										_footer.Measure(footer, graphics, MeasureMode.MasterFlush);
										footer.Height = _footer.ActiveHeight;
										
										mirror.Height -= footer.Height;
										// The scene was already reset, so both Height and
										// Scene.Height are reduced. Both are clamped at zero
										// because the footer may exceed what is left.
										mirror.Scene.Height -= footer.Height;
										
										if (mirror.Height < 0.0f) mirror.Height = 0.0f;
										if (mirror.Scene.Height < 0.0f) mirror.Scene.Height = 0.0f;
									}
								}
								
								MeasureResult result = row.Measure(mirror, graphics, MeasureMode.Normal);
								// A row that placed nothing cannot be stretched.
								if (result != MeasureResult.BreakBefore) lastMeasuredRow = row;

								if (result == MeasureResult.BreakBefore || result == MeasureResult.ContentBreak)
								{
									if (!_freshBreak)
									{	//если мы только что закрыли, то сбрасываем
										int reset = _marker;
										while(reset <= rowCounter)
										{	//то сбрасываем состояние стобцов
											row = _rows[reset];
											row.Reset();
											reset++;
										}
										
										_state = MeasureState.FreshBreak;
										return MeasureResult.BreakBefore; //на всю таблицу
									}
									else
									{
										// If the first row of this fragment cannot fit, the whole
										// table is deferred again instead of adding an empty
										// fragment.
										if (_marker == rowCounter)
										{
											if (result == MeasureResult.BreakBefore)
											{
												_state = MeasureState.FreshBreak;
												return MeasureResult.BreakBefore; //на всю таблицу
											}
										}
										
										breakContent = true;
									}
								}
								else
								{
									if (result == MeasureResult.Ok)
										rowCounter++; // на следующую строку
								}
							}
						}
						else
						{	//если рисуем не целиком
							// This stays true only until the first row fits, so only the leading
							// row of a fresh page can be forced in.
							bool rowFreshBreak = _freshBreak;
							int keepBreak = -1;
							
							while(!breakContent && rowCounter < rowCount)
							{	//пока идем по строкам
								Row row = _rows[rowCounter];
								if (rowCounter == rowCount - 1)
								{	//если это последняя строка
									if (_footer.Cells.Count > 0 && !_footer.Repeat)
									{	//и есть фиксированный подвал, то отнимаем высоту подвала
										footer = new Composition();
										footer.Parent = area;
										footer.Fake = true;
										footer.Left = area.Scene.Left;
										footer.Top = area.Scene.Top;
										footer.Width = area.Scene.Width;
										footer.Height = area.Scene.Height;
										footer.ResetScene();
										
										_footer.Reset();
										_footer.Measure(footer, graphics, MeasureMode.MasterFlush);
										footer.Height = _footer.ActiveHeight;
										
										mirror.Height -= footer.Height;
										mirror.Scene.Height -= footer.Height;
										
										if (mirror.Height < 0.0f) mirror.Height = 0.0f;
										if (mirror.Scene.Height < 0.0f) mirror.Scene.Height = 0.0f;
									}
								}
								
								//если ранее нету записи о неделимом блоке, то запоминаем его как начало и закомментируем метку создания записи
								if (!rowFreshBreak && row.KeepWithNext && keepBreak == -1)
								{
									// Mark lets Rollback remove everything measured from this row
									// on.
									keepBreak = rowCounter;
									mirror.Mark();
								}
								
								MeasureResult result = row.Measure(mirror, graphics, MeasureMode.Normal);
								if (result != MeasureResult.BreakBefore) lastMeasuredRow = row;

								if (result != MeasureResult.Ok)
								{
									// A row that does not fit even at the top of a fresh page is
									// forced in with Flush. The fragment then closes, and
									// breakContent is set only if rows remain.
									if (rowFreshBreak && result == MeasureResult.BreakBefore)
									{
										//пропихиваем контент через поиск окошка
										row.Measure(mirror, graphics, MeasureMode.Flush);
										
										keepBreak = -1; //ага, мы смогли!
										rowCounter++;
										if (rowCounter < rowCount) //проверим следующую строку, тоже возможно влезет
											breakContent = true; //покажем запись в текущей области если что
									}
									else
									{
										if (_marker == rowCounter)
										{
											if (result == MeasureResult.BreakBefore)
											{
												_state = MeasureState.FreshBreak;
												return MeasureResult.BreakBefore; //на всю таблицу
											}
										}
										
										if (result == MeasureResult.BreakBefore || result == MeasureResult.ContentBreak)
										{
											if (keepBreak >= 0) //если есть в процессе неделимый блок
											{
												// The run is undone when the breaking row itself
												// keeps with the next or did not fit at all.
												// Example: rows 3 and 4 keep with next and row 5
												// breaks before; rows 3 to 5 are reset and the next
												// page starts at row 3.
												if (row.KeepWithNext || result == MeasureResult.BreakBefore)
												{	//если строка требует неделимости или строка вообще не влезает, то удаляем запись с компоновкой в области
													mirror.Rollback();
																					
													//сбрасываем состояние неделимого блока
													int reset = keepBreak;
													while(reset <= rowCounter)
													{	//то сбрасываем состояние стобцов
														row = _rows[reset];
														row.Reset();
														reset++;
													}
													
													rowCounter = keepBreak; //если строка неделима, то ставим метку вывода с начала неделимого блока
													keepBreak = -1; //оборвали записи, неделимого блока больше нет
													
													// The row before the undone run becomes the stretch
													// target.
													if (rowCounter > 0)
														lastMeasuredRow = _rows[rowCounter - 1];
													else
														lastMeasuredRow = null;
												}
											}
										}
										else
										{
											keepBreak = -1; //оборвали записи, неделимого блока больше нет
										}
										
										breakContent = true;
									}
								}
								else
								{	//после первого изменения окна закрываем свежесть,
									//даже если нечего рисовать если ничего не уместилось
									//то корректируем положение линии страницы
									rowFreshBreak = false;

									rowCounter++;
								}
								
								// Any row without KeepWithNext ends the run after it has been
								// measured.
								if (!row.KeepWithNext)
									keepBreak = -1; //оборвали записи, неделимого блока больше нет
							}
						}
						
						//если блок записан, то перекидываем в основную область
						bool registered = mirror.Content.Count > 0;
						// An empty mirror means no row placed anything. The area is dropped and
						// _bodyCounter is unchanged, so a non-repeating header still shows on the
						// next page.
						if (registered)
						{
							composition.Content.Add(area);
							_bodyCounter++;

							// Assembly order is header, mirror, inner divider, footer, outer
							// divider. Each part is placed at ActiveHeight, which then grows by
							// its height.
							if (header != null)
							{
								area.Content.Add(header);
								header.Parent = area;
								header.Top = area.Scene.Top + area.ActiveHeight;
								area.ActiveHeight += header.Height;
							}

							area.Content.Add(mirror);
							mirror.Parent = area;
							
							// Without stretch, mirror shrinks to its content. With stretch, the
							// last measured row grows into the remaining height, which includes
							// the reserved divider height when the table ends here.
							if (!_stretch)
							{
								if (mirror.ResidualHeight > 0.0f)
									mirror.Height -= mirror.ResidualHeight;
							}
							else
							{
								if (lastMeasuredRow != null)
								{
									if (divider != null && !breakContent)
									{	//если дивайдер привязан к подвалу, а подвал не обрезан, то учитываем
										mirror.Height += divider.Height;
										mirror.Scene.Height += divider.Height;
									}
									
									lastMeasuredRow.Stretch(mirror);
								}
							}
							
							mirror.Top = area.Scene.Top + area.ActiveHeight;
							area.ActiveHeight += mirror.Height;
							
							mirror.ResetScene();

							if (_divider.Inner)
							{
								if (divider != null & breakContent)
								{
									area.Content.Add(divider);
									divider.Parent = area;
									divider.Top = area.Scene.Top + area.ActiveHeight;
									area.ActiveHeight += divider.Height;
								}
							}
							
							if (footer != null)
							{
								// A non-repeating footer is added only when the table ends in this
								// fragment.
								if (_footer.Repeat || !breakContent)
								{
									area.Content.Add(footer);
									footer.Parent = area;
									footer.Top = area.Scene.Top + area.ActiveHeight;
									area.ActiveHeight += footer.Height;
								}
							}

							if (!_divider.Inner)
							{
								if (divider != null & breakContent)
								{
									area.Content.Add(divider);
									divider.Parent = area;
									divider.Top = area.Scene.Top + area.ActiveHeight;
									area.ActiveHeight += divider.Height;
								}
							}
							
							if (area.ResidualHeight > 0.0f)
								area.Height -= area.ResidualHeight;
							
							if (_panel == null)
								composition.ActiveHeight += area.Height + _spacings.Top + _spacings.Bottom;
						}

						// Saved even when nothing was registered, so the next page resumes at the
						// row where the break happened, or at the start of an undone run.
						_marker = rowCounter;
						
						if (breakContent)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.ContentBreak;
						}
						
						_state = MeasureState.End;
						break;
						
					case MeasureState.Flush:
						
						int bodyCounter = _marker;
						int bodyCount = _rows.Count;
						// Flush places every remaining row with MasterFlush and never breaks.
						while(bodyCounter < bodyCount)
						{
							Row row = _rows[bodyCounter];
							row.Measure(mirror, graphics, MeasureMode.MasterFlush);
							bodyCounter++;
						}
						
						composition.Content.Add(area);
						_bodyCounter++;
						
						if (header != null)
						{
							area.Content.Add(header);
							header.Parent = area;
							header.Top = area.Scene.Top + area.ActiveHeight;
							area.ActiveHeight += header.Height;
						}
						
						// With Auto height, mirror is trimmed to its content. Otherwise it fills
						// what area has left after the footer, so the table keeps its set height.
						if (_height.Type == HeightType.Auto)
						{	//если в области достаточно места и высота не фиксированная
							if (mirror.ResidualHeight > 0.0f)
								mirror.Height -= mirror.ResidualHeight;
						}
						else
						{
							if (footer != null)
								mirror.Height = area.ResidualHeight - footer.Height;
							else
								mirror.Height = area.ResidualHeight;
						}

						// Mirror is left out when it has no height, for example when the footer
						// takes all the remaining room.
						if (mirror.Height > 0.0f)
						{
							area.Content.Add(mirror);
							mirror.Parent = area;
							mirror.Top = area.Scene.Top + area.ActiveHeight;
							area.ActiveHeight += mirror.Height;
							mirror.ResetScene();
						}
						
						if (footer != null)
						{
							area.Content.Add(footer);
							footer.Parent = area;
							footer.Top = area.Scene.Top + area.ActiveHeight;
							area.ActiveHeight += footer.Height;
						}
						
						if (_height.Type == HeightType.Auto)
						{	//если в области достаточно места и высота не фиксированная
							if (area.ResidualHeight > 0.0f)
								area.Height -= area.ResidualHeight;
						}
						
						if (_panel == null)
							composition.ActiveHeight += area.Height + _spacings.Top + _spacings.Bottom;
						
						_marker = bodyCounter;
						_state = MeasureState.End;
						break;
						
					case MeasureState.End:
						return MeasureResult.Ok;
				}
			}
		}
		
		/// <summary>
		/// Resets the element to the begin state.
		/// </summary>
		public override void Reset()
		{
			// Reset returns to the first row and to first-fragment header behaviour. Header,
			// footer and divider are reset each time they are measured instead.
			foreach(Row row in _rows)
			{
				row.Reset();
			}
			
			_bodyCounter = 0;
			_marker = 0;
			
			base.Reset();
		}
		
		/// <summary>
		/// Processes an element by visitor.
		/// </summary>
		/// <param name="visitor"><see cref="Visitor"/> instance.</param>
		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			
			// Visit order is table, header, footer, divider, then body rows.
			_header.Process(visitor);
			_footer.Process(visitor);
			_divider.Process(visitor);
			
			foreach(Row row in _rows)
			{
				row.Process(visitor);
			}
			
			visitor.Exit(this);
		}
	}
}
