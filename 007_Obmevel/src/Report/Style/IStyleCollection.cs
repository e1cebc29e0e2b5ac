/*
 * Declares a growable collection of styles that exposes its IStyle[] Buffer and Size, with indexed
 * access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Style
{
 #region Using directives

 #endregion

 public interface IStyleCollection
 {
  IStyle[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IStyle this[int index] { get; set; }

  int Add(IStyle value);
  void Add(IStyle[] buffer);
  void Add(IStyle[] buffer, int size);
  void Add(IStyle[] buffer, int offset, int size);

  void Insert(IStyle value, int index);
  void Insert(IStyle[] buffer, int index);
  void Insert(IStyle[] buffer, int size, int index);
  /// <summary>
  /// Inserts size elements from offset in the source array at index.
  /// </summary>
  void Insert(IStyle[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
