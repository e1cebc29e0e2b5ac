/*
 * Extends IPattern with list settings: bullets, a start number, an interval, and spacings,
 * borders, paddings and background for items.
 */
namespace Obmevel.Report.Patterns
{
 #region Using directives

 using Obmevel.Report.List;
 #endregion

 public interface IListPattern : IPattern
 {
  IBullets Bullets { get; set; }
  int StartNumber { get; set; }
  float Interval { get; set; }
  ISpacings ItemSpacings { get; set; }
  IBorders ItemBorders { get; set; }
  IPaddings ItemPaddings { get; set; }
  IBackground ItemBackground { get; set; }
 }
}
