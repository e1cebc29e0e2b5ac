/*
 * Declares a curve command as three coordinate pairs, X1 through Y3, matching the six arguments of
 * IPath.CurveTo.
 */
namespace Obmevel.Report.Shape.Commands
{
 #region Using directives

 #endregion

 public interface ICurveTo : ICommand
 {
  float X1 { get; set; }
  float Y1 { get; set; }
  float X2 { get; set; }
  float Y2 { get; set; }
  float X3 { get; set; }
  float Y3 { get; set; }
 }
}
