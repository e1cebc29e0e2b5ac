using System;
using Obmevel.Graphics;
using Obmevel.Report.Band;
using Obmevel.Report.Flow;
using Obmevel.Report.Grid;
using Obmevel.Report.Index;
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
	/// Represents an internal class that implements <see cref="ICondition"/> interface.
	/// </summary>
	internal class Condition : Element, ICondition
	{
		#region Fields

		/// <summary>
		/// The container whose layout result decides _active.
		/// </summary>
		private Container _container;
		private bool _fit;
		/// <summary>
		/// Set by the watched container during Measure; cleared by Reset. While false, Measure
		/// reports Ok and places nothing.
		/// </summary>
		private bool _active;
		private ElementCollection _content;

		/// <summary>
		/// Index into _content where layout resumes after a content break.
		/// </summary>
		private int _marker; // the index of first unprocessed element in the content

		#endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Condition"/> class.
        /// </summary>
        /// <param name="report">The report to which element belongs.</param>
        public Condition(Report report) : base(report)
        {
            _content = new ElementCollection();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Condition"/> class with the specified report, container and fit state.
        /// </summary>
        /// <param name="report">The report to which element belongs.</param>
        /// <param name="container">The container.</param>
        /// <param name="fit">if set to <c>true</c> fit condition to be met.</param>
        public Condition(Report report, Container container, bool fit) : base(report)
        {
            _container = container;
            _fit = fit;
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
                return ElementType.Condition;
            }
        }

        /// <summary>
        /// Gets or sets the container element.
        /// </summary>
        /// <value>
        /// The container element.
        /// </value>
        public Container Container
        {
            get
            {
                return _container;
            }
            set
            {
                _container = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Condition"/> is fit.
        /// </summary>
        /// <value>
        ///   <c>true</c> if fit; otherwise, <c>false</c>.
        /// </value>
        public bool Fit
        {
            get
            {
                return _fit;
            }
            set
            {
                _fit = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Condition"/> is active.
        /// </summary>
        /// <value>
        ///   <c>true</c> if active; otherwise, <c>false</c>.
        /// </value>
        public bool Active
        {
            get
            {
                return _active;
            }
            set
            {
                _active = value;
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
        /// Adds the quick text.
        /// </summary>
        /// <param name="text">The initial text value.</param>
        /// <returns>The quick text interface.</returns>
        public IQuickText AddQuickText(string text)
        {
            if (text == null) throw new ArgumentNullException("text");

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

            // The cast assumes the only IContainer is the internal Container; any other
            // implementation throws here.
            Container parent = (Container)container;

            // The new condition watches the given container and is laid out inside this condition.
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
            _content.Add(new PageBreak(_report));
        }

        /// <summary>
        /// Adds the table of contents.
        /// </summary>
        /// <returns>The table of contents interface</returns>
        public ITOC AddTOC()
        {
            Obmevel.Report.TOC.TOC toc = new Obmevel.Report.TOC.TOC(_report);
			// The report keeps one table of contents. Later calls return a TOC that is never added
			// or laid out.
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
            Obmevel.Report.Index.Index index = new Obmevel.Report.Index.Index(_report);
            // Only the first index is placed and stored on the report; later ones are returned
            // unused.
            if (_report.Index == null)
            {
                _content.Add(index);
                _report.Index = index;
            }

            return index;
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

			// check condition state
			if (!_active) _state = MeasureState.End;

			while (true)
			{
				switch (_state)
				{
					case MeasureState.Start:
					{
						_freshBreak = false;

						switch (mode)
						{
							case MeasureMode.Normal:      _state = MeasureState.CheckOffset; break;
							case MeasureMode.Flush:       _state = (composition.ResidualHeight > 0) ? MeasureState.Create : MeasureState.End; break;
							case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
						}

						continue;
                    }
					case MeasureState.FreshBreak:
					{
						_freshBreak = true;

						switch (mode)
						{
							case MeasureMode.Normal:      _state = MeasureState.CheckOffset; break;
							case MeasureMode.Flush:       _state = (composition.ResidualHeight > 0) ? MeasureState.Create : MeasureState.End; break;
							case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
						}

						continue;
                    }
					case MeasureState.CheckOffset:
					{
						// ResidualHeight is checked only for being negative; 0 passes, because the
						// condition adds no spacing of its own.
						if (composition.ResidualHeight < 0)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.BreakBefore;
						}

						_state = MeasureState.Create;
						continue;
                    }
					case MeasureState.Create:
					{
						child = new Composition();
						// A fake composition only groups the children: it has no borders, spacings
						// or background, and it fills the parent's scene width.
						child.Fake = true;
						child.Parent = composition;
						child.Left = composition.Scene.Left;
						child.Top = composition.Scene.Top + composition.ActiveHeight;
						child.Width = composition.Scene.Width;
						// The box starts with all the room left on the page and shrinks after
						// layout.
						child.Height = composition.ResidualHeight;
						child.ResetScene();

						_state = (mode == MeasureMode.Normal) ? MeasureState.Layout : MeasureState.Flush;
						continue;
                    }
					case MeasureState.Layout:
					{
						bool breaked = false;
						bool freshBreak = _freshBreak;
						int index = _marker;
                        int count = _content.Count;

						while (!breaked && (index < count))
						{
							Element element = _content[index];
							MeasureResult result = element.Measure(child, graphics, MeasureMode.Normal);

							if (result != MeasureResult.Ok)
							{
								// On a fresh page a child that still cannot fit is flushed, so the
								// layout does not loop.
								if (freshBreak && (result == MeasureResult.BreakBefore))
								{
									element.Measure(child, graphics, MeasureMode.Flush);

									index++;
									if (index < count) breaked = true;
								}
								else
								{
									// When the first child of this page does not fit, the whole
									// condition breaks before it.
									if (_marker == index)
									{
										if (result == MeasureResult.BreakBefore)
										{
											_state = MeasureState.FreshBreak;
											return MeasureResult.BreakBefore;
										}
                                    }

									// A page break element is used up, so the next page resumes
									// after it.
									if (result == MeasureResult.PageBreak) index++;

									breaked = true;
								}
							}
							else
							{
								index++;
								freshBreak = false;
							}
						}

						// An empty box is not added, so a page that placed nothing adds no height
						// to the parent.
						if (child.Content.Count != 0)
						{
							composition.Content.Add(child);

							// Unlike Container, the scene is not reset after shrinking. The
							// children are already placed, and only the height counts toward the
							// parent.
							if (child.ResidualHeight > 0) child.Height -= child.ResidualHeight;

							// update parent composition height
							composition.ActiveHeight += child.Height;
						}

						// A partial layout is kept; the next page continues from index.
						_marker = index;

						if (breaked)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.ContentBreak;
                        }

						_state = MeasureState.End;
						continue;
                    }
                    case MeasureState.Flush:
                    {
						int index = _marker;
                        int count = _content.Count;

						while (index < count)
						{
							Element element = _content[index];
							element.Measure(child, graphics, MeasureMode.MasterFlush);

							index++;
						}

						// In flush modes the box is always added, even if empty, and it adds its
						// height after shrinking.
						composition.Content.Add(child);

						if (child.ResidualHeight > 0) child.Height -= child.ResidualHeight;

						// update parent composition height
						composition.ActiveHeight += child.Height;

						_marker = index;

						_state = MeasureState.End;
						continue;
					}
					case MeasureState.End:
					{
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
			foreach (Element element in _content)
            {
				element.Reset();
            }

			// The condition switches off so it stays hidden until the watched container is
			// measured again.
			_active = false;
			_marker = 0;

			base.Reset();
		}

		/// <summary>
		/// Processes the element with specified visitor.
		/// </summary>
		/// <param name="visitor">The visitor.</param>
		public override void Process(Visitor visitor)
		{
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
