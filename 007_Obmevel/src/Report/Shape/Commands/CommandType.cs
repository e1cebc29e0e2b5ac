/*
 * Lists path command kinds, with Default as zero, then MoveTo, LineTo, CurveTo, ClosePath.
 */
namespace Obmevel.Report.Shape.Commands
{
 #region Using directives

 #endregion

 public enum CommandType
 {
  Default,
  MoveTo,
  LineTo,
  CurveTo,
  ClosePath
 }
}
