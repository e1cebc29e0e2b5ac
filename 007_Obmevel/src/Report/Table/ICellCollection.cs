/*
 * Declares a growable collection of table cells that exposes its ICell[] Buffer and Size, with
 * indexed access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Table
{
 #region Using directives

 #endregion

 public interface ICellCollection
 {
  ICell[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  /// <summary>
  /// The indexer reads or replaces the cell at a position.
  /// </summary>
  ICell this[int index] { get; set; }

  int Add(ICell value);
  void Add(ICell[] buffer);
  void Add(ICell[] buffer, int size);
  void Add(ICell[] buffer, int offset, int size);

  void Insert(ICell value, int index);
  void Insert(ICell[] buffer, int index);
  void Insert(ICell[] buffer, int size, int index);
  void Insert(ICell[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
