/*
 * Declares a move command with target coordinates X and Y.
 */
namespace Obmevel.Report.Shape.Commands
{
 #region Using directives

 #endregion

 public interface IMoveTo: ICommand
 {
  float X { get; set; }
  float Y { get; set; }
 }
}
