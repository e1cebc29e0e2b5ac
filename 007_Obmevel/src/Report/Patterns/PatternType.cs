/*
 * Lists pattern kinds, with Default as zero, matching the manager's per-kind factories.
 */
namespace Obmevel.Report.Patterns
{
 #region Using directives

 #endregion

 public enum PatternType
 {
  Default,
  Text,
  Table,
  Grid,
  List
 }
}
