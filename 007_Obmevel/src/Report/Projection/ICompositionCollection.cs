/*
 * Declares a growable collection of compositions that exposes its IComposition[] Buffer, Size and
 * GrowCapacity, with add and insert overloads for single values or array slices.
 */
namespace Obmevel.Report.Projection
{
 #region Using directives

 #endregion

 public interface ICompositionCollection
 {
  IComposition[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  /// <summary>
  /// Indexed access reads and replaces elements in place.
  /// </summary>
  IComposition this[int index] { get; set; }

  int Add(IComposition value);
  void Add(IComposition[] buffer);
  void Add(IComposition[] buffer, int size);
  void Add(IComposition[] buffer, int offset, int size);

  void Insert(IComposition value, int index);
  void Insert(IComposition[] buffer, int index);
  void Insert(IComposition[] buffer, int size, int index);
  void Insert(IComposition[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
