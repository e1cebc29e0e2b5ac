/*
 * Declares a path element whose Content holds commands, with MoveTo, LineTo, CurveTo and ClosePath
 * matching the four non-default CommandType values.
 */
namespace Obmevel.Report.Shape
{
 #region Using directives

 using Obmevel.Report.Shape.Commands;

 #endregion

 public interface IPath : IElement
 {
  ICommandCollection Content { get; }

  void MoveTo (float x, float y);
  void LineTo (float x, float y);
  void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3);
  void ClosePath();
 }
}
