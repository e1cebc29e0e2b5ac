/*
 * Enumerates measuring states, declared in the order Start, FreshBreak, CheckOffset, Create,
 * Layout, Flush, End.
 */
namespace Obmevel.Report.Measuring
{
 #region Using directives

 #endregion

 public enum State
 {
  Start,
  FreshBreak,
  CheckOffset,
  Create,
  Layout,
  Flush,
  End
 }
}
