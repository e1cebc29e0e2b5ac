/*
 * Declares a label element at X, Y with Content and an AddContent method.
 */
namespace Obmevel.Report.Shape
{
 #region Using directives

 #endregion

 public interface ILabel : IElement
 {
  float X { get; set; }
  float Y { get; set; }
  string Content { get; set; }

  void AddContent(string text);
 }
}
