/*
 * Declares a growable collection of sections that exposes its ISection[] Buffer, Size and
 * GrowCapacity, with indexed access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 #endregion

 public interface ISectionCollection
 {
  ISection[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  ISection this[int index] { get; set; }

  /// <summary>
  /// Only this single-value Add returns an int.
  /// </summary>
  int Add(ISection value);
  void Add(ISection[] buffer);
  void Add(ISection[] buffer, int size);
  void Add(ISection[] buffer, int offset, int size);

  void Insert(ISection value, int index);
  void Insert(ISection[] buffer, int index);
  void Insert(ISection[] buffer, int size, int index);
  void Insert(ISection[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
