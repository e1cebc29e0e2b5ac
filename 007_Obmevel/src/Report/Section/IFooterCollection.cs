/*
 * Declares a growable collection of section footers that exposes its IFooter[] Buffer and Size,
 * with indexed access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Section
{
 #region Using directives

 #endregion

 public interface IFooterCollection
 {
  IFooter[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  /// <summary>
  /// The indexer both reads and replaces a footer at a position.
  /// </summary>
  IFooter this[int index] { get; set; }

  int Add(IFooter value);
  void Add(IFooter[] buffer);
  void Add(IFooter[] buffer, int size);
  void Add(IFooter[] buffer, int offset, int size);

  void Insert(IFooter value, int index);
  void Insert(IFooter[] buffer, int index);
  void Insert(IFooter[] buffer, int size, int index);
  void Insert(IFooter[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
