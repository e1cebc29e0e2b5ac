/*
 * Declares TXT output preferences: a settable encoding and a read-only text pattern.
 */
namespace Obmevel.Report.Preferences.TXT
{
 #region Using directives

 using System.Text;
 using Obmevel.Report.Patterns;
 #endregion

 public interface IPreferences
 {
  Encoding Encoding { get; set; }

  ITextPattern TextPattern { get; }
 }
}
