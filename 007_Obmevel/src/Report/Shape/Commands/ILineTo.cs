/*
 * Declares a line command with target coordinates X and Y.
 */
namespace Obmevel.Report.Shape.Commands
{
 #region Using directives

 #endregion

 public interface ILineTo : ICommand
 {
  float X { get; set; }
  float Y { get; set; }
 }
}
