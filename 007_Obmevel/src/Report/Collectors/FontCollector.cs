/*
 * Gathers the distinct fonts of a report and numbers them. The report's font list and the fonts of
 * quick texts, quick lists, table text cells and labels all pass through AddFont into the one
 * Fonts map.
 */
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.QuickText;
using Obmevel.Report.QuickList;
using Obmevel.Report.Shapes;

namespace Obmevel.Report.Collectors
{
  /// <summary>
  /// Font collector.
  /// </summary>
  internal class FontCollector : Visitor
  {
    private Dictionary<Font, int> _fonts;

    public FontCollector()
    {
      _fonts = new Dictionary<Font, int>(25);
    }

    public Dictionary<Font, int> Fonts
    {
      get { return _fonts; }
    }

    public override void Process(Report report)
    {
      foreach (Font font in report.Fonts) AddFont(font);
    }

    public override void Process(QuickText.QuickText text)
    {
      AddFont(text.Font);
    }

    public override void Process(QuickList.QuickList list)
    {
      AddFont(list.Font);
    }

    public override void Process(QuickTable.TextCell cell)
    {
      AddFont(cell.Font);
    }

    public override void Process(Shapes.Label label)
    {
      AddFont(label.Font);
    }

    #region Helpers

    private void AddFont(Font font)
    {
      // A null font is ignored and a known font keeps its id. A new font gets Count + 1, so the
      // first font is 1.
      if (font != null && !_fonts.ContainsKey(font)) _fonts.Add(font, _fonts.Count + 1);
    }

    #endregion Helpers
  }
}
