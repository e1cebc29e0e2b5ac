/*
 * Holds a grid's header rows and lays them out as one block that cannot be split. Measure creates
 * a sub-composition below what the parent has already used and builds a SpanManager with one entry
 * per grid column. It passes that manager to each Row.Measure in turn, so cells that span rows
 * carry over from row to row. If a row does not fit, or a spanning cell is still unfinished at its
 * last row, all rows are reset and the result is None. Otherwise the cell areas are stretched to a
 * common bottom and the block is appended to the parent. State capture, Reset and Process all
 * recurse into every row in list order.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Projection;

namespace Obmevel.Report.Grid
{
    /// <summary>
    /// Grid header.
    /// </summary>
	internal class Header: Element, IHeader
	{
        /// <summary>
        /// Snapshot of the header: one state per row, in row order, plus the area kept by the base
        /// state.
        /// </summary>
        private class HeaderState: ElementState
        {
            private ElementStateCollection _rowStates;

            public HeaderState(ElementStateCollection rowStates, Area area)
                : base(area)
            {
                _rowStates = rowStates;
            }

            public ElementStateCollection RowStates
            {
                get { return _rowStates; }
            }
        }

		private bool _repeat;
		private RowCollection _rows;

		public Header(Report report, IElement parent)
			: base(report, parent)
		{
			_repeat = true;
			_rows = new RowCollection();
		}

		public override ElementType Type
		{
			get { return ElementType.GridHeader;  }
		}

		public IGrid Grid
		{
			// Casts the parent, so it throws InvalidCastException if the header was created under
			// a parent that is not an IGrid.
			get { return (IGrid)_parent;  }
		}

		public bool Repeat
		{
			get { return _repeat;  }
			set { _repeat = value;  }
		}

		public RowCollection Rows
		{
			get { return _rows;  }
		}

        #region Structure management

        /// <summary>
        /// The new row gets this header as its parent and the parent grid as its grid, so its cells
        /// are sized against that grid's columns; the cast requires the parent to be the concrete
        /// Grid.
        /// </summary>
        public IRow AddRow()
        {
            Row row = new Row(_report, this, (Grid)_parent);
            _rows.Add(row);
            return row;
        }

        public void Clear()
        {
            _rows.Clear();
        }

        public void Remove(IElement element)
        {
            // The cast makes any non-Row argument throw; a row that is not in the list is simply
            // ignored by List.Remove.
            _rows.Remove((Row)element);
        }

        #endregion

        #region LINQ-like methods

        public IElement Find(Predicate<IElement> match)
        {
            foreach (Row row in _rows)
            {
                if (match(row))
                    return row;
            }
            return null;
        }

        /// <summary>
        /// The index given to match is the row's position in the list, which also counts rows that
        /// did not match.
        /// </summary>
        public IElement Find(Func<IElement, int, bool> match)
        {
            int index = 0;
            foreach (Row row in _rows)
            {
                if (match(row, index))
                    return row;
                index++;
            }
            return null;
        }

        /// <summary>
        /// Collects matches through Perform and returns an empty list when nothing matches.
        /// </summary>
        public List<IElement> Select(Predicate<IElement> match)
        {
            List<IElement> elements = new List<IElement>();
            Perform(match, element => elements.Add(element));
            return elements;
        }

        public List<IElement> Select(Func<IElement, int, bool> match)
        {
            List<IElement> elements = new List<IElement>();
            Perform(match, element => elements.Add(element));
            return elements;
        }

        public void Perform(Predicate<IElement> match, Action<IElement> action)
        {
            foreach (Row row in _rows)
            {
                if (match(row))
                    action(row);
            }
        }

        public void Perform(Func<IElement, int, bool> match, Action<IElement> action)
        {
            int index = 0;
            foreach (Row row in _rows)
            {
                if (match(row, index))
                    action(row);
                index++;
            }
        }

        #endregion

        #region Report items measuring

        public override MeasureResult Measure(Projection.Composition composition, IGraphics graphics, bool breakApart)
        {
            // Headers always measured on a separate area. It means that a header can not be mixed between
            // different composition namelists (for example, a header can not belong to both the "content" and 
            // the "footer" at the same time). This restriction allows to optimize headers management.

            // Setup composition
            Obmevel.Report.Projection.Composition c = new Obmevel.Report.Projection.Composition();
            // The block starts at the parent's scene left, just below the space already used, and
            // may take all the remaining height; for example, a scene top of 10 with 40 already
            // used gives a top of 50.
            c.Parent = composition;
            c.Left = composition.Scene.Left;
            c.Top = composition.Scene.Top + composition.ActiveHeight;
            c.Width = composition.Scene.Width;
            c.Height = composition.ResidualHeight;
            c.ResetScene();

            // Prepare span manager
            int columnIndex = 0;
            // One entry per grid column; each entry tracks the cell occupying that column, its
            // area, and how many rows it still spans.
            int columnCount = ((Grid)_parent).Columns.Count;
            SpanManager spanManager = new SpanManager();
            for (; columnIndex < columnCount; columnIndex++)
            {
                spanManager.Add(new SpanManager.Entry());
            }

            // Measure rows
            bool fresh = true;
            // Only the first row is measured with fresh set. For later rows, cells still spanning
            // down from earlier rows are stepped over instead of being measured again.
            int rowIndex = 0;
            int rowCount = _rows.Count;
            Row row = null;
            while (rowIndex < rowCount)
            {
                row = _rows[rowIndex];
                MeasureResult result = row.Measure(c, graphics, spanManager, fresh, breakApart);
                // The header is all or nothing: a row that fits only partly or not at all resets
                // every row measured so far, this one included, and c is dropped without being
                // added to the parent.
                if (result != MeasureResult.All)
                {
                    for (int i = 0; i <= rowIndex; i++)
                    {
                        _rows[i].Reset();
                    }
                    return MeasureResult.None;
                }

                // Check is there a cell which was placed on a newer page
                // beyond the active region of the current (booked) page
                foreach (SpanManager.Entry entry in spanManager)
                {
                    Cell cell = entry.Cell;
                    // A counter of 1 means this row is the last one the cell spans; if the cell
                    // has not finished by then, its content would run past the header, so the
                    // header is rejected.
                    if (entry.SkipCounter == 1 && cell != null && !cell.Measured)
                    {
                        for (int i = 0; i <= rowIndex; i++)
                        {
                            _rows[i].Reset();
                        }
                        return MeasureResult.None;
                    }
                }

                // Counts down each pending span, so the next row sees how many rows each spanning
                // cell still covers.
                spanManager.Next();

                rowIndex++;
                fresh = false;
            }

            // Get the height of the active region
            float bottom = c.TopOffset + c.Top + c.Scene.Top + c.ActiveHeight;

            // Balance the height
            foreach (SpanManager.Entry entry in spanManager)
            {
                Cell cell = entry.Cell;
                Obmevel.Report.Projection.Area area = entry.Area;
                if (cell != null && area != null)
                {
                    // row is the last row measured, so its bottom spacing is used for every
                    // column. With no rows, every entry keeps a null cell and this line is never
                    // reached. Reading Spacings also gives that row its own spacing object in
                    // place of the default one.
                    float value = area.TopOffset + area.Top + area.Height + row.Spacings.Bottom;
                    if (bottom < value)
                        bottom = value;
                }
            }

            // Adjust container height
            c.ActiveHeight = bottom - c.TopOffset - c.Top - c.Scene.Top;

            // Update height of all small areas. We need to do this,
            // because the container height could changed.
            if (c.ResidualHeight > 0.0f)
                c.Height -= c.ResidualHeight;
            // After unused residual height has been trimmed, the scene is recomputed so the bottom
            // below reflects the final header height.
            c.ResetScene();
            bottom = c.TopOffset + c.Top + c.Scene.Top + c.Scene.Height;
            foreach (SpanManager.Entry entry in spanManager)
            {
                Cell cell = entry.Cell;
                Obmevel.Report.Projection.Area area = entry.Area;
                if (cell != null && area != null)
                {
                    // Every tracked cell area is stretched down to the scene bottom, less the last
                    // row's bottom spacing, so all columns end level.
                    area.Height = bottom - area.TopOffset - area.Top - row.Spacings.Bottom;
                    if (area is Obmevel.Report.Projection.Composition)
                    {
                        // If cell contains 'dynamic' compositions (containers with unknown final height,
                        // such as Slot, Grid, List), we should perform vertical alignment once again.
                        area.ResetScene();
                        // Both alignments are applied again because the area's height, and so its
                        // free space, has just changed.
                        Obmevel.Report.Projection.Composition.Align((Obmevel.Report.Projection.Composition)area, cell.Alignment.Horizontal);
                        Obmevel.Report.Projection.Composition.Align((Obmevel.Report.Projection.Composition)area, cell.Alignment.Vertical);
                    }
                }
            }

            // Add row to the composition
            composition.Content.Add(c);

            // Store area in the member variable for further use (especially for Mark and Rollback methods)
            if (_area == null)
                _area = c;

            // Adjust used height of the composition
            composition.ActiveHeight += c.Height;

            // Reached only when every row fitted completely and every span ended inside the
            // header.
            return MeasureResult.All;
        }

        #endregion

        #region State managemet

        protected override IElementState GetStateImpl()
        {
            ElementStateCollection childStates = new ElementStateCollection();
            foreach (Row child in _rows)
            {
                childStates.Add(child.GetState());
            }

            return new HeaderState(childStates, _area);
        }

        protected override void SetStateImpl(IElementState state)
        {
            // A state not produced by HeaderState fails the cast. Row states are restored only
            // when the row count is unchanged since the snapshot; the base state is restored
            // either way.
            ElementStateCollection childStates = ((HeaderState)state).RowStates;
            if (childStates.Count == _rows.Count)
            {
                int i = 0;
                foreach (Row child in _rows)
                {
                    child.SetState(childStates[i++]);
                }
            }

            base.SetStateImpl(state);
        }

        #endregion

        #region Actions

        public override void Reset()
        {
            foreach (Row row in _rows)
            {
                row.Reset();
            }
            base.Reset();
        }

        /// <summary>
        /// Visits the header, then each row in order, then signals exit, so the visitor sees the
        /// nesting.
        /// </summary>
        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            foreach (Row row in _rows)
            {
                row.Process(visitor);
            }
            visitor.Exit(this);
        }

        #endregion
	}
    
}
