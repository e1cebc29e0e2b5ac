/*
 * Declares an index entry as a block element with a caption, its owning index and a target
 * collection.
 */
namespace Obmevel.Report.Index
{
 #region Using directives

 using Obmevel.Report.Target;
 #endregion

 public interface IItem: IBlock, IElement
 {
  IIndex Index { get; set; }
  string Caption { get; set; }
  ITargetCollection Targets { get; set; }
 }
}
