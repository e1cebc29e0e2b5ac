/*
 * Lays out a table of header, footer, divider and rows, and can split it across several calls when
 * the space runs out. GetBounds reports the smallest and largest outer width. Measure works out
 * the width and height, then runs a state machine held in _state. Start or FreshBreak picks the
 * route, CheckOffset tests the room, and Create builds the frames and reserves space for the
 * header, footer and divider. Layout then fits rows from _marker onward, or Flush places every
 * remaining row. _state, _marker and _bodyCounter carry over between calls, so a call that returns
 * a break resumes on the next call, and Reset starts a new layout.
 */
using System;
using Obmevel.Report.Projection;
using Obmevel.Graphics;

namespace Obmevel.Report.Table
{
	internal class Table : DecoratedBlock, ITable
	{
		private Header _header;
		private Footer _footer;
		private Divider _divider;
		private RowCollection _rows;
		private bool _keepSolid;
		private bool _stretch;
		private Pattern _pattern;

		/// <summary>
		/// Counts table pieces already added to a parent composition; a header with Repeat false is
		/// measured only while this is 0, so only the first piece gets it.
		/// </summary>
		private int _bodyCounter;
		/// <summary>
		/// Index of the first row not yet placed; Layout and Flush both start from it and store the
		/// next index back, which is how a split table resumes.
		/// </summary>
		private int _marker;

		/// <summary>
		/// Header, footer and divider are created here, each owned by this table, so they are never
		/// null; the row list starts empty.
		/// </summary>
		public Table(Report report)
			: base(report)
		{
			_header = new Header(_report, this);
			_footer = new Footer(_report, this);
			_divider = new Divider(_report, this);
			_rows = new RowCollection();
		}

		public override ElementType Type
		{
			get { return ElementType.Table; }
		}

		public IHeader Header
		{
			get { return _header; }
		}

		public IFooter Footer
		{
			get { return _footer; }
		}

		public IDivider Divider
		{
			get { return _divider; }
		}

		public RowCollection Rows
		{
			get { return _rows; }
		}

		public bool KeepSolid
		{
			get { return _keepSolid; }
			set { _keepSolid = value; }
		}

		public bool Stretch
		{
			get { return _stretch; }
			set { _stretch = value; }
		}

		public Pattern Pattern
		{
			get { return _pattern; }
		}

		/// <summary>
		/// When a pattern is set, its row styling is applied before the row joins _rows; with no
		/// pattern the row stays as created.
		/// </summary>
		public IRow AddRow()
		{
			Row row = new Row(_report, this);
			if (_pattern != null) _pattern.Row.Apply(row);
			_rows.Add(row);
			return row;
		}

		/// <summary>
		/// Storing null clears the pattern and skips Apply.
		/// </summary>
		public void ApplyPattern(Pattern pattern)
		{
			_pattern = pattern;
			if (_pattern != null) _pattern.Apply(this);
		}

		/// <summary>
		/// Width range including left and right spacings. Fixed: Value for both ends, e.g. 200 with
		/// spacings 10+10 gives (220, 220). Relative: max is (scene width - spacings) * Value /
		/// 100, and min stays 0 unless the constraint changes it; scene 600, spacings 10+10, 50%
		/// gives (20, 310). Max: (spacings, scene width). Auto: the largest min and the largest max
		/// over the header, footer, divider and every row, plus paddings and half of each side
		/// border pen.
		/// </summary>
		public override Bounds GetBounds(Composition composition, IGraphics graphics)
		{
			float min = 0f, max = 0f;

			float whSum = _spacings.Left + _spacings.Right;

			switch (_width.Type)
			{
				case WidthType.Fixed:
					min = ((FixedWidth)_width).Value;
					max = min;
					break;

				case WidthType.Relative:
					RelativeWidth rw = (RelativeWidth)_width;
					max = composition.Scene.Width - whSum;
					max *= (rw.Value / 100f);
					if (rw.Constraint != null)
					{
						min = rw.Constraint.Apply(min);
						max = rw.Constraint.Apply(max);
					}
					break;

				case WidthType.Max:
					max = composition.Scene.Width - whSum;
					break;

				case WidthType.Auto:
					Bounds bounds = null;
					if (_header.Cells.Count > 0)
					{
						bounds = _header.GetBounds(composition, graphics);
						min = bounds.Min;
						max = bounds.Max;
					}
					if (_footer.Cells.Count > 0)
					{
						bounds = _footer.GetBounds(composition, graphics);
						if (min < bounds.Min) min = bounds.Min;
						if (max < bounds.Max) max = bounds.Max;
					}
					if (_divider.Cells.Count > 0)
					{
						bounds = _divider.GetBounds(composition, graphics);
						if (min < bounds.Min) min = bounds.Min;
						if (max < bounds.Max) max = bounds.Max;
					}
					foreach (Row row in _rows)
					{
						bounds = row.GetBounds(composition, graphics);
						if (min < bounds.Min) min = bounds.Min;
						if (max < bounds.Max) max = bounds.Max;
					}

					// In Auto, half of each border pen width is added. Example: widest max 300,
					// paddings 5+5, both pens 2 wide, no spacings gives a max of 312.
					whSum += _paddings.Left + _paddings.Right;
					if (_borders.Left.Pen != null) whSum += _borders.Left.Pen.Width / 2f;
					if (_borders.Right.Pen != null) whSum += _borders.Right.Pen.Width / 2f;
					break;
			}

			return new Bounds(min + whSum, max + whSum);
		}

