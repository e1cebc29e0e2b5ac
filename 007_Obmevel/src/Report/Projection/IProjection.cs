/*
 * Declares the page set, adding pages at default or given width and height.
 */
namespace Obmevel.Report.Projection
{
 #region Using directives

 #endregion

 public interface IProjection
 {
  IPageCollection Pages { get; }

  IPage AddPage();
  IPage AddPage(float width, float height);
 }
}
