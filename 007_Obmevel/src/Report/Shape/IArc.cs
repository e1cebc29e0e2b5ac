/*
 * Declares an arc element by X, Y, Width and Height, plus start and end angles.
 */
namespace Obmevel.Report.Shape
{
 #region Using directives

 #endregion

 public interface IArc : IElement
 {
  float X { get; set; }
        
  float Y { get; set; }
        
  float Width { get; set; }
        
  float Height { get; set; }

  float StartAngle { get; set; }

  float EndAngle { get; set; }
 }
}
