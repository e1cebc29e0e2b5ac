/*
 * Declares a growable collection of font resources with its IFont[] Buffer, Size, indexer, and add
 * and insert overloads for values or arrays.
 */
namespace Obmevel.Report.Resources
{
 #region Using directives

 #endregion

 public interface IFontCollection
 {
  IFont[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IFont this[int index] { get; set; }

  int Add(IFont value);
  void Add(IFont[] buffer);
  void Add(IFont[] buffer, int size);
  void Add(IFont[] buffer, int offset, int size);

  void Insert(IFont value, int index);
  void Insert(IFont[] buffer, int index);
  void Insert(IFont[] buffer, int size, int index);
  void Insert(IFont[] buffer, int offset, int size, int index);

  void Remove(int index);
  /// <summary>
  /// Removes count elements starting at index.
  /// </summary>
  void Remove(int index, int count);

  void Clear();
 }
}
