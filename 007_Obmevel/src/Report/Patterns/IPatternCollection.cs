/*
 * Declares a growable collection of patterns that exposes its IPattern[] Buffer and Size, with
 * indexed access plus add, insert, remove and clear operations.
 */
namespace Obmevel.Report.Patterns
{
 #region Using directives

 #endregion

 public interface IPatternCollection
 {
  IPattern[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IPattern this[int index] { get; set; }

  /// <summary>
  /// Only the single-value Add returns an int; the array overloads return nothing.
  /// </summary>
  int Add(IPattern value);
  void Add(IPattern[] buffer);
  void Add(IPattern[] buffer, int size);
  void Add(IPattern[] buffer, int offset, int size);

  void Insert(IPattern value, int index);
  void Insert(IPattern[] buffer, int index);
  void Insert(IPattern[] buffer, int size, int index);
  void Insert(IPattern[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
