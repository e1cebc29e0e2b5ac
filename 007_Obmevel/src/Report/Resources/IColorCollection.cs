/*
 * Declares a growable collection of color resources that exposes its IColor[] Buffer and Size,
 * with indexed access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Resources
{
 #region Using directives

 #endregion

 public interface IColorCollection
 {
  IColor[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IColor this[int index] { get; set; }

  int Add(IColor value);
  void Add(IColor[] buffer);
  void Add(IColor[] buffer, int size);
  /// <summary>
  /// This overload adds only the slice chosen by offset and size.
  /// </summary>
  void Add(IColor[] buffer, int offset, int size);

  void Insert(IColor value, int index);
  void Insert(IColor[] buffer, int index);
  void Insert(IColor[] buffer, int size, int index);
  void Insert(IColor[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
