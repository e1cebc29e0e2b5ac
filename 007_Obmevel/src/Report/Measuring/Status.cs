/*
 * Enumerates measuring results: Ok, the zero default, or one of three break kinds.
 */
namespace Obmevel.Report.Measuring
{
 #region Using directives

 #endregion

 public enum Status
 {
  Ok,
  BreakBefore,
  ContentBreak,
  PageBreak
 }
}
