/*
 * Collects the distinct images, metafiles, fonts, brushes, pens, styles and containers a report
 * uses, and numbers each kind from 1 in the order first met. The Process overrides pull resources
 * from each element type and send them through shared helpers: ProcessBorders and
 * ProcessBackground for frames and fills, ProcessStyle for text styles, and ProcessBrush for
 * brushes. ProcessStyle and ProcessBrush reach further: they add a style's font and brushes and a
 * texture brush's image, so one call can fill several maps. All seven Add helpers follow one rule:
 * skip null and repeats, otherwise id = Count + 1.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using Obmevel.Graphics;
using Obmevel.Report.Section;
using Obmevel.Report.Segment;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;
using Obmevel.Report.QuickText;
using Obmevel.Report.QuickList;
using Obmevel.Report.Shapes;
using RP = Obmevel.Report.Table;
using RG = Obmevel.Report.Grid;

namespace Obmevel.Report.Collectors
{
  internal class GeneralCollector : Visitor
  {
    /// <summary>
    /// Seven independent maps, one per resource kind, each numbered on its own. A brush and a pen
    /// can therefore both carry id 1.
    /// </summary>
    private Dictionary<Obmevel.Graphics.Image, int> _images;
    private Dictionary<Obmevel.Graphics.Metafile, int> _metafiles;
    private Dictionary<Font, int> _fonts;
    private Dictionary<Brush, int> _brushes;
    private Dictionary<Pen, int> _pens;
    private Dictionary<Style, int> _styles;
    private Dictionary<IContainer, int> _containers;

    /// <summary>
    /// The capacity of 25 only presizes each map; it does not limit how many entries it can hold.
    /// </summary>
    public GeneralCollector()
    {
      _images = new Dictionary<Obmevel.Graphics.Image, int>(25);
      _metafiles = new Dictionary<Obmevel.Graphics.Metafile, int>(25);
      _fonts = new Dictionary<Font, int>(25);
      _brushes = new Dictionary<Brush, int>(25);
      _pens = new Dictionary<Pen, int>(25);
      _styles = new Dictionary<Style, int>(25);
      _containers = new Dictionary<IContainer, int>(25);
    }

    public Dictionary<Obmevel.Graphics.Image, int> Images
    {
      get { return _images; }
    }

    public Dictionary<Obmevel.Graphics.Metafile, int> Metafiles
    {
      get { return _metafiles; }
    }

    public Dictionary<Font, int> Fonts
    {
      get { return _fonts; }
    }

    public Dictionary<Brush, int> Brushes
    {
      get { return _brushes; }
    }

    public Dictionary<Pen, int> Pens
    {
      get { return _pens; }
    }

    public Dictionary<Style, int> Styles
    {
      get { return _styles; }
    }

    public Dictionary<IContainer, int> Containers
    {
      get { return _containers; }
    }

    #region Visitor implementation

    public override void Process(Report report)
    {
      // If this runs on a fresh collector, the report's own fonts, brushes, pens and images take
      // ids 1..n of their kinds, and resources found on elements later continue from n + 1.
      foreach (Font font in report.Fonts) AddFont(font);
      foreach (Brush brush in report.Brushes) AddBrush(brush);
      foreach (Pen pen in report.Pens) AddPen(pen);
      // Report images are added before the texture images that the ProcessBrush loop below finds.
      // The report images therefore get the lower image ids. The brushes are already in the map
      // from the line above, so that loop only adds texture images.
      foreach (Obmevel.Graphics.Image image in report.Images) AddImage(image);

      // ProcessBrush must go last. Dependencies
      foreach (Brush brush in report.Brushes) ProcessBrush(brush);
    }

    public override void Process(Obmevel.Report.Section.Section section)
    {
      // Page borders and background go through the same helpers as any framed element. Page and
      // line numbering are optional, and their styles are skipped when the numbering is absent.
      ProcessBorders(section.PageBorders);
      ProcessBackground(section.PageBackground);

      if (section.PageNumbering != null) ProcessStyle(section.PageNumbering.Style);
      if (section.LineNumbering != null) ProcessStyle(section.LineNumbering.Style);
    }

    public override void Process(Obmevel.Report.Section.Page page)
    {
      ProcessBorders(page.Borders);
      ProcessBackground(page.Background);
    }

    public override void Process(Obmevel.Report.Segment.Segment segment)
    {
      ProcessBorders(segment.Borders);
      ProcessBackground(segment.Background);
    }

    public override void Process(Obmevel.Report.Segment.Header header)
    {
      ProcessBorders(header.Borders);
      ProcessBackground(header.Background);
    }

    public override void Process(Obmevel.Report.Segment.Footer footer)
    {
      ProcessBorders(footer.Borders);
      ProcessBackground(footer.Background);
    }

    public override void Process(Obmevel.Report.QuickText.QuickText text)
    {
      // The brush goes through ProcessBrush rather than AddBrush, so a texture brush also
      // registers its image.
      AddFont(text.Font);
      ProcessBrush(text.Brush);
    }

    public override void Process(QuickImage image)
    {
      // The quick image's picture shares the image map, and its numbering, with every other image
      // source.
      AddImage(image.Value);
    }

    public override void Process(Obmevel.Report.QuickList.QuickList list)
    {
      AddFont(list.Font);
      ProcessBrush(list.Brush);
    }

    public override void Process(QuickTable.QuickTable table)
    {
      ProcessBorders(table.Borders);
      ProcessBackground(table.Background);
    }

    public override void Process(QuickTable.TextCell cell)
    {
      AddFont(cell.Font);
      ProcessBrush(cell.Brush);
      ProcessBorders(cell.Borders);
      ProcessBackground(cell.Background);
    }

    public override void Process(QuickTable.ImageCell cell)
    {
      AddImage(cell.Image);
      ProcessBorders(cell.Borders);
      ProcessBackground(cell.Background);
    }

    public override void Process(QuickTable.ContainerCell cell)
    {
      ProcessBorders(cell.Borders);
      ProcessBackground(cell.Background);
    }
    
    public override void Process(Obmevel.Report.Text.Text text)
    {
      // The text's own style is processed first and becomes the starting point for the atom loop
      // below.
      Style style = text.Style;
      ProcessStyle(style);

      if (text.LineNumbering != null) ProcessStyle(text.LineNumbering.Style);
      if (text.FirstLetter != null) ProcessStyle(text.FirstLetter.Style);

      foreach (Atom atom in text.Atoms)
      {
        // The casts to object force a reference comparison, bypassing any operator on Style. This
        // only skips neighbouring atoms that share one Style instance; ProcessStyle would ignore
        // the repeat anyway. For example, with text style S and atoms styled S, S, T, S,
        // ProcessStyle runs for T and then again for S.
        if ((object)style != (object)atom.Style)
        {
          style = atom.Style;
          ProcessStyle(style);
        }
        // Image atoms add their picture to the image map. The cast relies on AtomType.Image
        // marking an Atoms.Image instance.
        if (atom.Type == AtomType.Image) AddImage(((Obmevel.Report.Text.Atoms.Image)atom).Value);
      }
      ProcessBorders(text.Borders);
      ProcessBackground(text.Background);
    }

    public override void Process(Image image)
    {
      AddImage(image.Value);
      ProcessBorders(image.Borders);
      ProcessBackground(image.Background);
    }

    public override void Process(RtfAsImage image)
    {
      AddImage(image.Value);
      ProcessBorders(image.Borders);
      ProcessBackground(image.Background);
    }

    public override void Process(Metafile metafile)
    {
      // Metafiles go to their own map, apart from images, with numbering that starts again at 1.
      AddMetafile(metafile.Value);
      ProcessBorders(metafile.Borders);
      ProcessBackground(metafile.Background);
    }

    public override void Process(Rule rule)
    {
      // A rule contributes only its pen; it has no borders or background here.
      AddPen(rule.Pen);
    }

    public override void Process(Group group)
    {
      ProcessBorders(group.Borders);
      ProcessBackground(group.Background);
    }

    public override void Process(Obmevel.Report.Band.Band band)
    {
      ProcessBorders(band.Borders);
      ProcessBackground(band.Background);
    }

    public override void Process(Obmevel.Report.Band.Header header)
    {
      ProcessBorders(header.Borders);
      ProcessBackground(header.Background);
    }

    public override void Process(Obmevel.Report.Band.Footer footer)
    {
      ProcessBorders(footer.Borders);
      ProcessBackground(footer.Background);
    }

    public override void Process(Obmevel.Report.Band.Divider divider)
    {
      ProcessBorders(divider.Borders);
      ProcessBackground(divider.Background);
    }

    public override void Process(Obmevel.Report.Table.Table table)
    {
      ProcessBorders(table.Borders);
      ProcessBackground(table.Background);
    }

    public override void Process(RP.Cell cell)
    {
      ProcessBorders(cell.Borders);
      ProcessBackground(cell.Background);
    }

    public override void Process(Obmevel.Report.Grid.Grid grid)
    {
      ProcessBorders(grid.Borders);
      ProcessBackground(grid.Background);
    }

    public override void Process(RG.Cell cell)
    {
      ProcessBorders(cell.Borders);
      ProcessBackground(cell.Background);
    }

    public override void Process(Obmevel.Report.Flow.Flow flow)
    {
      ProcessBorders(flow.Borders);
      ProcessBackground(flow.Background);
    }

    public override void Process(Obmevel.Report.Flow.Column column)
    {
      ProcessBorders(column.Borders);
      ProcessBackground(column.Background);
    }

    public override void Process(Obmevel.Report.List.List list)
    {
      // The bullet style passes through ProcessStyle, so its font and brushes are collected too.
      ProcessStyle(list.Bullets.Style);

      ProcessBorders(list.Borders);
      ProcessBackground(list.Background);
    }

    public override void Process(Obmevel.Report.Tree.Tree tree)
    {
      ProcessBorders(tree.Borders);
      ProcessBackground(tree.Background);
    }

    public override void Process(Obmevel.Report.Tree.Node node)
    {
      // A tree node contributes only the pen of its connecting lines.
      AddPen(node.Lines.Pen);
    }

    public override void Process(Obmevel.Report.Tree.Caption caption)
    {
      ProcessBorders(caption.Borders);
      ProcessBackground(caption.Background);
    }

    public override void Process(Site site)
    {
      ProcessBorders(site.Borders);
      ProcessBackground(site.Background);
    }

    public override void Process(Shapes.Label label)
    {
      AddFont(label.Font);
      // A label's brush takes the ProcessBrush path so that texture images are found.
      ProcessBrush(label.Brush);
    }

    public override void Process(Shapes.Line line)
    {
      AddPen(line.Pen);
    }

    public override void Process(Shapes.Polyline polyline)
    {
      AddPen(polyline.Pen);
    }

    public override void Process(Shapes.Polygon polygon)
    {
      AddPen(polygon.Pen);
      // Closed shapes add both an outline pen and a fill brush, while open shapes such as line,
      // polyline and arc add only a pen.
      ProcessBrush(polygon.Brush);
    }

    public override void Process(Shapes.Rectangle rectangle)
    {
      AddPen(rectangle.Pen);
      ProcessBrush(rectangle.Brush);
    }

    public override void Process(Shapes.Ellipse ellipse)
    {
      AddPen(ellipse.Pen);
      ProcessBrush(ellipse.Brush);
    }

    public override void Process(Shapes.Arc arc)
    {
      AddPen(arc.Pen);
    }

    public override void Process(Shapes.Pie pie)
    {
      AddPen(pie.Pen);
      ProcessBrush(pie.Brush);
    }

    public override void Process(Shapes.Path path)
    {
      AddPen(path.Pen);
      ProcessBrush(path.Brush);
    }

    public override void Process(Canvas canvas)
    {
      ProcessBorders(canvas.Borders);
      ProcessBackground(canvas.Background);
    }

    public override void Process(Rotator rotator)
    {
      ProcessBorders(rotator.Borders);
      ProcessBackground(rotator.Background);
    }

    public override void Process(Container container)
    {
      // Only this override records the element itself, keyed as an IContainer, alongside its
      // borders and background.
      AddContainer(container);
      ProcessBorders(container.Borders);
      ProcessBackground(container.Background);
    }

    public override void Process(Obmevel.Report.TOC.TOC toc)
    {
      // Each TOC level has its own style, and each is processed in level order.
      foreach (Obmevel.Report.TOC.Level level in toc.Levels) ProcessStyle(level.Style);
    }

    public override void Process(Obmevel.Report.Index.Index index)
    {
      // The alphabet heading style is processed before the level styles, so it gets the lower
      // style id when it is new.
      ProcessStyle(index.Alphabet.Style);
      foreach (Obmevel.Report.Index.Level level in index.Levels) ProcessStyle(level.Style);
    }

    #endregion Visitor implementation

    #region Helpers

    /// <summary>
    /// Adds the pens of the four sides, then those of the four corners. A side or corner with no
    /// pen is dropped by AddPen's null check.
    /// </summary>
    private void ProcessBorders(Borders borders)
    {
      AddPen(borders.Left.Pen);
      AddPen(borders.Right.Pen);
      AddPen(borders.Top.Pen);
      AddPen(borders.Bottom.Pen);
      ProcessCorners(borders.Corners);
    }

    private void ProcessCorners(Corners corners)
    {
      AddPen(corners.TopLeft.Pen);
      AddPen(corners.TopRight.Pen);
      AddPen(corners.BottomLeft.Pen);
      AddPen(corners.BottomRight.Pen);
    }

    /// <summary>
    /// The fill goes through ProcessBrush so that a texture fill also registers its image.
    /// </summary>
    private void ProcessBackground(Background background)
    {
      ProcessBrush(background.Brush);
    }

    /// <summary>
    /// A style contributes its font, text brush and highlight brush before the style itself. A
    /// style's resources can therefore be numbered even when the style was already known.
    /// </summary>
    private void ProcessStyle(Style style)
    {
      AddFont(style.Font);
      ProcessBrush(style.Brush);
      ProcessBrush(style.Highlight);
      AddStyle(style);
    }

    /// <summary>
    /// A null brush returns before its Type is read. Texture and TextureDirect brushes hold an
    /// image, which is added before the brush itself. Every other brush type only reaches AddBrush.
    /// </summary>
    private void ProcessBrush(Brush brush)
    {
      if (brush == null) return;
      switch (brush.Type)
      {
        case BrushType.Texture:
          AddImage(((TextureBrush)brush).Image);
          break;

        case BrushType.TextureDirect:
          AddImage(((TextureDirectBrush)brush).Image);
          break;
      }
      AddBrush(brush);
    }

    private void AddImage(Obmevel.Graphics.Image image)
    {
      // Example: images X, Y, X give X id 1 and Y id 2. The repeat is skipped, so ids have no
      // gaps.
      if (image != null && !_images.ContainsKey(image)) _images.Add(image, _images.Count + 1);
    }

    private void AddMetafile(Obmevel.Graphics.Metafile metafile)
    {
      if (metafile != null && !_metafiles.ContainsKey(metafile)) _metafiles.Add(metafile, _metafiles.Count + 1);
    }

    private void AddFont(Font font)
    {
      if (font != null && !_fonts.ContainsKey(font)) _fonts.Add(font, _fonts.Count + 1);
    }

    private void AddBrush(Brush brush)
    {
      if (brush != null && !_brushes.ContainsKey(brush)) _brushes.Add(brush, _brushes.Count + 1);
    }

    private void AddPen(Pen pen)
    {
      if (pen != null && !_pens.ContainsKey(pen)) _pens.Add(pen, _pens.Count + 1);
    }

    private void AddStyle(Style style)
    {
      if (style != null && !_styles.ContainsKey(style)) _styles.Add(style, _styles.Count + 1);
    }

    private void AddContainer(IContainer container)
    {
      // Keys compare by the container's own equality, so the same container reached twice keeps
      // its first id.
      if (container != null && !_containers.ContainsKey(container)) _containers.Add(container, _containers.Count + 1);
    }

    #endregion Helpers

  }
}
