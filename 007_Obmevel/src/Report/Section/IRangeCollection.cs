/*
 * Declares a growable collection of ranges that exposes its IRange[] Buffer and Size, with indexed
 * access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 #endregion

 public interface IRangeCollection
 {
  IRange[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IRange this[int index] { get; set; }

  int Add(IRange value);
  void Add(IRange[] buffer);
  void Add(IRange[] buffer, int size);
  void Add(IRange[] buffer, int offset, int size);

  void Insert(IRange value, int index);
  void Insert(IRange[] buffer, int index);
  void Insert(IRange[] buffer, int size, int index);
  /// <summary>
  /// Inserts the offset and size slice of the source array at index.
  /// </summary>
  void Insert(IRange[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
