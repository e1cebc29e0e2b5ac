/*
 * Keeps a list's layout settings, its item templates and its fixed items, and lays them out one
 * page at a time. Measure works out a width from the Width setting and the parent scene and opens
 * a child Composition. It then walks from _marker through either the data items of the binding,
 * giving each one a template, or the list's own items. The keep-solid and keep-with-next rules can
 * undo part of a page. _marker and the template still in progress (_template) carry over between
 * calls. GetStateImpl and SetStateImpl save and restore them along with each item's state, and
 * Reset goes back to the first item.
 */
namespace Obmevel.Report.List {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using Obmevel.Graphics;
    using Obmevel.Report.Data;
    using Obmevel.Report.Projection;
    using Obmevel.Utils;

    /// <summary>
    /// Bulleted or numbered list. Its items are laid out one under the other, Interval apart,
    /// each shifted right by Indent so that the bullet fits in the margin. A bound list repeats its
    /// item templates once for each data item, the way a repeater does.
    /// </summary>
    internal class List : Element, IList, IChain {
        #region 字段
        /// <summary>
        /// When this is set, the list is placed at this offset and angle from the scene origin
        /// instead of below the content already placed, and Measure leaves the parent's
        /// ActiveHeight alone.
        /// </summary>
        private Location _location;
        private DataBinding _binding;
        /// <summary>
        /// The selector is used only when it also implements IItemTemplateSelector; otherwise
        /// templates are taken in turn by index.
        /// </summary>
        private ITemplateSelector _ts;
        /// <summary>
        /// Holds the shared DefaultWidth and DefaultSpacings instances until the public getter is
        /// first read; see Width.
        /// </summary>
        private Width _width;
        private Spacings _spacings;
        private Bullets _bullets;
        private float _indent;
        private float _interval;
        /// <summary>
        /// When this is true and breakApart is false, a list that does not fit whole on the page
        /// places nothing and returns None.
        /// </summary>
        private bool _keepSolid = false;
        private bool _keepWithNext = false;
        private ItemTemplateCollection _templates;
        private ItemCollection _items;
        /// <summary>
        /// The template bound to the data item being measured. It is kept across a page break, so
        /// an item that was placed only in part resumes with the same template and data context
        /// instead of a newly chosen one.
        /// </summary>
        private ItemTemplate _template;
        /// <summary>
        /// Index of the first data item or fixed item not yet fully placed. Measure starts from it
        /// and stores the index where it stopped.
        /// </summary>
        private int _marker;
        #endregion

        #region 构造
        /// <summary>
        /// A new list starts unbound and empty, with Indent 20 and Interval 5.
        /// </summary>
        public List(Report report, IElement parent)
            : base(report, parent) {
            _width = DefaultWidth;
            _spacings = DefaultSpacings;
            _bullets = new Bullets();
            _indent = 20F;
            _interval = 5F;
            _templates = new ItemTemplateCollection();
            _items = new ItemCollection();
        }

        public List(Report report, IElement parent, Location location)
            : this(report, parent) {
            _location = location;
        }
        #endregion

        #region IList 成员
        public override ElementType Type {
            get { return ElementType.List; }
        }

        public Location Location {
            get { return _location; }
        }

        public DataBinding Binding {
            get { return _binding; }
            set { _binding = value; }
        }

        public ITemplateSelector TemplateSelector {
            get { return _ts; }
            set { _ts = value; }
        }

        public Width Width {
            // Reading the property swaps the shared default for a new Width owned by this list, so
            // editing the returned object never changes the shared default; assigning null goes
            // back to the default.
            get {
                if (_width == DefaultWidth) {
                    _width = new Width();
                }
                return _width;
            }
            set {
                if (value != null) {
                    _width = value;
                }
                else {
                    _width = DefaultWidth;
                }
            }
        }

        public Spacings Spacings {
            // Uses the same replace-on-read rule as Width, applied to spacings.
            get {
                if (_spacings == DefaultSpacings) {
                    _spacings = new Spacings();
                }
                return _spacings;
            }
            set {
                if (value != null) {
                    _spacings = value;
                }
                else {
                    _spacings = DefaultSpacings;
                }
            }
        }

        public Bullets Bullets {
            get { return _bullets; }
            // The setter rejects null, and the constructor sets a value, so GetBullets never
            // returns null.
            set {
                if (value == null) {
                    throw new ArgumentNullException();
                }
                _bullets = value;
            }
        }

        public float Indent {
            get { return _indent; }
            set { _indent = value; }
        }

        public float Interval {
            get { return _interval; }
            set { _interval = value; }
        }

