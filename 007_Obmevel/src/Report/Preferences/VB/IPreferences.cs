/*
 * Declares an encoding and an output path for the VB preferences.
 */
namespace Obmevel.Report.Preferences.VB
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
