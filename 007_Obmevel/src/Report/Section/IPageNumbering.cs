/*
 * Declares page numbering settings: visibility, format, a template string, position, alignment, a
 * First/Last range, Continue and SkipFirst flags, x and y offsets, and a style. It repeats the
 * members of ILineNumbering and adds the format, template, placement and SkipFirst members.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 using Obmevel.Report.Style;
 #endregion

 public interface IPageNumbering
 {
  bool Visible { get; set; }

  PageNumberFormat Format { get; set; }

  string Template { get; set; }

  PageNumberPosition Position { get; set; }

  PageNumberAlignment Alignment { get; set; }

  int First { get; set; }

  int Last { get; set; }

  bool Continue { get; set; }

  bool SkipFirst { get; set; }

  float OffsetX { get; set; }

  float OffsetY { get; set; }

  IStyle Style { get; set; }
 }
}
