/*
 * Declares a named text style made of a Font, LocalFont, FontVariant, Brush, Pen and character
 * spacings.
 */
namespace Obmevel.Report.Style
{
 #region Using directives

 using System.Drawing;
 using Obmevel.Drawing;
 #endregion

 public interface IStyle
 {
  string Name { get; set; }

  Font Font { get; set; }

  LocalFont LocalFont { get; set; }

  FontVariant FontVariant { get; set; }

  Brush Brush { get; set; }

  Pen Pen { get; set; }

  ISpacings Spacings { get; set; }
 }
}
