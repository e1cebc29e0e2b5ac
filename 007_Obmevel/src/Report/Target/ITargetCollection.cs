/*
 * Contract for a growable, index-addressed store of ITarget values that exposes its backing array
 * and count, with add, insert and remove over single items or array slices.
 */
using System;

namespace Obmevel.Report.Target
{
   public interface ITargetCollection
   {
      /// <summary>
      /// The contract doesn't say whether Buffer's length matches Size, so code written against the
      /// interface should take the count from Size.
      /// </summary>
      ITarget[] Buffer
      {
         get;
      }

      int Size
      {
         get;
      }

      int GrowCapacity
      {
         get;
         set;
      }

      ITarget this[int index]
      {
         get;
         set;
      }

      int Add(ITarget value);
      void Add(ITarget[] buffer);
      void Add(ITarget[] buffer, int size);
      void Add(ITarget[] buffer, int offset, int size);

      void Insert(ITarget value, int index);
      void Insert(ITarget[] buffer, int index);
      void Insert(ITarget[] buffer, int size, int index);
      void Insert(ITarget[] buffer, int offset, int size, int index);

      void Remove(int index);
      void Remove(int index, int count);

      void Clear();
   }
}
