/*
 * Lays out a data-bound region that can continue across pages. It evaluates a binding to a
 * sequence of records and measures one item template per record, stacking the records vertically
 * with a fixed interval between them. Measure sizes its own composition from the width setting and
 * spacings and picks a template for each record through a selector or in rotation. It records in
 * _marker the index of the next record to place. A record split by a page boundary keeps its
 * template in _template, and state snapshots carry both values.
 */
namespace Obmevel.Report.Repeater {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using Obmevel.Graphics;
    using Obmevel.Report.Data;
    using Obmevel.Report.Projection;
    using Obmevel.Utils;
    using Composition = Projection.Composition;

    // 重复区域
    internal class Repeater : Element, IRepeater, IChain {
        #region 字段
        /// <summary>
        /// When set, the region is placed at this offset and angle from the parent's scene instead
        /// of flowing below the parent's placed content. The parent's active height is then left
        /// unchanged.
        /// </summary>
        private Location _location;
        private DataBinding _binding;
        private ITemplateSelector _ts;
        private Width _width;
        private Spacings _spacings;
        /// <summary>
        /// Vertical gap added between consecutive records; 5 by default.
        /// </summary>
        private float _interval;
        private bool _keepSolid = false;
        private bool _keepWithNext = false;
        private ItemTemplateCollection _templates;
        /// <summary>
        /// Template of the record currently being placed. Between calls it is non-null only when a
        /// record was left partly placed and must be resumed.
        /// </summary>
        private ItemTemplate _template;
        /// <summary>
        /// Index of the next record to place; 0 before the first layout.
        /// </summary>
        private int _marker;
        #endregion

        #region 构造
        public Repeater(Report report, IElement parent)
            : base(report, parent) {
            _width = DefaultWidth;
            _spacings = DefaultSpacings;
            _interval = 5F;
            _templates = new ItemTemplateCollection();
        }

        public Repeater(Report report, IElement parent, Location location)
            : this(report, parent) {
            _location = location;
        }
        #endregion

        #region IRectangle 成员
        public override ElementType Type {
            get { return ElementType.Repeater; }
        }
        #endregion

        #region IRepeater 成员
        public Location Location {
            get {
                return _location;
            }
        }

        public DataBinding Binding {
            get {
                return _binding;
            }
            set {
                _binding = value;
            }
        }

        public ITemplateSelector TemplateSelector {
            get {
                return _ts;
            }
            set {
                _ts = value;
            }
        }

        public Width Width {
            get {
                // The getter replaces the default width with a new Width before returning it, so
                // settings made through the property leave the shared DefaultWidth untouched.
                // GetWidth returns the stored value without this swap.
                if (_width == DefaultWidth) {
                    _width = new Width();
                }
                return _width;
            }
            set {
                if (value != null) {
                    _width = value;
                } else {
                    _width = DefaultWidth;
                }
            }
        }

        public Spacings Spacings {
            get {
                // Spacings follow the same pattern as Width: the shared DefaultSpacings is
                // replaced by a new instance before being handed out.
                if (_spacings == DefaultSpacings) {
                    _spacings = new Spacings();
                }
                return _spacings;
            }
            set {
                if (value != null) {
                    _spacings = value;
                } else {
                    _spacings = DefaultSpacings;
                }
            }
        }

        public float Interval {
            get { return _interval; }
            set { _interval = value; }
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

        public ItemTemplateCollection Templates {
            get { return _templates; }
        }

        public Width GetWidth() {
            return _width;
        }


        public Spacings GetSpacings() {
            return _spacings;
        }

        public IItemTemplate AddItemTemplate() {
            ItemTemplate itemTemplate = new ItemTemplate(_report, this);
            _templates.Add(itemTemplate);
            return itemTemplate;
        }

        public void Clear() {
            _templates.Clear();
        }

        public void Remove(IElement element) {
            _templates.Remove((ItemTemplate)element);
        }

        public IElement Find(Predicate<IElement> match) {
            foreach (ItemTemplate item in _templates) {
                if (match(item) == true) {
                    return item;
                }
            }
            return null;
        }

        public IElement Find(Func<IElement, int, bool> match) {
            int i = 0;
            foreach (ItemTemplate item in _templates) {
                if (match(item, i) == true) {
                    return item;
                }
                ++i;
            }
            return null;
        }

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
            foreach (ItemTemplate item in _templates) {
                if (match(item) == true) {
                    action(item);
                }
            }
        }

