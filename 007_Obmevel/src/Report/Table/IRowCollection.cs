/*
 * Contract for a growable, index-addressed store of IRow values that exposes its backing array
 * next to a count, with single-item and array-slice add, insert and remove operations.
 */
using System;

namespace Obmevel.Report.Table
{
   public interface IRowCollection
   {
      IRow[] Buffer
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

      IRow this[int index]
      {
         get;
         set;
      }

      int Add(IRow value);
      void Add(IRow[] buffer);
      void Add(IRow[] buffer, int size);
      void Add(IRow[] buffer, int offset, int size);

      /// <summary>
      /// The index comes last in every Insert overload, the reverse of List&lt;T&gt;.Insert, so
      /// arguments passed in List order land in the wrong slots.
      /// </summary>
      void Insert(IRow value, int index);
      void Insert(IRow[] buffer, int index);
      void Insert(IRow[] buffer, int size, int index);
      void Insert(IRow[] buffer, int offset, int size, int index);

      void Remove(int index);
      void Remove(int index, int count);

      void Clear();
   }
}
