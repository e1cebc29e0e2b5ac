/*
 * Declares a growable collection of index levels that exposes its ILevel[] Buffer and Size, with
 * indexed access plus add, insert, remove and clear.
 */
namespace Obmevel.Report.Index
{
 #region Using directives

 #endregion

 public interface ILevelCollection
 {
  ILevel[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  ILevel this[int index] { get; set; }

  int Add(ILevel value);
  void Add(ILevel[] buffer);
  void Add(ILevel[] buffer, int size);
  void Add(ILevel[] buffer, int offset, int size);

  /// <summary>
  /// Every Insert overload takes the target index as its last argument.
  /// </summary>
  void Insert(ILevel value, int index);
  void Insert(ILevel[] buffer, int index);
  void Insert(ILevel[] buffer, int size, int index);
  void Insert(ILevel[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
