/*
 * Declares a scene as a float rectangle: left, top, width, height.
 */
namespace Obmevel.Report.Projection
{
 #region Using directives

 #endregion

 public interface IScene
 {
  float Left { get; set; }

  float Top { get; set; }

  float Width { get; set; }

  float Height { get; set; }
 }
}
