/*
 * Lays out one list entry as a vertical run of child elements that can continue across pages. Each
 * Add method builds a child with this entry as its parent and appends it to _content, so children
 * keep the order they were added in. Measure places children from _marker onward into a projection
 * item and moves _marker past the ones that fit. GetState and SetState snapshot and restore
 * _marker, the saved area and the state of each child. Reset rewinds all of these so layout starts
 * over from the first child.
 */
namespace Obmevel.Report.List {
    using System;
    using System.Collections.Generic;
    using Obmevel.Report;
    using Obmevel.Report.Projection;

    internal class Item : Element, IItem {
        #region 字段
        protected ElementCollection _content;
        protected bool _keepSolid = false;
        protected bool _keepWithNext = false;
        /// <summary>
        /// Index of the first child not yet fully placed. It is 0 before the first layout, and each
        /// later Measure call resumes from it.
        /// </summary>
        protected int _marker;
        #endregion

        #region 构造
        public Item(Report report, IElement parent)
            : base(report, parent) {
            _content = new ElementCollection();
        }
        #endregion

        #region IListItem 成员
        public override ElementType Type {
            get { return ElementType.ListItem; }
        }

        public IList List {
            // The parent must be a list for this cast; a non-null parent of another type throws
            // InvalidCastException.
            get { return (IList)_parent; }
        }

        public ElementCollection Content {
            get { return _content; }
        }

        public bool KeepSolid {
            get {
                return _keepSolid;
            }
            set {
                _keepSolid = value;
            }
        }

        public bool KeepWithNext {
            get {
                return _keepWithNext;
            }
            set {
                _keepWithNext = value;
            }
        }

        /// <summary>
        /// GetList casts to the concrete List type, where the List property returns the interface.
        /// </summary>
        public List GetList() {
            return (List)_parent;
        }

        public Obmevel.Report.Text.IText AddText() {
            Obmevel.Report.Text.Text text = new Obmevel.Report.Text.Text(_report, this);
            _content.Add(text);
            return text;
        }

        public IImage AddImage() {
            Image image = new Image(_report, this);
            _content.Add(image);
            return image;
        }

        public IImage AddImage(Obmevel.Graphics.Image image) {
            Image rectImage = new Image(_report, this, image);
            _content.Add(rectImage);
            return rectImage;
        }

        public IMetafile AddMetafile() {
            Metafile metafile = new Metafile(_report, this);
            _content.Add(metafile);
            return metafile;
        }

        public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile) {
            Metafile rectMetafile = new Metafile(_report, this, metafile);
            _content.Add(rectMetafile);
            return rectMetafile;
        }

        public IFrame AddFrame(string factoryId, string extensionId) {
            // Both ids must be non-empty. The first selects a factory registered on the report,
            // the second selects an extension from that factory, and the new frame wraps that
            // extension.
            if (string.IsNullOrEmpty(factoryId)) {
                throw new ArgumentException("factoryId");
            }

            if (string.IsNullOrEmpty(extensionId)) {
                throw new ArgumentException("extensionId");
            }

            IExtension extension = _report.GetExtensionFactory(factoryId).CreateExtension(extensionId);
            Frame frame = new Frame(_report, this, extension);
            _content.Add(frame);
            return frame;
        }

        public IGroup AddGroup() {
            Group group = new Group(_report, this);
            _content.Add(group);
            return group;
        }

        public Obmevel.Report.Grid.IGrid AddGrid() {
            Obmevel.Report.Grid.Grid grid = new Obmevel.Report.Grid.Grid(_report, this);
            _content.Add(grid);
            return grid;
        }

        public Obmevel.Report.Slot.ISlot AddSlot() {
            Obmevel.Report.Slot.Slot slot = new Obmevel.Report.Slot.Slot(_report, this);
            _content.Add(slot);
            return slot;
        }

        public IList AddList() {
            List list = new List(_report, this);
            _content.Add(list);
            return list;
        }

        public Obmevel.Report.Tree.ITree AddTree() {
            Obmevel.Report.Tree.Tree tree = new Obmevel.Report.Tree.Tree(_report, this);
            _content.Add(tree);
            return tree;
        }

        public Obmevel.Report.Flow.IFlow AddFlow() {
            Obmevel.Report.Flow.Flow flow = new Obmevel.Report.Flow.Flow(_report, this);
            _content.Add(flow);
            return flow;
        }

        public ISite AddSite() {
            Site site = new Site(_report, this);
            _content.Add(site);
            return site;
        }

