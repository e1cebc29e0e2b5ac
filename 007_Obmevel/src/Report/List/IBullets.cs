/*
 * Declares list bullet settings: bullet type, style, an integer glyph, an indent, x and y offsets,
 * and Reset.
 */
namespace Obmevel.Report.List
{
 #region Using directives

 using Obmevel.Report.Style;
 #endregion

 public interface IBullets
 {
  BulletType Type { get; set; }

  IStyle Style { get; set; }

  int Glyph { get; set; }

  float Indent { get; set; }

  float OffsetX { get; set; }

  float OffsetY { get; set; }

  void Reset();
 }
}
