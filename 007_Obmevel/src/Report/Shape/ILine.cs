/*
 * Declares a line element between points (X1, Y1) and (X2, Y2).
 */
namespace Obmevel.Report.Shape
{
 #region Using directives

 #endregion

 public interface ILine : IElement
 {
  float X1 { get; set; }
  float Y1 { get; set; }
  float X2 { get; set; }
  float Y2 { get; set; }
 }
}
