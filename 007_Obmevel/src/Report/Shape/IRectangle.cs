/*
 * Declares a rectangle element by X, Y, Width and Height floats.
 */
namespace Obmevel.Report.Shape
{
 #region Using directives

 #endregion

 public interface IRectangle : IElement
 {
  float X { get; set; }
  float Y { get; set; }
  float Width { get; set; }
  float Height { get; set; }
 }
}
