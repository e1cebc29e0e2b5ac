/*
 * Extends IPattern with grid settings: column and row spacings, plus spacings, borders, paddings
 * and background for cells.
 */
namespace Obmevel.Report.Patterns
{
 #region Using directives

 using Obmevel.Report.Grid;
 #endregion

 public interface IGridPattern : IPattern
 {
  IColumnSpacings ColumnSpacings { get; set; }
  IRowSpacings RowSpacings { get; set; }
  ISpacings CellSpacings { get; set; }
  IBorders CellBorders { get; set; }
  IPaddings CellPaddings { get; set; }
  IBackground CellBackground { get; set; }
 }
}
