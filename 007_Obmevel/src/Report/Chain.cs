/*
 * Holds an ordered list of child elements and lays them out as one unit. The Add methods create an
 * element bound to the same report, append it to Content and hand back its interface. Measure is a
 * resumable state machine: _marker keeps the index of the next child between calls, and
 * composition.Mark and Rollback undo the placement of children measured since the mark when a
 * later child breaks. Reset rewinds the children and the marker, and Process walks them for a
 * visitor.
 */
using System;

namespace Obmevel.Report
{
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
  using Obmevel.Report.Wave;

  internal class Chain : Element, IChain
  {
#   region Private Fields

    private ElementCollection _content;
    /// <summary>
    /// Index of the next child to measure; kept between Measure calls so layout resumes after a
    /// break, and set back to 0 only by Reset.
    /// </summary>
    private int _marker;

#   endregion

#   region Constructors

    public Chain(Report report) : base(report)
    {
      _content = new ElementCollection();
    }

#   endregion

#   region Public Properties

    public override ElementType Type
    {
      get { return ElementType.Chain; }
    }

    public ElementCollection Content
    {
      get { return _content; }
    }

#   endregion

#   region Public Methods

    public IQuickText AddQuickText(string text)
    {
      if (text == null) throw new ArgumentNullException("text");
      QuickText.QuickText element = new QuickText.QuickText(_report, text);
      _content.Add(element);
      return element;
    }

    public IQuickImage AddQuickImage(Obmevel.Graphics.Image image)
    {
      if (image == null) throw new ArgumentNullException("image");
      QuickImage element = new QuickImage(_report, image);
      _content.Add(element);
      return element;
    }

    public IQuickList AddQuickList()
    {
      QuickList.QuickList element = new QuickList.QuickList(_report);
      _content.Add(element);
      return element;
    }

    public IQuickTable AddQuickTable()
    {
      QuickTable.QuickTable element = new QuickTable.QuickTable(_report);
      _content.Add(element);
      return element;
    }

    public IText AddText()
    {
      Text.Text element = new Text.Text(_report);
      _content.Add(element);
      return element;
    }

    public IImage AddImage(Obmevel.Graphics.Image image)
    {
      if (image == null) throw new ArgumentNullException("image");
      Image element = new Image(_report, image);
      _content.Add(element);
      return element;
    }

    public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
    {
      if (metafile == null) throw new ArgumentNullException("metafile");
      Metafile element = new Metafile(_report, metafile);
      _content.Add(element);
      return element;
    }

    public IRule AddRule()
    {
      Rule element = new Rule(_report);
      _content.Add(element);
      return element;
    }

    public IGap AddGap()
    {
      Gap element = new Gap(_report);
      _content.Add(element);
      return element;
    }

    public IGroup AddGroup()
    {
      Group element = new Group(_report);
      _content.Add(element);
      return element;
    }

    public IBand AddBand()
    {
      Band.Band element = new Band.Band(_report);
      _content.Add(element);
      return element;
    }

    public ITable AddTable()
    {
      Table.Table element = new Table.Table(_report);
      _content.Add(element);
      return element;
    }

    public IGrid AddGrid()
    {
      Grid.Grid element = new Grid.Grid(_report);
      _content.Add(element);
      return element;
    }

    public IFlow AddFlow()
    {
      Flow.Flow element = new Flow.Flow(_report);
      _content.Add(element);
      return element;
    }

    public IList AddList()
    {
      List.List element = new List.List(_report);
      _content.Add(element);
      return element;
    }

    public ITree AddTree()
    {
      Tree.Tree element = new Tree.Tree(_report);
      _content.Add(element);
      return element;
    }

    public ISite AddSite()
    {
      Site element = new Site(_report);
      _content.Add(element);
      return element;
    }

    public ICanvas AddCanvas()
    {
      Canvas element = new Canvas(_report);
      _content.Add(element);
      return element;
    }

    public IContainer AddContainer(string name)
    {
      if (name == null) throw new ArgumentNullException("name");
      Container element = new Container(_report, name);
      _content.Add(element);
      return element;
    }

    /// <summary>
    /// The container must be the concrete Container type or the cast throws; the new condition is
    /// recorded both in the container's Conditions and in this chain's content.
    /// </summary>
    public ICondition AddCondition(IContainer container, bool fit)
    {
      if (container == null) throw new ArgumentNullException("container");
      Container c = (Container)container;
      Condition element = new Condition(_report, c, fit);
      c.Conditions.Add(element);
      _content.Add(element);
      return element;
    }

    public IStretcher AddStretcher()
    {
      Stretcher element = new Stretcher(_report);
      _content.Add(element);
      return element;
    }

    /// <summary>
    /// Only the first TOC per report is appended and stored on the report; later calls return a new
    /// TOC that is neither added here nor registered.
    /// </summary>
    public ITOC AddTOC()
    {
      TOC.TOC element = new TOC.TOC(_report);
      if (_report.TOC == null)
      {
        _content.Add(element);
        _report.TOC = element;
      }
      return element;
    }

    /// <summary>
    /// Same rule as AddTOC: only the first index per report is appended and registered.
    /// </summary>
    public IIndex AddIndex()
    {
      Index.Index element = new Index.Index(_report);
      if (_report.Index == null)
      {
        _content.Add(element);
        _report.Index = element;
      }
      return element;
    }

#   endregion

#   region Internal Methods