		/// <summary>
		/// Returns Ok when the table is fully placed, BreakBefore when nothing was placed and the
		/// table must start in the next space, or ContentBreak when a piece was placed and rows
		/// remain. The caller must call Measure again after either break result.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
		{
			Composition contentComposition = null;
			Composition headerComposition = null;
			Composition footerComposition = null;
			Composition dividerComposition = null;
			Composition bodyComposition = null;

			// Width of the content frame, without spacings; Fixed uses Value as it is, while the
			// other width types take the spacings off the scene width.
			float width = 0f;
			switch (_width.Type)
			{
				case WidthType.Fixed:
					width = ((FixedWidth)_width).Value;
					break;

				case WidthType.Relative:
					RelativeWidth rw = (RelativeWidth)_width;
					width = composition.Scene.Width - _spacings.Left - _spacings.Right;
					width *= rw.Value / 100f;
					if (rw.Constraint != null) width = rw.Constraint.Apply(width);
					break;

				case WidthType.Max:
					width = composition.Scene.Width - _spacings.Left - _spacings.Right;
					break;

				case WidthType.Auto:
					width = GetBounds(composition, graphics).Fit(composition.Scene.Width) - _spacings.Left - _spacings.Right;
					break;
			}

			// A negative width or height is clamped to 0, for example when spacings are larger
			// than the scene.
			if (width < 0f) width = 0f;

			// Stays 65535 only for Auto height in MasterFlush, so a master flush is not held to
			// the residual height.
			float height = 65535f;
			switch (_height.Type)
			{
				case HeightType.Fixed:
					height = ((FixedHeight)_height).Value;
					break;

				case HeightType.Relative:
					RelativeHeight rh = (RelativeHeight)_height;
					height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
					height *= rh.Value / 100f;
					if (rh.Constraint != null) height = rh.Constraint.Apply(height);
					break;

				case HeightType.Max:
					height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
					break;

				case HeightType.Auto:
					// Auto height in Normal or Flush mode is bounded by the parent's residual
					// height minus the vertical spacings.
					if (mode != MeasureMode.MasterFlush)
						height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
					break;
			}

			if (height < 0f) height = 0f;

			// Each pass runs one state; the loop leaves only through a return, and _state keeps
			// its value, so the next call continues where this one stopped.
			while (true)
			{
				switch (_state)
				{
					// A first call clears _freshBreak. Normal mode checks the room first, Flush
					// goes to End if no height is left, and MasterFlush always builds.
					case MeasureState.Start:
						_freshBreak = false;
						switch (mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
							case MeasureMode.Flush:
								if (composition.ResidualHeight > 0f)
									_state = MeasureState.Create;
								else
									_state = MeasureState.End;
								break;
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						break;

					// Reached on the call after a break; _freshBreak tells Layout that this space
					// is new, so rows that don't fit are forced in instead of breaking again
					// forever.
					case MeasureState.FreshBreak:
						_freshBreak = true;
						switch (mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
							case MeasureMode.Flush:
								if (composition.ResidualHeight > 0f)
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
						// Room needed is the vertical spacings plus the height unless it is Auto.
						// Example: residual 30, spacings 10+10, fixed height 50 needs 70, so
						// BreakBefore is returned.
						float dh = _spacings.Top + _spacings.Bottom;
						if (_height.Type != HeightType.Auto) dh += height;
						if (composition.ResidualHeight < dh)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.BreakBefore;
						}
						_state = MeasureState.Create;
						break;

					// Builds the table's outer frame and an inner body frame. Without a panel the
					// frame goes below what the parent already holds, plus the spacings; with a
					// panel, Left, Top and Angle come from the panel's attached properties,
					// defaulting to 0.
					case MeasureState.Create:
						contentComposition = new Composition();
						contentComposition.Parent = composition;
						contentComposition.Left = composition.Scene.Left;
						contentComposition.Top = composition.Scene.Top;
						contentComposition.Width = width;
						contentComposition.Height = height;
						contentComposition.Borders = _borders;
						contentComposition.Spacings = _spacings;
						contentComposition.Paddings = _paddings;
						contentComposition.Background = _background;
						if (_panel == null)
						{
							contentComposition.Left += _spacings.Left;
							contentComposition.Top += composition.ActiveHeight + _spacings.Top;
						}
						else
						{
							PropertyCollection pc = _panel.AttachedProperties[this];
							contentComposition.Left += pc.GetValue("Left", 0f);
							contentComposition.Top += pc.GetValue("Top", 0f);
							contentComposition.RotationAngle = pc.GetValue("Angle", 0f);
						}
						contentComposition.ResetScene();

						// The body starts as the whole content scene; the header, footer and
						// divider heights reserved below are taken from it.
						bodyComposition = new Composition();
						bodyComposition.Parent = contentComposition;
						bodyComposition.Left = contentComposition.Scene.Left;
						bodyComposition.Top = contentComposition.Scene.Top;
						bodyComposition.Width = contentComposition.Scene.Width;
						bodyComposition.Height = contentComposition.Scene.Height;

						// _state is set before the footer check, which reads it. Layout is used
						// only for Normal mode with Auto height; any other case places all
						// remaining rows in Flush.
						if (mode == MeasureMode.Normal && _height.Type == HeightType.Auto) _state = MeasureState.Layout;
						else _state = MeasureState.Flush;

						// The header is measured once in MasterFlush on a Fake composition, only
						// to learn its height, which is then reserved from the body.
						if (_header.Cells.Count > 0)
						{
							if (_header.Repeat || _bodyCounter == 0)
							{
								headerComposition = new Composition();
								headerComposition.Parent = contentComposition;
								headerComposition.Fake = true;
								headerComposition.Left = contentComposition.Scene.Left;
								headerComposition.Top = contentComposition.Scene.Top;
								headerComposition.Width = contentComposition.Scene.Width;
								headerComposition.Height = contentComposition.Scene.Height;
								headerComposition.ResetScene();
								_header.Reset();
								_header.Measure(headerComposition, graphics, MeasureMode.MasterFlush);
								headerComposition.Height = _header.ActiveHeight +
									_header.Spacings.Top + _header.Spacings.Bottom;
								bodyComposition.Height -= headerComposition.Height;
							}
						}

						if (_footer.Cells.Count > 0)
						{
							// A footer is reserved here when it repeats or when Flush places
							// everything now. In Layout, a non-repeating footer is reserved only
							// when the last row is reached.
							if (_footer.Repeat || _state == MeasureState.Flush)
							{
								footerComposition = new Composition();
								footerComposition.Parent = contentComposition;
								footerComposition.Fake = true;
								footerComposition.Left = contentComposition.Scene.Left;
								footerComposition.Top = contentComposition.Scene.Top;
								footerComposition.Width = contentComposition.Scene.Width;
								footerComposition.Height = contentComposition.Scene.Height;
								footerComposition.ResetScene();
								_footer.Reset();
								_footer.Measure(footerComposition, graphics, MeasureMode.MasterFlush);
								footerComposition.Height = _footer.ActiveHeight +
									_footer.Spacings.Top + _footer.Spacings.Bottom;
								bodyComposition.Height -= footerComposition.Height;
							}
						}

						// Only Layout reserves divider height, because Flush never adds a divider.
						if (_divider.Cells.Count > 0 && _state == MeasureState.Layout)
						{
							dividerComposition = new Composition();
							dividerComposition.Parent = contentComposition;
							dividerComposition.Fake = true;
							dividerComposition.Left = contentComposition.Scene.Left;
							dividerComposition.Top = contentComposition.Scene.Top;
							dividerComposition.Width = contentComposition.Scene.Width;
							dividerComposition.Height = contentComposition.Scene.Height;
							dividerComposition.ResetScene();
							_divider.Reset();
							_divider.Measure(dividerComposition, graphics, MeasureMode.MasterFlush);
							dividerComposition.Height = _divider.ActiveHeight +
								_divider.Spacings.Top + _divider.Spacings.Bottom;
							bodyComposition.Height -= dividerComposition.Height;
						}

						bodyComposition.ResetScene();
						break;

					// Fits rows from _marker into the body. measureFlag set means this piece ended
					// at a break and rows remain. lastMeasuredRow is the last row that took space,
					// the one that Stretch uses.
					case MeasureState.Layout:
						bool measureFlag = false;

						Row lastMeasuredRow = null;
						int start = _marker;
						int end = _rows.Count;
						// KeepSolid: if any row fails in a space that was not fresh, every row
						// tried in this call is reset and the whole rest of the table moves on
						// with BreakBefore.
						if (_keepSolid)
						{
							while (!measureFlag && start < end)
							{
								Row row = _rows[start];
								// Before the last row, a non-repeating footer's height is taken
								// from both the body Height and its Scene, clamped at 0, so the
								// last row must fit together with the footer.
								if (start == (end - 1))
								{
									if (_footer.Cells.Count > 0 && !_footer.Repeat)
									{
										footerComposition = new Composition();
										footerComposition.Parent = contentComposition;
										footerComposition.Fake = true;
										footerComposition.Left = contentComposition.Scene.Left;
										footerComposition.Top = contentComposition.Scene.Top;
										footerComposition.Width = contentComposition.Scene.Width;
										footerComposition.Height = contentComposition.Scene.Height;
										footerComposition.ResetScene();
										_footer.Reset();
										_footer.Measure(footerComposition, graphics, MeasureMode.MasterFlush);
										footerComposition.Height = _footer.ActiveHeight +
											_footer.Spacings.Top + _footer.Spacings.Bottom;
										bodyComposition.Height -= footerComposition.Height;
										bodyComposition.Scene.Height -= footerComposition.Height;
										if (bodyComposition.Height < 0f) bodyComposition.Height = 0f;
										if (bodyComposition.Scene.Height < 0f) bodyComposition.Scene.Height = 0f;
									}
								}
								MeasureResult rowResult = row.Measure(bodyComposition, graphics, MeasureMode.Normal);
								if (rowResult != MeasureResult.BreakBefore) lastMeasuredRow = row;
								if (rowResult == MeasureResult.BreakBefore || rowResult == MeasureResult.ContentBreak)
								{
									if (!_freshBreak)
									{
										int index = _marker;
										while (index <= start)
										{
											row = _rows[index];
											row.Reset();
											++index;
										}
										_state = MeasureState.FreshBreak;
										return MeasureResult.BreakBefore;
									}
									else
									{
										// Even in a fresh space, if the very first row doesn't fit
										// at all, nothing is placed and BreakBefore is returned
										// again.
										if (_marker == start) // first try
										{
											if (rowResult == MeasureResult.BreakBefore)
											{
												_state = MeasureState.FreshBreak;
												return MeasureResult.BreakBefore;
											}
										}
										measureFlag = true;
									}
								}
								else
								{
									if (rowResult == MeasureResult.Ok) ++start;
								}
							}
						}
						else
						{
							// Not KeepSolid: firstBreak stays true until a row is placed Ok, and
							// while it is true a row that doesn't fit is forced in. mark is the
							// start of the current run of KeepWithNext rows, -1 when there is
							// none.
							bool firstBreak = _freshBreak;
							int mark = -1;
							while (!measureFlag && start < end)
							{
								Row row = _rows[start];
								if (start == (end - 1))
								{
									if (_footer.Cells.Count > 0 && !_footer.Repeat)
									{
										footerComposition = new Composition();
										footerComposition.Parent = contentComposition;
										footerComposition.Fake = true;
										footerComposition.Left = contentComposition.Scene.Left;
										footerComposition.Top = contentComposition.Scene.Top;
										footerComposition.Width = contentComposition.Scene.Width;
										footerComposition.Height = contentComposition.Scene.Height;
										footerComposition.ResetScene();
										_footer.Reset();
										_footer.Measure(footerComposition, graphics, MeasureMode.MasterFlush);
										footerComposition.Height = _footer.ActiveHeight +
											_footer.Spacings.Top + _footer.Spacings.Bottom;
										bodyComposition.Height -= footerComposition.Height;
										bodyComposition.Scene.Height -= footerComposition.Height;
										if (bodyComposition.Height < 0f) bodyComposition.Height = 0f;
										if (bodyComposition.Scene.Height < 0f) bodyComposition.Scene.Height = 0f;
									}
								}
								// A run is not marked before the first placed row in a fresh
								// space, since moving that run to the next space would not help.
								if (!firstBreak)
								{
									if (row.KeepWithNext)
									{
										if (mark == -1)
										{
											mark = start;
											bodyComposition.Mark();
										}
									}
								}
								MeasureResult rowResult = row.Measure(bodyComposition, graphics, MeasureMode.Normal);
								if (rowResult != MeasureResult.BreakBefore) lastMeasuredRow = row;
								if (rowResult != MeasureResult.Ok)
								{
									// A row that doesn't fit at the top of a fresh space is
									// measured again in Flush mode to place it anyway, so layout
									// always moves forward; the piece breaks if rows remain.
									if (firstBreak && rowResult == MeasureResult.BreakBefore)
									{
										row.Measure(bodyComposition, graphics, MeasureMode.Flush);
										mark = -1;
										++start;
										if (start < end) measureFlag = true;
									}
									else
									{
										if (_marker == start) // first try
										{
											if (rowResult == MeasureResult.BreakBefore)
											{
												_state = MeasureState.FreshBreak;
												return MeasureResult.BreakBefore;
											}
										}
										// When a break ends an open KeepWithNext run, and the
										// failing row also keeps with next or did not fit at all,
										// the body is rolled back to Mark and the run is retried
										// later as a whole. Example: row 3 keeps with next and row
										// 4 returns BreakBefore, so rows 3–4 are reset, start is 3
										// and lastMeasuredRow is row 2.
										if (rowResult == MeasureResult.BreakBefore || rowResult == MeasureResult.ContentBreak)
										{
											if (mark >= 0)
											{
												if (row.KeepWithNext || rowResult == MeasureResult.BreakBefore)
												{
													bodyComposition.Rollback();
													int index = mark;
													while (index <= start)
													{
														row = _rows[index];
														row.Reset();
														++index;
													}
													start = mark;
													mark = -1;
													if (start > 0) lastMeasuredRow = _rows[start - 1];
													else lastMeasuredRow = null;
												}
											}
										}
										else
										{
											mark = -1;
										}
										measureFlag = true;
									}
								}
								else
								{
									++start;
									firstBreak = false;
								}
								// A row that doesn't keep with next ends the run.
								if (!row.KeepWithNext) mark = -1;
							}
						}

						// True when the body holds no content; the piece below is output only when
						// rows added something to the body.
						bool hasContent = bodyComposition.Content.Count == 0;

						// Stacks the parts in this order: header, body, inner divider, footer,
						// outer divider. Each one's Top is the content scene top plus the height
						// used so far.
						if (!hasContent)
						{
							composition.Content.Add(contentComposition);
							++_bodyCounter;
							if (headerComposition != null)
							{
								contentComposition.Content.Add(headerComposition);
								headerComposition.Parent = contentComposition;
								headerComposition.Top = contentComposition.Scene.Top + contentComposition.ActiveHeight;
								contentComposition.ActiveHeight += headerComposition.Height;
							}
							contentComposition.Content.Add(bodyComposition);
							bodyComposition.Parent = contentComposition;
							// Without Stretch the body shrinks to the height used. With Stretch
							// the last row fills the body, after getting back the divider height
							// when no break is drawn.
							if (!_stretch)
							{
								if (bodyComposition.ResidualHeight > 0f) bodyComposition.Height -= bodyComposition.ResidualHeight;
							}
							else
							{
								if (lastMeasuredRow != null)
								{
									if (dividerComposition != null && !measureFlag)
									{
										bodyComposition.Height += dividerComposition.Height;
										bodyComposition.Scene.Height += dividerComposition.Height;
									}
									lastMeasuredRow.Stretch(bodyComposition);
								}
							}
							bodyComposition.Top = contentComposition.Scene.Top + contentComposition.ActiveHeight;
							contentComposition.ActiveHeight += bodyComposition.Height;
							bodyComposition.ResetScene();
							// An inner divider sits above the footer, and an outer one sits below
							// it; either is drawn only when this piece ended at a break.
							if (_divider.Inner)
							{
								if (dividerComposition != null && measureFlag)
								{
									contentComposition.Content.Add(dividerComposition);
									dividerComposition.Parent = contentComposition;
									dividerComposition.Top = contentComposition.Scene.Top + contentComposition.ActiveHeight;
									contentComposition.ActiveHeight += dividerComposition.Height;
								}
							}
							if (footerComposition != null)
							{
								// A non-repeating footer appears only on the piece that holds the
								// table's last rows.
								if (_footer.Repeat || !measureFlag)
								{
									contentComposition.Content.Add(footerComposition);
									footerComposition.Parent = contentComposition;
									footerComposition.Top = contentComposition.Scene.Top + contentComposition.ActiveHeight;
									contentComposition.ActiveHeight += footerComposition.Height;
								}
							}
							if (!_divider.Inner)
							{
								if (dividerComposition != null && measureFlag)
								{
									contentComposition.Content.Add(dividerComposition);
									dividerComposition.Parent = contentComposition;
									dividerComposition.Top = contentComposition.Scene.Top + contentComposition.ActiveHeight;
									contentComposition.ActiveHeight += dividerComposition.Height;
								}
							}
							// The frame shrinks to its used height; the parent's used height grows
							// by it plus the spacings, except inside a panel, which positions the
							// table itself.
							if (contentComposition.ResidualHeight > 0f) contentComposition.Height -= contentComposition.ResidualHeight;
							if (_panel == null) composition.ActiveHeight +=
								contentComposition.Height + _spacings.Top + _spacings.Bottom;
						}

						// The next call resumes at the first unplaced row, through FreshBreak.
						_marker = start;
						if (measureFlag)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.ContentBreak;
						}
						_state = MeasureState.End;
						break;

					// Places every remaining row in MasterFlush mode, with no break checks, and
					// closes the table in this one piece.
					case MeasureState.Flush:

						int rowIndex = _marker;
						int count = _rows.Count;
						while (rowIndex < count)
						{
							Row row = _rows[rowIndex];
							row.Measure(bodyComposition, graphics, MeasureMode.MasterFlush);
							++rowIndex;
						}

						composition.Content.Add(contentComposition);
						++_bodyCounter;
						if (headerComposition != null)
						{
							contentComposition.Content.Add(headerComposition);
							headerComposition.Parent = contentComposition;
							headerComposition.Top = contentComposition.Scene.Top + contentComposition.ActiveHeight;
							contentComposition.ActiveHeight += headerComposition.Height;
						}
						// With Auto height the body shrinks to the height used; otherwise it fills
						// what is left of the frame after the header, minus the footer.
						if (_height.Type == HeightType.Auto)
						{
							if (bodyComposition.ResidualHeight > 0f)
								bodyComposition.Height -= bodyComposition.ResidualHeight;
						}
						else
						{
							if (footerComposition != null) bodyComposition.Height =
									contentComposition.ResidualHeight - footerComposition.Height;
							else bodyComposition.Height = contentComposition.ResidualHeight;
						}
						// A body with no positive height is left out.
						if (bodyComposition.Height > 0f)
						{
							contentComposition.Content.Add(bodyComposition);
							bodyComposition.Parent = contentComposition;
							bodyComposition.Top = contentComposition.Scene.Top + contentComposition.ActiveHeight;
							contentComposition.ActiveHeight += bodyComposition.Height;
							bodyComposition.ResetScene();
						}
						if (footerComposition != null)
						{
							contentComposition.Content.Add(footerComposition);
							footerComposition.Parent = contentComposition;
							footerComposition.Top = contentComposition.Scene.Top + contentComposition.ActiveHeight;
							contentComposition.ActiveHeight += footerComposition.Height;
						}
						if (_height.Type == HeightType.Auto)
						{
							if (contentComposition.ResidualHeight > 0f)
								contentComposition.Height -= contentComposition.ResidualHeight;
						}
						if (_panel == null) composition.ActiveHeight +=
							contentComposition.Height + _spacings.Top + _spacings.Bottom;

						// _marker moves past every row, so a later Flush has nothing left to
						// place.
						_marker = rowIndex;
						_state = MeasureState.End;
						break;

					case MeasureState.End:
						return MeasureResult.Ok;
				}
			}
		}

		/// <summary>
		/// Resets every row and clears the piece count and _marker, so the next layout starts again
		/// from row 0 and draws the header.
		/// </summary>
		public override void Reset()
		{
			foreach (Row row in _rows)
			{
				row.Reset();
			}
			_bodyCounter = 0;
			_marker = 0;

			base.Reset();
		}

		/// <summary>
		/// Visits the table, then the header, footer and divider, then the rows, and finally calls
		/// Exit; the footer is visited before the rows, whatever the layout order.
		/// </summary>
		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			_header.Process(visitor);
			_footer.Process(visitor);
			_divider.Process(visitor);
			foreach (Row row in _rows)
			{
				row.Process(visitor);
			}
			visitor.Exit(this);
		}
	}
}
