/*
 * Extends IPattern with table row spacings and cell spacings, borders, paddings and background;
 * unlike IGridPattern it has no column spacings.
 */
namespace Obmevel.Report.Patterns
{
 #region Using directives

 using Obmevel.Report.Table;
 #endregion

 public interface ITablePattern : IPattern
 {
  IRowSpacings RowSpacings { get; set; }
  ISpacings CellSpacings { get; set; }
  IBorders CellBorders { get; set; }
  IPaddings CellPaddings { get; set; }
  IBackground CellBackground { get; set; }
 }
}
