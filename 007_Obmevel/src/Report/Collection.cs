namespace Obmevel.Report {

  using System;
  using Obmevel.Report.Band;
  using Obmevel.Report.Flow;
  using Obmevel.Report.Grid;
  using Obmevel.Report.Index;
  using Obmevel.Report.List;
  using Obmevel.Report.Projection;
  using Obmevel.Report.Shape;
  using Obmevel.Report.TOC;
  using Obmevel.Report.Table;
  using Obmevel.Report.Text;
  using Obmevel.Report.Tree;

  /// <summary>
  /// Collection is container machine for blocks
  /// </summary>
  public class Collection : Block, ICollection {

    /// <summary>Content</summary>
    protected IBlockCollection _content;

    /// <summary>Horizontal alignment</summary>
    protected HorizontalAlignment _horizontalAlignment;

    /// <summary>Vertical alignment</summary>
    protected VerticalAlignment _verticalAlignment;

    /// <summary>Layout marker</summary>
    protected int _marker;

    /// <summary>
    /// Initializes a new instance of the Collection class
    /// </summary>
    public Collection() {
      // Every child starts at zero layout progress; DropLayout resets the marker to the same value
      // so layout can run again.
      _type = ElementType.Collection;
      _content = new BlockCollection();
      _horizontalAlignment = HorizontalAlignment.Left;
      _verticalAlignment = VerticalAlignment.Top;
      _marker = 0;
    }

    /// <summary>Content</summary>
    public IBlockCollection Content {
      get { return _content; }
    }

    /// <summary>Horizontal alignment</summary>
    public HorizontalAlignment HorizontalAlignment {
      get { return _horizontalAlignment; }
      set { _horizontalAlignment = value; }
    }

    /// <summary>Vertical alignment</summary>
    public VerticalAlignment VerticalAlignment {
      get { return _verticalAlignment; }
      set { _verticalAlignment = value; }
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Canvas class</returns>
    public ICanvas AddCanvas() {
      // Every Add method sets Parent before adding and gives the child the full container width. A
      // caller may narrow WidthPercentage after the call.
      Canvas value = new Canvas();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Text class</returns>
    public IText AddText() {
      Obmevel.Report.Text.Text value = new Obmevel.Report.Text.Text();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Image class</returns>
    public IImage AddImage() {
      Image value = new Image();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Group class</returns>
    public IGroup AddGroup() {
      Group value = new Group();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Band class</returns>
    public IBand AddBand() {
      Obmevel.Report.Band.Band value = new Obmevel.Report.Band.Band();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Flow class</returns>
    public IFlow AddFlow() {
      Obmevel.Report.Flow.Flow value = new Obmevel.Report.Flow.Flow();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Table class</returns>
    public ITable AddTable() {
      Obmevel.Report.Table.Table value = new Obmevel.Report.Table.Table();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Grid class</returns>
    public IGrid AddGrid() {
      Obmevel.Report.Grid.Grid value = new Obmevel.Report.Grid.Grid();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of List class</returns>
    public IList AddList() {
      Obmevel.Report.List.List value = new Obmevel.Report.List.List();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Tree class</returns>
    public ITree AddTree() {
      Obmevel.Report.Tree.Tree value = new Obmevel.Report.Tree.Tree();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Shape class</returns>
    public IShape AddShape() {
      Obmevel.Report.Shape.Shape value = new Obmevel.Report.Shape.Shape();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Rule class</returns>
    public IRule AddRule() {
      Rule value = new Rule();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Strecther class</returns>
    public IStretcher AddStretcher() {
      Stretcher value = new Stretcher();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of PageBreak class</returns>
    public IPageBreak AddPageBreak() {
      PageBreak value = new PageBreak();
      value.Parent = this;
      value.WidthPercentage = 100f;
      _content.Add(value);

      return value;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of TOC class</returns>
    public ITOC AddTOC() {
      // Only one TOC per report is placed in content. A second call still returns a new TOC with
      // Parent set, but it is neither added to content nor stored on the report.
      IReport report = Section.Report;

      // add TOC target
      Obmevel.Report.TOC.TOC toc = new Obmevel.Report.TOC.TOC();
      toc.Parent = this;
      toc.WidthPercentage = 100f;

      // The report keeps the first TOC as its target; later TOCs are returned detached, so writing
      // to them has no effect on the page.
      if (report.TOC == null) {
        _content.Add(toc);
        report.TOC = toc;
      }
      return toc;
    }

    /// <summary>
    /// Add(append) new child element
    /// </summary>
    /// <returns>Instance of Index class</returns>
    public IIndex AddIndex() {
      // Same rule as for the TOC: the report keeps one Index, and a second call gets back an
      // object that is never laid out.
      IReport report = Section.Report;

      // add Index target
      Obmevel.Report.Index.Index index = new Obmevel.Report.Index.Index();
      index.Parent = this;
      index.WidthPercentage = 100f;

      if (report.Index == null) {
        _content.Add(index);
        report.Index = index;
      }
      return index;
    }

    /// <summary>
    /// Drop layout of current element
    /// </summary>
    public override void DropLayout() {
      // Children are reset before this container, so a relayout starts from fresh child state as
      // well as a zero marker.
      int size = _content.Size;
      for (int i = 0; i < size; i++) {
        IBlock block = _content[i];
        block.DropLayout();
      }

      _marker = 0;

      base.DropLayout();
    }

    /// <summary>
    /// Scan styles used by element and inserts them into specified hash
    /// </summary>
    /// <param name="hash">Specified hash</param>
    public override void ScanStyles(System.Collections.Hashtable hash) {
      // Children are scanned before the base class, so the hash holds every style in the subtree
      // once this returns.
      int size = _content.Size;
      for (int i = 0; i < size; i++) {
        IBlock block = _content[i];
        block.ScanStyles(hash);
      }

      base.ScanStyles(hash);
    }
    #region -- Helpers --

    /// <summary>
    /// Aligns composition horizontally
    /// </summary>
    /// <param name="composition">Composition need to align</param>
    /// <param name="alignment">Horizontal alignment</param>
    /// <param name="layout">Layout</param>
    static public void AlignHorizontal(IComposition composition, HorizontalAlignment alignment, Layout layout) {
      // Places each area inside composition.Scene using its Spacings margins. An empty composition
      // is left untouched.
      IAreaCollection areas = composition.Content;
      int size = areas.Size;
      if (size == 0) return;

      // In vertical layout every area is its own row: each one starts at the scene's left edge and
      // is then aligned within the scene width less its own margins.
      if (layout == Layout.Vertical) {
        float left = composition.Scene.Left;
        for (int i = 0; i < size; i++) {
          IArea area = areas[i];

          if (area.Spacings != null) {
            area.Left = left + area.Spacings.Left;
          } else {
            area.Left = left;
          }
        }

        for (int i = 0; i < size; i++) {
          IArea area = areas[i];

          // Example: scene width 200, spacings 10 left and 10 right, area width 80. Center adds
          // (180 - 80) / 2 = 50; Right adds 100.
          float width = composition.Scene.Width;
          if (area.Spacings != null) {
            width -= area.Spacings.Left + area.Spacings.Right;
          }

          switch (alignment) {
            case HorizontalAlignment.Left:
            // Justify cannot spread a single item across a row, so in vertical layout it behaves
            // like Left.
            case HorizontalAlignment.Justify:
              break;
            case HorizontalAlignment.Center:
              area.Left += (width - area.Width) / 2f;
              break;
            case HorizontalAlignment.Right:
              area.Left += width - area.Width;
              break;
          }
        }
      } else {
        // In horizontal layout the areas are packed from left to right, and gap ends up as the
        // unused width. It is negative when the areas overflow, which shifts them left for Center
        // and Right.
        float gap = composition.Scene.Width;
        float left = composition.Scene.Left;


        for (int i = 0; i < size; i++) {
          IArea area = areas[i];

          if (area.Spacings != null) {
            left += area.Spacings.Left;
            area.Left = left;
            left += area.Width + area.Spacings.Right;

            gap -= area.Width + area.Spacings.Left + area.Spacings.Right;
          } else {
            area.Left = left;
            left += area.Width;

            gap -= area.Width;
          }
        }

        // Justify divides the leftover width between the size - 1 spaces between areas. Example:
        // gap 60 with 4 areas gives 20, and area i moves by 20 * i. With a single area the gap is
        // not divided, so the area moves by gap * 0 and stays at the left.
        if (alignment == HorizontalAlignment.Justify && size > 1) {
          gap /= size - 1;
        }

        for (int i = 0; i < size; i++) {
          IArea area = areas[i];

          switch (alignment) {
            case HorizontalAlignment.Left:
              break;
            case HorizontalAlignment.Center:
              area.Left += gap / 2f;
              break;
            case HorizontalAlignment.Right:
              area.Left += gap;
              break;
            case HorizontalAlignment.Justify:
              area.Left += gap * i;
              break;
          }
        }
      }
    }

    /// <summary>
    /// Aligns composition vertically
    /// </summary>
    /// <param name="composition">Composition need to align</param>
    /// <param name="alignment">Vertical alignment</param>
    /// <param name="layout">Layout</param>
    static public void AlignVertical(IComposition composition, VerticalAlignment alignment, Layout layout) {
      // This mirrors AlignHorizontal with the axes swapped: vertical layout stacks the areas and
      // spreads the leftover height, while horizontal layout aligns each area within the full
      // scene height.
      IAreaCollection areas = composition.Content;
      int size = areas.Size;
      if (size == 0) return;

      if (layout == Layout.Vertical) {
        float gap = composition.Scene.Height;
        float top = composition.Scene.Top;

        for (int i = 0; i < size; i++) {
          IArea area = areas[i];

          if (area.Spacings != null) {
            top += area.Spacings.Top;
            area.Top = top;
            top += area.Height + area.Spacings.Bottom;

            gap -= area.Height + area.Spacings.Top + area.Spacings.Bottom;
          } else {
            area.Top = top;
            top += area.Height;

            gap -= area.Height;
          }
        }

        // Example: scene height 300 and stacked areas with margins totalling 240 leave a gap of
        // 60. With 3 areas Justify adds 30 * i; Middle adds 30 to all; Bottom adds 60.
        if (alignment == VerticalAlignment.Justify && size > 1) {
          gap /= size - 1;
        }

        for (int i = 0; i < size; i++) {
          IArea area = areas[i];

          switch (alignment) {
            case VerticalAlignment.Top:
              break;
            case VerticalAlignment.Middle:
              area.Top += gap / 2f;
              break;
            case VerticalAlignment.Bottom:
              area.Top += gap;
              break;
            case VerticalAlignment.Justify:
              area.Top += gap * i;
              break;
          }
        }
      } else {
        float top = composition.Scene.Top;
        for (int i = 0; i < size; i++) {
          IArea area = areas[i];

          if (area.Spacings != null) {
            area.Top = top + area.Spacings.Top;
          } else {
            area.Top = top;
          }
        }

        for (int i = 0; i < size; i++) {
          IArea area = areas[i];

          float height = composition.Scene.Height;
          if (area.Spacings != null) {
            height -= area.Spacings.Top + area.Spacings.Bottom;
          }

          switch (alignment) {
            case VerticalAlignment.Top:
            // Items side by side each fill their own column, so Justify acts as Top here.
            case VerticalAlignment.Justify:
              break;
            case VerticalAlignment.Middle:
              area.Top += (height - area.Height) / 2f;
              break;
            case VerticalAlignment.Bottom:
              area.Top += height - area.Height;
              break;
          }
        }
      }
    }

    #endregion
  }
}