        public bool KeepSolid {
            get { return _keepSolid; }
            set { _keepSolid = value; }
        }

        public bool KeepWithNext {
            get { return _keepWithNext; }
            set { _keepWithNext = value; }
        }

        public ItemTemplateCollection Templates {
            get { return _templates; }
        }

        public ItemCollection Items {
            get { return _items; }
        }

        /// <summary>
        /// Returns the raw field, unlike the Width and Spacings properties, so reading through this
        /// method never replaces a shared default.
        /// </summary>
        public Width GetWidth() {
            return _width;
        }

        public Spacings GetSpacings() {
            return _spacings;
        }

        public Bullets GetBullets() {
            return _bullets;
        }

        /// <summary>
        /// The template is appended, so its position in Templates decides which data items use it
        /// when no selector is set.
        /// </summary>
        public IItemTemplate AddItemTemplate() {
            ItemTemplate template = new ItemTemplate(_report, this);
            _templates.Add(template);
            return template;
        }

        public IItem AddItem() {
            Item item = new Item(_report, this);
            _items.Add(item);
            return item;
        }

        public void Clear() {
            _templates.Clear();
            _items.Clear();
        }

        /// <summary>
        /// Any element that is not a ListItemTemplate is cast to Item, so passing some other kind
        /// of element throws InvalidCastException.
        /// </summary>
        public void Remove(IElement element) {
            if (element.Type == ElementType.ListItemTemplate) {
                _templates.Remove((ItemTemplate)element);
            }
            else {
                _items.Remove((Item)element);
            }
        }

