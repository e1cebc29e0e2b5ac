/*
 * Declares a figure element placed at X, Y and taken from a Source string.
 */
namespace Obmevel.Report.Shape
{
 #region Using directives

 #endregion

 public interface IFigure : IElement
 {
  string Source { get; set; }
        
  float X { get; set; }
        
  float Y { get; set; }
 }
}
