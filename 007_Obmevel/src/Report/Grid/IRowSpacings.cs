/*
 * Declares top and bottom float spacings for grid rows, plus Reset.
 */
namespace Obmevel.Report.Grid
{
 #region Using directives

 #endregion

 public interface IRowSpacings
 {
  float Top { get; set; }

  float Bottom { get; set; }

  void Reset();
 }
}
