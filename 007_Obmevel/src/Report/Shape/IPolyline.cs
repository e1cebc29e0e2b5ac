/*
 * Declares a polyline element with an untyped ArrayList of points and a Close flag.
 */
namespace Obmevel.Report.Shape
{
 #region Using directives

 using System.Collections;
 #endregion

 public interface IPolyline : IElement
 {
  bool Close { get; set; }
  ArrayList Points { get; }
 }
}
