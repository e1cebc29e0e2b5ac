/*
 * Lays out a list of report elements in one or more side-by-side columns, within the space a
 * parent composition has left, and carries on across pages. The Add methods append new children to
 * the content list with this flow as their parent. Columns live in a separate collection, and
 * Find, Select and Perform walk the columns first and then the content. Measure builds a probe
 * composition and runs the private Measure, which splits the column widths, fills the columns in
 * turn from _marker and sizes the block; for automatic height it repeats that pass at shrinking
 * heights. _marker, the saved element state and GetState/SetState/Reset let a caller retry a pass
 * or continue on a new page from where the last pass stopped.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Report.Flow
{
    internal class Flow : Element, IFlow, IElement, IChain
    {
        private Location _location;              // размещение flow на странице
        private Width _width;                    // ширина flow
        private Height _height;                  // высота flow
        private Spacings _spacings;              // внешние отступы
        private ColumnCollection _columns;       // список колонок
        private ElementCollection _content;      // список элементов
        private bool _keepSolid;                 // держать параграфы по возможности в одном блоке
        private bool _keepWithNext;              // держать со следующим элементом
        /// <summary>
        /// Index in _content of the first element not yet fully placed. The private Measure stores
        /// its stop index here, and Reset sets it back to 0.
        /// </summary>
        private int _marker;                     // текущий элемент контента
        /// <summary>
        /// State of the element at _marker, taken at the start of an automatic-height search. It is
        /// used to put that element back before each retry and is cleared once the search ends.
        /// </summary>
        private IElementState _savedElementState;

        /// <summary>
        /// Snapshot used by GetStateImpl/SetStateImpl: the per-column and per-element states in
        /// collection order plus the resume index, with the area passed to the base state.
        /// </summary>
        private class FlowState : ElementState
        {
            private ElementStateCollection _columnStates;
            private ElementStateCollection _elementStates;
            private int _marker;
            
            public FlowState(ElementStateCollection columnStates, ElementStateCollection elementStates, int marker, Projection.Area area) : base(area)
            {
                _columnStates = columnStates;
                _elementStates = elementStates;
                _marker = marker;
            }

            public ElementStateCollection ColumnStates
            {
                get { return _columnStates; }
            }

            public ElementStateCollection ElementStates
            {
                get { return _elementStates; }
            }
            
            public int Marker
            {
                get { return _marker; }
            }
        }

        /// <summary>
        /// Starts with the default width, height and spacings and with empty collections. _location
        /// stays null, so Measure stacks the flow below earlier content instead of placing it at
        /// fixed coordinates.
        /// </summary>
        public Flow(Report report, IElement parent) : base(report, parent)
        {
            _width = DefaultWidth;
            _height = DefaultHeight;
            _spacings = DefaultSpacings;
            _columns = new ColumnCollection();
            _content = new ElementCollection();
        }

        /// <summary>
        /// With a Location, Measure offsets the block from the scene origin by Left/Top, applies
        /// Angle, and does not advance the parent's ActiveHeight.
        /// </summary>
        public Flow(Report report, IElement parent, Location location) : this(report, parent)
        {
            _location = location;
        }

        public override ElementType Type
        {
            get { return ElementType.Flow; }
        }

        public Location Location
        {
            get { return _location; }
        }

        public Width Width
        {
            get
            {
                // While the field still holds DefaultWidth, the getter swaps in a new Width owned
                // by this flow so the caller can edit it. GetWidth returns the field without that
                // swap.
                if (_width == DefaultWidth)
                    _width = new Width();
                return _width;
            }
            set
            {
                // Null puts the default back, so the next read of the property creates a fresh
                // instance again.
                if (value != null)
                    _width = value;
                else
                    _width = DefaultWidth;
            }
        }

        public Height Height
        {
            get
            {
                // The same lazy swap as Width: a caller only ever edits a Height owned by this
                // flow.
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

        public Spacings Spacings
        {
            get
            {
                // The same lazy swap as Width, applied to the outer spacings.
                if (_spacings == DefaultSpacings)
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

        public ColumnCollection Columns
        {
            get { return _columns; }
        }

        public ElementCollection Content
        {
            get { return _content; }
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

        /// <summary>
        /// Returns the field as it is, default included; this is what the measuring code reads.
        /// </summary>
        public Width GetWidth()
        {
            return _width;
        }

        public Height GetHeight()
        {
            return _height;
        }

        public Spacings GetSpacings()
        {
            return _spacings;
        }

        /// <summary>
        /// Columns are kept apart from content. They define the horizontal slots that Measure
        /// fills, in the order they were added.
        /// </summary>
        public IColumn AddColumn()
        {
            Column column = new Column(_report, this);
            _columns.Add(column);
            return column;
        }

        /// <summary>
        /// Each Add method creates the child with this flow as its parent and appends it to the end
        /// of the content list, so children are measured in insertion order.
        /// </summary>
        public Text.IText AddText()
        {
            Text.Text text = new Text.Text(_report, this);
            _content.Add(text);
            return text;            
        }

        public IImage AddImage()
        {
            Image image = new Image(_report, this);
            _content.Add(image);
            return image;
        }

        public IImage AddImage(Graphics.Image image)
        {
            Image iimage = new Image(_report, this, image);
            _content.Add(iimage);
            return iimage;
        }

        public IMetafile AddMetafile()
        {
            Metafile metafile = new Metafile(_report, this);
            _content.Add(metafile);
            return metafile;
        }

        public IMetafile AddMetafile(Graphics.Metafile metafile)
        {
            Metafile imetafile = new Metafile(_report, this, metafile);
            _content.Add(imetafile);
            return imetafile;
        }

        /// <summary>
        /// Both ids are checked for null only. The report's extension factory for factoryId creates
        /// the extension that the new frame wraps.
        /// </summary>
        public IFrame AddFrame(string factoryId, string extensionId)
        {
            if (factoryId == null)
                throw new ArgumentNullException("factoryId");
            if (extensionId == null)
                throw new ArgumentNullException("extensionId");
            IExtension extension = _report.GetExtensionFactory(factoryId).CreateExtension(extensionId);
            Frame frame = new Frame(_report, this, extension);
            _content.Add(frame);
            return frame;                
        }

        public IGroup AddGroup()
        {
            Group group = new Group(_report, this);
            _content.Add(group);
            return group;            
        }

        public Grid.IGrid AddGrid()
        {
            Grid.Grid grid = new Grid.Grid(_report, this);
            _content.Add(grid);
            return grid;
        }

        public Slot.ISlot AddSlot()
        {
            Slot.Slot slot = new Slot.Slot(_report, this);
            _content.Add(slot);
            return slot;            
        }

        public List.IList AddList()
        {
            List.List list = new List.List(_report, this);
            _content.Add(list);
            return list;            
        }

        public Tree.ITree AddTree()
        {
            Tree.Tree tree = new Tree.Tree(_report, this);
            _content.Add(tree);
            return tree;            
        }

        public IFlow AddFlow()
        {
            Flow flow = new Flow(_report, this);
            _content.Add(flow);
            return flow;            
        }

        public ISite AddSite()
        {
            Site site = new Site(_report, this);
            _content.Add(site);
            return site;
        }

        public ICanvas AddCanvas()
        {
            Canvas canvas = new Canvas(_report, this);
            _content.Add(canvas);
            return canvas;            
        }

        public Repeater.IRepeater AddRepeater()
        {
            Repeater.Repeater repeater = new Repeater.Repeater(_report, this);
            _content.Add(repeater);
            return repeater;
        }
                
        public IPageNumber AddPageNumber()
        {
            PageNumber pageNumber = new PageNumber(_report, this);
            _content.Add(pageNumber);
            return pageNumber;
        }

        public IPageReference AddPageReference(string reference)
        {
            if (reference == null)
                throw new ArgumentNullException("reference");
            PageReference pageReference = new PageReference(_report, this, reference);
            _content.Add(pageReference);
            return pageReference;
        }
        
        /// <summary>
        /// Page and column breaks are never measured. The private Measure treats them as an
        /// overflow that ends the pass or moves on to the next column.
        /// </summary>
        public IPageBreak AddPageBreak()
        {
            PageBreak pageBreak = new PageBreak(_report, this);
            _content.Add(pageBreak);
            return pageBreak;
        }

        public IColumnBreak AddColumnBreak()
        {
            ColumnBreak columnBreak = new ColumnBreak(_report, this);
            _content.Add(columnBreak);
            return columnBreak;
        }

        public IGap AddGap()
        {
            Gap gap = new Gap(_report, this);
            _content.Add(gap);
            return gap;
        }
               
        /// <summary>
        /// Drops the columns and the content but leaves _marker as it is; Reset is what clears it.
        /// </summary>
        public void Clear()
        {
            _columns.Clear();
            _content.Clear();
        }

        public void Remove(IElement element)
        {
            // Elements of type FlowColumn are taken from the column list. Anything else is cast to
            // Element and removed from content, so an IElement that is not an Element throws
            // InvalidCastException.
            ElementType type = element.Type;
            if (type == ElementType.FlowColumn)
                _columns.Remove((Column)element);
            else
                _content.Remove((Element)element);
        }
       
        public IElement Find(Predicate<IElement> match)
        {
            foreach (Column column in _columns)
            {
                if (match(column))
                    return column;
            }
            foreach (Element element in _content)
            {
                if (match(element))
                    return element;
            }
            return null;
        }

        /// <summary>
        /// tag is the position inside the collection being walked. It counts columns from 0 and
        /// then restarts at 0 for content, so column 0 and the first content element both receive
        /// tag 0.
        /// </summary>
        public IElement Find(Func<IElement, int, bool> match)
        {
            int tag = 0;
            foreach (Column column in _columns)
            {
                if (match(column, tag))
                    return column;
                tag++;
            }
            tag = 0;
            foreach (Element element in _content)
            {
                if (match(element, tag))
                    return element;
                tag++;
            }
            return null;
        }

        /// <summary>
        /// Matches come back in Perform's order: every matching column, then every matching content
        /// element.
        /// </summary>
        public List<IElement> Select(Predicate<IElement> match)
        {
            List<IElement> matches = new List<IElement>();
            Perform(
                match,
                element =>
                {
                    matches.Add(element);
                });
            return matches;
        }

        public List<IElement> Select(Func<IElement, int, bool> match)
        {
            List<IElement> matches = new List<IElement>();
            Perform(
                match,
                element =>
                {
                    matches.Add(element);
                });
            return matches;
        }

        public void Perform(Predicate<IElement> match, Action<IElement> action)
        {
            foreach (Column column in _columns)
            {
                if (match(column))
                    action(column);
            }
            foreach (Element element in _content)
            {
                if (match(element))
                    action(element);
            }
        }

        public void Perform(Func<IElement, int, bool> match, Action<IElement> action)
        {
            int tag = 0;
            foreach (Column column in _columns)
            {
                if (match(column, tag))
                    action(column);
                tag++;
            }
            tag = 0;
            foreach (Element element in _content)
            {
                if (match(element, tag))
                    action(element);
                tag++;
            }
        }

        /// <summary>
        /// Returns None when nothing could be placed, Some when content remains for a later call,
        /// and All when everything fits. The block is measured into a throwaway probe sized to the
        /// parent's scene width and residual height.
        /// </summary>
        public override MeasureResult Measure(Projection.Composition composition, Graphics.IGraphics graphics, bool breakApart)
        {
            Projection.Composition probe = new Projection.Composition(false);
            probe.Parent = composition;
            probe.Left = composition.Scene.Left;
            probe.Top = composition.Scene.Top;
            probe.Width = composition.Scene.Width;
            probe.Height = composition.ResidualHeight;
            probe.ResetScene();
            // Remembers the resume index so that each trial pass below can restart from the same
            // element.
            int marker = _marker;
            MeasureResult lastResult = MeasureResult.All;
            // Default height means the block takes only as much height as its content needs, found
            // by the shrink-then-grow search below.
            if (_height.Type == HeightType.Default)
            {
                // ****** автовысота
                lastResult = Measure(probe, graphics, breakApart, true);
                // Some means the block already overflows the remaining space, so there is nothing
                // to shrink. The first pass's result is kept and the saved state is discarded.
                if (lastResult != MeasureResult.All)
                {
                    if (lastResult == MeasureResult.None)
                        return MeasureResult.None;
                    _savedElementState = null;
                }
                else
                {
                    // это максимальная высота блока
                    Projection.Composition hprobe = (Projection.Composition)probe.Content[0];
                    // The first pass placed everything. finalHeight is the space left unused below
                    // it, e.g. a residual of 500 and content of 200 give 300.
                    float finalHeight = Math.Max(composition.ResidualHeight - hprobe.Height, 0f);
                    // Shrinks the probe by 50 per step until a pass no longer fits everything; the
                    // probe height is residual − finalHeight, so 150, then 100, and so on. Each
                    // retry first rewinds _marker, restores the saved state of the marker element
                    // and resets the elements after it, because the failed pass consumed them.
                    while (lastResult == MeasureResult.All)
                    {
                        finalHeight += 50f; // делаем композицию ниже
                        _marker = marker;
                        int i = _marker;
                        int j = _content.Count;
                        if (_savedElementState != null && i < j)
                            _content[i++].SetState(_savedElementState);
                        while (i < j)
                        {
                            _content[i++].Reset();
                        }
                        probe = new Projection.Composition(false);
                        probe.Parent = composition;
                        probe.Left = composition.Scene.Left;
                        probe.Top = composition.Scene.Top;
                        probe.Width = composition.Scene.Width;
                        probe.Height = composition.ResidualHeight - finalHeight;
                        probe.ResetScene();
                        lastResult = Measure(probe, graphics, breakApart, false);
                    }
                    // Then grows back in 5-unit steps (105, 110, …) until everything fits again.
                    // The last pass, which fits, is the one left measured in probe.
                    while (lastResult != MeasureResult.All)
                    {
                        finalHeight -= 5f; // выравниваем до последнего контента
                        _marker = marker;
                        int i = _marker;
                        int j = _content.Count;
                        if (_savedElementState != null && i < j)
                            _content[i++].SetState(_savedElementState);
                        while (i < j)
                        {
                            _content[i++].Reset();
                        }
                        probe = new Projection.Composition(false);
                        probe.Parent = composition;
                        probe.Left = composition.Scene.Left;
                        probe.Top = composition.Scene.Top;
                        probe.Width = composition.Scene.Width;
                        probe.Height = composition.ResidualHeight - finalHeight;
                        probe.ResetScene();
                        lastResult = Measure(probe, graphics, breakApart, false);
                    }
                    // The saved state belongs only to this search and is dropped when the search
                    // ends.
                    _savedElementState = null;
                }
            }
            else
            {
                // A fixed or relative height needs a single pass; the declared height is enforced
                // inside the private Measure.
                lastResult = Measure(probe, graphics, breakApart, false);
                if (lastResult == MeasureResult.None)
                    return MeasureResult.None;
            }
            // The private pass put its block composition as the probe's first child. Only that
            // block is re-parented and added to the real composition.
            probe = (Projection.Composition)probe.Content[0];
            probe.Parent = composition;
            composition.Content.Add((Projection.Area)probe);
            // Only a flow without a Location pushes later siblings down, by the block height plus
            // its top and bottom spacings.
            if (_location == null)
                composition.ActiveHeight = composition.ActiveHeight + probe.Height + _spacings.Top + _spacings.Bottom;
            return lastResult;
        }

        // save положение маркера для автовысоты
        private MeasureResult Measure(Projection.Composition composition, Graphics.IGraphics graphics, bool breakApart, bool save)
        {
            // Fills the flow's columns from _marker within composition, which is the probe built
            // by the public Measure. With no columns nothing is placed and All is reported.
            if (_columns.Count < 1)
                return MeasureResult.All;
            // считаем нормированную ширину
            float width = 0f;
            Width pwidth = _width;
            WidthType uwtype = pwidth.Type;
            // Block width by type: Default takes the scene width minus the left and right
            // spacings, Direct uses its value as is, and Relative takes that percentage of the
            // spaced width. For example, scene 600, spacings 20 and 20 and Relative 50 give 280.
            switch (uwtype)
            {
            case WidthType.Default:
                width = composition.Scene.Width - _spacings.Left - _spacings.Right;
                break;
            case WidthType.Direct:
                width = ((DirectWidth)pwidth).Value;
                break;
            case WidthType.Relative:
                width = (((composition.Scene.Width - _spacings.Left) - _spacings.Right) * ((RelativeWidth)pwidth).Value) / 100;
                break;
            }
            if (width < 0f)
                width = 0f;
            // считаем высоту
            float height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
            if (height < 0f)
                height = 0f;
            // размещаем нормированный блок
            Projection.Composition content = new Projection.Composition(false);
            content.Parent = composition;
            content.Left = composition.Scene.Left;
            content.Top = composition.Scene.Top;
            content.Width = width;
            content.Height = height;
            content.Spacings = _spacings;
            // A located block is placed at Location relative to the scene origin and rotated by
            // Angle. Otherwise it goes below what the parent already holds, after its own left and
            // top spacings.
            if (_location != null)
            {
                content.Left += _location.Left;
                content.Top += _location.Top;
                content.Angle = _location.Angle;
            }
            else
            {
                content.Left += _spacings.Left;
                content.Top += composition.ActiveHeight + _spacings.Top;
            }
            content.ResetScene();
            // делим пропорционально по ширине колонки
            float wfixed = 0f;
            float wprop = 0f;
            // Sums the fixed and proportional demand. Direct columns take their value plus their
            // horizontal spacings; a Default column weighs 100 and a Relative column weighs its
            // value.
            foreach (Column column in _columns)
            {
                Width wwidth = column.GetWidth();
                HorizontalSpacings s = column.GetSpacings();
                uwtype = wwidth.Type;
                switch (uwtype)
                {
                case WidthType.Default:
                    wprop += 100;
                    break;
                case WidthType.Direct:
                    wfixed += ((DirectWidth)wwidth).Value + s.Left + s.Right;
                    break;
                case WidthType.Relative:
                    wprop += ((RelativeWidth)wwidth).Value;
                    break;
                }
            }
            // считаем оставшуюся ширину
            float wrest = content.Scene.Width - wfixed;
            if (wrest < 0f)
                wrest = 0f;
            // нормируем колонки
            foreach (Column column in _columns)
            {
                // Proportional columns share the rest by weight, minus their own spacings. For
                // example, width 500 with one Direct 100 (no spacings), one Default and one
                // Relative 50 gives a rest of 400 and a weight of 150, so 266.67 and 133.33. With
                // zero total weight, proportional columns keep their previous ActiveWidth.
                Width cwidth = column.GetWidth();
                HorizontalSpacings p = column.GetSpacings();
                uwtype = cwidth.Type;
                switch (uwtype)
                {
                case WidthType.Default:
                    {
                        if (wprop > 0f)
                            column.ActiveWidth = (100f * wrest / wprop) - p.Left - p.Right;
                    }
                    break;
                case WidthType.Direct:
                    column.ActiveWidth = ((DirectWidth)cwidth).Value;
                    break;
                case WidthType.Relative:
                    {
                        if (wprop > 0f)
                            column.ActiveWidth = (((RelativeWidth)cwidth).Value * wrest / wprop) - p.Left - p.Right;
                    }
                    break;
                }
            }
            // непосредственно измерения
            int number = 0;
            int totalNumber = _columns.Count;
            // Measuring starts in the first column; each overflow opens the next column to the
            // right.
            Column column1 = _columns[number];
            Projection.Composition area = AddColumn(content, column1); // это новый контейнер, родитель $content колонок
            bool currentBreakApart = breakApart;
            int i = _marker;
            int j = _content.Count;
            int k = -1;
            Projection.Composition.Marker mark = null;
            // For the automatic-height search, keeps the marker element's state so that a partly
            // placed element can be put back before each retry.
            if (save && i < j)
                _savedElementState = _content[i].GetState();
            while (i < j) // матерь всех циклов
            {
                Element element = _content[i];
                IChain chain = element as IChain;
                // k is the first index of the current run of KeepWithNext elements, and mark is
                // the fill point of the area just before it, so an overflow inside the run can
                // move the whole run.
                if (chain != null && chain.KeepWithNext && k == -1)
                {
                    k = i;
                    mark = Projection.Composition.Mark(area);
                }
                bool isPageBreak = false;
                if (element is PageBreak)
                    isPageBreak = true;
                bool isColumnBreak = false;
                if (element is ColumnBreak)
                    isColumnBreak = true;
                MeasureResult processed;
                // Breaks are not measured; reporting Some sends them down the overflow path below.
                if (isPageBreak || isColumnBreak)
                    processed = MeasureResult.Some;
                else
                    processed = element.Measure(area, graphics, currentBreakApart);
                if (processed != MeasureResult.All)
                {
                    // With KeepSolid, and unless the caller allows breakApart, content that
                    // overflows on the last column or at a page break rejects the whole pass:
                    // elements from _marker to i are reset and None is returned.
                    if (_keepSolid && breakApart == false && (isPageBreak || number == (totalNumber - 1)))
                    {
                        // на текущей странице не разместим
                        int value = _marker;
                        while (value <= i)
                        {
                            // сбросить маркировку с элементов $(_marker, i]
                            _content[value++].Reset();
                        }
                        return MeasureResult.None; // все сначала
                    }
                    // An element at the resume point that places nothing means nothing fits here.
                    if (i == _marker && processed == MeasureResult.None) // если первый же элемент уже не влезает
                        return MeasureResult.None; // все сначала
                    // Inside a KeepWithNext run, the run is moved if the overflowing element is
                    // itself chained or placed nothing. Elements k to i are reset, i returns to k
                    // and the area is rolled back to mark, so the run restarts in the next column.
                    // A run that begins at _marker gives None instead.
                    if (k >= 0 && ((chain != null && chain.KeepWithNext) || processed == MeasureResult.None))
                    {
                        // очистить маркировку элементов $[k, i]
                        int value = k;
                        while (value <= i)
                        {
                            _content[value++].Reset();
                        }
                        // вернуться к ключевому элементу
                        i = k;
                        if (i == _marker)
                            return MeasureResult.None; // все сначала
                        k = -1;
                        // и довернуть предел заполнения
                        Projection.Composition.Rollback(area, mark);
                    }
                    // Opens the next column. The block scene's left edge moves by the previous
                    // column's width plus its spacings, e.g. width 200 with spacings 10 and 10
                    // moves it by 220.
                    number++;
                    if (number < totalNumber)
                    {
                        // добавляем следующую колонку
                        HorizontalSpacings p = column1.GetSpacings(); // отступы, указанные пользователем
                        float cw = column1.ActiveWidth + p.Left + p.Right;
                        content.Scene.Left += cw; // сдвигаем левую координату в композиции
                        column1 = _columns[number];
                        area = AddColumn(content, column1);
                        currentBreakApart = breakApart;
                    }
                    // A break element is consumed by the overflow it causes, so the next pass does
                    // not meet it again. A page break ends the pass, as does running past the last
                    // column.
                    if (isPageBreak || isColumnBreak)
                        i++;
                    if (isPageBreak)
                        break;
                    else if (number == totalNumber)
                        break;
                }
                else
                    i++;
                // Any element other than a page break withdraws breakApart for what follows,
                // including an element that has just moved to a new column.
                if (element.Type != ElementType.PageBreak) // в остальных случаях отменяем разрешение на размещение в recover-области
                    currentBreakApart = false;
                // A non-chained element ends the run, so the next KeepWithNext element starts a
                // new one.
                if (chain == null || !chain.KeepWithNext)
                    k = -1;
            }
            // Adds areas for the columns not yet opened, so columns left unused still get an empty
            // area. The increment skips the column that is already open.
            number++;
            for (; number < totalNumber; number++)
            {
                // добавляем следующую колонку
                HorizontalSpacings p = column1.GetSpacings(); // отступы, указанные пользователем
                float cw = column1.ActiveWidth + p.Left + p.Right;
                content.Scene.Left += cw; // сдвигаем левую координату в композиции
                column1 = _columns[number];
                area = AddColumn(content, column1);
            }
            // Each column area shrinks to its used height. The block's content height is the
            // tallest column plus that column's vertical spacings.
            float cavail = 0f; // доступная высота
            foreach (Projection.Area value in content.Content)
            {
                if (value is Projection.Composition)
                    value.Height -= ((Projection.Composition)value).ResidualHeight;
                float avail = value.Height + value.Spacings.Top + value.Spacings.Bottom;
                if (cavail < avail)
                    cavail = avail;
            }
            content.ActiveHeight += cavail;
            // Trims unused space so that the block height equals its content.
            if (content.ResidualHeight > 0f)
            {
                content.Height -= content.ResidualHeight;
            }
            // сначала пересчитаем высоту
            switch (_height.Type)
            {
            // Declared height: Default keeps the content height, Direct uses its value, and
            // Relative takes that percentage of the parent's remaining height minus the vertical
            // spacings.
            case HeightType.Default:
                height = content.Height;
                break;
            case HeightType.Direct:
                height = ((DirectHeight)_height).Value;
                break;
            case HeightType.Relative:
                height = ((composition.ResidualHeight - _spacings.Top - _spacings.Bottom) * ((RelativeHeight)_height).Value) / 100;
                break;
            }
            // An unlocated block taller than the space left cannot be placed. Elements from
            // _marker to i, bounded by the end of the list, are reset and None is returned.
            if (_location == null && height > composition.ResidualHeight - _spacings.Top - _spacings.Bottom)
            {
                int value = _marker;
                while (value <= i && value < j)
                {
                    _content[value++].Reset();
                }
                return MeasureResult.None;
            }
            // The block only grows to the declared height; content taller than a Direct or
            // Relative height keeps its own height.
            if (content.Height < height)
                content.Height = height;
            // пересчитываем положение элементов
            content.ResetScene();
            // Every column is stretched to the full block height minus its spacings, and its
            // content is aligned in both directions. content.Content holds only the column areas
            // in AddColumn order, so the running index matches each area to its column.
            cavail = content.Height;
            number = 0;
            foreach (Projection.Area value in content.Content)
            {
                value.Height = cavail - value.Spacings.Top - value.Spacings.Bottom;
                if (value is Projection.Composition)
                {
                    value.ResetScene();
                    column1 = _columns[number]; // вещь в себе
                    Alignment alignment = column1.GetAlignment();
                    Projection.Composition.Align((Projection.Composition)value, alignment.Horizontal);
                    Projection.Composition.Align((Projection.Composition)value, alignment.Vertical);
                    number++;
                }
            }
            // размещаем в коллекции
            composition.Content.Add(content);
            // area
            if (_area == null)
                _area = content;
            // активная высота адаптируется к высоте контента
            if (_location == null)
                composition.ActiveHeight = composition.ActiveHeight + content.Height + _spacings.Top + _spacings.Bottom;
            // _marker records where the next call resumes. The result is Some while elements
            // remain and All once i has reached the end.
            _marker = i;
            if (i < j)
                return MeasureResult.Some;
            else
                return MeasureResult.All;
        }

        /// <summary>
        /// Creates one column's area at the current scene left plus the column's left spacing,
        /// below the block's active height. It uses the column's resolved width, the block's
        /// remaining height and the column's borders, paddings, background and foreground, then
        /// adds the area to the block.
        /// </summary>
        private static Projection.Composition AddColumn(Projection.Composition composition, Column column)
        {
            Projection.Composition area = new Projection.Composition();
            area.Parent = composition;
            // размещаем колонку нормированной ширины
            area.Left = composition.Scene.Left + column.GetSpacings().Left;
            area.Top = composition.Scene.Top + composition.ActiveHeight;
            area.Width = column.ActiveWidth;
            area.Height = composition.ResidualHeight;
            area.Borders = column.GetBorders();
            area.Paddings = column.GetPaddings();
            area.Background = column.GetBackground();
            area.Foreground = column.GetForeground();
            area.ResetScene();
            composition.Content.Add(area);
            return area;
        }

        /// <summary>
        /// Snapshots every column and element state in collection order, along with the resume
        /// index and the current area.
        /// </summary>
        protected override IElementState GetStateImpl()
        {
            ElementStateCollection columnStates = new ElementStateCollection();
            foreach (Column column in _columns)
            {
                columnStates.Add(column.GetState());
            }
            ElementStateCollection elementStates = new ElementStateCollection();
            foreach (Element element in _content)
            {
                elementStates.Add(element.GetState());
            }
            return new FlowState(columnStates, elementStates, _marker, _area);
        }

        protected override void SetStateImpl(IElementState state)
        {
            FlowState flowState = (FlowState)state;
            ElementStateCollection columnStates = flowState.ColumnStates;
            // States are applied by position only when the counts still match. If columns or
            // elements were added or removed, those children keep their current state, while the
            // marker and base state are still restored.
            if (columnStates.Count == _columns.Count)
            {
                int index = 0;
                foreach (Column column in _columns)
                {
                    column.SetState(columnStates[index++]);
                }
            }
            ElementStateCollection elementStates = flowState.ElementStates;
            if (elementStates.Count == _content.Count)
            {
                int index = 0;
                foreach (Element element in _content)
                {
                    element.SetState(elementStates[index++]);
                }
            }
            _marker = flowState.Marker;
            base.SetStateImpl(state);
        }

        /// <summary>
        /// Resets all columns and content and rewinds to the first element, so the next Measure
        /// lays the flow out from the start.
        /// </summary>
        public override void Reset()
        {
            foreach (Column column in _columns)
            {
                column.Reset();
            }
            foreach (Element element in _content)
            {
                element.Reset();
            }
            _marker = 0;
            base.Reset();
        }

        /// <summary>
        /// Visits this flow, then each column, then each content element depth-first, and closes
        /// with Exit after all the children.
        /// </summary>
        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            foreach (Column column in _columns)
            {
                column.Process(visitor);
            }
            foreach (Element element in _content)
            {
                element.Process(visitor);
            }
            visitor.Exit(this);
        }
    }
}
