/*
 * A tree is the root node that supplies layout settings to its nodes: width, spacings, line style,
 * indent (default 20) and interval (default 5). Its Measure follows the same two-phase, resumable
 * algorithm as Node.Measure, using its own caption content and child nodes. It differs in how the
 * area is sized and placed. The width comes from the Width style minus the horizontal spacings,
 * and the height is the parent's residual height minus the vertical spacings. When a Location is
 * given, the area is positioned absolutely and the parent's active height is not advanced.
 * Implementing IChain lets a tree keep with the following element inside a node's caption.
 */
namespace Obmevel.Report.Tree
{
    class Tree : Node, ITree, IChain
    {
        #region DefaultLines Property
        /// <summary>
        /// One Lines instance built in the static constructor is shared by every tree until that
        /// tree asks for its own.
        /// </summary>
        public static Lines DefaultLines
        {
            get { return _defaultLines; }
        } // DefaultLines

        static Lines _defaultLines;
        #endregion

        #region .ctor
        public Tree(Report report, IElement parent)
            : base(report, parent)
        {
            // Width, Spacings and Lines start as shared default instances. Their getters swap in a
            // fresh instance before returning it, so edits stay local to this tree.
            _width = DefaultWidth;
            _spacings = DefaultSpacings;
            _lines = _defaultLines;
            
            _indent = 20;
            _interval = 5;
        } // .ctor

        /// <summary>
        /// A tree created with a Location is placed at that offset instead of flowing below earlier
        /// content.
        /// </summary>
        public Tree(Report report, IElement parent, Location location)
            : this(report, parent)
        {
            _location = location;
        }

        static Tree()
        {
            _defaultLines = new Lines();
        }
        #endregion
        #region IElement Members
        public override ElementType Type { get { return ElementType.Tree; } }
        #endregion

        #region ITree Members
        Location _location;
        public Location Location { get { return _location; } }


        Width _width;
        Spacings _spacings;
        Lines _lines;

        public Width Width
        {
            get
            {
                if (_width == DefaultWidth) _width = new Width();
                return _width;
            }

            set
            {
                if (value != null) _width = value; else _width = DefaultWidth;
            }
        } // Width


        public Spacings Spacings
        {
            get
            {
                if (_spacings == DefaultSpacings) _spacings = new Spacings();
                return _spacings;
            }

            set
            {
                if (value != null) _spacings = value; else _spacings = DefaultSpacings;
            }
        } // Spacings


        public Lines Lines
        {
            get
            {
                // Replaces the shared DefaultLines with a new black-pen Lines before returning it,
                // so changing the pen never affects other trees. Assigning null restores the
                // shared default.
                if (_lines == _defaultLines) _lines = new Lines();
                return _lines;
            }

            set
            {
                if (value != null) _lines = value; else _lines = _defaultLines;
            }
        } // Lines

        float _indent;
        public float Indent { get { return _indent; } set { _indent = value; } }

        float _interval;
        public float Interval { get { return _interval; } set { _interval = value; } }

        bool _keepWithNext;
        public bool KeepWithNext { get { return _keepWithNext; } set { _keepWithNext = value; } }
        #endregion
        #region Style Attributes
        /// <summary>
        /// These style getters return the raw fields without the swap, so they may return the
        /// shared defaults.
        /// </summary>
        public Width GetWidth()
        {
            return _width;
        } // GetWidth

        public Spacings GetSpacings()
        {
            return _spacings;
        } // GetSpacings

        public Lines GetLines()
        {
            return _lines;
        } // GetLines

        /// <summary>
        /// Ends the parent walk that Node.GetTree starts.
        /// </summary>
        public override Tree GetTree()
        {
            return this;
        } // GetTree
        #endregion

