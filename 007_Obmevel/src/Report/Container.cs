/*
 * Holds an ordered list of child elements and lays them out inside its spacings, borders and
 * paddings as one child Composition of the parent composition. The Add methods append new elements
 * to that list, and Load fills it from an XML template. Measure is a resumable state machine:
 * `_state` and `_marker` persist between calls, so when content does not fit it returns
 * BreakBefore or ContentBreak and the next call resumes from the first unprocessed element.
 * Conditions registered through AddCondition are switched Active here according to whether the
 * content broke or was flushed. Reset deactivates them, resets each child and rewinds the marker
 * before another pass.
 */
using System;
using System.IO;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Report.Band;
using Obmevel.Report.Flow;
using Obmevel.Report.Grid;
using Obmevel.Report.Index;
using Obmevel.Report.IO.XML;
using Obmevel.Report.List;
using Obmevel.Report.Projection;
using Obmevel.Report.QuickList;
using Obmevel.Report.QuickTable;
using Obmevel.Report.QuickText;
using Obmevel.Report.Table;
using Obmevel.Report.Text;
using Obmevel.Report.TOC;
using Obmevel.Report.Tree;

namespace Obmevel.Report
{
    /// <summary>
    /// Represents the container block.
    /// </summary>
    internal class Container : DecoratedBlock, IContainer
    {
        #region Fields

