/*
 * Declares a growable collection of projection areas that exposes its IArea[] Buffer and Size,
 * with indexed access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Projection
{
 #region Using directives

 #endregion

 public interface IAreaCollection
 {
  IArea[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IArea this[int index] { get; set; }

  int Add(IArea value);
  void Add(IArea[] buffer);
  void Add(IArea[] buffer, int size);
  void Add(IArea[] buffer, int offset, int size);

  void Insert(IArea value, int index);
  void Insert(IArea[] buffer, int index);
  /// <summary>
  /// After the buffer come offset and size where given, and the target index comes last.
  /// </summary>
  void Insert(IArea[] buffer, int size, int index);
  void Insert(IArea[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
