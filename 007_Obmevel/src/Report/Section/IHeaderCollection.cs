/*
 * Declares a growable collection of section headers that exposes its IHeader[] Buffer and Size,
 * with indexed access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 #endregion

 public interface IHeaderCollection
 {
  IHeader[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IHeader this[int index] { get; set; }

  int Add(IHeader value);
  /// <summary>
  /// Adds every element of the given array.
  /// </summary>
  void Add(IHeader[] buffer);
  void Add(IHeader[] buffer, int size);
  void Add(IHeader[] buffer, int offset, int size);

  void Insert(IHeader value, int index);
  void Insert(IHeader[] buffer, int index);
  void Insert(IHeader[] buffer, int size, int index);
  void Insert(IHeader[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
