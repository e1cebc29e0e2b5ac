/*
 * Collects the distinct text styles of a report into an ordered StyleCollection. They come from
 * section and text numbering, text bodies and their atoms, list bullets, TOC levels, and the index
 * alphabet and levels. Unlike the other collectors, it matches styles by the key from GetHashKey
 * rather than by the Style object. GetId maps a style to the id of the first collected style with
 * an equal key.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using Obmevel.Graphics;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;
using Obmevel.Report.TOC;
using Obmevel.Report.Index;
using Obmevel.Report.Shapes;
using Obmevel.Report.List;

namespace Obmevel.Report.Collectors
{
  /// <summary>
  /// Style collector.
  /// </summary>
  internal class StyleCollector : Visitor
  {
    private StyleCollection _styles;
    /// <summary>
    /// Maps a key to an id. Each id is the collection's Count after the Add, so ids start at 1.
    /// </summary>
    private Dictionary<Style.HashKey, int> _ids;

    public StyleCollector()
    {
      _styles = new StyleCollection();
      _ids = new Dictionary<Style.HashKey, int>(25);
    }

    public StyleCollection Styles
    {
      get { return _styles; }
    }

    public override void Process(Obmevel.Report.Section.Section section)
    {
      if (section.PageNumbering != null) ProcessStyle(section.PageNumbering.Style);
      if (section.LineNumbering != null) ProcessStyle(section.LineNumbering.Style);
    }

    public override void Process(Obmevel.Report.Text.Text text)
    {
      Style style = text.Style;
      ProcessStyle(style);

      if (text.LineNumbering != null) ProcessStyle(text.LineNumbering.Style);
      if (text.FirstLetter != null) ProcessStyle(text.FirstLetter.Style);

      foreach (Atom atom in text.Atoms)
      {
        // Only a change of Style instance between neighbouring atoms triggers a lookup; a repeat
        // would be rejected by the key check anyway.
        if ((object)style != (object)atom.Style)
        {
          style = atom.Style;
          ProcessStyle(style);
        }
      }
    }

    public override void Process(Obmevel.Report.List.List list)
    {
      ProcessStyle(list.Bullets.Style);
    }

    public override void Process(Obmevel.Report.TOC.TOC toc)
    {
      foreach (Obmevel.Report.TOC.Level level in toc.Levels) ProcessStyle(level.Style);
    }

    public override void Process(Obmevel.Report.Index.Index index)
    {
      ProcessStyle(index.Alphabet.Style);
      foreach (Obmevel.Report.Index.Level level in index.Levels) ProcessStyle(level.Style);
    }

    #region Helpers

    private void ProcessStyle(Style style)
    {
      if (style == null) return;

      Style.HashKey key = style.GetHashKey();
      // A later style whose key equals an earlier one's is not stored. For example, if styles A
      // and B yield equal keys, only A is kept, and GetId(B) returns A's id.
      if (!_ids.ContainsKey(key))
      {
        _styles.Add(style);
        _ids.Add(key, _styles.Count);
      }
    }

    public int GetId(Style style)
    {
      // Returns -1 for null or for a style whose key was never collected.
      if (style == null) return -1;
      else
      {
        Style.HashKey key = style.GetHashKey();
        if (_ids.ContainsKey(key)) return _ids[key];
        else return -1;
      }
    }

    #endregion Helpers
  }
}
