/*
 * Lays out a table row's cells side by side inside a shared composition and decides whether the
 * row fits in the remaining height. Measure is a state machine driven by the inherited _state
 * field, so repeated calls resume where the last one stopped. A Normal measure first checks that
 * the spacings plus any non-auto height fit. Create then saves the scene and works out how much
 * width the flexible cells share. Layout (Normal, auto-height rows only) can ask for a break,
 * while Flush always places every cell. Both append the cells' areas from a mark and give them one
 * common height, and Stretch and Reset act on that same state afterwards.
 */
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Projection;

namespace Obmevel.Report.Table
{
	internal class Row : Element, IRow
	{
		protected Table _table;
		protected Height _height;
		protected VerticalSpacings _spacings;
		protected CellCollection _cells;
		protected bool _keepSolid;
		protected bool _keepWithNext;
		/// <summary>
		/// Sum of the maximum widths of fixed-width cells, recomputed in the Create state.
		/// </summary>
		protected float _fw;
		/// <summary>
		/// Width left for flexible cells once fixed cells are taken out, never below zero.
		/// </summary>
		protected float _dw;
		/// <summary>
		/// Sum of the maximum widths of flexible cells; it is the divisor for each flexible cell's
		/// share of _dw.
		/// </summary>
		protected float _sw;
		/// <summary>
		/// Height given to the cell areas by the last measure, without the row's top and bottom
		/// spacings.
		/// </summary>
		protected float _activeHeight;

		public Row(Report report, Table table)
			: base(report)
		{
			_table = table;
			_height = new AutoHeight();
			_spacings = new VerticalSpacings();
			_cells = new CellCollection();
		}

		public override ElementType Type
		{
			get { return ElementType.TableRow; }
		}

		public Table Table
		{
			get { return _table; }
		}

		public Height Height
		{
			get { return _height; }
			set
			{
				if (value == null) throw new System.ArgumentNullException();
				_height = value;
			}
		}

		public VerticalSpacings Spacings
		{
			get { return _spacings; }
			set
			{
				if (value == null) throw new System.ArgumentNullException();
				_spacings = value;
			}
		}

		public CellCollection Cells
		{
			get { return _cells; }
		}

		public bool KeepSolid
		{
			get { return _keepSolid; }
			set { _keepSolid = value; }
		}

		public bool KeepWithNext
		{
			get { return _keepWithNext; }
			set { _keepWithNext = value; }
		}

		public float ActiveHeight
		{
			get { return _activeHeight; }
			set { _activeHeight = value; }
		}

		public void SetHeight(string value)
		{
			_height = Obmevel.Report.Height.Parse(value);
		}

		public void SetSpacings(string value)
		{
			_spacings = VerticalSpacings.Parse(value);
		}

		/// <summary>
		/// The table pattern's cell settings are applied before the cell is returned, so anything
		/// the caller sets on the returned cell comes after them.
		/// </summary>
		public ICell AddCell()
		{
			Cell cell = new Cell(_report, this);
			ApplyPattern(cell);
			_cells.Add(cell);
			return cell;
		}

		protected virtual void ApplyPattern(ICell cell)
		{
			if (_table.Pattern != null)
				_table.Pattern.Row.Cell.Apply(cell);
		}

		public override Bounds GetBounds(Composition composition, IGraphics graphics)
		{
			// Cells sit side by side, so the row's bounds are the sums of the cell bounds; cells
			// with maxima 50 and 30 give a row maximum of 80.
			float min = 0;
			float max = 0;
			foreach (Cell cell in _cells)
			{
				Bounds b = cell.GetBounds(composition, graphics);
				min += b.Min;
				max += b.Max;
			}
			return new Bounds(min, max);
		}

