/*
 * Declares one span record tying a cell and its projection area to a skip counter.
 */
namespace Obmevel.Report.Grid
{
 #region Using directives

 using Obmevel.Report.Projection;
 #endregion

 public interface ISpanEntry
 {
  int SkipCounter { get; set; }

  ICell Cell { get; set; }
  IArea Area { get; set; }
 }
}