        public void Perform(Func<IElement, int, bool> match, Action<IElement> action) {
            int i = 0;
            foreach (ItemTemplate item in _templates) {
                if (match(item, i) == true) {
                    action(item);
                }
                ++i;
            }
        }
        #endregion

        #region Element 成员
        public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart) {
            float width = 0F;
            // Default width is the parent scene width minus the side spacings. Direct width uses
            // its value as is. Relative width is a percentage of that remainder. Example: a scene
            // 200 wide with spacings of 10 and 10 and a relative value of 50 gives (180 × 50) /
            // 100 = 90.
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
            // Negative results, such as when the spacings exceed the scene, are clamped to 0 for
            // both width and height.
            if (width < 0F) {
                width = 0F;
            }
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

            // A located region is offset from the parent scene's top-left corner and ignores the
            // parent's active height. A flowing region starts below the content already placed,
            // inset by the left and top spacings.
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
            int pageBreak = _marker;     // 分页符位置
            int keepWithNext = -1;       // 标记下位保持
            Composition.Marker marker = null;
            bool success = true;  // 标志迭代器是否成功移动，为解决时间窗口问题，此时不再用HasNext

            // Without a binding or any template, no records are placed. success stays false, an
            // empty scene is still added, and All is returned.
            if (_binding != null && _templates.Count > 0) {
                IEnumerator enumerator = ((IEnumerable)(_binding.Evaluate(this))).GetEnumerator();

                // Inside the loop, pageBreak serves as the index of enumerator.Current, both for
                // choosing a template and as the next _marker. The enumerator is therefore
                // positioned to resume at the record where the previous call stopped.
                enumerator.MoveTo(pageBreak);

                //  模板相关对象
                IItemTemplateSelector its = null;          // 提供模板选择器的转型
                List<IItemTemplate> catalog = null;        // 候选模板列表
                ItemTemplateFactory factory = null;        // 供选择器调用的工厂

                // The selector is used only if it implements IItemTemplateSelector. It then
                // receives the record, the record's index, a separate list of the templates, and a
                // factory for making new templates.
                if (_ts != null && _ts is IItemTemplateSelector) { // 转型成功
                    its = (IItemTemplateSelector)_ts;
                    catalog = new List<IItemTemplate>();
                    foreach (ItemTemplate item in _templates) {
                        catalog.Add(item);
                    }
                    factory = new ItemTemplateFactory(this);
                }

                success = enumerator.MoveNext();
                //  迭代器已移动到合适的位置
                while (success == true) {
                    // A template left over from a split record is continued as it is. Only a fresh
                    // record gets a template chosen, reset and bound to the record as its data
                    // context.
                    if (_template == null) {
                        // 模板选择器
                        if (its != null) {
                            _template = ((ItemTemplate)its.SelectItemTemplate(enumerator.Current, pageBreak, catalog, factory));
                        }
                        else {
                            // Without a usable selector, templates rotate by record index. With
                            // three templates, record 7 uses templates[7 % 3], which is
                            // templates[1].
                            _template = _templates[pageBreak % _templates.Count];
                        }
                        _template.Reset();
                        _template.DataContext = new DataContext(null, enumerator.Current);
                    }

                    // As in a list item, the first record whose template keeps with next starts a
                    // run and saves a composition mark for rollback.
                    if (_template.KeepWithNext == true && keepWithNext == -1) {
                        keepWithNext = pageBreak;
                        marker = Composition.Mark(scene);
                    }

                    MeasureResult result = _template.Measure(scene, graphics, currentBreakApart);

                    if (result != MeasureResult.All) {
                        // Each path that gives up clears _template, so the record gets a template
                        // chosen and reset again on the next attempt.
                        if (_keepSolid == true && breakApart == false) {
                            _template = null;
                            return MeasureResult.None;
                        }

                        // If the first record on this page places nothing, the repeater places
                        // nothing here.
                        if (pageBreak == _marker && result == MeasureResult.None) {
                            _template = null;
                            return MeasureResult.None;
                        }

                        // A failure in a keep-with-next run moves pageBreak back to the run's
                        // first record and rolls the scene back to its mark. Example: records 4
                        // and 5 keep with next and record 6 returns None. Layout resumes at record
                        // 4 on the next page, or the repeater reports None if 4 was the first
                        // record on this page.
                        if (keepWithNext >= 0 && (_template.KeepWithNext == true || result == MeasureResult.None)) {
                            _template = null;
                            pageBreak = keepWithNext;
                            if (pageBreak == _marker) {
                                return MeasureResult.None;
                            }
                            keepWithNext = -1;
                            Composition.Rollback(scene, marker);
                        }
                        // Any other partial or empty result keeps _template set, so the next call
                        // resumes this record with the same template.
                        break;
                    }

                    //  此重复区域已处理完毕，已将相应的数据偏移
                    ++pageBreak;    //处理的下一个数据项
                    // Unlike in a list item, break-apart mode ends after the first completed
                    // record, whatever that record held.
                    currentBreakApart = false;   //不再分页
                    success = enumerator.MoveNext();
                    if (success == true) {
                        // The interval is added only when another record follows, so no gap trails
                        // the last record.
                        scene.ActiveHeight += _interval;
                    }

                    if (_template.KeepWithNext == false) {
                        keepWithNext = -1;
                    }

                    // A completed record releases its template so the next record selects its own.
                    _template = null;
                }
            } else {
                success = false;
            }

            // 此重复元素输出的最后一个对象的残余高度（外部高度），需要减去。
            if (scene.ResidualHeight > 0) {
                scene.Height -= scene.ResidualHeight;
            }

            scene.ResetScene();

            //  添加对象
            composition.Content.Add(scene);

            //  若首次排序，则保存排版对象
            if (_area == null) {
                _area = scene;
            }

            if (_location == null) {
                // Only a flowing region advances the parent's cursor, by its trimmed height plus
                // the top and bottom spacings.
                composition.ActiveHeight += scene.Height + _spacings.Top + _spacings.Bottom;
            }

            _marker = pageBreak;    //下一个要处理的数据项位置

            //  成功移动，表示重复元素未处理完，单独处理一次时成功移动（使用的是断裂模式）也会返回Some
            if (success == true) {
                return MeasureResult.Some;
            }

            //  重复元素处理完毕
            return MeasureResult.All;
        }

