/*
 * Declares a TOC entry as a block element with a caption, text and its owning TOC.
 */
namespace Obmevel.Report.TOC
{
 #region Using directives

 using Obmevel.Report.Text;
 #endregion

 public interface IItem : IBlock, IElement
 {
  ITOC TOC { get; set; }
  string Caption { get; set; }
  IText Text { get; set; }
 }
}
