/*
 * Gathers the distinct brushes a report uses and gives each a number. Process(Report) takes the
 * report's own brush list. The other overrides take the brush of a quick text, quick list, table
 * text cell or shape. Each of them goes through AddBrush, which fills the one Brushes map they all
 * share.
 */
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.QuickText;
using Obmevel.Report.QuickList;
using Obmevel.Report.Shapes;

namespace Obmevel.Report.Collectors
{
  /// <summary>
  /// Brush collector.
  /// </summary>
  internal class BrushCollector : Visitor
  {
    /// <summary>
    /// Maps each distinct brush to a 1-based id in the order it was first met. Keys compare by the
    /// Brush type's own equality.
    /// </summary>
    private Dictionary<Brush, int> _brushes;

    public BrushCollector()
    {
      _brushes = new Dictionary<Brush, int>(25);
    }

    public Dictionary<Brush, int> Brushes
    {
      get { return _brushes; }
    }

    public override void Process(Report report)
    {
      foreach (Brush brush in report.Brushes) AddBrush(brush);
    }

    public override void Process(QuickText.QuickText text)
    {
      AddBrush(text.Brush);
    }

    public override void Process(QuickList.QuickList list)
    {
      AddBrush(list.Brush);
    }

    public override void Process(QuickTable.TextCell cell)
    {
      AddBrush(cell.Brush);
    }

    public override void Process(Shapes.Label label)
    {
      AddBrush(label.Brush);
    }

    public override void Process(Shapes.Polygon polygon)
    {
      AddBrush(polygon.Brush);
    }

    public override void Process(Shapes.Rectangle rectangle)
    {
      AddBrush(rectangle.Brush);
    }

    public override void Process(Shapes.Ellipse ellipse)
    {
      AddBrush(ellipse.Brush);
    }

    public override void Process(Shapes.Pie pie)
    {
      AddBrush(pie.Brush);
    }

    public override void Process(Shapes.Path path)
    {
      AddBrush(path.Brush);
    }

    #region Helpers

    private void AddBrush(Brush brush)
    {
      // Nulls and repeats are skipped so ids stay dense. For example, brushes A, B, A get ids 1
      // and 2, and the second A keeps 1.
      if (brush != null && !_brushes.ContainsKey(brush)) _brushes.Add(brush, _brushes.Count + 1);
    }

    #endregion Helpers
  }
}
