/*
 * Lays out a report table of columns, headers, footers, row templates and rows, and can be
 * measured again and again so that one table runs across several pages. Measure fixes the table
 * width and splits it among the columns, then places the next queued header. It reserves room for
 * a footer and fills the rest with rows. The rows are either data items from the binding, each
 * drawn with a chosen row template, or the fixed row list. Progress between calls is kept in
 * _marker, _bodyCounter, _spanManager and the header and footer queues. GetStateImpl and
 * SetStateImpl capture and restore that progress, and Reset clears it for a fresh layout.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Obmevel.Utils;
using Obmevel.Graphics;
using Obmevel.Report.Projection;
using Obmevel.Report.Data;

namespace Obmevel.Report.Grid
{
	internal class Grid : Element, IGrid, IChain
	{
		/// <summary>
		/// When non-null, Measure places the grid at this offset from the parent scene origin
		/// instead of below the parent's used height, and skips the overflow check and the
		/// ActiveHeight update.
		/// </summary>
		private Location					_location;
		/// <summary>
		/// When set, Measure takes its rows from the evaluated binding and the row templates; when
		/// null, it uses _rows.
		/// </summary>
		private DataBinding					_binding;
		private ITemplateSelector			_ts;

		private Width						_width;
		private Height						_height;
		private Borders						_borders;
		private Spacings					_spacings;
		private Paddings					_paddings;
		private Background					_background;
		private Foreground					_foreground;

		private ColumnCollection			_columns;
		private HeaderCollection			_headers;
		private FooterCollection			_footers;
		private RowTemplateCollection		_templates;
		private RowCollection				_rows;

		/// <summary>
		/// Template for the data item at _marker; it is kept between calls when that item was only
		/// partly placed, so the next fragment continues the same template instead of choosing
		/// again.
		/// </summary>
		private RowTemplate					_template;

		private bool						_keepSolid;
		private bool						_keepWithNext;
		private bool						_stretchOnBreak;
		private float						_minHeightOnBreak;

		/// <summary>
		/// Span entries, one per column, carried from one Measure call to the next so that cells
		/// spanning several rows survive a break.
		/// </summary>
		private SpanManager					_spanManager;
		/// <summary>
		/// Headers queued per fragment and read at index _bodyCounter; used slots are nulled and
		/// repeating headers are appended for later fragments.
		/// </summary>
		private HeaderCollection			_bodyHeaders;
		private FooterCollection			_bodyFooters;
		/// <summary>
		/// Number of fragments this grid has produced since Reset; it indexes the header and footer
		/// queues.
		/// </summary>
		private int							_bodyCounter;
		/// <summary>
		/// Index of the first row or data item the next Measure call starts from.
		/// </summary>
		private int							_marker;


		public Grid(Report report, IElement parent) : base(report, parent)
		{
			_width = DefaultWidth;
			_height = DefaultHeight;
			_borders = DefaultBorders;
			_spacings = DefaultSpacings;
			_paddings = DefaultPaddings;
			_background = DefaultBackground;
			_foreground = DefaultForeground;

			_columns = new ColumnCollection();
			_headers = new HeaderCollection();
			_footers = new FooterCollection();
			_templates = new RowTemplateCollection();
			_rows = new RowCollection();
		}


		override public ElementType Type
		{
			get { return ElementType.Grid; }
		}

		public Grid(Report report, IElement parent, Location location) : this(report, parent)
		{
			_location = location;
		}

		public Location Location
		{
			get { return _location; }
		}

		public DataBinding Binding
		{
			get { return _binding; }
			set { _binding = value; }
		}

		public ITemplateSelector TemplateSelector
		{
			get { return _ts; }
			set { _ts = value; }
		}

		/// <summary>
		/// The getter swaps the default instance (compared by reference through object casts) for a
		/// new Width on first read, so edits made through the property never touch the default;
		/// setting null puts the default back. The six style properties below follow the same
		/// pattern.
		/// </summary>
		public new Width Width
		{
			get
			{
				if ((object)_width == (object)DefaultWidth)
					_width = new Width();

				return _width;
			}
			set
			{
				if (value != null)
					_width = value;
				else
					_width = DefaultWidth;
			}
		}

		public new Height Height
		{
			get
			{
				if ((object)_height == (object)DefaultHeight)
					_height = new Height();

				return _height;
			}
			set
			{
				if (value != null)
					_height = value;
				else
					_height = DefaultHeight;
			}
		}

		public new Borders Borders
		{
			get
			{
				if ((object)_borders == (object)DefaultBorders)
					_borders = new Borders();

				return _borders;
			}
			set
			{
				if (value != null)
					_borders = value;
				else
					_borders = DefaultBorders;
			}
		}

		public new Spacings Spacings
		{
			get
			{
				if ((object)_spacings == (object)DefaultSpacings)
					_spacings = new Spacings();

				return _spacings;
			}
			set
			{
				if (value != null)
					_spacings = value;
				else
					_spacings = DefaultSpacings;
			}
		}

		public new Paddings Paddings
		{
			get
			{
				if ((object)_paddings == (object)DefaultPaddings)
					_paddings = new Paddings();

				return _paddings;
			}
			set
			{
				if (value != null)
					_paddings = value;
				else
					_paddings = DefaultPaddings;
			}
		}

		public new Background Background
		{
			get
			{
				if ((object)_background == (object)DefaultBackground)
					_background = new Background();

				return _background;
			}
			set
			{
				if (value != null)
					_background = value;
				else
					_background = DefaultBackground;
			}
		}

		public new Foreground Foreground
		{
			get
			{
				if ((object)_foreground == (object)DefaultForeground)
					_foreground = new Foreground();

				return _foreground;
			}
			set
			{
				if (value != null)
					_foreground = value;
				else
					_foreground = DefaultForeground;
			}
		}

		public ColumnCollection Columns
		{
			get { return _columns; }
		}

		public HeaderCollection Headers
		{
			get { return _headers; }
		}

		public FooterCollection Footers
		{
			get { return _footers; }
		}

		public RowTemplateCollection Templates
		{
			get { return _templates; }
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

		public bool KeepWithNext
		{
			get { return _keepWithNext; }
			set { _keepWithNext = value; }
		}

		public bool StretchOnBreak
		{
			get { return _stretchOnBreak; }
			set { _stretchOnBreak = value; }
		}

		public float MinHeightOnBreak
		{
			get { return _minHeightOnBreak; }
			set { _minHeightOnBreak = value; }
		}

		/// <summary>
		/// Returns the stored value without the replacement the Width getter performs, so Measure
		/// can read the default as it is.
		/// </summary>
		public Width GetWidth()
		{
			return _width;
		}

		public Height GetHeight()
		{
			return _height;
		}

		public Borders GetBorders()
		{
			return _borders;
		}

		public Spacings GetSpacings()
		{
			return _spacings;
		}

		public Paddings GetPaddings()
		{
			return _paddings;
		}

		public Background GetBackground()
		{
			return _background;
		}

		public Foreground GetForeground()
		{
			return _foreground;
		}

		public IColumn AddColumn()
		{
			Column ret = new Column(_report, this);
			_columns.Add(ret);
			return ret;
		}

		public IHeader AddHeader()
		{
			Header ret = new Header(_report, this);
			_headers.Add(ret);
			return ret;
		}

		public IFooter AddFooter()
		{
			Footer ret = new Footer(_report, this);
			_footers.Add(ret);
			return ret;
		}

		public IRowTemplate AddRowTemplate()
		{
			// Templates and rows receive the grid both as parent and as the next constructor
			// argument.
			RowTemplate ret = new RowTemplate(_report, this, this);
			_templates.Add(ret);
			return ret;
		}

		public IRow AddRow()
		{
			Row ret = new Row(_report, this, this);
			_rows.Add(ret);
			return ret;
		}

		/// <summary>
		/// Removes every child, but the layout progress fields stay as they are; Reset is what
		/// clears those.
		/// </summary>
		public void Clear()
		{
			_columns.Clear();
			_headers.Clear();
			_footers.Clear();
			_templates.Clear();
			_rows.Clear();
		}

		/// <summary>
		/// Chooses the collection by element Type; elements of any other type are ignored.
		/// </summary>
		public void Remove(IElement element)
		{
			switch (element.Type)
			{
				case ElementType.GridColumn: _columns.Remove((Column)element); break;
				case ElementType.GridHeader: _headers.Remove((Header)element); break;
				case ElementType.GridFooter: _footers.Remove((Footer)element); break;
				case ElementType.GridRowTemplate: _templates.Remove((RowTemplate)element); break;
				case ElementType.GridRow: _rows.Remove((Row)element); break;
			}
		}

		/// <summary>
		/// Searches columns, headers, footers, templates and rows in that order and returns the
		/// first match, or null.
		/// </summary>
		public IElement Find(Predicate<IElement> match)
		{
			foreach (Column column in _columns)
			{
				if (match(column))
					return column;
			}

			foreach (Header header in _headers)
			{
				if (match(header))
					return header;
			}

			foreach (Footer footer in _footers)
			{
				if (match(footer))
					return footer;
			}

			foreach (RowTemplate template in _templates)
			{
				if (match(template))
					return template;
			}

			foreach (Row row in _rows)
			{
				if (match(row))
					return row;
			}

			return null;
		}

		/// <summary>
		/// The index passed to match restarts at 0 for each collection, so it is the position
		/// inside that collection, not in the whole grid.
		/// </summary>
		public IElement Find(Func<IElement, int, bool> match)
		{
			int i = 0;

			foreach (Column column in _columns)
			{
				if (match(column, i))
					return column;

				i++;
			}

			i = 0;

			foreach (Header header in _headers)
			{
				if (match(header, i))
					return header;

				i++;
			}

			i = 0;

			foreach (Footer footer in _footers)
			{
				if (match(footer, i))
					return footer;

				i++;
			}

			i = 0;

			foreach (RowTemplate template in _templates)
			{
				if (match(template, i))
					return template;

				i++;
			}

			i = 0;

			foreach (Row row in _rows)
			{
				if (match(row, i))
					return row;

				i++;
			}

			return null;
		}

		/// <summary>
		/// Collects matches through Perform, so the order is the same as in Find.
		/// </summary>
		public List<IElement> Select(Predicate<IElement> match)
		{
			List<IElement> ret = new List<IElement>();

			Perform(match
				,e => { ret.Add(e); }
				);

			return ret;
		}

		public List<IElement> Select(Func<IElement, int, bool> match)
		{
			List<IElement> ret = new List<IElement>();

			Perform(match
				,e => { ret.Add(e); }
				);

			return ret;
		}

		public void Perform(Predicate<IElement> match, Action<IElement> action)
		{
			foreach (Column column in _columns)
			{
				if (match(column))
					action(column);
			}

			foreach (Header header in _headers)
			{
				if (match(header))
					action(header);
			}

			foreach (Footer footer in _footers)
			{
				if (match(footer))
					action(footer);
			}

			foreach (RowTemplate template in _templates)
			{
				if (match(template))
					action(template);
			}

			foreach (Row row in _rows)
			{
				if (match(row))
					action(row);
			}
		}

		public void Perform(Func<IElement, int, bool> match, Action<IElement> action)
		{
			int i = 0;

			foreach (Column column in _columns)
			{
				if (match(column, i))
					action(column);

				i++;
			}

			i = 0;

			foreach (Header header in _headers)
			{
				if (match(header, i))
					action(header);

				i++;
			}

			i = 0;

			foreach (Footer footer in _footers)
			{
				if (match(footer, i))
					action(footer);

				i++;
			}

			i = 0;

			foreach (RowTemplate template in _templates)
			{
				if (match(template, i))
					action(template);

				i++;
			}

			i = 0;

			foreach (Row row in _rows)
			{
				if (match(row, i))
					action(row);

				i++;
			}
		}


		/// <summary>
		/// FirstAttempt lays out rows with the body footer reserved; SecondAttempt repeats the
		/// layout with the taller closing footer reserved; Done ends the loop.
		/// </summary>
		private enum Status { FirstAttempt, SecondAttempt, Done }

		/// <summary>
		/// Returns All when every row is placed, Some when rows remain and the grid must be
		/// measured again in new space, and None when nothing fitted in this fragment.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			// With no columns nothing is added and the grid counts as fully placed.
			if (_columns.Count == 0)
				return MeasureResult.All;

			float width = 0f;

			// Relative width is a percentage of the parent scene width less horizontal spacings;
			// for example, scene 500, spacings 10 and 10, value 50 gives (500-20)*50/100 = 240.
			switch (_width.Type)
			{
				case WidthType.Default:
					width = composition.Scene.Width - _spacings.Left - _spacings.Right;
					break;
				case WidthType.Direct:
					width = ((DirectWidth)_width).Value;
					break;
				case WidthType.Relative:
					width = (composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth)_width).Value / 100f;
					break;
			}

			if (width < 0f)
				width = 0f;

			// Available height is the parent's residual height less the vertical spacings, clamped
			// at zero like the width.
			float height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;

			if (height < 0f)
				height = 0f;

			// grid area
			Composition grid = new Composition();
			grid.Parent = composition;
			grid.Left = composition.Scene.Left;
			grid.Top = composition.Scene.Top;
			grid.Width = width;
			grid.Height = height;
			grid.Borders = _borders;
			grid.Spacings = _spacings;
			grid.Paddings = _paddings;
			grid.Background = _background;
			grid.Foreground = _foreground;

			// Absolute placement takes the offset and angle from _location; flow placement puts
			// the grid below what the parent has already used.
			if (_location != null)
			{
				grid.Left += _location.Left;
				grid.Top += _location.Top;
				grid.Angle = _location.Angle;
			}
			else
			{
				grid.Left += _spacings.Left;
				grid.Top += (composition.ActiveHeight + _spacings.Top);
			}

			grid.ResetScene();

			// columns
			float fixImpact = 0f;
			float relSum = 0f;

			foreach (Column column in _columns)
			{
				Width columnWidth = column.GetWidth();
				HorizontalSpacings columnSpacings = column.GetSpacings();

				switch (columnWidth.Type)
				{
					case WidthType.Default:
						relSum += 100f;
						break;
					case WidthType.Direct:
						fixImpact += ((DirectWidth)columnWidth).Value + columnSpacings.Left + columnSpacings.Right;
						break;
					case WidthType.Relative:
						relSum += ((RelativeWidth)columnWidth).Value;
						break;
				}
			}

			float rest = grid.Scene.Width - fixImpact;

			if (rest < 0f)
				rest = 0f;

			foreach (Column column in _columns)
			{
				Width columnWidth = column.GetWidth();
				HorizontalSpacings columnSpacings = column.GetSpacings();

				switch (columnWidth.Type)
				{
					// A Direct column's ActiveWidth is its value alone, while weighted columns
					// subtract their spacings from their share.
					case WidthType.Default:
						if (relSum > 0f)
							column.ActiveWidth = 100f * rest / relSum - columnSpacings.Left - columnSpacings.Right;

						break;
					case WidthType.Direct:
						column.ActiveWidth = ((DirectWidth)columnWidth).Value;
						break;
					case WidthType.Relative:
						if (relSum > 0f)
							column.ActiveWidth = ((RelativeWidth)columnWidth).Value * rest / relSum - columnSpacings.Left - columnSpacings.Right;

						break;
				}
			}

			// The header queue is built on the first fragment after Reset, or after a finished
			// layout has dropped it.
			if (_bodyHeaders == null)
			{
				_bodyHeaders = new HeaderCollection();

				foreach (Header header in _headers)
				{
					_bodyHeaders.Add(header);
				}
			}

			// The last footer, when it does not repeat, is held back from the body queue and is
			// only used on the fragment where the rows run out.
			Footer footer1st = null;

			if (_footers.Count > 0 && _footers[_footers.Count - 1].Repeat == false)
				footer1st = _footers[_footers.Count - 1];

			if (_bodyFooters == null)
			{
				_bodyFooters = new FooterCollection();

				foreach (Footer bodyFooter in _footers)
				{
					if (bodyFooter != footer1st)
						_bodyFooters.Add(bodyFooter);
				}
			}

			// headers
			if (_bodyCounter < _bodyHeaders.Count)
			{
				Header header = _bodyHeaders[_bodyCounter];
				header.Reset();

				if (header.Measure(grid, graphics, false) != MeasureResult.All)
					return MeasureResult.None;
			}

			// footers
			Footer footer2nd = null;

			if (_bodyCounter < _bodyFooters.Count)
				footer2nd = _bodyFooters[_bodyCounter];

			// measure footer #2
			float prnSceneWidth = grid.Scene.Width;
			float prnResidualHeight = grid.ResidualHeight;
			float footer2ndHeight = 0f;

			// The footer is measured into a throwaway composition sized to the space left, only to
			// learn its height; for example, fake height 300 with residual 260 leaves a footer
			// height of 40.
			if (footer2nd != null)
			{
				Composition fake = new Composition(false);
				fake.Parent = grid;
				fake.Width = prnSceneWidth;
				fake.Height = prnResidualHeight;
				fake.ResetScene();
				footer2nd.Reset();

				if (footer2nd.Measure(fake, graphics, false) != MeasureResult.All)
					return MeasureResult.None;

				if (fake.ResidualHeight > 0f)
					fake.Height -= fake.ResidualHeight;

				footer2ndHeight = fake.Height;
			}

			Footer footer = footer2nd;
			float footerHeight = footer2ndHeight;

			// rows
			float gridWidth = width;
			float gridHeight = height;

			// This mark on the grid content lets the second attempt roll back everything placed in
			// the first one.
			Composition.Marker marker = Composition.Mark(grid);

			// These hold the template or row at _marker and its state before measuring, so the
			// second attempt can start that item again from the same point.
			RowTemplate template2 = null;
			IElementState tstate2 = null;
			Row row2 = null;
			IElementState rstate2 = null;
			int i = _marker;

			bool go = true;
			SpanManager spans = null;

			Status status = Status.FirstAttempt;

			while (status != Status.Done)
			{
				int sm = 0;
				int columns = _columns.Count;

				// The pass starts from the carried-over spans, or from one empty entry per column
				// when there are none.
				spans = _spanManager;

				if (spans == null)
				{
					spans = new SpanManager();

					for (; sm < columns; sm++)
					{
						spans.Add(new SpanManager.Entry());
					}
				}

				// Shrinks the scene by the reserved footer height so rows cannot use that space.
				grid.Scene.Height -= footerHeight;

				bool firstAttempt = true;	// first attempt to add row to composition
				// Only the first row of the fragment gets the caller's breakApart; every later row
				// is measured with false.
				bool currentBreakApart = breakApart;

				// Index of the first row in the current run of KeepWithNext rows, with a copy of
				// the spans and a grid mark to roll back to.
				int keepWithNext = -1;
				SpanManager spansBackup = null;
				Composition.Marker markerBackup = null;

				// Bottom spacing of the last row placed; the spanning-cell corrections below use
				// it.
				float spacingOffset = 0f;

				if (_binding != null)
				{
					if (_templates.Count > 0)
					{
						// The binding is evaluated anew on each pass, and the enumerator is moved
						// with MoveTo using the resume index before MoveNext.
						IEnumerator iterator = ((IEnumerable)_binding.Evaluate(this)).GetEnumerator();
						iterator.MoveTo(i);

						if (_template != null)
						{
							template2 = _template;
							tstate2 = template2.GetState();
						}

						// RowTemplateSelection
						IRowTemplateSelector selector = null;
						List<IRowTemplate> templates = null;
						RowTemplateFactory factory = null;

						// The selector is used only when _ts implements IRowTemplateSelector;
						// otherwise templates are used in turn, for example with 3 templates item
						// 7 gets _templates[1].
						if (_ts != null && _ts is IRowTemplateSelector)
						{
							selector = (IRowTemplateSelector)_ts;

							templates = new List<IRowTemplate>();

							foreach (RowTemplate rt in _templates)
							{
								templates.Add(rt);
							}

							factory = new RowTemplateFactory(this);
						}

						bool endList = false;

						go = iterator.MoveNext();

						while (go)
						{
							// A null _template means a new item, so a template is chosen and
							// reset; otherwise the item continues from the last fragment, and only
							// its data context is rebound.
							if (_template == null)
							{
								if (selector != null)
									_template = (RowTemplate)selector.SelectRowTemplate(iterator.Current, i, templates, factory);
								else
									_template = _templates[i % _templates.Count];

								_template.DataContext = new DataContext(null, iterator.Current);
								_template.Reset();
							}
							else
							{
								_template.DataContext = new DataContext(null, iterator.Current);
							}

							if (_template.KeepWithNext == true && keepWithNext == -1)
							{
								keepWithNext = i;
								spansBackup = spans;
								markerBackup = Composition.Mark(grid);
							}

							// Measuring works on a copy in which entries still spanning keep their
							// cell and area and the rest are blank, so a failed row leaves spans
							// untouched.
							SpanManager spans2 = new SpanManager();

							foreach (SpanManager.Entry entry in spans)
							{
								if (entry.SkipCounter > 0)
									spans2.Add(new SpanManager.Entry(entry.SkipCounter, entry.Cell, entry.Area));
								else
									spans2.Add(new SpanManager.Entry());
							}

							MeasureResult md = _template.Measure(grid, graphics, spans2, firstAttempt, currentBreakApart);

							// On failure the checks come in this order: a KeepSolid grid that may
							// not break returns None; a first row that placed nothing returns
							// None; a failure inside a keep-with-next run rolls back to the run
							// start; a partial row keeps its spans; otherwise the list stops.
							if (md != MeasureResult.All)
							{
								if (_keepSolid == true && breakApart == false)
								{
									_template = null;
									return MeasureResult.None;
								}

								if (i == _marker && md == MeasureResult.None)
								{
									_template = null;
									return MeasureResult.None;
								}

								// If the run started at _marker there is nothing left before it,
								// so the fragment fails.
								if (keepWithNext >= 0)
								{
									if ((_template.KeepWithNext == true) || (md == MeasureResult.None))
									{
										_template = null;
										i = keepWithNext;

										if (i == _marker)
											return MeasureResult.None;

										keepWithNext = -1;
										spans = spansBackup;
										Composition.Rollback(grid, markerBackup);
										endList = true;
										break;
									}
								}

								if (md == MeasureResult.Some)
								{
									spans = spans2;
									spacingOffset = _template.GetSpacings().Bottom;
								}
								else
								{
									endList = true;
								}

								break;
							}
							else
							{
								bool skip = false;

								// A spanning cell whose SkipCounter is 1 and which is not yet
								// fully measured stops the fragment after this row, so the next
								// call continues it.
								foreach (SpanManager.Entry entry in spans2)
								{
									if (entry.SkipCounter == 1 && entry.Cell != null && entry.Cell.Measured == false)
									{
										skip = true;
										break;
									}
								}

								spans = spans2;

								if (skip == true)
									break;

								// Moves the spans one row on and advances to the next item; later
								// rows are no longer the first attempt.
								spans.Next();
								i++;

								go = iterator.MoveNext();
								firstAttempt = false;
								currentBreakApart = false;

								if (_template.KeepWithNext == false)
									keepWithNext = -1;

								_template = null;
							}
						}

						// After a stop, the bottom spacing is taken from the template of the last
						// item placed, at i - 1, choosing it again in the same way.
						if (endList)
						{
							RowTemplate rt = null;

							if (selector != null)
								rt = (RowTemplate)selector.SelectRowTemplate(iterator.Current, i - 1, templates, factory);
							else
								rt = _templates[(i - 1) % _templates.Count];

							spacingOffset = rt.GetSpacings().Bottom;
						}
					}
					else
					{
						go = false;
					}
				}
				else
				{
					// In fixed-row mode the state of the row at _marker is saved for a possible
					// second attempt.
					int l = _rows.Count;

					if (_marker < l)
					{
						row2 = _rows[_marker];
						rstate2 = row2.GetState();
					}

					Row row = null;

					if (l == 0)
						go = false;

					while (go)
					{
						row = _rows[i];

						if (row.KeepWithNext == true && keepWithNext == -1)
						{
							keepWithNext = i;
							spansBackup = spans;
							markerBackup = Composition.Mark(grid);
						}

						SpanManager spans2 = new SpanManager();

						foreach (SpanManager.Entry entry in spans)
						{
							if (entry.SkipCounter > 0)
								spans2.Add(new SpanManager.Entry(entry.SkipCounter, entry.Cell, entry.Area));
							else
								spans2.Add(new SpanManager.Entry());
						}

						MeasureResult md = row.Measure(grid, graphics, spans2, firstAttempt, currentBreakApart);

						if (md != MeasureResult.All)
						{
							if (_keepSolid == true && breakApart == false)
							{
								// A KeepSolid grid resets the rows it touched in this attempt so
								// the next call measures them from the start.
								for (int j = _marker; j <= i; j++)
								{
									_rows[j].Reset();
								}

								return MeasureResult.None;
							}

							// When the first row of the fragment placed nothing, the fragment
							// fails; past this check i is above _marker, so _rows[i - 1] below is
							// a placed row.
							if (i == _marker && md == MeasureResult.None)
								return MeasureResult.None;

							if (keepWithNext >= 0)
							{
								if ((row.KeepWithNext == true) || (md == MeasureResult.None))
								{
									for (int j = keepWithNext; j <= i; j++)
									{
										_rows[j].Reset();
									}

									i = keepWithNext;

									if (i == _marker)
										return MeasureResult.None;

									keepWithNext = -1;
									spans = spansBackup;
									Composition.Rollback(grid, markerBackup);
									row = _rows[i - 1];
									spacingOffset = row.GetSpacings().Bottom;

									break;
								}
							}

							if (md == MeasureResult.Some)
							{
								spans = spans2;
							}
							else
							{
								row = _rows[i - 1];
							}

							spacingOffset = row.GetSpacings().Bottom;

							break;
						}
						else
						{
							bool skip = false;

							foreach (SpanManager.Entry entry in spans2)
							{
								if (entry.SkipCounter == 1 && entry.Cell != null && entry.Cell.Measured == false)
								{
									skip = true;
									break;
								}
							}

							spans = spans2;

							if (skip == true)
								break;

							spans.Next();
							i++;

							// Running past the last row sets go to false, which marks the whole
							// list as done.
							if (i >= l)
								go = false;

							firstAttempt = false;
							currentBreakApart = false;

							if (row.KeepWithNext == false)
								keepWithNext = -1;
						}
					}
				}

				// correct cells
				float top = grid.TopOffset + grid.Top + grid.Scene.Top + grid.ActiveHeight;

				foreach (SpanManager.Entry entry in spans)
				{
					Cell cell = entry.Cell;
					Area area = entry.Area;

					if (cell != null && area != null)
					{
						float bottom = area.TopOffset + area.Top + area.Height + spacingOffset;

						if (top < bottom)
							top = bottom;
					}
				}

				grid.ActiveHeight = top - grid.TopOffset - grid.Top - grid.Scene.Top;

				// Trims the grid to the height it actually used.
				if (grid.ResidualHeight > 0f)
					grid.Height -= grid.ResidualHeight;

				grid.ResetScene();

				// height
				switch (_height.Type)
				{
					case HeightType.Default:
						height = grid.Height;
						break;
					case HeightType.Direct:
						height = ((DirectHeight)_height).Value;
						break;
					case HeightType.Relative:
						height = (composition.ResidualHeight - _spacings.Top - _spacings.Bottom) * ((RelativeHeight)_height).Value / 100f;
						break;
				}

				// height overflow
				if (_location == null && height > (composition.ResidualHeight - _spacings.Top - _spacings.Bottom))
				{
					if (_binding == null)
					{
						int l = _rows.Count;

						for (int j = _marker; j <= i && j < l; j++)
						{
							_rows[j].Reset();
						}
					}

					return MeasureResult.None;
				}

				// When rows remain, StretchOnBreak fills all space left, and a fragment shorter
				// than MinHeightOnBreak is rejected.
				if (go)
				{
					if (_stretchOnBreak)
						height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;

					if (grid.Height < height)
						grid.Height = height;

					if (_minHeightOnBreak > 0f && grid.Height < _minHeightOnBreak)
					{
						if (_binding == null)
						{
							int l = _rows.Count;

							for (int j = _marker; j <= i && j < l; j++)
							{
								_rows[j].Reset();
							}
						}

						return MeasureResult.None;
					}
				}
				else
				{
					if (grid.Height < height)
						grid.Height = height;
				}

				grid.ResetScene();

				// end
				if (go)
				{
					// Rows still remain after the second attempt, so the body footer is used again
					// instead of the closing footer.
					if (status == Status.SecondAttempt)
					{
						footer = footer2nd;
						footerHeight = footer2ndHeight;
					}

					status = Status.Done;
				}
				else if (footer1st != null && status == Status.FirstAttempt)
				{
					Composition fake = new Composition(false);
					fake.Parent = grid;
					fake.Width = prnSceneWidth;
					fake.Height = prnResidualHeight;
					fake.ResetScene();
					footer1st.Reset();

					if (footer1st.Measure(fake, graphics, false) != MeasureResult.All)
						return MeasureResult.None;

					if (fake.ResidualHeight > 0f)
						fake.Height -= fake.ResidualHeight;

					float height1st = fake.Height;

					if (height1st > footerHeight)
					{
						status = Status.SecondAttempt;
						// Undoes the first attempt: grid content, size, and the template or rows
						// are restored to where this call began.
						Composition.Rollback(grid, marker);
						grid.Width = gridWidth;
						grid.Height = gridHeight;
						grid.ResetScene();

						if (_binding != null)
						{
							_template = template2;

							if (_template != null && tstate2 != null)
								_template.SetState(tstate2);
						}
						else
						{
							int l = _rows.Count;

							// Rows after _marker are reset, and the row at _marker gets back its
							// saved state, since it may be a continuation.
							for (int j = _marker + 1; j < l; j++)
							{
								_rows[j].Reset();
							}

							if (row2 != null && rstate2 != null)
								row2.SetState(rstate2);
						}

						i = _marker;
						go = true;
					}
					else
					{
						status = Status.Done;
					}

					// The closing footer and its height are set here; a second pass reserves this
					// height when it shrinks the scene.
					footer = footer1st;
					footerHeight = height1st;
				}
				else
				{
					status = Status.Done;
				}

				// place footer
				if (status == Status.Done)
				{
					if (footer != null)
					{
						// Places the footer at the bottom of the scene, directly below the
						// reserved area.
						grid.ActiveHeight = grid.Scene.Height - footerHeight;
						footer.Reset();
						footer.Measure(grid, graphics, false);
					}

					// correct cells
					top = grid.TopOffset + grid.Top + grid.Scene.Top + grid.Scene.Height - footerHeight;

					foreach (SpanManager.Entry entry in spans)
					{
						Cell cell = entry.Cell;
						Area area = entry.Area;

						if (cell != null && area != null)
						{
							area.Height = top - area.TopOffset - area.Top - spacingOffset;

							if (area is Composition)
							{
								area.ResetScene();
								Alignment alignment = cell.GetAlignment();
								Composition.Align((Composition)area, alignment.Horizontal);
								Composition.Align((Composition)area, alignment.Vertical);
							}
						}
					}
				}
			}

			// headers & footers off
			if (go)
			{
				if (_bodyCounter < _bodyHeaders.Count)
				{
					Header header = _bodyHeaders[_bodyCounter];
					_bodyHeaders[_bodyCounter] = null;

					if (header.Repeat)
						_bodyHeaders.Add(header);
				}

				if (_bodyCounter < _bodyFooters.Count)
				{
					Footer bodyFooter = _bodyFooters[_bodyCounter];
					_bodyFooters[_bodyCounter] = null;

					if (bodyFooter.Repeat)
						_bodyFooters.Add(bodyFooter);
				}
			}
			else
			{
				_bodyHeaders = null;
				_bodyFooters = null;
			}

			composition.Content.Add(grid);
			_bodyCounter++;

			// _area keeps only the first fragment of the grid.
			if (_area == null)
				_area = grid;

			// In flow mode the parent's used height grows by the grid height plus its vertical
			// spacings.
			if (_location == null)
				composition.ActiveHeight += (grid.Height + _spacings.Top + _spacings.Bottom);

			// Stores the progress so the next call resumes at row or item i with these spans.
			_spanManager = spans;
			_marker = i;

			if (go)
				return MeasureResult.Some;

			return MeasureResult.All;
		}


		/// <summary>
		/// Snapshot of the layout progress fields plus the states of columns and of the rows or
		/// current template.
		/// </summary>
		private class GridState : ElementState
		{
			private ElementStateCollection		_columnStates;
			private ElementStateCollection		_rowStates;
			private RowTemplate					_template;
			private IElementState				_templateState;
			private SpanManager					_spanManager;
			private HeaderCollection			_bodyHeaders;
			private FooterCollection			_bodyFooters;
			private int							_bodyCounter;
			private int							_marker;


			public GridState(
				ElementStateCollection columnStates,
				ElementStateCollection rowStates,
				RowTemplate template,
				IElementState templateState,
				SpanManager spanManager,
				HeaderCollection bodyHeaders,
				FooterCollection bodyFooters,
				int bodyCounter,
				int marker,
				Area area
				) : base(area)
			{
				_columnStates = columnStates;
				_rowStates = rowStates;
				_template = template;
				_templateState = templateState;
				_spanManager = spanManager;
				_bodyHeaders = bodyHeaders;
				_bodyFooters = bodyFooters;
				_bodyCounter = bodyCounter;
				_marker = marker;
			}

			public ElementStateCollection ColumnStates
			{
				get { return _columnStates; }
			}

			public ElementStateCollection RowStates
			{
				get { return _rowStates; }
			}

			public RowTemplate Template
			{
				get { return _template; }
			}

			public IElementState TemplateState
			{
				get { return _templateState; }
			}

			public SpanManager SpanManager
			{
				get { return _spanManager; }
			}

			public HeaderCollection BodyHeaders
			{
				get { return _bodyHeaders; }
			}

			public FooterCollection BodyFooters
			{
				get { return _bodyFooters; }
			}

			public int BodyCounter
			{
				get { return _bodyCounter; }
			}

			public int Marker
			{
				get { return _marker; }
			}
		}


		/// <summary>
		/// Column states are always taken; row states only in fixed-row mode, the template state
		/// only in bound mode. Spans and queues are copied into new collections because Measure
		/// changes the live ones in place.
		/// </summary>
		protected override IElementState GetStateImpl()
		{
			ElementStateCollection columnStates = new ElementStateCollection();

			foreach (Column column in _columns)
			{
				columnStates.Add(column.GetState());
			}

			ElementStateCollection rowStates = null;
			IElementState templateState = null;

			if (_binding == null)
			{
				rowStates = new ElementStateCollection();

				foreach (Row row in _rows)
				{
					rowStates.Add(row.GetState());
				}
			}
			else
			{
				if (_template != null)
					templateState = _template.GetState();
			}

			SpanManager spans = null;

			if (_spanManager != null)
			{
				spans = new SpanManager();

				foreach (SpanManager.Entry entry in _spanManager)
				{
					spans.Add(new SpanManager.Entry(entry.SkipCounter, entry.Cell, entry.Area));
				}
			}

			HeaderCollection headers = null;

			if (_bodyHeaders != null)
			{
				headers = new HeaderCollection();

				foreach (Header header in _bodyHeaders)
				{
					headers.Add(header);
				}
			}

			FooterCollection footers = null;

			if (_bodyFooters != null)
			{
				footers = new FooterCollection();

				foreach (Footer footer in _bodyFooters)
				{
					footers.Add(footer);
				}
			}

			return new GridState(
				columnStates,
				rowStates,
				_template,
				templateState,
				spans,
				headers,
				footers,
				_bodyCounter,
				_marker,
				_area
				);
		}

		/// <summary>
		/// Child states are applied only when the column or row count still matches the snapshot;
		/// otherwise they are skipped. Spans and queues are copied again so later Measure calls do
		/// not change the snapshot, which can then be restored more than once.
		/// </summary>
		protected override void SetStateImpl(IElementState state)
		{
			GridState st = (GridState)state;

			ElementStateCollection columnStates = st.ColumnStates;

			if (columnStates.Count == _columns.Count)
			{
				int i = 0;

				foreach (Column column in _columns)
				{
					column.SetState(columnStates[i++]);
				}
			}

			if (_binding == null)
			{
				ElementStateCollection rowStates = st.RowStates;

				if (rowStates.Count == _rows.Count)
				{
					int i = 0;

					foreach (Row row in _rows)
					{
						row.SetState(rowStates[i++]);
					}
				}
			}
			else
			{
				_template = st.Template;
				IElementState state2 = st.TemplateState;

				if (_template != null && state2 != null)
					_template.SetState(state2);
			}

			SpanManager spans = st.SpanManager;

			if (spans != null)
			{
				_spanManager = new SpanManager();

				foreach (SpanManager.Entry entry in spans)
				{
					_spanManager.Add(new SpanManager.Entry(entry.SkipCounter, entry.Cell, entry.Area));
				}
			}
			else
			{
				_spanManager = null;
			}

			HeaderCollection headers = st.BodyHeaders;

			if (headers != null)
			{
				_bodyHeaders = new HeaderCollection();

				foreach (Header header in headers)
				{
					_bodyHeaders.Add(header);
				}
			}
			else
			{
				_bodyHeaders = null;
			}

			FooterCollection footers = st.BodyFooters;

			if (footers != null)
			{
				_bodyFooters = new FooterCollection();

				foreach (Footer footer in footers)
				{
					_bodyFooters.Add(footer);
				}
			}
			else
			{
				_bodyFooters = null;
			}

			_bodyCounter = st.BodyCounter;
			_marker = st.Marker;
			base.SetStateImpl(state);
		}

		/// <summary>
		/// In bound mode rows are not reset; the current template is only cleared, so the next
		/// Measure chooses again from the first item.
		/// </summary>
		public override void Reset()
		{
			foreach (Column column in _columns)
			{
				column.Reset();
			}

			foreach (Header header in _headers)
			{
				header.Reset();
			}

			foreach (Footer footer in _footers)
			{
				footer.Reset();
			}

			if (_binding == null)
			{
				foreach (Row row in _rows)
				{
					row.Reset();
				}
			}

			_spanManager = null;
			_bodyHeaders = null;
			_bodyFooters = null;
			_bodyCounter = 0;
			_marker = 0;

			_template = null;

			base.Reset();
		}

		/// <summary>
		/// The visitor sees the grid, then columns, headers, footers, templates and rows in that
		/// order, then gets Exit.
		/// </summary>
		public override void Process(IVisitor visitor)
		{
			visitor.Process((IGrid)this);

			foreach (Column column in _columns)
				column.Process(visitor);

			foreach (Header header in _headers)
				header.Process(visitor);

			foreach (Footer footer in _footers)
				footer.Process(visitor);

			foreach (RowTemplate template in _templates)
				template.Process(visitor);

			foreach (Row row in _rows)
				row.Process(visitor);

			visitor.Exit((IGrid)this);
		}
	}
}
