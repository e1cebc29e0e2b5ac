/*
 * Declares a growable collection of grid rows that exposes its IRow[] Buffer, Size and
 * GrowCapacity alongside indexed access and add, insert, remove and clear operations.
 */
namespace Obmevel.Report.Grid
{
 #region Using directives

 #endregion

 public interface IRowCollection
 {
  IRow[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IRow this[int index] { get; set; }

  int Add(IRow value);
  void Add(IRow[] buffer);
  void Add(IRow[] buffer, int size);
  /// <summary>
  /// The widest Add copies from a source array slice chosen by offset and size.
  /// </summary>
  void Add(IRow[] buffer, int offset, int size);

  void Insert(IRow value, int index);
  void Insert(IRow[] buffer, int index);
  void Insert(IRow[] buffer, int size, int index);
  void Insert(IRow[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
