/*
 * Declares a growable collection of image resources that exposes its IImage[] Buffer and Size,
 * with indexed access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Resources
{
 #region Using directives

 #endregion

 public interface IImageCollection
 {
  IImage[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  IImage this[int index] { get; set; }

  int Add(IImage value);
  void Add(IImage[] buffer);
  void Add(IImage[] buffer, int size);
  void Add(IImage[] buffer, int offset, int size);

  /// <summary>
  /// Insert takes the value first and the target index last.
  /// </summary>
  void Insert(IImage value, int index);
  void Insert(IImage[] buffer, int index);
  void Insert(IImage[] buffer, int size, int index);
  void Insert(IImage[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