        public ICanvas AddCanvas() {
            Canvas canvas = new Canvas(_report, this);
            _content.Add(canvas);
            return canvas;
        }

        public Obmevel.Report.Repeater.IRepeater AddRepeater() {
            Obmevel.Report.Repeater.Repeater repeater = new Obmevel.Report.Repeater.Repeater(_report, this);
            _content.Add(repeater);
            return repeater;
        }

        public IPageNumber AddPageNumber() {
            PageNumber pageNumber = new PageNumber(_report, this);
            _content.Add(pageNumber);
            return pageNumber;
        }

        public IPageReference AddPageReference(string reference) {
            if (string.IsNullOrEmpty(reference)) {
                throw new ArgumentException("reference");
            }

            PageReference pageRef = new PageReference(_report, this, reference);
            _content.Add(pageRef);
            return pageRef;
        }

        public IPageBreak AddPageBreak() {
            PageBreak pageBreak = new PageBreak(_report, this);
            _content.Add(pageBreak);
            return pageBreak;
        }

        public IGap AddGap() {
            Gap gap = new Gap(_report, this);
            _content.Add(gap);
            return gap;
        }

        public void Clear() {
            _content.Clear();
        }

        public void Remove(IElement element) {
            // The argument is cast to Element, so an IElement that is not an Element throws
            // InvalidCastException before anything is removed.
            _content.Remove((Element)element);
        }

