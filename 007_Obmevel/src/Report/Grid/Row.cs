/*
 * Lays out one grid row as a horizontal strip of cell areas inside a parent composition. Measure
 * walks the grid's columns from left to right, using a SpanManager shared with the other rows. A
 * column still covered by a cell from an earlier row reuses that cell; otherwise the row's next
 * cell is registered there together with its row span. Each cell is either measured into the row
 * composition or, once finished, given an empty placeholder. Areas whose span ends in this row are
 * then stretched to a common bottom, sized by the row's Height setting. State capture, Reset and
 * Process recurse into the cells in order.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Projection;

namespace Obmevel.Report.Grid
{
    /// <summary>
    /// Grid row
    /// </summary>
	internal class Row: Element, IRow
	{
        /// <summary>
        /// Snapshot of the row: one state per cell, in cell order, plus the base area.
        /// </summary>
        private class RowState: ElementState
        {
            private ElementStateCollection _cellStates;

            public RowState(ElementStateCollection cellStates, Area area)
                : base(area)
            {
                _cellStates = cellStates;
            }

            public ElementStateCollection CellStates
            {
                get { return _cellStates; }
            }
        }

		/// <summary>
		/// Supplies the columns used for cell widths; this can differ from the parent, since a
		/// header passes itself as the parent.
		/// </summary>
		protected Grid                _grid;
		protected Height              _height;
		protected VerticalSpacings    _spacings;
		protected CellCollection      _cells;
		protected bool                _keepSolid;
		protected bool                _keepWithNext;

		public Row(Report report, IElement parent, Grid grid)
			: base(report, parent)
		{
			_grid = grid;
			_height = DefaultHeight;
			_spacings = DefaultVerticalSpacings;
			_cells = new CellCollection();
		}

		public override ElementType Type
		{
			get { return ElementType.GridRow;  }
		}

		public IGrid Grid
		{
			get { return _grid;  }
		}

		public Height Height
		{
			// Reading the property replaces the default object with a new one owned by this row,
			// so callers can edit it without changing the default. Assigning null restores the
			// default.
			get
			{
				if (_height == DefaultHeight)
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

		public VerticalSpacings Spacings
		{
			// The same swap as for Height: the first read gives the row its own spacing object.
			get
			{
				if (_spacings == DefaultVerticalSpacings)
					_spacings = new VerticalSpacings();
				return _spacings; 
			}
			set
			{
				if (value != null)
					_spacings = value; 
				else
					_spacings = DefaultVerticalSpacings;
			}
		}

		public CellCollection Cells
		{
			get { return _cells;  }
		}

		public bool KeepSolid
		{
			get { return _keepSolid;  }
			set { _keepSolid = value;  }
		}

		public bool KeepWithNext
		{
			get { return _keepWithNext;  }
			set { _keepWithNext = value;  }
		}

        #region Structure management

		/// <summary>
		/// Returns the field as it is, which may be the default object, without the swap the
		/// property performs.
		/// </summary>
		public Height GetHeight()
		{
			return _height;
		}

		public VerticalSpacings GetSpacings()
		{
			return _spacings;
		}

        /// <summary>
        /// In Measure, cells fill columns in the order they were added, each taking its ColSpan
        /// columns and skipping columns still covered from above.
        /// </summary>
        public ICell AddCell()
        {
            Cell cell = new Cell(_report, this);
            _cells.Add(cell);
            return cell;
        }

        public void Clear()
        {
            _cells.Clear();
        }

        public void Remove(IElement element)
        {
            // The cast makes any element that is not a Cell throw.
            _cells.Remove((Cell)element);
        }

        #endregion

        #region LINQ-like methods

        public IElement Find(Predicate<IElement> match)
        {
            foreach (Cell cell in _cells)
            {
                if (match(cell))
                    return cell;
            }
            return null;
        }

        /// <summary>
        /// The index given to match counts every cell, matched or not.
        /// </summary>
        public IElement Find(Func<IElement, int, bool> match)
        {
            int index = 0;
            foreach (Cell cell in _cells)
            {
                if (match(cell, index))
                    return cell;
                index++;
            }
            return null;
        }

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
            foreach (Cell cell in _cells)
            {
                if (match(cell))
                    action(cell);
            }
        }

        public void Perform(Func<IElement, int, bool> match, Action<IElement> action)
        {
            int index = 0;
            foreach (Cell cell in _cells)
            {
                if (match(cell, index))
                    action(cell);
                index++;
            }
        }

        #endregion

        #region Report items measuring

        public MeasureResult Measure(Projection.Composition parent, IGraphics graphics, SpanManager spanManager, bool fresh, bool breakApart)
        {
            // The row sits below the parent's used height plus the row's top spacing, and its
            // height is what remains after both vertical spacings; for example, a residual of 500
            // with spacings of 5 and 5 leaves 490.
            Obmevel.Report.Projection.Composition composition = new Obmevel.Report.Projection.Composition(false);
            composition.Parent = parent;
            composition.Left = parent.Scene.Left;
            composition.Top = parent.Scene.Top + parent.ActiveHeight + _spacings.Top;
            composition.Width = parent.Scene.Width;
            composition.Height = parent.ResidualHeight - _spacings.Top - _spacings.Bottom;
            composition.ResetScene();

            // Measure columns of current row
            bool some = false;
            // some becomes true when a cell whose span ends in this row fitted only partly, which
            // makes the whole row partial.
            int cellIndex = 0;
            int cellCount = _cells.Count;
            ColumnCollection columns = _grid.Columns;
            int columnIndex = 0;
            int columnCount = columns.Count;
            while (columnIndex < columnCount)
            {
                SpanManager.Entry entry = spanManager[columnIndex];
                Cell cell = null;
                int colSpan = 1;
                int counter = 1;
                bool skip = false;
                // A positive counter means the column is covered from above. That cell is reused,
                // and it is measured here only when fresh is set; otherwise the row just steps
                // over its columns.
                if (entry.SkipCounter > 0)
                {
                    cell = entry.Cell;
                    colSpan = cell.ColSpan;
                    counter = entry.SkipCounter;
                    if (!fresh)
                        skip = true;
                }
                else
                {
                    // Running out of cells ends the row early; the remaining columns stay empty
                    // and their entries are left as they are.
                    if (cellIndex >= cellCount)
                        break;

                    cell = _cells[cellIndex];
                    colSpan = cell.ColSpan;
                    counter = cell.RowSpan;
                    // The cell is registered only in the entry of its first column, with its row
                    // span as the counter; SpanManager.Next counts it down after each row.
                    entry.Cell = cell;
                    entry.SkipCounter = counter;
                    cellIndex++;
                }

                // Compute active width
                Column column = null;
                HorizontalSpacings columnSpacings = null;
                float activeWidth = 0.0f;        // sum of widths of columns managed by a single cell
                // Adds the widths of the spanned columns plus the gaps between them. For example,
                // columns of 100 and 80, each with left spacing 2 and right spacing 3, give 100 +
                // 3 + 80 + 2 = 185, and the scene first moves right by the first column's left
                // spacing of 2. The loop also moves columnIndex past the span.
                for (int i = 0; i < colSpan && columnIndex < columnCount; columnIndex++, i++)
                {
                    column = columns[columnIndex];
                    columnSpacings = column.GetSpacings();
                    if (i == 0)
                        composition.Scene.Left += columnSpacings.Left;
                    activeWidth += column.ActiveWidth;
                    if (i < colSpan - 1)
                        activeWidth += columnSpacings.Right;
                    if (i > 0)
                        activeWidth += columnSpacings.Left;
                }

                if (!skip)
                {
                    cell.ActiveWidth = activeWidth;
                    if (!cell.Measured)
                    {
                        MeasureResult result = cell.Measure(composition, graphics, breakApart);
                        if (result != MeasureResult.All)
                        {
                            // None from any cell means the row cannot start here, so all cells are
                            // reset and the row is not added.
                            if (result == MeasureResult.None)
                            {
                                Reset();
                                return MeasureResult.None;
                            }
                            // A partial cell matters only if its span ends in this row, because a
                            // cell spanning further is continued by later rows. KeepSolid rejects
                            // a partial row unless breakApart is set.
                            if (entry.SkipCounter == 1)
                            {
                                if (_keepSolid && !breakApart)
                                {
                                    Reset();
                                    return MeasureResult.None;
                                }
                                some = true;
                            }
                        }
                        // The entry keeps the last area in the row composition; the height
                        // balancing below stretches that area.
                        entry.Area = composition.Content[composition.Content.Count - 1];
                    }
                    else
                    {
                        // The cell is already complete: reserve an empty area in its place
                        Obmevel.Report.Projection.Area emptyArea = new Obmevel.Report.Projection.Area();
                        // The placeholder copies the cell's width, borders, paddings and
                        // background but gets no height here; the balancing step below gives it
                        // one.
                        emptyArea.Parent = composition;
                        emptyArea.Left = composition.Scene.Left;
                        emptyArea.Top = composition.Scene.Top;
                        emptyArea.Width = cell.ActiveWidth;
                        emptyArea.Borders = cell.GetBorders();
                        emptyArea.Paddings = cell.GetPaddings();
                        emptyArea.Background = cell.GetBackground();
                        composition.Content.Add(emptyArea);
                        entry.Area = emptyArea;
                    }
                }

                // Moves past the cell and the right spacing of the last column it spans, so the
                // next cell starts at its own left spacing.
                composition.Scene.Left += cell.ActiveWidth + columnSpacings.Right;
            }
            
            // Balance the height
            float bottom = composition.TopOffset + composition.Top;
            // Only areas whose span ends in this row set the bottom, unless the row is partial, in
            // which case all tracked areas do. A spanning cell's area from an earlier row is still
            // held in its entry and counts in its last row.
            foreach (SpanManager.Entry entry in spanManager)
            {
                Cell cell = entry.Cell;
                Obmevel.Report.Projection.Area area = entry.Area;
                if (cell != null && area != null)
                {
                    if (some || entry.SkipCounter == 1)
                    {
                        float value = area.TopOffset + area.Top + area.Height;
                        if (bottom < value)
                            bottom = value;
                    }
                }
            }

            // Adjust container height
            composition.Height = bottom - composition.TopOffset - composition.Top;

            // Compute target height of the composition
            float targetHeight = 0.0f;
            // Default keeps the measured content height and Direct uses a fixed value. Relative
            // takes a percentage of the space left after spacings; for example, 490 available at
            // 50 gives 245.
            switch (_height.Type)
            {
                case HeightType.Default:
                    targetHeight = composition.Height;
                    break;
                case HeightType.Direct:
                    targetHeight = ((DirectHeight)_height).Value;
                    break;
                case HeightType.Relative:
                    targetHeight = (parent.ResidualHeight - _spacings.Top - _spacings.Bottom) * ((RelativeHeight)_height).Value / 100.0f;
                    break;
            }
            // A target taller than the space left means the row cannot fit here, so it resets and
            // reports None.
            if (targetHeight > parent.ResidualHeight - _spacings.Top - _spacings.Bottom)
            {
                Reset();
                return MeasureResult.None;
            }
            // The target acts only as a minimum: content taller than the target keeps its height.
            if (composition.Height < targetHeight)
                composition.Height = targetHeight;

            // Update height of all small areas. We need to do this,
            // because the container height could changed.
            composition.ResetScene();
            // Bottom of the final row height; the matching areas are stretched to it so the row's
            // cells end level.
            bottom = composition.TopOffset + composition.Top + composition.Height;
            foreach (SpanManager.Entry entry in spanManager)
            {
                Cell cell = entry.Cell;
                Obmevel.Report.Projection.Area area = entry.Area;
                if (cell != null && area != null)
                {
                    if (some || entry.SkipCounter == 1)
                    {
                        area.Height = bottom - area.TopOffset - area.Top;
                        if (area is Obmevel.Report.Projection.Composition)
                        {
                            // If cell contains 'dynamic' compositions (containers with unknown final height,
                            // such as Slot, Grid, List), we should perform vertical alignment once again.
                            area.ResetScene();
                            // GetAlignment returns the field without replacing a default alignment
                            // object.
                            Alignment alignment = cell.GetAlignment();
                            Obmevel.Report.Projection.Composition.Align((Obmevel.Report.Projection.Composition)area, alignment.Horizontal);
                            Obmevel.Report.Projection.Composition.Align((Obmevel.Report.Projection.Composition)area, alignment.Vertical);
                        }
                    }
                }
            }

            // Add row to the composition
            parent.Content.Add(composition);

            // Store area in the member variable for further use (especially for Mark and Rollback methods)
            if (_area == null)
                _area = composition;

            // Adjust used height of the parent composition
            parent.ActiveHeight += composition.Height + _spacings.Top + _spacings.Bottom;

            // Some when a cell ending in this row fitted only partly, otherwise All.
            return some ? MeasureResult.Some : MeasureResult.All;
        }

        #endregion

        #region State management

        protected override IElementState GetStateImpl()
        {
            ElementStateCollection childStates = new ElementStateCollection();
            foreach (Cell child in _cells)
            {
                childStates.Add(child.GetState());
            }

            return new RowState(childStates, _area);
        }

        /// <summary>
        /// Cell states are restored only when the cell count still matches the snapshot; the base
        /// state is restored either way.
        /// </summary>
        protected override void SetStateImpl(IElementState state)
        {
            ElementStateCollection childStates = ((RowState)state).CellStates;
            if (childStates.Count == _cells.Count)
            {
                int i = 0;
                foreach (Cell child in _cells)
                {
                    child.SetState(childStates[i++]);
                }
            }

            base.SetStateImpl(state);
        }

        #endregion

        #region Actions

        /// <summary>
        /// Clears every cell before the row's own base state, so a rejected row leaves no partial
        /// cell progress behind.
        /// </summary>
        public override void Reset()
        {
            foreach (Cell cell in _cells)
            {
                cell.Reset();
            }
            base.Reset();
        }

        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            foreach (Cell cell in _cells)
            {
                cell.Process(visitor);
            }
            visitor.Exit(this);
        }

        #endregion
	}
    
}
