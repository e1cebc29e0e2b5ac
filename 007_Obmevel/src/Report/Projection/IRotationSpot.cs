/*
 * Declares a rotation spot as a float rectangle: left, top, width, height.
 */
namespace Obmevel.Report.Projection
{
 #region Using directives

 #endregion

 public interface IRotationSpot
 {
  float Left { get; set; }
  float Top { get; set; }
  float Width { get; set; }
  float Height { get; set; }
 }
}
