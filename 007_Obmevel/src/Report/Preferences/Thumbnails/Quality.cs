/*
 * Lists thumbnail quality levels as an enum separate from the printing Quality.
 */
namespace Obmevel.Report.Preferences.Thumbnails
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
