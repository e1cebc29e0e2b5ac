/*
 * Declares a block element bound to a single page.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 #endregion

 public interface IPageContainer : IBlock, IElement
 {
  IPage Page { get; set; }
 }
}
