/*
 * Declares thumbnail settings as a float scale and a thumbnail Quality level.
 */
namespace Obmevel.Report.Preferences.Thumbnails
{
 #region Using directives

 #endregion

 public interface IPreferences
 {
  float Scale { get; set; }

  Quality Quality { get; set; }
 }
}
