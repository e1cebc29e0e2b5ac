/*
 * Declares a growable collection of section decorations that exposes its IDecoration[] Buffer,
 * Size and GrowCapacity, with add and insert overloads for single values, whole arrays or array
 * slices.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 #endregion

 public interface IDecorationCollection
 {
  IDecoration[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IDecoration this[int index] { get; set; }

  int Add(IDecoration value);
  void Add(IDecoration[] buffer);
  void Add(IDecoration[] buffer, int size);
  /// <summary>
  /// Offset and size pick the part of the source array to append.
  /// </summary>
  void Add(IDecoration[] buffer, int offset, int size);

  void Insert(IDecoration value, int index);
  void Insert(IDecoration[] buffer, int index);
  void Insert(IDecoration[] buffer, int size, int index);
  void Insert(IDecoration[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
