/*
 * Declares XML preferences: an encoding, a path and whether images are embedded.
 */
namespace Obmevel.Report.Preferences.XML
{
 #region Using directives

 using System.Text;
 #endregion

 public interface IPreferences
 {
  Encoding Encoding { get; set; }

  string Path { get; set; }

  bool EmbedImages { get; set; }
 }
}
