/*
 * Declares the store for fonts, images and colors. Each kind has a read-only collection, a blank
 * factory, a factory that takes its fields, a lookup and an Update method. Fonts and colors are
 * looked up by name and images by source.
 */
namespace Obmevel.Report.Resources
{
 #region Using directives

 using System.Drawing;
 using System.IO;
 #endregion

 public interface IResourceManager
 {
  IFontCollection Fonts { get; }
  IImageCollection Images { get; }
  IColorCollection Colors { get; }

  IFont AddFont();
  IFont AddFont(string fileName, string name, FontStyle style);
  IImage AddImage();
  IImage AddImage(string source, Stream stream, System.Drawing.Image value);
  IColor AddColor();
  IColor AddColor(string name, System.Drawing.Color value);

  IFont GetFont(string name);
  IImage GetImage(string source);
  IColor GetColor(string name);

  void UpdateFonts();
  void UpdateImages();
  void UpdateColors();
 }
}
