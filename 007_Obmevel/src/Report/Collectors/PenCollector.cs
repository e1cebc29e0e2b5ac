/*
 * Gathers the distinct pens of a report: the report's pen list and the outline pens of lines,
 * polylines, polygons, rectangles, ellipses, arcs, pies and paths. All of them go through AddPen
 * into the one Pens map.
 */
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Label = Obmevel.Report.Shapes.Label;

namespace Obmevel.Report.Collectors
{
  /// <summary>
  /// Pen collector.
  /// </summary>
  internal class PenCollector : Visitor
  {
    /// <summary>
    /// Maps each pen to a 1-based id in the order it was first met.
    /// </summary>
    private Dictionary<Pen, int> _pens;

    public PenCollector()
    {
      _pens = new Dictionary<Pen, int>(25);
    }

    public Dictionary<Pen, int> Pens
    {
      get { return _pens; }
    }

    public override void Process(Report report)
    {
      foreach (Pen pen in report.Pens) AddPen(pen);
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
    }

    public override void Process(Shapes.Rectangle rectangle)
    {
      AddPen(rectangle.Pen);
    }

    public override void Process(Shapes.Ellipse ellipse)
    {
      AddPen(ellipse.Pen);
    }

    public override void Process(Shapes.Arc arc)
    {
      AddPen(arc.Pen);
    }

    public override void Process(Shapes.Pie pie)
    {
      AddPen(pie.Pen);
    }

    public override void Process(Shapes.Path path)
    {
      AddPen(path.Pen);
    }

    #region Helpers

    private void AddPen(Pen pen)
    {
      // Null pens are skipped and a known pen keeps its id. A pen shared by three shapes is stored
      // once, for example with id 1.
      if (pen != null && !_pens.ContainsKey(pen)) _pens.Add(pen, _pens.Count + 1);
    }

    #endregion Helpers
  }
}
