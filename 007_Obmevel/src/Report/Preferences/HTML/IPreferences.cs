/*
 * Declares HTML output preferences: a settable encoding and read-only text pattern and hyperlink
 * settings.
 */
namespace Obmevel.Report.Preferences.HTML
{
 #region Using directives

 using System.Text;
 using Obmevel.Report.Patterns;
 #endregion

 public interface IPreferences
 {
  Encoding Encoding { get; set; }

  ITextPattern TextPattern { get; }

  IHyperlink Hyperlink { get; }
 }
}
