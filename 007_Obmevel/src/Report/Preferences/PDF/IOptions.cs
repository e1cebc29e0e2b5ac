/*
 * Declares six boolean PDF switches for font embedding and subsetting, compression, encoding,
 * encryption and a Unicode map.
 */
namespace Obmevel.Report.Preferences.PDF
{
 #region Using directives

 #endregion

 public interface IOptions
 {
  bool EmbedBasicFonts { get; set; }
  bool SubsetFonts { get; set; }
  bool Compress { get; set; }
  bool Encode { get; set; }
  bool Encrypt { get; set; }
  bool AddUnicodeMap { get; set; }
 }
}