        protected override IElementState GetStateImpl() {
            IElementState templateState = null;
            // The in-progress template and its state are saved only for a bound repeater. The
            // template object itself is kept so that SetStateImpl can restore which template was
            // active as well as how far it got.
            if (_binding != null && _template != null) {
                templateState = _template.GetState();
            }

            return new RepeaterState(_template, templateState, _marker, _area);
        }

        protected override void SetStateImpl(IElementState state) {
            RepeaterState templateState = (RepeaterState)state;
            // One template object can serve many records, so resuming a split record means
            // reapplying the saved state to that same template instance.
            if (_binding != null) {
                _template = templateState.Template;
                IElementState statetmp = templateState.TemplateState;
                if (_template != null && statetmp != null) {
                    _template.SetState(statetmp);
                }
            }

            _marker = templateState.Marker;
            base.SetStateImpl(state);
        }

        public override void Reset() {
            // A template held over from a split record is reset and released, and layout restarts
            // from the first record.
            if (_binding != null && _template != null) {
                _template.Reset();
            }

            _template = null;
            _marker = 0;
            base.Reset();
        }

        public override void Process(IVisitor visitor) {
            // Visitors see the template definitions in collection order, not one entry per bound
            // record.
            visitor.Process((IRepeater)this);
            foreach (ItemTemplate item in _templates) {
                item.Process(visitor);
            }
            visitor.Exit((IRepeater)this);
        }
        #endregion

        #region 嵌套类
        /// <summary>
        /// Snapshot of the resume point: the template in progress, that template's own state, and
        /// the next record index.
        /// </summary>
        private class RepeaterState : ElementState {
            #region 字段
            private ItemTemplate _template;
            private IElementState _templateState;
            private int _marker;
            #endregion

            #region 构造
            public RepeaterState(ItemTemplate template, IElementState templateState, int marker, Area area)
                : base(area) {
                _template = template;
                _templateState = templateState;
                _marker = marker;
            }
            #endregion

            #region 属性
            public ItemTemplate Template {
                get { return _template; }
            }

            public IElementState TemplateState {
                get { return _templateState; }
            }

            public int Marker {
                get { return _marker; }
            }
            #endregion
        }
        #endregion
    }
}
