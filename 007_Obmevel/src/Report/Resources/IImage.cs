/*
 * Declares an image resource holding a source string, a Stream and a System.Drawing.Image.
 */
namespace Obmevel.Report.Resources
{
 #region Using directives

 using System.Drawing;
 using System.IO;
 #endregion

 public interface IImage
 {
  string Source { get; set; }

  Stream Stream { get; set; }

  System.Drawing.Image Value { get; set; }
 }
}