        private string _name;
        private ContentAlignment _alignment;
        /// <summary>
        /// Conditions whose Active flag this container sets during Measure; filled by AddCondition
        /// on any Container or Condition that names this container, and cleared to inactive by
        /// Reset.
        /// </summary>
        private ConditionCollection _conditions;
        private ElementCollection _content;
        /// <summary>
        /// Advanced by Layout and Flush to the element after the last one placed and rewound to 0
        /// by Reset; e.g. with five elements, placing the first two on a page leaves it at 2, so
        /// the next call starts with element 2.
        /// </summary>
        private int _marker; // the index of first unprocessed element in the content

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Container"/> class with the specified report and name.
        /// </summary>
        /// <param name="report">The report instance.</param>
        /// <param name="name">The container name.</param>
        public Container(Report report, string name) : base(report)
        {
            _name = name;
            _alignment = new ContentAlignment();
            _conditions = new ConditionCollection();
            _content = new ElementCollection();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the element type.
        /// </summary>
        /// <value>
        /// The element type.
        /// </value>
        public override ElementType Type
        {
            get
            {
                return ElementType.Container;
            }
        }

        /// <summary>
        /// Gets the container name.
        /// </summary>
        /// <value>
        /// The container name.
        /// </value>
        public string Name
        {
            get
            {
                return _name;
            }
        }

        /// <summary>
        /// Gets or sets the content alignment.
        /// </summary>
        /// <value>
        /// The content alignment.
        /// </value>
        public ContentAlignment Alignment
        {
            get
            {
                return _alignment;
            }
            set
            {
                // The constructor also creates an instance, so the field never holds null through
                // this property; Measure passes it to the alignment helpers on every placement.
                if (value == null) throw new ArgumentNullException();
                _alignment = value;
            }
        }

        /// <summary>
        /// Gets the conditions collection.
        /// </summary>
        /// <value>
        /// The conditions collection.
        /// </value>
        public ConditionCollection Conditions
        {
            get
            {
                return _conditions;
            }
        }

        /// <summary>
        /// Gets the content.
        /// </summary>
        /// <value>
        /// The content.
        /// </value>
        public ElementCollection Content
        {
            get
            {
                return _content;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Sets the content alignment from the specified string.
        /// </summary>
        /// <param name="value">The content alignment string.</param>
        public void SetAlignment(string value)
        {
            // Replaces the whole alignment object with the parsed one rather than changing the
            // existing instance.
            _alignment = ContentAlignment.Parse(value);
        }

        /// <summary>
        /// Adds the quick text.
        /// </summary>
        /// <param name="text">The initial text value.</param>
        /// <returns>The quick text interface.</returns>
        public IQuickText AddQuickText(string text)
        {
            // The argument is checked before the element is created, so a failed call adds nothing
            // to the content.
            if (text == null) throw new ArgumentNullException("text");

            // Each Add method appends to the end of the content, so the order of Add calls is the
            // order in which Layout and Flush measure the elements.
            Obmevel.Report.QuickText.QuickText quickText = new Obmevel.Report.QuickText.QuickText(_report, text);
            _content.Add(quickText);

            return quickText;
        }

        /// <summary>
        /// Adds the quick image.
        /// </summary>
        /// <param name="image">The image.</param>
        /// <returns>The quick image interface.</returns>
        public IQuickImage AddQuickImage(Obmevel.Graphics.Image image)
        {
            if (image == null) throw new ArgumentNullException("image");

            Obmevel.Report.QuickImage quickImage = new Obmevel.Report.QuickImage(_report, image);
            _content.Add(quickImage);

            return quickImage;
        }

        /// <summary>
        /// Adds the quick list.
        /// </summary>
        /// <returns>The quick list interface.</returns>
        public IQuickList AddQuickList()
        {
            Obmevel.Report.QuickList.QuickList quickList = new Obmevel.Report.QuickList.QuickList(_report);
            _content.Add(quickList);

            return quickList;
        }

        /// <summary>
        /// Adds the quick table.
        /// </summary>
        /// <returns>The quick table interface.</returns>
        public IQuickTable AddQuickTable()
        {
            Obmevel.Report.QuickTable.QuickTable quickTable = new Obmevel.Report.QuickTable.QuickTable(_report);
            _content.Add(quickTable);

            return quickTable;
        }

        /// <summary>
        /// Adds the text.
        /// </summary>
        /// <returns>The text interface.</returns>
        public IText AddText()
        {
            Obmevel.Report.Text.Text text = new Obmevel.Report.Text.Text(_report);
            _content.Add(text);

            return text;
        }

        /// <summary>
        /// Adds the image.
        /// </summary>
        /// <param name="image">The image.</param>
        /// <returns>The image interface.</returns>
        public IImage AddImage(Obmevel.Graphics.Image image)
        {
            if (image == null) throw new ArgumentNullException("image");

            Obmevel.Report.Image img = new Obmevel.Report.Image(_report, image);
            _content.Add(img);

            return img;
        }

        /// <summary>
        /// Adds the metafile.
        /// </summary>
        /// <param name="metafile">The metafile.</param>
        /// <returns>The metafile interface.</returns>
        public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
        {
            if (metafile == null) throw new ArgumentNullException("metafile");

            Obmevel.Report.Metafile picture = new Obmevel.Report.Metafile(_report, metafile);
            _content.Add(picture);

            return picture;
        }

        /// <summary>
        /// Adds the rule.
        /// </summary>
        /// <returns>The rule interface.</returns>
        public IRule AddRule()
        {
            Obmevel.Report.Rule rule = new Obmevel.Report.Rule(_report);
            _content.Add(rule);

            return rule;
        }

        /// <summary>
        /// Adds the gap.
        /// </summary>
        /// <returns>The gap interface.</returns>
        public IGap AddGap()
        {
            Obmevel.Report.Gap gap = new Obmevel.Report.Gap(_report);
            _content.Add(gap);

            return gap;
        }

        /// <summary>
        /// Adds the group.
        /// </summary>
        /// <returns>The group interface.</returns>
        public IGroup AddGroup()
        {
            Obmevel.Report.Group group = new Obmevel.Report.Group(_report);
            _content.Add(group);

            return group;
        }

        /// <summary>
        /// Adds the chain.
        /// </summary>
        /// <returns>The chain interface.</returns>
        public IChain AddChain()
        {
            Obmevel.Report.Chain chain = new Obmevel.Report.Chain(_report);
            _content.Add(chain);

            return chain;
        }

        /// <summary>
        /// Adds the band.
        /// </summary>
        /// <returns>The band interface.</returns>
        public IBand AddBand()
        {
            Obmevel.Report.Band.Band band = new Obmevel.Report.Band.Band(_report);
            _content.Add(band);

            return band;
        }

        /// <summary>
        /// Adds the table.
        /// </summary>
        /// <returns>The table interface.</returns>
        public ITable AddTable()
        {
            Obmevel.Report.Table.Table table = new Obmevel.Report.Table.Table(_report);
            _content.Add(table);

            return table;
        }

        /// <summary>
        /// Adds the grid.
        /// </summary>
        /// <returns>The grid interface.</returns>
        public IGrid AddGrid()
        {
            Obmevel.Report.Grid.Grid grid = new Obmevel.Report.Grid.Grid(_report);
            _content.Add(grid);

            return grid;
        }

        /// <summary>
        /// Adds the flow.
        /// </summary>
        /// <returns>The flow interface.</returns>
        public IFlow AddFlow()
        {
            Obmevel.Report.Flow.Flow flow = new Obmevel.Report.Flow.Flow(_report);
            _content.Add(flow);

            return flow;
        }

        /// <summary>
        /// Adds the list.
        /// </summary>
        /// <returns>The list interface.</returns>
        public IList AddList()
        {
            Obmevel.Report.List.List list = new Obmevel.Report.List.List(_report);
            _content.Add(list);

            return list;
        }

        /// <summary>
        /// Adds the tree.
        /// </summary>
        /// <returns>The tree interface.</returns>
        public ITree AddTree()
        {
            Obmevel.Report.Tree.Tree tree = new Obmevel.Report.Tree.Tree(_report);
            _content.Add(tree);

            return tree;
        }

        /// <summary>
        /// Adds the site.
        /// </summary>
        /// <returns>The site interface.</returns>
        public ISite AddSite()
        {
            Obmevel.Report.Site site = new Obmevel.Report.Site(_report);
            _content.Add(site);

            return site;
        }

        /// <summary>
        /// Adds the canvas.
        /// </summary>
        /// <returns>The canvas interface.</returns>
        public ICanvas AddCanvas()
        {
            Obmevel.Report.Canvas canvas = new Obmevel.Report.Canvas(_report);
            _content.Add(canvas);

            return canvas;
        }

        /// <summary>
        /// Adds the rotator.
        /// </summary>
        /// <returns>The rotator interface.</returns>
        public IRotator AddRotator()
        {
            Obmevel.Report.Rotator shape = new Obmevel.Report.Rotator(_report);
            _content.Add(shape);

            return shape;
        }

        /// <summary>
        /// Adds the container.
        /// </summary>
        /// <param name="name">The container name.</param>
        /// <returns>The container interface.</returns>
        public IContainer AddContainer(string name)
        {
            // A nested container gets the same report and becomes one element of this container's
            // content, measured against this container's child composition.
            if (name == null) throw new ArgumentNullException("name");

            Obmevel.Report.Container container = new Obmevel.Report.Container(_report, name);
            _content.Add(container);

            return container;
        }

        /// <summary>
        /// Adds the condition.
        /// </summary>
        /// <param name="container">The container.</param>
        /// <param name="fit">if set to <c>true</c> condition will be met when container fits to the page vertical size.</param>
        /// <returns>The condition interface.</returns>
        public ICondition AddCondition(IContainer container, bool fit)
        {
            if (container == null) throw new ArgumentNullException("container");

            // The cast requires the concrete Container; any other IContainer implementation throws
            // here, before anything is created or added.
            Container parent = (Container)container;

            // The condition is registered on the named container, which may be this one or
            // another, so that container's Measure sets its Active flag; it is also placed in this
            // content, so it is laid out here in order. Condition.Measure checks Active when
            // called, so it reflects only a container measured earlier.
            Condition condition = new Condition(_report, parent, fit);
            parent.Conditions.Add(condition);

            _content.Add(condition);

            return condition;
        }

        /// <summary>
        /// Adds the stretcher.
        /// </summary>
        /// <returns>The stretcher interface.</returns>
        public IStretcher AddStretcher()
        {
            Obmevel.Report.Stretcher stretcher = new Obmevel.Report.Stretcher(_report);
            _content.Add(stretcher);

            return stretcher;
        }

        /// <summary>
        /// Adds the page break.
        /// </summary>
        public void AddPageBreak()
        {
            // No object is returned; when an element reports PageBreak, Layout counts it as
            // consumed, so resuming starts after it.
            _content.Add(new PageBreak(_report));
        }

        /// <summary>
        /// Adds the table of contents.
        /// </summary>
        /// <returns>The table of contents interface</returns>
        public ITOC AddTOC()
        {
            // A TOC is always created, but it is added to the content and stored on the report
            // only when the report has none yet; a second call returns a new TOC that is in no
            // content and is never laid out.
            Obmevel.Report.TOC.TOC toc = new Obmevel.Report.TOC.TOC(_report);
			if (_report.TOC == null)
			{
                _content.Add(toc);
                _report.TOC = toc;
			}

            return toc;
		}

        /// <summary>
        /// Adds the index.
        /// </summary>
        /// <returns>The index interface</returns>
        public IIndex AddIndex()
        {
            // Same rule as AddTOC: only the first index in the report is added and registered;
            // later calls return a detached instance.
            Obmevel.Report.Index.Index index = new Obmevel.Report.Index.Index(_report);
            if (_report.Index == null)
            {
                _content.Add(index);
                _report.Index = index;
            }

            return index;
        }

        /// <summary>
        /// Loads the template from file.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        public void Load(string fileName)
        {
            // Setting XmlResolver to null stops the XML reader from resolving external resources
            // such as DTDs or external entities that the template refers to.
            XmlTextReader reader = new XmlTextReader(fileName);
            reader.XmlResolver = null;
            Load(reader);

            reader.Close();
        }

        /// <summary>
        /// Loads the template from stream.
        /// </summary>
        /// <param name="stream">The stream.</param>
        public void Load(Stream stream)
        {
            XmlTextReader reader = new XmlTextReader(stream);
            reader.XmlResolver = null;
            Load(reader);

            reader.Close();
        }

        /// <summary>
        /// Loads the template from text reader.
        /// </summary>
        /// <param name="reader">The text reader.</param>
        public void Load(TextReader reader)
        {
            XmlTextReader xmlReader = new XmlTextReader(reader);
            xmlReader.XmlResolver = null;
            Load(xmlReader);

            xmlReader.Close();
        }

        /// <summary>
        /// Loads the template from xml text reader.
        /// </summary>
        /// <param name="reader">The xml text reader.</param>
        public void Load(XmlTextReader reader)
        {
            // The XML reader builds elements from the template into this container, using the same
            // report as the Add methods.
            Reader xmlReader = new Reader(_report, this);
            xmlReader.Read(reader);
        }

        /// <summary>
        /// Gets the intrinsic bounds of the element.
        /// </summary>
        /// <param name="composition">The parent composition instance.</param>
        /// <param name="graphics">The graphics interface.</param>
        /// <returns>The bounds structure.</returns>
        public override Bounds GetBounds(Composition composition, IGraphics graphics)
        {
            float min = 0;
            float max = 0;
            // Spacings always count toward both bounds; for Auto widths paddings and half border
            // widths are added below. Example for Auto: children with bounds (30,100) and (50,80)
            // give min 50 and max 100; spacings 4+4, paddings 5+5 and two border pens of width 2
            // make dec 8+10+2 = 20, so the result is (70,120).
            float dec = _spacings.Left + _spacings.Right;

            switch (_width.Type)
            {
                case WidthType.Fixed:
                    {
                        // A fixed width gives equal bounds, so the container can neither shrink
                        // nor grow.
                        min = ((FixedWidth)_width).Value;
                        max = min;
                        break;
                    }
                case WidthType.Relative:
                    {
                        RelativeWidth relativeWidth = (RelativeWidth)_width;
                        // The base is the parent scene width minus this container's spacings,
                        // scaled by the relative value; min stays 0 unless the constraint changes
                        // it.
                        max = composition.Scene.Width - dec;
                        max *= relativeWidth.Value / 100;

                        if (relativeWidth.Constraint != null)
                        {
                            min = relativeWidth.Constraint.Apply(min);
                            max = relativeWidth.Constraint.Apply(max);
                        }
                        break;
                    }
                case WidthType.Max:
                    {
                        // Max leaves min at 0 and asks for all of the scene width left after
                        // spacings.
                        max = composition.Scene.Width - dec;
                        break;
                    }
                case WidthType.Auto:
                    {
                        // Each child is asked for its bounds against the parent composition; the
                        // widest minimum and the widest maximum among them become this container's
                        // bounds, and with no children both stay 0.
                        foreach (Element element in _content)
                        {
                            Bounds bounds = element.GetBounds(composition, graphics);

                            if (min < bounds.Min) min = bounds.Min;
                            if (max < bounds.Max) max = bounds.Max;
                        }

                        // Only in the Auto case do paddings and half of each present border pen's
                        // width add to dec, on top of the spacings.
                        dec += _paddings.Left + _paddings.Right;

                        if (_borders.Left.Pen != null) dec += _borders.Left.Pen.Width / 2;
                        if (_borders.Right.Pen != null) dec += _borders.Right.Pen.Width / 2;
                        break;
                    }
            }

            // Both bounds include dec, so callers receive the outer width including spacings.
            return new Bounds(min + dec, max + dec);
        }

        /// <summary>
        /// Measures the size of element.
        /// </summary>
        /// <param name="composition">The parent composition instance.</param>
        /// <param name="graphics">The graphics interface.</param>
        /// <param name="mode">The measurement mode.</param>
        /// <returns>The measurement result.</returns>
        public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
        {
            Composition child = null;

            float width = 0;

            // The width computed here is the child composition's width, without spacings.
            switch (_width.Type)
            {
                case WidthType.Fixed:
                    {
                        width = ((FixedWidth)_width).Value;
                        break;
                    }
                case WidthType.Relative:
                    {
                        RelativeWidth relativeWidth = (RelativeWidth)_width;
                        width = composition.Scene.Width - _spacings.Left - _spacings.Right;
                        width *= relativeWidth.Value / 100;

                        if (relativeWidth.Constraint != null) width = relativeWidth.Constraint.Apply(width);
                        break;
                    }
                case WidthType.Max:
                    {
                        width = composition.Scene.Width - _spacings.Left - _spacings.Right;
                        break;
                    }
                case WidthType.Auto:
                    {
                        // GetBounds includes spacings, so after fitting the bounds to the scene
                        // width the spacings are subtracted again to get the child width.
                        width = GetBounds(composition, graphics).Fit(composition.Scene.Width) - _spacings.Left - _spacings.Right;
                        break;
                    }
            }

            // Spacings wider than the scene, or a constraint, could make the width negative; it is
            // clamped to 0.
            if (width < 0) width = 0;

            // This default stays in effect only for Auto height in MasterFlush mode, giving
            // content a large fixed room; Flush then trims the unused part.
            float height = 65535;

            switch (_height.Type)
            {
                case HeightType.Fixed:
                    {
                        height = ((FixedHeight)_height).Value;
                        break;
                    }
                case HeightType.Relative:
                    {
                        RelativeHeight relativeHeight = (RelativeHeight)_height;
                        // A relative height is taken from what is left of the parent's height
                        // after spacings, not from the full page.
                        height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
                        height *= relativeHeight.Value / 100;

                        if (relativeHeight.Constraint != null) height = relativeHeight.Constraint.Apply(height);
                        break;
                    }
                case HeightType.Max:
                    {
                        height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
                        break;
                    }
                case HeightType.Auto:
                    {
                        // An Auto height outside MasterFlush fills the rest of the parent's
                        // residual height, so Layout can detect where content stops fitting.
                        if (mode != MeasureMode.MasterFlush) height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
                        break;
                    }
            }

            // A parent already past its height gives a negative residual; it is clamped to 0 here,
            // while CheckOffset still sees the real value.
            if (height < 0) height = 0;

            float initialHeight;

            while (true)
            {
                switch (_state)
                {
                    // First call of a pass: Normal checks for room first, Flush creates a child
                    // only if the parent has height left and otherwise ends with Ok, and
                    // MasterFlush always creates one.
                    case MeasureState.Start:
                        {
                            _freshBreak = false;
                            
                            switch (mode)
                            {
                                case MeasureMode.Normal: _state = MeasureState.CheckOffset;  break;
                                case MeasureMode.Flush:  _state = (composition.ResidualHeight > 0) ? MeasureState.Create : MeasureState.End; break;
                                case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
                            }

                            continue;
                        }
                    case MeasureState.FreshBreak:
                        {
                            // Reached on the call after a break has been returned; the flag lets
                            // the first element that again reports BreakBefore be forced onto this
                            // page instead of breaking forever.
                            _freshBreak = true;

                            switch (mode)
                            {
                                case MeasureMode.Normal:  _state = MeasureState.CheckOffset; break;
                                case MeasureMode.Flush:   _state = (composition.ResidualHeight > 0) ? MeasureState.Create : MeasureState.End; break;
                                case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
                            }

                            continue;
                        }
                    case MeasureState.CheckOffset:
                        {
                            // The room needed to start: spacings alone for Auto height, spacings
                            // plus the computed height otherwise. Example: spacings 5+5 and fixed
                            // height 100 need 110; with a residual of 90 the container returns
                            // BreakBefore and moves to FreshBreak so the next call retries on a
                            // new page.
                            initialHeight = _spacings.Top + _spacings.Bottom;

                            if (_height.Type != HeightType.Auto) initialHeight += height;

                            if (composition.ResidualHeight < initialHeight)
                            {
                                _state = MeasureState.FreshBreak;   
                                return MeasureResult.BreakBefore;
                            }

                            _state = MeasureState.Create;
                            continue;
                        }
                    case MeasureState.Create:
                        {
                            // The child sits inside the left and top spacings, directly below the
                            // parent's used height, and carries this container's decorations.
                            child = new Composition();
                            child.Parent = composition;
                            child.Left = composition.Scene.Left + _spacings.Left;
                            child.Top = composition.Scene.Top + composition.ActiveHeight + _spacings.Top;
                            child.Width = width;
                            child.Height = height;
                            child.Borders = _borders;
                            child.Spacings = _spacings;
                            child.Paddings = _paddings;
                            child.Background = _background;
                            child.ResetScene();

                            // Only Normal mode with Auto height lays out element by element with
                            // breaks; any set height or flush mode goes to Flush, which places all
                            // remaining content without breaking.
                            _state = ((mode == MeasureMode.Normal) && (_height.Type == HeightType.Auto)) ? MeasureState.Layout : MeasureState.Flush;
                            continue;
                        }
                    case MeasureState.Layout:
                        {
                            bool breaked = false;
                            bool freshBreak = _freshBreak;
                            // Locals are used so that `_marker` changes only after the loop; the
                            // early BreakBefore return leaves it untouched.
                            int index = _marker;
                            int count = _content.Count;

                            while (!breaked && index < count)
                            {
                                Element element = _content[index];
                                MeasureResult result = element.Measure(child, graphics, MeasureMode.Normal);

                                if (result != MeasureResult.Ok)
                                {
                                    // After a fresh break, an element that still does not fit is
                                    // measured in Flush mode so it is placed anyway; a break
                                    // follows it only if more elements remain.
                                    if (freshBreak && result == MeasureResult.BreakBefore)
                                    {
                                        element.Measure(child, graphics, MeasureMode.Flush);

                                        index++;
                                        if (index < count) breaked = true;
                                    }
                                    else
                                    {
                                        // If the first element of this pass fails with
                                        // BreakBefore, nothing has been placed, so the whole
                                        // container breaks before itself rather than producing an
                                        // empty piece.
                                        if (_marker == index)
                                        {
                                            if (result == MeasureResult.BreakBefore)
                                            {
                                                _state = MeasureState.FreshBreak;
                                                return MeasureResult.BreakBefore;
                                            }
                                        }

                                        // A page break element counts as processed, so the next
                                        // call resumes after it.
                                        if (result == MeasureResult.PageBreak) index++;

                                        breaked = true;
                                    }
                                }
                                else
                                {
                                    index++;
                                    // Forced placement applies only to the first element after a
                                    // fresh break; once one fits, later BreakBefore results are
                                    // ordinary breaks.
                                    freshBreak = false;
                                }
                            }

                            // Without conditions the container splits across pages: the placed
                            // part is emitted, the marker moves, and ContentBreak makes the caller
                            // call again.
                            if (_conditions.Count == 0)
                            {
                                // An empty child is not added, so a break before any content
                                // leaves no empty decorated box.
                                if (child.Content.Count != 0)
                                {
                                    composition.Content.Add(child);

                                    if (child.ResidualHeight > 0)
                                    {
                                        // Unused height is removed so the box wraps its content;
                                        // e.g. height 600 with residual 450 becomes 150, and
                                        // ResetScene recomputes the inner scene.
                                        child.Height -= child.ResidualHeight;
                                        child.ResetScene();
                                    }

                                    // update parent composition height
                                    composition.ActiveHeight += child.Height + _spacings.Top + _spacings.Bottom;

                                    // align container
                                    Composition.AlignHorizontal(child, _alignment, Layout.Vertical);
                                    // Alignment runs after trimming, so it works with the final
                                    // child height.
                                    Composition.AlignVertical(child, _alignment, Layout.Vertical);
                                }

                                // The marker is stored even when nothing was placed, so the next
                                // call starts from the same element.
                                _marker = index;

                                if (breaked)
                                {
                                    _state = MeasureState.FreshBreak;
                                    return MeasureResult.ContentBreak;
                                }
                            }
                            else
                            {
                                // With conditions the container does not split: on a break nothing
                                // is added, the marker stays, and the method still ends with Ok,
                                // leaving its conditions to act on the result.
                                if (!breaked)
                                {
                                    if (child.Content.Count != 0)
                                    {
                                        composition.Content.Add(child);

                                        if (child.ResidualHeight > 0)
                                        {
                                            child.Height -= child.ResidualHeight;
                                            child.ResetScene();
                                        }

                                        // update parent composition height
                                        composition.ActiveHeight += child.Height + _spacings.Top + _spacings.Bottom;

                                        // align container
                                        Composition.AlignHorizontal(child, _alignment, Layout.Vertical);
                                        Composition.AlignVertical(child, _alignment, Layout.Vertical);
                                    }

                                    _marker = index;
                                }

                                // process conditions
                                foreach (Condition condition in _conditions)
                                {
                                    // Fit conditions are activated when everything fitted and
                                    // non-Fit conditions when the content broke. Example: Fit true
                                    // and breaked false activates it, while Fit false activates
                                    // only on a break. No condition is deactivated here; only
                                    // Reset does that.
                                    if (condition.Fit != breaked) condition.Active = true;
                                }
                            }

                            _state = MeasureState.End;
                            continue;
                        }
                    case MeasureState.Flush:
                        {
                            // Flush places every remaining element in MasterFlush mode, without
                            // checking for breaks.
                            int index = _marker;
                            int count = _content.Count;

                            while (index < count)
                            {
                                Element element = _content[index];
                                element.Measure(child, graphics, MeasureMode.MasterFlush);

                                index++;
                            }

                            // Unlike Layout, the child is added even when it received no content.
                            composition.Content.Add(child);

                            // Only Auto height is trimmed to its content; fixed, relative and max
                            // heights keep their computed size.
                            if (_height.Type == HeightType.Auto && child.ResidualHeight > 0)
                            {
                                child.Height -= child.ResidualHeight;
                                child.ResetScene();
                            }

                            // update parent composition height
                            composition.ActiveHeight += child.Height + _spacings.Top + _spacings.Bottom;

                            // align container
                            Composition.AlignHorizontal(child, _alignment, Layout.Vertical);
                            Composition.AlignVertical(child, _alignment, Layout.Vertical);

                            _marker = index;

                            // process conditions
                            foreach (Condition condition in _conditions)
                            {
                                // A flush counts as fitting, so only Fit conditions are activated.
                                if (condition.Fit) condition.Active = true;
                            }

                            _state = MeasureState.End;
                            continue;
                        }
                    case MeasureState.End:
                        {
                            // The state stays End, so later calls return Ok at once until Reset.
                            return MeasureResult.Ok;
                        }
                }
            }
        }

        /// <summary>
        /// Resets internal state of element for repeated processing.
        /// </summary>
        public override void Reset()
        {
            // Conditions must be activated again by a new Measure pass; then each child is reset
            // and the marker rewound before the base state is reset.
            foreach (Condition condition in _conditions)
            {
                condition.Active = false;
            }

            foreach (Element element in _content)
            {
                element.Reset();
            }

            _marker = 0;

            base.Reset();
        }

        /// <summary>
        /// Processes the element with specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Process(Visitor visitor)
        {
            // Visiting is depth-first in content order: Process before the children and Exit after
            // them; conditions are visited only where they sit in some content list.
            visitor.Process(this);

            foreach (Element element in _content)
            {
                element.Process(visitor);
            }

            visitor.Exit(this);
        }

        #endregion
    }
}
