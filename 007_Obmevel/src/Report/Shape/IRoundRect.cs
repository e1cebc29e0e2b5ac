/*
 * Declares a rounded rectangle by X, Y, Width and Height, plus two further floats, Ew and Eh.
 */
namespace Obmevel.Report.Shape
{
 #region Using directives

 #endregion

 public interface IRoundRect : IElement
 {
  float X { get; set; }
  float Y { get; set; }
  float Width { get; set; }
  float Height { get; set; }
  
  float Ew { get; set; }
  float Eh { get; set; }
 }
}
