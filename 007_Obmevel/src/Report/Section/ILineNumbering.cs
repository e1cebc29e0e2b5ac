/*
 * Declares line numbering settings: visibility, a First/Last range, a Continue flag, x and y
 * offsets, and a style.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 using Obmevel.Report.Style;
 #endregion

 public interface ILineNumbering
 {
  bool Visible { get; set; }

  int First { get; set; }

  int Last { get; set; }

  bool Continue { get; set; }

  float OffsetX { get; set; }

  float OffsetY { get; set; }

  IStyle Style { get; set; }
 }
}