		public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
		{
			// Auto height leaves 0 here because it is found from content during Layout. For
			// Relative with residual 200, spacings 10 and 10 and a value of 50, the height is (200
			// - 20) * 50 / 100 = 90.
			float height = 0;
			// Select height ////////////
			if (_height.Type == HeightType.Fixed)
				height = ((FixedHeight)_height).Value;
			else if (_height.Type == HeightType.Relative)
			{
				RelativeHeight rh = (RelativeHeight)_height;
				height = composition.ResidualHeight - _spacings.Top
					- _spacings.Bottom;
				height *= rh.Value / 100;
				if (rh.Constraint != null)
					height = rh.Constraint.Apply(height);
			}
			else if (_height.Type == HeightType.Max)
				height = composition.ResidualHeight - _spacings.Top
					- _spacings.Bottom;
			// Spacings larger than the residual height would otherwise give a negative height.
			if (height < 0)
				height = 0;
			// Measure
			while (true)
			{
				switch (_state)
				{
					// Normal mode checks the fit first, while Check and Flush go straight to
					// Create.
					case MeasureState.Start:
						_freshBreak = false;
						switch (mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
							case MeasureMode.Check:
							case MeasureMode.Flush:
								_state = MeasureState.Create;
								break;
						}
						break;
					// Same as Start, but it records that the row now begins right after a break,
					// which stops keep-solid from asking for another break.
					case MeasureState.FreshBreak:
						_freshBreak = true;
						switch (mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
							case MeasureMode.Check:
							case MeasureMode.Flush:
								_state = MeasureState.Create;
								break;
						}
						break;
					case MeasureState.CheckOffset:
						{
							// Auto rows only need their spacings to fit here, because their real
							// height is unknown until Layout.
							float offset = _spacings.Top + _spacings.Bottom;
							if (_height.Type != HeightType.Auto)
								offset += height;
							if (composition.ResidualHeight < offset)
							{
								_state = MeasureState.FreshBreak;
								return MeasureResult.BreakBefore;
							}
							_state = MeasureState.Create;
						}
						break;
					case MeasureState.Create:
						// The scene saved here is restored on every path out of Layout and Flush.
						composition.SaveScene();
						composition.Scene.Top += composition.ActiveHeight
							+ _spacings.Top;
						composition.Scene.Height = composition
							.ResidualHeight - _spacings.Top
							- _spacings.Bottom;
						_fw = 0;
						_sw = 0;
						foreach (Cell cell in _cells)
						{
							switch (cell.Width.Type)
							{
								case WidthType.Fixed:
									_fw += cell.GetBounds(composition, graphics).Max;
									break;
								case WidthType.Auto:
								case WidthType.Relative:
								case WidthType.Max:
									_sw += cell.GetBounds(composition, graphics).Max;
									break;
							}
						}
						// For example, a scene 500 wide with fixed cells totalling 120 leaves 380
						// for flexible cells.
						_dw = composition.Scene.Width - _fw;
						if (_dw < 0)
							_dw = 0;

						// Only an auto-height row in Normal mode goes through Layout, which may
						// break. All other rows and modes go through Flush.
						if (mode == MeasureMode.Normal && _height.Type == HeightType.Auto)
							_state = MeasureState.Layout;
						else
							_state = MeasureState.Flush;
						break;
					case MeasureState.Layout:
						{
							int mark = composition.Content.Count;
							bool cbreak = false;
							bool rbreak = false;
							float height2 = 0;
							bool empty = true;
							// The loop stops at the first cell that reports BreakBefore.
							for (int c = 0, c2 = _cells.Count; !cbreak && c < c2; ++c)
							{
								Cell cell = _cells[c];
								if (!cell.Measured)
								{
									switch (cell.Width.Type)
									{
										case WidthType.Fixed:
											cell.ActiveWidth = ((FixedWidth)cell.Width).Value;
											break;
										case WidthType.Auto:
										case WidthType.Relative:
										case WidthType.Max:
											// A flexible cell with maximum 100, where _sw is 200
											// and _dw is 380, gets 190 minus its side spacings.
											// When _sw is 0, ActiveWidth keeps its earlier value.
											if (_sw > 0)
												cell.ActiveWidth = cell.GetBounds(composition, graphics).Max
													* _dw / _sw
													- cell.Spacings.Left - cell.Spacings.Right;
											break;
									}
									MeasureResult result = cell.Measure(composition, graphics, MeasureMode.Normal);
									switch (result)
									{
										case MeasureResult.BreakBefore:
											cbreak = true;
											break;
										case MeasureResult.ContentBreak:
											rbreak = true;
											break;
									}
									// The last area in Content is taken as this cell's, and its
									// height raises height2 to the tallest non-empty cell.
									if (!cbreak)
									{
										Area a = composition.Content
											[composition.Content.Count - 1];
										if (!a.Empty)
										{
											float ah = a.Height;
											if (height2 < ah)
												height2 = ah;
											empty = false;
										}
									}
								}
								else
								{
									// A cell that is already measured still gets a placeholder
									// area with its borders, paddings and background, so the
									// column keeps its frame.
									Area area = new Area();
									area.Left = composition.Scene.Left + cell
										.Spacings.Left;
									area.Top = composition.Scene.Top;
									area.Width = cell.ActiveWidth;
									area.Borders = cell.Borders;
									area.Spacings = new Spacings(
										cell.Spacings.Left,
										cell.Spacings.Right,
										0, 0);
									area.Paddings = cell.Paddings;
									area.Background = cell.Background;
									composition.Content.Add(area);
									area.Parent = composition;
								}
								// Moves the scene right by the cell's full width, so the next cell
								// starts right after it.
								composition.Scene.Left += cell.ActiveWidth
									+ cell.Spacings.Left + cell.Spacings.Right;
							}
							// A keep-solid row that would split is treated as not fitting, unless
							// it already starts after a break.
							if ((!_freshBreak && _keepSolid) && rbreak)
								cbreak = true;

							// Areas added since mark are dropped and the scene is restored. The
							// first time, the caller is asked to break before the row. After a
							// fresh break the row is flushed instead, because breaking again would
							// not help.
							if (cbreak)
							{
								Reset();
								composition.Content.RemoveRange(mark,
									composition.Content.Count - mark);
								composition.RestoreScene();
								if (!_freshBreak)
								{
									_state = MeasureState.FreshBreak;
									return MeasureResult.BreakBefore;
								}
								composition.SaveScene();
								composition.Scene.Top += composition.ActiveHeight
									+ _spacings.Top;
								composition.Scene.Height = composition
									.ResidualHeight - _spacings.Top
									- _spacings.Bottom;
								_state = MeasureState.Flush;
							}
							else
							{
								// If every cell area is empty, they are dropped and ActiveHeight
								// does not grow.
								if (empty)
									composition.Content.RemoveRange(mark,
										composition.Content.Count - mark);
								else
								{
									for (int c = mark, c2 = composition.Content.Count; c < c2;
										++c)
									{
										// Relies on the areas from mark onward matching the cells
										// one to one by index.
										Cell cell = _cells[c - mark];
										Area a = composition.Content[c];
										// Every area gets the tallest height so the cells line up,
										// and composition areas are re-aligned to that height.
										a.Height = height2;
										if (a is Composition)
										{
											a.ResetScene();
											Composition.AlignHorizontal((Composition)a,
												cell.Alignment, Layout.Vertical);
											Composition.AlignVertical((Composition)a,
												cell.Alignment, Layout.Vertical);
										}
									}
									composition.ActiveHeight += height2
										+ _spacings.Top + _spacings.Bottom;
								}
								_activeHeight = height2;
								composition.RestoreScene();
								// Setting FreshBreak lets the next call continue the remaining
								// content, and keep-solid no longer applies.
								if (rbreak)
								{
									_state = MeasureState.FreshBreak;
									return MeasureResult.ContentBreak;
								}
								_state = MeasureState.End;
							}
						}
						break;
					case MeasureState.Flush:
						{
							int mark = composition.Content.Count;
							float height2 = 0;
							bool empty = true;
							for (int c = 0, c2 = _cells.Count; c < c2; ++c)
							{
								Cell cell = _cells[c];
								bool fill = true;
								if (!cell.Measured)
								{
									switch (cell.Width.Type)
									{
										case WidthType.Fixed:
											cell.ActiveWidth = ((FixedWidth)cell.Width).Value;
											break;
										case WidthType.Auto:
										case WidthType.Relative:
										case WidthType.Max:
											if (_sw > 0)
												cell.ActiveWidth = cell.GetBounds(composition, graphics).Max
													* _dw / _sw
													- cell.Spacings.Left - cell.Spacings.Right;
											break;
									}
									int mark2 = composition.Content.Count;
									cell.Measure(composition, graphics, MeasureMode.MasterFlush);
									int mark3 = composition.Content.Count;
									// If the cell added no area, fill stays true and a placeholder
									// area is added instead.
									if (mark2 < mark3)
									{
										Area a = composition.Content
											[composition.Content.Count - 1];
										if (!a.Empty)
										{
											float ah = a.Height;
											if (height2 < ah)
												height2 = ah;
											empty = false;
										}
										fill = false;
									}
								}
								if (fill)
								{
									Area area = new Area();
									area.Left = composition.Scene.Left + cell.Spacings.Left;
									area.Top = composition.Scene.Top;
									area.Width = cell.ActiveWidth;
									area.Borders = cell.Borders;
									area.Spacings = new Spacings(cell.Spacings.Left, cell.Spacings.Right,
										0, 0);
									area.Paddings = cell.Paddings;
									area.Background = cell.Background;
									composition.Content.Add(area);
									area.Parent = composition;
								}
								composition.Scene.Left += cell.ActiveWidth
									+ cell.Spacings.Left + cell.Spacings.Right;
							}
							if (empty)
								composition.Content.RemoveRange(mark,
									composition.Content.Count - mark);
							else
							{
								// Rows that are not auto height use the selected height rather
								// than the tallest content.
								if (_height.Type != HeightType.Auto)
									height2 = height;
								for (int c = mark, c2 = composition.Content.Count; c < c2;
									++c)
								{
									Cell cell = _cells[c - mark];
									Area a = composition.Content[c];
									a.Height = height2;
									if (a is Composition)
									{
										a.ResetScene();
										Composition.AlignHorizontal((Composition)a,
											cell.Alignment, Layout.Vertical);
										Composition.AlignVertical((Composition)a,
											cell.Alignment, Layout.Vertical);
									}
								}
								composition.ActiveHeight += height2
									+ _spacings.Top + _spacings.Bottom;
							}
							_activeHeight = height2;
							composition.RestoreScene();
							_state = MeasureState.End;
						}
						break;
					case MeasureState.End:
						return MeasureResult.Ok;
				}
			}
		}

