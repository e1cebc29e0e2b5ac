/*
 * Declares a growable collection of stationery entries with its IStationery[] Buffer, Size,
 * GrowCapacity, indexer, and add and insert overloads for single values, whole arrays or slices.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 #endregion

 public interface IStationeryCollection
 {
  /// <summary>
  /// Buffer exposes the backing array as a read-only property.
  /// </summary>
  IStationery[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IStationery this[int index] { get; set; }

  int Add(IStationery value);
  void Add(IStationery[] buffer);
  void Add(IStationery[] buffer, int size);
  void Add(IStationery[] buffer, int offset, int size);

  void Insert(IStationery value, int index);
  void Insert(IStationery[] buffer, int index);
  void Insert(IStationery[] buffer, int size, int index);
  void Insert(IStationery[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
