/*
 * Declares indexed span entries with Mark/Rollback, Next and BreakAhead/FreshBreak flags.
 */
namespace Obmevel.Report.Grid
{
 public interface ISpanManager
 {
  ISpanEntry this[int index] { get; set; }

  void Mark();
  void Rollback();
  bool BreakAhead { get; set; }
  bool FreshBreak { get; set; }
  void Next();
 }
}
