/*
 * Declares a growable collection of headings that exposes its IHeading[] Buffer and Size, with add
 * and insert overloads for single values, whole arrays or array slices.
 */
namespace Obmevel.Report.Heading
{
 #region Using directives

 #endregion

 public interface IHeadingCollection
 {
  IHeading[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IHeading this[int index] { get; set; }

  int Add(IHeading value);
  void Add(IHeading[] buffer);
  void Add(IHeading[] buffer, int size);
  void Add(IHeading[] buffer, int offset, int size);

  void Insert(IHeading value, int index);
  void Insert(IHeading[] buffer, int index);
  void Insert(IHeading[] buffer, int size, int index);
  void Insert(IHeading[] buffer, int offset, int size, int index);

  void Remove(int index);
  /// <summary>
  /// Remove takes a start index and a count, not a second index.
  /// </summary>
  void Remove(int index, int count);

  void Clear();
 }
}