		public void Stretch(Composition composition)
		{
			// Treats the last _cells.Count areas in Content as this row's and extends each one
			// down to the scene bottom.
			float bottom = composition.Scene.Top + composition.Scene.Height;
			int index = composition.Content.Count - _cells.Count;
			foreach (Cell cell in _cells)
			{
				Area area = composition.Content[index];
				area.Height = bottom - area.Top;
				if (area is Composition)
				{
					area.ResetScene();
					Composition.AlignHorizontal((Composition)area, cell.Alignment,
						Layout.Vertical);
					Composition.AlignVertical((Composition)area, cell.Alignment,
						Layout.Vertical);
				}
				++index;
			}
		}

		public override void Reset()
		{
			// Clears the cells' state and the active height so measuring can start again after a
			// break.
			foreach (Cell cell in _cells)
				cell.Reset();
			_activeHeight = 0;
			base.Reset();
		}

		/// <summary>
		/// The visitor sees the row, then each cell in order, then Exit for the row, so it gets
		/// nested enter and exit calls.
		/// </summary>
		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			foreach (Cell cell in _cells)
				cell.Process(visitor);
			visitor.Exit(this);
		}
	}

	internal class RowCollection : List<Row>
	{
		public RowCollection()
			: base()
		{ }
	}
}
