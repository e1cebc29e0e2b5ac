/*
 * Lists paper alignments: Default as zero, four corners and Center.
 */
namespace Obmevel.Report.Preferences.Printing
{
 #region Using directives

 #endregion

 public enum PaperAlignment
 {
  Default,
  LeftBottom,
  LeftTop,
  Center,
  RightTop,
  RightBottom
 }
}
