/*
 * Declares RTF preferences as an IgnoreInfo flag and a read-only text pattern.
 */
namespace Obmevel.Report.Preferences.RTF
{
 #region Using directives

 using Obmevel.Report.Patterns;
 #endregion

 public interface IPreferences
 {
  bool IgnoreInfo { get; set; }

  ITextPattern TextPattern { get; }
 }
}
