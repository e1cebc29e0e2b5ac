/*
 * Declares character, word and tab spacings as floats, plus Reset.
 */
namespace Obmevel.Report.Style
{
 #region Using directives

 #endregion

 public interface ISpacings
 {
  float Char { get; set; }

  float Word { get; set; }

  float Tab { get; set; }

  void Reset();
 }
}
