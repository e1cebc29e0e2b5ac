/*
 * Declares the owner of the pattern collection, with one factory per pattern kind, lookup by name
 * and UpdatePatterns.
 */
namespace Obmevel.Report.Patterns
{
 public interface IPatternManager
 {
  IPatternCollection Patterns { get; }

  IPattern AddPattern();
  ITextPattern AddTextPattern();
  ITablePattern AddTablePattern();
  IGridPattern AddGridPattern();
  IListPattern AddListPattern();

  IPattern GetPattern(string name);

  void UpdatePatterns();
 }
}
