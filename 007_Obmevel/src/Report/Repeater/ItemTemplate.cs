/*
 * Holds one repeater item's elements and lays them out top to bottom in a single composition,
 * carrying on across calls from the element where the previous call stopped. The Add methods
 * append children with this template as their parent, and Find, Select and Perform walk them in
 * insertion order. Measure places elements from _marker into a probe below the parent's active
 * height and applies the KeepSolid and KeepWithNext rules on overflow. It then trims the probe to
 * its content and records the new _marker. GetState/SetState snapshot and restore the children and
 * that marker, and Reset rewinds them for a fresh layout.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Report.Repeater
{
    internal class ItemTemplate : Element, IItemTemplate, IElement
    {
        private ElementCollection _content;      // список элементов
        private bool _keepSolid;                 // держать параграфы по возможности в одном блоке
        private bool _keepWithNext;              // держать со следующим элементом
        /// <summary>
        /// Index of the first element not yet fully placed. Measure stores its stop index here, and
        /// Reset sets it back to 0.
        /// </summary>
        private int _marker;                     // текущий элемент контента

        /// <summary>
        /// Snapshot of each element's state in content order plus the resume index, with the area
        /// passed to the base state.
        /// </summary>
        private class ItemTemplateState : ElementState
        {
            private ElementStateCollection _elementStates;
            private int _marker;

            public ItemTemplateState(ElementStateCollection elementStates, int marker, Projection.Area area) : base(area)
            {
                _elementStates = elementStates;
                _marker = marker;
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

        public ItemTemplate(Report report, IElement parent) : base(report, parent)
        {
            _content = new ElementCollection();
        }

        public override ElementType Type
        {
            get { return ElementType.RepeaterItemTemplate; }
        }

        /// <summary>
        /// Casts the parent given to the constructor; a parent that is not an IRepeater throws
        /// InvalidCastException.
        /// </summary>
        public IRepeater Repeater
        {
            get { return (IRepeater)_parent; }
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
        /// Each Add method creates the child with this template as its parent and appends it, so
        /// children are measured in insertion order.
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
        /// Null or empty ids throw ArgumentException. The report's factory for factoryId creates
        /// the extension that the new frame wraps.
        /// </summary>
        public IFrame AddFrame(string factoryId, string extensionId)
        {
            if (String.IsNullOrEmpty(factoryId))
                throw new ArgumentException("factoryId");
            if (String.IsNullOrEmpty(extensionId))
                throw new ArgumentException("extensionId");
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
        
        public Flow.IFlow AddFlow()
        {
            Flow.Flow flow = new Flow.Flow(_report, this);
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

        public IRepeater AddRepeater()
        {
            Repeater repeater = new Repeater(_report, this);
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
            // A null or empty reference throws ArgumentException before anything is added.
            if (String.IsNullOrEmpty(reference))
                throw new ArgumentException("reference");
            PageReference pageReference = new PageReference(_report, this, reference);
            _content.Add(pageReference);
            return pageReference;
        }

        /// <summary>
        /// Unlike in a flow, a page break here is passed to element.Measure like any other child;
        /// there is no special overflow path for it.
        /// </summary>
        public IPageBreak AddPageBreak()
        {
            PageBreak pageBreak = new PageBreak(_report, this);
            _content.Add(pageBreak);
            return pageBreak;
        }

        public IGap AddGap()
        {
            Gap gap = new Gap(_report, this);
            _content.Add(gap);
            return gap;
        }

        /// <summary>
        /// Drops all children but leaves _marker unchanged; Reset is what rewinds it.
        /// </summary>
        public void Clear()
        {
            _content.Clear();
        }

        /// <summary>
        /// Content is cast to Element, so an IElement that is not an Element throws
        /// InvalidCastException.
        /// </summary>
        public void Remove(IElement element)
        {
            _content.Remove((Element)element);
        }

        public IElement Find(Predicate<IElement> match)
        {
            foreach (Element element in _content)
            {
                if (match(element))
                    return element;
            }
            return null;
        }

        /// <summary>
        /// tag is the zero-based position in the content list.
        /// </summary>
        public IElement Find(Func<IElement, int, bool> match)
        {
            int tag = 0;
            foreach (Element element in _content)
            {
                if (match(element, tag))
                    return element;
                tag++;
            }
            return null;
        }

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
            foreach (Element element in _content)
            {
                if (match(element))
                    action(element);
            }
        }

        public void Perform(Func<IElement, int, bool> match, Action<IElement> action)
        {
            int tag = 0;
            foreach (Element element in _content)
            {
                if (match(element, tag))
                    action(element);
                tag++;
            }
        }

        /// <summary>
        /// Measures into a fresh probe that starts below what the parent already holds and spans
        /// its scene width and remaining height. Returns None if nothing could be placed, Some if
        /// elements remain, and All otherwise.
        /// </summary>
        public override MeasureResult Measure(Projection.Composition composition, Graphics.IGraphics graphics, bool breakApart)
        {
            Projection.Composition probe = new Projection.Composition(false);
            probe.Parent = composition;
            probe.Left = composition.Scene.Left;
            probe.Top = composition.Scene.Top + composition.ActiveHeight;
            probe.Width = composition.Scene.Width;
            probe.Height = composition.ResidualHeight;
            probe.ResetScene();
            bool currentBreakApart = breakApart;
            int i = _marker;
            int j = _content.Count;
            int k = -1;
            Projection.Composition.Marker mark = null;
            // Places elements from _marker until one fails to fit fully. k and mark track the
            // current KeepWithNext run, as in the flow layout.
            while (i < j)
            {
                Element element = _content[i];
                IChain chain = element as IChain;
                if (chain != null && chain.KeepWithNext && k == -1)
                {
                    k = i;
                    mark = Projection.Composition.Mark(probe);
                }
                MeasureResult processed = element.Measure(probe, graphics, currentBreakApart);
                if (processed != MeasureResult.All)
                {
                    // With KeepSolid and no breakApart, any overflow rejects the whole item:
                    // elements from _marker to i are reset and None is returned, so none of the
                    // item is added to the parent.
                    if (_keepSolid && breakApart == false)
                    {
                        int value = _marker;
                        while (value <= i)
                        {
                            // сбросить маркировку с элементов $(_marker, i]
                            _content[value++].Reset();
                        }
                        return MeasureResult.None; // все сначала
                    }
                    // An element at the resume point that places nothing means nothing of the item
                    // fits here.
                    if (i == _marker && processed == MeasureResult.None) // если первый же элемент уже не влезает
                        return MeasureResult.None; // все сначала
                    // Rewinds a KeepWithNext run to its first element k and rolls the probe back
                    // to mark. The loop then stops, so the pass returns Some with _marker at k and
                    // the run starts the next call; e.g. a run at 3..5 that overflows at 5 gives
                    // _marker 3. A run that begins at _marker gives None.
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
                        Projection.Composition.Rollback(probe, mark);
                    }
                    // With a single column, the first overflow ends this pass.
                    break; // обрываем формирование композиции
                }
                i++;
                // Any element other than a page break withdraws breakApart for the elements after
                // it.
                if (element.Type != ElementType.PageBreak) // в остальных случаях отменяем разрешение на размещение в recover-области
                    currentBreakApart = false;
                // A non-chained element ends the run, so the next KeepWithNext element starts a
                // new one.
                if (chain == null || !chain.KeepWithNext)
                    k = -1;
            }
            // Shrinks the probe to the height actually used. The probe is then added under the
            // parent, which advances by that height.
            if (probe.ResidualHeight > 0f)
            {
                probe.Height -= probe.ResidualHeight;
            }
            probe.ResetScene();
            composition.Content.Add(probe);
            // Only the first placed part is kept as the element's area; later continuations do not
            // replace it.
            if (_area == null)
                _area = probe;
            composition.ActiveHeight = composition.ActiveHeight + probe.Height;
            // Records where the next call resumes: Some while elements remain, All once i has
            // reached the end.
            _marker = i;
            if (i < j)
                return MeasureResult.Some;
            return MeasureResult.All;
        }

        /// <summary>
        /// Snapshots each element's state in content order with the resume index and the current
        /// area.
        /// </summary>
        protected override IElementState GetStateImpl()
        {
            ElementStateCollection elementStates = new ElementStateCollection();
            foreach (Element element in _content)
            {
                elementStates.Add(element.GetState());
            }
            return new ItemTemplateState(elementStates, _marker, _area);
        }

        protected override void SetStateImpl(IElementState state)
        {
            ItemTemplateState thisState = (ItemTemplateState)state;
            ElementStateCollection elementStates = thisState.ElementStates;
            // Element states are applied by position only when the count still matches; the marker
            // and base state are restored either way.
            if (elementStates.Count == _content.Count)
            {
                int index = 0;
                foreach (Element element in _content)
                {
                    element.SetState(elementStates[index++]);
                }
            }
            _marker = thisState.Marker;
            base.SetStateImpl(state);
        }

        /// <summary>
        /// Resets every child and rewinds to the first element, so the next Measure lays the item
        /// out from the start.
        /// </summary>
        public override void Reset()
        {
            foreach (Element element in _content)
            {
                element.Reset();
            }
            _marker = 0;
            base.Reset();
        }

        /// <summary>
        /// Visits this template, then each content element depth-first, and closes with Exit after
        /// all the children.
        /// </summary>
        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            foreach (Element element in _content)
            {
                element.Process(visitor);
            }
            visitor.Exit(this);
        }
    }
}
