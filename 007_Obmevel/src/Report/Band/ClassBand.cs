/*
 * Lays out a report band: a vertical stack of child elements, wrapped by an optional header,
 * footer and divider. GetBounds reports the band's minimum and maximum width. Measure is a
 * resumable state machine. When the frame runs out of room it returns BreakBefore or ContentBreak,
 * and the next call goes on from the stored state and from _marker, the index of the first
 * unplaced child. Each placed part becomes a body composition holding the header, the body frame,
 * the divider and the footer in that order. Reset rewinds the marker and the part counter, and
 * Process walks the tree for visitors.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

using Obmevel.Report.Projection;
using Obmevel.Report.QuickText;
using Obmevel.Report.Index;
using Obmevel.Report.TOC;
using Obmevel.Report.QuickList;
using Obmevel.Report.QuickTable;
using Obmevel.Report.QuickImage;

using Obmevel.Graphics;
using Obmevel.Report.Text;
using Obmevel.Graphics.Native;

using Obmevel.Report.Flow;
using Obmevel.Report.List;
using Obmevel.Report.Tree;
using Obmevel.Report.Grid;
using Obmevel.Report.Table;

namespace Obmevel.Report.Band
{
  #region Band Definition
  /// <summary>
  /// A container element whose Add methods create a child, append it to Content in call order and
  /// return it for further setup.
  /// </summary>
  internal class Band : DecoratedBlock, IBand
  {
    private ContentAlignment _alignment;
    private ElementCollection _content;

    private Header _header;
    private Footer _footer;
    private Divider _divider;

    /// <summary>
    /// When true, a break inside the band first pushes the whole unplaced remainder to a fresh
    /// frame instead of splitting it.
    /// </summary>
    private bool _keepSolid;
    /// <summary>
    /// When true, the body frame keeps its full height and is not shrunk to the content it holds.
    /// </summary>
    private bool _stretch;

    /// <summary>
    /// Number of body parts placed so far. Zero means the next part is the first, which decides
    /// whether a non-repeating header is drawn.
    /// </summary>
    private int _bodyCounter;
    /// <summary>
    /// Index in _content of the first child not yet fully placed. Measure resumes from here after a
    /// break.
    /// </summary>
    private int _marker;

    #region Ctor and Properties
    public Band(Report report) : base(report)
    {
      _alignment = new ContentAlignment();
      _content = new ElementCollection();

      _header = new Header(_report, this);
      _footer = new Footer(_report, this);
      _divider = new Divider(_report, this);
    }

    public override ElementType Type
    {
      get { return ElementType.Band; }
    }

    public ContentAlignment Alignment
    {
      get { return _alignment; }
      set
      {
        if (value == null) throw new System.ArgumentNullException();
        _alignment = value;
      }
    }

    public ElementCollection Content
    {
      get { return _content; }
    }

    public IHeader Header
    {
      get { return _header; }
    }

    public IFooter Footer
    {
      get { return _footer; }
    }

    public IDivider Divider
    {
      get { return _divider; }
    }

    public bool KeepSolid
    {
      get { return _keepSolid; }
      set { _keepSolid = value; }
    }

    public bool Stretch
    {
      get { return _stretch; }
      set { _stretch = value; }
    }
    #endregion

    #region Contsainer API
    /// <summary>
    /// Replaces the alignment object with one parsed from the string, whose format is set by
    /// ContentAlignment.Parse.
    /// </summary>
    public void SetAlignment(string value)
    {
      _alignment = ContentAlignment.Parse(value);
    }

    public IQuickText AddQuickText(string text)
    {
      if (text == null) throw new System.ArgumentNullException("text");

      QuickText.QuickText element = new QuickText.QuickText(_report, text);
      _content.Add(element);

      return element;
    }

    public IQuickImage AddQuickImage(Obmevel.Graphics.Image image)
    {
      if (image == null) throw new System.ArgumentNullException("image");

      QuickImage.QuickImage element = new QuickImage.QuickImage(_report, image);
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
      if (image == null) throw new System.ArgumentNullException("image");

      Obmevel.Report.Band.Image element = new Obmevel.Report.Band.Image(_report, image);
      _content.Add(element);

      return element;
    }

    public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
    {
      if (metafile == null) throw new System.ArgumentNullException("metafile");

      Obmevel.Report.Band.Metafile element = new Obmevel.Report.Band.Metafile(_report, metafile);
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

    public IChain AddChain()
    {
      Chain element = new Chain(_report);
      _content.Add(element);

      return element;
    }

    public IBand AddBand()
    {
      Band element = new Band(_report);
      _content.Add(element);

      return element;
    }

    public ITable AddTable()
    {
      Obmevel.Report.Table.Table element = new Obmevel.Report.Table.Table(_report);
      _content.Add(element);

      return element;
    }

    public IGrid AddGrid()
    {
      Obmevel.Report.Grid.Grid element = new Obmevel.Report.Grid.Grid(_report);
      _content.Add(element);

      return element;
    }

    public IFlow AddFlow()
    {
      Obmevel.Report.Flow.Flow element = new Obmevel.Report.Flow.Flow(_report);
      _content.Add(element);

      return element;
    }

    public IList AddList()
    {
      Obmevel.Report.List.List element = new Obmevel.Report.List.List(_report);
      _content.Add(element);

      return element;
    }

    public ITree AddTree()
    {
      Obmevel.Report.Tree.Tree element = new Obmevel.Report.Tree.Tree(_report);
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

    public IRotator AddRotator()
    {
      Rotator element = new Rotator(_report);
      _content.Add(element);

      return element;
    }

    public IContainer AddContainer(string name)
    {
      if (name == null) throw new System.ArgumentNullException("name");

      Container element = new Container(_report, name);
      _content.Add(element);

      return element;
    }

    /// <summary>
    /// The container must be the concrete Container type, or the cast throws InvalidCastException.
    /// The new condition is registered in the container's Conditions and also appended to this
    /// band.
    /// </summary>
    public ICondition AddCondition(IContainer container, bool fit)
    {
      if (container == null) throw new System.ArgumentNullException("container");

      Container parent = (Container)container;

      Condition element = new Condition(_report, parent, fit);
      parent.Conditions.Add(element);

      _content.Add(element);

      return element;
    }

    public IStretcher AddStretcher()
    {
      Stretcher element = new Stretcher(_report);
      _content.Add(element);

      return element;
    }

    public void AddDummy()
    {
      Obmevel.Report.Band.Dummy element = new Obmevel.Report.Band.Dummy(_report);
      _content.Add(element);
    }

    public void AddPageBreak()
    {
      Obmevel.Report.Band.PageBreak element = new Obmevel.Report.Band.PageBreak(_report);
      _content.Add(element);
    }

    /// <summary>
    /// Only the first TOC of a report is attached. After that, a new TOC is still returned but is
    /// added neither to this band nor to the report.
    /// </summary>
    public ITOC AddTOC()
    {
      Obmevel.Report.TOC.TOC element = new Obmevel.Report.TOC.TOC(_report);
      if (_report.TOC == null)
      {
        _content.Add(element);
        _report.TOC = element;
      }

      return element;
    }

    /// <summary>
    /// Same as AddTOC: only the first index of a report is attached and recorded on the report.
    /// </summary>
    public IIndex AddIndex()
    {
      Obmevel.Report.Index.Index element = new Obmevel.Report.Index.Index(_report);
      if (_report.Index == null)
      {
        _content.Add(element);
        _report.Index = element;
      }

      return element;
    }
    #endregion

    #region Bounds
    /// <summary>
    /// Returns min and max widths, including spacings. Fixed gives min equal to max. Relative and
    /// Max use the scene width less the spacings, so a 500 scene with 10+10 spacings at 50 percent
    /// gives max 240 and min 0, unless a constraint changes them. Auto takes the widest bounds of
    /// header, footer, divider and children.
    /// </summary>
    public override Bounds GetBounds(Composition composition, IGraphics graphics)
    {
      float min = 0;
      float max = 0;

      float offset = _spacings.Left + _spacings.Right;

      switch (_width.Type)
      {
        case WidthType.Fixed:
          {
            min = ((FixedWidth)_width).Value;
            max = min;
          }
          break;

        case WidthType.Relative:
          {
            RelativeWidth w = ((RelativeWidth)_width);
            max = composition.Scene.Width - offset;
            max *= (w.Value / 100.0F);

            if (w.Constraint != null)
            {
              // The constraint is applied to both ends, so it can lift min above 0.
              min = w.Constraint.Apply(min);
              max = w.Constraint.Apply(max);
            }
          }
          break;

        case WidthType.Max:
          {
            max = composition.Scene.Width - offset;
          }
          break;

        case WidthType.Auto:
          Bounds bounds;
          Width real_width;
          Width auto_width = new AutoWidth();

          // The header is measured as Auto so its natural width counts. Its own width setting is
          // restored afterwards so nothing else is changed.
          if (_header.Content.Count > 0)
          {
            real_width = _header.Width;
            _header.Width = auto_width;
            bounds = _header.GetBounds(composition, graphics);
            if (min < bounds.Min) min = bounds.Min;
            if (max < bounds.Max) max = bounds.Max;
            _header.Width = real_width;
          }

          if (_footer.Content.Count > 0)
          {
            real_width = _footer.Width;
            _footer.Width = auto_width;
            bounds = _footer.GetBounds(composition, graphics);
            if (min < bounds.Min) min = bounds.Min;
            if (max < bounds.Max) max = bounds.Max;
            _footer.Width = real_width;
          }

          if (_divider.Content.Count > 0)
          {
            real_width = _divider.Width;
            _divider.Width = auto_width;
            bounds = _divider.GetBounds(composition, graphics);
            if (min < bounds.Min) min = bounds.Min;
            if (max < bounds.Max) max = bounds.Max;
            _divider.Width = real_width;
          }

          // Children are measured with their own width settings, and the band keeps the largest
          // min and max among them.
          foreach (Element element in _content)
          {
            bounds = element.GetBounds(composition, graphics);
            if (min < bounds.Min) min = bounds.Min;
            if (max < bounds.Max) max = bounds.Max;
          }

          // Only Auto adds paddings and half of each side border pen. With spacings 5+5, paddings
          // 2+2 and 2-wide pens on both sides, the offset is 10+4+1+1=16.
          offset += (_paddings.Left + _paddings.Right);
          if (_borders.Left.Pen != null) offset += (_borders.Left.Pen.Width / 2.0F);
          if (_borders.Right.Pen != null) offset += (_borders.Right.Pen.Width / 2.0F);

          break;
      }

      return new Bounds(min + offset, max + offset);
    }
    #endregion

    #region Measures
    /// <summary>
    /// Each call advances _state until it returns. BreakBefore means nothing was placed and the
    /// caller should retry in a new frame. ContentBreak means part of the band was placed and the
    /// rest waits for the next frame. Ok means the band is done. Normal checks fit and may split.
    /// Flush places the rest if any height remains. MasterFlush places everything.
    /// </summary>
    public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
    {
      Composition body_comp = null;
      Composition body_frame = null;
      Composition header_comp = null;
      Composition footer_comp = null;
      Composition divider_comp = null;

      float width = 0;
      if (_width.Type == WidthType.Fixed)
      {
        width = ((FixedWidth)_width).Value;
      }
      else if (_width.Type == WidthType.Relative)
      {
        RelativeWidth w = ((RelativeWidth)_width);
        width = composition.Scene.Width - _spacings.Left - _spacings.Right;
        width *= (w.Value / 100.0F);

        if (w.Constraint != null) width = w.Constraint.Apply(width);
      }
      else if (_width.Type == WidthType.Max)
      {
        width = composition.Scene.Width - _spacings.Left - _spacings.Right;
      }
      else if (_width.Type == WidthType.Auto)
      {
        // Auto fits the bounds to the scene width, then removes the spacings. A negative result is
        // clamped to 0 below.
        width = GetBounds(composition, graphics).Fit(composition.Scene.Width) - _spacings.Left - _spacings.Right;
      }

      if (width < 0.0F) width = 0.0F;

      // In MasterFlush mode an Auto height keeps this initial value of 65535 instead of taking the
      // residual height of the parent.
      float height = 65535.0F;
      switch (_height.Type)
      {
        case HeightType.Fixed:
          {
            height = ((FixedHeight)_height).Value;
          }
          break;

        case HeightType.Relative:
          {
            RelativeHeight h = ((RelativeHeight)_height);
            height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
            height *= (h.Value / 100.0F);

            if (h.Constraint != null) height = h.Constraint.Apply(height);
          }
          break;

        case HeightType.Max:
          {
            height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
          }
          break;

        case HeightType.Auto:
          if (mode != MeasureMode.MasterFlush)
          {
            height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
          }
          break;
      }

      if (height < 0.0F) height = 0.0F;

      while (true)
      {
        switch (_state)
        {
          // _freshBreak records whether this pass began right after a break. Start clears it and
          // FreshBreak sets it. Layout uses it to decide whether moving on to another frame could
          // help.
          case MeasureState.Start:
            _freshBreak = false;

            switch (mode)
            {
              case MeasureMode.Normal:
                _state = MeasureState.CheckOffset;
                break;

              case MeasureMode.Flush:
                if (composition.ResidualHeight > 0.0F)
                  _state = MeasureState.Create;
                else
                  _state = MeasureState.End;
                break;

              case MeasureMode.MasterFlush:
                _state = MeasureState.Create;
                break;
            }
            break;

          case MeasureState.FreshBreak:
            _freshBreak = true;

            switch (mode)
            {
              case MeasureMode.Normal:
                _state = MeasureState.CheckOffset;
                break;

              case MeasureMode.Flush:
                if (composition.ResidualHeight > 0.0F)
                  _state = MeasureState.Create;
                else
                  _state = MeasureState.End;
                break;

              case MeasureMode.MasterFlush:
                _state = MeasureState.Create;
                break;
            }
            break;


          // The band needs its vertical spacings, plus its set height unless that height is Auto.
          // With residual 30, spacings 5+5 and a fixed height of 40, 30 is less than 50, so the
          // band asks for a new frame and resumes in FreshBreak.
          case MeasureState.CheckOffset:
            float check_height = _spacings.Top + _spacings.Bottom;
            if (_height.Type != HeightType.Auto) check_height += height;

            if (composition.ResidualHeight < check_height)
            {
              _state = MeasureState.FreshBreak;
              return MeasureResult.BreakBefore;
            }

            _state = MeasureState.Create;
            break;

          // Builds body_comp, the outer box with borders, spacings, paddings and background, and
          // body_frame inside it for the children. Header, footer and divider heights are cut from
          // body_frame before any child is measured.
          case MeasureState.Create:
            body_comp = new Composition();
            body_comp.Parent = composition;

            body_comp.Left = composition.Scene.Left;
            body_comp.Top = composition.Scene.Top;
            body_comp.Width = width;
            body_comp.Height = height;

            body_comp.Borders = _borders;
            body_comp.Spacings = _spacings;
            body_comp.Paddings = _paddings;
            body_comp.Background = _background;

            // Without a panel, the band sits below the content already in the parent, which is
            // ActiveHeight. Inside a panel, its position and rotation come from the panel's
            // attached Left, Top and Angle values, which default to 0.
            if (_panel == null)
            {
              body_comp.Left += _spacings.Left;
              body_comp.Top += composition.ActiveHeight + _spacings.Top;
            }
            else
            {
              PropertyCollection attached_props = _panel.AttachedProperties[this];

              body_comp.Left += attached_props.GetValue("Left", 0f);
              body_comp.Top += attached_props.GetValue("Top", 0f);
              body_comp.RotationAngle = attached_props.GetValue("Angle", 0f);
            }

            body_comp.ResetScene();

            // Only a Normal measure with Auto height lays children out and can split. Every other
            // case goes to Flush, which places all remaining children.
            if (mode == MeasureMode.Normal && _height.Type == HeightType.Auto)
              _state = MeasureState.Layout;
            else
              _state = MeasureState.Flush;

            body_frame = new Composition();
            body_frame.Parent = body_comp;

            body_frame.Left = body_comp.Scene.Left;
            body_frame.Top = body_comp.Scene.Top;
            body_frame.Width = body_comp.Scene.Width;
            body_frame.Height = body_comp.Scene.Height;

            // A header is drawn on every part when Repeat is set, otherwise only on the first
            // part. It is measured in a fake composition and then trimmed to the height it used.
            if (_header.Content.Count > 0)
            {
              if (_header.Repeat || _bodyCounter == 0)
              {
                header_comp = new Composition();
                header_comp.Parent = body_comp;
                header_comp.Fake = true;

                header_comp.Left = body_comp.Scene.Left;
                header_comp.Top = body_comp.Scene.Top;
                header_comp.Width = body_comp.Scene.Width;
                header_comp.Height = body_comp.Scene.Height;

                header_comp.ResetScene();

                _header.Reset();
                _header.Measure(header_comp, graphics, MeasureMode.MasterFlush);

                if (header_comp.ResidualHeight > 0.0F) header_comp.Height -= header_comp.ResidualHeight;

                body_frame.Height -= header_comp.Height;
              }
            }

            // Here a footer is reserved only if it repeats or if this part will be the final one
            // (Flush). In Layout, a non-repeating footer is reserved later, just before the last
            // child.
            if (_footer.Content.Count > 0)
            {
              if (_footer.Repeat || _state == MeasureState.Flush)
              {
                footer_comp = new Composition();
                footer_comp.Parent = body_comp;
                footer_comp.Fake = true;

                footer_comp.Left = body_comp.Scene.Left;
                footer_comp.Top = body_comp.Scene.Top;
                footer_comp.Width = body_comp.Scene.Width;
                footer_comp.Height = body_comp.Scene.Height;

                footer_comp.ResetScene();

                _footer.Reset();
                _footer.Measure(footer_comp, graphics, MeasureMode.MasterFlush);

                if (footer_comp.ResidualHeight > 0.0F) footer_comp.Height -= footer_comp.ResidualHeight;

                body_frame.Height -= footer_comp.Height;
              }
            }

            // Space for the divider is reserved only in Layout, the only state that can end a part
            // with a break. Whether it is drawn is decided after layout.
            if (_divider.Content.Count > 0 && _state == MeasureState.Layout)
            {
              divider_comp = new Composition();
              divider_comp.Parent = body_comp;
              divider_comp.Fake = true;

              divider_comp.Left = body_comp.Scene.Left;
              divider_comp.Top = body_comp.Scene.Top;
              divider_comp.Width = body_comp.Scene.Width;
              divider_comp.Height = body_comp.Scene.Height;

              divider_comp.ResetScene();

              _divider.Reset();
              _divider.Measure(divider_comp, graphics, MeasureMode.MasterFlush);

              if (divider_comp.ResidualHeight > 0.0F) divider_comp.Height -= divider_comp.ResidualHeight;

              body_frame.Height -= divider_comp.Height;
            }

            body_frame.ResetScene();
            break;

          case MeasureState.Layout:
            bool break_occured = false;

            int m = _marker;
            int n = _content.Count;

            bool body_empty;

            // KeepSolid: on the first break in a frame that did not begin fresh, all children from
            // _marker to m are reset and BreakBefore is returned, so the whole remainder starts
            // again in a new frame.
            if (_keepSolid)
            {
              while (!break_occured && m < n) // Frame element layout loop
              {
                Element element = _content[m];

                // Before the last child is measured, room for a non-repeating footer is taken from
                // both the frame and its scene, clamped at 0. The footer then ends the band
                // without a later break.
                if (m == n - 1)
                {
                  if (_footer.Content.Count > 0 && !_footer.Repeat)
                  {
                    footer_comp = new Composition();
                    footer_comp.Parent = body_comp;
                    footer_comp.Fake = true;

                    footer_comp.Left = body_comp.Scene.Left;
                    footer_comp.Top = body_comp.Scene.Top;
                    footer_comp.Width = body_comp.Scene.Width;
                    footer_comp.Height = body_comp.Scene.Height;

                    footer_comp.ResetScene();

                    _footer.Reset();
                    _footer.Measure(footer_comp, graphics, MeasureMode.MasterFlush);

                    if (footer_comp.ResidualHeight > 0.0F) footer_comp.Height -= footer_comp.ResidualHeight;

                    body_frame.Height -= footer_comp.Height;
                    body_frame.Scene.Height -= footer_comp.Height;

                    if (body_frame.Height < 0.0F) body_frame.Height = 0.0F;
                    if (body_frame.Scene.Height < 0.0F) body_frame.Scene.Height = 0.0F;
                  }
                }

                MeasureResult result = element.Measure(body_frame, graphics, MeasureMode.Normal);
                if (result == MeasureResult.BreakBefore || result == MeasureResult.ContentBreak)
                {
                  if (!_freshBreak)
                  {
                    for (int p = _marker; p <= m; p++)
                    {
                      element = _content[p];
                      element.Reset();
                    }

                    _state = MeasureState.FreshBreak;
                    return MeasureResult.BreakBefore;
                  }
                  else
                  {
                    // Already in a fresh frame: if the very first remaining child still refuses
                    // with BreakBefore, the break is passed up. Otherwise the children placed so
                    // far are kept and this part ends.
                    if (_marker == m)
                    {
                      if (result == MeasureResult.BreakBefore)
                      {
                        _state = MeasureState.FreshBreak;
                        return MeasureResult.BreakBefore;
                      }
                    }

                    break_occured = true;
                  }
                }
                else if (result == MeasureResult.Ok || result == MeasureResult.PageBreak)
                {
                  m++;
                }
              }
            }
            else
            {
              // True only until the first child is placed in a frame that began fresh. During that
              // window, a child that asks for BreakBefore is forced in with Flush and skipped
              // past, so a band that cannot fit never stops moving forward.
              bool break_condition = _freshBreak;

              while (!break_occured && m < n) // Frame element layout loop
              {
                Element element = _content[m];

                if (m == n - 1)
                {
                  if (_footer.Content.Count > 0 && !_footer.Repeat)
                  {
                    footer_comp = new Composition();
                    footer_comp.Parent = body_comp;
                    footer_comp.Fake = true;

                    footer_comp.Left = body_comp.Scene.Left;
                    footer_comp.Top = body_comp.Scene.Top;
                    footer_comp.Width = body_comp.Scene.Width;
                    footer_comp.Height = body_comp.Scene.Height;

                    footer_comp.ResetScene();

                    _footer.Reset();
                    _footer.Measure(footer_comp, graphics, MeasureMode.MasterFlush);

                    if (footer_comp.ResidualHeight > 0.0F) footer_comp.Height -= footer_comp.ResidualHeight;

                    body_frame.Height -= footer_comp.Height;
                    body_frame.Scene.Height -= footer_comp.Height;

                    if (body_frame.Height < 0.0F) body_frame.Height = 0.0F;
                    if (body_frame.Scene.Height < 0.0F) body_frame.Scene.Height = 0.0F;
                  }
                }

                MeasureResult result = element.Measure(body_frame, graphics, MeasureMode.Normal);
                if (result != MeasureResult.Ok)
                {
                  if (break_condition && result == MeasureResult.BreakBefore)
                  {
                    // Hook to avoid infinity loop while forced placing element with issue.
                    // It occurs, while element is not applicable and decides to break while moved to new frame.
                    element.Measure(body_frame, graphics, MeasureMode.Flush);

                    m += 1;
                    // A break is signalled only if children remain, so forcing the last child lets
                    // the band finish.
                    if (m < n) break_occured = true;
                  }
                  else
                  {
                    if (_marker == m)
                    {
                      if (result == MeasureResult.BreakBefore)
                      {
                        _state = MeasureState.FreshBreak;
                        return MeasureResult.BreakBefore;
                      }
                    }

                    // A PageBreak child counts as placed, so the next part starts after it. Other
                    // break results leave m on the child, which resumes in the next frame.
                    if (result == MeasureResult.PageBreak) m += 1;
                    break_occured = true;
                  }
                }
                else
                {
                  m += 1;
                  break_condition = false;
                }
              }
            }

            // A part with no placed children adds nothing to the parent and does not count as a
            // body part. _marker is still updated below.
            body_empty = (body_frame.Content.Count == 0);
            if (!body_empty)
            {
              composition.Content.Add(body_comp);
              _bodyCounter += 1;

              if (header_comp != null)
              {
                body_comp.Content.Add(header_comp);
                header_comp.Parent = body_comp;
                header_comp.Top = body_comp.Scene.Top + body_comp.ActiveHeight;
                body_comp.ActiveHeight += header_comp.Height;
              }

              body_comp.Content.Add(body_frame);
              body_frame.Parent = body_comp;

              // Without stretch, the frame is shrunk to its content. With stretch, the frame keeps
              // its height, and if the band ended without a break, the divider's unused
              // reservation is given back to the frame.
              if (!_stretch)
              {
                if (body_frame.ResidualHeight > 0.0F) body_frame.Height -= body_frame.ResidualHeight;
              }
              else
              {
                if (divider_comp != null && !break_occured) body_frame.Height += divider_comp.Height;
              }

              // Parts are stacked top to bottom: each goes at the scene top plus ActiveHeight,
              // which then grows by the part's height.
              body_frame.Top = body_comp.Scene.Top + body_comp.ActiveHeight;
              body_comp.ActiveHeight += body_frame.Height;

              body_frame.ResetScene();

              Composition.AlignHorizontal(body_frame, _alignment, Layout.Vertical);
              Composition.AlignVertical(body_frame, _alignment, Layout.Vertical);

              // The divider is drawn only between parts, when a break occurred. Inner places it
              // before the footer; otherwise it follows the footer.
              if (_divider.Inner)
              {
                if (divider_comp != null & break_occured)
                {
                  body_comp.Content.Add(divider_comp);
                  divider_comp.Parent = body_comp;
                  divider_comp.Top = body_comp.Scene.Top + body_comp.ActiveHeight;
                  body_comp.ActiveHeight += divider_comp.Height;
                }
              }

              if (footer_comp != null)
              {
                // A non-repeating footer appears only on the part that ends the band.
                if (_footer.Repeat || !break_occured)
                {
                  body_comp.Content.Add(footer_comp);
                  footer_comp.Parent = body_comp;
                  footer_comp.Top = body_comp.Scene.Top + body_comp.ActiveHeight;
                  body_comp.ActiveHeight += footer_comp.Height;
                }
              }

              if (!_divider.Inner)
              {
                if (divider_comp != null & break_occured)
                {
                  body_comp.Content.Add(divider_comp);
                  divider_comp.Parent = body_comp;
                  divider_comp.Top = body_comp.Scene.Top + body_comp.ActiveHeight;
                  body_comp.ActiveHeight += divider_comp.Height;
                }
              }

              // body_comp is trimmed to the height used, and, outside a panel, the parent's
              // ActiveHeight grows by that height plus the vertical spacings.
              if (body_comp.ResidualHeight > 0.0F) body_comp.Height -= body_comp.ResidualHeight;
              if (_panel == null)
                composition.ActiveHeight += body_comp.Height + _spacings.Top + _spacings.Bottom;
            }

            _marker = m;

            if (break_occured)
            {
              _state = MeasureState.FreshBreak;
              return MeasureResult.ContentBreak;
            }

            _state = MeasureState.End;
            break;

          // Places every remaining child with MasterFlush, then adds this part whether or not it
          // has content.
          case MeasureState.Flush:
            int p2 = _marker;
            int n2 = _content.Count;

            while (p2 < n2)
            {
              Element element = _content[p2];
              element.Measure(body_frame, graphics, MeasureMode.MasterFlush);

              p2 += 1;
            }

            composition.Content.Add(body_comp);
            _bodyCounter += 1;

            if (header_comp != null)
            {
              body_comp.Content.Add(header_comp);
              header_comp.Parent = body_comp;
              header_comp.Top = body_comp.Scene.Top + body_comp.ActiveHeight;
              body_comp.ActiveHeight += header_comp.Height;
            }

            // With Auto height, the frame shrinks to its content. With any other height, the frame
            // fills what is left of body_comp after the header, less the footer. It is added only
            // when that height is positive.
            if (_height.Type == HeightType.Auto)
            {
              if (body_frame.ResidualHeight > 0.0F) body_frame.Height -= body_frame.ResidualHeight;
            }
            else
            {
              if (footer_comp != null)
                body_frame.Height = body_comp.ResidualHeight - footer_comp.Height;
              else
                body_frame.Height = body_comp.ResidualHeight;
            }

            if (body_frame.Height > 0.0F)
            {
              body_comp.Content.Add(body_frame);
              body_frame.Parent = body_comp;

              body_frame.Top = body_comp.Scene.Top + body_comp.ActiveHeight;
              body_comp.ActiveHeight += body_frame.Height;

              body_frame.ResetScene();

              Composition.AlignHorizontal(body_frame, _alignment, Layout.Vertical);
              Composition.AlignVertical(body_frame, _alignment, Layout.Vertical);
            }

            if (footer_comp != null)
            {
              body_comp.Content.Add(footer_comp);
              footer_comp.Parent = body_comp;
              footer_comp.Top = body_comp.Scene.Top + body_comp.ActiveHeight;
              body_comp.ActiveHeight += footer_comp.Height;
            }

            if (_height.Type == HeightType.Auto && body_comp.ResidualHeight > 0.0F)
              body_comp.Height -= body_comp.ResidualHeight;

            if (_panel == null)
              composition.ActiveHeight += body_comp.Height + _spacings.Top + _spacings.Bottom;

            _marker = p2;
            _state = MeasureState.End;
            break;

          case MeasureState.End:
            return MeasureResult.Ok;
        }
      }
    }
    #endregion


    #region Manage
    /// <summary>
    /// Resets every child and rewinds the counter and marker, so the next Measure lays the band out
    /// from the first child with a first-part header, then calls the base reset.
    /// </summary>
    public override void Reset()
    {
      foreach (Element element in _content) element.Reset();
      _bodyCounter = 0;
      _marker = 0;

      base.Reset();
    }
    #endregion

    #region Visitor
    /// <summary>
    /// Visits the band, then header, footer and divider, then children in order, and ends with Exit
    /// on the band.
    /// </summary>
    public override void Process(Visitor visitor)
    {
      visitor.Process(this);

      _header.Process(visitor);
      _footer.Process(visitor);
      _divider.Process(visitor);

      foreach (Element element in _content) element.Process(visitor);

      visitor.Exit(this);
    }
    #endregion
  }
  #endregion

  #region Divider Definition
  /// <summary>
  /// A group drawn between the parts of a band that was split by a break. Inner is read by
  /// Band.Measure to place it before or after the footer.
  /// </summary>
  internal class Divider : Group, IDivider
  {
    private Band _band;
    private bool _inner;

    #region Ctor and Properties
    public Divider(Report report, Band band) : base(report) { _band = band; }

    public override ElementType Type
    {
      get { return ElementType.BandDivider; }
    }

    public Band Band
    {
      get { return _band; }
    }

    public bool Inner
    {
      get { return _inner; }
      set { _inner = value; }
    }
    #endregion

    #region Visitor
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
  #endregion

  #region Footer Definition
  /// <summary>
  /// A group drawn at the bottom of each band part. Band.Measure draws it on every part when Repeat
  /// is set, and otherwise only on the part that ends the band.
  /// </summary>
  internal class Footer : Group, IFooter
  {
    private Band _band;
    private bool _repeat;

    #region Ctor and Properties
    public Footer(Report report, Band band) : base(report) { _band = band; }

    public override ElementType Type
    {
      get { return ElementType.BandFooter; }
    }

    public Band Band
    {
      get { return _band; }
    }

    public bool Repeat
    {
      get { return _repeat; }
      set { _repeat = value; }
    }
    #endregion

    #region Visitor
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
  #endregion

  #region Header Definition
  /// <summary>
  /// A group drawn at the top of band parts. Band.Measure draws it on every part when Repeat is
  /// set, and otherwise only on the first part after a reset.
  /// </summary>
  internal class Header : Group, IHeader
  {
    private Band _band;
    private bool _repeat;

    #region Ctor and Properties
    public Header(Report report, Band band) : base(report) { _band = band; }

    public override ElementType Type
    {
      get { return ElementType.BandHeader; }
    }

    public Band Band
    {
      get { return _band; }
    }

    public bool Repeat
    {
      get { return _repeat; }
      set { _repeat = value; }
    }
    #endregion

    #region Visitor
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
  #endregion
}
