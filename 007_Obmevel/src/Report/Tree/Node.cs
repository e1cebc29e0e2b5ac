/*
 * A tree node has two child lists: caption content (text, images, grids and so on) and nested
 * child nodes. Measure places the caption content first. It then places the child nodes, indented
 * by the owning tree's Indent and separated by its Interval. _marker1 and _marker2 record how far
 * each list got, so a node that does not fit resumes on the next call where it stopped.
 * GetStateImpl and SetStateImpl snapshot and restore those markers and every child's state, and
 * Reset rewinds everything to the start. The Add methods fill the content list, except AddNode,
 * which fills the node list.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Report.Tree
{
    class Node : Element, INode
    {
        #region .ctor
        public Node(Report report, IElement parent)
            : base(report, parent)
        {
            _content = new ElementCollection();
            _nodes = new NodeCollection();
        }
        #endregion
        #region IElement Members
        public override ElementType Type { get { return ElementType.TreeNode; } }
        #endregion
        #region INode Members
        /// <summary>
        /// Resolves the owning tree by walking up the parent chain until Tree.GetTree returns
        /// itself.
        /// </summary>
        public ITree Tree { get { return GetTree(); } }

        public bool KeepSolid { get { return _keepSolid; } set { _keepSolid = value; } }

        protected bool _keepSolid;

        public ElementCollection Content { get { return _content; } }
        public NodeCollection Nodes { get { return _nodes; } }
        #endregion

        #region Virtual Members
        public virtual Tree GetTree()
        {
            // Casts the parent to Node, so every node must sit under a Node or a Tree.
            return ((Node)_parent).GetTree();
        }
        #endregion
        #region Methods
        /// <summary>
        /// Each Add method below follows the same pattern. It creates the element with this report
        /// and this node as parent, appends it to the end of _content, and returns it through its
        /// interface.
        /// </summary>
        public Obmevel.Report.Text.IText AddText()
        {
            Obmevel.Report.Text.Text text = new Obmevel.Report.Text.Text(_report, this);
            _content.Add(text);

            return text;
        }

        public IImage AddImage()
        {
            Image image = new Image(_report, this);
            _content.Add(image);

            return image;
        }

        public IImage AddImage(Obmevel.Graphics.Image image)
        {
            Image image2 = new Image(_report, this, image);
            _content.Add(image2);

            return image2;
        }

        public IMetafile AddMetafile()
        {
            Metafile metafile = new Metafile(_report, this);
            _content.Add(metafile);

            return metafile;
        }

        public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
        {
            Metafile metafile2 = new Metafile(_report, this, metafile);
            _content.Add(metafile2);

            return metafile2;
        }

        /// <summary>
        /// Both ids must be non-empty. The report's extension factory for factoryId creates the
        /// extension that the new frame wraps.
        /// </summary>
        public IFrame AddFrame(string factoryId, string extensionId)
        {
            if (string.IsNullOrEmpty(factoryId)) throw new System.ArgumentException("factoryId");
            if (string.IsNullOrEmpty(extensionId)) throw new System.ArgumentException("extensionId");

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

        public Obmevel.Report.Grid.IGrid AddGrid()
        {
            Obmevel.Report.Grid.Grid grid = new Obmevel.Report.Grid.Grid(_report, this);
            _content.Add(grid);

            return grid;
        }

        public Obmevel.Report.Slot.ISlot AddSlot()
        {
            Obmevel.Report.Slot.Slot slot = new Obmevel.Report.Slot.Slot(_report, this);
            _content.Add(slot);

            return slot;
        }

        public Obmevel.Report.List.IList AddList()
        {
            Obmevel.Report.List.List list = new Obmevel.Report.List.List(_report, this);
            _content.Add(list);

            return list;
        }

        public ITree AddTree()
        {
            Tree tree = new Tree(_report, this);
            _content.Add(tree);

            return tree;
        }

        public Obmevel.Report.Flow.IFlow AddFlow()
        {
            Obmevel.Report.Flow.Flow flow = new Obmevel.Report.Flow.Flow(_report, this);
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

        public Obmevel.Report.Repeater.IRepeater AddRepeater()
        {
            Obmevel.Report.Repeater.Repeater repeater = new Obmevel.Report.Repeater.Repeater(_report, this);
            _content.Add(repeater);

            return repeater;
        }

        public IPageNumber AddPageNumber()
        {
            PageNumber number = new PageNumber(_report, this);
            _content.Add(number);

            return number;
        }

        public IPageReference AddPageReference(string reference)
        {
            if (string.IsNullOrEmpty(reference)) throw new System.ArgumentException("reference");

            PageReference r = new PageReference(_report, this, reference);
            _content.Add(r);

            return r;
        }

        public IPageBreak AddPageBreak()
        {
            PageBreak pb = new PageBreak(_report, this);
            _content.Add(pb);

            return pb;
        }

        /// <summary>
        /// Child nodes go to _nodes rather than _content, so they are measured after the caption,
        /// in the indented second phase.
        /// </summary>
        public INode AddNode()
        {
            Node node = new Node(_report, this);
            _nodes.Add(node);

            return node;
        }

        public IGap AddGap()
        {
            Gap gap = new Gap(_report, this);
            _content.Add(gap);

            return gap;
        }

        public void Clear()
        {
            _nodes.Clear();
            _content.Clear();
        }

        /// <summary>
        /// Dispatches on Type. Only ElementType.TreeNode goes to _nodes; a nested Tree reports
        /// ElementType.Tree, so it is removed from _content.
        /// </summary>
        public void Remove(IElement element)
        {
            ElementType type = element.Type;

            if (type == ElementType.TreeNode) _nodes.Remove((Node)element);
            else _content.Remove((Element)element);
        }

        /// <summary>
        /// Searches child nodes before caption content and returns the first match, or null if none
        /// matches.
        /// </summary>
        public IElement Find(System.Predicate<IElement> match)
        {
            foreach (Node node in _nodes) if (match(node)) return node;
            foreach (Element element in _content) if (match(element)) return element;

            return null;
        }

        /// <summary>
        /// The index restarts at zero for the content list, so it is the position within each list.
        /// Example: with three nodes, the second content element is passed index 1.
        /// </summary>
        public IElement Find(System.Func<IElement, int, bool> match)
        {
            int i = 0;
            foreach (Node node in _nodes)
            {
                if (match(node, i)) return node;
                i++;
            }

            i = 0;
            foreach (Element element in _content)
            {
                if (match(element, i)) return element;
                i++;
            }

            return null;
        }

        /// <summary>
        /// Collects the matches through Perform, so the order is nodes first and then content.
        /// </summary>
        public List<IElement> Select(System.Predicate<IElement> match)
        {
            List<IElement> elements = new List<IElement>();
            Perform(match, (element) => { elements.Add(element); });

            return elements;
        }

        public List<IElement> Select(System.Func<IElement, int, bool> match)
        {
            List<IElement> elements = new List<IElement>();
            Perform(match, (element) => { elements.Add(element); });

            return elements;
        }

        public void Perform(System.Predicate<IElement> match, System.Action<IElement> action)
        {
            foreach (Node node in _nodes) if (match(node)) action(node);
            foreach (Element element in _content) if (match(element)) action(element);
        }

        public void Perform(System.Func<IElement, int, bool> match, System.Action<IElement> action)
        {
            int i = 0;
            foreach (Node node in _nodes)
            {
                if (match(node, i)) action(node);
                i++;
            }

            i = 0;
            foreach (Element element in _content)
            {
                if (match(element, i)) action(element);
                i++;
            }
        }
        #endregion

        protected ElementCollection _content;
        protected NodeCollection _nodes;

        #region Measure and Locate
        /// <summary>
        /// _marker1 is the index of the next caption element to measure, and _marker2 is the index
        /// of the next child node. Both are zero after Reset.
        /// </summary>
        protected int _marker1, _marker2;

        /// <summary>
        /// True once every caption element has been placed; it is already true for a node with no
        /// content.
        /// </summary>
        public bool CaptionMeasured { get { return _marker1 == _content.Count; } }

        /// <summary>
        /// Returns All when the caption and every child node are placed. It returns Some when it
        /// stops partway, with the markers saved for the next call. It returns None when nothing
        /// could be placed, after rewinding any work from this call.
        /// </summary>
        public override MeasureResult Measure(Obmevel.Report.Projection.Composition composition, Obmevel.Graphics.IGraphics graphics, bool breakApart)
        {
            // The tree supplies Indent and Interval for the child-node phase.
            Tree node = GetTree();

            // The area starts below what the parent has already placed, at full scene width, with
            // all of the parent's remaining height available.
            Obmevel.Report.Projection.Tree.Node area = new Obmevel.Report.Projection.Tree.Node(this);
            area.Parent = composition;
            area.Left = composition.Scene.Left;
            area.Top = composition.Scene.Top + composition.ActiveHeight;
            area.Width = composition.Scene.Width;
            area.Height = composition.ResidualHeight;
            area.ResetScene();

            // простановка
            bool currentBreakApart = breakApart;

            // marker0 remembers where the caption started on this call, so a later None can rewind
            // the caption to it.
            int marker0 = _marker1;
            int i = _marker1;
            int count = _content.Count;

            // chainIndex is the start of a run of KeepWithNext elements, and chainMarker records
            // the area's state before that run so the run can be rolled back as one unit.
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
                    // A KeepSolid node that is not forced to break refuses partial placement. It
                    // resets the elements measured on this call and places nothing.
                    if (_keepSolid && !breakApart)
                    {
                        for (int j = _marker1; j <= i; j++) _content[j].Reset();
                        return MeasureResult.None;
                    }

                    // The first element on this call placed nothing, so the node places nothing
                    // either.
                    if (i == _marker1 && result == MeasureResult.None) return MeasureResult.None;

                    // A partial result is kept unless the failing element belongs to a
                    // KeepWithNext run. That is the case when it still keeps with the next
                    // element, or when it ends the run but placed nothing.
                    if (chainIndex < 0 || !(element is IChain) || (!((IChain)element).KeepWithNext && result != MeasureResult.None)) break;

                    // The whole run is reset and measurement will restart at its first element.
                    // Example: A(KeepWithNext) fits but the following chain element B returns
                    // None; A and B are reset and i goes back to A.
                    for (int j = chainIndex; j <= i; j++) _content[j].Reset();
                    i = chainIndex;

                    // If the run began where this call started, rolling back leaves nothing, so
                    // None is returned.
                    if (i == _marker1) return MeasureResult.None;

                    chainIndex = -1;
                    Obmevel.Report.Projection.Composition.Rollback(area, chainMarker);
                    break;
                }

                i++;
                // Only the first real element gets the caller's breakApart; a leading page break
                // passes it on to the next element.
                if (element.Type != ElementType.PageBreak) currentBreakApart = false;
                if (!(element is IChain) || !((IChain)element).KeepWithNext) chainIndex = -1;
            }

            // With no caption content placed, line B is not drawn.
            if (area.Content.Count == 0) area.DrawLineB = false;

            // PointB is at the caption's left edge, half way down its height. PointA is half an
            // indent to the right, at the caption's bottom. Example: left 50, top 100, height 30
            // and indent 20 give B(50,115) and A(60,130).
            float left = area.Scene.Left;
            float top = area.Scene.Top + area.ActiveHeight / 2;
            area.PointB = new Obmevel.Graphics.Point(left, top);

            left += node.Indent / 2;
            top += area.ActiveHeight / 2;
            area.PointA = new Obmevel.Graphics.Point(left, top);

            _marker1 = i;

            // The caption did not finish, so child nodes wait for a later call. Lines A and C are
            // hidden, and the shrunk area is added as a partial result.
            if (i < count)
            {
                if (area.ResidualHeight > 0) area.Height -= area.ResidualHeight;
                area.ResetScene();
                area.DrawLineA = area.DrawLineC = false;
                composition.Content.Add(area);
                // _area keeps the first area produced, not the latest one.
                if (_area == null) _area = area;
                composition.ActiveHeight += area.Height;

                return MeasureResult.Some;
            }


            // расстановка вниз
            area.Scene.Left += node.Indent;
            // Child nodes are laid out in a scene shifted right by the tree's indent. The shift is
            // undone after the loop.
            area.Scene.Width -= node.Indent;

            bool workingBreakApart = breakApart;
            i = _marker2;
            count = _nodes.Count;

            if (count > 0)
            {
                // The interval before the first child is added only when caption content sits
                // above it. Without children, lines A and C are hidden.
                if (area.Content.Count > 0) area.ActiveHeight += node.Interval;
            }
            else
            {
                area.DrawLineA = false;
                area.DrawLineC = false;
            }

            while (i < count)
            {
                // Only the first child on this call receives the caller's breakApart.
                MeasureResult result = _nodes[i].Measure(area, graphics, workingBreakApart);

                if (result != MeasureResult.All)
                {
                    if (_keepSolid && !breakApart)
                    {
                        // KeepSolid again refuses a partial result. It resets the children tried
                        // on this call and the caption placed on this call, and sets _marker1 back
                        // to marker0. The j < Count bound is needed because _marker1 can equal the
                        // content count.
                        for (int j = _marker2; j <= i; j++) _nodes[j].Reset();
                        for (int j = marker0; j <= _marker1 && j < _content.Count; j++) _content[j].Reset();
                        _marker1 = marker0;

                        return MeasureResult.None;
                    }

                    // The first child placed nothing and the area is empty, so the caption from
                    // this call is rewound and None is returned.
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
                // Intervals go only between consecutive children, never after the last child.
                if (i < count) area.ActiveHeight += node.Interval;
            }

            area.Scene.Left -= node.Indent;
            area.Scene.Width += node.Indent;

            if (area.ResidualHeight > 0) area.Height -= area.ResidualHeight;
            area.ResetScene();
            composition.Content.Add(area);
            if (_area == null) _area = area;
            composition.ActiveHeight += area.Height;
            // _marker2 is saved after the area is added, so the next call resumes at the
            // unfinished child.
            _marker2 = i;

            if (i < count)
            {
                // If only the last child is unfinished and its caption is already done, line C is
                // hidden for this part.
                if (i == count - 1 && _nodes[i].CaptionMeasured) area.DrawLineC = false;
                return MeasureResult.Some;
            }

            area.DrawLineC = false;
            return MeasureResult.All;
        } // Measure

        /// <summary>
        /// NodeState is a snapshot of every content and child-node state plus both markers; the
        /// area is passed to the base state.
        /// </summary>
        class NodeState : ElementState
        {
            public NodeState(ElementStateCollection elementStates, ElementStateCollection nodeStates, int marker1, int marker2, Obmevel.Report.Projection.Area area)
                : base(area)
            {
                _elementStates = elementStates;
                _nodeStates = nodeStates;
                _marker1 = marker1;
                _marker2 = marker2;
            }

            ElementStateCollection _elementStates;
            ElementStateCollection _nodeStates;
            int _marker1;
            int _marker2;


            public ElementStateCollection ElementStates { get { return _elementStates; } }
            public ElementStateCollection NodeStates { get { return _nodeStates; } }
            public int Marker1 { get { return _marker1; } }
            public int Marker2 { get { return _marker2; } }
            // class NodeState

        }

        /// <summary>
        /// Builds the snapshot recursively, in list order, so SetStateImpl can restore the states
        /// by position.
        /// </summary>
        protected override IElementState GetStateImpl()
        {
            var elementStates = new ElementStateCollection();
            foreach (Element element in _content) elementStates.Add(element.GetState());

            var nodeStates = new ElementStateCollection();
            foreach (Node node in _nodes) nodeStates.Add(node.GetState());

            return new NodeState(elementStates, nodeStates, _marker1, _marker2, _area);
        } // GetStateImpl

        protected override void SetStateImpl(IElementState state)
        {
            NodeState nodeState = (NodeState)state;

            ElementStateCollection elementStates = nodeState.ElementStates;
            // States are restored only when the list sizes still match the snapshot. Otherwise the
            // children keep their current state, but the markers are still restored.
            if (elementStates.Count == _content.Count)
            {
                int i = 0;
                foreach (Element element in _content) element.SetState(elementStates[i++]);
            }

            ElementStateCollection nodeStates = nodeState.NodeStates;
            if (nodeStates.Count == _nodes.Count)
            {
                int i = 0;
                foreach (Node node in _nodes) node.SetState(nodeStates[i++]);
            }

            _marker1 = nodeState.Marker1;
            _marker2 = nodeState.Marker2;

            base.SetStateImpl(state);
        } // SetStateImpl

        /// <summary>
        /// Rewinds all children recursively and sets both markers back to zero, so the next Measure
        /// starts from the beginning.
        /// </summary>
        public override void Reset()
        {
            foreach (Element element in _content) element.Reset();
            foreach (Node node in _nodes) node.Reset();

            _marker1 = 0;
            _marker2 = 0;

            base.Reset();
        }
        #endregion

        #region Process
        /// <summary>
        /// The visitor sees the node, then its caption content, then its child nodes, then Exit.
        /// </summary>
        public override void Process(IVisitor visitor)
        {
            visitor.Process((INode)this);

            foreach (Element element in _content) element.Process(visitor);
            foreach (Node node in _nodes) node.Process(visitor);

            visitor.Exit((INode)this);
        } // Process
        #endregion
        // class Node
    }
}
// Obmevel.Report.Tree
