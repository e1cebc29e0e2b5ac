/*
 * Extends IArea with child areas, an active height, a read-only residual height, and
 * Mark/Rollback.
 */
namespace Obmevel.Report.Projection
{
 #region Using directives

 #endregion

 public interface IComposition : IArea
 {
  IAreaCollection Content { get; }

  float ActiveHeight { get; set; }

  float ResidualHeight { get; }

  void Mark();
  void Rollback();
 }
}