    /// <summary>
    /// Returns Ok once all remaining children are placed or flushed, BreakBefore when the first
    /// child measured on this call asks to break before itself, and ContentBreak when layout
    /// stopped partway and must resume on a later call.
    /// </summary>
    public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
    {
      for (;;)
        switch (_state)
        {
          // Start and FreshBreak differ only in _freshBreak. In Flush mode the remaining children
          // are flushed only while the composition still has residual height above zero;
          // MasterFlush flushes them regardless.
          case MeasureState.Start:
            _freshBreak = false;
            switch (mode)
            {
              case MeasureMode.Normal: _state = MeasureState.Layout; break;
              case MeasureMode.Flush:
                if (composition.ResidualHeight > 0f) _state = MeasureState.Flush;
                else _state = MeasureState.End;
                break;
              case MeasureMode.MasterFlush: _state = MeasureState.Flush; break;
            }
            break;

          // Entered on the call after this chain returned a break, so the first child is now
          // measured at a fresh position.
          case MeasureState.FreshBreak:
            _freshBreak = true;
            switch (mode)
            {
              case MeasureMode.Normal: _state = MeasureState.Layout; break;
              case MeasureMode.Flush:
                if (composition.ResidualHeight > 0f) _state = MeasureState.Flush;
                else _state = MeasureState.End;
                break;
              case MeasureMode.MasterFlush: _state = MeasureState.Flush; break;
            }
            break;

          case MeasureState.Layout:
            {
              // br ends the loop, fb stays true only until a child returns Ok, cm is the index
              // where composition.Mark was taken or -1 for none, and mk walks from _marker toward
              // mx.
              bool br = false;
              bool fb = _freshBreak;
              int cm = -1;
              int mk = _marker;
              int mx = _content.Count;
              while (!br && (mk < mx))
              {
                Element e = _content[mk];
                // After a fresh break the first child gets no mark, so a failure there is never
                // rolled back; otherwise the mark is taken at the first child of the run and
                // covers every later child until cleared.
                if (!fb && (cm == -1)) { cm = mk; composition.Mark(); }
                MeasureResult r = e.Measure(composition, graphics, MeasureMode.Normal);
                if (r != MeasureResult.Ok)
                {
                  // A child that cannot fit even at a fresh position is forced in with Flush and
                  // skipped; if children remain, the chain breaks so they start afresh.
                  if (fb && (r == MeasureResult.BreakBefore))
                  {
                    e.Measure(composition, graphics, MeasureMode.Flush);
                    cm = -1;
                    mk++;
                    if (mk < mx) br = true;
                  }
                  else
                  {
                    // If the first child resumed on this call wants to break before itself, the
                    // whole chain breaks before it and _marker is left unchanged.
                    if (_marker == mk)
                    {
                      if (r == MeasureResult.BreakBefore)
                      {
                        _state = MeasureState.FreshBreak;
                        return MeasureResult.BreakBefore;
                      }
                    }
                    // Rollback undoes everything since the mark and resets those children so they
                    // are laid out again after the break. Example: from marker 0, A and B return
                    // Ok and C returns ContentBreak; the composition returns to before A, A to C
                    // are reset, _marker stays 0 and ContentBreak is returned.
                    if (r == MeasureResult.BreakBefore || r == MeasureResult.ContentBreak)
                    {
                      if (cm >= 0)
                      {
                        composition.Rollback();
                        for (int i = cm; i <= mk; i++)
                        {
                          e = _content[i];
                          e.Reset();
                        }
                        mk = cm;
                        cm = -1;
                      }
                    }
                    else { cm = -1; }
                    // A page break means that child is done, so the next call resumes with the one
                    // after it; for ContentBreak without a mark mk stays put so the same child
                    // continues.
                    if (r == MeasureResult.PageBreak) mk++;
                    br = true;
                  }
                }
                else
                {
                  mk++;
                  fb = false;
                }
              }
              // Stored before returning so the next call, entered through FreshBreak, resumes at
              // mk.
              _marker = mk;
              if (br)
              {
                _state = MeasureState.FreshBreak;
                return MeasureResult.ContentBreak;
              }
              _state = MeasureState.End;
              break;
            }

          // Each remaining child from _marker on is measured with MasterFlush whatever the
          // incoming mode, and the marker ends at the content count.
          case MeasureState.Flush:
            {
              int mk = _marker;
              int mx = _content.Count;
              while (mk < mx)
              {
                Element e = _content[mk];
                e.Measure(composition, graphics, MeasureMode.MasterFlush);
                mk++;
              }
              _marker = mk;
              _state = MeasureState.End;
              break;
            }

          case MeasureState.End:
            return MeasureResult.Ok;
        }
    }

    /// <summary>
    /// Children are reset first, then the marker, then base.Reset runs.
    /// </summary>
    public override void Reset()
    {
      foreach (Element element in _content)
        element.Reset();
      _marker = 0;
      base.Reset();
    }

    /// <summary>
    /// The visitor sees this chain, then each child in order, then the matching Exit call.
    /// </summary>
    public override void Process(Visitor visitor)
    {
      visitor.Process(this);
      foreach (Element element in _content)
        element.Process(visitor);
      visitor.Exit(this);
    }

#   endregion
  }
}
