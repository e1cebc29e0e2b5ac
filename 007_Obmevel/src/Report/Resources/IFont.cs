/*
 * Declares a font resource by file name, name and System.Drawing FontStyle.
 */
namespace Obmevel.Report.Resources
{
 #region Using directives

 using System.Drawing;
 #endregion

 public interface IFont
 {
  string FileName { get; set; }

  string Name { get; set; }

  FontStyle Style { get; set; }
 }
}