        public IElement Find(Predicate<IElement> match) {
            // Returns the first match in content order, or null when nothing matches or there are
            // no children.
            foreach (Element item in _content) {
                if (match(item) == true) {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// The index passed to match counts every child visited, matched or not, starting at 0.
        /// </summary>
        public IElement Find(Func<IElement, int, bool> match) {
            int i = 0;
            foreach (Element item in _content) {
                if (match(item, i) == true) {
                    return item;
                }
                ++i;
            }
            return null;
        }

        public List<IElement> Select(Predicate<IElement> match) {
            List<IElement> results = new List<IElement>();
            // Select collects its results through Perform, so matching follows the same order as
            // Perform.
            Perform(match, element => { results.Add(element); });
            return results;
        }

        public List<IElement> Select(Func<IElement, int, bool> match) {
            List<IElement> results = new List<IElement>();
            Perform(match, element => { results.Add(element); });
            return results;
        }

        public void Perform(Predicate<IElement> match, Action<IElement> action) {
            foreach (Element item in _content) {
                if (match(item) == true) {
                    action(item);
                }
            }
        }

        public void Perform(Func<IElement, int, bool> match, Action<IElement> action) {
            int i = 0;
            foreach (Element item in _content) {
                if (match(item, i) == true) {
                    action(item);
                }
                ++i;
            }
        }
        #endregion

        #region Element 成员
        public override MeasureResult Measure(Composition composition, Obmevel.Graphics.IGraphics graphics, bool breakApart) {
            // The projection item starts at the composition's current cursor and takes all the
            // remaining height. The unused part is trimmed after the loop.
            Obmevel.Report.Projection.List.Item item = new Obmevel.Report.Projection.List.Item(this);
            item.Parent = composition;
            item.Left = composition.Scene.Left;
            item.Top = composition.Scene.Top + composition.ActiveHeight;
            item.Width = composition.Scene.Width;
            item.Height = composition.ResidualHeight;
            item.ResetScene();

            // pageBreak walks the children from _marker. keepWithNext holds the index where the
            // current run of keep-with-next children began, or -1 when no run is open. marker is
            // the composition state saved at that index, used for rollback.
            bool currentBreakApart = breakApart;
            int pageBreak = _marker;
            int count = _content.Count;
            int keepWithNext = -1;
            Composition.Marker marker = null;
            while (pageBreak < count) {
                Element element = _content[pageBreak];

                // A run starts at the first keep-with-next child. Later keep-with-next children
                // join the run without moving its start or the saved marker.
                if (element is IChain && ((IChain)element).KeepWithNext == true && keepWithNext == -1) {
                    keepWithNext = pageBreak;
                    marker = Composition.Mark(item);
                }

                MeasureResult result = element.Measure(item, graphics, currentBreakApart);
                if (result != MeasureResult.All) {
                    // A solid item that is not in break-apart mode gives up the whole page. Every
                    // child tried on this page is reset and the item reports None, so nothing of
                    // it is placed here.
                    if (_keepSolid == true && breakApart == false) {
                        for (int x = _marker; x <= pageBreak; ++x) {
                            _content[x].Reset();
                        }
                        return MeasureResult.None;
                    }

                    // If the first child on this page places nothing, the item has no content for
                    // this page and reports None without being added to the composition.
                    if (pageBreak == _marker && result == MeasureResult.None) {
                        return MeasureResult.None;
                    }

                    // A failure inside a keep-with-next run pulls back the whole run. Example:
                    // children 3 and 4 keep with next and child 5 returns None. Children 3 to 5
                    // are reset, pageBreak becomes 3, and the composition is rolled back to the
                    // mark taken at 3. If 3 was also the first child on the page, nothing is left
                    // and the item reports None. A child that returns Some and does not itself
                    // keep with next stays partly placed.
                    if (keepWithNext >= 0 && ((element is IChain && ((IChain)element).KeepWithNext == true) || result == MeasureResult.None)) {
                        for (int x = keepWithNext; x <= pageBreak; ++x) {
                            _content[x].Reset();
                        }
                        pageBreak = keepWithNext;
                        if (pageBreak == _marker) {
                            return MeasureResult.None;
                        }
                        keepWithNext = -1;
                        Composition.Rollback(item, marker);
                    }
                    break;
                }

                ++pageBreak;
                // Break-apart mode carries through leading page-break children but is dropped
                // after the first other child that is placed.
                if (element.Type != ElementType.PageBreak) {
                    currentBreakApart = false;
                }

                // Only a completed child that keeps with next extends the run; any other completed
                // child closes it.
                if (element is IChain && ((IChain)element).KeepWithNext == true) {
                }
                else {
                    keepWithNext = -1;
                }
            }

            // 此矩形输出的最后一个对象的残余高度（外部高度），需要减去。
            if (item.ResidualHeight > 0) {
                item.Height -= item.ResidualHeight;
            }

            item.ResetScene();

            //  添加对象
            composition.Content.Add(item);

            //  若首次排序，则保存排版对象，并置显示Bullet
            if (_area == null) {
                _area = item;
                if (_marker == 0) {
                    item.ShowBullet = true;
                }
            }
            composition.ActiveHeight += item.Height;

            // Example: with five children and _marker at 2, suppose children 2 and 3 fit and child
            // 4 returns Some. pageBreak stops at 4, _marker becomes 4 and Some is returned, so the
            // next page resumes with child 4.
            _marker = pageBreak;
            if (pageBreak < count) {
                return MeasureResult.Some;
            }

            //  矩形已处理完毕
            return MeasureResult.All;
        }

        protected override IElementState GetStateImpl() {
            Element.ElementStateCollection elementStates = new Element.ElementStateCollection();
            foreach (Element item in _content) {
                elementStates.Add(item.GetState());
            }

            // The snapshot holds the children's states in content order, which SetStateImpl relies
            // on.
            return new ItemState(elementStates, _marker, _area);
        }

        protected override void SetStateImpl(IElementState state) {
            ItemState itemState = (ItemState)state;
            Element.ElementStateCollection elementStates = itemState.ElementStates;
            // Child states are applied by position and only when the counts match. If children
            // were added or removed since the snapshot, the child states are skipped, while
            // _marker and the base state are still restored.
            if (elementStates.Count == _content.Count) {
                int i = 0;
                foreach (Element item in _content) {
                    item.SetState(elementStates[i++]);
                }
            }

            _marker = itemState.Marker;
            base.SetStateImpl(state);
        }

        /// <summary>
        /// Clearing _marker makes the next Measure call start again from the first child.
        /// </summary>
        public override void Reset() {
            foreach (Element item in _content) {
                item.Reset();
            }
            _marker = 0;
            base.Reset();
        }

        public override void Process(IVisitor visitor) {
            // Visitors see this item first, then each child in content order, then the exit call
            // for this item.
            visitor.Process((IItem)this);
            foreach (Element element in _content) {
                element.Process(visitor);
            }
            visitor.Exit((IItem)this);
        }
        #endregion

        #region 嵌套类
        /// <summary>
        /// State snapshot built by GetStateImpl: one state per child in content order, plus the
        /// resume index.
        /// </summary>
        private class ItemState : ElementState {
            #region 字段
            private Element.ElementStateCollection _elementStates;
            private int _marker;
            #endregion

            #region 构造
            public ItemState(Element.ElementStateCollection elementStates, int marker, Area area)
                : base(area) {
                _elementStates = elementStates;
                _marker = marker;
            }
            #endregion

            #region 属性
            public Element.ElementStateCollection ElementStates {
                get { return _elementStates; }
            }

            public int Marker {
                get { return _marker; }
            }
            #endregion
        }
        #endregion
    }
}