        #region Measure and Locate
        /// <summary>
        /// The width starts from the Width style. Example: scene width 500, left and right spacings
        /// of 10, and Relative 50 give 50 × 480 / 100 = 240. A negative width is clamped to zero,
        /// and the height is the residual height less the top and bottom spacings, also clamped to
        /// zero.
        /// </summary>
        public override MeasureResult Measure(Obmevel.Report.Projection.Composition composition, Obmevel.Graphics.IGraphics graphics, bool breakApart)
        {
            float width = 0;
            switch (_width.Type)
            {
                case WidthType.Default:
                    width = composition.Scene.Width - _spacings.Left - _spacings.Right;
                    break;

                case WidthType.Direct:
                    width = ((DirectWidth)_width).Value;
                    break;

                case WidthType.Relative:
                    width = ((RelativeWidth)_width).Value * (composition.Scene.Width - _spacings.Left - _spacings.Right) / 100;
                    break;
            }
            if (width < 0) width = 0;

            float height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
            if (height < 0) height = 0;

            var area = new Obmevel.Report.Projection.Tree.Tree(this);
            area.Parent = composition;
            area.Left = composition.Scene.Left;
            // Top starts at the scene top. Only the branch without a Location adds the active
            // height.
            area.Top = composition.Scene.Top;
            area.Width = width;
            area.Height = height;
            area.Spacings = _spacings;

            if (_location != null)
            {
                // A Location offsets the area from the parent scene's origin, ignoring spacings
                // and what has already been placed, and sets the area's angle.
                area.Left += _location.Left;
                area.Top += _location.Top;
                area.Angle = _location.Angle;
            }
            else
            {
                area.Left += _spacings.Left;
                area.Top += composition.ActiveHeight + _spacings.Top;
            }
            area.ResetScene();


            // простановка
            bool currentBreakApart = breakApart;

            // From here to the node loop, the caption phase is the same as Node.Measure, with
            // markers, KeepWithNext rollback and KeepSolid refusal, applied to this tree's own
            // content.
            int marker0 = _marker1;
            int i = _marker1;
            int count = _content.Count;

            int chainIndex = -1;
            Obmevel.Report.Projection.Composition.Marker chainMarker = null;

            while (i < count)
            {
                Element element = _content[i];

                if (element is IChain && ((IChain)element).KeepWithNext && chainIndex == -1)
                {
                    chainIndex = i;
                    chainMarker = Obmevel.Report.Projection.Composition.Mark(area);
                }

                MeasureResult result = element.Measure(area, graphics, currentBreakApart);

                if (result != MeasureResult.All)
                {
                    if (_keepSolid && !breakApart)
                    {
                        for (int j = _marker1; j <= i; j++) _content[j].Reset();
                        return MeasureResult.None;
                    }

                    if (i == _marker1 && result == MeasureResult.None) return MeasureResult.None;

                    if (chainIndex < 0 || !(element is IChain) || (!((IChain)element).KeepWithNext && result != MeasureResult.None)) break;

                    for (int j = chainIndex; j <= i; j++) _content[j].Reset();
                    i = chainIndex;

                    if (i == _marker1) return MeasureResult.None;

                    chainIndex = -1;
                    Obmevel.Report.Projection.Composition.Rollback(area, chainMarker);
                    break;
                }

                i++;
                if (element.Type != ElementType.PageBreak) currentBreakApart = false;
                if (!(element is IChain) || !((IChain)element).KeepWithNext) chainIndex = -1;
            }

            if (area.Content.Count == 0) area.DrawLineB = false;


            float left = area.Scene.Left;
            float top = area.Scene.Top + area.ActiveHeight / 2;
            area.PointB = new Obmevel.Graphics.Point(left, top);

            // PointA sits half of this tree's indent to the right of PointB.
            left += _indent / 2;
            top += area.ActiveHeight / 2;
            area.PointA = new Obmevel.Graphics.Point(left, top);

            _marker1 = i;

            if (i < count)
            {
                if (area.ResidualHeight > 0) area.Height -= area.ResidualHeight;
                area.ResetScene();
                area.DrawLineA = area.DrawLineC = false;
                composition.Content.Add(area);
                if (_area == null) _area = area;
                // A tree placed by Location takes no vertical room in the parent. Otherwise it
                // advances the parent's active height by its height plus the top and bottom
                // spacings.
                if (_location == null) composition.ActiveHeight += area.Height + _spacings.Top + _spacings.Bottom;

                return MeasureResult.Some;
            }

            // расстановка вниз
            area.Scene.Left += _indent;
            // Child nodes are indented by _indent and separated by _interval, exactly as
            // Node.Measure does with the tree's values.
            area.Scene.Width -= _indent;

            bool workingBreakApart = breakApart;
            i = _marker2;
            count = _nodes.Count;

            if (count > 0)
            {
                if (area.Content.Count > 0) area.ActiveHeight += _interval;
            }
            else
            {
                area.DrawLineA = false;
                area.DrawLineC = false;
            }

            while (i < count)
            {
                MeasureResult result = _nodes[i].Measure(area, graphics, workingBreakApart);

                if (result != MeasureResult.All)
                {
                    if (_keepSolid && !breakApart)
                    {
                        for (int j = _marker2; j <= i; j++) _nodes[j].Reset();
                        for (int j = marker0; j <= _marker1 && j < _content.Count; j++) _content[j].Reset();
                        _marker1 = marker0;

                        return MeasureResult.None;
                    }

                    if (i == _marker2 && result == MeasureResult.None && area.Content.Count == 0)
                    {
                        for (int j = marker0; j <= _marker1 && j < _content.Count; j++) _content[j].Reset();
                        _marker1 = marker0;

                        return MeasureResult.None;
                    }

                    break;
                }

                i++;
                workingBreakApart = false;
                if (i < count) area.ActiveHeight += _interval;
            }

            area.Scene.Left -= _indent;
            area.Scene.Width += _indent;

            if (area.ResidualHeight > 0) area.Height -= area.ResidualHeight;
            area.ResetScene();
            composition.Content.Add(area);
            if (_area == null) _area = area; 
            // The parent is advanced by the same rule as for a partial caption. _marker2 then
            // records where the next call resumes among the child nodes.
            if (_location == null) composition.ActiveHeight += area.Height + _spacings.Top + _spacings.Bottom;
            _marker2 = i;

            if (i < count)
            {
                if (i == count - 1 && _nodes[i].CaptionMeasured) area.DrawLineC = false;
                return MeasureResult.Some;
            }

            area.DrawLineC = false;
            return MeasureResult.All;
        } // Measure
        #endregion

        #region Process
        /// <summary>
        /// The visitor sees the tree, then its caption content, then its nodes, then Exit.
        /// </summary>
        public override void Process(IVisitor visitor)
        {
            visitor.Process((ITree)this);

            foreach (Element element in _content) element.Process(visitor);
            foreach (Node node in _nodes) node.Process(visitor);

            visitor.Exit((ITree)this);
        } // Process
        #endregion
        // class Tree
    }
}
// Obmevel.Report.Tree
