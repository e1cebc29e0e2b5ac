/*
 * Lists printing quality levels, with High as the zero default.
 */
namespace Obmevel.Report.Preferences.Printing
{
 #region Using directives

 #endregion

 public enum Quality
 {
  High,
  Medium,
  Low
 }
}
