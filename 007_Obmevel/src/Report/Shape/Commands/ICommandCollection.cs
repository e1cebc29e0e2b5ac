/*
 * Declares a growable collection of path commands that exposes its ICommand[] Buffer and Size,
 * with indexed access and add, insert, remove and clear.
 */
namespace Obmevel.Report.Shape.Commands
{
 #region Using directives

 #endregion

 public interface ICommandCollection
 {
  ICommand[] Buffer { get; }

  int Size { get; }

  int GrowCapacity { get; set; }

  ICommand this[int index] { get; set; }

  /// <summary>
  /// The single-command Add returns an int; the array forms return nothing.
  /// </summary>
  int Add(ICommand value);
  void Add(ICommand[] buffer);
  void Add(ICommand[] buffer, int size);
  void Add(ICommand[] buffer, int offset, int size);

  void Insert(ICommand value, int index);
  void Insert(ICommand[] buffer, int index);
  void Insert(ICommand[] buffer, int size, int index);
  void Insert(ICommand[] buffer, int offset, int size, int index);

  void Remove(int index);
  void Remove(int index, int count);

  void Clear();
 }
}
