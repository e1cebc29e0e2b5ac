/*
 * Declares a growable collection of list items with its IItem[] Buffer, Size, indexer and
 * array-based add and insert overloads.
 */
namespace Obmevel.Report.List
{
 #region Using directives

 #endregion

 public interface IItemCollection
 {
  IItem[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IItem this[int index] { get; set; }

  int Add(IItem value);
  void Add(IItem[] buffer);
  void Add(IItem[] buffer, int size);
  /// <summary>
  /// Offset and size select the slice of the source array to add.
  /// </summary>
  void Add(IItem[] buffer, int offset, int size);

  void Insert(IItem value, int index);
  void Insert(IItem[] buffer, int index);
  void Insert(IItem[] buffer, int size, int index);
  void Insert(IItem[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
