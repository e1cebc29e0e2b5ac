/*
 * Declares a named pattern with a read-only type, spacings, borders, paddings, background, and an
 * Apply method that takes a block.
 */
namespace Obmevel.Report.Patterns
{
 #region Using directives

 #endregion

 public interface IPattern
 {
  PatternType Type { get; }

  string Name { get; set; }

  ISpacings Spacings { get; set; }

  IBorders Borders { get; set; }

  IPaddings Paddings { get; set; }

  IBackground Background { get; set; }

  void Apply(IBlock block);
 }
}