        /// <summary>
        /// Templates are searched before items, and the first match is returned.
        /// </summary>
        public IElement Find(Predicate<IElement> match) {
            foreach (ItemTemplate template in _templates) {
                if (match(template) == true) {
                    return template;
                }
            }
            foreach (Item item in _items) {
                if (match(item) == true) {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// The index passed to match counts within each collection, and it restarts at 0 for the
        /// items, so a template and an item can both see index 0.
        /// </summary>
        public IElement Find(Func<IElement, int, bool> match) {
            int i = 0;
            foreach (ItemTemplate template in _templates) {
                if (match(template, i) == true) {
                    return template;
                }
                ++i;
            }
            i = 0;
            foreach (Item item in _items) {
                if (match(item, i) == true) {
                    return item;
                }
                ++i;
            }
            return null;
        }

        /// <summary>
        /// Results come in the order Perform visits them: all templates first, then all items.
        /// </summary>
        public List<IElement> Select(Predicate<IElement> match) {
            List<IElement> results = new List<IElement>();
            Perform(match, element => { results.Add(element); });
            return results;
        }

        public List<IElement> Select(Func<IElement, int, bool> match) {
            List<IElement> results = new List<IElement>();
            Perform(match, element => { results.Add(element); });
            return results;
        }

        public void Perform(Predicate<IElement> match, Action<IElement> action) {
            foreach (ItemTemplate template in _templates) {
                if (match(template) == true) {
                    action(template);
                }
            }
            foreach (Item item in _items) {
                if (match(item) == true) {
                    action(item);
                }
            }
        }

        public void Perform(Func<IElement, int, bool> match, Action<IElement> action) {
            int i = 0;
            foreach (ItemTemplate template in _templates) {
                if (match(template, i) == true) {
                    action(template);
                }
                ++i;
            }
            i = 0;
            foreach (Item item in _items) {
                if (match(item, i) == true) {
                    action(item);
                }
                ++i;
            }
        }
        #endregion

        #region Element 成员
        /// <summary>
        /// Lays out the items from _marker, Interval apart. A bound list takes the items of its
        /// binding and gives each one a template; a list without one lays out its own items.
        /// </summary>
        public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart) {
            // Default uses the scene width less the left and right spacings, Direct takes the
            // value as is, and Relative takes a percentage of that same inner width. For example,
            // a scene 500 wide with spacings of 10 and 10 and a Relative value of 50 gives (500 -
            // 20) * 50 / 100 = 240.
            float width = 0F;
            switch (_width.Type) {
                case WidthType.Default:
                    width = composition.Scene.Width - _spacings.Left - _spacings.Right;
                    break;
                case WidthType.Direct:
                    width = ((DirectWidth)_width).Value;
                    break;
                case WidthType.Relative:
                    width = ((composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth)_width).Value) / 100.0F;
                    break;
            }
            if (width < 0F) {
                width = 0F;
            }
            // The height available is what is left on the page below the parent's content, less
            // the top and bottom spacing.
            float height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
            if (height < 0F) {
                height = 0F;
            }

            Composition scene = new Composition();
            scene.Parent = composition;
            scene.Left = composition.Scene.Left;
            scene.Top = composition.Scene.Top;
            scene.Width = width;
            scene.Height = height;
            scene.Spacings = _spacings;

            // A located list is positioned from the scene origin and may be rotated. A flowing
            // list starts below what the parent has already placed (ActiveHeight), inside its
            // spacings.
            if (_location != null) {
                scene.Left += _location.Left;
                scene.Top += _location.Top;
                scene.Angle = _location.Angle;
            }
            else {
                scene.Left += _spacings.Left;
                scene.Top += (composition.ActiveHeight + _spacings.Top);
            }

            scene.ResetScene();

            bool currentBreakApart = breakApart;
            // pageBreak is the index being measured and starts where the previous page stopped.
            // keepWithNext is the index of the first item in a keep-with-next run, with -1 meaning
            // no run, and marker is the scene state from before that run.
            int pageBreak = _marker;
            int keepWithNext = -1;
            Composition.Marker marker = null;
            bool success = true;

            IEnumerator enumerator = null;
            IItemTemplateSelector its = null;
            List<IItemTemplate> catalog = null;
            ItemTemplateFactory factory = null;
            // The list counts as bound only when it has both a binding and at least one template;
            // a binding with no templates falls back to the fixed items.
            bool bound = _binding != null && _templates.Count > 0;

            if (bound) {
                // The binding is evaluated again on each call and moved to the marker with MoveTo
                // before the first MoveNext, which makes Current the data item to measure.
                enumerator = ((IEnumerable)(_binding.Evaluate(this))).GetEnumerator();
                enumerator.MoveTo(pageBreak);
                if (_ts != null && _ts is IItemTemplateSelector) {
                    its = (IItemTemplateSelector)_ts;
                    // The selector gets the templates as a list, plus a factory tied to this list.
                    catalog = new List<IItemTemplate>();
                    foreach (ItemTemplate item in _templates) {
                        catalog.Add(item);
                    }
                    factory = new ItemTemplateFactory(this);
                }
                success = enumerator.MoveNext();
            }
            else {
                success = pageBreak < _items.Count;
            }

            while (success == true) {
                Item current;
                if (bound) {
                    // A template is chosen only when none carried over from the previous page.
                    // Without a selector the templates rotate by index: with 2 templates, data
                    // items 0, 2 and 4 use the first and items 1 and 3 use the second. Reset and a
                    // new DataContext bind the chosen template to the current data item.
                    if (_template == null) {
                        if (its != null) {
                            _template = ((ItemTemplate)its.SelectItemTemplate(enumerator.Current, pageBreak, catalog, factory));
                        }
                        else {
                            _template = _templates[pageBreak % _templates.Count];
                        }
                        _template.Reset();
                        _template.DataContext = new DataContext(null, enumerator.Current);
                    }
                    current = _template;
                }
                else {
                    current = _items[pageBreak];
                }

                // Marks the scene at the start of a keep-with-next run, so the whole run can be
                // rolled back if a later member does not fit.
                if (current.KeepWithNext == true && keepWithNext == -1) {
                    keepWithNext = pageBreak;
                    marker = Composition.Mark(scene);
                }

                // Only the first item measured in this call may be broken apart, and only if the
                // caller allowed it; the items after it are measured with false.
                MeasureResult result = current.Measure(scene, graphics, currentBreakApart);

                if (result != MeasureResult.All) {
                    // Keep-solid case: the template is dropped and the fixed items measured so far
                    // are reset, so the whole list moves untouched to the next page; _marker does
                    // not move.
                    if (_keepSolid == true && breakApart == false) {
                        _template = null;
                        if (!bound) {
                            for (int x = _marker; x <= pageBreak; ++x) {
                                _items[x].Reset();
                            }
                        }
                        return MeasureResult.None;
                    }

                    // Nothing of the very first item fit, so nothing of the list goes on this
                    // page.
                    if (pageBreak == _marker && result == MeasureResult.None) {
                        _template = null;
                        return MeasureResult.None;
                    }

                    // If the failing item belongs to a keep-with-next run, the run is reset and
                    // rolled back so that it starts the next page together. The failing item
                    // belongs to the run when it keeps with next itself, or when nothing of it
                    // fit. If the run began at the marker, the page gets nothing.
                    if (keepWithNext >= 0 && (current.KeepWithNext == true || result == MeasureResult.None)) {
                        _template = null;
                        if (!bound) {
                            for (int x = keepWithNext; x <= pageBreak; ++x) {
                                _items[x].Reset();
                            }
                        }
                        pageBreak = keepWithNext;
                        if (pageBreak == _marker) {
                            return MeasureResult.None;
                        }
                        keepWithNext = -1;
                        Composition.Rollback(scene, marker);
                    }
                    // pageBreak stays on the first item still to place. _template is kept when the
                    // item fit in part, so the next call continues that item.
                    break;
                }

                // The item fit whole. Interval is added only when another item follows, so no gap
                // is left after the last item.
                ++pageBreak;
                currentBreakApart = false;
                success = bound ? enumerator.MoveNext() : pageBreak < _items.Count;
                if (success == true) {
                    scene.ActiveHeight += _interval;
                }

                // A keep-with-next run ends at the first item that does not keep with next.
                if (current.KeepWithNext == false) {
                    keepWithNext = -1;
                }

                // The item is fully placed, so the next data item gets a new template.
                _template = null;
            }

            // Shrinks the scene to the height actually used.
            if (scene.ResidualHeight > 0) {
                scene.Height -= scene.ResidualHeight;
            }

            scene.ResetScene();

            composition.Content.Add(scene);

            // _area keeps the first scene this list produced.
            if (_area == null) {
                _area = scene;
            }

            // Only a flowing list pushes the parent's content down, by its used height plus its
            // top and bottom spacing.
            if (_location == null) {
                composition.ActiveHeight += scene.Height + _spacings.Top + _spacings.Bottom;
            }

            _marker = pageBreak;

            // success is still true only when the loop broke early with items left over, which
            // gives Some; otherwise every item was placed, which gives All.
            if (success == true) {
                return MeasureResult.Some;
            }

            return MeasureResult.All;
        }

        /// <summary>
        /// Captures each fixed item's state, the template in progress with its own state, and the
        /// marker, so SetStateImpl can undo a layout pass.
        /// </summary>
        protected override IElementState GetStateImpl() {
            Element.ElementStateCollection itemStates = new Element.ElementStateCollection();
            foreach (Item item in _items) {
                itemStates.Add(item.GetState());
            }
            IElementState templateState = null;
            if (_template != null) {
                templateState = _template.GetState();
            }

            return new ListState(itemStates, _template, templateState, _marker, _area);
        }

        protected override void SetStateImpl(IElementState state) {
            ListState listState = (ListState)state;
            Element.ElementStateCollection itemStates = listState.ItemStates;
            // Item states are applied only when the counts match; otherwise the items keep their
            // current state.
            if (itemStates.Count == _items.Count) {
                int i = 0;
                foreach (Item item in _items) {
                    item.SetState(itemStates[i++]);
                }
            }
            _template = listState.Template;
            if (_template != null && listState.TemplateState != null) {
                _template.SetState(listState.TemplateState);
            }
            _marker = listState.Marker;
            base.SetStateImpl(state);
        }

        /// <summary>
        /// Goes back to the first item with no template in progress. Templates are reset when
        /// Measure chooses them, not here.
        /// </summary>
        public override void Reset() {
            foreach (Item item in _items) {
                item.Reset();
            }
            _template = null;
            _marker = 0;
            base.Reset();
        }

        /// <summary>
        /// Visits the list itself, then its templates, then its items, then calls Exit for the
        /// list.
        /// </summary>
        public override void Process(IVisitor visitor) {
            visitor.Process((IList)this);
            foreach (ItemTemplate template in _templates) {
                template.Process(visitor);
            }
            foreach (Item item in _items) {
                item.Process(visitor);
            }
            visitor.Exit((IList)this);
        }
        #endregion

        #region 嵌套类
        /// <summary>
        /// Snapshot made by GetStateImpl. It holds the template by reference, alongside that
        /// template's own saved state.
        /// </summary>
        private class ListState : ElementState {
            private Element.ElementStateCollection _itemStates;
            private ItemTemplate _template;
            private IElementState _templateState;
            private int _marker;

            public ListState(Element.ElementStateCollection itemStates, ItemTemplate template, IElementState templateState, int marker, Area area)
                : base(area) {
                _itemStates = itemStates;
                _template = template;
                _templateState = templateState;
                _marker = marker;
            }

            public Element.ElementStateCollection ItemStates {
                get { return _itemStates; }
            }

            public ItemTemplate Template {
                get { return _template; }
            }

            public IElementState TemplateState {
                get { return _templateState; }
            }

            public int Marker {
                get { return _marker; }
            }
        }
        #endregion
    }
}
