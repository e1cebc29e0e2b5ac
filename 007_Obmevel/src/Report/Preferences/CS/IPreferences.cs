/*
 * Declares an encoding and an output path for the CS preferences.
 */
namespace Obmevel.Report.Preferences.CS
{
 #region Using directives

 using System.Text;
 #endregion

 public interface IPreferences
 {
  Encoding Encoding { get; set; }

  string Path { get; set; }
 }
}
